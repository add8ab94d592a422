' Resolves and creates the data folders the IDE uses, opens files with retries, and keeps a trial
' expiry record. Most folder functions build a path under BaseDataFolder, which is resolved once
' and cached, and create the directory before returning it. The Temp property can be redirected
' and reset back to the fixed temporary folder. DemoExpired reads a last-run time from VB registry
' settings, then GED reads an expiry date from a file RCH creates on first use. SecureFileStream
' keeps retrying an open in 15-second windows.
Imports System.IO
Imports System.Windows.Forms
''' <summary>
''' A class that handles folders used by JungleIde
''' </summary>
Public Class Persistence


    Public Const Edition As JungleEdition = JungleEdition.Pro
    Public Const version As String = "16.06.22-A"
    Public Const IsBeta As Boolean = False
    ''' <summary>
    ''' Folder name appended to the user's Documents path when no environment override is set.
    ''' </summary>
    Private Const JungleIdeFramework As String = "\Jungle Ide Framework"
    Private Const MXStudioFramework As String = "\Monkey X Studio"

    ''' <summary>
    ''' A class that handles folders used by JungleIde
    ''' </summary>
    Public Class Folders

        ''' <summary>
        ''' Empty means Temp uses the fixed temporary folder; set through the Temp setter and
        ''' cleared by ResetOverloadTemp.
        ''' </summary>
        Private Shared OverLoadTemp As String
        Private Const StaticTmpfolderName As String = "Temporary Files"

        ''' <summary>
        ''' Where jungle settings are stored.
        ''' </summary>
        Public Shared Function Settings() As String
            Dim s As String = BaseDataFolder() & "\Settings"
            If IO.Directory.Exists(s) = False Then
                IO.Directory.CreateDirectory(s)
            End If
            Return s
        End Function
        ''' <summary>
        ''' Specific jungle projects
        ''' </summary>
        Public Shared Function CoreTemplates() As String
            ' Sits under the application's start folder rather than the data folder, so it follows
            ' the installation.
            Dim s As String = Application.StartupPath & "\Core Templates"
            If IO.Directory.Exists(s) = False Then
                IO.Directory.CreateDirectory(s)
            End If
            Return s
        End Function

        ''' <summary>
        ''' The app start folder, this is the program's folder
        ''' </summary>
        Public Shared Function AppStartFolder() As String
            Return Application.StartupPath
        End Function

        ''' <summary>
        ''' The MonkeyX compilers must be put here in order to use it.
        ''' </summary>
        ''' <returns>String with the compiles folder</returns>
        Public Shared Function MonkeyXStudioCompiler() As String
            Dim output As String = BaseDataFolder() + "\MonkeyX"
            If IO.Directory.Exists(output) = False Then
                IO.Directory.CreateDirectory(output)
            End If
            Return output
        End Function

        ''' <summary>
        ''' The temporary files folder, may change if the folder can't be used.
        ''' </summary>
        ''' <value>String with temp folder.</value>
        ''' <returns>String with temp folder.</returns>
        Public Shared Property Temp() As String
            Get
                ' An override wins over the default folder name.
                Dim s As String
                'If Temp folder has overloaded return the one overloaded
                If OverLoadTemp = "" Then
                    'Return default temp folder
                    s = BaseDataFolder() & "\" & StaticTmpfolderName
                Else
                    s = OverLoadTemp
                End If
                ' Creation errors are swallowed here, so the returned path may not exist.
                If IO.Directory.Exists(s) = False Then
                    Try
                        IO.Directory.CreateDirectory(s)
                    Catch
                        'Do nothing
                    End Try
                End If
                Return s
            End Get
            Set(ByVal value As String)
                OverLoadTemp = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the static temporary folder, a real static location.
        ''' </summary>
        ''' <returns>Static temp location.</returns>
        Public Shared Function StaticTemporaryFolder() As String
            ' Ignores any override and always returns the default temporary folder under the data
            ' folder.
            Dim s As String = BaseDataFolder() & "\" & StaticTmpfolderName
            If IO.Directory.Exists(s) = False Then
                IO.Directory.CreateDirectory(s)
            End If
            Return s
        End Function

        Public Shared Sub ResetOverloadTemp()
            OverLoadTemp = ""
        End Sub

        ''' <summary>
        ''' Where updates setup are stored.
        ''' </summary>
        Public Shared Function Updates() As String
            Dim s As String = BaseDataFolder() & "\Stored Updates"
            If IO.Directory.Exists(s) = False Then
                IO.Directory.CreateDirectory(s)
            End If
            Return s
        End Function

        ''' <summary>
        ''' Where module backups are stored.
        ''' </summary>
        Public Shared Function BackUps() As String
            Dim s As String = BaseDataFolder() & "\Module backups"
            If IO.Directory.Exists(s) = False Then
                IO.Directory.CreateDirectory(s)
            End If
            Return s
        End Function

        ''' <summary>
        ''' Where color definitions are stored.
        ''' </summary>
        Public Shared Function ColorDefinitions() As String
            Dim s As String = BaseDataFolder() & "\Color Definitions v2.0"
            If IO.Directory.Exists(s) = False Then
                IO.Directory.CreateDirectory(s)
            End If
            Return s
        End Function

        Public Shared Function RSys() As String
            ' Starts from the all-users application data folder and passes it through
            ' UltraStrings.GetFolder three times, trimming a trailing backslash between calls.
            Dim st = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData
            st = UltraStrings.GetFolder(st)
            If st.EndsWith("\") Then st = Left(st, Len(st) - 1)
            st = UltraStrings.GetFolder(st)
            If st.EndsWith("\") Then st = Left(st, Len(st) - 1)
            st = UltraStrings.GetFolder(st)
            Return st
        End Function

        Public Shared Function RCH() As String
            ' The file name is appended to RSys with no separator added here.
            Dim fold As String = RSys() & "Asio2.0JIFOle32.dll"
            If Not File.Exists(fold) Then

                ' Opened without prompting, so when the file is locked SecureFileStream retries
                ' silently and may return Nothing.
                Dim fs As FileStream = Persistence.SecureFileStream(fold, FileMode.Create, FileAccess.Write, FileShare.None, False)
                If fs Is Nothing Then
                    Msg("There has been an error launching Jungle Ide. It seems there's a system misconfiguration. Please restart Jungle Ide")
                End If
                Dim value As New BinaryWriter(fs)

                'this would be JungleIDEFactory_WS
                Dim date_spoof As Date
                Dim LED As Date


                ' If no last-run time has been stored, the default text fails to parse and the
                ' written date is 31 days ahead; otherwise the written date is yesterday.
                If (Date.TryParse(GetSetting("JIF_FACTORY_WS", "LED", "LED", "ERROR!!!"), LED) = False) Then
                    date_spoof = Now.AddDays(31)
                Else
                    date_spoof = Now.AddDays(-1)
                End If
                ' The date is written as a length-prefixed string, which GED reads back with
                ' ReadString.
                value.Write(date_spoof.ToString)
                'The last is yesterday, for compability
                For x = 0 To 14000
                    value.Write(Rnd(65556))
                Next
                value.Close()
                fs.Close()
            End If
            ' Returns the same path whether or not the file was just created.
            Return RSys() & "Asio2.0JIFOle32.dll"
        End Function

        Public Shared Function GED() As Date
            Dim path As String = RCH()
            ' A missing file is treated as having expired yesterday.
            If Not File.Exists(path) Then Return Now.AddDays(-1)
            Dim f As FileStream = Nothing
            Dim i As Integer = 0
            ' Up to 40 attempts, 100 ms apart. On the 40th failure the user may choose Retry,
            ' which steps the counter back for one more attempt and then asks again.
            While f Is Nothing And i < 40
                Try
                    f = New FileStream(path, FileMode.Open)
                Catch
                    Threading.Thread.Sleep(100)
                    i += 1
                    If i = 40 And MsgBox("Jungle IDE can't be initialized due a system blocking file access. Retry?", vbCritical Or vbYesNo) = vbYes Then i -= 1
                End Try
            End While
            If i = 40 And f Is Nothing Then
                Msg("Jungle could not be initialized because of a system settings file is blocked by your system.")
                Return Now.AddDays(-1)
            End If
            Dim r As New BinaryReader(f)
            Dim Exp As Date
            Try
                ' The string is converted to Date implicitly; an unreadable or unparseable value
                ' falls back to yesterday, which counts as expired.
                Exp = r.ReadString()
            Catch
                Exp = Now.AddDays(-1)
            End Try
            r.Close()
            f.Close()

            Return Exp

        End Function

        ''' <summary>
        ''' Tools IsDemoExpired returns if the demo is expired or not.
        ''' </summary>
        ''' <returns>Returns if the demo is expired or not</returns>
        Public Shared Function DemoExpired(ByRef Days As Integer) As Boolean
            Dim IsDemoExpired As Boolean = False
            Dim last As Date
            ' A missing last-run time defaults to now, so a first run is not seen as a clock
            ' earlier than before.
            If Date.TryParse(GetSetting("JIF_FACTORY_WS", "LED", "LED", Now.ToString), last) = False Then
                last = Now()
            End If
            ' A stored last-run time later than now, meaning the system clock reads earlier than
            ' on a previous run, counts as expired with 0 days left.
            If (Now - last).Days < 0 Then
                Days = 0
                Return True
            Else
                Dim Exp = GED()
                ' TimeSpan.Days truncates toward zero: an expiry 30.5 days away reports 30, and
                ' one 12 hours in the past gives Days 0 and is still not expired.
                If (Exp - Now).Days < 0 Then
                    Days = 0
                    IsDemoExpired = True
                Else
                    Days = (Exp - Now).Days
                    IsDemoExpired = False
                End If
                ' Only this branch refreshes the stored last-run time, so a future timestamp keeps
                ' reporting expiry until the clock passes it.
                SaveSetting("JIF_FACTORY_WS", "LED", "LED", Now.ToString)
                Return IsDemoExpired
            End If
        End Function


    End Class

    Public Shared Function BaseDataFolder() As String
        ' This static local caches the resolved folder for the life of the process after the first
        ' successful call.
        Static JIFName As String = String.Empty
        Dim var As String
        If JIFName <> String.Empty Then Return JIFName
        ' A JUNGLEIDEFRAMEWORK environment variable overrides the Documents-based location; every
        ' trailing backslash is stripped, so D:\Jungle\\ becomes D:\Jungle.
        var = Environment.GetEnvironmentVariable("JUNGLEIDEFRAMEWORK")
        Dim s As String
        If var IsNot String.Empty AndAlso var <> "" Then
            'The variable can finish in \ or \\, both will raise an error, so we remove the Doble slash just in case.
            While var.EndsWith("\")
                var = Left(var, Len(var) - 1)
            End While
            s = var
        Else
            s = My.Computer.FileSystem.SpecialDirectories.MyDocuments & JungleIdeFramework
            If s.EndsWith(Application.ProductVersion) Then
                s = Left(s, Len(s) - Len(Application.ProductVersion) - 1)
            End If
        End If
        If IO.Directory.Exists(s) = False Then
            Try
                IO.Directory.CreateDirectory(s)
            Catch ex As Exception
                ' The user is shown the path and the reason, then the exception is rethrown so no
                ' caller receives an uncreated folder.
                MsgBox("Could not create Jungle Ide framework folder at location: " & s & " " & ex.Message)
                Throw
            End Try
        End If
        JIFName = s
        Return s
    End Function

    Public Shared Function SettingsFile() As String
        ' GetFullPath turns the combined path into its absolute form.
        Return Path.GetFullPath(Folders.Settings() & "\JungleSettings.xml")
    End Function

    ''' <summary>
    ''' The shorter overloads default to no sharing and to prompting the user when a retry window
    ''' runs out.
    ''' </summary>
    Public Shared Function SecureFileStream(ByVal filename As String, ByVal filemode As FileMode, ByVal fileaccess As FileAccess) As FileStream
        Return SecureFileStream(filename, filemode, fileaccess, FileShare.None)
    End Function

    Public Shared Function SecureFileStream(ByVal filename As String, ByVal filemode As FileMode, ByVal fileaccess As FileAccess, ByVal fileshare As FileShare) As FileStream
        Return SecureFileStream(filename, filemode, fileaccess, fileshare, True)
    End Function

    Public Shared Function SecureFileStream(ByVal filename As String, ByVal filemode As FileMode, ByVal fileaccess As FileAccess, ByVal fileshare As FileShare, ByVal Prompt As Boolean) As FileStream
        Dim _file As FileStream = Nothing
        ' Each 15-second window is spent retrying the open; a failure inside the window loops
        ' again at once.
        Dim timeout As DateTime = Now.AddSeconds(15)
        Dim success As Boolean = False
        Dim count As Integer = 0
        While Not success
            Try
                _file = New FileStream(filename, filemode, fileaccess, fileshare)
                success = True
                Return _file
            Catch ex As Exception
                If timeout < Now Then
                    ' With Prompt, Retry opens a fresh 15-second window and Cancel returns
                    ' Nothing. Without it, the fifth expired window returns Nothing, so a silent
                    ' caller waits about 75 seconds.
                    If Prompt Then
                        If MsgBox("Error accesing: " & filename & vbCr & ex.Message, MsgBoxStyle.RetryCancel, "File I/O error") = MsgBoxResult.Retry Then
                            success = False
                            timeout = Now.AddSeconds(15)
                            Continue While
                        End If
                        Return Nothing
                    Else
                        count += 1
                        If count = 5 Then Return Nothing
                        timeout = Now.AddSeconds(15)
                        success = False
                    End If
                End If
            End Try
        End While

        Return _file
    End Function

End Class
