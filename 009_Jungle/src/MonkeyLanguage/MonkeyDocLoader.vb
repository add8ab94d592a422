' Attaches documentation text from a companion doc file to the keywords of an already parsed
' module. LoadMonkeydoc finds that file next to the module's definition file and scans it for '#'
' header lines that name a class, the module or a member. LoadAClass and LoadAClassItem map each
' header name to a child keyword, and the getnewcomment closure reads the text that follows from
' the same reader. Headers and text share one stream position, so each lookup consumes the lines
' after its header. Keywords that already have non-empty docs keep them.
Imports JungleCore

Namespace MonkeyLanguage
    Public Class MonkeyDocLoader

        ''' <summary>
        ''' Serves both as the file extension and as the name of the fallback subfolder.
        ''' </summary>
        Public Const cerberusdoc = "cerberusdoc"
        Public Shared Sub LoadMonkeydoc(monkeyDocument As KeyWord)


            Dim file As String = monkeyDocument.DefinitionFile
            ' For example, "C:\m\foo.monkey" becomes "C:\m\foo.cerberusdoc"; the fallback on the
            ' next line tries "C:\m\cerberusdoc\foo.cerberusdoc".
            Dim doc As String = IO.Path.ChangeExtension(file, $".{cerberusdoc}")
            If Not IO.File.Exists(doc) Then
                doc = IO.Path.GetDirectoryName(file) & $"\{cerberusdoc}\" & IO.Path.GetFileName(doc)
            End If
            ' If neither location has the file, the keywords are left untouched.
            If Not IO.File.Exists(doc) Then Return
            Dim sfs = Persistence.SecureFileStream(doc, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            Dim sr As New IO.StreamReader(sfs)
            ' Reads ahead on the shared reader and returns only the first non-blank line that does
            ' not start with an apostrophe, so docs are a single line. If the next header is
            ' reached first, it returns an empty string.
            Dim getnewcomment As ResultProvider(Of String) = Function()
                                                                  Do While Not sr.EndOfStream
                                                                      ' Acts as an If: when the next raw character is '#',
                                                                      ' it returns at once without consuming the header,
                                                                      ' so the main loop still sees it.
                                                                      While sr.Peek = Asc("#"c)
                                                                          Return ""
                                                                      End While
                                                                      Dim r = UltraStrings.MTrim(sr.ReadLine)
                                                                      ' The empty branch skips blank lines and apostrophe
                                                                      ' comment lines.
                                                                      If r = "" Or r.StartsWith("'"c) Then
                                                                      Else
                                                                          If r.StartsWith("#"c) Then
                                                                              Return ""
                                                                          End If
                                                                          Return r
                                                                      End If
                                                                  Loop
                                                                  Return ""
                                                              End Function
            ' Holds the class from the most recent #Class header for later member lookups, or
            ' Nothing if that class was not matched.
            Dim currentclass As KeyWord = Nothing
            While Not sr.EndOfStream
                Dim line As String = UltraStrings.MTrim(sr.ReadLine)
                If line.StartsWith("#"c) Then
                    ' Mid is 1-based, so this drops only the leading '#'.
                    Dim l As String = UltraStrings.MTrim(Mid(line, 2))
                    If l.StartsWith("Class ", StringComparison.InvariantCultureIgnoreCase) Then
                        ' Mid(l, 7) starts just past "Class ", which is six characters long.
                        currentclass = LoadAClass(UltraStrings.MTrim(Mid(l, 7)), monkeyDocument)
                        If currentclass IsNot Nothing Then
                            If currentclass.Docs Is Nothing OrElse currentclass.Docs = "" Then
                                currentclass.Docs = getnewcomment()
                            End If
                        End If
                    ElseIf l.StartsWith("Module ", StringComparison.InvariantCultureIgnoreCase) Then
                        If monkeyDocument.Docs Is Nothing OrElse monkeyDocument.Docs = "" Then
                            monkeyDocument.Docs = getnewcomment()
                        End If
                    ElseIf l.StartsWith("Function ", StringComparison.InvariantCultureIgnoreCase) Then
                        ' Mid(l, 10) skips "Function ". The name is looked up in the current class
                        ' first and then among the module's own children.
                        Dim a = LoadAClassItem(UltraStrings.MTrim(Mid(l, 10)), currentclass)
                        If a Is Nothing Then a = LoadAClassItem(UltraStrings.MTrim(Mid(l, 10)), monkeyDocument)
                        If a IsNot Nothing Then
                            If a.Docs Is Nothing OrElse a.Docs = "" Then
                                a.Docs = getnewcomment()
                            End If
                        End If
                    ElseIf l.StartsWith("Global ", StringComparison.InvariantCultureIgnoreCase) Then
                        Dim a = LoadAClassItem(UltraStrings.MTrim(Mid(l, 8)), currentclass)
                        If a Is Nothing Then a = LoadAClassItem(UltraStrings.MTrim(Mid(l, 8)), monkeyDocument)
                        If a IsNot Nothing Then
                            If a.Docs Is Nothing OrElse a.Docs = "" Then
                                a.Docs = getnewcomment()
                            End If
                        End If
                    ElseIf l.StartsWith("Const ", StringComparison.InvariantCultureIgnoreCase) Then
                        Dim a = LoadAClassItem(UltraStrings.MTrim(Mid(l, 7)), currentclass)
                        If a Is Nothing Then a = LoadAClassItem(UltraStrings.MTrim(Mid(l, 7)), monkeyDocument)
                        If a IsNot Nothing Then
                            If a.Docs Is Nothing OrElse a.Docs = "" Then
                                a.Docs = getnewcomment()
                            End If
                        End If
                    ElseIf l.StartsWith("Method ", StringComparison.InvariantCultureIgnoreCase) Then
                        ' Methods and fields are looked up only in the current class, with no
                        ' fallback to module level.
                        Dim a = LoadAClassItem(UltraStrings.MTrim(Mid(l, 8)), currentclass)
                        If a IsNot Nothing Then
                            If a.Docs Is Nothing OrElse a.Docs = "" Then
                                a.Docs = getnewcomment()
                            End If
                        End If
                    ElseIf l.StartsWith("Field ", StringComparison.InvariantCultureIgnoreCase) Then
                        Dim a = LoadAClassItem(UltraStrings.MTrim(Mid(l, 7)), currentclass)
                        If a IsNot Nothing Then
                            If a.Docs Is Nothing OrElse a.Docs = "" Then
                                a.Docs = getnewcomment()
                            End If
                        End If
                    End If
                End If
            End While
            ' The reader is closed before the underlying stream it wraps.
            sr.Close()
            sfs.Close()
        End Sub

        ''' <summary>
        ''' Keeps the leading run of letters, digits, '_' and '.', so "mod.Foo&lt;T&gt; Extends Bar"
        ''' becomes "mod.Foo". It then returns the first class or interface child whose ModulePath
        ''' and Shortname, joined by a dot, equal that text, or Nothing.
        ''' </summary>
        Private Shared Function LoadAClass(ClassName As String, document As KeyWord) As KeyWord
            Dim I = 0
            While I < ClassName.Length
                Select Case AscW(ClassName(I))
                    Case Asc("a"c) To Asc("z"c), Asc("A"c) To Asc("Z"c), Asc("0"c) To Asc("9"c), Asc("_"c), Asc("."c)
                        I += 1
                    Case Else
                        Exit While
                End Select
            End While
            ClassName = ClassName.Substring(0, I)
            For Each cls In document.Children
                If cls.Kind = eKeywordType.Class OrElse cls.Kind = eKeywordType.Interface Then
                    If cls.ModulePath & "." & cls.Shortname = ClassName Then Return cls
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns Nothing when there is no parent. Otherwise it keeps the leading identifier,
        ''' without dots, so "Draw:Int(x:Float)" becomes "Draw", and returns the first child with
        ''' that Shortname, so overloads all resolve to the first.
        ''' </summary>
        Private Shared Function LoadAClassItem(ItemName As String, ParentClass As KeyWord) As KeyWord
            If ParentClass Is Nothing Then Return Nothing
            Dim items = New System.Text.StringBuilder(100)
            items.Clear()
            Dim I = 0
            While I < ItemName.Length
                Select Case AscW(ItemName(I))
                    Case Asc("a"c) To Asc("z"c), Asc("A"c) To Asc("Z"c), Asc("0"c) To Asc("9"c), Asc("_"c)
                        I += 1
                    Case Else
                        Exit While
                End Select
            End While

            ItemName = ItemName.Substring(0, I)
            For Each cls In ParentClass.children
                If cls.Shortname = ItemName Then Return cls
            Next
            Return Nothing
        End Function
    End Class
End Namespace
