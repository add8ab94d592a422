' Reformats one line of Monkey source in the editor by splitting off its leading whitespace,
' tokenizing the rest and rebuilding it token by token, with the space before each token chosen
' from its kind and the token before it. Identifiers are recased to match reserved words spelled
' with capitals. A running chain of names and dots is looked up through GetMemeberKeyword, and a
' class or interface result switches on a type context that keeps "<", ">" and "(" tight. The
' rebuilt line replaces the old one only when it differs, inside one BeginUpdate/EndUpdate pair,
' with the caret and NewTextSinceLastInternal put back afterwards.
Imports Jungle.Search
Imports Jungle.Interfaces
Imports QWhale.Common
Imports QWhale.Syntax
Imports Jungle.Parser.Haxe
Imports MonkeyParser
Imports HarplParser
Imports JungleIde.Shared
Imports QWhale.Editor
Imports JungleIde.DocumentModel.LanguageSupport
Imports JungleIde.Monkey
Imports JungleCore

Namespace MonkeyLanguage
Partial Friend Class MonkeyLanguageDocument
    Inherits BaseLanguage

    ''' <summary>
    ''' Formats line Lin in place, but only while the FormatMonkeyCode preference (default True) is
    ''' on; with it off, nothing is touched.
    ''' </summary>
    Friend Overrides Sub ArrangeLine(ByVal Lin As Integer)
        Dim line As String = Me.TextSource.Lines(Lin)
        ' spaces starts at 1 because Mid counts characters from 1; after the indentation loop it
        ' is one past the last blank.
        Dim tmpLine As String = "", spaces As Integer = 1
        ' The caret is saved here so it can be restored after the line is deleted and reinserted.
        Dim OldCaretPos As Point = Me.TextSource.Position
        Dim NewLine As String
        If Preferences.Prefs.Page("Monkey").Value("FormatMonkeyCode", True) Then
            ' NewLine keeps the untouched text, both to compare with the result and to size the
            ' block that gets deleted.
            NewLine = line

            ' Collects leading spaces and tabs into tmpLine, so a line of a tab, two spaces and
            ' "x=1" gives a three-character tmpLine and leaves spaces at 4.
            While Mid(line, spaces, 1) = " " Or Mid(line, spaces, 1) = Chr(9) And spaces <= Len(line)
                tmpLine = tmpLine & Mid(line, spaces, 1)
                spaces = spaces + 1
            End While
            Dim HitInfo As New QWhale.Editor.HitTestInfo
            ' The hit test is taken at the first column after the indentation.
            EditorControl.TextSource.ActiveEdit.GetHitTestAtTextPoint(tmpLine.Length(), Lin, HitInfo)
            ' When the editor reports style 4 at that column, the line is left exactly as it is.
            If HitInfo.Style = 4 Then
                Exit Sub
            End If

            ' Drops the indentation; it is added back unchanged once the rest is rebuilt.
            line = CStr(Mid(line, Len(tmpLine) + 1))

            ' Lines whose text begins with "#" are never reformatted.
            If line.StartsWith("#") Then
                Exit Sub
            End If
            Dim tokens As LinkedList(Of TokenizedParser.Token) = TokenizedParser.Tokenize(line)
            ' The builder is a Static local, so it survives between calls; clearing it keeps text
            ' from an earlier line out of this one.
            Static _outputBuilder As New System.Text.StringBuilder(1024)
            _outputBuilder.Clear()
            ' InKeywordNew is used as a 0/1 flag, where 1 marks a type context after New, Extends,
            ' Implements, Class, Interface, ":" or a looked-up class name.
            Dim InKeywordNew As Integer = False
            Dim m As LinkedListNode(Of TokenizedParser.Token) = tokens.First
            ' ArrayCounter is the depth of "<" ">" pairs inside a type context, so in "Map<String,
            ' Int>" the comma does not end the context.
            Dim ArrayCounter As Integer = 0
            ' IsFirstOnLine is true where an expression starts, after "=", "(", "," or an end of
            ' sentence, and makes a following "-" or "+" act as a sign.
            Dim IsFirstOnLine As Boolean = True
            Dim FoundMatch As Boolean = False
            ' PendingText gathers a name chain such as "a.b" for the class lookup at the bottom of
            ' the loop.
            Dim PendingText As String = ""
            While m IsNot Nothing
                Dim AddSpace As Boolean = True
                FoundMatch = False
                ' The first token is written with no space in front of it.
                If m.Previous Is Nothing Then
                    If m.Value.kind <> TokenizedParser.TokenKind.Identifier AndAlso m.Value.kind <> TokenizedParser.TokenKind.EndSentence Then
                        IsFirstOnLine = False
                    ElseIf m.Value.kind = TokenizedParser.TokenKind.Identifier Then
                        Select Case m.Value.text
                            Case "new", "extends", "implements", "New", "Extends", "Implements", "NEW", "EXTENDS", "IMPLEMENTS", _
                                "Class", "CLASS", "class", "interface", "Interface", "INTERFACE"
                                InKeywordNew = 1
                        End Select
                        If m.Value.kind = TokenizedParser.TokenKind.Identifier AndAlso Not FoundMatch Then
                            ' Only reserved words containing capitals are candidates; when
                            ' StrEquals matches the token to one but the spelling differs, the
                            ' token takes the reserved word's spelling.
                            For Each resWord As String In From keyword As String In MonkeyLanguageDocument.AutoListLanguageResWords Where keyword <> keyword.ToLowerInvariant
                                If JungleCore.UltraStrings.StrEquals(m.Value.text, resWord, -1) AndAlso m.Value.text <> resWord Then
                                    m.Value.text = resWord
                                End If
                            Next
                        End If
                        ' FoundMatch stays true, sending the identifier to the lookup, unless its
                        ' text is exactly one of the reserved words.
                        FoundMatch = True
                        For Each keyword As String In MonkeyLanguageDocument.AutoListLanguageResWords
                            If keyword = m.Value.text Then FoundMatch = False
                        Next
                    End If
                    _outputBuilder.Append(m.Value.text)
                Else
                    ' Every later token gets its leading space from its own kind and from prev.
                    Dim prev As TokenizedParser.Token = m.Previous.Value
                    Select Case m.Value.kind
                        Case TokenizedParser.TokenKind.Number, TokenizedParser.TokenKind.Identifier
                            ' Only a preceding operator changes the default, so two names in a row
                            ' such as "Local x" always keep their space.
                            If prev.kind = TokenizedParser.TokenKind.Operator Then
                                If prev.text = "(" OrElse prev.text = "[" OrElse prev.text = "{" OrElse prev.text = ":" OrElse (prev.text = "." AndAlso m.Value.kind = TokenizedParser.TokenKind.Identifier) Then
                                    AddSpace = False
                                ElseIf prev.text = ".." OrElse prev.text = "=" Then
                                    AddSpace = True
                                ElseIf IsFirstOnLine AndAlso (prev.text = "-" Or prev.text = "+") Then
                                    AddSpace = False
                                ElseIf InKeywordNew = 1 AndAlso prev.text = "<" Then
                                    AddSpace = False
                                ElseIf m.Previous.Previous IsNot Nothing AndAlso m.Previous.Previous.Value.kind = TokenizedParser.TokenKind.Operator AndAlso prev.text <> "," _
                                        AndAlso m.Previous.Previous.Value.text <> ")" AndAlso m.Previous.Previous.Value.text <> "]" AndAlso m.Previous.Previous.Value.text <> "}" Then
                                    AddSpace = True
                                Else
                                    AddSpace = True
                                End If
                            End If

                            Select Case m.Value.text
                                Case "new", "extends", "implements", "New", "Extends", "Implements", "NEW", "EXTENDS", "IMPLEMENTS", _
                                    "Class", "CLASS", "class", "interface", "Interface", "INTERFACE"
                                    InKeywordNew = 1
                            End Select
                            If m.Value.kind = TokenizedParser.TokenKind.Identifier AndAlso Not FoundMatch Then
                                For Each resWord As String In From keyword As String In MonkeyLanguageDocument.AutoListLanguageResWords Where keyword <> keyword.ToLowerInvariant
                                    If JungleCore.UltraStrings.StrEquals(m.Value.text, resWord, -1) AndAlso m.Value.text <> resWord Then
                                        m.Value.text = resWord
                                    End If
                                Next
                            End If
                            FoundMatch = True
                            ' A chain is dropped when the previous token is neither an operator
                            ' nor ".", so two adjacent names never form one lookup text.
                            If Not prev Is Nothing AndAlso (Not prev.kind = TokenizedParser.TokenKind.Operator And prev.text <> "." And PendingText <> "") Then
                                PendingText = ""
                            End If
                            ' A reserved word in any casing turns the lookup off for this token.
                            For Each keyword As String In MonkeyLanguageDocument.AutoListLanguageResWords
                                If UltraStrings.StrEquals(keyword, m.Value.text, -1) Then FoundMatch = False
                            Next
                            ' A name after a non-dot operator or after another name ends the
                            ' expression-start state, so a later "-" is treated as binary.
                            If IsFirstOnLine Then
                                If prev.kind = TokenizedParser.TokenKind.Operator AndAlso prev.text <> "." Then
                                    IsFirstOnLine = False
                                ElseIf prev.kind = TokenizedParser.TokenKind.Identifier Then
                                    IsFirstOnLine = False
                                End If
                            End If
                            If m.Value.kind = 0 Then
                                InKeywordNew = 0
                                FoundMatch = False
                            End If
                        ' Comments attach with no space and end any type context.
                        Case TokenizedParser.TokenKind.Comment
                            AddSpace = False
                            InKeywordNew = 0
                        ' An end of sentence starts a fresh expression and clears the type
                        ' context.
                        Case TokenizedParser.TokenKind.EndSentence
                            AddSpace = False
                            InKeywordNew = 0
                            IsFirstOnLine = True
                        Case TokenizedParser.TokenKind.Literal
                            IsFirstOnLine = False
                            InKeywordNew = 0
                            ' Literals join an opening bracket, as in "Print(\"hi\")", and are
                            ' spaced after anything else.
                            If (prev.kind = TokenizedParser.TokenKind.Operator) Then
                                If (prev.text = "(" OrElse prev.text = "[" OrElse prev.text = "{") Then
                                    AddSpace = False
                                Else
                                    AddSpace = True
                                End If
                            Else
                                AddSpace = True
                            End If
                        Case TokenizedParser.TokenKind.Operator
                            Select Case m.Value.text
                                ' ":" joins both sides, as in "Local x:Int", and opens a type
                                ' context, so "x:List<Int>" stays tight.
                                Case ":"
                                    InKeywordNew = 1
                                    AddSpace = False
                                Case ","
                                    ' No space goes before a comma; the next token decides its own
                                    ' space, and the type context ends only outside angle
                                    ' brackets.
                                    AddSpace = False
                                    If ArrayCounter = 0 Then InKeywordNew = 0
                                    IsFirstOnLine = True
                                ' The split tokens of "+=", "<=" or ">=" end up rejoined because
                                ' "=" is only spaced after a name or a closing bracket.
                                Case "="
                                    ' '=' is spaced after a name or a closing bracket. It is
                                    ' joined to any other operator, so the split tokens of "+=",
                                    ' "<=" or ">=" are written back together.
                                    If prev.kind <> TokenizedParser.TokenKind.Operator Then
                                        AddSpace = True
                                    ElseIf prev.text = ")" OrElse prev.text = "]" OrElse prev.text = "}" OrElse (prev.text = ">" AndAlso InKeywordNew = 1) Then
                                        AddSpace = True
                                    Else
                                        AddSpace = False
                                    End If
                                    InKeywordNew = 0
                                    IsFirstOnLine = True
                                Case "("
                                    ' "(" joins a name, as in "Foo(x)", but is spaced after If,
                                    ' While, Until, Case or Return.
                                    If prev.kind = TokenizedParser.TokenKind.Identifier AndAlso prev.text <> "if" AndAlso prev.text <> "If" AndAlso prev.text <> "IF" AndAlso _
                                    prev.text <> "while" AndAlso prev.text <> "While" AndAlso prev.text <> "WHILE" AndAlso _
                                    prev.text <> "until" AndAlso prev.text <> "Until" AndAlso prev.text <> "UNTIL" AndAlso _
                                    prev.text <> "case" AndAlso prev.text <> "Case" AndAlso prev.text <> "CASE" AndAlso _
                                    prev.text <> "return" AndAlso prev.text <> "Return" AndAlso prev.text <> "RETURN" Then
                                        AddSpace = False
                                    Else
                                        ' After an operator, a type context keeps "(" tight, so
                                        ' "New List<Int>()" is not split at ">".
                                        If InKeywordNew = 1 Then
                                            AddSpace = False
                                        Else
                                            AddSpace = True
                                        End If
                                    End If
                                    InKeywordNew = 0
                                    IsFirstOnLine = True
                                Case "["
                                    AddSpace = False
                                    InKeywordNew = 0
                                Case "<"
                                    ' In a type context "<" and ">" are tight and tracked by
                                    ' depth; elsewhere they are spaced as comparisons.
                                    If InKeywordNew = 1 Then
                                        ArrayCounter += 1
                                        AddSpace = False
                                    Else
                                        AddSpace = True
                                    End If
                                Case ">"
                                    If InKeywordNew = 1 Then
                                        ArrayCounter -= 1
                                        AddSpace = False
                                    Else
                                        AddSpace = True
                                    End If
                                Case ")", "]", "}"
                                    AddSpace = False
                                    InKeywordNew = 0
                                Case "."
                                    ' A dot only continues a chain that has no dot yet, so "a.b"
                                    ' is looked up, but at the second dot of "a.b.c" the chain is
                                    ' cleared.
                                    If PendingText <> "" And InStr(PendingText, ".") = 0 Then FoundMatch = True
                                    AddSpace = False
                                Case "-"
                                    ' Minus is spaced, except as a sign right after an opening
                                    ' bracket at an expression start, as in "(-1)".
                                    AddSpace = True
                                    If IsFirstOnLine Then
                                        If prev.kind = TokenizedParser.TokenKind.Operator Then
                                            If prev.text = "(" OrElse prev.text = "[" OrElse prev.text = "{" Then AddSpace = False
                                        End If
                                    End If
                                    InKeywordNew = 0
                                Case Else
                                    InKeywordNew = 0
                                    AddSpace = True
                            End Select
                        Case TokenizedParser.TokenKind.symbol
                            ' Symbol tokens are always spaced and end the expression-start state.
                            IsFirstOnLine = False
                            AddSpace = True
                    End Select
                    If AddSpace Then _outputBuilder.Append(" ")
                    _outputBuilder.Append(m.Value.text)
                End If

                ' The extended chain is looked up at its own length on line Lin, and only the
                ' first returned request decides the type context.
                If FoundMatch = True Then
                    PendingText = PendingText & m.Value.text
                    Dim DefReq As System.Collections.Generic.LinkedList(Of ElementRequest) = GetMemeberKeyword(PendingText, New Point(PendingText.Length, Lin), True, False)
                    If Not DefReq Is Nothing AndAlso DefReq.Count > 0 AndAlso Not DefReq.First.Value Is Nothing Then
                        Dim RetVal As ElementRequest = DefReq.First.Value
                        ' A class or interface name turns the type context on, so "Foo<Int>" after
                        ' it stays tight; any other kind turns it off.
                        If RetVal.RequestedItem.Kind = eKeywordType.Class Or RetVal.RequestedItem.Kind = eKeywordType.Interface Then
                            InKeywordNew = 1
                        Else
                            InKeywordNew = 0
                        End If
                    End If
                ElseIf PendingText <> "" Then
                    PendingText = ""
                End If

                m = m.Next
            End While
            ' The original indentation goes back in front of the rebuilt text.
            line = tmpLine & _outputBuilder.ToString
            ' When formatting changes nothing, no edit is made at all.
            If line <> NewLine Then
                ' The flag is saved before the edit and restored after it, so this reformatting
                ' does not alter it.
                Dim NewInternal As Boolean = Me.EditorControl.NewTextSinceLastInternal
                TextSource.BeginUpdate()
                ' Deletes the whole old line text, from column 0 for NewLine.Length characters, on
                ' line Lin only.
                TextSource.DeleteBlock(New Rectangle(0, Lin, NewLine.Length, 0))
                TextSource.InsertBlock(line)
                ' The caret returns to the saved point inside the same update as the replacement.
                TextSource.Position = OldCaretPos
                TextSource.EndUpdate()
                Me.EditorControl.NewTextSinceLastInternal = NewInternal
            End If
        End If
    End Sub

End Class
End Namespace
