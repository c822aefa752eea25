' Draws map sheet grids and records sheet frames in AutoCAD through the ActiveX document in the
' shared acaddoc field. Two commands ask for a scale and two picked corners, then draw a grid of
' closed rectangular frames on layer TK with one label per cell. One grid command labels cells by
' an offset sheet index; the other labels them by corner coordinates in kilometres or by a running
' count. A third command appends a picked four-vertex frame and its label as one line to the file
' named in txtwj, so that path must be set first. A fourth toggles a single docked palette, and
' the last repeatedly moves picked text onto a drawn leader.
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports aw = Autodesk.AutoCAD.ApplicationServices
Partial Public Class PipelineCommands
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication
    ''' <summary>
    ''' Draws a sheet grid for 1:1000 to 1:10000. Each cell is group1*500 wide and group2*500 high,
    ''' for example 3000 by 2000 units at 1:5000, and its label is the cell's column and row index
    ''' counted from the origin (80000, 8000).
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("hztfwgsz")> _
    Public Sub hztfwgsz()
        Dim ed = DocumentManager.MdiActiveDocument.Editor
        acadapp = aw.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        Dim dblNumOfXGrids As Integer
        Dim dblNumOfYGrids As Integer
        Dim dblXMinimum As Long
        Dim dblYMinimum As Long
        Dim dblXMaximum As Long
        Dim dblYMaximum As Long
        Dim i As Integer
        Dim J As Integer
        Dim dblTemp As Long
        Dim dblXY(2) As Double
        Dim dblTextXY(2) As Double
        Dim VertexX As Integer
        Dim VertexY As Integer
        Dim Point1, Point2, Point4
        Dim filename As String = ""
        Dim selectPoint1 As Object = Nothing
        Dim selectPoint2 As Object = Nothing
        Dim point3
        Dim bl As Long
        Dim intpt(7) As Double
        bl = 1000
        Try
            ' If the prompt is cancelled or fails, the exception is swallowed and bl keeps 1000,
            ' so the command carries on at 1:1000.
            bl = acaddoc.Utility.GetInteger("请输入比例尺(1:1000/1:2000/1:5000/1:10000) 1:")
            Dim MyErr As New Autodesk.AutoCAD.Runtime.Exception()
        Catch ex As Exception

        End Try
        Dim group1 As Long
        Dim group2 As Long
        ' group1 and group2 scale the 500-unit base cell in X and Y. Any other scale ends the
        ' command before anything is picked.
        If bl = 1000 Then
            group1 = 1
            group2 = 1
        ElseIf bl = 2000 Then
            group1 = 2
            group2 = 2
        ElseIf bl = 5000 Then
            group1 = 6
            group2 = 4
        ElseIf bl = 10000 Then
            group1 = 12
            group2 = 8
        Else
            MsgBox("请输入正规比例尺")
            GoTo line1
        End If

        Try
            ' If picking fails, the command ends without drawing anything.
            selectPoint1 = acaddoc.Utility.GetPoint(, "输入第一个点： ")
            selectPoint2 = acaddoc.Utility.GetCorner(selectPoint1, "输入第二个点：")
        Catch ex As Exception
            Exit Sub
        End Try

        ' One Try covers all three steps, so a failure in any step skips the steps after it, but
        ' drawing still goes ahead.
        Try
            acaddoc.Layers.Add("TK")
            acaddoc.ActiveLayer = acaddoc.Layers.Item("TK")
            acaddoc.ActiveTextStyle = acaddoc.TextStyles.Item("standard")
        Catch ex As Exception
        End Try

        Try
            ' The picked points are stored in Long variables, so coordinates are rounded to whole
            ' units before any grid arithmetic.
            dblXMinimum = selectPoint1(0)
            dblYMinimum = selectPoint1(1)
            dblXMaximum = selectPoint2(0)
            dblYMaximum = selectPoint2(1)
            ' The corners may be picked in either order; these swaps put the smaller X and Y into
            ' the minimum variables.
            If dblXMinimum > dblXMaximum Then
                dblTemp = dblXMaximum
                dblXMaximum = dblXMinimum
                dblXMinimum = dblTemp
            End If
            If dblYMinimum > dblYMaximum Then
                dblTemp = dblYMinimum
                dblYMinimum = dblYMaximum
                dblYMaximum = dblTemp
            End If
            ' Snaps the lower-left corner down to a multiple of the cell size, for example X 12345
            ' at 1:1000 becomes 12000. VB's Mod keeps the sign of the dividend, so a negative
            ' coordinate moves toward zero.
            dblXMinimum = dblXMinimum - dblXMinimum Mod (group1 * 500)
            dblYMinimum = dblYMinimum - dblYMinimum Mod (group2 * 500)
            ' At 1:5000 and 1:10000 the X origin moves a further 1000 or 4000 units left. For
            ' example, 12345 becomes 12000 and then 11000 with 3000-unit cells, or 12000 and then
            ' 8000 with 6000-unit cells.
            If bl = 5000 Then
                dblXMinimum = dblXMinimum - dblXMinimum Mod (group1 * 500) - 1000
            End If

            If bl = 10000 Then
                dblXMinimum = dblXMinimum - dblXMinimum Mod (group1 * 500) - 1000 * 4
            End If

            ' Integer division plus one counts the cells needed to reach the maximum: at 1:1000
            ' from 12000 to 13700 this gives 1700\500+1 = 4 columns. If this block fails, both
            ' counts stay 0 and nothing is drawn, but the completion message is still written.
            dblNumOfXGrids = (dblXMaximum - dblXMinimum) \ (group1 * 500) + 1
            dblNumOfYGrids = (dblYMaximum - dblYMinimum) \ (group2 * 500) + 1


        Catch ex As Exception
        End Try

        For J = 1 To dblNumOfYGrids

            For i = 1 To dblNumOfXGrids
                Try
                    dblXY(0) = dblXMinimum + (i - 1) * (group1 * 500)
                    dblXY(1) = dblYMinimum + (J - 1) * (group2 * 500)
                    dblTextXY(0) = dblXY(0) + 100 * group1
                    dblTextXY(1) = dblXY(1) + 200 * group2
                    ' The vertices are lower-left, upper-left, upper-right and lower-right as flat
                    ' X,Y pairs; Closed adds the side back to the start.
                    intpt(0) = dblXY(0)
                    intpt(1) = dblXY(1)

                    intpt(2) = dblXY(0)
                    intpt(3) = dblXY(1) + 500 * group2

                    intpt(4) = dblXY(0) + 500 * group1

                    intpt(5) = dblXY(1) + 500 * group2

                    intpt(6) = dblXY(0) + 500 * group1

                    intpt(7) = dblXY(1)

                Catch ex As Exception
                End Try
                Try
                    Point1 = acaddoc.ModelSpace.AddLightWeightPolyline(intpt)
                    Point1.Closed = 1

                Catch ex As Exception
                End Try


                Try
                    ' At 1:1000, a cell at (92000, 18000) gives 12000/500 = 24 and 10000/500 = 20,
                    ' so its label is "02420". Int floors, so cells left of or below the origin
                    ' get negative indices.
                    VertexX = Int((dblXY(0) - 80000) / (group1 * 500))
                    VertexY = Int((dblXY(1) - 8000) / (group2 * 500))
                    ' Format pads to at least the shown digits and never truncates. The other
                    ' scales use a one-digit prefix 2, 3 or 4 and two-digit X indices.
                    If bl = 1000 Then
                        filename = Format(VertexX, "000") & Format(VertexY, "00")
                    ElseIf bl = 2000 Then
                        filename = "2" & Format(VertexX, "00") & Format(VertexY, "00")
                    ElseIf bl = 5000 Then
                        filename = "3" & Format(VertexX, "00") & Format(VertexY, "00")

                    ElseIf bl = 10000 Then
                        filename = "4" & Format(VertexX, "00") & Format(VertexY, "00")
                    End If
                Catch ex As Exception
                End Try
                Try
                    ' The label sits 100*group1 right and 200*group2 above the cell corner, with
                    ' height 60*group1, so it grows with the scale.
                    point3 = acaddoc.ModelSpace.AddText(filename, dblTextXY, 60 * group1)
                Catch ex As Exception
                End Try
            Next


        Next
        ' Restores layer 0 as current so later drawing does not land on TK.
        acaddoc.ActiveLayer = acaddoc.Layers.Item("0")

        ed.WriteMessage("绘制图幅号和网格完成!")
