Public Module Cpu
    ''' <summary>
    ''' The first processor's clock in MHz: from the registry on Windows, else from /proc/cpuinfo;
    ''' 0 when neither tells.
    ''' </summary>
    Public Function GetSpeed() As Integer
        Try
            Dim mhz = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\HARDWARE\DESCRIPTION\System\CentralProcessor\0", "~MHz", Nothing)
            If mhz IsNot Nothing Then Return CInt(mhz)
            Dim line = IO.File.ReadLines("/proc/cpuinfo").First(Function(l) l.StartsWith("cpu MHz"))
            Return CInt(Val(line.Substring(line.IndexOf(":"c) + 1)))
        Catch
            Return 0
        End Try
    End Function
End Module
