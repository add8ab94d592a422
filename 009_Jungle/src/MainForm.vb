' Partial main window of the program, with Win32 imports used to set process DPI awareness and
' read the screen's pixels per inch. It also holds the events the form raises, the current-editor
' and window-rectangle state, and WithEvents menu and toolbar items whose handlers live in other
' parts of the class.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Marks the process as DPI-aware, so Windows reports real pixel sizes rather than scaling the
    ''' form as a bitmap.
    ''' </summary>
    Public Declare Function SetProcessDPIAware Lib "user32.dll" () As Boolean

    'Graphics.... to set dpi awareness....
    <System.Runtime.InteropServices.DllImport("gdi32.dll")> _
    Private Shared Function GetDeviceCaps( _
            ByVal hdc As IntPtr, _
            ByVal nIndex As Integer) As Integer
    End Function
    ''' <summary>
    ''' GetDC supplies the device context that GetDeviceCaps reads from.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Private Shared Function GetDC( _
            ByVal hWnd As IntPtr) As IntPtr
    End Function
    ''' <summary>
    ''' Standard GetDeviceCaps indices: 90 gives vertical and 88 gives horizontal logical pixels per
    ''' inch, for example 96 at 100% scaling and 144 at 150%.
    ''' </summary>
    Private Const LOGPIXELSY As Integer = 90
    Private Const LOGPIXELSX As Integer = 88


    Public Event JungleCloses As JungleClosesEventHandler

    Public Event DocChanged As DocChangedEventHandler


    Dim _CurrentEditor As EditorControl

    Const JungleLocationFileName As String = "JungleMetrics.xml"


    Friend RequireCollect As Boolean

    Private serializableWinPosition As System.Drawing.Rectangle

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' With WithEvents, Handles clauses elsewhere in this partial class bind to these items, and
    ''' assigning a new instance moves those handlers to it automatically.
    ''' </summary>
    Friend WithEvents MnuAddNavigableMark As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuViewMarksList As TD.SandBar.MenuButtonItem
    Friend WithEvents DCMarksList As MarksList
    Friend WithEvents MnuJungleIdeWebsite As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuJungleIdeCommunity As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuYourLicenses As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuBuyJunglePro As TD.SandBar.MenuButtonItem
    Friend WithEvents ButRefreshTargets As TD.SandBar.ButtonItem
    Friend WithEvents MnuOpenConsoleHere As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuSaveSolutionAsTemplate As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuSaveDocAsTemplate As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuLoadDocTemplate As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuFormatIndent As TD.SandBar.MenuButtonItem
    Friend WithEvents ETB_JumpToPreviousBookmark As TD.SandBar.ButtonItem
    Friend WithEvents MnuRenameToken As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuGotoAnywhere As TD.SandBar.MenuButtonItem

End Class
