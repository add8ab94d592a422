' Debugger window that turns the dump text written by a running program into a tree and sends
' one-letter commands back to that program's standard input. NotifyDump splits incoming text into
' CR-terminated lines, and NewDebugLine sends each one to a block header, an item or a block
' close. A new dump is built off-screen in BackgroundNode and only swapped into DebugTree once it
' is complete. Object references are fetched lazily: dumpStack is a first-in-first-out queue of
' nodes whose contents have been requested with "@address", and each blank line ends the reply for
' its front item. When a fresh dump arrives, nodes that were expanded in the old tree are queued
' again so the new tree keeps its expansion and selection.
Imports System.IO
Imports System.Text
Imports JungleCore
Imports JungleSuperTree
Imports TD.SandBar

Namespace MonkeyLanguage
Friend Class DebugFrontEnd
    Inherits TD.SandDock.UserDockableWindow
    Implements LanguageDebugger

    Friend Connection As JungleConnection
    ''' <summary>
    ''' Source file and 1-based line parsed from a "{{~~path&lt;line&gt;" header.
    ''' </summary>
    Private Structure docPosition
        Public ReadOnly Document As String
        Public ReadOnly Line As Integer
        Public Sub New(ByVal Document As String, ByVal Line As Integer)
            Me.Document = Document
            Me.Line = Line
        End Sub
    End Structure
    Private _status As MonkeyDebugStatus = MonkeyDebugStatus.Idle
    Private NodeToSelect As SuperTreeNode
    Private _GuiStatus As DebuggerGuiStatus
    ''' <summary>
    ''' Holds a trailing fragment with no CR yet, so a line split across two NotifyDump calls is
    ''' joined before parsing.
    ''' </summary>
    Private InternalBuffer As String = ""
    ''' <summary>
    ''' Tree under construction for the current dump; its first child is the block header that
    ''' top-level items attach to.
    ''' </summary>
    Private BackgroundNode As SuperTreeNode

    ''' <summary>
    ''' Serves both as the placeholder child of an unfetched object and as the suffix of truncated
    ''' display names.
    ''' </summary>
    Private Const LoadingObjectText As String = "..."

    ''' <summary>
    ''' Reapplies the "DarkLayout" preference, default "False", whenever the window pops out of
    ''' auto-hide or is re-docked.
    ''' </summary>
    Private Sub FixAutoColors(ByVal sender As Object, ByVal e As EventArgs) Handles Me.AutoHidePopupOpened, Me.DockSituationChanged
        If StartUp.Padre IsNot Nothing Then
            StartUp.Padre.SetDarkColors(Preferences.Prefs.Page("General").Value("DarkLayout", "False"), Me)
        End If
    End Sub

    ''' <summary>
    ''' Discards any queued object fetches together with the visible and off-screen trees, so a
    ''' later reply cannot attach to stale nodes.
    ''' </summary>
    Public Sub Clear()
        dumpStack.Clear()
        DebugTree.GetMainNode.Nodes.Clear()
        BackgroundNode = New SuperTreeNode
        Status = MonkeyDebugStatus.Idle
        DebugTree.Invalidate()
        If Connection IsNot Nothing AndAlso Connection.ParentLangauge IsNot Nothing Then
            TxtDocName.Text = Connection.ParentLangauge.FileName
        Else
            StartUp.WriteInConsole("Found unnamed connection.", True)
            TxtDocName.Text = ""
        End If
    End Sub

    Public Property Status() As MonkeyDebugStatus
        Get
            Return _status
        End Get
        Set(ByVal value As MonkeyDebugStatus)
            _status = value
            ' Only Idle and PartialDump change the status bar text; any other value leaves it as
            ' it was.
            Select Case _status
                Case MonkeyDebugStatus.Idle
                    StatusBar.Text = "Ready"
                Case MonkeyDebugStatus.PartialDump
                    StatusBar.Text = "Getting data..."
            End Select
        End Set
    End Property

    Enum DebuggerGuiStatus
        Running = 0
        OffLine = 1
        WaitingADump = 2
    End Enum
    Public Property GuiStatus() As DebuggerGuiStatus
        Get
            Return _GuiStatus
        End Get
        Set(ByVal value As DebuggerGuiStatus)
            _GuiStatus = value
            ' WaitingADump leaves the toolbar's enabled state unchanged.
            Select Case value
                Case DebuggerGuiStatus.OffLine
                    ToolBar1.Enabled = False
                Case DebuggerGuiStatus.Running
                    ToolBar1.Enabled = True
            End Select
        End Set
    End Property

    Public Sub New(ByVal ParentConnection As JungleConnection)
        InitializeComponent()
        Connection = ParentConnection
        ToolBar1.Renderer = StartUp.Padre.ToolbarEngine.Renderer

        ' Add any initialization after the InitializeComponent() call.
        Me.Font = SystemFonts.MessageBoxFont
    End Sub

    ''' <summary>
    ''' Returns any text that follows the blank line closing a block, so the caller can pass that
    ''' text to other handlers. The window is first opened floating at (10,10) if it is not already
    ''' open.
    ''' </summary>
    Public Function NotifyDump(ByVal Text As String) As String
        Text = (InternalBuffer & Text)
        InternalBuffer = ""
        Me.Manager = StartUp.Padre.DockingEngine
        If (Not IsOpen) Then
            OpenFloating()
            Me.ParentForm.Top = 10
            Me.ParentForm.Left = 10
        End If
        Me.Open()

        Dim sr As StringReader = New StringReader(Text)
        Dim sb As StringBuilder = New StringBuilder()
        Status = MonkeyDebugStatus.PartialDump
        ' Stops early once Status leaves PartialDump, for example after a header without "<".
        Do While ((sr.Peek <> -1) And (Status = MonkeyDebugStatus.PartialDump))
            Dim EoL As Boolean = False
            Do While ((sr.Peek <> -1) And Not EoL)
                Dim ch As Integer = sr.Read
                ' LF (10) is dropped and CR (13) ends the line, so "a\r\n" and "a\r" both yield
                ' "a" plus CR.
                If (ch <> 10) Then sb.Append(ChrW(ch))
                If (ch = 13) Then EoL = True
            Loop
            Dim s As String = sb.ToString
            sb.Clear()
            ' A line made of only CR is the blank terminator. The rest of the stream is left
            ' unparsed and returned.
            If (s = vbCr) Then
                CloseDebugBlock()
                Return sr.ReadToEnd
            ElseIf (s.EndsWith(vbCr)) Then
                NewDebugLine(Strings.Left(s, Len(s) - 1))
            Else
                ' No CR was seen before the input ran out, so the fragment waits in InternalBuffer
                ' for the next call.
                InternalBuffer &= s
            End If
        Loop
        Return ("")
    End Function

    Private Sub ButContinue_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButContinue.Activate
        Connection.Reader.Process.StandardInput.WriteLine("r")
    End Sub

    ''' <summary>
    ''' "{{~~" starts a block, an empty string ends one, and every other line is a dump item.
    ''' </summary>
    Public Sub NewDebugLine(ByVal line As String)
        If (line.StartsWith("{{~~")) Then
            BeginDebugBlock(line)
        ElseIf (line = "") Then
            CloseDebugBlock()
        Else
            DebugItemArrives(line)
        End If
    End Sub

    ''' <summary>
    ''' Starts a fresh off-screen tree. A header without "&lt;" has no location, so it sets Idle and
    ''' adds no header node.
    ''' </summary>
    Public Sub BeginDebugBlock(ByVal Line As String)
        Status = MonkeyDebugStatus.PartialDump
        BackgroundNode = New SuperTreeNode
        BackgroundNode.Expanded = True
        Dim n As New SuperTreeNode()
        n.ClickLink = Line
        If (Not Line.Contains("<")) Then
            Status = MonkeyDebugStatus.Idle
            Return
        End If
        Dim docp As DebugFrontEnd.docPosition = GetDocumentLocation(Line)
        n.DisplayName = docp.Document & " [line: " & docp.Line & "]"
        If (Line.StartsWith("{{~~")) Then
            JumpTo(Line)
        End If
        n.Expanded = True
        BackgroundNode.Nodes.Add(n)
    End Sub

    Public Sub DebugItemArrives(ByVal line As String)
        Dim n As New SuperTreeNode()
        ' Names longer than 250 characters are cut and end in "..." as the visible cue.
        If (line.Length > 250) Then
            n.DisplayName = Strings.Left(line, 250) & LoadingObjectText
        Else
            n.DisplayName = line
        End If
        ' An "=@" outside quotes with a non-zero address marks an object reference. It gets a
        ' collapsed placeholder child so that expanding it triggers a fetch.
        If ((UltraStrings.InStrOutsideQuotes(line, "=@") > 0) And Not line.EndsWith("=@00000000")) Then
            Dim newn As New SuperTreeNode()
            newn.DisplayName = LoadingObjectText
            n.Nodes.Add(newn)
            n.Expanded = False
        ElseIf (line.EndsWith("=@00000000")) Then
            ' Strips the 10-character "=@00000000", so "p=@00000000" shows as "p is Null".
            n.DisplayName = Strings.Left(n.DisplayName, Len(n.DisplayName) - 10) & " is Null"
        End If
        ' A "+" line is a bold group header, "+name;link" becomes display "name" with ClickLink
        ' "link", and a "(" line is shown in italics.
        If (line.StartsWith("+")) Then
            n.BeginGroup = True
            n.ImageIndex = 1
            n.DisplayName = Mid(n.DisplayName, 2)
            n.DisplayName = Strings.Left(n.DisplayName, InStr(n.DisplayName, ";") - 1)
            n.ClickLink = Mid(line, InStr(line, ";") + 1)
            n.HintName = n.DisplayName & vbCr & n.ClickLink
            n.FontStyle = FontStyle.Bold
        ElseIf (line.StartsWith("(")) Then
            n.ImageIndex = 2
            n.FontStyle = FontStyle.Italic
        End If
        ' With no fetch pending, the item belongs to the block header; otherwise it is a child of
        ' the object whose contents were requested.
        If (dumpStack.First Is Nothing) Then
            BackgroundNode.Nodes(0).Nodes.Add(n)
        Else
            dumpStack.First.Value.node.Nodes.Add(n)
        End If
    End Sub
    ''' <summary>
    ''' A blank line either ends the main block or ends the reply for the front item of dumpStack.
    ''' The finished tree is only shown once no queued fetch remains.
    ''' </summary>
    Public Sub CloseDebugBlock()
        Status = MonkeyDebugStatus.Idle
        ' Swaps the background tree into view and restores the selection that ProcessNodeChilds
        ' mapped to its new counterpart.
        Dim invokeTheLastAction = New Action(Sub()
                                                 DebugTree.SetMainNode(BackgroundNode)
                                                 BackgroundNode = New SuperTreeNode
                                                 If (NodeToSelect IsNot Nothing) Then
                                                     DebugTree.SelectedNode = NodeToSelect
                                                     NodeToSelect = Nothing
                                                 End If
                                                 DebugTree.Invalidate()

                                             End Sub)
        ' End of a main dump: compare the new header's children with the old tree's so that
        ' expanded objects are fetched again before the swap.
        If (dumpStack.First Is Nothing) Then
            If (DebugTree.GetMainNode.Nodes.Count > 0 And BackgroundNode.Nodes.Count > 0) Then
                ProcessNodeChilds(DebugTree.GetMainNode.Nodes(0), BackgroundNode.Nodes(0))
            End If
            If (dumpStack.First IsNot Nothing) Then
                PerformDumpNextItem()
                Return
            End If
            invokeTheLastAction()
            Return
        End If
        Dim topNode = dumpStack.First.Value
        dumpStack.RemoveFirst()
        ' A re-fetch for restoring expansion compares one level deeper, so nested expanded objects
        ' are queued in turn, breadth first.
        If (topNode.oldNode IsNot Nothing) Then
            ProcessNodeChilds(topNode.oldNode, topNode.node)
            If (dumpStack.First IsNot Nothing) Then
                PerformDumpNextItem()
                Return
            End If
            invokeTheLastAction()
        Else
            DebugTree.Invalidate()
            If (dumpStack.First IsNot Nothing) Then
                PerformDumpNextItem()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks the children in pairs by index, up to the shorter list. Pairs are matched by position,
    ''' not by name.
    ''' </summary>
    Public Sub ProcessNodeChilds(oldnode As SuperTreeNode, newnode As SuperTreeNode)
        Dim stop_ As Boolean = False
        Dim i As Integer = 0
        ' Ignores the address: "x=@1A2B" becomes "x=", so an object whose address changed still
        ' matches.
        Dim getRawComp = New Func(Of String, String)(Function(name As String)

                                                         If (name.Contains("=@")) Then
                                                             Return (name.Substring(0, name.IndexOf("=", StringComparison.Ordinal) + 1))
                                                         End If
                                                         Return (name)
                                                     End Function)
        While (Not stop_)
            If ((i >= oldnode.Nodes.Count) Or (i >= newnode.Nodes.Count)) Then
                stop_ = True
            Else
                Dim oldChild As SuperTreeNode = oldnode.Nodes(i)
                Dim newChild As SuperTreeNode = newnode.Nodes(i)
                If (oldChild Is DebugTree.SelectedNode) Then
                    NodeToSelect = newChild
                End If
                ' Queues a fetch only for object references that were expanded before and are not
                ' yet expanded in the new tree.
                If ((getRawComp(oldChild.DisplayName) = getRawComp(newChild.DisplayName)) AndAlso (oldChild.Expanded And Not newChild.Expanded) AndAlso (oldChild.DisplayName.Contains("=@"))) Then
                    AddDumpItemToStack(newChild, oldChild)
                End If
                i += 1
            End If
        End While

    End Sub

    ''' <summary>
    ''' Mid(line, 5) drops "{{~~". The name runs up to the last "&lt;" and the number sits between
    ''' the last "&lt;" and the last "&gt;".
    ''' </summary>
    Private Function GetDocumentLocation(ByVal line As String) As docPosition
        line = Mid(line, 5)
        Dim FileName As String = line
        FileName = Strings.Left(FileName, FileName.LastIndexOf("<", StringComparison.Ordinal))
        FileName = FileName.Replace("/", "\")
        Dim LineToJump As String = Mid(line, (line.LastIndexOf("<")) + 2)
        LineToJump = Strings.Left(LineToJump, LineToJump.LastIndexOf(">", StringComparison.Ordinal))

        Return New docPosition(FileName, CInt(LineToJump))
    End Function

    Private Sub JumpTo(ByVal Line As String)
        Dim docp As docPosition = GetDocumentLocation(Line)
        Dim targetDoc As BaseLanguage = DocCollection.GetFileLoaded(docp.Document)
        If (targetDoc Is Nothing) Then
            targetDoc = DocCollection.LoadAFile(docp.Document, True)
        End If
        If (targetDoc IsNot Nothing) Then
            If (Not targetDoc.EditorOpen) Then targetDoc.EditorOpen = True
            targetDoc.EditorControl.Open()
            targetDoc.TextSource.Position = (New System.Drawing.Point(targetDoc.TextSource.Position.X, docp.Line - 1))
        End If
    End Sub

    Private Sub StopApplicationEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButKillApp.Activate
        Connection.StopConnection()
    End Sub

    Private Sub ButStep_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButStep.Activate
        Connection.Reader.Process.StandardInput.WriteLine("s")
    End Sub

    Private Sub ButStepInto_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButStepInto.Activate
        Connection.Reader.Process.StandardInput.WriteLine("e")
    End Sub

    Private Sub ButStepOut_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButStepOut.Activate
        Connection.Reader.Process.StandardInput.WriteLine("l")
    End Sub

    Private Sub DebugTree_NodeAction(ByVal Sender As JungleSuperTree.SuperTreeNode, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DebugTree.NodeAction
        If (Sender.ClickLink = "") Then Return
        Dim Line As String = Sender.ClickLink
        ' Only block headers carry a "<" location. It is sent as a fake compiler-error line so the
        ' existing error-jump parsing opens the file, and any failure while refocusing the window
        ' is ignored.
        If Line.Contains("<") Then
            MonkeyLanguageDocument.JumpToCompilationError(Line & " : Error : Debug call stack")
            Try
                Dim ParentForm As Form = TryCast(TopLevelControl, Form)
                If (ParentForm IsNot Nothing) Then ParentForm.Activate()
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Expanding a node whose only child is the placeholder queues a fetch with no old node.
    ''' </summary>
    Private Sub SuperTreeViewer1_ExpandedModified(ByVal sender As JungleSuperTree.SuperTreeViewer, ByVal node As JungleSuperTree.SuperTreeNode) Handles DebugTree.NodeExpandedModified
        If node Is Nothing Then Return
        If node.Nodes Is Nothing Then Return
        If node.Nodes.Count = 0 Then Return
        If node.Nodes.Count = 1 Then
            If node.Nodes(0).DisplayName = LoadingObjectText Then
                If node.Expanded = True Then
                    AddDumpItemToStack(node, Nothing)
                    ' Sends a request only when the queue was empty. Otherwise a reply is in
                    ' flight, and CloseDebugBlock moves on to this item later.
                    If dumpStack.Count = 1 Then PerformDumpNextItem()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Used as a queue: items are added at the end and served from the front, one outstanding "@"
    ''' request at a time.
    ''' </summary>
    Private dumpStack As New LinkedList(Of DumpStackItem)

    Public Sub AddDumpItemToStack(ByVal node As SuperTreeNode, oldnode As SuperTreeNode)
        Dim newItem As New DumpStackItem
        newItem.node = node
        newItem.oldNode = oldnode
        ' Removes the placeholder so the reply's items become the node's only children.
        node.Nodes.Clear()
        dumpStack.AddLast(newItem)
    End Sub

    Public Class DumpStackItem
        Public Property node As SuperTreeNode
        Public Property oldNode As SuperTreeNode
    End Class

    Public Sub PerformDumpNextItem()
        Dim currentNode As SuperTreeNode = dumpStack.First.Value.node
        currentNode.Expanded = True
        Dim toDump = Mid(currentNode.DisplayName, InStr((currentNode.DisplayName), "=@") + 2)
        Status = MonkeyDebugStatus.PartialDump
        Connection.Reader.Process.StandardInput.WriteLine("@" & toDump)
    End Sub

    Private Sub DebugFrontEnd_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter, Me.GotFocus
        StartUp.Padre.DCConsole.BringConnectionToFront(Connection)
    End Sub

    ''' <summary>
    ''' Each interface method activates its toolbar button, so keyboard and programmatic commands
    ''' run the same handler as a click.
    ''' </summary>
    Public Sub KillApp() Implements LanguageDebugger.KillApp
        Me.ButKillApp.PerformActivate()
    End Sub

    Public Sub [Resume]() Implements LanguageDebugger.[Resume]
        Me.ButContinue.PerformActivate()
    End Sub

    Public Sub [Step]() Implements LanguageDebugger.[Step]
        Me.ButStep.PerformActivate()
    End Sub

    Public Sub StepInto() Implements LanguageDebugger.StepInto
        Me.ButStepInto.PerformActivate()
    End Sub

    Public Sub StepOut() Implements LanguageDebugger.StepOut
        Me.ButStepOut.PerformActivate()
    End Sub
End Class
End Namespace
