' Exports the surveyed pipeline points and their connected line segments from an Access database
' into a copy of an Excel template, with one sheet per pipeline type, and writes each point's
' coordinates to a CSV file next to the workbook. The single command copies the template to the
' chosen path, loads that copy with NPOI and opens an OleDb connection. It then walks the distinct
' type codes of the Point table, reads each code's points in PXDH, DH order, and for each point
' queries the Line table for the '+' segments that start or end there. Each segment becomes one
' sheet row, and the column layout depends on the type branch. A dictionary carries the next free
' row per sheet, so codes that share a sheet do not overwrite each other. Finally the workbook is
' written back over the copied file and the CSV writer is flushed.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Partial Public Class PipelineCommands
    Implements IExtensionApplication


    ''' <summary>
    ''' The whole export runs inside this one handler and blocks until it finishes. It reports its
    ''' end states through modal message boxes, and the AutoCAD progress meter started below is the
    ''' only feedback while the loops run.
    ''' </summary>
    <CommandMethod("dcysjl")> _
    Public Sub dcysjl()

        ' The database path held in Module1 is the only input besides the save dialog. An empty
        ' path stops the command before any file is created. The connection failure further down
        ' is different: it happens after the template copy and the CSV file already exist.
        If Module1.SurveyDbPath = "" Then
            MsgBox("没有连接数据库!")
            Exit Sub
        End If

        Dim strsql As String
        Dim dataadapter As System.Data.OleDb.OleDbDataAdapter
        Dim datatable As System.Data.DataTable
        Dim sjkway As String
        Dim bb As String


        Dim file As New System.Windows.Forms.SaveFileDialog()
        Dim FileName As String
        ' Resolves the folder that holds this plug-in assembly, so the template is looked up
        ' beside the DLL and not in the process's current working directory.
        Dim path As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)


        ' The filter offers only the legacy .xls type, which matches the HSSFWorkbook class used
        ' below. That class reads and writes only the binary .xls format, so both the template and
        ' the output must be in that format.
        file.Filter = "*.xls|*.xls"
        file.FileName = ""
        file.Title = "新建一个XLS"
        file.ShowDialog()
        bb = file.FileName
        ' The dialog's return value is not checked. Cancelling leaves FileName empty, and this
        ' test is what ends the command in that case, before any file is touched.
        If bb = "" Then Exit Sub
        FileName = bb
        Dim xlsmb As String
        xlsmb = path & "\gxsystem\ysjlmb.xls"
        ' The template is copied to the chosen path first and later reopened from there, so the
        ' output's sheets, header row and formatting all come from ysjlmb.xls. FileCopy sits
        ' outside every Try in this method, so an exception here, such as a missing template, is
        ' not caught by this code.
        FileCopy(xlsmb, bb)
        ' Builds the CSV path by dropping the last four characters, which presumes a
        ' four-character extension such as ".xls". For example, D:\work\out.xls sends the
        ' coordinates to D:\work\out.csv.
        Dim csvname As String = bb.Substring(0, bb.Length - 4) & ".csv"
        '创建坐标文件
        Dim sr As New System.IO.StreamWriter(csvname, False)


        ' sjkway keeps the database path so that both provider connection strings below can be
        ' built from it.
        sjkway = Module1.SurveyDbPath
        ' The copied template is read into memory and its stream is closed at once. This releases
        ' the file, so the same path can be recreated with File.Create when the finished workbook
        ' is saved at the end.
        Dim fs As System.IO.FileStream = System.IO.File.OpenRead(FileName)


        Dim myworkbook As NPOI.SS.UserModel.IWorkbook = New NPOI.HSSF.UserModel.HSSFWorkbook(fs)
        fs.Close()

        ' One shared style with the built-in "0.00" format is applied to every depth cell. Depths
        ' therefore show two decimals while keeping their full numeric value, and all those cells
        ' reuse one style object instead of each getting its own.
        Dim myselectedcell As NPOI.SS.UserModel.ICellStyle = myworkbook.CreateCellStyle()
        myselectedcell.DataFormat = (NPOI.HSSF.UserModel.HSSFDataFormat.GetBuiltinFormat("0.00"))


        Dim sjkc As New System.Data.OleDb.OleDbConnection()


        ' The ACE 12.0 provider is tried first, and Jet 4.0 only if opening with ACE throws. Jet
        ' opens only the older .mdb format, so an .accdb database depends on the ACE attempt
        ' succeeding.
        sjkc.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sjkway
        '数据库文件  
        Try
            sjkc.Open()      '打开数据库
        Catch ex As System.Exception
            sjkc.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sjkway
            '数据库文件  
            Try
                sjkc.Open()      '打开数据库
            Catch ex1 As System.Exception
                ' When both providers fail, the CSV writer is closed and the command ends without
                ' a message. The copied .xls and an empty .csv are left on disk.
                sr.Close()
                Exit Sub

            End Try


        End Try

        ' This first query only supplies the total number of points for the progress meter. Its
        ' table is replaced right after by the type-code query.
        strsql = "select * from Point"
        datatable = New System.Data.DataTable
        dataadapter = New System.Data.OleDb.OleDbDataAdapter(strsql, sjkc)
        dataadapter.Fill(datatable)


        ' The meter's limit is the total point count. The loops below advance it once per point
        ' read by a type query. Every point's IIf(ZType…) value belongs to exactly one distinct
        ' code, so those advances add up to the same total.
        Dim progress As New Autodesk.AutoCAD.Runtime.ProgressMeter
        progress.Start("导出原始记录")
        progress.SetLimit(datatable.Rows.Count)




        Try

            ' Returns each pipeline type code once and maps Null to an empty string. Null-typed
            ' points therefore form one group, which the per-type query further down can match
            ' again by applying the same expression.
            strsql = "select distinct IIf(ZType Is Null, '', ZType) as PType from Point"
            datatable = New System.Data.DataTable
            dataadapter = New System.Data.OleDb.OleDbDataAdapter(strsql, sjkc)
            dataadapter.Fill(datatable)
            Dim i As Integer
            ' Maps a sheet name to the next free row on that sheet. This matters because several
            ' codes can reach one sheet: every code not listed in the Select Case, including the
            ' empty one, is written to the same unknown-pipeline sheet.
            Dim sheetrows As New System.Collections.Generic.Dictionary(Of String, Integer)

            ' The outer loop visits the codes in whatever order the database returns them, since
            ' the distinct query has no ORDER BY. When several codes share a sheet, their blocks
            ' appear there in that same order.
            For i = 0 To datatable.Rows.Count - 1

                ' A Null ZType is read as "" here and falls to the unknown-type sheet. The query
                ' below reads Null the same way, so those points are exported with the empty code.
                Dim linetype As String = datatable.Rows(i).Item("PType").ToString
                Dim sheetname As String

                ' Only the seven listed codes get a sheet of their own, and every other value goes
                ' to 不明管线. Each sheet is looked up by name in the template, so the template must
                ' contain every name used here, spelled exactly this way.
                Select Case linetype
                    Case "GS"
                        sheetname = "给水"

                    Case "PS"
                        sheetname = "排水"

                    Case "RQ"
                        sheetname = "燃气"

                    Case "DL"
                        sheetname = "电力"

                    Case "TX"
                        sheetname = "电信"

                    Case "GY"
                        sheetname = "工业"

                    Case "ZH"
                        sheetname = "综合管沟"

                    Case Else
                        sheetname = "不明管线"

                End Select

                ' Repeats the IIf expression from the distinct query so that the comparison with
                ' linetype matches the grouped value, including the empty code. Sorting by PXDH
                ' and then DH sets the order in which the points, and so their rows, appear on the
                ' sheet.
                strsql = "select * from Point where IIf(ZType Is Null, '', ZType) = ? order by PXDH,DH"
                Dim datatable1 As New System.Data.DataTable
                Dim dataadapter1 As New System.Data.OleDb.OleDbDataAdapter(strsql, sjkc)
                ' OleDb binds ? placeholders by position, so the parameter name is never matched
                ' against anything; only the order of the AddWithValue calls counts. The same
                ' applies to the "@dh" parameters in the Line queries, which fill qdh or zdh
                ' depending on the query text.
                dataadapter1.SelectCommand.Parameters.AddWithValue("@ZType", linetype)
                dataadapter1.Fill(datatable1)

                Dim row As NPOI.SS.UserModel.IRow
                ' Row 0 is left to the template header, so each type starts at row 1. rw keeps
                ' counting across all points of this type, so each point's rows sit directly below
                ' the previous point's. A sheet already filled by an earlier code continues below
                ' that code's rows.
                Dim rw As Integer = 1
                If sheetrows.ContainsKey(sheetname) Then rw = sheetrows(sheetname)
                Dim dh As String  '点号
                Dim describe As String  '类型
                Dim row1 As Integer '循环参数
                Dim count As Integer  '计数
                ' Each pass handles one point. It writes zero or more sheet rows, depending on the
                ' branch and the point's connected segments, then appends one coordinate line to
                ' the CSV and advances the progress meter.
                For row1 = 0 To datatable1.Rows.Count - 1


                    ' dh is read as text and serves both as the parameter of the Line queries and
                    ' as the fourth CSV field. describe, the point's Type, fills column 0 of every
                    ' row written for the point, in all four branches.
                    dh = datatable1.Rows(row1).Item("dh").ToString
                    describe = datatable1.Rows(row1).Item("Type").ToString

                    ' count is reset for each point and counts the rows written for it. The DL/TX,
                    ' GS and remaining-types branches test count = 0 so that the point number and
                    ' point-only attributes appear on the point's first row only. The PS branch
                    ' decides that by its own structure instead.
                    count = 0

                    ' Drainage points (code PS) have their own column layout and their own rule
                    ' for repeating point data. Every outgoing row repeats the point attributes,
                    ' and a point with no outgoing segment still gets a row of its own.
                    If linetype = "PS" Then
                        '先找到排水井的流向"+"(起点为自己的)
                        strsql = "select * from Line where qdh = ? and Flowdir= '+'"
                        ' Outgoing segments are those whose start number qdh equals this point and
                        ' whose Flowdir is '+'. The incoming query further down uses the same
                        ' Flowdir filter, so segments stored with any other Flowdir value appear
                        ' in neither query.
                        Dim dataadapter2 As New System.Data.OleDb.OleDbDataAdapter(strsql, sjkc)
                        dataadapter2.SelectCommand.Parameters.AddWithValue("@dh", dh)
                        Dim datatable2 As New System.Data.DataTable
                        dataadapter2.Fill(datatable2)
                        Dim rr As Integer
                        ' With no outgoing segment, the point still gets one row that carries only
                        ' its own attributes, so a drainage point that only receives flow is still
                        ' listed with its number. Its incoming segments are then added below this
                        ' row by the second query.
                        If datatable2.Rows.Count = 0 Then
                            ' This point-only row leaves the segment columns 2, 4, 5, 7, 10, 13
                            ' and 19 empty. Column 3 takes DataSource from the Point table here,
                            ' while in segment rows the same column takes DataSource from the Line
                            ' row.
                            row = myworkbook.GetSheet(sheetname).CreateRow(rw)
                            '填写类型
                            row.CreateCell(0).SetCellValue(describe)

                            '填写点号
                            row.CreateCell(1).SetCellValue(dh)

                            Dim worker, status, qdh, embed As String
                            Dim ds, md, PDs As String
                            '调查单位
                            worker = datatable1.Rows(row1).Item("DataSource").ToString
                            row.CreateCell(3).SetCellValue(worker)

                            '特征点
                            status = datatable1.Rows(row1).Item("Feature").ToString
                            row.CreateCell(8).SetCellValue(status)

                            '附属物
                            qdh = datatable1.Rows(row1).Item("Subsid").ToString
                            row.CreateCell(9).SetCellValue(qdh)

                            '偏心
                            embed = datatable1.Rows(row1).Item("Offset").ToString
                            row.CreateCell(11).SetCellValue(embed)

                            '施测日期
                            Try
                                ' Convert.ToDateTime throws on DBNull or on text it cannot parse,
                                ' and the empty Catch then leaves column 12 blank.
                                ' ToShortDateString formats with the current culture, so the cell
                                ' holds text, not an Excel date value.
                                ds = Convert.ToDateTime(datatable1.Rows(row1).Item("MDate")).ToShortDateString
                                row.CreateCell(12).SetCellValue(ds)
                            Catch

                            End Try

                            '规格
                            md = datatable1.Rows(row1).Item("Spec").ToString
                            row.CreateCell(14).SetCellValue(md)

                            '井盖型号
                            md = datatable1.Rows(row1).Item("Model").ToString
                            row.CreateCell(15).SetCellValue(md)

                            '接口形式
                            PDs = datatable1.Rows(row1).Item("Interface").ToString
                            row.CreateCell(16).SetCellValue(PDs)

                            ' A WellDeep of 0 is treated as not measured and leaves column 17
                            ' empty, and so does Null, because CDbl(DBNull) throws into the empty
                            ' Catch. For example, 1.5 is written as the number 1.5 and shown as
                            ' 1.50 through the shared style.
                            Try
                                Dim dd As Double
                                dd = CDbl(datatable1.Rows(row1).Item("WellDeep"))
                                If dd <> 0 Then
                                    Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(17)
                                    cell.SetCellValue(dd)
                                    cell.CellStyle = myselectedcell

                                End If
                            Catch

                            End Try

                            md = datatable1.Rows(row1).Item("WellShape").ToString
                            row.CreateCell(20).SetCellValue(md)


                            '材质
                            md = datatable1.Rows(row1).Item("WellMaterial").ToString
                            row.CreateCell(21).SetCellValue(md)

                            '井材规格

                            md = datatable1.Rows(row1).Item("WellSize").ToString
                            row.CreateCell(22).SetCellValue(md)


                            ' WaterDeep follows the same rule as WellDeep: a Null, non-numeric or
                            ' zero value leaves column 23 empty.
                            Try
                                Dim dd As Double
                                dd = CDbl(datatable1.Rows(row1).Item("WaterDeep"))
                                If dd <> 0 Then
                                    Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(23)
                                    cell.SetCellValue(dd)
                                    cell.CellStyle = myselectedcell


                                End If
                            Catch

                            End Try


                            ' MudDeep goes to column 24 under the same rule, so on the sheet a
                            ' measured depth of exactly 0 looks the same as a missing one.
                            Try
                                Dim dd As Double
                                dd = CDbl(datatable1.Rows(row1).Item("MudDeep"))
                                If dd <> 0 Then
                                    Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(24)
                                    cell.SetCellValue(dd)
                                    cell.CellStyle = myselectedcell


                                End If
                            Catch

                            End Try

                            '位置
                            md = datatable1.Rows(row1).Item("Address").ToString
                            row.CreateCell(25).SetCellValue(md)


                            '权属单位
                            md = datatable1.Rows(row1).Item("Belong").ToString
                            row.CreateCell(27).SetCellValue(md)

                            '验收日期
                            Try
                                ds = Convert.ToDateTime(datatable1.Rows(row1).Item("SDate")).ToShortDateString
                                row.CreateCell(28).SetCellValue(ds)
                            Catch

                            End Try

                            '状态
                            md = datatable1.Rows(row1).Item("status").ToString
                            row.CreateCell(29).SetCellValue(md)
                            md = datatable1.Rows(row1).Item("PointPosition").ToString
                            row.CreateCell(30).SetCellValue(md)

                            ' rw moves on after each written row so that the next row goes
                            ' directly below this one. count is raised too, although the rows
                            ' written in this branch do not depend on it.
                            rw = rw + 1
                            count = count + 1

                        Else

                            ' Writes one row per outgoing segment. Unlike the other branches, each
                            ' of these rows repeats the point number and the point attributes, so
                            ' a drainage point with two outgoing segments fills two complete rows.
                            For rr = 0 To datatable2.Rows.Count - 1
                                Dim worker, status, qdh, material, pipenum, embed As String
                                Dim ds, md, PDs As String

                                row = myworkbook.GetSheet(sheetname).CreateRow(rw)

                                '填写类型
                                row.CreateCell(0).SetCellValue(describe)


                                '填写点号
                                row.CreateCell(1).SetCellValue(dh)

                                '特征点
                                status = datatable1.Rows(row1).Item("Feature").ToString
                                row.CreateCell(8).SetCellValue(status)

                                '附属物
                                qdh = datatable1.Rows(row1).Item("Subsid").ToString
                                row.CreateCell(9).SetCellValue(qdh)

                                '偏心
                                embed = datatable1.Rows(row1).Item("Offset").ToString
                                ' Column 11 receives the point's Offset through the embed
                                ' variable. embed is reused further down for the segment's EmBed
                                ' in column 7, and each value is written before the variable is
                                ' overwritten.
                                row.CreateCell(11).SetCellValue(embed)


                                '规格
                                md = datatable1.Rows(row1).Item("Spec").ToString
                                row.CreateCell(14).SetCellValue(md)

                                '井盖型号
                                md = datatable1.Rows(row1).Item("Model").ToString
                                row.CreateCell(15).SetCellValue(md)

                                '接口形式
                                PDs = datatable1.Rows(row1).Item("Interface").ToString
                                row.CreateCell(16).SetCellValue(PDs)

                                Try
                                    Dim dd As Double
                                    dd = CDbl(datatable1.Rows(row1).Item("WellDeep"))
                                    If dd <> 0 Then
                                        Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(17)
                                        cell.SetCellValue(dd)
                                        cell.CellStyle = myselectedcell

                                    End If
                                Catch

                                End Try

                                md = datatable1.Rows(row1).Item("WellShape").ToString
                                row.CreateCell(20).SetCellValue(md)


                                '材质
                                md = datatable1.Rows(row1).Item("WellMaterial").ToString
                                row.CreateCell(21).SetCellValue(md)

                                '井材规格

                                md = datatable1.Rows(row1).Item("WellSize").ToString
                                row.CreateCell(22).SetCellValue(md)

                                Try
                                    Dim dd As Double
                                    dd = CDbl(datatable1.Rows(row1).Item("WaterDeep"))
                                    If dd <> 0 Then
                                        Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(23)
                                        cell.SetCellValue(dd)
                                        cell.CellStyle = myselectedcell


                                    End If
                                Catch

                                End Try


                                Try
                                    Dim dd As Double
                                    dd = CDbl(datatable1.Rows(row1).Item("MudDeep"))
                                    If dd <> 0 Then
                                        Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(24)
                                        cell.SetCellValue(dd)
                                        cell.CellStyle = myselectedcell


                                    End If
                                Catch

                                End Try


                                '下行井点号
                                Dim zdh As String  '下行井点
                                ' For an outgoing segment, the other end, zdh, goes into column 2,
                                ' so the row reads as flow from this point to zdh.
                                zdh = datatable2.Rows(rr).Item("zdh").ToString
                                row.CreateCell(2).SetCellValue(zdh)


                                '调查单位
                                worker = datatable2.Rows(rr).Item("DataSource").ToString
                                row.CreateCell(3).SetCellValue(worker)

                                '管材
                                material = datatable2.Rows(rr).Item("Material").ToString
                                row.CreateCell(4).SetCellValue(material)

                                '规格
                                pipenum = datatable2.Rows(rr).Item("PSize").ToString
                                row.CreateCell(5).SetCellValue(pipenum)

                                '埋设方式
                                embed = datatable2.Rows(rr).Item("EmBed").ToString
                                row.CreateCell(7).SetCellValue(embed)

                                ' S_Deep is the segment's depth at its start, which is this point,
                                ' because the query matched qdh. Unlike the well depths, 0 is
                                ' written as 0.00; only a Null or non-numeric value leaves column
                                ' 10 empty.
                                Try
                                    Dim shendu As Double
                                    shendu = CDbl(datatable2.Rows(rr).Item("S_Deep"))
                                    '起点井深度
                                    Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(10)
                                    cell.SetCellValue(shendu)
                                    cell.CellStyle = myselectedcell

                                Catch

                                End Try

                                '施测日期
                                Try
                                    ds = Convert.ToDateTime(datatable2.Rows(rr).Item("MDate")).ToShortDateString
                                    row.CreateCell(12).SetCellValue(ds)

                                Catch

                                End Try

                                '备注
                                md = datatable2.Rows(rr).Item("Note").ToString
                                row.CreateCell(13).SetCellValue(md)


                                '物探编号
                                PDs = datatable2.Rows(rr).Item("PDS").ToString
                                row.CreateCell(19).SetCellValue(PDs)


                                '位置
                                md = datatable1.Rows(row1).Item("Address").ToString
                                ' Address and PointPosition still come from the Point row, while
                                ' Belong, status and both dates come from the segment. The
                                ' location columns therefore describe the point, and the ownership
                                ' and status columns describe the pipe.
                                row.CreateCell(25).SetCellValue(md)


                                '权属单位
                                md = datatable2.Rows(rr).Item("Belong").ToString
                                row.CreateCell(27).SetCellValue(md)

                                '验收日期
                                Try
                                    ds = Convert.ToDateTime(datatable2.Rows(rr).Item("SDate")).ToShortDateString
                                    row.CreateCell(28).SetCellValue(ds)
                                Catch

                                End Try

                                '状态
                                md = datatable2.Rows(rr).Item("status").ToString
                                row.CreateCell(29).SetCellValue(md)

                                '点位说明
                                md = datatable1.Rows(row1).Item("PointPosition").ToString
                                row.CreateCell(30).SetCellValue(md)

                                rw = rw + 1
                                count = count + 1
                            Next

                        End If

                        ' Incoming segments are those that end at this point (zdh = dh). For every
                        ' drainage point these rows are appended after the outgoing rows or after
                        ' the point-only row, so all of a point's rows stay contiguous on the
                        ' sheet.
                        strsql = "select * from Line where zdh = ? and Flowdir='+'"
                        dataadapter2 = New System.Data.OleDb.OleDbDataAdapter(strsql, sjkc)
                        dataadapter2.SelectCommand.Parameters.AddWithValue("@dh", dh)
                        datatable2 = New System.Data.DataTable
                        dataadapter2.Fill(datatable2)

                        For rr = 0 To datatable2.Rows.Count - 1

                            ' Incoming rows leave column 1 and the well attributes empty and
                            ' repeat only Address and PointPosition from the point. The point
                            ' number stays readable because a row carrying it, either an outgoing
                            ' row or the point-only row, is always written above these.
                            row = myworkbook.GetSheet(sheetname).CreateRow(rw)

                            '填写类型
                            row.CreateCell(0).SetCellValue(describe)

                            '上行井点号
                            Dim zdh As String  '上行井点
                            ' Column 2 now holds qdh, the upstream end of the segment. The same
                            ' column therefore means the downstream point in outgoing rows and the
                            ' upstream point in incoming rows.
                            zdh = datatable2.Rows(rr).Item("qdh").ToString
                            row.CreateCell(2).SetCellValue(zdh)


                            Dim worker, material, pipenum, embed As String
                            Dim ds, md, PDs As String

                            '调查单位
                            worker = datatable2.Rows(rr).Item("DataSource").ToString
                            row.CreateCell(3).SetCellValue(worker)

                            '管材
                            material = datatable2.Rows(rr).Item("Material").ToString
                            row.CreateCell(4).SetCellValue(material)

                            '规格
                            pipenum = datatable2.Rows(rr).Item("PSize").ToString
                            row.CreateCell(5).SetCellValue(pipenum)

                            '埋设方式
                            embed = datatable2.Rows(rr).Item("EmBed").ToString
                            row.CreateCell(7).SetCellValue(embed)

                            Try
                                Dim shendu As Double
                                ' E_Deep is the depth at the segment's end, which for an incoming
                                ' segment is this point. Column 10 thus always holds a depth taken
                                ' at the current point, in both kinds of row.
                                shendu = CDbl(datatable2.Rows(rr).Item("E_Deep"))
                                '终点井深度
                                Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(10)
                                cell.SetCellValue(shendu)
                                cell.CellStyle = myselectedcell

                            Catch

                            End Try


                            '施测日期
                            Try
                                ds = Convert.ToDateTime(datatable2.Rows(rr).Item("MDate")).ToShortDateString
                                row.CreateCell(12).SetCellValue(ds)
                            Catch
                            End Try

                            '备注
                            md = datatable2.Rows(rr).Item("Note").ToString
                            row.CreateCell(13).SetCellValue(md)


                            '物探编号
                            PDs = datatable2.Rows(rr).Item("PDS").ToString
                            row.CreateCell(19).SetCellValue(PDs)

                            '位置
                            md = datatable1.Rows(row1).Item("Address").ToString
                            row.CreateCell(25).SetCellValue(md)


                            '权属单位
                            md = datatable2.Rows(rr).Item("Belong").ToString
                            row.CreateCell(27).SetCellValue(md)

                            '验收日期
                            Try
                                ds = Convert.ToDateTime(datatable2.Rows(rr).Item("SDate")).ToShortDateString
                                row.CreateCell(28).SetCellValue(ds)
                            Catch
                            End Try

                            '状态
                            md = datatable2.Rows(rr).Item("status").ToString
                            row.CreateCell(29).SetCellValue(md)


                            '点位说明
                            md = datatable1.Rows(row1).Item("PointPosition").ToString
                            row.CreateCell(30).SetCellValue(md)


                            rw = rw + 1
                            count = count + 1



                        Next

                    ElseIf linetype = "DL" OrElse linetype = "TX" Then
                        ' Power and telecom points (DL, TX) share one wider layout that adds hole
                        ' counts, cable count, voltage, block size, and pole and lamp data. A
                        ' point with no segment in either direction gets no sheet row at all in
                        ' this branch, only its CSV line.
                        Dim i1 As Integer
                        '先找到起点为当前点的管线
                        strsql = "select * from Line where qdh = ? and Flowdir='+'"
                        Dim dataadapter2 As New System.Data.OleDb.OleDbDataAdapter(strsql, sjkc)
                        dataadapter2.SelectCommand.Parameters.AddWithValue("@dh", dh)
                        Dim datatable2 As New System.Data.DataTable
                        dataadapter2.Fill(datatable2)


                        For i1 = 0 To datatable2.Rows.Count - 1
                            Dim worker, material, pipenum, embed, hxl, StatusID As String
                            Dim ds, md, PDs As String

                            row = myworkbook.GetSheet(sheetname).CreateRow(rw)

                            '填写类型
                            row.CreateCell(0).SetCellValue(describe)

                            ' The point number and point attributes go on the point's first row
                            ' only. If the point has outgoing segments, that is the first outgoing
                            ' row. Otherwise the incoming loop below still finds count at 0 and
                            ' writes them on the first incoming row.
                            If count = 0 Then

                                '填写点号
                                row.CreateCell(1).SetCellValue(dh)
                                '特征点
                                ds = datatable1.Rows(row1).Item("Feature").ToString
                                row.CreateCell(10).SetCellValue(ds)

                                '附属物
                                md = datatable1.Rows(row1).Item("Subsid").ToString
                                row.CreateCell(11).SetCellValue(md)

                                '偏心
                                PDs = datatable1.Rows(row1).Item("Offset").ToString
                                row.CreateCell(13).SetCellValue(PDs)


                                '电线杆编号（灯号/杆号）
                                StatusID = datatable1.Rows(row1).Item("Spec").ToString
                                row.CreateCell(17).SetCellValue(StatusID)

                                '路灯周期（电线杆型号）
                                material = datatable1.Rows(row1).Item("Model").ToString
                                row.CreateCell(18).SetCellValue(material)


                                '灯的数量
                                Try
                                    Dim num As Integer
                                    ' Convert.ToInt32 rounds a floating-point value to the nearest
                                    ' integer, with ties going to the even one, so 2.5 lamps is
                                    ' written as 2 and 3.5 as 4. A Null value throws and leaves
                                    ' column 20 empty.
                                    num = Convert.ToInt32(datatable1.Rows(row1).Item("LampNum"))
                                    row.CreateCell(20).SetCellValue(num)

                                Catch

                                End Try

                                '电线杆高度
                                Try
                                    Dim num As Integer
                                    ' PoleHigh is stored as a whole number under the same
                                    ' rounding: a height of 8.6 becomes 9, and 8.5 becomes 8.
                                    num = Convert.ToInt32(datatable1.Rows(row1).Item("PoleHigh"))
                                    row.CreateCell(21).SetCellValue(num)
                                Catch

                                End Try


                                Try
                                    Dim dd As Double
                                    dd = CDbl(datatable1.Rows(row1).Item("WellDeep"))
                                    ' In the DL/TX layout the well depth moves to column 22, still
                                    ' skipped when it is 0 or Null.
                                    If dd <> 0 Then
                                        Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(22)
                                        cell.SetCellValue(dd)
                                        cell.CellStyle = myselectedcell

                                    End If
                                Catch

                                End Try

                                md = datatable1.Rows(row1).Item("WellShape").ToString
                                row.CreateCell(25).SetCellValue(md)

                                '材质
                                md = datatable1.Rows(row1).Item("WellMaterial").ToString
                                row.CreateCell(26).SetCellValue(md)

                                '井材规格

                                md = datatable1.Rows(row1).Item("WellSize").ToString
                                row.CreateCell(27).SetCellValue(md)

                            End If
                            '连接点号
                            Dim qdh As String  '连接点
                            qdh = datatable2.Rows(i1).Item("zdh").ToString
                            row.CreateCell(2).SetCellValue(qdh)

                            '调查单位
                            worker = datatable2.Rows(i1).Item("DataSource").ToString
                            row.CreateCell(3).SetCellValue(worker)

                            '材料
                            material = datatable2.Rows(i1).Item("Material").ToString
                            row.CreateCell(4).SetCellValue(material)

                            '规格
                            pipenum = datatable2.Rows(i1).Item("PSize").ToString
                            row.CreateCell(5).SetCellValue(pipenum)

                            '管块规格
                            hxl = datatable2.Rows(i1).Item("HXL").ToString
                            row.CreateCell(7).SetCellValue(hxl)

                            md = datatable2.Rows(i1).Item("TotalHole").ToString
                            Dim usedhole As String
                            usedhole = datatable2.Rows(i1).Item("UsedHole").ToString

                            ' The total and used hole counts are joined as text: 6 total and 2
                            ' used gives "6/2". A Null side becomes an empty string, so a missing
                            ' used count gives "6/".
                            row.CreateCell(8).SetCellValue(md & "/" & usedhole)

                            '敷设方式
                            embed = datatable2.Rows(i1).Item("EmBed").ToString
                            row.CreateCell(9).SetCellValue(embed)

                            ' The block size is derived only when the laying method is 管块. HXL is
                            ' split on an upper-case X into its two counts, and each is multiplied
                            ' by PSize: HXL "3X2" with PSize "100" gives 300 and 200, written as
                            ' "300X200" in column 6. A lower-case x, a missing second part or a
                            ' non-integer PSize such as "100.5" throws and leaves column 6 empty.
                            If embed = "管块" Then
                                Try
                                    Dim parts() As String
                                    Dim across, down, psize, width, height As Integer
                                    Dim blocksize As String
                                    parts = hxl.Split("X".ToCharArray())
                                    across = Convert.ToInt32(parts(0))
                                    down = Convert.ToInt32(parts(1))
                                    psize = Convert.ToInt32(pipenum)
                                    width = across * psize
                                    height = down * psize
                                    blocksize = width.ToString & "X" & height.ToString
                                    row.CreateCell(6).SetCellValue(blocksize)
                                Catch

                                End Try
                            End If

                            '起点井深度
                            Try
                                Dim dd As Double
                                ' The start depth for DL and TX goes to column 12 and, unlike the
                                ' well depth, is written even when it is 0.
                                dd = CDbl(datatable2.Rows(i1).Item("S_Deep"))
                                Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(12)
                                cell.SetCellValue(dd)
                                cell.CellStyle = myselectedcell
                            Catch

                            End Try


                            '电压
                            PDs = datatable2.Rows(i1).Item("Voltage").ToString
                            row.CreateCell(14).SetCellValue(PDs)

                            '施测日期
                            Try
                                ds = Convert.ToDateTime(datatable2.Rows(i1).Item("MDate")).ToShortDateString
                                row.CreateCell(15).SetCellValue(ds)
                            Catch
                            End Try

                            '备注
                            md = datatable2.Rows(i1).Item("Note").ToString
                            row.CreateCell(16).SetCellValue(md)

                            Try
                                Dim num As Integer
                                ' CabNum is rounded to an integer the same way as LampNum, and a
                                ' Null value leaves column 19 empty.
                                num = Convert.ToInt32(datatable2.Rows(i1).Item("CabNum"))
                                row.CreateCell(19).SetCellValue(num)

                            Catch
                            End Try

                            '物探编号
                            PDs = datatable2.Rows(i1).Item("PDS").ToString
                            row.CreateCell(24).SetCellValue(PDs)
                            '位置

                            md = datatable1.Rows(row1).Item("Address").ToString
                            row.CreateCell(28).SetCellValue(md)

                            '权属单位
                            md = datatable2.Rows(i1).Item("Belong").ToString
                            row.CreateCell(30).SetCellValue(md)


                            '验收日期
                            Try
                                ds = Convert.ToDateTime(datatable2.Rows(i1).Item("SDate")).ToShortDateString
                                row.CreateCell(31).SetCellValue(ds)
                            Catch
                            End Try

                            '状态
                            md = datatable2.Rows(i1).Item("status").ToString
                            row.CreateCell(32).SetCellValue(md)

                            '点位说明
                            md = datatable1.Rows(row1).Item("PointPosition").ToString
                            row.CreateCell(33).SetCellValue(md)

                            rw = rw + 1
                            count = count + 1

                        Next

                        ' Incoming DL and TX segments follow the outgoing ones with the same
                        ' layout. Only the connected point in column 2, which comes from qdh, and
                        ' the depth, which comes from E_Deep, differ.
                        strsql = "select * from Line where zdh = ? and Flowdir='+'"
                        dataadapter2 = New System.Data.OleDb.OleDbDataAdapter(strsql, sjkc)
                        dataadapter2.SelectCommand.Parameters.AddWithValue("@dh", dh)
                        datatable2 = New System.Data.DataTable
                        dataadapter2.Fill(datatable2)

                        For i1 = 0 To datatable2.Rows.Count - 1
                            Dim worker, material, pipenum, embed, hxl, StatusID As String
                            Dim ds, md, PDs As String


                            row = myworkbook.GetSheet(sheetname).CreateRow(rw)

                            '填写类型
                            row.CreateCell(0).SetCellValue(describe)

                            ' count is still 0 here only when the point had no outgoing segment,
                            ' so across both loops the point data is written exactly once for any
                            ' point that has at least one segment.
                            If count = 0 Then

                                '填写点号
                                row.CreateCell(1).SetCellValue(dh)
                                '特征点
                                ds = datatable1.Rows(row1).Item("Feature").ToString
                                row.CreateCell(10).SetCellValue(ds)

                                '附属物
                                md = datatable1.Rows(row1).Item("Subsid").ToString
                                row.CreateCell(11).SetCellValue(md)

                                '偏心
                                PDs = datatable1.Rows(row1).Item("Offset").ToString
                                row.CreateCell(13).SetCellValue(PDs)


                                '电线杆编号（灯号/杆号）
                                StatusID = datatable1.Rows(row1).Item("Spec").ToString
                                row.CreateCell(17).SetCellValue(StatusID)

                                '路灯周期（电线杆型号）
                                material = datatable1.Rows(row1).Item("Model").ToString
                                row.CreateCell(18).SetCellValue(material)


                                '灯的数量
                                Try
                                    Dim num As Integer
                                    num = Convert.ToInt32(datatable1.Rows(row1).Item("LampNum"))
                                    row.CreateCell(20).SetCellValue(num)

                                Catch

                                End Try

                                '电线杆高度
                                Try
                                    Dim num As Integer
                                    num = Convert.ToInt32(datatable1.Rows(row1).Item("PoleHigh"))
                                    row.CreateCell(21).SetCellValue(num)
                                Catch

                                End Try


                                Try
                                    Dim dd As Double
                                    dd = CDbl(datatable1.Rows(row1).Item("WellDeep"))
                                    If dd <> 0 Then
                                        Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(22)
                                        cell.SetCellValue(dd)
                                        cell.CellStyle = myselectedcell

                                    End If
                                Catch

                                End Try

                                md = datatable1.Rows(row1).Item("WellShape").ToString
                                row.CreateCell(25).SetCellValue(md)

                                '材质
                                md = datatable1.Rows(row1).Item("WellMaterial").ToString
                                row.CreateCell(26).SetCellValue(md)

                                '井材规格

                                md = datatable1.Rows(row1).Item("WellSize").ToString
                                row.CreateCell(27).SetCellValue(md)

                            End If
                            '连接点号
                            Dim qdh As String  '连接点
                            ' For incoming segments, column 2 holds the start point qdh, the
                            ' neighbour at the segment's other end.
                            qdh = datatable2.Rows(i1).Item("qdh").ToString
                            row.CreateCell(2).SetCellValue(qdh)

                            '调查单位
                            worker = datatable2.Rows(i1).Item("DataSource").ToString
                            row.CreateCell(3).SetCellValue(worker)

                            '材料
                            material = datatable2.Rows(i1).Item("Material").ToString
                            row.CreateCell(4).SetCellValue(material)

                            '规格
                            pipenum = datatable2.Rows(i1).Item("PSize").ToString
                            row.CreateCell(5).SetCellValue(pipenum)

                            '管块规格
                            hxl = datatable2.Rows(i1).Item("HXL").ToString
                            row.CreateCell(7).SetCellValue(hxl)

                            md = datatable2.Rows(i1).Item("TotalHole").ToString
                            Dim usedhole As String
                            usedhole = datatable2.Rows(i1).Item("UsedHole").ToString

                            row.CreateCell(8).SetCellValue(md & "/" & usedhole)

                            '敷设方式
                            embed = datatable2.Rows(i1).Item("EmBed").ToString
                            row.CreateCell(9).SetCellValue(embed)

                            If embed = "管块" Then
                                Try
                                    Dim parts() As String
                                    Dim across, down, psize, width, height As Integer
                                    Dim blocksize As String
                                    parts = hxl.Split("X".ToCharArray())
                                    across = Convert.ToInt32(parts(0))
                                    down = Convert.ToInt32(parts(1))
                                    psize = Convert.ToInt32(pipenum)
                                    width = across * psize
                                    height = down * psize
                                    blocksize = width.ToString & "X" & height.ToString
                                    row.CreateCell(6).SetCellValue(blocksize)
                                Catch

                                End Try
                            End If

                            '终点井深度
                            Try
                                Dim dd As Double
                                ' E_Deep is the depth where the incoming segment ends, that is, at
                                ' this point, and it is written even when it is 0.
                                dd = CDbl(datatable2.Rows(i1).Item("E_Deep"))
                                Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(12)
                                cell.SetCellValue(dd)
                                cell.CellStyle = myselectedcell
                            Catch

                            End Try


                            '电压
                            PDs = datatable2.Rows(i1).Item("Voltage").ToString
                            row.CreateCell(14).SetCellValue(PDs)

                            '施测日期
                            Try
                                ds = Convert.ToDateTime(datatable2.Rows(i1).Item("MDate")).ToShortDateString
                                row.CreateCell(15).SetCellValue(ds)
                            Catch
                            End Try

                            '备注
                            md = datatable2.Rows(i1).Item("Note").ToString
                            row.CreateCell(16).SetCellValue(md)

                            Try
                                Dim num As Integer
                                num = Convert.ToInt32(datatable2.Rows(i1).Item("CabNum"))
                                row.CreateCell(19).SetCellValue(num)

                            Catch

                            End Try

                            '物探编号
                            PDs = datatable2.Rows(i1).Item("PDS").ToString
                            row.CreateCell(24).SetCellValue(PDs)
                            '位置

                            md = datatable1.Rows(row1).Item("Address").ToString
                            row.CreateCell(28).SetCellValue(md)

                            '权属单位
                            md = datatable2.Rows(i1).Item("Belong").ToString
                            row.CreateCell(30).SetCellValue(md)

                            '验收日期
                            Try
                                ds = Convert.ToDateTime(datatable2.Rows(i1).Item("SDate")).ToShortDateString
                                row.CreateCell(31).SetCellValue(ds)
                            Catch
                            End Try

                            '状态
                            md = datatable2.Rows(i1).Item("status").ToString
                            row.CreateCell(32).SetCellValue(md)

                            '点位说明
                            md = datatable1.Rows(row1).Item("PointPosition").ToString
                            row.CreateCell(33).SetCellValue(md)

                            rw = rw + 1
                            count = count + 1

                        Next

                    ElseIf linetype = "GS" Then
                        ' Water supply points (GS) use a shorter layout without hole, voltage or
                        ' pressure columns. As in the DL/TX branch, a point without segments
                        ' writes no sheet row.
                        Dim i1 As Integer
                        '先找到起点为当前点的管线
                        strsql = "select * from Line where qdh = ? and Flowdir='+'"
                        Dim dataadapter2 As New System.Data.OleDb.OleDbDataAdapter(strsql, sjkc)
                        dataadapter2.SelectCommand.Parameters.AddWithValue("@dh", dh)
                        Dim datatable2 As New System.Data.DataTable
                        dataadapter2.Fill(datatable2)


                        For i1 = 0 To datatable2.Rows.Count - 1
                            Dim worker, material, pipenum, embed, StatusID As String
                            Dim ds, md, PDs As String

                            row = myworkbook.GetSheet(sheetname).CreateRow(rw)


                            row.CreateCell(0).SetCellValue(describe)


                            ' In the GS layout the point attributes start at column 7, because
                            ' column 6 holds the segment's laying method.
                            If count = 0 Then
                                row.CreateCell(1).SetCellValue(dh)
                                '特征点
                                ds = datatable1.Rows(row1).Item("Feature").ToString
                                row.CreateCell(7).SetCellValue(ds)
                                '附属物
                                md = datatable1.Rows(row1).Item("Subsid").ToString
                                row.CreateCell(8).SetCellValue(md)

                                '偏心

                                PDs = datatable1.Rows(row1).Item("Offset").ToString
                                row.CreateCell(10).SetCellValue(PDs)


                                '规格
                                StatusID = datatable1.Rows(row1).Item("Spec").ToString
                                row.CreateCell(13).SetCellValue(StatusID)

                                '井盖型号
                                material = datatable1.Rows(row1).Item("Model").ToString
                                row.CreateCell(14).SetCellValue(material)

                                '接口
                                PDs = datatable1.Rows(row1).Item("Interface").ToString
                                row.CreateCell(15).SetCellValue(PDs)

                                Try
                                    Dim dd As Double
                                    dd = CDbl(datatable1.Rows(row1).Item("WellDeep"))
                                    If dd <> 0 Then
                                        Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(16)
                                        cell.SetCellValue(dd)
                                        cell.CellStyle = myselectedcell

                                    End If
                                Catch

                                End Try

                                md = datatable1.Rows(row1).Item("WellShape").ToString
                                row.CreateCell(19).SetCellValue(md)

                                '材质
                                md = datatable1.Rows(row1).Item("WellMaterial").ToString
                                row.CreateCell(20).SetCellValue(md)

                                '井材规格

                                md = datatable1.Rows(row1).Item("WellSize").ToString
                                row.CreateCell(21).SetCellValue(md)

                            End If
                            '连接点号
                            Dim qdh As String  '连接点
                            ' The outgoing segment's end point zdh goes into column 2, as in the
                            ' other branches.
                            qdh = datatable2.Rows(i1).Item("zdh").ToString
                            row.CreateCell(2).SetCellValue(qdh)

                            '调查单位
                            worker = datatable2.Rows(i1).Item("DataSource").ToString
                            row.CreateCell(3).SetCellValue(worker)


                            '管材
                            material = datatable2.Rows(i1).Item("Material").ToString
                            row.CreateCell(4).SetCellValue(material)

                            '规格
                            pipenum = datatable2.Rows(i1).Item("PSize").ToString
                            row.CreateCell(5).SetCellValue(pipenum)

                            '埋设方式
                            embed = datatable2.Rows(i1).Item("EmBed").ToString
                            row.CreateCell(6).SetCellValue(embed)

                            Try
                                Dim shendu As Double
                                ' S_Deep, the depth at this point as the segment's start, goes
                                ' into column 9 and is written even when it is 0.
                                shendu = CDbl(datatable2.Rows(i1).Item("S_Deep"))
                                '起点井深度
                                Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(9)
                                cell.SetCellValue(shendu)
                                cell.CellStyle = myselectedcell

                            Catch

                            End Try


                            '施测日期
                            Try
                                ds = Convert.ToDateTime(datatable2.Rows(i1).Item("MDate")).ToShortDateString
                                row.CreateCell(11).SetCellValue(ds)
                            Catch
                            End Try


                            '备注
                            md = datatable2.Rows(i1).Item("Note").ToString
                            row.CreateCell(12).SetCellValue(md)

                            '物探编号
                            PDs = datatable2.Rows(i1).Item("PDS").ToString
                            row.CreateCell(18).SetCellValue(PDs)

                            '位置

                            md = datatable1.Rows(row1).Item("Address").ToString
                            row.CreateCell(22).SetCellValue(md)
                            ' Belong goes into column 24 and comes from the segment, while the
                            ' Address just before it in column 22 comes from the point.
                            md = datatable2.Rows(i1).Item("Belong").ToString
                            row.CreateCell(24).SetCellValue(md)

                            '验收日期
                            Try
                                ds = Convert.ToDateTime(datatable2.Rows(i1).Item("SDate")).ToShortDateString
                                row.CreateCell(25).SetCellValue(ds)
                            Catch
                            End Try

                            '状态
                            md = datatable2.Rows(i1).Item("status").ToString
                            row.CreateCell(26).SetCellValue(md)

                            md = datatable1.Rows(row1).Item("PointPosition").ToString
                            row.CreateCell(27).SetCellValue(md)


                            rw = rw + 1
                            count = count + 1
                        Next

                        ' Incoming GS segments are appended below the outgoing ones in the same
                        ' columns, with qdh and E_Deep in place of zdh and S_Deep.
                        strsql = "select * from Line where zdh = ? and Flowdir='+'"
                        dataadapter2 = New System.Data.OleDb.OleDbDataAdapter(strsql, sjkc)
                        dataadapter2.SelectCommand.Parameters.AddWithValue("@dh", dh)
                        datatable2 = New System.Data.DataTable
                        dataadapter2.Fill(datatable2)

                        For i1 = 0 To datatable2.Rows.Count - 1
                            Dim worker, material, pipenum, embed, StatusID As String
                            Dim ds, md, PDs As String


                            row = myworkbook.GetSheet(sheetname).CreateRow(rw)


                            row.CreateCell(0).SetCellValue(describe)


                            ' For a GS point whose only segments are incoming, this is where its
                            ' number and well data get written.
                            If count = 0 Then
                                row.CreateCell(1).SetCellValue(dh)
                                '特征点
                                ds = datatable1.Rows(row1).Item("Feature").ToString
                                row.CreateCell(7).SetCellValue(ds)
                                '附属物
                                md = datatable1.Rows(row1).Item("Subsid").ToString
                                row.CreateCell(8).SetCellValue(md)

                                '偏心

                                PDs = datatable1.Rows(row1).Item("Offset").ToString
                                row.CreateCell(10).SetCellValue(PDs)


                                '井盖规格
                                StatusID = datatable1.Rows(row1).Item("Spec").ToString
                                row.CreateCell(13).SetCellValue(StatusID)

                                '型号
                                material = datatable1.Rows(row1).Item("Model").ToString
                                row.CreateCell(14).SetCellValue(material)


                                '接口形式
                                PDs = datatable1.Rows(row1).Item("Interface").ToString
                                row.CreateCell(15).SetCellValue(PDs)


                                Try
                                    Dim dd As Double
                                    dd = CDbl(datatable1.Rows(row1).Item("WellDeep"))
                                    If dd <> 0 Then
                                        Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(16)
                                        cell.SetCellValue(dd)
                                        cell.CellStyle = myselectedcell

                                    End If
                                Catch

                                End Try

                                md = datatable1.Rows(row1).Item("WellShape").ToString
                                row.CreateCell(19).SetCellValue(md)

                                '材质
                                md = datatable1.Rows(row1).Item("WellMaterial").ToString
                                row.CreateCell(20).SetCellValue(md)

                                '井材规格

                                md = datatable1.Rows(row1).Item("WellSize").ToString
                                row.CreateCell(21).SetCellValue(md)

                            End If
                            '上行井点号
                            Dim zdh As String  '上行井点
                            ' Column 2 holds the upstream point qdh for incoming rows.
                            zdh = datatable2.Rows(i1).Item("qdh").ToString
                            row.CreateCell(2).SetCellValue(zdh)


                            '调查单位
                            worker = datatable2.Rows(i1).Item("DataSource").ToString
                            row.CreateCell(3).SetCellValue(worker)


                            '管材
                            material = datatable2.Rows(i1).Item("Material").ToString
                            row.CreateCell(4).SetCellValue(material)

                            '规格
                            pipenum = datatable2.Rows(i1).Item("PSize").ToString
                            row.CreateCell(5).SetCellValue(pipenum)

                            '埋设方式
                            embed = datatable2.Rows(i1).Item("EmBed").ToString
                            row.CreateCell(6).SetCellValue(embed)

                            Try
                                Dim shendu As Double
                                ' E_Deep is written to column 9, the same column used for S_Deep
                                ' in the outgoing rows, so that column always gives the depth at
                                ' the current point.
                                shendu = CDbl(datatable2.Rows(i1).Item("E_Deep"))
                                '终点井深度
                                Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(9)
                                cell.SetCellValue(shendu)
                                cell.CellStyle = myselectedcell

                            Catch

                            End Try
                            '施测日期
                            Try
                                ds = Convert.ToDateTime(datatable2.Rows(i1).Item("MDate")).ToShortDateString
                                row.CreateCell(11).SetCellValue(ds)
                            Catch
                            End Try

                            '备注
                            md = datatable2.Rows(i1).Item("Note").ToString
                            row.CreateCell(12).SetCellValue(md)

                            '物探编号
                            PDs = datatable2.Rows(i1).Item("PDS").ToString
                            row.CreateCell(18).SetCellValue(PDs)

                            '位置

                            md = datatable1.Rows(row1).Item("Address").ToString
                            row.CreateCell(22).SetCellValue(md)
                            md = datatable2.Rows(i1).Item("Belong").ToString
                            row.CreateCell(24).SetCellValue(md)

                            '验收日期
                            Try
                                ds = Convert.ToDateTime(datatable2.Rows(i1).Item("SDate")).ToShortDateString
                                row.CreateCell(25).SetCellValue(ds)
                            Catch
                            End Try

                            '状态
                            md = datatable2.Rows(i1).Item("status").ToString
                            row.CreateCell(26).SetCellValue(md)

                            md = datatable1.Rows(row1).Item("PointPosition").ToString
                            row.CreateCell(27).SetCellValue(md)

                            rw = rw + 1
                            count = count + 1
                        Next

                    Else
                        ' Every remaining code is handled here: RQ, GY, ZH and any code not listed
                        ' in the Select Case, all with a layout that adds a Pressure column. The
                        ' target sheet still depends on the code, so these same columns land on
                        ' the gas, industrial, combined-trench or unknown-pipeline sheet.
                        Dim i1 As Integer
                        '先找到起点为当前点的管线
                        strsql = "select * from Line where qdh = ? and Flowdir='+'"
                        Dim dataadapter2 As New System.Data.OleDb.OleDbDataAdapter(strsql, sjkc)
                        dataadapter2.SelectCommand.Parameters.AddWithValue("@dh", dh)
                        Dim datatable2 As New System.Data.DataTable
                        dataadapter2.Fill(datatable2)


                        For i1 = 0 To datatable2.Rows.Count - 1
                            Dim worker, material, pipenum, embed, StatusID As String
                            Dim ds, md, PDs As String

                            row = myworkbook.GetSheet(sheetname).CreateRow(rw)


                            row.CreateCell(0).SetCellValue(describe)


                            ' The point data here uses the same columns as GS up to Offset. From
                            ' Spec onward it sits one column further right, with Spec at 14.
                            If count = 0 Then
                                row.CreateCell(1).SetCellValue(dh)
                                '特征点
                                ds = datatable1.Rows(row1).Item("Feature").ToString
                                row.CreateCell(7).SetCellValue(ds)

                                '附属物
                                md = datatable1.Rows(row1).Item("Subsid").ToString
                                row.CreateCell(8).SetCellValue(md)

                                '偏心

                                PDs = datatable1.Rows(row1).Item("Offset").ToString
                                row.CreateCell(10).SetCellValue(PDs)


                                '规格
                                StatusID = datatable1.Rows(row1).Item("Spec").ToString
                                row.CreateCell(14).SetCellValue(StatusID)

                                material = datatable1.Rows(row1).Item("Model").ToString
                                row.CreateCell(15).SetCellValue(material)

                                '接口
                                PDs = datatable1.Rows(row1).Item("Interface").ToString
                                row.CreateCell(16).SetCellValue(PDs)

                                Try
                                    Dim dd As Double
                                    dd = CDbl(datatable1.Rows(row1).Item("WellDeep"))
                                    If dd <> 0 Then
                                        Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(17)
                                        cell.SetCellValue(dd)
                                        cell.CellStyle = myselectedcell

                                    End If
                                Catch

                                End Try


                                '井型状
                                md = datatable1.Rows(row1).Item("WellShape").ToString
                                row.CreateCell(20).SetCellValue(md)

                                '材质
                                md = datatable1.Rows(row1).Item("WellMaterial").ToString
                                row.CreateCell(21).SetCellValue(md)

                                '井材规格
                                md = datatable1.Rows(row1).Item("WellSize").ToString
                                row.CreateCell(22).SetCellValue(md)

                            End If
                            '连接点号
                            Dim qdh As String  '连接点
                            qdh = datatable2.Rows(i1).Item("zdh").ToString
                            row.CreateCell(2).SetCellValue(qdh)

                            '调查单位
                            worker = datatable2.Rows(i1).Item("DataSource").ToString
                            row.CreateCell(3).SetCellValue(worker)

                            '管材
                            material = datatable2.Rows(i1).Item("Material").ToString
                            row.CreateCell(4).SetCellValue(material)

                            '规格
                            pipenum = datatable2.Rows(i1).Item("PSize").ToString
                            row.CreateCell(5).SetCellValue(pipenum)

                            '埋设方式
                            embed = datatable2.Rows(i1).Item("EmBed").ToString
                            row.CreateCell(6).SetCellValue(embed)

                            Try
                                Dim shendu As Double
                                shendu = CDbl(datatable2.Rows(i1).Item("S_Deep"))
                                '起点井深度
                                Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(9)
                                cell.SetCellValue(shendu)
                                cell.CellStyle = myselectedcell

                            Catch

                            End Try

                            '施测日期
                            Try
                                ds = Convert.ToDateTime(datatable2.Rows(i1).Item("MDate")).ToShortDateString
                                row.CreateCell(11).SetCellValue(ds)
                            Catch

                            End Try


                            '备注
                            md = datatable2.Rows(i1).Item("Note").ToString
                            row.CreateCell(12).SetCellValue(md)

                            '压力


                            PDs = datatable2.Rows(i1).Item("Pressure").ToString
                            ' Pressure in column 13 appears only in this layout. It pushes PDS,
                            ' Address, Belong, the acceptance date, status and PointPosition one
                            ' column to the right of their GS positions.
                            row.CreateCell(13).SetCellValue(PDs)

                            '物探编号
                            PDs = datatable2.Rows(i1).Item("PDS").ToString
                            row.CreateCell(19).SetCellValue(PDs)

                            '位置

                            md = datatable1.Rows(row1).Item("Address").ToString
                            row.CreateCell(23).SetCellValue(md)

                            '权属单位
                            PDs = datatable2.Rows(i1).Item("Belong").ToString
                            row.CreateCell(25).SetCellValue(PDs)


                            '验收日期
                            Try
                                ds = Convert.ToDateTime(datatable2.Rows(i1).Item("SDate")).ToShortDateString
                                row.CreateCell(26).SetCellValue(ds)
                            Catch

                            End Try
                            '状态
                            md = datatable2.Rows(i1).Item("status").ToString
                            row.CreateCell(27).SetCellValue(md)

                            md = datatable1.Rows(row1).Item("PointPosition").ToString
                            row.CreateCell(28).SetCellValue(md)

                            rw = rw + 1
                            count = count + 1
                        Next

                        ' Incoming segments for the remaining types use the same layout, with qdh
                        ' in column 2 and E_Deep in column 9.
                        strsql = "select * from Line where zdh = ? and Flowdir='+'"
                        dataadapter2 = New System.Data.OleDb.OleDbDataAdapter(strsql, sjkc)
                        dataadapter2.SelectCommand.Parameters.AddWithValue("@dh", dh)
                        datatable2 = New System.Data.DataTable
                        dataadapter2.Fill(datatable2)

                        For i1 = 0 To datatable2.Rows.Count - 1
                            Dim worker, material, pipenum, embed, StatusID As String
                            Dim ds, md, PDs As String

                            row = myworkbook.GetSheet(sheetname).CreateRow(rw)

                            row.CreateCell(0).SetCellValue(describe)


                            ' Reached with count at 0 only when the point had no outgoing segment,
                            ' so the point's data is placed on its first incoming row.
                            If count = 0 Then
                                row.CreateCell(1).SetCellValue(dh)
                                '特征点
                                ds = datatable1.Rows(row1).Item("Feature").ToString
                                row.CreateCell(7).SetCellValue(ds)
                                '附属物
                                md = datatable1.Rows(row1).Item("Subsid").ToString
                                row.CreateCell(8).SetCellValue(md)

                                '偏心

                                PDs = datatable1.Rows(row1).Item("Offset").ToString
                                row.CreateCell(10).SetCellValue(PDs)


                                '井盖规格
                                StatusID = datatable1.Rows(row1).Item("Spec").ToString
                                row.CreateCell(14).SetCellValue(StatusID)

                                '井盖型号
                                material = datatable1.Rows(row1).Item("Model").ToString
                                row.CreateCell(15).SetCellValue(material)

                                '接口
                                PDs = datatable1.Rows(row1).Item("Interface").ToString
                                row.CreateCell(16).SetCellValue(PDs)

                                Try
                                    Dim dd As Double
                                    dd = CDbl(datatable1.Rows(row1).Item("WellDeep"))
                                    If dd <> 0 Then
                                        Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(17)
                                        cell.SetCellValue(dd)
                                        cell.CellStyle = myselectedcell

                                    End If
                                Catch

                                End Try

                                '井型状
                                md = datatable1.Rows(row1).Item("WellShape").ToString
                                row.CreateCell(20).SetCellValue(md)
                                '材质
                                md = datatable1.Rows(row1).Item("WellMaterial").ToString
                                row.CreateCell(21).SetCellValue(md)
                                '井室规格
                                md = datatable1.Rows(row1).Item("WellSize").ToString
                                row.CreateCell(22).SetCellValue(md)

                            End If
                            '连接点号
                            Dim qdh As String  '连接点
                            ' Column 2 holds the upstream point qdh.
                            qdh = datatable2.Rows(i1).Item("qdh").ToString
                            row.CreateCell(2).SetCellValue(qdh)

                            '调查单位
                            worker = datatable2.Rows(i1).Item("DataSource").ToString
                            row.CreateCell(3).SetCellValue(worker)

                            '管材
                            material = datatable2.Rows(i1).Item("Material").ToString
                            row.CreateCell(4).SetCellValue(material)

                            '规格
                            pipenum = datatable2.Rows(i1).Item("PSize").ToString
                            row.CreateCell(5).SetCellValue(pipenum)

                            '埋设方式
                            embed = datatable2.Rows(i1).Item("EmBed").ToString
                            row.CreateCell(6).SetCellValue(embed)

                            Try
                                Dim shendu As Double
                                ' E_Deep in column 9 keeps the depth tied to the current point, as
                                ' the outgoing rows do with S_Deep.
                                shendu = CDbl(datatable2.Rows(i1).Item("E_Deep"))
                                '终点井深度
                                Dim cell As NPOI.SS.UserModel.ICell = row.CreateCell(9)
                                cell.SetCellValue(shendu)
                                cell.CellStyle = myselectedcell

                            Catch

                            End Try

                            '施测日期
                            Try
                                ds = Convert.ToDateTime(datatable2.Rows(i1).Item("MDate")).ToShortDateString
                                row.CreateCell(11).SetCellValue(ds)
                            Catch

                            End Try

                            '备注
                            md = datatable2.Rows(i1).Item("Note").ToString
                            row.CreateCell(12).SetCellValue(md)

                            '压力


                            PDs = datatable2.Rows(i1).Item("Pressure").ToString
                            row.CreateCell(13).SetCellValue(PDs)

                            '物探编号
                            PDs = datatable2.Rows(i1).Item("PDS").ToString
                            row.CreateCell(19).SetCellValue(PDs)

                            '位置

                            md = datatable1.Rows(row1).Item("Address").ToString
                            row.CreateCell(23).SetCellValue(md)

                            '权属单位
                            PDs = datatable2.Rows(i1).Item("Belong").ToString
                            row.CreateCell(25).SetCellValue(PDs)

                            '验收日期

                            Try
                                ds = Convert.ToDateTime(datatable2.Rows(i1).Item("SDate")).ToShortDateString
                                row.CreateCell(26).SetCellValue(ds)
                            Catch

                            End Try

                            '状态
                            md = datatable2.Rows(i1).Item("status").ToString
                            row.CreateCell(27).SetCellValue(md)

                            md = datatable1.Rows(row1).Item("PointPosition").ToString
                            row.CreateCell(28).SetCellValue(md)

                            rw = rw + 1
                            count = count + 1
                        Next

                    End If

                    '写入坐标
                    Try

                        ' A coordinate line is written for each point, whether or not the point
                        ' produced a sheet row. A Null field becomes empty text, so a point
                        ' without a height still gets a line with an empty third value. If reading
                        ' any of the three columns throws, the empty Catch skips that point's
                        ' line.
                        Dim xx, yy, hh, strcoord As String
                        xx = datatable1.Rows(row1).Item("X").ToString
                        yy = datatable1.Rows(row1).Item("Y").ToString
                        hh = datatable1.Rows(row1).Item("High").ToString
                        ' Fields are joined as X, Y, High, point number, for example X 500.12, Y
                        ' 300.45, High 12.3 and point J1 give "500.12,300.45,12.3,J1". No header
                        ' line is written.
                        strcoord = xx & "," & yy & "," & hh & "," & dh
                        sr.WriteLine(strcoord)
                    Catch ex As System.Exception
                    End Try
                    ' The meter advances once per point, outside the coordinate Try, so it moves
                    ' on even when the CSV line was skipped.
                    progress.MeterProgress()
                Next
                ' Stored even when this code wrote no rows. In that case the value is 1 for a new
                ' sheet, or the earlier count left unchanged.
                sheetrows(sheetname) = rw

            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Catch ex2 As System.Exception
            ' An AutoCAD runtime exception is matched by the earlier empty clause, so execution
            ' continues to the save step with the rows written so far. Any other exception lands
            ' here: the writers, connection and meter are closed and the message is shown. The
            ' workbook is then never saved, which leaves the .xls as the plain template copy.
            sr.Close()
            sjkc.Close()
            progress.Stop()
            MsgBox(ex2.Message)
            Exit Sub
        End Try

        Try


            ' File.Create truncates the copied template, and the in-memory workbook, holding the
            ' template content plus the new rows, is written over it. The template beside the
            ' plug-in is not touched.
            Dim file2 As IO.FileStream = IO.File.Create(FileName)
            myworkbook.Write(file2)
            file2.Close()
            ' The CSV is flushed and closed only after the workbook has been saved. If saving
            ' throws, the Catch below closes the writer, and closing it also flushes the lines
            ' already written.
            sr.Flush()    '整理流   
            sr.Close()
            sr.Dispose()
            ' Setting the writer to Nothing lets the Catch below tell whether it has already been
            ' closed.
            sr = Nothing

            progress.Stop()
            MsgBox("导出完毕")

        Catch ex As System.Exception
            ' sr is Nothing only if the failure came after the writer was released above, so the
            ' writer is never closed twice.
            If sr IsNot Nothing Then sr.Close()
            progress.Stop()
            MsgBox(ex.Message)
        End Try
        ' The connection is closed here on both the success path and the save-failure path. The
        ' loop-failure path has already closed it and returned.
        sjkc.Close()

    End Sub
End Class
