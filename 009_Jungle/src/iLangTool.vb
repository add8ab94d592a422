''' <summary>
''' Lets a tool say whether it can work with the given language.
''' </summary>
Friend Interface iLangTool
    Function ValidateLangTool(ByVal Language As BaseLanguage) As Boolean

End Interface
