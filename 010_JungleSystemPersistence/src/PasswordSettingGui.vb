''' <summary>
''' Edits one password setting. Assigning Setting shows the label and current value, and each edit
''' to the text box is written back to the setting at once. A check box toggles whether the typed
''' text is masked.
''' </summary>
Public Class PasswordSettingGui
    Implements SettingGui

    Private _Setting As Setting
    Public Property Setting() As Setting Implements SettingGui.Setting
        Get
            Return _Setting
        End Get
        Set(ByVal value As Setting)
            ' Must come before the text assignment below, because that raises TextChanged, which
            ' writes through _Setting.
            _Setting = value
            Label1.Text = value.Label
            TextValue.Text = value.Value
        End Set
    End Property

    Private Sub TextValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextValue.TextChanged
        _Setting.Value = TextValue.Text
    End Sub

    Public Sub RequestActivation() Implements SettingGui.RequestActivation
        Me.ActiveControl = TextValue
    End Sub

    ''' <summary>
    ''' When checked, the text shows in plain form, since ChrW(0) turns masking off. When unchecked,
    ''' every character is masked with an asterisk.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked Then
            TextValue.PasswordChar = ChrW(0)
        Else
            TextValue.PasswordChar = "*"
        End If
    End Sub
End Class
