' Converts a storage database into a KEY database. It copies a template database over savePath and
' opens both savePath and sourcePath, trying the ACE provider and then the Jet provider. It copies
' the line, point, project and danger tables into the copy by running INSERT … IN queries on the
' source connection. It then works only on the target connection to derive point codes, fill the
' ZB table, link line ends to points, and compute elevations, label angles and label positions.
' The field steps run in a fixed order because each reads columns an earlier step wrote. Any
' exception in that work stops the rest, and the Finally block closes both connections and the
' progress meter.
Imports Autodesk.AutoCAD.Runtime
Imports System.Data.OleDb

Partial Public Class PipelineCommands
    Implements IExtensionApplication
    ''' <summary>
    ''' Registers the method as the AutoCAD command "rktokey"; the class also implements
    ''' IExtensionApplication so AutoCAD loads it as an extension.
    ''' </summary>
    <CommandMethod("rktokey")> _
    Public Sub rktokey() '入库文件转为KEY库
        ' The empty template lives under syspath; the method reads syspath, savePath and
        ' sourcePath but never sets them.
        Dim tclmud As String = syspath & "\gxsystem\NewData.mdb"
        Try
            ' A failed copy is only reported, so a file already at savePath from an earlier run
            ' would still be used below.
            System.IO.File.Copy(tclmud, savePath, True)  '如目标文件已存在,将覆盖它!
        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try
        ' Both the target copy and the source file must exist, otherwise only the "file not found"
        ' message is shown.
        If System.IO.File.Exists(savePath) = True And System.IO.File.Exists(sourcePath) = True Then

            Dim con1 As OleDbConnection = New OleDbConnection
            ' con1 is the target (savePath); ACE is tried first and Jet 4.0 is the fallback, and
            ' if both fail the command ends without a message.
            con1.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & savePath
            Try
                con1.Open()
            Catch ex As System.Exception
                con1.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & savePath
                Try
                    con1.Open()
                Catch ex1 As System.Exception
                    Exit Sub
                End Try
            End Try
            Dim con As OleDbConnection = New OleDbConnection
            ' con is the source (sourcePath), opened with the same ACE-then-Jet fallback.
            con.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sourcePath
            Try
                con.Open()
            Catch ex As System.Exception
                con.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sourcePath
                Try
                    con.Open()
                Catch ex1 As System.Exception
                    Exit Sub
                End Try
            End Try
            Dim pm As ProgressMeter = New ProgressMeter
            ' Set only by the outer Catch, so the completion message in Finally appears only when
            ' no step threw.
            Dim convertFailed As Boolean = False

            Try
                ' Restricting the schema query to "TABLE" leaves out system tables and views.
                Dim ja = con.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
                Dim table_count As Integer = ja.Rows.Count
                Dim str(table_count - 1) As String
                Dim table_name_index = ja.Columns.IndexOf("TABLE_NAME")
                Dim i As Integer

                Dim cmd4 As String
                Dim oledbda4 As OleDbDataAdapter
                Dim linedt1 As System.Data.DataTable
                Dim allcount As Integer = 0
                ' This first pass only counts rows to size the progress meter; each matching table
                ' is read in full into a DataTable just to take its row count.
                For i = 0 To table_count - 1
                    Dim ds2 As DataRow = ja.Rows(i)
                    Dim ss = (ds2.ItemArray.GetValue(table_name_index).ToString).ToUpper
                    ' A two-letter type prefix plus LINE gives a six-character name such as
                    ' "JSLINE"; point tables follow the same pattern with POINT and seven
                    ' characters, such as "JSPOINT".
                    If ss.Contains("LINE") = True And ss.Length = 6 Then
                        cmd4 = "select * from " + ss
                        oledbda4 = New OleDbDataAdapter(cmd4, con)
                        linedt1 = New System.Data.DataTable
                        oledbda4.Fill(linedt1)
                        allcount = allcount + linedt1.Rows.Count
                    ElseIf ss.Contains("POINT") = True And ss.Length = 7 Then
                        cmd4 = "select * from " + ss
                        oledbda4 = New OleDbDataAdapter(cmd4, con)
                        linedt1 = New System.Data.DataTable
                        oledbda4.Fill(linedt1)
                        allcount = allcount + linedt1.Rows.Count
                    ElseIf ss = "DANGERINFO" Or ss.ToLower = "PROJECTINFO" Then
                        cmd4 = "select * from " + ss
                        oledbda4 = New OleDbDataAdapter(cmd4, con)
                        linedt1 = New System.Data.DataTable
                        oledbda4.Fill(linedt1)
                        allcount = allcount + linedt1.Rows.Count
                    End If
                Next

                ' The limit is the row total plus one tick per schema table; for example, 3 tables
                ' holding 40 rows give 43.
                pm.SetLimit(allcount + table_count)  '设置进度条的长度
                pm.Start("入库文件转KEY库..")
                For i = 0 To table_count - 1
                    Dim ds2 As DataRow = ja.Rows(i)
                    Dim ss = (ds2.ItemArray.GetValue(table_name_index).ToString).ToUpper
                    If ss.Contains("LINE") = True And ss.Length = 6 Then
                        ' With the IN clause, the INSERT runs on the source connection but writes
                        ' into the Line table of the file at savePath, so rows never pass through
                        ' memory; both schemas must have every listed column.
                        cmd4 = "Insert into Line(Prj_No,Prj_Name,S_Point,S_Deep,E_Point,E_Deep,Type,Code,Material,ServiceLife,Mat_Cen,Interface,PSize,Voltage,Pressure,CabNum,TotalHole,UsedHole,FlowDir,Address,Roadcode,EmBed,MDate,Belong,SUnit,SDate,UpdateTime,Lno,LineType,PDS,status,DataSource,LLONG,SType,PipeLength,Plan,Operator,[Note],ljm) IN '" & savePath & "' select Prj_No,Prj_Name,S_Point,S_Deep,E_Point,E_Deep,Type,Code,Material,ServiceLife,Mat_Cen,Interface,PSize,Voltage,Pressure,CabNum,TotalHole,UsedHole,FlowDir,Address,Roadcode,EmBed,MDate,Belong,SUnit,SDate,UpdateTime,Lno,LineType,PDS,status,DataSource,LLONG,SType,PipeLength,Plan,Operator,[Note],ljm from " + ss
                        Dim cmd3 As New OleDbCommand(cmd4, con)
                        cmd3.ExecuteNonQuery()
                        '更新线的大类
                        Dim ss1 As String = ss.Substring(0, 2).ToUpper
                        Dim dalei As String = Getdalei(ss1)
                        cmd4 = "update Line set ZType = ? where type = ?"
                        ' The update runs on the target connection and sets ZType on every Line
                        ' row whose Type equals the prefix, including rows copied from earlier
                        ' tables.
                        cmd3 = New OleDbCommand(cmd4, con1)
                        cmd3.Parameters.AddWithValue("@ZType", If(dalei, ""))
                        cmd3.Parameters.AddWithValue("@Type", ss1)
                        cmd3.ExecuteNonQuery()
                    ElseIf ss.Contains("POINT") = True And ss.Length = 7 Then
                        ' Same copy-then-classify pattern as for lines, writing into the target
                        ' Point table.
                        cmd4 = "Insert into Point(Prj_No,Prj_Name,Exp_No,Type,X,Y,High,Offset,Rotation,Code,Feature,Subsid,SurfBldg,FeaMaterial,Spec,Model,Interface,WellDeep,WellShape,WellMaterial,WellSize,WellPipes,Address,Roadcode,Belong,MDate,MapCode,SUnit,SDate,UpdateTime,WaterDeep,MudDeep,LampNum,PoleHigh,Visibility,status,DataSource,PointPosition,Operator,[Note],ljm) IN '" & savePath & "' select Prj_No,Prj_Name,Exp_No,Type,X,Y,High,Offset,Rotation,Code,Feature,Subsid,SurfBldg,FeaMaterial,Spec,Model,Interface,WellDeep,WellShape,WellMaterial,WellSize,WellPipes,Address,Roadcode,Belong,MDate,MapCode,SUnit,SDate,UpdateTime,WaterDeep,MudDeep,LampNum,PoleHigh,Visibility,status,DataSource,PointPosition,Operator,[Note],ljm from " + ss
                        Dim cmd3 As New OleDbCommand(cmd4, con)
                        cmd3.ExecuteNonQuery()
                        '更新点的大类
                        Dim ss1 As String = ss.Substring(0, 2).ToUpper
                        Dim dalei As String = Getdalei(ss1)
                        cmd4 = "update Point set ZType = ? where type = ?"
                        cmd3 = New OleDbCommand(cmd4, con1)
                        cmd3.Parameters.AddWithValue("@ZType", If(dalei, ""))
                        cmd3.Parameters.AddWithValue("@Type", ss1)
                        cmd3.ExecuteNonQuery()
                    ElseIf ss = "PROJECTINFO" Then
                        ' Project and danger rows are copied from fixed source table names,
                        ' whatever case the schema reported.
                        cmd4 = "Insert into Projectinfo(Prj_No,Area,PCoord,ECoord,JSUnit,KCUnit,SJUnit,SGUnit,TCUnit,StartDate,FinishDate,PLNumber,PLLength,EPoints,HPoints,JPoints,Principal,Surveyor,Checker,SuperUnit,Supervisor) IN '" & savePath & "' select Prj_No,Area,PCoord,ECoord,JSUnit,KCUnit,SJUnit,SGUnit,TCUnit,StartDate,FinishDate,PLNumber,PLLength,EPoints,HPoints,JPoints,Principal,Surveyor,Checker,SuperUnit,Supervisor from Projectinfo"
                        Dim cmd3 As New OleDbCommand(cmd4, con)
                        cmd3.ExecuteNonQuery()
                    ElseIf ss = "DANGERINFO" Then
                        cmd4 = "Insert into DangerInfo(Dg_No,DType,DName,YType,DPart,Address,DRemark,ZrUnit,Contanctor,Tele,IsFlag,IsStep) IN '" & savePath & "' select Dg_No,DType,DName,YType,DPart,Address,DRemark,ZrUnit,Contanctor,Tele,IsFlag,IsStep from DangerInfo"
                        Dim cmd3 As New OleDbCommand(cmd4, con)
                        cmd3.ExecuteNonQuery()
                    End If
                    ' Ticks once for every schema table, matched or not, which uses the
                    ' table_count part of the limit.
                    pm.MeterProgress()
                Next
                ' pxdh keeps the last six characters of Exp_No after the type; for example, type
                ' "JS" and Exp_No "JS000123" give "JS000123".
                cmd4 = "update Point set pxdh = [type] & right([Exp_No],6)"
                Dim cmd1 As New OleDbCommand(cmd4, con1)
                cmd1.ExecuteNonQuery()
                ' CInt drops leading zeros, so the same point gets dh "JS123". A non-numeric tail
                ' makes the query fail and ends the conversion.
                cmd4 = "update Point set dh = [type] & CSTR(CInt(right([Exp_No],6)))"
                cmd1 = New OleDbCommand(cmd4, con1)
                cmd1.ExecuteNonQuery()
                '-----------更新线的管线注释编号--------
                cmd4 = "update Line set Gxzsbh = [Lno]"
                cmd1 = New OleDbCommand(cmd4, con1)
                cmd1.ExecuteNonQuery()

                '参数的准备完毕，开始生成ZB表 和line表的几个字段
                cmd4 = "Insert into ZB(DH,X,Y,H,tfbh) select DH,X,Y,High,MapCode from Point"
                cmd1 = New OleDbCommand(cmd4, con1)
                cmd1.ExecuteNonQuery()
                ' Line ends are matched to points by Exp_No: S_Point supplies qdh and E_Point
                ' supplies zdh, and a line whose end has no matching point keeps its old value.
                cmd4 = "update line,point set line.qdh = point.dh where line.S_Point =point.Exp_no"
                cmd1 = New OleDbCommand(cmd4, con1)
                cmd1.ExecuteNonQuery()
                cmd4 = "update line,point set line.zdh = point.dh where line.E_Point =point.Exp_no"
                cmd1 = New OleDbCommand(cmd4, con1)
                cmd1.ExecuteNonQuery()
                cmd4 = "update line,point set line.pxdh = point.pxdh where line.S_Point =point.Exp_no"
                cmd1 = New OleDbCommand(cmd4, con1)
                cmd1.ExecuteNonQuery()
                ' Must follow both end updates; for example, qdh "JS12" and zdh "JS15" give Gxbh
                ' "JS12JS15".
                cmd4 = "update line set Gxbh = [qdh] & [zdh]"
                cmd1 = New OleDbCommand(cmd4, con1)
                cmd1.ExecuteNonQuery()
                ' Start and end coordinates and elevations are copied from the joined points, and
                ' the elevation loop below reads them.
                cmd4 = "update line,point set line.startx = point.X,line.starty = point.Y,line.starth =point.High where line.S_Point =point.Exp_no"
                cmd1 = New OleDbCommand(cmd4, con1)
                cmd1.ExecuteNonQuery()
                cmd4 = "update line,point set line.endx = point.X,line.endy = point.Y,line.endh =point.High where line.E_Point =point.Exp_no"
                cmd1 = New OleDbCommand(cmd4, con1)
                cmd1.ExecuteNonQuery()
                ' Lines are loaded into memory because the elevation rules are worked out in code,
                ' row by row.
                Dim sql1 As String = "select * from line"
                Dim da1 As OleDbDataAdapter = New OleDbDataAdapter(sql1, con1)
                Dim ds1 As DataSet = New DataSet
                da1.Fill(ds1)
                Dim rowcount As Long = 0
                Dim qdh As String = ""
                Dim zdh As String = ""
                rowcount = ds1.Tables(0).Rows.Count
                If rowcount > 0 Then
                    For i = 0 To rowcount - 1
                        Dim typeCode As String = ds1.Tables(0).Rows(i).Item("Type").ToString
                        ' A line with an empty Type is skipped, but it still ticks the progress
                        ' meter below.
                        If typeCode <> "" Then
                            qdh = ds1.Tables(0).Rows(i).Item("qdh").ToString
                            zdh = ds1.Tables(0).Rows(i).Item("zdh").ToString
                            Dim Size As String = ""
                            Dim q As String = ""
                            Dim p As String = "0"
                            Dim starth As String = ""
                            Dim endh As String = ""
                            Dim startdepth As String = ""
                            Dim enddepth As String = ""
                            Dim embed As String = ""
                            starth = ds1.Tables(0).Rows(i).Item("starth").ToString
                            endh = ds1.Tables(0).Rows(i).Item("endh").ToString
                            startdepth = ds1.Tables(0).Rows(i).Item("S_Deep").ToString
                            enddepth = ds1.Tables(0).Rows(i).Item("E_Deep").ToString
                            Dim pipdepth As String = "0"
                            Dim pipheight As String = "0"
                            Dim sdepth As String = "0"
                            Dim sheight As String = "0"
                            embed = ds1.Tables(0).Rows(i).Item("EmBed").ToString
                            Size = ds1.Tables(0).Rows(i).Item("PSize").ToString
                            ' An empty PSize is treated as 0, so the size term adds nothing.
                            If Size = "" Then
                                Size = "0"
                            End If
                            q = "0"
                            ' A size written as "width X height" uses the part after X, so
                            ' "800X600" gives 600 / 1000 = 0.6. A plain "300" gives 0.3.
                            q = Convert.ToString(Size.IndexOf("X"))
                            If Convert.ToDouble(q) > 0 Then
                                p = Convert.ToString(Convert.ToDouble(Size.Substring(Convert.ToInt32(q) + 1)) / 1000)
                            Else
                                p = Convert.ToString(Convert.ToDouble(Size) / 1000)
                            End If
                            ' For HS, YS, WS and AS types and for trench embeds, ground minus
                            ' depth is the bottom and crown is bottom + size. For example, starth
                            ' 10.5, S_Deep 1.2 and size 0.3 give bottom 9.3 and crown 9.6.
                            ' Otherwise ground minus depth is the crown, giving crown 9.3 and
                            ' bottom 9.0.
                            If typeCode = "HS" Or typeCode = "YS" Or typeCode = "WS" Or typeCode = "AS" Then
                                pipdepth = Convert.ToString(Convert.ToDouble(starth) - Convert.ToDouble(startdepth)).Trim
                                pipheight = Convert.ToString(Convert.ToDouble(starth) - Convert.ToDouble(startdepth) + Convert.ToDouble(p)).Trim
                            ElseIf embed = "方沟" Or embed = "管沟" Or embed = "矩形管沟" Then
                                pipdepth = Convert.ToString(Convert.ToDouble(starth) - Convert.ToDouble(startdepth)).Trim
                                pipheight = Convert.ToString(Convert.ToDouble(starth) - Convert.ToDouble(startdepth) + Convert.ToDouble(p)).Trim
                            Else
                                pipdepth = Convert.ToString(Convert.ToDouble(starth) - Convert.ToDouble(startdepth) - Convert.ToDouble(p)).Trim
                                pipheight = Convert.ToString(Convert.ToDouble(starth) - Convert.ToDouble(startdepth)).Trim
                            End If
                            ' The end of the line uses the same rule with endh and E_Deep.
                            If typeCode = "HS" Or typeCode = "YS" Or typeCode = "WS" Or typeCode = "AS" Then
                                sdepth = Convert.ToString(Convert.ToDouble(endh) - Convert.ToDouble(enddepth)).Trim
                                sheight = Convert.ToString(Convert.ToDouble(endh) - Convert.ToDouble(enddepth) + Convert.ToDouble(p)).Trim
                            ElseIf embed = "方沟" Or embed = "管沟" Or embed = "矩形管沟" Then
                                sdepth = Convert.ToString(Convert.ToDouble(endh) - Convert.ToDouble(enddepth)).Trim
                                sheight = Convert.ToString(Convert.ToDouble(endh) - Convert.ToDouble(enddepth) + Convert.ToDouble(p)).Trim
                            Else
                                sdepth = Convert.ToString(Convert.ToDouble(endh) - Convert.ToDouble(enddepth) - Convert.ToDouble(p)).Trim
                                sheight = Convert.ToString(Convert.ToDouble(endh) - Convert.ToDouble(enddepth)).Trim
                            End If
                            ' The update is keyed on qdh and zdh, so every line with the same pair
                            ' of end codes gets the same four values.
                            cmd4 = "update line set startbottom=?,endbottom=?,startcrow=?,endcrow=? where qdh=? and zdh=?"
                            cmd1 = New OleDbCommand(cmd4, con1)
                            cmd1.Parameters.AddWithValue("@startbottom", pipdepth)
                            cmd1.Parameters.AddWithValue("@endbottom", sdepth)
                            cmd1.Parameters.AddWithValue("@startcrow", pipheight)
                            cmd1.Parameters.AddWithValue("@endcrow", sheight)
                            cmd1.Parameters.AddWithValue("@qdh", qdh)
                            cmd1.Parameters.AddWithValue("@zdh", zdh)
                            cmd1.ExecuteNonQuery()
                        End If
                        pm.MeterProgress()
                    Next

                End If

                '------------为圆管中心添加注释-----------------
                '圆管单线编号20110810
                cmd4 = "update line set BZJD=" + (Math.PI * 3 / 2).ToString.Trim + ",LXJD=" + (Math.PI * 3 / 2).ToString.Trim + " where STARTY=ENDY and STARTX>ENDX"
                cmd1 = New OleDbCommand(cmd4, con1)
                cmd1.ExecuteNonQuery()
                cmd4 = "update line set BZJD=" + (Math.PI / 2).ToString.Trim + ",LXJD=" + (Math.PI / 2).ToString.Trim + " where STARTY=ENDY and STARTX<ENDX"
                cmd1 = New OleDbCommand(cmd4, con1)
                cmd1.ExecuteNonQuery()
                ' For non-horizontal lines, BZJD is Atn(dx/dy) with dx and dy taken start minus
                ' end, so it lies between -π/2 and π/2. LXJD adds π when the start has the larger
                ' Y. For example, start (0,10) and end (0,0) give BZJD 0 and LXJD π.
                cmd4 = "update line set BZJD=Atn((STARTX - ENDX) / (STARTY - ENDY)),LXJD=Atn((STARTX - ENDX) / (STARTY - ENDY))+3.1415926  where STARTY>ENDY"
                cmd1 = New OleDbCommand(cmd4, con1)
                cmd1.ExecuteNonQuery()
                cmd4 = "update line set BZJD=Atn((STARTX - ENDX) / (STARTY - ENDY)),LXJD=Atn((STARTX - ENDX) / (STARTY - ENDY))  where STARTY<ENDY"
                cmd1 = New OleDbCommand(cmd4, con1)
                cmd1.ExecuteNonQuery()
                '------------该命令仅用于计算注释点的XY坐标-----
                cmd4 = "update line set diaX=(startY+ENDY)/2+0.3*sin(BZJD),diaY=(startX+ENDX)/2-0.3*cos(BZJD)  where BZJD>3.1415926/2 and BZJD<1.5*3.1415926"
                cmd1 = New OleDbCommand(cmd4, con1)
                cmd1.ExecuteNonQuery()
                cmd4 = "update line set diaX=(startY+ENDY)/2-0.3*sin(BZJD),diaY=(startX+ENDX)/2+0.3*cos(BZJD)  where BZJD<3.1415926/2  or BZJD>1.5*3.1415926"
                cmd1 = New OleDbCommand(cmd4, con1)
                cmd1.ExecuteNonQuery()
            Catch ex As System.Exception
                ' Marks the run as failed so that Finally shows only the error message and not the
                ' completion message.
                convertFailed = True
                MsgBox(ex.Message)
            Finally
                ' Each Close has its own Try so a failure closing one connection does not stop the
                ' other from closing or the meter from stopping.
                Try
                    con1.Close()
                Catch ex As System.Exception
                End Try
                Try
                    con.Close()
                Catch ex As System.Exception
                End Try
                pm.Stop()
                If Not convertFailed Then MsgBox("转换完成")
            End Try

        Else
            ' Reached when either the copied target or the source file is missing.
            MsgBox("文件不存在！")
        End If

    End Sub
End Class
