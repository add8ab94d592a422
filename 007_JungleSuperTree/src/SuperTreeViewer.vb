' Owner-drawn tree control that paints a hierarchy of SuperTreeNode objects row by row, with hover
' highlighting, a selected row, expand and collapse glyphs, optional node images, tooltips and its
' own pair of scrollbars. Every paint, hit test and position lookup creates a fresh
' MainNodeRenderer. That renderer walks the visible nodes from the root in display order, moving a
' Y cursor down from YOrigin by NodeHeight per row and adding an indent per nesting level.
' Scrolling only changes the shared YOrigin and XOrigin offsets: the vertical bar counts rows, the
' horizontal bar counts pixels. Keyboard navigation is deferred: Up and Down only set
' ActionToPerform, and the next render walk moves the selection when it reaches the selected node.
Imports System.Drawing
Imports System.Windows.Forms

Public Class SuperTreeViewer

    ''' <summary>
    ''' Extra indent per nesting level, in unscaled pixels; the renderer multiplies the accumulated
    ''' indent by the DPI factor before placing glyphs and text.
    ''' </summary>
    Private _IndentSize As Integer = 15
    ''' <summary>
    ''' Height of every row in pixels; it is also the unit that converts vertical scrollbar values
    ''' into YOrigin pixels.
    ''' </summary>
    Private _NodeHeight As Integer = 21
    ''' <summary>
    ''' Optional per-node images indexed by Node.ImageIndex; when Nothing, the renderer draws no
    ''' node images and text moves 16 scaled pixels further left.
    ''' </summary>
    Private _ImageList As ImageList
    Private _SelectedBackgroundColor As Color = SystemColors.ControlDark
    Private _SelectedForeColor As Color = SystemColors.HighlightText


    Public Property IndentSize() As Integer
        Get
            Return _IndentSize
        End Get
        Set(ByVal value As Integer)
            _IndentSize = value
        End Set
    End Property

    Public Property NodeHeight() As Integer
        Get
            ' A negative stored height falls back to the default 21 so row stepping and scroll
            ' math never run with a negative height.
            If _NodeHeight < 0 Then
                _NodeHeight = 21
            End If
            Return _NodeHeight
        End Get
        Set(ByVal value As Integer)
            ' The row height is raised to at least the font height (a Single converted to
            ' Integer), so text never overflows a row.
            If value < Me.Font.GetHeight Then
                value = Me.Font.GetHeight
            End If

            ' Assigning the current value is a no-op, so the font-change handler can reassign it
            ' cheaply.
            If value = _NodeHeight Then
                Exit Property
            End If

            _NodeHeight = value

        End Set
    End Property

    Public Property ImageList() As ImageList
        Get
            Return _ImageList
        End Get
        Set(ByVal value As ImageList)
            _ImageList = value
        End Set
    End Property

    Public Property SelectedBackgroundColor() As Color
        Get
            Return _SelectedBackgroundColor
        End Get
        Set(ByVal value As Color)
            _SelectedBackgroundColor = value
        End Set
    End Property

    Public Property SelectedForeColor() As Color
        Get
            Return _SelectedForeColor
        End Get
        Set(ByVal value As Color)
            _SelectedForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' Pixel offsets of the content's top-left corner, zero or negative while scrolled. They are
    ''' declared As Object, so the arithmetic done on them elsewhere is late-bound at run time.
    ''' </summary>
    Private YOrigin As Object = 0, XOrigin As Object = 0


    Private Sub SuperTreeViewer_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.FontChanged
        ' Reassigning the property runs the setter again, so the minimum height is re-checked
        ' against the new font.
        NodeHeight = NodeHeight
    End Sub

    Private Sub SuperTreeViewer_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.Up Then
            e.Handled = True
        ElseIf e.KeyCode = Keys.Down Then
            e.Handled = True
        End If
    End Sub

    Private Sub SuperTreeViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' NodeAction passes the node itself as sender and is raised for plain clicks and for Enter or
    ''' Space; for keys the MouseEventArgs is synthetic, with button None.
    ''' </summary>
    Public Event NodeAction(ByVal Sender As SuperTreeNode, ByVal e As MouseEventArgs)
    ''' <summary>
    ''' Raised after a node's Expanded flag is toggled; NodeExpandedToBeModified is raised just
    ''' before the toggle, so handlers can fill in children first.
    ''' </summary>
    Public Event NodeExpandedModified(ByVal sender As SuperTreeViewer, ByVal node As SuperTreeNode)
    Public Event NodeExpandedToBeModified(ByVal sender As SuperTreeViewer, ByVal node As SuperTreeNode)

    Private Sub SuperTreeViewer_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LocationChanged
        SuperTreeViewer_Resize()
    End Sub

    Private Sub SuperTreeViewer_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        ' Clearing the hover node also clears the tooltip, because the next render walk resets it
        ' when no node is hovered.
        NodeHoover = Nothing
        Invalidate()
    End Sub


    Private Sub SuperTreeViewer_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        Dim Node As SuperTreeNode = Nothing

        Dim NodeRenderer As New MainNodeRenderer(Me)
        ' The hit test repeats the render walk without drawing, so its row positions match what is
        ' on screen.
        Dim Hitting As HitTestResult = NodeRenderer.HitTest(e.X, e.Y)
        If Hitting IsNot Nothing Then
            Node = Hitting.Node
        End If

        If Node IsNot Nothing Then
            ' A click inside the expand glyph zone toggles expansion. The total content height
            ' changes, so both scrollbars are recalculated right away.
            If Hitting.ExpandButton = True Then
                RaiseEvent NodeExpandedToBeModified(Me, Node)
                Node.Expanded = Not Node.Expanded
                RaiseEvent NodeExpandedModified(Me, Node)
                RefreshVScroll()
                RefreshHScroll()
            End If

            SelectedNode = Node
            Invalidate()

            ' NodeAction is raised only for clicks outside the glyph zone, after the node has been
            ' selected and a repaint requested.
            If Hitting.ExpandButton = False Then RaiseEvent NodeAction(Node, e)
        End If

    End Sub

    Private Sub SuperTreeViewer_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick
        Dim Node As SuperTreeNode = Nothing
        Dim NodeRenderer As New MainNodeRenderer(Me)
        Dim Hitting As HitTestResult = NodeRenderer.HitTest(e.X, e.Y)
        If Hitting IsNot Nothing Then
            Node = Hitting.Node
        End If

        ' A double click anywhere on a row toggles it; a double click on empty space below the
        ' last row does nothing.
        If Node Is Nothing Then Exit Sub
        SelectedNode = Node

        RaiseEvent NodeExpandedToBeModified(Me, Node)
        Node.Expanded = Not Node.Expanded
        RaiseEvent NodeExpandedModified(Me, Node)

        RefreshVScroll()
        RefreshHScroll()

        Invalidate()

    End Sub

    Private Sub SuperTreeViewer_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        NodeHoover = Nothing
        Invalidate()
    End Sub

    Private NodeHoover As SuperTreeNode
    Private Sub SuperTreeViewer_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim Node As SuperTreeNode = Nothing
        Dim NodeRenderer As New MainNodeRenderer(Me)
        Dim Hitting As HitTestResult = NodeRenderer.HitTest(e.X, e.Y)
        If Hitting IsNot Nothing Then
            Node = Hitting.Node
        End If

        ' A repaint is requested only when the hovered row changes, not on every mouse move inside
        ' the same row.
        If NodeHoover IsNot Node Then
            NodeHoover = Node
            Invalidate()
        End If
    End Sub


    Private Sub SuperTreeViewer_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        If VScrollBar1.Enabled = False Then Exit Sub
        Try
            ' One standard wheel notch (Delta 120) scrolls three rows; for example, Value 10 with
            ' Delta 120 gives 7, and Delta -240 gives 16.
            Dim NewValue As Integer = VScrollBar1.Value - CDbl(e.Delta / 120 * 3)
            ' The highest value a user can reach on a WinForms scrollbar is Maximum - LargeChange
            ' + 1; e.g. with Maximum 50 and LargeChange 10, anything above 40 is clamped to 41.
            If NewValue > VScrollBar1.Maximum - VScrollBar1.LargeChange Then
                VScrollBar1.Value = VScrollBar1.Maximum - VScrollBar1.LargeChange + 1
            ElseIf NewValue < 0 Then
                VScrollBar1.Value = 0
            Else
                ' Setting Value raises ValueChanged, which converts the row count into YOrigin and
                ' repaints.
                VScrollBar1.Value = NewValue
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub SuperTreeViewer_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            e.Graphics.Transform.Reset()

            ' The whole control is cleared with BackColor first, because the renderer paints only
            ' rows, glyphs and text.
            Dim ClearBrush As New SolidBrush(BackColor)
            e.Graphics.FillRectangle(ClearBrush, 0, 0, Width, Height)
            ClearBrush.Dispose()

            Dim NodeRenderer As New MainNodeRenderer(Me) With {
                .graphics = e.Graphics
            }
            NodeRenderer.PerFormRendering()
            ' The scrollbars are recalculated only when the rendered content size changed, for
            ' example after expansion toggled from the keyboard, which does not refresh them
            ' itself.
            If NodeRenderer.LastRenderingSize.X <> RenderSize.X Or NodeRenderer.LastRenderingSize.Y <> RenderSize.Y Then
                RenderSize = NodeRenderer.LastRenderingSize
                RefreshHScroll()
                RefreshVScroll()
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Width and height in pixels of the content measured by the latest paint; RefreshVScroll and
    ''' RefreshHScroll size the scrollbars from it.
    ''' </summary>
    Dim RenderSize As Point

    ''' <summary>
    ''' Stateful walker over the tree: PosX, PosY, Indent and PreviousNode change as it goes, so
    ''' each operation uses a new instance started from the viewer's current origin.
    ''' </summary>
    Public Class MainNodeRenderer
        Private PosX As Integer
        Private PosY As Integer
        Private Indent As Integer
        Private DPIScaling As Single = 1
        Private Target As SuperTreeViewer
        ''' <summary>
        ''' When left Nothing, PerFormRendering still walks and measures positions but draws
        ''' nothing; GetNodeDrawPosition relies on this.
        ''' </summary>
        Friend graphics As Drawing.Graphics

        Public Sub New(ByVal Viewer As SuperTreeViewer)
            Target = Viewer

            If Target IsNot Nothing Then
                ' justerer skaleringen af siden i forhold til DPI i .NET i win7 og forventeligt Win8
                Try
                    Dim TargetGraphics As Graphics = Target.CreateGraphics
                    ' Layout constants are for 96 DPI; e.g. 144 DPI gives a factor of 1.5, so the
                    ' 11-pixel expand glyph becomes 16.5 pixels.
                    DPIScaling = TargetGraphics.DpiX / 96
                    TargetGraphics.Dispose()
                Catch ex As Exception

                End Try
            End If
        End Sub

        Private LatestMaximumWidth As Integer

        Public Sub PerFormRendering()

            Dim AdderHeight As Integer = IIf(Target.HScrollBar1.Visible, Target.HScrollBar1.Height, 0)

            Try
                If graphics IsNot Nothing Then

                    ' The empty message is drawn inside a 5-pixel margin, with the width and
                    ' height reduced by whichever scrollbars are visible.
                    If Target.GetMainNode.HasVisibleChildren = False Then

                        Dim TextBrush As New SolidBrush(Target.ForeColor)
                        Dim AdderWidth = 0
                        If Target.VScrollBar1.Visible Then AdderWidth = Target.VScrollBar1.Width

                        graphics.DrawString(Target.EmptyText, SystemFonts.MessageBoxFont, _
                                            TextBrush, New Rectangle(5, 5, Target.Width - 5 - AdderWidth, Target.Height - 5 - AdderHeight))
                        TextBrush.Dispose()
                    End If

                    '05-07-2014 forsøg på fix af skaleringen. som ikke ser korekt ud med brug af segoe UI Light ved 150%
                    DPIScaling = graphics.DpiX / 96

                End If

                ' The start values here must match HitTest's, otherwise clicks would land on the
                ' wrong rows.
                Indent = 5
                PosX = Target.XOrigin
                PosY = Target.YOrigin
                For Each Node In Target.GetMainNode.Nodes
                    DrawNode(Node)
                Next
                ' Without a hovered node the tooltip text is cleared; DrawNode sets it only for
                ' the hovered row.
                If Target.NodeHoover Is Nothing Then
                    Target.TreeTooltip.SetToolTip(Target, "")
                End If
            Catch ex As Exception

            End Try
            ' Any pending Up or Down action is dropped after one walk, so a move that found no
            ' target, such as Down on the last row, is not retried on later paints.
            If Target.ActionToPerform <> TreeActionToPerform.Nothing Then Target.ActionToPerform = TreeActionToPerform.Nothing

        End Sub

        Public Function LastRenderingSize() As Point
            ' The height is the total of all visible rows, including those scrolled out of view;
            ' e.g. 12 visible rows at 21 pixels give 252.
            Return New Point(LatestMaximumWidth, PosY - Target.YOrigin)
        End Function

        Public Sub DrawNode(ByVal Node As SuperTreeNode)

            Dim AdderWidth As Integer = IIf(Target.VScrollBar1.Visible, Target.VScrollBar1.Width, 0)
            Dim AdderHeight As Integer = IIf(Target.HScrollBar1.Visible, Target.HScrollBar1.Height, 0)

            Dim ShouldBeDrawn As Boolean = True
            If Node.Visible = False Then ShouldBeDrawn = False
            ' Rows entirely above the top or below the bottom edge (less the horizontal bar) are
            ' skipped for drawing, but the code after this block still runs, so positions, sizes
            ' and keyboard moves cover every row.
            If PosY + Target.NodeHeight < 0 Or PosY > Target.Height - AdderHeight Then ShouldBeDrawn = False
            If graphics Is Nothing Then ShouldBeDrawn = False

            If ShouldBeDrawn Then

                Dim TextSize As SizeF = graphics.MeasureString(Node.DisplayName, Target.Font)

                ' forecolor
                Dim TextBrush As SolidBrush = Nothing
                If Node Is Target.SelectedNode Then 'is selected
                    Dim BackgroundBrush As New SolidBrush(Target.SelectedBackgroundColor)
                    ' Only the selected row gets a filled background across the width minus the
                    ' vertical scrollbar; hovered rows change only the text color.
                    graphics.FillRectangle(BackgroundBrush, 0, PosY, Target.Width - AdderWidth - 2, Target.NodeHeight)
                    BackgroundBrush.Dispose()
                    TextBrush = New SolidBrush(Target.SelectedForeColor)
                ElseIf Node Is Target.NodeHoover Then 'is hooverd over
                    TextBrush = New SolidBrush(Target.HooverColor)
                Else 'not selected and not hoovered over
                    TextBrush = New SolidBrush(Target.ForeColor)
                End If

                If Node.BeginGroup Then

                    Dim leftx As Integer = PosX + (Indent + 16) * DPIScaling
                    ' A 40-pixel band below a group start fades vertically from faint black to
                    ' transparent, starting right of the glyph column.
                    Dim Rect As New Rectangle(leftx, PosY, Target.Width - AdderWidth - 2 - leftx, 40)

                    Dim LinearBrush As New System.Drawing.Drawing2D.LinearGradientBrush(Rect, Color.FromArgb(10, 0, 0, 0), Color.FromArgb(0, 255, 255, 255), 90)
                    graphics.FillRectangle(LinearBrush, Rect)
                    LinearBrush.Dispose()

                End If

                ' draw Expand Collapse Buttons
                If Node.HasVisibleChildren Then
                    Dim mode = graphics.InterpolationMode
                    Dim x = PosX + Indent * DPIScaling
                    graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                    Dim Img As Image
                    If Node.Expanded Then
                        ' ImageList1 must hold the collapsed glyph at index 0 and the expanded
                        ' glyph at index 1.
                        Img = Target.ImageList1.Images(1)
                    Else
                        Img = Target.ImageList1.Images(0)
                    End If
                    ' The glyph is vertically centred; e.g. NodeHeight 21 at factor 1 gives a top
                    ' of PosY + 10.5 - 5.5 = PosY + 5.
                    graphics.DrawImage(Img, x, CSng(PosY + Target.NodeHeight / 2 - 5.5 * DPIScaling), 11 * DPIScaling, 11 * DPIScaling)
                    graphics.InterpolationMode = mode
                End If

                ' draw node image
                If Target.ImageList IsNot Nothing Then
                    Dim x As Single = PosX + Indent * DPIScaling + 16 * DPIScaling
                    ' The node image goes one 16-pixel column right of the glyph, 12 pixels
                    ' square, centred 2 scaled pixels lower than a plain centre.
                    graphics.DrawImage(Target.ImageList.Images(Node.ImageIndex), x, CSng(PosY + Target.NodeHeight / 2 - 8 * DPIScaling + 2 * DPIScaling), 12 * DPIScaling, 12 * DPIScaling)
                End If

                '' Jeg skriver her ikke understøtter Trimming ved autotexsize

                ' set written position
                Dim FullLength As Integer = TextSize.Width
                ' FullLength is where the text ends, measured from PosX: text width plus indent
                ' plus the glyph column, plus the image column when present. E.g. indent 5, factor
                ' 1, no images, text 80 wide gives 101.
                FullLength = FullLength + Indent * DPIScaling  'DPIScaling skulle være et must!
                FullLength = FullLength + 16 * DPIScaling
                If Target.ImageList IsNot Nothing Then FullLength = FullLength + 16 * DPIScaling

                ' keep track of the maximum width needed for this render
                If LatestMaximumWidth < FullLength + 20 * DPIScaling Then LatestMaximumWidth = FullLength + 20 * DPIScaling

                ' init collors text
                Dim fo As Font = New Font(Target.Font, Node.FontStyle)
                ' Subtracting the text width again leaves the left edge of the text; in the
                ' example it is x 21 plus XOrigin, vertically centred in the row.
                Dim TextLocation As New PointF(FullLength - TextSize.Width + Target.XOrigin, PosY + Target.NodeHeight / 2 - TextSize.Height / 2)
                ' The text box stretches to the right edge less the vertical scrollbar, so long
                ' names are clipped there.
                Dim TextSizer As New SizeF(Target.Width - AdderWidth - TextLocation.X, Target.NodeHeight)
                Dim PaintRectangle As New RectangleF(TextLocation, TextSizer)

                ' draw text
                Dim sf As New StringFormat
                sf.Trimming = StringTrimming.EllipsisCharacter
                sf.FormatFlags = StringFormatFlags.FitBlackBox Or StringFormatFlags.DisplayFormatControl Or StringFormatFlags.NoWrap
                ' The text is drawn with the color of the brush chosen above, in the node's own
                ' FontStyle.
                TextRenderer.DrawText(Me.graphics, Node.DisplayName, fo, New Rectangle(PaintRectangle.Location.X, PaintRectangle.Location.Y, PaintRectangle.Size.Width, PaintRectangle.Size.Height), TextBrush.Color, TextFormatFlags.Default)
                sf.Dispose()

                ' destroy collorobjects 
                fo.Dispose()
                TextBrush.Dispose()


                If Node Is Target.NodeHoover Then
                    ' A hovered node's HintName wins as tooltip. Without one, the full name is
                    ' shown only when its unscrolled end passes the visible width.
                    If Node.HintName = "" Then
                        If FullLength > Target.Width - AdderWidth Then
                            Target.TreeTooltip.SetToolTip(Target, Node.DisplayName)
                        Else
                            Target.TreeTooltip.SetToolTip(Target, "")
                        End If
                    Else
                        Target.TreeTooltip.SetToolTip(Target, Node.HintName)
                    End If
                End If
            End If

            ' The Y position is recorded even for rows not drawn, so GetNodeDrawPosition can
            ' report rows that are off screen.
            If Node Is FindNode Then FoundAtPos = PosY

            ' perform selection
            Select Case Target.ActionToPerform
                Case TreeActionToPerform.SelectNext
                    ' In walk order the row after the selected one is the next visible row, so it
                    ' becomes selected. The action is cleared before EnsureVisible, whose own
                    ' render walk must not repeat the move.
                    If PreviousNode IsNot Nothing AndAlso PreviousNode Is Target.SelectedNode And Node.Visible = True Then
                        ' select next
                        Target.ActionToPerform = TreeActionToPerform.Nothing
                        Target.SelectedNode = Node
                        Target.EnsureVisible(Target.SelectedNode, False)
                    End If
                Case TreeActionToPerform.SelectPrevious
                    ' PreviousNode is still the row before this one, because it is updated only
                    ' after this check.
                    If Node Is Target.SelectedNode And PreviousNode IsNot Nothing Then
                        'select previous
                        Target.ActionToPerform = TreeActionToPerform.Nothing
                        Target.SelectedNode = PreviousNode
                        Target.EnsureVisible(Target.SelectedNode, False)
                    End If

                Case TreeActionToPerform.Nothing
            End Select

            ' increment y for next line
            If Node.Visible Then
                ' Only visible rows take vertical space; hidden nodes and their subtrees add
                ' nothing.
                PosY += Target.NodeHeight
            End If

            ' set previous node
            If Node.Visible Then
                PreviousNode = Node
            End If

            ' draw children
            If Node.Expanded And Node.Visible Then

                ' Children are walked only below expanded, visible nodes, one IndentSize deeper,
                ' and the indent is restored for the siblings that follow.
                Indent += Target.IndentSize
                For Each n In Node.Nodes
                    If n.Visible Then
                        DrawNode(n)
                    End If
                Next
                Indent -= Target.IndentSize
            End If

        End Sub


        ''' <summary>
        ''' Last visible row met in the current walk; the SelectPrevious and SelectNext checks use
        ''' it.
        ''' </summary>
        Private PreviousNode As SuperTreeNode

        ''' <summary>
        ''' Make a HitTest on all visible nodes in the SuperTreeViewer. And PosY contains Y offset for the found Node when this object is returned.
        ''' </summary>
        ''' <returns>
        ''' If no visible node matches the coordinates Nothing is returned.
        ''' Otherwise the node in question is returned.
        ''' </returns>
        Friend Function HitTest(ByVal PX As Integer, ByVal PY As Integer) As HitTestResult
            Indent = 5
            PosX = Target.XOrigin
            PosY = Target.YOrigin
            For Each Node In Target.GetMainNode.Nodes
                Dim Result As HitTestResult = HitTest(Node, PX, PY)
                If Result IsNot Nothing Then
                    Return Result
                End If
            Next
            Return Nothing
        End Function

        Private Function HitTest(ByVal Node As SuperTreeNode, ByVal PX As Integer, ByVal PY As Integer) As HitTestResult
            If Node.Visible = False Then Return Nothing
            ' The range is inclusive on both ends, so a Y exactly on a row boundary matches the
            ' upper row, which the walk reaches first.
            If PY >= PosY And PY <= PosY + Target.NodeHeight Then
                Dim ResultNode As New HitTestResult
                ResultNode.Node = Node
                ' XOrigin is removed so the glyph zone is tested in unscrolled coordinates; with
                ' indent 5 and factor 1 the zone is x 5 to 20.
                PX -= Target.XOrigin
                If PX >= Indent * DPIScaling And PX <= (Indent + 15) * DPIScaling Then
                    ResultNode.ExpandButton = True
                Else
                    ResultNode.ExpandButton = False
                End If
                Return ResultNode
            End If
            ' Rows that do not match advance the cursor exactly as DrawNode does, so the two walks
            ' stay aligned.
            PosY += Target.NodeHeight
            If Node.Expanded = True Then
                Indent += Target.IndentSize
                For Each N In Node.Nodes
                    If N.Visible Then
                        Dim Result As HitTestResult = HitTest(N, PX, PY)
                        If Result IsNot Nothing Then Return Result
                    End If
                Next
                Indent -= Target.IndentSize
            End If
            Return Nothing
        End Function


        Dim FindNode As SuperTreeNode
        Dim FoundAtPos As Integer
        Friend Function GetNodeDrawPosition(ByVal Node As SuperTreeNode) As Integer
            ' If the node is never reached, for example because it sits under a collapsed parent,
            ' the starting YOrigin is returned unchanged.
            FoundAtPos = Target.YOrigin
            FindNode = Node
            ' Called on a renderer without graphics, this walk only measures positions and draws
            ' nothing.
            PerFormRendering()
            Return FoundAtPos

        End Function
    End Class

    ''' <summary>
    ''' Text color of the row under the mouse when that row is not the selected one.
    ''' </summary>
    Public Property HooverColor As Color = SystemColors.HotTrack


    ''' <summary>
    ''' Setting this does not repaint; callers in this class invalidate themselves afterwards.
    ''' </summary>
    Public Property SelectedNode() As SuperTreeNode
    ''' <summary>
    ''' Pending keyboard move carried out by the next render walk, which always resets it to
    ''' Nothing.
    ''' </summary>
    Friend ActionToPerform As TreeActionToPerform

    Public Event DebugLog(ByVal Text As String)

    ''' <summary>
    ''' Hands the text to DebugLog subscribers; nothing is written if no handler is attached.
    ''' </summary>
    Public Sub WriteInConsole(ByVal Text As String)
        RaiseEvent DebugLog(Text)
    End Sub

    Public Sub EnsureVisible(ByVal Node As SuperTreeNode, ByVal DoSelect As Boolean)
        Dim NodeRenderer As New MainNodeRenderer(Me)

        Dim AdderHeight As Integer = IIf(HScrollBar1.Visible, HScrollBar1.Height, 0)
        If DoSelect Then SelectedNode = Node
        Dim NodeYPosition As Integer = NodeRenderer.GetNodeDrawPosition(Node)
        ' A row above the top is brought to the top edge by moving the origin down by the
        ' overshoot.
        If NodeYPosition < 0 Then
            YOrigin -= NodeYPosition
        ElseIf NodeYPosition > Me.Height - Me.Height / 20 - AdderHeight Then
            ' A row near the bottom (within the last twentieth) is scrolled to 4/5 of the height.
            ' E.g. Height 200, row at 250, YOrigin 0 gives YOrigin -90, placing the row at 160.
            YOrigin = YOrigin - NodeYPosition + Me.Height - (Me.Height / 5)
            RefreshVScroll()
        End If

        ' The scrollbar is synced in whole rows: in the example 90 / 21 becomes 4. Its
        ' ValueChanged handler then snaps YOrigin to -84, a row boundary.
        Dim Difference As Integer = -YOrigin / _NodeHeight
        If Difference > VScrollBar1.Maximum Then
            VScrollBar1.Value = VScrollBar1.Maximum
        ElseIf Difference < 0 Then
            VScrollBar1.Value = 0
        Else
            Try
                VScrollBar1.Value = -YOrigin / _NodeHeight
            Catch ex As Exception
                ' If the computed value is outside the bar's range, the bar is moved to its
                ' maximum instead.
                VScrollBar1.Value = VScrollBar1.Maximum
            End Try

        End If

        Invalidate()

    End Sub

    Public Sub RefreshVScroll()
        Dim Calculated As Integer = RenderSize.Y
        Dim AdderHeight As Integer = IIf(HScrollBar1.Visible, HScrollBar1.Height, 0)
        If Calculated > Me.Height - AdderHeight Then

            ' Maximum is counted in rows; e.g. 630 pixels of content at 21 pixels per row gives
            ' 30.
            Dim MaximumBefore As Double = RenderSize.Y / _NodeHeight
            If Math.Abs(VScrollBar1.Maximum - MaximumBefore) > 0.1 Then
                VScrollBar1.Maximum = MaximumBefore

            End If
            ' One page is the number of whole rows visible above the horizontal bar, never less
            ' than 1; e.g. 210 pixels / 21 = 10.
            Dim NewLargeChange As Integer = Math.Round((Me.Height - AdderHeight) / _NodeHeight)
            If NewLargeChange < 1 Then NewLargeChange = 1
            If VScrollBar1.LargeChange <> NewLargeChange Then
                VScrollBar1.LargeChange = NewLargeChange
            End If

            If _NodeHeight >= 0 Then
                If VScrollBar1.SmallChange <> 1 Then
                    VScrollBar1.SmallChange = 1
                End If
            ElseIf HScrollBar1.SmallChange <> 0 Then
                VScrollBar1.SmallChange = 0
            End If

            VScrollBar1.Enabled = True
        Else

            If VScrollBar1.Maximum <> 0 Then VScrollBar1.Maximum = 0
            ' When everything fits, the view is reset to the top and the bar disabled, so stale
            ' scrolling cannot hide rows.
            YOrigin = 0
            VScrollBar1.Enabled = False
        End If

    End Sub

    Public Sub RefreshHScroll()
        Dim Calculated As Integer = RenderSize.X
        If Calculated > Me.Width - VScrollBar1.Width Then

            HScrollBar1.Enabled = True
            ' The horizontal bar counts pixels: e.g. content 400 wide, control 300 wide, vertical
            ' bar 17 wide gives a Maximum of 122.
            Dim NewValue As Integer = Calculated - Me.Width + VScrollBar1.Width + 5
            If NewValue <> HScrollBar1.Maximum Then HScrollBar1.Maximum = NewValue
        Else
            HScrollBar1.Enabled = False
            If HScrollBar1.Maximum <> 0 Then HScrollBar1.Maximum = 0
            ' With no horizontal overflow the content is drawn unshifted again.
            XOrigin = 0
        End If

    End Sub


    ''' <summary>
    ''' Repaint request for callers that changed nodes; the next paint remeasures the content and
    ''' fixes the scrollbars if its size changed.
    ''' </summary>
    Public Sub ShowChanges()
        Invalidate()
    End Sub

    ''' <summary>
    ''' The vertical bar is docked right and the horizontal bar at the bottom, each shortened by the
    ''' other's thickness so they do not overlap in the corner.
    ''' </summary>
    Private Sub SuperTreeViewer_Resize() Handles Me.ClientSizeChanged, Me.Resize, Me.DockChanged, Me.Layout

        VScrollBar1.Top = 0
        VScrollBar1.Left = Me.Width - VScrollBar1.Width
        VScrollBar1.Height = Me.Height - HScrollBar1.Height
        HScrollBar1.Top = Me.Height - HScrollBar1.Height
        HScrollBar1.Width = Me.Width - VScrollBar1.Width
        Invalidate()

        RefreshVScroll()
        RefreshHScroll()


    End Sub

    Private _MainNode As New SuperTreeNode

    Public Sub SetMainNode(ByVal MainNode As SuperTreeNode)
        ' The root is never drawn, only its descendants. Nothing is accepted because GetMainNode
        ' replaces it with an empty node, and no repaint is requested here.
        _MainNode = MainNode
    End Sub

    Public Function GetMainNode() As SuperTreeNode
        If _MainNode Is Nothing Then _MainNode = New SuperTreeNode
        Return _MainNode
    End Function

    Private _EmptyText = "This tree control has no data."
    Public Property EmptyText() As String
        Get
            Return _EmptyText
        End Get
        Set(ByVal value As String)
            _EmptyText = value
            ' A repaint is needed only while visible, since the text is drawn only when the root
            ' has no visible children.
            If Visible Then Invalidate()
        End Set
    End Property

   
    Public Sub New()


        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Key events reaching the scrollbars are marked handled so the bars do not scroll on their
    ''' own.
    ''' </summary>
    Private Sub VScrollBar1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles VScrollBar1.KeyUp, HScrollBar1.KeyUp
        SuperTreeViewer_KeyPress(sender, e)
        e.Handled = True
    End Sub

    Private Sub VScrollBar1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles VScrollBar1.KeyDown, HScrollBar1.KeyDown
        e.Handled = True
    End Sub

    Private Sub VScrollBar1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles VScrollBar1.KeyPress
        e.Handled = True
    End Sub

    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        ReflectVerticalScrollChanges()
    End Sub


    Public Sub ReflectVerticalScrollChanges()
        ' Converts the row index into a pixel offset, e.g. Value 4 at height 21 gives YOrigin -84.
        YOrigin = -VScrollBar1.Value * NodeHeight

        Invalidate()

    End Sub

    Public Sub ResetVerticalScroll()

        RefreshVScroll()
        ' RefreshVScroll runs first so the bar's range is current before Value is reset to the
        ' top.
        VScrollBar1.Value = 0
        ReflectVerticalScrollChanges()

    End Sub

    Private Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScrollBar1.ValueChanged
        XOrigin = -HScrollBar1.Value

        Invalidate()
    End Sub

    ''' <summary>
    ''' ProcessCmdKey runs before child controls, so Up and Down are claimed here even while a
    ''' scrollbar has focus; returning True stops further processing.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim ReturnValue As Boolean = False


        Select Case keyData

            Case Keys.Up
                ' Nothing moves yet: the repaint's render walk finds the neighbouring row and
                ' selects it.
                ActionToPerform = TreeActionToPerform.SelectPrevious
                Invalidate()
                ReturnValue = True 'ikke send videre til program
            Case Keys.Down
                ActionToPerform = TreeActionToPerform.SelectNext
                Invalidate()
                ReturnValue = True 'ikke send videre til program
            ' Enter and Space toggle the selected node and raise NodeAction. The expansion events
            ' are raised only when the node has visible children, and ReturnValue stays False so
            ' the key continues to normal handling.
            Case Keys.Enter, Keys.Space
                If SelectedNode IsNot Nothing Then
                    If SelectedNode.HasVisibleChildren Then
                        RaiseEvent NodeExpandedToBeModified(Me, SelectedNode)
                    End If
                    RaiseEvent NodeAction(SelectedNode, New MouseEventArgs(MouseButtons.None, 1, 0, 0, 0))
                    SelectedNode.Expanded = Not SelectedNode.Expanded
                    If SelectedNode.HasVisibleChildren Then
                        RaiseEvent NodeExpandedModified(Me, SelectedNode)
                    End If
                    Invalidate()
                End If
        End Select
        Return ReturnValue
    End Function

    Public Enum TreeActionToPerform
        ''' <summary>
        ''' Brackets are needed because Nothing is a Visual Basic keyword.
        ''' </summary>
        [Nothing]
        SelectNext
        SelectPrevious
    End Enum

End Class
