' Adds extension methods to WinForms controls. One switches optimized double buffering on or off
' by calling the protected SetStyle method through reflection. A Begin/End pair suspends and
' resumes painting with WM_SETREDRAW, and only the End call repaints.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Public Module ControlExtensions
    <Runtime.CompilerServices.Extension>
    Public Sub UseDoubleBuffering(ByVal control As Control, ByVal enable As Boolean)
        Dim doubleBufferPropertyInfo = GetType(Control).GetMethod("SetStyle", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        doubleBufferPropertyInfo.Invoke(control, New Object() {ControlStyles.OptimizedDoubleBuffer, enable})
    End Sub

    <Runtime.CompilerServices.Extension>
    Public Sub BeginUpdateLowLevel(ByVal rtb As Control)
        Const WM_SETREDRAW As Integer = 11
        Dim wpar As New IntPtr(0)
        ' The message is sent only on Win32NT platforms; elsewhere this call has no effect, and
        ' EndUpdateLowLevel still invalidates.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then SendMessage(rtb.Handle, WM_SETREDRAW, wpar, IntPtr.Zero)
    End Sub

    <Runtime.CompilerServices.Extension>
    Public Sub EndUpdateLowLevel(ByVal rtb As Control)
        Const WM_SETREDRAW As Integer = 11
        Dim wpar As New IntPtr(1)
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then SendMessage(rtb.Handle, WM_SETREDRAW, wpar, IntPtr.Zero)
        rtb.Invalidate(True)
    End Sub
    <DllImport("user32.dll")> Private Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wp As IntPtr, ByVal lp As IntPtr) As IntPtr
    End Function
End Module
