Imports MediaPreview
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GraphicPreview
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GraphicPreview))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Button2 = New System.Windows.Forms.Button
        Me.PicSize = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.PicColorSample = New System.Windows.Forms.Label
        Me.PicARGB = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.PicHTML = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.PicRGB = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.PicAlpha = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.CurColorSample = New System.Windows.Forms.Label
        Me.CurARGB = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.CurHTML = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.CurRGB = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.CurAlpha = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.SelSize = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Coordinates = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.TrackBar1 = New System.Windows.Forms.TrackBar
        Me.LblFileName = New System.Windows.Forms.Label
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.TxtPos = New System.Windows.Forms.ToolStripStatusLabel
        Me.ImagePreview1 = New MediaPreview.ImagePreview
        Me.Panel1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Button2)
        Me.Panel1.Controls.Add(Me.PicSize)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.GroupBox2)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.SelSize)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Coordinates)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.TrackBar1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 24)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(157, 574)
        Me.Panel1.TabIndex = 1
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(6, 443)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(143, 23)
        Me.Button2.TabIndex = 21
        Me.Button2.Text = "Center Image"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'PicSize
        '
        Me.PicSize.BackColor = System.Drawing.SystemColors.Window
        Me.PicSize.Location = New System.Drawing.Point(75, 92)
        Me.PicSize.Name = "PicSize"
        Me.PicSize.ReadOnly = True
        Me.PicSize.Size = New System.Drawing.Size(74, 20)
        Me.PicSize.TabIndex = 10
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 92)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Image Size:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Button1)
        Me.GroupBox2.Controls.Add(Me.PicColorSample)
        Me.GroupBox2.Controls.Add(Me.PicARGB)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.PicHTML)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.PicRGB)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.PicAlpha)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 269)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(143, 168)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Picked Color"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(6, 143)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(131, 23)
        Me.Button1.TabIndex = 20
        Me.Button1.Text = "Pick a color"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'PicColorSample
        '
        Me.PicColorSample.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PicColorSample.Location = New System.Drawing.Point(52, 16)
        Me.PicColorSample.Name = "PicColorSample"
        Me.PicColorSample.Size = New System.Drawing.Size(85, 20)
        Me.PicColorSample.TabIndex = 19
        '
        'PicARGB
        '
        Me.PicARGB.BackColor = System.Drawing.SystemColors.Window
        Me.PicARGB.Location = New System.Drawing.Point(51, 117)
        Me.PicARGB.Name = "PicARGB"
        Me.PicARGB.ReadOnly = True
        Me.PicARGB.Size = New System.Drawing.Size(88, 20)
        Me.PicARGB.TabIndex = 18
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 120)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(37, 13)
        Me.Label8.TabIndex = 17
        Me.Label8.Text = "ARGB"
        '
        'PicHTML
        '
        Me.PicHTML.BackColor = System.Drawing.SystemColors.Window
        Me.PicHTML.Location = New System.Drawing.Point(52, 91)
        Me.PicHTML.Name = "PicHTML"
        Me.PicHTML.ReadOnly = True
        Me.PicHTML.Size = New System.Drawing.Size(88, 20)
        Me.PicHTML.TabIndex = 16
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(9, 94)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(40, 13)
        Me.Label11.TabIndex = 15
        Me.Label11.Text = "HTML:"
        '
        'PicRGB
        '
        Me.PicRGB.BackColor = System.Drawing.SystemColors.Window
        Me.PicRGB.Location = New System.Drawing.Point(50, 65)
        Me.PicRGB.Name = "PicRGB"
        Me.PicRGB.ReadOnly = True
        Me.PicRGB.Size = New System.Drawing.Size(88, 20)
        Me.PicRGB.TabIndex = 10
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(7, 68)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(33, 13)
        Me.Label12.TabIndex = 9
        Me.Label12.Text = "RGB:"
        '
        'PicAlpha
        '
        Me.PicAlpha.BackColor = System.Drawing.SystemColors.Window
        Me.PicAlpha.Location = New System.Drawing.Point(50, 39)
        Me.PicAlpha.Name = "PicAlpha"
        Me.PicAlpha.ReadOnly = True
        Me.PicAlpha.Size = New System.Drawing.Size(88, 20)
        Me.PicAlpha.TabIndex = 8
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(7, 42)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(37, 13)
        Me.Label13.TabIndex = 7
        Me.Label13.Text = "Alpha:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CurColorSample)
        Me.GroupBox1.Controls.Add(Me.CurARGB)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.CurHTML)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.CurRGB)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.CurAlpha)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 118)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(143, 145)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Curent Color"
        '
        'CurColorSample
        '
        Me.CurColorSample.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.CurColorSample.Location = New System.Drawing.Point(50, 16)
        Me.CurColorSample.Name = "CurColorSample"
        Me.CurColorSample.Size = New System.Drawing.Size(87, 20)
        Me.CurColorSample.TabIndex = 19
        '
        'CurARGB
        '
        Me.CurARGB.BackColor = System.Drawing.SystemColors.Window
        Me.CurARGB.Location = New System.Drawing.Point(51, 117)
        Me.CurARGB.Name = "CurARGB"
        Me.CurARGB.ReadOnly = True
        Me.CurARGB.Size = New System.Drawing.Size(88, 20)
        Me.CurARGB.TabIndex = 18
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(8, 120)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(37, 13)
        Me.Label10.TabIndex = 17
        Me.Label10.Text = "ARGB"
        '
        'CurHTML
        '
        Me.CurHTML.BackColor = System.Drawing.SystemColors.Window
        Me.CurHTML.Location = New System.Drawing.Point(52, 91)
        Me.CurHTML.Name = "CurHTML"
        Me.CurHTML.ReadOnly = True
        Me.CurHTML.Size = New System.Drawing.Size(88, 20)
        Me.CurHTML.TabIndex = 16
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(9, 94)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(40, 13)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "HTML:"
        '
        'CurRGB
        '
        Me.CurRGB.BackColor = System.Drawing.SystemColors.Window
        Me.CurRGB.Location = New System.Drawing.Point(50, 65)
        Me.CurRGB.Name = "CurRGB"
        Me.CurRGB.ReadOnly = True
        Me.CurRGB.Size = New System.Drawing.Size(88, 20)
        Me.CurRGB.TabIndex = 10
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(7, 68)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(33, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "RGB:"
        '
        'CurAlpha
        '
        Me.CurAlpha.BackColor = System.Drawing.SystemColors.Window
        Me.CurAlpha.Location = New System.Drawing.Point(50, 39)
        Me.CurAlpha.Name = "CurAlpha"
        Me.CurAlpha.ReadOnly = True
        Me.CurAlpha.Size = New System.Drawing.Size(88, 20)
        Me.CurAlpha.TabIndex = 8
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(7, 42)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(37, 13)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Alpha:"
        '
        'SelSize
        '
        Me.SelSize.BackColor = System.Drawing.SystemColors.Window
        Me.SelSize.Location = New System.Drawing.Point(75, 66)
        Me.SelSize.Name = "SelSize"
        Me.SelSize.ReadOnly = True
        Me.SelSize.Size = New System.Drawing.Size(74, 20)
        Me.SelSize.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 66)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(51, 13)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Sel. Size:"
        '
        'Coordinates
        '
        Me.Coordinates.BackColor = System.Drawing.SystemColors.Window
        Me.Coordinates.Location = New System.Drawing.Point(75, 37)
        Me.Coordinates.Name = "Coordinates"
        Me.Coordinates.ReadOnly = True
        Me.Coordinates.Size = New System.Drawing.Size(74, 20)
        Me.Coordinates.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 40)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(67, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Sel. position:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(37, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Zoom:"
        '
        'TrackBar1
        '
        Me.TrackBar1.Location = New System.Drawing.Point(46, 11)
        Me.TrackBar1.Maximum = 20
        Me.TrackBar1.Minimum = 1
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(103, 45)
        Me.TrackBar1.TabIndex = 0
        Me.TrackBar1.TickFrequency = 2
        Me.TrackBar1.Value = 1
        '
        'LblFileName
        '
        Me.LblFileName.AutoEllipsis = True
        Me.LblFileName.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblFileName.Location = New System.Drawing.Point(0, 0)
        Me.LblFileName.Name = "LblFileName"
        Me.LblFileName.Size = New System.Drawing.Size(617, 24)
        Me.LblFileName.TabIndex = 2
        Me.LblFileName.Text = "Label2"
        Me.LblFileName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.TxtPos})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 598)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(617, 22)
        Me.StatusStrip1.TabIndex = 2
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(572, 17)
        Me.ToolStripStatusLabel1.Spring = True
        Me.ToolStripStatusLabel1.Text = "Space+Click to move, Ctrl to see guides"
        '
        'TxtPos
        '
        Me.TxtPos.Name = "TxtPos"
        Me.TxtPos.Size = New System.Drawing.Size(30, 17)
        Me.TxtPos.Text = "(0,0)"
        '
        'ImagePreview1
        '
        Me.ImagePreview1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ImagePreview1.DrawRullers = True
        Me.ImagePreview1.Filename = Nothing
        Me.ImagePreview1.Image = My.Resources.Resources.NewDocumentHS
        Me.ImagePreview1.Location = New System.Drawing.Point(157, 24)
        Me.ImagePreview1.Name = "ImagePreview1"
        Me.ImagePreview1.Offset = New System.Drawing.Point(0, 0)
        Me.ImagePreview1.SelectionPosition = New System.Drawing.Point(0, 0)
        Me.ImagePreview1.SelectionSize = New System.Drawing.Size(0, 0)
        Me.ImagePreview1.Size = New System.Drawing.Size(460, 574)
        Me.ImagePreview1.TabIndex = 0
        Me.ImagePreview1.Zoom = CType(resources.GetObject("ImagePreview1.Zoom"), System.Drawing.PointF)
        '
        'GraphicPreview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(617, 620)
        Me.Controls.Add(Me.ImagePreview1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.LblFileName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "GraphicPreview"
        Me.Text = "Graphics preview"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ImagePreview1 As MediaPreview.ImagePreview
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents PicSize As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents PicColorSample As System.Windows.Forms.Label
    Friend WithEvents PicARGB As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents PicHTML As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents PicRGB As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents PicAlpha As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CurColorSample As System.Windows.Forms.Label
    Friend WithEvents CurARGB As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents CurHTML As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents CurRGB As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CurAlpha As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents SelSize As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Coordinates As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LblFileName As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TxtPos As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
