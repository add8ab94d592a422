''' <summary>
''' The form SharedLib.Padre names: the reader and the console marshal their calls to its thread.
''' </summary>
Friend Class BitCForm
    Inherits Form
    Delegate Sub OneString(ByVal String1 As String)
    Delegate Sub OneStringAndBoolean(ByVal String1 As String, ByVal Bool1 As Boolean)
End Class
