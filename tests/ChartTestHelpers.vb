' Shared steps of the chart tests: every chart is 400 x 300, so the plot spans x 50..380 and,
' without a legend, y 20..250. The tests run one at a time: libgdiplus text drawing is not
' safe on two threads at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module ChartTestHelpers
    ' The pixel row of value v: 300 - DBoundary at 0, UBoundary at the top of the scale.
    Function Y(ByVal v As Single, Optional ByVal scale As Single = 300, Optional ByVal dBoundary As Single = 50, Optional ByVal uBoundary As Single = 20) As Integer
        Return CInt(300 - dBoundary - v * (300 - uBoundary - dBoundary) / scale)
    End Function

    Function Drawn(ByVal bytes As Byte()) As Bitmap
        Return New Bitmap(New IO.MemoryStream(bytes))
    End Function

    Sub AssertPixel(ByVal expected As Color, ByVal bmp As Bitmap, ByVal x As Integer, ByVal row As Integer)
        Assert.True(expected.ToArgb() = bmp.GetPixel(x, row).ToArgb(), $"({x}, {row}) is {bmp.GetPixel(x, row)}, not {expected}")
    End Sub

    Sub Paint(ByVal chart As UserControl)
        Using bmp As New Bitmap(chart.Width, chart.Height), g As Graphics = Graphics.FromImage(bmp)
            Invoke(chart, "OnPaint", New PaintEventArgs(g, chart.ClientRectangle))
        End Using
    End Sub

    ' Painting shows the "Not Initialized" text until initialize has run, then the chart's bitmap.
    Sub AssertPlaceholderUntil(ByVal chart As UserControl, ByVal initialize As Func(Of Boolean))
        Paint(chart)
        Assert.Contains("Not Initialized", chart.Controls("lblDesc").Text)
        initialize()
        Paint(chart)
        Assert.NotNull(CType(chart.Controls("PictureMain"), PictureBox).Image)
    End Sub

    ' Moves the mouse over PictureMain and returns the hover label.
    Function Hover(ByVal chart As UserControl, ByVal x As Integer, ByVal row As Integer) As Label
        Invoke(chart.Controls("PictureMain"), "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, x, row, 0))
        Return CType(chart.Controls("Label1"), Label)
    End Function

    Private Sub Invoke(ByVal target As Control, ByVal name As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, New Object() {e})
    End Sub
End Module
