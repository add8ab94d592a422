' Supports editing these source documents in the IDE with a call-parameter hint, a compile-target
' picker and menu commands that open the configuration file or generate documentation.
' ShowMonkeyParamHint either updates a hint already showing at the same position or rebuilds the
' OverLoading list from the members found there and asks the editor to show it. ShowSetTarget
' replaces CompilerConfiguration with one naming the chosen target, then reorganizes the compiler
' target of the active code control. The documentation commands hand each matching document to
' MonkeyDocGenerator and report progress in the console.
Option Strict On
Imports SandDock
Imports System.IO
Imports JungleCore.DateUTils
Imports JungleCore.IOUtils
Imports JungleCore.UltraStrings
Imports Jungle.CodeParser.Parser
Imports Jungle.CodeParser
Imports Jungle.SyntaxEditor.SyntaxComponents
Imports JungleIde.SyntaxUtils
Imports Jungle.MonkeyLanguage.Lang
Imports Jungle.MonkeyLanguage.Lang.MonkeyParserUtils
Imports QWhale.Syntax
Imports QWhale.Common
Imports JungleCore
Imports Jungle.Refactoring
Imports Jungle.Refactoring.FunctionalRefactorings
Imports JungleIde
Imports Jungle.CodeParser.BaseLang
Imports Jungle.MonkeyLanguage.DocGenerator
Imports QWhale.Syntax.CodeCompletion
Imports QWhale.Editor
Imports QWhale.Parsers
Imports Jungle.SyntaxEditor

Namespace MonkeyLanguage
Partial Friend Class MonkeyLanguageDocument

	Inherits BaseLanguage


#Region "Properties"

#End Region

