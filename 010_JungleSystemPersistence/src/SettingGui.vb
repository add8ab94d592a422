''' <summary>
''' Contract for a control that edits one Setting and can take focus.
''' </summary>
Public Interface SettingGui
    Property Setting As Setting
    Sub RequestActivation()
End Interface
