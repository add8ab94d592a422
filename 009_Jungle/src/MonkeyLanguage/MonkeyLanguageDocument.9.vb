Imports JungleSystemPersistence
Imports JungleCore
Imports System.IO
Imports System.Net
Imports System.Text
Imports TD.SandDock
Imports QWhale.Editor
Imports QWhale.Editor.CodeCompletion
Imports QWhale.Syntax
Imports QWhale.Syntax.CodeCompletion
Imports QWhale.Syntax.Lexer
Imports QWhale.Syntax.Parsers
Imports TD.SandBar

Namespace MonkeyLanguage
    Partial Friend Class MonkeyLanguageDocument

        Public Overrides Function GetModulesList() As List(Of GalmeRex.ModSignature)

            Dim modules As List(Of GalmeRex.ModSignature) = New List(Of GalmeRex.ModSignature)
            If (MonkModsFramework Is Nothing) OrElse (MonkModsFramework.Framework Is Nothing) Then Return modules
            For Each modle As KeyWord In MonkModsFramework.Framework.Children

                Dim tmpfilename As String = UltraStrings.GetFolder(modle.DefinitionFile)
                Dim tmpfileShort As String = UltraStrings.GetShortFileName(modle.DefinitionFile)

                If (tmpfileShort.Contains(".")) Then
                    ' The extension is replaced and the dot kept. Example: "graphics.monkey"
                    ' becomes "graphics.lmbs".
                    tmpfileShort = Left(tmpfileShort, tmpfileShort.LastIndexOf("."c) + 1) & "lmbs"
                End If

                tmpfileShort = tmpfilename & tmpfileShort

                If File.Exists(tmpfileShort) Then
                    Dim m As GalmeRex.ModSignature = GalmeRex.ModSignature.LoadModSignature(tmpfileShort)
                    If m IsNot Nothing Then
                        modules.Add(m)
                    End If
                End If
            Next

            Return modules

        End Function

        Public Overrides Sub LoadParser()

            RegisterDefaultExtensions()


            MnuMonkeyLanguage = New MenuBarItem("Monkey")
            MnuMonkeyLanguage.Visible = True
            ' The Monkey menu goes in at index 4 of the main menu.
            StartUp.Padre.MainMenu.Items.Insert(4, MnuMonkeyLanguage)

            MnuRefreshMonkeyDatabase = New MenuButtonItem("Update Monkey modules database")
            MnuMonkeyLanguage.Items.Add(MnuRefreshMonkeyDatabase)


            MnuRefreshAvailableTargets = New MenuButtonItem("Refresh available targets")
            MnuMonkeyLanguage.Items.Add(MnuRefreshAvailableTargets)

            MnuMonkeyconfigFile = New MenuButtonItem("Open Monkey configuration file")
            MnuMonkeyLanguage.Items.Add(MnuMonkeyconfigFile)


            MnuGenerateDocs = New MenuButtonItem("Generate documentation for current file")
            MnuGenerateDocs.BeginGroup = True
            MnuGenerateDocs.Image = My.Resources.Resources.NewDocumentHS
            MnuMonkeyLanguage.Items.Add(MnuGenerateDocs)


            MnuGenerateSolutionDocs = New MenuButtonItem("Generate documentation for current solution")

            MnuMonkeyLanguage.Items.Add(MnuGenerateSolutionDocs)
            MnuGenerateSolutionDocs.Image = My.Resources.Resources.NewFolderHS

            MnuRebuildMonkeyDocs = New MenuButtonItem("Rebuild all Monkey documentation")

            MnuMonkeyLanguage.Items.Add(MnuRebuildMonkeyDocs)
            MnuRebuildMonkeyDocs.Image = My.Resources.Resources.Help

            MnuExtractMacAndLinuxMonkeyPackage = New MenuButtonItem("Create a Mac and Linux build tools Zip document")
            MnuMonkeyLanguage.Items.Add(MnuExtractMacAndLinuxMonkeyPackage)

            ' Instanceless is the instance that last ran LoadParser. The shared menu handlers call
            ' into it.
            Instanceless = Me

            ' These spellings set how keywords are re-cased by ArrangeLine and which reserved
            ' words completion and help know.
            AutoListLanguageResWords = New List(Of String)
            AutoListLanguageResWords.Add("Void")
            AutoListLanguageResWords.Add("Strict")
            AutoListLanguageResWords.Add("Public")
            AutoListLanguageResWords.Add("Private")
            AutoListLanguageResWords.Add("Property")
            AutoListLanguageResWords.Add("Mod")
            AutoListLanguageResWords.Add("Continue")
            AutoListLanguageResWords.Add("Exit")
            AutoListLanguageResWords.Add("Import")
            AutoListLanguageResWords.Add("Alias")
            AutoListLanguageResWords.Add("Extern")
            AutoListLanguageResWords.Add("New")
            AutoListLanguageResWords.Add("EachIn")
            AutoListLanguageResWords.Add("True")
            AutoListLanguageResWords.Add("False")
            AutoListLanguageResWords.Add("Not")
            AutoListLanguageResWords.Add("Extends")
            AutoListLanguageResWords.Add("Final")
            AutoListLanguageResWords.Add("Abstract")
            AutoListLanguageResWords.Add("Select")
            AutoListLanguageResWords.Add("Case")

            AutoListLanguageResWords.Add("Default")
            AutoListLanguageResWords.Add("Const")
            AutoListLanguageResWords.Add("Local")
            AutoListLanguageResWords.Add("Global")
            AutoListLanguageResWords.Add("Field")
            AutoListLanguageResWords.Add("Method")
            AutoListLanguageResWords.Add("Function")
            AutoListLanguageResWords.Add("Class")
            AutoListLanguageResWords.Add("And")
            AutoListLanguageResWords.Add("Or")
            AutoListLanguageResWords.Add("Shl")
            AutoListLanguageResWords.Add("Shr")
            AutoListLanguageResWords.Add("End")
            AutoListLanguageResWords.Add("If")
            AutoListLanguageResWords.Add("Then")

            AutoListLanguageResWords.Add("Else")
            AutoListLanguageResWords.Add("ElseIf")
            AutoListLanguageResWords.Add("EndIf")
            AutoListLanguageResWords.Add("While")
            AutoListLanguageResWords.Add("Wend")
            AutoListLanguageResWords.Add("Repeat")
            AutoListLanguageResWords.Add("Until")
            AutoListLanguageResWords.Add("Forever")
            AutoListLanguageResWords.Add("For")
            AutoListLanguageResWords.Add("To")
            AutoListLanguageResWords.Add("Step")
            AutoListLanguageResWords.Add("Next")
            AutoListLanguageResWords.Add("Return")
            AutoListLanguageResWords.Add("Module")
            AutoListLanguageResWords.Add("Super")
            AutoListLanguageResWords.Add("Self")
            AutoListLanguageResWords.Add("Interface")
            AutoListLanguageResWords.Add("Implements")
            AutoListLanguageResWords.Add("Try")
            AutoListLanguageResWords.Add("Catch")
            AutoListLanguageResWords.Add("Throw")
            AutoListLanguageResWords.Add("Null")


        End Sub

        Public Overrides Sub RegisterDefaultExtensions()
            LanguagesManager.RegLangExtension(Me, ("monkey"))
            LanguagesManager.RegLangExtension(Me, ("cxs"))
        End Sub

        ''' <summary>
        ''' Up to 20 attempts are made to delete the database file, each followed by about one
        ''' second of message pumping, so the worst case is roughly 20 seconds. When every attempt
        ''' fails, gaveUp is set and the rebuild is skipped.
        ''' </summary>
        Friend Shared Sub RefreshMonkeyDatabase() Handles MnuRefreshMonkeyDatabase.Activate

            Dim showingRuntimePopup As New RunTimeMessage(StartUp.Padre)
            Dim Settingmessage = Sub(text As String)
                                     showingRuntimePopup.Info.Text = text
                                     If (Not showingRuntimePopup.Visible) Then showingRuntimePopup.Show()
                                     showingRuntimePopup.Refresh()
                                 End Sub

            Dim completed As Boolean = False
            Dim attempts As Integer = 0
            Dim gaveUp As Boolean = False

            While (Not completed)
                Try
                    Dim TargetFile As String = JungleCore.Persistence.Folders.Settings() & "\MonkeyDB.dat"
                    If (IO.File.Exists(TargetFile)) Then
                        Kill(TargetFile)
                    End If
                    completed = True
                Catch ex As Exception
                    attempts += 1
                    StartUp.WriteInConsole("Monkey database is blocked while it's being processed. Attempt: " & attempts, True)
                    Settingmessage("Please wait. We're waiting for a process to free the Monkey database...")
                    Dim ist As DateTime = Now.AddSeconds(1)
                    While (ist > Now())
                        Application.DoEvents()
                    End While
                    If (attempts >= 20) Then
                        gaveUp = True
                        completed = True
                    End If
                End Try
            End While

            If (showingRuntimePopup.Visible) Then showingRuntimePopup.Close()

            If (Not gaveUp) Then

                If (Instanceless IsNot Nothing) Then
                    ' Clearing MonkModsFramework makes StartLanguage build it again instead of
                    ' returning early.
                    MonkModsFramework = Nothing
                    Instanceless.StartLanguage()


                End If

            Else
                IOUtils.Msg("Could not access the Monkey database as it's being used by another process into jungle ide. Please wait...")
            End If


        End Sub

        Public Shared Sub SaveMonkeyLocation(location As String)

            JIS.Prefs.Page("Monkey").Value("MONKEYFOLDER", "F") = location
            ' The database is rebuilt at once, so modules come from the new location.
            RefreshMonkeyDatabase()
        End Sub

        Private Shared Sub MnuRefreshAvailableTargets_Activate( _
        ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles MnuRefreshAvailableTargets.Activate

            Instanceless.StartLanguage()
            StartUp.SelectConsole()
            RefreshValidTargets(True)

            Dim currentDoc As EditorControl = StartUp.Padre.GetCodeControl()
            If (currentDoc IsNot Nothing) Then
                Dim MonkeyDoc As MonkeyLanguageDocument = TryCast(currentDoc.Document, MonkeyLanguageDocument)
                If (MonkeyDoc IsNot Nothing) Then
                    MonkeyDoc.OrganizeCompiler()
                End If
            End If

        End Sub


        Public Overrides Sub EV_ColorSchemaLoaded()
            ' ClassStyle to LocalStyle are fixed indices 12 to 15. When the scheme holds 12 styles
            ' beforehand, Class, Function, Method and Local must be added in this order to land on
            ' them.
            If (Lexer.Scheme.Styles.Count < fieldStyle) Then
                'Adding own styles

                'Class
                Dim MonkeyClassStyle As LexStyle = TryCast(Lexer.Scheme.Styles.AddLexStyle(), LexStyle)
                MonkeyClassStyle.ForeColor = Color.Green
                MonkeyClassStyle.FontStyle = FontStyle.Regular
                MonkeyClassStyle.BackColor = Color.WhiteSmoke
                MonkeyClassStyle.Name = "Monkey Class"

                'Function
                Dim MonkeyFunctionStyle As LexStyle = TryCast(Lexer.Scheme.Styles.AddLexStyle(), LexStyle)
                MonkeyFunctionStyle.ForeColor = Color.Indigo
                MonkeyFunctionStyle.FontStyle = FontStyle.Regular
                MonkeyFunctionStyle.BackColor = Color.Empty
                MonkeyFunctionStyle.Name = "Monkey Function"

                'Method
                Dim MonkeyMethodStyle As LexStyle = TryCast(Lexer.Scheme.Styles.AddLexStyle(), LexStyle)
                MonkeyMethodStyle.ForeColor = Color.Brown
                MonkeyMethodStyle.FontStyle = FontStyle.Regular
                MonkeyMethodStyle.BackColor = Color.Empty
                MonkeyMethodStyle.Name = "Monkey Method"

                'Local variable
                Dim MonkeyBlockStyle As LexStyle = TryCast(Lexer.Scheme.Styles.AddLexStyle(), LexStyle)

                MonkeyBlockStyle.FontStyle = FontStyle.Italic
                MonkeyBlockStyle.BackColor = Color.Empty
                MonkeyBlockStyle.Name = "Monkey Local variable"

                'Constant
                Dim MonkeyConstStyle As LexStyle = TryCast(Lexer.Scheme.Styles.AddLexStyle(), LexStyle)
                MonkeyConstStyle.ForeColor = Color.DarkBlue
                MonkeyConstStyle.FontStyle = FontStyle.Bold
                MonkeyConstStyle.BackColor = Color.Empty
                MonkeyConstStyle.Name = "Monkey Constant"

                'Global
                Dim MonkeyGlobalStyle As LexStyle = TryCast(Lexer.Scheme.Styles.AddLexStyle(), LexStyle)
                MonkeyGlobalStyle.ForeColor = Color.DarkMagenta
                MonkeyGlobalStyle.FontStyle = FontStyle.Regular
                MonkeyGlobalStyle.BackColor = Color.Empty
                MonkeyGlobalStyle.Name = "Monkey Global"


                'Interface
                Dim MonkeyInterfaceStyle As LexStyle = TryCast(Lexer.Scheme.Styles.AddLexStyle(), LexStyle)
                MonkeyInterfaceStyle.ForeColor = Color.Green
                MonkeyInterfaceStyle.FontStyle = FontStyle.Italic
                MonkeyInterfaceStyle.BackColor = Color.WhiteSmoke
                MonkeyInterfaceStyle.Name = "Monkey Interface"


                'Field
                Dim MonkeyFieldStyle As LexStyle = TryCast(Lexer.Scheme.Styles.AddLexStyle(), LexStyle)
                MonkeyFieldStyle.ForeColor = Color.DarkSlateBlue
                MonkeyFieldStyle.FontStyle = FontStyle.Italic
                MonkeyFieldStyle.BackColor = Color.Empty
                MonkeyFieldStyle.Name = "Monkey Field"

            End If
        End Sub

        Public Overrides ReadOnly Property ParserName() As String
            Get


                Return "Monkey"
            End Get

        End Property


        Public Overrides Function ColorSchemaPrefix() As String
            Return "Monkey source code"
        End Function

        Public Overrides Sub EV_CreateFoldingRegion()
            If (Not EditorOpen) Then Exit Sub
            EditorControl.SelectFullRow()
            EditorControl.Codigo2.Selection.SelectedText =
                 "'#Region """"" & vbCrLf &
                 EditorControl.Codigo2.Selection.SelectedText & vbCrLf &
                 "'#EndRegion "
        End Sub

        Public Overrides Sub Ev_CreateNavigableMark()
            If (Not EditorOpen) Then Exit Sub
            TextSource.InsertBlock("'note:")
        End Sub

        ''' <summary>
        ''' The framework is built once and shared. Later calls return at once, and
        ''' RefreshMonkeyDatabase clears it to force a rebuild.
        ''' </summary>
        Public Overrides Function StartLanguage() As Boolean
            If (MonkModsFramework IsNot Nothing) AndAlso (MonkModsFramework.Framework IsNot Nothing) Then Return True
            If (Not MonkeyLoader.FirstLoadAttempted) Then

                Dim istime As New Date
                Dim Cancel As Date
                istime = Now

                ' The wait for the background first load lasts at most 15 seconds. It keeps the UI
                ' responsive and shows the notice only after 3.5 seconds.
                Cancel = istime.AddSeconds(15)

                Dim Pospone As Date = Now.AddSeconds(3.5)
                Dim NotifyDialog As New RunTimeMessage(StartUp.Padre)
                NotifyDialog.Info.Text = "Optimizing intelliprompt, please wait..."
                StartUp.Padre.Cursor = Cursors.AppStarting

                While ((Not MonkeyLoader.FirstLoadAttempted) And Now < Cancel)
                    Application.DoEvents()
                    If ((Now > Pospone) And (Not NotifyDialog.Visible)) Then
                        NotifyDialog.Show()
                    End If
                End While
                StartUp.Padre.Cursor = Cursors.Arrow
                NotifyDialog.Close()
                If (MonkModsFramework IsNot Nothing) AndAlso (MonkModsFramework.Framework IsNot Nothing) Then Return True

            End If

            ' If the background load did not produce a framework in time, it is built here on the
            ' calling thread.
            MonkeyLoader.BuildFramework()
            If (MonkModsFramework.Framework Is Nothing) Then
                MsgBox("There was an error starting the Monkey editor engine. This is usually caused by the Monkey location not being properly configured." & vbCr & vbCr & "Please update the Monkey compiler location in the preferences dialog.")
                Return False
            Else
                Return True
            End If
        End Function

    End Class
End Namespace
