' Fills an Excel .xls template, read through NPOI, with one point table per pipe type taken from
' an Access database, then writes the result back over the template file. The single method takes
' its inputs from an object array and opens the template and two OleDb connections. It then loops
' over 34 type codes and fills the sheet named after each one with a row for every line that
' leaves or enters each point. Finally it fills the cover, responsibility and contents sheets. The
' contents sheet must come last because its page ranges are built from the padded row counts that
' the type loop collects in dihao1.
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.IO
Imports NPOI
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Partial Public Class PipelineCommands
    Implements IExtensionApplication

    
    ''' <summary>
    ''' Expects arg to be an Object array of at least 11 items, read by position from index 0 to 10.
    ''' Item 0 is both the template that is read and the file that is overwritten. Item 1 is the
    ''' Access database. Items 2 to 10 are header and footer texts. If arg is not an Object array,
    ''' TryCast yields Nothing and indexing args throws before any file is touched.
    ''' </summary>
    Public Sub ExportTotalResultTable2(ByVal arg As Object)
        Dim args As Object() = TryCast(arg, Object())
        Dim mdbFullname As String = args(0).ToString
        Dim accessFullname As String = args(1).ToString
        Dim CHqy As String = args(2).ToString
        ' Stays empty and is still written into row 0, cell 7 of each type sheet, so that template
        ' cell is cleared.
        Dim hkoa As String = ""
        Dim DCrq As String = args(3).ToString
        Dim TF1 As String = args(4).ToString
        Dim jcr As String = args(5).ToString
        Dim xmfzr As String = args(6).ToString
        Dim gcmc As String = args(7).ToString
        Dim dwmc As String = args(8).ToString
        ' Filled only after the type loop, from the smallest and largest MapCode in Point.
        Dim tfh As String = ""
        Dim zbr As String = args(9).ToString
        Dim zhzp As String = args(10).ToString

        ' The HSSFWorkbook constructor reads the whole stream into memory. Closing it right away
        ' frees the file so the Finally block can recreate it at the same path.
        Dim fs As FileStream = System.IO.File.OpenRead(mdbFullname)
        Dim hssfworkbook As IWorkbook = New HSSFWorkbook(fs)
        fs.Close()
        ' A single font and two styles are created once and shared by every cell, because an .xls
        ' file can hold only a limited number of cell styles. Creating a style per cell would soon
        ' exceed that.
        Dim cellFont As IFont = hssfworkbook.CreateFont
        cellFont.FontHeightInPoints = 9
        cellFont.FontName = "宋体"
        ' Numeric style with two decimals. It replaces the text style on coordinate, elevation and
        ' depth cells only when a number is actually written.
        Dim cellStyleDataFormat0 As ICellStyle = hssfworkbook.CreateCellStyle
        cellStyleDataFormat0.SetFont(cellFont)
        cellStyleDataFormat0.VerticalAlignment = NPOI.SS.UserModel.VerticalAlignment.Center
        cellStyleDataFormat0.Alignment = NPOI.SS.UserModel.HorizontalAlignment.Center
        cellStyleDataFormat0.DataFormat = HSSFDataFormat.GetBuiltinFormat("0.00")
        cellStyleDataFormat0.BorderBottom = NPOI.SS.UserModel.BorderStyle.Thin
        cellStyleDataFormat0.BorderLeft = NPOI.SS.UserModel.BorderStyle.Thin
        cellStyleDataFormat0.BorderRight = NPOI.SS.UserModel.BorderStyle.Thin
        cellStyleDataFormat0.BorderTop = NPOI.SS.UserModel.BorderStyle.Thin
        cellStyleDataFormat0.ShrinkToFit = True
        ' Text style with the same font, alignment and borders but no number format. Every cell
        ' created below starts with it, so blank cells still show grid borders.
        Dim cellStyle0 As ICellStyle = hssfworkbook.CreateCellStyle
        cellStyle0.SetFont(cellFont)
        cellStyle0.VerticalAlignment = NPOI.SS.UserModel.VerticalAlignment.Center
        cellStyle0.Alignment = NPOI.SS.UserModel.HorizontalAlignment.Center
        cellStyle0.BorderBottom = NPOI.SS.UserModel.BorderStyle.Thin
        cellStyle0.BorderLeft = NPOI.SS.UserModel.BorderStyle.Thin
        cellStyle0.BorderRight = NPOI.SS.UserModel.BorderStyle.Thin
        cellStyle0.BorderTop = NPOI.SS.UserModel.BorderStyle.Thin
        cellStyle0.ShrinkToFit = True

        ' Tries the ACE 12 provider first, then Jet 4, which opens .mdb files only. If both fail,
        ' the method returns with no message and the template is left as it was.
        Dim Con_Access As New OleDbConnection
        Con_Access.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & accessFullname
        Try
            Con_Access.Open()
        Catch
            Con_Access.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & accessFullname
            Try
                Con_Access.Open()
            Catch
                Exit Sub
            End Try
        End Try

        ' A second database under syspath holds the jsunit table, which maps an owner code bm to a
        ' display name mingcheng.
        Dim mdbname As String = syspath & "\gxsystem\GXSJBZK_SZ.mdb"
        Dim JsdwCon As New OleDbConnection
        JsdwCon.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & mdbname
        Try
            JsdwCon.Open()
        Catch
            JsdwCon.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mdbname
            Try
                JsdwCon.Open()
            Catch
                Exit Sub
            End Try
        End Try

        Dim sql As String
        ' The full Point table is loaded only to set the progress limit. Its DataTable is reused
        ' later for the MapCode range query.
        sql = "select * from Point"
        Dim Da_Access As OleDbDataAdapter
        Dim Dt_Access As New DataTable
        Da_Access = New OleDbDataAdapter(sql, Con_Access)
        Da_Access.Fill(Dt_Access)
        Dim mProgressMeter1 As New ProgressMeter
        mProgressMeter1.Start("生成总成果表")
        ' The meter advances once per point on a written type sheet. Points whose Type is not
        ' among the 34 codes never advance it, so the bar may stop short of its limit.
        mProgressMeter1.SetLimit(Dt_Access.Rows.Count)

        ' Any error from here on abandons the remaining types and the cover sheets. The Catch
        ' shows it, and the Finally block then writes no workbook and no finish message.
        Dim exportFailed As Boolean = False
        Try
            ' Maps each type code that produced a sheet to the row index just past its padded
            ' data. The contents loop reads these in enumeration order. Add throws on a repeated
            ' code, and the outer Catch then ends the export.
            Dim dihao1 As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)()
            Dim GZname As String
            Dim i, kcount As Integer
            ' Besides picking the type code, i chooses the columns used below. Types 33 and 34
            ' match no elevation branch, so columns 10 and 11 stay blank for them.
            For i = 1 To 34
                GZname = GetPipeTypeCode(i)
                ' OleDb matches ? placeholders by position, so the parameter names passed to
                ' AddWithValue are ignored and only the order of the Add calls counts.
                sql = "select * from Point where Type = ? order by Exp_No,PXDH,DH,ID"
                Dim Dt_kc As New DataTable
                Dim Da_kc As New OleDbDataAdapter(sql, Con_Access)
                Da_kc.SelectCommand.Parameters.AddWithValue("@Type", GZname)
                Da_kc.Fill(Dt_kc)
                ' A type that has rows needs a sheet named exactly after its code in the template.
                ' Otherwise using ss below throws, and the whole export is abandoned.
                Dim ss As ISheet = hssfworkbook.GetSheet(GZname)
                ' Removes the sheet of a type with no points and jumps past its header and dihao1
                ' entry. That type is then missing from the contents list, and later sheets move
                ' down one index.
                If Dt_kc.Rows.Count = 0 Then
                    hssfworkbook.RemoveSheetAt(hssfworkbook.GetSheetIndex(ss))
                    GoTo t
                End If
                ' Header rows 0 to 2, across columns 0 to 18, print again at the top of every
                ' page.
                ss.RepeatingRows = New NPOI.SS.Util.CellRangeAddress(0, 2, 0, 18)
                Dim belong As String = ""
                ' One owner per sheet. It is the first non-empty Belong of this type in PXDH, DH
                ' order, ignoring the listed placeholder value.
                sql = "select * from Point where Type = ? and (Belong<>'' and Belong is not null and Belong<>'无') order by PXDH,DH"
                Dim da5 As New OleDbDataAdapter(sql, Con_Access)
                da5.SelectCommand.Parameters.AddWithValue("@Type", GZname)
                Dim dt5 As New DataTable
                da5.Fill(dt5)
                If dt5.Rows.Count > 0 Then
                    belong = dt5.Rows(0)("Belong").ToString
                End If
                da5.Dispose()
                dt5.Dispose()
                ' Swaps the owner code for its name from jsunit. When no row matches, the raw code
                ' stays, and an empty code stays empty.
                sql = "select * from jsunit where bm = ?"
                Dim da As New OleDbDataAdapter(sql, JsdwCon)
                da.SelectCommand.Parameters.AddWithValue("@bm", belong)
                Dim dt As New DataTable
                da.Fill(dt)
                If dt.Rows.Count > 0 Then
                    belong = dt.Rows(0)("mingcheng").ToString
                End If
                ' Write cursor for data rows, starting below the three header rows. It moves down
                ' one row for each line written.
                Dim k7 As Integer = 3
                Dim k6 As Integer
                ' Each point yields one row per connected line with Flowdir '+', outgoing first,
                ' then incoming. A point with no such lines writes no row.
                For k6 = 0 To Dt_kc.Rows.Count - 1
                    Dim dh As String = Dt_kc.Rows(k6)("dh").ToString
                    Dim dhmc As String = dh
                    ' Drops a two-character "_x" suffix from the point name, so "J12_1" is shown
                    ' as "J12". A name shorter than 2 characters is kept as it is.
                    If dh.Length >= 2 AndAlso dh.Substring(dh.Length - 2, 1) = "_" Then
                        dhmc = dh.Substring(0, dh.Length - 2)
                    End If
                    ' Counts rows already written for this point, across both line passes. Column
                    ' 0 gets the point name only on the first row, so later rows of the same point
                    ' leave it blank.
                    Dim jmgxh As Integer = 0
                    ' Outgoing lines: qdh equals this point's raw dh, with its suffix still on.
                    ' The lines are sorted so rows for the same end point stay together.
                    sql = "select * from Line where qdh = ? and Flowdir='+' order by E_Point,zdh,ID"
                    Dim da3 As New OleDbDataAdapter(sql, Con_Access)
                    da3.SelectCommand.Parameters.AddWithValue("@qdh", dh)
                    Dim dt3 As New DataTable
                    da3.Fill(dt3)
                    Dim k8 As Integer
                    For k8 = 0 To dt3.Rows.Count - 1
                        ' All 18 cells, 0 to 17, are created in order, so Cells(n) below is column
                        ' n. Skipping one would shift every later index.
                        Dim currentRow As IRow = ss.CreateRow(k7)
                        currentRow.HeightInPoints = 14.5
                        Dim j1 As Integer
                        For j1 = 0 To 17
                            currentRow.CreateCell(j1).CellStyle = cellStyle0
                        Next
                        If jmgxh = 0 Then
                            currentRow.Cells(0).SetCellValue(dhmc)
                        End If
                        ' Point-level values in columns 5, 6 and 17 repeat on every row of the
                        ' point, unlike the name in column 0.
                        Dim Feature As String = Dt_kc.Rows(k6)("Feature").ToString
                        currentRow.Cells(5).SetCellValue(Feature)
                        Dim Subsid As String = Dt_kc.Rows(k6)("Subsid").ToString
                        currentRow.Cells(6).SetCellValue(Subsid)
                        Dim xjb As Double
                        ' Assigning a DBNull or text value to a Double throws. The empty Catch
                        ' then leaves the cell blank with the text style, and a value of 0 is left
                        ' blank as well.
                        Try
                            xjb = Dt_kc.Rows(k6)("X")
                            If xjb <> 0 Then
                                Dim cell As ICell = currentRow.Cells(7)
                                cell.SetCellValue(xjb)
                                cell.CellStyle = cellStyleDataFormat0
                            End If
                        Catch
                        End Try
                        Dim yjb As Double
                        Try
                            yjb = Dt_kc.Rows(k6)("Y")
                            If yjb <> 0 Then
                                Dim cell As ICell = currentRow.Cells(8)
                                cell.SetCellValue(yjb)
                                cell.CellStyle = cellStyleDataFormat0
                            End If
                        Catch
                        End Try

                        ' Starts at 0 so that a failed read still gives a number to the elevation
                        ' difference below.
                        Dim Sbmgd As Double = 0
                        Try
                            Sbmgd = Dt_kc.Rows(k6)("High")
                            If Sbmgd <> 0 Then
                                Dim cell As ICell = currentRow.Cells(9)
                                cell.SetCellValue(Sbmgd)
                                cell.CellStyle = cellStyleDataFormat0
                            End If
                        Catch
                        End Try

                        ' The far end of an outgoing line goes in column 1, with the same "_x"
                        ' suffix rule as the point name.
                        Dim zdh As String = dt3.Rows(k8)("zdh").ToString
                        Dim zdhmc As String = zdh
                        If zdh.Length >= 2 AndAlso zdh.Substring(zdh.Length - 2, 1) = "_" Then
                            zdhmc = zdh.Substring(0, zdh.Length - 2)
                        End If
                        currentRow.Cells(1).SetCellValue(zdhmc)
                        Dim scf As String = dt3.Rows(k8)("EmBed").ToString
                        currentRow.Cells(2).SetCellValue(scf)
                        Dim gzcc As String = dt3.Rows(k8)("Material").ToString
                        currentRow.Cells(3).SetCellValue(gzcc)
                        Dim gz As String = dt3.Rows(k8)("PSize").ToString
                        currentRow.Cells(4).SetCellValue(gz)
                        Dim mzs As Double = 0
                        ' Depth is written even when it is 0, unlike X, Y and High. A null depth
                        ' throws, the cell stays blank and mzs stays 0.
                        Try
                            mzs = dt3.Rows(k8)("S_Deep")
                            Dim cell As ICell = currentRow.Cells(12)
                            cell.SetCellValue(mzs)
                            cell.CellStyle = cellStyleDataFormat0
                        Catch
                        End Try
                        ' Elevation minus depth, each rounded to two places by Round. For example,
                        ' High 12.347 and depth 1.204 give 12.35 - 1.20 = 11.15. A null or
                        ' non-numeric High or depth leaves the result blank.
                        Dim gzmgx As Double = Round(Sbmgd, 2) - Round(mzs, 2)
                        If Not IsNumeric(Dt_kc.Rows(k6)("High")) Or Not IsNumeric(dt3.Rows(k8)("S_Deep")) Then gzmgx = 0
                        ' Column choice by type. Types 1 to 3, 14 to 16 and 28 to 32 use column
                        ' 10, and types 4 to 7 use column 11. Types 8 to 13 and 17 to 27 use
                        ' column 11 when EmBed is one of the six listed values, otherwise column
                        ' 10. A difference of exactly 0 is left blank.
                        If i = 1 Or i = 2 Or i = 3 Then
                            Try
                                If gzmgx <> 0 Then
                                    Dim cell As ICell = currentRow.Cells(10)
                                    cell.SetCellValue(gzmgx)
                                    cell.CellStyle = cellStyleDataFormat0
                                End If
                            Catch
                            End Try
                        ElseIf i = 4 Or i = 5 Or i = 6 Or i = 7 Then
                            Try
                                If gzmgx <> 0 Then
                                    Dim cell As ICell = currentRow.Cells(11)
                                    cell.SetCellValue(gzmgx)
                                    cell.CellStyle = cellStyleDataFormat0
                                End If
                            Catch
                            End Try
                        ElseIf i = 8 Or i = 9 Or i = 10 Or i = 11 Or i = 12 Or i = 13 Then
                            If scf = "方沟" Or scf = "管沟" Or scf = "矩形管沟" Or scf = "圆形管沟" Or scf = "拱形管沟" Or scf = "小管沟" Then
                                Try
                                    If gzmgx <> 0 Then
                                        Dim cell As ICell = currentRow.Cells(11)
                                        cell.SetCellValue(gzmgx)
                                        cell.CellStyle = cellStyleDataFormat0
                                    End If
                                Catch
                                End Try
                            Else
                                Try
                                    If gzmgx <> 0 Then
                                        Dim cell As ICell = currentRow.Cells(10)
                                        cell.SetCellValue(gzmgx)
                                        cell.CellStyle = cellStyleDataFormat0
                                    End If
                                Catch
                                End Try
                            End If
                        ElseIf i = 14 Or i = 15 Or i = 16 Then
                            Try
                                If gzmgx <> 0 Then
                                    Dim cell As ICell = currentRow.Cells(10)
                                    cell.SetCellValue(gzmgx)
                                    cell.CellStyle = cellStyleDataFormat0
                                End If
                            Catch
                            End Try
                        ElseIf i = 17 Or i = 18 Or i = 19 Or i = 20 Or i = 21 Or i = 22 Or i = 23 Or i = 24 Or i = 25 Or i = 26 Or i = 27 Then
                            If scf = "方沟" Or scf = "管沟" Or scf = "矩形管沟" Or scf = "圆形管沟" Or scf = "拱形管沟" Or scf = "小管沟" Then
                                Try
                                    If gzmgx <> 0 Then
                                        Dim cell As ICell = currentRow.Cells(11)
                                        cell.SetCellValue(gzmgx)
                                        cell.CellStyle = cellStyleDataFormat0
                                    End If
                                Catch
                                End Try
                            Else
                                Try
                                    If gzmgx <> 0 Then
                                        Dim cell As ICell = currentRow.Cells(10)
                                        cell.SetCellValue(gzmgx)
                                        cell.CellStyle = cellStyleDataFormat0
                                    End If
                                Catch
                                End Try
                            End If
                        ElseIf i = 28 Or i = 29 Or i = 30 Or i = 31 Or i = 32 Then
                            Try
                                If gzmgx <> 0 Then
                                    Dim cell As ICell = currentRow.Cells(10)
                                    cell.SetCellValue(gzmgx)
                                    cell.CellStyle = cellStyleDataFormat0
                                End If
                            Catch
                            End Try
                        End If
                        ' Cable count goes to column 13 only for types 8 to 13 and 17 to 27.
                        ' Convert.ToInt32 throws on DBNull or non-numeric text, which leaves the
                        ' cell blank, as does a count of 0.
                        If i = 8 Or i = 9 Or i = 10 Or i = 11 Or i = 12 Or i = 13 Or i = 17 Or i = 18 Or i = 19 Or i = 20 Or i = 21 Or i = 22 Or i = 23 Or i = 24 Or i = 25 Or i = 26 Or i = 27 Then
                            Try
                                Dim gdgs As Integer = Convert.ToInt32(dt3.Rows(k8)("CabNum"))
                                If gdgs <> 0 Then
                                    currentRow.Cells(13).SetCellValue(gdgs)
                                End If
                            Catch
                            End Try
                        End If
                        ' Writes "total/used" as text, for example TotalHole 6 and UsedHole 2 give
                        ' "6/2". An empty or non-integer TotalHole throws in Convert and leaves
                        ' the cell blank. A TotalHole of 0 also leaves it blank.
                        If i = 8 Or i = 9 Or i = 10 Or i = 11 Or i = 12 Or i = 13 Or i = 17 Or i = 18 Or i = 19 Or i = 20 Or i = 21 Or i = 22 Or i = 23 Or i = 24 Or i = 25 Or i = 26 Or i = 27 Then
                            Try
                                Dim zkss As String = dt3.Rows(k8)("TotalHole").ToString
                                Dim kyks As String = dt3.Rows(k8)("UsedHole").ToString
                                Dim n As Integer = Convert.ToInt32(zkss)
                                If n <> 0 Then
                                    currentRow.Cells(14).SetCellValue(zkss & "/" & kyks)
                                End If
                            Catch
                            End Try
                        End If
                        ' For types 8 to 13 the Voltage text loses its last two characters, so
                        ' "10kV" becomes "10". Text of three characters or fewer, or a result of
                        ' "0", leaves column 15 blank. Every other type writes HXL unchanged in
                        ' that column.
                        If i = 8 Or i = 9 Or i = 10 Or i = 11 Or i = 12 Or i = 13 Then
                            Dim dypd As String = dt3.Rows(k8)("Voltage").ToString
                            If dypd.Length > 3 Then
                                Dim a As String = dypd.Substring(0, dypd.Length - 2)
                                If a <> "0" Then
                                    currentRow.Cells(15).SetCellValue(a)
                                End If
                            End If
                        Else
                            Dim rjl As String = dt3.Rows(k8)("HXL").ToString
                            currentRow.Cells(15).SetCellValue(rjl)
                        End If
                        Try
                            ' Written as text in the short date format of the current culture, not
                            ' as an Excel date. A null or unparsable Mdate throws and leaves the
                            ' cell blank.
                            Dim dcsj As DateTime = Convert.ToDateTime(dt3.Rows(k8)("Mdate"))
                            Dim PS As String = dcsj.ToShortDateString
                            currentRow.Cells(16).SetCellValue(PS)
                        Catch
                        End Try
                        Dim bz1 As String = Dt_kc.Rows(k6)("Note").ToString
                        currentRow.Cells(17).SetCellValue(bz1)
                        k7 += 1
                        jmgxh += 1
                    Next
                    '写止点
                    sql = "select * from Line where zdh = ? and Flowdir='+' order by S_Point,qdh,ID"
                    ' Incoming pass: lines whose zdh is this point. The row layout matches the
                    ' outgoing pass, except that column 1 holds the start point qdh and the depth
                    ' is E_Deep. These rows follow the outgoing rows.
                    da3 = New OleDbDataAdapter(sql, Con_Access)
                    da3.SelectCommand.Parameters.AddWithValue("@zdh", dh)
                    dt3 = New DataTable
                    da3.Fill(dt3)
                    Dim k9 As Integer
                    For k9 = 0 To dt3.Rows.Count - 1
                        Dim currentRow As IRow = ss.CreateRow(k7)
                        currentRow.HeightInPoints = 14.5
                        Dim j1 As Integer
                        For j1 = 0 To 17
                            currentRow.CreateCell(j1).CellStyle = cellStyle0
                        Next
                        ' jmgxh is not reset between the passes, so an incoming row gets the point
                        ' name only when the point had no outgoing line.
                        If jmgxh = 0 Then
                            currentRow.Cells(0).SetCellValue(dhmc)
                        End If
                        Dim Feature As String = Dt_kc.Rows(k6)("Feature").ToString
                        currentRow.Cells(5).SetCellValue(Feature)
                        Dim Subsid As String = Dt_kc.Rows(k6)("Subsid").ToString
                        currentRow.Cells(6).SetCellValue(Subsid)
                        Dim xjb As Double
                        Try
                            xjb = Dt_kc.Rows(k6)("X")
                            If xjb <> 0 Then
                                Dim cell As ICell = currentRow.Cells(7)
                                cell.SetCellValue(xjb)
                                cell.CellStyle = cellStyleDataFormat0
                            End If
                        Catch
                        End Try
                        Dim yjb As Double
                        Try
                            yjb = Dt_kc.Rows(k6)("Y")
                            If yjb <> 0 Then
                                Dim cell As ICell = currentRow.Cells(8)
                                cell.SetCellValue(yjb)
                                cell.CellStyle = cellStyleDataFormat0
                            End If
                        Catch
                        End Try
                        Dim Smgd As Double = 0
                        Try
                            Smgd = Dt_kc.Rows(k6)("High")
                            If Smgd <> 0 Then
                                Dim cell As ICell = currentRow.Cells(9)
                                cell.SetCellValue(Smgd)
                                cell.CellStyle = cellStyleDataFormat0
                            End If
                        Catch
                        End Try
                        Dim qdh As String = dt3.Rows(k9)("qdh").ToString
                        Dim qdhm As String = qdh
                        If qdh.Length >= 2 AndAlso qdh.Substring(qdh.Length - 2, 1) = "_" Then
                            qdhm = qdh.Substring(0, qdh.Length - 2)
                        End If
                        currentRow.Cells(1).SetCellValue(qdhm)
                        Dim scf As String = dt3.Rows(k9)("EmBed").ToString
                        currentRow.Cells(2).SetCellValue(scf)
                        Dim gzcc As String = dt3.Rows(k9)("Material").ToString
                        currentRow.Cells(3).SetCellValue(gzcc)
                        Dim gz As String = dt3.Rows(k9)("PSize").ToString
                        currentRow.Cells(4).SetCellValue(gz)
                        Dim mzs As Double = 0
                        Try
                            ' Depth at the end of an incoming line. A null value leaves mzs at 0
                            ' and the cell blank, as in the outgoing pass.
                            mzs = dt3.Rows(k9)("E_Deep")
                            Dim cell As ICell = currentRow.Cells(12)
                            cell.SetCellValue(mzs)
                            cell.CellStyle = cellStyleDataFormat0
                        Catch
                        End Try
                        ' Same rounding and numeric check as the outgoing pass, but using E_Deep
                        ' for the depth.
                        Dim gzmgx As Double = Round(Smgd, 2) - Round(mzs, 2)
                        If Not IsNumeric(Dt_kc.Rows(k6)("High")) Or Not IsNumeric(dt3.Rows(k9)("E_Deep")) Then gzmgx = 0
                        If i = 1 Or i = 2 Or i = 3 Then
                            Try
                                If gzmgx <> 0 Then
                                    Dim cell As ICell = currentRow.Cells(10)
                                    cell.SetCellValue(gzmgx)
                                    cell.CellStyle = cellStyleDataFormat0
                                End If
                            Catch
                            End Try
                        ElseIf i = 4 Or i = 5 Or i = 6 Or i = 7 Then
                            Try
                                If gzmgx <> 0 Then
                                    Dim cell As ICell = currentRow.Cells(11)
                                    cell.SetCellValue(gzmgx)
                                    cell.CellStyle = cellStyleDataFormat0
                                End If
                            Catch
                            End Try
                        ElseIf i = 8 Or i = 9 Or i = 10 Or i = 11 Or i = 12 Or i = 13 Then
                            If scf = "方沟" Or scf = "管沟" Or scf = "矩形管沟" Or scf = "圆形管沟" Or scf = "拱形管沟" Or scf = "小管沟" Then
                                Try
                                    If gzmgx <> 0 Then
                                        Dim cell As ICell = currentRow.Cells(11)
                                        cell.SetCellValue(gzmgx)
                                        cell.CellStyle = cellStyleDataFormat0
                                    End If
                                Catch
                                End Try
                            Else
                                Try
                                    If gzmgx <> 0 Then
                                        Dim cell As ICell = currentRow.Cells(10)
                                        cell.SetCellValue(gzmgx)
                                        cell.CellStyle = cellStyleDataFormat0
                                    End If
                                Catch
                                End Try
                            End If
                        ElseIf i = 14 Or i = 15 Or i = 16 Then
                            Try
                                If gzmgx <> 0 Then
                                    Dim cell As ICell = currentRow.Cells(10)
                                    cell.SetCellValue(gzmgx)
                                    cell.CellStyle = cellStyleDataFormat0
                                End If
                            Catch
                            End Try
                        ElseIf i = 17 Or i = 18 Or i = 19 Or i = 20 Or i = 21 Or i = 22 Or i = 23 Or i = 24 Or i = 25 Or i = 26 Or i = 27 Then
                            If scf = "方沟" Or scf = "管沟" Or scf = "矩形管沟" Or scf = "圆形管沟" Or scf = "拱形管沟" Or scf = "小管沟" Then
                                Try
                                    If gzmgx <> 0 Then
                                        Dim cell As ICell = currentRow.Cells(11)
                                        cell.SetCellValue(gzmgx)
                                        cell.CellStyle = cellStyleDataFormat0
                                    End If
                                Catch
                                End Try
                            Else
                                Try
                                    If gzmgx <> 0 Then
                                        Dim cell As ICell = currentRow.Cells(10)
                                        cell.SetCellValue(gzmgx)
                                        cell.CellStyle = cellStyleDataFormat0
                                    End If
                                Catch
                                End Try
                            End If
                        ElseIf i = 28 Or i = 29 Or i = 30 Or i = 31 Or i = 32 Then
                            Try
                                If gzmgx <> 0 Then
                                    Dim cell As ICell = currentRow.Cells(10)
                                    cell.SetCellValue(gzmgx)
                                    cell.CellStyle = cellStyleDataFormat0
                                End If
                            Catch
                            End Try
                        End If
                        If i = 8 Or i = 9 Or i = 10 Or i = 11 Or i = 12 Or i = 13 Or i = 17 Or i = 18 Or i = 19 Or i = 20 Or i = 21 Or i = 22 Or i = 23 Or i = 24 Or i = 25 Or i = 26 Or i = 27 Then
                            Try
                                Dim gdgs As Integer = Convert.ToInt32(dt3.Rows(k9)("CabNum"))
                                If gdgs <> 0 Then
                                    currentRow.Cells(13).SetCellValue(gdgs)
                                End If
                            Catch
                            End Try
                        End If
                        If i = 8 Or i = 9 Or i = 10 Or i = 11 Or i = 12 Or i = 13 Or i = 17 Or i = 18 Or i = 19 Or i = 20 Or i = 21 Or i = 22 Or i = 23 Or i = 24 Or i = 25 Or i = 26 Or i = 27 Then
                            Try
                                Dim zkss As String = dt3.Rows(k9)("TotalHole").ToString
                                Dim kyks As String = dt3.Rows(k9)("UsedHole").ToString
                                Dim n As Integer = Convert.ToInt32(zkss)
                                If n <> 0 Then
                                    currentRow.Cells(14).SetCellValue(zkss & "/" & kyks)
                                End If
                            Catch
                            End Try
                        End If

                        If i = 8 Or i = 9 Or i = 10 Or i = 11 Or i = 12 Or i = 13 Then
                            Dim dypd As String = dt3.Rows(k9)("Voltage").ToString
                            If dypd.Length > 3 Then
                                Dim a As String = dypd.Substring(0, dypd.Length - 2)
                                If a <> "0" Then
                                    currentRow.Cells(15).SetCellValue(a)
                                End If
                            End If
                        Else
                            Dim rjl As String = dt3.Rows(k9)("HXL").ToString
                            currentRow.Cells(15).SetCellValue(rjl)
                        End If
                        Try
                            Dim dcsj As DateTime = Convert.ToDateTime(dt3.Rows(k9)("Mdate"))
                            Dim PS As String = dcsj.ToShortDateString
                            currentRow.Cells(16).SetCellValue(PS)
                        Catch
                        End Try
                        Dim bz1 As String = Dt_kc.Rows(k6)("Note").ToString
                        currentRow.Cells(17).SetCellValue(bz1)
                        k7 += 1
                        jmgxh += 1
                    Next
                    '加处理进度
                    mProgressMeter1.MeterProgress()
                Next
                ' Pads the data to a whole number of 25-row pages with empty bordered rows. For
                ' example, k7 of 56 means 53 rows, 53 mod 25 is 3, and 22 blank rows bring k7 to
                ' 78. When no rows were written, k7 stays 3 and nothing is added.
                kcount = (k7 - 3) Mod 25
                If kcount > 0 Then
                    Dim z As Integer
                    For z = 0 To 25 - kcount - 1
                        Dim currentRow As IRow = ss.CreateRow(k7)
                        currentRow.HeightInPoints = 14.5
                        Dim j As Integer
                        For j = 0 To 17
                            currentRow.CreateCell(j).CellStyle = cellStyle0
                        Next
                        k7 += 1
                    Next
                End If

                ' Stores the padded end row, not the number of lines, so the contents page ranges
                ' count blank padding rows too.
                dihao1.Add(GZname, k7)
                ' Cells(n) on template rows is the nth existing cell, which equals column n only
                ' if the template row has no gaps. Too few cells makes this throw and ends the
                ' export.
                ss.GetRow(0).Cells(0).SetCellValue("测区：" & CHqy)
                ss.GetRow(0).Cells(7).SetCellValue(hkoa)
                ss.GetRow(0).Cells(9).SetCellValue("权属单位：" & belong)
                ss.GetRow(0).Cells(15).SetCellValue("调查日期：" & DCrq)
                ' The footer repeats on every printed page of this type sheet.
                Dim str As String = " 制表：" & TF1 & "               校对：" & jcr & _
                    "               检查：" & xmfzr & "               项目负责人：" & gcmc
                ss.Footer.Left = str
