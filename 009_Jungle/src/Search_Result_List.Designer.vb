<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Search_Result_List
    Inherits TD.SandDock.UserDockableWindow

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SearchList = New JungleSuperTree.SuperTreeViewer()
        Me.TxtListText = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'SearchList
        '
        Me.SearchList.BackColor = System.Drawing.SystemColors.Window
        Me.SearchList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchList.EmptyText = "This panel will contain the latest generated search results list."
        Me.SearchList.HooverColor = System.Drawing.SystemColors.HotTrack
        Me.SearchList.ImageList = Nothing
        Me.SearchList.IndentSize = 15
        Me.SearchList.Location = New System.Drawing.Point(0, 13)
        Me.SearchList.Name = "SearchList"
        Me.SearchList.NodeHeight = 16
        Me.SearchList.SelectedBackgroundColor = System.Drawing.SystemColors.ControlDark
        Me.SearchList.SelectedForeColor = System.Drawing.SystemColors.HighlightText
        Me.SearchList.SelectedNode = Nothing
        Me.SearchList.Size = New System.Drawing.Size(934, 296)
        Me.SearchList.TabIndex = 6
        '
        'TxtListText
        '
        Me.TxtListText.AutoSize = True
        Me.TxtListText.Dock = System.Windows.Forms.DockStyle.Top
        Me.TxtListText.Location = New System.Drawing.Point(0, 0)
        Me.TxtListText.Name = "TxtListText"
        Me.TxtListText.Size = New System.Drawing.Size(0, 13)
        Me.TxtListText.TabIndex = 7
        '
        'Search_Result_List
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SearchList)
        Me.Controls.Add(Me.TxtListText)
        Me.Name = "Search_Result_List"
        Me.Size = New System.Drawing.Size(934, 309)
        Me.TabImage = My.Resources.Resources.Find_VS
        Me.Text = "Search_Result_List"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SearchList As JungleSuperTree.SuperTreeViewer
    Friend WithEvents TxtListText As System.Windows.Forms.Label
End Class
