Imports System.Runtime.InteropServices

''' <summary>
''' The shell side of the program: file identity, and the hand-over by which a second start with a
''' file gives that file to the program already running.
''' </summary>
Namespace JungleWindowsExplorerIntegration

    Public NotInheritable Class WinAPI

        <DllImport("libc", EntryPoint:="stat", SetLastError:=True)>
        Private Shared Function Stat(ByVal path As String, ByVal buffer As Byte()) As Integer
        End Function

        ''' <summary>
        ''' One number for the file a path reaches, whatever path reaches it: its inode mixed with
        ''' its device, the first two 8-byte fields stat fills on 64-bit Linux. 0, "no ID", when the
        ''' file can't be read.
        ''' </summary>
        Public Shared Function GetFileID(ByVal file As String) As ULong
            Dim buffer(255) As Byte
            Try
                If Stat(file.Replace("\"c, "/"c), buffer) <> 0 Then Return 0
            Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
                Return 0
            End Try
            Return BitConverter.ToUInt64(buffer, 8) Xor (BitConverter.ToUInt64(buffer, 0) << 40)
        End Function

    End Class

    Public NotInheritable Class JungleRunner

        ''' <summary>How long a start waits for a running program to take its request; that program's
        ''' WindowsExplorerTimer looks for requests every second.</summary>
        Private Const HandOverWait As Integer = 2500

        ''' <summary>
        ''' Offers the start's file (the first argument) to a program already running, through a
        ''' request "Temporary Files\*.jiof" whose first line names it; the running program's
        ''' WindowsExplorerTimer opens the file and deletes the request. False when a running program
        ''' took it, so this start ends; True when none did, so this start opens the file itself.
        ''' </summary>
        Public Shared Function CheckStartMode(Optional ByVal file As String = Nothing) As Boolean
            If file Is Nothing Then file = Environment.GetCommandLineArgs()(1)
            Dim request = IO.Path.Combine(JungleCore.Persistence.Folders.StaticTemporaryFolder(), Guid.NewGuid.ToString)
            ' Written under another name first, so no reader finds it half written, and with the
            ' file functions the reader's LineInput pairs with.
            Dim ff = FreeFile()
            FileOpen(ff, request, OpenMode.Output)
            PrintLine(ff, IO.Path.GetFullPath(file))
            FileClose(ff)
            IO.File.Move(request, request & ".jiof")
            request &= ".jiof"
            Dim until = Now.AddMilliseconds(HandOverWait)
            Do While Now < until
                If Not IO.File.Exists(request) Then Return False
                Threading.Thread.Sleep(100)
            Loop
            Try
                IO.File.Delete(request)
            Catch
                Return False ' it is being read right now
            End Try
            Return True
        End Function

        Public NotInheritable Class Win32Helper

            ''' <summary>Brings one of this program's own windows to the front, the only kind the hand-over raises.</summary>
            Public Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
                Dim window = TryCast(Control.FromHandle(hWnd), Form)
                If window Is Nothing Then Return False
                window.Activate()
                Return True
            End Function

        End Class

    End Class

End Namespace