' An invalid scale jumps here, skipping the completion message.
line1:
888:
        Exit Sub

    End Sub

    ''' <summary>
    ''' Draws a grid for 1:500, 1:1000 or 1:2000 with square cells of 250, 500 or 1000 units. Each
    ''' cell is labelled by its corner in kilometres or, when tfhsx is "1", by a running count.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("hzzbthwg")> _
    Public Sub hzzbthwg()
        Dim ed = DocumentManager.MdiActiveDocument.Editor
        acadapp = aw.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument

        Dim dblNumOfXGrids As Integer
        Dim dblNumOfYGrids As Integer
        Dim dblXMinimum As Long
        Dim dblYMinimum As Long
        Dim dblXMaximum As Long
        Dim dblYMaximum As Long
        Dim i As Integer
        Dim J As Integer
        Dim dblTemp As Long
        Dim VertexX As Double
        Dim VertexY As Double

        Dim Point1, Point2, Point4
        Dim dblXY(2) As Double
        Dim dblTextXY(2) As Double
        Dim filename As String = ""
        Dim selectPoint1 As Object = Nothing
        Dim selectPoint2 As Object = Nothing
        Dim point3
        Dim bl As Long
        Dim intpt(7) As Double
        bl = 1000
        Dim group1 As Double
        Dim group2 As Double
        Dim txthgt As Integer
        Try
            bl = acaddoc.Utility.GetInteger("请输入比例尺(1:500/1:1000/1:2000) 1:")
            Dim MyErr As New Autodesk.AutoCAD.Runtime.Exception()
        Catch ex As Exception

        End Try
        If bl = 1000 Then
            group1 = 1
            group2 = 1
        ElseIf bl = 2000 Then
            group1 = 2
            group2 = 2
        ElseIf bl = 500 Then
            group1 = 0.5
            group2 = 0.5
        Else
            MsgBox("请输入正规比例尺")
            GoTo line1
        End If
        Try
            selectPoint1 = acaddoc.Utility.GetPoint(, "输入第一个点： ")
            selectPoint2 = acaddoc.Utility.GetCorner(selectPoint1, "输入第二个点：")
        Catch ex As Exception
            Exit Sub
        End Try

        Try

            acaddoc.Layers.Add("TK")
            acaddoc.ActiveLayer = acaddoc.Layers.Item("TK")
            acaddoc.ActiveTextStyle = acaddoc.TextStyles.Item("standard")
        Catch ex As Exception
        End Try
        Try

            dblXMinimum = selectPoint1(0)
            dblYMinimum = selectPoint1(1)
            dblXMaximum = selectPoint2(0)
            dblYMaximum = selectPoint2(1)
            If dblXMinimum > dblXMaximum Then
                dblTemp = dblXMaximum
                dblXMaximum = dblXMinimum
                dblXMinimum = dblTemp
            End If
            If dblYMinimum > dblYMaximum Then
                dblTemp = dblYMinimum
                dblYMinimum = dblYMaximum
                dblYMaximum = dblTemp
            End If
            ' group1 is Double here, so Mod yields a Double before the result goes back into Long;
            ' at 1:500, X 12345 snaps to 12345 - 95 = 12250.
            dblXMinimum = dblXMinimum - dblXMinimum Mod (group1 * 500)
            dblYMinimum = dblYMinimum - dblYMinimum Mod (group2 * 500)
            ' \ converts its Double operands to whole numbers. The cell sizes 250, 500 and 1000
            ' are already whole, so the count works as in hztfwgsz.
            dblNumOfXGrids = (dblXMaximum - dblXMinimum) \ (group1 * 500) + 1
            dblNumOfYGrids = (dblYMaximum - dblYMinimum) \ (group2 * 500) + 1

        Catch ex As Exception
        End Try
        Dim sq As Long
        sq = 0
        ' Rows run top to bottom, so sq numbers cells left to right from the top row; a 3 by 2
        ' grid gives 1 to 3 on the upper row and 4 to 6 below.
        For J = dblNumOfYGrids To 1 Step -1
            For i = 1 To dblNumOfXGrids
                Try
                    dblXY(0) = dblXMinimum + (i - 1) * (group1 * 500)
                    dblXY(1) = dblYMinimum + (J - 1) * (group2 * 500)
                    ' These text positions are replaced in every scale branch below.
                    dblTextXY(0) = dblXY(0) + 100 * group1
                    dblTextXY(1) = dblXY(1) + 200 * group2
                    intpt(0) = dblXY(0)
                    intpt(1) = dblXY(1)

                    intpt(2) = dblXY(0)
                    intpt(3) = dblXY(1) + 500 * group2

                    intpt(4) = dblXY(0) + 500 * group1

                    intpt(5) = dblXY(1) + 500 * group2

                    intpt(6) = dblXY(0) + 500 * group1

                    intpt(7) = dblXY(1)

                Catch ex As Exception
                End Try
                Try
                    Point1 = acaddoc.ModelSpace.AddLightWeightPolyline(intpt)
                    Point1.Closed = 1

                Catch ex As Exception
                End Try


                Try
                    ' Dividing by 1000 gives kilometres, and the label is Y then X. Corner (12500,
                    ' 34000) at 1:1000 gives "34.0-12.5"; (12250, 34000) at 1:500 gives
                    ' "34.00-12.25", with two decimals because 250-unit cells fall on hundredths.
                    VertexX = dblXY(0) / 1000
                    VertexY = dblXY(1) / 1000
                    sq = sq + 1
                    If bl = 1000 Then
                        filename = Format(VertexY, "0.0") & "-" & Format(VertexX, "0.0")
                        dblTextXY(0) = dblXY(0) + 25
                        dblTextXY(1) = dblXY(1) + 225
                        txthgt = 40
                    ElseIf bl = 2000 Then
                        filename = Format(VertexY, "0.0") & "-" & Format(VertexX, "0.0")
                        dblTextXY(0) = dblXY(0) + 50
                        dblTextXY(1) = dblXY(1) + 450
                        txthgt = 80
                    ElseIf bl = 500 Then
                        filename = Format(VertexY, "0.00") & "-" & Format(VertexX, "0.00")
                        dblTextXY(0) = dblXY(0) + 30
                        dblTextXY(1) = dblXY(1) + 120
                        txthgt = 15
                    End If
                Catch ex As Exception
                End Try
                Try
                    ' Only the exact string "1" switches to the running count, which AddText
                    ' receives converted to its decimal text.
                    If tfhsx = "1" Then
                        point3 = acaddoc.ModelSpace.AddText(sq, dblTextXY, txthgt)
                    Else
                        point3 = acaddoc.ModelSpace.AddText(filename, dblTextXY, txthgt)
                    End If
                Catch ex As Exception
                End Try
            Next


        Next
        acaddoc.ActiveLayer = acaddoc.Layers.Item("0")

        ed.WriteMessage("绘制图幅号和网格完成!")
line1:
888:
        Exit Sub

    End Sub


    ''' <summary>
    ''' Appends one record per call to the file named by txtwj: the picked label, then the frame's
    ''' minimum X, minimum Y, maximum X and maximum Y, comma separated.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("gxtkzbdt")> _
    Sub gxtkzbdt()
        ' With Resume Next, a failing statement does not stop the command; execution moves on to
        ' the following statement.
        On Error Resume Next
        Dim ed = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim et
        Dim Name1 As String
        Dim coord1, dp
        Dim dblXY(2) As Double
        Dim dblXY1(2) As Double
        acadapp = aw.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        et = Nothing
        dp = Nothing
        ' Without an output path, nothing is picked or written.
        If txtwj = "" Then
            MsgBox("请保存输出文件!")
            Exit Sub
        End If

        acaddoc.Utility.GetEntity(et, dp, "选择网格图框")
        Dim selCount As Integer
        selCount = 0


        Dim ob = Nothing
        Dim dp2 = Nothing


        acaddoc.Utility.GetEntity(ob, dp2, "选择文字分幅图号")

        Name1 = ""


        ' Only single-line text (AcDbText) with a non-empty string is accepted as the label.
        If ob.ObjectName = "AcDbText" Then
            Name1 = ob.textstring
            If Name1 = "" Then
                ed.WriteMessage("请选择文字作为分幅图号")
                Exit Sub
            End If
        Else
            ed.WriteMessage("请选择文字作为分幅图号")
            Exit Sub
        End If
        If et.ObjectName = "AcDbPolyline" Then
            ' UBound of the flat X,Y array divided by two is the last vertex index. A value of 3
            ' means exactly four vertices (eight values, UBound 7); any other frame is ignored
            ' without a message.
            Dim lastVertexIndex As Integer = UBound(et.Coordinates) \ 2
            If lastVertexIndex = 3 Then


                ' Only vertices 0 and 2 are read; for a rectangle drawn like the grid frames
                ' above, these are opposite corners.
                For JJ As Integer = 0 To lastVertexIndex

                    If JJ = 0 Then
                        dblXY1(0) = et.Coordinates(2 * JJ)
                        dblXY1(1) = et.Coordinates(2 * JJ + 1)

                    ElseIf JJ = 2 Then
                        dblXY(0) = et.Coordinates(2 * JJ)
                        dblXY(1) = et.Coordinates(2 * JJ + 1)
                    End If
                Next
                ' A value of exactly 0 cannot be told apart from an unset array slot, so such
                ' frames are rejected.
                If dblXY1(0) = 0 Or dblXY1(1) = 0 Or dblXY(0) = 0 Or dblXY(1) = 0 Then
                    ed.WriteMessage("范围图框坐标有‘0’")
                    Exit Sub

                End If
                Dim Temp3, Temp4, Temp1, Temp2 As Double
                Dim TempA As Double
                Temp3 = dblXY1(0)

                Temp1 = dblXY1(1)
                Temp4 = dblXY(0)

                Temp2 = dblXY(1)

                ' Sorting puts the minimum corner first, however the rectangle was drawn. A frame
                ' with corners (92000, 18000) and (92500, 18500) labelled "02420" gives
                ' "02420,92000,18000,92500,18500".
                If Temp3 > Temp4 Then
                    TempA = Temp4

                    Temp4 = Temp3
                    Temp3 = TempA

                End If
                If Temp1 > Temp2 Then
                    TempA = Temp1
                    Temp1 = Temp2
                    Temp2 = TempA
                End If
                dblXY1(0) = Temp3
                dblXY1(1) = Temp1
                dblXY(0) = Temp4
                dblXY(1) = Temp2

                ' File number 1 is opened, written and closed within each call, so each record is
                ' flushed before the command ends.
                FileOpen(1, txtwj, OpenMode.Append)
                PrintLine(1, Name1 & "," & dblXY1(0) & "," & dblXY1(1) & "," & dblXY(0) & "," & dblXY(1))
                FileClose(1)

            End If
        End If
    End Sub

    ''' <summary>
    ''' The palette is built once and kept in FourthPalette, with the pointsx control in
    ''' PointSettings. Later calls only flip its visibility, so size and docking are set only at
    ''' creation.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("gxsxcx")> _
    Sub gxsxcx()
        Try
            If FourthPalette Is Nothing = False Then
                If FourthPalette.Visible = False Then
                    FourthPalette.Visible = True
                Else
                    FourthPalette.Visible = False
                End If
            Else
                FourthPalette = New Autodesk.AutoCAD.Windows.PaletteSet("管线属性查询编辑")
                PointSettings = New pointsx
                FourthPalette.Add("", PointSettings)
                FourthPalette.Visible = True
                FourthPalette.Size = New System.Drawing.Size(275, 600)
                FourthPalette.Dock = Autodesk.AutoCAD.Windows.DockSides.Left

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Draws a leader from a picked object's insertion point to a picked flag point, then a
    ''' horizontal underline, and moves a picked text onto it. The command repeats until an error
    ''' occurs or the second pick is not text.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("cqnd")> _
    Sub cqnd()
        ' Any error, including a cancelled pick, jumps to the end and stops the loop.
        On Error GoTo line2
        Dim et As AutoCAD.AcadEntity
        Dim b As Double '宽度系数
        Dim d, d1 As Object
        Dim index1(2) As Double '图行文字坐标
        Dim index2(2) As Double '圆圈坐标
        Dim gt1(2) As Double
        Dim gt2(2) As Double
        Dim gt3(2) As Double
        Dim gd As Object
        Dim xx As Double

        Dim wb As String
        Dim wd(5) As Double
        acadapp = aw.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
