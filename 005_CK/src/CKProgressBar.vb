' Draws a progress bar control that fills a left-aligned bar in proportion to Value over MaxValue,
' with an optional border, vertical gradients and centered caption text plus a percentage. The
' property setters keep Value between 0 and MaxValue and request a repaint only while the control
' is visible. The Paint handler reads those properties and builds its brushes. It then draws the
' background, border, bar and text in that order, releasing the brushes before either return.
' Resizing also repaints, because the size drives the bar width and the gradient span.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Public Class CKProgressBar
    Inherits JungleControl

    ''' <summary>
    ''' Upper bound of the scale; 0 is allowed and is drawn as a full bar showing 100%.
    ''' </summary>
    Dim _MaxValue As Integer = 50
    ''' <summary>
    ''' Current position, kept in the range 0 to _MaxValue by both the MaxValue and Value setters.
    ''' </summary>
    Dim _value As Integer
    Dim _ProgressBarColor As Color = SystemColors.ActiveCaption

#Region "Propiedades añadidas"
    Public Property MaxValue() As Integer
        Get
            Return _MaxValue
        End Get
        Set(ByVal Value As Integer)
            _MaxValue = Value
            ' A negative maximum becomes 0, which then forces the current value to 0 as well.
            If _MaxValue < 0 Then _MaxValue = 0

            ' Re-clamp the existing value, so lowering the maximum from 50 to 30 while Value is 40
            ' leaves Value at 30.
            If _value > MaxValue Then _value = MaxValue
            If _value < 0 Then _value = 0

            If Me.Visible Then Invalidate()
        End Set
    End Property
    Public Property Value() As Integer
        Get
            Return _value
        End Get
        Set(ByVal Value As Integer)
            ' The equality check runs on the raw input before clamping, so any differing input
            ' still passes through the clamps below.
            If _value = Value Then Exit Property
            _value = Value
            If _value > MaxValue Then _value = MaxValue
            If _value < 0 Then _value = 0


            If Me.Visible Then Invalidate()
        End Set
    End Property
    Public Property ProgressbarColor() As Color
        Get
            Return _ProgressBarColor
        End Get
        Set(ByVal Value As Color)
            If Value = _ProgressBarColor Then Exit Property
            _ProgressBarColor = Value
            If Me.Visible Then Invalidate()
        End Set
    End Property
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            If Value = MyBase.Text Then Exit Property
            MyBase.Text = Value

            ' The caption only affects painting when DisplayText is on, so otherwise the repaint
            ' is skipped.
            If Me.Visible AndAlso DisplayText Then Invalidate()
        End Set
    End Property
    Dim _UseGradient = True
    Dim _DrawBorder As Boolean = True
    Dim _DisplayText As Boolean = True

    Public Property DisplayText() As Boolean
        Get
            Return _DisplayText
        End Get
        Set(ByVal Value As Boolean)
            If Value = _DisplayText Then Exit Property
            _DisplayText = Value
            If Me.Visible Then Invalidate()
        End Set
    End Property
    Dim _DisplayPercent As Boolean = True
    Public Property DisplayPercent() As Boolean
        Get
            Return _DisplayPercent
        End Get
        Set(ByVal Value As Boolean)
            If Value = _DisplayPercent Then Exit Property
            _DisplayPercent = Value
            If Me.Visible Then Invalidate()
        End Set
    End Property
    Public Property UseGradient() As Boolean
        Get
            Return _UseGradient
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _UseGradient Then
                _UseGradient = Value
                If Me.Visible Then Invalidate()
            End If
        End Set
    End Property
    Public Property DrawBorder() As Boolean
        Get
            Return _DrawBorder
        End Get
        Set(ByVal Value As Boolean)
            If _DrawBorder = Value Then Exit Property
            _DrawBorder = Value
            If Me.Visible Then Invalidate()
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Returns TargetColor with each ARGB channel shifted by the given amount and clamped to 0–255.
    ''' For example, R 250 with AddRed 20 gives 255, and R 30 with AddRed -40 gives 0. The Add
    ''' parameters are reused to hold the resulting channel values.
    ''' </summary>
    Friend Function NewColor(ByVal TargetColor As Color, ByVal AddAlpha As Integer, ByVal AddRed As Integer, ByVal AddGreen As Integer, ByVal AddBlue As Integer) As Color

        Dim ColorOp = Function(Origin As Integer, sum As Integer) As Integer

                          Origin = Origin + sum

                          'los colores solo van de 0 a 255 
                          If Origin < 0 Then
                              Origin = 0
                          ElseIf Origin > 255 Then
                              Origin = 255
                          End If

                          Return Origin
                      End Function

        AddAlpha = ColorOp(TargetColor.A, AddAlpha)
        AddRed = ColorOp(TargetColor.R, AddRed)
        AddGreen = ColorOp(TargetColor.G, AddGreen)
        AddBlue = ColorOp(TargetColor.B, AddBlue)

        Dim ReturnColor As Color = Color.FromArgb(AddAlpha, AddRed, AddGreen, AddBlue)
        Return ReturnColor
    End Function

 
    Private Sub CKProgressBar_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Dim BackBrush As Brush = New SolidBrush(BackColor)
        Dim ProgressBarBrush As Brush = New SolidBrush(ProgressbarColor)
        Dim fontBrush As Brush = New SolidBrush(ForeColor)

        ' Both gradients run vertically over the full control height with alpha unchanged. The
        ' background goes from 40 darker at the top to 20 lighter at the bottom, and the bar goes
        ' from 40 lighter at the top to 20 darker at the bottom.
        If UseGradient Then
            Dim GradientStartColor = NewColor(BackColor, 0, 20, 20, 20)
            Dim GradientEndColor = NewColor(BackColor, 0, -40, -40, -40)
            ' The solid brush made above is released before the variable is replaced, so it does
            ' not stay undisposed.
            BackBrush.Dispose()
            BackBrush = New LinearGradientBrush(New Point(0, 0), New Point(0, Height), GradientEndColor, GradientStartColor)
            GradientStartColor = NewColor(ProgressbarColor, 0, 40, 40, 40)
            GradientEndColor = NewColor(ProgressbarColor, 0, -20, -20, -20)
            ProgressBarBrush.Dispose()
            ProgressBarBrush = New LinearGradientBrush(New Point(0, 0), New Point(0, Height), GradientStartColor, GradientEndColor)
        End If

        'Dibujamos el fondo
        e.Graphics.FillRectangle(BackBrush, e.ClipRectangle)

        'Calculamos el ancho de la barra (la anchura máxima del control * valor parcial actual / valor parcial máximo)
        If DrawBorder Then
            ' With a border, the bar is inset by one pixel on each side so it stays inside this
            ' outline.
            e.Graphics.DrawRectangle(SystemPens.ActiveBorder, New Rectangle(0, 0, Me.Width - 1, Me.Height - 1))
        End If

        ' Bar width is (inner width / MaxValue) * Value, computed in Double and then converted to
        ' Integer. A bordered control 102 pixels wide with MaxValue 50 and Value 25 gives (100 /
        ' 50) * 25 = 50 pixels. When MaxValue is 0, Value is also 0, so the product is not a
        ' number and the conversion throws. The Catch then draws a full bar to match the 100%
        ' text.
        Try 'ANTES DE FINALIZAR SE CARGA EL CONTROL PARA CALCULAR SI NO ES MAYOR QUE CERO entonces DIVIDIR Y DA ERROR
            If DrawBorder Then
                e.Graphics.FillRectangle(ProgressBarBrush, New Rectangle(1, 1, (((Me.Width - 2) / MaxValue) * Value), Me.Height - 2))
            Else
                e.Graphics.FillRectangle(ProgressBarBrush, New Rectangle(0, 0, (((Me.Width - 1) / MaxValue) * Value), Me.Height - 1))
            End If
        Catch
            If DrawBorder Then
                e.Graphics.FillRectangle(ProgressBarBrush, New Rectangle(1, 1, (Me.Width - 2), Me.Height - 2))
            Else
                e.Graphics.FillRectangle(ProgressBarBrush, New Rectangle(0, 0, (Me.Width - 1), Me.Height - 1))
            End If
        End Try

        ' With no caption to draw, the brushes are released here because the disposal at the end
        ' is never reached.
        If Not DisplayText AndAlso Not DisplayPercent Then

            BackBrush.Dispose()
            ProgressBarBrush.Dispose()
            fontBrush.Dispose()

            Exit Sub
        End If

        Dim Percent As Integer

        Dim Text As String = ""


        If DisplayText Then
            Text = Me.Text
        End If

        'Si el valor máximo es cero, el % es 100%. Si no, se calcula el % dividiendo el valor parcial entre el valor máximo y multiplicando 100.
        If MaxValue = 0 Then
            Percent = 100
        Else
            ' The Double ratio is converted to Integer with round-half-to-even, so Value 1 of
            ' MaxValue 8 gives 12.5 and shows 12%.
            Percent = (Value / MaxValue) * 100
        End If

        If DisplayPercent Then
            ' A caption of Loading at 40% becomes "Loading (40%)", while an empty caption shows
            ' just "40%".
            If Text <> "" Then
                Text = Text & " (" & Percent & "%)"
            Else
                Text = Text & Percent & "%"
            End If
        End If

        'Formatear la anchura y la altura del texto
        Dim stringFormat As New StringFormat()
        ' Centers the text both horizontally and vertically within the inset rectangle passed to
        ' DrawString.
        stringFormat.LineAlignment = StringAlignment.Center
        stringFormat.Alignment = StringAlignment.Center

        'Mostrando la cadena de caracteres del porcentaje
        e.Graphics.DrawString(Text, Font, fontBrush, New Rectangle(1, 1, Width - 2, Height - 2), stringFormat)
        stringFormat.Dispose()

        'DESECHAR LOS BRUSH USADOS
        BackBrush.Dispose()
        ProgressBarBrush.Dispose()
        fontBrush.Dispose()
    End Sub

    Private Sub CKProgressBar_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The bar width and gradient span depend on the size, so the whole control is repainted
        ' after a resize.
        Invalidate()
    End Sub
End Class
