' A TreeView that turns on native double buffering once its window handle exists. It sends the
' tree view extended-style message with the double-buffer bit as both mask and value, leaving
' other extended styles untouched. The message is skipped off Win32NT.
Imports System.Runtime.InteropServices
Public Class JungleTreeView
    Inherits System.Windows.Forms.TreeView
    Private Const TVM_SETEXTENDEDSTYLE = &H1100 + 44
    Private Const TVM_GETEXTENDEDSTYLE = &H1100 + 45
    Private Const TVS_EX_DOUBLEBUFFER = &H4

    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then SendMessage(Handle, TVM_SETEXTENDEDSTYLE, CType(TVS_EX_DOUBLEBUFFER, IntPtr), CType(TVS_EX_DOUBLEBUFFER, IntPtr))
        MyBase.OnHandleCreated(e)
    End Sub
    <DllImport("user32.dll")> Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wp As IntPtr, ByVal lp As IntPtr) As IntPtr
    End Function
End Class
