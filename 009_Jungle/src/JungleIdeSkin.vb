' Custom dock-panel renderer that keeps the base layout but repaints tabs, title bars, buttons,
' splitters and backgrounds in gray and yellow gradients. The measuring overrides take the sizes
' the base returns and enlarge them by the StartUp.Padre.DPIScaling factors plus fixed padding.
' The constructor scales ImageSize the same way, so the drawing overrides get bounds already sized
' for the scaled icons and text. The draw methods share the public RoundTabs and RoundSize fields
' and the shared skin colors, and read DrawItemState flags through the private Is helpers.
' Brushes, pens, fonts and formats created in a draw call are disposed within that call; the
' shared Brushes and Pens are not.
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports TD.SandDock
Imports TD.SandDock.Rendering

Public Class JungleIdeSkin
    Inherits EverettRenderer

    ''' <summary>
    ''' Only DrawDocumentStripTab reads these two fields. When True, the tab gets rounded ends
    ''' RoundSize pixels wide; otherwise it gets a plain rectangle one pixel wider than its bounds.
    ''' </summary>
    Public RoundTabs As Boolean = True
    Public RoundSize As Integer = 8
    Private Shared _Dpi As PointF

    ''' <summary>
    ''' These colors are shared and writable, so a change here recolors every instance of this skin
    ''' on its next paint.
    ''' </summary>
    Public Shared SkinDarkYellow As Color = System.Drawing.Color.FromArgb(255, 255, 232, 166)
    Public Shared SkinLightYellow As Color = System.Drawing.Color.FromArgb(255, 255, 255, 242)
    Public Shared SkinStandaloneColor As Color = System.Drawing.Color.FromArgb(255, 205, 205, 191)
    Public Shared BrowserBackColor As Color = System.Drawing.Color.Silver

    Public Overrides Sub DrawTabControlBackground(ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal backColor As System.Drawing.Color, ByVal client As Boolean)
        MyBase.DrawTabControlBackground(graphics, bounds, backColor, client)
    End Sub

    ''' <summary>
    ''' The base height is multiplied by the vertical DPI factor and the base width is kept, so an
    ''' 80x18 tab at factor 1.5 becomes 80x27.
    ''' </summary>
    Protected Overrides Function MeasureDocumentStripTab(ByVal graphics As System.Drawing.Graphics, ByVal image As System.Drawing.Image, ByVal text As String, ByVal font As System.Drawing.Font, ByVal state As System.Windows.Forms.DrawItemState) As System.Drawing.Size
        Dim toRet As Size = MyBase.MeasureDocumentStripTab(graphics, image, text, font, state)
        toRet.Height *= StartUp.Padre.DPIScaling.Height
        toRet.Width = toRet.Width
        Return toRet
    End Function
    Protected Overrides ReadOnly Property TabMetrics() As TD.SandDock.Rendering.BoxModel
        Get
            Return MyBase.TabMetrics
        End Get
    End Property
    ''' <summary>
    ''' Only controls of type UserTabbedDocument are shrunk, by 3 px on every side. A 200x100 client
    ''' area at (0,0) becomes 194x94 at (3,3), and other controls keep the base bounds.
    ''' </summary>
    Protected Overrides Function AdjustDockControlClientBounds(ByVal layoutSystem As TD.SandDock.ControlLayoutSystem, ByVal control As TD.SandDock.DockControl, ByVal clientBounds As System.Drawing.Rectangle) As System.Drawing.Rectangle
        Dim toRet As Rectangle = MyBase.AdjustDockControlClientBounds(layoutSystem, control, clientBounds)
        If TypeOf control Is UserTabbedDocument Then
            toRet.Inflate(-3, -3)
        End If
        Return toRet
    End Function

    ''' <summary>
    ''' 20 px of the base width is replaced by 20 px times the horizontal factor. The height is
    ''' scaled and then grown by a fixed 100 px, so a base of 100x20 at factor 1.5 gives 110x130.
    ''' </summary>
    Protected Overrides Function MeasureTabStripTab(ByVal graphics As System.Drawing.Graphics, ByVal image As System.Drawing.Image, ByVal text As String, ByVal font As System.Drawing.Font, ByVal state As System.Windows.Forms.DrawItemState) As System.Drawing.Size
        Dim defReturn As Size = MyBase.MeasureTabStripTab(graphics, image, text, font, state)
        defReturn.Width = defReturn.Width - 20 + 20 * StartUp.Padre.DPIScaling.Width
        defReturn.Height *= StartUp.Padre.DPIScaling.Height
        defReturn.Height += 100
        Return defReturn
    End Function
    ''' <summary>
    ''' Multiplication binds first, so only the 4 px margin is scaled: a 15 px message-box font at
    ''' factor 1.5 gives 15 + 6 = 21.
    ''' </summary>
    Protected Overrides ReadOnly Property DocumentTabStripSize() As Integer
        Get
            Return System.Drawing.SystemFonts.MessageBoxFont.Height + 4 * StartUp.Padre.DPIScaling.Height
        End Get
    End Property
    Public Overrides ReadOnly Property TabControlPadding() As System.Drawing.Size
        Get
            Dim toRet As Size = MyBase.TabControlPadding
            Return toRet
        End Get
    End Property
    ''' <summary>
    ''' Returns DocumentTabStripSize, so document tabs and the strip that holds them have the same
    ''' height.
    ''' </summary>
    Protected Overrides ReadOnly Property DocumentTabSize() As Integer
        Get
            Dim toRe As Integer = MyBase.DocumentTabSize
            Return DocumentTabStripSize
        End Get
    End Property
    ''' <summary>
    ''' The 30 px padding is added before scaling, so it grows with the factor too: a base height of
    ''' 20 becomes 50, then 75 at factor 1.5.
    ''' </summary>
    Public Overrides Function MeasureTabControlTab(ByVal graphics As System.Drawing.Graphics, ByVal image As System.Drawing.Image, ByVal text As String, ByVal font As System.Drawing.Font, ByVal state As System.Windows.Forms.DrawItemState) As System.Drawing.Size
        Dim toRet As Size = MyBase.MeasureTabControlTab(graphics, image, text, font, state)
        toRet.Height += 30
        toRet.Height *= StartUp.Padre.DPIScaling.Height
        Return toRet
    End Function
    Protected Overrides ReadOnly Property TitleBarMetrics() As TD.SandDock.Rendering.BoxModel
        Get
            Return MyBase.TitleBarMetrics
        End Get
    End Property
    Protected Overrides Sub OnMetricsChanged(ByVal e As System.EventArgs)
        MyBase.OnMetricsChanged(e)
    End Sub
    ''' <summary>
    ''' Paints a document tab with a gradient body, optional rounded ends, an optional icon and
    ''' centred text, and restores the caller's smoothing mode at the end.
    ''' </summary>
    Protected Overrides Sub DrawDocumentStripTab(ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal contentBounds As System.Drawing.Rectangle, ByVal image As System.Drawing.Image, ByVal text As String, ByVal font As System.Drawing.Font, ByVal backColor As System.Drawing.Color, ByVal foreColor As System.Drawing.Color, ByVal state As System.Windows.Forms.DrawItemState, ByVal drawSeparator As Boolean)
        Dim OldSmoothMode As Drawing2D.SmoothingMode = graphics.SmoothingMode
        graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

        Dim backBrush As Brush
        Dim selected As Boolean = False

        If IsSelected(state) Then
            ' Selected tabs fade from the light skin yellow at the top to the tab's backColor at
            ' the bottom.
            backBrush = New LinearGradientBrush(New Point(bounds.X, bounds.Y), New Point(bounds.X, bounds.Y + bounds.Height), SkinLightYellow, backColor)
            selected = True
        Else
            ' The gradient starts 20 px above the tab, so the visible top already shows part of
            ' the blend from backColor toward DimGray.
            backBrush = New LinearGradientBrush(New Point(bounds.X, bounds.Y - 20), New Point(bounds.X, bounds.Y + bounds.Height), backColor, System.Drawing.Color.DimGray)
        End If
        graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit

        If selected Then
            ' Selected tabs are filled twice as tall, so the fill runs past the bottom of the
            ' given bounds. The text and icon positions still use bounds.Y.
            bounds = New Rectangle(bounds.X, bounds.Y, bounds.Width, bounds.Height * 2)
        End If

        ' With RoundSize 8 and a tab at X 0 of width 100, the left ellipse covers 1..9, the middle
        ' rectangle 4..94 and the right ellipse 91..99. The ellipses overlap the rectangle ends
        ' and form round caps.
        If RoundTabs Then
            graphics.FillEllipse(backBrush, New Rectangle(bounds.X + 1, bounds.Y + 1, RoundSize, bounds.Height))
            graphics.FillRectangle(backBrush, New Rectangle(bounds.X + CInt(RoundSize / 2), bounds.Y + 1, bounds.Width - (RoundSize + 2), bounds.Height))
            graphics.FillEllipse(backBrush, New Rectangle(bounds.X + bounds.Width - (RoundSize + 1), bounds.Y + 1, RoundSize, bounds.Height))
        Else
            graphics.FillRectangle(backBrush, New Rectangle(bounds.X, bounds.Y + 1, bounds.Width + 1, bounds.Height))
        End If

        Dim size As SizeF = graphics.MeasureString(text, font)

        Dim itemOffset As Integer = 0

        ' The fill brush is done once the shapes are drawn; the text brushes are shared system
        ' brushes and are not disposed.
        backBrush.Dispose()
        Dim cBrush As Brush
        ' Selected text is black on the light fill and shifts 5 px left; other tabs use white text
        ' with no shift.
        If selected Then
            itemOffset = -5
            cBrush = Brushes.Black
        Else
            cBrush = Brushes.White
            itemOffset = 0
        End If

        ' An icon is drawn 12 px square times the DPI factors at (X+7, Y+3), and it moves the text
        ' right by 6 px times the horizontal factor.
        If image IsNot Nothing Then
            graphics.DrawImage(image, bounds.X + 7, bounds.Y + 3, 12 * StartUp.Padre.DPIScaling.Width, 12 * StartUp.Padre.DPIScaling.Height)
            itemOffset += 6 * StartUp.Padre.DPIScaling.Width
        End If

        ' Text is centred in the tab: for X 10, width 100 and text width 40 it starts at 10 + 50 -
        ' 20 = 40. It starts at 35 when selected, and at 41 when selected with an icon at factor
        ' 1.
        graphics.DrawString(text, font, cBrush, itemOffset + CInt(bounds.X + ((bounds.Width / 2) - (size.Width / 2))), bounds.Y + 2)
        graphics.SmoothingMode = OldSmoothMode

    End Sub
    ''' <summary>
    ''' The base splitter is drawn first, and then the whole bounds are covered with DimGray.
    ''' </summary>
    Protected Overrides Sub DrawSplitter(ByVal container As System.Windows.Forms.Control, ByVal control As System.Windows.Forms.Control, ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal orientation As System.Windows.Forms.Orientation)
        MyBase.DrawSplitter(container, control, graphics, bounds, orientation)
        graphics.FillRectangle(Brushes.DimGray, bounds)
    End Sub
    Public Overrides Sub DrawTabControlButton(ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal buttonType As TD.SandDock.Rendering.SandDockButtonType, ByVal state As System.Windows.Forms.DrawItemState)
        MyBase.DrawTabControlButton(graphics, bounds, buttonType, state)

    End Sub
    Protected Overrides Sub DrawDocumentClientBackground(ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal backColor As System.Drawing.Color)
        MyBase.DrawDocumentClientBackground(graphics, bounds, backColor)
    End Sub

    ''' <summary>
    ''' The look depends on focus and hover. Focused and hovered gives a gray gradient with a
    ''' WhiteSmoke glyph; focused or hovered alone gives the yellow gradient with a DimGray glyph;
    ''' neither gives solid DimGray with a WhiteSmoke glyph.
    ''' </summary>
    Protected Overrides Sub DrawTitleBarButton(ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal buttonType As TD.SandDock.Rendering.SandDockButtonType, ByVal state As System.Windows.Forms.DrawItemState, ByVal focused As Boolean, ByVal toggled As Boolean)
        Dim backBrush As Brush
        Dim front As SolidBrush

        If focused Then
            If IsHotlight(state) Then
                backBrush = New LinearGradientBrush(New Point(bounds.X, bounds.Y), New Point(bounds.X, bounds.Y + bounds.Height), System.Drawing.Color.Gray, System.Drawing.Color.DimGray)
                front = New SolidBrush(System.Drawing.Color.WhiteSmoke)
            Else
                backBrush = New LinearGradientBrush(New Point(bounds.X, bounds.Y), New Point(bounds.X, bounds.Y + bounds.Height), SkinLightYellow, SkinDarkYellow)
                front = New SolidBrush(System.Drawing.Color.DimGray)
            End If
        Else
            If IsHotlight(state) Then
                backBrush = New LinearGradientBrush(New Point(bounds.X, bounds.Y), New Point(bounds.X, bounds.Y + bounds.Height), SkinLightYellow, SkinDarkYellow)
                front = New SolidBrush(System.Drawing.Color.DimGray)
            Else
                backBrush = New SolidBrush(System.Drawing.Color.DimGray)
                front = New SolidBrush(System.Drawing.Color.WhiteSmoke)
            End If
        End If

        ' The fill stops 2 px short of the right and bottom edges, so those strips stay unpainted.
        graphics.FillRectangle(backBrush, bounds.X, bounds.Y, bounds.Width - 2, bounds.Height - 2)
        backBrush.Dispose()

        ' The glyph font size is 9 points divided by the horizontal factor, so a factor of 1.5
        ' gives 6 points.
        Dim hFontSize As Single = 9 / StartUp.Padre.DPIScaling.Width
        ' Each listed button type draws one character of the Marlett symbol font, and for Pin the
        ' toggled flag picks the character. Any other type gets only the background.
        Select Case buttonType

            Case SandDockButtonType.Close
                Dim hFont As Font = New Font("marlett", hFontSize)

                graphics.DrawString("r", hFont, front, bounds)
                hFont.Dispose()

            Case SandDockButtonType.Pin
                Dim hFont As Font = New Font("marlett", hFontSize)
                If toggled Then
                    graphics.DrawString("1", hFont, front, bounds)
                Else
                    graphics.DrawString("2", hFont, front, bounds)
                End If
                hFont.Dispose()
            Case SandDockButtonType.WindowPosition
                Dim hFont As Font = New Font("marlett", hFontSize)

                graphics.DrawString("u", hFont, front, bounds)

                hFont.Dispose()
        End Select

        front.Dispose()
    End Sub
    Protected Overrides Sub DrawDocumentStripBackground(ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle)
        ' The strip background fades from black at the top to gray at the bottom.
        Dim backBrush As New LinearGradientBrush(New Point(bounds.X, bounds.Y), New Point(bounds.X, bounds.Y + bounds.Height), System.Drawing.Color.Black, System.Drawing.Color.Gray)
        graphics.FillRectangle(backBrush, bounds)
        backBrush.Dispose()


    End Sub
    Protected Overrides Sub DrawDocumentStripButton(ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal buttonType As TD.SandDock.Rendering.SandDockButtonType, ByVal state As System.Windows.Forms.DrawItemState)
        ' The lambda captures graphics, bounds and state, so every button shares them and only the
        ' glyph character and the background flag change per case.
        Dim doDrawIt As Action(Of String, Boolean) = Sub(Text As String, BackGround As Boolean)
                                                         If BackGround Then
                                                             Dim backBrush As Brush
                                                             backBrush = New LinearGradientBrush(New Point(bounds.X, bounds.Y), New Point(bounds.X, bounds.Y + bounds.Height), JungleIdeSkin.SkinDarkYellow, JungleIdeSkin.SkinLightYellow)
                                                             graphics.FillRectangle(backBrush, bounds)
                                                             backBrush.Dispose()
                                                         End If

                                                         ' The font size is 8 points divided by the
                                                         ' horizontal factor. The glyph is drawn in gray at
                                                         ' the left edge, 2 px down, and hovered buttons also
                                                         ' get a light yellow outline.
                                                         Dim hFont As Font = New Font("marlett", 8 / StartUp.Padre.DPIScaling.Width)
                                                         graphics.DrawString(Text, hFont, Brushes.Gray, bounds.X, bounds.Y + 2)
                                                         If IsHotlight(state) Then
                                                             Dim pen As Pen = New Pen(System.Drawing.Color.FromArgb(255, 235, 212, 146))
                                                             graphics.DrawRectangle(pen, bounds)
                                                             pen.Dispose()
                                                         End If
                                                         hFont.Dispose()

                                                     End Sub


        ' VB Case blocks do not fall through, so Pin and WindowPosition draw nothing, and Close
        ' draws its glyph without the yellow background.
        Select Case buttonType
            Case SandDockButtonType.Close
                doDrawIt("r", False)
            Case SandDockButtonType.Pin
            Case SandDockButtonType.ScrollLeft
                doDrawIt("3", True)
            Case SandDockButtonType.ScrollRight
                doDrawIt("4", True)
            Case SandDockButtonType.WindowPosition
            Case SandDockButtonType.ActiveFiles
                doDrawIt("7", True)
        End Select

    End Sub
    ''' <summary>
    ''' Each helper tests one DrawItemState bit, so it returns True whenever that flag is set,
    ''' whatever other flags come with it.
    ''' </summary>
    Private Function IsSelected(ByVal state As DrawItemState) As Boolean
        Return (state And DrawItemState.Selected) = DrawItemState.Selected
    End Function
    Private Function IsFocus(ByVal state As DrawItemState) As Boolean
        Return (state And DrawItemState.Focus) = DrawItemState.Focus
    End Function
    Private Function NoFocusRect(ByVal state As DrawItemState) As Boolean
        Return (state And DrawItemState.NoFocusRect) = DrawItemState.NoFocusRect
    End Function
    Private Function IsHotlight(ByVal state As DrawItemState) As Boolean
        Return (state And DrawItemState.HotLight) = DrawItemState.HotLight
    End Function
    Private Function IsGrayed(ByVal state As DrawItemState) As Boolean
        Return (state And DrawItemState.Grayed) = DrawItemState.Grayed
    End Function
    Private Function IsInactive(ByVal state As DrawItemState) As Boolean
        Return (state And DrawItemState.Inactive) = DrawItemState.Inactive
    End Function
    Private Function HasNoAccelerator(ByVal state As DrawItemState) As Boolean
        Return (state And DrawItemState.NoAccelerator) = DrawItemState.NoAccelerator
    End Function
    ''' <summary>
    ''' Focused title bars get the yellow gradient, and unfocused ones get a gray gradient.
    ''' </summary>
    Protected Overrides Sub DrawTitleBarBackground(ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal focused As Boolean)
        Dim backBrush As Brush
        If focused Then
            backBrush = New LinearGradientBrush(New Point(bounds.X, bounds.Y), New Point(bounds.X, bounds.Y + bounds.Height), SkinLightYellow, SkinDarkYellow)
        Else
            backBrush = New LinearGradientBrush(New Point(bounds.X, bounds.Y), New Point(bounds.X, bounds.Y + bounds.Height), System.Drawing.Color.Gray, System.Drawing.Color.DimGray)

        End If


        graphics.FillRectangle(backBrush, bounds)

        backBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Focused titles use near-black text and unfocused ones a pale blue-gray, drawn inside a 2 px
    ''' inset on every side.
    ''' </summary>
    Protected Overrides Sub DrawTitleBarText(ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal focused As Boolean, ByVal text As String, ByVal font As System.Drawing.Font)
        Dim front As Brush
        If focused Then
            front = New SolidBrush(System.Drawing.Color.FromArgb(255, 40, 40, 40))
        Else
            front = New SolidBrush(System.Drawing.Color.FromArgb(255, 220, 220, 240))
        End If
        bounds = New Rectangle(bounds.X + 2, bounds.Y + 2, bounds.Width - 4, bounds.Height - 4)
        graphics.DrawString(text, font, front, bounds)
        front.Dispose()
    End Sub
    ''' <summary>
    ''' The bar is filled with solid DimGray.
    ''' </summary>
    Protected Overrides Sub DrawAutoHideBarBackground(ByVal container As System.Windows.Forms.Control, ByVal autoHideBar As System.Windows.Forms.Control, ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle)
        Dim backBrush As SolidBrush
        backBrush = New SolidBrush(System.Drawing.Color.FromArgb(255, 80, 80, 40))
        graphics.FillRectangle(System.Drawing.Brushes.DimGray, bounds)
        backBrush.Dispose()
    End Sub
    ''' <summary>
    ''' The vertical and horizontal branches use the same outline-and-fill scheme and differ only in
    ''' how the image and text are laid out.
    ''' </summary>
    Protected Overrides Sub DrawCollapsedTab(ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal dockSide As TD.SandDock.DockSide, ByVal image As System.Drawing.Image, ByVal text As String, ByVal font As System.Drawing.Font, ByVal backColor As System.Drawing.Color, ByVal foreColor As System.Drawing.Color, ByVal state As System.Windows.Forms.DrawItemState, ByVal vertical As Boolean)
        backColor = Color.Gray
        foreColor = Color.White

        If vertical Then
            graphics.DrawRectangle(Pens.Gray, bounds.X, bounds.Y, bounds.Width, bounds.Height)
            ' Only a state with no flags at all gets the idle look: the icon is drawn first and
            ' then covered with gray at alpha 150, which dims it. Any flag instead fills DarkGray
            ' and draws the icon on top without shading.
            If state = DrawItemState.Default Then
                If image IsNot Nothing Then graphics.DrawImageUnscaled(image, bounds.X + 2, bounds.Y + 5)
                Dim farbe As SolidBrush = New SolidBrush(Color.FromArgb(150, Color.Gray))
                graphics.FillRectangle(farbe, bounds)
                farbe.Dispose()
            Else
                graphics.FillRectangle(Brushes.DarkGray, bounds)
                If image IsNot Nothing Then graphics.DrawImageUnscaled(image, bounds.X + 2, bounds.Y + 5)
            End If
            ' Vertical tabs draw their text rotated by the DirectionVertical flag and centred
            ' along the tab's length.
            Dim format As StringFormat = New StringFormat(StringFormatFlags.DirectionVertical)
            format.Alignment = StringAlignment.Center
            ' The text area starts 5 px below the image and ends 5 px above the bottom edge. A
            ' missing image counts as 0 px tall.
            Dim imageHeight As Integer = If(image Is Nothing, 0, image.Height)
            ' For a 100 px tall tab with a 16 px image, the text spans from y+21 to y+95.
            Dim textBounds As Rectangle = New Rectangle(bounds.X, bounds.Y + imageHeight + 5, bounds.Width, bounds.Height - imageHeight - 10)
            graphics.DrawString(text, font, Brushes.White, textBounds, format)
            format.Dispose()
        Else
            graphics.DrawRectangle(Pens.Gray, bounds.X, bounds.Y, bounds.Width, bounds.Height)
            If state = DrawItemState.Default Then
                graphics.Transform.Reset()
                ' Horizontal tabs draw the icon at a fixed 16x16 px, unaffected by the DPI
                ' factors.
                If image IsNot Nothing Then graphics.DrawImage(image, bounds.X + 2, bounds.Y + 2, 16, 16)
                Dim farbe As SolidBrush = New SolidBrush(Color.FromArgb(150, Color.Gray))
                graphics.FillRectangle(farbe, bounds)
                farbe.Dispose()
            Else
                graphics.FillRectangle(Brushes.DarkGray, bounds)
                If image IsNot Nothing Then graphics.DrawImage(image, bounds.X + 2, bounds.Y + 2, 16, 16)
            End If
            ' The text keeps a 1 px margin above and below, stays on one line and is centred
            ' horizontally.
            Dim textbounds As New Rectangle(bounds.X, bounds.Y + 1, bounds.Width, bounds.Height - 2)
            Dim format As StringFormat = New StringFormat(StringFormatFlags.NoWrap)
            format.Alignment = StringAlignment.Center
            graphics.DrawString(text, font, Brushes.White, textbounds, format)
            format.Dispose()
        End If


    End Sub
    ''' <summary>
    ''' Paints a tool-window tab: a gradient fill, an icon scaled from 16 px, and the text beside
    ''' it.
    ''' </summary>
    Protected Overrides Sub DrawTabStripTab(ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal image As System.Drawing.Image, ByVal text As String, ByVal font As System.Drawing.Font, ByVal backColor As System.Drawing.Color, ByVal foreColor As System.Drawing.Color, ByVal state As System.Windows.Forms.DrawItemState, ByVal drawSeparator As Boolean)
        Dim backBrush As Brush
        Dim selected As Boolean = False
        If IsSelected(state) Then
            Dim selback As SolidBrush = New SolidBrush(SkinLightYellow)
            ' A selected tab also gets a 5 px light yellow band painted just above its bounds.
            graphics.FillRectangle(selback, bounds.X, bounds.Y - 5, bounds.Width, 5)
            selback.Dispose()
            backBrush = New LinearGradientBrush(New Point(bounds.X, bounds.Y), New Point(bounds.X, bounds.Y + bounds.Height), JungleIdeSkin.SkinLightYellow, JungleIdeSkin.SkinDarkYellow)
            selected = True
        Else
            backBrush = New LinearGradientBrush(New Point(bounds.X, bounds.Y), New Point(bounds.X, bounds.Y + bounds.Height), System.Drawing.Color.Gray, System.Drawing.Color.DimGray)
        End If

        graphics.FillRectangle(backBrush, bounds)

        Dim size As SizeF = graphics.MeasureString(text, font)
        Dim cBrush As Brush
        If selected Then
            cBrush = Brushes.Black
        Else
            cBrush = Brushes.White
        End If
        ' DrawImage throws on a Nothing image, so a strip tab without an image draws no icon.
        If image IsNot Nothing Then graphics.DrawImage(image, bounds.X + 2, bounds.Y, 16 * StartUp.Padre.DPIScaling.Width, 16 * StartUp.Padre.DPIScaling.Height)

        ' The text starts 16 px times the horizontal factor right of the tab edge and is one font
        ' line tall. Its width is reduced by 16 px times the vertical factor plus 2, so at factor
        ' 1 a 100 px tab gives text at X+16 with width 82.
        Dim fbounds As Rectangle = New Rectangle(bounds.X + (16 * StartUp.Padre.DPIScaling.Width), bounds.Y, bounds.Width - (16 * StartUp.Padre.DPIScaling.Height) - 2, font.GetHeight)
        graphics.DrawString(text, font, cBrush, fbounds)

        backBrush.Dispose()
    End Sub
    Protected Overrides Sub DrawTabStripBackground(ByVal container As System.Windows.Forms.Control, ByVal control As System.Windows.Forms.Control, ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal selectedTabOffset As Integer)
        Dim backBrush As LinearGradientBrush
        ' The tab strip background fades from gray at the top to black at the bottom.
        backBrush = New LinearGradientBrush(New Point(bounds.X, bounds.Y), New Point(bounds.X, bounds.Y + bounds.Height), System.Drawing.Color.Gray, System.Drawing.Color.Black)
        graphics.FillRectangle(backBrush, bounds)
        backBrush.Dispose()

    End Sub
    Public Overrides Sub DrawFakeTabControlBackgroundExtension(ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal backColor As System.Drawing.Color)
        ' The whole extension area is filled with plain yellow.
        graphics.FillRectangle(Brushes.Yellow, bounds)
    End Sub
    Protected Overrides Sub DrawDockContainerBackground(ByVal graphics As System.Drawing.Graphics, ByVal container As TD.SandDock.DockContainer, ByVal bounds As System.Drawing.Rectangle)
        graphics.FillRectangle(Brushes.DimGray, bounds)
    End Sub

    ''' <summary>
    ''' The base image size is multiplied by the DPI factors once, at construction, so 16x16 at
    ''' factor 1.5 becomes 24x24.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ImageSize = New Size(ImageSize.Width * StartUp.Padre.DPIScaling.Width, ImageSize.Height * StartUp.Padre.DPIScaling.Height)

    End Sub
End Class
