''' <summary>
''' One-line text editor for an InputField setting: its label on the left, the text box filling the rest.
''' </summary>
Public Class InputSettingGui
    Inherits UserControl
    Implements SettingGui

    Friend WithEvents Label1 As New Label With {.Dock = DockStyle.Left, .Size = New Size(123, 22), .Text = "Label:"}
    Friend WithEvents TextValue As New TextBox With {.Dock = DockStyle.Fill}

    Public Sub New()
        Controls.AddRange({TextValue, Label1})
        Padding = New Padding(0, 0, 0, 3)
        Size = New Size(462, 25)
    End Sub

    Private _Setting As Setting
    Public Property Setting() As Setting Implements SettingGui.Setting
        Get
            Return _Setting
        End Get
        Set(ByVal value As Setting)
            ' Assigned first: filling the box raises TextChanged, which writes through _Setting.
            _Setting = value
            Label1.Text = value.Label
            TextValue.Text = value.Value
        End Set
    End Property

    Private Sub TextValue_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextValue.TextChanged
        _Setting.Value = TextValue.Text
    End Sub

    Public Sub RequestActivation() Implements SettingGui.RequestActivation
        Me.ActiveControl = TextValue
    End Sub
End Class