' Target of the jump for types with no points, which skips the padding, the dihao1 entry and the
' header texts.
t:              ''跳出
            Next
            Dim Gxlb As String = ""
            Dim Gxmg As String = ""
            ' The aggregate returns one row even when Point is empty. Both values are then DBNull,
            ' whose ToString gives empty text, leaving only the prefix and "-" in tfh.
            sql = "select max(MapCode) as a, min(MapCode) as b from Point"
            Da_Access = New OleDbDataAdapter(sql, Con_Access)
            Dt_Access = New DataTable
            Da_Access.Fill(Dt_Access)
            If Dt_Access.Rows.Count > 0 Then
                Gxlb = Dt_Access.Rows(0)("a").ToString
                Gxmg = Dt_Access.Rows(0)("b").ToString
            End If
            tfh = "图幅号：" & Gxmg & "-" & Gxlb
            ' The cover, responsibility and contents sheets are found by their template names. A
            ' missing sheet or row throws here and abandons the rest of the export.
            Dim mianze As ISheet = hssfworkbook.GetSheet("封面")
            mianze.GetRow(0).Cells(0).SetCellValue(dwmc)
            mianze.GetRow(4).Cells(0).SetCellValue(tfh)
            mianze.GetRow(6).Cells(0).SetCellValue(zbr)
            mianze.GetRow(8).Cells(0).SetCellValue(zhzp)
            Dim zerb As ISheet = hssfworkbook.GetSheet("责任表")
            zerb.GetRow(0).Cells(0).SetCellValue(dwmc)
            zerb.GetRow(9).Cells(0).SetCellValue("工程负责人：" & gcmc)
            zerb.GetRow(11).Cells(0).SetCellValue("校　　  对：" & jcr)
            zerb.GetRow(13).Cells(0).SetCellValue("检　　  查：" & xmfzr)
            zerb.GetRow(16).Cells(0).SetCellValue(zbr)
            zerb.GetRow(18).Cells(0).SetCellValue(zhzp)
            ' One contents row per entry in dihao1, starting at row 5. The template must already
            ' contain enough rows for every type that was written.
            Dim muluss As ISheet = hssfworkbook.GetSheet("目录")
            muluss.GetRow(3).Cells(2).SetCellValue(tfh)
            Dim dihao2 As Integer = 0
            Dim j2 As Integer
            For j2 = 0 To dihao1.Count - 1
                ' Page range for the contents sheet. jsym is the padded data-row count and qsym is
                ' pages minus one. A stored value of 78 gives jsym 75 and qsym 2, so the first
                ' type covers pages 1-3 and the next starts at 4. A type sheet with no data rows
                ' still takes one page.
                Dim jsym As Integer = dihao1.ElementAt(j2).Value - 3
                Dim qsym As Integer = Math.Max(jsym \ 25 - 1, 0)
                Dim sym As Integer = dihao2 + 1
                Dim eym As Integer = dihao2 + 1 + qsym
                Dim gzmc As String = dihao1.ElementAt(j2).Key
                ' Adds dot leaders by the length of the type name: 7 dots for 2 characters, 5 for
                ' 3, 3 for 4, none otherwise.
                Dim gzcnmc As String = GetCNName(gzmc)
                Dim gzmc1 As String
                If gzcnmc.Length = 2 Then
                    gzmc1 = gzmc & "（" + gzcnmc & "）......."
                ElseIf gzcnmc.Length = 3 Then
                    gzmc1 = gzmc & "（" + gzcnmc & "）....."
                ElseIf gzcnmc.Length = 4 Then
                    gzmc1 = gzmc & "（" + gzcnmc & "）..."
                Else
                    gzmc1 = gzmc & "（" + gzcnmc & "）"
                End If
                muluss.GetRow(j2 + 5).Cells(1).SetCellValue(gzmc1)
                muluss.GetRow(j2 + 5).Cells(2).SetCellValue(".........................................................................")
                muluss.GetRow(j2 + 5).Cells(3).SetCellValue("第" + sym.ToString + "-" + eym.ToString + "页")
                ' Carries the last page of this type forward, so the next type starts on the page
                ' after it.
                dihao2 = eym
            Next

            Try
                ' Index 3 counts sheets after empty type sheets were removed, so which sheet
                ' becomes active depends on which types had data. Sheet 4 is then turned off if
                ' still active. Any error here is ignored.
                hssfworkbook.SetActiveSheet(3)
                If hssfworkbook.GetSheetAt(4).IsActive = True Then
                    hssfworkbook.GetSheetAt(4).SetActive(False)
                End If
            Catch
            End Try
        Catch ex As System.Exception
            ' Blocks the file write and the finish message in Finally, so a partly filled workbook
            ' never replaces the template.
            exportFailed = True
            MsgBox(ex.Message)
        Finally
            Try
                ' Overwrites the template file at mdbFullname with the filled workbook, unless the
                ' export failed. Closing the connections, stopping the meter and the final message
                ' share this Try, so a failed write skips them all silently.
                If Not exportFailed Then
                    ' File.Create truncates the template path, so after a successful run that file
                    ' holds the finished report instead of the blank template.
                    Dim fss As FileStream = File.Create(mdbFullname)
                    hssfworkbook.Write(fss)
                    fss.Close()
                End If

                ' Both connections and the meter are closed here after success or after a failure.
                Con_Access.Close()
                JsdwCon.Close()
                mProgressMeter1.Stop()
                If Not exportFailed Then MsgBox("导出总成果表完毕")
            Catch
            End Try
        End Try
    End Sub
End Class
