' Looks up the ID of a process's parent by reading the ParentProcessID property of the WMI
' Win32_Process object whose Handle is the given process ID.
Imports System.Management

Public Module ProcessExtensions

    Public Function ParentID(ByVal process As Process) As Integer

        Dim wmiProcess = New ManagementObject("Win32_Process.Handle='" & process.Id & "'")

        Dim parentProcessId = wmiProcess("ParentProcessID").ToString()

        Return parentProcessId

    End Function

End Module
