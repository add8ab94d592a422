Option Explicit On 
Option Strict On
Imports System.Text
''' <summary>
''' Crea and controla un proceso como un TExreader, para leer y escribir en el proceso creado.
''' </summary>
Public NotInheritable Class TReader
    Public Event NewOutputData(ByVal sender As TReader, ByVal OutByte As String)
    Public Event NewErrorByte(ByVal sender As TReader, ByVal ErrByte As String)
    Public Event StartDebug(ByVal sender As TReader)
    Public Event EndDebug(ByVal sender As TReader)
    Public Event EndStandardOutput(ByVal sender As TReader)
    Public Reading As Boolean
    Public Shared SyncControl As Control
    Private _AsyncEvents As Boolean = True

    ''' <summary>
    ''' The process that controls the TExeReader.
    ''' </summary>
    Public Process As Process
    Private _BruteForceKilled As Boolean = False
    ''' <summary>
    ''' Defines whether we should generate async events.
    ''' </summary>

    Public Property AsyncEvents() As Boolean
        Get
            Return _AsyncEvents
        End Get
        Set(ByVal value As Boolean)
            _AsyncEvents = value
        End Set
    End Property

    ''' <summary>
    ''' Non standard kill of exe.
    ''' </summary>
    Public Sub BruteForceKill()
        Try
            Process.Kill()
        Catch
        End Try
        ' The flag is set even when Kill throws. EmpezarLectura clears it on the next start.
        _BruteForceKilled = True
    End Sub

    ''' <summary>
    ''' If the bruteforcekill function had been called.
    ''' </summary>
    Public ReadOnly Property HasBeenBruteforceKilled() As Boolean
        Get
            Return _BruteForceKilled
        End Get
    End Property
    ''' <summary>
    ''' Initializes and Runs the exe and associates a new Process object to it.
    ''' </summary>
    Public Sub EmpezarLectura(ByVal ExeName As String, ByVal WorkingDir As String, ByVal args As String, ByVal Priority As ProcessPriorityClass, ByVal Unused As String)
        Process = New Diagnostics.Process
        '-------------Instanciar los parámetros del Proceso
        With Process.StartInfo
            ' Stream redirection needs UseShellExecute off.
            .UseShellExecute = False
            .CreateNoWindow = True
            .Arguments = args
            .RedirectStandardError = True
            .RedirectStandardInput = True
            .RedirectStandardOutput = True
            ' Matches the Encoding.Default used to decode output in Readoutput.
            .StandardOutputEncoding = Encoding.Default
            .FileName = ExeName
            .WorkingDirectory = WorkingDir.Replace("\"c, IO.Path.DirectorySeparatorChar) ' a folder joined with backslashes is none under Mono
            .RedirectStandardError = True
            .RedirectStandardInput = True
            .RedirectStandardOutput = True
            .LoadUserProfile = False
        End With
        ' Set before Start, and reset only at the end of readerror.
        Reading = True
        _BruteForceKilled = False
        ' Start is not guarded here, so a missing executable raises to the caller.
        Process.Start()
        If Priority <> ProcessPriorityClass.Normal Then
            Try
                ' Changing priority can fail, for example if the process has already exited. The
                ' failure is ignored.
                Process.PriorityClass = Priority
            Catch
            End Try
        End If
        Try
            ' Lets each write to standard input reach the process without an explicit Flush.
            Process.StandardInput.AutoFlush = True
        Catch
        End Try
        Try
            BeginRead()
        Catch ex As Exception

            IOUtils.WriteInConsole("Error communicating with the debugged application." & ex.Message & vbCrLf & ex.StackTrace)

        End Try

    End Sub
    ''' <summary>
    ''' Stops the Process
    ''' </summary>
    Public Sub Killapplication()
        ' Any failure is swallowed, including when no process has been started.
        Try
            If Process.HasExited = False Then
                Process.Kill()
            End If
        Catch
        End Try
    End Sub
#Region "ReadASyncWrapper"
    ' Para leer
    ''' <summary>
    ''' Starts to read and raise events
    ''' </summary>
    Private Sub BeginRead()
        Dim max As Integer = 0

        ' Polls HasExited until it stops throwing, sleeping 300 ms per failure: nine failures are
        ' logged, and the tenth shows a message after about 3 s in all. StartDebug and the readers
        ' start either way.
        While True
            Try
                Dim e As Boolean = Process.HasExited

            Catch ex As Exception
                max += 1

                System.Threading.Thread.Sleep(300)

                If max < 10 Then
                    IOUtils.WriteInConsole("synchronizing debug (iteration " & max & ")")
                Else
                    MsgBox("There seems to be a problem synchronizing with the debugged application. Closing and running the application again should fix any possible debugging issues that could be present in this debug session.")
                    Exit While
                End If

                Continue While
            End Try
            Exit While
        End While
        ' Raised on the thread that called EmpezarLectura, before either reader exists, whatever
        ' AsyncEvents says.
        RaiseEvent StartDebug(Me)
        ' Each stream gets its own reader thread, so a full error pipe cannot stall output
        ' reading, and the reverse.
        Dim FBegin As New System.Threading.Thread(AddressOf Readoutput)
        FBegin.Priority = Threading.ThreadPriority.Normal
        Dim FBegin2 As New System.Threading.Thread(AddressOf readerror)
        FBegin2.Priority = Threading.ThreadPriority.Normal
        FBegin.Start()
        FBegin2.Start()
    End Sub
    ''' <summary>
    ''' Reads the output of the debugged output
    ''' </summary>
    Private Sub Readoutput()

        'Creamos y asignamos el buffer
        Dim Buffer(4095) As Byte

        Dim res As IAsyncResult
        Dim nAsyncResult As Object = Nothing

        'Creamos un objeto stringbuilder para leer de salida estándar
        Dim StrBuilder As New StringBuilder()
        ' The buffer holds 4096 bytes, but each read asks for at most 4095.
        Dim ByteI As Integer
        'Creamos y configuramos el async Encoder
        Dim CurrEncoding As System.Text.Encoding = System.Text.Encoding.Default
        Try
            'Iniciamos bucle
            While Process.HasExited = False
                Try

                    'Limpiamos string builder
                    StrBuilder.Clear()
                    'Begin Read
                    res = Process.StandardOutput.BaseStream.BeginRead(Buffer, 0, 4095, Nothing, nAsyncResult)
                    If HasBeenBruteforceKilled = False Then
                        ' After a forced kill the pause becomes a plain yield.
                        Threading.Thread.Sleep(1)
                    Else
                        Threading.Thread.Sleep(0)
                    End If
                    ' EndRead blocks until data arrives and returns 0 at end of stream.
                    ByteI = Process.StandardOutput.BaseStream.EndRead(res)

                    'Append data
                    StrBuilder.Append(CurrEncoding.GetString(Buffer), 0, ByteI)

                    'Raise event
                    If StrBuilder.Length > 0 Then
                        ' With AsyncEvents on, handlers run on this reader thread. Otherwise the
                        ' data is marshalled to the main window with Invoke, which blocks until
                        ' the handler returns.
                        If AsyncEvents Then
                            RaiseEvent NewOutputData(Me, StrBuilder.ToString)
                        Else
                            If SyncControl.InvokeRequired = False Then
                                RaiseEvent NewOutputData(Me, StrBuilder.ToString)
                            Else
                                Dim d As New ReaderAndString(AddressOf RaiseReadOutput)
                                SyncControl.Invoke(d, New Object() {Me, StrBuilder.ToString})
                            End If

                        End If
                    End If

                Catch
                    ' On a failed read, data already gathered for this read is still raised. The
                    ' builder is cleared every pass, so nothing is sent twice.
                    If StrBuilder.Length > 0 Then

                        If AsyncEvents Then
                            RaiseEvent NewOutputData(Me, StrBuilder.ToString)
                        Else
                            If SyncControl.InvokeRequired = False Then
                                RaiseEvent NewOutputData(Me, StrBuilder.ToString)
                            Else
                                Dim d As New ReaderAndString(AddressOf RaiseReadOutput)
                                SyncControl.Invoke(d, New Object() {Me, StrBuilder.ToString})
                            End If

                        End If

                    End If
                End Try
            End While

        Catch

        End Try
        Try
            StrBuilder.Clear()
            ' After the process exits, this drains whatever is still buffered in the pipe.
            StrBuilder.Append(Process.StandardOutput.ReadToEnd)
            If StrBuilder.Length > 0 Then

                If AsyncEvents Then
                    RaiseEvent NewOutputData(Me, StrBuilder.ToString)
                Else
                    If SyncControl.InvokeRequired = False Then
                        RaiseEvent NewOutputData(Me, StrBuilder.ToString)
                    Else
                        Dim d As New ReaderAndString(AddressOf RaiseReadOutput)
                        SyncControl.Invoke(d, New Object() {Me, StrBuilder.ToString})
                    End If

                End If
            End If

            ' End notices follow AsyncEnding, not AsyncEvents. It defaults to False, so they are
            ' normally marshalled to the main window.
            If AsyncEnding Then
                RaiseEvent EndStandardOutput(Me)
            Else
                If SyncControl.InvokeRequired Then
                    Dim d As New ReaderAndString(AddressOf RaiseOutputEnd)
                    SyncControl.Invoke(d, New Object() {Me, ""})
                Else
                    RaiseEvent EndStandardOutput(Me)
                End If

            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Reads the Errors generated by the debugged application
    ''' </summary>
    Private Sub readerror()
        Dim ByteI As Integer
        ' Passed only as the BeginRead state object and never read back.
        Dim resultado As Long
        ' This buffer holds 4097 bytes, and each read asks for at most 4096.
        Dim Bufferd(4096) As Byte
        Dim strb As StringBuilder 'creamos un objeto strings builder
        strb = New StringBuilder() 'no olvidar instanciar
        'Creamos y configuramos el async Encoder
        Dim CurrEncoding As System.Text.Encoding = System.Text.Encoding.Default
        Try
            While Process.HasExited = False
                strb.Clear()

                'Iniciamos la lectura aasincrona mediante el begin read y capturamos el objeto iasyncresult generado
                Dim res As IAsyncResult = Process.StandardError.BaseStream.BeginRead(Bufferd, 0, 4096, Nothing, resultado)

                If HasBeenBruteforceKilled = False Then
                    Threading.Thread.Sleep(1)
                Else
                    Threading.Thread.Sleep(0)
                End If
                Try
                    ByteI = Process.StandardError.BaseStream.EndRead(res)
                Catch
                    ByteI = 0
                End Try

                'Nuestro bucle de recorrido de cada byte leido
                For i As Integer = 0 To ByteI - 1
                    ' Each error byte is converted on its own with Chr, unlike the buffer decode
                    ' used for standard output.
                    strb.Append(Chr(Bufferd(i))) 'aquí capturamos cada byte leido con CHR
                Next
                If strb.Length > 0 Then
                    If AsyncEvents Then
                        RaiseEvent NewErrorByte(Me, strb.ToString)
                    Else
                        If SyncControl.InvokeRequired = False Then
                            RaiseEvent NewErrorByte(Me, strb.ToString)
                        Else
                            Dim d As New ReaderAndString(AddressOf RaiseReadError)
                            SyncControl.Invoke(d, New Object() {Me, strb.ToString})
                        End If

                    End If
                End If
                strb.Clear()

            End While

        Catch
        End Try
        Try
            strb.Clear()
            strb.Append(Process.StandardError.ReadToEnd())
            If strb.Length > 0 Then
                If AsyncEvents Then
                    RaiseEvent NewErrorByte(Me, strb.ToString)
                Else
                    If SyncControl.InvokeRequired = False Then
                        RaiseEvent NewErrorByte(Me, strb.ToString)
                    Else
                        Dim d As New ReaderAndString(AddressOf RaiseReadError)
                        SyncControl.Invoke(d, New Object() {Me, strb.ToString})
                    End If

                End If
            End If
            ' EndDebug comes only from the error reader, so it marks the end of stderr.
            ' EndStandardOutput comes separately from Readoutput, and the order between the two is
            ' not fixed.
            If AsyncEnding Then
                RaiseEvent EndDebug(Me)
            Else
                If SyncControl.InvokeRequired Then
                    Dim d As New ReaderAndString(AddressOf RaiseDebugend)
                    SyncControl.Invoke(d, New Object() {Me, ""})
                Else
                    RaiseEvent EndDebug(Me)
                End If

            End If
        Catch ex As Exception

            IOUtils.WriteInConsole(ex.ToString)

        End Try
        ' Cleared after the end notice on every path, so a caller polling Reading sees the run end.
        Reading = False

    End Sub
#End Region
    Public Property AsyncEnding As Boolean = False
    Private Sub RaiseDebugend(ByVal Sender As TReader, ByVal dummy As String)
        RaiseEvent EndDebug(Me)

    End Sub
    Private Sub RaiseOutputEnd(ByVal Sender As TReader, ByVal dummy As String)
        RaiseEvent EndStandardOutput(Me)

    End Sub
    Private Sub RaiseReadError(ByVal sender As TReader, ByVal Value As String)
        RaiseEvent NewErrorByte(Me, Value)
    End Sub
    Private Sub RaiseReadOutput(ByVal sender As TReader, ByVal Value As String)
        RaiseEvent NewOutputData(Me, Value)
    End Sub

    Delegate Sub OneString(ByVal String1 As String)
    ''' <summary>
    ''' One signature serves both data and end notices; end notices pass an empty string.
    ''' </summary>
    Delegate Sub ReaderAndString(ByVal sender As TReader, ByVal String1 As String)
End Class
