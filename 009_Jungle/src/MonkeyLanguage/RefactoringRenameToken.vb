' Renames a keyword everywhere it is used across the open Monkey documents. Each line is scanned
' from right to left for whole-word occurrences of the old name. Each candidate is confirmed by
' resolving the member at the end of the occurrence and comparing its identity with the target.
' Confirmed occurrences are replaced in the document's text source, and all edits in a document
' share one BeginUpdate/EndUpdate pair. Once every document is edited, their definitions are
' rebuilt.
Namespace MonkeyLanguage
Public Class RefactoringRenameToken
    Dim _targetToken As KeyWord
    Dim _newName As String
    Public Sub New(token As KeyWord, newname As String)
        _targetToken = token
        _newName = newname
    End Sub
    ''' <summary>
    ''' The updated flag is threaded through the lines so that BeginUpdate runs at the first edit
    ''' and EndUpdate runs only if an edit happened.
    ''' </summary>
    Private Sub RenameInfile(document As MonkeyLanguageDocument)
        Dim updated = False
        For i = 0 To document.TextSource.Lines.Count - 1
            updated = RenameItemInLine(document, i, updated)
        Next
        If updated = True Then document.TextSource.EndUpdate()
    End Sub

    Private Function RenameItemInLine(document As MonkeyLanguageDocument, lineNum As Integer, updated As Boolean) As Boolean
        Dim lineString = document.TextSource.Lines(lineNum)
        Dim lineLen As Integer = lineString.Length
        Dim position = 0
        ' Finds the last occurrence that starts at or before currentOffset, and returns -1 once
        ' the offset has gone negative.
        Dim findPrevious = New Func(Of String, Integer, Integer)( _
            Function(stringLine As String, currentOffset As Integer) _
                If(currentOffset >= 0, stringLine.LastIndexOf(_targetToken.Shortname, currentOffset, StringComparison.Ordinal), -1))
        position = findPrevious(lineString, lineLen)
        ' Scanning right to left means a replacement never shifts the offsets still to be searched
        ' on the left.
        While position > -1
            Dim valueEndOffset = position + _targetToken.Shortname.Length
            ' Whole-word check. In "x=Foo2+Foo", renaming Foo accepts position 7, which ends the
            ' line after '+'. It rejects position 2, which is followed by '2'.
            If position = 0 OrElse IsOperator(lineString(position - 1)) Then
                If valueEndOffset = lineString.Length() OrElse IsOperator(lineString(valueEndOffset)) Then
                    ' Resolution uses a caret just past the name, and only the first resolved
                    ' element is compared.
                    Dim original_caret As New Point(valueEndOffset, lineNum)
                    Dim retval As LinkedList(Of ElementRequest) = document.GetMemeberKeyword(lineString, original_caret, True, False)
                    If retval IsNot Nothing AndAlso retval.Any Then
                        Dim first = retval.First.Value
                        If (first.RequestedItem.Shortname = _targetToken.Shortname) AndAlso (FoundKWIsTarget(first.RequestedItem)) Then
                            ' The local copy of the line is kept equal to the document so that
                            ' later resolutions on this line see the text already renamed.
                            lineString = Left(lineString, position) & _newName & Mid(lineString, valueEndOffset + 1)
                            If updated = False Then
                                document.TextSource.BeginUpdate()
                                updated = True
                            End If

                            document.TextSource.Position = New Point(position, lineNum)
                            document.TextSource.DeleteRight(_targetToken.Shortname.Length)
                            document.TextSource.Insert(_newName)
                        End If
                    End If
                End If
            End If
            ' The next search resumes one character before the match.
            lineLen = position - 1
            position = findPrevious(lineString, lineLen)
        End While
        Return updated
    End Function

    ''' <summary>
    ''' Two keywords are treated as the same declaration when kind, definition file, definition line
    ''' and name all agree.
    ''' </summary>
    Private Function FoundKWIsTarget(compareKW As KeyWord) As Boolean
        If compareKW.Kind <> _targetToken.Kind Then Return False
        If compareKW.DefinitionFile <> _targetToken.DefinitionFile Then Return False
        If compareKW.DefinitionLine <> _targetToken.DefinitionLine Then Return False
        If compareKW.Shortname <> _targetToken.Shortname Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Any character other than an ASCII letter, digit or underscore counts as a word boundary,
    ''' including non-ASCII letters.
    ''' </summary>
    Public Function IsOperator(chr As Char) As Boolean
        Select Case chr
            Case "A"c To "Z"c, "a"c To "z"c, "0"c To "9"c, "_"c
                Return False
            Case Else
                Return True
        End Select
    End Function

    Public Sub RenameToken()
        If _newName = _targetToken.Shortname Then
            Exit Sub
        End If
        ' The Where query is lazy and is evaluated again by the second loop. Definitions are
        ' rebuilt only after every file has been edited.
        Dim coll = DocCollection.Files.Where(Function(Doc1) Doc1.GetType Is GetType(MonkeyLanguageDocument))
        For Each Doc2 As MonkeyLanguageDocument In coll
            RenameInfile(Doc2)
        Next
        For Each lang In coll
            lang.InternalDefs()
        Next
    End Sub
End Class
End Namespace
