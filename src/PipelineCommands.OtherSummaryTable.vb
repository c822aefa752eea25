' Fills an existing .xls summary template from a pipeline survey Access database and writes it
' back over the same file. For each of the 34 type codes returned by GetPipeTypeCode, the sheet
' with that name gets one row per line that starts or ends at each point of that type; a type with
' no points has its sheet removed. The 封面, 责任表 and 目录 sheets are filled afterwards. Data moves
' from the Point and Line tables of the survey database, and from the jsunit table of a second
' database under syspath, through DataTables into NPOI rows. Both connections, the workbook and a
' progress meter stay open for the whole call, and the row totals gathered per sheet in the type
' loop feed the page ranges on the 目录 sheet, so that loop must finish first.
Imports System.IO
Imports System.Data.OleDb

Imports NPOI.SS.UserModel
Imports NPOI.HSSF.UserModel


Partial Public Class PipelineCommands
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication


    ''' <summary>
    ''' Fills the summary template at elements(0) from the survey database at elements(1), then saves
    ''' it back over the same file. arg must be an Object array of at least 11 non-null entries in
    ''' the order read below. For any other type TryCast yields Nothing, and indexing it then throws
    ''' before anything is opened.
    ''' </summary>
    Public Sub ExportSummaryWorkbook(ByVal arg As Object)
        ' Each entry is turned into text with ToString, so any object type is accepted and its
        ' text form is what appears in the sheets. The year and month entries go to the cover and
        ' responsibility sheets as given, with no date parsing, and date1 reaches each sheet
        ' header the same way.
        Dim elements As Object() = TryCast(arg, Object()) '将参数arg转换成对象数组  
        Dim myFile As String = elements(0).ToString           '总成果表文件
        Dim MDBfile As String = elements(1).ToString        'MDB数据表文件 
        Dim gxmc As String = elements(2).ToString          '项目名称
        Dim date1 As String = elements(3).ToString         '日期
        Dim quname1 As String = elements(4).ToString         '质检人员
        Dim jiaodui As String = elements(5).ToString         '校对人员
        Dim jiancha As String = elements(6).ToString         '检查人员
        Dim fuzeren As String = elements(7).ToString         '负责人
        Dim gxmz As String = elements(8).ToString         '工程名称

        ' date2 is never assigned again, so its only effect is to clear one header cell on each
        ' type sheet.
        Dim date2 As String = ""
        Dim year As String = elements(9).ToString         '年
        Dim Month As String = elements(10).ToString         '月
        Dim myfilestream As FileStream
        ' HSSFWorkbook reads the whole template into memory. The stream is closed in Finally so
        ' the same path can be recreated when saving. If the file is not a readable .xls workbook,
        ' the constructor's exception leaves this Sub unhandled before any database is opened.
        myfilestream = File.OpenRead(myFile)
        Dim mywork As IWorkbook
        Try
            mywork = New HSSFWorkbook(myfilestream)
        Finally
            myfilestream.Close()
        End Try

        '设置  样式
        '构建字体
        Dim font_S9_songti As IFont = mywork.CreateFont
        '字体的高度  9号字
        font_S9_songti.FontHeightInPoints = 9
        '字体类型
        font_S9_songti.FontName = "宋体"

        '定义 ---中，中，缩小
        Dim style_0_00 As ICellStyle = mywork.CreateCellStyle()
        ' Both styles are created once per call and shared by every cell written below, which
        ' keeps the workbook's style count fixed however many rows are written. style_0_00 carries
        ' the built-in 0.00 number format and is applied to measured values. style0 is the plain
        ' bordered style that every created cell gets first.
        style_0_00.SetFont(font_S9_songti)
        '垂直靠中
        style_0_00.VerticalAlignment = VerticalAlignment.Center
        '水平靠中
        style_0_00.Alignment = HorizontalAlignment.Center
        '格式 "0.00"
        style_0_00.DataFormat = HSSFDataFormat.GetBuiltinFormat("0.00")
        '边框
        style_0_00.BorderBottom = BorderStyle.Thin
        style_0_00.BorderLeft = BorderStyle.Thin
        style_0_00.BorderRight = BorderStyle.Thin
        style_0_00.BorderTop = BorderStyle.Thin
        '缩小
        style_0_00.ShrinkToFit = True
        '定义 中，中，缩小
        Dim style0 As ICellStyle = mywork.CreateCellStyle()
        ' style0 repeats the font, alignment, borders and shrink setting of style_0_00 without the
        ' number format, so text cells and blank padding cells look like the numeric ones.
        style0.SetFont(font_S9_songti)
        '垂直靠中
        style0.VerticalAlignment = VerticalAlignment.Center
        '水平靠中
        style0.Alignment = HorizontalAlignment.Center
        '边框
        style0.BorderBottom = BorderStyle.Thin
        style0.BorderLeft = BorderStyle.Thin
        style0.BorderRight = BorderStyle.Thin
        style0.BorderTop = BorderStyle.Thin
        '缩小
        style0.ShrinkToFit = True

        Dim cn As System.Data.OleDb.OleDbConnection
        cn = New System.Data.OleDb.OleDbConnection

        ' The ACE provider is tried first because it opens both .mdb and .accdb files. If it is
        ' not installed or the open fails, the older Jet 4.0 provider, which reads only .mdb
        ' files, is tried with the same path.
        cn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & MDBfile
        Try
            cn.Open()
        Catch ex As Exception
            cn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & MDBfile
            Try
                cn.Open()
            Catch ex2 As Exception
                ' When neither provider opens the survey file, the message is shown and the Sub
                ' ends. The loaded workbook is discarded and the template on disk stays as it was.
                MsgBox(ex2.Message)
                Exit Sub
            End Try
        End Try

        '''''''''''''''''''''''''''''''''''''''''''''基础数据'''''''''''''''''''''''''
        Dim mdbfile1 As String = syspath & "\gxsystem\GXSJBZK_SZ.mdb"
        ' cn1 reads the reference database under syspath. It is used below only to turn a Belong
        ' code into a name through the jsunit table.
        Dim cn1 As System.Data.OleDb.OleDbConnection
        cn1 = New System.Data.OleDb.OleDbConnection

        cn1.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & mdbfile1
        Try
            cn1.Open()
        Catch ex As Exception
            cn1.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mdbfile1
            Try
                cn1.Open()
            Catch ex2 As Exception
                ' cn is already open at this point, so it is closed here before leaving; cn1 never
                ' opened.
                cn.Close()
                MsgBox(ex2.Message)
                Exit Sub
            End Try
        End Try
        Dim strSQL As String
        ' This first read of every Point row only supplies the count that sets the progress
        ' meter's limit.
        strSQL = "select * from Point"
        Dim tempda As OleDb.OleDbDataAdapter
        Dim J As Integer
        Dim temptable As DataTable
        temptable = New DataTable
        tempda = New OleDb.OleDbDataAdapter(strSQL, cn)
        tempda.Fill(temptable)

        ' The meter advances once per point handled inside the type loop. It therefore reaches its
        ' limit only when every Point row has a Type equal to one of the sheet codes.
        Dim pm As New Autodesk.AutoCAD.Runtime.ProgressMeter()
        pm.Start("生成总成果表")
        pm.SetLimit(temptable.Rows.Count)
        ' exportFailed is set only by the outer Catch, and it tells the Finally block whether to
        ' write the workbook.
        Dim exportFailed As Boolean = False

        Try
            ' sigmadic maps each kept sheet name to the row index just past its last data or
            ' padding row. It is read back by position with ElementAt when the 目录 page ranges are
            ' built.
            Dim sigmadic As New Dictionary(Of String, Integer)
            '遍历 34张表
            For Feature = 1 To 34
                '表名称
                Dim sheet1name As String = GetPipeTypeCode(Feature)
                ' OleDb binds parameters by position, not by name, so the "@Type" name is ignored
                ' and the value fills the single ? placeholder. Points come back sorted by Exp_No,
                ' PXDH, DH and ID, which becomes the row order on the sheet.
                strSQL = "select * from Point where Type = ? order by Exp_No,PXDH,DH,ID"
                Dim tempdatatable As DataTable
                tempdatatable = New DataTable
                tempda = New OleDb.OleDbDataAdapter(strSQL, cn)
                tempda.SelectCommand.Parameters.AddWithValue("@Type", sheet1name)
                tempda.Fill(tempdatatable)
                '获取工作表
                Dim tempsheet As ISheet
                ' The template must hold a sheet whose name equals the type code. The sheet is
                ' fetched before the emptiness test because removing it needs its index.
                tempsheet = mywork.GetSheet(sheet1name)

                If tempdatatable.Rows.Count = 0 Then
                    Dim kk As Integer
                    ' Removing a sheet shifts every later sheet down by one. The fixed indexes
                    ' used for the active sheet at the end therefore count positions after all
                    ' removals.
                    kk = mywork.GetSheetIndex(tempsheet)
                    mywork.RemoveSheetAt(kk)
                Else
                    ' Rows 0 to 2 of the template form the header, which is repeated at the top of
                    ' every printed page; data rows therefore start at index 3.
                    tempsheet.RepeatingRows = New NPOI.SS.Util.CellRangeAddress(0 + 0, 0 + 2, 0, 0 + 18)
                    '获取权属单位
                    Dim qsdw As String = ""
                    ' Only the first point of this type that has a non-empty Belong outside the
                    ' excluded value is used, in PXDH, DH order. One owner is shown for the whole
                    ' sheet even when points differ.
                    strSQL = "select * from Point where Type = ? and (Belong<>'' and Belong is not null and Belong<>'无') order by PXDH,DH"
                    Dim da2 As OleDb.OleDbDataAdapter
                    da2 = New OleDb.OleDbDataAdapter(strSQL, cn)
                    da2.SelectCommand.Parameters.AddWithValue("@Type", sheet1name)
                    Dim dt2 As DataTable
                    dt2 = New DataTable
                    da2.Fill(dt2)
                    If dt2.Rows.Count > 0 Then
                        qsdw = dt2.Rows(0)("Belong").ToString
                    End If
                    da2.Dispose()
                    dt2.Dispose()
                    ' The Belong code is looked up as bm in jsunit. When a match is found the
                    ' header shows its mingcheng; otherwise it shows the raw code, or empty text
                    ' when no point had a Belong value. The lookup still runs when the code is
                    ' empty.
                    strSQL = "select * from jsunit where bm = ?"
                    Dim da_qs As OleDb.OleDbDataAdapter
                    da_qs = New OleDb.OleDbDataAdapter(strSQL, cn1)
                    da_qs.SelectCommand.Parameters.AddWithValue("@bm", qsdw)
                    Dim dt_qs As DataTable
                    dt_qs = New DataTable
                    da_qs.Fill(dt_qs)
                    If dt_qs.Rows.Count > 0 Then
                        qsdw = dt_qs.Rows(0)("mingcheng").ToString
                    End If


                    Dim dh As String
                    Dim H As Integer
                    ' H is the index of the next row to create. It keeps growing across all points
                    ' of this type, so each point's rows follow the previous point's rows
                    ' directly.
                    H = 3
                    ' A point gets rows only for lines found by the two queries below. A point
                    ' with no line starting or ending at it writes nothing and only advances the
                    ' meter.
                    For I = 0 To tempdatatable.Rows.Count - 1
                        '点号
                        dh = tempdatatable.Rows(I)("dh").ToString
                        Dim dh_temp As String
                        dh_temp = dh
                        ' Drops a two-character suffix whose first character is an underscore,
                        ' e.g. "JS12_1" becomes "JS12". A point number shorter than two characters
                        ' is kept as it is.
                        If dh.Length >= 2 AndAlso dh.Substring(dh.Length - 2, 1) = "_" Then
                            dh_temp = dh.Substring(0, dh.Length - 2)
                        End If
                        '-------------------------特征点填写
                        Dim t_code As String
                        ' Example: an Exp_No of "AB1234567890" keeps its first two and last six
                        ' characters, giving "AB567890". A code of exactly eight characters is
                        ' kept whole. A shorter one is replaced by the full point number dh, not
                        ' the trimmed dh_temp.
                        t_code = tempdatatable.Rows(I)("Exp_No").ToString
                        Dim t_expno As String
                        t_expno = ""
                        If t_code.Length < 8 Then
                            t_expno = dh
                        Else
                            t_expno = t_code.Substring(0, 2) & t_code.Substring(t_code.Length - 6)
                        End If

                        '单沟状态
                        Dim dgnum As Integer = 0

                        ' Lines whose start point qdh equals this point's full number dh are
                        ' listed first, ordered by E_Point, zdh and ID, and only when Flowdir is
                        ' '+'. Each row shows the line as seen from this point, with the line's
                        ' far end in the end columns.
                        strSQL = "select * from Line where qdh = ? and Flowdir='+' order by E_Point,zdh,ID"
                        Dim daTemp As OleDb.OleDbDataAdapter
                        daTemp = New OleDb.OleDbDataAdapter(strSQL, cn)
                        daTemp.SelectCommand.Parameters.AddWithValue("@qdh", dh)
                        Dim dataTemp As DataTable
                        dataTemp = New DataTable
                        daTemp.Fill(dataTemp)
                        '---------跟踪线
                        Dim tempstr As String
                        ' J is the method-level counter declared earlier, reused by both line
                        ' loops.
                        For J = 0 To dataTemp.Rows.Count - 1
                            Dim xrow As IRow
                            xrow = tempsheet.CreateRow(H)
                            xrow.HeightInPoints = 14.5

                            ' All 27 cells are created in column order with style0 so that borders
                            ' print on blank cells too. Because they are created in order,
                            ' Cells(k) below is the cell in column k, and that match depends on
                            ' this creation order.
                            For K = 0 To 26
                                xrow.CreateCell(K).CellStyle = style0
                            Next
                            '测区测段
                            '从始至终


                            If dgnum = 0 Then
                                '编号
                                xrow.Cells(2).SetCellValue(dh_temp)
                                ' Only the first row written for a point carries its number, code,
                                ' area name and address. dgnum counts rows over both line loops
                                ' and is not reset between them, so when start lines exist the
                                ' end-line rows leave these cells blank.
                                xrow.Cells(3).SetCellValue(t_expno)
                                '测区
                                xrow.Cells(0).SetCellValue(gxmc)
                                '从始至终
                                Dim s_F As String
                                s_F = tempdatatable.Rows(I)("Address").ToString
                                xrow.Cells(1).SetCellValue(s_F)

                            End If

                            '地物特征
                            tempstr = tempdatatable.Rows(I)("Feature").ToString
                            ' The point's Feature and Subsid repeat on every row of the point,
                            ' unlike its identifying cells.
                            xrow.Cells(8).SetCellValue(tempstr)
                            tempstr = tempdatatable.Rows(I)("Subsid").ToString
                            xrow.Cells(9).SetCellValue(tempstr)

                            Dim x1 As Double
                            Try
                                ' Assigning a null field to a Double throws, and the empty Catch
                                ' absorbs it, so a missing coordinate leaves the cell blank. A
                                ' zero value is treated as missing and is not written either. HH1
                                ' starts at 0, so it still holds 0 after a failed read.
                                x1 = tempdatatable.Rows(I)("X")
                                If x1 <> 0.0 Then
                                    With xrow.Cells(10)
                                        .SetCellValue(x1)
                                        .CellStyle = style_0_00
                                    End With
                                End If

                            Catch ex As Exception

                            End Try
                            Dim y1 As Double
                            Try
                                y1 = tempdatatable.Rows(I)("Y")
                                If y1 <> 0.0 Then
                                    With xrow.Cells(11)
                                        .SetCellValue(y1)
                                        .CellStyle = style_0_00
                                    End With
                                End If

                            Catch ex As Exception

                            End Try
                            Dim HH1 As Double = 0
                            Try
                                HH1 = tempdatatable.Rows(I)("High")
                                If HH1 <> 0.0 Then
                                    With xrow.Cells(12)
                                        .SetCellValue(HH1)
                                        .CellStyle = style_0_00
                                    End With
                                End If

                            Catch ex As Exception

                            End Try
                            Dim x_end As Double
                            Try
                                ' For a line starting here, the far end is the line's end. ENDX,
                                ' ENDY and ENDH therefore fill columns 15 to 17, with the same
                                ' rule that zero means blank.
                                x_end = dataTemp.Rows(J)("ENDX")
                                If x_end <> 0.0 Then
                                    With xrow.Cells(15)
                                        .SetCellValue(x_end)
                                        .CellStyle = style_0_00
                                    End With
                                End If

                            Catch ex As Exception

                            End Try
                            Dim y_end As Double
                            Try
                                y_end = dataTemp.Rows(J)("ENDY")
                                If y_end <> 0.0 Then
                                    With xrow.Cells(16)
                                        .SetCellValue(y_end)
                                        .CellStyle = style_0_00
                                    End With
                                End If

                            Catch ex As Exception

                            End Try
                            Dim HH2 As Double = 0
                            Try
                                HH2 = dataTemp.Rows(J)("ENDH")
                                If HH2 <> 0.0 Then
                                    With xrow.Cells(17)
                                        .SetCellValue(HH2)
                                        .CellStyle = style_0_00
                                    End With
                                End If

                            Catch ex As Exception

                            End Try

                            '起点号
                            Dim temp As String
                            ' The far end's number is shortened like Exp_No above. Eight
                            ' characters or more give the first two plus the last six; a shorter
                            ' E_Point falls back to the line's zdh.
                            temp = dataTemp.Rows(J)("E_Point").ToString
                            Dim start_p As String = ""
                            If temp.Length < 8 Then
                                start_p = dataTemp.Rows(J)("zdh").ToString
                            Else
                                start_p = temp.Substring(0, 2) & temp.Substring(temp.Length - 6)
                            End If
                            xrow.Cells(4).SetCellValue(start_p)

                            '-----------隐蔽类型中的“排管属性”
                            Dim embed As String = dataTemp.Rows(J)("EmBed").ToString
                            ' EmBed is shown as it is, and for some types it also decides which of
                            ' two columns each elevation below goes into.
                            xrow.Cells(5).SetCellValue(embed)
                            '-----------材质
                            Dim GX_mater As String = dataTemp.Rows(J)("Material").ToString
                            xrow.Cells(6).SetCellValue(GX_mater)
                            '-----------规格
                            Dim gg As String = dataTemp.Rows(J)("PSize").ToString
                            xrow.Cells(7).SetCellValue(gg)
                            '起点埋深


                            Dim sdeep As Double = 0.0
                            Try
                                ' Unlike the coordinates, a depth of zero is still written. Only a
                                ' failed read leaves the cell blank, and sdeep then stays 0 for
                                ' the elevation below.
                                sdeep = dataTemp.Rows(J)("S_Deep")
                                With xrow.Cells(21)
                                    .SetCellValue(sdeep)
                                    .CellStyle = style_0_00
                                End With
                            Catch ex As Exception

                            End Try
                            '|终点埋深
                            Dim Edeep As Double = 0.0
                            Try
                                ' Edeep is not written to any cell; it only feeds the far-end
                                ' elevation GJ1.
                                Edeep = dataTemp.Rows(J)("E_Deep")
                            Catch ex As Exception

                            End Try
                            '|计算管长
                            Dim gx_len As Double
                            ' PipeLength has no local Try, so it must be numeric on every listed
                            ' line. A null value throws to the outer Catch, which shows the error
                            ' and ends the export without saving the workbook.
                            gx_len = dataTemp.Rows(J)("PipeLength")

                            ' The length is written as text, not as a number, so sums in the
                            ' spreadsheet skip this column; for example 12.3 becomes the text
                            ' "12.30".
                            xrow.Cells(20).SetCellValue(Format(Round(gx_len, 2), "0.00"))

                            Dim GJ As Double
                            ' Each input is rounded to two decimals before subtracting. For
                            ' example, High 45.678 and S_Deep 1.234 give 45.68 - 1.23 = 44.45. A
                            ' zero result, or a null or non-numeric High or S_Deep, leaves the cell
                            ' blank.
                            GJ = Round(HH1, 2) - Round(sdeep, 2)
                            If Not IsNumeric(tempdatatable.Rows(I)("High")) Or Not IsNumeric(dataTemp.Rows(J)("S_Deep")) Then GJ = 0

                            '|高程
                            If Feature = 1 Or Feature = 2 Or Feature = 3 Then
                                ' The type number decides where the elevation goes. Types 1 to 3,
                                ' 14 to 16 and 26 to 32 use column 13, and types 4 to 7 use column
                                ' 14. Types 8 to 13 and 17 to 25 use column 14 when EmBed is one
                                ' of the six listed values and column 13 otherwise. Types 33 and
                                ' 34 match no branch, so their rows get no elevation.
                                Try
                                    If GJ <> 0.0 Then
                                        With xrow.Cells(13)
                                            .SetCellValue(GJ)
                                            .CellStyle = style_0_00
                                        End With
                                    End If

                                Catch ex As Exception

                                End Try

                            ElseIf Feature = 4 Or Feature = 5 Or Feature = 6 Or Feature = 7 Then
                                Try
                                    If GJ <> 0.0 Then
                                        With xrow.Cells(14)
                                            .SetCellValue(GJ)
                                            .CellStyle = style_0_00
                                        End With
                                    End If

                                Catch ex As Exception

                                End Try

                            ElseIf Feature = 8 Or Feature = 9 Or Feature = 10 Or Feature = 11 Or Feature = 12 _
                                Or Feature = 13 Then
                                ' Each test compares the whole string, so an EmBed value with any
                                ' extra characters takes the Else branch and column 13.
                                If embed = "方沟" Or embed = "管沟" Or embed = "矩形管沟" Or embed = "圆形管沟" _
                                    Or embed = "拱形管沟" Or embed = "小管沟" Then
                                    '沟底
                                    Try
                                        If GJ <> 0.0 Then
                                            With xrow.Cells(14)
                                                .SetCellValue(GJ)
                                                .CellStyle = style_0_00
                                            End With
                                        End If

                                    Catch ex As Exception

                                    End Try
                                Else
                                    Try
                                        If GJ <> 0.0 Then
                                            With xrow.Cells(13)
                                                .SetCellValue(GJ)
                                                .CellStyle = style_0_00
                                            End With
                                        End If

                                    Catch ex As Exception

                                    End Try
                                End If

                            ElseIf Feature = 14 Or Feature = 15 Or Feature = 16 Then
                                Try
                                    If GJ <> 0.0 Then
                                        With xrow.Cells(13)
                                            .SetCellValue(GJ)
                                            .CellStyle = style_0_00
                                        End With
                                    End If

                                Catch ex As Exception

                                End Try
                            ElseIf Feature = 17 Or Feature = 18 Or Feature = 19 Or Feature = 20 Or Feature = 21 _
                                Or Feature = 22 Or Feature = 23 Or Feature = 24 Or Feature = 25 Then
                                ' Types 17 to 25 follow the same EmBed rule as types 8 to 13.
                                If embed = "方沟" Or embed = "管沟" Or embed = "矩形管沟" Or embed = "圆形管沟" _
                                   Or embed = "拱形管沟" Or embed = "小管沟" Then
                                    '沟底
                                    Try
                                        If GJ <> 0.0 Then
                                            With xrow.Cells(14)
                                                .SetCellValue(GJ)
                                                .CellStyle = style_0_00
                                            End With
                                        End If

                                    Catch ex As Exception

                                    End Try
                                Else
                                    Try
                                        If GJ <> 0.0 Then
                                            With xrow.Cells(13)
                                                .SetCellValue(GJ)
                                                .CellStyle = style_0_00
                                            End With
                                        End If

                                    Catch ex As Exception

                                    End Try
                                End If

                            ElseIf Feature = 26 Or Feature = 27 Or Feature = 28 Or Feature = 29 Or Feature = 30 _
                                Or Feature = 31 Or Feature = 32 Then
                                ' Every exception inside these Try blocks is discarded, so a
                                ' failed write leaves only that one cell empty and the row carries
                                ' on.
                                Try
                                    If GJ <> 0.0 Then
                                        With xrow.Cells(13)
                                            .SetCellValue(GJ)
                                            .CellStyle = style_0_00
                                        End With
                                    End If

                                Catch ex As Exception

                                End Try
                            End If

                            Dim GJ1 As Double
                            ' The far-end elevation uses the same arithmetic as GJ, with the far
                            ' end's height and depth. The checks read ENDH and E_Deep directly
                            ' because a failed read leaves HH2 or Edeep at 0, which would
                            ' otherwise give a non-zero result from one real value. For example, a
                            ' missing ENDH with an E_Deep of 1.50 would give -1.50. The column
                            ' follows the same type rules, with 18 and 19 in place of 13 and 14.
                            GJ1 = Round(HH2, 2) - Round(Edeep, 2)
                            If Not IsNumeric(dataTemp.Rows(J)("ENDH")) Or Not IsNumeric(dataTemp.Rows(J)("E_Deep")) Then GJ1 = 0

                            '|高程
                            If Feature = 1 Or Feature = 2 Or Feature = 3 Then
                                Try
                                    If GJ1 <> 0.0 Then
                                        With xrow.Cells(18)
                                            .SetCellValue(GJ1)
                                            .CellStyle = style_0_00
                                        End With
                                    End If

                                Catch ex As Exception

                                End Try

                            ElseIf Feature = 4 Or Feature = 5 Or Feature = 6 Or Feature = 7 Then
                                Try
                                    If GJ1 <> 0.0 Then
                                        With xrow.Cells(19)
                                            .SetCellValue(GJ1)
                                            .CellStyle = style_0_00
                                        End With
                                    End If

                                Catch ex As Exception

                                End Try

                            ElseIf Feature = 8 Or Feature = 9 Or Feature = 10 Or Feature = 11 Or Feature = 12 _
                                Or Feature = 13 Then
                                If embed = "方沟" Or embed = "管沟" Or embed = "矩形管沟" Or embed = "圆形管沟" _
                                  Or embed = "拱形管沟" Or embed = "小管沟" Then
                                    '沟底
                                    Try
                                        If GJ1 <> 0.0 Then
                                            With xrow.Cells(19)
                                                .SetCellValue(GJ1)
                                                .CellStyle = style_0_00
                                            End With
                                        End If

                                    Catch ex As Exception

                                    End Try
                                Else
                                    Try
                                        If GJ1 <> 0.0 Then
                                            With xrow.Cells(18)
                                                .SetCellValue(GJ1)
                                                .CellStyle = style_0_00
                                            End With
                                        End If

                                    Catch ex As Exception

                                    End Try
                                End If

                            ElseIf Feature = 14 Or Feature = 15 Or Feature = 16 Then
                                Try
                                    If GJ1 <> 0.0 Then
                                        With xrow.Cells(18)
                                            .SetCellValue(GJ1)
                                            .CellStyle = style_0_00
                                        End With
                                    End If

                                Catch ex As Exception

                                End Try
                            ElseIf Feature = 17 Or Feature = 18 Or Feature = 19 Or Feature = 20 Or Feature = 21 _
                                Or Feature = 22 Or Feature = 23 Or Feature = 24 Or Feature = 25 Then
                                If embed = "方沟" Or embed = "管沟" Or embed = "矩形管沟" Or embed = "圆形管沟" _
                                  Or embed = "拱形管沟" Or embed = "小管沟" Then
                                    '沟底
                                    Try
                                        If GJ1 <> 0.0 Then
                                            With xrow.Cells(19)
                                                .SetCellValue(GJ1)
                                                .CellStyle = style_0_00
                                            End With
                                        End If

                                    Catch ex As Exception

                                    End Try
                                Else
                                    Try
                                        If GJ1 <> 0.0 Then
                                            With xrow.Cells(18)
                                                .SetCellValue(GJ1)
                                                .CellStyle = style_0_00
                                            End With
                                        End If

                                    Catch ex As Exception

                                    End Try
                                End If

                            ElseIf Feature = 26 Or Feature = 27 Or Feature = 28 Or Feature = 29 Or Feature = 30 _
                                Or Feature = 31 Or Feature = 32 Then
                                Try
                                    If GJ1 <> 0.0 Then
                                        With xrow.Cells(18)
                                            .SetCellValue(GJ1)
                                            .CellStyle = style_0_00
                                        End With
                                    End If

                                Catch ex As Exception

                                End Try
                            End If

                            '孔数
                            If Feature = 8 Or Feature = 9 Or Feature = 10 Or Feature = 11 Or Feature = 12 _
                                 Or Feature = 13 Or Feature = 17 Or Feature = 18 Or Feature = 19 Or Feature = 20 _
                                 Or Feature = 21 Or Feature = 22 Or Feature = 23 Or Feature = 24 Or Feature = 25 Then
                                ' The cable count is written only for types 8 to 13 and 17 to 25.
                                ' A null or non-numeric CabNum makes Convert.ToInt32 throw and
                                ' leaves the cell blank, and so does a count of zero.
                                Try
                                    Dim cableCount As Integer
                                    cableCount = Convert.ToInt32(dataTemp.Rows(J)("CabNum"))
                                    If cableCount <> 0 Then
                                        xrow.Cells(22).SetCellValue(cableCount)
                                    End If

                                Catch ex As Exception

                                End Try
                            End If

                            If Feature = 8 Or Feature = 9 Or Feature = 10 Or Feature = 11 Or Feature = 12 _
                                 Or Feature = 13 Or Feature = 17 Or Feature = 18 Or Feature = 19 Or Feature = 20 _
                                 Or Feature = 21 Or Feature = 22 Or Feature = 23 Or Feature = 24 Or Feature = 25 Then
                                Try
                                    Dim total_num As String      '|已用/未用孔数
                                    Dim used_num As String
                                    Dim totalHoles As Integer
                                    ' The cell holds text such as "6/2" for a TotalHole of 6 and a
                                    ' UsedHole of 2. It is written only when the TotalHole text
                                    ' parses as a non-zero integer; UsedHole is copied as text and
                                    ' may be empty.
                                    total_num = dataTemp.Rows(J)("TotalHole").ToString
                                    used_num = dataTemp.Rows(J)("UsedHole").ToString
                                    totalHoles = Convert.ToInt32(total_num)
                                    If totalHoles <> 0 Then
                                        xrow.Cells(23).SetCellValue(total_num & "/" & used_num)
                                    End If

                                Catch ex As Exception

                                End Try
                            End If

                            '电压
                            If Feature = 8 Or Feature = 9 Or Feature = 10 Or Feature = 11 Or Feature = 12 _
                                  Or Feature = 13 Then
                                Dim Voltage_1 As String
                                Dim Voltage1 As String
                                ' For types 8 to 13, the last two characters of Voltage are
                                ' dropped, so "12345" becomes "123". A value of three characters
                                ' or fewer is not written, and neither is one that leaves "0".
                                Voltage_1 = dataTemp.Rows(J)("Voltage").ToString
                                If Voltage_1.Length > 3 Then
                                    Voltage1 = Voltage_1.Substring(0, Voltage_1.Length - 2)
                                    If Voltage1 <> "0" Then
                                        xrow.Cells(24).SetCellValue(Voltage1)
                                    End If
                                End If
                            Else
                                Dim Voltage_1 As String
                                ' All other types, including 33 and 34, show the HXL field as
                                ' text, which is empty when the field is null.
                                Voltage_1 = dataTemp.Rows(J)("HXL").ToString
                                xrow.Cells(24).SetCellValue(Voltage_1)
                            End If



                            Dim date_1 As DateTime
                            Dim short_date As String
                            Try
                                ' Mdate is written as text in the current culture's short date
                                ' form, not as a date value. A null or unparsable value leaves the
                                ' cell blank.
                                date_1 = Convert.ToDateTime(dataTemp.Rows(J)("Mdate"))
                                short_date = date_1.ToShortDateString
                                xrow.Cells(25).SetCellValue(short_date)
                            Catch ex As Exception

                            End Try
                            Dim BZ_1 As String
                            ' Note is written on every row, as empty text when it is null.
                            BZ_1 = dataTemp.Rows(J)("Note").ToString
                            xrow.Cells(26).SetCellValue(BZ_1)
                            '//////////////////////////////////////////////////////////////////////
                            '增加一个备注加长的处理-----2014.10.29
                            If BZ_1.Length > 5 Then
                                xrow.Cells(26).CellStyle.ShrinkToFit = True
                            End If
                            '////////////////////////////////////////////////////////////////////////

                            '''''''编号
                            H = H + 1
                            ' H moves on to the next sheet row, and dgnum records that the point
                            ' now has a row, so later rows skip its identifying cells.
                            dgnum = dgnum + 1

                        Next

                        '--------------跟端点
                        strSQL = "select * from Line where zdh = ? and Flowdir='+' order by S_Point,qdh,ID"
                        ' Lines ending at this point are listed next, ordered by S_Point, qdh and
                        ' ID. The block below mirrors the start-line loop with the ends swapped.
                        ' The far end is now the line's start, so STARTX, STARTY, STARTH, S_Point
                        ' and qdh take the place of ENDX, ENDY, ENDH, E_Point and zdh.
                        daTemp = New OleDb.OleDbDataAdapter(strSQL, cn)
                        daTemp.SelectCommand.Parameters.AddWithValue("@zdh", dh)
                        dataTemp = New DataTable
                        daTemp.Fill(dataTemp)
                        ' daTemp and dataTemp were replaced just above, so this loop sees only end
                        ' lines. H and dgnum carry on from the start-line loop.
                        For J = 0 To dataTemp.Rows.Count - 1
                            Dim xrow1 As IRow
                            xrow1 = tempsheet.CreateRow(H)
                            xrow1.HeightInPoints = 14.5

                            For K = 0 To 26
                                xrow1.CreateCell(K).CellStyle = style0
                            Next
                            '测区测段
                            '从始至终
                            If dgnum = 0 Then
                                '编号
                                xrow1.Cells(2).SetCellValue(dh_temp)
                                xrow1.Cells(3).SetCellValue(t_expno)
                                '测区
                                xrow1.Cells(0).SetCellValue(gxmc)
                                '从始至终
                                Dim s_F As String
                                s_F = tempdatatable.Rows(I)("Address").ToString
                                xrow1.Cells(1).SetCellValue(s_F)

                            End If
                            '地物特征
                            tempstr = tempdatatable.Rows(I)("Feature").ToString
                            xrow1.Cells(8).SetCellValue(tempstr)
                            tempstr = tempdatatable.Rows(I)("Subsid").ToString
                            xrow1.Cells(9).SetCellValue(tempstr)

                            Dim x1 As Double
                            Try
                                x1 = tempdatatable.Rows(I)("X")
                                If x1 <> 0.0 Then
                                    With xrow1.Cells(10)
                                        .SetCellValue(x1)
                                        .CellStyle = style_0_00
                                    End With
                                End If

                            Catch ex As Exception

                            End Try
                            Dim y1 As Double
                            Try
                                y1 = tempdatatable.Rows(I)("Y")
                                If y1 <> 0.0 Then
                                    With xrow1.Cells(11)
                                        .SetCellValue(y1)
                                        .CellStyle = style_0_00
                                    End With
                                End If

                            Catch ex As Exception

                            End Try
                            Dim HH1 As Double = 0.0
                            Try
                                HH1 = tempdatatable.Rows(I)("High")
                                If HH1 <> 0.0 Then
                                    With xrow1.Cells(12)
                                        .SetCellValue(HH1)
                                        .CellStyle = style_0_00
                                    End With
                                End If

                            Catch ex As Exception

                            End Try
                            Dim x_end As Double
                            Try
                                ' The line's start coordinates fill the far-end columns here, with
                                ' the same rule that zero means blank.
                                x_end = dataTemp.Rows(J)("STARTX")
                                If x_end <> 0.0 Then
                                    With xrow1.Cells(15)
                                        .SetCellValue(x_end)
                                        .CellStyle = style_0_00
                                    End With
                                End If

                            Catch ex As Exception

                            End Try
                            Dim y_end As Double
                            Try
                                y_end = dataTemp.Rows(J)("STARTY")
                                If y_end <> 0.0 Then
                                    With xrow1.Cells(16)
                                        .SetCellValue(y_end)
                                        .CellStyle = style_0_00
                                    End With
                                End If

                            Catch ex As Exception

                            End Try
                            Dim HH2 As Double = 0.0
                            Try
                                HH2 = dataTemp.Rows(J)("STARTH")
                                If HH2 <> 0.0 Then
                                    With xrow1.Cells(17)
                                        .SetCellValue(HH2)
                                        .CellStyle = style_0_00
                                    End With
                                End If

                            Catch ex As Exception

                            End Try

                            '起点号
                            Dim temp As String
                            ' S_Point is shortened the same way, with qdh as the fallback for
                            ' codes shorter than eight characters.
                            temp = dataTemp.Rows(J)("S_Point").ToString
                            Dim start_p As String = ""
                            If temp.Length < 8 Then
                                start_p = dataTemp.Rows(J)("qdh").ToString

                            Else
                                start_p = temp.Substring(0, 2) & temp.Substring(temp.Length - 6)
                            End If
                            xrow1.Cells(4).SetCellValue(start_p)
                            '-----------隐蔽类型中的“排管属性”
                            Dim embed As String = dataTemp.Rows(J)("EmBed").ToString
                            xrow1.Cells(5).SetCellValue(embed)
                            '-----------材质
                            Dim GX_mater As String = dataTemp.Rows(J)("Material").ToString
                            xrow1.Cells(6).SetCellValue(GX_mater)
                            '-----------规格
                            Dim gg As String = dataTemp.Rows(J)("PSize").ToString
                            xrow1.Cells(7).SetCellValue(gg)
                            '起点埋深


                            Dim sdeep As Double = 0.0
                            Try
                                ' Here this point is the line's end, so E_Deep gives the depth at
                                ' this point.
                                sdeep = dataTemp.Rows(J)("E_Deep")
                                With xrow1.Cells(21)
                                    .SetCellValue(sdeep)
                                    .CellStyle = style_0_00
                                End With
                            Catch ex As Exception

                            End Try

                            '|终点埋深
                            Dim Edeep As Double = 0.0
                            Try
                                ' The line's start depth S_Deep is the far-end depth here. Like
                                ' Edeep in the first loop, it only feeds GJ1 and is not written.
                                Edeep = dataTemp.Rows(J)("S_Deep")
                            Catch ex As Exception

                            End Try
                            '|计算管长
                            Dim gx_len As Double
                            ' The PipeLength rule from the start-line loop holds here as well.
                            gx_len = dataTemp.Rows(J)("PipeLength")

                            xrow1.Cells(20).SetCellValue(Format(Round(gx_len, 2), "0.00"))


                            Dim GJ As Double
                            GJ = Round(HH1, 2) - Round(sdeep, 2)
                            ' GJ here checks E_Deep, the field sdeep was read from in this loop,
                            ' and not S_Deep.
                            If Not IsNumeric(tempdatatable.Rows(I)("High")) Or Not IsNumeric(dataTemp.Rows(J)("E_Deep")) Then GJ = 0

                            '|高程
                            If Feature = 1 Or Feature = 2 Or Feature = 3 Then
                                Try
                                    If GJ <> 0.0 Then
                                        With xrow1.Cells(13)
                                            .SetCellValue(GJ)
                                            .CellStyle = style_0_00
                                        End With
                                    End If

                                Catch ex As Exception

                                End Try

                            ElseIf Feature = 4 Or Feature = 5 Or Feature = 6 Or Feature = 7 Then
                                Try
                                    If GJ <> 0.0 Then
                                        With xrow1.Cells(14)
                                            .SetCellValue(GJ)
                                            .CellStyle = style_0_00
                                        End With
                                    End If

                                Catch ex As Exception

                                End Try

                            ElseIf Feature = 8 Or Feature = 9 Or Feature = 10 Or Feature = 11 Or Feature = 12 _
                                Or Feature = 13 Then
                                If embed = "方沟" Or embed = "管沟" Or embed = "矩形管沟" Or embed = "圆形管沟" _
                                    Or embed = "拱形管沟" Or embed = "小管沟" Then
                                    '沟底
                                    Try
                                        If GJ <> 0.0 Then
                                            With xrow1.Cells(14)
                                                .SetCellValue(GJ)
                                                .CellStyle = style_0_00
                                            End With
                                        End If

                                    Catch ex As Exception

                                    End Try
                                Else
                                    Try
                                        If GJ <> 0.0 Then
                                            With xrow1.Cells(13)
                                                .SetCellValue(GJ)
                                                .CellStyle = style_0_00
                                            End With
                                        End If

                                    Catch ex As Exception

                                    End Try
                                End If

                            ElseIf Feature = 14 Or Feature = 15 Or Feature = 16 Then
                                Try
                                    If GJ <> 0.0 Then
                                        With xrow1.Cells(13)
                                            .SetCellValue(GJ)
                                            .CellStyle = style_0_00
                                        End With
                                    End If

                                Catch ex As Exception

                                End Try
                            ElseIf Feature = 17 Or Feature = 18 Or Feature = 19 Or Feature = 20 Or Feature = 21 _
                                Or Feature = 22 Or Feature = 23 Or Feature = 24 Or Feature = 25 Then
                                If embed = "方沟" Or embed = "管沟" Or embed = "矩形管沟" Or embed = "圆形管沟" _
                                   Or embed = "拱形管沟" Or embed = "小管沟" Then
                                    '沟底
                                    Try
                                        If GJ <> 0.0 Then
                                            With xrow1.Cells(14)
                                                .SetCellValue(GJ)
                                                .CellStyle = style_0_00

                                            End With
                                        End If

                                    Catch ex As Exception

                                    End Try
                                Else
                                    Try
                                        If GJ <> 0.0 Then
                                            With xrow1.Cells(13)
                                                .SetCellValue(GJ)
                                                .CellStyle = style_0_00
                                            End With
                                        End If

                                    Catch ex As Exception

                                    End Try
                                End If

                            ElseIf Feature = 26 Or Feature = 27 Or Feature = 28 Or Feature = 29 Or Feature = 30 _
                                Or Feature = 31 Or Feature = 32 Then
                                Try
                                    If GJ <> 0.0 Then
                                        With xrow1.Cells(13)
                                            .SetCellValue(GJ)
                                            .CellStyle = style_0_00
                                        End With
                                    End If

                                Catch ex As Exception

                                End Try
                            End If
                            '///////////////////////////////////////////////////////////////
                            Dim GJ1 As Double
                            GJ1 = Round(HH2, 2) - Round(Edeep, 2)
                            ' GJ1 checks STARTH and S_Deep, the fields HH2 and Edeep were read
                            ' from in this loop.
                            If Not IsNumeric(dataTemp.Rows(J)("STARTH")) Or Not IsNumeric(dataTemp.Rows(J)("S_Deep")) Then GJ1 = 0

                            '|高程
                            If Feature = 1 Or Feature = 2 Or Feature = 3 Then
                                Try
                                    If GJ1 <> 0.0 Then
                                        With xrow1.Cells(18)
                                            .SetCellValue(GJ1)
                                            .CellStyle = style_0_00
                                        End With
                                    End If

                                Catch ex As Exception

                                End Try

                            ElseIf Feature = 4 Or Feature = 5 Or Feature = 6 Or Feature = 7 Then
                                Try
                                    If GJ1 <> 0.0 Then
                                        With xrow1.Cells(19)
                                            .SetCellValue(GJ1)
                                            .CellStyle = style_0_00
                                        End With
                                    End If

                                Catch ex As Exception

                                End Try

                            ElseIf Feature = 8 Or Feature = 9 Or Feature = 10 Or Feature = 11 Or Feature = 12 _
                                Or Feature = 13 Then
                                If embed = "方沟" Or embed = "管沟" Or embed = "矩形管沟" Or embed = "圆形管沟" _
                                  Or embed = "拱形管沟" Or embed = "小管沟" Then
                                    '沟底
                                    Try
                                        If GJ1 <> 0.0 Then
                                            With xrow1.Cells(19)
                                                .SetCellValue(GJ1)
                                                .CellStyle = style_0_00
                                            End With
                                        End If

                                    Catch ex As Exception

                                    End Try
                                Else
                                    Try
                                        If GJ1 <> 0.0 Then
                                            With xrow1.Cells(18)
                                                .SetCellValue(GJ1)
                                                .CellStyle = style_0_00
                                            End With
                                        End If

                                    Catch ex As Exception

                                    End Try
                                End If

                            ElseIf Feature = 14 Or Feature = 15 Or Feature = 16 Then
                                Try
                                    If GJ1 <> 0.0 Then
                                        With xrow1.Cells(18)
                                            .SetCellValue(GJ1)
                                            .CellStyle = style_0_00
                                        End With
                                    End If

                                Catch ex As Exception

                                End Try
                            ElseIf Feature = 17 Or Feature = 18 Or Feature = 19 Or Feature = 20 Or Feature = 21 _
                                Or Feature = 22 Or Feature = 23 Or Feature = 24 Or Feature = 25 Then
                                If embed = "方沟" Or embed = "管沟" Or embed = "矩形管沟" Or embed = "圆形管沟" _
                                  Or embed = "拱形管沟" Or embed = "小管沟" Then
                                    '沟底
                                    Try
                                        If GJ1 <> 0.0 Then
                                            With xrow1.Cells(19)
                                                .SetCellValue(GJ1)
                                                .CellStyle = style_0_00
                                            End With
                                        End If

                                    Catch ex As Exception

                                    End Try
                                Else
                                    Try
                                        If GJ1 <> 0.0 Then
                                            With xrow1.Cells(18)
                                                .SetCellValue(GJ1)
                                                .CellStyle = style_0_00
                                            End With
                                        End If

                                    Catch ex As Exception

                                    End Try
                                End If

                            ElseIf Feature = 26 Or Feature = 27 Or Feature = 28 Or Feature = 29 Or Feature = 30 _
                                Or Feature = 31 Or Feature = 32 Then
                                Try
                                    If GJ1 <> 0.0 Then
                                        With xrow1.Cells(18)
                                            .SetCellValue(GJ1)
                                            .CellStyle = style_0_00
                                        End With
                                    End If

                                Catch ex As Exception

                                End Try
                            End If

                            '孔数
                            If Feature = 8 Or Feature = 9 Or Feature = 10 Or Feature = 11 Or Feature = 12 _
                                 Or Feature = 13 Or Feature = 17 Or Feature = 18 Or Feature = 19 Or Feature = 20 _
                                 Or Feature = 21 Or Feature = 22 Or Feature = 23 Or Feature = 24 Or Feature = 25 Then
                                Try
                                    Dim cableCount As Integer
                                    cableCount = Convert.ToInt32(dataTemp.Rows(J)("CabNum"))
                                    If cableCount <> 0 Then
                                        xrow1.Cells(22).SetCellValue(cableCount)
                                    End If

                                Catch ex As Exception

                                End Try
                            End If

                            If Feature = 8 Or Feature = 9 Or Feature = 10 Or Feature = 11 Or Feature = 12 _
                                 Or Feature = 13 Or Feature = 17 Or Feature = 18 Or Feature = 19 Or Feature = 20 _
                                 Or Feature = 21 Or Feature = 22 Or Feature = 23 Or Feature = 24 Or Feature = 25 Then
                                Try
                                    Dim total_num As String      '|已用/未用孔数
                                    Dim used_num As String
                                    Dim totalHoles As Integer
                                    total_num = dataTemp.Rows(J)("TotalHole").ToString
                                    used_num = dataTemp.Rows(J)("UsedHole").ToString
                                    totalHoles = Convert.ToInt32(total_num)
                                    If totalHoles <> 0 Then
                                        xrow1.Cells(23).SetCellValue(total_num & "/" & used_num)
                                    End If

                                Catch ex As Exception

                                End Try
                            End If

                            '电压
                            If Feature = 8 Or Feature = 9 Or Feature = 10 Or Feature = 11 Or Feature = 12 _
                                  Or Feature = 13 Then

                                Dim Voltage_1 As String
                                Dim Voltage1 As String
                                Voltage_1 = dataTemp.Rows(J)("Voltage").ToString
                                If Voltage_1.Length > 3 Then
                                    Voltage1 = Voltage_1.Substring(0, Voltage_1.Length - 2)
                                    If Voltage1 <> "0" Then
                                        xrow1.Cells(24).SetCellValue(Voltage1)
                                    End If
                                End If
                            Else
                                Dim Voltage_1 As String
                                Voltage_1 = dataTemp.Rows(J)("HXL").ToString
                                xrow1.Cells(24).SetCellValue(Voltage_1)
                            End If

                            Dim date_1 As DateTime
                            Dim short_date As String
                            Try
                                date_1 = Convert.ToDateTime(dataTemp.Rows(J)("Mdate"))
                                short_date = date_1.ToShortDateString
                                xrow1.Cells(25).SetCellValue(short_date)
                            Catch ex As Exception

                            End Try
                            Dim BZ_1 As String
                            BZ_1 = dataTemp.Rows(J)("Note").ToString
                            xrow1.Cells(26).SetCellValue(BZ_1)

                            '//////////////////////////////////////////////////////////////////////
                            '增加一个备注加长的处理-----2014.10.29
                            If BZ_1.Length > 5 Then

                                xrow1.Cells(26).CellStyle.ShrinkToFit = True
                            End If
                            '////////////////////////////////////////////////////////////////////////

                            '''''''编号
                            H = H + 1
                            dgnum = dgnum + 1


                        Next


                        ' MeterProgress runs once per point after both of its line loops, whether
                        ' or not the point produced any rows.
                        pm.MeterProgress()

                    Next
                    '''''''''''加空白页'''''''
                    Dim rr As Integer
                    ' Each printed page holds 25 data rows below the header, so the sheet is
                    ' padded with bordered blank rows to a whole number of pages. Example: 30 data
                    ' rows leave H at 33, giving rr = 5 and k1 = 20; 20 blank rows then bring H to
                    ' 53, which is two full pages. With no data rows rr is 0 and nothing is added.
                    rr = (H - 3) Mod 25
                    If rr > 0 Then
                        Dim k1 As Integer
                        k1 = 25 - rr

                        For I = 0 To k1 - 1
                            Dim blankRow As IRow
                            blankRow = tempsheet.CreateRow(H)
                            blankRow.HeightInPoints = 14.5
                            '创建单元格，并设置值
                            For K = 0 To 26
                                blankRow.CreateCell(K).CellStyle = style0
                            Next
                            H = H + 1
                        Next
                    End If
                    ' Add throws if the same sheet name arrives twice, and that would end the
                    ' export unsaved through the outer Catch.
                    sigmadic.Add(sheet1name, H)

                    '填写表头数据

                    tempsheet.GetRow(0).Cells(0).SetCellValue("测区：" & gxmc)
                    ' GetRow(0).Cells indexes the template row's existing cells by position.
                    ' Cells(11), Cells(12) and Cells(24) reach columns 11, 12 and 24 only when row
                    ' 0 of the template has a cell in every column up to 24. The cover, 责任表 and 目录
                    ' writes below rely on the same kind of template layout.
                    tempsheet.GetRow(0).Cells(11).SetCellValue(date2)
                    tempsheet.GetRow(0).Cells(12).SetCellValue("权属单位：" & qsdw)
                    tempsheet.GetRow(0).Cells(24).SetCellValue("调查日期：" & date1)

                    Dim ft As String
                    ft = " 制表：" & quname1 & "               校对：" & jiaodui & "               检查：" & jiancha & "               项目负责人：" & fuzeren
                    ' The names of the four responsible people go into the left part of the page
                    ' footer, so they print on every page of the sheet.
                    tempsheet.Footer.Left = ft
                End If
            Next
            '设置封面
            Dim maxmapcode As String = ""
            Dim minmapcode As String = ""
            ' The aggregate query returns one row even when Point is empty. Both values are then
            ' null and become empty text, so the map range label is followed by just a hyphen.
            strSQL = "select max(MapCode) as a, min(MapCode) as b from Point"
            tempda = New OleDb.OleDbDataAdapter(strSQL, cn)
            temptable = New DataTable
            tempda.Fill(temptable)
            If temptable.Rows.Count > 0 Then
                maxmapcode = temptable.Rows(0)("a").ToString
                minmapcode = temptable.Rows(0)("b").ToString
            End If
            Dim tfh As String
            tfh = "图幅号：" & minmapcode & "-" & maxmapcode
            '获取工作表
            Dim tempsheet1 As ISheet
            ' The 封面 sheet gets gxmz, the map sheet range, and the year and month as given, each
            ' in column 0 of a fixed row.
            tempsheet1 = mywork.GetSheet("封面")
            '地下管线工程名称
            tempsheet1.GetRow(0).Cells(0).SetCellValue(gxmz)
            '图幅号
            tempsheet1.GetRow(4).Cells(0).SetCellValue(tfh)
            '年
            tempsheet1.GetRow(6).Cells(0).SetCellValue(year)

            '月
            tempsheet1.GetRow(8).Cells(0).SetCellValue(Month)

            '设置责任表
            Dim tempsheet2 As ISheet
            ' 责任表 repeats gxmz, the year and the month, and lists the responsible people after
            ' their fixed labels.
            tempsheet2 = mywork.GetSheet("责任表")
            tempsheet2.GetRow(0).Cells(0).SetCellValue(gxmz)
            '项目负责人
            tempsheet2.GetRow(9).Cells(0).SetCellValue("工程负责人：" & fuzeren)
            '校对员 
            tempsheet2.GetRow(11).Cells(0).SetCellValue("校　　  对：" & jiaodui)
            '检查员
            tempsheet2.GetRow(13).Cells(0).SetCellValue("检　　  查：" & jiancha)
            '年
            tempsheet2.GetRow(16).Cells(0).SetCellValue(year)

            '月
            tempsheet2.GetRow(18).Cells(0).SetCellValue(Month)
            '图幅号
            Dim sheet3 As ISheet
            ' The same map range text goes to row 3 of the 目录 sheet, whose rows from index 5
            ' onward list the kept type sheets.
            sheet3 = mywork.GetSheet("目录")
            sheet3.GetRow(3).Cells(2).SetCellValue(tfh)
            '计算各表的起点页
            Dim NM As Integer
            NM = 0
            ' NM holds the last page number of the previous sheet, so the page ranges run on from
            ' one sheet to the next in sigmadic order.
            For X = 0 To sigmadic.Count - 1
                '总行数
                Dim hs As Integer = sigmadic.ElementAt(X).Value
                '去掉表头
                Dim total_hs As Integer
                ' hs counts the three header rows too, so they are taken off to leave data rows.
                ' After padding, this value is always a multiple of 25.
                total_hs = hs - 3
                '表头以下多少个表头
                Dim bgts As Integer
                ' bgts is the sheet's page count minus one. Example: NM = 0 and hs = 78 give
                ' total_hs = 75, which is 3 pages, so bgts = 2, sj = 1 and endje = 3, and the next
                ' sheet starts on page 4. A sheet whose points had no lines still takes one page.
                bgts = Math.Max((total_hs \ 25) - 1, 0)
                Dim sj As Integer
                sj = NM + 1
                Dim endje As Integer
                endje = sj + bgts
                Dim CName_TaoS As String
                Dim sheetName As String
                Dim contentsText As String
                sheetName = sigmadic.ElementAt(X).Key
                CName_TaoS = GetCNName(sheetName)


                ' Shorter names get more dots after the bracket so the entries line up. A name of
                ' two characters from GetCNName gets seven dots, three characters get five, four
                ' get three, and any other length gets none.
                If CName_TaoS.Length = 2 Then
                    contentsText = sheetName & "（" & CName_TaoS & "）......."
                ElseIf CName_TaoS.Length = 3 Then
                    contentsText = sheetName & "（" & CName_TaoS & "）....."
                ElseIf CName_TaoS.Length = 4 Then
                    contentsText = sheetName & "（" & CName_TaoS & "）..."
                Else
                    contentsText = sheetName & "（" & CName_TaoS & "）"
                End If


                ' Contents rows start at index 5, one row per kept sheet, so the template must
                ' already have rows there. GetRow returns Nothing for a row that does not exist,
                ' and the export then ends unsaved through the outer Catch.
                sheet3.GetRow(X + 5).Cells(1).SetCellValue(contentsText)
                sheet3.GetRow(X + 5).Cells(2).SetCellValue(".........................................................................")
                sheet3.GetRow(X + 5).Cells(3).SetCellValue("第" & sj.ToString & "-" & endje.ToString & "页")

                NM = endje

            Next
            Try
                ' The fourth sheet by position, counted after the removals, is made active, and
                ' the fifth loses its active flag if it has one. Errors here are ignored so that
                ' they cannot stop the save.
                mywork.SetActiveSheet(3)
                If mywork.GetSheetAt(4).IsActive Then
                    mywork.GetSheetAt(4).SetActive(False)
                End If

            Catch
            End Try
        Catch ex As Exception
            ' Only the flag is set here; the Finally block then skips writing and does all the
            ' cleanup in one place.
            exportFailed = True
            MsgBox(ex.Message)
        Finally
            ' Finally runs after success and after the outer Catch. The workbook is written and the
            ' finish message shown only when filling succeeded. If writing fails, the stream and
            ' both connections are still closed, the meter is stopped and the error is shown.
            Dim fsout2 As FileStream = Nothing
            Try
                If Not exportFailed Then
                    ' File.Create empties the template file, and the filled in-memory workbook is
                    ' written in its place; from here on the template's original contents exist
                    ' only inside that workbook.
                    fsout2 = File.Create(myFile)
                    mywork.Write(fsout2)
                    fsout2.Close()
                End If
                cn.Close()
                cn1.Close()
                pm.Stop()
                If Not exportFailed Then MsgBox("导出总成果表完毕")
            Catch ex As Exception
                If fsout2 IsNot Nothing Then fsout2.Close()
                cn.Close()
                cn1.Close()
                pm.Stop()
                MsgBox(ex.Message)
            End Try
        End Try


    End Sub
End Class
