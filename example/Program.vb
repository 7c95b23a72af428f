' The start of the ChartBox library: one form holding both chart controls, drawn from a week of
' readings. Hover a bar or a point to see its text.
Module Program
    Sub Main()
        ' The two 500 px charts sit at x 0 and x 520, leaving a 20 px gap and ending exactly at
        ' the 1020 px client width.
        Dim form As New Form With {.Text = "ChartBox example", .ClientSize = New Size(1020, 420)}
        Dim range As New BP_RangeAVGChart With {.Location = New Point(0, 0), .Size = New Size(500, 420)}
        Dim scatter As New BP_ScatterAVGChart With {.Location = New Point(520, 0), .Size = New Size(500, 420)}
        form.Controls.Add(range)
        form.Controls.Add(scatter)

        ' Systolic target band 90..140 and diastolic band 60..100, set the same way on both
        ' charts.
        range.Sys_UTarget = 140 : range.Sys_LTarget = 90 : range.Dia_UTarget = 100 : range.Dia_LTarget = 60
        range.ShowTitle = True : range.Title = "Blood pressure, daily range"
        range.XLabel = "Day" : range.YLabel = "mmHg"
        ' Until initializeChart has run, painting shows only the "Not Initialized" text; here it
        ' runs before any point is added.
        range.initializeChart()

        scatter.Sys_UTarget = 140 : scatter.Sys_LTarget = 90 : scatter.Dia_UTarget = 100 : scatter.Dia_LTarget = 60
        scatter.ShowLegend = True
        scatter.SysLegend = "Systolic" : scatter.DiaLegend = "Diastolic"
        scatter.SysAVGLegend = "Systolic average" : scatter.DiaAVGLegend = "Diastolic average"
        scatter.XLabel = "Day" : scatter.YLabel = "mmHg"
        scatter.initializeGraphSheet()

        ' Three readings a day; the range chart gets each day's maximum, minimum and average.
        Dim days() As String = {"Mon", "Tue", "Wed", "Thu", "Fri", "Sat", "Sun"}
        ' Jagged arrays indexed (day)(reading): seven days of three readings each, matched to days
        ' by position.
        Dim sys()() As Single = {New Single() {132, 141, 128}, New Single() {125, 137, 130}, New Single() {146, 151, 139},
            New Single() {122, 129, 133}, New Single() {138, 127, 135}, New Single() {119, 126, 131}, New Single() {143, 136, 129}}
        Dim dia()() As Single = {New Single() {84, 91, 79}, New Single() {78, 88, 82}, New Single() {95, 99, 90},
            New Single() {76, 81, 85}, New Single() {89, 80, 86}, New Single() {72, 79, 83}, New Single() {92, 87, 81}}
        For d As Integer = 0 To days.Length - 1
            For r As Integer = 0 To 2
                ' Readings with the same column label share one column; hovering one shows its
                ' text and value, such as "Mon #1 132".
                scatter.AddPoint(days(d), days(d) & " #" & (r + 1), sys(d)(r), dia(d)(r))
            Next
            ' One average per day, added in column order: Monday's systolic average is (132 + 141
            ' + 128) / 3, about 133.67.
            scatter.AddAVGPoint(sys(d).Average(), dia(d).Average())
            ' Monday gives systolic 141, 128 and 133.67, then diastolic 91, 79 and 84.67.
            range.AddPoint(days(d), sys(d).Max(), sys(d).Min(), sys(d).Average(), dia(d).Max(), dia(d).Min(), dia(d).Average())
        Next
        range.DrawGraph()
        scatter.DrawGraph()
        Application.Run(form)
    End Sub
End Module
