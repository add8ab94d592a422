<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NewUnmanagedSolution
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
        Me.Wizard = New Divelements.WizardFramework.Wizard()
        Me.Page1 = New Divelements.WizardFramework.IntroductionPage()
        Me.Page2 = New Divelements.WizardFramework.WizardPage()
        Me.lblfilename = New System.Windows.Forms.Label()
        Me.JungleBut11 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Page3 = New Divelements.WizardFramework.WizardPage()
        Me.ChkSubFolder = New System.Windows.Forms.CheckBox()
        Me.TxrtProjectName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.EndPage = New Divelements.WizardFramework.FinishPage()
        Me.Wizard.SuspendLayout()
        Me.Page2.SuspendLayout()
        Me.Page3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Wizard
        '
        Me.Wizard.Controls.Add(Me.Page1)
        Me.Wizard.Controls.Add(Me.Page2)
        Me.Wizard.Controls.Add(Me.EndPage)
        Me.Wizard.Controls.Add(Me.Page3)
        Me.Wizard.Location = New System.Drawing.Point(0, 0)
        Me.Wizard.Name = "Wizard"
        Me.Wizard.OwnerForm = Me
        Me.Wizard.Size = New System.Drawing.Size(534, 383)
        Me.Wizard.TabIndex = 0
        Me.Wizard.UserExperienceType = Divelements.WizardFramework.WizardUserExperienceType.MicrosoftWord
        '
        'Page1
        '
        Me.Page1.IntroductionText = "This wizard will guide you in the process to create a new Jungle IDE solution."
        Me.Page1.Location = New System.Drawing.Point(38, 92)
        Me.Page1.Name = "Page1"
        Me.Page1.NextPage = Me.Page2
        Me.Page1.Size = New System.Drawing.Size(474, 221)
        Me.Page1.TabIndex = 1004
        Me.Page1.Text = "Jungle IDE new Solution"
        '
        'Page2
        '
        Me.Page2.AllowMoveNext = False
        Me.Page2.Controls.Add(Me.lblfilename)
        Me.Page2.Controls.Add(Me.JungleBut11)
        Me.Page2.Controls.Add(Me.Label1)
        Me.Page2.Description = "Select the solution file and location"
        Me.Page2.Location = New System.Drawing.Point(38, 92)
        Me.Page2.Name = "Page2"
        Me.Page2.NextPage = Me.Page3
        Me.Page2.PreviousPage = Me.Page1
        Me.Page2.Size = New System.Drawing.Size(474, 221)
        Me.Page2.TabIndex = 1005
        Me.Page2.Text = "Solution file and location"
        '
        'lblfilename
        '
        Me.lblfilename.Location = New System.Drawing.Point(4, 192)
        Me.lblfilename.Name = "lblfilename"
        Me.lblfilename.Size = New System.Drawing.Size(467, 35)
        Me.lblfilename.TabIndex = 2
        Me.lblfilename.Text = "No file selected"
        '
        'JungleBut11
        '
        Me.JungleBut11.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.JungleBut11.Location = New System.Drawing.Point(160, 96)
        Me.JungleBut11.Name = "JungleBut11"
        Me.JungleBut11.Size = New System.Drawing.Size(155, 29)
        Me.JungleBut11.TabIndex = 1
        Me.JungleBut11.Text = "Solution filename..."
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(468, 43)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "To create a new solution, we need to select the solution filename and location in" & _
            " disk."
        '
        'Page3
        '
        Me.Page3.AllowMoveNext = False
        Me.Page3.Controls.Add(Me.ChkSubFolder)
        Me.Page3.Controls.Add(Me.TxrtProjectName)
        Me.Page3.Controls.Add(Me.Label3)
        Me.Page3.Controls.Add(Me.Label2)
        Me.Page3.Description = "Solution first project"
        Me.Page3.Location = New System.Drawing.Point(38, 92)
        Me.Page3.Name = "Page3"
        Me.Page3.NextPage = Me.EndPage
        Me.Page3.PreviousPage = Me.Page2
        Me.Page3.Size = New System.Drawing.Size(474, 221)
        Me.Page3.TabIndex = 1007
        Me.Page3.Text = "Solution first project"
        '
        'ChkSubFolder
        '
        Me.ChkSubFolder.AutoSize = True
        Me.ChkSubFolder.Location = New System.Drawing.Point(91, 108)
        Me.ChkSubFolder.Name = "ChkSubFolder"
        Me.ChkSubFolder.Size = New System.Drawing.Size(181, 17)
        Me.ChkSubFolder.TabIndex = 3
        Me.ChkSubFolder.Text = "Create a subfolder for this project"
        Me.ChkSubFolder.UseVisualStyleBackColor = True
        '
        'TxrtProjectName
        '
        Me.TxrtProjectName.Location = New System.Drawing.Point(91, 82)
        Me.TxrtProjectName.Name = "TxrtProjectName"
        Me.TxrtProjectName.Size = New System.Drawing.Size(363, 20)
        Me.TxrtProjectName.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(4, 83)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(81, 18)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Project name:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(-4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(468, 31)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Empty solutions are not allowed. Please enter a name for the first project of thi" & _
            "s solution"
        '
        'EndPage
        '
        Me.EndPage.FinishText = "You have successfully completed the New Solution Wizard. Click Finish to create a" & _
            " new Jungle IDE Solution"
        Me.EndPage.Location = New System.Drawing.Point(38, 92)
        Me.EndPage.Name = "EndPage"
        Me.EndPage.PreviousPage = Me.Page3
        Me.EndPage.Size = New System.Drawing.Size(474, 221)
        Me.EndPage.TabIndex = 1006
        Me.EndPage.Text = "The new Solution is ready"
        '
        'NewUnmanagedSolution
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(534, 383)
        Me.Controls.Add(Me.Wizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NewUnmanagedSolution"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New unmanaged solution"
        Me.Wizard.ResumeLayout(False)
        Me.Page2.ResumeLayout(False)
        Me.Page3.ResumeLayout(False)
        Me.Page3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Wizard As Divelements.WizardFramework.Wizard
    Friend WithEvents Page1 As Divelements.WizardFramework.IntroductionPage
    Friend WithEvents Page2 As Divelements.WizardFramework.WizardPage
    Friend WithEvents EndPage As Divelements.WizardFramework.FinishPage
    Friend WithEvents JungleBut11 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblfilename As System.Windows.Forms.Label
    Friend WithEvents Page3 As Divelements.WizardFramework.WizardPage
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxrtProjectName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ChkSubFolder As System.Windows.Forms.CheckBox
End Class
