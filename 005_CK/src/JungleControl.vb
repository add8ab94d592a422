''' <summary>
''' Base of the CK controls: a double-buffered, owner-painted control.
''' </summary>
Public Class JungleControl
    Inherits Control
    Public Sub New()
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
    End Sub
End Class
