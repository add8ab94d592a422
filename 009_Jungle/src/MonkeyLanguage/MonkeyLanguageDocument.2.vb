' Reacts to edits of a Monkey source document in three ways: it tells the background compiler
' which compilation clusters must rebuild, it reparses the text into a keyword tree, and it drives
' code completion from key presses. InternalDefs fills a MonkeyParserData with a module name and a
' dotted context path taken from the file's location. It hands that data to
' MonkeyDocParser.ParseDoc, swaps in the resulting keywords, and then refreshes the combos,
' highlighting, tree, marks list and analytics. Before each parse it clears the keyword caches of
' the other open Monkey documents and the shared module-scope cache. Key-press handling reads the
' caret line and, depending on the typed character and the preceding word, fills or shows
' completion lists through Intellisenser.
Imports System.Text
Imports QWhale.Common
Imports QWhale.Syntax
Imports QWhale.Editor
Imports QWhale.Editor.Utils
Imports Jungle.Collections
Imports JungleCore

Namespace MonkeyLanguage

	Partial Friend Class MonkeyLanguageDocument
		Inherits BaseLanguage

		'----------------- INTERNAL PARSE ----------------------------------

		Overrides Sub EV_NotifyBackgroundCompiler()
			' The base notification runs first, then the cluster bookkeeping below.
			MyBase.EV_NotifyBackgroundCompiler()
			' A stand-alone file compiles on its own, so it gets a cluster keyed by its own file
			' name, created the first time it is needed.
			If IsStandAlone Then
				If Not Padre.DCBackgroundCompiler.HasCluster(Me.FileName) Then
					Padre.DCBackgroundCompiler.AddCompilationCluster(Me.FileName)
				End If
				Padre.DCBackgroundCompiler.NeedRecompilation(Me.FileName)
			Else
				' Inside a solution, each main file is checked to see whether this document
				' belongs to its build.
				For Each pFileName As String In Padre.DCSolutionExplorer.ListMainFiles
					' The trailing backslash is removed so the name matches the key under which
					' the document is loaded.
					If pFileName.EndsWith("\") Then pFileName = Left(pFileName, Len(pFileName) - 1)
					Dim MainFile As BaseLanguage = DocCollection.GetFileLoaded(pFileName)
					' Main files that are not loaded, have no build mode, or whose build mode is
					' "bypass" are skipped.
					If MainFile IsNot Nothing AndAlso MainFile.CompilerConfiguration.BuildMode IsNot Nothing AndAlso Not UltraStrings.StrEquals(MainFile.CompilerConfiguration.BuildMode, "bypass", -1) Then
						' Editing the main file itself triggers a direct recompilation request.
						If UltraStrings.StrEquals(MainFile.FileName, Me.FileName, -1) Then
							Padre.DCBackgroundCompiler.NeedRecompilation(pFileName)
						Else
							Dim pDoc As MonkeyLanguageDocument = TryCast(MainFile, MonkeyLanguageDocument)
							If pDoc IsNot Nothing Then
								' For any other main file, its module scope lists the files it
								' pulls in, and this document is looked up among them.
								Dim DepFiles As Dictionary(Of String, KeyWord) = Intellisenser.GetModulesScope(pDoc.DocKeywords, Nothing)
								For Each ModuleFile As String In DepFiles.Keys
									If UltraStrings.StrEquals(ModuleFile, Me.FileName, -1) Then
										Dim MainCluster As MonkeyCompilationCluster = Padre.DCBackgroundCompiler.GetClusterByName(pFileName)
										If MainCluster IsNot Nothing Then
											MainCluster.CompilationNeeded = True
											' This leaves only the module-file loop, so the
											' remaining main files are still checked.
											Exit For
										End If
									End If
								Next
							End If
						End If
					End If
				Next
			End If
		End Sub

		Public Overrides Sub Ev_DocumentEdited()
			MyBase.Ev_DocumentEdited()
		End Sub

		''' <summary>
		''' Parses the whole document and rebuilds everything that depends on the keyword tree; the
		''' order matters because highlighting and the tree read the new DocKeywords.
		''' </summary>
		Overrides Sub InternalDefs()
			' The old tree is kept so that imports and top-level names can be compared after
			' parsing.
			Dim PrevKeywords As KeyWord = Me.DocKeywords
			' A failure while evicting the file from the compilation cache is ignored so that
			' parsing still runs.
			Try
				MonkeyCompilationCluster.filesCache.RemoveFileFromCache(Me.FileName)
			Catch
			End Try
			GetMemberCache = False
			EraseIntelligentListCache = True
			' The old renderer cache is kept while a fresh one, sized to the current line count,
			' replaces it.
			PrevRendererCache = RendererCache
			RendererCache = New RendererTokenCache(TextSource.Lines.Count)
			If Me.EditorOpen Then
				Padre.StatusBar1.Text = "Parsing..."
			End If
			'------------------------------------
			Me.DoingInternal = True
			' Other Monkey documents may hold cached lookups into this file's old keywords, so
			' their caches are cleared.
			For Each PDoc As BaseLanguage In DocCollection.Files
				If PDoc IsNot Nothing Then
					Dim PMonkeyDoc As MonkeyLanguageDocument = TryCast(PDoc, MonkeyLanguageDocument)
					If PMonkeyDoc IsNot Nothing Then
						If PMonkeyDoc IsNot Me Then
							If PMonkeyDoc.DocKeywords IsNot Nothing Then PMonkeyDoc.DocKeywords.ClearCaches()
						End If
					End If
				End If
			Next
			Intellisenser.DeleteModulesScopeCache()
			Dim Data As MonkeyParserData = New MonkeyParserData()
			Data.Text = Me.TextSource.Text
			Data.KeywordResult = New KeyWord()
			' For a module, the context path comes from the path under the modules folder. For
			' example, "mojo\graphics.monkey" gives the module name "graphics" and the context
			' path "mojo".
			If IAmModule() = True Then
				Data.ContextPath = Mid(Me.FileName, Len(MonkeyLoader.MonkeyLocation + "\modules\") + 1)
				Data.ModuleName = UltraStrings.GetShortFileName(Data.ContextPath)
				If Len(Data.ContextPath) - Len(Data.ModuleName) - 1 >= 0 Then
					Data.ContextPath = Left(Data.ContextPath, Len(Data.ContextPath) - Len(Data.ModuleName) - 1)
				Else
					Data.ContextPath = ""
				End If
				Data.ModuleName = Left(Data.ModuleName, InStr(Data.ModuleName, ".") - 1)
				Data.ContextPath = Data.ContextPath.Replace("\", ".")
				Data.ContextPath = Data.ContextPath.Replace("/", ".")
			ElseIf IsStandAlone = True Then
				' A stand-alone document has no path context, so "$" plus its GUID gives it a
				' module name unique to this document.
				Data.ModuleName = "$" + Me.GuID.ToString
			Else
				' A solution file's module name is its short name up to the first dot; the context
				' path starts as the full file name.
				Data.ModuleName = UltraStrings.GetShortFileName(Me.FileName)
				If InStr(Data.ModuleName, ".") > 0 Then
					Data.ModuleName = Left(Data.ModuleName, InStr(Data.ModuleName, ".") - 1)
				End If
				Data.ContextPath = Me.FileName
				Dim MainFileFolder As String = StartUp.Padre.DCSolutionExplorer.Solution.GetMainFileFromFileName(Me.FileName)
				MainFileFolder = UltraStrings.GetFolder(MainFileFolder)
				If MainFileFolder.Length > 0 Then
					' The path is cut to start at the last character of the main file's folder, so
					' the file's subfolders follow that first character.
					Data.ContextPath = Mid(Data.ContextPath, Len(MainFileFolder))
				End If
				' The first split element (the leftover before the first backslash) and the last
				' one (the file name) are dropped, and the folders in between are joined with
				' dots. For example, "\sub\deep\x.monkey" gives "sub.deep", while a file directly
				' in the main folder gives "".
				Dim DirArr() As String = Data.ContextPath.Split("\"c)
				If UBound(DirArr) > 1 Then
					Dim cc As Boolean = False
					For cdir As Integer = 1 To UBound(DirArr) - 1
						If cc = False Then
							Data.ContextPath = DirArr(cdir)
							cc = True
						Else
							Data.ContextPath = Data.ContextPath + "." + DirArr(cdir)
						End If
					Next
				Else
					Data.ContextPath = ""
				End If
			End If

			Data.FileOnDisk = Me.FileName
			' The parser fills Data.KeywordResult, which then replaces the document's tree.
			MonkeyDocParser.ParseDoc(Data)
			Me.DocKeywords = Data.KeywordResult
			Me.LangToolsFillCombosFirstTime()
			Me.DoingInternal = False
			If Me.EditorOpen Then
				Padre.StatusBar1.Text = "Ready!"
			End If
			'----------------------RESOLV IMPORTS------------------------------
			If Me.EditorOpen Then
				' Highlighting is recomputed when there was no earlier tree, no earlier import
				' list, or a different number of imports.
				If PrevKeywords Is Nothing Then
					Me.GetHighLighting()
				ElseIf PrevKeywords.Imports Is Nothing Then
					Me.GetHighLighting()
				Else
					If PrevKeywords.Imports.Count <> DocKeywords.Imports.Count Then
						Me.GetHighLighting()
					Else
						' When the counts match, the imports and the top-level Class, Function,
						' Global, Const and Interface names are joined with "¿" into one string
						' each. Renaming a function changes the string, but editing a body does
						' not.
						Dim Oldimports As New Text.StringBuilder(512)
						Dim Newimports As New Text.StringBuilder(512)
						If PrevKeywords.Imports IsNot Nothing Then
							For Each Akw As ImportDef In PrevKeywords.Imports
								Oldimports.Append(Akw.Name + "¿")
							Next
						End If
						If PrevKeywords.Children IsNot Nothing Then

							For Each Akw As KeyWord In PrevKeywords.Children
								If Akw.Kind = eKeywordType.Class Or Akw.Kind = eKeywordType.Function Or Akw.Kind = eKeywordType.Global Or Akw.Kind = eKeywordType.Const Or Akw.Kind = eKeywordType.Global Or Akw.Kind = eKeywordType.Interface Then
									Oldimports.Append(Akw.Shortname + "¿")
								End If
							Next
						End If
						If DocKeywords.Imports IsNot Nothing Then
							For Each Akw As ImportDef In DocKeywords.Imports
								Newimports.Append(Akw.Name + "¿")
							Next
						End If
						If DocKeywords.Children IsNot Nothing Then
							For Each Akw As KeyWord In DocKeywords.Children
								If Akw.Kind = eKeywordType.Class Or Akw.Kind = eKeywordType.Function Or Akw.Kind = eKeywordType.Global Or Akw.Kind = eKeywordType.Const Or Akw.Kind = eKeywordType.Global Or Akw.Kind = eKeywordType.Interface Then
									Newimports.Append(Akw.Shortname + "¿")
								End If
							Next
						End If
						' Highlighting is only redone when the imports or the top-level names
						' actually changed.
						If Oldimports.ToString <> Newimports.ToString Then
							Me.GetHighLighting()
						End If
					End If
				End If
			End If

			'-----------------------------------------------------------------

			Padre.DcSuperTree1.NotifyChanges(Me)
			If Me.EditorOpen = True Then
				Me.EditorControl.Codigo2.Invalidate()
			End If
			Padre.DCMarksList.RefreshRequired = True
			' Analytics receive the file name, the new keyword tree and the current text.
			AdvancedAnalitics.StartAnalitics(FileName, DocKeywords, TextSource.Text)
		End Sub

		''' <summary>
		''' A file counts as a module when its path begins with the modules folder under
		''' MonkeyLocation.
		''' </summary>
		Function IAmModule() As Boolean
			Return UltraStrings.Begins(Me.FileName, MonkeyLoader.MonkeyLocation & "\modules\")
		End Function

		''' <summary>
		''' Loads the top-level declarations into the navigation combos when both the tree and the
		''' combo tool exist.
		''' </summary>
		Friend Sub LangToolsFillCombosFirstTime()
			If DocKeywords IsNot Nothing AndAlso DocKeywords.Children IsNot Nothing Then
				Dim DocCombos As ComboJumper = Me.GetComboJumper
				If DocCombos IsNot Nothing Then
					DocCombos.UpdateClasses(DocKeywords.Children)
				End If
			End If
		End Sub

		''' <summary>
		''' Returns Nothing when there is no language tool or when the tool is not a ComboJumper.
		''' </summary>
		Function GetComboJumper() As ComboJumper
			If Me.LangTool Is Nothing Then Return Nothing
			Return TryCast(Me.LangTool, ComboJumper)
		End Function

#Region "----------------- KEYS PRESSED --------------------- "

		Overrides Sub Ev_ProcessKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
			Dim TextBox As QWhale.Editor.SyntaxEdit = TryCast(sender, QWhale.Editor.SyntaxEdit)
			' Identifier characters are ASCII letters, digits and underscore.
			Dim IsValidChar As Func(Of Char, Boolean) = Function(K As Char) If((K >= "A"c AndAlso K <= "Z"c) OrElse (K >= "a"c AndAlso K <= "z"c) OrElse (K >= "0"c AndAlso K <= "9"c) OrElse K = "_"c, True, False)
			Me.EditorControl.getPrevWord()
			' Typing "[" closes a visible completion box.
			If e.KeyChar = "[" And Me.EditorControl.Codigo2.CodeCompletionBox.IsVisible Then Me.EditorControl.Codigo2.CodeCompletionBox.Close(True)
			' Predictive completion is on unless the "Monkey" preference page sets "Predictive"
			' otherwise.
			Dim AutoTooltips As Boolean = Preferences.Prefs.Page("Monkey").Value("Predictive", "True")
			If AutoTooltips Then
				' A list is requested only when the caret follows a word, the typed and preceding
				' characters are identifier characters, the box is hidden, and the line does not
				' start with a declaration keyword or "#". This keeps the list from popping up
				' while a new name is being typed.
				If Me.EditorControl.WordAtPos(EditorControl.Codigo2.Position.X - 1, EditorControl.Codigo2.Position.Y).Length >= 1 Then
					If IsValidChar(e.KeyChar) Then
						If Me.EditorControl.Codigo2.CodeCompletionBox.Visible = False Then
							Dim Ltext As String = Me.EditorControl.Codigo2.Source.Lines(Me.EditorControl.Codigo2.Position.Y)
							Dim LeftSide As String = JungleCore.UltraStrings.MTrim(Ltext)
							If ((Me.EditorControl.Codigo2.Position.X > 0 AndAlso IsValidChar(CChar(Mid(Ltext, Me.EditorControl.Codigo2.Position.X, 1)))) And (UltraStrings.Begins(LeftSide, "local ") = False AndAlso UltraStrings.Begins(LeftSide, "global ") = False AndAlso UltraStrings.Begins(LeftSide, "field ") = False AndAlso UltraStrings.Begins(LeftSide, "const ") = False AndAlso UltraStrings.Begins(LeftSide, "method ") = False AndAlso UltraStrings.Begins(LeftSide, "function ") = False AndAlso UltraStrings.Begins(LeftSide, "class ") = False AndAlso _
										   UltraStrings.Begins(LeftSide, "for local ") = False AndAlso UltraStrings.Begins(LeftSide, "#") = False)) Then
								Me.EV_RequestIntelligentList(e.KeyChar)
							End If
						End If
					End If
				End If
			End If
			' Typing ":" offers the class list, and no other key handling follows.
			If e.KeyChar = ":" Then
				If Me.ShowClassList(False, False, False, False) > 0 Then
					EditorControl.ShowCompletion(TryCast(sender, SyntaxEdit))
				End If
				Exit Sub
			ElseIf e.KeyChar = " "c Then
				' Tabs become spaces so column arithmetic on the line matches the caret.
				Dim WholeLine As String = Me.TextSource.Lines(TextBox.Position.Y).Replace(vbTab, " ")
				Dim PosX As Integer = TextBox.Position.X + 1
				Dim LastWord As String = ""
				Dim ii As Integer = 1
				' The loop walks left until it finds a non-empty word or reaches column 0.
				While LastWord = "" And Me.EditorControl.Codigo2.Position.X - ii > 0
					LastWord = Trim(Me.EditorControl.WordAtPos(Me.EditorControl.Codigo2.Position.X - ii, Me.EditorControl.Codigo2.Position.Y))
					ii += 1
				End While
				' Each keyword is matched in three spellings: lower case, capitalised and upper
				' case.
				If UltraStrings.CompStr(LastWord, "Import", "import", "IMPORT") Then
					If Me.KeyPressProcessImport(Left(WholeLine, PosX - 1), e.KeyChar) > 0 Then
						EditorControl.ShowCompletion(TextBox)
					End If
				ElseIf UltraStrings.CompStr(LastWord, "new", "New", "NEW") Then
					If Me.ShowClassList(False, False, True, True) > 0 Then
						EditorControl.ShowCompletion(TextBox)
					End If
				ElseIf UltraStrings.CompStr(LastWord, "method", "Method", "METHOD") Then
					' After "method", inherited methods not yet declared are offered for
					' overriding.
					Me.ShowSelfOverriding()
				ElseIf UltraStrings.CompStr(LastWord, "extends", "Extends", "EXTENDS") Then
					If Me.ShowClassList(False, True, False, False) > 0 Then
						EditorControl.ShowCompletion(TextBox)
					End If
				ElseIf UltraStrings.CompStr(LastWord, "implements", "Implements", "IMPLEMENTS") Then
					If Me.ShowClassList(True, True, True, False) > 0 Then
						EditorControl.ShowCompletion(TextBox)
					End If
				End If
			ElseIf e.KeyChar = "." Then
				Dim WholeLine As String = Me.TextSource.Lines(TextBox.Position.Y).Replace(vbTab, " ")
				Dim PosX As Integer = TextBox.Position.X + 1
				' A space is appended so that a line holding only "import" still matches "import
				' ".
				If UltraStrings.Begins(LTrim((WholeLine + " ")), "import ") Then
					If Me.KeyPressProcessImport(Left(WholeLine, PosX - 1), e.KeyChar) > 0 Then
						EditorControl.ShowCompletion(TextBox)
					End If
				Else
					' Otherwise only the first member request resolved at the caret is shown.
					Dim Requests As LinkedList(Of ElementRequest) = Me.GetMemeberKeyword(WholeLine, TextBox.Position, False, True)
					Dim FirstRequest As ElementRequest = Nothing
					If Requests IsNot Nothing AndAlso Requests.Count > 0 Then
						FirstRequest = Requests.First.Value
					End If
					If FirstRequest IsNot Nothing Then
						Me.IntellipromptShowItem(FirstRequest, 0)
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' Offers the methods of the parent types of the enclosing class or interface, leaving out
		''' those the class already declares.
		''' </summary>
		Sub ShowSelfOverriding()
			' The local scope at the caret line ends with its innermost keyword, which must be a
			' Class or an Interface.
			Dim LocalScope() As KeyWord = Intellisenser.GetLocalScope(Me.DocKeywords, Me.TextSource.Position.Y)
			If LocalScope IsNot Nothing AndAlso LocalScope.Length <> 0 Then
				Dim Latest As KeyWord = LocalScope(LocalScope.Length - 1)
				If Latest IsNot Nothing AndAlso Not (Latest.Kind <> eKeywordType.Class And Latest.Kind <> eKeywordType.Interface) Then
					Dim ActualScope As New List(Of KeyWord)
					Dim AgregateParent As New List(Of KeyWord)
					If Latest.Children IsNot Nothing Then
						ActualScope.AddRange(From member As KeyWord In Latest.Children Where member.Kind = eKeywordType.Method)
					End If
					If Latest.InheritsFrom IsNot Nothing Then
						For Each AParent As KeyWord In Latest.InheritsFrom
							' Each parent is resolved by name as if it were typed on the caret
							' line, then filled out before its methods are collected.
							Dim IC As LinkedList(Of ElementRequest) = Intellisenser.GetMemeberKeyword(Me, AParent.Shortname, New Point(AParent.Shortname.Length, Me.TextSource.Position.Y), False, False)
							If IC IsNot Nothing AndAlso IC.Count <> 0 AndAlso IC.First IsNot Nothing AndAlso IC.First.Value IsNot Nothing AndAlso IC.First.Value.RequestedItem IsNot Nothing Then
								Dim Result As KeyWord = IC.First.Value.RequestedItem
								Result = Intellisenser.FullFillDataProvider(Result, Me.DocKeywords)
								AgregateParent.AddRange(From child As KeyWord In Result.Children Where child.Kind = eKeywordType.Method)
							End If
						Next
					End If
					If CompletionList Is Nothing Then
						CompletionList = New System.Collections.Generic.LinkedList(Of AutoListITem)()
					End If
					' The shared completion list is cleared so that earlier entries do not remain.
					CompletionList.Clear()
					For Each pOver As KeyWord In AgregateParent
						Dim DoAdd As Boolean = True
						For Each AOver As KeyWord In ActualScope
							' Declarations are compared with all spaces and tabs removed, so
							' "Method Draw:Void ()" matches "Method  Draw:Void()".
							If AOver.Declaration.Replace(" ", "").Replace(vbTab, "") = pOver.Declaration.Replace(" ", "").Replace(vbTab, "") Then
								DoAdd = False
								Exit For
							End If
						Next
						If DoAdd Then
							Dim NewToken As AutoListITem = New AutoListITem()
							' The inserted text drops the first seven characters of the
							' declaration, the length of "Method ".
							NewToken.Text = Mid(pOver.Declaration, 8)
							NewToken.Description = pOver.Declaration + "<br><font color=green><i>" + pOver.Docs + "</i></font>"
							NewToken.Image = AutolistImageIndex.Method
							Me.CompletionList.AddLast(NewToken)
						End If
					Next
					If CompletionList.Count > 0 Then
						Me.EditorControl.ShowCompletion(Me.EditorControl.Codigo2)
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' Wraps the Intellisenser lookup with this document as the context.
		''' </summary>
		Overloads Function GetMemeberKeyword(ByVal Text As String, ByVal TextPos As Point, ByVal StopOnType As Boolean, ByVal UpdateStatus As Boolean) As LinkedList(Of ElementRequest)
			Return Intellisenser.GetMemeberKeyword(Me, Text, TextPos, StopOnType, UpdateStatus)
		End Function

#End Region

		''' <summary>
		''' Each document starts with its own overload provider, which the property can replace.
		''' </summary>
		Dim _OverLoading As New OverLoadingProvider
		Property OverLoading As OverLoadingProvider
			Get
				Return _OverLoading
			End Get
			Set(value As OverLoadingProvider)
				_OverLoading = value
			End Set
		End Property
	End Class

End Namespace
