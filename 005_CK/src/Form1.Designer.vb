<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.CkProgressBar1 = New CK.CKProgressBar()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TrackBar1
        '
        Me.TrackBar1.Location = New System.Drawing.Point(64, 66)
        Me.TrackBar1.Maximum = 100
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(534, 45)
        Me.TrackBar1.TabIndex = 2
        '
        'CkProgressBar1
        '
        Me.CkProgressBar1.DisplayPercent = True
        Me.CkProgressBar1.DisplayText = True
        Me.CkProgressBar1.DrawBorder = True
        Me.CkProgressBar1.Location = New System.Drawing.Point(79, 211)
        Me.CkProgressBar1.MaxValue = 50
        Me.CkProgressBar1.Name = "CkProgressBar1"
        Me.CkProgressBar1.ProgressbarColor = System.Drawing.SystemColors.ActiveCaption
        Me.CkProgressBar1.Size = New System.Drawing.Size(506, 32)
        Me.CkProgressBar1.TabIndex = 3
        Me.CkProgressBar1.Text = "CkProgressBar1"
        Me.CkProgressBar1.UseGradient = True
        Me.CkProgressBar1.Value = 30
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(647, 266)
        Me.Controls.Add(Me.CkProgressBar1)
        Me.Controls.Add(Me.TrackBar1)
        Me.Name = "Form1"
        Me.Padding = New System.Windows.Forms.Padding(20)
        Me.Text = "Form1"
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents CkProgressBar1 As CK.CKProgressBar

End Class
