<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizBrowser
    Inherits System.Windows.Forms.UserControl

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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ButCancel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ButNext = New System.Windows.Forms.Button()
        Me.PageBrowser = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ButCancel)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.ButNext)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 351)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(0, 12, 15, 12)
        Me.Panel1.Size = New System.Drawing.Size(579, 55)
        Me.Panel1.TabIndex = 0
        '
        'ButCancel
        '
        Me.ButCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButCancel.Location = New System.Drawing.Point(374, 12)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(90, 31)
        Me.ButCancel.TabIndex = 2
        Me.ButCancel.Text = "Cancel"
        Me.ButCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label1.Location = New System.Drawing.Point(464, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(10, 31)
        Me.Label1.TabIndex = 1
        '
        'ButNext
        '
        Me.ButNext.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButNext.Location = New System.Drawing.Point(474, 12)
        Me.ButNext.Name = "ButNext"
        Me.ButNext.Size = New System.Drawing.Size(90, 31)
        Me.ButNext.TabIndex = 0
        Me.ButNext.Text = "Next >"
        Me.ButNext.UseVisualStyleBackColor = True
        '
        'PageBrowser
        '
        Me.PageBrowser.BackColor = System.Drawing.SystemColors.Window
        Me.PageBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PageBrowser.Location = New System.Drawing.Point(0, 52)
        Me.PageBrowser.Name = "PageBrowser"
        Me.PageBrowser.Padding = New System.Windows.Forms.Padding(10, 0, 10, 10)
        Me.PageBrowser.Size = New System.Drawing.Size(579, 299)
        Me.PageBrowser.TabIndex = 1
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(579, 52)
        Me.Panel2.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Window
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Label2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Padding = New System.Windows.Forms.Padding(10, 10, 0, 0)
        Me.Label2.Size = New System.Drawing.Size(579, 52)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Page tittle text"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'WizBrowser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PageBrowser)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "WizBrowser"
        Me.Size = New System.Drawing.Size(579, 406)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ButCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ButNext As System.Windows.Forms.Button
    Friend WithEvents PageBrowser As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
