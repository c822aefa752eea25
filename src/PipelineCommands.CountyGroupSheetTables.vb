' Builds one Excel .xls results workbook for each distinct MapCode in the Point table of an Access
' database, by filling a copied template. ExportSurveyTables reads its inputs from an Object array
' and opens the survey database and a second database under syspath. For each MapCode it copies
' the template, loads it with NPOI and fills seven category sheets: each sheet gets the points its
' filter selects and one row per Line record that starts or ends at each point. Sheets with no
' points are removed, and kept sheets are padded to whole 25-row pages. Those padded row counts
' give the page ranges written to the contents sheet. The cover, responsibility and contents
' sheets are filled last, and the workbook is written back over the copy even when filling fails.
Imports System.Runtime.InteropServices
Imports System.Data.OleDb

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors


Imports System.IO
Imports NPOI.HSSF.Extractor
Imports NPOI.HSSF.UserModel
Imports NPOI.POIFS.FileSystem
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel
Imports NPOI.SS.Util


Partial Public Class PipelineCommands
    Implements IExtensionApplication


    ''' <summary>
    ''' arg must be an Object array of at least eleven items, read by position: 0 is the output
    ''' folder, 1 the survey database path, 2 ccm, 3 dcsj, 4 to 7 the four names used in footers and
    ''' the responsibility sheet, 8 cb, 9 sh and 10 shzd. Each item is turned into text with
    ''' ToString, so a non-array arg or a Nothing item throws before any file is touched. A database
    ''' that cannot be opened ends the method without a message.
    ''' </summary>
    Public Sub ExportSurveyTables(ByVal arg As Object)
        Dim arr() As Object
        arr = TryCast(arg, Object())
        Dim outpath As String = arr(0).ToString
        Dim sjbzddb As String
        Dim mdbfile As String = arr(1).ToString
        Dim ccm As String = arr(2).ToString
        Dim dcsj As String
        ' sgfw starts empty and takes each MapCode in turn. It names the output file and is the
        ' parameter of every per-sheet query.
        Dim sgfw As String = ""

        dcsj = arr(3).ToString
        Dim lrr As String = arr(4).ToString
        Dim jcr As String = arr(5).ToString
        Dim zjr As String = arr(6).ToString
        Dim xmfzr As String = arr(7).ToString
        Dim cb As String = arr(8).ToString
        Dim sh As String = arr(9).ToString
        Dim shzd As String = arr(10).ToString



        Dim cn, cn3 As OleDbConnection

        Dim cmdstr As String
        Dim dt As DataTable
        Dim myad As OleDbDataAdapter

        cn = New OleDbConnection
        ' The ACE 12.0 provider is tried first, and Jet 4.0 only if Open throws. If both fail, the
        ' method returns before anything is exported.
        cn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & mdbfile
        Try
            cn.Open()
        Catch
            cn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mdbfile
            Try
                cn.Open()
            Catch
                Exit Sub
            End Try
        End Try

        ' The second database is opened with the same provider fallback and is used only to turn a
        ' Belong code into a display name through jsunit. If it cannot be opened, the first
        ' connection is closed before returning, because nothing later would close it.
        sjbzddb = syspath & "\gxsystem\GXSJBZK_SZ.mdb"
        cn3 = New OleDbConnection
        cn3.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sjbzddb
        Try
            cn3.Open()
        Catch
            cn3.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sjbzddb
            Try
                cn3.Open()
            Catch
                cn.Close()
                Exit Sub
            End Try
        End Try
        ' All Point rows are read only to set the progress limit. The meter is advanced once per
        ' point in each kept sheet, so the count it reaches need not equal this limit.
        cmdstr = "select * from Point"
        dt = New DataTable
        myad = New OleDbDataAdapter(cmdstr, cn)
        myad.Fill(dt)

        Dim pm As New ProgressMeter
        pm.Start("生成总成果表")
        pm.SetLimit(dt.Rows.Count)
        Try
            Dim mycommand As OleDbDataAdapter
            Dim mydataset As DataTable

            ' One workbook is made per distinct MapCode, however many points share it.
            cmdstr = "select distinct MapCode from Point"
            mydataset = New DataTable
            mycommand = New OleDbDataAdapter(cmdstr, cn)
            mycommand.Fill(mydataset)

            Dim i As Integer
            For i = 0 To mydataset.Rows.Count - 1
                sgfw = mydataset.Rows(i).Item("MapCode").ToString

                ' The file is named after the MapCode inside the chosen folder, and any existing
                ' file of that name is replaced.
                Dim FileNametmp As String = outpath & "\" & sgfw & ".xls"
                If System.IO.File.Exists(FileNametmp) Then
                    System.IO.File.Delete(FileNametmp)
                End If

                ' The template is copied and then read into memory. Its stream is closed right
                ' after loading, so the Finally block can recreate the same path and write the
                ' filled workbook over it.
                System.IO.File.Copy(syspath & "\gxsystem\cgbmbxcdl.xls", FileNametmp, True)
                '打开
                Dim file As FileStream
                Dim workbook As IWorkbook
                file = System.IO.File.OpenRead(FileNametmp)
                workbook = New HSSFWorkbook(file)
                file.Close()
                ' Only AutoCAD runtime exceptions are caught and shown here. Any other exception
                ' still runs the Finally write, then leaves the MapCode loop for the outer
                ' handler, so the remaining MapCodes are not exported.
                Try
                    Dim wsfont As IFont
                    Dim hssfcellstl2 As ICellStyle

                    ' Fonts and styles belong to one workbook, so they are rebuilt for each file.
                    ' hssfcellstl1 is the plain bordered style given to every created cell.
                    ' hssfcellstl2 adds the 0.00 number format and is put only on numeric cells
                    ' that receive a value.
                    wsfont = workbook.CreateFont
                    wsfont.FontHeightInPoints = 9
                    wsfont.FontName = "宋体"

                    hssfcellstl2 = workbook.CreateCellStyle
                    hssfcellstl2.SetFont(wsfont)
                    hssfcellstl2.VerticalAlignment = NPOI.SS.UserModel.VerticalAlignment.Center
                    hssfcellstl2.Alignment = NPOI.SS.UserModel.HorizontalAlignment.Center
                    hssfcellstl2.DataFormat = NPOI.HSSF.UserModel.HSSFDataFormat.GetBuiltinFormat("0.00")
                    hssfcellstl2.BorderBottom = NPOI.SS.UserModel.BorderStyle.Thin
                    hssfcellstl2.BorderLeft = NPOI.SS.UserModel.BorderStyle.Thin
                    hssfcellstl2.BorderRight = NPOI.SS.UserModel.BorderStyle.Thin
                    hssfcellstl2.BorderTop = NPOI.SS.UserModel.BorderStyle.Thin
                    hssfcellstl2.ShrinkToFit = True

                    Dim hssfcellstl1 As ICellStyle

                    hssfcellstl1 = workbook.CreateCellStyle
                    hssfcellstl1.SetFont(wsfont)
                    hssfcellstl1.VerticalAlignment = NPOI.SS.UserModel.VerticalAlignment.Center
                    hssfcellstl1.Alignment = NPOI.SS.UserModel.HorizontalAlignment.Center
                    hssfcellstl1.BorderBottom = NPOI.SS.UserModel.BorderStyle.Thin
                    hssfcellstl1.BorderLeft = NPOI.SS.UserModel.BorderStyle.Thin
                    hssfcellstl1.BorderRight = NPOI.SS.UserModel.BorderStyle.Thin
                    hssfcellstl1.BorderTop = NPOI.SS.UserModel.BorderStyle.Thin
                    hssfcellstl1.ShrinkToFit = True

                    ' hshtsz maps each kept sheet name to the row index just after its last row,
                    ' data plus padding, in the order the sheets are kept. The contents sheet
                    ' later reads it to number the pages.
                    Dim hshtsz As New Dictionary(Of String, Integer)

                    Dim pagenum0 As Integer
                    ' The pass number picks the SQL filter and the template sheet name. Later
                    ' branches that place td, CabNum, the hole counts and Voltage test the same
                    ' numbers, so renumbering a pass means changing those tests too.
                    For pagenum0 = 0 To 6
                        Dim pageno As String = ""
                        Dim wsname As String = ""
                        If pagenum0 = 0 Then
                            pageno = "ZType ='GS'"
                            wsname = "给水"
                        ElseIf pagenum0 = 1 Then
                            ' This pass and the next filter on Type, not ZType.
                            pageno = "(Type ='WS' or Type ='HS')"
                            wsname = "污水"
                        ElseIf pagenum0 = 2 Then
                            pageno = "Type ='YS'"
                            wsname = "雨水"
                        ElseIf pagenum0 = 3 Then
                            pageno = "ZType ='RQ'"
                            wsname = "燃气"
                        ElseIf pagenum0 = 4 Then
                            pageno = "ZType ='DL'"
                            wsname = "电力"
                        ElseIf pagenum0 = 5 Then
                            pageno = "ZType ='TX'"
                            wsname = "电信"
                        Else
                            pageno = "(ZType ='GY' or ZType ='ZH' or ZType ='BM')"
                            wsname = "工业"
                        End If

                        ' OleDb parameters are positional: the single ? takes the MapCode,
                        ' whatever name is passed to AddWithValue. The rest of the filter comes
                        ' from the fixed strings above. Exp_No, PXDH, DH sets the order of points
                        ' down the sheet.
                        cmdstr = "select * from Point where " & pageno & " and MapCode = ?" & " order by Exp_No,PXDH,DH"
                        Dim dsdbhr As New DataTable
                        Dim dadbhr As OleDbDataAdapter
                        dadbhr = New OleDbDataAdapter(cmdstr, cn)
                        dadbhr.SelectCommand.Parameters.AddWithValue("?", sgfw)
                        dadbhr.Fill(dsdbhr)
                        Dim sheet As ISheet
                        sheet = workbook.GetSheet(wsname)
                        ' A category with no points for this MapCode loses its sheet, so it gets
                        ' no pages and no contents line. Removing a sheet also shifts the indexes
                        ' of the sheets after it.
                        If dsdbhr.Rows.Count = 0 Then
                            workbook.RemoveSheetAt(workbook.GetSheetIndex(sheet))
                        Else
                            ' Rows 0 to 2, columns 0 to 17, repeat at the top of each printed
                            ' page, matching the three header rows left above the data.
                            sheet.RepeatingRows = New CellRangeAddress(0, 2, 0, 17)

                            Dim belongcode As String = ""
                            ' belongcode takes the Belong of the first point, ordered by PXDH and
                            ' DH, whose Belong is not empty, null or 无. If no point qualifies, it
                            ' stays empty.
                            cmdstr = "select * from Point where " & pageno & " and MapCode = ?" & " and (Belong<>'' and Belong is not null and Belong<>'无') order by PXDH,DH"
                            Dim dsdwdm As New DataTable
                            Dim dadwdm As OleDbDataAdapter
                            dadwdm = New OleDbDataAdapter(cmdstr, cn)
                            dadwdm.SelectCommand.Parameters.AddWithValue("?", sgfw)
                            dadwdm.Fill(dsdwdm)
                            If dsdwdm.Rows.Count > 0 Then
                                belongcode = dsdwdm.Rows(0).Item("Belong").ToString
                            End If
                            dadwdm.Dispose()
                            dsdwdm.Dispose()

                            ' On a match in jsunit, the code is replaced by its mingcheng;
                            ' otherwise the raw code appears in the header. Only one owner is
                            ' shown per sheet, even if points differ.
                            cmdstr = "select * from jsunit where bm = ?"
                            Dim dsbeijianname As New DataTable
                            Dim dabeijianname As OleDbDataAdapter
                            dabeijianname = New OleDbDataAdapter(cmdstr, cn3)
                            dabeijianname.SelectCommand.Parameters.AddWithValue("?", belongcode)
                            dabeijianname.Fill(dsbeijianname)
                            If dsbeijianname.Rows.Count > 0 Then
                                belongcode = dsbeijianname.Rows(0).Item("mingcheng").ToString
                            End If

                            ' xh is the next sheet row to create. Data starts at row 3, below the
                            ' repeated header, and xh keeps counting across all points of the
                            ' sheet.
                            Dim xh As Integer = 3


                            For ks As Integer = 0 To dsdbhr.Rows.Count - 1
                                Dim dh As String

                                ' The full dh, suffix included, is the key matched against qdh and
                                ' zdh in Line.
                                dh = dsdbhr.Rows(ks).Item("dh").ToString

                                Dim dhtmp As String
                                dhtmp = dh
                                ' Drops a two-character "_x" suffix from the point number for
                                ' display only. Example: "A12_1" becomes "A12". The unstripped dh
                                ' is still used for the Line lookups. A dh shorter than two
                                ' characters is kept as it is.
                                If dh.Length >= 2 AndAlso dh.Substring(dh.Length - 2, 1) = "_" Then dhtmp = dh.Substring(0, dh.Length - 2)

                                ' lno counts the rows already written for this point across both
                                ' Line queries, so the point number appears only on its first row.
                                ' A point with no matching lines writes no row at all.
                                Dim lno As Integer = 0
                                ' First query: lines that start at this point with Flowdir '+'.
                                ' Each gives one row, with its end point zdh in column 1 and its
                                ' S_Deep as the depth at this point.
                                cmdstr = "select * from Line where qdh = ? and Flowdir='+' order by E_Point,zdh,ID"
                                Dim dslddk As New DataTable
                                Dim dallddk As OleDbDataAdapter
                                dallddk = New OleDbDataAdapter(cmdstr, cn)
                                dallddk.SelectCommand.Parameters.AddWithValue("?", dh)
                                dallddk.Fill(dslddk)
                                Dim sj As Integer
                                Dim row As IRow
                                For sj = 0 To dslddk.Rows.Count - 1
                                    ' All 18 cells are created with the plain style before any
                                    ' value is set. IRow.Cells lists the existing cells, so
                                    ' Cells(n) means column n only once every column exists.
                                    row = sheet.CreateRow(xh)
                                    row.HeightInPoints = 14.5
                                    Dim j As Integer = 0
                                    Do While j <= 17
                                        Dim celltmp7 As ICell = row.CreateCell(j)
                                        celltmp7.CellStyle = hssfcellstl1
                                        j = j + 1
                                    Loop
                                    If lno = 0 Then
                                        row.Cells(0).SetCellValue(dhtmp)
                                    End If

                                    ' Feature, Subsid, X, Y, High and Note come from the point and
                                    ' repeat on every line row of that point.
                                    Dim feature As String = dsdbhr.Rows(ks).Item("Feature").ToString
                                    row.Cells(5).SetCellValue(feature)

                                    Dim subsi As String = dsdbhr.Rows(ks).Item("Subsid").ToString
                                    row.Cells(6).SetCellValue(subsi)

                                    Dim xz As Double
                                    Dim yz As Double
                                    Try
                                        ' X is converted implicitly from the data row. A null or
                                        ' non-numeric value throws and is swallowed, leaving the
                                        ' cell blank in the plain style, and a value of exactly 0
                                        ' is also left blank; Y and High below follow the same
                                        ' rule.
                                        xz = dsdbhr.Rows(ks).Item("X")
                                        If xz <> 0 Then
                                            Dim cellx As ICell = row.Cells(7)
                                            cellx.SetCellValue(xz)
                                            cellx.CellStyle = hssfcellstl2
                                        End If
                                    Catch
                                    End Try
                                    Try
                                        yz = dsdbhr.Rows(ks).Item("Y")
                                        If yz <> 0 Then
                                            Dim celly As ICell = row.Cells(8)
                                            celly.SetCellValue(yz)
                                            celly.CellStyle = hssfcellstl2
                                        End If
                                    Catch
                                    End Try

                                    Dim dhz As Double = 0
                                    Try
                                        ' dhz stays 0 when High cannot be read, and td is then left
                                        ' blank.
                                        dhz = dsdbhr.Rows(ks).Item("High")
                                        If dhz <> 0 Then
                                            Dim cellhig As ICell = row.Cells(9)
                                            cellhig.SetCellValue(dhz)
                                            cellhig.CellStyle = hssfcellstl2
                                        End If
                                    Catch
                                    End Try

                                    Dim s_point As String = dslddk.Rows(sj).Item("zdh").ToString
                                    Dim pno1 As String
                                    pno1 = s_point
                                    ' The end point gets the same two-character suffix trim as the
                                    ' point itself, for display only.
                                    If s_point.Length >= 2 AndAlso s_point.Substring(s_point.Length - 2, 1) = "_" Then pno1 = s_point.Substring(0, s_point.Length - 2)
                                    row.Cells(1).SetCellValue(pno1)

                                    Dim embed As String = dslddk.Rows(sj).Item("EmBed").ToString
                                    row.Cells(2).SetCellValue(embed)

                                    Dim matrl As String = dslddk.Rows(sj).Item("Material").ToString
                                    row.Cells(3).SetCellValue(matrl)

                                    Dim bj As String = dslddk.Rows(sj).Item("PSize").ToString
                                    row.Cells(4).SetCellValue(bj)

                                    Dim shenzhi As Double = 0
                                    Try
                                        ' Unlike X, Y and High, a depth of 0 is still written.
                                        ' Only an unreadable depth leaves column 12 blank, with
                                        ' shenzhi kept at 0.
                                        shenzhi = dslddk.Rows(sj).Item("S_Deep")
                                        Dim cellshen As ICell = row.Cells(12)
                                        cellshen.SetCellValue(shenzhi)
                                        cellshen.CellStyle = hssfcellstl2
                                    Catch
                                    End Try

                                    Dim td As Double

                                    ' td is the point's High minus this line's depth, each passed
                                    ' through Round(..., 2). Example: High 12.35 and depth 1.20
                                    ' give 11.15. A zero result, or a High or depth that cannot be
                                    ' read, is left blank below.
                                    td = Round(dhz, 2) - Round(shenzhi, 2)
                                    ' If High cannot be read, dhz is 0 but the depth may still be
                                    ' valid, so td would come out negative: 0 - 1.20 = -1.20. This
                                    ' test on the raw values forces td back to 0. Or evaluates
                                    ' both IsNumeric calls.
                                    If Not IsNumeric(dsdbhr.Rows(ks).Item("High")) Or Not IsNumeric(dslddk.Rows(sj).Item("S_Deep")) Then td = 0
                                    ' The column for td depends on the pass. Passes 0, 3 and 6 use
                                    ' column 10, and passes 1 and 2 use column 11. Passes 4 and 5
                                    ' use column 11 when EmBed is one of the six listed strings,
                                    ' otherwise column 10. Example: pass 4 with EmBed 管沟 and td
                                    ' 11.15 writes 11.15 in column 11.
                                    If pagenum0 = 0 Then
                                        Try
                                            If td <> 0 Then
                                                Dim celltd As ICell = row.Cells(10)
                                                celltd.SetCellValue(td)
                                                celltd.CellStyle = hssfcellstl2
                                            End If
                                        Catch
                                        End Try
                                    ElseIf pagenum0 = 1 OrElse pagenum0 = 2 Then
                                        Try
                                            If td <> 0 Then
                                                Dim celltd As ICell = row.Cells(11)
                                                celltd.SetCellValue(td)
                                                celltd.CellStyle = hssfcellstl2
                                            End If
                                        Catch
                                        End Try

                                    ElseIf pagenum0 = 4 Then
                                        If embed = "方沟" OrElse embed = "管沟" OrElse embed = "矩形管沟" OrElse embed = "圆形管沟" OrElse embed = "拱形管沟" OrElse embed = "小管沟" Then
                                            Try
                                                If td <> 0 Then
                                                    Dim celltd As ICell = row.Cells(11)
                                                    celltd.SetCellValue(td)
                                                    celltd.CellStyle = hssfcellstl2
                                                End If
                                            Catch
                                            End Try
                                        Else
                                            Try
                                                If td <> 0 Then
                                                    Dim celltd As ICell = row.Cells(10)
                                                    celltd.SetCellValue(td)
                                                    celltd.CellStyle = hssfcellstl2
                                                End If
                                            Catch
                                            End Try
                                        End If
                                    ElseIf pagenum0 = 3 Then
                                        Try
                                            If td <> 0 Then
                                                Dim celltd As ICell = row.Cells(10)
                                                celltd.SetCellValue(td)
                                                celltd.CellStyle = hssfcellstl2
                                            End If
                                        Catch
                                        End Try

                                    ElseIf pagenum0 = 5 Then
                                        If embed = "方沟" OrElse embed = "管沟" OrElse embed = "矩形管沟" OrElse embed = "圆形管沟" OrElse embed = "拱形管沟" OrElse embed = "小管沟" Then
                                            Try
                                                If td <> 0 Then
                                                    Dim celltd As ICell = row.Cells(11)
                                                    celltd.SetCellValue(td)
                                                    celltd.CellStyle = hssfcellstl2
                                                End If
                                            Catch
                                            End Try
                                        Else
                                            Try
                                                If td <> 0 Then
                                                    Dim celltd As ICell = row.Cells(10)
                                                    celltd.SetCellValue(td)
                                                    celltd.CellStyle = hssfcellstl2
                                                End If
                                            Catch
                                            End Try
                                        End If

                                    ElseIf pagenum0 = 6 Then
                                        Try
                                            If td <> 0 Then
                                                Dim celltd As ICell = row.Cells(10)
                                                celltd.SetCellValue(td)
                                                celltd.CellStyle = hssfcellstl2
                                            End If
                                        Catch
                                        End Try

                                    End If

                                    ' Only passes 4 and 5 fill CabNum and the hole counts. A
                                    ' CabNum of 0, or one Convert.ToInt32 cannot read, leaves
                                    ' column 13 blank; otherwise it is stored as a number with the
                                    ' plain style.
                                    If pagenum0 = 4 OrElse pagenum0 = 5 Then
                                        Dim cabnum As Integer
                                        Try
                                            cabnum = Convert.ToInt32(dslddk.Rows(sj).Item("CabNum"))
                                            If cabnum <> 0 Then
                                                row.Cells(13).SetCellValue(CType(cabnum, Double))
                                            End If
                                        Catch
                                        End Try

                                    End If
                                    If pagenum0 = 4 OrElse pagenum0 = 5 Then

                                        Dim totalhold As String
                                        Dim usedhold As String
                                        Dim itotalhold As Integer
                                        Try
                                            totalhold = dslddk.Rows(sj).Item("TotalHole").ToString
                                            usedhold = dslddk.Rows(sj).Item("UsedHole").ToString
                                            ' Column 14 holds the text total/used: TotalHole 12
                                            ' and UsedHole 4 give 12/4. An empty, zero or
                                            ' non-integer TotalHole leaves the cell blank.
                                            ' UsedHole is not checked, so an empty one gives 12/.
                                            itotalhold = Convert.ToInt32(totalhold)
                                            If itotalhold <> 0 Then
                                                row.Cells(14).SetCellValue(totalhold & "/" & usedhold)
                                            End If
                                        Catch
                                        End Try

                                    End If
                                    If pagenum0 = 4 Then
                                        Dim voltage As String = dslddk.Rows(sj).Item("Voltage").ToString
                                        ' On pass 4, a Voltage longer than three characters loses
                                        ' its last two characters, so 1234 becomes 12. Shorter
                                        ' values, and a result of exactly 0, leave column 15
                                        ' blank. Every other pass writes HXL there unchanged.
                                        If voltage.Length > 3 Then
                                            Dim vtmp As String
                                            vtmp = voltage.Substring(0, voltage.Length - 2)
                                            If vtmp <> "0" Then
                                                row.Cells(15).SetCellValue(vtmp)
                                            End If
                                        End If
                                    Else
                                        Dim hxl As String = dslddk.Rows(sj).Item("HXL").ToString
                                        row.Cells(15).SetCellValue(hxl)

                                    End If
                                    Try
                                        ' Mdate is written as text in the current culture's short
                                        ' date form. A null or unreadable value throws and leaves
                                        ' column 16 blank.
                                        Dim mdate As String = Convert.ToDateTime(dslddk.Rows(sj).Item("Mdate")).ToShortDateString
                                        row.Cells(16).SetCellValue(mdate)
                                    Catch
                                    End Try

                                    Dim note As String = dsdbhr.Rows(ks).Item("Note").ToString
                                    row.Cells(17).SetCellValue(note)

                                    ' xh moves to the next sheet row, and the nonzero lno keeps
                                    ' the point number off the rows that follow.
                                    xh = xh + 1
                                    lno = lno + 1
                                Next

                                ' Second query: lines that end at this point, ordered by S_Point,
                                ' qdh and ID. Their rows follow those of the first query and are
                                ' built the same way, with the start point qdh in column 1 and
                                ' E_Deep as the depth.
                                cmdstr = "select * from Line where zdh = ? and Flowdir='+' order by S_Point,qdh,ID"
                                Dim dslddk1 As New DataTable
                                Dim dallddk1 As OleDbDataAdapter
                                dallddk1 = New OleDbDataAdapter(cmdstr, cn)
                                dallddk1.SelectCommand.Parameters.AddWithValue("?", dh)
                                dallddk1.Fill(dslddk1)
                                For sj = 0 To dslddk1.Rows.Count - 1
                                    row = sheet.CreateRow(xh)
                                    row.HeightInPoints = 14.5
                                    Dim j As Integer = 0
                                    Do While j <= 17
                                        Dim celltmp7 As ICell = row.CreateCell(j)
                                        celltmp7.CellStyle = hssfcellstl1
                                        j = j + 1
                                    Loop
                                    If lno = 0 Then
                                        row.Cells(0).SetCellValue(dhtmp)
                                    End If

                                    Dim feature As String = dsdbhr.Rows(ks).Item("Feature").ToString
                                    row.Cells(5).SetCellValue(feature)

                                    Dim subsi As String = dsdbhr.Rows(ks).Item("Subsid").ToString
                                    row.Cells(6).SetCellValue(subsi)

                                    Dim xz As Double
                                    Dim yz As Double
                                    Try
                                        xz = dsdbhr.Rows(ks).Item("X")
                                        If xz <> 0 Then
                                            Dim cellx As ICell = row.Cells(7)
                                            cellx.SetCellValue(xz)
                                            cellx.CellStyle = hssfcellstl2
                                        End If
                                    Catch
                                    End Try
                                    Try
                                        yz = dsdbhr.Rows(ks).Item("Y")
                                        If yz <> 0 Then
                                            Dim celly As ICell = row.Cells(8)
                                            celly.SetCellValue(yz)
                                            celly.CellStyle = hssfcellstl2
                                        End If
                                    Catch
                                    End Try

                                    Dim dhz As Double = 0
                                    Try
                                        dhz = dsdbhr.Rows(ks).Item("High")
                                        If dhz <> 0 Then
                                            Dim cellhig As ICell = row.Cells(9)
                                            cellhig.SetCellValue(dhz)
                                            cellhig.CellStyle = hssfcellstl2
                                        End If
                                    Catch
                                    End Try

                                    ' For lines ending here the other end is qdh, though the
                                    ' variable keeps the name s_point.
                                    Dim s_point As String = dslddk1.Rows(sj).Item("qdh").ToString
                                    Dim pno1 As String
                                    pno1 = s_point
                                    If s_point.Length >= 2 AndAlso s_point.Substring(s_point.Length - 2, 1) = "_" Then pno1 = s_point.Substring(0, s_point.Length - 2)
                                    row.Cells(1).SetCellValue(pno1)

                                    Dim embed As String = dslddk1.Rows(sj).Item("EmBed").ToString
                                    row.Cells(2).SetCellValue(embed)

                                    Dim matrl As String = dslddk1.Rows(sj).Item("Material").ToString
                                    row.Cells(3).SetCellValue(matrl)

                                    Dim bj As String = dslddk1.Rows(sj).Item("PSize").ToString
                                    row.Cells(4).SetCellValue(bj)


                                    Dim shenzhi As Double = 0
                                    Try
                                        ' E_Deep is this line's depth at its end, which is the
                                        ' current point. It feeds column 12 and td exactly as
                                        ' S_Deep does in the first query.
                                        shenzhi = dslddk1.Rows(sj).Item("E_Deep")
                                        Dim cellshen As ICell = row.Cells(12)
                                        cellshen.SetCellValue(shenzhi)
                                        cellshen.CellStyle = hssfcellstl2
                                    Catch
                                    End Try

                                    Dim td As Double

                                    td = Round(dhz, 2) - Round(shenzhi, 2)
                                    ' Same guard as in the first query, tested against E_Deep.
                                    If Not IsNumeric(dsdbhr.Rows(ks).Item("High")) Or Not IsNumeric(dslddk1.Rows(sj).Item("E_Deep")) Then td = 0
                                    If pagenum0 = 0 Then
                                        Try
                                            If td <> 0 Then
                                                Dim celltd As ICell = row.Cells(10)
                                                celltd.SetCellValue(td)
                                                celltd.CellStyle = hssfcellstl2
                                            End If
                                        Catch
                                        End Try
                                    ElseIf pagenum0 = 1 OrElse pagenum0 = 2 Then
                                        Try
                                            If td <> 0 Then
                                                Dim celltd As ICell = row.Cells(11)
                                                celltd.SetCellValue(td)
                                                celltd.CellStyle = hssfcellstl2
                                            End If
                                        Catch
                                        End Try

                                    ElseIf pagenum0 = 4 Then
                                        If embed = "方沟" OrElse embed = "管沟" OrElse embed = "矩形管沟" OrElse embed = "圆形管沟" OrElse embed = "拱形管沟" OrElse embed = "小管沟" Then
                                            Try
                                                If td <> 0 Then
                                                    Dim celltd As ICell = row.Cells(11)
                                                    celltd.SetCellValue(td)
                                                    celltd.CellStyle = hssfcellstl2
                                                End If
                                            Catch
                                            End Try
                                        Else
                                            Try
                                                If td <> 0 Then
                                                    Dim celltd As ICell = row.Cells(10)
                                                    celltd.SetCellValue(td)
                                                    celltd.CellStyle = hssfcellstl2
                                                End If
                                            Catch
                                            End Try
                                        End If
                                    ElseIf pagenum0 = 3 Then
                                        Try
                                            If td <> 0 Then
                                                Dim celltd As ICell = row.Cells(10)
                                                celltd.SetCellValue(td)
                                                celltd.CellStyle = hssfcellstl2
                                            End If
                                        Catch
                                        End Try

                                    ElseIf pagenum0 = 5 Then
                                        If embed = "方沟" OrElse embed = "管沟" OrElse embed = "矩形管沟" OrElse embed = "圆形管沟" OrElse embed = "拱形管沟" OrElse embed = "小管沟" Then
                                            Try
                                                If td <> 0 Then
                                                    Dim celltd As ICell = row.Cells(11)
                                                    celltd.SetCellValue(td)
                                                    celltd.CellStyle = hssfcellstl2
                                                End If
                                            Catch
                                            End Try
                                        Else

                                            Try
                                                If td <> 0 Then
                                                    Dim celltd As ICell = row.Cells(10)
                                                    celltd.SetCellValue(td)
                                                    celltd.CellStyle = hssfcellstl2
                                                End If
                                            Catch
                                            End Try
                                        End If

                                    ElseIf pagenum0 = 6 Then

                                        Try
                                            If td <> 0 Then
                                                Dim celltd As ICell = row.Cells(10)
                                                celltd.SetCellValue(td)
                                                celltd.CellStyle = hssfcellstl2
                                            End If
                                        Catch
                                        End Try

                                    End If
                                    If pagenum0 = 4 OrElse pagenum0 = 5 Then

                                        Dim cabnum As Integer
                                        Try
                                            cabnum = Convert.ToInt32(dslddk1.Rows(sj).Item("CabNum"))
                                            If cabnum <> 0 Then
                                                row.Cells(13).SetCellValue(CType(cabnum, Double))
                                            End If
                                        Catch
                                        End Try
                                    End If
                                    If pagenum0 = 4 OrElse pagenum0 = 5 Then
                                        Dim totalhold As String
                                        Dim usedhold As String
                                        Dim itotalhold As Integer
                                        Try
                                            totalhold = dslddk1.Rows(sj).Item("TotalHole").ToString
                                            usedhold = dslddk1.Rows(sj).Item("UsedHole").ToString
                                            itotalhold = Convert.ToInt32(totalhold)
                                            If itotalhold <> 0 Then
                                                row.Cells(14).SetCellValue(totalhold & "/" & usedhold)
                                            End If
                                        Catch
                                        End Try

                                    End If
                                    If pagenum0 = 4 Then
                                        Dim voltage As String = dslddk1.Rows(sj).Item("Voltage").ToString
                                        If voltage.Length > 3 Then
                                            Dim vtmp As String
                                            vtmp = voltage.Substring(0, voltage.Length - 2)
                                            If vtmp <> "0" Then
                                                row.Cells(15).SetCellValue(vtmp)
                                            End If
                                        End If
                                    Else
                                        Dim hxl As String = dslddk1.Rows(sj).Item("HXL").ToString
                                        row.Cells(15).SetCellValue(hxl)

                                    End If
                                    Try
                                        Dim mdate As String = Convert.ToDateTime(dslddk1.Rows(sj).Item("Mdate")).ToShortDateString
                                        row.Cells(16).SetCellValue(mdate)
                                    Catch
                                    End Try
                                    Dim note As String = dsdbhr.Rows(ks).Item("Note").ToString
                                    row.Cells(17).SetCellValue(note)

                                    xh = xh + 1
                                    lno = lno + 1
                                Next
                                ' The meter advances once per point, whether or not the point
                                ' produced rows.
                                pm.MeterProgress()
                            Next
                            Dim yu As Integer
                            ' Pads the sheet with empty bordered rows to a multiple of 25 data
                            ' rows, so the last printed page is full. Example: 30 data rows leave
                            ' xh at 33, yu = 30 Mod 25 = 5, so 20 rows are added and xh ends at
                            ' 53. With 0 or exactly 25 data rows nothing is added.
                            yu = (xh - 3) Mod 25
                            If yu > 0 Then
                                Dim cw As Integer = 25 - yu
                                Dim c As Integer
                                For c = 0 To cw - 1
                                    Dim rw As IRow = sheet.CreateRow(xh)
                                    rw.HeightInPoints = 14.5
                                    Dim j As Integer = 0
                                    Do While j <= 17
                                        Dim celltmp7 As ICell = rw.CreateCell(j)
                                        celltmp7.CellStyle = hssfcellstl1
                                        j = j + 1
                                    Loop
                                    xh = xh + 1
                                Next
                            End If

                            ' Add throws on a repeated key. Each pass has its own sheet name and
                            ' hshtsz is new for each workbook, so every kept sheet is added once.
                            hshtsz.Add(wsname, xh)

                            ' Header and footer text go into the template's own row 0 after the
                            ' data is filled. Cells(n) is positional, so the template row must
                            ' hold cells at these positions.
                            sheet.GetRow(0).Cells(0).SetCellValue("测区：" + ccm)
                            sheet.GetRow(0).Cells(7).SetCellValue("图幅号：" + sgfw)
                            sheet.GetRow(0).Cells(9).SetCellValue("权属单位：" + belongcode)
                            sheet.GetRow(0).Cells(15).SetCellValue("调查日期：" + dcsj)
                            Dim tmpfoot As String
                            tmpfoot = " 制表：" & lrr + "               校对：" & jcr & "               检查：" & zjr + "               项目负责人：" & xmfzr
                            sheet.Footer.Left = tmpfoot
                        End If

                    Next

                    '封面
                    Dim sheet0 As ISheet
                    ' The cover, responsibility and contents sheets are found by name, so removed
                    ' category sheets do not affect them.
                    sheet0 = workbook.GetSheet("封面")
                    sheet0.GetRow(0).Cells(0).SetCellValue(cb)
                    sheet0.GetRow(4).Cells(0).SetCellValue("图幅号：" & sgfw)
                    sheet0.GetRow(6).Cells(0).SetCellValue(sh)
                    sheet0.GetRow(8).Cells(0).SetCellValue(shzd)


                    Dim sheet8 As ISheet
                    sheet8 = workbook.GetSheet("责任表")
                    sheet8.GetRow(0).Cells(0).SetCellValue(cb)
                    sheet8.GetRow(9).Cells(0).SetCellValue("工程负责人：" + xmfzr)
                    sheet8.GetRow(11).Cells(0).SetCellValue("校　  　对：" + jcr)
                    sheet8.GetRow(13).Cells(0).SetCellValue("检　  　查：" + zjr)
                    sheet8.GetRow(16).Cells(0).SetCellValue(sh)
                    sheet8.GetRow(18).Cells(0).SetCellValue(shzd)



                    Dim sheet1 As ISheet
                    sheet1 = workbook.GetSheet("目录")
                    sheet1.GetRow(3).Cells(2).SetCellValue("图幅号：" + sgfw)

                    Dim ys As Integer
                    ys = 0
                    Dim i1 As Integer
                    ' Pages run on across kept sheets in the order they were added. fz is the
                    ' padded row count, a multiple of 25, and y is the number of pages after a
                    ' sheet's first. Example: sheets of 50 and 25 rows give 第1-2页 and 第3-3页.
                    For i1 = 0 To hshtsz.Count - 1
                        Dim fz As Integer
                        fz = hshtsz.ElementAt(i1).Value - 3
                        Dim y As Integer
                        ' A kept sheet that got no rows still takes one page.
                        y = Math.Max((fz \ 25) - 1, 0)
                        Dim ksy As Integer
                        ksy = ys + 1
                        Dim jsy As Integer
                        jsy = ksy + y
                        Dim tmpname As String
                        tmpname = hshtsz.ElementAt(i1).Key
                        ' Contents lines start at template row 5, one per kept sheet, so up to
                        ' seven rows from 5 to 11 are used and must already exist in the template.
                        sheet1.GetRow(i1 + 5).Cells(1).SetCellValue(tmpname)
                        sheet1.GetRow(i1 + 5).Cells(2).SetCellValue(".........................................................................")
                        sheet1.GetRow(i1 + 5).Cells(3).SetCellValue("第" + ksy.ToString + "-" + jsy.ToString + "页")
                        ys = jsy

                    Next
                    Try
                        ' Marks sheet index 3 active and clears the active flag on index 4. These
                        ' indexes move when category sheets are removed, and any error here is
                        ' ignored so it cannot block the save.
                        workbook.SetActiveSheet(3)
                        If workbook.GetSheetAt(4).IsActive Then workbook.GetSheetAt(4).SetActive(False)
                    Catch
                    End Try
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox(ex.Message)
                Finally
                    ' Runs whether or not filling succeeded, so a partly filled workbook still
                    ' replaces the copied template.
                    Dim file1 As FileStream = System.IO.File.Create(FileNametmp)
                    workbook.Write(file1)
                    file1.Close()
                End Try

            Next
        Catch ex As System.Exception
            ' An exception outside the AutoCAD catch ends the export of all remaining MapCodes,
            ' but the connections are still closed below.
            MsgBox(ex.Message)
        End Try
        Try
            ' This closing step and the final message run after normal completion and after a
            ' caught failure alike. If a database could not be opened, the method returned earlier
            ' and no message appears.
            cn.Close()
            cn3.Close()
            pm.Stop()
            MsgBox("导出详查分幅成果表完毕")
        Catch
        End Try


    End Sub


End Class
