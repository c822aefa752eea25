' Two AutoCAD commands that run only when the active layer is one of fourteen pipeline layers,
' each turning that layer into a type name through GetTypeName. hzgx1 just opens the 输入属性 form for
' that type. hzlg first shows PipeSettingsForm modally, then reads the shared LegendHeight and
' LegendBlockCount values the form leaves behind. It then loops: ask for an appurtenance code,
' choose a block name from it, pick a point, join the point to the one before with a line and a
' text label, and insert the symbol block. Both commands set the shared acadapp and acaddoc fields
' before they use them.
Imports System.Math

Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices

Partial Public Class PipelineCommands
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    ''' <summary>
    ''' Opens the attribute-input form modelessly with Show, so the command returns while the form
    ''' stays open.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("hzgx1")> _
    Public Sub hzgx1()
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        Dim sjbshuxing1 As 输入属性
        Dim theActiveLayer As String
        Dim strtypename As String

        theActiveLayer = acaddoc.ActiveLayer.Name
        ' Only the fourteen pipeline layers pass this check; any other active layer shows a
        ' message and ends the command before anything is created.
        If theActiveLayer <> "JL" And theActiveLayer <> "JT" And theActiveLayer <> "YL" And theActiveLayer <> "YT" And theActiveLayer <> "WL" And theActiveLayer <> "WT" And theActiveLayer <> "LL" _
     And theActiveLayer <> "LT" And theActiveLayer <> "DL" And theActiveLayer <> "DT" And theActiveLayer <> "RL" And theActiveLayer <> "RT" And theActiveLayer <> "GL" And theActiveLayer <> "GT" Then
            MsgBox("请选择管线图层!")
            Exit Sub
        End If

        strtypename = GetTypeName(theActiveLayer)
        sjbshuxing1 = New 输入属性(strtypename)
        sjbshuxing1.Show()
    End Sub

    ''' <summary>
    ''' Draws a chain of pipeline symbols: each picked point gets a block, and from the second pick
    ''' on, the previous and current points are joined by a line with a text label beside its
    ''' midpoint.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("hzlg")> _
Public Sub hzlg()

        ' Any runtime error is ignored and execution carries on at the next statement, so a
        ' failing insert or lookup does not stop the loop.
        On Error Resume Next
        Dim db As Database = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Autodesk.AutoCAD.EditorInput.Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor

        Dim xyblxing As String
        Dim sjbdalei As String
        Dim tjstr As String
        Dim theActiveLayer As String
        Dim strtypename As String
        Dim strdaxiaofangshitp As String
        Dim shebeiblk As PipeSettingsForm
        Dim ptStart As Autodesk.AutoCAD.Geometry.Point3d
        Dim ptResult As Autodesk.AutoCAD.EditorInput.PromptPointResult
        Dim Result As Autodesk.AutoCAD.EditorInput.PromptResult
        Dim prPointOpt As Autodesk.AutoCAD.EditorInput.PromptPointOptions
        Dim prStrOpt As Autodesk.AutoCAD.EditorInput.PromptStringOptions
        Dim j As Integer
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        Dim ang As Double
        Dim phi2 As Double
        Dim jlx As Double
        Dim jly As Double
        Dim phi As Double
        Dim bizhi As Double

        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument

        theActiveLayer = acaddoc.ActiveLayer.Name

        If theActiveLayer <> "JL" And theActiveLayer <> "JT" And theActiveLayer <> "YL" And theActiveLayer <> "YT" And theActiveLayer <> "WL" And theActiveLayer <> "WT" And theActiveLayer <> "LL" _
     And theActiveLayer <> "LT" And theActiveLayer <> "DL" And theActiveLayer <> "DT" And theActiveLayer <> "RL" And theActiveLayer <> "RT" And theActiveLayer <> "GL" And theActiveLayer <> "GT" Then
            MsgBox("请选择管线图层!")
            Exit Sub
        End If

        strtypename = GetTypeName(theActiveLayer)
        ' Turns the type name into a one-letter group that picks both the menu text and the
        ' block-name table; a type name not listed here keeps the group "J".
        Dim strshuxing As String = "J"
        If strtypename = "JS" Then
            strshuxing = "J"
        ElseIf strtypename = "YS" Then
            strshuxing = "Y"
        ElseIf strtypename = "WS" Then
            strshuxing = "W"
        ElseIf strtypename = "GD" Then
            strshuxing = "L"
        ElseIf strtypename = "DX" Then
            strshuxing = "D"
        ElseIf strtypename = "TQ" Then
            strshuxing = "R"
        ElseIf strtypename = "SY" Then
            strshuxing = "G"
        End If
        shebeiblk = New PipeSettingsForm

        ' Shown modally, so LegendHeight and LegendBlockCount are read only after the user closes
        ' the settings form.
        shebeiblk.ShowDialog()

        ' LegendHeight is used as the label text string, not as a size.
        tjstr = LegendHeight
        j = 1
        ' The scale is LegendBlockCount divided by 1000, so a count of 1000 gives scale 1. The
        ' same value sets block scale, text height and label offset.
        bizhi = LegendBlockCount / 1000
        ' The default code for the first prompt; later prompts default to whatever the user
        ' entered last.
        xyblxing = "1"

        ' The loop has no exit condition of its own; only Cancel at the code prompt or the point
        ' prompt ends the command.
        Do While True
111:
            sjbdalei = ""
            If strshuxing = "J" Then
                sjbdalei = "1、检修井；2、阀门；3、消火栓；4、预留口；5、水表；0、空"
            ElseIf strshuxing = "Y" Or strshuxing = "W" Then
                sjbdalei = "1、立管；2、检查井；3、雨篦；4、污篦；5、预留口；6、进水口；7、出水口；8、化粪池；0、空"
            ElseIf strshuxing = "R" Then
                sjbdalei = "1、检修井；2、阀门；3、出入地；4、预留口；5、调压箱；6、凝水缸；0、空"
            ElseIf strshuxing = "L" Then
                sjbdalei = "1、检修井；2、上杆；3、出入地；4、预留口；5、配电箱；6、控制柜；0、空"
            ElseIf strshuxing = "D" Then
                sjbdalei = "1、电信人孔；2、电信手孔；3、出入地；4、预留口；5、接线箱；0、空"
            ElseIf strshuxing = "G" Then
                sjbdalei = "1、检修井；2、阀门；3、出入地；4、预留口；5、调压箱；6、凝水缸；0、空"
            End If
            ed.WriteMessage(sjbdalei)

            prStrOpt = New Autodesk.AutoCAD.EditorInput.PromptStringOptions(vbCrLf & "请输入附属物")
            prStrOpt.DefaultValue = xyblxing
            Result = ed.GetString(prStrOpt)
            If Result.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.Cancel Then Exit Sub
            xyblxing = Result.StringResult

            ' Fallback block name, used for code 0 and for any code the table below does not list.
            strdaxiaofangshitp = Getdalei(strtypename) & "_TCD"

            If strshuxing = "J" Then
                If xyblxing = "1" Then
                    strdaxiaofangshitp = "GS_JXJ"
                ElseIf xyblxing = "2" Then
                    strdaxiaofangshitp = "GS_FM"
                ElseIf xyblxing = "3" Then
                    strdaxiaofangshitp = "GS_XHS"
                ElseIf xyblxing = "4" Then
                    strdaxiaofangshitp = "GS_YLK"
                ElseIf xyblxing = "5" Then
                    strdaxiaofangshitp = "GS_SB"
                End If
            End If


            ' In the "Y" and "W" groups, codes 3 and 4 both select PS_YSB.
            If strshuxing = "Y" Or strshuxing = "W" Then
                If xyblxing = "1" Then
                    strdaxiaofangshitp = "PS_LG"
                ElseIf xyblxing = "2" Then
                    strdaxiaofangshitp = "PS_JCJ"
                ElseIf xyblxing = "3" Then
                    strdaxiaofangshitp = "PS_YSB"
                ElseIf xyblxing = "4" Then
                    strdaxiaofangshitp = "PS_YSB"
                ElseIf xyblxing = "5" Then
                    strdaxiaofangshitp = "PS_YLK"
                ElseIf xyblxing = "6" Then
                    strdaxiaofangshitp = "PS_JSK"
                ElseIf xyblxing = "7" Then
                    strdaxiaofangshitp = "PS_CSK"
                ElseIf xyblxing = "8" Then
                    strdaxiaofangshitp = "PS_HFC"
                End If
            ElseIf strshuxing = "R" Then
                If xyblxing = "1" Then
                    strdaxiaofangshitp = "RQ_JXJ"
                ElseIf xyblxing = "2" Then
                    strdaxiaofangshitp = "RQ_FM"
                ElseIf xyblxing = "3" Then
                    strdaxiaofangshitp = "RQ_CRD"
                ElseIf xyblxing = "4" Then
                    strdaxiaofangshitp = "RQ_YLK"
                ElseIf xyblxing = "5" Then
                    strdaxiaofangshitp = "RQ_TYX"
                ElseIf xyblxing = "6" Then
                    strdaxiaofangshitp = "RQ_NSG"
                End If
            ElseIf strshuxing = "L" Then
                If xyblxing = "1" Then
                    strdaxiaofangshitp = "DL_JXJ"
                ElseIf xyblxing = "2" Then
                    strdaxiaofangshitp = "DL_SG"
                ElseIf xyblxing = "3" Then
                    strdaxiaofangshitp = "DL_CRD"
                ElseIf xyblxing = "4" Then
                    strdaxiaofangshitp = "DL_YLK"
                ElseIf xyblxing = "5" Then
                    strdaxiaofangshitp = "DL_PDX"
                ElseIf xyblxing = "6" Then
                    strdaxiaofangshitp = "DL_KZG"
                End If
            ElseIf strshuxing = "D" Then
                If xyblxing = "1" Then
                    strdaxiaofangshitp = "TX_RK"
                ElseIf xyblxing = "2" Then
                    strdaxiaofangshitp = "TX_SK"
                ElseIf xyblxing = "3" Then
                    strdaxiaofangshitp = "TX_CRD"
                ElseIf xyblxing = "4" Then
                    strdaxiaofangshitp = "TX_YLK"
                ElseIf xyblxing = "5" Then
                    strdaxiaofangshitp = "TX_JXX"
                End If
            ElseIf strshuxing = "G" Then
                If xyblxing = "1" Then
                    strdaxiaofangshitp = "GY_JXJ"
                ElseIf xyblxing = "2" Then
                    strdaxiaofangshitp = "GY_FM"
                ElseIf xyblxing = "3" Then
                    strdaxiaofangshitp = "GY_CRD"
                ElseIf xyblxing = "4" Then
                    strdaxiaofangshitp = "GY_YLK"
                ElseIf xyblxing = "5" Then
                    strdaxiaofangshitp = "GY_TYX"
                ElseIf xyblxing = "6" Then
                    strdaxiaofangshitp = "GY_NSG"
                End If
            End If

            prPointOpt = New Autodesk.AutoCAD.EditorInput.PromptPointOptions(vbCrLf & "取位置")
            ptResult = ed.GetPoint(prPointOpt)
            ' Only Cancel ends the command here; any other status still goes on to read
            ' ptResult.Value.
            If ptResult.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.Cancel Then Exit Sub
            ptStart = ptResult.Value

            x1 = ptStart.Coordinate(0)

            y1 = ptStart.Coordinate(1)
            ' The symbol is unrotated unless one of the block names tested below switches it to
            ' the segment direction.
            phi = 0.0
            ' j counts picks, so on the first pick there is no previous point, and no line, label
            ' or direction block is drawn.
            If j > 1 Then
                Dim stpt1 As New Point3d(x2, y2, 0)
                addline(stpt1, ptStart, 0)
                ' Vertical segments are handled apart from the Atan branches because x2 - x1 is
                ' zero there. Previous point above current gives 1.5π (pointing down); previous
                ' point below gives about π/2.
                If y2 > y1 And x2 = x1 Then
                    ang = CDbl(Trim(Str(1.5 * PI)))
                    phi2 = CDbl(Trim(Str(1.5 * PI)))
                End If
                If y2 < y1 And x2 = x1 Then
                    ang = CDbl(Trim(Str(1.5707963)))
                    phi2 = CDbl(Trim(Str(1.5707963)))
                End If
                ' phi2 is the direction from the previous point to the current one. With the
                ' previous point to the right, π is added. For example, previous (10,0) and
                ' current (0,0) give phi2 = 0 + π.
                If x2 > x1 Then
                    ang = Math.Atan((y2 - y1) / (x2 - x1))
                    phi2 = Math.Atan((y2 - y1) / (x2 - x1)) + PI
                End If
                ' With the previous point to the left, Atan already gives the travel direction, so
                ' ang and phi2 are equal. For example, previous (0,0) and current (10,10) give ang
                ' = atan(1) ≈ 0.785.
                If x2 < x1 Then
                    ang = Math.Atan((y2 - y1) / (x2 - x1))
                    phi2 = Math.Atan((y2 - y1) / (x2 - x1))
                End If

                ' The label sits at the segment midpoint, pushed 0.6 × scale along the
                ' perpendicular. The sign of the shift depends on which range ang falls in.
                If ang > 1.5707963 And ang <= 1.5 * PI Then
                    jlx = (x2 + x1) / 2 + 0.6 * bizhi * Math.Sin(ang)
                    jly = (y2 + y1) / 2 - 0.6 * bizhi * Math.Cos(ang)
                End If
                ' Continuing the (0,0) to (10,10) example with scale 1, ang ≈ 0.785 takes this
                ' branch. It gives (5 - 0.424, 5 + 0.424), which puts the label above-left of the
                ' line.
                If ang <= 1.5707963 Or ang > 1.5 * PI Then
                    jlx = (x2 + x1) / 2 - 0.6 * bizhi * Math.Sin(ang)
                    jly = (y2 + y1) / 2 + 0.6 * bizhi * Math.Cos(ang)
                End If

                ' For the "YS" and "WS" types, a PS_LX block is placed at the segment midpoint and
                ' rotated along the travel direction phi2.
                If strtypename = "YS" Or strtypename = "WS" Then
                    Dim strname As String = "PS_LX"
                    Dim insertpt As Point3d = New Point3d((x2 + x1) / 2, (y2 + y1) / 2, 0)
                    Insertblockref(strname, insertpt, New Scale3d(bizhi, bizhi, bizhi), phi2)
                End If

                ' Only these block names take the segment direction as their rotation; all other
                ' symbols stay at 0.
                If strdaxiaofangshitp = "PS_YLK" Or strdaxiaofangshitp = "PS_JSK" Or strdaxiaofangshitp = "PS_CSK" Or strdaxiaofangshitp.Contains("YLK") Then
                    phi = phi2
                End If
                ' The three-element array holds the COM insertion point, with z left at 0.
                Dim ar1(2) As Double
                ar1(1) = jly : ar1(0) = jlx
                ' AddText's third argument is the text height, so labels scale with the same
                ' factor as the blocks.
                Dim txtplyw2 As AutoCAD.AcadText = acaddoc.ModelSpace.AddText(tjstr, ar1, bizhi)

                ' The label is rotated by ang, not phi2. For non-vertical segments ang comes from
                ' Atan, which lies between -π/2 and π/2.
                txtplyw2.Rotation = ang
            End If

            '插入符号
            Insertblockref(strdaxiaofangshitp, ptStart, New Scale3d(bizhi, bizhi, bizhi), phi)
            ' The current pick becomes the previous point for the next segment, and only after the
            ' symbol has been inserted.
            x2 = x1 : y2 = y1
            j = j + 1
        Loop
    End Sub

End Class
