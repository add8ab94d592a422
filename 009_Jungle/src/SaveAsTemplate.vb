Imports System.IO
Imports JungleCore

Namespace Global.JungleIde.TemplatingSystem
    ''' <summary>
    ''' Saves the loaded solution (a copy of its folder) or the current document (its text) as a
    ''' user template under the name entered.
    ''' </summary>
    Public Class SaveAsTemplate

        Private ReadOnly IsSolution As Boolean

        Public Sub New(Solution As Boolean)
            InitializeComponent()
            IsSolution = Solution
            Text = If(Solution, "Save solution as template", "Save document as template")
        End Sub

        Private Sub ButSave_Click(sender As Object, e As EventArgs) Handles ButSave.Click
            Dim name As String = UltraStrings.MTrim(TxtName.Text)
            If Not UltraStrings.IsValidFileName(name) Then
                IOUtils.Msg("Please enter a template name made of letters, digits, spaces and underscores.")
                Return
            End If
            Dim main = Jungle.StartUp.Padre
            If IsSolution Then
                Dim target As String = TemplatesAPI.UserTemplates() & "\Solutions\" & name
                If Directory.Exists(target) Then
                    If IOUtils.AskBox("There is already a solution template named " & name & ". Replace it?") <> DialogResult.Yes Then Return
                    Directory.Delete(target, True)
                End If
                main.SaveSolution()
                FileIO.FileSystem.CopyDirectory(UltraStrings.GetFolder(main.DCSolutionExplorer.Solution.SolutionFilename), target)
            Else
                Dim doc = main.GetCodeControl().Document
                Dim target As String = TemplatesAPI.UserTemplates() & "\Documents\" & name & Path.GetExtension(doc.FileName)
                If File.Exists(target) AndAlso IOUtils.AskBox("There is already a document template named " & name & ". Replace it?") <> DialogResult.Yes Then Return
                Directory.CreateDirectory(TemplatesAPI.UserTemplates() & "\Documents")
                File.WriteAllText(target, doc.TextSource.Text)
            End If
            Close()
        End Sub

    End Class
End Namespace
