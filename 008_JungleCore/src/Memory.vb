''' <summary>
''' Shrinks the current process's working set limits on demand; any failure is silently ignored.
''' </summary>
Public Module Memory
    Sub New()
    End Sub

    Public Sub FreeMem()
        Try
            Dim p As Process = Process.GetCurrentProcess()
            p.MaxWorkingSet = New IntPtr(25000000)
            p.MinWorkingSet = New IntPtr(7500000)
        Catch
        End Try
    End Sub
End Module
