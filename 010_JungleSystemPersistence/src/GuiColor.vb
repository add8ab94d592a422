''' <summary>
''' Color editor: a swatch button that opens a color dialog. The value is written as the program
''' reads it back (ColorTranslator.FromHtml: a name or "#RRGGBB"); bare hex such as "ff000000"
''' (alpha first) is read too.
''' </summary>
Public Class GuiColor
    Inherits UserControl
    Implements SettingGui

    Friend WithEvents Label1 As New Label With {.Dock = DockStyle.Left, .Size = New Size(123, 22), .Text = "Label:"}
    Friend WithEvents ButColor As New Button With {.Dock = DockStyle.Left, .Width = 60, .FlatStyle = FlatStyle.Popup, .Cursor = Cursors.Hand}

    Public Sub New()
        Controls.AddRange({ButColor, Label1})
        Padding = New Padding(0, 0, 0, 3)
        Size = New Size(462, 25)
    End Sub

    Private _Setting As Setting
    Public Property Setting() As Setting Implements SettingGui.Setting
        Get
            Return _Setting
        End Get
        Set(ByVal value As Setting)
            _Setting = value
            Label1.Text = value.Label
            ' A value that is no color leaves the swatch as it was.
            Try
                ButColor.BackColor = ColorTranslator.FromHtml(If(IsNumeric("&H" & value.Value), "#" & value.Value, value.Value))
            Catch
            End Try
        End Set
    End Property

    Private Sub ButColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButColor.Click
        Using cd As New ColorDialog With {.Color = ButColor.BackColor, .FullOpen = True}
            If cd.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            ButColor.BackColor = cd.Color
            _Setting.Value = ColorTranslator.ToHtml(cd.Color)
        End Using
    End Sub

    Public Sub RequestActivation() Implements SettingGui.RequestActivation
        Me.ActiveControl = ButColor
    End Sub
End Class
