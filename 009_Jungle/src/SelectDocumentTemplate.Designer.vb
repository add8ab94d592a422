Namespace Global.JungleIde.TemplatingSystem
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class SelectDocumentTemplate
        Inherits System.Windows.Forms.Form

        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.TemplatesTree = New JungleSuperTree.SuperTreeViewer()
            Me.ButInsert = New System.Windows.Forms.Button()
            Me.ButCancel = New System.Windows.Forms.Button()
            Me.SuspendLayout()
            '
            'TemplatesTree
            '
            Me.TemplatesTree.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.TemplatesTree.BackColor = System.Drawing.SystemColors.Window
            Me.TemplatesTree.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.TemplatesTree.EmptyText = "There are no document templates."
            Me.TemplatesTree.Location = New System.Drawing.Point(12, 12)
            Me.TemplatesTree.Name = "TemplatesTree"
            Me.TemplatesTree.Size = New System.Drawing.Size(310, 250)
            Me.TemplatesTree.TabIndex = 0
            '
            'ButInsert
            '
            Me.ButInsert.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ButInsert.Location = New System.Drawing.Point(166, 272)
            Me.ButInsert.Name = "ButInsert"
            Me.ButInsert.Size = New System.Drawing.Size(75, 23)
            Me.ButInsert.TabIndex = 1
            Me.ButInsert.Text = "Insert"
            Me.ButInsert.UseVisualStyleBackColor = True
            '
            'ButCancel
            '
            Me.ButCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ButCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.ButCancel.Location = New System.Drawing.Point(247, 272)
            Me.ButCancel.Name = "ButCancel"
            Me.ButCancel.Size = New System.Drawing.Size(75, 23)
            Me.ButCancel.TabIndex = 2
            Me.ButCancel.Text = "Cancel"
            Me.ButCancel.UseVisualStyleBackColor = True
            '
            'SelectDocumentTemplate
            '
            Me.AcceptButton = Me.ButInsert
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.CancelButton = Me.ButCancel
            Me.ClientSize = New System.Drawing.Size(334, 307)
            Me.Controls.Add(Me.ButCancel)
            Me.Controls.Add(Me.ButInsert)
            Me.Controls.Add(Me.TemplatesTree)
            Me.MinimizeBox = False
            Me.Name = "SelectDocumentTemplate"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Insert a document template"
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents TemplatesTree As JungleSuperTree.SuperTreeViewer
        Friend WithEvents ButInsert As System.Windows.Forms.Button
        Friend WithEvents ButCancel As System.Windows.Forms.Button
    End Class
End Namespace
