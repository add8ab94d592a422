<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ColorSchemaEditor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Button3 = New System.Windows.Forms.Button
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.TabControl = New TD.SandDock.TabControl
        Me.TabPresets = New TD.SandDock.TabPage
        Me.PresetsList = New System.Windows.Forms.ListBox
        Me.TabSyntaxColors = New TD.SandDock.TabPage
        Me.Button4 = New System.Windows.Forms.Button
        Me.ButLexForeColor = New System.Windows.Forms.Button
        Me.ChkBold = New System.Windows.Forms.CheckBox
        Me.ChkUnderline = New System.Windows.Forms.CheckBox
        Me.ChkItalic = New System.Windows.Forms.CheckBox
        Me.ButLexBackColor = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.StylesList = New System.Windows.Forms.ListBox
        Me.TabAdditionalColors = New TD.SandDock.TabPage
        Me.ColHiliteWordColor = New Jungle.ColorButtonText
        Me.ColCurrentLine = New Jungle.ColorButtonText
        Me.ColUrl = New Jungle.ColorButtonText
        Me.ColTabColor = New Jungle.ColorButtonText
        Me.ColSelFore = New Jungle.ColorButtonText
        Me.ColSelBack = New Jungle.ColorButtonText
        Me.ColLineNumsfore = New Jungle.ColorButtonText
        Me.ColLineNumsBack = New Jungle.ColorButtonText
        Me.ColLineSaved = New Jungle.ColorButtonText
        Me.ColLineChanged = New Jungle.ColorButtonText
        Me.ColGutterFore = New Jungle.ColorButtonText
        Me.ColGutterBack = New Jungle.ColorButtonText
        Me.ColForeColor = New Jungle.ColorButtonText
        Me.ColBackColor = New Jungle.ColorButtonText
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.TabPresets.SuspendLayout()
        Me.TabSyntaxColors.SuspendLayout()
        Me.TabAdditionalColors.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 243)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(450, 42)
        Me.Panel1.TabIndex = 0
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Button3)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel3.Location = New System.Drawing.Point(348, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(102, 42)
        Me.Panel3.TabIndex = 4
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(15, 7)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(75, 23)
        Me.Button3.TabIndex = 2
        Me.Button3.Text = "Cancel"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Button1)
        Me.Panel2.Controls.Add(Me.Button2)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(179, 42)
        Me.Panel2.TabIndex = 3
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(12, 9)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Done"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(93, 9)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "Save"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'TabControl
        '
        Me.TabControl.Controls.Add(Me.TabPresets)
        Me.TabControl.Controls.Add(Me.TabSyntaxColors)
        Me.TabControl.Controls.Add(Me.TabAdditionalColors)
        Me.TabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl.Location = New System.Drawing.Point(0, 0)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.Renderer = New TD.SandDock.Rendering.WhidbeyRenderer
        Me.TabControl.Size = New System.Drawing.Size(450, 243)
        Me.TabControl.TabIndex = 1
        '
        'TabPresets
        '
        Me.TabPresets.Controls.Add(Me.PresetsList)
        Me.TabPresets.Location = New System.Drawing.Point(4, 25)
        Me.TabPresets.Name = "TabPresets"
        Me.TabPresets.Padding = New System.Windows.Forms.Padding(5)
        Me.TabPresets.Size = New System.Drawing.Size(442, 214)
        Me.TabPresets.TabIndex = 0
        Me.TabPresets.Text = "Presets"
        '
        'PresetsList
        '
        Me.PresetsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PresetsList.FormattingEnabled = True
        Me.PresetsList.Location = New System.Drawing.Point(5, 5)
        Me.PresetsList.Name = "PresetsList"
        Me.PresetsList.Size = New System.Drawing.Size(432, 204)
        Me.PresetsList.TabIndex = 0
        '
        'TabSyntaxColors
        '
        Me.TabSyntaxColors.AutoScroll = True
        Me.TabSyntaxColors.Controls.Add(Me.Button4)
        Me.TabSyntaxColors.Controls.Add(Me.ButLexForeColor)
        Me.TabSyntaxColors.Controls.Add(Me.ChkBold)
        Me.TabSyntaxColors.Controls.Add(Me.ChkUnderline)
        Me.TabSyntaxColors.Controls.Add(Me.ChkItalic)
        Me.TabSyntaxColors.Controls.Add(Me.ButLexBackColor)
        Me.TabSyntaxColors.Controls.Add(Me.Label2)
        Me.TabSyntaxColors.Controls.Add(Me.Label1)
        Me.TabSyntaxColors.Controls.Add(Me.StylesList)
        Me.TabSyntaxColors.Location = New System.Drawing.Point(4, 25)
        Me.TabSyntaxColors.Name = "TabSyntaxColors"
        Me.TabSyntaxColors.Padding = New System.Windows.Forms.Padding(5)
        Me.TabSyntaxColors.Size = New System.Drawing.Size(442, 214)
        Me.TabSyntaxColors.TabIndex = 1
        Me.TabSyntaxColors.Text = "Syntax Colors"
        '
        'Button4
        '
        Me.Button4.BackColor = System.Drawing.Color.White
        Me.Button4.Location = New System.Drawing.Point(346, 36)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 27)
        Me.Button4.TabIndex = 9
        Me.Button4.Text = "Transparent"
        Me.Button4.UseVisualStyleBackColor = False
        '
        'ButLexForeColor
        '
        Me.ButLexForeColor.BackColor = System.Drawing.Color.White
        Me.ButLexForeColor.Location = New System.Drawing.Point(265, 8)
        Me.ButLexForeColor.Name = "ButLexForeColor"
        Me.ButLexForeColor.Size = New System.Drawing.Size(75, 27)
        Me.ButLexForeColor.TabIndex = 8
        Me.ButLexForeColor.UseVisualStyleBackColor = False
        '
        'ChkBold
        '
        Me.ChkBold.AutoSize = True
        Me.ChkBold.Location = New System.Drawing.Point(195, 122)
        Me.ChkBold.Name = "ChkBold"
        Me.ChkBold.Size = New System.Drawing.Size(47, 17)
        Me.ChkBold.TabIndex = 7
        Me.ChkBold.Text = "Bold"
        Me.ChkBold.UseVisualStyleBackColor = True
        '
        'ChkUnderline
        '
        Me.ChkUnderline.AutoSize = True
        Me.ChkUnderline.Location = New System.Drawing.Point(195, 99)
        Me.ChkUnderline.Name = "ChkUnderline"
        Me.ChkUnderline.Size = New System.Drawing.Size(71, 17)
        Me.ChkUnderline.TabIndex = 6
        Me.ChkUnderline.Text = "Underline"
        Me.ChkUnderline.UseVisualStyleBackColor = True
        '
        'ChkItalic
        '
        Me.ChkItalic.AutoSize = True
        Me.ChkItalic.Location = New System.Drawing.Point(195, 76)
        Me.ChkItalic.Name = "ChkItalic"
        Me.ChkItalic.Size = New System.Drawing.Size(48, 17)
        Me.ChkItalic.TabIndex = 5
        Me.ChkItalic.Text = "Italic"
        Me.ChkItalic.UseVisualStyleBackColor = True
        '
        'ButLexBackColor
        '
        Me.ButLexBackColor.BackColor = System.Drawing.Color.White
        Me.ButLexBackColor.Location = New System.Drawing.Point(265, 36)
        Me.ButLexBackColor.Name = "ButLexBackColor"
        Me.ButLexBackColor.Size = New System.Drawing.Size(75, 27)
        Me.ButLexBackColor.TabIndex = 4
        Me.ButLexBackColor.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(191, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "BackColor"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(192, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Fore Color"
        '
        'StylesList
        '
        Me.StylesList.Dock = System.Windows.Forms.DockStyle.Left
        Me.StylesList.FormattingEnabled = True
        Me.StylesList.Location = New System.Drawing.Point(5, 5)
        Me.StylesList.Name = "StylesList"
        Me.StylesList.Size = New System.Drawing.Size(180, 204)
        Me.StylesList.TabIndex = 0
        '
        'TabAdditionalColors
        '
        Me.TabAdditionalColors.AutoScroll = True
        Me.TabAdditionalColors.Controls.Add(Me.ColHiliteWordColor)
        Me.TabAdditionalColors.Controls.Add(Me.ColCurrentLine)
        Me.TabAdditionalColors.Controls.Add(Me.ColUrl)
        Me.TabAdditionalColors.Controls.Add(Me.ColTabColor)
        Me.TabAdditionalColors.Controls.Add(Me.ColSelFore)
        Me.TabAdditionalColors.Controls.Add(Me.ColSelBack)
        Me.TabAdditionalColors.Controls.Add(Me.ColLineNumsfore)
        Me.TabAdditionalColors.Controls.Add(Me.ColLineNumsBack)
        Me.TabAdditionalColors.Controls.Add(Me.ColLineSaved)
        Me.TabAdditionalColors.Controls.Add(Me.ColLineChanged)
        Me.TabAdditionalColors.Controls.Add(Me.ColGutterFore)
        Me.TabAdditionalColors.Controls.Add(Me.ColGutterBack)
        Me.TabAdditionalColors.Controls.Add(Me.ColForeColor)
        Me.TabAdditionalColors.Controls.Add(Me.ColBackColor)
        Me.TabAdditionalColors.Location = New System.Drawing.Point(4, 25)
        Me.TabAdditionalColors.Name = "TabAdditionalColors"
        Me.TabAdditionalColors.Padding = New System.Windows.Forms.Padding(5)
        Me.TabAdditionalColors.Size = New System.Drawing.Size(442, 214)
        Me.TabAdditionalColors.TabIndex = 2
        Me.TabAdditionalColors.Text = "Additional Colors"
        '
        'ColHiliteWordColor
        '
        Me.ColHiliteWordColor.Caption = "Highlight current word"
        Me.ColHiliteWordColor.Color = System.Drawing.SystemColors.Control
        Me.ColHiliteWordColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.ColHiliteWordColor.Location = New System.Drawing.Point(5, 421)
        Me.ColHiliteWordColor.Name = "ColHiliteWordColor"
        Me.ColHiliteWordColor.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ColHiliteWordColor.Size = New System.Drawing.Size(415, 32)
        Me.ColHiliteWordColor.TabIndex = 13
        '
        'ColCurrentLine
        '
        Me.ColCurrentLine.Caption = "Current Line Background"
        Me.ColCurrentLine.Color = System.Drawing.SystemColors.Control
        Me.ColCurrentLine.Dock = System.Windows.Forms.DockStyle.Top
        Me.ColCurrentLine.Location = New System.Drawing.Point(5, 389)
        Me.ColCurrentLine.Name = "ColCurrentLine"
        Me.ColCurrentLine.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ColCurrentLine.Size = New System.Drawing.Size(415, 32)
        Me.ColCurrentLine.TabIndex = 11
        '
        'ColUrl
        '
        Me.ColUrl.Caption = "Url Color"
        Me.ColUrl.Color = System.Drawing.SystemColors.Control
        Me.ColUrl.Dock = System.Windows.Forms.DockStyle.Top
        Me.ColUrl.Location = New System.Drawing.Point(5, 357)
        Me.ColUrl.Name = "ColUrl"
        Me.ColUrl.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ColUrl.Size = New System.Drawing.Size(415, 32)
        Me.ColUrl.TabIndex = 10
        '
        'ColTabColor
        '
        Me.ColTabColor.Caption = "Tab indent color"
        Me.ColTabColor.Color = System.Drawing.SystemColors.Control
        Me.ColTabColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.ColTabColor.Location = New System.Drawing.Point(5, 325)
        Me.ColTabColor.Name = "ColTabColor"
        Me.ColTabColor.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ColTabColor.Size = New System.Drawing.Size(415, 32)
        Me.ColTabColor.TabIndex = 9
        '
        'ColSelFore
        '
        Me.ColSelFore.Caption = "Selection fore color"
        Me.ColSelFore.Color = System.Drawing.SystemColors.Control
        Me.ColSelFore.Dock = System.Windows.Forms.DockStyle.Top
        Me.ColSelFore.Location = New System.Drawing.Point(5, 293)
        Me.ColSelFore.Name = "ColSelFore"
        Me.ColSelFore.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ColSelFore.Size = New System.Drawing.Size(415, 32)
        Me.ColSelFore.TabIndex = 8
        '
        'ColSelBack
        '
        Me.ColSelBack.Caption = "Selection back color"
        Me.ColSelBack.Color = System.Drawing.SystemColors.Control
        Me.ColSelBack.Dock = System.Windows.Forms.DockStyle.Top
        Me.ColSelBack.Location = New System.Drawing.Point(5, 261)
        Me.ColSelBack.Name = "ColSelBack"
        Me.ColSelBack.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ColSelBack.Size = New System.Drawing.Size(415, 32)
        Me.ColSelBack.TabIndex = 7
        '
        'ColLineNumsfore
        '
        Me.ColLineNumsfore.Caption = "Line numbers fore color"
        Me.ColLineNumsfore.Color = System.Drawing.SystemColors.Control
        Me.ColLineNumsfore.Dock = System.Windows.Forms.DockStyle.Top
        Me.ColLineNumsfore.Location = New System.Drawing.Point(5, 229)
        Me.ColLineNumsfore.Name = "ColLineNumsfore"
        Me.ColLineNumsfore.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ColLineNumsfore.Size = New System.Drawing.Size(415, 32)
        Me.ColLineNumsfore.TabIndex = 6
        '
        'ColLineNumsBack
        '
        Me.ColLineNumsBack.Caption = "Line numbers back color"
        Me.ColLineNumsBack.Color = System.Drawing.SystemColors.Control
        Me.ColLineNumsBack.Dock = System.Windows.Forms.DockStyle.Top
        Me.ColLineNumsBack.Location = New System.Drawing.Point(5, 197)
        Me.ColLineNumsBack.Name = "ColLineNumsBack"
        Me.ColLineNumsBack.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ColLineNumsBack.Size = New System.Drawing.Size(415, 32)
        Me.ColLineNumsBack.TabIndex = 5
        '
        'ColLineSaved
        '
        Me.ColLineSaved.Caption = "Line saved"
        Me.ColLineSaved.Color = System.Drawing.SystemColors.Control
        Me.ColLineSaved.Dock = System.Windows.Forms.DockStyle.Top
        Me.ColLineSaved.Location = New System.Drawing.Point(5, 165)
        Me.ColLineSaved.Name = "ColLineSaved"
        Me.ColLineSaved.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ColLineSaved.Size = New System.Drawing.Size(415, 32)
        Me.ColLineSaved.TabIndex = 4
        '
        'ColLineChanged
        '
        Me.ColLineChanged.Caption = "Line changed"
        Me.ColLineChanged.Color = System.Drawing.SystemColors.Control
        Me.ColLineChanged.Dock = System.Windows.Forms.DockStyle.Top
        Me.ColLineChanged.Location = New System.Drawing.Point(5, 133)
        Me.ColLineChanged.Name = "ColLineChanged"
        Me.ColLineChanged.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ColLineChanged.Size = New System.Drawing.Size(415, 32)
        Me.ColLineChanged.TabIndex = 3
        '
        'ColGutterFore
        '
        Me.ColGutterFore.Caption = "Gutter fore color"
        Me.ColGutterFore.Color = System.Drawing.SystemColors.Control
        Me.ColGutterFore.Dock = System.Windows.Forms.DockStyle.Top
        Me.ColGutterFore.Location = New System.Drawing.Point(5, 101)
        Me.ColGutterFore.Name = "ColGutterFore"
        Me.ColGutterFore.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ColGutterFore.Size = New System.Drawing.Size(415, 32)
        Me.ColGutterFore.TabIndex = 2
        '
        'ColGutterBack
        '
        Me.ColGutterBack.Caption = "Gutter back color"
        Me.ColGutterBack.Color = System.Drawing.SystemColors.Control
        Me.ColGutterBack.Dock = System.Windows.Forms.DockStyle.Top
        Me.ColGutterBack.Location = New System.Drawing.Point(5, 69)
        Me.ColGutterBack.Name = "ColGutterBack"
        Me.ColGutterBack.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ColGutterBack.Size = New System.Drawing.Size(415, 32)
        Me.ColGutterBack.TabIndex = 1
        '
        'ColForeColor
        '
        Me.ColForeColor.Caption = "Non Parser Fore Color"
        Me.ColForeColor.Color = System.Drawing.SystemColors.Control
        Me.ColForeColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.ColForeColor.Location = New System.Drawing.Point(5, 37)
        Me.ColForeColor.Name = "ColForeColor"
        Me.ColForeColor.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ColForeColor.Size = New System.Drawing.Size(415, 32)
        Me.ColForeColor.TabIndex = 12
        '
        'ColBackColor
        '
        Me.ColBackColor.Caption = "Back color"
        Me.ColBackColor.Color = System.Drawing.SystemColors.Control
        Me.ColBackColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.ColBackColor.Location = New System.Drawing.Point(5, 5)
        Me.ColBackColor.Name = "ColBackColor"
        Me.ColBackColor.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ColBackColor.Size = New System.Drawing.Size(415, 32)
        Me.ColBackColor.TabIndex = 0
        '
        'ColorSchemaEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(450, 285)
        Me.ControlBox = False
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ColorSchemaEditor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Editor Colors"
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.TabControl.ResumeLayout(False)
        Me.TabPresets.ResumeLayout(False)
        Me.TabSyntaxColors.ResumeLayout(False)
        Me.TabSyntaxColors.PerformLayout()
        Me.TabAdditionalColors.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents TabControl As TD.SandDock.TabControl
    Friend WithEvents TabPresets As TD.SandDock.TabPage
    Friend WithEvents TabSyntaxColors As TD.SandDock.TabPage
    Friend WithEvents TabAdditionalColors As TD.SandDock.TabPage
    Friend WithEvents PresetsList As System.Windows.Forms.ListBox
    Friend WithEvents ChkBold As System.Windows.Forms.CheckBox
    Friend WithEvents ChkUnderline As System.Windows.Forms.CheckBox
    Friend WithEvents ChkItalic As System.Windows.Forms.CheckBox
    Friend WithEvents ButLexBackColor As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents StylesList As System.Windows.Forms.ListBox
    Friend WithEvents ColBackColor As Jungle.ColorButtonText
    Friend WithEvents ColGutterBack As Jungle.ColorButtonText
    Friend WithEvents ColLineChanged As Jungle.ColorButtonText
    Friend WithEvents ColGutterFore As Jungle.ColorButtonText
    Friend WithEvents ColLineSaved As Jungle.ColorButtonText
    Friend WithEvents ColLineNumsfore As Jungle.ColorButtonText
    Friend WithEvents ColLineNumsBack As Jungle.ColorButtonText
    Friend WithEvents ColSelFore As Jungle.ColorButtonText
    Friend WithEvents ColSelBack As Jungle.ColorButtonText
    Friend WithEvents ColTabColor As Jungle.ColorButtonText
    Friend WithEvents ColUrl As Jungle.ColorButtonText
    Friend WithEvents ColCurrentLine As Jungle.ColorButtonText
    Friend WithEvents ButLexForeColor As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents ColForeColor As Jungle.ColorButtonText
    Friend WithEvents ColHiliteWordColor As Jungle.ColorButtonText
End Class
