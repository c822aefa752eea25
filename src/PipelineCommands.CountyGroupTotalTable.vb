' Fills an Excel (.xls) results-table template from a survey Access database, with one sheet per
' pipeline category, and saves it back over the template file. The only method loads the template
' into memory, then opens two OleDb connections: one to the survey data and one to a code table
' used to turn owner codes into names. For each category it writes one row for every line that
' leaves or enters each point, pads the block to whole 25-row pages, and notes where the block
' ends. Those end rows then drive the page ranges on the contents sheet, after the cover and
' responsibility sheets get the project fields. The workbook is written only when no exception
' reached the outer Catch.
Imports Autodesk.AutoCAD.Runtime
Imports System.Data.OleDb
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util

Partial Public Class PipelineCommands : Implements IExtensionApplication
    ''' <summary>
    ''' arg must be an Object array with at least 11 items, each read through ToString. Index 0 is
    ''' the template path, which is also the output path. Index 1 is the survey database path.
    ''' Indexes 2 and 3 go into each category sheet's header row. Indexes 4 to 7 go into the footer,
    ''' and 5 to 7 also go onto the responsibility sheet. Indexes 8 to 10 fill the cover and the
    ''' responsibility sheet.
    ''' </summary>
    Public Sub ExportTotalTable(ByVal arg As Object)
        Dim array As Object() = TryCast(arg, Object())
        Dim datasavepath As String = array(0).ToString
        Dim kcdatapath As String = array(1).ToString
        Dim xq As String = array(2).ToString
        ' Nothing in this method assigns xzq after this line, so header row 0 cell 7 is written as
        ' an empty string.
        Dim xzq As String = ""
        Dim dcdate As String = array(3).ToString
        Dim zb As String = array(4).ToString
        Dim jh As String = array(5).ToString
        Dim gc As String = array(6).ToString
        Dim title As String = array(7).ToString
        Dim zcmc As String = array(8).ToString
        ' Set only after all category sheets are done, to the map-code range taken from Point, and
        ' then written to both the cover and the contents sheet.
        Dim zddm As String = ""
        Dim jcrq As String = array(9).ToString
        Dim jsdw As String = array(10).ToString
        '--------------------------------------
        Dim fs As New System.IO.FileStream(datasavepath, IO.FileMode.Open, IO.FileAccess.Read)
        ' HSSFWorkbook reads the whole stream into memory. That lets the stream close right away,
        ' and the Finally block can then recreate the same path for output.
        Dim workbook As NPOI.SS.UserModel.IWorkbook = New NPOI.HSSF.UserModel.HSSFWorkbook(fs)
        fs.Close()
        ' Both cell styles share this 9-point font, so changing it changes every cell this method
        ' writes.
        Dim font1 As NPOI.SS.UserModel.IFont = workbook.CreateFont()  '创建字体样式
        font1.FontHeightInPoints = 9
        font1.FontName = "宋体"
        ' Style for numeric cells (coordinates, ground height, elevation, depth). It is put on a
        ' cell only after a number has been written to it, so blank or text cells keep
        ' zfcellStyle.
        Dim sjscellStyle As NPOI.SS.UserModel.ICellStyle = workbook.CreateCellStyle()
        sjscellStyle.SetFont(font1)
        sjscellStyle.VerticalAlignment = NPOI.SS.UserModel.VerticalAlignment.Center
        sjscellStyle.Alignment = NPOI.SS.UserModel.HorizontalAlignment.Center
        ' The built-in "0.00" format affects display only. A stored value of 44.4799 still keeps
        ' its full precision in the cell.
        sjscellStyle.DataFormat = NPOI.HSSF.UserModel.HSSFDataFormat.GetBuiltinFormat("0.00") '数据格式只保留2位小数  
        sjscellStyle.BorderBottom = NPOI.SS.UserModel.BorderStyle.Thin
        sjscellStyle.BorderLeft = NPOI.SS.UserModel.BorderStyle.Thin
        sjscellStyle.BorderRight = NPOI.SS.UserModel.BorderStyle.Thin
        sjscellStyle.BorderTop = NPOI.SS.UserModel.BorderStyle.Thin
        sjscellStyle.ShrinkToFit = True

        ' Default style given to all 18 cells of every data row and padding row. It carries the
        ' thin borders, so padded blank rows still show a grid.
        Dim zfcellStyle As NPOI.SS.UserModel.ICellStyle = workbook.CreateCellStyle()
        zfcellStyle.SetFont(font1)
        zfcellStyle.VerticalAlignment = NPOI.SS.UserModel.VerticalAlignment.Center
        zfcellStyle.Alignment = NPOI.SS.UserModel.HorizontalAlignment.Center
        zfcellStyle.BorderBottom = NPOI.SS.UserModel.BorderStyle.Thin
        zfcellStyle.BorderLeft = NPOI.SS.UserModel.BorderStyle.Thin
        zfcellStyle.BorderRight = NPOI.SS.UserModel.BorderStyle.Thin
        zfcellStyle.BorderTop = NPOI.SS.UserModel.BorderStyle.Thin
        zfcellStyle.ShrinkToFit = True

        ' Connection to the survey database. Every Point and Line query in this method runs
        ' through it.
        Dim con As New OleDbConnection
        Dim p As String = kcdatapath
        Dim mdbprovider As String
        ' The ACE provider is tried first and Jet 4.0 is the fallback, so the same path opens on
        ' machines that have only one of the two drivers.
        mdbprovider = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & p
        con.ConnectionString = mdbprovider
        Try
            con.Open()
        Catch ex As System.Exception
            mdbprovider = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & p
            con.ConnectionString = mdbprovider
            Try
                con.Open()
            Catch ex1 As System.Exception
                ' If neither provider can open the survey database, the method returns with no
                ' message and no file written.
                Exit Sub
            End Try
        End Try

        ' Second database, found under the folder held in syspath. Only the jsunit lookup below
        ' uses it.
        Dim p2 As String = syspath & "\gxsystem\GXSJBZK_SZ.mdb"
        Dim con2 As New OleDbConnection
        Dim mdbprovider2 As String
        mdbprovider2 = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & p2
        con2.ConnectionString = mdbprovider2
        Try
            con2.Open()
        Catch ex As System.Exception
            mdbprovider2 = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & p2
            con2.ConnectionString = mdbprovider2
            Try
                con2.Open()
            Catch ex1 As System.Exception
                ' Same silent return when the code-table database cannot be opened. The survey
                ' connection opened above is left as it is.
                Exit Sub
            End Try
        End Try

        Dim mysql1, mysql3 As String
        mysql1 = "select * from Point"
        Dim dta As OleDbDataAdapter = New OleDbDataAdapter(mysql1, con)
        Dim dtb As System.Data.DataTable = New System.Data.DataTable
        ' This full Point table is used only for its row count, which sets the progress-bar limit.
        dta.Fill(dtb)
        '--------------------------------------------------------------------------------
        Dim pmt As ProgressMeter = New ProgressMeter()
        pmt.Start("生成总成果表")
        ' The limit counts every Point row, but the bar moves only for points matched by one of
        ' the seven category filters below. Points of other types leave the bar short of full.
        pmt.SetLimit(dtb.Rows.Count)
        Dim exportFailed As Boolean = False
        Try
            Dim sheet3 As NPOI.SS.UserModel.ISheet
            Dim wz As Integer
            Dim maxmapid As String = ""
            Dim maxmapid2 As String = ""
            Dim thefmsheet As NPOI.SS.UserModel.ISheet
            ' Maps each kept sheet's name to the row index just past its padded data block, which
            ' is 3 plus a multiple of 25. The contents loop reads it in the dictionary's
            ' enumeration order.
            Dim psxdic As New Dictionary(Of String, Integer)
            ' Seven passes, one per category. Each pass sets an SQL filter and the name of the
            ' template sheet it fills, and that sheet must exist in the template under exactly
            ' that name.
            For i As Integer = 0 To 6
                Dim sqldd, psxbc As String
                sqldd = ""
                psxbc = ""
                If i = 0 Then
                    sqldd = "ZType ='GS'"
                    psxbc = "给水"
                ElseIf i = 1 Then
                    ' This category filters on Type instead of ZType, and both WS and HS points go
                    ' to the same sheet.
                    sqldd = "Type ='WS' or Type ='HS'"
                    psxbc = "污水"
                ElseIf i = 2 Then
                    sqldd = "Type ='YS'"
                    psxbc = "雨水"
                ElseIf i = 3 Then
                    sqldd = "ZType ='RQ'"
                    psxbc = "燃气"
                ElseIf i = 4 Then
                    sqldd = "ZType ='DL'"
                    psxbc = "电力"
                ElseIf i = 5 Then
                    sqldd = "ZType ='TX'"
                    psxbc = "电信"
                Else
                    ' The last category gathers three ZType values into one sheet.
                    sqldd = "ZType ='GY' or ZType ='ZH' or ZType ='BM'"
                    psxbc = "工业"
                End If
                ' The ORDER BY sets the order of points down the sheet. Rows for one point stay
                ' together because each point's lines are written right after it.
                mysql1 = "select * from Point where " & sqldd & " order by Exp_No,PXDH,DH,ID"
                Dim zdtjadp As OleDbDataAdapter = New OleDbDataAdapter(mysql1, con)
                Dim zdtjdt As New System.Data.DataTable
                zdtjadp.Fill(zdtjdt)
                thefmsheet = workbook.GetSheet(psxbc)
                ' A category with no points loses its sheet. It is then left out of psxdic, so it
                ' gets no contents line and no page numbers.
                If zdtjdt.Rows.Count = 0 Then   '按管线类型分选择表头 
                    workbook.RemoveSheetAt(workbook.GetSheetIndex(thefmsheet))
                Else
                    ' Rows 0 to 2 (the template header) repeat at the top of each printed page,
                    ' across columns 0 to 17.
                    thefmsheet.RepeatingRows = New CellRangeAddress(0, 2, 0, 17)

                    Dim bzdws As String = ""
                    ' The owner shown in the header comes from the first point, in PXDH,DH order,
                    ' whose Belong is non-empty and not '无'. Owners on other points of the
                    ' category are not shown.
                    mysql3 = "select * from Point where " & sqldd & " and (Belong<>'' and Belong is not null and Belong<>'无') order by PXDH,DH"
                    Dim bzdwdta As New OleDbDataAdapter(mysql3, con)
                    Dim bzdwdt As New System.Data.DataTable
                    bzdwdta.Fill(bzdwdt)
                    If bzdwdt.Rows.Count > 0 Then
                        bzdws = bzdwdt.Rows(0)("Belong").ToString
                    End If
                    bzdwdta.Dispose()
                    bzdwdt.Dispose()
                    ' Turns the owner code into a name through jsunit. When no row matches, or no
                    ' point had an owner, the raw code or an empty string is kept.
                    mysql3 = "select * from jsunit where bm = ?"
                    Dim jsunitadp As OleDbDataAdapter = New OleDbDataAdapter(mysql3, con2)
                    jsunitadp.SelectCommand.Parameters.AddWithValue("@bm", bzdws)
                    Dim jsunitdt As New System.Data.DataTable
                    jsunitadp.Fill(jsunitdt)
                    If jsunitdt.Rows.Count > 0 Then
                        bzdws = jsunitdt.Rows(0)("mingcheng").ToString
                    End If

                    ' Data starts at row 3, just below the three repeating header rows. wz always
                    ' holds the next free row.
                    wz = 3
                    Dim zdh, zdh2, zh, zdh3, qdh, EMbed, Material, PSize As String
                    Dim xxcds1 As Integer
                    For j As Integer = 0 To zdtjdt.Rows.Count - 1
                        zdh = zdtjdt.Rows(j)("dh").ToString
                        ' zdh, with its suffix kept, is the value matched against Line.qdh and
                        ' Line.zdh below. The stripped zdh2 is used only for display.
                        zdh2 = zdh
                        ' Drops a one-character suffix after an underscore, e.g. "J12_1"
                        ' becomes "J12". A dh shorter than two characters is kept as it is.
                        If zdh.Length >= 2 AndAlso zdh.Substring(zdh.Length - 2, 1) = "_" Then
                            zdh2 = zdh.Substring(0, zdh.Length - 2)
                        End If
                        ' Counts the rows already written for this point, across both the outgoing
                        ' and the incoming loop. The point number appears only while it is still
                        ' 0.
                        xxcds1 = 0  '属性是否第一个
                        '----------------------------------------------
                        mysql3 = "select * from Line where qdh = ? and Flowdir='+' order by E_Point,zdh,ID"
                        Dim lineadp As OleDbDataAdapter = New OleDbDataAdapter(mysql3, con)
                        lineadp.SelectCommand.Parameters.AddWithValue("@qdh", zdh)
                        Dim linedt As System.Data.DataTable = New System.Data.DataTable
                        lineadp.Fill(linedt)
                        For jj As Integer = 0 To linedt.Rows.Count - 1
                            ' All 18 cells are created in column order before any value is set.
                            ' Row.Cells(n) indexes that list, so it lines up with column n only
                            ' because of this loop.
                            Dim row As NPOI.SS.UserModel.IRow = thefmsheet.CreateRow(wz)
                            row.HeightInPoints = 14.5
                            For ii = 0 To 17
                                row.CreateCell(ii).CellStyle = zfcellStyle
                            Next
                            If xxcds1 = 0 Then
                                ' The point number is written only on the point's first row, so a
                                ' point with three lines shows its number once above two rows with
                                ' a blank column 0. A point with no matching lines writes no row
                                ' at all.
                                row.Cells(0).SetCellValue(zdh2)
                            End If
                            ' EMbed first holds the point's Feature for column 5. It is then
                            ' overwritten with the line's EmBed, and the trench checks further
                            ' down test that line value.
                            EMbed = zdtjdt.Rows(j)("Feature").ToString()
                            row.Cells(5).SetCellValue(EMbed)
                            zh = zdtjdt.Rows(j)("Subsid").ToString()
                            row.Cells(6).SetCellValue(zh)

                            Dim dbx, dby As Double
                            Try
                                ' A null or non-numeric X makes CDbl throw, and the empty Catch
                                ' leaves the cell blank and text-styled. A value of exactly 0 is
                                ' also left blank.
                                dbx = CDbl(zdtjdt.Rows(j)("X"))
                                If dbx <> 0 Then
                                    Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(7)
                                    cell1.SetCellValue(dbx)
                                    cell1.CellStyle = sjscellStyle
                                End If
                            Catch
                            End Try
                            Try
                                dby = CDbl(zdtjdt.Rows(j)("Y"))
                                If dby <> 0 Then
                                    Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(8)
                                    cell1.SetCellValue(dby)
                                    cell1.CellStyle = sjscellStyle
                                End If
                            Catch
                            End Try
                            ' Set to 0 before the Try so that a bad High leaves 0, which the
                            ' elevation step then treats as missing.
                            Dim dbgddb As Double = 0.0
                            Try
                                dbgddb = CDbl(zdtjdt.Rows(j)("High"))
                                If dbgddb <> 0 Then
                                    Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(9)
                                    cell1.SetCellValue(dbgddb)
                                    cell1.CellStyle = sjscellStyle
                                End If
                            Catch
                            End Try

                            ' The line's zdh, with its suffix stripped the same way, is the
                            ' neighbouring point shown in column 1.
                            zdh3 = linedt.Rows(jj)("zdh").ToString
                            qdh = zdh3
                            If zdh3.Length >= 2 AndAlso zdh3.Substring(zdh3.Length - 2, 1) = "_" Then
                                qdh = zdh3.Substring(0, zdh3.Length - 2)
                            End If
                            row.Cells(1).SetCellValue(qdh)

                            EMbed = linedt.Rows(jj)("EmBed").ToString()
                            row.Cells(2).SetCellValue(EMbed)
                            Material = linedt.Rows(jj)("Material").ToString()
                            row.Cells(3).SetCellValue(Material)
                            PSize = linedt.Rows(jj)("PSize").ToString()
                            row.Cells(4).SetCellValue(PSize)


                            Dim sdgd As Double = 0.0
                            Try
                                ' Unlike the coordinates, the depth is written even when it is 0.
                                ' Only a null or non-numeric S_Deep leaves column 12 blank.
                                sdgd = CDbl(linedt.Rows(jj)("S_Deep"))
                                Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(12)
                                cell1.SetCellValue(sdgd)
                                cell1.CellStyle = sjscellStyle
                            Catch
                            End Try

                            ' Elevation at this point's end: ground height minus the line's
                            ' depth there. Example: High 45.68 and S_Deep 1.20 give 44.48.
                            ' A null or non-numeric High or depth leaves the elevation blank.
                            Dim zdmgd As Double = Round(dbgddb, 2) - Round(sdgd, 2)
                            ' This check catches non-numeric values whose bad Try left 0 behind,
                            ' so that High minus 0 is not written as if it were an elevation.
                            ' Because 0 also means "missing", a true difference of 0 is never
                            ' written either.
                            If Not IsNumeric(zdtjdt.Rows(j)("High")) Or Not IsNumeric(linedt.Rows(jj)("S_Deep")) Then zdmgd = 0
                            ' The category picks the elevation column. Categories 0, 3 and 6 use
                            ' column 10, categories 1 and 2 use column 11, and categories 4 and 5
                            ' choose by the line's EmBed.
                            If i = 0 Then  '给水
                                Try
                                    If zdmgd <> 0 Then
                                        Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(10)
                                        cell1.SetCellValue(zdmgd)
                                        cell1.CellStyle = sjscellStyle
                                    End If
                                Catch
                                End Try
                            ElseIf i = 1 OrElse i = 2 Then '雨水 污水
                                Try
                                    If zdmgd <> 0 Then
                                        Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(11)
                                        cell1.SetCellValue(zdmgd)
                                        cell1.CellStyle = sjscellStyle
                                    End If
                                Catch
                                End Try
                            ElseIf i = 4 Then '电力
                                ' For power and telecom, a line whose EmBed is one of these six
                                ' trench kinds puts its elevation in column 11. Any other EmBed,
                                ' including an empty one, puts it in column 10.
                                If EMbed = "方沟" OrElse EMbed = "管沟" OrElse EMbed = "矩形管沟" OrElse EMbed = "圆形管沟" OrElse EMbed = "拱形管沟" OrElse EMbed = "小管沟" Then
                                    Try
                                        If zdmgd <> 0 Then
                                            Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(11)
                                            cell1.SetCellValue(zdmgd)
                                            cell1.CellStyle = sjscellStyle
                                        End If
                                    Catch
                                    End Try
                                Else
                                    Try
                                        If zdmgd <> 0 Then
                                            Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(10)
                                            cell1.SetCellValue(zdmgd)
                                            cell1.CellStyle = sjscellStyle
                                        End If
                                    Catch
                                    End Try
                                End If
                            ElseIf i = 3 Then '燃气
                                Try
                                    If zdmgd <> 0 Then
                                        Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(10)
                                        cell1.SetCellValue(zdmgd)
                                        cell1.CellStyle = sjscellStyle
                                    End If
                                Catch
                                End Try
                            ElseIf i = 5 Then '电信
                                If EMbed = "方沟" OrElse EMbed = "管沟" OrElse EMbed = "矩形管沟" OrElse EMbed = "圆形管沟" OrElse EMbed = "拱形管沟" OrElse EMbed = "小管沟" Then
                                    Try
                                        If zdmgd <> 0 Then
                                            Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(11)
                                            cell1.SetCellValue(zdmgd)
                                            cell1.CellStyle = sjscellStyle
                                        End If
                                    Catch
                                    End Try
                                Else
                                    Try
                                        If zdmgd <> 0 Then
                                            Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(10)
                                            cell1.SetCellValue(zdmgd)
                                            cell1.CellStyle = sjscellStyle
                                        End If
                                    Catch
                                    End Try
                                End If
                            ElseIf i = 6 Then
                                Try
                                    If zdmgd <> 0 Then
                                        Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(10)
                                        cell1.SetCellValue(zdmgd)
                                        cell1.CellStyle = sjscellStyle
                                    End If
                                Catch
                                End Try
                            End If

                            ' Cable count, for power and telecom only. A null value makes
                            ' Convert.ToInt32 throw and the cell stays blank, and a count of 0 is
                            ' also not written.
                            If i = 4 OrElse i = 5 Then '电力 电信
                                Try
                                    Dim intHm As Integer = Convert.ToInt32(linedt.Rows(jj)("CabNum"))
                                    If intHm <> 0 Then
                                        row.Cells(13).SetCellValue(intHm)
                                    End If
                                Catch
                                End Try
                            End If
                            If i = 4 OrElse i = 5 Then '电力 电信
                                Try
                                    ' Column 14 holds "total/used" as text, for example TotalHole
                                    ' 6 and UsedHole 2 give "6/2". An empty or non-integer
                                    ' TotalHole makes ToInt32 throw, and a total of 0 is skipped.
                                    ' UsedHole is not checked, so "6/" can appear.
                                    Dim Tot1 As String = linedt.Rows(jj)("TotalHole").ToString
                                    Dim Used1 As String = linedt.Rows(jj)("UsedHole").ToString
                                    Dim intHm As Integer = Convert.ToInt32(Tot1)
                                    If intHm <> 0 Then
                                        row.Cells(14).SetCellValue(Tot1 & "/" & Used1)
                                    End If
                                Catch
                                End Try
                            End If
                            If i = 4 Then  '电力
                                Dim V1 As String = linedt.Rows(jj)("Voltage").ToString
                                ' Only a Voltage of four or more characters is used, and its last
                                ' two characters are dropped, so "10kV" gives "10". A shorter
                                ' value, or a result of exactly "0", leaves column 15 blank.
                                If V1.Length > 3 Then
                                    Dim V2 As String = V1.Substring(0, V1.Length - 2)
                                    If V2 <> "0" Then
                                        row.Cells(15).SetCellValue(V2)
                                    End If
                                End If
                            Else
                                ' The other categories copy HXL into column 15 as it is, with no
                                ' check.
                                Dim HXL As String = linedt.Rows(jj)("HXL").ToString
                                row.Cells(15).SetCellValue(HXL)
                            End If
                            Try
                                ' A null or unparseable Mdate throws and leaves column 16 blank.
                                ' ToShortDateString follows the current culture, so the date text
                                ' depends on the machine's regional settings.
                                Dim ntTm As Date = Convert.ToDateTime(linedt.Rows(jj)("Mdate"))
                                Dim TM1 As String = ntTm.ToShortDateString
                                row.Cells(16).SetCellValue(TM1)
                            Catch

                            End Try
                            ' The note comes from the point, not the line, so it repeats on every
                            ' row of that point.
                            Dim Note1 As String = zdtjdt.Rows(j)("Note").ToString
                            row.Cells(17).SetCellValue(Note1)


                            ' Both counters advance only after the row is complete. The next
                            ' CreateRow then takes the following index.
                            wz = wz + 1
                            xxcds1 = xxcds1 + 1
                        Next

                        '---------------------------------------------------
                        mysql3 = "select * from Line where zdh = ? and Flowdir='+' order by S_Point,qdh,ID"
                        ' Second pass: lines ending at this point. Each row shows the line's start
                        ' point in column 1 and uses the end depth E_Deep.
                        lineadp = New OleDbDataAdapter(mysql3, con)
                        lineadp.SelectCommand.Parameters.AddWithValue("@zdh", zdh)
                        linedt = New System.Data.DataTable
                        lineadp.Fill(linedt)
                        For k2 As Integer = 0 To linedt.Rows.Count - 1
                            Dim row As NPOI.SS.UserModel.IRow = thefmsheet.CreateRow(wz)
                            row.HeightInPoints = 14.5
                            For ii = 0 To 17
                                row.CreateCell(ii).CellStyle = zfcellStyle
                            Next
                            ' xxcds1 is not reset between the two passes. A point with both
                            ' outgoing and incoming lines therefore shows its number only on its
                            ' first outgoing row.
                            If xxcds1 = 0 Then
                                row.Cells(0).SetCellValue(zdh2)
                            End If
                            ' As in the first pass, Feature fills column 5 and the variable is
                            ' then reused for the line's EmBed.
                            EMbed = zdtjdt.Rows(j)("Feature").ToString()
                            row.Cells(5).SetCellValue(EMbed)
                            zh = zdtjdt.Rows(j)("Subsid").ToString()
                            row.Cells(6).SetCellValue(zh)

                            Dim dbx, dby As Double
                            Try
                                dbx = CDbl(zdtjdt.Rows(j)("X"))
                                If dbx <> 0 Then
                                    Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(7)
                                    cell1.SetCellValue(dbx)
                                    cell1.CellStyle = sjscellStyle
                                End If
                            Catch
                            End Try
                            Try
                                dby = CDbl(zdtjdt.Rows(j)("Y"))
                                If dby <> 0 Then
                                    Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(8)
                                    cell1.SetCellValue(dby)
                                    cell1.CellStyle = sjscellStyle
                                End If
                            Catch
                            End Try
                            Dim dbgddb As Double = 0.0
                            Try
                                dbgddb = CDbl(zdtjdt.Rows(j)("High"))
                                If dbgddb <> 0 Then
                                    Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(9)
                                    cell1.SetCellValue(dbgddb)
                                    cell1.CellStyle = sjscellStyle
                                End If
                            Catch
                            End Try

                            ' The neighbour here is the line's start point, with its suffix
                            ' stripped the same way as before.
                            zdh3 = linedt.Rows(k2)("qdh").ToString
                            qdh = zdh3
                            If zdh3.Length >= 2 AndAlso zdh3.Substring(zdh3.Length - 2, 1) = "_" Then
                                qdh = zdh3.Substring(0, zdh3.Length - 2)
                            End If
                            '-- 起点号
                            row.Cells(1).SetCellValue(qdh)

                            EMbed = linedt.Rows(k2)("EmBed").ToString()
                            row.Cells(2).SetCellValue(EMbed)
                            Material = linedt.Rows(k2)("Material").ToString()
                            row.Cells(3).SetCellValue(Material)
                            PSize = linedt.Rows(k2)("PSize").ToString()
                            row.Cells(4).SetCellValue(PSize)

                            Dim egd As Double = 0.0
                            Try
                                ' E_Deep is the depth at the line's end, which is this point. It
                                ' plays the role S_Deep played in the first pass.
                                egd = CDbl(linedt.Rows(k2)("E_Deep"))
                                Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(12)
                                cell1.SetCellValue(egd)
                                cell1.CellStyle = sjscellStyle
                            Catch
                            End Try
                            ' Same elevation rule as the first pass, using the end depth. For
                            ' example, High 45.68 and E_Deep 2.05 give 43.63, and the same
                            ' non-numeric check and zero-means-blank rule apply.
                            Dim zdmgd As Double = Round(dbgddb, 2) - Round(egd, 2)
                            If Not IsNumeric(zdtjdt.Rows(j)("High")) Or Not IsNumeric(linedt.Rows(k2)("E_Deep")) Then zdmgd = 0
                            If i = 0 Then  '给水
                                Try
                                    If zdmgd <> 0 Then
                                        Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(10)
                                        cell1.SetCellValue(zdmgd)
                                        cell1.CellStyle = sjscellStyle
                                    End If
                                Catch
                                End Try
                            ElseIf i = 1 OrElse i = 2 Then '雨水 污水
                                Try
                                    If zdmgd <> 0 Then
                                        Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(11)
                                        cell1.SetCellValue(zdmgd)
                                        cell1.CellStyle = sjscellStyle
                                    End If
                                Catch
                                End Try
                            ElseIf i = 4 Then '电力
                                ' Same six trench kinds as in the first pass, tested against this
                                ' incoming line's EmBed.
                                If EMbed = "方沟" OrElse EMbed = "管沟" OrElse EMbed = "矩形管沟" OrElse EMbed = "圆形管沟" OrElse EMbed = "拱形管沟" OrElse EMbed = "小管沟" Then
                                    Try
                                        If zdmgd <> 0 Then
                                            Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(11)
                                            cell1.SetCellValue(zdmgd)
                                            cell1.CellStyle = sjscellStyle
                                        End If
                                    Catch
                                    End Try
                                Else
                                    Try
                                        If zdmgd <> 0 Then
                                            Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(10)
                                            cell1.SetCellValue(zdmgd)
                                            cell1.CellStyle = sjscellStyle
                                        End If
                                    Catch
                                    End Try
                                End If
                            ElseIf i = 3 Then '燃气
                                Try
                                    If zdmgd <> 0 Then
                                        Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(10)
                                        cell1.SetCellValue(zdmgd)
                                        cell1.CellStyle = sjscellStyle
                                    End If
                                Catch
                                End Try
                            ElseIf i = 5 Then '电信
                                If EMbed = "方沟" OrElse EMbed = "管沟" OrElse EMbed = "矩形管沟" OrElse EMbed = "圆形管沟" OrElse EMbed = "拱形管沟" OrElse EMbed = "小管沟" Then
                                    Try
                                        If zdmgd <> 0 Then
                                            Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(11)
                                            cell1.SetCellValue(zdmgd)
                                            cell1.CellStyle = sjscellStyle
                                        End If
                                    Catch
                                    End Try
                                Else
                                    Try
                                        If zdmgd <> 0 Then
                                            Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(10)
                                            cell1.SetCellValue(zdmgd)
                                            cell1.CellStyle = sjscellStyle
                                        End If
                                    Catch
                                    End Try
                                End If
                            ElseIf i = 6 Then
                                Try
                                    If zdmgd <> 0 Then
                                        Dim cell1 As NPOI.SS.UserModel.ICell = row.Cells(10)
                                        cell1.SetCellValue(zdmgd)
                                        cell1.CellStyle = sjscellStyle
                                    End If
                                Catch
                                End Try
                            End If

                            ' Same cable-count rule as the first pass, read from the incoming
                            ' line.
                            If i = 4 OrElse i = 5 Then '电力 电信
                                Try
                                    Dim intHm As Integer = Convert.ToInt32(linedt.Rows(k2)("CabNum"))
                                    If intHm <> 0 Then
                                        row.Cells(13).SetCellValue(intHm)
                                    End If
                                Catch
                                End Try
                            End If
                            If i = 4 OrElse i = 5 Then '电力 电信
                                Try
                                    ' Same "total/used" text as in the first pass, read from the
                                    ' incoming line.
                                    Dim Tot1 As String = linedt.Rows(k2)("TotalHole").ToString
                                    Dim Used1 As String = linedt.Rows(k2)("UsedHole").ToString
                                    Dim intHm As Integer = Convert.ToInt32(Tot1)
                                    If intHm <> 0 Then
                                        row.Cells(14).SetCellValue(Tot1 & "/" & Used1)
                                    End If
                                Catch
                                End Try
                            End If
                            If i = 4 Then  '电力
                                ' Same voltage trimming as in the first pass.
                                Dim V1 As String = linedt.Rows(k2)("Voltage").ToString
                                If V1.Length > 3 Then
                                    Dim V2 As String = V1.Substring(0, V1.Length - 2)
                                    If V2 <> "0" Then
                                        row.Cells(15).SetCellValue(V2)
                                    End If
                                End If
                            Else
                                Dim HXL As String = linedt.Rows(k2)("HXL").ToString
                                row.Cells(15).SetCellValue(HXL)
                            End If
                            Try
                                ' Same culture-dependent short date as in the first pass, and it
                                ' stays blank on failure.
                                Dim ntTm As Date = Convert.ToDateTime(linedt.Rows(k2)("Mdate"))
                                Dim TM1 As String = ntTm.ToShortDateString
                                row.Cells(16).SetCellValue(TM1)
                            Catch

                            End Try
                            Dim Note1 As String = zdtjdt.Rows(j)("Note").ToString
                            row.Cells(17).SetCellValue(Note1)

                            wz = wz + 1
                            xxcds1 = xxcds1 + 1
                        Next

                        ' Called once per point of the category, whether or not the point produced
                        ' any rows.
                        pmt.MeterProgress()
                    Next

                    ' Pads the block to a whole number of 25-row pages. For example, 37 data rows
                    ' give a remainder of 12, so 13 blank bordered rows are added and wz ends at 3
                    ' + 50. A block that is already a multiple of 25, or empty, gets no padding.
                    Dim jysj As Integer = (wz - 3) Mod 25
                    If jysj > 0 Then
                        For k As Integer = 0 To 25 - jysj - 1
                            Dim row As NPOI.SS.UserModel.IRow = thefmsheet.CreateRow(wz)
                            row.HeightInPoints = 14.5
                            For jj = 0 To 17
                                row.CreateCell(jj).CellStyle = zfcellStyle
                            Next
                            wz = wz + 1
                        Next
                    End If

                    ' wz now marks the end of the padded block. Add would throw on a repeated key,
                    ' but each of the seven passes uses a different sheet name.
                    psxdic.Add(psxbc, wz)
                    ' Header cells are reached through Row.Cells, which lists the template row's
                    ' existing cells in order. Positions 0, 7, 9 and 15 equal those columns only
                    ' if the template's row 0 has every cell from 0 on.
                    thefmsheet.GetRow(0).Cells(0).SetCellValue("测区：" & xq)
                    thefmsheet.GetRow(0).Cells(7).SetCellValue(xzq)
                    thefmsheet.GetRow(0).Cells(9).SetCellValue("权属单位：" & bzdws)
                    thefmsheet.GetRow(0).Cells(15).SetCellValue("调查日期：" & dcdate)
                    ' The footer is set on each kept sheet, so each printed page carries the four
                    ' names.
                    thefmsheet.Footer.Left = " 制表：" & zb & "               校对：" & jh & "               检查：" & gc & "               项目负责人：" & title
                End If
            Next
            '-------更新目录------
            mysql1 = "select max(MapCode) as a, min(MapCode) as b from Point"
            ' MAX and MIN are taken over all Point rows, not only those in the seven categories.
            ' On an empty table both come back null, ToString gives empty strings, and the text
            ' becomes just the label and a dash.
            Dim maxmapadp As OleDbDataAdapter = New OleDbDataAdapter(mysql1, con)
            Dim maxmapdt As System.Data.DataTable = New System.Data.DataTable
            maxmapadp.Fill(maxmapdt)
            If maxmapdt.Rows.Count > 0 Then
                maxmapid = maxmapdt.Rows(0)("a").ToString
                maxmapid2 = maxmapdt.Rows(0)("b").ToString
            End If
            ' The range puts the minimum map code first and the maximum second.
            zddm = "图幅号：" & maxmapid2 & "-" & maxmapid

            ' The cover and responsibility sheets must exist in the template, with existing cells
            ' at the row positions used here. Otherwise the exception goes to the outer Catch and
            ' nothing is saved.
            sheet3 = workbook.GetSheet("封面")
            sheet3.GetRow(0).Cells(0).SetCellValue(zcmc)
            sheet3.GetRow(4).Cells(0).SetCellValue(zddm)
            sheet3.GetRow(6).Cells(0).SetCellValue(jcrq)
            sheet3.GetRow(8).Cells(0).SetCellValue(jsdw)

            Dim sheet4 As NPOI.SS.UserModel.ISheet
            ' The project-lead, checker and inspector names here repeat the values used in the
            ' category footers.
            sheet4 = workbook.GetSheet("责任表")
            sheet4.GetRow(0).Cells(0).SetCellValue(zcmc)
            sheet4.GetRow(9).Cells(0).SetCellValue("工程负责人：" & title)
            sheet4.GetRow(11).Cells(0).SetCellValue("校　　  对：" & jh)
            sheet4.GetRow(13).Cells(0).SetCellValue("检　　  查：" & gc)
            sheet4.GetRow(16).Cells(0).SetCellValue(jcrq)
            sheet4.GetRow(18).Cells(0).SetCellValue(jsdw)

            ' thefmsheet is reused for the contents sheet. Its row 3 and rows 5 and below must
            ' already exist with at least four cells each.
            thefmsheet = workbook.GetSheet("目录")
            thefmsheet.GetRow(3).Cells(2).SetCellValue(zddm)
            Dim startxh As Integer
            startxh = 0
            Dim yStartxh2, yendxh2, fzs2, fz2 As Integer
            Dim thetime As String
            ' i here counts kept sheets, not categories, so the contents lines sit one after
            ' another from row 5 with no gaps where sheets were removed.
            For i As Integer = 0 To psxdic.Count - 1

                ' Page range for each kept sheet, numbered on from the previous sheet.
                ' Example: a 50-row block gives fzs2 = 1 and pages 1-2, and a following 25-row
                ' block gives pages 3-3. A sheet with points but no lines has a 0-row block,
                ' which still takes one page.
                fz2 = psxdic.ElementAt(i).Value - 3
                fzs2 = Math.Max((fz2 \ 25) - 1, 0)
                ' Each range begins one page after the previous range ended, starting from page 1.
                yStartxh2 = startxh + 1
                yendxh2 = yStartxh2 + fzs2

                ' The key is the sheet name, written as the label of the contents line.
                thetime = psxdic.ElementAt(i).Key

                thefmsheet.GetRow(i + 5).Cells(1).SetCellValue(thetime)
                thefmsheet.GetRow(i + 5).Cells(2).SetCellValue(".........................................................................")
                thefmsheet.GetRow(i + 5).Cells(3).SetCellValue("第" & yStartxh2.ToString() & "-" & yendxh2.ToString() & "页")
                ' Carries the last page forward so the next sheet's numbering continues from it.
                startxh = yendxh2

            Next
            Try
                ' The index refers to the sheet order after any removals. A failure here is
                ' ignored so it cannot stop the save.
                workbook.SetActiveSheet(1)
            Catch
            End Try

        Catch ex As System.Exception
            ' Set before the message box so the Finally block skips both the write and the
            ' completion message.
            exportFailed = True
            MsgBox(ex.Message)
        Finally
            Try
                ' The file at datasavepath was read as the template and is now truncated and
                ' replaced, so the result overwrites the template path itself. After the outer
                ' Catch has shown an error, the half-filled workbook is not written.
                If Not exportFailed Then
                    Dim fs1 As IO.FileStream = System.IO.File.Create(datasavepath)
                    workbook.Write(fs1)
                    fs1.Close()
                End If

                ' The connections are closed and the progress bar stopped on both the success and
                ' the failure path. An exception inside this block is swallowed without any
                ' message.
                con.Close()
                con2.Close()
                pmt.Stop()
                ' The completion message appears only after a write that threw nothing.
                If Not exportFailed Then MsgBox("导出总成果表完毕")
            Catch
            End Try
        End Try
    End Sub

End Class
