' Shows an image in the ImagePreview1 control and mirrors that control's events into labels: the
' pointer position in image coordinates, the colour the preview reports, the selection size and
' position, and the zoom level. Colour picking has two steps. Button1 arms waitingPick, and the
' next click on the preview copies the live "Cur" readouts into the "Pic" fields and disarms it.
' The trackbar and the preview's zoom event keep each other in step.
Imports MediaPreview
Public Class GraphicPreview

    Public Sub New(ByVal Image As System.Drawing.Image, ByVal filename As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ImagePreview1.Image = Image
        ' For a 640x480 image this shows "(640, 480)".
        PicSize.Text = "(" & Image.Width & ", " & Image.Height & ")"
        LblFileName.Text = filename

    End Sub


    Private Sub TrackBar1_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll
        ' One trackbar value drives both axes, so the zoom stays uniform.
        ImagePreview1.Zoom = New Point(TrackBar1.Value, TrackBar1.Value)
    End Sub

    Public Property FileName() As String
        Get
            Return LblFileName.Text
        End Get
        Set(ByVal value As String)
            LblFileName.Text = value
        End Set
    End Property

    Public ReadOnly Property ImageSize() As System.Drawing.Size
        Get
            Return ImagePreview1.Image.Size
        End Get
    End Property

    Private Sub ImagePreview1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ImagePreview1.MouseClick
        ' Ordinary clicks do nothing. An armed click copies the last values written by
        ' NotifyPointedColor rather than sampling at e.Location.
        If waitingPick Then
            waitingPick = False
            PicColorSample.BackColor = CurColorSample.BackColor
            PicARGB.Text = CurARGB.Text
            PicAlpha.Text = CurAlpha.Text
            PicHTML.Text = CurHTML.Text
            PicRGB.Text = CurRGB.Text
        End If
    End Sub

    Private Sub ImagePreview1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ImagePreview1.MouseMove
        ' Mouse coordinates are relative to the control, so the preview converts them to image
        ' pixels, which accounts for pan and zoom.
        Dim pt As Point = ImagePreview1.ScreenToImage(e.Location)
        TxtPos.Text = "(" & pt.X & ", " & pt.Y & ")"
    End Sub

    Private Sub ImagePreview1_NotifyPointedColor(ByVal sender As Object, ByVal e As System.EventArgs, ByVal color As System.Drawing.Color) Handles ImagePreview1.NotifyPointedColor
        CurColorSample.BackColor = color
        CurAlpha.Text = color.A & ""
        CurRGB.Text = color.R & ", " & color.G & ", " & color.B
        ' Hex of the ARGB integer keeps its right six digits to drop the alpha byte, so &HFF336699
        ' becomes "336699".
        CurHTML.Text = Microsoft.VisualBasic.Strings.Right(Hex(color.ToArgb()) & "", 6)
        ' This is the signed decimal ARGB, so colours with alpha of 128 or more show as negative.
        CurARGB.Text = color.ToArgb() & ""
    End Sub

    Private Sub ImagePreview1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles ImagePreview1.Load

    End Sub

    Private Sub ImagePreview1_SelectionSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ImagePreview1.SelectionSizeChanged
        SelSize.Text = "(" & ImagePreview1.SelectionImageSize.Width & ", " & ImagePreview1.SelectionImageSize.Height & ")"
        SelSize.Refresh()
    End Sub

    Private Sub ImagePreview1_SelectionPosChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ImagePreview1.SelectionPosChanged
        ' SelectionPosition is converted the same way as the mouse position.
        Dim pt As Point = ImagePreview1.ScreenToImage(ImagePreview1.SelectionPosition)
        Coordinates.Text = "(" & pt.X & ", " & pt.Y & ")"
    End Sub


    Private _waitingpick As Boolean = False
    Public Property waitingPick() As Boolean
        Get
            Return _waitingpick
        End Get
        Set(ByVal value As Boolean)
            ' Returning on an unchanged value avoids rewriting the button state.
            If _waitingpick = value Then Return
            _waitingpick = value
            If value = True Then
                Button1.Text = "Waiting for click..."
                ' While the mode is armed the button is disabled, so only a preview click can
                ' disarm it.
                Button1.Enabled = False

            Else
                Button1.Text = "Pick a color"
                Button1.Enabled = True
            End If
        End Set
    End Property

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        waitingPick = Not waitingPick
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ImagePreview1.Center()
        ImagePreview1.ResetZoom()
    End Sub

    Private Sub ImagePreview1_ZoomValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ImagePreview1.ZoomValueChanged
        Try
            ' TrackBar.Value throws if the zoom lies outside Minimum..Maximum, and the empty Catch
            ' leaves the trackbar at its previous position.
            Me.TrackBar1.Value = CInt(ImagePreview1.Zoom.X)
        Catch
        End Try
    End Sub
End Class
