' For each distinct mapcode in the survey database's line table, the command body copies an Excel
' template to a workbook named after that code and fills one worksheet for each pipe type index
' from 1 to 34. For each index it queries that type's line records for the mapcode, ordered by
' S_POINT, QDH and PXDH. If there are none, it deletes the template sheet; otherwise it writes
' header cells and one sheet row per record, reading point attributes from the point table
' whenever qdh changes. The Excel application, workbook and sheet sit in the shared fields xlapp,
' ExcelWorkbook and xlsheet, so a workbook must be open before its sheets are used and closed
' before the next copy replaces it.
Imports System.Data.OleDb
Imports Microsoft.Office.Interop.Excel
Imports Autodesk.AutoCAD.Runtime

Partial Public Class PipelineCommands
    Implements IExtensionApplication

    <CommandMethod("ffcgb")> Public Sub ffcgb()
        Exit Sub
        On Error Resume Next
        Dim conn As OleDbConnection 'creating the connection
        Dim m1 As String
        Dim i As Long
        Dim kk As Long
        i = 0
        m1 = ""
        ' An empty SurveyDbPath means no database is set, so the command reports this and returns
        ' before opening a connection or starting Excel.
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!", , "管线PIPE")
            Exit Sub
        End If
        ' Every output workbook starts as a copy of this template, and sheets are later looked up
        ' by the code from GetPipeTypeCode, so the template's sheet names must be those codes.
        Dim moban As String = syspath + "\gxsystem\管线点成果表样式.xlsx"
        conn = New OleDbConnection()
        Dim ds As New DataSet

        conn.ConnectionString =
                    "provider=Microsoft.ACE.OLEDB.12.0;" +
                    "Data Source=" + SurveyDbPath

        conn.Open() 'open the connection
        ' Start the progress meter
        Dim pm As New ProgressMeter()
        pm.Start()

        ' Set the meter's limit to the number of
        ' objects to be processed
        Dim adpns As New OleDbDataAdapter("select * from line", conn)
        Dim dsn As New DataSet
        adpns.Fill(dsn)
        ' The limit counts every row of the line table, but MeterProgress runs once per written
        ' row, so rows whose Type matches none of the 34 codes are counted yet never advance the
        ' meter.
        Dim PSH As Integer = dsn.Tables(0).Rows.Count
        pm.SetLimit(PSH)
        '***********************************确定线文件的个数*****************************

        Dim adpUn As New OleDbDataAdapter("select distinct mapcode from line", conn)
        Dim dsUn As New DataSet
        adpUn.Fill(dsUn)
        ' One Excel instance serves all workbooks, and alerts are turned off so that deleting
        ' sheets and saving do not stop for confirmation dialogs.
        xlapp = CreateObject("Excel.Application", "")
        xlapp.DisplayAlerts = False

        For z As Long = 0 To dsUn.Tables(0).Rows.Count - 1
            Dim mname As String
            Dim datafile As String

            mname = dsUn.Tables(0).Rows(z).Item("mapcode").ToString

            datafile = datamulu + "\" + mname + ".xlsx"
            FileCopy(moban, datafile)

            '*****************************打开文件***************************************
            ExcelWorkbook = xlapp.Workbooks.Open(datafile, False)

            ' i walks the pipe type indices 1 to 34, and the same index also picks the category
            ' label, the extra columns and the last formatted column.
            i = 1
            Dim adpLine As OleDbDataAdapter
            Dim dsLine As DataSet
            Do
                m1 = GetPipeTypeCode(i)

                ' OleDb binds parameters by position, not by name, so the two AddWithValue calls
                ' must stay in the same order as the question marks.
                adpLine = New OleDbDataAdapter("select * from line where Type=? and mapcode=? order by S_POINT,QDH,PXDH", conn)
                adpLine.SelectCommand.Parameters.AddWithValue("@Type", m1)
                adpLine.SelectCommand.Parameters.AddWithValue("@mapcode", mname)
                dsLine = New DataSet
                adpLine.Fill(dsLine)
                Dim iCount As Integer
                iCount = dsLine.Tables(0).Rows.Count
                ' With no lines for this type, its template sheet is removed, so the workbook
                ' keeps only sheets that hold data.
                If iCount = 0 Then
                    ExcelWorkbook.Worksheets(m1).delete
                Else

                    xlsheet = ExcelWorkbook.Worksheets(m1)
                    ' Data starts at row 4; rows above it belong to the template header, of which
                    ' only C1, F1 and K1:N1 are filled below.
                    kk = 4
                    Dim gx As String
                    Dim qdd1 As String
                    Dim jha As String
                    Dim fbh, jht As String
                    Dim wbcz As String
                    Dim jdz, jjg, jdgd As String
                    Dim jd1 As Double
                    Dim mcell As String
                    Dim embedText As String
                    Dim n As Integer
                    qdd1 = ""
                    embedText = ""
                    fbh = ""
                    jht = ""
                    jha = ""
                    jd1 = ""
                    jdgd = ""
                    jjg = ""
                    jdz = ""
                    wbcz = ""

                    ' The category label written to F1 is chosen by index range, so the ranges
                    ' must stay aligned with the type codes GetPipeTypeCode returns.
                    If i = 1 Or i = 2 Or i = 3 Then '供水管
                        wbcz = "供水"
                    ElseIf i = 4 Or i = 5 Or i = 6 Or i = 7 Then '排水管
                        wbcz = "排水"
                    ElseIf i = 8 Or i = 9 Or i = 10 Or i = 11 Or i = 12 Or i = 13 Then '电力
                        wbcz = "电力"
                    ElseIf i = 14 Or i = 15 Or i = 16 Then '燃气
                        wbcz = "燃气"
                    ElseIf i = 17 Or i = 18 Or i = 19 Or i = 20 Or i = 21 Or i = 22 Or i = 23 Or i = 24 Or i = 25 Or i = 26 Or i = 27 Then '通讯
                        wbcz = "通讯"
                    ElseIf i = 28 Or i = 29 Or i = 30 Or i = 31 Or i = 32 Then '工业 
                        wbcz = "工业"
                    ElseIf i = 33 Then '综合管沟
                        wbcz = "综合管沟"
                    ElseIf i = 34 Then '不明管线
                        wbcz = "不明管线"
                    End If

                    gx = "2015年12月"
                    xlsheet.Range("C1").Value = mname
                    xlsheet.Range("F1").Value = wbcz
                    xlsheet.Range("K1", "N1").Value = "日期：" + gx

                    ' Each line record becomes one sheet row, and kk advances once per record
                    ' whatever branch is taken.
                    For n = 0 To iCount - 1
                        embedText = ""
                        embedText = dsLine.Tables(0).Rows(n).Item("EmBed").ToString

                        ' A new point lookup happens only when qdh differs from the previous
                        ' row's. Rows that repeat it reuse fbh and jht and leave A and B blank.
                        ' For example, qdh values P1, P1, P2 fill A and B on rows 4 and 6 only,
                        ' and row 5's G and H repeat P1's values.
                        If dsLine.Tables(0).Rows(n).Item("qdh").ToString <> qdd1 Then

                            qdd1 = dsLine.Tables(0).Rows(n).Item("qdh").ToString
                            fbh = ""
                            jht = ""
                            jd1 = 0
                            jdgd = ""
                            jjg = ""
                            jdz = ""

                            Dim pointadp As OleDbDataAdapter
                            Dim pointds As DataSet

                            Dim strpoint As String
                            strpoint = "select * from point where dh=?"
                            pointadp = New OleDbDataAdapter(strpoint, conn)
                            pointadp.SelectCommand.Parameters.AddWithValue("@dh", qdd1)
                            pointds = New DataSet
                            pointadp.Fill(pointds)
                            ' Only the first point row matching dh is read.
                            fbh = pointds.Tables(0).Rows(0).Item("Feature").ToString
                            jht = pointds.Tables(0).Rows(0).Item("Subsid").ToString

                            jha = pointds.Tables(0).Rows(0).Item("Address").ToString
                            jd1 = Format(pointds.Tables(0).Rows(0).Item("WellDeep"), "0.00")

                            jdgd = pointds.Tables(0).Rows(0).Item("WellShape").ToString
                            jjg = pointds.Tables(0).Rows(0).Item("WellMaterial").ToString

                            jdz = pointds.Tables(0).Rows(0).Item("WellSize").ToString

                            pointds.Clear()
                            pointadp.Dispose()
                            xlsheet.Range("A" & CStr(kk)).Value = dsLine.Tables(0).Rows(n).Item("qdh").ToString
                            xlsheet.Range("B" & CStr(kk)).Value = dsLine.Tables(0).Rows(n).Item("S_Point").ToString
                        End If
                        xlsheet.Range("C" & CStr(kk)).Value = dsLine.Tables(0).Rows(n).Item("E_Point").ToString
                        xlsheet.Range("D" & CStr(kk)).Value = dsLine.Tables(0).Rows(n).Item("EmBed").ToString

                        xlsheet.Range("E" & CStr(kk)).Value = dsLine.Tables(0).Rows(n).Item("Material").ToString

                        xlsheet.Range("F" & CStr(kk)).Value = dsLine.Tables(0).Rows(n).Item("PSize").ToString

                        xlsheet.Range("G" & CStr(kk)).Value = fbh

                        xlsheet.Range("H" & CStr(kk)).Value = jht

                        ' Start coordinates, elevation and depth are written as text with two
                        ' decimals, so 123.456 becomes "123.46".
                        xlsheet.Range("I" & CStr(kk)).Value = Format(dsLine.Tables(0).Rows(n).Item("startx"), "0.00")
                        xlsheet.Range("J" & CStr(kk)).Value = Format(dsLine.Tables(0).Rows(n).Item("starty"), "0.00")
                        xlsheet.Range("K" & CStr(kk)).Value = Format(dsLine.Tables(0).Rows(n).Item("starth"), "0.00")
                        xlsheet.Range("L" & CStr(kk)).Value = Format(dsLine.Tables(0).Rows(n).Item("S_Deep"), "0.00")
                        '*************************************填写文本信息*************************************
                        If i = 8 Or i = 9 Or i = 10 Or i = 11 Or i = 12 Or i = 13 Then
                            If CInt(dsLine.Tables(0).Rows(n).Item("CabNum")) <> 0 Then
                                xlsheet.Range("M" & CStr(kk)).Value = dsLine.Tables(0).Rows(n).Item("CabNum").ToString
                            End If
                            If CInt(dsLine.Tables(0).Rows(n).Item("TotalHole")) <> 0 Then
                                xlsheet.Range("N" & CStr(kk)).Value = dsLine.Tables(0).Rows(n).Item("TotalHole").ToString + "/" + dsLine.Tables(0).Rows(n).Item("UsedHole").ToString
                            End If
                            xlsheet.Range("O" & CStr(kk)).Value = dsLine.Tables(0).Rows(n).Item("Voltage").ToString
                            xlsheet.Range("P" & CStr(kk)).Value = dsLine.Tables(0).Rows(n).Item("MDate").ToString
                            xlsheet.Range("Q" & CStr(kk)).Value = dsLine.Tables(0).Rows(n).Item("Note").ToString
                        ElseIf i = 17 Or i = 18 Or i = 19 Or i = 20 Or i = 21 Or i = 22 Or i = 23 Or i = 24 Or i = 25 Or i = 26 Or i = 27 Then
                            If CInt(dsLine.Tables(0).Rows(n).Item("CabNum")) <> 0 Then
                                xlsheet.Range("M" & CStr(kk)).Value = dsLine.Tables(0).Rows(n).Item("CabNum").ToString
                            End If
                            If CInt(dsLine.Tables(0).Rows(n).Item("TotalHole")) <> 0 Then
                                xlsheet.Range("N" & CStr(kk)).Value = dsLine.Tables(0).Rows(n).Item("TotalHole").ToString + "/" + dsLine.Tables(0).Rows(n).Item("UsedHole").ToString
                            End If
                            xlsheet.Range("O" & CStr(kk)).Value = dsLine.Tables(0).Rows(n).Item("MDate").ToString
                            xlsheet.Range("P" & CStr(kk)).Value = dsLine.Tables(0).Rows(n).Item("Note").ToString
                        Else
                            xlsheet.Range("M" & CStr(kk)).Value = dsLine.Tables(0).Rows(n).Item("MDate").ToString
                            xlsheet.Range("N" & CStr(kk)).Value = dsLine.Tables(0).Rows(n).Item("Note").ToString

                        End If

                        kk = kk + 1
