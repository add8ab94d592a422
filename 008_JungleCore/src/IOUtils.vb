' Shared UI and file helpers: message boxes titled for the IDE, moving forms or floating dock
' windows back on screen, a console writer that can be redirected, and zip/unzip wrappers. Both
' EnsureFormIsVisible overloads follow one rule. They test the window against every screen's
' working area and, only when it touches none, reposition it against the primary screen bounds.
' WriteInConsole reads the shared WriteInConsolePointer field, so a host assigns that field to
' capture output. The zip helpers turn any exception into a False result.
Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports ICSharpCode.SharpZipLib
Imports TD.SandDock
Public Module IOUtils

    Public Sub Msg(ByVal Text As String)
        MsgBox(Text, MsgBoxStyle.Information, "Jungle Ide")
    End Sub

    Public Function AskBox(ByVal Message As String) As DialogResult
        ' MsgBox returns a MsgBoxResult, which is cast straight to DialogResult, so callers
        ' compare against DialogResult.Yes.
        AskBox = CType(MsgBox(Message, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Jungle Ide"), DialogResult)
    End Function

    Public Sub EnsureFormIsVisible(ByVal o As Form)
        If IsVisibleOnAnyScreen(o.DesktopBounds) = False Then
            ' Off the right edge means the left side lies past a point 20 pixels short of the
            ' primary screen's right side; the form is then pulled back to 100 pixels before the
            ' screen width.
            If o.DesktopBounds.X > My.Computer.Screen.Bounds.X + My.Computer.Screen.Bounds.Width - 20 Then
                o.Left = My.Computer.Screen.Bounds.Width - 100
            End If
            If o.DesktopBounds.X + o.DesktopBounds.Width < My.Computer.Screen.Bounds.X + 20 Then
                ' Off the left edge places the form so its right half shows: with screen X 0 and
                ' form width 400 the new X is 0 - 400 + 200 = -200.
                o.Location = New Point(CInt(My.Computer.Screen.Bounds.X - o.Width + (o.Width / 2)), o.Location.Y)
            End If
            If o.DesktopBounds.Y > My.Computer.Screen.Bounds.Y + My.Computer.Screen.Bounds.Height - 20 Then
                o.Top = My.Computer.Screen.Bounds.Height - 100
            End If
            If o.DesktopBounds.Y + o.DesktopBounds.Height < My.Computer.Screen.Bounds.Y + 20 Then
                o.Location = New Point(o.Location.X, CInt(My.Computer.Screen.Bounds.Y - o.Height + (o.Height / 2)))
            End If
        End If
    End Sub

    Private Function IsVisibleOnAnyScreen(ByVal rect As Rectangle) As Boolean
        ' True when the rectangle intersects the working area of at least one attached screen.
        Return Screen.AllScreens.Any(Function(scr As Screen) scr.WorkingArea.IntersectsWith(rect))
    End Function

    Public Sub EnsureFormIsVisible(ByVal o As DockControl)
        ' A dock window is judged by its floating location and size, not by its current on-screen
        ' bounds.
        If Not IsVisibleOnAnyScreen(New Rectangle(DirectCast(o, DockControl).FloatingLocation, DirectCast(o, DockControl).FloatingSize)) Then
            If o.FloatingLocation.X > My.Computer.Screen.Bounds.X + My.Computer.Screen.Bounds.Width - 20 Then
                DirectCast(o, DockControl).FloatingLocation = New Point(My.Computer.Screen.Bounds.Width - 100, o.FloatingLocation.Y)
            End If
            If o.FloatingLocation.X + o.FloatingSize.Width < My.Computer.Screen.Bounds.X + 20 Then
                DirectCast(o, DockControl).FloatingLocation = New Point(CInt(My.Computer.Screen.Bounds.X - o.FloatingSize.Width + o.FloatingSize.Width / 2), o.FloatingLocation.Y)
            End If
            If o.FloatingLocation.Y > My.Computer.Screen.Bounds.Y + My.Computer.Screen.Bounds.Height - 20 Then
                DirectCast(o, DockControl).FloatingLocation = New Point(o.FloatingLocation.X, My.Computer.Screen.Bounds.Height - 100)
            End If
            If o.FloatingLocation.Y + o.FloatingSize.Height < My.Computer.Screen.Bounds.Y + 20 Then
                DirectCast(o, DockControl).FloatingLocation = New Point(o.FloatingLocation.X, CInt(My.Computer.Screen.Bounds.Y - o.FloatingSize.Height + o.FloatingSize.Height / 2))
            End If
        End If
    End Sub

    Public Delegate Sub WriteInConsoleDelegate(ByVal text As String)
    Public WriteInConsolePointer As WriteInConsoleDelegate
    ''' <summary>
    ''' Falls back to the standard console when no host has assigned the delegate.
    ''' </summary>
    Public Sub WriteInConsole(ByVal text)
        If WriteInConsolePointer IsNot Nothing Then
            WriteInConsolePointer(text)
        Else
            Console.WriteLine(text)
        End If
    End Sub

    Public Function UnzipFile(ByVal ZipLocation As String, ByVal DesiredLocation As String) As Boolean
        Try
            ZipUtil.UnZipFiles(ZipLocation, DesiredLocation, "", True)
        Catch
            Return False
        End Try
        Return True
    End Function

    Public Function ZipFolder(ByVal location As String) As Boolean
        Try
            Dim mydir = location
            ' A trailing slash is dropped so the archive lands beside the folder: C:\a\b\ becomes
            ' C:\a\b.zip.
            If mydir.EndsWith("/") Or mydir.EndsWith("\") Then
                mydir = Left(mydir, Len(mydir) - 1)
            End If

            mydir &= ".zip"
            'Tener en cuenta el último "/"
            ZipUtil.ZipFiles(location, mydir, "")
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

End Module
