' A wizard creates a new solution holding one project. Page 2 takes the solution file path from a
' save dialog, page 3 checks the project name, and Finish writes the main source file, builds and
' saves the project node, reloads the solution, opens the main file and copies a layout file
' beside the solution. SolutionFileName and ProjectName are filled by the page handlers, and the
' pages' AllowMoveNext flags stop the user from reaching Finish before each is set.
Imports JungleSolutionExplorer
Imports JungleCore
Imports System.IO
Imports Divelements.WizardFramework

Partial Friend Class NewUnmanagedSolution

    ''' <summary>
    ''' Full path picked in the save dialog; its folder is the base for every project path built at
    ''' Finish.
    ''' </summary>
    Private SolutionFileName As String
    ''' <summary>
    ''' Trimmed name, kept only when it passes the checks, so a later invalid edit leaves the last
    ''' valid value here.
    ''' </summary>
    Private ProjectName As String

    Private Sub JungleNewSolution(ByVal sender As Object, ByVal e As System.EventArgs) Handles JungleBut11.Click

        Using dlgfile As New SaveFileDialog
            With dlgfile
                .Title = "Create the solution file, in the working solution folder."
                .Filter = "Jungle IDE Solution|*.jungle"
            End With
            Me.ActiveControl = Page2
            dlgfile.ShowDialog()
            ' A cancelled dialog gives an empty FileName, so page 2 stays locked and any earlier
            ' choice is kept.
            If dlgfile.FileName <> "" Then
                SolutionFileName = dlgfile.FileName
                Page2.AllowMoveNext = True
                lblfilename.Text = SolutionFileName
            End If
        End Using

    End Sub

    Private Sub TxrtProjectName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TxrtProjectName.TextChanged

        Dim txt As String
        'Verify if the input is okay
        txt = UltraStrings.MTrim(TxrtProjectName.Text)
        ' An empty or invalid name locks page 3 without touching ProjectName.
        If txt = "" Then
            Page3.AllowMoveNext = False
            Exit Sub
        End If
        If Not UltraStrings.IsValidFileName(txt, True) Then
            Page3.AllowMoveNext = False
            Exit Sub
        End If

        'Ready to move next
        Page3.AllowMoveNext = True
        ProjectName = txt
    End Sub

    Private Sub EndPage_BeforeDisplay(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndPage.BeforeDisplay

    End Sub

    Private Sub Wizard_Finish(ByVal sender As Object, ByVal e As System.EventArgs) Handles Wizard.Finish

        'Create first project
        Dim MkDir As Boolean = ChkSubFolder.Checked
        Dim WorkingFolder As String = ""
        ' When checked, the project goes in a subfolder named after ProjectName, with a trailing
        ' backslash added so file names can be appended directly.
        If MkDir Then
            If Not Directory.Exists(UltraStrings.GetFolder(SolutionFileName) & ProjectName) Then
                Directory.CreateDirectory(UltraStrings.GetFolder(SolutionFileName) & ProjectName)
            End If
            WorkingFolder = UltraStrings.GetFolder(SolutionFileName) & ProjectName & "\"
        Else
            WorkingFolder = UltraStrings.GetFolder(SolutionFileName)
        End If

        'Generate solution file primary node
        With StartUp.Padre.DCSolutionExplorer

            .Solution.ClearAll()
            .Solution.SolutionFilename = SolutionFileName

            Dim f As New JiProj
            ' The main file name is lowercased with spaces turned to underscores, while the data
            ' folder below keeps the original case.
            Dim P As String = TxrtProjectName.Text.Replace(" ", "_").ToLower
            Dim ext As String = Jungle.MonkeyLanguage.Intellisenser.GetMonkeyExtensions(0)
            Dim fldr As String = WorkingFolder & TxrtProjectName.Text.Replace(" ", "_") & ".data"
            ' A data folder that cannot be created is ignored so the wizard still finishes.
            If Not Directory.Exists(fldr) Then
                Try
                    Directory.CreateDirectory(fldr)
                Catch ex As Exception
                    'Non critical error. The project should go fast
                End Try
            End If
            ' If the name is taken, a number from 2 upward is appended: with my_app and my_app2
            ' present, my_app3 is used.
            If File.Exists(WorkingFolder & P & ext) Then
                Dim sz As Integer = 2
                While File.Exists(WorkingFolder & P & sz & ext)
                    sz += 1
                End While
                P = P & sz
            End If
            Dim nmain As String = P & ext
            f.MainFile = nmain
            ' The file is created or overwritten with one comment line and locked while it is
            ' written.
            Dim FF As Integer = FreeFile()
            FileOpen(FF, WorkingFolder & f.MainFile, OpenMode.Output, OpenAccess.Write, OpenShare.LockReadWrite)
            PrintLine(FF, "'This file was edited with Jungle IDE")
            FileClose(FF)
            f.ProjectName = Me.TxrtProjectName.Text
            ' The main file is registered as an open document with the cursor at the start and no
            ' split view.
            Dim FDoc As New JungleSolutionExplorer.Document
            FDoc.CursorPos = New System.Drawing.Point(0, 0)
            FDoc.DocumentOpen = True
            FDoc.Filename = f.MainFile
            FDoc.SplitIsVertical = False
            FDoc.SplitSize = 150
            FDoc.SplitView = False
            f.Files.Add(FDoc)
            f.OriginalDiskLocation = WorkingFolder
            .Solution.GenerateProjectNode(f)
            ' The solution is saved before reloading so that LoadSolution reads back the new
            ' project node.
            .Solution.SaveSolution()

            'Open solution file
            StartUp.Padre.CloseSolution()
            StartUp.Padre.LoadSolution(SolutionFileName)
            .Solution.OpenFileName(WorkingFolder & f.MainFile)
            ' This path is built from the raw text box value, not from the lowercased file name.
            .ProjectsList = New String() {WorkingFolder & TxrtProjectName.Text & ".jiproj"}
            .Solution.RefreshMainProject()

            ' The compiler is set up only if the opened main file is found among the loaded
            ' documents.
            Dim Doc As BaseLanguage = DocCollection.GetFileLoaded(WorkingFolder & f.MainFile)
            If Not Doc Is Nothing Then
                Doc.OrganizeCompiler()
            End If

            'Replace New Solution Layout with an unmanaged one
            Try
                ' Any copy failure is ignored, leaving the default layout.
                FileCopy(StartUp.AppPath() & "\UnmanagedSolution.xml", Me.SolutionFileName & ".layout")
            Catch
            End Try

            JungleTip.ShowTipMaybe("New Solution created", "Be sure to be using the 'Solution Explorer' context menu to add/remove/rename files and folders to your solution. That's the way you get all files properly organized when working on Jungle Ide.", Preferences.Prefs.Page("Tips").GetSetting("InformOnSolutionExplorerUsage"))

        End With

    End Sub

    Private Sub Page3_BeforeMoveNext(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Page3.BeforeMoveNext
        ' The check runs even when no subfolder will be made.
        If Directory.Exists(UltraStrings.GetFolder(Me.SolutionFileName) & ProjectName) Then
            MsgBox("The project folder " & ProjectName & " already exists on disk. Please choose a different name for the project.")
            e.Cancel = True
        End If
    End Sub

    Private Sub Page3_BeforeDisplay(ByVal sender As Object, ByVal e As System.EventArgs) Handles Page3.BeforeDisplay

    End Sub

    Private Sub Page1_BeforeDisplay(ByVal sender As Object, ByVal e As System.EventArgs) Handles Page1.BeforeDisplay

    End Sub

    Public Sub New()
        ' The check runs before InitializeComponent, so no controls are built when a solution is
        ' already loaded.
        If StartUp.Padre.DCSolutionExplorer.SolutionLoaded Then
            Throw New Exception("Can't create a new solution if a solution is already present in Jungle Ide")
        End If
        InitializeComponent()
        Font = SystemFonts.MessageBoxFont
        Me.Icon = StartUp.Padre.Icon
    End Sub

    Private Sub Page2_BeforeDisplay(ByVal sender As Object, ByVal e As System.EventArgs) Handles Page2.BeforeDisplay

    End Sub

End Class
