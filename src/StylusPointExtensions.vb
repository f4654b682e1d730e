Imports System.Windows
Imports System.Windows.Input
Imports Seldaro.WPF.Controls.Ink.Common.SeldaroMath.Common

#Region "StylusPoint Extensions"
''' <summary>
''' Geometric helpers on pairs of stylus points, which the stroke code uses to classify and
''' straighten strokes and to spot duplicates. Each two-point method treats pt1 as the start and
''' pt2, the extended instance, as the end, in WPF's y-down coordinates. The near-vertical and
''' near-horizontal tests return -1 for a match and 0 otherwise rather than a Boolean, and
''' compare atan2 angles against a threshold in degrees. Distance is available in a Euclidean
''' form and a cheaper Manhattan form.
''' </summary>
Friend Module StylusPointExtensions
    'returns -1 if a line is almost vertical (based on default threshold angle)
    <System.Runtime.CompilerServices.Extension()> Friend Function IsAlmostVertical(ByVal pt2 As StylusPoint, _
                                                                                   ByVal pt1 As StylusPoint, _
                                                                                   ByVal thresholdAngle As Double) _
    As Double
        'y variation is too small
        If Math.Abs(pt2.Y - pt1.Y) <= 5 Then Return 0

        'x variation is small...should be vertical line
        If Math.Abs(pt2.X - pt1.X) <= 3 Then Return -1

        Dim dblAngle As Double

        dblAngle = Math.Atan2(pt2.Y - pt1.Y, pt2.X - pt1.X)
        dblAngle = RadToDeg(dblAngle)

        ' A rise of 5 or less has already returned 0 and a run of 3 or less has returned -1;
        ' otherwise the segment matches when its absolute angle lies within thresholdAngle of
        ' 90, e.g. (0,0) to (10,100) is about 84.3 and matches for a threshold of 5.7 or more.
        If Math.Abs(Math.Abs(dblAngle) - 90) <= thresholdAngle OrElse Math.Abs(Math.Abs(dblAngle) - 270) <= _
        thresholdAngle Then
            Return -1
        Else
            Return 0
        End If
    End Function

    'returns -1 if all points in a stroke are almost on the same y coordinate (based on default threshold angle)
    <System.Runtime.CompilerServices.Extension()> Friend Function IsAlmostHorizontal(ByVal pt2 As StylusPoint, _
                                                                                     ByVal pt1 As StylusPoint, _
                                                                                     ByVal thresholdAngle As _
                                                                                     Double) As Double
        'x variation is too small
        If Math.Abs(pt2.X - pt1.X) <= 5 Then Return 0

        'y variation is small... should be horizontal line
        If Math.Abs(pt2.Y - pt1.Y) <= 3 Then Return -1

        Dim dblAngle As Double

        dblAngle = Math.Atan2(pt2.Y - pt1.Y, pt2.X - pt1.X)
        dblAngle = RadToDeg(dblAngle)

        ' Mirrors the vertical test with the axes swapped: rightward segments are measured
        ' against 0 and leftward ones against 180, e.g. (0,0) to (-100,10) gives about 174.3,
        ' which is 5.7 from 180.
        If Math.Abs(Math.Abs(dblAngle) - 0) <= thresholdAngle OrElse Math.Abs(Math.Abs(dblAngle) - 180) <= _
        thresholdAngle Then
            Return -1
        Else
            Return 0
        End If
    End Function

    'gets the distance between two points
    <System.Runtime.CompilerServices.Extension()> Friend Function Distance(ByVal pt2 As StylusPoint, _
                                                                            ByVal pt1 As StylusPoint) As Double
        Return Math.Sqrt((pt2.X - pt1.X) ^ 2 + (pt2.Y - pt1.Y) ^ 2)
    End Function

    'gets the faster distance between two points
    <System.Runtime.CompilerServices.Extension()> Friend Function SimpleMaxDistance(ByVal pt2 As StylusPoint, _
                                                                                    ByVal pt1 As StylusPoint) As Double
        ' Manhattan distance with no square root; it is never less than Distance, e.g. an
        ' offset of (3,4) gives 7 against 5.
        Return Math.Abs(pt2.X - pt1.X) + Math.Abs(pt2.Y - pt1.Y)
    End Function


    'gets the gradient of a line of 2 points
    <System.Runtime.CompilerServices.Extension()> Friend Function Gradient(ByVal pt2 As StylusPoint, _
                                                                           ByVal pt1 As StylusPoint) As Double
        ' Equal X returns a large fixed positive value when pt2 has the greater Y, lower on
        ' screen, and a large negative one otherwise, including coincident points.
        If pt2.X = pt1.X Then
            If pt2.Y > pt1.Y Then
                Return Integer.MaxValue / 10
            Else
                Return Integer.MinValue / 10
            End If
        Else
            Return (pt2.Y - pt1.Y) / (pt2.X - pt1.X)
        End If
    End Function

    'returns the angle of an incline (of 2 points) in degrees
    <System.Runtime.CompilerServices.Extension()> Friend Function Angle_Deg(ByVal pt2 As StylusPoint, ByVal pt1 As StylusPoint) As Double
        Dim dblAngle As Double
        ' Direction from pt1 to pt2 in (-180, 180]; with y pointing down, positive angles turn
        ' clockwise on screen, so (0,0) to (0,10) gives 90.
        dblAngle = Math.Atan2(pt2.Y - pt1.Y, pt2.X - pt1.X)
        dblAngle = RadToDeg(dblAngle)
        Return dblAngle
    End Function

    'Converts a StylusPoint to a Point
    <System.Runtime.CompilerServices.Extension()> Friend Function ToPoint(ByVal pt As StylusPoint) As Point
        Dim p As New Point(pt.X, pt.Y)
        Return p
    End Function

    'Converts a StylusPoint with an origin to a Point 
    <System.Runtime.CompilerServices.Extension()> Friend Function ToPoint(ByVal pt As StylusPoint, _
                                                                           ByVal origin As Point) As Point
        ' Offset of the point from origin: (15,20) with origin (10,5) gives (5,15).
        Dim p As New Point(pt.X - origin.X, pt.Y - origin.Y)

        Return p
    End Function

    ' Returns true if the StylePoints are equals
    Friend Function EqualValue(ByVal pt1 As StylusPoint, ByVal pt2 As StylusPoint) As Boolean
        ' Exact equality is tried first; otherwise the summed absolute differences of X, Y and
        ' pressure must stay below 0.1, so differences of 0.03, 0.03 and 0.05 add to 0.11 and
        ' fail.
        If pt1.Equals(pt2) Then Return True
        Dim dist As Double = Math.Abs(pt1.X - pt2.X) + Math.Abs(pt1.Y - pt2.Y) + Math.Abs(pt1.PressureFactor - pt2.PressureFactor)
        Return dist < 0.1
    End Function

End Module
#End Region
