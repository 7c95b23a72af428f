' BP_ScatterAVGChart: with three columns of 110 px they are centred at x 105, 215 and 325, and
' the average marks of column 0 start at Xb = 101; with one column the centre is 215, Xb 211.
Public Class ScatterChartTests
    Private Shared Function NewChart(ByVal mode As Integer, ParamArray ByVal columns() As String) As BP_ScatterAVGChart
        Dim chart As New BP_ScatterAVGChart With {.Size = New Size(400, 300), .Draw_normal_AVG_type = mode}
        Assert.True(chart.initializeGraphSheet())
        ' One reading in each column, which makes the chart's columns.
        For Each column In columns
            chart.AddPoint(column, "d" & column, 120, 60)
        Next
        Return chart
    End Function

    ' Mode 1, readings in A, B and C (B's systolic above the scale), averages in A and B.
    Private Shared Function ReadingsChart(ByVal legend As Boolean) As BP_ScatterAVGChart
        Dim chart As New BP_ScatterAVGChart With {.Size = New Size(400, 300), .ShowLegend = legend}
        Assert.True(chart.initializeGraphSheet())
        chart.AddPoint("A", "d1", 120, 60)
        chart.AddPoint("B", "d2", 320, 60)
        chart.AddPoint("C", "d3", 120, 60)
        chart.AddAVGPoint(150, 90)
        chart.AddAVGPoint(150, 90)
        chart.AddAVGPoint(0, 0)
        Assert.True(chart.DrawGraph())
        Return chart
    End Function

    <Fact>
    Public Sub PaintShowsPlaceholderUntilInitialized()
        Dim chart As New BP_ScatterAVGChart With {.Size = New Size(400, 300)}
        AssertPlaceholderUntil(chart, AddressOf chart.initializeGraphSheet)
    End Sub

    <Fact>
    Public Sub Mode1DrawsReadingsAveragesAndLegend()
        ' The legend takes 60 more px at the bottom: DBoundary 110.
        Using bmp = Drawn(ReadingsChart(True).saveGraph())
            AssertPixel(Color.Blue, bmp, 106, Y(120, , 110) + 1)   ' systolic dot
            AssertPixel(Color.Green, bmp, 102, Y(60, , 110) + 3)   ' diastolic triangle
            AssertPixel(Color.Blue, bmp, 216, 22)                  ' 320 drawn at the top
            AssertPixel(Color.Red, bmp, 105, Y(150, , 110))        ' systolic average diamond
            AssertPixel(Color.Indigo, bmp, 105, Y(90, , 110))      ' diastolic average square
            AssertPixel(Color.Red, bmp, 150, Y(150, , 110))        ' line from A to B
            AssertPixel(Color.LightYellow, bmp, 325, Y(150, , 110)) ' C has no average
            AssertPixel(Color.Blue, bmp, 54, 256)                  ' legend marks
            AssertPixel(Color.Green, bmp, 51, 281)
            AssertPixel(Color.Red, bmp, 207, 256)
            AssertPixel(Color.Indigo, bmp, 211, 279)
        End Using
    End Sub

    <Fact>
    Public Sub Mode2DrawsWhiskersBesideTheCentre()
        Dim chart = NewChart(2, "A")
        chart.AddAVGPoint(120, 60)
        chart.Add_Max_Min_SYS_Point(180, 90)
        chart.Add_Max_Min_DIA_Point(90, 30)
        Assert.True(chart.DrawGraph())
        Using bmp = Drawn(chart.saveGraph())
            ' Systolic at Xb - 10 = 201, diastolic at Xb + 10 = 221; caps reach 4 px either side.
            AssertPixel(Color.Red, bmp, 199, Y(180))
            AssertPixel(Color.Red, bmp, 201, Y(150))
            AssertPixel(Color.Blue, bmp, 201, Y(120))
            AssertPixel(Color.Green, bmp, 201, Y(105))
            AssertPixel(Color.Green, bmp, 203, Y(90))
            AssertPixel(Color.Red, bmp, 223, Y(90))
            AssertPixel(Color.Red, bmp, 221, Y(75))
            AssertPixel(Color.Blue, bmp, 221, Y(60))
            AssertPixel(Color.Green, bmp, 221, Y(45))
            AssertPixel(Color.Green, bmp, 219, Y(30))
        End Using
    End Sub

    <Fact>
    Public Sub Mode3DrawsHeartRatesAndTheirAverageLine()
        Dim chart = NewChart(3, "A", "B", "C")
        For Each column In {"A", "B", "C"}
            chart.AddPoint_HeartBeat(column, "h" & column, 60)
        Next
        chart.Add_HeartBeatPoint_AVG_Point(90)
        chart.Add_HeartBeatPoint_AVG_Point(90)
        chart.Add_HeartBeatPoint_AVG_Point(0)
        Assert.True(chart.DrawGraph())
        Using bmp = Drawn(chart.saveGraph())
            AssertPixel(Color.LightSeaGreen, bmp, 106, Y(60) + 1)
            AssertPixel(Color.LightYellow, bmp, 106, Y(120) + 1)    ' blood pressure is not drawn
            AssertPixel(Color.DarkBlue, bmp, 103, Y(90) - 2)        ' the X mark
            AssertPixel(Color.DarkBlue, bmp, 107, Y(90) - 2)
            AssertPixel(Color.DarkBlue, bmp, 150, Y(90))            ' line from A to B
            AssertPixel(Color.LightYellow, bmp, 250, Y(90))         ' none from B to C
        End Using
    End Sub

    ' Heart-rate readings alone make the columns of modes 3 and 4.
    <Fact>
    Public Sub Mode3NeedsNoBloodPressureReadings()
        Dim chart = NewChart(3)
        chart.AddPoint_HeartBeat("A", "hA", 60)
        Assert.True(chart.DrawGraph())
        Using bmp = Drawn(chart.saveGraph())
            AssertPixel(Color.LightSeaGreen, bmp, 216, Y(60) + 1)
        End Using
    End Sub

    <Fact>
    Public Sub Mode4DrawsHeartRateWhiskers()
        Dim chart = NewChart(4, "A")
        chart.Add_HeartBeatPoint_AVG_Point(90)
        chart.Add_HeartBeatPoint_Max_Point(120)
        chart.Add_HeartBeatPoint_Min_Point(60)
        Assert.True(chart.DrawGraph())
        Using bmp = Drawn(chart.saveGraph())
            AssertPixel(Color.Red, bmp, 213, Y(120))
            AssertPixel(Color.Red, bmp, 211, Y(105))
            AssertPixel(Color.Blue, bmp, 211, Y(90))
            AssertPixel(Color.Green, bmp, 211, Y(75))
            AssertPixel(Color.Green, bmp, 209, Y(60))
        End Using
    End Sub

    <Fact>
    Public Sub HoveringShowsReadingInBlackAndAverageInRed()
        Dim chart = ReadingsChart(False)
        Dim label = Hover(chart, 105, Y(120))
        Assert.Equal("d1 120", label.Text)
        Assert.Equal(Color.Black, label.ForeColor)
        Hover(chart, 105, Y(150))
        Assert.Equal("150", label.Text)
        Assert.Equal(Color.Red, label.ForeColor)
    End Sub

    <Fact>
    Public Sub ClearDataEmptiesTheChart()
        ' The legend's 60 px are taken once: DBoundary stays 110 on every DrawGraph.
        Dim chart = ReadingsChart(True)
        Assert.True(chart.clearData())
        Using bmp = Drawn(chart.saveGraph())
            AssertPixel(Color.LightGreen, bmp, 106, Y(120, , 110) + 1)
        End Using
        chart.AddPoint("D", "d4", 120, 60)
        Assert.True(chart.DrawGraph())
        Using bmp = Drawn(chart.saveGraph())
            AssertPixel(Color.Blue, bmp, 216, Y(120, , 110) + 1)
            AssertPixel(Color.LightYellow, bmp, 106, Y(120, , 110) + 1)
            AssertPixel(Color.LightYellow, bmp, 105, Y(150, , 110))
            AssertPixel(Color.LightYellow, bmp, 60, Y(0, , 110) - 2)
        End Using
    End Sub

    <Fact>
    Public Sub FixedScaleRedrawKeepsLabelStepAndAveragesAboveIt()
        ' Scale 150: labels every 10 on each call; A and B's averages are above it.
        Dim chart = NewChart(1, "A", "B", "C")
        chart.MaxyDivInteger = 2
        For Each average In {160, 170, 140}
            chart.AddAVGPoint(average, 60)
        Next
        Assert.True(chart.DrawGraph())
        Assert.True(chart.DrawGraph())
        Using bmp = Drawn(chart.saveGraph())
            AssertPixel(Color.Peru, bmp, 60, Y(140, 150))
            AssertPixel(Color.LightYellow, bmp, 60, Y(145, 150))
            AssertPixel(Color.Red, bmp, 212, Y(150, 150) + 3)     ' B is a square, not a diamond
        End Using
        Assert.Equal("170", Hover(chart, 215, Y(150, 150)).Text)
    End Sub

    ' Unfixed, 120 gives a scale of 200 that a redraw after a new column keeps; A's old place
    ' no longer hovers.
    <Fact>
    Public Sub UnfixedRedrawKeepsTheScaleAndHoversTheNewPlaces()
        Dim chart = NewChart(1, "A")
        chart.IfFixMaxY = False
        Assert.True(chart.DrawGraph())
        chart.AddPoint("B", "dB", 120, 60)
        Assert.True(chart.DrawGraph())
        Using bmp = Drawn(chart.saveGraph())
            AssertPixel(Color.Blue, bmp, 298, Y(120, 200) + 1)
        End Using
        Assert.False(Hover(chart, 215, Y(120, 200)).Visible)
        Assert.Equal("dB 120", Hover(chart, 298, Y(120, 200)).Text)
    End Sub

    ' The upper target is cut to the scale only while drawing: a larger scale shows it whole.
    <Fact>
    Public Sub TargetAboveTheScaleIsKeptForALargerScale()
        Dim chart = NewChart(1, "A")
        chart.Sys_UTarget = 160 : chart.Sys_LTarget = 90 : chart.MaxyDivInteger = 2
        Assert.True(chart.DrawGraph())
        chart.MaxyDivInteger = 1
        Assert.True(chart.DrawGraph())
        Using bmp = Drawn(chart.saveGraph())
            AssertPixel(Color.LightBlue, bmp, 60, Y(155))
        End Using
    End Sub

    <Fact>
    Public Sub MaxYIsFixedOrTheNextLeadingDigit()
        Dim chart As New BP_ScatterAVGChart With {.MaxyDivInteger = 2}
        Assert.Equal(150, chart.MaxY(137))
        chart.IfFixMaxY = False
        Assert.Equal(200, chart.MaxY(137))
        Assert.Equal(100, chart.MaxY(95))
    End Sub

    <Fact>
    Public Sub Mode2NeedsMaxAndMinForEveryAverage()
        Dim chart = NewChart(2, "A", "B")
        chart.AddAVGPoint(120, 60)
        chart.AddAVGPoint(120, 60)
        chart.Add_Max_Min_SYS_Point(180, 90)
        chart.Add_Max_Min_DIA_Point(90, 30)
        Assert.False(chart.DrawGraph())
    End Sub
End Class
