''' <summary>
''' A caption with a colour swatch. Clicking the swatch opens the shared colour dialog; picking
''' another colour stores it and raises ColorChanged. Setting Color from code raises nothing.
''' </summary>
Public Class ColorButtonText

    ''' <summary>One dialog for every picker, so its custom colours carry over between them.</summary>
    Public Shared ColorDialog As New ColorDialog With {.FullOpen = True}

    Public Event ColorChanged()

    Public Property Caption As String
        Get
            Return LblCaption.Text
        End Get
        Set(ByVal value As String)
            LblCaption.Text = value
        End Set
    End Property

    Public Property Color As Color
        Get
            Return ButColor.BackColor
        End Get
        Set(ByVal value As Color)
            ButColor.BackColor = value
        End Set
    End Property

    Private Sub ButColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButColor.Click
        ColorDialog.Color = Color
        If ColorDialog.ShowDialog(Me) = DialogResult.OK AndAlso ColorDialog.Color <> Color Then
            Color = ColorDialog.Color
            RaiseEvent ColorChanged()
        End If
    End Sub

End Class
