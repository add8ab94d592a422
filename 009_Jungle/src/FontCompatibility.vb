''' <summary>
''' Decides whether a font suits the editor. Courier New and Consolas pass at once. Any other font
''' passes only if drawing a sample string in bold, then italic, then regular changes its width by
''' less than one pixel each time. Any exception gives False.
''' </summary>
Public Class FontCompatibility

    Public Shared Function IsFontCompatible(ByVal Font As Drawing.Font) As Boolean
        Dim eq As Boolean = False
        If Font.Name = "Courier New" Then Return True
        If Font.Name = "Consolas" Then Return True

        Try
            Dim r = TextRenderer.MeasureText("AWXZ_", Font) = TextRenderer.MeasureText("i1l|.", Font)

            Dim f2 As Drawing.Font
            f2 = New Drawing.Font(Font, Drawing.FontStyle.Bold)
            Dim d As Double
            ' MeasureText widths are whole pixels, so D is an integer value. D < 1 means bold drew
            ' exactly as wide as the given font. A width gap of 3 falls through to the ElseIf and
            ' the result is False.
            D = Math.Abs(TextRenderer.MeasureText("  AWXY.i()123.45  ", Font).Width - _
                TextRenderer.MeasureText("  AWXY.i()123.45  ", f2).Width)

            If D < 1 Then
                f2.Dispose()
                f2 = New Drawing.Font(Font, Drawing.FontStyle.Italic)
                D = Math.Abs(TextRenderer.MeasureText("  AWXY.i()123.45  ", Font).Width - _
                    TextRenderer.MeasureText("  AWXY.i()123.45  ", f2).Width)

                Debug.WriteLine("Font Italic: " & D.ToString("00000.00"))
                ' The result is set here in case the regular check below is skipped.
                eq = (D < 1)

                If D < 1 Then
                    f2.Dispose()
                    f2 = New Drawing.Font(Font, Drawing.FontStyle.Regular)
                    D = Math.Abs(TextRenderer.MeasureText("  AWXY.i()123.45  ", Font).Width - _
                        TextRenderer.MeasureText("  AWXY.i()123.45  ", f2).Width)
                    Debug.WriteLine("Font Regular: " & D.ToString("00000.00"))
                    eq = (D < 1)
                End If
            ElseIf D < 5 Then
                ' Both the ElseIf and the Else branch reject the font.
                eq = False
            Else
                eq = False
            End If
            f2.Dispose()
        Catch
            eq = False
        End Try
        Return eq
    End Function
End Class
