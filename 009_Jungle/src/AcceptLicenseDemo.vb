''' <summary>Shows the demo compiler's licence text; True only when the user ticks that they accept it.</summary>
Public Class AcceptLicenseDemo

    Public Shared Function License(ByVal text As String) As Boolean
        Using f As New AcceptLicenseDemo
            f.TxtLicense.Text = text
            f.ShowDialog(StartUp.Padre)
            Return f.ChkAccept.Checked
        End Using
    End Function

End Class
