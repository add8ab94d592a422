<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditorControl
    Inherits TD.SandDock.UserTabbedDocument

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

        Me.components = New System.ComponentModel.Container
        Dim D As TD.SandDock.DockingRules = New TD.SandDock.DockingRules
        Me.View1 = New QWhale.Editor.SyntaxEdit(Me.components)
        Me.HeaderContainerNT = New System.Windows.Forms.Panel
        Me.LangToolsNT = New System.Windows.Forms.Panel
        Me.LinePanelNT = New System.Windows.Forms.Panel
        Me.View2 = New QWhale.Editor.SyntaxEdit(Me.components)
        Me.LblFullFileNameNT = New System.Windows.Forms.Label
        Me.ErrorTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.Splitter1NT = New System.Windows.Forms.Splitter
        Me.ShowError = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker
        Me.HeaderContainerNT.SuspendLayout()
        CType(Me.ShowError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'View1
        '
        Me.View1.BackColor = System.Drawing.SystemColors.Window
        Me.View1.BorderColor = System.Drawing.SystemColors.ButtonFace
        Me.View1.BorderStyle = QWhale.Common.EditBorderStyle.None
        Me.View1.Braces.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.View1.Braces.BracesOptions = CType(((QWhale.Editor.TextSource.BracesOptions.InArea Or QWhale.Editor.TextSource.BracesOptions.Closed) _
                    Or QWhale.Editor.TextSource.BracesOptions.Highlight), QWhale.Editor.TextSource.BracesOptions)
        Me.View1.Braces.ForeColor = System.Drawing.Color.Red
        Me.View1.Braces.UseRoundRect = True
        Me.View1.CodeCompletionChars = New Char() {Global.Microsoft.VisualBasic.ChrW(46), Global.Microsoft.VisualBasic.ChrW(40), Global.Microsoft.VisualBasic.ChrW(91), Global.Microsoft.VisualBasic.ChrW(93), Global.Microsoft.VisualBasic.ChrW(41)}
        Me.View1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.View1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.View1.EditMargin.ShowHints = True
        Me.View1.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.View1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.View1.Gutter.HighlightOutlineAreaColor = System.Drawing.Color.Lavender
        Me.View1.Gutter.LineNumbersAlignment = System.Drawing.StringAlignment.Far
        Me.View1.Gutter.LineNumbersForeColor = System.Drawing.Color.Silver
        Me.View1.Gutter.Options = CType(93, QWhale.Editor.GutterOptions)
        Me.View1.Gutter.OutlineImageBackColor = System.Drawing.Color.Transparent
        Me.View1.HyperText.HighlightHyperText = True
        Me.View1.LineSeparator.ContentDividerColor = System.Drawing.Color.Silver
        Me.View1.LineSeparator.HighlightBackColor = System.Drawing.Color.Beige
        Me.View1.LineSeparator.LineColor = System.Drawing.Color.Empty
        Me.View1.LineSeparator.Options = CType(17, QWhale.Editor.SeparatorOptions)
        Me.View1.Location = New System.Drawing.Point(0, 210)
        Me.View1.Name = "View1"
        Me.View1.Outlining.AllowOutlining = True
        Me.View1.Outlining.ImageSize = 8
        Me.View1.Pages.ApplyRulerToAllPages = True
        Me.View1.Pages.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.View1.Pages.RulerOptions = QWhale.Editor.RulerOptions.None
        Me.View1.Pages.RulerUnits = CType(0, QWhale.Editor.RulerUnits)
        Me.View1.Scrolling.Options = CType(263, QWhale.Editor.ScrollingOptions)
        Me.View1.SearchGlobal = False
        Me.View1.Selection.Options = CType(229632, QWhale.Editor.SelectionOptions)
        Me.View1.Size = New System.Drawing.Size(516, 186)
        Me.View1.SyntaxPaint.DrawColumnsIndent = True
        Me.View1.TabIndex = 0
        Me.View1.Text = "SyntaxEdit1"
        Me.View1.UseDefaultMenu = False
        '
        'HeaderContainerNT
        '
        Me.HeaderContainerNT.BackColor = System.Drawing.SystemColors.Control
        Me.HeaderContainerNT.Controls.Add(Me.LangToolsNT)
        Me.HeaderContainerNT.Controls.Add(Me.LinePanelNT)
        Me.HeaderContainerNT.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderContainerNT.Location = New System.Drawing.Point(0, 20)
        Me.HeaderContainerNT.Name = "HeaderContainerNT"
        Me.HeaderContainerNT.Size = New System.Drawing.Size(516, 25)
        Me.HeaderContainerNT.TabIndex = 1
        '
        'LangToolsNT
        '
        Me.LangToolsNT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LangToolsNT.Location = New System.Drawing.Point(0, 0)
        Me.LangToolsNT.Name = "LangToolsNT"
        Me.LangToolsNT.Size = New System.Drawing.Size(516, 23)
        Me.LangToolsNT.TabIndex = 1
        Me.LangToolsNT.Visible = False
        '
        'LinePanelNT
        '
        Me.LinePanelNT.BackColor = System.Drawing.SystemColors.ControlDark
        Me.LinePanelNT.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LinePanelNT.Location = New System.Drawing.Point(0, 23)
        Me.LinePanelNT.Margin = New System.Windows.Forms.Padding(0)
        Me.LinePanelNT.Name = "LinePanelNT"
        Me.LinePanelNT.Size = New System.Drawing.Size(516, 2)
        Me.LinePanelNT.TabIndex = 3
        '
        'View2
        '
        Me.View2.BackColor = System.Drawing.SystemColors.Window
        Me.View2.BorderColor = System.Drawing.SystemColors.ButtonFace
        Me.View2.BorderStyle = QWhale.Common.EditBorderStyle.None
        Me.View2.Braces.BracesOptions = CType(((QWhale.Editor.TextSource.BracesOptions.InArea Or QWhale.Editor.TextSource.BracesOptions.Closed) _
                    Or QWhale.Editor.TextSource.BracesOptions.Highlight), QWhale.Editor.TextSource.BracesOptions)
        Me.View2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.View2.Dock = System.Windows.Forms.DockStyle.Top
        Me.View2.EditMargin.ShowHints = True
        Me.View2.Font = New System.Drawing.Font("Courier New", 10.0!)
        Me.View2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.View2.Gutter.LineNumbersAlignment = System.Drawing.StringAlignment.Far
        Me.View2.Gutter.LineNumbersForeColor = System.Drawing.Color.Silver
        Me.View2.Gutter.Options = CType(93, QWhale.Editor.GutterOptions)
        Me.View2.Gutter.OutlineImageBackColor = System.Drawing.Color.Transparent
        Me.View2.HyperText.HighlightHyperText = True
        Me.View2.IndentOptions = CType(2, QWhale.Editor.TextSource.IndentOptions)
        Me.View2.LineSeparator.ContentDividerColor = System.Drawing.Color.Silver
        Me.View2.LineSeparator.HighlightBackColor = System.Drawing.Color.Beige
        Me.View2.LineSeparator.LineColor = System.Drawing.Color.Empty
        Me.View2.LineSeparator.Options = CType(17, QWhale.Editor.SeparatorOptions)
        Me.View2.Location = New System.Drawing.Point(0, 45)
        Me.View2.Name = "View2"
        Me.View2.Outlining.AllowOutlining = True
        Me.View2.Outlining.ImageSize = 8
        Me.View2.Scrolling.Options = CType(7, QWhale.Editor.ScrollingOptions)
        Me.View2.SearchGlobal = False
        Me.View2.Selection.Options = CType(229632, QWhale.Editor.SelectionOptions)
        Me.View2.Size = New System.Drawing.Size(516, 155)
        Me.View2.SyntaxPaint.DrawColumnsIndent = True
        Me.View2.SyntaxPaint.SyntaxErrorsHints = False
        Me.View2.TabIndex = 2
        Me.View2.Text = "SyntaxEdit1"
        Me.View2.UseDefaultMenu = False
        Me.View2.Visible = False
        '
        'LblFullFileNameNT
        '
        Me.LblFullFileNameNT.AutoEllipsis = True
        Me.LblFullFileNameNT.BackColor = System.Drawing.SystemColors.Info
        Me.LblFullFileNameNT.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblFullFileNameNT.ForeColor = System.Drawing.SystemColors.InfoText
        Me.LblFullFileNameNT.Image = My.Resources.Resources.DocumentHS
        Me.LblFullFileNameNT.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LblFullFileNameNT.Location = New System.Drawing.Point(0, 0)
        Me.LblFullFileNameNT.Name = "LblFullFileNameNT"
        Me.LblFullFileNameNT.Size = New System.Drawing.Size(516, 20)
        Me.LblFullFileNameNT.TabIndex = 4
        Me.LblFullFileNameNT.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LblFullFileNameNT.Visible = False
        '
        'ErrorTip
        '
        Me.ErrorTip.ToolTipIcon = System.Windows.Forms.ToolTipIcon.[Error]
        Me.ErrorTip.ToolTipTitle = "Compilation error"
        '
        'Splitter1NT
        '
        Me.Splitter1NT.BackColor = System.Drawing.SystemColors.Control
        Me.Splitter1NT.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter1NT.Location = New System.Drawing.Point(0, 200)
        Me.Splitter1NT.Name = "Splitter1NT"
        Me.Splitter1NT.Size = New System.Drawing.Size(516, 10)
        Me.Splitter1NT.TabIndex = 6
        Me.Splitter1NT.TabStop = False
        Me.Splitter1NT.Visible = False
        '
        'ShowError
        '
        Me.ShowError.ContainerControl = Me
        '
        'EditorControl
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.View1)
        Me.Controls.Add(Me.Splitter1NT)
        Me.Controls.Add(Me.View2)
        Me.Controls.Add(Me.HeaderContainerNT)
        Me.Controls.Add(Me.LblFullFileNameNT)
        D.AllowDockBottom = False
        D.AllowDockLeft = False
        D.AllowDockRight = False
        D.AllowDockTop = False
        D.AllowFloat = True
        D.AllowTab = True
        Me.DockingRules = D
        Me.Name = "EditorControl"
        Me.PrimaryControl = Me.View1
        Me.Size = New System.Drawing.Size(516, 396)
        Me.Text = "EditorControl"
        Me.HeaderContainerNT.ResumeLayout(False)
        CType(Me.ShowError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents View1 As QWhale.Editor.SyntaxEdit
    Friend WithEvents HeaderContainerNT As System.Windows.Forms.Panel
    Friend WithEvents LangToolsNT As System.Windows.Forms.Panel
    Friend WithEvents View2 As QWhale.Editor.SyntaxEdit
    Friend WithEvents LinePanelNT As System.Windows.Forms.Panel
    Friend WithEvents LblFullFileNameNT As System.Windows.Forms.Label
    Friend WithEvents ErrorTip As System.Windows.Forms.ToolTip
    Friend WithEvents Splitter1NT As System.Windows.Forms.Splitter
    Friend WithEvents ShowError As System.Windows.Forms.ErrorProvider
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
End Class
