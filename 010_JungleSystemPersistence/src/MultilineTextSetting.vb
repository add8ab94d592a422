''' <summary>
''' Edits one multiline text setting. Assigning Setting shows its label and loads its value into the
''' text box, and any exception while loading is discarded. From then on every change to the box is
''' written straight back to the setting's Value. RequestActivation moves keyboard focus to the text
''' box.
''' </summary>
Public Class MultilineTextSetting
    Implements SettingGui
    Private _Setting As Setting
    Public Property Setting() As Setting Implements SettingGui.Setting
        Get
            Return _Setting
        End Get
        Set(ByVal value As Setting)
            ' Assign before filling the box: setting the text raises TextChanged, which writes
            ' back through _Setting.
            _Setting = value
            Label1.Text = value.Label
            Try
                TextBox1.Text = value.Value
            Catch

            End Try
        End Set
    End Property

    Private Sub CheckSettingGui_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub ChangeText(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        _Setting.Value = TextBox1.Text
    End Sub

    Public Sub RequestActivation() Implements SettingGui.RequestActivation
        Me.ActiveControl = Me.TextBox1
    End Sub
End Class
