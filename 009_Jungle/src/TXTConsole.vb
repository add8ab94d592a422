' Hosts a console text box and a set of tabs, each of which may hold a JungleConnection as its
' first child control. Connections are found by scanning the tab pages and casting that first
' control, so a page is a connection page exactly when the cast succeeds. Writes and console
' selection may come from any thread and are marshalled onto StartUp.Padre's UI thread. Menu,
' copy, clear, close and timer handlers act on the console box when the console tab is selected,
' and on the selected connection otherwise.
Imports Jungle.MonkeyLanguage
Imports JungleCore

Class TXTConsole

    ''' <summary>
    ''' Only running connections are asked to check protection. Pages with no controls, or whose
    ''' first control is not a JungleConnection, are skipped.
    ''' </summary>
    Public Sub CheckConnectionsProtection()
        For Each cn As TD.SandDock.TabPage In Me.TabControl1.TabPages
            If cn IsNot Nothing AndAlso cn.Controls IsNot Nothing AndAlso cn.Controls.Count <> 0 Then
                Dim jc As JungleConnection = TryCast(cn.Controls.Item(0), JungleConnection)
                If jc IsNot Nothing AndAlso jc.IsRunning() Then
                    jc.CheckProtection()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reapplies the "DarkLayout" preference (False when unset) to this window whenever its
    ''' auto-hide popup opens or its dock situation changes. Nothing happens while StartUp.Padre is
    ''' not set.
    ''' </summary>
    Private Sub FixAutoColors(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.AutoHidePopupOpened, Me.DockSituationChanged
        If StartUp.Padre IsNot Nothing Then
            StartUp.Padre.SetDarkColors(CBool(Preferences.Prefs.Page("General").Value("DarkLayout", False)), Me)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same scan as CheckConnectionsProtection but keeps every connection, running or not,
    ''' in tab order. It returns an empty list when there are no connection tabs.
    ''' </summary>
    Friend Function GenerateConnectionsList() As List(Of JungleConnection)
        Dim Result As New List(Of JungleConnection)

        For Each cn As TD.SandDock.TabPage In Me.TabControl1.TabPages
            If cn IsNot Nothing AndAlso cn.Controls IsNot Nothing AndAlso cn.Controls.Count <> 0 Then
                Dim jc As JungleConnection = TryCast(cn.Controls.Item(0), JungleConnection)
                If jc IsNot Nothing Then
                    Result.Add(jc)
                End If
            End If
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Matches by reference identity. It returns True once the connection's parent tab page is
    ''' selected, leaving the selection alone if that page is already selected. It returns False if
    ''' the connection is not in the list or its parent is not a TabPage.
    ''' </summary>
    Friend Function BringConnectionToFront(ByVal Connection As JungleConnection) As Boolean
        Dim ConnList As List(Of JungleConnection) = GenerateConnectionsList()

        For Each cn In ConnList
            If cn Is Connection Then
                Dim tp As TD.SandDock.TabPage = TryCast(cn.Parent, TD.SandDock.TabPage)

                If tp IsNot Nothing Then
                    If Me.TabControl1.SelectedPage IsNot tp Then
                        Me.TabControl1.SelectedPage = tp
                    End If

                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Signatures used to re-enter SelectConsole and WriteInConsole on the UI thread.
    ''' </summary>
    Delegate Sub EmptyDelegate()
    Delegate Sub OneString(ByVal Value As String)
    Delegate Sub OneStringAndBool(ByVal Value As String, ByVal cr As Boolean)

    ''' <summary>
    ''' On a worker thread, posts itself with BeginInvoke and returns at once without waiting, and
    ''' any exception from posting is ignored.
    ''' </summary>
    Public Sub SelectConsole()
        If StartUp.Padre.InvokeRequired Then
            Dim d As New EmptyDelegate(AddressOf SelectConsole)
            Try
                StartUp.Padre.BeginInvoke(d)
            Catch
            End Try
            Exit Sub
        End If

        ' Opens the docked console window and then switches to the console tab.
        StartUp.Padre.DCConsole.Open(TD.SandDock.WindowOpenMethod.OnScreenActivate)
        Me.TabControl1.SelectedPage = Me.ConsoleTab
    End Sub

    ''' <summary>
    ''' Unlike SelectConsole, uses the blocking Invoke, so a worker thread waits until its text is
    ''' appended. With CR the text ends in vbCrLf. If appending throws, the text goes to standard
    ''' output instead.
    ''' </summary>
    Public Sub WriteInConsole(ByVal text As String, Optional ByVal CR As Boolean = True)
        If StartUp.Padre.InvokeRequired Then
            Dim d As New OneStringAndBool(AddressOf WriteInConsole)
            Try
                StartUp.Padre.Invoke(d, text, CR)
            Catch
            End Try
            Exit Sub
        End If

        If CR Then
            Try
                Me.ConsoleBox.AppendText(text & vbCrLf)
            Catch
                Console.WriteLine(text)
            End Try
        Else
            Try
                Me.ConsoleBox.AppendText(text)
            Catch
                Console.WriteLine(text)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Clears the text that is visible: the console box, or the selected connection's
    ''' TxtConnection.
    ''' </summary>
    Private Sub MenuButtonItem1_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuButtonItem1.Activate
        If Me.TabControl1.SelectedPage Is Me.ConsoleTab Then
            Me.ConsoleBox.SelectionLength = 0 ' Mono's TextBox, emptied with a selection, throws on losing focus
            Me.ConsoleBox.Text = ""
        ElseIf Me.TabControl1.SelectedPage IsNot Nothing Then
            Dim jc As JungleConnection = TryCast(Me.TabControl1.SelectedPage.Controls(0), JungleConnection)
            If (jc IsNot Nothing) Then
                jc.TxtConnection.SelectionLength = 0 ' Mono's RichTextBox, emptied with a selection, throws
                jc.TxtConnection.Text = ""
            End If
        End If
    End Sub

    Friend Sub ShowMenu(ByVal position As System.Drawing.Point)
        Me.MenuBar1.Renderer = StartUp.Padre.ToolbarEngine.Renderer
        Me.ContextMenuBarItem1.Show(Me, position)
    End Sub
    Public Sub New()
        ' Init Class
        InitializeComponent()
        ' CreateConnection copies this font to each new connection, so all tabs share it.
        Me.ConsoleBox.Font = New Font(FontFamily.GenericMonospace, SystemFonts.MessageBoxFont.Size)
        Me.UseDoubleBuffering(True)
        Me.ConsoleBox.UseDoubleBuffering(True)
    End Sub

    ''' <summary>
    ''' Copies from the console box, or else from the selected connection's text. It does nothing
    ''' when neither applies.
    ''' </summary>
    Public Sub CopyText() Handles MnuCopy.Activate
        If Me.TabControl1.SelectedPage Is Me.ConsoleTab Then
            Me.ConsoleBox.Copy()
            Exit Sub
        End If

        If Me.TabControl1.SelectedPage IsNot Nothing Then
            Dim jc As JungleConnection = TryCast(Me.TabControl1.SelectedPage.Controls.Item(0), JungleConnection)
            If (jc IsNot Nothing) Then
                jc.TxtConnection.Copy()
                Exit Sub
            End If
        End If
    End Sub

    Private Sub ConsoleBox_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ConsoleBox.MouseDoubleClick

        Dim Jump As String = ""
        Try
            ' Passes the text of the caret's line to JumpToCompilationError. Any exception while
            ' reading that line leaves Jump empty, so nothing gets selected.
            Jump = MonkeyLanguageDocument.JumpToCompilationError(Me.ConsoleBox.Lines(Me.ConsoleBox.GetLineFromCharIndex(Me.ConsoleBox.SelectionStart)))
        Catch
        End Try

        If (Jump <> "") Then
            Dim currLine As Integer = Me.ConsoleBox.GetLineFromCharIndex(Me.ConsoleBox.SelectionStart)
            ' GetFirstCharIndexOfCurrentLine is based on the caret, so it starts the same line as
            ' currLine. The whole recognised line is then highlighted.
            Dim CurrLineStart As Integer = Me.ConsoleBox.GetFirstCharIndexOfCurrentLine

            Me.ConsoleBox.SelectionStart = CurrLineStart
            Me.ConsoleBox.SelectionLength = Me.ConsoleBox.Lines(currLine).Length
        End If
    End Sub

    ''' <summary>
    ''' Both append the text as given, with no newline and no thread marshalling, unlike
    ''' WriteInConsole.
    ''' </summary>
    Public Sub AppendConsoleWarining(ByVal Text As String)
        Me.ConsoleBox.AppendText(Text)
    End Sub

    Public Sub AppendInfoText(ByVal Text As String)
        Me.ConsoleBox.AppendText(Text)
    End Sub

    ''' <summary>
    ''' The tab page is added before the connection is created and placed in it. Selecting the page
    ''' makes the new connection the active one, and the shared context menu is attached to its text
    ''' box.
    ''' </summary>
    Public Function CreateConnection(ByVal Document As BaseLanguage) As JungleConnection
        Dim tp As New TD.SandDock.TabPage
        Me.TabControl1.TabPages.Add(tp)

        Dim nc As New JungleConnection(Document)
        StartUp.Padre.SetColorsChain(nc)
        tp.Controls.Add(nc)
        nc.TxtConnection.Font = Me.ConsoleBox.Font
        nc.BringToFront()
        ' Fills the tab page after being brought to the front of its z-order.
        nc.Dock = DockStyle.Fill

        Me.TabControl1.SelectedPage = tp
        nc.TxtConnection.PerformLayout()

        Me.MenuBar1.SetSandBarMenu(nc.TxtConnection, Me.ContextMenuBarItem1)

        Return nc
    End Function

    ''' <summary>
    ''' Closing goes through the connection's own close button, so it follows the same path as a
    ''' user click on that button.
    ''' </summary>
    Private Sub MnuCloseConnection_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuCloseConnection.Activate
        If Me.TabControl1.SelectedPage Is Me.ConsoleTab Then
            IOUtils.Msg("No conncetion selected.")
        ElseIf Me.TabControl1.SelectedPage IsNot Nothing Then
            Dim jc As JungleConnection = TryCast(Me.TabControl1.SelectedPage.Controls(0), JungleConnection)
            If (jc IsNot Nothing) Then
                jc.ButClose.PerformClick()
            End If
        End If
    End Sub

    Private Sub ContextMenuBarItem1_BeforePopup(ByVal sender As Object, ByVal e As TD.SandBar.MenuPopupEventArgs) Handles ContextMenuBarItem1.BeforePopup
        ' Closing is meaningful only for connection tabs, so the item is hidden on the console
        ' tab.
        Me.MnuCloseConnection.Visible = (Me.TabControl1.SelectedPage IsNot Me.ConsoleTab)
    End Sub

    Friend Function GetActiveConnection() As JungleConnection
        ' Returns Nothing for the console tab or when no tab is selected. It also returns Nothing
        ' when the page's first control is not a JungleConnection.
        If Me.TabControl1.SelectedPage IsNot Me.ConsoleTab AndAlso Me.TabControl1.SelectedPage IsNot Nothing Then
            Return TryCast(Me.TabControl1.SelectedPage.Controls(0), JungleConnection)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Refreshes the menus for the newly active connection. Without one, the debug menus are
    ''' disabled and any exception from that is ignored.
    ''' </summary>
    Private Sub TabControl1_SelectedPageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedPageChanged
        Dim jc As JungleConnection = Me.GetActiveConnection

        If jc IsNot Nothing Then
            jc.UpdateMenus()
        Else
            Try
                JungleConnection.EnableDebugMenus(False)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Each tick calls FlipText only on the connection in the selected tab.
    ''' </summary>
    Private Sub ConnectionFlipTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConnectionFlipTimer.Tick
        If Me.TabControl1.SelectedPage IsNot Me.ConsoleTab Then
            Dim jc As JungleConnection = Me.GetActiveConnection()

            If jc IsNot Nothing Then
                jc.FlipText()
            End If
        End If
    End Sub

End Class
