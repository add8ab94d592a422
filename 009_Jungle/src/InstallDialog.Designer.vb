<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InstallDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(InstallDialog))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Header = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ButNo = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ButYes = New System.Windows.Forms.Button()
        Me.PBar = New System.Windows.Forms.ProgressBar()
        Me.Info = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.ConsoleTxt = New System.Windows.Forms.TextBox()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.Panel1.Controls.Add(Me.Header)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(512, 47)
        Me.Panel1.TabIndex = 0
        '
        'Header
        '
        Me.Header.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Header.Location = New System.Drawing.Point(49, 0)
        Me.Header.Name = "Header"
        Me.Header.Size = New System.Drawing.Size(463, 47)
        Me.Header.TabIndex = 1
        Me.Header.Text = "..."
        Me.Header.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(49, 47)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.Panel2.Controls.Add(Me.ButNo)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.ButYes)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 311)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(10)
        Me.Panel2.Size = New System.Drawing.Size(512, 47)
        Me.Panel2.TabIndex = 1
        '
        'ButNo
        '
        Me.ButNo.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButNo.Location = New System.Drawing.Point(338, 10)
        Me.ButNo.Name = "ButNo"
        Me.ButNo.Size = New System.Drawing.Size(77, 27)
        Me.ButNo.TabIndex = 1
        Me.ButNo.Text = "Cancel"
        Me.ButNo.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label1.Location = New System.Drawing.Point(415, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(10, 27)
        Me.Label1.TabIndex = 2
        '
        'ButYes
        '
        Me.ButYes.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButYes.Location = New System.Drawing.Point(425, 10)
        Me.ButYes.Name = "ButYes"
        Me.ButYes.Size = New System.Drawing.Size(77, 27)
        Me.ButYes.TabIndex = 0
        Me.ButYes.Text = "Next >"
        Me.ButYes.UseVisualStyleBackColor = True
        '
        'PBar
        '
        Me.PBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PBar.Location = New System.Drawing.Point(20, 221)
        Me.PBar.MarqueeAnimationSpeed = 130
        Me.PBar.Name = "PBar"
        Me.PBar.Size = New System.Drawing.Size(472, 23)
        Me.PBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.PBar.TabIndex = 2
        '
        'Info
        '
        Me.Info.BackColor = System.Drawing.Color.Transparent
        Me.Info.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Info.Location = New System.Drawing.Point(148, 20)
        Me.Info.Name = "Info"
        Me.Info.Size = New System.Drawing.Size(344, 201)
        Me.Info.TabIndex = 3
        Me.Info.Text = "..."
        '
        'Panel3
        '
        Me.Panel3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Panel3.Controls.Add(Me.ConsoleTxt)
        Me.Panel3.Controls.Add(Me.Info)
        Me.Panel3.Controls.Add(Me.PictureBox2)
        Me.Panel3.Controls.Add(Me.PBar)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 47)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Padding = New System.Windows.Forms.Padding(20)
        Me.Panel3.Size = New System.Drawing.Size(512, 264)
        Me.Panel3.TabIndex = 4
        '
        'PictureBox2
        '
        Me.PictureBox2.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox2.Image = My.Resources.Resources.android_big
        Me.PictureBox2.Location = New System.Drawing.Point(20, 20)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(128, 201)
        Me.PictureBox2.TabIndex = 4
        Me.PictureBox2.TabStop = False
        '
        'ConsoleTxt
        '
        Me.ConsoleTxt.BackColor = System.Drawing.SystemColors.Window
        Me.ConsoleTxt.Location = New System.Drawing.Point(151, 52)
        Me.ConsoleTxt.Multiline = True
        Me.ConsoleTxt.Name = "ConsoleTxt"
        Me.ConsoleTxt.ReadOnly = True
        Me.ConsoleTxt.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.ConsoleTxt.Size = New System.Drawing.Size(338, 189)
        Me.ConsoleTxt.TabIndex = 5
        Me.ConsoleTxt.WordWrap = False
        '
        'InstallDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(512, 358)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "InstallDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Jungle Ide - Automated SDK Setup"
        Me.Panel1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Header As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ButNo As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ButYes As System.Windows.Forms.Button
    Friend WithEvents PBar As System.Windows.Forms.ProgressBar
    Friend WithEvents Info As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents ConsoleTxt As System.Windows.Forms.TextBox
End Class
