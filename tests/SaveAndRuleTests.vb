' What both controls share: saveGraph's file, and AddPoint's limit.
Public Class SaveAndRuleTests
    <Fact>
    Public Sub SaveGraphReturnsAWholeBmp()
        ' Both controls are only initialized and hold no points before saving.
        Dim range As New BP_RangeAVGChart With {.Size = New Size(400, 300)}
        Dim scatter As New BP_ScatterAVGChart With {.Size = New Size(400, 300)}
        range.initializeChart()
        scatter.initializeGraphSheet()
        For Each bytes In {range.saveGraph(), scatter.saveGraph()}
            ' A BMP file starts with the ASCII bytes "BM".
            Assert.Equal("BM", Text.Encoding.ASCII.GetString(bytes, 0, 2))
            Using bmp = Drawn(bytes)
                ' The decoded image matches the control's 400 x 300 size.
                Assert.Equal(New Size(400, 300), bmp.Size)
            End Using
        Next
    End Sub

    ' A value above 65535 is refused and leaves no column: the next point fills the whole plot.
    <Fact>
    Public Sub AddPointRefusesValuesAbove65535()
        Dim range As New BP_RangeAVGChart With {.Size = New Size(400, 300)}
        range.initializeChart()
        ' 70000 is above 65535, so AddPoint returns False and adds nothing.
        Assert.False(range.AddPoint("Mon", 70000, 90, 120, 60, 30, 45))
        range.AddPoint("Tue", 150, 90, 120, 60, 30, 45)
        Dim scatter As New BP_ScatterAVGChart With {.Size = New Size(400, 300)}
        scatter.initializeGraphSheet()
        Assert.False(scatter.AddPoint("Mon", "d1", 70000, 60))
        scatter.AddPoint("Tue", "d2", 120, 60)
        Assert.True(range.DrawGraph())
        Assert.True(scatter.DrawGraph())
        Using bmp = Drawn(range.saveGraph())
            ' With Tue the only column, its bar is at x 211; Y(130) = 250 - 130 * 230 / 300, about
            ' 150.
            AssertPixel(Color.Blue, bmp, 211, Y(130))
        End Using
        Using bmp = Drawn(scatter.saveGraph())
            ' Tue's systolic dot is at x 216, one row below Y(120) = 158.
            AssertPixel(Color.Blue, bmp, 216, Y(120) + 1)
        End Using
    End Sub
End Class
