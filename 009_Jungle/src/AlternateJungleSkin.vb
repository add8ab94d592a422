' Variant of the Jungle IDE skin for the SandDock docking library. The constructor replaces the
' two skin colours that the gradients use. Splitters are repainted flat in the system border
' colour. Title-bar buttons get a background chosen from focus and hot-tracking state, plus a
' Marlett glyph chosen by button type. Every brush and font is created inside a paint call and
' disposed before that call returns.
Imports TD.SandDock
Public Class AlternateJungleSkin
    Inherits JungleIdeSkin
    Sub New()
        MyBase.New()
        ' These assignments override the base skin's colours, so every
        ' SkinLightYellow-to-SkinDarkYellow gradient below starts from opaque white.
        SkinDarkYellow = Color.FromArgb(255, 255, 240, 208)
        SkinLightYellow = Color.FromArgb(255, 255, 255, 255)
    End Sub
    Protected Overrides Sub DrawSplitter(ByVal container As System.Windows.Forms.Control, ByVal control As System.Windows.Forms.Control, ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal orientation As System.Windows.Forms.Orientation)
        MyBase.DrawSplitter(container, control, graphics, bounds, orientation)
        ' This fill covers the whole splitter bounds, so it paints over whatever the base call
        ' drew there.
        graphics.FillRectangle(SystemBrushes.ActiveBorder, bounds)
    End Sub
    Protected Overrides Sub DrawTitleBarButton( _
    ByVal graphics As Graphics, _
    ByVal bounds As Rectangle, _
    ByVal buttonType As TD.SandDock.Rendering.SandDockButtonType, _
    ByVal state As System.Windows.Forms.DrawItemState, _
    ByVal focused As Boolean, _
    ByVal toggled As Boolean)

        Dim back As Brush
        Dim fore As SolidBrush

        ' There are four cases. Focused and hot gets a hot-track gradient. Focused-only and
        ' hot-only share the skin gradient with DimGray text. Neither gets solid DimGray with
        ' WhiteSmoke text. Masking with And keeps a combined state such as Selected Or HotLight
        ' counted as hot.
        If (focused) Then
            If (state And DrawItemState.HotLight) = DrawItemState.HotLight Then
                back = New Drawing2D.LinearGradientBrush(New Point(bounds.X, bounds.Y), New Point(bounds.X, bounds.Y + bounds.Height), SystemColors.ControlLightLight, SystemColors.HotTrack)
                fore = New SolidBrush(SystemColors.HighlightText)
            Else
                back = New Drawing2D.LinearGradientBrush(New Point(bounds.X, bounds.Y), New Point(bounds.X, bounds.Y + bounds.Height), SkinLightYellow, SkinDarkYellow)
                fore = New SolidBrush(Color.DimGray)
            End If
        Else
            If (state And DrawItemState.HotLight) = DrawItemState.HotLight Then
                back = New Drawing2D.LinearGradientBrush(New Point(bounds.X, bounds.Y), New Point(bounds.X, bounds.Y + bounds.Height), SkinLightYellow, SkinDarkYellow)
                fore = New SolidBrush(Color.DimGray)
            Else
                back = New SolidBrush(Color.DimGray)
                fore = New SolidBrush(Color.WhiteSmoke)
            End If
        End If

        ' The fill is two pixels short on the right and bottom. A 16x16 button gets a 14x14 fill,
        ' but the glyph below still uses the full bounds.
        graphics.FillRectangle(back, bounds.X, bounds.Y, bounds.Width - 2, bounds.Height - 2)

        back.Dispose()

        ' Button types other than these three keep the background but get no glyph.
        Select Case (buttonType)
            Case Rendering.SandDockButtonType.Close
                Dim marlett As New Font("marlett", 9)
                graphics.DrawString("r", marlett, fore, bounds)
                marlett.Dispose()
            Case Rendering.SandDockButtonType.Pin
                Dim marlett As New Font("marlett", 9)
                If (toggled) Then
                    graphics.DrawString("1", marlett, fore, bounds)
                Else
                    graphics.DrawString("2", marlett, fore, bounds)
                End If
                marlett.Dispose()
            Case Rendering.SandDockButtonType.WindowPosition
                Dim marlett As New Font("marlett", 9)
                graphics.DrawString("u", marlett, fore, bounds)
                marlett.Dispose()
        End Select

        ' The fore brush outlives the glyph drawing, so it is disposed only here.
        fore.Dispose()

    End Sub
End Class
