''' <summary>
''' Straightens a slightly wavy pen stroke into a line. Needs WPF, so it runs on Windows only.
''' </summary>
Module Program
    Sub Main()
        ' Thirty points rising to the right with slope 0.5 and a small wave on top.
        Dim points As New StylusPointCollection
        For i As Int32 = 0 To 29
            points.Add(New StylusPoint(10 + i * 10, 20 + i * 5 + 3 * Math.Sin(i * 0.8)))
        Next
        Dim s As New Stroke(points)

        Dim thresholdAngle As Double = 10
        Console.WriteLine("Can be interpolated by a line (threshold " & thresholdAngle & " degrees): " & _
                          s.CanBeInterpolatedByLine(thresholdAngle))

        s.InterpolateToLine(thresholdAngle)

        Console.WriteLine("Points after InterpolateToLine:")
        For Each pt As StylusPoint In s.StylusPoints
            Console.WriteLine("  (" & pt.X.ToString("F1") & ", " & pt.Y.ToString("F1") & ")")
        Next
    End Sub
End Module
