Imports System.Drawing

''' <summary>
''' One row of a SuperTreeViewer and the children shown under it when Expanded.
''' </summary>
Public Class SuperTreeNode
    Public Property DisplayName As String = ""
    Public Property ClickLink As String = ""
    Public Property HintName As String = ""
    Public Property ImageIndex As Integer
    Public Property Expanded As Boolean
    Public Property Visible As Boolean = True
    Public Property BeginGroup As Boolean
    Public Property FontStyle As FontStyle = FontStyle.Regular
    Public ReadOnly Property Nodes As New List(Of SuperTreeNode)

    Public ReadOnly Property HasVisibleChildren As Boolean
        Get
            Return Nodes.Any(Function(n) n.Visible)
        End Get
    End Property

    ''' <summary>Orders the children (not deeper levels) by DisplayName, ignoring case.</summary>
    Public Sub Sort()
        Nodes.Sort(Function(a, b) String.Compare(a.DisplayName, b.DisplayName, StringComparison.CurrentCultureIgnoreCase))
    End Sub
End Class

''' <summary>What a point of the viewer falls on: the node's row, and whether on its expander.</summary>
Public Class HitTestResult
    Public Node As SuperTreeNode
    Public ExpandButton As Boolean
End Class

''' <summary>A UserControl that paints through a back buffer, so redraws do not flicker.</summary>
Public Class DoubleBufferControl
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        SetStyle(System.Windows.Forms.ControlStyles.OptimizedDoubleBuffer Or System.Windows.Forms.ControlStyles.AllPaintingInWmPaint Or System.Windows.Forms.ControlStyles.ResizeRedraw, True)
    End Sub
End Class
