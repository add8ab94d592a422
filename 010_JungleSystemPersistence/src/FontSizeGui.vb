''' <summary>
''' Font size editor: a number with two decimals (sizes such as 9.75), stored as text in the
''' current culture, as the program writes and reads it.
''' </summary>
Public Class FontSizeGui
    Inherits UserControl
    Implements SettingGui

    Friend WithEvents Label1 As New Label With {.Dock = DockStyle.Left, .Size = New Size(123, 22), .Text = "Label:"}
    Friend WithEvents Size1 As New NumericUpDown With {.Dock = DockStyle.Left, .Width = 80, .DecimalPlaces = 2, .Minimum = 1, .Maximum = 200, .Increment = 0.25D}

    Public Sub New()
        Controls.AddRange({Size1, Label1})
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
            ' A value that is not a number in range leaves the box as it was.
            Try
                Size1.Value = CDec(value.Value)
            Catch
            End Try
        End Set
    End Property

    Private Sub Size1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Size1.ValueChanged
        _Setting.Value = CStr(CSng(Size1.Value))
    End Sub

    Public Sub RequestActivation() Implements SettingGui.RequestActivation
        Me.ActiveControl = Size1
    End Sub
End Class
