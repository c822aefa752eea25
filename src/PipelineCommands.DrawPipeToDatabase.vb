' Implements an AutoCAD command that draws a pipeline point by point on a pipeline layer and, once
' the user cancels, writes the new points and every segment to the survey Access database. It
' first fixes the pipe class from the active layer and reads one attribute string for the run.
' Each picked point then draws a segment from the previous point with a size label and is looked
' up in the Point table. A point that is not found gets a number, elevation, feature and
' appurtenance typed in, plus a symbol and a number label. Per-point values go into class-level
' lists that share one index (CoordX, CoordY, dhList, hList, dtzList, fswList, cList), and
' per-segment depths go into qdmsList and zdmsList. On cancel or a runtime error, the lists are
' replayed into the GXPoint and GXLine types for the class and then set to Nothing.
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime

Partial Public Class PipelineCommands
    Implements IExtensionApplication


#Region "绘制图形"



    '功能：在AutoCAD中逐点绘制管线，将管线点、线属性批量入库。
    <Autodesk.AutoCAD.Runtime.CommandMethod("hzgx")> _
    Public Sub hzgx()
        ' Nothing can be stored without a survey database path, so the command stops before
        ' touching the drawing.
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!")
            Exit Sub
        End If
        ' Until the On Error GoTo L0 after the first pick, a runtime error is passed over and
        ' execution continues with the next statement.
        On Error Resume Next
        Dim db As Database = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase
        Dim cad_small6 As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed_small6 As Autodesk.AutoCAD.EditorInput.Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        ' The lists are created fresh on each run; the n-th entry of each per-point list describes
        ' the same picked point, while qdmsList and zdmsList hold one entry per segment.
        hList = New List(Of Double)
        dhList = New List(Of String)
        dtzList = New List(Of String)
        fswList = New List(Of String)
        qdmsList = New List(Of Double)
        zdmsList = New List(Of Double)
        cList = New List(Of Boolean)
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        Dim sLayer As String = acaddoc.ActiveLayer.Name
        ' Only the fourteen listed layer names are accepted, an L and a T name for each of seven
        ' letters; the class is then derived from the layer name.
        If sLayer <> "JL" And sLayer <> "JT" And sLayer <> "YL" And sLayer <> "YT" And sLayer <> "WL" And sLayer <> "WT" And sLayer <> "LL" And sLayer <> "LT" And sLayer <> "DL" And sLayer <> "DT" And sLayer <> "RL" And sLayer <> "RT" And sLayer <> "GL" And sLayer <> "GT" Then
            MsgBox("请选择管线图层!")
            Exit Sub
        End If

        Dim gyfl As String = GetTypeName(sLayer)
        Dim gyfl2, strFHM As String
        ' gyfl2 is the one-letter class code used in label-mode point numbers, in the feature and
        ' appurtenance menus and in GetFeature and GetOldSubsid; an unmatched class keeps J.
        gyfl2 = "J"
        If gyfl = "JS" Then
            gyfl2 = "J"
        ElseIf gyfl = "YS" Then
            gyfl2 = "Y"
        ElseIf gyfl = "WS" Then
            gyfl2 = "W"
        ElseIf gyfl = "GD" Then
            gyfl2 = "L"
        ElseIf gyfl = "DX" Then
            gyfl2 = "D"
        ElseIf gyfl = "TQ" Then
            gyfl2 = "R"
        ElseIf gyfl = "SY" Then
            gyfl2 = "G"
        End If
        ' strFHM selects the attribute format, the material code list and, at storage time, which
        ' GXPoint and GXLine pair is used.
        strFHM = Getdalei(gyfl)
        Dim s As String
        Dim dlsx_s As String
        Dim dldm As String
        Dim sxz As String = "材质-管径"
        Dim sxzdefault As String = "1-500"
        ' The offered default repeats the Material and PSize left by the previous run, so
        ' consecutive runs of the same pipe need only Enter.
        Dim sxzdefault2 As String = Material & "-" & PSize
        dldm = ""


        Dim pt_next As Point3d
        Dim ang_line, ang_line2, mid_x, mid_y As Double

        Dim shuzu As String()
        Dim shuzu2 As String()
        Dim zksyykstr As String
        Dim ent_text As AutoCAD.AcadText
        ' DL and TX lines carry two more fields, total/used holes and cable count, entered as the
        ' third and fourth dash-separated parts.
        If strFHM = "DL" OrElse strFHM = "TX" Then
            sxz = "材质-管径-总孔/已用孔-电缆根数"
            sxzdefault = "1-500-1/1-2"
            sxzdefault2 = Material & "-" & PSize & "-" & PointCount.ToString & "/" & UsedPointCount.ToString & "-" & CategoryCount.ToString
        End If
        If strFHM = "GS" Then
            '给水
            dldm = "1、钢塑复合；2、铝塑复合；3、玻璃钢夹沙；4、钢；5、灰口铸铁；6、球墨铸铁；7、自应力混泥土；8、预应力混泥土；9、热镀锌钢；10、不锈钢；11、PVC；12、PPR；13、PE；14、塑胶；15、铁；16、其它"
        ElseIf strFHM = "PS" Then
            '排水
            dldm = "1、砼；2、PVC；3、砖；4、钢；5、铸铁；6、玻璃钢；7、塑料；8、陶瓷；9、塑胶；10、铁；11、其它"
        ElseIf strFHM = "RQ" Then
            dldm = "1、钢；2、钢骨架；3、灰口铸铁；4、PE；5、塑胶；6、其它"
        ElseIf strFHM = "DL" Then

            dldm = "1、砼；2、PVC；3、砖；4、钢；5、塑胶；6、HDPE；7、MPP；8、其它"
        ElseIf strFHM = "TX" Then

            dldm = "1、灰管；2、PVC；3、钢套塑；4、塑胶；5、其它"
        ElseIf strFHM = "GY" Then

            dldm = "1、钢；2、铸铁；3、PE；4、塑胶；5、铁；6、其它"
        End If
        s = "请输入管线属性，格式：" & sxz & Environment.NewLine & _
            "例如：" & sxzdefault & Environment.NewLine & _
            "材质代号说明：" & dldm
        CoordX = New List(Of Double)
        CoordY = New List(Of Double)

        Dim qdzb_next(2), qdzb(2) As Double


        ed_small6.WriteMessage(s)
