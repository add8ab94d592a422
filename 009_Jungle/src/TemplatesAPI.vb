Imports System.IO
Imports System.Xml.Serialization
Imports JungleCore
Imports JungleSolutionExplorer
Imports JungleSuperTree

Namespace Global.JungleIde.TemplatingSystem
    ''' <summary>
    ''' Templates live in folders: the core ones in "Core Templates" beside the program, the user's
    ''' in "Templates" in the data folder, each with a "Solutions" folder (one folder per template,
    ''' holding a .jungle solution) and a "Documents" folder (one file per template); modules may
    ''' hold solution templates in a "templates" folder of their own.
    ''' </summary>
    Public Class TemplatesAPI

        Friend Shared Function UserTemplates() As String
            Return Persistence.BaseDataFolder() & "\Templates"
        End Function

        Public Shared Sub AppendUserSolutionTemplatesToNode(node As SuperTreeNode)
            AppendGroup(node, "User templates", SolutionTemplates({UserTemplates() & "\Solutions"}), True)
        End Sub

        Public Shared Sub AppendCoreSolutionTemplatesToNode(node As SuperTreeNode)
            AppendGroup(node, "Core templates", SolutionTemplates({Persistence.Folders.CoreTemplates() & "\Solutions"}), True)
        End Sub

        Public Shared Sub AppendModuleSolutionTemplatesToNode(node As SuperTreeNode)
            Dim folders = From root In Jungle.MonkeyLanguage.MonkeyLanguageDocument.MonkModsFramework.RootModuleFolders
                          From modul In Directory.GetDirectories(root) Select modul & "\templates"
            AppendGroup(node, "Module templates", SolutionTemplates(folders), True)
        End Sub

        ''' <summary>Core and user document templates, a group node for each.</summary>
        Public Shared Function GetDocumentsTemplateNodeList(Expanded As Boolean) As SuperTreeNode
            Dim result As New SuperTreeNode
            For Each origin In {"Core", "User"}
                Dim folder As String = If(origin = "Core", Persistence.Folders.CoreTemplates(), UserTemplates()) & "\Documents"
                AppendGroup(result, origin & " templates", If(Directory.Exists(folder), Directory.GetFiles(folder), New String() {}), Expanded)
            Next
            Return result
        End Function

        Private Shared Function SolutionTemplates(folders As IEnumerable(Of String)) As IEnumerable(Of String)
            Return From f In folders Where Directory.Exists(f)
                   From t In Directory.GetDirectories(f) Where Directory.GetFiles(t, "*.jungle").Length > 0 Select t
        End Function

        ''' <summary>A group node (no link) holding one node per template, linked to its folder or file.</summary>
        Private Shared Sub AppendGroup(node As SuperTreeNode, caption As String, templates As IEnumerable(Of String), expanded As Boolean)
            Dim group As New SuperTreeNode With {.DisplayName = caption, .Expanded = expanded}
            For Each t In templates
                group.Nodes.Add(New SuperTreeNode With {.DisplayName = Path.GetFileNameWithoutExtension(UltraStrings.GetShortFileName(t)), .ClickLink = t, .ImageIndex = 1})
            Next
            If group.Nodes.Count > 0 Then node.Nodes.Add(group)
        End Sub

        ''' <summary>
        ''' Gives the solution's main (first) project the name ProjectName; with RenameProjectFile
        ''' its .jiproj (and .JIPO) file takes that name too and the solution points at it.
        ''' </summary>
        Public Shared Function RenameMainProject(SolutionFile As String, ProjectName As String, RenameProjectFile As Boolean) As Boolean
            Dim solSerializer As New XmlSerializer(GetType(JungleSolution))
            Dim sln As JungleSolution
            Using fs As New FileStream(SolutionFile, FileMode.Open, FileAccess.Read)
                sln = CType(solSerializer.Deserialize(fs), JungleSolution)
            End Using
            If sln.Projects Is Nothing OrElse sln.Projects.Length = 0 Then Return False
            Dim entry As String = sln.Projects(0)
            Dim projFile As String = UltraStrings.GetFolder(SolutionFile) & entry.TrimStart("\"c, "/"c)
            Dim projSerializer As New XmlSerializer(GetType(JiProj))
            Dim proj As JiProj
            Using fs As New FileStream(projFile, FileMode.Open, FileAccess.Read)
                proj = CType(projSerializer.Deserialize(fs), JiProj)
            End Using
            proj.ProjectName = ProjectName
            Dim newFile As String = projFile
            If RenameProjectFile Then
                newFile = UltraStrings.GetFolder(projFile) & ProjectName & ".jiproj"
                File.Delete(projFile)
                If File.Exists(projFile & ".JIPO") AndAlso newFile <> projFile Then File.Move(projFile & ".JIPO", newFile & ".JIPO")
                sln.Projects(0) = UltraStrings.GetFolder(entry) & ProjectName & ".jiproj"
            End If
            Using fs As New FileStream(newFile, FileMode.Create, FileAccess.Write)
                projSerializer.Serialize(fs, proj)
            End Using
            Using fs As New FileStream(SolutionFile, FileMode.Create, FileAccess.Write)
                solSerializer.Serialize(fs, sln)
            End Using
            Return True
        End Function

    End Class
End Namespace
