''' <summary>
''' The crash dialog: shows the error, its stack and the loaded assemblies, and lets the user
''' continue (HasToContinue) or quit.
''' </summary>
Public Class ExceptionForm
    Inherits Form
    Public Shared AppVersion As String = ""
    Public StackInfo As String = ""
    Public AssembliesInfo As String = ""
    Public Username As String = ""
    Public HasToContinue As Boolean
    Public ReadOnly CaptionLabel As New Label With {.Dock = DockStyle.Top, .Height = 40, .Padding = New Padding(6)}
    Private ReadOnly Details As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False}

    Public Sub New()
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        Dim quit As New Button With {.Text = "Quit", .DialogResult = DialogResult.Abort}
        Dim goOn As New Button With {.Text = "Continue", .DialogResult = DialogResult.OK}
        AddHandler goOn.Click, Sub() HasToContinue = True
        buttons.Controls.AddRange({quit, goOn})
        Controls.AddRange({Details, buttons, CaptionLabel})
        Size = New Size(640, 480)
        StartPosition = FormStartPosition.CenterScreen
        AcceptButton = goOn
        CancelButton = quit
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Text = "Jungle Ide " & AppVersion & " - " & Username
        Details.Text = StackInfo & vbNewLine & vbNewLine & AssembliesInfo
        MyBase.OnLoad(e)
    End Sub
End Class
