Imports System.Runtime.InteropServices

Namespace Tools
    ''' <summary>
    ''' A text box control with "Cue Banner" support.
    ''' </summary>
    ''' <remarks>
    ''' <p>
    ''' The Cue Banner is displayed in the text box to give the user a hint as to what to enter.
    ''' The cue is displayed until the user starts typing in the text, at which point it is hidden.
    ''' </p>
    ''' </remarks>
    ''' <example>
    ''' Create a text box with a Cue Banner.
    ''' <code lang="C#">
    ''' myTextBox.Cue = "Enter your name";
    ''' </code>
    ''' <code lang="VB">
    ''' myTextBox.Cue = "Enter your name"
    ''' </code>
    ''' </example>
    ''' <example>
    ''' You can use a control of this type directly in the designer by adding it to the 
    ''' <c>Toolbox</c> :
    ''' <list type="number">
    ''' <item><description>Right-click over the <c>Toolbox</c> and select <c>Choose Items...</c> from the 
    ''' context menu.</description></item>
    ''' <item><description>Click <c>Browse</c> and select this control's Assembly.</description></item>
    ''' <item><description>Click <c>Open</c> then <c>OK</c>.</description></item>
    ''' </list>
    ''' The <c>CueTextBox</c> will now be available on the <c>Toolbox</c> and you can add it to your form,
    ''' setting its <c>Cue</c> property as any other control.
    ''' </example>
    Public Class CueTextBox
        Inherits TextBox
        ''' <summary>
        ''' The Unicode entry point is used because the cue text is marshalled below as a UTF-16
        ''' string.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="SendMessageW")> _
        Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wp As IntPtr, ByVal lp As IntPtr) As IntPtr
        End Function
        ''' <summary>
        ''' The cue is kept here so it can be sent again whenever a new window handle is created.
        ''' </summary>
        Private mCue As String

        ''' <summary>
        ''' Gets or sets a Cue Banner for the text box.
        ''' </summary>
        ''' <remarks>
        ''' <p>
        ''' The cue is displayed in the text box until the user starts typing.
        ''' </p>
        ''' </remarks>
        Public Property Cue() As String
            Get
                Return Me.mCue
            End Get
            Set(ByVal value As String)
                Me.mCue = value
                ' If the handle does not exist yet, the value is only stored, and OnHandleCreated
                ' applies it later.
                Me.updateCue()
            End Set
        End Property

        Private Sub updateCue()
            ' This checks IsHandleCreated first because reading Handle would otherwise force the
            ' window to be created early. An empty or Nothing cue is sent as an empty string.
            If Me.IsHandleCreated Then
                ' Create Unicode string suitable for LPARAM
                Dim cueLPARAM As IntPtr = Marshal.StringToHGlobalUni(If(Me.mCue, String.Empty))

                ' Create LPARAM with value of 1 for TRUE, turning 
                ' on the visibility of the cue when the control is not 
                ' in focus
                Dim visibleLPARAM As New IntPtr(1)

                ' Send EM_SETCUEBANNER message; where user32 has no SendMessageW (Mono) the cue is left out
                Try
                    SendMessage(Me.Handle, &H1501, visibleLPARAM, cueLPARAM)
                Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
                End Try

                ' SendMessage returns only after the message is handled, so the buffer is not
                ' freed while this call still uses it.
                Marshal.FreeHGlobal(cueLPARAM)
            End If
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            ' A control can get a new handle during its lifetime, so the cue is re-sent every
            ' time. The base call runs first so the handle is fully set up.
            Me.updateCue()
        End Sub
    End Class
End Namespace
