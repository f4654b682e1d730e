Imports System.Windows

Namespace SeldaroMath
    ''' <summary>
    ''' Shared numeric helpers used by the stroke and stylus-point code. They cover converting
    ''' angles between radians and degrees, division that yields 0 instead of failing, the mean
    ''' and population standard deviation, dropping one smallest and one largest value,
    ''' clamping, and finding y on a line. The stroke straightening test passes its segment
    ''' angles through RemoveMinMaxValue and then StandardDeviation. StandardDeviation relies on
    ''' Average, and Average relies on SafeDivide.
    ''' </summary>
    Class Common
        Friend Shared Function RadToDeg(ByVal r As Double) As Double
            ' Multiplies by 180/π, so π/2 gives 90; DegToRad below applies the reciprocal.
            Return (r * (180 / Math.PI))
        End Function

        Friend Shared Function DegToRad(ByVal d As Double) As Double
            Return (d * (Math.PI / 180))
        End Function

        Friend Shared Function SafeDivide(ByVal dblNumerator As Double, ByVal dblDenominator As Double) As Double
            ' A zero divisor yields 0 rather than infinity or NaN, so an empty array averages
            ' to 0; a zero numerator reaches the same result without dividing.
            If dblNumerator = 0 Or dblDenominator = 0 Then
                Return 0
            Else
                Return dblNumerator / dblDenominator
            End If
        End Function

        Friend Shared Function Average(ByVal dblData() As Double) As Double
            Dim dblSum As Double
            Dim i As Integer

            dblSum = 0
            For i = 0 To dblData.Length - 1
                dblSum = dblSum + dblData(i)
            Next
            Return SafeDivide(dblSum, dblData.Length)
        End Function

        Friend Shared Function StandardDeviation(ByVal dblData() As Double) As Double
            Dim dblAverage As Double
            Dim dblSum As Double
            Dim i As Integer

            dblSum = 0
            If dblData.Length = 0 Then Return 0
            dblAverage = Average(dblData)

            For i = 0 To dblData.Length - 1
                ' Population deviation divides by N, not N-1: for 2, 4, 4, 4, 5, 5, 7, 9 the
                ' mean is 5, the squared differences sum to 32, 32/8 = 4, and the result is 2.
                dblSum = dblSum + Math.Pow(dblData(i) - dblAverage, 2)
            Next

            Return Math.Sqrt(SafeDivide(dblSum, dblData.Length))
        End Function

        Friend Shared Function RemoveMinMaxValue(ByVal data() As Double) As Double()
            If data Is Nothing OrElse data.Length < 4 Then Return data

            ' Sorts the caller's array in place, so the argument comes back reordered; Nothing
            ' or fewer than four values are returned as given and unsorted.
            Array.Sort(data)

            ' Copies indices 1 to Length-2 of the sorted data, dropping exactly one lowest and
            ' one highest value; 12 values give 10.
            Dim trimmedData() As Double = New Double(data.Length - 3) {}
            Array.Copy(data, 1, trimmedData, 0, data.Length - 2)

            Return trimmedData
        End Function

        Friend Shared Function GetValueInRange(ByVal minValue As Double, ByVal value As Double, ByVal maxValue As Double) As Double
            ' Clamps into [minValue, maxValue]; if minValue exceeds maxValue, the result is
            ' always maxValue.
            Return Math.Min(maxValue, Math.Max(minValue, value))
        End Function

        Friend Shared Function GetValueInRange(ByVal minValue As Integer, ByVal value As Integer, ByVal maxValue As Integer) As Integer
            Return Math.Min(maxValue, Math.Max(minValue, value))
        End Function

        Friend Shared Function GetValueInRange(ByVal minValue As Long, ByVal value As Long, ByVal maxValue As Long) As Long
            Return Math.Min(maxValue, Math.Max(minValue, value))
        End Function

        Friend Shared Function GetYvalueOnLine(ByVal pt1 As Point, ByVal pt2 As Point, ByVal x As Double) As Double
            ' A vertical segment has no single y for an x, so the mean of the two y values is
            ' returned; otherwise y is interpolated or extrapolated, e.g. (0,0)-(10,20) at x=5
            ' gives 10.
            If pt1.X = pt2.X Then
                Return (pt2.Y + pt1.Y) / 2 ' return average
            Else
                Return ((pt2.Y - pt1.Y) / (pt2.X - pt1.X)) * (x - pt1.X) + pt1.Y
            End If
        End Function

        Friend Shared Function IsValueInRange(ByVal targetValue As Double, ByVal value1 As Double, ByVal value2 As Double) As Boolean
            ' The order of the two bounds does not matter and both ends are inclusive, so
            ' IsValueInRange(5, 10, 5) is True.
            If value1 < value2 Then
                If (targetValue >= value1) AndAlso (targetValue <= value2) Then Return True
            Else
                If (targetValue >= value2) AndAlso (targetValue <= value1) Then Return True
            End If

            Return False
        End Function
    End Class

End Namespace
