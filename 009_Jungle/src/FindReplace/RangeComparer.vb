' Orders text ranges by where they start, comparing the start row first and using the start column
' only to break ties, so a sort puts them in document order.
Namespace FindReplace

    Friend Class RangeComparer
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim X1 As QWhale.Common.IRange = TryCast(x, QWhale.Common.IRange)
            Dim Y1 As QWhale.Common.IRange = TryCast(y, QWhale.Common.IRange)
            ' A null or non-range x returns 1 whatever y is, so such entries sort after real
            ' ranges.
            If X1 Is Nothing Then
                Return 1
            Else
                If Y1 Is Nothing Then
                    Return -1
                Else
                    Dim XResult As Integer
                    Dim YResult As Integer

                    ' The start point's Y is the row. For example, a start of (X=9, Y=2) comes
                    ' before (X=1, Y=3) because row 2 is less than row 3.
                    XResult = X1.StartPoint.Y
                    YResult = Y1.StartPoint.Y

                    If XResult = YResult Then
                        ' Only when both ranges start on the same row does the start column decide
                        ' the order.
                        XResult = X1.StartPoint.X
                        YResult = Y1.StartPoint.X
                        'same row
                        If XResult < YResult Then
                            Return -1
                        ElseIf XResult = YResult Then
                            Return 0
                        ElseIf XResult > YResult Then
                            Return 1
                        End If
                    ElseIf XResult < YResult Then
                        Return -1
                    Else
                        Return 1
                    End If


                End If
            End If

        End Function

    End Class
End Namespace
