''' <summary>
''' Padre is the form used for thread marshalling and as the message box owner.
''' </summary>
Module SharedLib
    Friend Padre As BitCForm
    'Functions for reading strings directly from the ending of the file
    Public Function EndsWithIgnoreCase(ByVal t As String, ByVal b As String) As Boolean
        Return (RightLowerCase(t, Len(b)) = LCase(b))
    End Function

    ''' <summary>
    ''' Right returns the whole string when l exceeds its length, so EndsWithIgnoreCase("pi", ".blpi") is False.
    ''' </summary>
    Public Function RightLowerCase(ByVal t As String, ByVal l As Integer) As String
        Return LCase(Strings.Right(t, l))
    End Function
    Public Sub WriteInConsole(ByVal Text As String, Optional ByVal AddEnter As Boolean = True)
        ' Without a form, text is dropped.
        If Padre Is Nothing Then
            Exit Sub
        End If
        ' Re-enters itself on Padre's thread so that the console writes happen there.
        If Padre.InvokeRequired Then
            Dim t As New BitCForm.OneStringAndBoolean(AddressOf WriteInConsole)
            Padre.Invoke(t, New Object() {Text, AddEnter})
            Exit Sub
        End If
        If AddEnter Then
            Text &= vbNewLine
        End If
        Console.Out.Write(Text)
    End Sub
    Sub Msg(ByVal Message As String, Optional ByVal papa As System.Windows.Forms.Form = Nothing, Optional ByVal Header As String = "Jungle Ide Install Time Compiler")
        Dim Dueño As System.Windows.Forms.Form = papa
        If papa Is Nothing And Padre IsNot Nothing Then
            Dueño = Padre
        End If
        ' Owned by papa, or by Padre when papa is not given, so the box is modal to that form.
        MessageBox.Show(Dueño, Message, Header, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1, 0)
    End Sub
End Module
