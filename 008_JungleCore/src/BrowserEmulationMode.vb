Imports Microsoft.Win32
''' <summary>
''' The Internet Explorer version this program's WebBrowser controls emulate, kept per user in the
''' registry under the executable's name.
''' </summary>
Public Class BrowserEmulationMode
    Public Enum BrowserEmulationVersion
        Default_Legacy = 7000
        Version11 = 11000
    End Enum

    Public Shared Sub SetBrowserEmulationVersion(Optional ByVal version As BrowserEmulationVersion = BrowserEmulationVersion.Version11)
        Try
            Using key = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION")
                key.SetValue(IO.Path.GetFileName(Application.ExecutablePath), CInt(version), RegistryValueKind.DWord)
            End Using
        Catch
        End Try
    End Sub
End Class
