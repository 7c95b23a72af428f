''' <summary>
''' Draws a chart of readings and their per-column averages into an off-screen bitmap and shows it
''' in a picture box, with hover text for each mark. A caller runs initializeGraphSheet first to
''' create the bitmap and drawing tools, then fills the series through AddPoint, AddPoint_HeartBeat
''' and the average, max and min adders, and then calls DrawGraph. DrawGraph lays out margins, the
''' value scale, the target bands, the grid and the marks for the mode held in Draw_normal_AVG_type.
''' As it draws each mark, it records that mark's pixels and text in HPoint or HPoint_AVG. The Paint
''' handler hands the bitmap to the picture box, MouseMove looks up the pixel under the pointer to
''' show a label, clearData empties every series, and saveGraph returns the bitmap as BMP bytes.
''' </summary>
<Serializable()> _
<ComClass()> _
Public Class BP_ScatterAVGChart
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Xscale_Max is the number of columns and Yscale_Max the value at the top of the plot;
    ''' DrawGraph recomputes both on every call before anything uses them.
    ''' </summary>
    Dim Xscale_Max As UInt16 = 3, Yscale_Max As UInt16 = 0
    ' The largest reading added; DrawGraph rounds it into Yscale_Max.
    Dim YData_Max As UInt16 = 0
    ''' <summary>
    ''' XPoint is the pixel width of one column and YPoint the number of pixels per value unit;
    ''' YAxisPoint and every mark position read them, so they are only meaningful after DrawGraph
    ''' has set them.
    ''' </summary>
    Dim XPoint As Single, YPoint As Single
    ''' <summary>
    ''' Margins in pixels around the plot area; DrawGraph resets UBoundary to 20 and DBoundary to 50
    ''' on each call and then widens them for the title and the legend.
    ''' </summary>
    Dim UBoundary As Single = 20, DBoundary As Single = 50, LBoundary As Single = 50, RBoundary As Single = 20
    ''' <summary>
    ''' YUnitLabel is the value step between Y tick labels; with a fixed scale DrawGraph divides it
    ''' by MaxyDivInteger.
    ''' </summary>
    Public XGrid As Boolean = True, YGrid As Boolean = True, YUnitLabel As UInt16 = 20
    ''' <summary>
    ''' Target bands in value units: DrawGraph shades from each lower target up to its upper target,
    ''' and DrawOverTarget shades where the two bands overlap.
    ''' </summary>
    Public Sys_UTarget, Sys_LTarget, Dia_UTarget, Dia_LTarget As Single
    ''' <summary>
    ''' fontSize is read only by initializeGraphSheet. PointSize is overwritten inside DrawGraph (1,
    ''' 0 or 3) and sets both mark size and hover area; PointSize2 sizes the average marks, the caps
    ''' and their hover squares.
    ''' </summary>
    Public fontSize As Single = 8.0, PointSize As UInt16 = 3, PointSize2 As UInt16 = 4
    ''' <summary>
    ''' When ShowTitle is set, TitleHeight pixels are added to the top margin before the plot is
    ''' placed.
    ''' </summary>
    Public ShowBorder As Boolean = True, ShowTitle As Boolean = False, TitleHeight As UInt16 = 20, TitleFontSize As UInt16 = 10, Title As String = ""
    Public ShowLegend As Boolean = False, SysLegend As String = "", DiaLegend As String = "", SysAVGLegend As String = "", DiaAVGLegend As String = ""
    Public XLabel As String = "", YLabel As String = ""
    ''' <summary>
    ''' Becomes True after the first successful initializeGraphSheet, so that a later call disposes
    ''' the tools it is about to replace.
    ''' </summary>
    Private IfInitializedSheet As Boolean = False
    ''' <summary>
    ''' With IfFixMaxY set, MaxY returns 300 / MaxyDivInteger whatever the data holds; otherwise it
    ''' rounds the largest reading up.
    ''' </summary>
    Public IfFixMaxY As Boolean = True
    ''' <summary>
    ''' Compared with whole numbers in DrawGraph: 1 draws each reading with average lines, 2 draws
    ''' systolic and diastolic averages with max and min whiskers, 3 draws heart-rate readings with
    ''' an average line, and 4 draws heart-rate averages with whiskers.
    ''' </summary>
    Public Draw_normal_AVG_type As Object = 1
    Public GridColor As Color = Color.Peru
    Public AxisColor As Color = Color.Black
    Public LabelColor As Color = Color.Black
    Public UnitTitleColor As Color = Color.Black
    Public PicColor As Color = Color.LightGreen
    Public ChartColor As Color = Color.LightYellow
    Public Sys_TargetColor As Color = Color.LightBlue
    Public Sys_PointColor As Color = Color.Blue
    Public Sys_AVGPointColor As Color = Color.Red
    Public Dia_TargetColor As Color = Color.RosyBrown
    Public Dia_PointColor As Color = Color.Green
    Public Dia_AVGPointColor As Color = Color.Indigo
    Public Over_TargetColor As Color = Color.LightGray
    Public TitleBackColor As Color = Color.Blue
    Public TitleFontColor As Color = Color.White

    ''' <summary>
    ''' oG draws into oGraph; initializeGraphSheet replaces both. clearData and saveGraph use them
    ''' without a check, so they must run after initializeGraphSheet.
    ''' </summary>
    Private oG As Graphics
    Private oGraph As Bitmap
    Private oPen As Pen
    Private oFont As Font
    Private oSolidBrush As SolidBrush

    ''' <summary>
    ''' One reading in a column: the hover text prefix and its two values.
    ''' </summary>
    Private Structure PointData
        Public MDate As String
        Public SysValue As Single
        Public DiaValue As Single

    End Structure
    ''' <summary>
    ''' One heart-rate reading in a column, with its hover text prefix.
    ''' </summary>
    Private Structure HeartBeatPointData
        Public MDate As String
        Public HeartBeatValue As Single
    End Structure
    ''' <summary>
    ''' Readings grouped by X key. Each key becomes one column, numbered in the order that Keys
    ''' yields them.
    ''' </summary>
    Private DrawPoint As New Dictionary(Of String, List(Of PointData))
    Private DrawPoint_HeartBeat As New Dictionary(Of String, List(Of HeartBeatPointData))
    ''' <summary>
    ''' Maps a pixel Point to the hover text of a reading; each DrawGraph fills it anew.
    ''' </summary>
    Private HPoint As New Hashtable

    ''' <summary>
    ''' The average lists are indexed by column position, not by key: entry i is drawn centred in
    ''' column i, so a caller must add them in the same order as the keys.
    ''' </summary>
    Private SysAVGPoint As New List(Of Single)
    Private DiaAVGPoint As New List(Of Single)
    ''' <summary>
    ''' Max and min lists run parallel to the average lists; mode 2 reads index i from each of them
    ''' for every positive average, so they need at least as many entries as their average list.
    ''' </summary>
    Private SysMaxPoint As New List(Of Single)
    Private SysMinPoint As New List(Of Single)
    Private DiaMaxPoint As New List(Of Single)
    Private DiaMinPoint As New List(Of Single)
    Private HeartBeatPoint As New List(Of Single)

    ''' <summary>
    ''' Per-column heart-rate averages, maxima and minima for modes 3 and 4; mode 4 reads the max
    ''' and min at the same index as each positive average.
    ''' </summary>
    Private HeartBeat_AVG_Point As New List(Of Single)
    Private HeartBeat_Max_Point As New List(Of Single)
    Private HeartBeat_Min_Point As New List(Of Single)


    ''' <summary>
    ''' Brushes for the value text beside the whiskers; each is created black, and of the three only
    ''' oSolidBrush_AVG is recoloured (blue) in DrawGraph.
    ''' </summary>
    Private oSolidBrush_AVG As SolidBrush
    Private oSolidBrush_Max As SolidBrush
    Private oSolidBrush_Min As SolidBrush

    ''' <summary>
    ''' Hover texts for average marks, kept apart from HPoint; MouseMove checks HPoint first, so
    ''' where both hold a pixel the reading's text is shown.
    ''' </summary>
    Private HPoint_AVG As New Hashtable
    ''' <summary>
    ''' Divides both the fixed scale top and the fixed label step: with 2, the top is 300 / 2 = 150
    ''' and a YUnitLabel of 20 gives a step of 10.
    ''' </summary>
    Public MaxyDivInteger As Single = 1
    '!--------------------------------------------------------------------------------------------
    '! Function : clearData
    '! Abstract : clear all data.
    '! Input    : 
    '! Output   : True - The action was completed successfully.
    '!            False - The action was not completed successfully.
    '!--------------------------------------------------------------------------------------------
    Public Function clearData() As Boolean
        ' Init
        Yscale_Max = 0
        YData_Max = 0
        ' Resetting YData_Max lets the non-fixed scale be recomputed from new points.
        DrawPoint.Clear()
        HPoint.Clear()
        SysAVGPoint.Clear()
        DiaAVGPoint.Clear()
        HPoint_AVG.Clear()
        ' Paints the whole bitmap in the background colour so the control shows an empty area
        ' after the next Paint.
        oG.Clear(PicColor)
        oG.Flush()


        ' The heart-rate series and the max/min lists are emptied as well, so the next DrawGraph
        ' in any mode starts from no data.
        DrawPoint_HeartBeat.Clear()
        SysMaxPoint.Clear()
        SysMinPoint.Clear()
        DiaMaxPoint.Clear()
        DiaMinPoint.Clear()
        HeartBeatPoint.Clear()
        HeartBeat_AVG_Point.Clear()
        HeartBeat_Max_Point.Clear()
        HeartBeat_Min_Point.Clear()


        Invalidate() ' needed -- draw blank canvas
        Return True
    End Function

    '!--------------------------------------------------------------------------------------------
    '! Function : initializeGraphSheet
    '! Abstract : To initialize basic chart property
    '! Input    :  
    '! Output   : True - The action was completed successfully.
    '!            False - The action was not completed successfully.
    '!--------------------------------------------------------------------------------------------
    Public Function initializeGraphSheet() As Boolean

    ' Any failure, such as a zero Width or Height making the Bitmap constructor throw, returns
    ' False and leaves IfInitializedSheet as it was.
    Try

            ' The drawing tools of an earlier call are released; its bitmap may still be shown.
            If IfInitializedSheet Then oG.Dispose() : oPen.Dispose() : oFont.Dispose() : oSolidBrush.Dispose() : oSolidBrush_AVG.Dispose() : oSolidBrush_Max.Dispose() : oSolidBrush_Min.Dispose()
            ' The bitmap takes the control's current size; if the control is resized later, the
            ' chart keeps the old size until this method runs again.
            oGraph = New Bitmap(Me.Width, Me.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
            oG = Graphics.FromImage(oGraph)

            ' initialize drawing tools used during painting
            oPen = New Pen(Color.Black)
            ' The font size is read only here, so a new fontSize value takes effect on the next
            ' call to this method.
            oFont = New Font("Verdana", fontSize, FontStyle.Regular)
            oSolidBrush = New SolidBrush(Color.Black)

            oSolidBrush_AVG = New SolidBrush(Color.Black)
            oSolidBrush_Max = New SolidBrush(Color.Black)
            oSolidBrush_Min = New SolidBrush(Color.Black)


            ' MouseMove compares picture-box coordinates directly with the pixel coordinates
            ' recorded while drawing, which relies on the box starting at 0,0 with the bitmap's
            ' size.
            PictureMain.Left = 0
            PictureMain.Top = 0
            PictureMain.Width = Me.Width
            PictureMain.Height = Me.Height

            oG.Flush()
            ' Invalidate raises Paint, which puts the new bitmap into PictureMain.
            Invalidate()

            ' allow to draw on sheet
            IfInitializedSheet = True

        Catch ex As Exception

            Return False
        End Try
        Return True       ' indicate success

    End Function

    '!--------------------------------------------------------------------------------------------
    '! Function : BP_ScatterAVGChart_Paint
    '! Abstract : Paint Event
    '! Input    : 
    '!--------------------------------------------------------------------------------------------
    Private Sub BP_ScatterAVGChart_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        ' Once initializeGraphSheet has created a bitmap, it is shown; before that, the label
        ' covers the whole control with a placeholder message instead.
        If Not IsNothing(oGraph) Then
            lblDesc.Visible = False

            ' The picture box is given the bitmap object itself, so what DrawGraph later draws
            ' into oGraph is what the box shows when it repaints.
            PictureMain.Image = oGraph  'replace picturebox with new graph
            PictureMain.Visible = True
        Else
            ' default display if sheeet not initialized or no graph to display
            lblDesc.Left = 0
            lblDesc.Top = 0
            lblDesc.Width = Me.Width
            lblDesc.Height = Me.Height

            lblDesc.Text = "BP_ScatterAVGChart Control - " + vbCrLf + vbCrLf + "Not Initialized (or) No graph to display"
            lblDesc.TextAlign = ContentAlignment.MiddleCenter
            lblDesc.Visible = True
        End If

    End Sub

    '!--------------------------------------------------------------------------------------------
    '! Function : AddPoint
    '! Abstract : To add point to be drawn
    '! Input    :
    '! Output   : True - The action was completed successfully.
    '!            False - The action was not completed successfully.
    '!--------------------------------------------------------------------------------------------
    Public Function AddPoint(ByVal XData As String, ByVal MDate As String, ByVal SysValue As Single, ByVal DiaValue As Single) As Boolean
        ' Returns False only if building or storing the point throws; for example, CUShort of a
        ' value above 65535 overflows, and then the point is not stored.
        Try
            Dim aPoint As PointData
            aPoint.MDate = MDate
            aPoint.SysValue = SysValue
            aPoint.DiaValue = DiaValue

            ' Raises YData_Max to the larger value. The diastolic value is compared only when the
            ' systolic one does not raise the maximum: with a maximum of 130, adding 120/140 sets
            ' it to 140.
            If YData_Max < SysValue Then
                YData_Max = CUShort(SysValue)
            ElseIf YData_Max < DiaValue Then
                YData_Max = CUShort(DiaValue)
            End If
            ' Readings that share an XData key stack in one column in call order; a new key adds a
            ' column after the existing ones.
            If DrawPoint.ContainsKey(XData) Then
                DrawPoint(XData).Add(aPoint)
            Else
                Dim H As New List(Of PointData)
                H.Add(aPoint)
                DrawPoint.Add(XData, H)
            End If
        Catch ex As System.Exception
            Return False
        End Try
        Return True
    End Function

    '!--------------------------------------------------------------------------------------------
    '! Function : AddAVGPoint
    '! Abstract : To add point to be drawn
    '! Input    :
    '! Output   : True - The action was completed successfully.
    '!            False - The action was not completed successfully.
    '!--------------------------------------------------------------------------------------------
    Public Function AddAVGPoint(ByVal SysValue As Single, ByVal DiaValue As Single) As Boolean
        ' Each call appends the averages for the next column: the i-th call feeds column i. Zero
        ' or negative averages still take up their column but are not drawn.
        Try
            SysAVGPoint.Add(SysValue)
            DiaAVGPoint.Add(DiaValue)
        Catch ex As System.Exception
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Appends the systolic max and min for the next column; mode 2 reads them at the same index as
    ''' SysAVGPoint.
    ''' </summary>
    Public Function Add_Max_Min_SYS_Point(ByVal MaxValue As Single, ByVal MinValue As Single) As Boolean
        Try
            SysMaxPoint.Add(MaxValue)
            SysMinPoint.Add(MinValue)
        Catch ex As System.Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Appends the diastolic max and min for the next column, paired by index with DiaAVGPoint in
    ''' mode 2.
    ''' </summary>
    Public Function Add_Max_Min_DIA_Point(ByVal MaxValue As Single, ByVal MinValue As Single) As Boolean
        Try
            DiaMaxPoint.Add(MaxValue)
            DiaMinPoint.Add(MinValue)
        Catch ex As System.Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Appends the heart-rate average for the next column; modes 3 and 4 draw it.
    ''' </summary>
    Public Function Add_HeartBeatPoint_AVG_Point(ByVal HeartBeat_AVG_Value As Single) As Boolean
        Try
            HeartBeat_AVG_Point.Add(HeartBeat_AVG_Value)
        Catch ex As System.Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Paired by index with HeartBeat_AVG_Point; mode 4 draws it as the top of the whisker.
    ''' </summary>
    Public Function Add_HeartBeatPoint_Max_Point(ByVal HeartBeat_Max_Value As Single) As Boolean
        Try
            HeartBeat_Max_Point.Add(HeartBeat_Max_Value)
        Catch ex As System.Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Paired by index with HeartBeat_AVG_Point; mode 4 draws it as the bottom of the whisker.
    ''' </summary>
    Public Function Add_HeartBeatPoint_Min_Point(ByVal HeartBeat_Min_Value As Single) As Boolean
        Try
            HeartBeat_Min_Point.Add(HeartBeat_Min_Value)
        Catch ex As System.Exception
            Return False
        End Try
        Return True
    End Function

    '!--------------------------------------------------------------------------------------------
    '! Function : DrawGraph
    '! Abstract : To draw the point that added
    '! Input    :
    '! Output   : True - The action was completed successfully.
    '!            False - The action was not completed successfully.
    '!--------------------------------------------------------------------------------------------
    Public Function DrawGraph() As Boolean

        ' An exception stops drawing partway and returns False, leaving the bitmap half drawn.
        ' This method never calls Invalidate, so the caller must trigger a repaint to show the
        ' result.
        Try
            ' The title's and the legend's room is taken from the starting margins on each call.
            UBoundary = 20 : DBoundary = 50
            HPoint.Clear() : HPoint_AVG.Clear()
            PictureMain.BackColor = PicColor

            ' Draw final graph
            oSolidBrush.Color = PicColor
            ' The full background is repainted first so that nothing from the previous call
            ' survives.
            oG.FillRectangle(oSolidBrush, 0, 0, PictureMain.Width, PictureMain.Height)
            ' Draw Title
            If ShowTitle Then
                oSolidBrush.Color = TitleBackColor
                oG.FillRectangle(oSolidBrush, 0, 0, PictureMain.Width, Me.TitleHeight)
                UBoundary += TitleHeight

                oSolidBrush.Color = TitleFontColor
                Dim tfont As Font = New Font("Arial", TitleFontSize, FontStyle.Bold)
                Dim tx, ty As Single
                tx = oG.MeasureString(Title, tfont).Width
                ' Centres the title: for a 400 px wide box and a 100 px wide title, tx = 200 - 50
                ' = 150.
                tx = PictureMain.Width / 2 - tx / 2
                ty = oG.MeasureString(Title, tfont).Height
                ' Centres the title vertically in the band: for a height of 20 and text 14 px
                ' tall, ty = 10 - 7 = 3.
                ty = TitleHeight / 2 - ty / 2
                oG.DrawString(Title, tfont, oSolidBrush, tx, ty)
                tfont.Dispose()
            End If

            If ShowLegend Then
                ' Reserves 60 px at the bottom for the legend.
                DBoundary += 60
                ' The legend box starts 54 px above the bottom and is 42 px tall, so it fits
                ' inside the 60 px reserved below the plot.
                Dim LegendY As Short = 48
                oPen.Color = Color.Black
                oG.DrawRectangle(oPen, LBoundary - 3, PictureMain.Height - LegendY - 6, 500, 42)
                oSolidBrush.Color = Sys_PointColor
                ' Two legend rows: the reading marks at the left margin, and the average marks 160
                ' px to the right, each row with its text.
                oG.FillEllipse(oSolidBrush, LBoundary, PictureMain.Height - LegendY, 8, 8)
                Dim LegendFont As Font = New Font("Arial", 10, FontStyle.Regular)
                oSolidBrush.Color = Color.Black
                oG.DrawString(SysLegend, LegendFont, oSolidBrush, LBoundary + 10, PictureMain.Height - LegendY - 4)

                oSolidBrush.Color = Dia_PointColor
                oG.FillPolygon(oSolidBrush, getTriangleArray(LBoundary + 4, PictureMain.Height - LegendY + 26, PointSize2))

                oSolidBrush.Color = Color.Black
                oG.DrawString(DiaLegend, LegendFont, oSolidBrush, LBoundary + 10, PictureMain.Height - LegendY + 18)

                oSolidBrush.Color = Sys_AVGPointColor

                ' getAVGDiamondArray centres the diamond on the point given, so it lines up with
                ' the square drawn below it.
                oG.FillPolygon(oSolidBrush, getAVGDiamondArray(LBoundary + 160, PictureMain.Height - LegendY + 4))

                oSolidBrush.Color = Color.Black
                oG.DrawString(SysAVGLegend, LegendFont, oSolidBrush, LBoundary + 168, PictureMain.Height - LegendY - 4)

                oSolidBrush.Color = Dia_AVGPointColor
                ' The diastolic average legend is a square of side PointSize2 * 2, the same shape
                ' mode 1 uses for that mark.
                oG.FillRectangle(oSolidBrush, LBoundary + 157, PictureMain.Height - LegendY + 23, PointSize2 * 2, PointSize2 * 2)
                oSolidBrush.Color = Color.Black
                oG.DrawString(DiaAVGLegend, LegendFont, oSolidBrush, LBoundary + 168, PictureMain.Height - LegendY + 18)
                LegendFont.Dispose()

            End If
            If ShowBorder Then
                oPen.Color = Color.Black
                oG.DrawRectangle(oPen, 0, 0, PictureMain.Width - 1, PictureMain.Height - 1)
            End If
            oSolidBrush.Color = ChartColor
            ' The plot area background fills the space inside the four margins; YAxisPoint maps
            ' values into exactly this rectangle.
            oG.FillRectangle(oSolidBrush, LBoundary, UBoundary, PictureMain.Width - (LBoundary + RBoundary), PictureMain.Height - (UBoundary + DBoundary))
            Dim xname_font As New Font("Arial", 10, FontStyle.Bold)

            ' Centres the X axis title on the plot width rather than on the whole control.
            Dim xname_left As Single = (PictureMain.Width - (LBoundary + RBoundary)) / 2 + LBoundary
            xname_left -= oG.MeasureString(XLabel, oFont).Width / 2
            oSolidBrush.Color = UnitTitleColor
            ' Without a legend the X title sits 20 px above the bottom edge; with one, it sits 30
            ' px below the plot's bottom edge, YAxisPoint(0), above the legend box.
            If ShowLegend = False Then
                oG.DrawString(XLabel, xname_font, oSolidBrush, xname_left, PictureMain.Height - 20)

            ElseIf ShowLegend = True Then
                oG.DrawString(XLabel, xname_font, oSolidBrush, xname_left, YAxisPoint(0) + 30)
            End If


            ' The Y title is drawn with vertical text at x = 3, centred on the plot height.
            Dim yname_top As Single = (PictureMain.Height - (UBoundary + DBoundary)) / 2 + UBoundary
            yname_top -= oG.MeasureString(YLabel, oFont).Width / 2
            Dim yname_format As New System.Drawing.StringFormat
            yname_format.FormatFlags = StringFormatFlags.DirectionVertical
            oG.DrawString(YLabel, xname_font, oSolidBrush, 3, yname_top, yname_format)
            xname_font.Dispose()
            yname_format.Dispose()


            ' The heart-rate modes also count the AddPoint_HeartBeat columns.
            Xscale_Max = If(Draw_normal_AVG_type > 2, Math.Max(DrawPoint.Count, DrawPoint_HeartBeat.Count), DrawPoint.Count)

            ' The largest reading is rounded on each call, for example 137 to 200, so a second
            ' DrawGraph call keeps the scale.
            Yscale_Max = MaxY(YData_Max)
            ' With a 600 px box, margins of 50 and 20 and 5 columns, each column is (600 - 70) / 5
            ' = 106 px wide.
            XPoint = (PictureMain.Width - (LBoundary + RBoundary)) / Xscale_Max
            ' With a 400 px box, margins of 20 and 50 and a scale top of 300, YPoint = 330 / 300 =
            ' 1.1 px per unit.
            YPoint = (PictureMain.Height - (UBoundary + DBoundary)) / Yscale_Max

            ' Only the upper targets are clamped, so a band never extends above the top of the
            ' plot; they are given back after the bands, so a larger scale shows them whole.
            Dim SysUTarget As Single = Sys_UTarget, DiaUTarget As Single = Dia_UTarget
            If Sys_UTarget > Yscale_Max Then Sys_UTarget = Yscale_Max
            If Dia_UTarget > Yscale_Max Then Dia_UTarget = Yscale_Max

            ' The band with the higher upper target is painted first, so the other band is drawn
            ' over it where they meet.
            If Sys_UTarget > Dia_UTarget Then
                oSolidBrush.Color = Sys_TargetColor
                ' Band height is YAxisPoint(lower) minus YAxisPoint(upper), which is positive
                ' because larger values map higher up; targets 90 and 140 with YPoint 1.1 give 55
                ' px.
                oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(Sys_UTarget), PictureMain.Width - (LBoundary + RBoundary), YAxisPoint(Sys_LTarget) - YAxisPoint(Sys_UTarget))
                oSolidBrush.Color = Dia_TargetColor
                oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(Dia_UTarget), PictureMain.Width - (LBoundary + RBoundary), YAxisPoint(Dia_LTarget) - YAxisPoint(Dia_UTarget))
            Else
                oSolidBrush.Color = Dia_TargetColor
                oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(Dia_UTarget), PictureMain.Width - (LBoundary + RBoundary), YAxisPoint(Dia_LTarget) - YAxisPoint(Dia_UTarget))
                oSolidBrush.Color = Sys_TargetColor
                oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(Sys_UTarget), PictureMain.Width - (LBoundary + RBoundary), YAxisPoint(Sys_LTarget) - YAxisPoint(Sys_UTarget))
            End If
            ' DrawOverTarget runs while the upper targets are still clamped, so the overlap
            ' shading uses the same limits as the bands.
            DrawOverTarget()
            Sys_UTarget = SysUTarget : Dia_UTarget = DiaUTarget

            oSolidBrush.Color = LabelColor
            ' A fixed scale divides the step by MaxyDivInteger too; it must be nonzero, because a
            ' Step of zero never ends this loop.
            For YCount As Short = 0 To Yscale_Max Step If(IfFixMaxY, CUShort(YUnitLabel / MaxyDivInteger), YUnitLabel)

                ' Labels run 0, step, 2 × step, and so on up to Yscale_Max; a top of 300 with step
                ' 20 gives 16 labels and grid lines.
                If YGrid = True Then
                    oPen.Color = GridColor
                    oG.DrawLine(oPen, LBoundary, YAxisPoint(YCount), PictureMain.Width - RBoundary, YAxisPoint(YCount))
                End If
                oPen.Color = AxisColor
                oG.DrawLine(oPen, LBoundary - 3, YAxisPoint(YCount), LBoundary, YAxisPoint(YCount))
                ' Each label is padded to three characters, placed 28 px left of the axis and
                ' raised 6 px to sit level with its tick.
                oG.DrawString(YCount.ToString.Trim.PadLeft(3, " "c), oFont, oSolidBrush, LBoundary - 28, YAxisPoint(YCount) - 6)
            Next

            ' Xscale_Max + 1 vertical lines mark the column edges; the axis ticks reach 3 px below
            ' the plot.
            For XCount As Short = 0 To Xscale_Max
                If XGrid = True Then
                    oPen.Color = GridColor
                    oG.DrawLine(oPen, XCount * XPoint + LBoundary, YAxisPoint(Yscale_Max), XCount * XPoint + LBoundary, YAxisPoint(0))
                End If
                oPen.Color = AxisColor
                oG.DrawLine(oPen, XCount * XPoint + LBoundary, YAxisPoint(0), XCount * XPoint + LBoundary, PictureMain.Height - (DBoundary - 3))

            Next


            Dim label_width As Single, dot As Single

            Dim xxtext As String

            Dim DrawXLabel As Dictionary(Of String, List(Of PointData)).KeyCollection = DrawPoint.Keys
            ' XCount2 is the 1-based column number: column n spans from LBoundary + (n - 1) ×
            ' XPoint to LBoundary + n × XPoint.
            Dim XCount2 As Short = 1
            For Each xxtext In DrawXLabel
                oSolidBrush.Color = LabelColor
                label_width = oG.MeasureString(xxtext, oFont).Width
                ' A label narrower than a column is centred under it. A wider one is drawn only
                ' every k columns, where k = ceil(width / XPoint): a 250 px label in 106 px
                ' columns gives k = 3, so columns 1, 4 and 7.
                If label_width < XPoint Then
                    oG.DrawString(xxtext, oFont, oSolidBrush, XCount2 * XPoint + LBoundary - XPoint / 2 - label_width / 2, YAxisPoint(0) + 6)
                ElseIf XCount2 Mod Math.Ceiling(label_width / XPoint) = 1 Then
                    oG.DrawString(xxtext, oFont, oSolidBrush, XCount2 * XPoint + LBoundary - XPoint / 2 - label_width / 2, YAxisPoint(0) + 6)
                End If


                ' Spreads a column's readings evenly: three readings in a 106 px column give dot =
                ' 26.5, so they sit 26.5, 53 and 79.5 px from the column's left edge.
                dot = XPoint / (DrawPoint(xxtext).Count + 1)

                ' Only mode 1 draws the individual readings; in the other modes this loop still
                ' labels the columns from DrawPoint's keys.
                If Draw_normal_AVG_type = 1 Then


                    ' PointSize 1 makes each reading a circle 4 px across, with a 2 × 2 px hover
                    ' area at its top-left corner.
                    PointSize = 1
                    For yCount As UInt16 = 1 To DrawPoint(xxtext).Count
                        ' A reading is drawn only if both values are non-negative and its MDate is
                        ' not empty; otherwise it leaves a gap in its slot.
                        If DrawPoint(xxtext)(yCount - 1).SysValue >= 0 AndAlso DrawPoint(xxtext)(yCount - 1).DiaValue >= 0 Then

                            oSolidBrush.Color = Sys_PointColor
                            Dim str As String = DrawPoint(xxtext)(yCount - 1).MDate + " " + DrawPoint(xxtext)(yCount - 1).SysValue.ToString
                            If DrawPoint(xxtext)(yCount - 1).MDate <> "" Then

                                ' A value above the scale is pinned to the top edge, while its
                                ' hover text still shows the real value.
                                Select Case DrawPoint(xxtext)(yCount - 1).SysValue > Yscale_Max
                                    Case False
                                        AddHashTable(LBoundary + (dot * yCount + XPoint * (XCount2 - 1)) - PointSize, YAxisPoint(DrawPoint(xxtext)(yCount - 1).SysValue) - PointSize, str)
                                        oG.FillEllipse(oSolidBrush, LBoundary + (dot * yCount + XPoint * (XCount2 - 1)) - PointSize, YAxisPoint(DrawPoint(xxtext)(yCount - 1).SysValue) - PointSize, PointSize * 4, PointSize * 4)
                                    Case True ' Sys value bigger than max

                                        AddHashTable(LBoundary + (dot * yCount + XPoint * (XCount2 - 1)) - PointSize, YAxisPoint(Yscale_Max) - PointSize, str)
                                        oG.FillEllipse(oSolidBrush, LBoundary + (dot * yCount + XPoint * (XCount2 - 1)) - PointSize, YAxisPoint(Yscale_Max) - PointSize, PointSize * 4, PointSize * 4)
                                End Select

                                oSolidBrush.Color = Dia_PointColor
                                str = DrawPoint(xxtext)(yCount - 1).MDate + " " + DrawPoint(xxtext)(yCount - 1).DiaValue.ToString

                                Select Case DrawPoint(xxtext)(yCount - 1).DiaValue > Yscale_Max
                                    Case True
                                        ' The diastolic mark is a triangle of half-size PointSize
                                        ' × 4, here 4 px, centred on the reading's slot.
                                        oG.FillPolygon(oSolidBrush, getTriangleArray(LBoundary + (dot * yCount + XPoint * (XCount2 - 1)), YAxisPoint(Yscale_Max), PointSize * 4))
                                        AddHashTable(LBoundary + (dot * yCount + XPoint * (XCount2 - 1)) - PointSize, YAxisPoint(Yscale_Max) - PointSize, str)
                                    Case False
                                        oG.FillPolygon(oSolidBrush, getTriangleArray(LBoundary + (dot * yCount + XPoint * (XCount2 - 1)), YAxisPoint(DrawPoint(xxtext)(yCount - 1).DiaValue), PointSize * 4))
                                        AddHashTable(LBoundary + (dot * yCount + XPoint * (XCount2 - 1)) - PointSize, YAxisPoint(DrawPoint(xxtext)(yCount - 1).DiaValue) - PointSize, str)
                                End Select

                            End If

                        End If
                    Next
                End If

                XCount2 += 1
            Next

            ' In mode 1 each column's average sits at the column centre. A segment joins
            ' neighbouring averages only when both are positive, so a zero entry breaks the line.
            If Draw_normal_AVG_type = 1 Then
                'SYS圖

                oPen.Color = Color.Red
                oSolidBrush.Color = Color.Red


                For PI As Single = 0 To SysAVGPoint.Count - 1
                    ' Xb is the left corner of the average mark: for column 0 with XPoint 106 and
                    ' PointSize2 4, it is 50 + 53 - 4 = 99.
                    Dim Xb As Single = LBoundary + XPoint * PI + XPoint / 2 - PointSize2


                    If SysAVGPoint(PI) > 0 Then
                        Select Case SysAVGPoint(PI) > Yscale_Max
                            Case False
                                oG.FillPolygon(oSolidBrush, getDiamondArray(Xb, YAxisPoint(SysAVGPoint(PI)), PointSize2))
                                AddAVGHashTable(Xb, YAxisPoint(SysAVGPoint(PI)) - PointSize2, SysAVGPoint(PI).ToString)
                            Case True
                                ' A systolic average above the scale is drawn as a square pinned
                                ' to the top, rather than a diamond.
                                oG.FillRectangle(oSolidBrush, Xb, YAxisPoint(Yscale_Max) - PointSize2, PointSize2 * 2, PointSize2 * 2)
                                AddAVGHashTable(Xb, YAxisPoint(Yscale_Max) - PointSize2, SysAVGPoint(PI).ToString)
                        End Select

                    End If
                    If PI < SysAVGPoint.Count - 1 Then
                        If SysAVGPoint(PI) > 0 AndAlso SysAVGPoint(PI + 1) > 0 Then
                            ' Only the line is clamped to the top of the scale; the list keeps the value.
                            oG.DrawLine(oPen, Xb + PointSize2, YAxisPoint(Math.Min(SysAVGPoint(PI), Yscale_Max)), Xb + XPoint, YAxisPoint(Math.Min(SysAVGPoint(PI + 1), Yscale_Max)))
                        End If
                    End If


                Next
                'DIA圖
                oPen.Color = Dia_AVGPointColor
                oSolidBrush.Color = Dia_AVGPointColor
                ' The diastolic line is drawn before each square, so the squares sit on top of the
                ' line.
                For PI As Single = 0 To DiaAVGPoint.Count - 1

                    Dim Xb As Single = LBoundary + XPoint * PI + XPoint / 2 - PointSize2
                    If PI < DiaAVGPoint.Count - 1 Then
                        If DiaAVGPoint(PI) > 0 AndAlso DiaAVGPoint(PI + 1) > 0 Then
                            oG.DrawLine(oPen, Xb + PointSize2, YAxisPoint(Math.Min(DiaAVGPoint(PI), Yscale_Max)), Xb + XPoint, YAxisPoint(Math.Min(DiaAVGPoint(PI + 1), Yscale_Max)))
                        End If
                    End If

                    If DiaAVGPoint(PI) > 0 Then
                        Select Case DiaAVGPoint(PI) > Yscale_Max
                            Case False
                                oG.FillRectangle(oSolidBrush, Xb, YAxisPoint(DiaAVGPoint(PI)) - PointSize2, PointSize2 * 2, PointSize2 * 2)
                                AddAVGHashTable(Xb, YAxisPoint(DiaAVGPoint(PI)) - PointSize2, DiaAVGPoint(PI).ToString)
                            Case True
                                oG.FillRectangle(oSolidBrush, Xb, YAxisPoint(Yscale_Max) - PointSize2, PointSize2 * 2, PointSize2 * 2)
                        End Select
                    End If
                Next
            End If
            ' Add for Max and Min Label
            oSolidBrush_AVG.Color = Color.Blue



            ' Mode 2 offsets the diastolic whisker 10 px right of Xb and the systolic one 10 px
            ' left, so both fit in one column; max is red, min green, and the average blue, drawn
            ' last.
            If Draw_normal_AVG_type = 2 Then
                ' Draw Dia first
                oSolidBrush.Color = Dia_AVGPointColor
                For PI As Short = 0 To DiaAVGPoint.Count - 1
                    Dim Xb As Single = LBoundary + XPoint * PI + XPoint / 2 - PointSize2


                    If DiaAVGPoint(PI) > 0 Then
                        ' With PointSize 0, getPointDiamondArray returns four equal corners, so
                        ' the max and min diamonds draw nothing visible and only the caps show.
                        PointSize = 0

                        ' Draw Max Point
                        oSolidBrush.Color = Color.Red

                        oG.FillPolygon(oSolidBrush, getPointDiamondArray(Xb, YAxisPoint(DiaMaxPoint(PI)), 10))
                        oSolidBrush.Color = Color.Red
                        oG.FillPolygon(oSolidBrush, getCapArray_right(Xb, YAxisPoint(DiaMaxPoint(PI)), 10))
                        oSolidBrush.Color = Color.Red
                        oG.FillPolygon(oSolidBrush, getCapArray_left(Xb, YAxisPoint(DiaMaxPoint(PI)), 10))
                        oPen.Color = Color.Red
                        ' oPen keeps width 2 after this, including for the final frame and for
                        ' later calls, since nothing sets it back.
                        oPen.Width = 2
                        oG.DrawLine(oPen, Xb + 10, YAxisPoint(DiaAVGPoint(PI)) + PointSize - 3, Xb + 10, YAxisPoint(DiaMaxPoint(PI)))
                        ' The max value text sits 20 px right of Xb (PointSize2 × 5) and is raised
                        ' by 16 value units (PointSize2 × 4 inside YAxisPoint), so its pixel
                        ' offset depends on YPoint.
                        oG.DrawString(DiaMaxPoint(PI), oFont, oSolidBrush_Max, Xb + PointSize2 * 5, YAxisPoint(DiaMaxPoint(PI) + (PointSize2 * 4)))

                        ' Draw Min Point
                        PointSize = 0
                        oSolidBrush.Color = Color.Green

                        oG.FillPolygon(oSolidBrush, getPointDiamondArray(Xb, YAxisPoint(DiaMinPoint(PI)), 10))
                        oSolidBrush.Color = Color.Green
                        oG.FillPolygon(oSolidBrush, getCapArray_right(Xb, YAxisPoint(DiaMinPoint(PI)), 10))
                        oSolidBrush.Color = Color.Green
                        oG.FillPolygon(oSolidBrush, getCapArray_left(Xb, YAxisPoint(DiaMinPoint(PI)), 10))
                        oPen.Color = Color.Green
                        oG.DrawLine(oPen, Xb + 10, YAxisPoint(DiaAVGPoint(PI)) - PointSize + 3, Xb + 10, YAxisPoint(DiaMinPoint(PI)))
                        oG.DrawString(DiaMinPoint(PI), oFont, oSolidBrush_Min, Xb + PointSize2 * 5, YAxisPoint(DiaMinPoint(PI) - 0))


                        ' Draw AVG Point last, so that it is not covered by the Min Point

                        oSolidBrush.Color = Color.Blue
                        ' PointSize 3 makes the average diamond 6 px wide, centred 10 px right of
                        ' Xb; its hover square is 8 × 8 px starting at Xb.
                        PointSize = 3
                        oG.FillPolygon(oSolidBrush, getPointDiamondArray(Xb, YAxisPoint(DiaAVGPoint(PI)), 10))
                        AddAVGHashTable(Xb, YAxisPoint(DiaAVGPoint(PI)) - PointSize2, DiaAVGPoint(PI).ToString)
                        ' Math.Round rounds halves to even, so an average of 136.5 is labelled 136
                        ' and 137.5 is labelled 138.
                        oG.DrawString(Math.Round(DiaAVGPoint(PI)), oFont, oSolidBrush_AVG, Xb + PointSize2 * 5, YAxisPoint(DiaAVGPoint(PI) + (PointSize2 * 2)))


                    End If

                Next
                oSolidBrush.Color = Sys_AVGPointColor
                ' The systolic pass mirrors the diastolic one, using shift -10 so its marks sit
                ' left of centre.
                For PI As Short = 0 To SysAVGPoint.Count - 1
                    Dim Xb As Single = LBoundary + XPoint * PI + XPoint / 2 - PointSize2
                    PointSize = 0
                    If SysAVGPoint(PI) > 0 Then
                        PointSize = 0

                        ' Draw Max Point
                        oSolidBrush.Color = Color.Red

                        oG.FillPolygon(oSolidBrush, getPointDiamondArray(Xb, YAxisPoint(SysMaxPoint(PI)), -10))

                        oSolidBrush.Color = Color.Red
                        oG.FillPolygon(oSolidBrush, getCapArray_right(Xb, YAxisPoint(SysMaxPoint(PI)), -10))

                        oSolidBrush.Color = Color.Red
                        oG.FillPolygon(oSolidBrush, getCapArray_left(Xb, YAxisPoint(SysMaxPoint(PI)), -10))

                        oPen.Color = Color.Red
                        oPen.Width = 2
                        oG.DrawLine(oPen, Xb - 10, YAxisPoint(SysAVGPoint(PI)) + PointSize - 3, Xb - 10, YAxisPoint(SysMaxPoint(PI)))


                        ' The systolic value texts start 40 px left of Xb so they stay clear of
                        ' the diastolic whisker on the right.
                        oG.DrawString(SysMaxPoint(PI), oFont, oSolidBrush_Max, Xb - (PointSize2 * 5) * 2, YAxisPoint(SysMaxPoint(PI) + (PointSize2 * 4)))

                        ' Draw Min Point
                        PointSize = 0
                        oSolidBrush.Color = Color.Green

                        oG.FillPolygon(oSolidBrush, getPointDiamondArray(Xb, YAxisPoint(SysMinPoint(PI)), -10))

                        oSolidBrush.Color = Color.Green
                        oG.FillPolygon(oSolidBrush, getCapArray_right(Xb, YAxisPoint(SysMinPoint(PI)), -10))

                        oSolidBrush.Color = Color.Green
                        oG.FillPolygon(oSolidBrush, getCapArray_left(Xb, YAxisPoint(SysMinPoint(PI)), -10))

                        oPen.Color = Color.Green
                        oG.DrawLine(oPen, Xb - 10, YAxisPoint(SysAVGPoint(PI)) - PointSize + 3, Xb - 10, YAxisPoint(SysMinPoint(PI)))


                        ' back part
                        oG.DrawString(SysMinPoint(PI), oFont, oSolidBrush_Min, Xb - (PointSize2 * 5) * 2, YAxisPoint(SysMinPoint(PI) - (0)))


                        ' Draw AVG Point last, so that it is not covered by the Min Point


                        oSolidBrush.Color = Color.Blue
                        PointSize = 3
                        oG.FillPolygon(oSolidBrush, getPointDiamondArray(Xb, YAxisPoint(SysAVGPoint(PI)), -10))

                        AddAVGHashTable(Xb, YAxisPoint(SysAVGPoint(PI)) - PointSize2, SysAVGPoint(PI).ToString)
                        'back part
                        oG.DrawString(Math.Round(SysAVGPoint(PI)), oFont, oSolidBrush_AVG, Xb - (PointSize2 * 5) * 2, YAxisPoint(SysAVGPoint(PI) + (PointSize2 * 2)))

                    End If


                Next
            End If

            ' Mode 3 draws heart-rate readings per column, in the same way mode 1 draws
            ' blood-pressure readings, plus an average line with cross-shaped marks.
            If Draw_normal_AVG_type = 3 Then

                oSolidBrush.Color = Sys_AVGPointColor

                Dim DrawXLabel_HeartBeat As Dictionary(Of String, List(Of HeartBeatPointData)).KeyCollection = DrawPoint_HeartBeat.Keys
                ' The column counter restarts at 1, so these labels are drawn over the ones from
                ' DrawPoint's keys.
                XCount2 = 1
                ' Heart-rate columns line up with the readings' columns when both use the same
                ' keys in the same order.
                For Each hbtext As String In DrawXLabel_HeartBeat
                    oSolidBrush.Color = LabelColor
                    label_width = oG.MeasureString(hbtext, oFont).Width
                    If label_width < XPoint Then

                        oG.DrawString(hbtext, oFont, oSolidBrush, XCount2 * XPoint + LBoundary - XPoint / 2 - label_width / 2, YAxisPoint(0) + 6)
                    ElseIf XCount2 Mod Math.Ceiling(label_width / XPoint) = 1 Then
                        oG.DrawString(hbtext, oFont, oSolidBrush, XCount2 * XPoint + LBoundary - XPoint / 2 - label_width / 2, YAxisPoint(0) + 6)
                    End If
                    ' Spreads the heart-rate readings across the column in the same way as mode 1:
                    ' XPoint / (count + 1) apart.
                    dot = XPoint / (DrawPoint_HeartBeat(hbtext).Count + 1)
                    PointSize = 1
                    For yCount As UInt16 = 1 To DrawPoint_HeartBeat(hbtext).Count
                        ' Negative heart-rate values are skipped, leaving their slot empty.
                        If DrawPoint_HeartBeat(hbtext)(yCount - 1).HeartBeatValue >= 0 Then
                            oSolidBrush.Color = Color.LightSeaGreen

                            oG.FillEllipse(oSolidBrush, LBoundary + (dot * yCount + XPoint * (XCount2 - 1)) - PointSize, YAxisPoint(DrawPoint_HeartBeat(hbtext)(yCount - 1).HeartBeatValue) - PointSize, PointSize * 4, PointSize * 4)
                            Dim str As String = DrawPoint_HeartBeat(hbtext)(yCount - 1).MDate + " " + DrawPoint_HeartBeat(hbtext)(yCount - 1).HeartBeatValue.ToString
                            AddHashTable(LBoundary + (dot * yCount + XPoint * (XCount2 - 1)) - PointSize, YAxisPoint(DrawPoint_HeartBeat(hbtext)(yCount - 1).HeartBeatValue) - PointSize, str)

                        End If
                    Next

                    XCount2 += 1
                Next

                oPen.Color = Color.DarkBlue
                ' Each positive average is a 4 × 4 px cross centred at Xb + PointSize2, joined to
                ' the next positive average by a dark blue line.
                For PI As Single = 0 To HeartBeat_AVG_Point.Count - 1
                    Dim Xb As Single = LBoundary + XPoint * PI + XPoint / 2 - PointSize2
                    If PI < HeartBeat_AVG_Point.Count - 1 Then
                        If HeartBeat_AVG_Point(PI) > 0 AndAlso HeartBeat_AVG_Point(PI + 1) > 0 Then
                            oG.DrawLine(oPen, Xb + PointSize2, YAxisPoint(HeartBeat_AVG_Point(PI)), Xb + XPoint, YAxisPoint(HeartBeat_AVG_Point(PI + 1)))
                        End If

                    End If
                    If HeartBeat_AVG_Point(PI) > 0 Then
                        oG.DrawLine(oPen, Xb + PointSize2 - 2, YAxisPoint(HeartBeat_AVG_Point(PI)) - 2, Xb + PointSize2 + 2, YAxisPoint(HeartBeat_AVG_Point(PI)) + 2)
                        oG.DrawLine(oPen, Xb + PointSize2 - 2, YAxisPoint(HeartBeat_AVG_Point(PI)) + 2, Xb + PointSize2 + 2, YAxisPoint(HeartBeat_AVG_Point(PI)) - 2)
                        AddAVGHashTable(Xb, YAxisPoint(HeartBeat_AVG_Point(PI)) - PointSize2, HeartBeat_AVG_Point(PI).ToString)
                    End If
                Next
            End If


            ' Mode 4 uses shift 0, so the heart-rate whisker, caps and diamond are centred on xPIT
            ' itself.
            If Draw_normal_AVG_type = 4 Then
                oSolidBrush.Color = Sys_AVGPointColor
                Dim xPIT As Single
                For PI As Short = 0 To HeartBeat_AVG_Point.Count - 1
                    xPIT = LBoundary + XPoint * PI + XPoint / 2 - PointSize2


                    If HeartBeat_AVG_Point(PI) > 0 Then
                        PointSize = 0

                        ' Draw Max Point
                        oSolidBrush.Color = Color.Red


                        oG.FillPolygon(oSolidBrush, getPointDiamondArray(xPIT, YAxisPoint(HeartBeat_Max_Point(PI)), 0))

                        oSolidBrush.Color = Color.Red

                        oG.FillPolygon(oSolidBrush, getCapArray_right(xPIT, YAxisPoint(HeartBeat_Max_Point(PI)), 0))
                        oSolidBrush.Color = Color.Red

                        oG.FillPolygon(oSolidBrush, getCapArray_left(xPIT, YAxisPoint(HeartBeat_Max_Point(PI)), 0))
                        oPen.Color = Color.Red
                        oPen.Width = 2

                        oG.DrawLine(oPen, xPIT, YAxisPoint(HeartBeat_AVG_Point(PI)) + PointSize - 3, xPIT, YAxisPoint(HeartBeat_Max_Point(PI)))
                        oG.DrawString(HeartBeat_Max_Point(PI), oFont, oSolidBrush_Max, xPIT + PointSize2 * 5, YAxisPoint(HeartBeat_Max_Point(PI) + (PointSize2 * 4)))

                        ' Draw Min Point
                        PointSize = 0
                        oSolidBrush.Color = Color.Green

                        oG.FillPolygon(oSolidBrush, getPointDiamondArray(xPIT, YAxisPoint(HeartBeat_Min_Point(PI)), 0))

                        oSolidBrush.Color = Color.Green

                        oG.FillPolygon(oSolidBrush, getCapArray_right(xPIT, YAxisPoint(HeartBeat_Min_Point(PI)), 0))

                        oSolidBrush.Color = Color.Green

                        oG.FillPolygon(oSolidBrush, getCapArray_left(xPIT, YAxisPoint(HeartBeat_Min_Point(PI)), 0))

                        oPen.Color = Color.Green

                        oG.DrawLine(oPen, xPIT, YAxisPoint(HeartBeat_AVG_Point(PI)) - PointSize2, xPIT, YAxisPoint(HeartBeat_Min_Point(PI)))
                        oG.DrawString(HeartBeat_Min_Point(PI), oFont, oSolidBrush_Min, xPIT + (PointSize2 * 5), YAxisPoint(HeartBeat_Min_Point(PI) - (0)))


                        oSolidBrush.Color = Color.Blue
                        PointSize = 3

                        oG.FillPolygon(oSolidBrush, getPointDiamondArray(xPIT, YAxisPoint(HeartBeat_AVG_Point(PI)), 0))

                        ' The hover square starts PointSize2 to the left of xPIT, so it is centred
                        ' on the mark horizontally.
                        AddAVGHashTable(xPIT - PointSize2, YAxisPoint(HeartBeat_AVG_Point(PI)) - PointSize2, HeartBeat_AVG_Point(PI).ToString)

                        oG.DrawString(Math.Round(HeartBeat_AVG_Point(PI)), oFont, oSolidBrush_AVG, xPIT + PointSize2 * 5, YAxisPoint(HeartBeat_AVG_Point(PI) + (PointSize2 * 2)))


                    End If


                Next
            End If
            ' The frame is drawn last so that it sits over the bands and any marks at the plot
            ' edges.
            oPen.Color = AxisColor
            oG.DrawRectangle(oPen, LBoundary, UBoundary, PictureMain.Width - (LBoundary + RBoundary), PictureMain.Height - (UBoundary + DBoundary))
        Catch ex As Exception

            Return False

        End Try
        Return True       ' indicate success

    End Function

    ''' <summary>
    ''' The lookup is per exact pixel: a Point built from the mouse position matches only pixels
    ''' that AddHashTable or AddAVGHashTable stored during the last DrawGraph.
    ''' </summary>
    Private Sub PictureMain_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureMain.MouseMove
        Dim mP As New Drawing.Point(e.X, e.Y)

        If HPoint.Contains(mP) Then

            Label1.Text = HPoint(mP).ToString
            ' The label is placed 26 px below the pointer and moved left by MouseLabelX so it
            ' stays inside the control.
            Label1.Location = New Point(MouseLabelX(e.X, Label1.Width), e.Y + 26)
            Label1.ForeColor = Color.Black
            Label1.Visible = True
        ElseIf HPoint_AVG.Contains(mP) Then

            Label1.Text = HPoint_AVG(mP).ToString
            Label1.Location = New Point(MouseLabelX(e.X, Label1.Width), e.Y + 26)
            ' Red text marks an average's value, as opposed to a single reading.
            Label1.ForeColor = Color.Red
            Label1.Visible = True
        Else
            Label1.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Returns the value at the top of the Y axis; DrawGraph stores it in Yscale_Max and uses it
    ''' for YPoint and the tick labels.
    ''' </summary>
    Public Function MaxY(ByVal y As Single) As UInt16
        If IfFixMaxY = True Then
            ' For example, 300 / 1 gives 300 and 300 / 2 gives 150.
            MaxY = CUShort(300.0F / MaxyDivInteger)
        ElseIf IfFixMaxY = False Then
            ' Keeps the first digit, adds one and pads with zeros to the original length: 137
            ' gives 200, 82 gives 90, 9 gives 10, 950 gives 1000, and 0 gives 1.
            Dim y1 As UInt16 = CUShort(Math.Round(y))
            Dim y2 As UInt16 = CInt(Mid(y1.ToString, 1, 1))
            MaxY = CInt((y2 + 1) & StrDup(y1.ToString.Length - 1, "0"))
        End If
    End Function

    ''' <summary>
    ''' Maps a value to a pixel row: 0 lands on the plot bottom and Yscale_Max on its top. With
    ''' UBoundary 20, a plot height of 330 and YPoint 1.1, the value 100 maps to 20 + 330 - 110 =
    ''' 240.
    ''' </summary>
    Private Function YAxisPoint(ByVal y As Single) As Single
        Dim chartHeight As Single = PictureMain.Height - (UBoundary + DBoundary)
        YAxisPoint = UBoundary + (chartHeight - y * YPoint)
    End Function


    ''' <summary>
    ''' Records a square of PointSize × 2 pixels per side, starting at (x, y), as a hover area;
    ''' fractional coordinates are rounded when each Point is built, and a pixel already taken keeps
    ''' its earlier text.
    ''' </summary>
    Private Sub AddHashTable(ByVal x As Single, ByVal y As Single, ByVal str As String)
        For ix As UInt16 = 0 To PointSize * 2 - 1
            For iy As UInt16 = 0 To PointSize * 2 - 1
                Dim ap As New Drawing.Point(x + ix, y + iy)
                If HPoint.Contains(ap) = False Then
                    HPoint.Add(ap, str)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Records a square of PointSize2 × 2 pixels per side (8 × 8 by default) for an average's hover
    ''' text; pixels already recorded keep their first text.
    ''' </summary>
    Private Sub AddAVGHashTable(ByVal x As Single, ByVal y As Single, ByVal str As String)
        For ix As UInt16 = 0 To PointSize2 * 2 - 1
            For iy As UInt16 = 0 To PointSize2 * 2 - 1
                Dim ap As New Drawing.Point(x + ix, y + iy)
                If HPoint_AVG.Contains(ap) = False Then
                    HPoint_AVG.Add(ap, str)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Puts the label 30 px left of the pointer, and further left by however much it would run past
    ''' the right edge: width 400, x 380 and w 60 give i = 40, so 380 - 70 = 310.
    ''' </summary>
    Private Function MouseLabelX(ByVal x As UInt16, ByVal w As UInt16) As Short
        Dim i As Integer
        i = (x + w) - PictureMain.Width
        If i > 0 Then
            MouseLabelX = x - (30 + i)
        Else
            MouseLabelX = x - 30
        End If
    End Function
    ''' <summary>
    ''' Places the label 26 px below the pointer, or 26 px above it when it would run past the
    ''' bottom edge.
    ''' </summary>
    Private Function MouseLabelY(ByVal y As UInt16, ByVal h As UInt16) As Short
        Dim i As Integer
        i = (y + h) - PictureMain.Height
        If i > 0 Then
            MouseLabelY = y - 26
        Else
            MouseLabelY = y + 26
        End If
    End Function

    '!--------------------------------------------------------------------------------------------
    '! Function : saveGraph
    '! Abstract : To save grapht to byte array
    '! Input    : 
    '! Output   : bytes - Graph Data.
    '!--------------------------------------------------------------------------------------------
    Public Function saveGraph() As Byte()

        Dim sfilename As String
        ' GetTempFileName creates an empty temporary file; Save overwrites it with the bitmap in
        ' BMP format, and the file is read back and deleted.
        sfilename = My.Computer.FileSystem.GetTempFileName()
        oGraph.Save(sfilename, Drawing.Imaging.ImageFormat.Bmp)

        Dim bytes() As Byte = My.Computer.FileSystem.ReadAllBytes(sfilename)

        My.Computer.FileSystem.DeleteFile(sfilename)
        Return bytes
    End Function
    ''' <summary>
    ''' Shades where the two bands overlap, in Over_TargetColor. Systolic 90 to 140 with diastolic
    ''' 60 to 100 meets the first test (90 &lt; 100, 90 &gt; 60, 140 &gt; 100) and shades 90 to 100.
    ''' </summary>
    Private Sub DrawOverTarget()

        If Me.Sys_LTarget < Me.Dia_UTarget AndAlso Me.Sys_LTarget > Me.Dia_LTarget _
        AndAlso Me.Sys_UTarget > Me.Dia_UTarget Then
            oSolidBrush.Color = Over_TargetColor
            oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(Dia_UTarget), PictureMain.Width - (LBoundary + RBoundary), YAxisPoint(Sys_LTarget) - YAxisPoint(Dia_UTarget))

        ElseIf Me.Dia_LTarget < Me.Sys_UTarget AndAlso Me.Dia_LTarget > Me.Sys_LTarget _
        AndAlso Me.Dia_UTarget > Me.Sys_UTarget Then
            oSolidBrush.Color = Over_TargetColor
            oG.FillRectangle(oSolidBrush, LBoundary, YAxisPoint(Me.Sys_UTarget), PictureMain.Width - (LBoundary + RBoundary), YAxisPoint(Me.Dia_LTarget) - YAxisPoint(Me.Sys_UTarget))
        End If
    End Sub

    '!--------------------------------------------------------------------------------------------
    '! Function : getDiamondArray and its kin
    '! Abstract : The corners of one mark, for FillPolygon.
    '!--------------------------------------------------------------------------------------------
    Private Function getDiamondArray(ByVal x As Single, ByVal y As Single, ByVal size As Single) As PointF()
        ' A diamond whose left corner is (x, y), size px from its centre to each corner.
        Return New PointF() {New PointF(x, y), New PointF(x + size, y - size), New PointF(x + 2 * size, y), New PointF(x + size, y + size)}
    End Function

    ''' <summary>
    ''' With PointSize2 4 and x 160, the diamond spans 156 to 164 across and 8 px from top to
    ''' bottom.
    ''' </summary>
    Private Function getAVGDiamondArray(ByVal x As Single, ByVal y As Single) As PointF()
        ' The same diamond centred on (x, y), half-size PointSize2: the SYS average legend mark.
        Return getDiamondArray(x - PointSize2, y, PointSize2)
    End Function

    ''' <summary>
    ''' With shift 10, PointSize 3 and Xb 99, the diamond is centred at 109 and spans 106 to 112; a
    ''' shift of -10 centres it 10 px left of Xb instead.
    ''' </summary>
    Private Function getPointDiamondArray(ByVal x As Single, ByVal y As Single, ByVal shift As Single) As PointF()
        ' A diamond centred on (x + shift, y), half-size PointSize; with PointSize 0 it is empty.
        Return getDiamondArray(x + shift - PointSize, y, PointSize)
    End Function

    ''' <summary>
    ''' With PointSize2 4, this half reaches 4 px right of x + shift and is 4 px tall; together with
    ''' the left half it forms an 8 px wide, flat diamond on the whisker's end.
    ''' </summary>
    Private Function getCapArray_right(ByVal x As Single, ByVal y As Single, ByVal shift As Single) As PointF()
        ' The right half of the flat cap at a whisker's end.
        Return New PointF() {New PointF(x + shift, y - 2), New PointF(x + shift + PointSize2, y), New PointF(x + shift, y + 2)}
    End Function

    ''' <summary>
    ''' A negative shift moves both halves left, which is how the systolic caps in mode 2 sit 10 px
    ''' left of Xb.
    ''' </summary>
    Private Function getCapArray_left(ByVal x As Single, ByVal y As Single, ByVal shift As Single) As PointF()
        ' The left half of the cap, the mirror of getCapArray_right.
        Return New PointF() {New PointF(x + shift, y - 2), New PointF(x + shift - PointSize2, y), New PointF(x + shift, y + 2)}
    End Function

    ''' <summary>
    ''' The legend passes PointSize2 (4), giving an 8 × 8 px triangle; mode 1 passes PointSize × 4,
    ''' which is also 4 while PointSize is 1.
    ''' </summary>
    Private Function getTriangleArray(ByVal x As Single, ByVal y As Single, ByVal size As Single) As PointF()
        ' A triangle centred on (x, y), pointing up: the diastolic mark.
        Return New PointF() {New PointF(x, y - size), New PointF(x - size, y + size), New PointF(x + size, y + size)}
    End Function

    Private Sub BP_ScatterAVGChart_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub PictureMain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureMain.Click

    End Sub

    ''' <summary>
    ''' Works like AddPoint for heart rates: XData picks the column in DrawPoint_HeartBeat, and the
    ''' value raises YData_Max so heart rates share the Y scale with the other readings.
    ''' </summary>
    Public Function AddPoint_HeartBeat(ByVal XData As String, ByVal MDate As String, ByVal HeartBeatValue As Single) As Boolean
        Try
            Dim aPoint As HeartBeatPointData
            aPoint.MDate = MDate
            aPoint.HeartBeatValue = HeartBeatValue

            ' A value above 65535 overflows CUShort here, so the method returns False and the
            ' point is not stored.
            If YData_Max < HeartBeatValue Then
                YData_Max = CUShort(HeartBeatValue)

            End If
            ' Readings with the same XData key stack in one column in call order; a new key adds a
            ' column, and mode 3 counts these columns in Xscale_Max.
            If DrawPoint_HeartBeat.ContainsKey(XData) Then
                DrawPoint_HeartBeat(XData).Add(aPoint)
            Else
                Dim H As New List(Of HeartBeatPointData)
                H.Add(aPoint)
                DrawPoint_HeartBeat.Add(XData, H)
            End If
        Catch ex As System.Exception
            Return False
        End Try
        Return True
    End Function
End Class
