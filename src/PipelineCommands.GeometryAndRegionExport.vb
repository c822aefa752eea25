' Reads a survey database of pipe lines and points, writes derived values back to it, and exports
' a region of it to a new database file. The clljgx command runs SQL updates in a fixed order:
' line angles, label positions, rounded and wrapped angles, lengths, then per-line bottom and
' crown elevations. After that it sets point rotations from the angles of attached lines and sets
' point visibility. QFWSJ asks for a target file and a single polyline, and collects the
' polyline's vertices as a closed ring. It passes that ring to CutData1 with SurveyDbPath. CutData
' copies the database and deletes points and lines that lie outside a ring of vertex pairs.
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.ApplicationServices.Document
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports System.Math
Imports System.Data.OleDb

Partial Public Class PipelineCommands
    Implements IExtensionApplication

    ''' <summary>
    ''' Both database paths here depend on the shared SurveyDbPath. An empty value stops the command
    ''' before any connection is made.
    ''' </summary>
    <CommandMethod("clljgx")> _
    Public Sub ProcessLogicalRelations()
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!")
            Exit Sub
        End If
        Dim conn As OleDbConnection
        Dim strConnString As String = SurveyDbPath
        Dim cmd As OleDbCommand
        conn = New OleDbConnection()
        ' The ACE provider is tried first and Jet 4.0 second. If both fail, a message is shown
        ' and the command ends.
        conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;" & "Data Source=" & strConnString
        Try
            conn.Open()
        Catch
            conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;" & "Data Source=" & strConnString
            Try
                conn.Open()
            Catch
                MsgBox("无法打开数据库!")
                Exit Sub
            End Try
        End Try
        Dim strSql As String

        ' This snapshot is taken before the updates below run. The loop over it reads only columns
        ' that those updates never change, so the stale copy is harmless.
        strSql = "select * from line"
        Dim adp As OleDbDataAdapter
        adp = New OleDbDataAdapter(strSql, conn)
        Dim dt As System.Data.DataTable
        dt = New System.Data.DataTable
        adp.Fill(dt)

        ' Selects points whose Feature or Subsid is one of a fixed set of values. A point that
        ' meets several of the conditions is still returned once.
        strSql = "select * from point where point.Feature='变径' or point.Feature='非普查区去向' or point.Feature='预留口' or point.Feature='管帽' or point.Feature='盖堵' or point.Feature='堵头' or point.Subsid='堵头' or point.Subsid='预留口' or point.Subsid='管帽' or point.Subsid='盖堵' or point.Subsid='进水口' or point.Subsid='出水口' or point.Subsid='雨篦' or point.Subsid='污篦' or point.Subsid='雨水篦' or point.Subsid='污水篦'"
        adp = New OleDbDataAdapter(strSql, conn)
        Dim dt2 As System.Data.DataTable
        dt2 = New System.Data.DataTable
        adp.Fill(dt2)

        Dim pm As New ProgressMeter
        Dim failMsg As String = ""
        pm.Start("处理逻辑关系")
        ' The limit is the row count of both tables, because each iteration of the two loops below
        ' advances the meter exactly once.
        pm.SetLimit(dt.Rows.Count + dt2.Rows.Count)
        Try

            Dim i As Integer
            Dim Type1 As String
            Dim Line_PSize As String
            Dim Line_xin As String
            Dim xinValue As Double
            Dim bRead As Integer
            Dim startbt As String
            Dim startct As String
            Dim endbt As String
            Dim endct As String
            Dim qdh As String
            Dim zdh As String
            Dim sh As String
            Dim se As String
            Dim eh As String
            Dim ee As String
            Dim EmBed As String
            ' Lines with equal Y get fixed angles because the Atn formulas below would divide by
            ' zero. A zero-length line, with equal X and equal Y, matches none of the four updates
            ' and keeps its previous BZJD and LXJD.
            strSql = "update line set BZJD=" & (3 * Math.PI / 2).ToString.Trim & ",LXJD=" & (3 * Math.PI / 2).ToString.Trim & " where STARTY=ENDY and STARTX>ENDX"
            cmd = New OleDbCommand(strSql, conn)
            cmd.ExecuteNonQuery()
            strSql = "update line set BZJD=" & (Math.PI / 2).ToString.Trim & ",LXJD=" & (Math.PI / 2).ToString.Trim & " where STARTY=ENDY and STARTX<ENDX"
            cmd = New OleDbCommand(strSql, conn)
            cmd.ExecuteNonQuery()
            ' Example: start X=0,Y=10 and end X=10,Y=0 gives BZJD = Atn(-10/10) = -0.7854, and
            ' LXJD = -0.7854 + 3.1415926 = 2.3562.
            strSql = "update line set BZJD=Atn((STARTX - ENDX) / (STARTY - ENDY)),LXJD=Atn((STARTX - ENDX) / (STARTY - ENDY))+3.1415926  where STARTY>ENDY"
            cmd = New OleDbCommand(strSql, conn)
            cmd.ExecuteNonQuery()
            strSql = "update line set BZJD=Atn((STARTX - ENDX) / (STARTY - ENDY)),LXJD=Atn((STARTX - ENDX) / (STARTY - ENDY))  where STARTY<ENDY"
            cmd = New OleDbCommand(strSql, conn)
            cmd.ExecuteNonQuery()


            strSql = "update line set diaX=(startY+ENDY)/2+0.3*sin(BZJD),diaY=(startX+ENDX)/2-0.3*cos(BZJD)  where BZJD>3.1415926/2 and BZJD<1.5*3.1415926"
            cmd = New OleDbCommand(strSql, conn)
            cmd.ExecuteNonQuery()

            ' Example: BZJD = π/4 gives diaX = meanY − 0.212 and diaY = meanX + 0.212.
            strSql = "update line set diaX=(startY+ENDY)/2-0.3*sin(BZJD),diaY=(startX+ENDX)/2+0.3*cos(BZJD)  where BZJD<3.1415926/2  or BZJD>1.5*3.1415926"
            cmd = New OleDbCommand(strSql, conn)
            cmd.ExecuteNonQuery()

            strSql = "update Line set LXJD=round(LXJD,4)"
            cmd = New OleDbCommand(strSql, conn)
            cmd.ExecuteNonQuery()
            strSql = "update Line set LXJD=LXJD-6.283  where LXJD>3.14159"
            cmd = New OleDbCommand(strSql, conn)
            cmd.ExecuteNonQuery()

            strSql = "update Line set LXJD=LXJD+6.283  where LXJD<-3.14159"
            cmd = New OleDbCommand(strSql, conn)
            cmd.ExecuteNonQuery()


            ' Example: a line from (0,0) to (3,4) gets PipeLength 5.
            strSql = "update line set PipeLength= round(sqr((startx-endx)*(startx-endx)+(starty-endy)*(starty-endy)),2)"
            cmd = New OleDbCommand(strSql, conn)
            cmd.ExecuteNonQuery()

            For i = 0 To dt.Rows.Count - 1
                Try
                    Type1 = dt.Rows(i).Item("Type").ToString
                    ' Rows with an empty Type are skipped, but they still advance the progress
                    ' meter.
                    If Type1 <> "" Then
                        qdh = ""
                        zdh = ""
                        qdh = dt.Rows(i).Item("qdh").ToString
                        zdh = dt.Rows(i).Item("zdh").ToString
                        Line_PSize = ""
                        Line_xin = "0"
                        sh = ""
                        eh = ""
                        se = ""
                        ee = ""
                        EmBed = ""
                        sh = dt.Rows(i).Item("starth").ToString
                        eh = dt.Rows(i).Item("endh").ToString
                        se = dt.Rows(i).Item("S_Deep").ToString
                        ee = dt.Rows(i).Item("E_Deep").ToString
                        startbt = "0"
                        startct = "0"
                        endbt = "0"
                        endct = "0"
                        EmBed = dt.Rows(i).Item("EmBed").ToString
                        Line_PSize = dt.Rows(i).Item("PSize").ToString
                        If Line_PSize = "" Then Line_PSize = "0"
                        bRead = 0
                        ' For "800X600", the text after X gives 600/1000 = 0.6. For "300", the
                        ' whole value gives 0.3. An X at index 0 falls to the Else branch, where
                        ' the conversion fails and the row is skipped.
                        bRead = Line_PSize.IndexOf("X")
                        If bRead > 0 Then
                            xinValue = Convert.ToDouble(Line_PSize.Substring(bRead + 1)) / 1000
                            Line_xin = xinValue.ToString
                        Else
                            Line_xin = Convert.ToString(Convert.ToDouble(Line_PSize) / 1000)
                        End If
                        ' For the listed Type codes or EmBed values, bottom = ground − depth and
                        ' crown = bottom + size. Otherwise crown = ground − depth and bottom =
                        ' crown − size. Example: starth 10.5, S_Deep 1.2 and size 0.3 on an
                        ' unlisted type give startcrow 9.3 and startbottom 9.
                        If Type1 = "HS" Or Type1 = "YS" Or Type1 = "WS" Or Type1 = "AS" Then
                            startbt = Convert.ToString(Convert.ToDouble(sh) - Convert.ToDouble(se)).Trim
                            startct = Convert.ToString(Convert.ToDouble(sh) - Convert.ToDouble(se) + Convert.ToDouble(Line_xin)).Trim
                        ElseIf EmBed = "方沟" Or EmBed = "管沟" Or EmBed = "矩形管沟" Then
                            startbt = Convert.ToString(Convert.ToDouble(sh) - Convert.ToDouble(se)).Trim
                            startct = Convert.ToString(Convert.ToDouble(sh) - Convert.ToDouble(se) + Convert.ToDouble(Line_xin)).Trim
                        Else
                            startbt = Convert.ToString(Convert.ToDouble(sh) - Convert.ToDouble(se) - Convert.ToDouble(Line_xin)).Trim
                            startct = Convert.ToString(Convert.ToDouble(sh) - Convert.ToDouble(se)).Trim
                        End If
                        If Type1 = "HS" Or Type1 = "YS" Or Type1 = "WS" Or Type1 = "AS" Then
                            endbt = Convert.ToString(Convert.ToDouble(eh) - Convert.ToDouble(ee)).Trim
                            endct = Convert.ToString(Convert.ToDouble(eh) - Convert.ToDouble(ee) + Convert.ToDouble(Line_xin)).Trim
                        ElseIf EmBed = "方沟" Or EmBed = "管沟" Or EmBed = "矩形管沟" Then
                            endbt = Convert.ToString(Convert.ToDouble(eh) - Convert.ToDouble(ee)).Trim
                            endct = Convert.ToString(Convert.ToDouble(eh) - Convert.ToDouble(ee) + Convert.ToDouble(Line_xin)).Trim
                        Else
                            endbt = Convert.ToString(Convert.ToDouble(eh) - Convert.ToDouble(ee) - Convert.ToDouble(Line_xin)).Trim
                            endct = Convert.ToString(Convert.ToDouble(eh) - Convert.ToDouble(ee)).Trim
                        End If


                        ' The elevations are stored as quoted text. Every line that shares this
                        ' qdh/zdh pair receives the same values.
                        strSql = "update line set startbottom='" + startbt + "',endbottom='" + endbt + "',startcrow='" + startct + "',endcrow='" + endct + "' where qdh=? and zdh=?"
                        cmd = New OleDbCommand(strSql, conn)
                        cmd.Parameters.AddWithValue("@qdh", qdh)
                        cmd.Parameters.AddWithValue("@zdh", zdh)
                        cmd.ExecuteNonQuery()
                    End If
                Catch
                End Try
                ' Any failed conversion in a row leaves that row's elevation columns unchanged.
                ' The loop then moves on to the next row.
                pm.MeterProgress()
            Next

            ' These queries run after the angle updates above, so they read the wrapped LXJD
            ' values.
            For i = 0 To dt2.Rows.Count - 1
                Dim jd As Double = 0.0
                Dim dh As String = dt2.Rows(i).Item("dh").ToString
                Dim par As String = dt2.Rows(i).Item("Subsid").ToString
                ' A line that ends at the point is preferred, taking the lowest id first. When one
                ' exists, the jump to label1 skips the start-point lookup, even if its lxjd could
                ' not be converted.
                strSql = "select * from Line where zdh=? order by id"
                adp = New OleDbDataAdapter(strSql, conn)
                adp.SelectCommand.Parameters.AddWithValue("@dh", dh)
                Dim dtt As New System.Data.DataTable
                adp.Fill(dtt)
                If dtt.Rows.Count > 0 Then
                    Try

                        ' A null or non-numeric lxjd leaves jd at 0.
                        jd = Convert.ToDouble(dtt.Rows(0).Item("lxjd"))
                    Catch

                    End Try
                    GoTo label1

                End If
                ' Reached only when no line ends at the point. If no line starts there either, jd
                ' stays 0.
                strSql = "select * from Line where qdh=? order by id"
                adp = New OleDbDataAdapter(strSql, conn)
                adp.SelectCommand.Parameters.AddWithValue("@dh", dh)
                dtt = New System.Data.DataTable
                adp.Fill(dtt)
                If dtt.Rows.Count > 0 Then
                    Try
                        jd = Convert.ToDouble(dtt.Rows(0).Item("lxjd"))
                    Catch

                    End Try


                End If
