''' <summary>
''' Pairs a compiler configuration with the file name it applies to.
''' </summary>
Public Class CompilerOptionsRequester
    Public CompilerOptions As CompilerConfiguration
    Public Filename As String

End Class
