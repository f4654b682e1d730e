Imports System.Windows
Imports System.Windows.Ink
Imports System.Windows.Input
Imports Seldaro.WPF.Controls.Ink.Common.SeldaroMath.Common
Imports System.Windows.Media

''' <summary>
''' Stroke-level helpers built on the stylus-point and maths routines. The straightening path is
''' InterpolateToLine: it first asks CanBeInterpolatedByLine whether the stroke's direction is
''' steady enough, then moves every point onto a vertical, horizontal or sloped line through the
''' first and last points. Other members average coordinates, invert or copy a pen's colour and
''' size, and format a colour as hex text. They also strip consecutive near-duplicate points and
''' decide whether two strokes are copies, comparing pens, sampled points or, for small strokes,
''' bounding boxes.
''' </summary>
Module StrokeExtensions
    'returns the average x coordinate value of all StylusPoints on a Stroke
    <System.Runtime.CompilerServices.Extension()> Public Function AverageX(ByVal s As Stroke) As Double
        If s Is Nothing OrElse _
                s.StylusPoints.Count = 0 Then

            ' Nothing or a stroke without points returns -1 instead of an average.
            Return -1
        Else
            Dim xSum As Double = 0

            For idx As Int32 = 0 To s.StylusPoints.Count - 1
                xSum += s.StylusPoints(idx).X
            Next

            Return xSum / s.StylusPoints.Count
        End If
    End Function

    'returns the average y coordinate value of all StylusPoints on a Stroke
    <System.Runtime.CompilerServices.Extension()> Public Function AverageY(ByVal s As Stroke) As Double
        If s Is Nothing OrElse _
             s.StylusPoints.Count = 0 Then

            Return -1
        Else
            Dim ySum As Double = 0

            For idx As Int32 = 0 To s.StylusPoints.Count - 1
                ySum += s.StylusPoints(idx).Y
            Next

            Return ySum / s.StylusPoints.Count
        End If
    End Function

    'returns True if a Stroke can be interpolated as a straight line (based on a Threshold angle)
    <System.Runtime.CompilerServices.Extension()> Public Function CanBeInterpolatedByLine(ByVal s As Stroke, _
                                                                                           ByVal thresholdAngle As Double) _
    As Boolean
        ' Strokes with fewer than 20 points are never treated as lines.
        If s Is Nothing OrElse _
              s.StylusPoints.Count < 20 Then

            Return False
        End If

        'Not interpolate for short stroke
        Dim pt1 As StylusPoint
        Dim pt2 As StylusPoint
        pt1 = s.StylusPoints.Last
        pt2 = s.StylusPoints.First
        ' The ends must be more than 70 apart in straight-line distance; this guarantees a
        ' non-zero x difference in InterpolateToLine's sloped branch.
        If (pt1.Distance(pt2)) <= 70 Then
            Return False
        End If

        '// calculate number of points
        Dim pointsCount As Int32 = 0
        Dim interestedPoints As New List(Of StylusPoint)
        Dim baseIdx As Int32 = 0
        ' Resamples the stroke: starting with point 0 as base, scans forward to the first
        ' point whose Manhattan distance from the base is at least 17, records it and makes it
        ' the new base, until no later point is far enough or the last point is reached; point
        ' 0 itself is never recorded. Example: points at x = 0, 5, 10, 18, 25, 36 on one row
        ' record 18 and 36.
        Do
            pointsCount = baseIdx + 1

            Do
                If (s.StylusPoints.Item(pointsCount).SimpleMaxDistance(s.StylusPoints.Item(baseIdx))) >= 17 Then
                    interestedPoints.Add(s.StylusPoints.Item(pointsCount))
                    baseIdx = pointsCount
                    Exit Do
                End If

                pointsCount += 1
            Loop While pointsCount <= s.StylusPoints.Count - 1
        Loop While pointsCount < s.StylusPoints.Count - 1

        '// Calculate the angles
        If interestedPoints.Count < 2 Then
            ' Fewer than two recorded points leave no segment to measure, so the stroke is
            ' rejected.
            Return False '20150927 c Shape
        End If

        ' N recorded points give N-1 angles, from pairs 0-1 through (N-2)-(N-1); with exactly
        ' two recorded points the single angle gives a deviation of 0 below, and the stroke
        ' passes for any non-negative threshold.
        Dim angles() As Double = New Double(interestedPoints.Count - 2) {}
        Dim new_angles() As Double

        For idx As Int32 = 0 To interestedPoints.Count - 2
            ' Direction from recorded point idx to idx+1, in degrees within (-180, 180].
            angles(idx) = interestedPoints(idx + 1).Angle_Deg(interestedPoints(idx))

            '// Point 1 to P2 and Point 2 toPoint3  could create a huge diff in angle while it is crossing 180
            '//              * -------- * 
            '//             /             \
            '//  * ------ * --------- * -------- * -------- * -------- * ----------- * ------- *
            '//  Angle       -125         -180      +140        +80        +40          -20        +130

            '// So we do the adjustment on huge cliff of angle
            If angles(idx) < -90 Then
                ' Moving angles below -90 up by 360 shifts the range to (-90, 270], so a
                ' leftward stroke whose segments read 179 and -179 becomes 179 and 181, a
                ' spread of 2 instead of 358.
                angles(idx) += 360  '140
            End If

        Next

        '// Get Stdev (Standard Deviation)
        ' Reduce errors
        If angles.Length > 10 Then
            ' Remove top and bottom outlier and recalculate Standard Deviation
            new_angles = RemoveMinMaxValue(angles)
        Else
            ' Ten or fewer angles are used untrimmed; with more, the single smallest and
            ' largest are dropped first, and that call also sorts angles in place.
            new_angles = angles
        End If

        Dim stdev As Double
        ' Population deviation in degrees, compared directly with thresholdAngle: angles 10,
        ' 12, 14 give about 1.63, so a threshold of 2 accepts the stroke.
        stdev = StandardDeviation(new_angles)
        If stdev <= thresholdAngle Then
            Return True
        Else
            Return False
        End If
    End Function

    'set a Stroke to its interplated values
    <System.Runtime.CompilerServices.Extension()> Public Sub InterpolateToLine(ByVal s As Stroke, _
                                                                               ByVal thresholdAngle As Double)
        ' Strokes failing the line test are left untouched; Nothing also exits here because
        ' the test returns False for it.
        If Not s.CanBeInterpolatedByLine(thresholdAngle) Then Exit Sub

        ' Every rewritten point gets the stroke's highest pressure, so the straightened line
        ' has uniform pressure.
        Dim pressureFactor As Single = s.StylusPoints.Max(Function(x) x.PressureFactor)

        Dim currentPoint As StylusPoint = s.StylusPoints.First
        Dim endPoint As StylusPoint = s.StylusPoints.Last
        ' The vertical test runs before the horizontal one and compares the last point with
        ' the first; a vertical match keeps each point's Y and gives every point the first
        ' point's X.
        If endPoint.IsAlmostVertical(currentPoint, thresholdAngle) = -1 Then ' Is Vertical Line ?
            Dim x As Double = currentPoint.X
            Dim list As New StylusPointCollection

            For idx As Int32 = 0 To s.StylusPoints.Count - 1
                list.Add(New StylusPoint(x, s.StylusPoints(idx).Y) With {.PressureFactor = pressureFactor})
            Next

            s.StylusPoints = list

        ElseIf endPoint.IsAlmostHorizontal(currentPoint, thresholdAngle) = -1 Then ' Is Horizontal Line
            ' Horizontal match: each point keeps its X and takes the first point's Y.
            Dim y As Double = currentPoint.Y
            Dim list As New StylusPointCollection

            For idx As Int32 = 0 To s.StylusPoints.Count - 1
                list.Add(New StylusPoint(s.StylusPoints(idx).X, y) With {.PressureFactor = pressureFactor})
            Next

            s.StylusPoints = list

        Else
            Dim gradient As Double
            ' Slope of the chord from the first to the last point: first (0,0) and last
            ' (100,50) give 0.5, so a point at x=40 moves to y=20.
            gradient = (endPoint.Y - currentPoint.Y) / (endPoint.X - currentPoint.X)
            Dim currentPointAsPoint As New Point(currentPoint.X, currentPoint.Y)
            Dim list As New StylusPointCollection

            For idx As Int32 = 0 To s.StylusPoints.Count - 1
                ' Only X, Y and pressure are carried into the new points; other per-point
                ' values are not copied.
                list.Add(New StylusPoint(s.StylusPoints(idx).X, _
                                        currentPointAsPoint.Y + gradient * _
                                        (s.StylusPoints(idx).X - currentPointAsPoint.X)) _
                                        With {.PressureFactor = pressureFactor})
            Next

            s.StylusPoints = list
        End If
    End Sub

    ' Public Converter function
    ' Convert the color of a DrawingAttributes to its invert color
    <System.Runtime.CompilerServices.Extension()> Public Function InvertColor(ByVal da As DrawingAttributes) As DrawingAttributes
        ' Only Height, Width and colour are set; every other pen setting takes
        ' DrawingAttributes defaults.
        Dim invertedDA As New DrawingAttributes
        With invertedDA
            .Height = da.Height
            .Width = da.Width
            .Color = InvertColor(da.Color)
        End With

        Return invertedDA
    End Function

    'Internal Converter function
    Friend Function InvertColor(ByVal c As Color) As Color
        Dim invertedColor As Color
        ' R, G and B are each subtracted from 255 and alpha is kept, so (A=128, R=10, G=200,
        ' B=0) becomes (128, 245, 55, 255).
        invertedColor = Color.FromArgb(c.A, CByte(255 - c.R), CByte(255 - c.G), CByte(255 - c.B))

        Return invertedColor
    End Function

    'Converts Color to string
    Friend Function ToColorString(ByVal c As Color, ByVal addSharp As Boolean) As String
        If addSharp = True Then
            Return c.ToString()
        Else
            ' Drops the leading '#' of the hex form, so a colour printed as #FF0000FF yields
            ' FF0000FF.
            Return c.ToString.Substring(1)
        End If
    End Function

    ' Remove the duplicated points in a stroke
    Friend Sub RemoveSamePoints(ByRef s As Stroke)
        If s Is Nothing Then Exit Sub
        If s.StylusPoints IsNot Nothing Then
            If s.StylusPoints.Count < 2 Then Exit Sub
            ' Walking backwards keeps the indices of unvisited points valid after RemoveAt;
            ' each point is compared with its current predecessor by Manhattan distance, and
            ' point 0 is never removed. Example: x = 0, 0.05, 0.08, 5 on one row leaves 0 and
            ' 5.
            For idx = s.StylusPoints.Count - 1 To 1 Step -1
                If s.StylusPoints.Item(idx).SimpleMaxDistance(s.StylusPoints.Item(idx - 1)) < 0.1 Then
                    s.StylusPoints.RemoveAt(idx)
                End If
            Next
        End If
    End Sub

    ' Return true if the target stroke is equals to the reference stroke
    Friend Function IsRedundantStroke(ByVal target As Stroke, ByVal reference As Stroke) As Boolean
        ' A stroke is never redundant with itself; Nothing, empty strokes and differing pens
        ' also return False.
        If target Is reference Then Return False
        If target Is Nothing OrElse reference Is Nothing Then Return False
        If target.StylusPoints.Count = 0 OrElse reference.StylusPoints.Count = 0 Then Return False
        If Not EqualValue(target.DrawingAttributes, reference.DrawingAttributes) Then Return False

        If target.StylusPoints.Count = reference.StylusPoints.Count Then
            ' Samples every k-th point, where k is count/40 kept between 1 and 5 and rounded
            ' by CInt to the even neighbour on .5: 100 points give 2.5, so k = 2 and 50
            ' samples; 200 or more points give 5.
            Dim DETECT_PT_COUNT As Integer = CInt(Math.Max(1, Math.Min(5, target.StylusPoints.Count / 40)))
            Dim samePointsCount As Integer = 0
            Dim sampledPointsCount As Integer = 0

            For idx = 0 To target.StylusPoints.Count - 1 Step DETECT_PT_COUNT
                sampledPointsCount += 1
                If StylusPointExtensions.EqualValue(target.StylusPoints(idx), reference.StylusPoints(idx)) Then
                    samePointsCount += 1
                End If
            Next

            ' Every sampled pair must match within EqualValue's tolerance; one miss falls
            ' through to the bounds test rather than returning False.
            If samePointsCount = sampledPointsCount Then
                Return True
            End If
        End If

        ' For some devices, original points will be re-sampled to less or more points,
        ' so we need to detect points count and their bounding to judge two strokes is equal or not
        Dim t_bounds As Rect = target.GetBounds
        Dim MAX_ERR_RATE As Double = 2
        ' Applies only to strokes whose box is at most 2.5 times the pen size each way, e.g.
        ' at most 10 wide for a 4-wide pen; left, top, width and height must then each differ
        ' by less than 2.
        If t_bounds.Width <= target.DrawingAttributes.Width * 2.5 AndAlso t_bounds.Height <= target.DrawingAttributes.Height * 2.5 Then
            Dim r_bounds As Rect = reference.GetBounds

            If Math.Abs(t_bounds.Left - r_bounds.Left) < MAX_ERR_RATE AndAlso
            Math.Abs(t_bounds.Top - r_bounds.Top) < MAX_ERR_RATE AndAlso
            Math.Abs(t_bounds.Width - r_bounds.Width) < MAX_ERR_RATE AndAlso
            Math.Abs(t_bounds.Height - r_bounds.Height) < MAX_ERR_RATE Then
                Return True
            End If
        End If

        Return False
    End Function

    ' Public Clone function
    ' Returns a DrawingAttributes as a New Instance with a shallow copy of only
    ' the Color, Width, and Height of the Drawing Attributes.
    <System.Runtime.CompilerServices.Extension()> _
    Public Function Clone(ByVal da As DrawingAttributes) As DrawingAttributes
        ' Copies only Color, Width and Height into a fresh object; every other setting takes
        ' defaults.
        Dim newDA As New DrawingAttributes
        With newDA
            .Color = da.Color
            .Width = da.Width
            .Height = da.Height
        End With
        Return newDA
    End Function

    ' EqualValue function
    ' Check whether the two drawing attributes is equals
    Friend Function EqualValue(ByVal da1 As DrawingAttributes, ByVal da2 As DrawingAttributes) As Boolean
        If da1 Is Nothing OrElse da2 Is Nothing Then Return False
        ' Full equality is tried first; failing that, equal Width, non-zero heights on both
        ' and equal Color suffice even when heights differ, so width 3 with heights 3 and 6 in
        ' one colour counts as equal.
        If da1.Equals(da2) = True Then Return True

        If da1.Width = da2.Width AndAlso Not da1.Height = 0 AndAlso Not da2.Height = 0 Then
            If da1.Color.Equals(da2.Color) = True Then Return True
        End If

        Return False
    End Function

End Module
