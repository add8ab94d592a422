Imports System.Drawing.Drawing2D
''' <summary>
''' A Windows Forms control that shows an image over a checkerboard, lets the user zoom with the
''' wheel, pan with Space plus left drag, and drag out a rectangular selection, and reports the
''' colour under the pointer. Every screen-to-image mapping passes through GetZeroLocation, which
''' centres the scaled image and then shifts it by Offset; ScreenToImage, ImageToScreen and the
''' selection-size helpers all build on it. Paint draws the image, then the darkened selection, the
''' rulers and the Ctrl crosshair, in that order. Key and mouse handlers share the SpacePressed,
''' ControlDown, HasSelection and selection-anchor fields.
''' </summary>
Public Class ImagePreview
    Inherits UserControl

    Dim _dr As Boolean = True

    Public Property DrawRullers() As Boolean
        Get
            Return _dr
        End Get
        Set(ByVal value As Boolean)
            If _dr <> value Then
                _dr = value
                Invalidate()
            End If
        End Set
    End Property

    Public Event SelectionSizeChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event SelectionPosChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event NotifyPointedColor(ByVal sender As Object, ByVal e As EventArgs, ByVal color As Color)
    Public Event ZoomValueChanged(ByVal sender As Object, ByVal e As EventArgs)

    Dim _Filename As String
    Public Property Filename() As String
        Get
            Return _Filename
        End Get
        Set(ByVal value As String)
            _Filename = value
        End Set
    End Property

    Dim _Image As Image
    Dim _ImageBitmap As Bitmap
    Public Property Image() As Image
        Get
            Return _Image
        End Get
        Set(ByVal value As Image)
            ' The repaint is only queued here, so assigning the image afterwards still means the
            ' next paint sees the new image.
            Me.Invalidate()
            _Image = value
            If _Image IsNot Nothing Then
                If _ImageBitmap IsNot Nothing Then
                    Try
                        _ImageBitmap.Dispose()
                    Catch
                    End Try
                End If
                ' A separate Bitmap copy is kept because GetPixel is read from it, for pointer
                ' sampling and for the public GetPixel, while the original Image is what gets
                ' drawn.
                _ImageBitmap = New Bitmap(_Image)
            Else
                If _ImageBitmap IsNot Nothing Then _ImageBitmap.Dispose()
                _ImageBitmap = Nothing
            End If
        End Set
    End Property

    Dim _Zoom As PointF = New PointF(1, 1)
    Public Property Zoom() As PointF
        Get
            Return _Zoom
        End Get
        Set(ByVal value As PointF)
            ' Changes below 0.01 on both axes are ignored, so nothing is repainted and no events
            ' are raised for them.
            If Math.Abs(_Zoom.X - value.X) > 0.01 Or Math.Abs(_Zoom.Y - value.Y) > 0.01 Then
                Me.Invalidate()
                _Zoom = value
                RaiseEvent ZoomValueChanged(Me, New System.EventArgs)
                ' SelectionSizeChanged is raised as well, because the selection's size in image
                ' pixels depends on the zoom even when its size on screen stays the same.
                RaiseEvent SelectionSizeChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Dim _offset As Point

    Public Property Offset() As Point
        Get
            Return _offset
        End Get
        Set(ByVal value As Point)
            _offset = value
            Me.Invalidate()
        End Set
    End Property

    Dim SelectionPos As Point
    Public Property SelectionPosition() As Point
        Get
            Return SelectionPos
        End Get
        Set(ByVal value As Point)
            ' SelectionPosChanged is raised only when a coordinate actually changes.
            If value.X <> SelectionPos.X Or value.Y <> SelectionPos.Y Then
                SelectionPos = value
                RaiseEvent SelectionPosChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Private Sub ImagePreview_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Holding Space switches left drags from selecting to panning; see MouseMove.
        If e.KeyCode = Keys.Space Then
            SpacePressed = True
            Me.Cursor = Cursors.SizeAll
        End If
        ' While Ctrl is held, Paint draws a crosshair at the last pointer position.
        If e.Control Then
            ControlDown = True
            Invalidate()
        End If
    End Sub

    Dim SpacePressed As Boolean = False
    Dim ControlDown As Boolean = False
    Private Sub ImagePreview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.Space Then
            Me.Cursor = Cursors.Arrow
            SpacePressed = False
        End If
        ' The crosshair is cleared, and a repaint is requested, only on the first key release that
        ' arrives without the Control modifier.
        If Not e.Control Then
            If ControlDown Then
                ControlDown = False
                Invalidate()
            End If
        End If
    End Sub

    Dim OldOffset As Point
    Dim Selection As Size
    Dim HasSelection As Boolean = False

    Private Sub ImagePreview_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' Every mouse button sets the drag anchor and the starting offset and resets the selection
        ' size, but only the left button turns the selection on.
        SelectionPosition = e.Location
        OldOffset = Offset
        Selection = New Size(0, 0)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            HasSelection = True
        End If
    End Sub

    Public Property SelectionSize() As Size
        Get
            Return Selection
        End Get
        Set(ByVal value As Size)
            Selection = value
        End Set
    End Property

    Public ReadOnly Property SelectionImageSize() As Size
        Get
            ' The selection's screen size is added to the image origin and converted back, which
            ' turns it into image pixels; at zoom 2 a 30-pixel drag gives 15, and a -31 drag gives
            ' Floor(-15.5) = -16.
            Dim P As Point = GetZeroLocation()
            P = ScreenToImage(New Point(P.X + Selection.Width, P.Y + Selection.Height))
            Return New Size(P.X, P.Y)
        End Get
    End Property

    Dim currentPos As Point
    Private Sub ImagePreview_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' Panning sets Offset to the offset at press time plus the distance moved since the press,
        ' so the image follows the pointer with no accumulated drift.
        If e.Button = Windows.Forms.MouseButtons.Left And SpacePressed Then
            Offset = New Point(OldOffset.X + e.X - SelectionPosition.X, OldOffset.Y + e.Y - SelectionPosition.Y)
            Me.Invalidate()
            Me.Cursor = Cursors.SizeAll
        Else
            If e.Button = Windows.Forms.MouseButtons.Left Then
                ' The size is measured from the anchor and may be negative when the drag goes left
                ' or up; DrawSelection and DrawRulers handle both signs.
                Dim newsel As Size = New Size(e.X - SelectionPosition.X, e.Y - SelectionPosition.Y)
                If newsel.Width <> Selection.Width Or newsel.Height <> Selection.Height Then
                    Selection = newsel
                    Me.Invalidate()
                    RaiseEvent SelectionSizeChanged(Me, New System.EventArgs)
                End If
            End If
        End If
        ' The colour is sampled on every move, whatever the button, but only for points inside the
        ' image; the Floor in ScreenToImage makes points left of or above the image negative, so
        ' the range check skips them.
        Dim P As Point = ScreenToImage(e.Location)
        If _Image IsNot Nothing Then
            Try
                If P.X >= 0 And P.X < _Image.Width And P.Y >= 0 And P.Y < _Image.Height Then
                    Dim C As Color = _ImageBitmap.GetPixel(P.X, P.Y)
                    RaiseEvent NotifyPointedColor(Me, New System.EventArgs, C)
                End If
            Catch
            End Try
        End If
        currentPos = e.Location
    End Sub

    Public Function GetSelectedSize() As Size
        ' Works the same way as SelectionImageSize; see the example there.
        Dim P As Point = GetZeroLocation()
        Return New Size(ScreenToImage(New Point(P.X + Selection.Width, P.Y + Selection.Height)))
    End Function

    Dim _AdditionalText As String
    Public Property AdditionalText() As String
        Get
            Return _AdditionalText
        End Get
        Set(ByVal value As String)
            _AdditionalText = value
        End Set
    End Property

    Private Sub ImagePreview_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Me.Cursor = Cursors.Arrow
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If HasSelection Then
                ' A left click released at the anchor without moving clears the selection.
                If e.Location.X = SelectionPosition.X And e.Location.Y = SelectionPosition.Y Then
                    HasSelection = False
                    Invalidate()
                End If
            End If
        End If
    End Sub

    Private Sub ImagePreview_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        If Me.DesignMode Then Exit Sub
        ' Nearest-neighbour interpolation keeps each image pixel a sharp square when zoomed in.
        e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor

        ' The checkerboard under the image is tiled over the area being repainted, so transparent
        ' parts of the image show it.
        Dim BR As New TextureBrush(TransparentImage(), WrapMode.Tile)
        e.Graphics.FillRectangle(BR, e.ClipRectangle)
        BR.Dispose()

        If _Image IsNot Nothing Then
            ' Any exception raised while drawing the image or its overlays is swallowed, so the
            ' checkerboard and the AdditionalText are still painted.
            Try


                Dim p As Point = GetZeroLocation()

                e.Graphics.DrawImage(_Image, p.X, p.Y, _Image.Width * Zoom.X, _Image.Height * Zoom.Y)

                DrawSelection(e.Graphics)

                If DrawRullers Then
                    DrawRulers(e.Graphics, p)
                End If

                If ControlDown Then
                    DrawCross(e.Graphics, p)
                End If

            Catch
            End Try
        End If
        e.Graphics.InterpolationMode = InterpolationMode.Default
        ' AdditionalText is drawn even when no image is loaded, at a fixed spot near the top-left
        ' corner.
        If AdditionalText <> "" Then
            e.Graphics.DrawString(AdditionalText, Font, SystemBrushes.ControlText, New PointF(5, 5))
        End If
    End Sub

    Private Sub DrawCross(ByVal g As Graphics, ByVal Pos As Point)
        ' Each line is drawn twice, light and then dark offset by one pixel, so the crosshair
        ' stays visible on both light and dark pixels.
        g.DrawLine(Pens.AliceBlue, 0, currentPos.Y, Width, currentPos.Y)
        g.DrawLine(Pens.AliceBlue, currentPos.X, 0, currentPos.X, Height)
        g.DrawLine(Pens.DimGray, 0, currentPos.Y + 1, Width, currentPos.Y + 1)
        g.DrawLine(Pens.DimGray, currentPos.X + 1, 0, currentPos.X + 1, Height)
    End Sub

    Private Sub DrawSelection(ByVal g As Graphics)
        Dim S As Point = SelectionPosition
        Dim Size As Size = Selection
        ' A selection is drawn only when it has non-zero width and height and is still active.
        If Size.Width <> 0 And Size.Height <> 0 And HasSelection Then
            ' The array holds five points with the last equal to the first, so DrawLines closes
            ' the outline.
            Dim Points(4) As Point
            Points(0) = New Point(S.X, S.Y)
            Points(1) = New Point(S.X + Size.Width, S.Y)
            Points(2) = New Point(S.X + Size.Width, S.Y + Size.Height)
            Points(3) = New Point(S.X, S.Y + Size.Height)
            Points(4) = Points(0)
            Dim PunchBrush As New SolidBrush(Color.FromArgb(180, 0, 0, 0))
            ' The strips to the left and right of the selection are darkened over the full height;
            ' with a negative width the selection's left edge is the anchor plus the width.
            If Size.Width > 0 Then
                g.FillRectangle(PunchBrush, 0, 0, S.X, Me.Height)
                g.FillRectangle(PunchBrush, S.X + Size.Width, 0, Me.Width, Me.Height)
            Else
                g.FillRectangle(PunchBrush, 0, 0, S.X + Size.Width, Me.Height)
                g.FillRectangle(PunchBrush, S.X, 0, Me.Width, Me.Height)
            End If

            ' The top and bottom strips are clipped to the selection's horizontal span so they do
            ' not overlap the side strips, which would darken those areas twice.
            Dim MinX As Integer, MaxX As Integer
            MinX = S.X
            MaxX = S.X + Size.Width
            If MaxX < MinX Then
                Dim T As Integer = MaxX
                MaxX = MinX
                MinX = T
            End If
            If Size.Height > 0 Then
                g.FillRectangle(PunchBrush, MinX, 0, MaxX - MinX, S.Y)
                g.FillRectangle(PunchBrush, MinX, S.Y + Size.Height, MaxX - MinX, Me.Height)
            Else
                g.FillRectangle(PunchBrush, MinX, 0, MaxX - MinX, S.Y + Size.Height)
                g.FillRectangle(PunchBrush, MinX, S.Y, MaxX - MinX, Me.Height)
            End If

            PunchBrush.Dispose()

            g.DrawLines(Pens.White, Points)
        End If
    End Sub

    Private Sub DrawRulers(ByVal g As Graphics, ByVal Zero As Point)
        Dim i As Integer = 0
        g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
        'Vertical
        For j As Integer = Zero.X To Me.Width Step 5 * Zoom.X
            If i Mod 10 = 0 Then
                g.DrawLine(Pens.AliceBlue, j, 0, j, 10)
                g.DrawLine(Pens.DimGray, j + 1, 0, j + 1, 10)
                g.DrawString((i * 5).ToString, Me.Font, Brushes.DimGray, j, 6)
                g.DrawString((i * 5).ToString, Me.Font, Brushes.White, j, 5)
            Else
                g.DrawLine(Pens.AliceBlue, j, 0, j, 3)
                g.DrawLine(Pens.DimGray, j + 1, 0, j + 1, 3)
            End If
            i += 1
        Next

        i = 0
        ' Ticks also run leftward from the image origin when it lies inside the control, but no
        ' labels are drawn on that side.
        For j As Integer = Zero.X To 0 Step -5 * Zoom.X
            If i Mod 10 = 0 Then
                g.DrawLine(Pens.AliceBlue, j, 0, j, 10)
                g.DrawLine(Pens.DimGray, j + 1, 0, j + 1, 10)
            Else
                g.DrawLine(Pens.AliceBlue, j, 0, j, 3)
                g.DrawLine(Pens.DimGray, j + 1, 0, j + 1, 3)
            End If
            i += 1
        Next

        'Horizontal
        i = 0
        ' The vertical ruler uses the same scheme as the horizontal one, measured down from the
        ' image's top edge.
        For j As Integer = Zero.Y To Me.Height Step 5 * Zoom.Y
            If i Mod 10 = 0 Then
                g.DrawLine(Pens.AliceBlue, 0, j, 10, j)
                g.DrawLine(Pens.DimGray, 0, j + 1, 10, j + 1)
                g.DrawString((i * 5).ToString, Me.Font, Brushes.DimGray, 6, j)
                g.DrawString((i * 5).ToString, Me.Font, Brushes.White, 5, j)
            Else
                g.DrawLine(Pens.AliceBlue, 0, j, 3, j)
                g.DrawLine(Pens.DimGray, 0, j + 1, 3, j + 1)
            End If
            i += 1
        Next

        i = 0
        For j As Integer = Zero.Y To 0 Step -5 * Zoom.Y
            If i Mod 10 = 0 Then
                g.DrawLine(Pens.AliceBlue, 0, j, 10, j)
            Else
                g.DrawLine(Pens.AliceBlue, 0, j, 3, j)
            End If
            i += 1
        Next

        ' The selection's extent is marked in red on both rulers, and its size in image pixels
        ' from GetSelectedSize is shown beside it; with a negative drag the mark starts at the far
        ' corner.
        If HasSelection Then
            Dim SelectionSize As Size = GetSelectedSize()
            If Selection.Width > 0 Then
                g.FillRectangle(Brushes.Red, SelectionPosition.X, 0, Selection.Width, 3)
                g.DrawString("Width:" & SelectionSize.Width, Me.Font, Brushes.White, SelectionPosition.X, 5 + Me.Font.Height)
            ElseIf Selection.Width < 0 Then
                g.FillRectangle(Brushes.Red, SelectionPosition.X + Selection.Width, 0, Math.Abs(Selection.Width), 3)
                g.DrawString("Width:" & SelectionSize.Width, Me.Font, Brushes.White, SelectionPosition.X + Selection.Width, 5 + Me.Font.Height)
            End If
            If Selection.Height > 0 Then
                g.FillRectangle(Brushes.Red, 0, SelectionPosition.Y, 3, Selection.Height)
                g.DrawString("Height:" & SelectionSize.Height, Me.Font, Brushes.White, 10, SelectionPosition.Y)
            ElseIf Selection.Height < 0 Then
                g.FillRectangle(Brushes.Red, 0, SelectionPosition.Y + Selection.Height, 3, Math.Abs(Selection.Height))
                g.DrawString("Height:" & SelectionSize.Height, Me.Font, Brushes.White, 10, SelectionPosition.Y + Selection.Height)
            End If
        End If
    End Sub

    Private Function GetZeroLocation() As Point
        Try
            If _Image Is Nothing Then
                Return New Point(0, 0)
            Else
                ' The scaled image is centred in the control and then shifted by Offset; for
                ' example, a control 400 wide, an image 100 wide and zoom 2 give 200 - 100 +
                ' Offset.X = 100 + Offset.X.
                Dim X As Integer = Me.Width / 2 - (_Image.Width * Zoom.X) / 2 + Offset.X
                Dim Y As Integer = Me.Height / 2 - (_Image.Height * Zoom.Y) / 2 + Offset.Y
                Return New Point(X, Y)
            End If
        Catch EX As Exception
            Return New Point(0, 0)
        End Try
    End Function

    Public Function ScreenToImage(ByVal Pos As Point) As Point
        Dim C As Point = GetZeroLocation()
        ' Floor keeps screen points left of or above the origin negative; with origin 100 and zoom
        ' 2, x = 105 maps to 2 and x = 99 maps to -1 rather than 0.
        Dim PX As Integer = Math.Floor((Pos.X - C.X) / Zoom.X)
        Dim PY As Integer = Math.Floor((Pos.Y - C.Y) / Zoom.Y)
        Return New Point(PX, PY)
    End Function

    Public Function ImageToScreen(ByVal Pos As Point) As Point
        Dim C As Point = GetZeroLocation()
        ' The inverse of ScreenToImage; it gives the screen position of an image pixel's top-left
        ' corner.
        Dim PX As Integer = Zoom.X * Pos.X + C.X
        Dim PY As Integer = Zoom.Y * Pos.Y + C.Y
        Return New Point(PX, PY)
    End Function

    Public Function GetPixel(ByVal Pos As Point) As Color
        ' Points outside the image, or any point when no image is loaded, return Color.Transparent
        ' instead of raising an exception.
        If _Image Is Nothing OrElse Pos.X < 0 Or Pos.Y < 0 Then
            Return Color.Transparent
        ElseIf Pos.X >= _Image.Width Or Pos.Y >= _Image.Height Then
            Return Color.Transparent
        Else
            Return _ImageBitmap.GetPixel(Pos.X, Pos.Y)
        End If
    End Function

    Public Sub Center()
        ' A zero offset puts the image back at the centre of the control, as computed by
        ' GetZeroLocation.
        Offset = New Point(0, 0)
    End Sub

    Public Sub ResetZoom()
        ' The Point is widened to PointF, so this sets the zoom to 1:1 and raises the zoom events
        ' only if the zoom was not already 1.
        Zoom = New Point(1, 1)
    End Sub

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        Me.AutoScaleMode = Windows.Forms.AutoScaleMode.None
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DoubleBuffered = True
        ' Full double buffering and user painting avoid flicker, since Paint redraws the whole
        ' control on every invalidation.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint, True)
        UpdateStyles()
    End Sub

    Private Sub ImagePreview_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' A resize moves the centring origin, so everything is redrawn.
        Invalidate()
    End Sub

    Shared TransparentBackground As Bitmap
    ''' <summary>
    ''' The 32x32 checkerboard with 16-pixel squares is built once, on first use, and then shared by
    ''' all instances.
    ''' </summary>
    Public Shared Function TransparentImage() As Image
        If TransparentBackground Is Nothing Then
            TransparentBackground = New Bitmap(32, 32)
            Dim G As Graphics = Graphics.FromImage(TransparentBackground)
            G.Clear(Color.DimGray)
            G.FillRectangle(Brushes.Gray, 0, 0, 16, 16)
            G.FillRectangle(Brushes.Gray, 16, 16, 16, 16)
            G.Dispose()
        End If
        Return TransparentBackground
    End Function

    Private Sub ImagePreview_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub ImagePreview_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        ' One wheel notch (delta 120) changes the zoom by 1; the result is clamped to at least 1,
        ' and New Point rounds it to a whole number, so wheel zoom only takes integer steps such
        ' as 1, 2 and 3.
        Dim Z As Double = Zoom.X + e.Delta / 120
        If Z < 1 Then Z = 1
        Zoom = New Point(Z, Z)
    End Sub

    Public Sub LoadFile(ByVal path As String)
        Filename = path
        ' The decoded image is copied into a new Bitmap before the stream is closed, so the
        ' control keeps no dependency on the file stream.
        Using F As New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read)
            Using Img As Image = Image.FromStream(F)
                Image = New Bitmap(Img)
            End Using
        End Using
    End Sub

    Private Sub ImagePreview_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        ' Both modifier flags are reset because no KeyUp reaches the control while it is
        ' unfocused, and otherwise a key released elsewhere would leave panning or the crosshair
        ' on.
        SpacePressed = False
        ControlDown = False
    End Sub
End Class
