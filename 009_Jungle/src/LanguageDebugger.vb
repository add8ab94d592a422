''' <summary>
''' Execution controls a language debugger offers: kill the app, step over, step out, step into,
''' resume.
''' </summary>
Public Interface LanguageDebugger
    Sub KillApp()
    Sub [Step]()
    Sub StepOut()
    Sub StepInto()
    Sub [Resume]()

End Interface
