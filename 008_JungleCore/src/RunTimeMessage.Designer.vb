<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RunTimeMessage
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
        Me.components = New System.ComponentModel.Container()
        Me.Info = New System.Windows.Forms.Label()
        Me.ExtraInfo = New System.Windows.Forms.Label()
        Me.Image = New System.Windows.Forms.PictureBox()
        Me.FootPanel = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ModalTimerChecker = New System.Windows.Forms.Timer(Me.components)
        CType(Me.Image, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FootPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Info
        '
        Me.Info.Location = New System.Drawing.Point(62, 22)
        Me.Info.Name = "Info"
        Me.Info.Size = New System.Drawing.Size(419, 34)
        Me.Info.TabIndex = 1
        Me.Info.Text = "Label1"
        '
        'ExtraInfo
        '
        Me.ExtraInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExtraInfo.Location = New System.Drawing.Point(5, 10)
        Me.ExtraInfo.Name = "ExtraInfo"
        Me.ExtraInfo.Size = New System.Drawing.Size(362, 31)
        Me.ExtraInfo.TabIndex = 2
        '
        'Image
        '
        Me.Image.Image = My.Resources.Resources.JUNGLEIDE_32
        Me.Image.Location = New System.Drawing.Point(9, 10)
        Me.Image.Name = "Image"
        Me.Image.Size = New System.Drawing.Size(48, 48)
        Me.Image.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.Image.TabIndex = 0
        Me.Image.TabStop = False
        '
        'FootPanel
        '
        Me.FootPanel.BackColor = System.Drawing.SystemColors.Control
        Me.FootPanel.Controls.Add(Me.ExtraInfo)
        Me.FootPanel.Controls.Add(Me.Button1)
        Me.FootPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FootPanel.Location = New System.Drawing.Point(0, 64)
        Me.FootPanel.Name = "FootPanel"
        Me.FootPanel.Padding = New System.Windows.Forms.Padding(5, 10, 5, 10)
        Me.FootPanel.Size = New System.Drawing.Size(486, 51)
        Me.FootPanel.TabIndex = 5
        '
        'Button1
        '
        Me.Button1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Button1.Enabled = False
        Me.Button1.Location = New System.Drawing.Point(367, 10)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(114, 31)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Wait..."
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ModalTimerChecker
        '
        Me.ModalTimerChecker.Enabled = True
        '
        'RunTimeMessage
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(486, 115)
        Me.ControlBox = False
        Me.Controls.Add(Me.FootPanel)
        Me.Controls.Add(Me.Info)
        Me.Controls.Add(Me.Image)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RunTimeMessage"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Jungle Ide"
        CType(Me.Image, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FootPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents Info As System.Windows.Forms.Label
    Public WithEvents ExtraInfo As System.Windows.Forms.Label
    Friend WithEvents FootPanel As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Public WithEvents Image As System.Windows.Forms.PictureBox
    Friend WithEvents ModalTimerChecker As System.Windows.Forms.Timer
End Class
