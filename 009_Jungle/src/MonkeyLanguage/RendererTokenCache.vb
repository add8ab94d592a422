' Caches, line by line, the identifiers the renderer has already resolved to keywords. An array
' indexed by line number holds IdentifierLine objects that are created on demand. Each
' IdentifierLine looks identifiers up by column and text, and drops entries whose text has
' changed.
Namespace MonkeyLanguage
Public Class RendererTokenCache
    Public Class Identifier
        Public text As String
        Public pos As Point
        Public keyword As KeyWord
        ''' <summary>
        ''' Gives the line and column in hex, then the text. Position X=10, Y=3 with text "foo"
        ''' gives "3,A:foo".
        ''' </summary>
        Public Function Signature() As String
            Return Hex(pos.Y) & "," & Hex(pos.X) & ":" & text
        End Function

    End Class
    Public Class IdentifierLine
        Private Items As LinkedList(Of Identifier)
        ''' <summary>
        ''' Linear scan by column. Each entry at that column with different text is removed and the
        ''' scan continues, and Nothing is returned when none matches.
        ''' </summary>
        Public Function Find(charNum As Integer, Text As String) As Identifier
            If Items Is Nothing Then Items = New LinkedList(Of RendererTokenCache.Identifier)
            Dim Node = Items.First()
            While Node IsNot Nothing
                Dim Ident = Node.Value
                If Ident IsNot Nothing AndAlso Ident.pos.X = charNum Then
                    If Ident.text = Text Then Return Ident
                    'dirty - ident found, but text has changed.  ;-)
                    Node = Node.Next()
                    If Node IsNot Nothing Then
                        Items.Remove(Node.Previous)
                    Else
                        Items.RemoveLast()
                    End If
                Else
                    Node = Node.Next
                End If
            End While
            Return Nothing
        End Function
        Public Sub AddIdentifier(ident As Identifier)
            If Items Is Nothing Then Items = New LinkedList(Of RendererTokenCache.Identifier)
            Items.AddLast(ident)
        End Sub
        Public Sub ClearIdentiferLine()
            Items = New LinkedList(Of RendererTokenCache.Identifier)
        End Sub
    End Class

    Private InternalCache() As IdentifierLine

    Public Sub New(Lines As Integer)
        Clear(Lines)
    End Sub

    Public Sub Clear(Lines As Integer)
        ' ReDim without Preserve discards every cached line, and it allocates Lines + 1 slots,
        ' indexed 0 to Lines.
        ReDim InternalCache(Lines)
    End Sub

    Public Function GetLine(Line As Integer, Create As Boolean) As IdentifierLine
        ' A line past the array returns Nothing even when Create is True.
        If UBound(InternalCache) < Line Then Return Nothing
        If InternalCache(Line) Is Nothing Then
            If Create = True Then
                InternalCache(Line) = New IdentifierLine
            End If
        End If
        Return InternalCache(Line)
    End Function
    ''' <summary>
    ''' Growing the array also uses ReDim without Preserve, so it clears all cached lines.
    ''' </summary>
    Public Sub EnsureLines(count As Integer)
        If UBound(InternalCache) < count Then
            ReDim InternalCache(count)
        End If
    End Sub
End Class
End Namespace
