' Adds an extension that makes a DockControl float at the screen origin, sized to the primary
' screen's working area.
Imports TD.SandDock

Module DockingEngineExtensions

    <System.Runtime.CompilerServices.Extension()> _
    Public Sub SetJungleFloatingSize(ByVal item As DockControl)
        item.FloatingLocation = New Drawing.Point(0, 0)
        item.FloatingSize = New Drawing.Size(Screen.PrimaryScreen.WorkingArea.Size.Width, Screen.PrimaryScreen.WorkingArea.Size.Height)
    End Sub
End Module
