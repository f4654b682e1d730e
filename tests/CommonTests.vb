''' <summary>
''' Tests of SeldaroMath.Common, the part of the library that runs without WPF.
''' </summary>
Public Class CommonTests
    <Fact>
    Public Sub AngleConversionGoesBothWays()
        ' The third argument of Assert.Equal is the number of decimal places compared, so tiny
        ' floating-point error does not fail the test.
        Assert.Equal(90, Common.RadToDeg(Math.PI / 2), 10)
        Assert.Equal(Math.PI, Common.DegToRad(180), 10)
    End Sub

    <Fact>
    Public Sub StatisticsOnSamples()
        ' The mean is 5 and the squared deviations sum to 32; 32 / 8 = 4 and its root is 2, so the
        ' expected value divides by the count, not by the count minus one.
        Assert.Equal(2, Common.StandardDeviation(New Double() {2, 4, 4, 4, 5, 5, 7, 9}), 10)
        Assert.Equal(3, Common.Average(New Double() {1, 2, 3, 6}), 10)
    End Sub

    <Fact>
    Public Sub ZeroDivisorAndEmptySamplesGiveZero()
        ' A zero divisor gives 0 instead of infinity or an exception.
        Assert.Equal(0, Common.SafeDivide(5, 0))
        Assert.Equal(2.5, Common.SafeDivide(5, 2))
        Assert.Equal(0, Common.Average(New Double() {}))
        Assert.Equal(0, Common.StandardDeviation(New Double() {}))
    End Sub

    <Fact>
    Public Sub RemoveMinMaxValueDropsOneLowestAndOneHighestAndSortsItsArgument()
        Dim data() As Double = {5, 1, 9, 1, 7, 9}
        Assert.Equal(New Double() {1, 5, 7, 9}, Common.RemoveMinMaxValue(data))
        ' Checking data afterwards shows that the argument array is sorted in place, and only one
        ' copy of each repeated extreme is removed.
        Assert.Equal(New Double() {1, 1, 5, 7, 9, 9}, data)

        Dim few() As Double = {3, 1, 2}
        ' With three elements, the same array comes back, neither trimmed nor sorted.
        Assert.Same(few, Common.RemoveMinMaxValue(few))
        Assert.Equal(New Double() {3, 1, 2}, few)
        Assert.Null(Common.RemoveMinMaxValue(Nothing))
    End Sub

    <Fact>
    Public Sub GetValueInRangeClamps()
        Assert.Equal(10.0, Common.GetValueInRange(0.0, 12.5, 10.0))
        Assert.Equal(0.0, Common.GetValueInRange(0.0, -3.0, 10.0))
        Assert.Equal(4.5, Common.GetValueInRange(0.0, 4.5, 10.0))
        ' A minimum above the maximum gives the maximum.
        Assert.Equal(3.0, Common.GetValueInRange(8.0, 5.0, 3.0))
    End Sub

    <Fact>
    Public Sub IsValueInRangeIgnoresBoundOrderAndIncludesBothEnds()
        Assert.True(Common.IsValueInRange(7, 5, 10))
        Assert.True(Common.IsValueInRange(7, 10, 5))
        Assert.True(Common.IsValueInRange(5, 10, 5))
        Assert.True(Common.IsValueInRange(10, 10, 5))
        Assert.False(Common.IsValueInRange(10.5, 5, 10))
        Assert.False(Common.IsValueInRange(4.5, 10, 5))
    End Sub

    <Fact>
    Public Sub GetYvalueOnLineInterpolatesAndExtrapolates()
        Dim a As New Point(0, 0), b As New Point(10, 20)
        ' The line through (0,0) and (10,20) has slope 2, so x = 5 gives 10 and x = 15
        ' extrapolates to 30. Swapping the two points gives the same line.
        Assert.Equal(10, Common.GetYvalueOnLine(a, b, 5), 10)
        Assert.Equal(30, Common.GetYvalueOnLine(a, b, 15), 10)
        Assert.Equal(-10, Common.GetYvalueOnLine(b, a, -5), 10)
        ' A vertical segment gives the mean y.
        Assert.Equal(7, Common.GetYvalueOnLine(New Point(3, 4), New Point(3, 10), 99))
    End Sub
End Class