222:                        pm.MeterProgress()
                    Next n
                    ' mcell is the last column the branches above write for this type, so the font
                    ' and borders cover exactly the filled block.
                    mcell = "N"
                    If i = 8 Or i = 9 Or i = 10 Or i = 11 Or i = 12 Or i = 13 Then
                        mcell = "Q"
                    ElseIf i = 17 Or i = 18 Or i = 19 Or i = 20 Or i = 21 Or i = 22 Or i = 23 Or i = 24 Or i = 25 Or i = 26 Or i = 27 Then
                        mcell = "P"
                    Else
                        mcell = "N"
                    End If
                    With xlsheet
                        ' kk is one past the last written row. With 3 rows, data fills rows
                        ' 4–6 and the range is A4:N6.
                        .Range("A4", mcell & CStr(kk - 1)).Font.Size = 9

                        .Range("A4", mcell & CStr(kk - 1)).Borders.LineStyle = XlLineStyle.xlContinuous
                    End With

                    ' The sheet reference is dropped here, and the next index that has data
                    ' reassigns it.
                    xlsheet = Nothing

                    ' The workbook is saved after each filled sheet, and saved again after the
                    ' loop so that sheet deletions are kept too.
                    ExcelWorkbook.Save()

                End If
333:

                ' The per-type data set and adapter are released before the next index builds new
                ' ones.
                dsLine.Clear()
                adpLine.Dispose()
                i = i + 1
            Loop Until i > 34
            ExcelWorkbook.Save()
            ' Closing with True saves the workbook, after which ExcelWorkbook is reassigned for
            ' the next mapcode.
            ExcelWorkbook.Close(True)
        Next z
        ' Alerts are restored before Excel quits, so later users of the instance get normal
        ' prompts.
        xlapp.DisplayAlerts = True
        xlapp.Quit()

        ' The meter and the connection stay open until every mapcode's workbook has been written.
        pm.Stop()
        conn.Close()
        conn.Dispose()

        MsgBox("管线点成果表生成完成!", , "管线GX")
    End Sub

End Class
