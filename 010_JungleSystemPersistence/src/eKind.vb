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
    ' The names the program's settings use for the kinds above.
    TextBox = InputField
    Password = PasswordInputField
    ComboBox = Combo
    FolderLocation = Folder
    FilePath = Folder
    Numerical = Slider
    SingleString = MultilineInput
    MultilinePathText = MultilineInput
    MonospaceFont = EditorFont
    ColorHEX = Color
End Enum
