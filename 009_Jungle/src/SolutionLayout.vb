''' <summary>
''' The window layout kept for each solution, in the file "solution.JILayout" beside it (the name
''' the template wizard renames along with the solution). Preference SolutionLayouts turns it on.
''' </summary>
Public Class SolutionLayout

    Private Shared Function LayoutFile(ByVal solutionFile As String) As String
        Return solutionFile & ".JILayout"
    End Function

    ''' <summary>Records where the docked windows and the open documents are.</summary>
    Public Shared Sub SaveLayout(ByVal solutionFile As String)
        If Not CBool(Preferences.Prefs.Page("General").Value("SolutionLayouts", True)) Then Exit Sub
        Dim engine = StartUp.Padre.DockingEngine
        Dim documents = engine.SerializeTabbedDocuments
        engine.SerializeTabbedDocuments = True
        Try
            IO.File.WriteAllText(LayoutFile(solutionFile), engine.GetLayout())
        Finally
            engine.SerializeTabbedDocuments = documents
        End Try
    End Sub

    ''' <summary>Puts the windows back as the solution's layout file recorded them; without one, nothing changes.</summary>
    Public Shared Sub LoadLayout(ByVal solutionFile As String)
        If IO.File.Exists(LayoutFile(solutionFile)) Then
            StartUp.Padre.DockingEngine.SetLayout(IO.File.ReadAllText(LayoutFile(solutionFile)))
        End If
    End Sub

End Class
