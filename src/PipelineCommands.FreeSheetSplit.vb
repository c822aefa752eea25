' Turns a comma-separated sheet list into one drawing per sheet. Each line of the file at
' gxfftxtwj is read as number,x1,y1,x2,y2, and reading stops at the first empty line. The gxzyff1
' command passes each sheet's corners and the path gxfftxtml\<number>.dwg to copyent. The gxzyff2
' command reopens those same paths through the COM object model, cuts away everything outside a
' 250-unit square that starts at the sheet's lower-left corner, inserts a frame block, and writes
' coordinate ticks, titles and a neighbour index before saving. The zscgtck command only shows a
' dialog.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Partial Public Class PipelineCommands
    Implements IExtensionApplication

    ''' <summary>
    ''' Each line becomes one copyent call, with Pt1 at (x1, y1) and Pt2 at (x2, y2), both at z 0.
    ''' The split fields are strings converted to Double on assignment, so a non-numeric coordinate
    ''' or a line with fewer than five fields throws and ends the command.
    ''' </summary>
    <CommandMethod("gxzyff1")> Public Sub SplitLinesToDwg()
        Dim acCurDb As Database = HostApplicationServices.WorkingDatabase
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim r As Integer
        Dim line As String
        Dim jd As String = ""
        Dim ptc(2), pto(2) As Double
        Dim strmdlh As String = ""
        r = 0
        FileOpen(1, gxfftxtwj, Microsoft.VisualBasic.OpenMode.Input)
        Dim s As Object
        Dim bh As String
        Dim a, b, c, d As Double
        Dim r10 As Long
        r10 = 0
        line = "" '定义line是一个字符串，为空
        Dim Pt1, Pt2 As Point3d '定义Pt1、Pt2为点变量（支持带z坐标的空间点）
        Do While Not EOF(1) '循环读取txt文件中的每一行信息，直到文件尾
            line = LineInput(1) '读取txt文件中一行文本信息赋给line
            If line = "" Then '如果line为空，跳出循环
                Exit Do
            Else
                s = Split(line, ",") '将line这行文本信息按逗号分开赋给‘s’数组
                bh = s(0)

                a = s(1)
                c = s(2)

                b = s(3)
                d = s(4)

                r10 = r10 + 1
                ptc(0) = a
                ptc(1) = c
                ptc(2) = 0
                pto(0) = b
                pto(1) = d
                pto(2) = 0
                jd = bh
                Pt1 = New Point3d(ptc(0), ptc(1), 0)
                Pt2 = New Point3d(pto(0), pto(1), 0)
                ' The target drawing is named by the raw number field. For example, the line
                ' "12,0,0,250,250" gives gxfftxtml\12.dwg with corners (0,0) and (250,250).
                copyent(Pt1, Pt2, acCurDb, ed, gxfftxtml + "\" + jd + ".dwg")

            End If
        Loop
        FileClose(1)
    End Sub

    ''' <summary>
    ''' The Session flag runs the command in the application context, which it needs in order to
    ''' open, activate and close other drawings through AcadApplication while it runs.
    ''' </summary>
    <CommandMethod("gxzyff2", CommandFlags.Session)> Public Sub DrawSheetFrames()
        Dim acCurDb As Database = HostApplicationServices.WorkingDatabase
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim r As Integer
        Dim line As String
        Dim jd As String = "4"
        Dim ptc(2), pto(2) As Double
        Dim strmdl As String = ""
        r = 0
        Dim s As Object
        Dim bh As String
        Dim a, b, c, d As Double
        Dim arrd(,) As Long
        Dim r10 As Long
        r10 = 0
        line = "" '定义line是一个字符串，为空
        Dim vertexes(9) As Double
        Dim ns(8) As String
        Dim wo(3), xx(2) As Double
        Dim ptcentr(2) As Double
        a = 110750
        c = 30500
        b = 111000
        d = 30750
        ' This first pass only counts the lines before the first empty one so that arrd can be
        ' sized; the values parsed here are discarded.
        FileOpen(1, gxfftxtwj, Microsoft.VisualBasic.OpenMode.Input)
        Do While Not EOF(1) '循环读取txt文件中的每一行信息，直到文件尾
            line = LineInput(1) '读取txt文件中一行文本信息赋给line
            If line = "" Then '如果line为空，跳出循环
                Exit Do
            Else
                s = Split(line, ",") '将line这行文本信息按逗号分开赋给‘s’数组
                bh = s(0)

                a = s(1)
                c = s(2)

                b = s(3)
                d = s(4)

                r10 = r10 + 1

            End If
        Loop
        FileClose(1)

        r = 0
        ' There is one row per counted line, holding x1, y1, x2, y2 and the sheet number as Long.
        ' Fractional coordinates are therefore rounded in arrd (and in the frame polyline), but
        ' not in ptc, which the trim, erase and labels use.
        ReDim arrd(r10 - 1, 4)
        ' The whole file is kept in memory so that each sheet can be compared with every other
        ' sheet when building the neighbour index.
        Dim sheets() As String = IO.File.ReadAllLines(gxfftxtwj)
        Try
            FileOpen(1, gxfftxtwj, Microsoft.VisualBasic.OpenMode.Input)
            Do While Not EOF(1) '循环读取txt文件中的每一行信息，直到文件尾
                line = LineInput(1) '读取txt文件中一行文本信息赋给line
                If line = "" Then '如果line为空，跳出循环
                    Exit Do
                Else
                    s = Split(line, ",") '将line这行文本信息按逗号分开赋给‘s’数组
                    bh = s(0)
                    a = s(1)
                    c = s(2)
                    b = s(3)
                    d = s(4)
                    jd = bh
                    ' Lines with an empty number are skipped, but r still advances, which keeps
                    ' arrd rows in step with file lines. CLng needs a numeric number; otherwise
                    ' the outer Catch closes the file, shows the message and abandons the
                    ' remaining sheets.
                    If jd <> "" Then
                        arrd(r, 0) = a
                        arrd(r, 1) = c
                        arrd(r, 2) = b
                        arrd(r, 3) = d
                        arrd(r, 4) = CLng(jd)
                        ptc(0) = a
                        ptc(1) = c
                        ptc(2) = 0
                        pto(0) = b
                        pto(1) = d
                        pto(2) = 0
                        ' Five vertices close the rectangle: (x1,y1), (x1,y2), (x2,y2), (x2,y1)
                        ' and back to (x1,y1).
                        vertexes(0) = arrd(r, 0)
                        vertexes(1) = arrd(r, 1)
                        vertexes(2) = arrd(r, 0)
                        vertexes(3) = arrd(r, 3)
                        vertexes(4) = arrd(r, 2)
                        vertexes(5) = arrd(r, 3)
                        vertexes(6) = arrd(r, 2)
                        vertexes(7) = arrd(r, 1)
                        vertexes(8) = arrd(r, 0)
                        vertexes(9) = arrd(r, 1)
                        dalj = (gxfftxtml + "\" + jd + ".dwg")
                        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
                        ' The drawing must already exist at gxfftxtml\<number>.dwg. Once opened it
                        ' becomes ActiveDocument, which every following acaddoc call relies on.
                        acadapp.Documents.Open(gxfftxtml + "\" + jd + ".dwg", False, True)
                        acaddoc = acadapp.ActiveDocument
                        acaddoc.ModelSpace.AddLightWeightPolyline(vertexes)
                        Try
                            ' If the FS style is missing, the error is ignored and the current
                            ' style stays.
                            acaddoc.ActiveTextStyle = acaddoc.TextStyles.Item("FS")
                        Catch ex As System.Exception

                        End Try

                        acadapp.Application.ZoomScaled(0.65, AutoCAD.AcZoomScaleType.acZoomScaledRelative)

                        ' These keystrokes start TRIM, pick the new frame at its corner ptc as the
                        ' cutting edge and end edge selection with a space. They then draw four
                        ' fence segments 0.02 outside the square from ptc to ptc + 250, so only
                        ' pieces sticking out past the frame are trimmed. The square is always 250
                        ' wide, whatever x2 and y2 are; for example, ptc (110750, 30500) puts the
                        ' fences through x 110749.98 and 111000.02.
                        acaddoc.SendCommand("TRIM ")
                        strmdl = ptc(0) & "," & ptc(1) & " "
                        acaddoc.SendCommand(strmdl)
                        acaddoc.SendCommand(" ")
                        strmdl = "F " & ptc(0) - 0.02 & "," & ptc(1) - 0.02 & " " & ptc(0) - 0.02 & "," & ptc(1) + 250.02 & " "
                        acaddoc.SendCommand(strmdl)
                        strmdl = "F " & ptc(0) - 0.02 & "," & ptc(1) + 250.02 & " " & ptc(0) + 250.02 & "," & ptc(1) + 250.02 & " "
                        acaddoc.SendCommand(strmdl)
                        strmdl = "F " & ptc(0) + 250.02 & "," & ptc(1) + 250.02 & " " & ptc(0) + 250.02 & "," & ptc(1) - 0.02 & " "
                        acaddoc.SendCommand(strmdl)
                        strmdl = "F " & ptc(0) + 250.02 & "," & ptc(1) - 0.02 & " " & ptc(0) - 0.02 & "," & ptc(1) - 0.02 & " "
                        acaddoc.SendCommand(strmdl)
                        acaddoc.SendCommand(" ")
                        acaddoc.SendCommand(" ")
                        ' ERASE first selects everything, then R removes from the selection
                        ' whatever lies inside or crosses the 250-unit crossing polygon. As a
                        ' result, only entities wholly outside the sheet are erased.
                        strmdl = "ERASE ALL R CP " & ptc(0) & "," & ptc(1) & " " & ptc(0) & "," & ptc(1) + 250 & " " & ptc(0) + 250 & "," & ptc(1) + 250 & " " & ptc(0) + 250 & "," & ptc(1) & " "
                        acaddoc.SendCommand(strmdl)
                        acaddoc.SendCommand(" ")
                        acaddoc.SendCommand(" ")
                        acaddoc.SendCommand(vbCr)
                        acadapp.Update()
                        Try
                            ' Block insertion, the GXTK style and the TK layer share one Try. If
                            ' the block file is missing, the style and layer are not set either,
                            ' and the later text goes to the current ones.
                            acaddoc.ModelSpace.InsertBlock(ptc, syspath + "\gxsystem\TK500.dwg", 1, 1, 1, 0)
                            acaddoc.ActiveTextStyle = acaddoc.TextStyles.Item("GXTK")
                            acaddoc.ActiveLayer = acaddoc.Layers.Item("TK")
                        Catch ex As System.Exception
                        End Try
                        ' The array is cleared so that no neighbour number from the previous sheet
                        ' carries over.
                        ReDim ns(8)
                        ns(0) = arrd(r, 4)
                        ' Each slot takes the number of the listed sheet lying next to this one on
                        ' that side (ns(1) below left ... ns(8) above right), else it stays empty.
                        For Each other As String In sheets
                            ' Like the reading loops, this scan stops at the first empty line.
                            If other = "" Then Exit For
                            Dim o As Object = Split(other, ",")
                            ' Offsets are counted in whole sheet sizes from this sheet's corner,
                            ' using the current line's a, b, c and d. For example, with x1 0, x2
                            ' 250, y1 0 and y2 250, a sheet at (250, -250) gives "1,-1", index 2,
                            ' so its number goes to ns(3). The sheet itself gives "0,0", which is
                            ' not in the list. Math.Round rounds halves to even.
                            Dim k As Integer = Array.IndexOf(New String() {"-1,-1", "0,-1", "1,-1", "-1,0", "1,0", "-1,1", "0,1", "1,1"}, Math.Round((o(1) - a) / (b - a)) & "," & Math.Round((o(2) - c) / (d - c)))
                            If k >= 0 Then ns(k + 1) = o(0)
                        Next
                        wo(0) = arrd(r, 0)
                        wo(1) = arrd(r, 1)
                        wo(2) = arrd(r, 2)
                        wo(3) = arrd(r, 3)
                        ' The neighbour numbers form a 3 by 3 grid above the frame's left end,
                        ' with columns at x offsets 2, 9.5 and 17 and rows at y offsets 259, 263
                        ' and 267. The middle cell stays empty for this sheet, and ns(1) to ns(3),
                        ' the sheets below, sit on the lowest row.
                        xx(1) = ptc(1) + 257.5 + 1.5
                        xx(0) = ptc(0) + 2

                        acaddoc.ModelSpace.AddText(ns(1), xx, 1)

                        xx(1) = ptc(1) + 257.5 + 1.5
                        xx(0) = ptc(0) + 7.5 + 2

                        acaddoc.ModelSpace.AddText(ns(2), xx, 1)

                        xx(1) = ptc(1) + 257.5 + 1.5
                        xx(0) = ptc(0) + 15 + 2

                        acaddoc.ModelSpace.AddText(ns(3), xx, 1)

                        xx(1) = ptc(1) + 257.5 + 4 + 1.5
                        xx(0) = ptc(0) + 2

                        acaddoc.ModelSpace.AddText(ns(4), xx, 1)

                        xx(1) = ptc(1) + 257.5 + 4 + 1.5
                        xx(0) = ptc(0) + 15 + 2

                        acaddoc.ModelSpace.AddText(ns(5), xx, 1)

                        xx(1) = ptc(1) + 257.5 + 8 + 1.5
                        xx(0) = ptc(0) + 2

                        acaddoc.ModelSpace.AddText(ns(6), xx, 1)

                        xx(1) = ptc(1) + 257.5 + 8 + 1.5
                        xx(0) = ptc(0) + 7.5 + 2

                        acaddoc.ModelSpace.AddText(ns(7), xx, 1)

                        xx(1) = ptc(1) + 257.5 + 8 + 1.5
                        xx(0) = ptc(0) + 15 + 2

                        acaddoc.ModelSpace.AddText(ns(8), xx, 1)

                        xx(0) = ptc(0) + 125
                        xx(1) = ptc(1) + 257.5
                        xx(2) = 0

                        ptcentr(0) = xx(0)
                        ptcentr(1) = xx(1)
                        ptcentr(2) = 0
                        Dim objentr As AutoCAD.AcadText
                        ' The title shows the lower-left corner as y/1000, then x/1000, with one
                        ' decimal; for example, (110500, 30500) gives "30.5-110.5".
                        objentr = acaddoc.ModelSpace.AddText(Format(ptc(1) / 1000, "0.0") & "-" & Format(ptc(0) / 1000, "0.0"), xx, 2.25)

                        ' With a centred alignment, AutoCAD positions the text by
                        ' TextAlignmentPoint rather than by the insertion point given to AddText,
                        ' so that point is set after Alignment.
                        objentr.Alignment = AutoCAD.AcAlignment.acAlignmentCenter
                        objentr.TextAlignmentPoint = ptcentr
                        xx(0) = ptc(0) + 125
                        xx(1) = ptc(1) + 257.5 + 4
                        ptcentr(0) = xx(0)
                        ptcentr(1) = xx(1)
                        ptcentr(2) = 0
                        ' The fixed caption is centred 4 units above the title line, and the sheet
                        ' number is centred 4 units above the caption.
                        objentr = acaddoc.ModelSpace.AddText("图名", xx, 2.25)
                        objentr.Alignment = AutoCAD.AcAlignment.acAlignmentCenter
                        objentr.TextAlignmentPoint = ptcentr
                        xx(0) = ptc(0) + 125
                        xx(1) = ptc(1) + 257.5 + 8
                        ptcentr(0) = xx(0)
                        ptcentr(1) = xx(1)
                        ptcentr(2) = 0
                        objentr = acaddoc.ModelSpace.AddText(ns(0), xx, 2.25)
                        objentr.Alignment = AutoCAD.AcAlignment.acAlignmentCenter
                        objentr.TextAlignmentPoint = ptcentr

                        Dim ptzx(1) As Double
                        Dim text1 As AutoCAD.AcadText

                        ptzx(0) = ptc(0)
                        ptzx(1) = ptc(1)
                        xx(0) = ptzx(0) - 5.5
                        xx(1) = ptzx(1) + 0.25
                        ' Each of the left and right edges gets six labels at 50-unit steps. The
                        ' corner labels show the full y in thousands, while the inner ones show (y
                        ' Mod 10000)/1000 plus the step. For example, y 30500 gives "30.50" at the
                        ' bottom corner, then "0.55", "0.60", "0.65", "0.70", and "30.75" at the
                        ' top.
                        text1 = acaddoc.ModelSpace.AddText(Format(ptzx(1) / 1000, "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) - 5.75
                        xx(1) = ptzx(1) + 50
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(1) Mod 10000) / 1000 + 0.05), "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) - 5.75
                        xx(1) = ptzx(1) + 100
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(1) Mod 10000) / 1000 + 0.1), "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) - 5.75
                        xx(1) = ptzx(1) + 150
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(1) Mod 10000) / 1000 + 0.15), "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) - 5.75
                        xx(1) = ptzx(1) + 200
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(1) Mod 10000) / 1000 + 0.2), "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) - 5.5
                        xx(1) = ptzx(1) + 250 + 0.25
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(1) + 250) / 1000), "0.00"), xx, 1.25)

                        ' The right edge repeats the left-edge values, placed 0.5 or 2.25 units
                        ' outside the frame.
                        xx(0) = ptzx(0) + 250 + 0.5
                        xx(1) = ptzx(1) + 0.25
                        text1 = acaddoc.ModelSpace.AddText(Format(ptzx(1) / 1000, "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) + 250 + 2.25
                        xx(1) = ptzx(1) + 50
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(1) Mod 10000) / 1000 + 0.05), "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) + 250 + 2.25
                        xx(1) = ptzx(1) + 100
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(1) Mod 10000) / 1000 + 0.1), "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) + 250 + 2.25
                        xx(1) = ptzx(1) + 150
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(1) Mod 10000) / 1000 + 0.15), "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) + 250 + 2.25
                        xx(1) = ptzx(1) + 200
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(1) Mod 10000) / 1000 + 0.2), "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) + 250 + 0.5
                        xx(1) = ptzx(1) + 250 + 0.25
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(1) + 250) / 1000), "0.00"), xx, 1.25)


                        ' The bottom corner labels are shifted left by the character count of x
                        ' minus 3, plus 0.25; for example, x 110750 has six characters, so the
                        ' label starts at x - 3.25. The inner labels use the same Mod 10000 rule,
                        ' so this x gives "0.80" at +50.
                        xx(0) = ptzx(0) - (Len(CStr(ptzx(0))) - 3) - 0.25
                        xx(1) = ptzx(1) - 5.25
                        text1 = acaddoc.ModelSpace.AddText(Format((ptzx(0)) / 1000, "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) + 50 - 1
                        xx(1) = ptzx(1) - 5.5
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(0) Mod 10000) / 1000 + 0.05), "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) + 100 - 1
                        xx(1) = ptzx(1) - 5.5
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(0) Mod 10000) / 1000 + 0.1), "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) + 150 - 1
                        xx(1) = ptzx(1) - 5.5
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(0) Mod 10000) / 1000 + 0.15), "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) + 200 - 1
                        xx(1) = ptzx(1) - 5.5
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(0) Mod 10000) / 1000 + 0.2), "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) + 250 - (Len(CStr(ptzx(0) + 250)) - 3) - 0.25
                        xx(1) = ptzx(1) - 5.25
                        text1 = acaddoc.ModelSpace.AddText(Format((ptzx(0) + 250) / 1000, "0.00"), xx, 1.25)

                        ' The top edge repeats the bottom labels, placed 4 to 4.5 units above the
                        ' frame.
                        xx(0) = ptzx(0) - (Len(CStr(ptzx(0))) - 3) - 0.25
                        xx(1) = ptzx(1) + 250 + 4
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(0)) / 1000), "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) + 50 - 1
                        xx(1) = ptzx(1) + 250 + 4.5
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(0) Mod 10000) / 1000 + 0.05), "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) + 100 - 1
                        xx(1) = ptzx(1) + 250 + 4.5
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(0) Mod 10000) / 1000 + 0.1), "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) + 150 - 1
                        xx(1) = ptzx(1) + 250 + 4.5
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(0) Mod 10000) / 1000 + 0.15), "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) + 200 - 1
                        xx(1) = ptzx(1) + 250 + 4.5
                        text1 = acaddoc.ModelSpace.AddText(Format(((ptzx(0) Mod 10000) / 1000 + 0.2), "0.00"), xx, 1.25)

                        xx(0) = ptzx(0) + 250 - (Len(CStr(ptzx(0) + 250)) - 3) - 0.25
                        xx(1) = ptzx(1) + 250 + 4
                        text1 = acaddoc.ModelSpace.AddText(Format((ptzx(0) + 250) / 1000, "0.00"), xx, 1.25)

                        ' Close(True) saves the drawing back to its path. DoEvents then processes
                        ' pending window messages before the next sheet is opened.
                        acaddoc.SendCommand(" ")
                        acadapp.ZoomExtents()

                        acadapp.Update()

                        acaddoc.Close(True)

                        acadapp.Update()

                        System.Windows.Forms.Application.DoEvents()
                    End If

                    r = r + 1
                End If
            Loop
            FileClose(1)
        Catch ex As System.Exception
            ' Sheets finished before the failure have already been saved and closed; the drawing
            ' open at that moment stays open.
            FileClose(1)
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Shows ResultDrawingForm modally, so the command returns only when the dialog closes.
    ''' </summary>
    <CommandMethod("zscgtck")> Public Sub ShowSettingsDialog2()
        Dim form1 As New ResultDrawingForm '实例化窗体类
        form1.ShowDialog() '弹窗显示
    End Sub

End Class
