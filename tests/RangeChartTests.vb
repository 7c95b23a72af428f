' BP_RangeAVGChart: three columns of 110 px, centred at x 105, 215 and 325.
Public Class RangeChartTests
    ' Systolic 90..140 and diastolic 60..100 bands; Mon and Tue have readings, Wed has none.
    Private Shared Function WeekChart(Optional ByVal title As Boolean = False) As BP_RangeAVGChart
        Dim chart As New BP_RangeAVGChart With {.Size = New Size(400, 300), .Sys_UTarget = 140, .Sys_LTarget = 90, .Dia_UTarget = 100, .Dia_LTarget = 60, .ShowTitle = title}
        Assert.True(chart.initializeChart())
        chart.AddPoint("Mon", 150, 90, 120, 60, 30, 45)
        chart.AddPoint("Tue", 150, 90, 120, 60, 30, 45)
        chart.AddPoint("Wed", 150, 90, 0, 60, 30, 0)
        Assert.True(chart.DrawGraph())
        Return chart
    End Function

    <Fact>
    Public Sub PaintShowsPlaceholderUntilInitialized()
        Dim chart As New BP_RangeAVGChart With {.Size = New Size(400, 300)}
        AssertPlaceholderUntil(chart, AddressOf chart.initializeChart)
    End Sub

    <Fact>
    Public Sub DrawGraphDrawsBarsAveragesAndTargetBands()
        Using bmp = Drawn(WeekChart().saveGraph())
            AssertPixel(Color.Blue, bmp, 101, Y(130))       ' Mon systolic bar
            AssertPixel(Color.Blue, bmp, 101, Y(50))        ' Mon diastolic bar
            AssertPixel(Color.Red, bmp, 105, Y(120))        ' Mon systolic average
            AssertPixel(Color.Red, bmp, 105, Y(45))         ' Mon diastolic average
            AssertPixel(Color.Red, bmp, 150, Y(120))        ' line from Mon to Tue
            AssertPixel(Color.Yellow, bmp, 322, Y(130))     ' Wed: averages 0, no bar
            AssertPixel(Color.LightGray, bmp, 300, Y(95))   ' the bands overlap at 90..100
            AssertPixel(Color.Yellow, bmp, 300, Y(70))
            AssertPixel(Color.LightYellow, bmp, 300, Y(190))
        End Using
    End Sub

    <Fact>
    Public Sub HoveringABarShowsItsRange()
        Dim chart = WeekChart()
        Assert.Equal("Maximum:150" & vbCrLf & "Minimum:90" & vbCrLf & "Average:120", Hover(chart, 102, Y(130)).Text)
        Assert.Equal("Maximum:60" & vbCrLf & "Minimum:30" & vbCrLf & "Average:45", Hover(chart, 212, Y(50)).Text)
    End Sub

    <Fact>
    Public Sub ClearDataEmptiesTheChart()
        ' The 20 px title puts the top of the plot at 40, on every DrawGraph.
        Dim chart = WeekChart(True)
        Assert.True(chart.clearData())
        Using bmp = Drawn(chart.saveGraph())
            AssertPixel(Color.LightGreen, bmp, 101, Y(130, , , 40))
        End Using
        chart.AddPoint("Thu", 150, 90, 120, 60, 30, 45)
        Assert.True(chart.DrawGraph())
        Using bmp = Drawn(chart.saveGraph())
            AssertPixel(Color.Blue, bmp, 211, Y(130, , , 40))
            AssertPixel(Color.Yellow, bmp, 101, Y(130, , , 40))
            AssertPixel(Color.LightYellow, bmp, 60, 42)
        End Using
    End Sub

    ' A redraw after a new point keeps the scale at 200 and hovers only the bars drawn last.
    <Fact>
    Public Sub UnfixedScaleRoundsTheLargestMaximumUp()
        Dim chart As New BP_RangeAVGChart With {.Size = New Size(400, 300), .IfFixMaxY = False}
        chart.initializeChart()
        chart.AddPoint("Mon", 187, 100, 150, 0, 0, 0)
        Assert.True(chart.DrawGraph())
        Using bmp = Drawn(chart.saveGraph())
            AssertPixel(Color.Blue, bmp, 211, Y(185, 200))
            AssertPixel(Color.LightYellow, bmp, 211, Y(95, 200))
        End Using
        chart.AddPoint("Tue", 150, 100, 120, 0, 0, 0)
        Assert.True(chart.DrawGraph())
        Using bmp = Drawn(chart.saveGraph())
            AssertPixel(Color.Blue, bmp, 129, Y(185, 200))
        End Using
        Assert.False(Hover(chart, 212, Y(150, 200)).Visible)
        Assert.Equal("Maximum:150" & vbCrLf & "Minimum:100" & vbCrLf & "Average:120", Hover(chart, 296, Y(120, 200)).Text)
    End Sub
End Class
