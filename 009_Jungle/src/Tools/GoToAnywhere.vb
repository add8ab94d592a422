' Provides a quick-jump dialog listing declarations from every loaded Monkey document, and
' optionally from the framework modules, as a flat list of initially hidden SuperTreeViewer nodes.
' On load, FillElements walks each keyword tree recursively and wraps every listed keyword in a
' LinkNode. Typing shows only the nodes whose display text starts with the typed prefix and
' selects the first match, while the arrow keys in the text box step through the visible nodes. OK
' or a double-click loads the defining file if needed and jumps to the declaration's line and
' column.
Namespace Tools
Public Class GoToAnywhere


    'we don t use a subform inside datadocuemnt, because of "everywhere search" - using mdi parent as form parent
    'may create problems ie the mdi container displayed for ever if searched from another dataform.
    'So, let's build the container from scratch.

    Private Class LinkNode
        Inherits JungleSuperTree.SuperTreeNode
        Friend AssociatedKW As MonkeyLanguage.KeyWord

    End Class

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' ORs an extra window class style bit into the base parameters.
            cp.ClassStyle = cp.ClassStyle Or &H20000
            Return cp
        End Get
    End Property

    Private Sub GoToAnywhere_Load(sender As Object, e As EventArgs) Handles Me.Load

#Region "filling TreeView"
        For Each File In DocCollection.Files.OfType(Of MonkeyLanguage.MonkeyLanguageDocument)()
            FillElements(File.DocKeywords)

        Next

        Try
            ' The preference defaults to "True", and any exception while reading it or walking the
            ' framework is swallowed, so the dialog still opens with only document keywords.
            If CBool(Preferences.Prefs.Page("Monkey").Value("GoToEverythingIncludesFramework", "True")) = True Then
                MonkeyLanguage.MonkeyLanguageDocument.MonkModsFramework.Framework.Children.ForEach(
                    Sub(child)
                        FillElements(child)
                    End Sub)
            End If
        Catch
        End Try

