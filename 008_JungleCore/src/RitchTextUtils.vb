''' <summary>
''' Appends text to a RichTextBox with optional foreground colour, background colour and bold, then
''' trims old lines and scrolls. Each AddText overload fills any value the caller leaves out from
''' the control's own ForeColor and BackColor, or non-bold, and hands everything to AppendText.
''' AppendText styles only the newly appended characters and keeps the box short by deleting its
''' first half once it holds more than 21 lines.
''' </summary>
Public Module RitchTextUtils


    Sub AddText(ByVal Control As System.Windows.Forms.RichTextBox, ByVal Text As String)
        AppendText(Control, Text, Control.ForeColor, Control.BackColor, False)
    End Sub
    Sub AddText(ByVal Control As System.Windows.Forms.RichTextBox, ByVal Text As String, ByVal BoolBold As Boolean)
        AppendText(Control, Text, Control.ForeColor, Control.BackColor, BoolBold)
    End Sub

    Sub AddText(ByVal Control As System.Windows.Forms.RichTextBox, ByVal Text As String, ByVal ForegroundColor As System.Drawing.Color)
        AppendText(Control, Text, ForegroundColor, Control.BackColor, False)
    End Sub
    Sub AddText(ByVal Control As System.Windows.Forms.RichTextBox, ByVal Text As String, ByVal ForegroundColor As System.Drawing.Color, ByVal BoolBold As Boolean)
        AppendText(Control, Text, ForegroundColor, Control.BackColor, BoolBold)
    End Sub

    Sub AddText(ByVal Control As System.Windows.Forms.RichTextBox, ByVal Text As String, ByVal ForegroundColor As System.Drawing.Color, ByVal BackgroundColor As System.Drawing.Color)
        AppendText(Control, Text, ForegroundColor, BackgroundColor, False)
    End Sub
    Sub AddText(ByVal Control As System.Windows.Forms.RichTextBox, ByVal Text As String, ByVal ForegroundColor As System.Drawing.Color, ByVal BackgroundColor As System.Drawing.Color, ByVal BoolBold As Boolean)
        AppendText(Control, Text, ForegroundColor, BackgroundColor, BoolBold)
    End Sub

    Sub AppendText(ByVal RitchTextboxControl As System.Windows.Forms.RichTextBox, ByVal text As String, ByVal ForegroundColor As System.Drawing.Color, ByVal BackgroundColor As System.Drawing.Color, ByVal BoolBold As Boolean)

        With RitchTextboxControl
            Dim startindex As Integer = .TextLength

            .AppendText(text)


            ' The new range is formatted only when some requested value differs from the control's
            ' defaults.
            If ForegroundColor <> RitchTextboxControl.ForeColor Or BackgroundColor <> RitchTextboxControl.BackColor Or BoolBold <> RitchTextboxControl.Font.Style.HasFlag(FontStyle.Bold) Then

                Dim stopIndex As Integer = .TextLength
                ' The selection covers exactly the appended characters, from the old length up to
                ' the new length.
                .Select(startindex, stopIndex - startindex)
                If BoolBold = True Then
                    ' This style replaces the base font's whole style, so any italic or underline
                    ' on the control's font is not kept in this range.
                    Dim NewFont As New Drawing.Font(.Font, FontStyle.Bold)
                    .SelectionFont = NewFont
                    NewFont.Dispose()
                Else
                    Dim NewFont As New Drawing.Font(.Font, FontStyle.Regular)
                    .SelectionFont = NewFont
                    NewFont.Dispose()
                End If
                .SelectionColor = ForegroundColor
                .SelectionBackColor = BackgroundColor
                ' Collapsing the selection leaves the caret at the start of the appended text; the
                ' trim below adjusts that caret position.
                .SelectionLength = 0
            End If

            If RitchTextboxControl.Lines.GetUpperBound(0) > 20 Then
                Dim removeLength As Integer = .GetFirstCharIndexFromLine(.Lines.Length \ 2)
                Dim caretIndex As Integer = .SelectionStart
                .Select(0, removeLength)
                .SelectedText = ""
                ' The caret moves back by the number of removed characters, clamped at 0 if it lay
                ' inside the removed part.
                .Select(Math.Max(0, caretIndex - removeLength), 0)

            End If

            .ScrollToCaret()
        End With


    End Sub


End Module
