''' <summary>
''' Computes the layout of a cross-section sheet and hands every line, text, rectangle, circle and
''' ruler block to event handlers, so the host that subscribes to the events does the actual
''' rendering. The constructor stores the sheet origin, the ruler base elevation, the label strings,
''' both scales, the profile points and the pipe points. DrawDMT then uses them in one pass: frame,
''' row table, titles, direction arrows, elevation ruler, ground line, then the labels and shape for
''' each pipe point. X offsets are multiplied by hScale and heights by vScale, and an elevation e
''' lands at leftBottomY + (15 + e - rulerBottom) * vScale. GetMaxHight sets the ruler top, GetRGB
''' colours each pipe and RotationAngle picks the side labels.
''' </summary>
Friend Class CrossSectionDrawer

    Private leftBottomX As Double '图形左下角点X坐标
    Private leftBottomY As Double '图形左下角点Y坐标
    ''' <summary>
    ''' Lowest elevation on the ruler. Every elevation is drawn as its offset above this value, so
    ''' points below it fall under the 15-unit baseline.
    ''' </summary>
    Private rulerBottom As Integer '标尺的最后一个刻度，
    Private roadName As String
    Private dmh As String
    Private cly As String
    Private bty As String
    Private jcy As String
    Private m_horizontalScale As Double '横断面图水平比例尺
    Private m_verticalScacle As Double '横断面图垂直比例尺
    ''' <summary>
    ''' Drawing units per coordinate unit, set only through the two scale properties. For example, a
    ''' scale of 500 gives 1000 / 500 = 2, so a 10-unit span is drawn 20 units long.
    ''' </summary>
    Private hScale, vScale As Double '水平等比例，画图所用比例
    ''' <summary>
    ''' Tenth of the smaller drawing scale, passed after the geometry in every line, rectangle and
    ''' circle event. With hScale 2 and vScale 10 it is 0.2.
    ''' </summary>
    Private minScale As Double
    ''' <summary>
    ''' Each array holds x, y and elevation at indexes 0, 1 and 2. The first and last entries fix
    ''' the section's width and direction, so DrawDMT needs at least one entry.
    ''' </summary>
    Private road_Coordinates As IList(Of Double()) '路中线断点坐标和高程信息，用于画地面线
    ''' <summary>
    ''' Order matters: each point's spacing is measured from the previous entry, and the first entry
    ''' is measured from the first profile point.
    ''' </summary>
    Public pointInfo As IList(Of dmtPointInfo) '横断面测点信息
    Property HorizontalScale As Double
        Get
            Return m_horizontalScale
        End Get
        Set(value As Double)
            m_horizontalScale = value
            ' Setting the scale also refreshes hScale. minScale, however, is only computed in the
            ' constructor, so changing this property later leaves minScale unchanged.
            hScale = 1000 / value
        End Set
    End Property

    Property VerticalScacle As Double
        Get
            Return m_verticalScacle
        End Get
        Set(value As Double)
            m_verticalScacle = value
            ' Same derivation as hScale: a vertical scale of 100 gives vScale = 10.
            vScale = 1000 / value
        End Set
    End Property

    ''' <summary>
    ''' Both scales go through their properties so that hScale and vScale exist before minScale is
    ''' derived from them on the last line; reordering these steps would leave minScale computed
    ''' from zeros.
    ''' </summary>
    Public Sub New(ByVal leftBottomX As Double, ByVal leftBottomY As Double, ByVal rulerBottom As Integer, ByVal roadName As String, ByVal dmh As String, ByVal cly As String, ByVal bty As String, ByVal jcy As String, ByVal horizontalScale__1 As Double, ByVal verticalScacle__2 As Double, ByVal road_Coordinates As IList(Of Double()), ByVal pointInfo As IList(Of dmtPointInfo), ByVal font As Object)
        Me.leftBottomX = leftBottomX
        Me.leftBottomY = leftBottomY
        Me.rulerBottom = rulerBottom
        Me.roadName = roadName
        Me.dmh = dmh
        Me.cly = cly
        Me.bty = bty
        Me.jcy = jcy
        HorizontalScale = horizontalScale__1
        VerticalScacle = verticalScacle__2
        Me.road_Coordinates = road_Coordinates
        Me.pointInfo = pointInfo
        ' Kept only to be passed unchanged in every DrawText event.
        Me.font = font
        minScale = 0.1 * Math.Min(vScale, hScale)
    End Sub

    ''' <summary>
    ''' Subscribers receive absolute drawing coordinates already scaled; no event is raised outside
    ''' DrawDMT.
    ''' </summary>
    Public Event DrawRectangle As DrawRectangleHandle
    Public Event DrawCircle As DrawCircleHandle
    Public Event DrawLine As DrawLineHandle
    Public Event DrawText As DrawTextHandle
    Public Event DrawRulerBlock As DrawRulerBlockHandle

    Private font As Object

    ''' <summary>
    ''' Works in sheet units first and multiplies by hScale or vScale just before raising each
    ''' event. Any exception is rethrown to the caller.
    ''' </summary>
    Public Sub DrawDMT()

        Try

            Dim mapBottomY As Double
            Dim rangeString As String
            Dim rangeCenterX As Double
            Dim nextHigh As Double
            Dim tocX, tocY As Double
            Dim preX, preY As Double
            Dim nextX, nextY As Double
            Dim nextHeight As Double
            Dim r As Integer
            Dim g As Integer
            Dim b As Integer

            Dim bottomHigh As Double

            Dim pSize As String

            Dim pipeHeight As Double

            Dim pHigh As String
            Dim pHighY As Double

            Dim pTopHigh As String
            Dim pTopHighY As Double

            Dim pipeTypeName As String
            Dim pTypeNameY As Double

            Dim radius As Double
            Dim leftX As Double
            Dim rightX As Double
            Dim bottomY As Double
            Dim topY As Double

            Dim sizeArry As String()

            Dim pgDistanceString As String
            Dim pgWidth As Double
            Dim luduanx As Double

            Dim xx As Double
            Dim margin As Double

            Dim lastX As Double
            Dim lastY As Double

            Dim preBottomX As Double
            Dim RBmargin As Double

            Dim drawHeight, drawWidth As Double '用于测试图形所占的高度和宽度，画完所有内容后矩形框的高度和宽度
            Dim numTextX As String
            Dim tocMargin As Double

            Dim lxWidth As Double

            Dim road_Startpoint = road_Coordinates(0)
            Dim road_Endpoint = road_Coordinates(road_Coordinates.Count - 1)

            ' Straight-line distance between the first and last profile points, used for the sheet
            ' width and the printed range.
            Dim dmN = Math.Sqrt((road_Endpoint(0) - road_Startpoint(0)) * (road_Endpoint(0) - road_Startpoint(0)) + (road_Endpoint(1) - road_Startpoint(1)) * (road_Endpoint(1) - road_Startpoint(1))) '断面宽度

            Dim lenX As Double
            ' 13 units of left margin plus 13 of right margin (5 + 5 + 2.5 + 0.5) around the
            ' section. A 40-unit section gives 66 units before scaling.
            drawWidth = 13 + dmN + 5 + 5 + 2.5 + 0.5

            ' Horizontal centre of the profile area, because the ground line starts 13 units from
            ' the left edge.
            lenX = leftBottomX + (13 + dmN / 2) * hScale

            Dim max_h As Double = GetMaxHight()

            ' At this point mapBottomY holds the profile height in units, not a coordinate. For
            ' example, max_h 37.6 and rulerBottom 30 give 37 + 4 - 30 = 11, which reserves
            ' headroom above the highest point.
            mapBottomY = CInt(Fix(max_h)) + 4 - rulerBottom

            ' 15 units for the table below the profile, the profile height, and 9 units on top.
            ' With the 11 above this is 35 units.
            drawHeight = 15 + mapBottomY + 8.5 + 0.5

            lxWidth = hScale * dmN
            drawWidth = hScale * drawWidth
            drawHeight = vScale * drawHeight

            ' These four lines are the outer border; the next four draw an inner border 0.5 units
            ' inside it.
            RaiseEvent DrawLine(leftBottomX, leftBottomY, leftBottomX + drawWidth, leftBottomY, minScale, 0, 0, 0)
            RaiseEvent DrawLine(leftBottomX, leftBottomY, leftBottomX, leftBottomY + drawHeight, minScale, 0, 0, 0)
            RaiseEvent DrawLine(leftBottomX, leftBottomY + drawHeight, leftBottomX + drawWidth, leftBottomY + drawHeight, minScale, 0, 0, 0)
            RaiseEvent DrawLine(leftBottomX + drawWidth, leftBottomY, leftBottomX + drawWidth, leftBottomY + drawHeight, minScale, 0, 0, 0)

            RaiseEvent DrawLine(leftBottomX, leftBottomY + 0.5 * vScale, leftBottomX + drawWidth, leftBottomY + 0.5 * vScale, minScale, 0, 0, 0)
            RaiseEvent DrawLine(leftBottomX + 0.5 * hScale, leftBottomY, leftBottomX + 0.5 * hScale, leftBottomY + drawHeight, minScale, 0, 0, 0)
            RaiseEvent DrawLine(leftBottomX, leftBottomY + drawHeight - 0.5 * vScale, leftBottomX + drawWidth, leftBottomY + drawHeight - 0.5 * vScale, minScale, 0, 0, 0)
            RaiseEvent DrawLine(leftBottomX + drawWidth - 0.5 * hScale, leftBottomY, leftBottomX + drawWidth - 0.5 * hScale, leftBottomY + drawHeight, minScale, 0, 0, 0)



            ' The row table starts 3 units in from the sheet corner. Its horizontal lines sit at
            ' 3, 5, … 15 units up, giving six 2-unit rows.
            tocX = leftBottomX + 3 * hScale
            tocY = leftBottomY + 3 * vScale
            ' 10 units for the header column, the section width, and 10 units to the right.
            tocMargin = lxWidth + 20 * hScale

            RaiseEvent DrawLine(tocX, tocY, tocX + tocMargin, tocY, minScale, 0, 0, 0)
            RaiseEvent DrawLine(tocX, tocY + 2 * vScale, tocX + tocMargin, tocY + 2 * vScale, minScale, 0, 0, 0)
            RaiseEvent DrawLine(tocX, tocY + 4 * vScale, tocX + tocMargin, tocY + 4 * vScale, minScale, 0, 0, 0)
            RaiseEvent DrawLine(tocX, tocY + 6 * vScale, tocX + tocMargin, tocY + 6 * vScale, minScale, 0, 0, 0)

            RaiseEvent DrawLine(tocX, tocY + 8 * vScale, tocX + tocMargin, tocY + 8 * vScale, minScale, 0, 0, 0)
            RaiseEvent DrawLine(tocX, tocY + 10 * vScale, tocX + tocMargin, tocY + 10 * vScale, minScale, 0, 0, 0)
            RaiseEvent DrawLine(tocX, tocY + 12 * vScale, tocX + tocMargin, tocY + 12 * vScale, minScale, 0, 0, 0)

            ' These vertical lines also rise through the profile, because mapBottomY is still the
            ' unit height computed above.
            RaiseEvent DrawLine(tocX, tocY, tocX, tocY + mapBottomY * vScale + 12 * vScale, minScale, 0, 0, 0)
            RaiseEvent DrawLine(tocX + 10 * hScale, tocY, tocX + 10 * hScale, tocY + mapBottomY * vScale + 12 * vScale, minScale, 0, 0, 0)
            ' This line marks the right end of the section, 13 units from the sheet edge plus the
            ' section width, matching where the ground line starts and the width it is given.
            RaiseEvent DrawLine(tocX + 10 * hScale + lxWidth, tocY, tocX + 10 * hScale + lxWidth, tocY + mapBottomY * vScale + 12 * vScale, minScale, 0, 0, 0)
            RaiseEvent DrawLine(tocX + tocMargin, tocY, tocX + tocMargin, tocY + mapBottomY * vScale + 12 * vScale, minScale, 0, 0, 0)
            ' Headers sit 2.75 units above tocY, so they fall in the rows from 5 to 15 units. The
            ' row from 3 to 5 holds only the range text.
            RaiseEvent DrawText("间距(m)", tocX + 0.5 * hScale, tocY + 2.75 * vScale, tocX + 5 * hScale, tocY + 2.75 * vScale, 0.6 * vScale, Me.font, 0, 0, 0, 0)
            RaiseEvent DrawText("规格(mm)", tocX + 0.5 * hScale, tocY + 4.75 * vScale, tocX + 5 * hScale, tocY + 4.75 * vScale, 0.6 * vScale, Me.font, 0, 0, 0, 0)
            RaiseEvent DrawText("管线高程(m)", tocX + 0.5 * hScale, tocY + 6.75 * vScale, tocX + 5 * hScale, tocY + 6.75 * vScale, 0.6 * vScale, Me.font, 0, 0, 0, 0)
            RaiseEvent DrawText("地面高程(m)", tocX + 0.5 * hScale, tocY + 8.75 * vScale, tocX + 5 * hScale, tocY + 8.75 * vScale, 0.6 * vScale, Me.font, 0, 0, 0, 0)
            RaiseEvent DrawText("管线类型", tocX + 0.5 * hScale, tocY + 10.75 * vScale, tocX + 5 * hScale, tocY + 10.75 * vScale, 0.6 * vScale, Me.font, 0, 0, 0, 0)


            rangeString = Math.Round(dmN, 2).ToString
            ' Shifts the text left by about an eighth of a unit per character to centre it. For
            ' example, "40.25" moves 5 × 0.125 = 0.625 units.
            rangeCenterX = lenX - rangeString.Length * 0.125 * hScale
            RaiseEvent DrawText(rangeString, rangeCenterX, leftBottomY + 3.7 * vScale, lenX, leftBottomY + 3.7 * vScale, 0.6 * vScale, Me.font, 0, 0, 0, 0)

            ' The scale labels show the raw scale denominators, not the derived hScale or vScale.
            RaiseEvent DrawText("比例尺：", lenX - 3.5 * hScale, leftBottomY + drawHeight - 3 * vScale, lenX - 2 * hScale, leftBottomY + drawHeight - 3 * vScale, 0.6 * vScale, Me.font, 0, 0, 0, 0)
            RaiseEvent DrawText("水平：" & m_horizontalScale, lenX - 0.5 * hScale, leftBottomY + drawHeight - 2.25 * vScale, lenX + 0.5 * hScale, leftBottomY + drawHeight - 2.25 * vScale, 0.6 * vScale, Me.font, 0, 0, 0, 0)
            RaiseEvent DrawText("垂直：" & m_verticalScacle, lenX - 0.5 * hScale, leftBottomY + drawHeight - 3.75 * vScale, lenX + 0.5 * hScale, leftBottomY + drawHeight - 3.75 * vScale, 0.6 * vScale, Me.font, 0, 0, 0, 0)


            RaiseEvent DrawText("横断面图", lenX - 2 * hScale, leftBottomY + drawHeight + 0.5 * vScale, lenX, leftBottomY + drawHeight + 0.5 * vScale, vScale, Me.font, 0, 0, 0, 0)

            ' These strings are printed after fixed label text along the top and bottom edges, and
            ' right-aligned ones are offset from drawWidth.
            RaiseEvent DrawText("所在道路：" & roadName, leftBottomX + 2.5 * hScale, leftBottomY + drawHeight + 0.5 * vScale, leftBottomX + 4 * hScale, leftBottomY + drawHeight + 0.5 * vScale, 0.6 * vScale, Me.font, 0, 0, 0, 0)
            RaiseEvent DrawText("断面号：" & dmh, leftBottomX + drawWidth - 11 * hScale, leftBottomY + drawHeight + 0.5 * vScale, leftBottomX + drawWidth - 4 * hScale, leftBottomY + drawHeight + 0.5 * vScale, 0.6 * vScale, Me.font, 0, 0, 0, 0)

            RaiseEvent DrawText("检查员：" & jcy, leftBottomX + drawWidth - 6.5 * hScale, leftBottomY - 1 * vScale, leftBottomX + drawWidth - 3 * hScale, leftBottomY - 1 * vScale, 0.6 * vScale, Me.font, 0, 0, 0, 0)
            RaiseEvent DrawText("编图员：" & bty, leftBottomX + drawWidth - 17.5 * hScale, leftBottomY - 1 * vScale, leftBottomX + drawWidth - 10 * hScale, leftBottomY - 1 * vScale, 0.6 * vScale, Me.font, 0, 0, 0, 0)
            RaiseEvent DrawText("测量员：" & cly, leftBottomX + drawWidth - 28.5 * hScale, leftBottomY - 1 * vScale, leftBottomX + drawWidth - 17 * hScale, leftBottomY - 1 * vScale, 0.6 * vScale, Me.font, 0, 0, 0, 0)


            Dim nanbei As String = ""
            Dim dongxi As String = ""
            ' The angle runs from the first to the last profile point and is in radians, from
            ' Atan2.
            Dim ang = RotationAngle(road_Coordinates(0)(0), road_Coordinates(0)(1), road_Coordinates(road_Coordinates.Count - 1)(0), road_Coordinates(road_Coordinates.Count - 1)(1))
            ' π/4 is about 0.785. The four ranges (-0.785, 0.785], (0.785, 2], above 2 or at most
            ' -2, and (-2, -0.785] cover every angle, so one branch always sets both labels. For
            ' example, 1.571 picks the second branch.
            If ang > -((45 / 180.0) * Math.PI) AndAlso ang <= ((45 / 180.0) * Math.PI) Then
                nanbei = "西"
                dongxi = "东"
            ElseIf ang > ((45 / 180.0) * Math.PI) AndAlso ang <= 2 Then
                nanbei = "南"
                dongxi = "北"
            ElseIf ang > 2 OrElse ang <= -2 Then
                nanbei = "东"
                dongxi = "西"
            ElseIf ang > -2 AndAlso ang <= -((45 / 180.0) * Math.PI) Then
                nanbei = "北"
                dongxi = "南"
            End If


            ' One label and a two-line arrow go on each side of the sheet, 4 units below the top,
            ' with the arrow heads pointing outward.
            RaiseEvent DrawText(nanbei, leftBottomX + 1.5 * hScale, leftBottomY + drawHeight - 4 * vScale, leftBottomX + 2.2 * hScale, leftBottomY + drawHeight - 4 * vScale, 0.8 * vScale, Me.font, 0, 0, 0, 0)

            RaiseEvent DrawLine(leftBottomX + 3 * hScale, leftBottomY + drawHeight - 4 * vScale, leftBottomX + 7 * hScale, leftBottomY + drawHeight - 4 * vScale, minScale, 0, 0, 0)
            RaiseEvent DrawLine(leftBottomX + 3 * hScale, leftBottomY + drawHeight - 4 * vScale, leftBottomX + 4 * hScale, leftBottomY + drawHeight - 3.5 * vScale, minScale, 0, 0, 0)


            RaiseEvent DrawText(dongxi, leftBottomX + drawWidth - 2.5 * hScale, leftBottomY + drawHeight - 4 * vScale, leftBottomX + drawWidth - 2.2 * hScale, leftBottomY + drawHeight - 4 * vScale, 0.8 * vScale, Me.font, 0, 0, 0, 0)
            RaiseEvent DrawLine(leftBottomX + drawWidth - 3 * hScale, leftBottomY + drawHeight - 4 * vScale, leftBottomX + drawWidth - 7 * hScale, leftBottomY + drawHeight - 4 * vScale, minScale, 0, 0, 0)
            RaiseEvent DrawLine(leftBottomX + drawWidth - 3 * hScale, leftBottomY + drawHeight - 4 * vScale, leftBottomX + drawWidth - 4 * hScale, leftBottomY + drawHeight - 3.5 * vScale, minScale, 0, 0, 0)

            ' mapBottomY is now reused as the drawing Y of elevation rulerBottom: the profile
            ' base, 15 units above the sheet bottom.
            mapBottomY = leftBottomY + 15 * vScale
            ' Blocks start every 2 units from rulerBottom to the floor of max_h plus 2. With
            ' rulerBottom 30 and max_h 37.6, i runs 30, 32 … 38, so the ruler reaches 40 and
            ' clears the highest point.
            For i = rulerBottom To CInt(Fix(max_h)) + 2 Step 2
                RaiseEvent DrawRulerBlock(leftBottomX + 8 * hScale, mapBottomY + (i - rulerBottom) * vScale, 2 * vScale, 0.4 * hScale)
                RaiseEvent DrawRulerBlock(leftBottomX + drawWidth - 8 * hScale, mapBottomY + (i - rulerBottom) * vScale, 2 * vScale, 0.4 * hScale)
            Next

            For i1 = rulerBottom + 1 To CInt(Fix(max_h)) + 2
                numTextX = i1.ToString()
                ' Each number sits 0.3 units below its own elevation line. For example, 31 is
                ' placed at 0.7 units above the profile base.
                Dim numTextY As Double = 0.7 + i1 - rulerBottom - 1
                RaiseEvent DrawText(numTextX, leftBottomX + 6.8 * hScale, mapBottomY + numTextY * vScale, leftBottomX + 7.5 * hScale, mapBottomY + numTextY * vScale, 0.6 * vScale, Me.font, 0, 0, 0, 0)
                RaiseEvent DrawText(numTextX, leftBottomX + drawWidth - 7 * hScale, mapBottomY + numTextY * vScale, leftBottomX + drawWidth - 7 * hScale, mapBottomY + numTextY * vScale, 0.6 * vScale, Me.font, 0, 0, 0, 0)

            Next

            ' With a single profile point there is no ground line and no pipe is drawn, although
            ' the frame and ruler above already were.
            If road_Coordinates.Count > 1 Then
                lastX = leftBottomX + 13 * hScale
                margin = lastX
                ' Stored relative to the profile base; the segment loop adds leftBottomY + 15 *
                ' vScale when drawing.
                lastY = (road_Coordinates(0)(2) - rulerBottom) * vScale

                '画地面线
                For i = 1 To road_Coordinates.Count - 1
                    nextX = road_Coordinates(i)(0)
                    nextY = road_Coordinates(i)(1)
                    nextHigh = road_Coordinates(i)(2)
                    preX = road_Coordinates(i - 1)(0)
                    preY = road_Coordinates(i - 1)(1)
                    ' X advances by the planar length of each segment, so the drawn line is as
                    ' long as the path through the points. It matches dmN only when the points are
                    ' collinear.
                    xx = margin + Math.Sqrt((preX - nextX) * (preX - nextX) + (preY - nextY) * (preY - nextY)) * hScale
                    nextHeight = (nextHigh - rulerBottom) * vScale
                    RaiseEvent DrawLine(margin, leftBottomY + lastY + 15 * vScale, xx, leftBottomY + nextHeight + 15 * vScale, minScale, 0, 0, 0)
                    margin = xx
                    lastY = nextHeight
                Next

                '画其余内容
                preBottomX = lastX
                ' preBottomX accumulates along the section. Each pipe is placed at the previous
                ' pipe's x plus the planar distance between them.
                For index = 0 To pointInfo.Count - 1
                    pipeTypeName = pointInfo(index).zilei

                    pSize = pointInfo(index).pSize

                    GetRGB(pipeTypeName, r, g, b)

                    tocX = pointInfo(index).x
                    tocY = pointInfo(index).y
                    Dim x2, y2 As Double
                    ' The first pipe is measured from the first profile point, so pipe positions
                    ' share the ground line's origin.
                    If index > 0 Then
                        x2 = pointInfo(index - 1).x
                        y2 = pointInfo(index - 1).y
                    Else
                        x2 = road_Coordinates(0)(0)
                        y2 = road_Coordinates(0)(1)
                    End If

                    ' Pipe bottom height above the profile base in drawing units, reused for the
                    ' leader line, the rectangle and the circle.
                    bottomHigh = (pointInfo(index).bottomHigh - rulerBottom) * vScale '管线底面高程的Y坐标
                    luduanx = Math.Sqrt((x2 - tocX) * (x2 - tocX) + (y2 - tocY) * (y2 - tocY))
                    pgDistanceString = Math.Round(luduanx, 2).ToString()
                    ' Centres the spacing text at the midpoint between this pipe and the previous
                    ' one, using the same 0.125 units per character as the range text.
                    pgWidth = preBottomX + (luduanx / 2 - pgDistanceString.Length * 0.125) * hScale
                    RaiseEvent DrawText(pgDistanceString, pgWidth, leftBottomY + 5.7 * vScale, preBottomX + luduanx / 2 * hScale, leftBottomY + 5.7 * vScale, 0.3 * vScale, Me.font, 0, 0, 0, 0)

                    RBmargin = preBottomX + luduanx * hScale
                    ' The vertical leader runs from the pipe bottom down to the top of the spacing
                    ' row, in the pipe's colour.
                    RaiseEvent DrawLine(RBmargin, leftBottomY + bottomHigh + 15 * vScale, RBmargin, leftBottomY + 5 * vScale, minScale, r, g, b)
                    preBottomX = RBmargin

                    ' The size, pipe-elevation, ground-elevation and type-name texts are rotated
                    ' 90 and each stacked in its own row. Each is offset by (9 - length) × 0.125
                    ' units; a 3-character "600" starts at 7.75 units.
                    pipeHeight = leftBottomY + (7 + (9 - pSize.Length) * 0.125) * vScale
                    RaiseEvent DrawText(pSize, RBmargin, pipeHeight, RBmargin, leftBottomY + 8 * vScale, 0.3 * hScale, Me.font, 90, r, g, b)

                    pTopHigh = Math.Round(pointInfo(index).topHigh, 3).ToString()
                    ' For sized rectangles and the four listed type codes, the bottom elevation is
                    ' shown instead of the top. This test is case-sensitive, unlike GetRGB.
                    If pSize.Contains("X") OrElse pipeTypeName = "HS" OrElse pipeTypeName = "YS" OrElse pipeTypeName = "WS" OrElse pipeTypeName = "AS" Then
                        pTopHigh = Math.Round(pointInfo(index).bottomHigh, 3).ToString()
                    End If

                    pTopHighY = leftBottomY + (9 + (9 - pTopHigh.Length) * 0.125) * vScale
                    RaiseEvent DrawText(pTopHigh, RBmargin, pTopHighY, RBmargin, leftBottomY + 10 * vScale, 0.3 * hScale, Me.font, 90, r, g, b)

                    pHigh = Math.Round(pointInfo(index).h, 3).ToString()
                    pHighY = leftBottomY + (11 + (9 - pHigh.Length) * 0.125) * vScale
                    RaiseEvent DrawText(pHigh, RBmargin, pHighY, RBmargin, leftBottomY + 12 * vScale, 0.3 * hScale, Me.font, 90, r, g, b)

                    pipeTypeName = GetCNName(pipeTypeName)
                    pTypeNameY = leftBottomY + (13 + (9 - pipeTypeName.Length) * 0.125) * vScale
                    RaiseEvent DrawText(pipeTypeName, RBmargin, pTypeNameY, RBmargin, leftBottomY + 14 * vScale, 0.4 * hScale, Me.font, 90, r, g, b)

                    ' A size with "X" is read as width X height in millimetres. Anything else is
                    ' read as one diameter.
                    If pSize.Contains("X") Then
                        sizeArry = pSize.Split("X")
                        Try
                            ' The width and height go into the existing pgWidth and pipeHeight
                            ' variables after their label use is finished. Millimetres ÷ 1000
                            ' gives coordinate units, which are then scaled.
                            pgWidth = hScale * Convert.ToDouble(sizeArry(0)) / 1000
                            pipeHeight = vScale * Convert.ToDouble(sizeArry(1)) / 1000
                        Catch

                            ' An unparsable size skips only the shape. This pipe's texts and
                            ' leader are already drawn, and later pipes still use its updated
                            ' preBottomX.
                            Continue For
                        End Try

                        leftX = RBmargin - pgWidth / 2
                        rightX = RBmargin + pgWidth / 2
                        bottomY = leftBottomY + bottomHigh + 15 * vScale
                        ' The rectangle spans the bottom and top elevations, and the event
                        ' receives top, bottom, left, right in that order.
                        topY = leftBottomY + (pointInfo(index).topHigh - rulerBottom) * vScale + 15 * vScale

                        RaiseEvent DrawRectangle(topY, bottomY, leftX, rightX, minScale, r, g, b)
                    Else
                        radius = 0
                        Try
                            ' A diameter in millimetres ÷ 2000 gives the radius in coordinate
                            ' units. For example, "600" gives 0.3.
                            radius = Convert.ToDouble(pSize) / 2000
                            ' The smaller of the two scales keeps the circle round and inside both
                            ' axes. With hScale 2, a 0.3 radius becomes 0.6.
                            If vScale > hScale Then
                                radius *= hScale
                            Else
                                radius *= vScale
                            End If

                        Catch

                            Continue For
                        End Try

                        ' The centre is raised by the radius so the circle's lowest point lies on
                        ' the bottom elevation.
                        RaiseEvent DrawCircle(RBmargin, leftBottomY + bottomHigh + radius + 15 * vScale, radius, minScale, r, g, b)
                    End If
                Next
            End If
        Catch ex As Exception

            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Scans profile elevations and pipe h values only; pipe top and bottom elevations are not
    ''' considered.
    ''' </summary>
    Private Function GetMaxHight() As Double
        ' Starting at 0 means empty lists or all-negative elevations return 0.
        Dim max_h As Double = 0
        For i = 0 To road_Coordinates.Count - 1
            If road_Coordinates(i)(2) > max_h Then
                max_h = road_Coordinates(i)(2)
            End If
        Next

        For i = 0 To pointInfo.Count - 1
            If pointInfo(i).h > max_h Then
                max_h = pointInfo(i).h
            End If

        Next

        Return max_h
    End Function

    ''' <summary>
    ''' Sets the colour through the ByRef parameters. Codes are uppercased first, so matching
    ''' ignores case, and a Nothing code throws.
    ''' </summary>
    Public Shared Sub GetRGB(tp As String, ByRef r As Integer, ByRef g As Integer, ByRef b As Integer)

        Select Case tp.ToUpper
            Case "JS", "ZS", "OS", "GS"
                r = 0
                g = 0
                b = 255
            Case "HS", "WS", "YS", "AS", "PS"
                r = 127
                g = 0
                b = 0
            Case "GD", "SD", "FD", "LD", "ZX", "QD", "DL"
                r = 255
                g = 0
                b = 0
            Case "MQ", "YQ", "TQ", "RQ"
                r = 255
                g = 0
                b = 255
            Case "DX", "YD", "LT", "TV", "GB", "EX", "JX", "JT", "KX", "SZ", "QT", "TX"
                r = 0
                g = 255
                b = 0
            Case "SY", "RL", "DQ", "FS", "QG", "GY"
                r = 0
                g = 0
                b = 0
            Case "ZH"
                r = 9
                g = 0
                b = 38
            ' Any code not listed gets this colour rather than an error.
            Case Else
                r = 191
                g = 0
                b = 255
        End Select
    End Sub
    ''' <summary>
    ''' 计算两个点之间的方位角
    ''' </summary>
    ''' <returns>返回从正北方向至第二个点的夹角</returns>
    Public Shared Function RotationAngle(x0 As Double, y0 As Double, x1 As Double, y1 As Double) As Double
        Dim angle As Double = 0
        Dim dX As Double = x1 - x0
        Dim dY As Double = y1 - y0

        ' Atan2(dY, dX) returns the radian angle of (dX, dY) in (-π, π]. For example, from (0, 0)
        ' to (1, 1) it gives π/4, and identical points give 0.
        angle = Math.Atan2(dY, dX)

        Return angle

    End Function
End Class
