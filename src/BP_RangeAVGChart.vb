''' <summary>
''' A Windows Forms user control that draws a chart with one column per data point, each column
''' showing two series (Sys and Dia) as vertical max-to-min bars, average dots joined by lines, and
''' horizontal target bands behind them. initializeChart must run first: it creates the bitmap and
''' drawing tools that every other method draws with. AddPoint appends columns to PDataList and
''' tracks the largest maximum. DrawGraph repaints the whole bitmap and rebuilds HPoint, a map from
''' each bar pixel to its hover text. The Paint handler shows the bitmap in PictureMain, MouseMove
''' looks up HPoint to show that text, and saveGraph returns the bitmap as BMP bytes.
''' </summary>
<Serializable()> _
<ComClass()> _
Public Class BP_RangeAVGChart
    ''' <summary>
    ''' DrawGraph overwrites this with the number of stored points, giving one column per point.
    ''' </summary>
    Private Xscale_Max As UShort = 3 'Xamount of point data
    ''' <summary>
    ''' The top of the y axis in data units, set by MaxY on each DrawGraph call.
    ''' </summary>
    Private Yscale_Max As UShort = 0 'Y max
    Private YData_Max As UShort = 0 'The largest maximum added; DrawGraph rounds it into Yscale_Max.
    Public XGrid As Boolean = True
    Public YGrid As Boolean = True
    ''' <summary>
    ''' Step in data units between y tick labels and horizontal grid lines; with an axis top of 300
    ''' and a step of 20, ticks fall at 0, 20, … 300.
    ''' </summary>
    Public YUnitLabel As UShort = 20
    ''' <summary>
    ''' Pixels per column; YPoint below is pixels per data unit. Both are recomputed by every
    ''' DrawGraph call.
    ''' </summary>
    Private XPoint As Single 'Single Point Interval between XPoint
    Private YPoint As Single
    ''' <summary>
    ''' Margins in pixels between the bitmap edge and the plot area; DrawGraph resets UBoundary to
    ''' 20 and then adds TitleHeight when a title is shown.
    ''' </summary>
    Private UBoundary As Single = 20 'Chart Boundary
    Private DBoundary As Single = 50
    Private LBoundary As Single = 50
    Private RBoundary As Single = 20
    ''' <summary>
    ''' Target bands in data units; each upper/lower pair is painted as a full-width horizontal
    ''' band.
    ''' </summary>
    Public Sys_UTarget As Single
    Public Sys_LTarget As Single
    Public Dia_UTarget As Single
    Public Dia_LTarget As Single
    Public fontSize As Single = 8
    Public AVGPointSize As UShort = 3
    Public RangeBarSize As UShort = 4
    Public ShowBorder As Boolean = True
    Public ShowTitle As Boolean = False
    Public TitleHeight As UShort = 20
    Public TitleFontSize As UShort = 10
    Public Title As String = ""
    Public ShowLegend As Boolean = False

    Public XLabel As String = ""
    Public YLabel As String = ""

    ''' <summary>
    ''' Tells initializeChart whether drawing tools from an earlier call exist and must be disposed.
    ''' </summary>
    Private IfInitializedSheet As Boolean = False
    ''' <summary>
    ''' When True the y axis top is 300 / MaxyDivInteger; when False it is derived from the largest
    ''' maximum added.
    ''' </summary>
    Public IfFixMaxY As Boolean = True

    'Default Color
    Public GridColor As Color = Color.Peru
    Public AxisColor As Color = Color.Black
    Public LabelColor As Color = Color.Black
    Public UnitTitleColor As Color = Color.Black
    Public PicColor As Color = Color.LightGreen
    Public ChartColor As Color = Color.LightYellow

    'Systolic Data Color
    Public Sys_TargetColor As Color = Color.Yellow
    Public Sys_RangeBarColor As Color = Color.Blue
    Public Sys_AVGPointColor As Color = Color.Red

    'DIC Data Color
    Public Dia_TargetColor As Color = Color.Yellow
    Public Dia_RangeBarColor As Color = Color.Blue
    Public Dia_AVGPointColor As Color = Color.Red

    'Over Lapped Target Color
    Public Over_TargetColor As Color = Color.LightGray

    'Title
    Public TitleBackColor As Color = Color.Blue
    Public TitleFontColor As Color = Color.White
    Private oG As Graphics
    Private oGraph As Bitmap
    Private oPen As Pen
    Private oFont As Font
    Private oSolidBrush As SolidBrush

    ''' <summary>
    ''' One column: its x label plus max, min and average for each series; an average of 0 or less
    ''' hides that series in the column.
    ''' </summary>
    Private Structure PointData
        Dim XLabel As String
        Dim Sys_Max As Single
        Dim Sys_Min As Single
        Dim Sys_AVG As Single
        Dim Dia_Max As Single
        Dim Dia_Min As Single
        Dim Dia_AVG As Single
    End Structure

    ''' <summary>
    ''' Maps each bar pixel to its hover text; clearData and each DrawGraph empty it.
    ''' </summary>
    Private HPoint As New Hashtable
    ''' <summary>
    ''' List order is column order, left to right.
    ''' </summary>
    Private PDataList As New List(Of PointData)

    ''' <summary>
    ''' Divisor of the fixed axis top; 2 gives 150, and 7 gives 42.857, which rounds to 43 when
    ''' stored as UShort.
    ''' </summary>
    Public MaxyDivInteger As Single = 1

    ''' <summary>
    ''' Empties points, scale and hover map and clears the bitmap to PicColor; targets, labels and
    ''' colours are kept, so the next DrawGraph draws an empty grid.
    ''' </summary>
    Public Function clearData() As Boolean
        Yscale_Max = 0
        YData_Max = 0
        HPoint.Clear()
        PDataList.Clear()
        oG.Clear(PicColor)
        oG.Flush()
        Me.Invalidate()
        Return True
    End Function

    ''' <summary>
    ''' Returns False if any step throws, because Exit Function leaves the default result.
    ''' </summary>
    Public Function initializeChart() As Boolean
        Try
            ' The bitmap takes the control size at this call; later resizes or fontSize changes
            ' need another call. clearData and DrawGraph use oG, so this must run first.
            ' The drawing tools of an earlier call are released; its bitmap may still be shown.
            If IfInitializedSheet Then oG.Dispose() : oPen.Dispose() : oFont.Dispose() : oSolidBrush.Dispose()
            oGraph = New Bitmap(Me.Width, Me.Height, Imaging.PixelFormat.Format32bppArgb)
            oG = Graphics.FromImage(oGraph)
            oPen = New Pen(Color.Black)
            ' oFont keeps the fontSize in effect at this call.
            oFont = New Font("Verdana", fontSize, FontStyle.Regular)
            oSolidBrush = New SolidBrush(Color.Black)

            ' The picture box covers the whole control at the bitmap's size; DrawGraph measures
            ' with PictureMain's size, and MouseMove matches its e.X/e.Y against HPoint keys in
            ' that same space.
            PictureMain.Left = 0
            PictureMain.Top = 0
            PictureMain.Width = Me.Width
            PictureMain.Height = Me.Height
            oG.Flush()
            Me.Invalidate()
            IfInitializedSheet = True
        Catch ex As Exception
            Exit Function
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Layers are painted back to front: background, title, border, plot area, axis titles, target
    ''' bands, overlap band, y grid, x grid, labels and bars, average dots and lines, and the plot
    ''' frame last. Returns False on any exception. It does not invalidate the control; the Paint
    ''' handler shows the bitmap.
    ''' </summary>
    Public Function DrawGraph() As Boolean
        Try
            ' The title's room is taken from the starting margin on each call.
            UBoundary = 20
            HPoint.Clear()
            PictureMain.BackColor = PicColor
            oSolidBrush.Color = PicColor
            ' Erases the whole bitmap, so nothing from an earlier draw remains.
            oG.FillRectangle(oSolidBrush, 0, 0, PictureMain.Width, PictureMain.Height)


            If ShowTitle Then
                oSolidBrush.Color = TitleBackColor
                oG.FillRectangle(oSolidBrush, 0, 0, PictureMain.Width, TitleHeight)
                UBoundary = UBoundary + TitleHeight
                oSolidBrush.Color = TitleFontColor
                Dim drawFont As New System.Drawing.Font("Arial", TitleFontSize, System.Drawing.FontStyle.Bold)
                Dim XPos As Single = oG.MeasureString(Title, drawFont).Width
                ' Centres the title; with a 300 px wide control and a 100 px wide title, x = 150 -
                ' 50 = 100.
                XPos = PictureMain.Width / 2 - XPos / 2
                Dim YPos As Single = oG.MeasureString(Title, drawFont).Height
                YPos = TitleHeight / 2 - YPos / 2
                oG.DrawString(Title, drawFont, oSolidBrush, XPos, YPos)
                drawFont.Dispose()
            End If

            If ShowBorder Then
                oPen.Color = Color.Black
                oG.DrawRectangle(oPen, 0, 0, PictureMain.Width - 1, PictureMain.Height - 1)
            End If

            oSolidBrush.Color = ChartColor
            ' With a 400x300 control and no title, the plot area is x 50, y 20, width 330, height
            ' 230.
            oG.FillRectangle(oSolidBrush, LBoundary, UBoundary, PictureMain.Width - (LBoundary + RBoundary), PictureMain.Height - (UBoundary + DBoundary))

            Dim TitleFont As New System.Drawing.Font("Arial", 10, System.Drawing.FontStyle.Bold)

            ' Centre of the plot area: (400 - 70) / 2 + 50 = 215, then moved left by half the
            ' label width.
            Dim XPosShift As Single = (PictureMain.Width - (LBoundary + RBoundary)) / 2 + LBoundary
            XPosShift = XPosShift - oG.MeasureString(XLabel, oFont).Width / 2
            oSolidBrush.Color = UnitTitleColor

            If ShowLegend Then
                ' With a legend the x title sits 30 px below the zero line; otherwise it sits 20
                ' px above the bottom edge.
                oG.DrawString(XLabel, TitleFont, oSolidBrush, XPosShift, YAxisPoint(0) + 30)
            Else
                oG.DrawString(XLabel, TitleFont, oSolidBrush, XPosShift, PictureMain.Height - 20)
            End If

            ' The y title is drawn vertically at x = 3; its measured width is used as its height
            ' in vertical layout to centre it.
            Dim YPosShift As Single = (PictureMain.Height - (UBoundary + DBoundary)) / 2 + UBoundary
            YPosShift = YPosShift - oG.MeasureString(YLabel, oFont).Width / 2
            Dim formatLabelY As New System.Drawing.StringFormat
            formatLabelY.FormatFlags = Drawing.StringFormatFlags.DirectionVertical
            oG.DrawString(YLabel, TitleFont, oSolidBrush, 3, YPosShift, formatLabelY)
            TitleFont.Dispose()
            formatLabelY.Dispose()


            Xscale_Max = PDataList.Count
            Yscale_Max = MaxY(YData_Max)

            ' For example, 330 px over 10 points gives 33 px per column, and 230 px over an axis
            ' of 300 gives about 0.767 px per unit.
            XPoint = (PictureMain.Width - (LBoundary + RBoundary)) / Xscale_Max
            YPoint = (PictureMain.Height - (UBoundary + DBoundary)) / Yscale_Max

            ' The band with the higher upper target is painted first, so the other band covers it
            ' where they meet; DrawOverTarget then repaints any overlap.
            If Sys_UTarget > Dia_UTarget Then
                oSolidBrush.Color = Sys_TargetColor
                oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(Sys_UTarget), PictureMain.Width - (LBoundary + RBoundary), YAxisPoint(Sys_LTarget) - YAxisPoint(Sys_UTarget))
                oSolidBrush.Color = Dia_TargetColor
                oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(Dia_UTarget), PictureMain.Width - (LBoundary + RBoundary), YAxisPoint(Dia_LTarget) - YAxisPoint(Dia_UTarget))
            Else
                oSolidBrush.Color = Dia_TargetColor
                oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(Dia_UTarget), PictureMain.Width - (LBoundary + RBoundary), YAxisPoint(Dia_LTarget) - YAxisPoint(Dia_UTarget))
                oSolidBrush.Color = Sys_TargetColor
                oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(Sys_UTarget), PictureMain.Width - (LBoundary + RBoundary), YAxisPoint(Sys_LTarget) - YAxisPoint(Sys_UTarget))
            End If

            DrawOverTarget()

            oSolidBrush.Color = LabelColor

            Dim i As Short
            ' Inclusive loop, so a tick lands on Yscale_Max when it is a multiple of YUnitLabel;
            ' labels are padded to three characters and drawn 28 px left of the axis.
            For i = 0 To Yscale_Max Step YUnitLabel
                If YGrid Then
                    oPen.Color = GridColor
                    oG.DrawLine(oPen, LBoundary, YAxisPoint(i), PictureMain.Width - RBoundary, YAxisPoint(i))
                End If
                oPen.Color = AxisColor
                oG.DrawLine(oPen, LBoundary - 3, YAxisPoint(i), LBoundary, YAxisPoint(i))
                oG.DrawString(i.ToString.Trim.PadLeft(3, " "), oFont, oSolidBrush, LBoundary - 28, YAxisPoint(i) - 6)
            Next

            ' Draws Xscale_Max + 1 vertical lines bounding the columns; each tick runs from the
            ' zero line (Height - DBoundary) to 3 px below it.
            For i = 0 To Xscale_Max
                If XGrid Then
                    oPen.Color = GridColor '保证横坐标压着 grid line
                    oG.DrawLine(oPen, i * XPoint + LBoundary, YAxisPoint(Yscale_Max), i * XPoint + LBoundary, YAxisPoint(0))
                End If
                oPen.Color = AxisColor
                oG.DrawLine(oPen, i * XPoint + LBoundary, YAxisPoint(0), i * XPoint + LBoundary, PictureMain.Height - (DBoundary - 3))
            Next

            For i = 0 To PDataList.Count - 1
                oSolidBrush.Color = LabelColor
                Dim XLabelSize As Single = oG.MeasureString(PDataList.Item(i).XLabel, oFont).Width
                ' Labels are centred in their column at (i + 1) * XPoint + LBoundary - XPoint / 2.
                ' A label wider than its column is drawn only where i mod ceil(width / XPoint) =
                ' 1: a 70 px label in 33 px columns gives 3, so only columns 1, 4, 7 … are
                ' labelled.
                If XLabelSize < XPoint Then
                    oG.DrawString(PDataList.Item(i).XLabel, oFont, oSolidBrush, (i + 1) * XPoint + LBoundary - XPoint / 2 - XLabelSize / 2, YAxisPoint(0) + 6)
                ElseIf (i Mod Math.Ceiling(XLabelSize / XPoint)) = 1 Then
                    oG.DrawString(PDataList.Item(i).XLabel, oFont, oSolidBrush, (i + 1) * XPoint + LBoundary - XPoint / 2 - XLabelSize / 2, YAxisPoint(0) + 6)
                End If


                ' The bar is 2 * RangeBarSize wide, centred in the column, and spans Max down to
                ' Min; each of its pixels is registered for hover text.
                If PDataList.Item(i).Sys_AVG > 0 Then
                    oSolidBrush.Color = Sys_RangeBarColor
                    oG.FillRectangle(oSolidBrush, (i + 1) * XPoint + LBoundary - XPoint / 2 - RangeBarSize, YAxisPoint(PDataList.Item(i).Sys_Max), RangeBarSize * 2, YAxisPoint(PDataList.Item(i).Sys_Min) - YAxisPoint(PDataList.Item(i).Sys_Max))
                    Dim str1 As String = "Maximum:" & PDataList.Item(i).Sys_Max & vbCrLf & "Minimum:" & PDataList.Item(i).Sys_Min & vbCrLf & "Average:" & PDataList.Item(i).Sys_AVG
                    AddHashTable((i + 1) * XPoint + LBoundary - XPoint / 2 - RangeBarSize, YAxisPoint(PDataList.Item(i).Sys_Max), YAxisPoint(PDataList.Item(i).Sys_Min) - YAxisPoint(PDataList.Item(i).Sys_Max), str1)
                End If

                ' Drawn after the Sys bar in the same column; where the two bars share pixels,
                ' AddHashTable keeps the Sys text already stored.
                If PDataList.Item(i).Dia_AVG > 0 Then
                    oSolidBrush.Color = Dia_RangeBarColor
                    oG.FillRectangle(oSolidBrush, (i + 1) * XPoint + LBoundary - XPoint / 2 - RangeBarSize, YAxisPoint(PDataList.Item(i).Dia_Max), RangeBarSize * 2, YAxisPoint(PDataList.Item(i).Dia_Min) - YAxisPoint(PDataList.Item(i).Dia_Max))

                    Dim str1 As String = "Maximum:" & PDataList.Item(i).Dia_Max & vbCrLf & "Minimum:" & PDataList.Item(i).Dia_Min & vbCrLf & "Average:" & PDataList.Item(i).Dia_AVG

                    AddHashTable((i + 1) * XPoint + LBoundary - XPoint / 2 - RangeBarSize, YAxisPoint(PDataList.Item(i).Dia_Max), YAxisPoint(PDataList.Item(i).Dia_Min) - YAxisPoint(PDataList.Item(i).Dia_Max), str1)
                End If

            Next

            ' A second pass puts the dots and lines above every bar; a line joins two columns only
            ' if both averages are positive, so a zero average breaks the line.
            For i = 0 To PDataList.Count - 1
                If PDataList.Item(i).Sys_AVG > 0 Then
                    oSolidBrush.Color = Sys_AVGPointColor
                    oG.FillEllipse(oSolidBrush, (i + 1) * XPoint + LBoundary - XPoint / 2 - AVGPointSize, YAxisPoint(PDataList.Item(i).Sys_AVG) - AVGPointSize, AVGPointSize * 2, AVGPointSize * 2)

                    oPen.Color = Sys_AVGPointColor
                    If i < PDataList.Count - 1 Then
                        If (PDataList.Item(i + 1).Sys_AVG > 0) Then
                            oG.DrawLine(oPen, (i + 1) * XPoint + LBoundary - XPoint / 2, YAxisPoint(PDataList.Item(i).Sys_AVG), (i + 2) * XPoint + LBoundary - XPoint / 2, YAxisPoint(PDataList.Item(i + 1).Sys_AVG))
                        End If
                    End If
                End If
                If PDataList.Item(i).Dia_AVG > 0 Then
                    oSolidBrush.Color = Dia_AVGPointColor
                    oG.FillEllipse(oSolidBrush, (i + 1) * XPoint + LBoundary - XPoint / 2 - AVGPointSize, YAxisPoint(PDataList.Item(i).Dia_AVG) - AVGPointSize, AVGPointSize * 2, AVGPointSize * 2)

                    oPen.Color = Dia_AVGPointColor
                    If i < PDataList.Count - 1 Then
                        If (PDataList.Item(i + 1).Dia_AVG > 0) Then
                            oG.DrawLine(oPen, (i + 1) * XPoint + LBoundary - XPoint / 2, YAxisPoint(PDataList.Item(i).Dia_AVG), (i + 2) * XPoint + LBoundary - XPoint / 2, YAxisPoint(PDataList.Item(i + 1).Dia_AVG))
                        End If
                    End If
                End If
            Next

            ' The frame is drawn last so it shows over the bands and bars.
            oPen.Color = AxisColor
            oG.DrawRectangle(oPen, LBoundary, UBoundary, PictureMain.Width - (LBoundary + RBoundary), PictureMain.Height - (UBoundary + DBoundary))

        Catch ex As Exception
            Exit Function
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Converts a data value to a pixel row, growing upward: with Height 300, margins 20/50 and
    ''' YPoint 0.767, value 0 maps to 250 and 300 maps to 20. Values above the axis top fall above
    ''' the plot area.
    ''' </summary>
    Private Function YAxisPoint(ByVal y As Single) As Single
        YAxisPoint = UBoundary + (PictureMain.Height - (UBoundary + DBoundary) - y * YPoint)
    End Function
    ''' <summary>
    ''' Unfixed case: the leading digit plus one, followed by zeros: 137 becomes "2" &amp; "00" =
    ''' 200, 95 becomes 100, 0 becomes 1. Values from 60000 up give 70000, which overflows UShort;
    ''' DrawGraph catches this and returns False.
    ''' </summary>
    Private Function MaxY(ByVal y As Single) As UShort
        If IfFixMaxY Then
            MaxY = 300 / MaxyDivInteger
        ElseIf Not IfFixMaxY Then
            Dim tmpUint As UShort
            Dim tmpUint2 As UShort
            tmpUint = y
            tmpUint2 = CInt(Mid(tmpUint.ToString, 1, 1))         '第一位
            MaxY = CInt(tmpUint2 + 1 & StrDup(tmpUint.ToString.Length - 1, "0"))
        End If
    End Function

    ''' <summary>
    ''' Handles two partial overlaps. If Sys is 90–140 and Dia is 60–100, Sys's lower edge lies
    ''' inside Dia and Sys's top is higher, so the rows from 100 down to 90 are repainted. A band
    ''' fully inside the other, or equal edges, gets no overlap fill.
    ''' </summary>
    Private Sub DrawOverTarget()
        If (Sys_LTarget < Dia_UTarget AndAlso Sys_LTarget > Dia_LTarget) AndAlso (Sys_UTarget > Dia_UTarget) Then
            oSolidBrush.Color = Over_TargetColor
            oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(Dia_UTarget), PictureMain.Width - (LBoundary + RBoundary), YAxisPoint(Sys_LTarget) - YAxisPoint(Dia_UTarget))
        ElseIf (Dia_LTarget < Sys_UTarget AndAlso Dia_LTarget > Sys_LTarget) AndAlso (Dia_UTarget > Sys_UTarget) Then
            oSolidBrush.Color = Over_TargetColor
            oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(Sys_UTarget), PictureMain.Width - (LBoundary + RBoundary), YAxisPoint(Dia_LTarget) - YAxisPoint(Sys_UTarget))
        End If
    End Sub
    ''' <summary>
    ''' Stores one Point key per pixel of a bar 2 * RangeBarSize wide and h tall, so an 8 x 100 bar
    ''' adds 800 entries. The Single coordinates are rounded when the Point is built, and a height
    ''' of 0 or less adds nothing.
    ''' </summary>
    Private Sub AddHashTable(ByVal x As Single, ByVal y As Single, ByVal h As Single, ByVal str As String)
        For i As UShort = 0 To RangeBarSize * 2 - 1
            For j As Integer = 0 To h - 1
                Dim aPoint As New Point(x + i, y + j)
                If Not HPoint.Contains(aPoint) Then
                    HPoint.Add(aPoint, str)
                End If
            Next
        Next
    End Sub


    Private Sub BP_RangeAVGChart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Shows the bitmap once initializeChart has created it; before that, a full-size label
    ''' explains that there is nothing to show.
    ''' </summary>
    Private Sub BP_RangeAVGChart_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If Not IsNothing(oGraph) Then
            lblDesc.Visible = False
            PictureMain.Image = oGraph
            PictureMain.Visible = True
        Else
            lblDesc.Left = 0
            lblDesc.Top = 0
            lblDesc.Width = Me.Width
            lblDesc.Height = Me.Height
            lblDesc.Text = "BP_RangeAVGChar Control - " & vbCrLf & vbCrLf & "Not Initialized (or) No graph to display"
            lblDesc.TextAlign = ContentAlignment.MiddleCenter
            lblDesc.Visible = True
        End If
    End Sub


    ''' <summary>
    ''' Returns True once the point is stored as the next column on the right; values are kept
    ''' exactly as given.
    ''' </summary>
    Public Function AddPoint(ByVal MXLabel As String, ByVal MSysMax As Single, ByVal MSysMin As Single, ByVal MSysAVG As Single, ByVal MDiaMax As Single, ByVal MDiaMin As Single, ByVal MDiaAVG As Single) As Boolean
        Try

            ' YData_Max tracks the largest maximum seen and is only used when IfFixMaxY is False.
            ' A value too large for UShort throws, the point is not added and the result is False.
            If MSysMax > YData_Max Then
                YData_Max = MSysMax
            End If
            If MDiaMax > YData_Max Then
                YData_Max = MDiaMax
            End If

            Dim MPoint As PointData

            With MPoint
                .XLabel = MXLabel
                .Sys_Max = MSysMax
                .Sys_Min = MSysMin
                .Sys_AVG = MSysAVG
                .Dia_Max = MDiaMax
                .Dia_Min = MDiaMin
                .Dia_AVG = MDiaAVG
            End With
            PDataList.Add(MPoint)

        Catch ex As Exception
            Exit Function
        End Try

        Return True
    End Function

    ''' <summary>
    ''' The lookup needs an exact pixel match; the text appears 26 px below the pointer.
    ''' </summary>
    Private Sub PictureMain_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureMain.MouseMove
        Dim CurPoint As New Point(e.X, e.Y)
        If HPoint.Contains(CurPoint) Then
            Label1.Text = HPoint.Item(CurPoint).ToString
            Label1.Location = New Point(MouseLabelX(e.X, Label1.Width), e.Y + 26)
            Label1.ForeColor = Color.Black
            Label1.Visible = True
        Else
            Label1.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Normally 30 px left of the pointer; if the label would cross the right edge, it moves left
    ''' by the overflow too. For x 380, width 60 and a 400 px wide box, the overflow is 40, giving
    ''' 310.
    ''' </summary>
    Private Function MouseLabelX(ByVal x As UShort, ByVal w As UShort) As Short
        Dim diff As Integer = x + w - PictureMain.Width
        If diff > 0 Then
            MouseLabelX = (x - (30 + diff))
        Else
            MouseLabelX = x - 30
        End If
    End Function
    ''' <summary>
    ''' Writes the current bitmap to a temporary BMP file, reads its bytes back and deletes the
    ''' file; the bytes show whatever DrawGraph last painted, and oGraph must already exist.
    ''' </summary>
    Public Function saveGraph() As Byte()
        Dim filePath As String = My.Computer.FileSystem.GetTempFileName
        oGraph.Save(filePath, System.Drawing.Imaging.ImageFormat.Bmp)
        Dim MBytes As Byte()
        MBytes = My.Computer.FileSystem.ReadAllBytes(filePath)
        My.Computer.FileSystem.DeleteFile(filePath)
        saveGraph = MBytes
    End Function

    Private Sub PictureMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureMain.Click

    End Sub
End Class