' This label is reached only from the format checks below, so a malformed attribute string is
' asked for again; every segment of this run shares the values accepted here.
qdzb:
        Dim pstr As New PromptStringOptions(vbCrLf)
        pstr.DefaultValue = sxzdefault2
        Dim prestr As PromptResult
        prestr = ed_small6.GetString(pstr)
        If prestr.Status = PromptStatus.Cancel Then
            Exit Sub
        End If
        dlsx_s = prestr.StringResult
        ' Example for DL: "2-300-6/4-3" splits into material code 2, size 300, holes "6/4" (6
        ' total, 4 used) and 3 cables; for other classes "1-500" gives material code 1 and size
        ' 500.
        shuzu = dlsx_s.Split("-".ToCharArray)
        If strFHM = "DL" OrElse strFHM = "TX" Then
            If shuzu.Count = 4 Then
                ' GetMaterial turns the typed code into the material stored on every line of this
                ' run.
                Material = GetMaterial(shuzu(0), strFHM)
                PSize = shuzu(1)
                zksyykstr = shuzu(2)
                shuzu2 = zksyykstr.Split("/".ToCharArray)

                If shuzu2.Count = 2 Then
                    PointCount = Convert.ToInt64(shuzu2(0))
                    UsedPointCount = Convert.ToInt64(shuzu2(1))
                Else
                    ed_small6.WriteMessage("总孔/已用孔数格式错误")
                    GoTo qdzb
                End If
                CategoryCount = Convert.ToInt32(shuzu(3))
            Else
                ed_small6.WriteMessage("管线参数格式错误")
                GoTo qdzb
            End If
        Else
            If shuzu.Count = 2 Then
                Material = GetMaterial(shuzu(0), strFHM)
                PSize = shuzu(1)
            Else
                ed_small6.WriteMessage("管线参数格式错误")
                GoTo qdzb
            End If
        End If


