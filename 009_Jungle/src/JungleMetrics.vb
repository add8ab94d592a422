''' <summary>
''' Serializable so both values can be saved and restored together.
''' </summary>
<Serializable()> _
Public Class JungleMetrics

    'The visible rectangle
    Public Property Rectangle As System.Drawing.Rectangle

    'The Window State, maximized or minimized
    Public Property WindowStatus As System.Windows.Forms.FormWindowState


End Class
