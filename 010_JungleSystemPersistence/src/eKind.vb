''' <summary>
''' Members are numbered from zero in order; inserting one shifts later values.
''' </summary>
Public Enum eKind
    Check
    Slider
    Folder
    Combo
    InputField
    Font
    EditorFont
    FontSize
    Color
    MultilineInput
    PasswordInputField
End Enum
