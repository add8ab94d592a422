Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmModUpdater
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PanelPBar = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ModName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CurrentVersion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.InstalledVersion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColUpdate = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.UpdateInfo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.UpdateLocation = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MakeBackup = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.MoreDetails = New System.Windows.Forms.DataGridViewLinkColumn()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.PanelPBar.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ModName, Me.CurrentVersion, Me.InstalledVersion, Me.ColUpdate, Me.UpdateInfo, Me.UpdateLocation, Me.MakeBackup, Me.MoreDetails})
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.Location = New System.Drawing.Point(0, 0)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.Size = New System.Drawing.Size(574, 175)
        Me.DataGridView1.TabIndex = 0
        Me.DataGridView1.Visible = False
        '
        'Button1
        '
        Me.Button1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Button1.Location = New System.Drawing.Point(440, 10)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(134, 33)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Done"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.PanelPBar)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(10, 185)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.Panel1.Size = New System.Drawing.Size(574, 43)
        Me.Panel1.TabIndex = 2
        '
        'PanelPBar
        '
        Me.PanelPBar.Controls.Add(Me.Label1)
        Me.PanelPBar.Controls.Add(Me.ProgressBar1)
        Me.PanelPBar.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelPBar.Location = New System.Drawing.Point(0, 10)
        Me.PanelPBar.Name = "PanelPBar"
        Me.PanelPBar.Size = New System.Drawing.Size(268, 33)
        Me.PanelPBar.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(135, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(106, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Getting updates list..."
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(3, 17)
        Me.ProgressBar1.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(126, 13)
        Me.ProgressBar1.TabIndex = 2
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.Panel2.Controls.Add(Me.DataGridView1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(10, 10)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(574, 175)
        Me.Panel2.TabIndex = 3
        '
        'ModName
        '
        Me.ModName.HeaderText = "Module"
        Me.ModName.MinimumWidth = 80
        Me.ModName.Name = "ModName"
        Me.ModName.ReadOnly = True
        Me.ModName.Width = 95
        '
        'CurrentVersion
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.CurrentVersion.DefaultCellStyle = DataGridViewCellStyle1
        Me.CurrentVersion.HeaderText = "Available"
        Me.CurrentVersion.MinimumWidth = 80
        Me.CurrentVersion.Name = "CurrentVersion"
        Me.CurrentVersion.ReadOnly = True
        Me.CurrentVersion.Width = 96
        '
        'InstalledVersion
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.InstalledVersion.DefaultCellStyle = DataGridViewCellStyle2
        Me.InstalledVersion.HeaderText = "Installed"
        Me.InstalledVersion.MinimumWidth = 80
        Me.InstalledVersion.Name = "InstalledVersion"
        Me.InstalledVersion.ReadOnly = True
        Me.InstalledVersion.Width = 99
        '
        'ColUpdate
        '
        Me.ColUpdate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ColUpdate.HeaderText = "Update/Repair"
        Me.ColUpdate.MinimumWidth = 80
        Me.ColUpdate.Name = "ColUpdate"
        Me.ColUpdate.ReadOnly = True
        Me.ColUpdate.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.ColUpdate.ToolTipText = "Select this checkbox to get/restore latest module version"
        Me.ColUpdate.Width = 80
        '
        'UpdateInfo
        '
        Me.UpdateInfo.HeaderText = "Details"
        Me.UpdateInfo.MinimumWidth = 80
        Me.UpdateInfo.Name = "UpdateInfo"
        Me.UpdateInfo.ReadOnly = True
        Me.UpdateInfo.Width = 80
        '
        'UpdateLocation
        '
        Me.UpdateLocation.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.UpdateLocation.HeaderText = "Update location"
        Me.UpdateLocation.MinimumWidth = 250
        Me.UpdateLocation.Name = "UpdateLocation"
        Me.UpdateLocation.ReadOnly = True
        Me.UpdateLocation.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.UpdateLocation.Width = 250
        '
        'MakeBackup
        '
        Me.MakeBackup.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.MakeBackup.DividerWidth = 1
        Me.MakeBackup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.MakeBackup.HeaderText = "Backup"
        Me.MakeBackup.MinimumWidth = 80
        Me.MakeBackup.Name = "MakeBackup"
        Me.MakeBackup.ReadOnly = True
        Me.MakeBackup.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.MakeBackup.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.MakeBackup.Width = 80
        '
        'MoreDetails
        '
        Me.MoreDetails.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.MoreDetails.HeaderText = "See details..."
        Me.MoreDetails.Name = "MoreDetails"
        Me.MoreDetails.ReadOnly = True
        Me.MoreDetails.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.MoreDetails.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.MoreDetails.Width = 93
        '
        'FrmModUpdater
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(594, 238)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "FrmModUpdater"
        Me.Padding = New System.Windows.Forms.Padding(10)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Module updater"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.PanelPBar.ResumeLayout(False)
        Me.PanelPBar.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents PanelPBar As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ModName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CurrentVersion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents InstalledVersion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColUpdate As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents UpdateInfo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UpdateLocation As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MakeBackup As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents MoreDetails As System.Windows.Forms.DataGridViewLinkColumn
End Class
