<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Wizard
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Wizard))
        Me.ConfigWizard = New Divelements.WizardFramework.Wizard()
        Me.FirstPage = New Divelements.WizardFramework.IntroductionPage()
        Me.PageInstallKind = New Divelements.WizardFramework.WizardPage()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.RadioGetMonkey = New System.Windows.Forms.RadioButton()
        Me.RadioHaveMonkey = New System.Windows.Forms.RadioButton()
        Me.MonkeyLocationPage = New Divelements.WizardFramework.WizardPage()
        Me.LblMonkeyPath = New System.Windows.Forms.Label()
        Me.ButLocateMonkey = New System.Windows.Forms.Button()
        Me.Lbl001 = New System.Windows.Forms.Label()
        Me.ChkDisableMonkey = New System.Windows.Forms.CheckBox()
        Me.WizUsernamePassword = New Divelements.WizardFramework.WizardPage()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtLicense = New System.Windows.Forms.TextBox()
        Me.TxtUsername = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.FinishPage1 = New Divelements.WizardFramework.FinishPage()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Validation = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ConfigWizard.SuspendLayout()
        Me.PageInstallKind.SuspendLayout()
        Me.MonkeyLocationPage.SuspendLayout()
        Me.WizUsernamePassword.SuspendLayout()
        Me.FinishPage1.SuspendLayout()
        CType(Me.Validation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ConfigWizard
        '
        Me.ConfigWizard.AnimationTime = 500
        Me.ConfigWizard.Controls.Add(Me.FirstPage)
        Me.ConfigWizard.Controls.Add(Me.MonkeyLocationPage)
        Me.ConfigWizard.Controls.Add(Me.FinishPage1)
        Me.ConfigWizard.Controls.Add(Me.PageInstallKind)
        Me.ConfigWizard.Controls.Add(Me.WizUsernamePassword)
        Me.ConfigWizard.Location = New System.Drawing.Point(0, 0)
        Me.ConfigWizard.Name = "ConfigWizard"
        Me.ConfigWizard.OwnerForm = Me
        Me.ConfigWizard.Size = New System.Drawing.Size(590, 407)
        Me.ConfigWizard.TabIndex = 0
        Me.ConfigWizard.UserExperienceType = Divelements.WizardFramework.WizardUserExperienceType.Web
        '
        'FirstPage
        '
        Me.FirstPage.IntroductionText = "This is the first time you run Jungle IDE. First of all, we're going to spend a w" & _
            "hile configurating Jungle IDE. It will take just a few minutes." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.FirstPage.Location = New System.Drawing.Point(38, 92)
        Me.FirstPage.Name = "FirstPage"
        Me.FirstPage.NextPage = Me.PageInstallKind
        Me.FirstPage.Size = New System.Drawing.Size(530, 245)
        Me.FirstPage.TabIndex = 1004
        Me.FirstPage.Text = "Welcome to the jungle!"
        '
        'PageInstallKind
        '
        Me.PageInstallKind.Controls.Add(Me.Label2)
        Me.PageInstallKind.Controls.Add(Me.RadioGetMonkey)
        Me.PageInstallKind.Controls.Add(Me.RadioHaveMonkey)
        Me.PageInstallKind.Description = "This should be a piece of descriptive text about this page."
        Me.PageInstallKind.Location = New System.Drawing.Point(38, 92)
        Me.PageInstallKind.Name = "PageInstallKind"
        Me.PageInstallKind.NextPage = Me.MonkeyLocationPage
        Me.PageInstallKind.PreviousPage = Me.FirstPage
        Me.PageInstallKind.Size = New System.Drawing.Size(530, 245)
        Me.PageInstallKind.TabIndex = 1007
        Me.PageInstallKind.Text = "Select instllation kind"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(122, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Select the kind of install:"
        '
        'RadioGetMonkey
        '
        Me.RadioGetMonkey.AutoSize = True
        Me.RadioGetMonkey.Location = New System.Drawing.Point(101, 125)
        Me.RadioGetMonkey.Name = "RadioGetMonkey"
        Me.RadioGetMonkey.Size = New System.Drawing.Size(366, 17)
        Me.RadioGetMonkey.TabIndex = 1
        Me.RadioGetMonkey.Text = "I want Jungle to download and install Monkey DEMO from official source"
        Me.RadioGetMonkey.UseVisualStyleBackColor = True
        '
        'RadioHaveMonkey
        '
        Me.RadioHaveMonkey.AutoSize = True
        Me.RadioHaveMonkey.Location = New System.Drawing.Point(101, 85)
        Me.RadioHaveMonkey.Name = "RadioHaveMonkey"
        Me.RadioHaveMonkey.Size = New System.Drawing.Size(245, 17)
        Me.RadioHaveMonkey.TabIndex = 0
        Me.RadioHaveMonkey.Text = "I have Monkey and mojo installed in my system"
        Me.RadioHaveMonkey.UseVisualStyleBackColor = True
        '
        'MonkeyLocationPage
        '
        Me.MonkeyLocationPage.Controls.Add(Me.LblMonkeyPath)
        Me.MonkeyLocationPage.Controls.Add(Me.ButLocateMonkey)
        Me.MonkeyLocationPage.Controls.Add(Me.Lbl001)
        Me.MonkeyLocationPage.Controls.Add(Me.ChkDisableMonkey)
        Me.MonkeyLocationPage.Description = "Define monkey location"
        Me.MonkeyLocationPage.Location = New System.Drawing.Point(38, 92)
        Me.MonkeyLocationPage.Name = "MonkeyLocationPage"
        Me.MonkeyLocationPage.NextPage = Me.WizUsernamePassword
        Me.MonkeyLocationPage.PreviousPage = Me.PageInstallKind
        Me.MonkeyLocationPage.Size = New System.Drawing.Size(530, 245)
        Me.MonkeyLocationPage.TabIndex = 1005
        Me.MonkeyLocationPage.Text = "Monkey location"
        '
        'LblMonkeyPath
        '
        Me.LblMonkeyPath.AutoEllipsis = True
        Me.LblMonkeyPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Validation.SetIconAlignment(Me.LblMonkeyPath, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.LblMonkeyPath.Location = New System.Drawing.Point(34, 89)
        Me.LblMonkeyPath.Name = "LblMonkeyPath"
        Me.LblMonkeyPath.Size = New System.Drawing.Size(324, 24)
        Me.LblMonkeyPath.TabIndex = 2
        Me.LblMonkeyPath.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ButLocateMonkey
        '
        Me.ButLocateMonkey.Location = New System.Drawing.Point(364, 89)
        Me.ButLocateMonkey.Name = "ButLocateMonkey"
        Me.ButLocateMonkey.Size = New System.Drawing.Size(89, 24)
        Me.ButLocateMonkey.TabIndex = 1
        Me.ButLocateMonkey.Text = "Locate..."
        Me.ButLocateMonkey.UseVisualStyleBackColor = True
        '
        'Lbl001
        '
        Me.Lbl001.AutoSize = True
        Me.Lbl001.Location = New System.Drawing.Point(8, 17)
        Me.Lbl001.Name = "Lbl001"
        Me.Lbl001.Size = New System.Drawing.Size(252, 13)
        Me.Lbl001.TabIndex = 0
        Me.Lbl001.Text = "Select the Monkey Compiler location on your system"
        '
        'ChkDisableMonkey
        '
        Me.ChkDisableMonkey.AutoSize = True
        Me.ChkDisableMonkey.Location = New System.Drawing.Point(34, 129)
        Me.ChkDisableMonkey.Name = "ChkDisableMonkey"
        Me.ChkDisableMonkey.Size = New System.Drawing.Size(219, 17)
        Me.ChkDisableMonkey.TabIndex = 3
        Me.ChkDisableMonkey.Text = "I don't want to use the Monkey language"
        Me.ChkDisableMonkey.UseVisualStyleBackColor = True
        '
        'WizUsernamePassword
        '
        Me.WizUsernamePassword.Controls.Add(Me.Label6)
        Me.WizUsernamePassword.Controls.Add(Me.TxtLicense)
        Me.WizUsernamePassword.Controls.Add(Me.TxtUsername)
        Me.WizUsernamePassword.Controls.Add(Me.Label5)
        Me.WizUsernamePassword.Controls.Add(Me.Label4)
        Me.WizUsernamePassword.Controls.Add(Me.Label3)
        Me.WizUsernamePassword.Description = "This should be a piece of descriptive text about this page."
        Me.WizUsernamePassword.Location = New System.Drawing.Point(38, 92)
        Me.WizUsernamePassword.Name = "WizUsernamePassword"
        Me.WizUsernamePassword.NextPage = Me.FinishPage1
        Me.WizUsernamePassword.PreviousPage = Me.MonkeyLocationPage
        Me.WizUsernamePassword.Size = New System.Drawing.Size(530, 245)
        Me.WizUsernamePassword.TabIndex = 1008
        Me.WizUsernamePassword.Text = "Jungle Ide License information"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(11, 195)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(196, 13)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "(You can introduce this information later)"
        '
        'TxtLicense
        '
        Me.TxtLicense.Location = New System.Drawing.Point(170, 131)
        Me.TxtLicense.Name = "TxtLicense"
        Me.TxtLicense.Size = New System.Drawing.Size(327, 20)
        Me.TxtLicense.TabIndex = 4
        '
        'TxtUsername
        '
        Me.TxtUsername.Location = New System.Drawing.Point(170, 87)
        Me.TxtUsername.Name = "TxtUsername"
        Me.TxtUsername.Size = New System.Drawing.Size(327, 20)
        Me.TxtUsername.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(36, 134)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(115, 13)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "ide-portal.example license:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(36, 90)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(128, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "ide-portal.example username:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(11, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(486, 56)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = resources.GetString("Label3.Text")
        '
        'FinishPage1
        '
        Me.FinishPage1.Controls.Add(Me.Label1)
        Me.FinishPage1.FinishText = ""
        Me.FinishPage1.Location = New System.Drawing.Point(38, 92)
        Me.FinishPage1.Name = "FinishPage1"
        Me.FinishPage1.PreviousPage = Me.WizUsernamePassword
        Me.FinishPage1.Size = New System.Drawing.Size(530, 245)
        Me.FinishPage1.TabIndex = 1006
        Me.FinishPage1.Text = "Configuration complete"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(524, 126)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Jungle IDE is now configured properly. Press the finish button to close this wizar" & _
            "d." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Were you expecting more steps? Sorry to disappoint!"
        '
        'Validation
        '
        Me.Validation.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.AlwaysBlink
        Me.Validation.ContainerControl = Me
        '
        'Wizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(590, 407)
        Me.Controls.Add(Me.ConfigWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Wizard"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Jungle Configuration wizard"
        Me.ConfigWizard.ResumeLayout(False)
        Me.PageInstallKind.ResumeLayout(False)
        Me.PageInstallKind.PerformLayout()
        Me.MonkeyLocationPage.ResumeLayout(False)
        Me.MonkeyLocationPage.PerformLayout()
        Me.WizUsernamePassword.ResumeLayout(False)
        Me.WizUsernamePassword.PerformLayout()
        Me.FinishPage1.ResumeLayout(False)
        CType(Me.Validation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ConfigWizard As Divelements.WizardFramework.Wizard
    Friend WithEvents FirstPage As Divelements.WizardFramework.IntroductionPage
    Friend WithEvents MonkeyLocationPage As Divelements.WizardFramework.WizardPage
    Friend WithEvents FinishPage1 As Divelements.WizardFramework.FinishPage
    Friend WithEvents ButLocateMonkey As System.Windows.Forms.Button
    Friend WithEvents Lbl001 As System.Windows.Forms.Label
    Friend WithEvents LblMonkeyPath As System.Windows.Forms.Label
    Friend WithEvents ChkDisableMonkey As System.Windows.Forms.CheckBox
    Friend WithEvents Validation As System.Windows.Forms.ErrorProvider
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PageInstallKind As Divelements.WizardFramework.WizardPage
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents RadioGetMonkey As System.Windows.Forms.RadioButton
    Friend WithEvents RadioHaveMonkey As System.Windows.Forms.RadioButton
    Friend WithEvents WizUsernamePassword As Divelements.WizardFramework.WizardPage
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxtLicense As System.Windows.Forms.TextBox
    Friend WithEvents TxtUsername As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
