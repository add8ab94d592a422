'Referenced by MonkeyDocGenerator.vb
Namespace MonkeyLanguage
''' <summary>
''' Orders keywords by one joined text key of module prefix, name, line and file. The line is
''' compared as text, so "Draw@10" sorts before "Draw@9".
''' </summary>
Public Class KeywordComparer
    Implements System.Collections.Generic.IComparer(Of KeyWord)
    Public Function Compare(ByVal x As KeyWord, ByVal y As KeyWord) As Integer Implements System.Collections.Generic.IComparer(Of KeyWord).Compare
        Dim X1 As String = x.ModPrefix & "." & x.Shortname & "@" & x.DefinitionLine & "@" & x.DefinitionFile
        Dim Y1 As String = y.ModPrefix & "." & y.Shortname & "@" & y.DefinitionLine & "@" & y.DefinitionFile
        If X1 < Y1 Then Return -1
        If X1 = Y1 Then Return 0
        If X1 > Y1 Then Return +1
    End Function
End Class
End Namespace