#End Region

        ' Borrows the main tree's image list, so the AutolistImageIndex values used in
        ' FillElements pick the matching icons.
        SuperTreeViewer1.ImageList = StartUp.Padre.DcSuperTree1.SuperTreeViewer1.ImageList
    End Sub

    ''' <summary>
    ''' Adds every child keyword as a direct child of the main node, whatever its depth, then
    ''' recurses into keywords that have children.
    ''' </summary>
    Private Sub FillElements(parentWord As MonkeyLanguage.KeyWord)
        If parentWord Is Nothing OrElse parentWord.Children Is Nothing Then
            Return
        End If

        For Each kw In parentWord.Children
            ' Keywords named super or self are skipped together with their descendants, since the
            ' recursion sits inside this test.
            If Not kw.Shortname.Equals("super", StringComparison.OrdinalIgnoreCase) AndAlso
            Not kw.Shortname.Equals("self", StringComparison.OrdinalIgnoreCase) Then
                Dim newNode As New LinkNode()

                ' Kinds not handled in the Select keep -1 and get no node, but their children are
                ' still visited below.
                newNode.ImageIndex = -1
                Select Case kw.Kind
                    Case MonkeyLanguage.eKeywordType.Class
                        newNode.ImageIndex = AutolistImageIndex.Class
                    Case MonkeyLanguage.eKeywordType.Const
                        newNode.ImageIndex = AutolistImageIndex.Const
                    Case MonkeyLanguage.eKeywordType.Global
                        newNode.ImageIndex = AutolistImageIndex.Global
                    Case MonkeyLanguage.eKeywordType.Function
                        newNode.ImageIndex = AutolistImageIndex.Function
                    Case MonkeyLanguage.eKeywordType.Method
                        newNode.ImageIndex = AutolistImageIndex.Method
                    Case MonkeyLanguage.eKeywordType.Field
                        newNode.ImageIndex = AutolistImageIndex.Field
                    Case MonkeyLanguage.eKeywordType.Local, MonkeyLanguage.eKeywordType.Parameter
                        newNode.ImageIndex = AutolistImageIndex.Local
                    Case MonkeyLanguage.eKeywordType.Interface
                        newNode.ImageIndex = AutolistImageIndex.Interface
                End Select

                If newNode.ImageIndex >= 0 Then
                    If kw.ModulePath.Length > 0 AndAlso kw.ModulePath(0) <> "$"c Then
                        newNode.DisplayName = kw.Shortname + " at " + kw.ModulePath + " (" & kw.DefinitionLine & ")"
                    Else
                        newNode.DisplayName = kw.Shortname + " at " + System.IO.Path.GetFileName(kw.DefinitionFile) + " (" & kw.DefinitionLine & ")"
                    End If
                    newNode.AssociatedKW = kw
                    newNode.HintName = kw.Declaration + vbCr + kw.Docs
                    SuperTreeViewer1.GetMainNode().Nodes.Add(newNode)
                    ' Nodes start hidden, and only TextBox1_TextChanged makes them visible.
                    newNode.Visible = False
                End If
                If kw.Children?.Any Then
                    FillElements(kw)
                End If
            End If
        Next
    End Sub

    Private Sub SuperTreeViewer1_Load(sender As Object, e As EventArgs) Handles SuperTreeViewer1.Load

    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged

        Dim AlreadySet = False

        For Each node In SuperTreeViewer1.GetMainNode().Nodes
            ' An empty box hides every node. Otherwise "dr" matches "DrawImage at ..." regardless
            ' of case, because the match is against the whole display text.
            node.Visible = TextBox1.Text.Length > 0 AndAlso node.DisplayName.StartsWith(TextBox1.Text, StringComparison.OrdinalIgnoreCase)
            If Not AlreadySet And node.Visible Then
                AlreadySet = True
                SuperTreeViewer1.SelectedNode = node
            End If
        Next
        SuperTreeViewer1.Invalidate()
    End Sub

    Private Sub ButOk_Click(sender As Object, e As EventArgs) Handles ButOk.Click

        ' A missing selection yields Nothing, which If treats as False, so the dialog just closes.
        If SuperTreeViewer1.SelectedNode?.Visible Then

            Dim aKW = (TryCast(SuperTreeViewer1.SelectedNode, LinkNode))?.AssociatedKW
            Dim dc As BaseLanguage = DocCollection.GetFileLoaded(aKW.DefinitionFile)
            If dc Is Nothing Then
                ' Opens the defining file when it is not already loaded, and skips the jump if
                ' that fails too.
                dc = DocCollection.LoadAFile(aKW.DefinitionFile, True)
            End If
            If dc IsNot Nothing Then
                dc.EditorOpen = True

                ' DefinitionLine is 1-based while TextSource lines and the jump point are 0-based,
                ' and the column is the first occurrence of the short name on that line.
                Dim Index = dc.TextSource.Lines(aKW.DefinitionLine - 1).IndexOf(aKW.Shortname)
                StartUp.Padre.Jumps.JumpTo(aKW.DefinitionFile, New Drawing.Point(Index, aKW.DefinitionLine - 1), JumpManager.JumpPosition.Centered, True)
            End If
        End If
        Close()
    End Sub

    Private Sub ButCancel_Click(sender As Object, e As EventArgs) Handles ButCancel.Click
        Close()
    End Sub

    Private Sub TextBox1_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyUp
        If e.KeyCode = Keys.Down Then
            e.Handled = True

            Dim AlreadyFound = False

            For Each node In SuperTreeViewer1.GetMainNode().Nodes
                ' Down passes the first visible node after the selected one to EnsureVisible, and
                ' does nothing when the selection is the last visible node.
                If AlreadyFound And node.Visible Then
                    SuperTreeViewer1.EnsureVisible(node, True)
                    SuperTreeViewer1.Invalidate()
                    Return
                End If

                If SuperTreeViewer1.SelectedNode Is node Then
                    AlreadyFound = True
                End If
            Next

        ElseIf e.KeyCode = Keys.Up Then
            e.Handled = True

            Dim lastVisible As JungleSuperTree.SuperTreeNode = Nothing

            For Each node In SuperTreeViewer1.GetMainNode().Nodes
                ' Up passes the last visible node seen before the selected one, and does nothing
                ' when the selection is the first visible node.
                If node.Visible And node Is SuperTreeViewer1.SelectedNode AndAlso lastVisible IsNot Nothing Then
                    SuperTreeViewer1.EnsureVisible(lastVisible, True)
                    SuperTreeViewer1.Invalidate()
                    Return
                End If

                If node.Visible Then
                    lastVisible = node
                End If
            Next
        End If

    End Sub

    Private Sub TextBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ' Up and Down are also marked handled on KeyDown, which leaves their navigation to
            ' TextBox1_KeyUp.
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        StartUp.WriteInConsole(e.KeyChar, True)

    End Sub

    Private Sub SuperTreeViewer1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles SuperTreeViewer1.MouseDoubleClick

        If SuperTreeViewer1.SelectedNode?.Visible Then
            ' Routes a double-click through the form's AcceptButton, so it follows the same path
            ' as confirming.
            AcceptButton.PerformClick()
        End If
    End Sub
End Class
End Namespace
