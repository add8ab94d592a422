''' <summary>Finds the process that started another one.</summary>
Public NotInheritable Class ParentProcessUtilities

    ''' <summary>
    ''' The parent's id is the field after the state in /proc/id/stat; the command name before the
    ''' state is in parentheses and may hold spaces, so fields count from its closing one.
    ''' </summary>
    Public Shared Function GetParentProcess(ByVal id As Integer) As Process
        Dim stat = IO.File.ReadAllText("/proc/" & id & "/stat")
        Return Process.GetProcessById(CInt(stat.Substring(stat.LastIndexOf(")"c) + 2).Split(" "c)(1)))
    End Function

End Class