' Each pass from here to GoTo qd adds one point; cancelling the pick ends drawing and moves on to
' storage.
qd:
        Dim pstr2 As New PromptPointOptions(vbCrLf & "取位置")
        Dim ptres As PromptPointResult
        ptres = ed_small6.GetPoint(pstr2)

        If ptres.Status = PromptStatus.Cancel Then
            GoTo L0
        End If



        pt_next = ptres.Value

        ' qdzb_next keeps the new point in drawing order (x, y) for the angle and midpoint
        ' arithmetic below.
        qdzb_next(0) = pt_next.Coordinate(0)
        qdzb_next(1) = pt_next.Coordinate(1)


        ' 获取下一个点的X、Y值
        On Error GoTo L0
        ' The axes are swapped: QdX is the drawing's y and qdY its x, so CoordX holds y values and
        ' CoordY holds x values, and the drawing calls below swap them back.
        Dim QdX As Double = Math.Round(pt_next.Coordinate(1), 3)
        Dim qdY As Double = Math.Round(pt_next.Coordinate(0), 3)

        CoordX.Add(QdX)
        CoordY.Add(qdY)

        ' A segment exists only from the second point on; qdzb is the previous point rebuilt in
        ' drawing order from the swapped lists.
        If 1 < CoordX.Count Then
            qdzb(0) = CoordY(CoordY.Count - 2)
            qdzb(1) = CoordX(CoordX.Count - 2)
            Dim pt As New Point3d(qdzb(0), qdzb(1), 0)
            addline(pt, pt_next, 0)
            ' Vertical segments have no finite slope, so they get fixed angles: 1.5π when heading
            ' down and 0.5π when heading up, for both the line and the text.
            If qdzb(1) > qdzb_next(1) And qdzb(0) = qdzb_next(0) Then
                '直线角度
                ang_line = Trim(Str(1.5 * PI))
                '文字角度
                ang_line2 = Trim(Str(1.5 * PI))

            End If
            If qdzb(1) < qdzb_next(1) And qdzb(0) = qdzb_next(0) Then
                '直线角度
                ang_line = Trim(Str(0.5 * PI))
                '文字角度
                ang_line2 = Trim(Str(0.5 * PI))

            End If
            ' For other segments, atan of the slope lies between −π/2 and π/2, which keeps the
            ' label readable; ang_line2 adds π on leftward segments so it gives the true travel
            ' direction. Example: from (10,0) to (0,10) the slope is −1, ang_line is −π/4 and
            ' ang_line2 is 3π/4.
            If qdzb(0) > qdzb_next(0) Then
                '直线角度
                ang_line = Math.Atan((qdzb(1) - qdzb_next(1)) / (qdzb(0) - qdzb_next(0)))
                '文字角度
                ang_line2 = Math.Atan((qdzb(1) - qdzb_next(1)) / (qdzb(0) - qdzb_next(0))) + PI
            End If
            If qdzb(0) < qdzb_next(0) Then
                '直线角度
                ang_line = Math.Atan((qdzb(1) - qdzb_next(1)) / (qdzb(0) - qdzb_next(0)))
                '文字角度
                ang_line2 = Math.Atan((qdzb(1) - qdzb_next(1)) / (qdzb(0) - qdzb_next(0)))

            End If
            '修改中点
            If ang_line > 0.5 * PI And ang_line <= 1.5 * PI Then


                ' The label is moved 0.3 units off the segment's midpoint along its perpendicular.
                ' Only the downward vertical (1.5π) reaches this branch; its sine of −1 moves the
                ' label 0.3 to the left, the same side the upward vertical gets from the branch
                ' below.
                mid_x = (qdzb(0) + qdzb_next(0)) / 2 + 0.3 * Math.Sin(ang_line)
                mid_y = (qdzb(1) + qdzb_next(1)) / 2 - 0.3 * Math.Cos(ang_line)
            End If

            ' For a horizontal segment (angle 0) the offset is (0, +0.3), which places the label
            ' just above the line.
            If ang_line <= 0.5 * PI Or ang_line > 1.5 * PI Then
                mid_x = (qdzb(0) + qdzb_next(0)) / 2 - 0.3 * Math.Sin(ang_line)
                mid_y = (qdzb(1) + qdzb_next(1)) / 2 + 0.3 * Math.Cos(ang_line)

            End If

            ' Classes YS and WS also get a PS_LX block at the segment midpoint, turned to the
            ' travel direction ang_line2 rather than to the readable text angle.
            If gyfl = "YS" Or gyfl = "WS" Then
                '检查井
                InsertBlockRef("PS_LX", New Point3d((qdzb(0) + qdzb_next(0)) / 2, (qdzb(1) + qdzb_next(1)) / 2, 0), New Scale3d(0.5, 0.5, 0.5), ang_line2)

            End If
            '标注文字
            Dim txtpt(2) As Double
            txtpt(0) = mid_x
            txtpt(1) = mid_y
            ' The label text is the pipe size, added through the COM model space at height 1.0 and
            ' rotated to the readable angle.
            ent_text = acaddoc.ModelSpace.AddText(PSize, txtpt, 1.0)
            ent_text.Rotation = ang_line

        End If
        Dim cunzai As Boolean = False
        ' A point already in the Point table with the same class and rounded coordinates is
        ' reused: its number, feature, appurtenance and elevation are appended to the lists
        ' instead of being asked for. A coordinate of exactly 0 skips the lookup.
        If QdX <> 0 And qdY <> 0 Then
            Dim qdb As New OleDb.OleDbConnection()
            qdb.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
            ' OleDb binds ? placeholders by position, so the parameters must be added in the order
            ' Type, X, Y; their names play no part in matching.
            Dim strsql As String = "select * from Point where Type=? and X=? and Y=?"
            Dim oledbadapter As New OleDb.OleDbDataAdapter(strsql, qdb)
            oledbadapter.SelectCommand.Parameters.AddWithValue("@Type", gyfl)
            oledbadapter.SelectCommand.Parameters.AddWithValue("@X", Math.Round(QdX, 3))
            oledbadapter.SelectCommand.Parameters.AddWithValue("@Y", Math.Round(qdY, 3))
            Dim mytb As New System.Data.DataTable
            oledbadapter.Fill(mytb)
            If mytb.Rows.Count > 0 Then

                Dim dh As String = mytb.Rows(0).Item("dh").ToString
                Dim Feature As String = mytb.Rows(0).Item("Feature").ToString
                Dim subsid As String = mytb.Rows(0).Item("Subsid").ToString
                Dim high As Double = Convert.ToDouble(mytb.Rows(0).Item("High"))
                dhList.Add(dh)
                dtzList.Add(Feature)
                fswList.Add(subsid)
                hList.Add(high)
                cunzai = True
            End If
            qdb.Close()

        End If
        ' cList marks whether each point already exists, so storage skips writing that point but
        ' still uses it as a line end.
        cList.Add(cunzai)


        ' Only a new point is prompted for its attributes and drawn with a symbol and a number
        ' label.
        If Not cunzai Then
            Dim pstr3 As New PromptStringOptions(vbCrLf & "请输入点号")
            Dim dalei As Integer = SerialNumberTable.Item(gyfl)
            ' The default number is ZoneCode, the class code and the next serial for this class:
            ' zone "A1", class JS and serial 15 give "A1JS15", and label mode gives "A1J15".
            Dim dh2 As String = ZoneCode & gyfl & dalei.ToString()
            If IsLabelMode Then
                dh2 = ZoneCode & gyfl2 & dalei.ToString()
            End If
            pstr3.DefaultValue = dh2
            Dim prestr3 As PromptResult
