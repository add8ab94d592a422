' String constants that name configuration pages; Cerberus holds the value "Monkey", not its own
' name.
Namespace Configuration

    Public Class Pages
        Public Const Cerberus As String = "Monkey"
        Public Const Editor As String = "Editor"
        Public Const General As String = "General"
        Public Const MonkeyAnalyzer As String = "MonkeyAnalyzer"
        Public Const Tips As String = "Tips"
        Public Const SDKS As String = "SDKS"
    End Class

End Namespace
