''' <summary>Help > About: the program's name and version.</summary>
Public Class About

    Private Sub About_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Text = "About " & StartUp.AppName
        LblInfo.Text = StartUp.AppName & " " & JungleCore.Persistence.version
    End Sub

End Class
