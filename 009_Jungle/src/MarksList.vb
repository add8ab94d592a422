' Rebuilds a tree of document notes gathered from each loaded Monkey-language document and jumps
' to a note's file and line when its node is acted on. A timer polls RefreshRequired and rebuilds
' only while the panel is visible, so other code sets the flag instead of calling RefreshContents
' directly. Node links have the form "file?line". A link with no "?" just opens the file.
Imports TD.SandDock
Imports JungleCore

Public Class MarksList

    Public Sub RefreshContents()
        Dim MainNode As JungleSuperTree.SuperTreeNode = MarksTree.GetMainNode
        MainNode.Nodes.Clear()
        For Each Doc In Jungle.DocCollection.Files
            Dim MsDoc = TryCast(Doc, Jungle.MonkeyLanguage.MonkeyLanguageDocument)
            If MsDoc IsNot Nothing Then
                If MsDoc.DocKeywords IsNot Nothing Then
                    For Each Def In MsDoc.DocKeywords.DocumentNotes
                        Dim NewNode As New JungleSuperTree.SuperTreeNode
                        ' The label reads like "Foo  (short.ext <12> )", using the note's defining
                        ' file, while the link below uses the owning document's file name.
                        NewNode.DisplayName = Def.Declaration & "  (" & UltraStrings.GetShortFileName(Def.DefinitionFile) & " <" & Def.DefinitionLine & "> )"
                        ' NodeAction splits this link at the last "?" to recover the file and
                        ' line.
                        NewNode.ClickLink = MsDoc.FileName & "?" & Def.DefinitionLine
                        NewNode.ImageIndex = 10
                        MainNode.Nodes.Add(NewNode)
                    Next
                End If
            End If
        Next

        ' When not registered, the nodes built above are discarded and the tree shows its empty
        ' text instead.
        If StartUp.Registered = False Then
            MainNode.Nodes.Clear()
            MarksTree.EmptyText = "This feature requires Jungle Ide Pro"
        End If


        MainNode.Sort()
        If MarksTree.ImageList IsNot StartUp.Padre.AutolistImages Then
            MarksTree.ImageList = StartUp.Padre.AutolistImages
        End If
        MarksTree.Invalidate()
        ' Clearing the flag stops the timer from rebuilding again until someone sets it.
        RefreshRequired = False
    End Sub
    Public Property RefreshRequired As Boolean

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If RefreshRequired And Visible Then
            RefreshContents()
        End If
    End Sub

    Private Sub MarksTree_NodeAction(Sender As JungleSuperTree.SuperTreeNode, e As System.Windows.Forms.MouseEventArgs) Handles MarksTree.NodeAction
        If Sender.ClickLink IsNot Nothing Then
            If Sender.ClickLink = "" Then Exit Sub
            If InStr(Sender.ClickLink, "?") = 0 Then
                Dim File As BaseLanguage = DocCollection.GetFileLoaded(Sender.ClickLink)
                If File IsNot Nothing Then
                    If File.EditorOpen = False Then
                        File.EditorOpen = True
                    End If
                    File.EditorControl.Open()
                End If
            Else
                Dim Fl As String = Sender.ClickLink.Substring(0, Sender.ClickLink.LastIndexOf("?", System.StringComparison.OrdinalIgnoreCase))
                Dim Ln As Integer = CInt(Val(Sender.ClickLink.Substring(Sender.ClickLink.LastIndexOf("?", System.StringComparison.OrdinalIgnoreCase) + 1)))
                Dim File As BaseLanguage = DocCollection.GetFileLoaded(Fl)
                If File IsNot Nothing Then
                    StartUp.Padre.Jumps.JumpTo(File.FileName, New Point(0, Ln - 1), JumpManager.JumpPosition.Centered, True)
                    Try
                        File.UpdateLangToolCombos()
                    Catch
                    End Try
                End If

                Try
                    MyBase.Activate()
                    MarksTree.SelectedNode = Sender
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
