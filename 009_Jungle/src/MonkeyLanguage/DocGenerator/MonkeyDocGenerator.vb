' Turns the documentation blocks of a source document into one HTML page. DocumentFile must run
' first: it calls InternalDefs and scans the text for #rem blocks. It keeps at most one header and
' one footer, and attaches each summary block to the keyword declared on the next non-blank line.
' Any error shows a message, jumps the editor to the line and stops without writing output.
' GenerateHtml then builds the page body from the keyword tree through subList, DocumentClass and
' DocumentFunction, expands BB-style tags with CompileBCodes and ReplaceIO, and fills the
' docs.html template from the application folder.
Imports System.Text
Imports JungleCore
Imports Jungle.MonkeyLanguage

Namespace MonkeyLanguage.DocGenerator
Module MonkeyDocGenerator
    ''' <summary>
    ''' Pixel width of the label column (Description, Returns, Details, Table of contents) in every
    ''' detail table.
    ''' </summary>
    Private Const withsize As Integer = 90

    Public Sub DocumentFile(ByVal File As MonkeyLanguageDocument)
        'Lo primero es generar las definiciones internas de los doctypes
        File.InternalDefs()
        'Reseteo los datos globales
        Dim MyReader As New System.IO.StringReader(File.TextSource.Text)
        ' Zero-based index of the line being handled. It also advances inside the #rem loop, so
        ' after a block it points at the #end line, and the messages add 1 to give a one-based
        ' number.
        Dim LineNum As Integer = 0
        ' Text of the latest summary block, waiting for the declaration it belongs to. Blank lines
        ' leave it pending; any other line consumes or discards it.
        Dim RemData As String = ""
        Dim footer As String = ""
        Dim header As String = ""
        While MyReader.Peek <> -1
            Dim OrgLine As String = MyReader.ReadLine
            ' The trailing space lets a bare '#rem' or '#end' match the StartsWith tests below
            ' while '#remark' does not, and the checks further down treat a line equal to " " as
            ' blank.
            Dim line As String = MTrim(OrgLine.ToLowerInvariant) & " "

            ' Stays summary unless the block's first line says header: or footer:.
            Dim BlockType As datatype = datatype.summary
            If (line.StartsWith("#rem ")) Then
                'Ha iniciado bloque de remark. Se copia hasta que encuentre el próximo #end
                Dim firstline As Boolean = True
                Dim HasInternalData As Boolean = False
                Dim RemDataBuilder As New System.Text.StringBuilder
                ' Reads up to and including the #end line, or to the end of the text if none
                ' comes; the line right after #rem is the block's first line.
                While Not line.StartsWith("#end ") And MyReader.Peek <> -1
                    OrgLine = MyReader.ReadLine
                    line = MTrim(OrgLine.ToLowerInvariant) & " "
                    ' Only the line right after #rem can carry a kind prefix. A block whose first
                    ' line has none of the three prefixes collects nothing, so its RemData ends up
                    ' empty and the block is ignored.
                    If firstline Then
                        OrgLine = MTrim(OrgLine)
                        ' For summary: firstline is still True at the Append test below, so the
                        ' prefix line itself is not stored and the description starts on the next
                        ' line.
                        If OrgLine.ToLowerInvariant.StartsWith("summary:") Then
                            HasInternalData = True
                            BlockType = datatype.summary 'Is allready like this but for readibility
                        ElseIf OrgLine.ToLowerInvariant.StartsWith("header:") Then
                            HasInternalData = True
                            firstline = False
                            ' Mid is one-based, so position 8 is the first character after the
                            ' seven-letter prefix, and the rest of that line is kept as the
                            ' block's first stored line.
                            OrgLine = MTrim(Mid(OrgLine, 8))
                            BlockType = datatype.header
                        ElseIf OrgLine.ToLowerInvariant.StartsWith("footer:") Then
                            HasInternalData = True
                            OrgLine = MTrim(Mid(OrgLine, 8))
                            firstline = False
                            BlockType = datatype.footer
                        End If
                    End If
                    ' The #end line is never stored. Each stored line keeps its original case and
                    ' gets a line break, which CompileBCodes later turns into <br />.
                    If HasInternalData And Not line.StartsWith("#end ") And Not firstline Then RemDataBuilder.Append(OrgLine & vbNewLine)
                    firstline = False
                    LineNum += 1
                End While
                RemData = RemDataBuilder.ToString
                'Etiquetas de nada
                If BlockType <> datatype.header Then
                    If BlockType = datatype.footer Then
                        If footer <> "" Then
                            ' & binds looser than +, so LineNum + 1 is added before concatenation,
                            ' giving the one-based number of the #end line.
                            IOUtils.Msg("Documentation compilation error. Document has two footer directives at line: " & LineNum + 1)
                            ' Point takes the zero-based LineNum. Leaving the Sub skips
                            ' GenerateHtml, so nothing is written for a document with errors.
                            Padre.Jumps.JumpTo(File.FileName, New Point(0, LineNum), JumpManager.JumpPosition.Centered, True)
                            RemData = ""
                            Exit Sub
                        Else
                            footer = RemData
                            RemData = ""
                        End If
                    End If

                Else
                    If header <> "" Then
                        IOUtils.Msg("Documentation compilation error. Document has two header directives at line: " & LineNum + 1)
                        Padre.Jumps.JumpTo(File.FileName, New Point(0, LineNum), JumpManager.JumpPosition.Centered, True)
                        RemData = ""
                        Exit Sub
                    Else
                        header = RemData
                        RemData = ""
                    End If

                End If
            ElseIf line <> " " AndAlso RemData <> "" Then
                'Se supone que es una línea con definción.
                'La busco
                Dim KW As KeyWord = FindItemAt(LineNum + 1, File.DocKeywords)
                If KW IsNot Nothing Then
                    ' DocumentClass and DocumentFunction show GetAdditionalRemData as the Details
                    ' row.
                    KW.SetAdditionalRemData(RemData)
                    RemData = ""
                Else
                    'No se encontró la declaración
                    IOUtils.Msg("Documentation compilation error. A valid keyword declaration was expected at line: " & LineNum + 1)
                    Padre.Jumps.JumpTo(File.EditorControl.Document.FileName, New Point(0, LineNum), JumpManager.JumpPosition.Centered, True)
                    RemData = ""
                    Exit Sub
                End If
            ElseIf line <> " " Then
                RemData = ""

            End If
            LineNum += 1

        End While

        'Ok al fin compilo.- Debo generar el HTML
        GenerateHtml(File, header, footer)

    End Sub

    ''' <summary>
    ''' Builds the output path from GetFolder's result followed by '.docs\', the short file name and
    ''' '.html'. A failure to create the folder is only reported, and the path is still returned.
    ''' </summary>
    Public Function GetHtmlFile(ByVal doc As KeyWord) As String
        Dim TargetDir As String = doc.DefinitionFile
        TargetDir = JungleCore.GetFolder(TargetDir)
        If Not System.IO.Directory.Exists(TargetDir) Then
            Try
                IO.Directory.CreateDirectory(TargetDir)
            Catch ex As Exception
                IOUtils.Msg("Could not create the documentation folder. " & ex.Message)
            End Try
        End If
        Return TargetDir & ".docs\" & JungleCore.GetShortFileName(doc.DefinitionFile) & ".html"
    End Function
    ''' <summary>
    ''' Needs DocumentFile to have filled header, footer and the keyword Docs. It writes nothing
    ''' when nothing is documented or when the template or target file cannot be opened.
    ''' </summary>
    Private Sub GenerateHtml(ByVal File As MonkeyLanguageDocument, ByVal header As String, ByVal footer As String)
        'Debo generar el sistema de archivos para la documentación
        'La documentación debe aparecer en la carpeta pkgname/.doc/
        'No podría guardarla en la carpeta por un posible conflicto con la raiz
        If File.DocKeywords.Children Is Nothing Then
            Padre.DCConsole.AppendInfoText("The document dos not have documentation.")
            Exit Sub
        End If

        Dim HasDocs As Boolean = False
        ' When header and footer are both empty, the page is written only if some top-level
        ' keyword has Docs; Docs on nested keywords alone do not count.
        If header = footer And header = "" Then
            If File.DocKeywords.Children.Any(Function(KW As KeyWord) KW.Docs <> "") Then HasDocs = True
        Else
            HasDocs = True
        End If

        If Not HasDocs Then
            Padre.DCConsole.AppendInfoText("The document " & GetShortFileName(File.FileName) & " does not have documentation.")
            Exit Sub
        End If
        Dim HTMLFile As String = GetHtmlFile(File.DocKeywords)

        Dim TargetDir As String = JungleCore.GetFolder(HTMLFile)

        ' The stylesheet is copied next to the HTML file, replacing any older copy.
        My.Computer.FileSystem.CopyFile(AppPath() & "\style.css", TargetDir & "style.css", True)

        Dim Modf As String = ""
        ' Chooses the page title: the short file name for a stand-alone document, otherwise the
        ' module path.
        If File.IsStandAlone Then
            Modf = JungleCore.GetShortFileName(File.FileName)
        Else
            Modf = File.DocKeywords.ModulePath
        End If
        Dim contents As New StringBuilder
        contents.Append("<h3>" & Modf & "</h3>")
        If header <> "" Then contents.Append(CompileBCodes(header))


        contents.Append("<h3>Table of contents:</h3>")



        ' The table of contents is built before the sort below, so it follows the children's
        ' current order while the detail sections follow KeywordComparer order. Local keywords get
        ' detail sections but no contents entry.
        subList(File.DocKeywords, eKeywordType.Class, "Classes:", contents)
        subList(File.DocKeywords, eKeywordType.Interface, "Interfaces:", contents)
        subList(File.DocKeywords, eKeywordType.Function, "Functions:", contents)
        subList(File.DocKeywords, eKeywordType.Const, "Constants:", contents)
        subList(File.DocKeywords, eKeywordType.Global, "Globals:", contents)

        If File.DocKeywords.Children IsNot Nothing Then
            File.DocKeywords.Children.Sort(New KeywordComparer)
        End If

        For Each Keyword As KeyWord In File.DocKeywords.Children
            If Keyword.Docs <> "" Then
                Select Case Keyword.Kind
                    Case eKeywordType.Class, eKeywordType.Interface
                        DocumentClass(Keyword, contents)
                    Case eKeywordType.Function, eKeywordType.Local, eKeywordType.Global, eKeywordType.Const
                        DocumentFunction(Keyword, contents, False)
                End Select
            End If
        Next Keyword
        ' The template is opened read-only with ReadWrite sharing. A Nothing stream counts as an
        ' I/O failure, and the page is not written.
        Dim intout As IO.FileStream = Persistence.SecureFileStream(AppPath() & "\docs.html",
                                                                   System.IO.FileMode.Open,
                                                                   System.IO.FileAccess.Read,
                                                                   System.IO.FileShare.ReadWrite)
        If intout Is Nothing Then
            IOUtils.Msg("Could not load the HTML template document due a system I/O error.")
            Exit Sub
        End If
        Dim outs As New System.IO.StreamReader(intout)
        Dim template As String = outs.ReadToEnd
        outs.Close()
        intout.Close()

        ' The compiled footer goes at the end of the body; the template's own %footer% slot gets
        ' the fixed generator notice below.
        If footer <> "" Then contents.Append("<br>" & CompileBCodes(footer))

        ' Placeholders are matched literally and case-sensitively, including the spelling
        ' %tittle%.
        template = template.Replace("%contents%", contents.ToString)

        template = template.Replace("%tittle%", Modf)
        template = template.Replace("%footer%",
                                    "This document was generated using the " &
                                    "<a href=""http://www.ide-home.example/"">Jungle IDE</a> document generator version 16.06.22-A"
                                    )

        ' FileMode.Create replaces an existing page, and FileShare.None keeps other openers out
        ' while it is written.
        Dim ins As IO.FileStream = Persistence.SecureFileStream(HTMLFile,
                                                                IO.FileMode.Create,
                                                                IO.FileAccess.Write,
                                                                System.IO.FileShare.None)


        If ins Is Nothing Then
            IOUtils.Msg("Could not save the HTML document due a system I/O error.")
            Exit Sub
        End If

        Dim myout As New System.IO.StreamWriter(ins)
        myout.Write(template)
        myout.Close()
        ins.Close()
    End Sub

    ''' <summary>
    ''' Appends one titled list of the documented children of the given kind. The list is built in a
    ''' separate builder and appended only if at least one child qualified, so an empty section
    ''' leaves no heading or &lt;ul&gt;.
    ''' </summary>
    Public Sub subList(ByVal parent As KeyWord, ByVal kind As eKeywordType, ByVal header As String, ByVal TargetStringBuilder As StringBuilder)
        If parent.Children IsNot Nothing Then
            Dim Sub1 As New StringBuilder
            Sub1.Append(header & "<br>")
            Sub1.Append("<ul>")
            Dim done As Boolean = False
            For Each kw As KeyWord In parent.Children
                If Not (kw.Docs = "" Or kw.Kind <> kind) Then
                    'Puedo documentar
                    Sub1.Append("<li><a href='#" & kw.DefinitionLine & kw.Shortname & "'>" & kw.Shortname & "</a> <i>( " & ParseOps(kw.Declaration) & " ) </i> </li>")
                    done = True
                End If
            Next kw
            Sub1.Append("</ul>")
            If done Then TargetStringBuilder.Append(Sub1)
        End If
    End Sub
    ''' <summary>
    ''' Escapes declarations and Docs text for HTML; unlike CompileBCodes, it leaves BB-style tags
    ''' as literal text.
    ''' </summary>
    Public Function ParseOps(ByVal Text As String) As String
        ' "&" must be replaced first, or the "&" in "&lt;" would become "&amp;lt;".
        Return Text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")
    End Function
    ''' <summary>
    ''' Writes one table per class or interface with the declaration, the description and optional
    ''' Details from the block text, followed by a nested contents list and a sub-table for each
    ''' documented member.
    ''' </summary>
    Private Sub DocumentClass(ByVal kw As KeyWord, ByVal Contents As StringBuilder)
        Contents.Append("<table style='width: 100%' id=" & kw.DefinitionLine & kw.Shortname & ">")
        'Definición de la variable
        Contents.Append("<tr id=" & kw.Shortname & ">")
        Contents.Append("<td class='tablehead' colspan='2'>" & ParseOps(kw.Declaration) & "</td>")
        Contents.Append("</tr>")
        'La descripción
        Contents.Append("<tr>")
        Contents.Append("<td style='width:" & withsize & "px'>Description:</td><td>" & ParseOps(kw.Docs) & "</td>")
        Contents.Append("</tr>")
        'Busco otro tipo de data
        Dim OtherThings As String = kw.GetAdditionalRemData
        If OtherThings <> "" Then
            'Imprimo.
            Contents.Append("<tr>")
            Contents.Append("<td style='width:" & withsize & "px'>Details:</td>")
            OtherThings = CompileBCodes(OtherThings)
            Contents.Append("<td>" & OtherThings & "</td>")
            Contents.Append("</tr>")
        End If
        If kw.Children IsNot Nothing Then
            ' Unlike at the top level, children are sorted before the contents list, so here both
            ' the list and the member sections use KeywordComparer order.
            kw.Children.Sort(New KeywordComparer)
            'Tiene hijos
            Contents.Append("<tr>")
            Contents.Append("<td style='width:" & withsize & "px'>Table of contents:</td>")
            Contents.Append("<td>")
            subList(kw, eKeywordType.Function, "Functions:", Contents)
            subList(kw, eKeywordType.Method, "Methods:", Contents)
            subList(kw, eKeywordType.Const, "Constants:", Contents)
            subList(kw, eKeywordType.Field, "Fields:", Contents)
            subList(kw, eKeywordType.Global, "Globals:", Contents)
            Contents.Append("</td>")
            Contents.Append("</tr>")
            'Ahora debo listas las funciones y demás
            For Each kw1 As KeyWord In kw.Children
                If kw1.Docs <> "" Then
                    Select Case kw1.Kind
                        ' Field children appear in the contents list but get no section here,
                        ' while Local children get a section but no list entry.
                        Case eKeywordType.Method, eKeywordType.Function, eKeywordType.Local, eKeywordType.Global, eKeywordType.Const
                            Contents.Append("<tr><td colspan='2'>")
                            DocumentFunction(kw1, Contents, True)
                            Contents.Append("</td></tr>")
                    End Select
                End If
            Next kw1
        End If
        Contents.Append("</table><br />")
    End Sub
    ''' <summary>
    ''' InsideClass only switches the table and header CSS classes; the rows are the same.
    ''' </summary>
    Private Sub DocumentFunction(ByVal kw As KeyWord, ByVal Contents As StringBuilder, ByVal InsideClass As Boolean)

        If InsideClass Then
            Contents.Append("<table style='width: 100%' class = 'subtable'>")
        Else
            Contents.Append("<table style='width: 100%'>")
        End If

        ' This id is the target of the links written by subList.
        Contents.Append("<tr id=" & kw.DefinitionLine & kw.Shortname & ">")
        'funcion simple sin nada especial
        If InsideClass Then
            Contents.Append("<td class='subtablehead' colspan='2' id=" & kw.Shortname & ">" & ParseOps(kw.Declaration) & "</td>")
        Else
            Contents.Append("<td class='tablehead' colspan='2' id=" & kw.Shortname & ">" & ParseOps(kw.Declaration) & "</td>")
        End If
        Contents.Append("</tr>")

        Contents.Append("<tr>")
        Contents.Append("<td style='width:" & withsize & "px'>Description:</td><td>" & ParseOps(kw.Docs) & "</td>")
        Contents.Append("</tr>")

        Select Case kw.Kind
            Case eKeywordType.Function, eKeywordType.Method
                ' Parses as (lowercase name = "new") = False, so a member named New in any case
                ' gets no Returns row; the row also needs a non-empty UnlexedReturns.
                If kw.UnlexedReturns <> "" And kw.Shortname.ToLowerInvariant = "new" = False Then
                    Contents.Append("<tr>")
                    Contents.Append("<td style='width:" & withsize & "px'>Returns:</td><td>" & ParseOps(kw.UnlexedReturns) & "</td>")
                    Contents.Append("</tr>")
                End If
        End Select

        'Busco otro tipo de data
        Dim OtherThings As String = kw.GetAdditionalRemData
        If OtherThings <> "" Then
            'Imprimo.
            Contents.Append("<tr>")
            Contents.Append("<td style='width:" & withsize & "px'>Details:</td>")
            OtherThings = CompileBCodes(OtherThings)
            Contents.Append("<td>" & OtherThings & "</td>")
            Contents.Append("</tr>")
        End If

        Contents.Append("</table>")
    End Sub



    ''' <summary>
    ''' Depth-first search of the keyword tree: the root first, then each child in list order before
    ''' its own children. The first match wins, and Nothing means no keyword starts on that line.
    ''' </summary>
    Private Function FindItemAt(ByVal LineNum As Integer, ByVal KW As KeyWord) As KeyWord
        If KW.DefinitionLine = LineNum Then Return KW
        If KW.Children Is Nothing Then Return Nothing
        For Each SKW As KeyWord In KW.Children
            If SKW.DefinitionLine = LineNum Then
                Return SKW
            ElseIf SKW.Children IsNot Nothing Then
                Dim tmp As KeyWord = FindItemAt(LineNum, SKW)
                If tmp IsNot Nothing Then
                    Return tmp
                End If
            End If
        Next SKW
        Return Nothing
    End Function


    ''' <summary>
    ''' Escaping runs first, so user text cannot produce tags; only the tags made by the
    ''' replacements below are real HTML. Tags match only in exact lowercase.
    ''' </summary>
    Private Function CompileBCodes(ByVal Text As String) As String
        'Solving codes
        Dim Contents As String = Text.Replace("&", "&amp;")
        Contents = Contents.Replace("<", "&lt;")
        Contents = Contents.Replace(">", "&gt;")

        ' [code] spans become the control characters 3 and 4, so ReplaceIO can leave their
        ' contents untouched; they turn into <pre> and </pre> at the end.
        Contents = Contents.Replace("[code]", Chr(3))
        Contents = Contents.Replace("[/code]", Chr(4))

        Contents = ReplaceIO(Contents, "[b]", "<b>", Chr(3), Chr(4))
        Contents = ReplaceIO(Contents, "[/b]", "</b>", Chr(3), Chr(4))
        Contents = ReplaceIO(Contents, "[i]", "<i>", Chr(3), Chr(4))
        Contents = ReplaceIO(Contents, "[/i]", "</i>", Chr(3), Chr(4))
        Contents = ReplaceIO(Contents, "[*]", "<li>", Chr(3), Chr(4))
        Contents = ReplaceIO(Contents, "[list]", "<ul>", Chr(3), Chr(4))
        Contents = ReplaceIO(Contents, "[/list]", "</ul>", Chr(3), Chr(4))
        Contents = ReplaceIO(Contents, "[br]", "<br />", Chr(3), Chr(4))
        Contents = ReplaceIO(Contents, "[quote]", "<blockquote>", Chr(3), Chr(4))
        Contents = ReplaceIO(Contents, "[/quote]", "</blockquote>", Chr(3), Chr(4))

        Dim Here As Integer = InStr(Contents, "[a ")
        Dim iter As Integer = 0
        ' The counter caps the loop at 1000 links.
        While Here > 0 And iter < 1000
            Dim Start As Integer = Here
            Here = Here + 1
            Dim ch As Char = Contents(Here)
            While Here < Contents.Length - 1 And ch <> "]"
                Here += 1
                ch = Contents(Here)
            End While
            Contents = Left(Contents, Start - 1) & "<a href='" & Mid(Contents, Start + 3, Here - Start - 2) & "'>" & Mid(Contents, Here + 2)
            iter += 1
            Here = InStr(Contents, "[a ")
        End While
        Contents = ReplaceIO(Contents, "[/a]", "</a>", Chr(3), Chr(4))


        Contents = Contents.Replace(Chr(3), "<pre>")
        Contents = Contents.Replace(Chr(4), "</pre>")
        ' Line breaks become <br />, and the following replacements drop the break right after
        ' block tags to avoid extra blank lines.
        Contents = Contents.Replace(vbNewLine, "<br />")
        Contents = Contents.Replace("<pre><br />", "<pre>")
        Contents = Contents.Replace("</li><br />", "</li>")
        Contents = Contents.Replace("<ul><br />", "<ul>")
        Contents = Contents.Replace("</ul><br />", "</ul>")
        Contents = Contents.Replace("<blockquote><br />", "<blockquote>")
        Contents = Contents.Replace("</blockquote><br />", "</blockquote>")


        Return Contents
    End Function

    ''' <summary>
    ''' Applies one Replace only outside spans opened by chin and closed by chout. Text is buffered:
    ''' on chin the buffer is flushed with the replacement, on chout it is flushed unchanged, and
    ''' the marker characters stay in the output. An unclosed span runs to the end, and find text
    ''' that straddles a marker is not matched. For "a[b]" &amp; Chr(3) &amp; "[b]" &amp; Chr(4),
    ''' only the first [b] becomes &lt;b&gt;.
    ''' </summary>
    Private Function ReplaceIO(ByVal Str As String, ByVal find As String, ByVal replace As String, ByVal chin As Char, ByVal chout As Char) As String
        ' With no span at all, a plain replace is enough.
        If InStr(Str, chin) = 0 Then
            Return Str.Replace(find, replace)
        End If
        Dim result As New System.Text.StringBuilder
        Dim intemp As New System.Text.StringBuilder
        Dim isin As Boolean = False
        For i As Integer = 0 To Str.Length - 1
            Dim ch As Char = Str(i)
            If ch = chin Then
                If Not isin Then
                    result.Append(intemp.ToString.Replace(find, replace))
                    intemp.Clear()
                    isin = True
                End If
            End If
            If ch = chout Then
                If isin Then
                    result.Append(intemp)
                    intemp.Clear()
                    isin = False
                End If
            End If
            intemp.Append(ch)
        Next i
        If intemp.Length > 0 Then
            If isin Then
                result.Append(intemp)
                intemp.Clear()
                isin = False
            Else
                result.Append(intemp.ToString.Replace(find, replace))
                intemp.Clear()
                isin = False
            End If
        End If
        Return result.ToString
    End Function



    ''' <summary>
    ''' Kind of a #rem block, chosen from the prefix of its first line.
    ''' </summary>
    Public Enum datatype
        summary = 0
        header = 1
        footer = 2
    End Enum
End Module
End Namespace
