' Launches an external executable with its standard input, output and error redirected, and
' streams what it writes back to listeners as events. EmpezarLectura configures and starts the
' Process. BeginRead then waits until the process state can be queried, raises StartDebug and
' starts two background threads. Readoutput and readerror each read their stream in blocks until
' the process exits, turn the bytes into characters one by one, raise NewOutputByte or
' NewErrorByte, and then drain whatever is left. The error reader ends the session by clearing
' Reading and raising EndDebug, and every method shares the Process field, which each new session
' replaces.
Imports System.Threading

Friend NotInheritable Class BitCThreadedReader
    Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' MyClass.New runs this class's parameterless constructor, so InitializeComponent has run
        ' before the component registers itself with the container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If Not (container Is Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
                ' Only EmpezarLectura creates Process, so it is still Nothing if no session was
                ' ever started.
                If Process IsNot Nothing Then
                    Process.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer. Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

#End Region

#Region "Declarations"
    ''' <summary>
    ''' The payloads are built by passing each raw byte through Chr, not by decoding the bytes as
    ''' text.
    ''' </summary>
    Public Event NewOutputByte(ByVal OutByte As String)
    Public Event NewErrorByte(ByVal ErrByte As String)
    Public Event StartDebug()
    Public Event EndDebug()
    ''' <summary>
    ''' Set to True just before the process starts and set back to False only in readerror, once the
    ''' error stream has been drained.
    ''' </summary>
    Public Reading As Boolean
    Friend Process As Process
#End Region

