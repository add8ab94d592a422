<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TDBackgroundCompiler
    Inherits TD.SandDock.UserDockableWindow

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TDBackgroundCompiler))
        Me.TimeCheck = New System.Windows.Forms.Timer(Me.components)
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColDescription = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColFile = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColLine = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ErrImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ChkEnable = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TimeCheck
        '
        Me.TimeCheck.Enabled = True
        '
        'ListView1
        '
        Me.ListView1.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.ListView1.AllowColumnReorder = True
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColDescription, Me.ColFile, Me.ColLine})
        Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListView1.LargeImageList = Me.ErrImageList
        Me.ListView1.Location = New System.Drawing.Point(0, 0)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(972, 201)
        Me.ListView1.SmallImageList = Me.ErrImageList
        Me.ListView1.TabIndex = 0
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ColDescription
        '
        Me.ColDescription.Text = "Description"
        Me.ColDescription.Width = 498
        '
        'ColFile
        '
        Me.ColFile.Text = "File"
        Me.ColFile.Width = 177
        '
        'ColLine
        '
        Me.ColLine.Text = "Line"
        Me.ColLine.Width = 94
        '
        'ErrImageList
        '
        Me.ErrImageList.ImageStream = CType(resources.GetObject("ErrImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ErrImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ErrImageList.Images.SetKeyName(0, "redDot.png")
        Me.ErrImageList.Images.SetKeyName(1, "yellowDot.png")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label1.Location = New System.Drawing.Point(926, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Ready!"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ChkEnable)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 201)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(5)
        Me.Panel1.Size = New System.Drawing.Size(972, 24)
        Me.Panel1.TabIndex = 2
        '
        'ChkEnable
        '
        Me.ChkEnable.AutoSize = True
        Me.ChkEnable.Location = New System.Drawing.Point(8, 4)
        Me.ChkEnable.Name = "ChkEnable"
        Me.ChkEnable.Size = New System.Drawing.Size(175, 17)
        Me.ChkEnable.TabIndex = 2
        Me.ChkEnable.Text = "Enable background compilation"
        Me.ChkEnable.UseVisualStyleBackColor = True
        '
        'TDBackgroundCompiler
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "TDBackgroundCompiler"
        Me.Size = New System.Drawing.Size(972, 225)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TimeCheck As System.Windows.Forms.Timer
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ColLine As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColFile As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ChkEnable As System.Windows.Forms.CheckBox
    Friend WithEvents ErrImageList As System.Windows.Forms.ImageList

End Class
