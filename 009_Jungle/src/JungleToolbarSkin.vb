' Office 2007 toolbar renderer that draws each menu separator as one dotted light gray line, from
' the margin to 2 px before the right edge, using a pen shared by all instances.
Imports TD.SandBar
Imports TD.SandDock
Imports System.Drawing

Public Class JungleToolbarSkin
    Inherits Office2007Renderer

    Private Shared MenuSeparatorPen As Drawing.Pen = New Pen(Drawing.Color.LightGray, 1)

    Public Sub New()

    End Sub
    Public Overrides Sub DrawMenuSeparator(ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal marginWidth As Integer, ByVal rightToLeft As Boolean)

        Dim pi As Drawing.Pen = JungleToolbarSkin.MenuSeparatorPen
        pi.DashStyle = Drawing.Drawing2D.DashStyle.Dot
        graphics.DrawLine(pi, New Point(bounds.X + marginWidth, bounds.Y), New Point(bounds.X + bounds.Width - 2, bounds.Y))


    End Sub
End Class