dhsr:
            prestr3 = ed_small6.GetString(pstr3)
            If prestr3.Status = PromptStatus.Cancel Then
                GoTo L0
            End If

            dh2 = prestr3.StringResult
            Dim dh3 As String = dh2
            ' Anything after the first dash, and then after the first underscore, is ignored when
            ' reading the zone and serial, though the full typed number is what gets stored.
            If dh3.Contains("-") Then
                Dim i As Integer
                i = dh3.IndexOf("-")
                dh3 = dh3.Substring(0, i)
            End If
            If dh3.Contains("_") Then
                Dim i As Integer
                i = dh3.IndexOf("_")
                dh3 = dh3.Substring(0, i)
            End If
            ' The scan walks back from the end to the last non-digit, and k becomes the index
            ' where the trailing digits start. For "A1JS15" the 'S' at index 3 stops it with k =
            ' 4. If every character is a digit, k keeps its starting value of 3.
            Dim chars() As Char = dh3.ToCharArray
            Dim k As Integer = 3
            For c As Integer = 0 To chars.Length - 1
                Dim ch As Char = chars(chars.Length - c - 1)
                If ch < "0"c OrElse ch > "9"c Then
                    k = chars.Length - c
                    Exit For
                End If
            Next
            ' A number without trailing digits gives no serial to continue from, so it is asked again.
            If k >= chars.Length Then
                ed_small6.WriteMessage("点号格式错误")
                GoTo dhsr
            End If
            ' The zone is whatever precedes a two-letter class code (one letter in label mode):
            ' "A1JS15" gives z = 2 and ZoneCode "A1", while "JS15" gives z = 0 and clears
            ' ZoneCode.
            Dim z As Integer = k - 2
            If IsLabelMode Then
                z = k - 1
            End If
            If z < 1 Then
                ZoneCode = ""
            Else
                ZoneCode = dh3.Substring(0, z)

            End If
            ' The check above leaves at least one trailing digit here.
            dalei = Convert.ToInt32(dh3.Substring(k))


            ' The next default for this class continues from the typed serial, so typing 15 makes
            ' the next offer 16; ZoneCode carries forward too.
            SerialNumberTable.Item(gyfl) = dalei + 1

            dhList.Add(dh2)
            Dim ghbh_s As String
            ' The elevation offered is the last one recorded, from either a typed or a looked-up
            ' point, or 12.56 when there is none.
            Dim ghgc As Double = 12.56
            If hList.Count > 0 Then
                ghgc = hList.Item(hList.Count - 1)
            End If


            Dim pstr5 As New PromptStringOptions(vbCrLf & "请输入高程")
            pstr5.DefaultValue = ghgc
            Dim prestr5 As PromptResult
            prestr5 = ed_small6.GetString(pstr5)
            If prestr5.Status = PromptStatus.Cancel Then
                GoTo L0
            End If
            ghbh_s = prestr5.StringResult
            ' A non-numeric elevation takes the offered default, so hList stays in step with dhList.
            If IsNumeric(ghbh_s) Then
                hList.Add(ghbh_s)
            Else
                hList.Add(ghgc)
            End If


            '添加点的特征
            Dim dtz As String
            dtz = ""
            dtz = "1、直线点；2、拐点；3、三通；4、四通；5、五通；6、多通；7、起始点；8、终止点；9、非普查区去向；0、分支点"
            ' Classes L and D offer a shorter feature menu without the three-way to multi-way
            ' codes.
            If gyfl2 = "L" Or gyfl2 = "D" Then
                dtz = "1、直线点；2、拐点；3、起始点；4、终止点；5、非普查区去向；0、分支点"
            End If
            ed_small6.WriteMessage(dtz)

            Dim dtz2 As String
            dtz2 = "起始点"
            ' The first point offers start point, the second offers turning point, and later
            ' points repeat the previous point's feature.
            If dtzList.Count > 1 Then
                dtz2 = dtzList.Item(dtzList.Count - 1)
            ElseIf dtzList.Count = 1 Then
                dtz2 = "拐点"
            End If
            Dim pstr6 As New PromptStringOptions(vbCrLf & "请输入点特征")
            pstr6.DefaultValue = dtz2
            Dim prestr6 As PromptResult
            prestr6 = ed_small6.GetString(pstr6)
            If prestr6.Status = PromptStatus.Cancel Then
                GoTo L0
            End If
            dtz2 = prestr6.StringResult
            ' GetFeature maps the reply, using the one-letter class code, to the value kept in
            ' dtzList and later stored.
            dtz2 = GetFeature(dtz2, gyfl2)

            dtzList.Add(dtz2)

            '添加附属设施

            Dim fushu_str As String

            fushu_str = ""
            If gyfl2 = "J" Then
                fushu_str = "1、检修井；2、阀门；3、消火栓；4、预留口；5、水表；0、空"
            ElseIf gyfl2 = "Y" Or gyfl2 = "W" Then
                fushu_str = "1、检查井；2、雨篦；3、污篦；4、预留口；5、进出水口；0、空"
            ElseIf gyfl2 = "R" Then
                fushu_str = "1、检修井；2、阀门；3、出入地；4、预留口；5、调压箱；6、凝水缸；0、空"
            ElseIf gyfl2 = "L" Then
                fushu_str = "1、检修井；2、上杆；3、出入地；4、预留口；5、配电箱；6、控制柜；7、路灯；0、空"
            ElseIf gyfl2 = "D" Then
                fushu_str = "1、电信人孔；2、电信手孔；3、出入地；4、预留口；5、接线箱；0、空"
            ElseIf gyfl2 = "G" Then
                fushu_str = "1、检修井；2、阀门；3、出入地；4、预留口；5、调压箱；6、凝水缸；0、空"
            End If
            ed_small6.WriteMessage(fushu_str)
            Dim fushu As String

            fushu = ""
            ' The previous appurtenance is offered as the default, or an empty string for the
            ' first point.
            If fswList.Count > 0 Then
                fushu = fswList.Item(fswList.Count - 1)
            End If
            Dim pstr4 As New PromptStringOptions(vbCrLf & "请输入附属物")
            pstr4.DefaultValue = fushu
            Dim prestr4 As PromptResult
            prestr4 = ed_small6.GetString(pstr4)
            If prestr4.Status = PromptStatus.Cancel Then
                GoTo L0
            End If
            fushu = prestr4.StringResult
            fushu = GetOldSubsid(fushu, gyfl2)

            fswList.Add(fushu)

            '绘图
            Dim str_brclrq_PS As New OleDbConnection
            ' GetManholeCode takes the class codes, the appurtenance, the feature and this
            ' symbol-library connection, and returns the block name inserted below.
            str_brclrq_PS.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & syspath & "\gxsystem\GXSJBZK_SZ.MDB"
            Dim strFHM_1 As String = GetManholeCode(strFHM, gyfl, fushu, dtz2, str_brclrq_PS)

            '绘制符号
            acaddoc.ActiveLayer() = acaddoc.Layers.Item(GetLayerName_L(gyfl)) '设置当前图层
            ' The symbol goes on the class's point layer at the picked position, swapped back to
            ' drawing x, y, scaled 0.5 and unrotated.
            InsertBlockRef(strFHM_1, New Point3d(qdY, QdX, 0), New Scale3d(0.5, 0.5, 0.5), 0)
            '绘制文字
            acaddoc.ActiveLayer() = acaddoc.Layers.Item(GetLayerName_T(gyfl)) '设置当前图层
            ' The number label is offset 0.25 up and right on the text layer; the next statement
            ' then makes the GetLayerName_L layer current again.
            addtext(New Point3d(qdY + 0.25, QdX + 0.25, 0), dh2, 1.0, 0)
            acaddoc.ActiveLayer() = acaddoc.Layers.Item(GetLayerName_L(gyfl)) '设置当前图层
        End If


        ' Depths are asked for once the segment's end point is known; the pair at index i-1
        ' belongs to the segment from point i-1 to point i.
        If CoordX.Count > 1 Then
            ed_small6.WriteMessage("请输入起始点和终止点埋深，格式：起点埋深-终点埋深" & Environment.NewLine & "例如：1.2-1.3")
            Dim zsds As String = "1.2-1.3"
            ' Later segments offer the previous end depth for both ends, e.g. a previous end of
            ' 1.3 gives "1.3-1.3", since the new segment starts where the last one ended.
            If zdmsList.Count > 0 Then
                Dim lastDepth As Double = zdmsList(zdmsList.Count - 1)
                Dim lastDepthStr As String = lastDepth.ToString
                zsds = lastDepthStr & "-" & lastDepthStr
            End If

            Dim zsdsps As New PromptStringOptions(vbCrLf)
            zsdsps.DefaultValue = zsds

            Dim zsdprs As PromptResult
            zsdprs = ed_small6.GetString(zsdsps)
            If zsdprs.Status = PromptStatus.Cancel Then
                GoTo L0
            End If
            Dim zsdstr As String = zsdprs.StringResult
            Dim shuzu3() As String
            shuzu3 = zsdstr.Split("-".ToCharArray)
            Dim mqdms As Double = 0
            Dim mzdms As Double = 0

            ' Input that is not exactly two numbers stores 0 for both depths.
            If shuzu3.Count = 2 AndAlso IsNumeric(shuzu3(0)) AndAlso IsNumeric(shuzu3(1)) Then
                mqdms = Math.Round(Convert.ToDouble(shuzu3(0)), 2)
                mzdms = Math.Round(Convert.ToDouble(shuzu3(1)), 2)

            End If
            qdmsList.Add(mqdms)
            zdmsList.Add(mzdms)

        End If

        ' Loops back for the next point; only a cancel or a runtime error reaches L0.
        GoTo qd