label1:
                ' Grate subtypes are turned a quarter turn. Example: 2.3562 + 1.5708 = 3.9270,
                ' which the wrap below turns into −2.3560.
                If par = "雨篦" OrElse par = "雨水篦" OrElse par = "污篦" OrElse par = "污水篦" Then
                    jd = jd + Math.PI / 2
                End If
                ' One wrap is enough to bring any value produced above back into about (−π, π].
                If jd > 3.14159 Then
                    jd = jd - 6.283
                ElseIf jd < -3.14159 Then
                    jd = jd + 6.283
                End If
                ' jd is concatenated into the SQL text, and only dh is passed as a parameter.
                strSql = "update point set rotation = round(" & jd & ",4) where dh = ?"

                cmd = New OleDbCommand(strSql, conn)
                cmd.Parameters.AddWithValue("@dh", dh)
                cmd.ExecuteNonQuery()

                pm.MeterProgress()
            Next

            ' The visibility steps run in order. Points with a Subsid or SurfBldg, inlet or outlet
            ' points of type PS, and ends of lines with zero depth all get '明显'.
            strSql = "update Point set Visibility ='明显' where (Subsid <> '' and not Subsid is null) or (SurfBldg<>'' and not SurfBldg is null)"
            cmd = New OleDbCommand(strSql, conn)
            cmd.ExecuteNonQuery()
            strSql = "update Point set Visibility ='明显' where (Feature = '进水口' and ZType ='PS') or (Feature = '出水口' and ZType ='PS')"
            cmd = New OleDbCommand(strSql, conn)
            cmd.ExecuteNonQuery()
            strSql = "update Point,Line set Point.Visibility ='明显' where (line.S_Deep =0 and Point.dh =line.qdh)"
            cmd = New OleDbCommand(strSql, conn)
            cmd.ExecuteNonQuery()
            strSql = "update Point,Line set Point.Visibility ='明显' where (line.E_Deep =0 and Point.dh =line.zdh)"
            cmd = New OleDbCommand(strSql, conn)
            cmd.ExecuteNonQuery()
            ' Only blank visibilities are filled here, so every value set above, and any value
            ' already present, is kept.
            strSql = "update Point set Visibility ='隐蔽' where Visibility = '' or Visibility is null"
            cmd = New OleDbCommand(strSql, conn)
            cmd.ExecuteNonQuery()

        Catch ex As System.Exception
            ' Any exception from the SQL steps or the second loop ends up here.
            failMsg = ex.Message
        End Try
        ' An error in any of the SQL steps above skips all later steps, and its message is shown
        ' instead of the completion message.
        pm.Stop()
        If failMsg = "" Then MsgBox("处理完毕!") Else MsgBox("处理失败: " & failMsg)

        Try
            conn.Close()
        Catch

        End Try


    End Sub

    ''' <summary>
    ''' The polyline must be selected alone. Its vertex ring and the chosen target file are handed
    ''' to CutData1.
    ''' </summary>
    <CommandMethod("QFWSJ")>
    Public Sub QFWSJ()
        ' With this in place, a failing statement is skipped and execution continues with the next
        ' one. The checks below rely on this.
        On Error Resume Next
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!")
            Exit Sub
        End If
        Dim MyDws As Database = HostApplicationServices.WorkingDatabase
        Dim MyDwg As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor

        Dim saveName As String
        Dim currentPath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim sfd As New System.Windows.Forms.SaveFileDialog()
        sfd.Filter = "*.mdb|*.mdb"
        sfd.FileName = ""
        sfd.Title = "导出一个mdb数据库"
        ' Cancelling the dialog leaves FileName empty, which ends the command.
        sfd.ShowDialog()
        saveName = sfd.FileName
        If saveName = "" Then Exit Sub

        Dim i As Integer = 0
        Dim opts As PromptSelectionOptions
        opts = New PromptSelectionOptions
        opts.MessageForAdding = "请选择对象"
        Dim psr As PromptSelectionResult
        Dim pointList1 As New List(Of Double())
        psr = MyDwg.GetSelection(opts)
        If psr.Status = PromptStatus.OK Then
            Dim selCur As SelectionSet
            selCur = psr.Value
            ' A selection of two or more objects is rejected. A selection of one object that is
            ' not a Polyline produces an empty list.
            If selCur.Count > 1 Then
                MsgBox("请选择单个多段线！")
                Exit Sub
            End If

            Dim objs
            objs = selCur.GetObjectIds
            Using MyTran As Transaction = MyDws.TransactionManager.StartTransaction
                Dim MyEnt As Entity
                Dim PlID As ObjectId
                For Each PlID In objs
                    MyEnt = MyTran.GetObject(PlID, OpenMode.ForRead)
                    ' The exact type name is compared, so Polyline2d and Polyline3d entities are
                    ' ignored.
                    If MyEnt.GetType.Name = "Polyline" Then
                        i = i + 1
                        Dim Pl As Polyline
                        Dim CuPnt As Point2d
                        Pl = MyTran.GetObject(PlID, OpenMode.ForRead)
                        For ii As Integer = 0 To Pl.NumberOfVertices - 1
                            CuPnt = Pl.GetPoint2dAt(ii)
                            ' Each vertex is stored Y first, then X.
                            Dim arr As Double() = {CuPnt.Coordinate(1), CuPnt.Coordinate(0)}
                            pointList1.Add(arr)
                        Next
                    End If

                Next
                ' Closes the ring by repeating the first vertex. When no polyline was collected,
                ' this indexing raises an error that is skipped, and the list stays empty.
                pointList1.Add(pointList1(0))
            End Using

        End If
        ' A count above 3 means at least three distinct vertices. A triangle gives 3 + 1 = 4.
        If pointList1.Count > 3 Then
            ' Clearing Err first means Err.Number afterwards reflects only an error raised by this
            ' call.
            Err.Clear()
            CutData1(pointList1, saveName, SurveyDbPath)
            If Err.Number <> 0 Then MsgBox(Err.Description) : Exit Sub
        Else
            MsgBox("多段线不符合规范!")
            Exit Sub
        End If

        MsgBox("导出完毕！")
    End Sub
    ''' <summary>
    ''' Every deletion here works on the copy at saveName. The file at sjk is only copied.
    ''' </summary>
    Private Sub CutData(ByVal pointList1 As List(Of Double()), ByVal saveName As String, ByVal sjk As String)

        File.Copy(sjk, saveName, True)
        Dim CMD As OleDbCommand
        Dim sql As String
        ' This tries Jet first and ACE second, the reverse of the order used in clljgx.
        Dim strConnString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & saveName
        Dim conn As New OleDbConnection
        conn.ConnectionString = strConnString
        Try
            conn.Open()
        Catch
            conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;" & "Data Source=" & saveName
            Try
                conn.Open()
            Catch
                ' If neither provider opens the copy, the method returns without a message and the
                ' unmodified copy remains.
                Exit Sub
            End Try
        End Try

        If pointList1.Count < 3 Then Exit Sub
        Dim MaxX As Double
        Dim MinX As Double
        Dim MaxY As Double
        Dim MinY As Double

        ' Builds the bounding box of the ring. Element 0 of each pair is compared with the
        ' database X columns and element 1 with the Y columns.
        MaxX = pointList1(0)(0)
        MinX = pointList1(0)(0)
        MaxY = pointList1(0)(1)
        MinY = pointList1(0)(1)
        For ii As Integer = 0 To pointList1.Count - 1
            Dim x As Double = pointList1(ii)(0)
            Dim y As Double = pointList1(ii)(1)

            If x > MaxX Then MaxX = x
            If x < MinX Then MinX = x
            If y > MaxY Then MaxY = y
            If y < MinY Then MinY = y
        Next

        ' A line is deleted only when both ends lie outside the box. With X 0..100 and Y 0..50, a
        ' line from (150,20) to (−5,20) is deleted even though it crosses the box.
        Dim sqlw As String = "(" & MaxX & "-startx<0 or startx-" & MinX & "<0 or " & MaxY & "-starty<0 or starty-" & MinY & "<0) and (" & MaxX & "-endx<0 or endx-" & MinX & "<0 or " & MaxY & "-endy<0 or endy-" & MinY & "<0)"
        ' Any point outside the box on any side matches.
        Dim sqlw1 As String = MaxX & "-X<0 or X-" & MinX & "<0 or " & MaxY & "-Y<0 or Y-" & MinY & "<0"

        Try
        sql = "delete * from Point where " & sqlw1
        CMD = New OleDbCommand(sql, conn)
        CMD.ExecuteNonQuery()

        sql = "delete * from Line where " & sqlw
        CMD = New OleDbCommand(sql, conn)
        CMD.ExecuteNonQuery()

        Dim adp As OleDbDataAdapter
        ' Only lines that survived the box test are loaded here.
        adp = New OleDbDataAdapter("select * from Line", conn)
        Dim dt As System.Data.DataTable
        dt = New System.Data.DataTable
        adp.Fill(dt)
        Dim aqdh As String
        Dim azdh As String
        Dim i As Integer
        Dim sx As Double
        Dim sy As Double
        Dim ex As Double
        Dim ey As Double
        For i = 0 To dt.Rows.Count - 1
            aqdh = dt.Rows(i).Item("qdh").ToString
            azdh = dt.Rows(i).Item("zdh").ToString
            sx = Convert.ToDouble(dt.Rows(i).Item("startx"))
            sy = Convert.ToDouble(dt.Rows(i).Item("starty"))
            ex = Convert.ToDouble(dt.Rows(i).Item("endx"))
            ey = Convert.ToDouble(dt.Rows(i).Item("endy"))
            ' When Line_Rgn returns False, both end points and the line are deleted. Other lines
            ' that share those points lose an end point here and are removed by the pass below.
            If Line_Rgn(sx, sy, ex, ey, pointList1) = False Then
                sql = "delete * from point where dh =?"
                CMD = New OleDbCommand(sql, conn)
                CMD.Parameters.AddWithValue("@dh", aqdh)
                CMD.ExecuteNonQuery()
                sql = "delete * from point where dh =?"
                CMD = New OleDbCommand(sql, conn)
                CMD.Parameters.AddWithValue("@dh", azdh)
                CMD.ExecuteNonQuery()
                sql = "delete * from Line where qdh =? and zdh =?"
                CMD = New OleDbCommand(sql, conn)
                CMD.Parameters.AddWithValue("@qdh", aqdh)
                CMD.Parameters.AddWithValue("@zdh", azdh)
                CMD.ExecuteNonQuery()

            End If

        Next

        ' The left joins find lines whose start or end point no longer exists, whether it was
        ' removed by the box delete or by the loop above.
        sql = "select Line.* from (line left join Point a on line.qdh = a.dh) left join point b on line.zdh =b.dh  where a.ID is null or b.ID is null"
        adp = New OleDbDataAdapter(sql, conn)
        dt = New System.Data.DataTable
        adp.Fill(dt)

        For i = 0 To dt.Rows.Count - 1
            aqdh = dt.Rows(i).Item("qdh").ToString
            azdh = dt.Rows(i).Item("zdh").ToString
            sql = "delete * from Line where qdh =? and zdh =?"
            CMD = New OleDbCommand(sql, conn)
            CMD.Parameters.AddWithValue("@qdh", aqdh)
            CMD.Parameters.AddWithValue("@zdh", azdh)
            CMD.ExecuteNonQuery()
        Next


        Finally
            ' The connection is closed in every case, and any exception from the deletions still
            ' reaches the caller.
            Try
                conn.Close()
            Catch
            End Try
        End Try
    End Sub
End Class
