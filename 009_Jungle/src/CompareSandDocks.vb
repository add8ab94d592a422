''' <summary>Orders dock windows by their title, ignoring case, as the Window menu lists them.</summary>
Public Class CompareSandDocks
    Implements IComparer(Of TD.SandDock.DockControl)

    Public Function Compare(ByVal x As TD.SandDock.DockControl, ByVal y As TD.SandDock.DockControl) As Integer Implements IComparer(Of TD.SandDock.DockControl).Compare
        Return String.Compare(x.Text, y.Text, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