L0:
        ' With no point picked, nothing is stored and the lists are left as they are until the
        ' next run recreates them.
        If 1 <= CoordX.Count Then
            ' An error while storing skips the remaining records and goes straight to L1, which shows
            ' it and clears the lists.
            On Error GoTo L1
            ' Each class uses its own GXPoint and GXLine types, built with SurveyDbPath, and the
            ' instances are not used afterwards. The branches differ only in those types and their
            ' trailing class-specific arguments.
            If strFHM = "GS" Then
                For i = 0 To CoordX.Count - 1
                    ' Points found in the database earlier are not written again.
                    If Not cList(i) Then

                        Dim aGsPoint As New GXPoint.GSPoint(SurveyDbPath, dhList(i), gyfl, CoordX.Item(i), CoordY.Item(i), hList.Item(i), ProjectName, ProjectCode, dtzList.Item(i), fswList.Item(i), Nothing, "无", "无", sunit, "无", New DateTime(2010, 10, 10), DateTime.Now, "", 0.0, "", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                    End If
                    ' A line joins point i-1 to point i, taking both numbers, coordinates and
                    ' elevations plus the depths of segment i-1, with this run's Material and
                    ' PSize.
                    If i > 0 Then
                        Dim qdh As String
                        Dim zdh As String
                        qdh = dhList.Item(i - 1)
                        zdh = dhList.Item(i)

                        Dim aGsLine As New GXLine.GSLine(SurveyDbPath, ProjectName, ProjectCode, gyfl, qdh, qdmsList.Item(i - 1), CoordX.Item(i - 1), CoordY.Item(i - 1), hList.Item(i - 1), zdh, zdmsList.Item(i - 1), CoordX.Item(i), CoordY.Item(i), hList.Item(i), Material, 0L, PSize, "无", "直埋", New DateTime(2010, 10, 10), DateTime.Now, "无", sunit, "无", "", "")
                    End If

                Next
            ElseIf strFHM = "PS" Then
                For i = 0 To CoordX.Count - 1
                    If Not cList(i) Then

                        Dim aPsPoint As New GXPoint.PSPoint(SurveyDbPath, dhList(i), gyfl, CoordX.Item(i), CoordY.Item(i), hList.Item(i), ProjectName, ProjectCode, dtzList.Item(i), fswList.Item(i), Nothing, "无", "无", sunit, "无", New DateTime(2010, 10, 10), DateTime.Now, "", 0L, 0.0, "", Nothing, Nothing, 0.0, 0.0, Nothing, Nothing, Nothing, Nothing, Nothing)
                    End If
                    If i > 0 Then
                        Dim qdh As String
                        Dim zdh As String
                        qdh = dhList.Item(i - 1)
                        zdh = dhList.Item(i)
                        Dim aPsLine As New GXLine.PSLine(SurveyDbPath, ProjectName, ProjectCode, gyfl, qdh, qdmsList.Item(i - 1), CoordX.Item(i - 1), CoordY.Item(i - 1), hList.Item(i - 1), zdh, zdmsList.Item(i - 1), CoordX.Item(i), CoordY.Item(i), hList.Item(i), Material, 0L, PSize, "无", "直埋", New DateTime(2010, 10, 10), DateTime.Now, "无", sunit, "无", "", "")

                    End If

                Next
            ElseIf strFHM = "DL" Then
                For i = 0 To CoordX.Count - 1
                    If Not cList(i) Then

                        Dim aDlPoint As New GXPoint.DLPoint(SurveyDbPath, dhList(i), gyfl, CoordX.Item(i), CoordY.Item(i), hList.Item(i), ProjectName, ProjectCode, dtzList.Item(i), fswList.Item(i), Nothing, "无", "无", sunit, "无", New DateTime(2010, 10, 10), DateTime.Now, "", 0.0, "", Nothing, Nothing, Nothing, Nothing, Nothing, 0L, 0.0)
                    End If
                    If i > 0 Then
                        Dim qdh As String
                        Dim zdh As String
                        qdh = dhList.Item(i - 1)
                        zdh = dhList.Item(i)
                        ' DL lines also pass the cable count and the total and used hole counts
                        ' entered at the start.
                        Dim aDlLine As New GXLine.DLLine(SurveyDbPath, ProjectName, ProjectCode, gyfl, qdh, qdmsList.Item(i - 1), CoordX.Item(i - 1), CoordY.Item(i - 1), hList.Item(i - 1), zdh, zdmsList.Item(i - 1), CoordX.Item(i), CoordY.Item(i), hList.Item(i), Material, 0L, PSize, "无", "直埋", New DateTime(2010, 10, 10), DateTime.Now, "无", sunit, "无", "10kV", CategoryCount, PointCount, UsedPointCount, "", "", "", "")

                    End If

                Next
            ElseIf strFHM = "TX" Then
                For i = 0 To CoordX.Count - 1
                    If Not cList(i) Then

                        Dim aTxPoint As New GXPoint.TXPoint(SurveyDbPath, dhList(i), gyfl, CoordX.Item(i), CoordY.Item(i), hList.Item(i), ProjectName, ProjectCode, dtzList.Item(i), fswList.Item(i), Nothing, "无", "无", sunit, "无", New DateTime(2010, 10, 10), DateTime.Now, "", 0.0, "", Nothing, Nothing, Nothing, Nothing)
                    End If
                    If i > 0 Then
                        Dim qdh As String
                        Dim zdh As String
                        qdh = dhList.Item(i - 1)
                        zdh = dhList.Item(i)
                        ' TX lines take the same extra counts as DL lines.
                        Dim aTxLine As New GXLine.TXLine(SurveyDbPath, ProjectName, ProjectCode, gyfl, qdh, qdmsList.Item(i - 1), CoordX.Item(i - 1), CoordY.Item(i - 1), hList.Item(i - 1), zdh, zdmsList.Item(i - 1), CoordX.Item(i), CoordY.Item(i), hList.Item(i), Material, 0L, PSize, "无", "直埋", New DateTime(2010, 10, 10), DateTime.Now, "无", sunit, "无", "10kV", CategoryCount, PointCount, UsedPointCount, "", "", "", "")

                    End If

                Next
            ElseIf strFHM = "RQ" Then

                For i = 0 To CoordX.Count - 1
                    If Not cList(i) Then

                        Dim aRQPoint As New GXPoint.RQPoint(SurveyDbPath, dhList(i), gyfl, CoordX.Item(i), CoordY.Item(i), hList.Item(i), ProjectName, ProjectCode, dtzList.Item(i), fswList.Item(i), Nothing, "无", "无", sunit, "无", New DateTime(2010, 10, 10), DateTime.Now, "", 0.0, "", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

                    End If
                    If i > 0 Then
                        Dim qdh As String
                        Dim zdh As String
                        qdh = dhList.Item(i - 1)
                        zdh = dhList.Item(i)

                        Dim aRQLine As New GXLine.RQLine(SurveyDbPath, ProjectName, ProjectCode, gyfl, qdh, qdmsList.Item(i - 1), CoordX.Item(i - 1), CoordY.Item(i - 1), hList.Item(i - 1), zdh, zdmsList.Item(i - 1), CoordX.Item(i), CoordY.Item(i), hList.Item(i), Material, 0L, PSize, "无", "直埋", New DateTime(2010, 10, 10), DateTime.Now, "无", sunit, "无", "", "", "")

                    End If

                Next

            ElseIf strFHM = "GY" Then
                For i = 0 To CoordX.Count - 1
                    If Not cList(i) Then

                        Dim aGyPoint As New GXPoint.GYPoint(SurveyDbPath, dhList(i), gyfl, CoordX.Item(i), CoordY.Item(i), hList.Item(i), ProjectName, ProjectCode, dtzList.Item(i), fswList.Item(i), Nothing, "无", "无", sunit, "无", New DateTime(2010, 10, 10), DateTime.Now, "", 0.0, "", Nothing, Nothing, Nothing, Nothing)

                    End If
                    If i > 0 Then
                        Dim qdh As String
                        Dim zdh As String
                        qdh = dhList.Item(i - 1)
                        zdh = dhList.Item(i)

                        Dim aGyLine As New GXLine.GYLine(SurveyDbPath, ProjectName, ProjectCode, gyfl, qdh, qdmsList.Item(i - 1), CoordX.Item(i - 1), CoordY.Item(i - 1), hList.Item(i - 1), zdh, zdmsList.Item(i - 1), CoordX.Item(i), CoordY.Item(i), hList.Item(i), Material, 0L, PSize, "无", "直埋", New DateTime(2010, 10, 10), DateTime.Now, "无", sunit, "无", "无压", "")

                    End If

                Next
            Else
                ' Classes without a dedicated branch use the QT types.
                For i = 0 To CoordX.Count - 1
                    If Not cList(i) Then

                        Dim aQtPoint As New GXPoint.QTPoint(SurveyDbPath, dhList(i), gyfl, CoordX.Item(i), CoordY.Item(i), hList.Item(i), ProjectName, ProjectCode, dtzList.Item(i), fswList.Item(i), Nothing, "无", "无", sunit, "无", New DateTime(2010, 10, 10), DateTime.Now, "", 0.0, "", Nothing, Nothing, Nothing, Nothing)
                    End If
                    If i > 0 Then
                        Dim qdh As String
                        Dim zdh As String
                        qdh = dhList.Item(i - 1)
                        zdh = dhList.Item(i)
                        Dim aQtLine As New GXLine.QTLine(SurveyDbPath, ProjectName, ProjectCode, gyfl, qdh, qdmsList.Item(i - 1), CoordX.Item(i - 1), CoordY.Item(i - 1), hList.Item(i - 1), zdh, zdmsList.Item(i - 1), CoordX.Item(i), CoordY.Item(i), hList.Item(i), Material, 0L, PSize, "无", "直埋", New DateTime(2010, 10, 10), DateTime.Now, "无", sunit, "无", "")

                    End If

                Next
            End If
L1:
            ' A list index past the end is the point that a cancel left incomplete, which is dropped
            ' as before; any other error is shown, since the records after it were not stored.
            If Err.Number <> 0 AndAlso Not TypeOf Err.GetException() Is ArgumentOutOfRangeException Then MsgBox("管线入库失败，原因：" & Err.Description)
            ' Clearing the lists ends the run; the next call of the command creates them anew.
            CoordX = Nothing
            CoordY = Nothing
            hList = Nothing
            dhList = Nothing
            dtzList = Nothing
            fswList = Nothing
            qdmsList = Nothing
            zdmsList = Nothing
            cList = Nothing
        End If
    End Sub
#End Region

End Class
