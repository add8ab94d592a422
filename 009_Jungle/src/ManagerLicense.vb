Public Class ManagerLicense
    Public Shared Function AcceptLicense(ByVal url As String) As Boolean
        Dim lic As New ManagerLicense
        lic.Browser.Navigate(url)
        lic.ShowDialog(StartUp.Padre)
        Return lic.CheckBox1.Checked
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Sub New()
        ' Llamada requerida por el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.Icon = StartUp.Padre.Icon
    End Sub
End Class
