' Three AutoCAD commands build workload reports and append them to text files in the folder held
' in datamulu, then open each file in Notepad. ExportPipeLengthReport and
' ExportClassifiedStatistics open the survey database at SurveyDbPath over OleDb. They walk pipe
' type codes 1 to 34 through GetPipeTypeCode and total the PipeLength values from Line and the
' rows from Point for each type. ExportPipeLengthReport also writes its totals back into
' ProjectInfo. SummarizeDrawingLines instead totals line lengths per layer straight from model
' space. The first two commands both use file number 1, so they close it on every path before
' another run can open it.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports System.Math
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Colors

Partial Public Class PipelineCommands : Implements IExtensionApplication


    ''' <summary>
    ''' Writes per-type pipe lengths and visible and hidden point counts to the report, then stores
    ''' the grand totals in ProjectInfo. If neither provider can open the database, it exits without
    ''' any message.
    ''' </summary>
    <CommandMethod("gxgzl")> _
    Public Sub ExportPipeLengthReport()
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!")
            Exit Sub
        End If

        Dim conn As New OleDb.OleDbConnection
        Dim tmpds As New DataSet
        conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + SurveyDbPath
        ' Tries the ACE provider first and falls back to Jet, so both the newer and the older
        ' Access formats can be opened.
        Try
            conn.Open()
        Catch ex As System.Exception
            conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + SurveyDbPath
            Try
                conn.Open()
            Catch ex1 As System.Exception
                Exit Sub
            End Try
        End Try

        Dim strsql As String
        ' Each pipe segment is counted once, by its '+' row. The same FlowDir filter is used in
        ' every length query below.
        strsql = "select ID from Line where FlowDir='+'"
        Dim adp As New OleDb.OleDbDataAdapter(strsql, conn)
        Dim ds As New DataSet
        adp.Fill(ds)
        ' The number of pipe segments (one '+' row each). It is saved to ProjectInfo.PLNumber at
        ' the end.
        Dim plNumber As Long = ds.Tables(0).Rows.Count


        ' Start is called without SetLimit and the meter never advances, so it only shows a busy
        ' message.
        Dim pbar As New ProgressMeter
        pbar.Start("统计工作量中..")
        Application.DoEvents()
        Dim cmd As New OleDb.OleDbCommand
        Dim czds1 As Integer = 0
        Dim sqlstr As String = ""
        Dim typestr As String = ""
        Dim plLength As Double = 0
        Dim ToPlLength As Double = 0
        ' File number 1 is opened in append mode, so every run adds a new report below the earlier
        ' ones. FileOpen fails if number 1 is already open, so the Catch below closes it too.
        FileOpen(1, datamulu & "\统计工作量.txt", OpenMode.Append)
        Try
            PrintLine(1, "**********************管线统计****************************")

            For z = 1 To 34
                typestr = GetPipeTypeCode(z)
                ' Segments with any zero end coordinate are left out of the sums. SUM over no
                ' matching rows still returns one row holding NULL, so Rows(0) always exists.
                adp = New OleDb.OleDbDataAdapter("select sum(PipeLength) from line where Type=? and FlowDir='+' and startx<>0 and starty<>0 and endx<>0 and endy<>0", conn)
                adp.SelectCommand.Parameters.AddWithValue("?", If(typestr, ""))
                Dim xlds As New DataSet
                adp.Fill(xlds)
                Dim nplNumber As Long = xlds.Tables(0).Rows.Count
                ' A NULL sum turns into an empty string, so types with no segments print nothing
                ' and add nothing to the total.
                If xlds.Tables(0).Rows(0).Item(0).ToString = "" Then
                Else


                    ' Each type's length is rounded to two decimals before it is added. The total
                    ' is therefore a sum of rounded values: 10.004 and 5.004 give 10.00 + 5.00 =
                    ' 15.00, not 15.01.
                    plLength = CDbl(Format(xlds.Tables(0).Rows(0).Item(0), "0.00"))
                    ToPlLength = ToPlLength + plLength
                    PrintLine(1, typestr & " 长度：" & Format(plLength, "0.00") & " 米")
                End If
111:
                xlds.Clear()
                adp.Dispose()
            Next


            PrintLine(1, "总长度：" & Format(ToPlLength, "0.00") & " 米")
            PrintLine(1, "**********************************************************")



            Dim zfsds1 As Long = 0
            Dim yszfsds1 As Long = 0
            Dim zfsds As Long = 0
            Dim yszfsds As Long = 0

            Dim sqlstr1 As String
            Dim adp11 As OleDb.OleDbDataAdapter
            Dim ds11 As DataSet
            Dim adp22 As OleDb.OleDbDataAdapter
            Dim ds22 As DataSet

            ' For each type, counts the Point rows whose Visibility is 明显 or 隐蔽. Points with any
            ' other Visibility value are not counted.
            For k = 1 To 34
                typestr = GetPipeTypeCode(k)
                zfsds1 = 0
                yszfsds1 = 0
                sqlstr1 = "select dh from point where Type=? and Visibility ='" + "明显" + "'"
                adp11 = New OleDb.OleDbDataAdapter(sqlstr1, conn)
                adp11.SelectCommand.Parameters.AddWithValue("?", If(typestr, ""))


                ds11 = New DataSet
                adp11.Fill(ds11)
                zfsds1 = ds11.Tables(0).Rows.Count
                zfsds = zfsds + zfsds1

                sqlstr1 = "select dh from point where Type=? and Visibility ='" + "隐蔽" + "'"
                adp22 = New OleDb.OleDbDataAdapter(sqlstr1, conn)
                adp22.SelectCommand.Parameters.AddWithValue("?", If(typestr, ""))
                ds22 = New DataSet
                adp22.Fill(ds22)
                yszfsds1 = ds22.Tables(0).Rows.Count
                yszfsds = yszfsds + yszfsds1
                ' Types with no points of either kind get no line, but they still add zero to the
                ' running totals.
                If zfsds1 + yszfsds1 <> 0 Then
                    PrintLine(1, typestr & " 明显点：" & zfsds1 & " 个 隐蔽点：" & yszfsds1 & " 个 总点数：" & (zfsds1 + yszfsds1) & " 个")
                End If
222:
                ds11.Clear()
                adp11.Dispose()
                ds22.Clear()
                adp22.Dispose()

            Next

            PrintLine(1, "总计 明显点：" & zfsds & " 个 隐蔽点：" & yszfsds & " 个 总点数：" & (zfsds + yszfsds) & " 个")

            PrintLine(1, "*********************" + Now.ToString + "******************")
            ' The report is closed before the database updates, so Notepad later sees the complete
            ' text even if an update then fails.
            FileClose(1)

            ' These updates have no WHERE clause, so every ProjectInfo row gets the same PLLength,
            ' EPoints, HPoints and PLNumber. PLLength uses the same two-decimal total that was
            ' printed.
            Dim ngxzl As String = "update ProjectInfo set PLLength=" & CDbl(Format(ToPlLength, "0.00"))
            Dim mycommand1 As OleDb.OleDbCommand = New OleDb.OleDbCommand(ngxzl, conn)
            Dim RowsAffected1 As Integer = mycommand1.ExecuteNonQuery

            Dim sqlmyupdate As String = "update ProjectInfo set EPoints=" & zfsds
            Dim mycommand As OleDb.OleDbCommand = New OleDb.OleDbCommand(sqlmyupdate, conn)
            Dim RowsAffected As Integer = mycommand.ExecuteNonQuery


            Dim mysqlmyupdate2 As String = "update ProjectInfo set HPoints=" & yszfsds
            Dim mycommand2 As OleDb.OleDbCommand = New OleDb.OleDbCommand(mysqlmyupdate2, conn)
            Dim RowsAffected2 As Integer = mycommand2.ExecuteNonQuery

            Dim mysqlmyupdate3 As String = "update ProjectInfo set PLNumber=" & plNumber
            Dim mycommand3 As OleDb.OleDbCommand = New OleDb.OleDbCommand(mysqlmyupdate3, conn)
            Dim RowsAffected3 As Integer = mycommand3.ExecuteNonQuery


            conn.Close()

            pbar.Stop()
            ' Notepad is started by its fixed system path, without waiting for it to close.
            Shell("C:\WINDOWS\system32\notepad.exe " & datamulu & "\统计工作量.txt", vbNormalFocus)
            Application.DoEvents()
        Catch ex As System.Exception
            FileClose(1)
            pbar.Stop()
            MsgBox(ex.Message)
        End Try

    End Sub


    '图上统计，用在 未完成的
    <CommandMethod("txgzltj")> _
    Public Sub SummarizeDrawingLines()
        ' Reads the drawing through the late-bound COM object model, so EntityName, StartPoint,
        ' Layer and length are resolved at run time.
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        Application.DoEvents()
        Dim mycommand As New OleDb.OleDbCommand
        Dim czds1 As Integer = 0
        Dim sqlstr As String = ""
        Dim typestr As String = ""
        Dim plLength As Double = 0
        Dim ToPlLength As Double = 0
        ' With no data folder set, the report falls back to the root of drive C.
        If datamulu = "" Then
            datamulu = "C:"
        End If
        ' FileOpen is outside the Try. If number 1 is still open, the command fails before the
        ' report is written.
        FileOpen(1, datamulu & "\图上统计工作量.txt", OpenMode.Append)
        Dim dic As New Dictionary(Of String, Double)
        For Each lineobj In acaddoc.ModelSpace
            Dim mytype As String = lineobj.EntityName
            If mytype = "AcDbLine" Then
                Dim stpoint = lineobj.StartPoint
                Dim endpoint = lineobj.EndPoint
                Dim [ctype] As String = lineobj.Layer
                ' Only plain line entities on layers whose names end in LINE, in any letter case,
                ' are counted. Each such layer gets its own entry, keyed by the full layer name.
                If Right([ctype], 4).ToUpper = "LINE" Then
                    If dic.ContainsKey([ctype]) Then
                        dic([ctype]) = dic([ctype]) + lineobj.length
                    Else
                        dic.Add([ctype], lineobj.length)
                    End If
                End If
            End If
        Next


        Try
            PrintLine(1, "**********************管线统计****************************")
            For z = 0 To dic.Count - 1
                ' Only the first two characters of the layer name are printed as its label. Two
                ' layers that share those characters show up as separate lines with the same
                ' label.
                PrintLine(1, Microsoft.VisualBasic.Left(dic.Keys(z), 2) & " 长度：" & Format(dic.Values(z), "0.00") & " 米")
                ' As in ExportPipeLengthReport, the total adds each layer's length after it is
                ' rounded to two decimals.
                ToPlLength = ToPlLength + CDbl(Format(dic.Values(z), "0.00"))
111:
            Next
            PrintLine(1, "总长度：" & Format(ToPlLength, "0.00") & " 米")
            PrintLine(1, "**********************************************************")


            Dim zfsds1, zfsds, yszfsds1, yszfsds As Long
            zfsds1 = 0
            zfsds = 0
            yszfsds1 = 0
            yszfsds = 0
            FileClose(1)
            Shell("C:\WINDOWS\system32\notepad.exe " & datamulu & "\图上统计工作量.txt", vbNormalFocus)
            Application.DoEvents()
        Catch ex As System.Exception
            FileClose(1)
            MsgBox(ex.Message)
        End Try
    End Sub


    <CommandMethod("gjfswtj")> _
    Public Sub ExportClassifiedStatistics()
        Dim sqlstr As String
        Dim [cstr] As String
        Dim conn As OleDb.OleDbConnection
        Dim adp1 As OleDb.OleDbDataAdapter
        Dim d1 = DateTime.Now
        Dim ds1 As DataTable
        Dim n As String = d1.ToLongDateString

        ' Unlike ExportPipeLengthReport, this tries Jet first and then ACE, and it reports a
        ' failure to open.
        [cstr] = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
        conn = New OleDb.OleDbConnection
        conn.ConnectionString = [cstr]
        Try
            conn.Open()
        Catch
            [cstr] = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
            conn.ConnectionString = [cstr]
            Try
                conn.Open()
            Catch
                MsgBox("打开数据库失败")
                Exit Sub
            End Try

        End Try

        Dim pbar As New ProgressMeter
        pbar.Start("统计管径附属物中..")

        ' The second argument True appends, so earlier reports stay above the new one.
        Dim mysw As New IO.StreamWriter(datamulu & "\分类统计工作量.txt", True)

        Try
            mysw.WriteLine("**********************管径统计****************************")


            ''管线长度
            sqlstr = "select sum(PipeLength) from Line where Flowdir ='+' and startx<>0 and starty<>0 and endx<>0 and endy<>0"
            adp1 = New OleDb.OleDbDataAdapter(sqlstr, conn)
            ds1 = New DataTable
            adp1.Fill(ds1)
            Dim PSum As Double
            ' A NULL sum cannot be converted to Double. The empty Catch then skips the line
            ' instead of printing zero.
            Try
                PSum = ds1.Rows(0).Item(0)
                PSum = Math.Round(PSum, 2)
                mysw.WriteLine("项目管线的总长度：" & PSum.ToString & " 米")
            Catch
            End Try


            ''附属物个数
            sqlstr = "select count(*) from Point where not subsid is null and subsid<>''"
            adp1 = New OleDb.OleDbDataAdapter(sqlstr, conn)
            ds1 = New DataTable
            adp1.Fill(ds1)
            Dim PNum As Integer
            Try
                PNum = ds1.Rows(0).Item(0)
                mysw.WriteLine("项目附属物总个数为：" & PNum.ToString)
            Catch
            End Try


            ' 实际是管线号
            Dim plNum As String

            ' These two distinct queries only size the progress meter: one step per pair of size
            ' and type, plus one per pair of fitting code and type. The inner loops below each
            ' call MeterProgress once per row.
            sqlstr = "select distinct PSize,Type from Line where PSize is not null and PSize<>''"
            adp1 = New OleDb.OleDbDataAdapter(sqlstr, conn)
            ds1 = New DataTable
            adp1.Fill(ds1)

            Dim ds2 As DataTable
            Dim adp2 As OleDb.OleDbDataAdapter
            sqlstr = "select distinct subsid,Type from Point where not subsid is null and subsid<>''"
            adp2 = New OleDb.OleDbDataAdapter(sqlstr, conn)
            ds2 = New DataTable
            adp2.Fill(ds2)
            ''管线中类型和点总数
            pbar.SetLimit(ds1.Rows.Count + ds2.Rows.Count)

            Dim plName As String
            For i = 1 To 34
                plNum = GetPipeTypeCode(i)
                plName = GetCNName(plNum)
                ' A type header is printed for all 34 codes, even when that type has no lines or
                ' points.
                mysw.WriteLine("**********************" & plName & " 管线****************************")


                ''管线长度
                sqlstr = "select sum(PipeLength) from Line where Flowdir ='+' and Type = ? and startx<>0 and starty<>0 and endx<>0 and endy<>0"
                adp1 = New OleDb.OleDbDataAdapter(sqlstr, conn)
                adp1.SelectCommand.Parameters.AddWithValue("?", If(plNum, ""))
                ds1 = New DataTable
                adp1.Fill(ds1)
                Dim lSum As Double
                Try
                    lSum = ds1.Rows(0).Item(0)
                    lSum = Math.Round(lSum, 2)
                    mysw.WriteLine("  " & plName & "的总长度：" & lSum.ToString & " 米")
                Catch
                End Try


                ''每个管径的管线数
                sqlstr = "select distinct PSize from Line where PSize is not null and Type = ?"
                adp1 = New OleDb.OleDbDataAdapter(sqlstr, conn)
                adp1.SelectCommand.Parameters.AddWithValue("?", If(plNum, ""))
                ds1 = New DataTable
                adp1.Fill(ds1)

                Dim Psize As String

                For j = 0 To ds1.Rows.Count - 1
                    ' The distinct query already drops NULL sizes, so the String assignment does
                    ' not meet DBNull here.
                    Psize = ds1.Rows(j).Item("PSize")

                    ''每个管径的管线长度
                    sqlstr = "select sum(PipeLength) from line where PSize=? and FlowDir='+' and startx<>0 and starty<>0 and endx<>0 and endy<>0 and Type = ?"
                    Dim adp3 As New OleDb.OleDbDataAdapter(sqlstr, conn)
                    adp3.SelectCommand.Parameters.AddWithValue("?", If(Psize, ""))
                    adp3.SelectCommand.Parameters.AddWithValue("?", If(plNum, ""))
                    Dim ds3 As New DataTable
                    adp3.Fill(ds3)

                    Try
                        Dim lenSum As Double  ''管线长度
                        lenSum = ds3.Rows(0).Item(0)
                        lenSum = Math.Round(lenSum, 2)
                        mysw.WriteLine("  " & plName & "，管径" & Psize & "的长度：" & lenSum.ToString & " 米")
                    Catch
                    End Try
                    pbar.MeterProgress()
                Next


                ''管线点的个数
                mysw.WriteLine("**********************" & plName & " 管线点****************************")

                ''管线点中的附属物总个数
                sqlstr = "select count(*) from Point where (subsid is not null and subsid<>'') and Type = ?"
                adp2 = New OleDb.OleDbDataAdapter(sqlstr, conn)
                adp2.SelectCommand.Parameters.AddWithValue("?", If(plNum, ""))
                ds2 = New DataTable
                adp2.Fill(ds2)
                Dim m As Integer
                ' count(*) always returns one row, so this read needs no Try, unlike the sums
                ' above.
                m = ds2.Rows(0).Item(0)
                mysw.WriteLine("  " & plName & "总附属物个数为：" & m)


                Dim subTyp As String ''附属物号
                '每种附属物类型
                sqlstr = "select distinct subsid from Point where (subsid is not null and subsid<>'') and Type = ?"
                adp2 = New OleDb.OleDbDataAdapter(sqlstr, conn)
                adp2.SelectCommand.Parameters.AddWithValue("?", If(plNum, ""))
                ds2 = New DataTable
                adp2.Fill(ds2)

                Dim n2 As Integer
                For j = 0 To ds2.Rows.Count - 1
                    subTyp = ds2.Rows(j).Item("subsid")

                    ''管线点中每种附属物编号的个数
                    sqlstr = "select count(*) from Point where subsid=? and (not subsid is null and subsid<>'') and Type = ?"
                    Dim adp4 As New OleDb.OleDbDataAdapter(sqlstr, conn)
                    adp4.SelectCommand.Parameters.AddWithValue("?", If(subTyp, ""))
                    adp4.SelectCommand.Parameters.AddWithValue("?", If(plNum, ""))
                    Dim ds4 As New DataTable
                    adp4.Fill(ds4)
                    n2 = ds4.Rows(0).Item(0)

                    mysw.WriteLine("  " & plName & "，" & subTyp & "的个数：" & n2)
                    pbar.MeterProgress()
                Next
            Next
            mysw.WriteLine("*********************" & Date.Now.ToString & "******************")
            mysw.WriteLine()
            ' Flush and Close run before Notepad is launched, so the appended text is on disk when
            ' the file opens.
            mysw.Flush()
            mysw.Close()
            mysw.Dispose()
            ''结束进度条
            pbar.Stop()
            Shell("C:\WINDOWS\system32\notepad.exe " & datamulu & "\分类统计工作量.txt", vbNormalFocus)
            Application.DoEvents()

        Catch ex As System.Exception
            ' Closing the writer here keeps whatever lines were already written to the report.
            mysw.Close()
            pbar.Stop()
            MsgBox(ex.Message)
        End Try

        ' The connection is closed outside the main Try, so it closes on both success and failure.
        ' Errors while closing are ignored.
        Try
            conn.Close()
            conn.Dispose()
        Catch
        End Try
    End Sub


End Class
