Public Class CheckSettingGui
    Implements SettingGui

    ''' <summary>
    ''' Create a new CheckSettingGui
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The setting to associate withe the cbk
    ''' </summary>
    ''' <remarks></remarks>
    Private _Setting As Setting
    Public Property Setting() As Setting Implements SettingGui.Setting
        Get
            Return _Setting
        End Get
        Set(ByVal value As Setting)
            _Setting = value
            ChkSetting.Text = value.Label
            Try
                ' If value.Value cannot be converted to Boolean, the Catch clears the
                ' checkbox without writing back to the setting, and the assignment still succeeds.
                ChkSetting.Checked = value.Value


            Catch
                RemoveHandler ChkSetting.CheckedChanged, AddressOf ChkSetting_CheckedChanged
                ChkSetting.Checked = False
                AddHandler ChkSetting.CheckedChanged, AddressOf ChkSetting_CheckedChanged
            End Try
        End Set
    End Property

#Region " Manage the Events on this control "

    Private Sub CheckSettingGui_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub


    Private Sub ChkSetting_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkSetting.CheckedChanged
        ' This also runs when the Setting setter changes Checked. That setter assigns _Setting first, so
        ' the converted value is written back into the new setting.
        _Setting.Value = ChkSetting.Checked

    End Sub

#End Region

    Public Sub RequestActivation() Implements SettingGui.RequestActivation
        Me.ActiveControl = ChkSetting

    End Sub
End Class