#Region "Public functions"

	''' <summary>
	''' Parameter is the index of the argument being typed and PosX/PosY locate the call; a repeat
	''' request for the same position only moves the highlighted argument instead of resolving
	''' members again.
	''' </summary>
	Public Sub ShowMonkeyParamHint(ByVal PosX As Integer, ByVal PosY As Integer, ByVal Parameter As Integer)

		If EditorControl.Codigo2.CodeCompletionHint.IsVisible Then

			' Every nested check must pass for this fast path; if any fails, control falls through
			' to a full rebuild of the overload list.
			If LatestParamHintPos.X = PosX And LatestParamHintPos.Y = PosY Then

				If EditorControl.Codigo2.CodeCompletionHint.StartPos = LatestParamHintPos Then

					If EditorControl.Codigo2.CodeCompletionHint.Provider IsNot Nothing Then

						If EditorControl.Codigo2.CodeCompletionHint.Provider.Count > 0 Then

							latestParam = Parameter

							Dim listmb As ParameterInfo = TryCast(EditorControl.Codigo2.CodeCompletionHint.Provider, ParameterInfo)
							Dim cch As CompletionHint = TryCast(EditorControl.Codigo2.CodeCompletionHint.PopupControl, CompletionHint)

							If listmb IsNot Nothing AndAlso listmb.Count > 0 Then ' 17-12-2015
								' SelectedIndex is negative when no overload is selected, so the
								' first overload at index 0 receives the parameter index.
								Dim pos As Integer = cch.SelectedIndex
								If pos < 0 Then pos = 0
								listmb(pos).CurrentParamIndex = Parameter
								If EditorControl.Codigo2.CodeCompletionHint.Visible Then
									RetainProvider = True
									EditorControl.AllowQuickInfo = True
									EditorControl.Codigo2.CodeCompletionHint.Provider.UseHtmlFormatting = True
									cch.UpdateHint()
								End If
							End If
							' Returns even when the provider is not a ParameterInfo, so no rebuild
							' happens once position and start match and the provider has items.
							Return
						End If
					End If
				End If
			End If
		End If

		QuickInfo("")

		Dim members As LinkedList(Of ElementRequest)
		members = Me.GetMemeberKeyword(Me.TextSource.Lines(PosY), New Point(PosX, PosY), False, True)

		' The list is created on first use and always cleared, so overloads found at an earlier
		' position never remain.
		If Me.OverLoading.List Is Nothing Then Me.OverLoading.List = New List(Of KeyWord)

		Me.OverLoading.List.Clear()

		Dim thereAreData As Boolean = False

		If members IsNot Nothing Then  ' 02-10-2015
			For Each tmp As ElementRequest In members

				If tmp Is Nothing Then Continue For
				If tmp.RequestedItem Is Nothing Then Continue For

				' Only functions, methods and classes give overloads; a class contributes its
				' child methods whose short name StrEquals matches "new".
				If (tmp.RequestedItem.Kind <> eKeywordType.Function) _
				And (tmp.RequestedItem.Kind <> eKeywordType.Method) _
				And (tmp.RequestedItem.Kind <> eKeywordType.Class) Then Continue For

				Select Case tmp.RequestedItem.Kind

					Case eKeywordType.Class

						Dim tmpKW As KeyWord = Intellisenser.FullFillDataProvider(tmp.RequestedItem, Me.DocKeywords)

						If tmpKW IsNot Nothing AndAlso tmpKW.Children IsNot Nothing Then
							For Each kw As KeyWord In tmpKW.Children

								If kw.Kind = eKeywordType.Method Then
									If StrEquals(kw.Shortname, "new", -1) Then
										Me.OverLoading.List.Add(kw)
									End If
								End If
							Next
						End If

					Case eKeywordType.Function, eKeywordType.Method

						Me.OverLoading.List.Add(tmp.RequestedItem)


				End Select

				' These run once per accepted member, so the hint position is recorded and
				' thereAreData set only when at least one member qualified.
				Me.OverLoading.SelectedParameter = Parameter
				latestParam = Parameter
				Me.OverLoading.DisplayPos = New Point(PosX, PosY)
				Me.LatestParamHintPos = New Point(PosX, PosY)
				thereAreData = True
				RetainProvider = False

			Next
		End If

		If thereAreData Then
			' The previous provider is dropped before ShowInfo is asked to display the rebuilt
			' list; with no qualifying members nothing is shown.
			EditorControl.Codigo2.CodeCompletionHint.Provider = Nothing
			EditorControl.ShowInfo(EditorControl.Codigo2)

		End If

	End Sub

	Public Overrides Sub ShowSetTarget()

		' The targets are found as OrganizeCompiler finds them: asked of the compiler while none are known,
		' else the default target alone.
		If ValidTargets Is Nothing Then RefreshValidTargets(True)
		If ValidTargets Is Nothing Then MonkModsFramework.Targets = {Preferences.Prefs.Page("Monkey").Value("DefaultTarget", "Html5_Game")}
		Dim frm As New SetMonkeyTarget
		frm.SetData(CompilerConfiguration.TargetName, ValidTargets)
		frm.Owner = My.Forms.MainForm
		Dim result As System.Windows.Forms.DialogResult = frm.ShowDialog()
		' The selection is read before the form is disposed.
		Dim selected As Object = frm.TargetsList.SelectedItem
		frm.Dispose()
		' Cancelling, or confirming with nothing selected, leaves the configuration unchanged.
		If result <> System.Windows.Forms.DialogResult.OK OrElse selected Is Nothing Then Return

		' Only the target changes; the configuration and build mode are carried over from the
		' current settings.
		CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration(selected.ToString(), CompilerConfiguration.Configuration, CompilerConfiguration.BuildMode)

		Dim contr As EditorControl = StartUp.Padre.GetCodeControl()

		If contr IsNot Nothing Then
			Try
				' Any exception while reorganizing is caught and ignored, so the new configuration
				' stays set either way.
				contr.Document.GetCompilerTarget().OrganizeCompiler()
			Catch ex As Exception
			End Try
		End If

	End Sub

#End Region

#Region "Menu"

	''' <summary>
	''' Reuses the configuration file's document if it is already loaded, else loads it; a closed
	''' editor is opened by setting EditorOpen, otherwise the existing editor control's Open is
	''' called.
	''' </summary>
	Private Shared Sub MnuMonkeyconfigFile_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuMonkeyconfigFile.Activate ' 26-09-2015

		Dim monkeycfg As String = Preferences.MonkeyConfigFile()
		Dim d As BaseLanguage = DocCollection.GetFileLoaded(monkeycfg)
		If d Is Nothing Then d = DocCollection.LoadAFile(monkeycfg, True)
		If d IsNot Nothing Then
			If d.EditorOpen = False Then
				d.EditorOpen = True
			Else
				d.EditorControl.Open()
			End If
		End If

	End Sub


	''' <summary>
	''' Works only on the active editor's document and stops with a message when there is none or it
	''' is of another language.
	''' </summary>
	Private Shared Sub MnuGenerateDocs_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuGenerateDocs.Activate ' 13-01-2015

		Dim contr As EditorControl = StartUp.Padre.GetCodeControl()

		If contr Is Nothing Then
			Msg("No document is selected.")
			Exit Sub
		End If

		Dim monkdoc As MonkeyLanguageDocument = TryCast(contr.Document, MonkeyLanguageDocument)

		If monkdoc Is Nothing Then
			Msg("Selected document is not a valid Cerberus X source code file.")
			Exit Sub
		End If

		WriteInConsole("Generating documentation for " & contr.Document.FileName, True)

		MonkeyDocGenerator.DocumentFile(monkdoc)

		WriteInConsole("Done.", True)

	End Sub


	''' <summary>
	''' Walks all loaded documents, skipping null entries and other languages; a single "Done." is
	''' written at the end even when nothing was documented.
	''' </summary>
	Private Shared Sub MnuGenerateSolutionDocs_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuGenerateSolutionDocs.Activate

		For Each doc As BaseLanguage In DocCollection.Files

			If doc IsNot Nothing Then

				Dim monkdoc As MonkeyLanguageDocument = TryCast(doc, MonkeyLanguageDocument)

				If monkdoc IsNot Nothing Then
					WriteInConsole("Generating documentation for " & doc.FileName, True)
					MonkeyDocGenerator.DocumentFile(monkdoc)
				End If

			End If

		Next

		WriteInConsole("Done.", True)

	End Sub

#End Region

End Class


End Namespace
