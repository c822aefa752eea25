' Builds one Excel workbook per distinct MapCode in the Point table of a caller-chosen Access
' file, each starting from a template copied out of the gxsystem folder under syspath. For each of
' 34 type codes, the matching template sheet gets one row per line joined to each point: first the
' lines leaving the point, then the lines arriving at it. Sheets with no points are removed. A
' second Access file under syspath supplies the owner name shown in each sheet header. The row
' count recorded per sheet drives the page ranges on the contents sheet, while the cover and
' responsibility sheets receive the values passed in through arg.
Imports Autodesk.AutoCAD.Runtime
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports System.IO
Imports NPOI.SS.Util

Partial Public Class PipelineCommands
    Implements IExtensionApplication

    ''' <summary>
    ''' Expects arg to be an Object array of at least eleven items, read by position. Item 0 is the
    ''' output folder and item 1 the Access file holding Point and Line. Items 2 and 3 go after the
    ''' 测区 and 调查日期 header labels. Items 4 to 7 fill the footer names, and items 8 to 10 go onto the
    ''' cover and responsibility sheets.
    ''' </summary>
    Sub ExportSheetWorkbooks(ByVal arg As Object)

        ' If arg is not an Object array, TryCast yields Nothing and the first index throws before
        ' any connection opens; an array shorter than eleven items throws in the same way.
        Dim temparg As Object() = TryCast(arg, Object())
        Dim savepath As String = temparg(0).ToString
        Dim sjbzkpath As String
        Dim szkpath As String = temparg(1).ToString
        Dim cqmc As String = temparg(2).ToString
        Dim tfh As String = ""
        Dim diaochariqi As String = temparg(3).ToString
        Dim data As String
        Dim diaocharen As String = temparg(4).ToString
        Dim jiaodui As String = temparg(5).ToString
        Dim jiancha As String = temparg(6).ToString
        Dim fuzeren As String = temparg(7).ToString
        Dim badw As String = temparg(8).ToString
        Dim shbh As String = temparg(9).ToString
        Dim shrq As String = temparg(10).ToString
        Dim adscon As OleDb.OleDbConnection
        Dim sjbzkcon As OleDb.OleDbConnection
        Dim sql As String
        Dim sjbzkada As OleDb.OleDbDataAdapter
        Dim diaochariqidt As DataTable
        Dim progmeter As ProgressMeter

        adscon = New OleDb.OleDbConnection
        ' The ACE provider is tried first and Jet 4.0 second. If both fail the method shows the
        ' error and returns, before the progress meter starts.
        adscon.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & szkpath
        Try
            adscon.Open()
        Catch
            adscon.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & szkpath
            Try
                adscon.Open()
            Catch ex As System.Exception
                MsgBox(ex.Message)
                Exit Sub
            End Try
        End Try
        ' The lookup database always comes from the fixed gxsystem path under syspath, never from
        ' arg.
        sjbzkpath = syspath & "\gxsystem\GXSJBZK_SZ.mdb"
        sjbzkcon = New OleDb.OleDbConnection
        sjbzkcon.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sjbzkpath
        ' If neither provider opens the lookup file, the data connection is closed and the method
        ' returns with no message shown.
        Try
            sjbzkcon.Open()
        Catch
            sjbzkcon.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sjbzkpath
            Try
                sjbzkcon.Open()
            Catch
                adscon.Close()
                Exit Sub
            End Try
        End Try
        ' This first read of every Point row only sizes the progress meter; the table is not read
        ' again afterwards.
        sql = "select * from Point"

        diaochariqidt = New DataTable
        sjbzkada = New OleDb.OleDbDataAdapter(sql, adscon)
        sjbzkada.Fill(diaochariqidt)
        ' The meter limit is the total number of Point rows across all map codes, and it advances
        ' once per point written further down.
        progmeter = New ProgressMeter
        progmeter.Start("生成分幅成果表")
        progmeter.SetLimit(diaochariqidt.Rows.Count)

        Dim sjbzkada1 As OleDb.OleDbDataAdapter
        Dim sjbzkdt1 As DataTable
        Dim tfindex As Integer
        Dim npoiExcelSaveName As String
        Dim fs As FileStream
        Dim wbg As IWorkbook
        Dim cellStyle_mj As ICellStyle
        Dim cellStyle As ICellStyle
        Dim fmsheet As ISheet
        Dim begintem As Integer
        Dim ssheet As ISheet
        Dim font As IFont
        Dim rowcodes As Dictionary(Of String, Integer)
        Dim qksheet As ISheet
        Dim shounameda As OleDb.OleDbDataAdapter
        Dim shounamedadt As DataTable
        Dim rowxh As Integer
        Dim szada As OleDb.OleDbDataAdapter
        Dim szdadt As DataTable
        Dim shounameszdda1 As OleDb.OleDbDataAdapter
        Dim shounamedt1 As DataTable
        Dim fill1 As Integer
        Dim rem_rows As Integer
        Dim shounameshuju As String
        Dim sheetname As String
        Dim sheet As ISheet
        Dim qddh As String
        Dim i As Integer
        Dim lineda As OleDb.OleDbDataAdapter
        Dim pointdh As String
        Dim shounamedt As DataTable
        Dim qdszkh As String
        Dim zdszkh As String
        Dim j As Integer

        ' Variables without a suffix serve the outgoing-line pass, and the same names ending in 1
        ' serve the incoming-line pass.
        Dim [single] As String
        Dim dt_jcnn As String
        Dim mounttype As String
        Dim h_deep As Double
        Dim pointvalue As Double
        Dim dt_fh As String
        Dim typemodel As String
        Dim b_deep As Double
        Dim note As String
        Dim dt_pipetype As String
        Dim rowdj As IRow
        Dim spec As String
        Dim subsid As String
        Dim inter As String
        Dim tunnelm As String
        Dim sizenote As String
        Dim zdh_szkh As String
        Dim zdh_bt As String
        Dim pointxvalue As Double
        Dim pointjd As ICell
        Dim pointyvalue As Double
        Dim pointwd As ICell
        Dim pointdm As ICell
        Dim u_b_deep As ICell
        Dim zm_deep As ICell
        Dim gm_deep As ICell
        Dim gg_deep As ICell
        Dim fg_deep As ICell
        Dim qb_deep As ICell
        Dim dlgg_deep As ICell
        Dim dlfg_deep As ICell
        Dim bl_deep As ICell
        Dim cabnum As Integer
        Dim holenum As Integer
        Dim pipehole As String
        Dim usedhole As String
        Dim validvoltage As String
        Dim voltagedsc As String
        Dim hxl As String
        Dim mdate As String

        Dim single1 As String
        Dim dt_jcnn1 As String
        Dim mounttype1 As String
        Dim h_deep1 As Double
        Dim pointvalue1 As Double
        Dim dt_fh1 As String
        Dim typemodel1 As String
        Dim e_deep As Double
        Dim note1 As String
        Dim dt_pipetype1 As String
        Dim rowdj1 As IRow
        Dim spec1 As String
        Dim subsid1 As String
        Dim inter1 As String
        Dim tunnelm1 As String
        Dim sizenote1 As String
        Dim qdh_szkh As String
        Dim qdh_bt As String
        Dim pointxvalue1 As Double
        Dim pointjd1 As ICell
        Dim pointyvalue1 As Double
        Dim pointwd1 As ICell
        Dim pointdm1 As ICell
        Dim u_u_deep1 As ICell
        Dim zm_deep1 As ICell
        Dim gm_deep1 As ICell
        Dim gg_deep1 As ICell
        Dim fg_deep1 As ICell
        Dim qb_deep1 As ICell
        Dim dlgg_deep1 As ICell
        Dim dlfg_deep1 As ICell
        Dim bl_deep1 As ICell
        Dim cabnum1 As Integer
        Dim holenum1 As Integer
        Dim pipehole1 As String
        Dim usedhole1 As String
        Dim validvoltage1 As String
        Dim voltagedsc1 As String
        Dim hxl1 As String
        Dim mdate1 As String

        Dim addrows As Integer
        Dim rowdj2 As IRow
        Dim currentPages As Integer
        Dim CNName As String
        Dim end_page As Integer
        Dim rowi As Integer
        Dim pages As Integer
        Dim begin_page As Integer
        Dim sameinscodes As String
        Dim outputString As String
        Dim outfs As FileStream
        ' An exception that escapes the per-workbook Try, such as a failed template copy, ends the
        ' loop over map codes. The remaining codes are skipped and control goes straight to the
        ' cleanup at the end.
        Try
            sql = "select distinct MapCode from Point"

            sjbzkdt1 = New DataTable
            sjbzkada1 = New OleDb.OleDbDataAdapter(sql, adscon)
            sjbzkada1.Fill(sjbzkdt1)

            ' One workbook is produced per distinct MapCode, and the MapCode text itself becomes
            ' the file name inside the save folder.
            For tfindex = 0 To sjbzkdt1.Rows.Count - 1
                tfh = sjbzkdt1.Rows(tfindex).Item("MapCode").ToString
                npoiExcelSaveName = savepath & "\" & tfh & ".xls"
                '如果目标文件夹下已经有同名文件那么删除这个文件
                If File.Exists(npoiExcelSaveName) = True Then
                    File.Delete(npoiExcelSaveName)
                End If
                ' Every workbook starts from a fresh template copy, so nothing from an earlier
                ' export at the same path survives.
                File.Copy(syspath & "\gxsystem\cgbmb1.xls", npoiExcelSaveName, True)
                ' The whole workbook is loaded into memory and the stream closed at once, which
                ' frees the file so the Finally block can recreate it at the same path.
                fs = File.OpenRead(npoiExcelSaveName)
                wbg = New HSSFWorkbook(fs)
                fs.Close()
                ' Errors inside this block are shown in a message box, but the Finally block still
                ' writes the workbook, so a partly filled file is left on disk.
                Try
                    ' Both styles share one 9-point font. cellStyle adds a two-decimal number
                    ' format and is applied only to coordinates, ground level, depths and computed
                    ' elevations.
                    font = wbg.CreateFont()
                    font.FontHeightInPoints = 9
                    font.FontName = "宋体"
                    cellStyle = wbg.CreateCellStyle()
                    cellStyle.SetFont(font)
                    cellStyle.VerticalAlignment = VerticalAlignment.Center
                    cellStyle.Alignment = HorizontalAlignment.Center
                    cellStyle.DataFormat = HSSFDataFormat.GetBuiltinFormat("0.00")
                    cellStyle.BorderBottom = BorderStyle.Thin
                    cellStyle.BorderLeft = BorderStyle.Thin
                    cellStyle.BorderRight = BorderStyle.Thin
                    cellStyle.BorderTop = BorderStyle.Thin
                    cellStyle.ShrinkToFit = True
                    ' cellStyle_mj has borders and centring but no number format; every created
                    ' cell starts with it, including the padding rows.
                    cellStyle_mj = wbg.CreateCellStyle()
                    cellStyle_mj.SetFont(font)
                    cellStyle_mj.VerticalAlignment = VerticalAlignment.Center
                    cellStyle_mj.Alignment = HorizontalAlignment.Center
                    cellStyle_mj.BorderBottom = BorderStyle.Thin
                    cellStyle_mj.BorderLeft = BorderStyle.Thin
                    cellStyle_mj.BorderRight = BorderStyle.Thin
                    cellStyle_mj.BorderTop = BorderStyle.Thin
                    cellStyle_mj.ShrinkToFit = True
                    ' rowcodes maps each kept sheet name to its next free row index after padding,
                    ' and the contents sheet reads it back to number pages.
                    rowcodes = New Dictionary(Of String, Integer)

                    ' GetPipeTypeCode turns each index from 1 to 34 into the string used both as
                    ' the Point.Type filter and as the template sheet name. The numeric ranges
                    ' further down choose columns by this same index.
                    For fill1 = 1 To 34
                        sheetname = GetPipeTypeCode(fill1)
                        ' OLE DB parameters bind by position, so the AddWithValue calls must
                        ' follow the order of the question marks: Type first, then MapCode.
                        sql = "select * from Point where Type = ? and MapCode = ? order by Exp_No,PXDH,DH"
                        szdadt = New DataTable
                        szada = New OleDb.OleDbDataAdapter(sql, adscon)
                        szada.SelectCommand.Parameters.AddWithValue("@Type", sheetname)
                        szada.SelectCommand.Parameters.AddWithValue("@MapCode", tfh)
                        szada.Fill(szdadt)
                        ' Types with no points for this map code have their sheet removed, so the
                        ' finished workbook keeps only populated type sheets.
                        sheet = wbg.GetSheet(sheetname)

                        If szdadt.Rows.Count = 0 Then
                            wbg.RemoveSheetAt(wbg.GetSheetIndex(sheet))
                        Else
                            ' Rows 0 to 2 across columns 0 to 24 repeat on every printed page,
                            ' which is why data writing starts at row 3.
                            sheet.RepeatingRows = New CellRangeAddress(0, 2, 0, 24)
                            shounameshuju = ""
                            ' The owner code comes from the first point of this type and map code,
                            ' in PXDH then DH order, whose Belong is not empty, not null and not
                            ' the literal value excluded in the SQL.
                            sql = "select * from Point where Type = ? and MapCode = ? and (Belong<>'' and Belong is not null and Belong<>'无') order by PXDH,DH"

                            shounameda = New OleDb.OleDbDataAdapter(sql, adscon)
                            shounameda.SelectCommand.Parameters.AddWithValue("@Type", sheetname)
                            shounameda.SelectCommand.Parameters.AddWithValue("@MapCode", tfh)
                            shounamedadt = New DataTable
                            shounameda.Fill(shounamedadt)
                            ' Only the first matching row is read; points of the same sheet with a
                            ' different Belong do not change the header.
                            If shounamedadt.Rows.Count > 0 Then
                                shounameshuju = shounamedadt.Rows(0).Item("Belong").ToString
                            End If
                            shounameda.Dispose()
                            shounamedadt.Dispose()

                            ' The code is looked up in jsunit of the second database. On a match,
                            ' mingcheng replaces it; otherwise the raw code, or an empty string,
                            ' goes into the header.
                            sql = "select * from jsunit where bm = ?"
                            shounameszdda1 = New OleDb.OleDbDataAdapter(sql, sjbzkcon)
                            shounameszdda1.SelectCommand.Parameters.AddWithValue("@bm", shounameshuju)
                            shounamedt1 = New DataTable
                            shounameszdda1.Fill(shounamedt1)
                            If shounamedt1.Rows.Count > 0 Then
                                shounameshuju = shounamedt1.Rows(0).Item("mingcheng").ToString
                            End If

                            ' rowxh is the next sheet row to write and carries across all points
                            ' of this sheet, through both line passes.
                            rowxh = 3
                            ' Points are visited in Exp_No, PXDH, DH order. A point joined to no
                            ' line produces no row at all, since rows are only created inside the
                            ' two line loops.
                            For j = 0 To szdadt.Rows.Count - 1

                                pointdh = szdadt.Rows(j).Item("dh").ToString
                                qddh = pointdh
                                ' A number whose second-to-last character is "_" loses its last
                                ' two characters, so "JS12_1" becomes "JS12". A dh shorter than two
                                ' characters is kept as it is.
                                If pointdh.Length >= 2 AndAlso pointdh.Substring(pointdh.Length - 2, 1) = "_" Then
                                    qddh = pointdh.Substring(0, pointdh.Length - 2)
                                End If
                                ' Column 1 holds a shortened code: an Exp_No of eight or more
                                ' characters becomes its first two plus its last six, so
                                ' "GX12345678" gives "GX345678". A shorter Exp_No falls back to
                                ' the full dh.
                                zdszkh = szdadt.Rows(j).Item("Exp_No").ToString
                                qdszkh = ""
                                If zdszkh.Length < 8 Then
                                    qdszkh = pointdh
                                Else
                                    qdszkh = zdszkh.Substring(0, 2) & zdszkh.Substring(zdszkh.Length - 6)
                                End If
                                ' i counts rows written for the current point across both passes
                                ' and is not reset between them. As a result, the point number and
                                ' code appear only on the point's first row, whether that row is
                                ' outgoing or incoming.
                                i = 0
                                ' Outgoing pass: each line with Flowdir '+' whose qdh is this
                                ' point becomes one row, ordered by E_Point, zdh, ID.
                                sql = "select * from Line where qdh = ? and Flowdir='+' order by E_Point,zdh,ID"

                                lineda = New OleDb.OleDbDataAdapter(sql, adscon)
                                lineda.SelectCommand.Parameters.AddWithValue("@qdh", pointdh)
                                shounamedt = New DataTable
                                ' Each Fill gets a fresh table held in shounamedt; the incoming
                                ' pass reuses the variable for its own query.
                                lineda.Fill(shounamedt)
                                For k As Integer = 0 To shounamedt.Rows.Count - 1
                                    ' All 25 cells are created in column order, so Cells(n)
                                    ' addresses column n in every write that follows.
                                    rowdj = sheet.CreateRow(rowxh)
                                    rowdj.HeightInPoints = 14.5
                                    For cc As Integer = 0 To 24
                                        rowdj.CreateCell(cc).CellStyle = cellStyle_mj
                                    Next
                                    If i = 0 Then

                                        ' Columns 0 and 1 are filled only on a point's first row,
                                        ' so several rows of one point read as a single block.
                                        rowdj.Cells(0).SetCellValue(qddh)
                                        rowdj.Cells(1).SetCellValue(qdszkh)
                                    End If

                                    ' Columns 6 to 10 and 19 to 24 repeat the point's own
                                    ' attributes on every row belonging to that point.
                                    mounttype = szdadt.Rows(j).Item("Feature").ToString
                                    rowdj.Cells(6).SetCellValue(mounttype)

                                    subsid = szdadt.Rows(j).Item("Subsid").ToString
                                    rowdj.Cells(7).SetCellValue(subsid)

                                    ' A zero coordinate leaves the cell blank, and a value CDbl
                                    ' cannot convert is skipped by the empty Catch; High below
                                    ' follows the same rule.
                                    Try
                                        pointxvalue = CDbl(szdadt.Rows(j).Item("X"))
                                        If pointxvalue <> 0 Then
                                            pointjd = rowdj.Cells(8)
                                            pointjd.SetCellValue(pointxvalue)
                                            pointjd.CellStyle = cellStyle
                                        End If
                                    Catch

                                    End Try

                                    Try
                                        pointyvalue = CDbl(szdadt.Rows(j).Item("Y"))
                                        If pointyvalue <> 0 Then
                                            pointwd = rowdj.Cells(9)
                                            pointwd.SetCellValue(pointyvalue)
                                            pointwd.CellStyle = cellStyle
                                        End If
                                    Catch

                                    End Try

                                    ' pointvalue is reset so that a High which fails to convert
                                    ' leaves 0 for this row rather than the previous point's
                                    ' value.
                                    pointvalue = 0.0
                                    Try
                                        pointvalue = CDbl(szdadt.Rows(j).Item("High"))
                                        If pointvalue <> 0 Then
                                            pointdm = rowdj.Cells(10)
                                            pointdm.SetCellValue(pointvalue)
                                            pointdm.CellStyle = cellStyle
                                        End If
                                    Catch

                                    End Try

                                    tunnelm = szdadt.Rows(j).Item("WellShape").ToString
                                    rowdj.Cells(19).SetCellValue(tunnelm)

                                    inter = szdadt.Rows(j).Item("WellMaterial").ToString
                                    rowdj.Cells(20).SetCellValue(inter)

                                    sizenote = szdadt.Rows(j).Item("WellSize").ToString
                                    rowdj.Cells(21).SetCellValue(sizenote)

                                    spec = szdadt.Rows(j).Item("Spec").ToString
                                    rowdj.Cells(22).SetCellValue(spec)

                                    typemodel = szdadt.Rows(j).Item("Model").ToString
                                    rowdj.Cells(23).SetCellValue(typemodel)

                                    [single] = szdadt.Rows(j).Item("Interface").ToString
                                    rowdj.Cells(24).SetCellValue([single])

                                    ' Column 2 shows the line's far end: E_Point shortened like
                                    ' Exp_No when it has eight or more characters, otherwise the
                                    ' line's zdh.
                                    zdh_bt = shounamedt.Rows(k).Item("E_Point").ToString
                                    zdh_szkh = ""
                                    If zdh_bt.Length < 8 Then
                                        zdh_szkh = shounamedt.Rows(k).Item("zdh").ToString
                                    Else
                                        zdh_szkh = zdh_bt.Substring(0, 2) & zdh_bt.Substring(zdh_bt.Length - 6)
                                    End If
                                    rowdj.Cells(2).SetCellValue(zdh_szkh)

                                    ' EmBed is kept in dt_jcnn because, besides column 3, it also
                                    ' chooses the elevation column for some types below.
                                    dt_jcnn = shounamedt.Rows(k).Item("EmBed").ToString
                                    rowdj.Cells(3).SetCellValue(dt_jcnn)

                                    dt_fh = shounamedt.Rows(k).Item("Material").ToString
                                    rowdj.Cells(4).SetCellValue(dt_fh)

                                    dt_pipetype = shounamedt.Rows(k).Item("PSize").ToString
                                    rowdj.Cells(5).SetCellValue(dt_pipetype)

                                    ' S_Deep is used because this point is the line's qdh. It goes
                                    ' to column 13 whenever it converts, even as 0; on failure
                                    ' b_deep stays 0.
                                    b_deep = 0.0
                                    Try
                                        b_deep = CDbl(shounamedt.Rows(k).Item("S_Deep"))
                                        u_b_deep = rowdj.Cells(13)
                                        u_b_deep.SetCellValue(b_deep)
                                        u_b_deep.CellStyle = cellStyle
                                    Catch

                                    End Try

                                    ' Both values are rounded to two places before subtracting, so
                                    ' the cell shows the difference of the printed figures. For
                                    ' example, High 45.678 and depth 1.2 give 45.68 - 1.20 =
                                    ' 44.48. If High or the depth failed to parse, no elevation is
                                    ' written.
                                    h_deep = Round(pointvalue, 2) - Round(b_deep, 2)
                                    ' VB's Or evaluates both sides, so both IsNumeric checks
                                    ' always run. Either one failing forces 0, and a zero
                                    ' elevation, forced or real, is never written in any branch
                                    ' below.
                                    If Not IsNumeric(szdadt.Rows(j).Item("High")) Or Not IsNumeric(shounamedt.Rows(k).Item("S_Deep")) Then h_deep = 0

                                    ' Columns by index: 1–3, 14–16 and 26–32 use column 11, and
                                    ' 4–7 use column 12. For 8–13 and 17–25, the six listed EmBed
                                    ' values send the elevation to column 12 and any other EmBed
                                    ' sends it to column 11.
                                    If fill1 = 1 Or fill1 = 2 Or fill1 = 3 Then
                                        Try
                                            If h_deep <> 0 Then
                                                zm_deep = rowdj.Cells(11)
                                                zm_deep.SetCellValue(h_deep)
                                                zm_deep.CellStyle = cellStyle
                                            End If
                                        Catch

                                        End Try

                                    ElseIf fill1 = 4 Or fill1 = 5 Or fill1 = 6 Or fill1 = 7 Then
                                        Try
                                            If h_deep <> 0 Then
                                                gm_deep = rowdj.Cells(12)
                                                gm_deep.SetCellValue(h_deep)
                                                gm_deep.CellStyle = cellStyle
                                            End If
                                        Catch

                                        End Try

                                    Else
                                        If fill1 = 8 Or fill1 = 9 Or fill1 = 10 Or fill1 = 11 Or fill1 = 12 Or fill1 = 13 Then
                                            If dt_jcnn = "方沟" Or dt_jcnn = "管沟" Or dt_jcnn = "矩形管沟" Or dt_jcnn = "圆形管沟" Or dt_jcnn = "拱形管沟" Or dt_jcnn = "小管沟" Then
                                                Try
                                                    If h_deep <> 0 Then
                                                        gg_deep = rowdj.Cells(12)
                                                        gg_deep.SetCellValue(h_deep)
                                                        gg_deep.CellStyle = cellStyle
                                                    End If
                                                Catch

                                                End Try
                                            Else
                                                Try
                                                    If h_deep <> 0 Then
                                                        fg_deep = rowdj.Cells(11)
                                                        fg_deep.SetCellValue(h_deep)
                                                        fg_deep.CellStyle = cellStyle
                                                    End If
                                                Catch

                                                End Try

                                            End If
                                        Else
                                            If fill1 = 14 Or fill1 = 15 Or fill1 = 16 Then
                                                Try
                                                    If h_deep <> 0 Then
                                                        qb_deep = rowdj.Cells(11)
                                                        qb_deep.SetCellValue(h_deep)
                                                        qb_deep.CellStyle = cellStyle
                                                    End If
                                                Catch

                                                End Try

                                            Else
                                                If fill1 = 17 Or fill1 = 18 Or fill1 = 19 Or fill1 = 20 Or fill1 = 21 Or fill1 = 22 Or fill1 = 23 Or fill1 = 24 Or fill1 = 25 Then
                                                    If dt_jcnn = "方沟" Or dt_jcnn = "管沟" Or dt_jcnn = "矩形管沟" Or dt_jcnn = "圆形管沟" Or dt_jcnn = "拱形管沟" Or dt_jcnn = "小管沟" Then
                                                        Try
                                                            If h_deep <> 0 Then
                                                                dlgg_deep = rowdj.Cells(12)
                                                                dlgg_deep.SetCellValue(h_deep)
                                                                dlgg_deep.CellStyle = cellStyle
                                                            End If
                                                        Catch

                                                        End Try
                                                    Else
                                                        Try
                                                            If h_deep <> 0 Then
                                                                dlfg_deep = rowdj.Cells(11)
                                                                dlfg_deep.SetCellValue(h_deep)
                                                                dlfg_deep.CellStyle = cellStyle
                                                            End If
                                                        Catch

                                                        End Try
                                                    End If

                                                Else
                                                    ' Indices 33 and 34 match none of these branches, so
                                                    ' their sheets never receive an elevation.
                                                    If fill1 = 26 Or fill1 = 27 Or fill1 = 28 Or fill1 = 29 Or fill1 = 30 Or fill1 = 31 Or fill1 = 32 Then
                                                        Try
                                                            If h_deep <> 0 Then
                                                                bl_deep = rowdj.Cells(11)
                                                                bl_deep.SetCellValue(h_deep)
                                                                bl_deep.CellStyle = cellStyle
                                                            End If
                                                        Catch

                                                        End Try

                                                    End If

                                                End If

                                            End If

                                        End If

                                    End If

                                    ' Cable count and hole counts apply only to indices 8–13 and
                                    ' 17–25. A CabNum of 0, or one that does not convert, leaves
                                    ' column 14 blank.
                                    If fill1 = 8 Or fill1 = 9 Or fill1 = 10 Or fill1 = 11 Or fill1 = 12 Or fill1 = 13 Or fill1 = 17 Or fill1 = 18 Or fill1 = 19 Or fill1 = 20 Or fill1 = 21 Or fill1 = 22 Or fill1 = 23 Or fill1 = 24 Or fill1 = 25 Then
                                        Try
                                            cabnum = Convert.ToInt32(shounamedt.Rows(k).Item("CabNum"))
                                            If cabnum <> 0 Then
                                                rowdj.Cells(14).SetCellValue(cabnum)
                                            End If
                                        Catch

                                        End Try
                                    End If

                                    If fill1 = 8 Or fill1 = 9 Or fill1 = 10 Or fill1 = 11 Or fill1 = 12 Or fill1 = 13 Or fill1 = 17 Or fill1 = 18 Or fill1 = 19 Or fill1 = 20 Or fill1 = 21 Or fill1 = 22 Or fill1 = 23 Or fill1 = 24 Or fill1 = 25 Then

                                        Try
                                            pipehole = shounamedt.Rows(k).Item("TotalHole").ToString
                                            usedhole = shounamedt.Rows(k).Item("UsedHole").ToString
                                            ' TotalHole must convert to a nonzero integer; column
                                            ' 15 then shows total and used joined by a slash, so 6
                                            ' and 2 give "6/2". UsedHole is written as text
                                            ' without any check.
                                            holenum = Convert.ToInt32(pipehole)
                                            If holenum <> 0 Then
                                                rowdj.Cells(15).SetCellValue(pipehole & "/" & usedhole)
                                            End If

                                        Catch

                                        End Try
                                    End If

                                    ' Column 16 holds Voltage for indices 8–13 and HXL for all
                                    ' others. Voltage text longer than three characters loses its
                                    ' last two, so "1000" gives "10". A result of "0", or a text
                                    ' of three characters or fewer, leaves the cell blank.
                                    If fill1 = 8 Or fill1 = 9 Or fill1 = 10 Or fill1 = 11 Or fill1 = 12 Or fill1 = 13 Then

                                        validvoltage = shounamedt.Rows(k).Item("Voltage").ToString
                                        If validvoltage.Length > 3 Then
                                            voltagedsc = validvoltage.Substring(0, validvoltage.Length - 2)
                                            If voltagedsc <> "0" Then
                                                rowdj.Cells(16).SetCellValue(voltagedsc)
                                            End If

                                        End If
                                    Else
                                        hxl = shounamedt.Rows(k).Item("HXL").ToString
                                        rowdj.Cells(16).SetCellValue(hxl)
                                    End If

                                    Try
                                        ' Mdate is converted with the current culture and written
                                        ' as a short date string, so the cell holds text rather
                                        ' than an Excel date; a value that does not convert leaves
                                        ' it blank.
                                        mdate = Convert.ToDateTime(shounamedt.Rows(k).Item("Mdate")).ToShortDateString
                                        rowdj.Cells(17).SetCellValue(mdate)
                                    Catch

                                    End Try

                                    note = shounamedt.Rows(k).Item("Note").ToString
                                    rowdj.Cells(18).SetCellValue(note)

                                    rowxh = rowxh + 1
                                    i = i + 1

                                Next

                                ' Incoming pass: lines whose zdh is this point, ordered by
                                ' S_Point, qdh, ID, are appended below the point's outgoing rows.
                                ' Apart from the line end and depth noted here, each row is filled
                                ' as in the outgoing pass.
                                sql = "select * from Line where zdh = ? and Flowdir='+' order by S_Point,qdh,ID"
                                'set 起端
                                lineda = New OleDb.OleDbDataAdapter(sql, adscon)
                                lineda.SelectCommand.Parameters.AddWithValue("@zdh", pointdh)
                                shounamedt = New DataTable
                                lineda.Fill(shounamedt)
                                For k As Integer = 0 To shounamedt.Rows.Count - 1
                                    rowdj1 = sheet.CreateRow(rowxh)
                                    rowdj1.HeightInPoints = 14.5
                                    For cc As Integer = 0 To 24
                                        rowdj1.CreateCell(cc).CellStyle = cellStyle_mj
                                    Next
                                    If i = 0 Then

                                        rowdj1.Cells(0).SetCellValue(qddh)
                                        rowdj1.Cells(1).SetCellValue(qdszkh)
                                    End If

                                    mounttype1 = szdadt.Rows(j).Item("Feature").ToString
                                    rowdj1.Cells(6).SetCellValue(mounttype1)

                                    subsid1 = szdadt.Rows(j).Item("Subsid").ToString
                                    rowdj1.Cells(7).SetCellValue(subsid1)

                                    Try
                                        pointxvalue1 = CDbl(szdadt.Rows(j).Item("X"))
                                        If pointxvalue1 <> 0 Then
                                            pointjd1 = rowdj1.Cells(8)
                                            pointjd1.SetCellValue(pointxvalue1)
                                            pointjd1.CellStyle = cellStyle
                                        End If
                                    Catch

                                    End Try

                                    Try
                                        pointyvalue1 = CDbl(szdadt.Rows(j).Item("Y"))
                                        If pointyvalue1 <> 0 Then
                                            pointwd1 = rowdj1.Cells(9)
                                            pointwd1.SetCellValue(pointyvalue1)
                                            pointwd1.CellStyle = cellStyle
                                        End If
                                    Catch

                                    End Try

                                    pointvalue1 = 0.0
                                    Try
                                        pointvalue1 = CDbl(szdadt.Rows(j).Item("High"))
                                        If pointvalue1 <> 0 Then
                                            pointdm1 = rowdj1.Cells(10)
                                            pointdm1.SetCellValue(pointvalue1)
                                            pointdm1.CellStyle = cellStyle
                                        End If
                                    Catch

                                    End Try

                                    tunnelm1 = szdadt.Rows(j).Item("WellShape").ToString
                                    rowdj1.Cells(19).SetCellValue(tunnelm1)

                                    inter1 = szdadt.Rows(j).Item("WellMaterial").ToString
                                    rowdj1.Cells(20).SetCellValue(inter1)

                                    sizenote1 = szdadt.Rows(j).Item("WellSize").ToString
                                    rowdj1.Cells(21).SetCellValue(sizenote1)

                                    spec1 = szdadt.Rows(j).Item("Spec").ToString
                                    rowdj1.Cells(22).SetCellValue(spec1)

                                    typemodel1 = szdadt.Rows(j).Item("Model").ToString
                                    rowdj1.Cells(23).SetCellValue(typemodel1)

                                    single1 = szdadt.Rows(j).Item("Interface").ToString
                                    rowdj1.Cells(24).SetCellValue(single1)

                                    ' Column 2 now shows the line's other end: S_Point shortened
                                    ' as before, or the line's qdh.
                                    qdh_bt = shounamedt.Rows(k).Item("S_Point").ToString
                                    qdh_szkh = ""
                                    If qdh_bt.Length < 8 Then
                                        qdh_szkh = shounamedt.Rows(k).Item("qdh").ToString
                                    Else
                                        qdh_szkh = qdh_bt.Substring(0, 2) & qdh_bt.Substring(qdh_bt.Length - 6)
                                    End If
                                    rowdj1.Cells(2).SetCellValue(qdh_szkh)

                                    dt_jcnn1 = shounamedt.Rows(k).Item("EmBed").ToString
                                    rowdj1.Cells(3).SetCellValue(dt_jcnn1)

                                    dt_fh1 = shounamedt.Rows(k).Item("Material").ToString
                                    rowdj1.Cells(4).SetCellValue(dt_fh1)

                                    dt_pipetype1 = shounamedt.Rows(k).Item("PSize").ToString
                                    rowdj1.Cells(5).SetCellValue(dt_pipetype1)

                                    ' E_Deep replaces S_Deep because this point is the line's zdh;
                                    ' it feeds both column 13 and the elevation computed next.
                                    e_deep = 0.0
                                    Try
                                        e_deep = CDbl(shounamedt.Rows(k).Item("E_Deep"))
                                        u_u_deep1 = rowdj1.Cells(13)
                                        u_u_deep1.SetCellValue(e_deep)
                                        u_u_deep1.CellStyle = cellStyle
                                    Catch

                                    End Try

                                    h_deep1 = Round(pointvalue1, 2) - Round(e_deep, 2)
                                    ' The zeroing rule is the same as in the outgoing pass, but it
                                    ' tests E_Deep instead of S_Deep.
                                    If Not IsNumeric(szdadt.Rows(j).Item("High")) Or Not IsNumeric(shounamedt.Rows(k).Item("E_Deep")) Then h_deep1 = 0

                                    ' The elevation column follows the same index and EmBed rules
                                    ' as the outgoing pass, with indices 33 and 34 again left
                                    ' without one.
                                    If fill1 = 1 Or fill1 = 2 Or fill1 = 3 Then
                                        Try
                                            If h_deep1 <> 0 Then
                                                zm_deep1 = rowdj1.Cells(11)
                                                zm_deep1.SetCellValue(h_deep1)
                                                zm_deep1.CellStyle = cellStyle
                                            End If
                                        Catch

                                        End Try

                                    ElseIf fill1 = 4 Or fill1 = 5 Or fill1 = 6 Or fill1 = 7 Then
                                        Try
                                            If h_deep1 <> 0 Then
                                                gm_deep1 = rowdj1.Cells(12)
                                                gm_deep1.SetCellValue(h_deep1)
                                                gm_deep1.CellStyle = cellStyle
                                            End If
                                        Catch

                                        End Try

                                    Else
                                        If fill1 = 8 Or fill1 = 9 Or fill1 = 10 Or fill1 = 11 Or fill1 = 12 Or fill1 = 13 Then
                                            If dt_jcnn1 = "方沟" Or dt_jcnn1 = "管沟" Or dt_jcnn1 = "矩形管沟" Or dt_jcnn1 = "圆形管沟" Or dt_jcnn1 = "拱形管沟" Or dt_jcnn1 = "小管沟" Then
                                                Try
                                                    If h_deep1 <> 0 Then
                                                        gg_deep1 = rowdj1.Cells(12)
                                                        gg_deep1.SetCellValue(h_deep1)
                                                        gg_deep1.CellStyle = cellStyle
                                                    End If
                                                Catch

                                                End Try
                                            Else
                                                Try
                                                    If h_deep1 <> 0 Then
                                                        fg_deep1 = rowdj1.Cells(11)
                                                        fg_deep1.SetCellValue(h_deep1)
                                                        fg_deep1.CellStyle = cellStyle
                                                    End If
                                                Catch

                                                End Try

                                            End If
                                        Else
                                            If fill1 = 14 Or fill1 = 15 Or fill1 = 16 Then
                                                Try
                                                    If h_deep1 <> 0 Then
                                                        qb_deep1 = rowdj1.Cells(11)
                                                        qb_deep1.SetCellValue(h_deep1)
                                                        qb_deep1.CellStyle = cellStyle
                                                    End If
                                                Catch

                                                End Try

                                            Else
                                                If fill1 = 17 Or fill1 = 18 Or fill1 = 19 Or fill1 = 20 Or fill1 = 21 Or fill1 = 22 Or fill1 = 23 Or fill1 = 24 Or fill1 = 25 Then
                                                    If dt_jcnn1 = "方沟" Or dt_jcnn1 = "管沟" Or dt_jcnn1 = "矩形管沟" Or dt_jcnn1 = "圆形管沟" Or dt_jcnn1 = "拱形管沟" Or dt_jcnn1 = "小管沟" Then
                                                        Try
                                                            If h_deep1 <> 0 Then
                                                                dlgg_deep1 = rowdj1.Cells(12)
                                                                dlgg_deep1.SetCellValue(h_deep1)
                                                                dlgg_deep1.CellStyle = cellStyle
                                                            End If
                                                        Catch

                                                        End Try
                                                    Else
                                                        Try
                                                            If h_deep1 <> 0 Then
                                                                dlfg_deep1 = rowdj1.Cells(11)
                                                                dlfg_deep1.SetCellValue(h_deep1)
                                                                dlfg_deep1.CellStyle = cellStyle
                                                            End If
                                                        Catch

                                                        End Try
                                                    End If

                                                Else
                                                    If fill1 = 26 Or fill1 = 27 Or fill1 = 28 Or fill1 = 29 Or fill1 = 30 Or fill1 = 31 Or fill1 = 32 Then
                                                        Try
                                                            If h_deep1 <> 0 Then
                                                                bl_deep1 = rowdj1.Cells(11)
                                                                bl_deep1.SetCellValue(h_deep1)
                                                                bl_deep1.CellStyle = cellStyle
                                                            End If
                                                        Catch

                                                        End Try

                                                    End If

                                                End If

                                            End If

                                        End If

                                    End If

                                    If fill1 = 8 Or fill1 = 9 Or fill1 = 10 Or fill1 = 11 Or fill1 = 12 Or fill1 = 13 Or fill1 = 17 Or fill1 = 18 Or fill1 = 19 Or fill1 = 20 Or fill1 = 21 Or fill1 = 22 Or fill1 = 23 Or fill1 = 24 Or fill1 = 25 Then
                                        Try
                                            cabnum1 = Convert.ToInt32(shounamedt.Rows(k).Item("CabNum"))
                                            If cabnum1 <> 0 Then
                                                rowdj1.Cells(14).SetCellValue(cabnum1)
                                            End If
                                        Catch

                                        End Try
                                    End If

                                    If fill1 = 8 Or fill1 = 9 Or fill1 = 10 Or fill1 = 11 Or fill1 = 12 Or fill1 = 13 Or fill1 = 17 Or fill1 = 18 Or fill1 = 19 Or fill1 = 20 Or fill1 = 21 Or fill1 = 22 Or fill1 = 23 Or fill1 = 24 Or fill1 = 25 Then

                                        Try
                                            pipehole1 = shounamedt.Rows(k).Item("TotalHole").ToString
                                            usedhole1 = shounamedt.Rows(k).Item("UsedHole").ToString
                                            holenum1 = Convert.ToInt32(pipehole1)
                                            If holenum1 <> 0 Then
                                                rowdj1.Cells(15).SetCellValue(pipehole1 & "/" & usedhole1)
                                            End If

                                        Catch

                                        End Try
                                    End If

                                    If fill1 = 8 Or fill1 = 9 Or fill1 = 10 Or fill1 = 11 Or fill1 = 12 Or fill1 = 13 Then

                                        validvoltage1 = shounamedt.Rows(k).Item("Voltage").ToString
                                        If validvoltage1.Length > 3 Then
                                            voltagedsc1 = validvoltage1.Substring(0, validvoltage1.Length - 2)
                                            If voltagedsc1 <> "0" Then
                                                rowdj1.Cells(16).SetCellValue(voltagedsc1)
                                            End If

                                        End If
                                    Else
                                        hxl1 = shounamedt.Rows(k).Item("HXL").ToString
                                        rowdj1.Cells(16).SetCellValue(hxl1)
                                    End If

                                    Try
                                        mdate1 = Convert.ToDateTime(shounamedt.Rows(k).Item("Mdate")).ToShortDateString
                                        rowdj1.Cells(17).SetCellValue(mdate1)
                                    Catch

                                    End Try

                                    note1 = shounamedt.Rows(k).Item("Note").ToString
                                    rowdj1.Cells(18).SetCellValue(note1)
                                    ' The style reached here is the shared cellStyle_mj, whose
                                    ' ShrinkToFit is already on from when it was built.
                                    If note1.Length > 5 Then
                                        rowdj1.Cells(18).CellStyle.ShrinkToFit = True
                                    End If

                                    rowxh = rowxh + 1
                                    i = i + 1
                                Next
                                ' The meter ticks once per point written, whether or not that
                                ' point produced any rows.
                                progmeter.MeterProgress()
                            Next

                            ' Data rows are padded with empty bordered rows up to a multiple of
                            ' 25, one printed page each. With rowxh at 40, there are 37 data rows,
                            ' a remainder of 12, so 13 rows are added and rowxh ends at 53, giving
                            ' 50 rows or two pages.
                            rem_rows = (rowxh - 3) Mod 25

                            If rem_rows > 0 Then
                                addrows = 25 - rem_rows
                                For i1 As Integer = 0 To addrows - 1
                                    rowdj2 = sheet.CreateRow(rowxh)
                                    rowdj2.HeightInPoints = 14.5
                                    For cc As Integer = 0 To 24
                                        rowdj2.CreateCell(cc).CellStyle = cellStyle_mj
                                    Next
                                    rowxh = rowxh + 1
                                Next
                            End If

                            ' Add throws if two indices yield the same sheet name; the inner Catch
                            ' then reports it and the file is saved as it stands.
                            rowcodes.Add(sheetname, rowxh)

                            ' Header texts go into template row 0 at columns 0, 8, 10 and 16.
                            ' Cells(n) indexes the row's existing cell list, so the template must
                            ' define those cells.
                            sheet.GetRow(0).Cells(0).SetCellValue("测区：" & cqmc)
                            sheet.GetRow(0).Cells(8).SetCellValue("图幅号：" & tfh)
                            sheet.GetRow(0).Cells(10).SetCellValue("权属单位：" & shounameshuju)
                            sheet.GetRow(0).Cells(16).SetCellValue("调查日期：" & diaochariqi)
                            ' Set the footer
                            data = " 制表：" & diaocharen & "               校对：" & jiaodui & "               检查：" & jiancha & "               项目负责人：" & fuzeren
                            sheet.Footer.Left = data
                        End If
                    Next
                    '增加封面
                    fmsheet = wbg.GetSheet("封面")
                    ' Item 8 heads the cover, the map code goes on row 4, and items 9 and 10 go on
                    ' rows 6 and 8, all in column 0.
                    fmsheet.GetRow(0).Cells(0).SetCellValue(badw)
                    fmsheet.GetRow(4).Cells(0).SetCellValue("图幅号：" & tfh)
                    fmsheet.GetRow(6).Cells(0).SetCellValue(shbh)
                    fmsheet.GetRow(8).Cells(0).SetCellValue(shrq)
                    '增加责任表
                    qksheet = wbg.GetSheet("责任表")
                    ' The responsibility sheet repeats item 8 at the top, adds the three signer
                    ' names on rows 9 to 13, and puts items 9 and 10 on rows 16 and 18.
                    qksheet.GetRow(0).Cells(0).SetCellValue(badw)
                    qksheet.GetRow(9).Cells(0).SetCellValue("工程负责人：" & fuzeren)
                    qksheet.GetRow(11).Cells(0).SetCellValue("校　  　对：" & jiaodui)
                    qksheet.GetRow(13).Cells(0).SetCellValue("检　  　查：" & jiancha)
                    qksheet.GetRow(16).Cells(0).SetCellValue(shbh)
                    qksheet.GetRow(18).Cells(0).SetCellValue(shrq)
                    '增加专题目录
                    ssheet = wbg.GetSheet("目录")
                    ssheet.GetRow(3).Cells(2).SetCellValue("图幅号：" & tfh)
                    ' begintem holds the last page number used so far, so each type's range
                    ' continues from the previous one.
                    begintem = 0
                    For rowi = 0 To rowcodes.Count - 1
                        ' This is the row count minus the three header rows, which after padding
                        ' is a multiple of 25. pages counts the extra pages beyond the first: 50
                        ' rows give 2 - 1 = 1, so a sheet following page 2 spans pages 3-4. A
                        ' sheet whose points touched no line has 0 rows and still gets one page.
                        currentPages = rowcodes.ElementAt(rowi).Value - 3
                        pages = Math.Max(currentPages \ 25, 1) - 1
                        begin_page = begintem + 1
                        end_page = begin_page + pages
                        sameinscodes = rowcodes.ElementAt(rowi).Key
                        ' GetCNName supplies the text shown in full-width brackets after the sheet
                        ' code.
                        CNName = GetCNName(sameinscodes)
                        ' The trailing dots shrink as the name grows: seven for a two-character
                        ' name, five for three, three for four, and none for any other length.
                        If CNName.Length = 2 Then
                            outputString = sameinscodes & "（" & CNName & "）......."
                        ElseIf CNName.Length = 3 Then
                            outputString = sameinscodes & "（" & CNName & "）....."
                        ElseIf CNName.Length = 4 Then
                            outputString = sameinscodes & "（" & CNName & "）..."
                        Else
                            outputString = sameinscodes & "（" & CNName & "）"
                        End If
                        ' Contents entries start at row 5 of the template sheet, one row per kept
                        ' type, in columns 1 to 3. Those rows and cells must already exist in the
                        ' template.
                        ssheet.GetRow(rowi + 5).Cells(1).SetCellValue(outputString)
                        ssheet.GetRow(rowi + 5).Cells(2).SetCellValue(".........................................................................")
                        ' The range is written in the 第begin-end页 form even when both numbers are
                        ' equal.
                        ssheet.GetRow(rowi + 5).Cells(3).SetCellValue("第" & begin_page.ToString & "-" & end_page.ToString & "页")
                        begintem = end_page
                    Next

                    Try
                        ' Sheet 3 is made active and sheet 4 is cleared of active state if it had
                        ' it. Errors here, such as a workbook left with fewer sheets after
                        ' removals, are ignored.
                        wbg.SetActiveSheet(3)
                        If wbg.GetSheetAt(4).IsActive Then
                            wbg.GetSheetAt(4).SetActive(False)
                        End If
                    Catch

                    End Try

                Catch ex As System.Exception

                    MsgBox(ex.Message)

                Finally
                    ' The workbook is written over the template copy at the same path, whether or
                    ' not an error occurred above.
                    outfs = File.Create(npoiExcelSaveName)
                    wbg.Write(outfs)
                    outfs.Close()
                End Try
            Next

        Catch ex As System.Exception

            MsgBox(ex.Message)

        End Try
        ' Cleanup runs once after all workbooks: it closes both connections and stops the meter.
        ' The completion message appears even after an earlier reported error, and any failure in
        ' this step is ignored.
        Try
            adscon.Close()
            sjbzkcon.Close()
            progmeter.Stop()
            MsgBox("导出分幅成果表完毕")
        Catch

        End Try


    End Sub


End Class
