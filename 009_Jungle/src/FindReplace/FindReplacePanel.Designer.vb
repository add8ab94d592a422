Namespace FindReplace
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FindReplacePanel
    Inherits TD.SandDock.UserDockableWindow

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FindReplacePanel))
        Me.SearchTabControl = New TD.SandDock.TabControl()
        Me.TabFind = New TD.SandDock.TabPage()
        Me.PnlContents = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.ChkMatchCase = New System.Windows.Forms.CheckBox()
        Me.ChkWholeWord = New System.Windows.Forms.CheckBox()
        Me.ChkUseRegex = New System.Windows.Forms.CheckBox()
        Me.ChkHiddenText = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CmbScope = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CmbReplace = New System.Windows.Forms.ComboBox()
        Me.LblReplace = New System.Windows.Forms.Label()
        Me.LblReplaceSpace = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CmbTextToFind = New System.Windows.Forms.ComboBox()
        Me.RegExButton = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.ButFindNext = New System.Windows.Forms.Button()
        Me.BlideBut12 = New System.Windows.Forms.Button()
        Me.ButGenerateList = New System.Windows.Forms.Button()
        Me.TabReplace = New TD.SandDock.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.ButReplaceFindNext = New System.Windows.Forms.Button()
        Me.ButReplacAll = New System.Windows.Forms.Button()
        Me.ButReplace = New System.Windows.Forms.Button()
        Me.findList = New System.Windows.Forms.ImageList(Me.components)
        Me.SearchTabControl.SuspendLayout()
        Me.TabFind.SuspendLayout()
        Me.PnlContents.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TabReplace.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SearchTabControl
        '
        Me.SearchTabControl.BackColor = System.Drawing.Color.FloralWhite
        Me.SearchTabControl.Controls.Add(Me.TabFind)
        Me.SearchTabControl.Controls.Add(Me.TabReplace)
        Me.SearchTabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchTabControl.Location = New System.Drawing.Point(0, 0)
        Me.SearchTabControl.Name = "SearchTabControl"
        Me.SearchTabControl.Renderer = New TD.SandDock.Rendering.EverettRenderer()
        Me.SearchTabControl.Size = New System.Drawing.Size(334, 391)
        Me.SearchTabControl.TabIndex = 1
        Me.SearchTabControl.TabLayout = TD.SandDock.TabLayout.SingleLineScrolling
        '
        'TabFind
        '
        Me.TabFind.BackColor = System.Drawing.Color.FloralWhite
        Me.TabFind.Controls.Add(Me.PnlContents)
        Me.TabFind.Controls.Add(Me.TableLayoutPanel2)
        Me.TabFind.Location = New System.Drawing.Point(4, 25)
        Me.TabFind.Name = "TabFind"
        Me.TabFind.Padding = New System.Windows.Forms.Padding(5, 10, 5, 5)
        Me.TabFind.Size = New System.Drawing.Size(326, 362)
        Me.TabFind.TabIndex = 0
        Me.TabFind.Text = "Find"
        '
        'PnlContents
        '
        Me.PnlContents.Controls.Add(Me.GroupBox1)
        Me.PnlContents.Controls.Add(Me.Label6)
        Me.PnlContents.Controls.Add(Me.CmbScope)
        Me.PnlContents.Controls.Add(Me.Label2)
        Me.PnlContents.Controls.Add(Me.CmbReplace)
        Me.PnlContents.Controls.Add(Me.LblReplace)
        Me.PnlContents.Controls.Add(Me.LblReplaceSpace)
        Me.PnlContents.Controls.Add(Me.Panel1)
        Me.PnlContents.Controls.Add(Me.Label1)
        Me.PnlContents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PnlContents.Location = New System.Drawing.Point(5, 10)
        Me.PnlContents.Name = "PnlContents"
        Me.PnlContents.Size = New System.Drawing.Size(316, 279)
        Me.PnlContents.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Panel5)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 145)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(316, 134)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        '
        'Panel5
        '
        Me.Panel5.AutoScroll = True
        Me.Panel5.Controls.Add(Me.ChkMatchCase)
        Me.Panel5.Controls.Add(Me.ChkWholeWord)
        Me.Panel5.Controls.Add(Me.ChkUseRegex)
        Me.Panel5.Controls.Add(Me.ChkHiddenText)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(3, 16)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(310, 115)
        Me.Panel5.TabIndex = 5
        '
        'ChkMatchCase
        '
        Me.ChkMatchCase.AutoSize = True
        Me.ChkMatchCase.Location = New System.Drawing.Point(3, 3)
        Me.ChkMatchCase.Name = "ChkMatchCase"
        Me.ChkMatchCase.Size = New System.Drawing.Size(82, 17)
        Me.ChkMatchCase.TabIndex = 0
        Me.ChkMatchCase.Text = "Match case"
        Me.ChkMatchCase.UseVisualStyleBackColor = True
        '
        'ChkWholeWord
        '
        Me.ChkWholeWord.AutoSize = True
        Me.ChkWholeWord.Location = New System.Drawing.Point(3, 26)
        Me.ChkWholeWord.Name = "ChkWholeWord"
        Me.ChkWholeWord.Size = New System.Drawing.Size(113, 17)
        Me.ChkWholeWord.TabIndex = 1
        Me.ChkWholeWord.Text = "Match whole word"
        Me.ChkWholeWord.UseVisualStyleBackColor = True
        '
        'ChkUseRegex
        '
        Me.ChkUseRegex.AutoSize = True
        Me.ChkUseRegex.Location = New System.Drawing.Point(3, 72)
        Me.ChkUseRegex.Name = "ChkUseRegex"
        Me.ChkUseRegex.Size = New System.Drawing.Size(138, 17)
        Me.ChkUseRegex.TabIndex = 3
        Me.ChkUseRegex.Text = "Use regular expressions"
        Me.ChkUseRegex.UseVisualStyleBackColor = True
        '
        'ChkHiddenText
        '
        Me.ChkHiddenText.AutoSize = True
        Me.ChkHiddenText.Checked = True
        Me.ChkHiddenText.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkHiddenText.Location = New System.Drawing.Point(3, 49)
        Me.ChkHiddenText.Name = "ChkHiddenText"
        Me.ChkHiddenText.Size = New System.Drawing.Size(115, 17)
        Me.ChkHiddenText.TabIndex = 2
        Me.ChkHiddenText.Text = "Search hidden text"
        Me.ChkHiddenText.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(17, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(64, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Find options"
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label6.Location = New System.Drawing.Point(0, 131)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(316, 14)
        Me.Label6.TabIndex = 1
        '
        'CmbScope
        '
        Me.CmbScope.Dock = System.Windows.Forms.DockStyle.Top
        Me.CmbScope.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbScope.FormattingEnabled = True
        Me.CmbScope.Items.AddRange(New Object() {"This file", "All tabbed documents", "All files", "Selected Text"})
        Me.CmbScope.Location = New System.Drawing.Point(0, 110)
        Me.CmbScope.Name = "CmbScope"
        Me.CmbScope.Size = New System.Drawing.Size(316, 21)
        Me.CmbScope.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Location = New System.Drawing.Point(0, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(316, 22)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Look in:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'CmbReplace
        '
        Me.CmbReplace.AllowDrop = True
        Me.CmbReplace.Dock = System.Windows.Forms.DockStyle.Top
        Me.CmbReplace.FormattingEnabled = True
        Me.CmbReplace.Location = New System.Drawing.Point(0, 67)
        Me.CmbReplace.Name = "CmbReplace"
        Me.CmbReplace.Size = New System.Drawing.Size(316, 21)
        Me.CmbReplace.TabIndex = 1
        '
        'LblReplace
        '
        Me.LblReplace.BackColor = System.Drawing.Color.Transparent
        Me.LblReplace.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblReplace.Location = New System.Drawing.Point(0, 49)
        Me.LblReplace.Name = "LblReplace"
        Me.LblReplace.Size = New System.Drawing.Size(316, 18)
        Me.LblReplace.TabIndex = 5
        Me.LblReplace.Text = "Replace with:"
        '
        'LblReplaceSpace
        '
        Me.LblReplaceSpace.BackColor = System.Drawing.Color.Transparent
        Me.LblReplaceSpace.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblReplaceSpace.Location = New System.Drawing.Point(0, 39)
        Me.LblReplaceSpace.Name = "LblReplaceSpace"
        Me.LblReplaceSpace.Size = New System.Drawing.Size(316, 10)
        Me.LblReplaceSpace.TabIndex = 6
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.CmbTextToFind)
        Me.Panel1.Controls.Add(Me.RegExButton)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 18)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(316, 21)
        Me.Panel1.TabIndex = 0
        '
        'CmbTextToFind
        '
        Me.CmbTextToFind.AllowDrop = True
        Me.CmbTextToFind.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CmbTextToFind.FormattingEnabled = True
        Me.CmbTextToFind.Location = New System.Drawing.Point(0, 0)
        Me.CmbTextToFind.Name = "CmbTextToFind"
        Me.CmbTextToFind.Size = New System.Drawing.Size(292, 21)
        Me.CmbTextToFind.TabIndex = 0
        '
        'RegExButton
        '
        Me.RegExButton.BackColor = System.Drawing.SystemColors.Control
        Me.RegExButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.RegExButton.Dock = System.Windows.Forms.DockStyle.Right
        Me.RegExButton.Location = New System.Drawing.Point(292, 0)
        Me.RegExButton.Name = "RegExButton"
        Me.RegExButton.Size = New System.Drawing.Size(24, 21)
        Me.RegExButton.TabIndex = 1
        Me.RegExButton.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.RegExButton.UseVisualStyleBackColor = False
        Me.RegExButton.Visible = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(316, 18)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Find what"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.ButFindNext, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.BlideBut12, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.ButGenerateList, 1, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(5, 289)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(316, 68)
        Me.TableLayoutPanel2.TabIndex = 5
        '
        'ButFindNext
        '
        Me.ButFindNext.BackColor = System.Drawing.SystemColors.Control
        Me.ButFindNext.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButFindNext.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButFindNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButFindNext.Location = New System.Drawing.Point(3, 8)
        Me.ButFindNext.Name = "ButFindNext"
        Me.ButFindNext.Size = New System.Drawing.Size(152, 25)
        Me.ButFindNext.TabIndex = 0
        Me.ButFindNext.Text = "Find next"
        Me.ButFindNext.UseVisualStyleBackColor = False
        '
        'BlideBut12
        '
        Me.BlideBut12.BackColor = System.Drawing.SystemColors.Control
        Me.BlideBut12.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BlideBut12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BlideBut12.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BlideBut12.Location = New System.Drawing.Point(161, 8)
        Me.BlideBut12.Name = "BlideBut12"
        Me.BlideBut12.Size = New System.Drawing.Size(152, 25)
        Me.BlideBut12.TabIndex = 1
        Me.BlideBut12.Text = "Bookmark all"
        Me.BlideBut12.UseVisualStyleBackColor = False
        '
        'ButGenerateList
        '
        Me.ButGenerateList.BackColor = System.Drawing.SystemColors.Control
        Me.ButGenerateList.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButGenerateList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButGenerateList.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButGenerateList.Location = New System.Drawing.Point(161, 39)
        Me.ButGenerateList.Name = "ButGenerateList"
        Me.ButGenerateList.Size = New System.Drawing.Size(152, 26)
        Me.ButGenerateList.TabIndex = 2
        Me.ButGenerateList.Text = "Generate list"
        Me.ButGenerateList.UseVisualStyleBackColor = False
        '
        'TabReplace
        '
        Me.TabReplace.Controls.Add(Me.TableLayoutPanel1)
        Me.TabReplace.Location = New System.Drawing.Point(4, 25)
        Me.TabReplace.Name = "TabReplace"
        Me.TabReplace.Padding = New System.Windows.Forms.Padding(5, 10, 5, 5)
        Me.TabReplace.Size = New System.Drawing.Size(326, 362)
        Me.TabReplace.TabIndex = 1
        Me.TabReplace.Text = "Replace"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.ButReplaceFindNext, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ButReplacAll, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.ButReplace, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(5, 289)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(316, 68)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'ButReplaceFindNext
        '
        Me.ButReplaceFindNext.BackColor = System.Drawing.SystemColors.Control
        Me.ButReplaceFindNext.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButReplaceFindNext.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButReplaceFindNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButReplaceFindNext.Location = New System.Drawing.Point(3, 8)
        Me.ButReplaceFindNext.Name = "ButReplaceFindNext"
        Me.ButReplaceFindNext.Size = New System.Drawing.Size(152, 25)
        Me.ButReplaceFindNext.TabIndex = 11
        Me.ButReplaceFindNext.Text = "Find next"
        Me.ButReplaceFindNext.UseVisualStyleBackColor = False
        '
        'ButReplacAll
        '
        Me.ButReplacAll.BackColor = System.Drawing.SystemColors.Control
        Me.ButReplacAll.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButReplacAll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButReplacAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButReplacAll.Location = New System.Drawing.Point(161, 39)
        Me.ButReplacAll.Name = "ButReplacAll"
        Me.ButReplacAll.Size = New System.Drawing.Size(152, 26)
        Me.ButReplacAll.TabIndex = 13
        Me.ButReplacAll.Text = "Replace All"
        Me.ButReplacAll.UseVisualStyleBackColor = False
        '
        'ButReplace
        '
        Me.ButReplace.BackColor = System.Drawing.SystemColors.Control
        Me.ButReplace.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButReplace.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButReplace.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButReplace.Location = New System.Drawing.Point(161, 8)
        Me.ButReplace.Name = "ButReplace"
        Me.ButReplace.Size = New System.Drawing.Size(152, 25)
        Me.ButReplace.TabIndex = 12
        Me.ButReplace.Text = "Replace"
        Me.ButReplace.UseVisualStyleBackColor = False
        '
        'findList
        '
        Me.findList.ImageStream = CType(resources.GetObject("findList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.findList.TransparentColor = System.Drawing.Color.Transparent
        Me.findList.Images.SetKeyName(0, "Document")
        Me.findList.Images.SetKeyName(1, "Flag_blueHS.png")
        '
        'FindReplacePanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SearchTabControl)
        Me.Name = "FindReplacePanel"
        Me.Size = New System.Drawing.Size(334, 391)
        Me.TabImage = My.Resources.Resources.Find_VS
        Me.Text = "SuperFindAndReplace"
        Me.SearchTabControl.ResumeLayout(False)
        Me.TabFind.ResumeLayout(False)
        Me.PnlContents.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TabReplace.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SearchTabControl As TD.SandDock.TabControl
    Friend WithEvents TabFind As TD.SandDock.TabPage
    Friend WithEvents PnlContents As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ChkUseRegex As System.Windows.Forms.CheckBox
    Friend WithEvents ChkHiddenText As System.Windows.Forms.CheckBox
    Friend WithEvents ChkWholeWord As System.Windows.Forms.CheckBox
    Friend WithEvents ChkMatchCase As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CmbScope As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CmbReplace As System.Windows.Forms.ComboBox
    Friend WithEvents LblReplace As System.Windows.Forms.Label
    Friend WithEvents LblReplaceSpace As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CmbTextToFind As System.Windows.Forms.ComboBox
    Friend WithEvents RegExButton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ButFindNext As System.Windows.Forms.Button
    Friend WithEvents BlideBut12 As System.Windows.Forms.Button
    Friend WithEvents TabReplace As TD.SandDock.TabPage
    Friend WithEvents ButReplaceFindNext As System.Windows.Forms.Button
    Friend WithEvents ButReplace As System.Windows.Forms.Button
    Friend WithEvents ButReplacAll As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ButGenerateList As System.Windows.Forms.Button
    Friend WithEvents findList As System.Windows.Forms.ImageList
End Class
End Namespace
