<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FirstRunSDKInstaller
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FirstRunSDKInstaller))
        Me.Header = New System.Windows.Forms.Label()
        Me.ButOk = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.chkWindows = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkAndroid = New System.Windows.Forms.CheckBox()
        Me.chkWin8 = New System.Windows.Forms.CheckBox()
        Me.chkFlash = New System.Windows.Forms.CheckBox()
        Me.chkHTML5 = New System.Windows.Forms.CheckBox()
        Me.butCancel = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Header
        '
        Me.Header.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Header.Location = New System.Drawing.Point(39, 0)
        Me.Header.Name = "Header"
        Me.Header.Size = New System.Drawing.Size(495, 41)
        Me.Header.TabIndex = 1
        Me.Header.Text = "Install additional SDK"
        Me.Header.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButOk
        '
        Me.ButOk.Location = New System.Drawing.Point(421, 3)
        Me.ButOk.Name = "ButOk"
        Me.ButOk.Size = New System.Drawing.Size(100, 31)
        Me.ButOk.TabIndex = 3
        Me.ButOk.Text = "Done"
        Me.ButOk.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(39, 41)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'chkWindows
        '
        Me.chkWindows.AutoSize = True
        Me.chkWindows.Checked = True
        Me.chkWindows.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkWindows.Location = New System.Drawing.Point(12, 12)
        Me.chkWindows.Name = "chkWindows"
        Me.chkWindows.Size = New System.Drawing.Size(140, 17)
        Me.chkWindows.TabIndex = 4
        Me.chkWindows.Text = "Windows desktop game"
        Me.chkWindows.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.chkAndroid)
        Me.Panel1.Controls.Add(Me.chkWin8)
        Me.Panel1.Controls.Add(Me.chkFlash)
        Me.Panel1.Controls.Add(Me.chkHTML5)
        Me.Panel1.Controls.Add(Me.chkWindows)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(15, 15)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(504, 263)
        Me.Panel1.TabIndex = 5
        '
        'chkAndroid
        '
        Me.chkAndroid.AutoSize = True
        Me.chkAndroid.Checked = True
        Me.chkAndroid.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAndroid.Location = New System.Drawing.Point(12, 104)
        Me.chkAndroid.Name = "chkAndroid"
        Me.chkAndroid.Size = New System.Drawing.Size(175, 17)
        Me.chkAndroid.TabIndex = 8
        Me.chkAndroid.Text = "Android game (including OUYA)"
        Me.chkAndroid.UseVisualStyleBackColor = True
        '
        'chkWin8
        '
        Me.chkWin8.AutoSize = True
        Me.chkWin8.Location = New System.Drawing.Point(12, 81)
        Me.chkWin8.Name = "chkWin8"
        Me.chkWin8.Size = New System.Drawing.Size(155, 17)
        Me.chkWin8.TabIndex = 7
        Me.chkWin8.Text = "Windows 8 Universal game"
        Me.chkWin8.UseVisualStyleBackColor = True
        '
        'chkFlash
        '
        Me.chkFlash.AutoSize = True
        Me.chkFlash.Checked = True
        Me.chkFlash.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFlash.Location = New System.Drawing.Point(12, 58)
        Me.chkFlash.Name = "chkFlash"
        Me.chkFlash.Size = New System.Drawing.Size(114, 17)
        Me.chkFlash.TabIndex = 6
        Me.chkFlash.Text = "Adobe Flash game"
        Me.chkFlash.UseVisualStyleBackColor = True
        '
        'chkHTML5
        '
        Me.chkHTML5.AutoSize = True
        Me.chkHTML5.Checked = True
        Me.chkHTML5.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkHTML5.Enabled = False
        Me.chkHTML5.Location = New System.Drawing.Point(12, 35)
        Me.chkHTML5.Name = "chkHTML5"
        Me.chkHTML5.Size = New System.Drawing.Size(91, 17)
        Me.chkHTML5.TabIndex = 5
        Me.chkHTML5.Text = "HTML5 game"
        Me.chkHTML5.UseVisualStyleBackColor = True
        '
        'butCancel
        '
        Me.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.butCancel.Location = New System.Drawing.Point(315, 3)
        Me.butCancel.Name = "butCancel"
        Me.butCancel.Size = New System.Drawing.Size(100, 32)
        Me.butCancel.TabIndex = 6
        Me.butCancel.Text = "Cancel"
        Me.butCancel.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Panel1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 41)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Padding = New System.Windows.Forms.Padding(15)
        Me.Panel3.Size = New System.Drawing.Size(534, 293)
        Me.Panel3.TabIndex = 8
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Header)
        Me.Panel4.Controls.Add(Me.PictureBox1)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(534, 41)
        Me.Panel4.TabIndex = 9
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.ButOk)
        Me.FlowLayoutPanel1.Controls.Add(Me.butCancel)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 334)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(534, 49)
        Me.FlowLayoutPanel1.TabIndex = 10
        '
        'FirstRunSDKInstaller
        '
        Me.AcceptButton = Me.ButOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.butCancel
        Me.ClientSize = New System.Drawing.Size(534, 383)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Controls.Add(Me.Panel4)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FirstRunSDKInstaller"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Additional SDK installer"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Header As System.Windows.Forms.Label
    Friend WithEvents ButOk As System.Windows.Forms.Button
    Friend WithEvents chkWindows As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents chkAndroid As System.Windows.Forms.CheckBox
    Friend WithEvents chkWin8 As System.Windows.Forms.CheckBox
    Friend WithEvents chkFlash As System.Windows.Forms.CheckBox
    Friend WithEvents chkHTML5 As System.Windows.Forms.CheckBox
    Friend WithEvents butCancel As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
End Class