111:
        et = Nothing
        d = Nothing
        wb = ""
        ' The underline length per character scales with BlockCount: at 500 it is 0.6 * 1.4 = 0.84
        ' units per character.
        b = 0.6 * BlockCount / 500

        acaddoc.Utility.GetEntity(et, d, "选择对象")
        ' The first object must expose an insertion point; otherwise the error handler ends the
        ' command.
        d1 = CObj(et).insertionPoint
        gt1(0) = d1(0)
        gt1(1) = d1(1)
        acaddoc.Utility.GetEntity(et, d, "选择对象")
        ' If the second pick is not text, d1 still holds the first object's point. The command
        ' then ends after the flag point is picked, drawing nothing.
        If et.ObjectName = "AcDbText" Then
            d1 = CObj(et).insertionPoint
            wb = CObj(et).TextString
        End If

        gt3(0) = d1(0)
        gt3(1) = d1(1)

        gd = acaddoc.Utility.GetPoint(, "点扯旗位置")
        index2(0) = gd(0)
        index2(1) = gd(1)
        ' xx estimates the text width at 1.4 units per character, before scaling by b.
        xx = (Len(wb)) * 1.4
        ' The text goes 0.25 up and right of the flag point so it sits above the underline.
        index1(0) = index2(0) + 0.25
        index1(1) = index2(1) + 0.25
        wd(0) = gt1(0)
        wd(1) = gt1(1)
        wd(2) = index2(0)
        wd(3) = index2(1)

        ' The underline runs away from the start point. With start (90, 40), flag (100, 50), text
        ' "W1-3" and b 0.6, the polyline is (90,40)-(100,50)-(103.36,50) with text at (100.25,
        ' 50.25). A start at (110, 40) ends the line at (96.64, 50) and puts the text at (96.89,
        ' 50.25).
        If index2(0) > gt1(0) Then
            wd(4) = index2(0) + xx * b
            wd(5) = index2(1)
        Else
            wd(4) = index2(0) - xx * b
            wd(5) = index2(1)
            index1(0) = index1(0) - xx * b
            index1(1) = index1(1)
            gt2(0) = gt2(0) - xx * b
            gt2(1) = gt2(1)

        End If
        If et.ObjectName = "AcDbText" Then
            ' Move shifts by the vector from the text's insertion point to index1, so the
            ' insertion point lands exactly there.
            et.Move(gt3, index1)
            acaddoc.ModelSpace.AddLightWeightPolyline(wd)
            ' Loops back to 111 for the next leader.
            GoTo 111
        End If
line2:
888:
    End Sub


End Class