#Region "Lectura redirigida"
    ''' <summary>
    ''' UseShellExecute must be False for redirection to work. Each call disposes the previous
    ''' session's Process object and replaces it.
    ''' </summary>
    Public Sub EmpezarLectura(ByVal ExeName As String, ByVal WorkingDir As String, ByVal args As String, Optional ByVal highPriority As Boolean = False)
        If Process IsNot Nothing Then
            Process.Dispose()
        End If
        Process = New Process

        Process.StartInfo.UseShellExecute = False
        Process.StartInfo.CreateNoWindow = True
        Process.StartInfo.Arguments = args
        Process.StartInfo.RedirectStandardError = True
        Process.StartInfo.RedirectStandardInput = True
        Process.StartInfo.RedirectStandardOutput = True
        ' This encoding affects only the final StandardError.ReadToEnd, because readerror's loop
        ' reads raw bytes from the base stream.
        Process.StartInfo.StandardErrorEncoding = System.Text.Encoding.UTF8
        Process.StartInfo.FileName = ExeName
        Process.StartInfo.WorkingDirectory = WorkingDir
        Process.StartInfo.RedirectStandardError = True
        Process.StartInfo.RedirectStandardInput = True
        Process.StartInfo.RedirectStandardOutput = True

        Reading = True
        Process.Start()


        If highPriority Then
            Try

            Catch
            End Try
        End If

        Try
            ' AutoFlush sends each write to the child process immediately; if setting it fails,
            ' reading still begins.
            Process.StandardInput.AutoFlush = True
        Catch
        End Try

        Try
            BeginRead()
        Catch ex As Exception
            WriteInConsole("Error communicating with the debugged application." & ex.Message & vbNewLine & ex.StackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' The process is killed only when a file name was set and the process is still running. Any
    ''' exception is swallowed, including the one raised when Process is Nothing.
    ''' </summary>
    Sub Killapplication()
        Try
            If Process.StartInfo.FileName <> "" AndAlso Process.HasExited = False Then
                Process.Kill()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Start the debug thread and outputs the events from inside the debug process
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BeginRead()
        ' HasExited can throw just after Start. Tries 1 to 9 each wait 300 ms, report progress and
        ' retry. On the tenth failure a message box is shown and execution continues anyway.
        Dim tries As Integer = 0
        Do
            Dim hasExited As Boolean
            Try
                hasExited = Process.HasExited
            Catch ex As Exception
                tries += 1
                Thread.Sleep(300)
                If tries < 10 Then
                    WriteInConsole("synchronizing debug (iteration " & tries & ")", True)
                    Continue Do
                Else
                    Msg("There seems to be a problem synchronizing Jungle Ide and the debugged application. Closing and running the application again should fix any possible debugging issues that could be present in this debug session.")
                End If
            End Try
            Exit Do
        Loop
        RaiseEvent StartDebug()

        Dim th1 As New Thread(AddressOf Readoutput)
        Dim th2 As New Thread(AddressOf readerror)
        ' EndsWithIgnoreCase compares the lowercased last five characters, so "APP.BLPI" also gets
        ' lowest-priority reader threads.
        If EndsWithIgnoreCase(Process.StartInfo.FileName, ".blpi") Then
            th1.Priority = ThreadPriority.Lowest
            th2.Priority = ThreadPriority.Lowest
        Else
            th1.Priority = ThreadPriority.Normal
            th2.Priority = ThreadPriority.Normal
        End If
        th1.Start()
        th2.Start()
    End Sub

    Private Sub Readoutput()
        Dim h As Long
        Dim B As Long
        Dim buffer(4096) As Byte
        Dim Ar As IAsyncResult
        Dim Read As String = ""
        Try
            ' The inner Try keeps one failed block from ending the loop, while the outer Try stops
            ' the loop if HasExited itself throws.
            Do Until Process.HasExited

                Try
                    Read = ""
                    ' Each block holds up to 4095 bytes. EndRead waits until data arrives or the
                    ' stream ends, and if it returns zero bytes the event still fires with an
                    ' empty string.
                    Ar = Process.StandardOutput.BaseStream.BeginRead(buffer, 0, 4095, Nothing, Nothing)
                    If EndsWithIgnoreCase(Process.StartInfo.FileName, ".blpi") = False Then

                        System.Threading.Thread.Sleep(10)
                    End If

                    B = Process.StandardOutput.BaseStream.EndRead(Ar)

                    For h = 0 To B - 1
                        ' NUL bytes become Chr(254) so the event text has no embedded null
                        ' characters. A two-byte UTF-8 character arrives as two separate
                        ' characters.
                        If buffer(h) <> 0 Then

                            Read &= Chr(buffer(h))

                        Else
                            Read &= Chr(254)
                        End If
                    Next
                    RaiseEvent NewOutputByte(Read)
                    Read = ""
                    System.Windows.Forms.Application.DoEvents()
                Catch
                    ' Text already gathered from a block that failed partway is still delivered
                    ' before the loop tries again.
                    If Read <> "" Then
                        RaiseEvent NewOutputByte(Read)
                    End If
                End Try
            Loop
        Catch
        End Try
        Try
            ' After the process exits, ReadToEnd collects what the reader still holds, decoded by
            ' the reader rather than byte by byte.
            Read = Process.StandardOutput.ReadToEnd
            If Read <> "" Then
                RaiseEvent NewOutputByte(Read)
            End If
        Catch
        End Try
    End Sub

    Private Sub readerror()
        Dim h As Long
        Dim B As Long
        Dim buffer(4096) As Byte
        Dim Ar As IAsyncResult
        Dim cookie As Long
        Dim Read As String = ""

        Try
            Do Until Process.HasExited
                Read = ""

                ' Unlike the output reader, this one always waits 10 ms and does not replace NUL
                ' bytes. A failed EndRead counts as zero bytes, so nothing is raised for that
                ' block.
                Ar = Process.StandardError.BaseStream.BeginRead(buffer, 0, 4096, Nothing, cookie)
                System.Threading.Thread.Sleep(10)

                Try
                    B = Process.StandardError.BaseStream.EndRead(Ar)
                Catch
                    B = 0
                End Try
                For h = 0 To B - 1
                    Read &= Chr(buffer(h))
                Next

                If Read <> "" Then
                    RaiseEvent NewErrorByte(Read)
                End If
                Read = ""

            Loop
        Catch
        End Try
        Try
            Read = Process.StandardError.ReadToEnd
            If Read <> "" Then
                RaiseEvent NewErrorByte(Read)
            End If
            Reading = False
            ' From a worker thread, EndDebug is raised on the form's thread through Invoke.
            ' RaiseDebugend takes an unused string only so it matches the OneString delegate.
            If Padre.InvokeRequired Then
                Dim t As New BitCForm.OneString(AddressOf RaiseDebugend)
                Padre.Invoke(t, New Object() {""})
            Else
                RaiseEvent EndDebug()
            End If
        Catch ex As Exception
            WriteInConsole(ex.ToString)
        End Try
    End Sub
    Private Sub RaiseDebugend(ByVal dummy As String)
        RaiseEvent EndDebug()
    End Sub
#End Region

End Class
