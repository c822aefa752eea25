' Exports one Excel workbook per map code found in the survey database's Point table, each filled
' from a fresh copy of an .xls template through NPOI. For each map code the type codes for j from
' 1 to 34 are visited in order. A type with no points there has its template sheet removed;
' otherwise each of its points gets one row per connecting Line record, first for lines that start
' at the point and then for lines that end at it. Rows are padded to whole 25-row pages, and the
' final row index per type is kept in a dictionary that later sets the page ranges on the contents
' sheet. Two OLE DB connections stay open for the whole run: the survey database named by the
' caller, and a standards database under syspath used only to turn an owner code into a name.
Imports System.IO
Imports System.Data.OleDb

Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Imports Autodesk.AutoCAD.Runtime

Partial Public Class PipelineCommands
    Implements IExtensionApplication

    ''' <summary>
    ''' Expects arg to be an Object array of at least eleven entries, read by position: 0 is the
    ''' output folder, 1 the survey database path, 2 the text after the first header label, 3 the
    ''' text in header cell 16, 4 to 7 the staff names used in the footer (5 to 7 also on the
    ''' responsibility sheet), and 8 to 10 the lines copied onto the cover and responsibility
    ''' sheets. A non-array argument or a Nothing entry throws at ToString before any connection is
    ''' opened.
    ''' </summary>
    Public Sub ExportFrameSheets(ByVal arg As Object)
        Dim MyArray As Object() = TryCast(arg, Object())
        Dim kzwz As String = MyArray(0).ToString()
        Dim sjkpah As String = MyArray(1).ToString()
        Dim msgbs As String = MyArray(2).ToString()

        ' Holds the code of the workbook being built; it is reassigned on each pass of the map
        ' code loop and read by every header, cover and contents cell.
        Dim mapcode As String = ""
        Dim combelong As String = MyArray(3).ToString()
        Dim weiye As String = MyArray(4).ToString()
        Dim jiaodui As String = MyArray(5).ToString()
        Dim jiancha As String = MyArray(6).ToString()
        Dim fzr As String = MyArray(7).ToString()
        Dim khhz As String = MyArray(8).ToString()
        Dim fhm As String = MyArray(9).ToString()
        Dim wbw As String = MyArray(10).ToString()

        Dim oledbconn As OleDbConnection
        oledbconn = New OleDbConnection
        ' The ACE 12.0 provider is tried first; only if Open throws is the same path retried with
        ' Jet 4.0.
        oledbconn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sjkpah
        Try
            oledbconn.Open()
        Catch ex As System.Exception
            oledbconn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sjkpah
            Try
                oledbconn.Open()
            Catch ex1 As System.Exception
                ' If neither provider can open the survey database the method returns without a
                ' message and without touching the output folder.
                Exit Sub
            End Try
        End Try

        ' The standards database sits at a fixed place under syspath and is read only by the
        ' jsunit lookup that turns an owner code into a display name.
        Dim szsjk As String = syspath + "\gxsystem\GXSJBZK_SZ.mdb"
        Dim szoledbconn As OleDbConnection
        szoledbconn = New OleDbConnection
        szoledbconn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & szsjk
        Try
            szoledbconn.Open()
        Catch ex As System.Exception
            szoledbconn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & szsjk
            Try
                szoledbconn.Open()
            Catch ex1 As System.Exception
                ' The survey connection is already open here, so it is closed before the silent
                ' return.
                oledbconn.Close()
                Exit Sub
            End Try
        End Try

        Dim excelstr As String
        Dim fs As FileStream
        Dim sql As String
        Dim oledbda_point As OleDbDataAdapter

        ' All Point rows are loaded only so their count can set the progress meter's limit; this
        ' table is not read again.
        Dim dstable_point As New DataTable
        sql = "select * from Point"
        oledbda_point = New OleDbDataAdapter(sql, oledbconn)
        oledbda_point.Fill(dstable_point)

        ' The limit is the total number of Point rows, but the meter advances only once per point
        ' exported under one of the 34 type codes, so it can stop short of the limit.
        Dim pm As Autodesk.AutoCAD.Runtime.ProgressMeter = New Autodesk.AutoCAD.Runtime.ProgressMeter
        pm.Start("生成分幅成果表")
        pm.SetLimit(dstable_point.Rows.Count)

        Dim i As Integer

        Try
            '查询工作区图幅
            sql = "select distinct MapCode from Point"
            Dim dstable_mapcode As New DataTable
            Dim oledbda_mapcode As OleDbDataAdapter
            oledbda_mapcode = New OleDbDataAdapter(sql, oledbconn)
            oledbda_mapcode.Fill(dstable_mapcode)

            For i = 0 To dstable_mapcode.Rows.Count - 1

                ' MapCode is read as text, and the same value names the workbook file and fills
                ' the map code labels on the sheets.
                mapcode = dstable_mapcode.Rows(i).Item("MapCode").ToString()

                ' An existing workbook with this name is replaced, so running the export again
                ' overwrites earlier results for that map code.
                excelstr = kzwz & "\" & mapcode & ".xls"

                '----------------如果文件存在就删除-------------------'
                Dim fileExists As Boolean
                fileExists = System.IO.File.Exists(excelstr)
                If fileExists = True Then
                    System.IO.File.Delete(excelstr)
                End If

                ' Every workbook starts from a fresh copy of cgbmb.xls, which needs one sheet
                ' named after each type code plus the cover, responsibility and contents sheets
                ' looked up by name further down.
                System.IO.File.Copy(syspath & "\gxsystem\cgbmb.xls", excelstr, True)
                ' The copy is read into memory and its stream closed at once, because the Finally
                ' block recreates the same file with File.Create to write the finished workbook.
                fs = File.OpenRead(excelstr)
                Dim workbook As HSSFWorkbook = New HSSFWorkbook(fs)

                fs.Close()

                Dim sheet1 As HSSFSheet


                Dim headerFooter01 As IHeaderFooter

                Try
                    ' Fonts and styles belong to a workbook, so both styles are rebuilt for each
                    ' map code; cellStyle3 adds the built-in 0.00 number format and is swapped in
                    ' only on cells that receive numbers, while cellStyle is the plain bordered
                    ' style every new cell starts with.
                    Dim font3 As IFont = workbook.CreateFont
                    font3.FontHeightInPoints = 9
                    font3.FontName = "宋体"

                    Dim cellStyle3 As ICellStyle = workbook.CreateCellStyle
                    cellStyle3.SetFont(font3)
                    cellStyle3.VerticalAlignment = VerticalAlignment.Center
                    cellStyle3.Alignment = HorizontalAlignment.Center
                    cellStyle3.DataFormat = HSSFDataFormat.GetBuiltinFormat("0.00")
                    cellStyle3.BorderBottom = BorderStyle.Thin
                    cellStyle3.BorderLeft = BorderStyle.Thin
                    cellStyle3.BorderRight = BorderStyle.Thin
                    cellStyle3.BorderTop = BorderStyle.Thin
                    cellStyle3.ShrinkToFit = True

                    Dim cellStyle As ICellStyle = workbook.CreateCellStyle
                    cellStyle.SetFont(font3)

                    cellStyle.VerticalAlignment = VerticalAlignment.Center
                    cellStyle.Alignment = HorizontalAlignment.Center
                    cellStyle.BorderBottom = BorderStyle.Thin
                    cellStyle.BorderLeft = BorderStyle.Thin
                    cellStyle.BorderRight = BorderStyle.Thin
                    cellStyle.BorderTop = BorderStyle.Thin
                    cellStyle.ShrinkToFit = True

                    ' Maps each exported type code to the next free row index after its padded
                    ' data; entries are added in j order and read back by position with ElementAt
                    ' for the contents sheet. Add throws on a repeated key, so each j must give a
                    ' distinct code.
                    Dim gxcount As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)

                    ' The fixed order 1 to 34 decides the order of the contents entries, and the
                    ' value of j picks the column for the elevation difference and which extra
                    ' line fields are shown.
                    For j As Integer = 1 To 34

                        ' The returned code is used both as the Type value in the queries and as
                        ' the name of the template sheet to fill.
                        Dim tubie02 As String = Module1.GetPipeTypeCode(j)
                        '==================================================================
                        '查询图幅下分类（管线点、管线线、地名点）
                        '==================================================================
                        sql = "select * from Point where Type = ? and MapCode = ? order by Exp_No,PXDH,DH"
                        ' Points come back ordered by Exp_No, then PXDH, then DH, which is the
                        ' order their rows appear on the sheet.
                        Dim dstable_type As New DataTable
                        Dim oledbda_type As OleDbDataAdapter
                        oledbda_type = New OleDbDataAdapter(sql, oledbconn)
                        ' OLE DB parameters bind by position to the ? markers, so these
                        ' AddWithValue calls must stay in the same order as Type and MapCode in
                        ' the SQL.
                        oledbda_type.SelectCommand.Parameters.AddWithValue("Type", tubie02)
                        oledbda_type.SelectCommand.Parameters.AddWithValue("MapCode", mapcode)
                        oledbda_type.Fill(dstable_type)

                        Dim row As Integer
                        sheet1 = workbook.GetSheet(tubie02)
                        ' A type with no points in this map sheet loses its template sheet, so the
                        ' finished workbook carries only the types present.
                        If dstable_type.Rows.Count = 0 Then
                            workbook.RemoveSheetAt(workbook.GetSheetIndex(sheet1))
                        Else
                            ' Rows 0 to 2, across columns 0 to 18, repeat at the top of each
                            ' printed page, which is why data starts at row 3.
                            sheet1.RepeatingRows = New NPOI.SS.Util.CellRangeAddress(0, 2, 0, 18)
                            Dim rtjs02 As String = ""

                            '==================================================================
                            '查询工作区归属权属
                            '==================================================================
                            sql = "select * from Point where Type = ? and MapCode = ? and (Belong<>'' and Belong is not null and Belong<>'无') order by PXDH,DH"

                            ' Only the first matching Belong, in PXDH then DH order, becomes the
                            ' owner for the whole sheet; points whose owner is empty, null or '无'
                            ' are skipped by the query, and if none remain the owner stays empty.
                            Dim oledbda_gzqgssl As OleDbDataAdapter
                            Dim dstable_gzqgssl As New DataTable
                            oledbda_gzqgssl = New OleDbDataAdapter(sql, oledbconn)
                            oledbda_gzqgssl.SelectCommand.Parameters.AddWithValue("Type", tubie02)
                            oledbda_gzqgssl.SelectCommand.Parameters.AddWithValue("MapCode", mapcode)
                            oledbda_gzqgssl.Fill(dstable_gzqgssl)
                            If dstable_gzqgssl.Rows.Count > 0 Then
                                rtjs02 = dstable_gzqgssl.Rows(0).Item("Belong").ToString()
                            End If
                            oledbda_gzqgssl.Dispose()
                            dstable_gzqgssl.Dispose()

                            ' The owner code is replaced with mingcheng from the first jsunit row
                            ' whose bm matches; with no match the code itself is printed in the
                            ' header.
                            sql = "select * from jsunit where bm = ?"
                            Dim odatable_jsunit As OleDbDataAdapter
                            Dim dt_jsunit As New DataTable
                            odatable_jsunit = New OleDbDataAdapter(sql, szoledbconn)
                            odatable_jsunit.SelectCommand.Parameters.AddWithValue("bm", rtjs02)
                            odatable_jsunit.Fill(dt_jsunit)
                            If dt_jsunit.Rows.Count > 0 Then
                                rtjs02 = dt_jsunit.Rows(0).Item("mingcheng").ToString()
                            End If
                            ' row is the next free sheet row for this type and keeps growing
                            ' across all its points.
                            row = 3
                            ' Each point of this type and map code is visited once, in query
                            ' order, and adds one row per connecting line.
                            For m As Integer = 0 To dstable_type.Rows.Count - 1
                                Dim DH As String = dstable_type.Rows(m).Item("dh").ToString()
                                Dim cldh As String = DH
                                ' Strips a one-character suffix after an underscore from the point
                                ' number, so "J12_1" becomes "J12". A point number shorter than
                                ' two characters is kept as it is.
                                If DH.Length >= 2 AndAlso DH.Substring(DH.Length - 2, 1) = "_" Then
                                    cldh = DH.Substring(0, DH.Length - 2)
                                End If
                                Dim ExpNo As String = dstable_type.Rows(m).Item("Exp_No").ToString()
                                Dim test As String = ""
                                ' The second column shows a shortened Exp_No: a value of eight or
                                ' more characters keeps its first two and last six, so WS00012345
                                ' becomes WS012345; a shorter value is replaced by the point
                                ' number DH.
                                If ExpNo.Length < 8 Then
                                    test = DH
                                Else
                                    test = ExpNo.Substring(0, 2) & ExpNo.Substring(ExpNo.Length - 6)
                                End If

                                ' counts is shared by both line passes of this point, so the point
                                ' number and short number appear only on its first row; a point
                                ' with no connecting lines produces no row at all.
                                Dim counts As Integer = 0
                                ''''endpoint
                                sql = "select * from Line where qdh = ? and Flowdir='+' order by E_Point,zdh,ID"
                                ' First pass: lines with Flowdir '+' whose start point qdh is this
                                ' point; each row shows the far end and takes S_Deep as this
                                ' point's depth.
                                Dim oledbda As OleDbDataAdapter
                                Dim dstable As New DataTable
                                oledbda = New OleDbDataAdapter(sql, oledbconn)
                                oledbda.SelectCommand.Parameters.AddWithValue("qdh", DH)
                                oledbda.Fill(dstable)

                                For k As Integer = 0 To dstable.Rows.Count - 1
                                    ' All 19 cells, 0 to 18, are created up front with the text
                                    ' style, so the later Cells(n) lookups by position always find
                                    ' cell n and the grid stays bordered where values are left
                                    ' blank.
                                    Dim rows1 As IRow = sheet1.CreateRow(row)
                                    rows1.HeightInPoints = 14.5F

                                    For w As Integer = 0 To 18
                                        rows1.CreateCell(w).CellStyle = cellStyle
                                    Next
                                    If counts = 0 Then
                                        rows1.Cells(0).SetCellValue(cldh)
                                        rows1.Cells(1).SetCellValue(test)
                                    End If


                                    ' Feature, Subsid, coordinates and elevation come from the
                                    ' point, not the line, so they repeat on every row of the
                                    ' point.
                                    Dim Feature As String = dstable_type.Rows(m).Item("Feature").ToString()
                                    rows1.Cells(6).SetCellValue(Feature)
                                    Dim Subsid As String = dstable_type.Rows(m).Item("Subsid").ToString()
                                    rows1.Cells(7).SetCellValue(Subsid)

                                    Try
                                        ' Assigning the field to a Double throws for a null or
                                        ' non-numeric value; the empty Catch then leaves the cell
                                        ' blank, and a zero coordinate is left blank as well.
                                        Dim X As Double = dstable_type.Rows(m).Item("X")
                                        If X <> 0 Then
                                            Dim cell_8 As ICell = rows1.Cells(8)
                                            cell_8.SetCellValue(X)
                                            cell_8.CellStyle = cellStyle3
                                        End If
                                    Catch
                                    End Try

                                    Try
                                        ' Y goes to column 9 under the same null and zero rules as
                                        ' X.
                                        Dim Y As Double = dstable_type.Rows(m).Item("Y")
                                        If Y <> 0 Then
                                            Dim cell_8 As ICell = rows1.Cells(9)
                                            cell_8.SetCellValue(Y)
                                            cell_8.CellStyle = cellStyle3
                                        End If
                                    Catch
                                    End Try
                                    ' d_ok tells whether both the elevation and the line depth
                                    ' could be read: it is set once High converts and cleared if
                                    ' the depth fails, and the difference is written only while it
                                    ' stays true.
                                    Dim f_high As Double = 0.0
                                    Dim d_ok As Boolean = False
                                    Try
                                        ' f_high keeps 0.0 when High is null or non-numeric, and
                                        ' the difference below is then not written.
                                        f_high = dstable_type.Rows(m).Item("High")
                                        d_ok = True
                                        ' A valid zero elevation is left blank in column 10 but
                                        ' still counts as readable for d_ok.
                                        If f_high <> 0 Then
                                            Dim cell_8 As ICell = rows1.Cells(10)
                                            cell_8.SetCellValue(f_high)
                                            cell_8.CellStyle = cellStyle3
                                        End If
                                    Catch

                                    End Try

                                    ' The far end is shortened by the same eight-character rule as
                                    ' Exp_No; when E_Point is shorter, the line's zdh is shown
                                    ' instead.
                                    Dim endPointNo As String = dstable.Rows(k).Item("E_Point").ToString()
                                    Dim shortPointNo As String = ""
                                    If endPointNo.Length < 8 Then
                                        shortPointNo = dstable.Rows(k).Item("zdh").ToString()
                                    Else
                                        shortPointNo = endPointNo.Substring(0, 2) & endPointNo.Substring(endPointNo.Length - 6)
                                    End If
                                    ' Columns 2 to 5 describe the line itself: the other end,
                                    ' EmBed, Material and PSize.
                                    rows1.Cells(2).SetCellValue(shortPointNo)
                                    Dim EmBed As String = dstable.Rows(k).Item("EmBed").ToString()
                                    rows1.Cells(3).SetCellValue(EmBed)

                                    Dim Material As String = dstable.Rows(k).Item("Material").ToString()
                                    rows1.Cells(4).SetCellValue(Material)

                                    Dim PSize As String = dstable.Rows(k).Item("PSize").ToString()
                                    rows1.Cells(5).SetCellValue(PSize)

                                    ' Unlike the coordinates, the depth is written even when it is
                                    ' zero; only a read failure leaves it blank, and that also
                                    ' clears d_ok.
                                    Dim s_Deep As Double = 0.0
                                    Try
                                        s_Deep = dstable.Rows(k).Item("S_Deep")
                                        Dim cell_13 As ICell = rows1.Cells(13)
                                        cell_13.SetCellValue(s_Deep)
                                        cell_13.CellStyle = cellStyle3
                                    Catch
                                        d_ok = False
                                    End Try

                                    ' The difference is the point elevation minus the depth, each
                                    ' passed through Module1.Round with 2; for example High 45.30
                                    ' and S_Deep 1.25 give 44.05. A difference of exactly zero is
                                    ' never written.
                                    Dim d As Double = Module1.Round(f_high, 2) - Module1.Round(s_Deep, 2)
                                    If Not d_ok Then d = 0

                                    ' Codes 1 to 3, 14 to 16 and 26 to 32 put the difference in
                                    ' column 11 and codes 4 to 7 in column 12; codes 8 to 13 and
                                    ' 17 to 25 use column 12 only when EmBed is one of the six
                                    ' trench kinds listed, otherwise column 11. Codes 33 and 34
                                    ' get no difference.
                                    If j = 1 Or j = 2 Or j = 3 Then
                                        Try
                                            If d <> 0 Then
                                                Dim cell_11 As ICell = rows1.Cells(11)
                                                cell_11.SetCellValue(d)
                                                cell_11.CellStyle = cellStyle3
                                            End If

                                        Catch

                                        End Try
                                    ElseIf j = 4 Or j = 5 Or j = 6 Or j = 7 Then
                                        Try
                                            If d <> 0 Then
                                                Dim cell_12 As ICell = rows1.Cells(12)
                                                cell_12.SetCellValue(d)
                                                cell_12.CellStyle = cellStyle3

                                            End If

                                        Catch

                                        End Try
                                    ElseIf j = 8 Or j = 9 Or j = 10 Or j = 11 Or j = 12 Or j = 13 Then
                                        ' The six EmBed values must match the stored text exactly;
                                        ' any other spelling sends the difference to column 11.
                                        If EmBed = "方沟" Or EmBed = "管沟" Or EmBed = "矩形管沟" Or EmBed = "圆形管沟" Or EmBed = "拱形管沟" Or EmBed = "小管沟" Then
                                            Try
                                                If d <> 0 Then
                                                    Dim cell_12 As ICell = rows1.Cells(12)
                                                    cell_12.SetCellValue(d)
                                                    cell_12.CellStyle = cellStyle3
                                                End If

                                            Catch
                                            End Try
                                        Else
                                            Try
                                                If d <> 0 Then
                                                    Dim cell_11 As ICell = rows1.Cells(11)
                                                    cell_11.SetCellValue(d)
                                                    cell_11.CellStyle = cellStyle3
                                                End If

                                            Catch

                                            End Try
                                        End If

                                    ElseIf j = 14 Or j = 15 Or j = 16 Then

                                        Try
                                            If d <> 0 Then
                                                Dim cell_11 As ICell = rows1.Cells(11)
                                                cell_11.SetCellValue(d)
                                                cell_11.CellStyle = cellStyle3
                                            End If

                                        Catch

                                        End Try

                                    ElseIf j = 17 Or j = 18 Or j = 19 Or j = 20 Or j = 21 Or j = 22 Or j = 23 Or j = 24 Or j = 25 Then
                                        If EmBed = "方沟" Or EmBed = "管沟" Or EmBed = "矩形管沟" Or EmBed = "圆形管沟" Or EmBed = "拱形管沟" Or EmBed = "小管沟" Then
                                            Try
                                                If d <> 0 Then
                                                    Dim cell_12 As ICell = rows1.Cells(12)
                                                    cell_12.SetCellValue(d)
                                                    cell_12.CellStyle = cellStyle3
                                                End If

                                            Catch
                                            End Try
                                        Else
                                            Try
                                                If d <> 0 Then
                                                    Dim cell_11 As ICell = rows1.Cells(11)
                                                    cell_11.SetCellValue(d)
                                                    cell_11.CellStyle = cellStyle3
                                                End If

                                            Catch

                                            End Try
                                        End If

                                    ElseIf j = 26 Or j = 27 Or j = 28 Or j = 29 Or j = 30 Or j = 31 Or j = 32 Then
                                        Try
                                            If d <> 0 Then
                                                Dim cell_11 As ICell = rows1.Cells(11)
                                                cell_11.SetCellValue(d)
                                                cell_11.CellStyle = cellStyle3
                                            End If

                                        Catch

                                        End Try

                                    End If

                                    ' Cable count is filled only for codes 8 to 13 and 17 to 25; a
                                    ' null CabNum makes Convert.ToInt32 throw, which is swallowed,
                                    ' and a zero count is left blank.
                                    If j = 8 Or j = 9 Or j = 10 Or j = 11 Or j = 12 Or j = 13 Or j = 17 Or j = 18 Or j = 19 Or j = 20 Or j = 21 Or j = 22 Or j = 23 Or j = 24 Or j = 25 Then
                                        Try
                                            Dim Cabnum1 As Integer = Convert.ToInt32(dstable.Rows(k).Item("CabNum"))

                                            If Cabnum1 <> 0 Then
                                                rows1.Cells(14).SetCellValue(Cabnum1)

                                            End If

                                        Catch

                                        End Try
                                    End If

                                    ' Holes are shown as total/used, so TotalHole 6 and UsedHole 2
                                    ' give 6/2, and only when TotalHole converts to a non-zero
                                    ' integer; an empty or non-numeric total throws inside the Try
                                    ' and leaves the cell blank.
                                    If j = 8 Or j = 9 Or j = 10 Or j = 11 Or j = 12 Or j = 13 Or j = 17 Or j = 18 Or j = 19 Or j = 20 Or j = 21 Or j = 22 Or j = 23 Or j = 24 Or j = 25 Then
                                        Try
                                            Dim totalHole As String = dstable.Rows(k).Item("TotalHole").ToString()
                                            Dim usedHole As String = dstable.Rows(k).Item("UsedHole").ToString()
                                            Dim zhs As Integer = Convert.ToInt32(totalHole)
                                            If zhs <> 0 Then
                                                rows1.Cells(15).SetCellValue(totalHole & "/" & usedHole)
                                            End If

                                        Catch

                                        End Try
                                    End If

                                    ' For codes 8 to 13 column 16 shows Voltage without its last
                                    ' two characters, so a five-character value keeps its first
                                    ' three; values of three characters or fewer, or a result of
                                    ' 0, leave the cell blank. Every other code shows HXL there
                                    ' instead.
                                    If j = 8 Or j = 9 Or j = 10 Or j = 11 Or j = 12 Or j = 13 Then
                                        Dim Voltage As String = dstable.Rows(k).Item("Voltage").ToString
                                        If Voltage.Length > 3 Then
                                            Dim Voltage1 As String = Voltage.Substring(0, Voltage.Length - 2)
                                            If Voltage1 <> "0" Then
                                                rows1.Cells(16).SetCellValue(Voltage1)
                                            End If
                                        End If


                                    Else
                                        Dim HXL As String = dstable.Rows(k).Item("HXL").ToString
                                        rows1.Cells(16).SetCellValue(HXL)

                                    End If

                                    Try
                                        ' A null or unparseable Mdate throws inside the Try and
                                        ' leaves the date blank; ToShortDateString uses the
                                        ' current culture, so the printed form follows the
                                        ' machine's regional settings.
                                        Dim Mdate As String = Convert.ToDateTime(dstable.Rows(k).Item("Mdate")).ToShortDateString

                                        rows1.Cells(17).SetCellValue(Mdate)

                                    Catch
                                    End Try
                                    ' Note is written on every row; a null field becomes an empty
                                    ' string through ToString.
                                    Dim Note As String = dstable.Rows(k).Item("Note").ToString

                                    rows1.Cells(18).SetCellValue(Note)
                                    row = row + 1
                                    counts = counts + 1
                                Next

                                ''''startpoint
                                sql = "select * from Line where zdh = ? and Flowdir='+' order by S_Point,qdh,ID"
                                ' Second pass: lines with Flowdir '+' whose end point zdh is this
                                ' point; each row shows the start point and uses E_Deep as this
                                ' point's depth, filling the other columns by the same rules as
                                ' the first pass.
                                oledbda = New OleDbDataAdapter(sql, oledbconn)
                                oledbda.SelectCommand.Parameters.AddWithValue("zdh", DH)
                                ' A new DataTable is needed because Fill would otherwise add these
                                ' lines to the rows left from the first pass.
                                dstable = New DataTable
                                oledbda.Fill(dstable)

                                For k As Integer = 0 To dstable.Rows.Count - 1
                                    Dim rows1 As IRow = sheet1.CreateRow(row)
                                    rows1.HeightInPoints = 14.5F

                                    For w As Integer = 0 To 18
                                        rows1.CreateCell(w).CellStyle = cellStyle

                                    Next
                                    If counts = 0 Then
                                        rows1.Cells(0).SetCellValue(cldh)
                                        rows1.Cells(1).SetCellValue(test)
                                    End If

                                    Dim Feature As String = dstable_type.Rows(m).Item("Feature").ToString()
                                    rows1.Cells(6).SetCellValue(Feature)
                                    Dim Subsid As String = dstable_type.Rows(m).Item("Subsid").ToString()
                                    rows1.Cells(7).SetCellValue(Subsid)

                                    Try
                                        Dim X As Double = dstable_type.Rows(m).Item("X")
                                        If X <> 0 Then
                                            Dim cell_8 As ICell = rows1.Cells(8)
                                            cell_8.SetCellValue(X)
                                            cell_8.CellStyle = cellStyle3
                                        End If
                                    Catch
                                    End Try

                                    Try
                                        Dim Y As Double = dstable_type.Rows(m).Item("Y")
                                        If Y <> 0 Then
                                            Dim cell_9 As ICell = rows1.Cells(9)
                                            cell_9.SetCellValue(Y)
                                            cell_9.CellStyle = cellStyle3
                                        End If
                                    Catch
                                    End Try
                                    Dim f_high As Double = 0.0
                                    Dim d_ok As Boolean = False
                                    Try
                                        f_high = dstable_type.Rows(m).Item("High")
                                        d_ok = True
                                        If f_high <> 0 Then
                                            Dim cell_10 As ICell = rows1.Cells(10)
                                            cell_10.SetCellValue(f_high)
                                            cell_10.CellStyle = cellStyle3
                                        End If
                                    Catch

                                    End Try
                                    ' The start point falls back to the line's qdh when S_Point is
                                    ' shorter than eight characters.
                                    Dim startPointNo As String = dstable.Rows(k).Item("S_Point").ToString()
                                    Dim shortPointNo As String = ""
                                    If startPointNo.Length < 8 Then
                                        shortPointNo = dstable.Rows(k).Item("qdh").ToString()
                                    Else
                                        shortPointNo = startPointNo.Substring(0, 2) & startPointNo.Substring(startPointNo.Length - 6)
                                    End If
                                    rows1.Cells(2).SetCellValue(shortPointNo)
                                    Dim EmBed As String = dstable.Rows(k).Item("EmBed").ToString()
                                    rows1.Cells(3).SetCellValue(EmBed)

                                    Dim Material As String = dstable.Rows(k).Item("Material").ToString()
                                    rows1.Cells(4).SetCellValue(Material)

                                    Dim PSize As String = dstable.Rows(k).Item("PSize").ToString()
                                    rows1.Cells(5).SetCellValue(PSize)

                                    Dim e_Deep As Double = 0.0
                                    Try
                                        e_Deep = dstable.Rows(k).Item("E_Deep")
                                        Dim cell_13 As ICell = rows1.Cells(13)
                                        cell_13.SetCellValue(e_Deep)
                                        cell_13.CellStyle = cellStyle3

                                    Catch
                                        d_ok = False
                                    End Try


                                    ' Same difference as in the first pass but with the end depth;
                                    ' a failed read of High or E_Deep forces it to zero, so
                                    ' nothing is written.
                                    Dim d As Double = Module1.Round(f_high, 2) - Module1.Round(e_Deep, 2)
                                    If Not d_ok Then d = 0

                                    If j = 1 Or j = 2 Or j = 3 Then
                                        Try
                                            If d <> 0 Then
                                                Dim cell_11 As ICell = rows1.Cells(11)
                                                cell_11.SetCellValue(d)
                                                cell_11.CellStyle = cellStyle3
                                            End If

                                        Catch

                                        End Try

                                    ElseIf j = 4 Or j = 5 Or j = 6 Or j = 7 Then
                                        Try
                                            If d <> 0 Then

                                                Dim cell_12 As ICell = rows1.Cells(12)
                                                cell_12.SetCellValue(d)
                                                cell_12.CellStyle = cellStyle3
                                            End If

                                        Catch

                                        End Try

                                    ElseIf j = 8 Or j = 9 Or j = 10 Or j = 11 Or j = 12 Or j = 13 Then
                                        If EmBed = "方沟" Or EmBed = "管沟" Or EmBed = "矩形管沟" Or EmBed = "圆形管沟" Or EmBed = "拱形管沟" Or EmBed = "小管沟" Then
                                            Try
                                                If d <> 0 Then
                                                    Dim cell_12 As ICell = rows1.Cells(12)
                                                    cell_12.SetCellValue(d)
                                                    cell_12.CellStyle = cellStyle3
                                                End If

                                            Catch

                                            End Try
                                        Else
                                            Try
                                                If d <> 0 Then
                                                    Dim cell_11 As ICell = rows1.Cells(11)
                                                    cell_11.SetCellValue(d)
                                                    cell_11.CellStyle = cellStyle3
                                                End If

                                            Catch

                                            End Try
                                        End If
                                    ElseIf j = 14 Or j = 15 Or j = 16 Then

                                        Try
                                            If d <> 0 Then
                                                Dim cell_11 As ICell = rows1.Cells(11)
                                                cell_11.SetCellValue(d)
                                                cell_11.CellStyle = cellStyle3
                                            End If

                                        Catch

                                        End Try

                                    ElseIf j = 17 Or j = 18 Or j = 19 Or j = 20 Or j = 21 Or j = 22 Or j = 23 Or j = 24 Or j = 25 Then
                                        If EmBed = "方沟" Or EmBed = "管沟" Or EmBed = "矩形管沟" Or EmBed = "圆形管沟" Or EmBed = "拱形管沟" Or EmBed = "小管沟" Then
                                            Try
                                                If d <> 0 Then
                                                    Dim cell_12 As ICell = rows1.Cells(12)
                                                    cell_12.SetCellValue(d)
                                                    cell_12.CellStyle = cellStyle3
                                                End If

                                            Catch
                                            End Try
                                        Else
                                            Try
                                                If d <> 0 Then
                                                    Dim cell_11 As ICell = rows1.Cells(11)
                                                    cell_11.SetCellValue(d)
                                                    cell_11.CellStyle = cellStyle3
                                                End If

                                            Catch

                                            End Try
                                        End If

                                    ElseIf j = 26 Or j = 27 Or j = 28 Or j = 29 Or j = 30 Or j = 31 Or j = 32 Then
                                        Try
                                            If d <> 0 Then
                                                Dim cell_11 As ICell = rows1.Cells(11)
                                                cell_11.SetCellValue(d)
                                                cell_11.CellStyle = cellStyle3
                                            End If

                                        Catch

                                        End Try

                                    End If

                                    If j = 8 Or j = 9 Or j = 10 Or j = 11 Or j = 12 Or j = 13 Or j = 17 Or j = 18 Or j = 19 Or j = 20 Or j = 21 Or j = 22 Or j = 23 Or j = 24 Or j = 25 Then
                                        Try
                                            Dim Cabnum1 As Integer = Convert.ToInt32(dstable.Rows(k).Item("CabNum"))

                                            If Cabnum1 <> 0 Then
                                                rows1.Cells(14).SetCellValue(Cabnum1)

                                            End If

                                        Catch

                                        End Try
                                    End If

                                    If j = 8 Or j = 9 Or j = 10 Or j = 11 Or j = 12 Or j = 13 Or j = 17 Or j = 18 Or j = 19 Or j = 20 Or j = 21 Or j = 22 Or j = 23 Or j = 24 Or j = 25 Then
                                        Try
                                            Dim totalHole As String = dstable.Rows(k).Item("TotalHole").ToString()
                                            Dim usedHole As String = dstable.Rows(k).Item("UsedHole").ToString()
                                            Dim zhs As Integer = Convert.ToInt32(totalHole)
                                            If zhs <> 0 Then
                                                rows1.Cells(15).SetCellValue(totalHole & "/" & usedHole)
                                            End If

                                        Catch

                                        End Try
                                    End If

                                    If j = 8 Or j = 9 Or j = 10 Or j = 11 Or j = 12 Or j = 13 Then
                                        Dim Voltage As String = dstable.Rows(k).Item("Voltage").ToString
                                        If Voltage.Length > 3 Then
                                            Dim Voltage1 As String = Voltage.Substring(0, Voltage.Length - 2)
                                            If Voltage1 <> "0" Then
                                                rows1.Cells(16).SetCellValue(Voltage1)
                                            End If
                                        End If
                                    Else
                                        Dim HXL As String = dstable.Rows(k).Item("HXL").ToString
                                        rows1.Cells(16).SetCellValue(HXL)

                                    End If

                                    Try
                                        Dim Mdate As String = Convert.ToDateTime(dstable.Rows(k).Item("Mdate")).ToShortDateString


                                        rows1.Cells(17).SetCellValue(Mdate)

                                    Catch
                                    End Try
                                    Dim Note As String = dstable.Rows(k).Item("Note").ToString

                                    rows1.Cells(18).SetCellValue(Note)
                                    If Note.Length > 5 Then
                                        rows1.Cells(18).CellStyle.ShrinkToFit = True
                                    End If
                                    row = row + 1
                                    counts = counts + 1

                                Next
                                ' The meter advances once per point, after both passes, whether or
                                ' not the point produced any rows.
                                pm.MeterProgress()
                            Next

                            ' Pads the data to whole pages of 25 rows with empty bordered rows;
                            ' for example 53 data rows leave a remainder of 3, so 22 blank rows
                            ' follow and the sheet ends after 75 data rows. An exact multiple,
                            ' including zero rows, adds nothing.
                            Dim ys As Integer = (row - 3) Mod 25
                            If ys > 0 Then
                                Dim cy As Integer = 25 - ys
                                For k As Integer = 0 To cy - 1
                                    Dim rows1 As IRow = sheet1.CreateRow(row)
                                    rows1.HeightInPoints = 14.5F

                                    For w As Integer = 0 To 18
                                        rows1.CreateCell(w).CellStyle = cellStyle
                                    Next
                                    row = row + 1
                                Next
                            End If
                            ' The stored value is the next free row index, so the contents sheet
                            ' subtracts the three header rows again to get the padded data count.
                            gxcount.Add(tubie02, row)

                            ' Header cells are filled after the data so the owner found above is
                            ' known; the template needs row 0 with cells at positions 0, 8, 10 and
                            ' 16.
                            sheet1.GetRow(0).Cells(0).SetCellValue("测区：" & msgbs)
                            sheet1.GetRow(0).Cells(8).SetCellValue("图幅号：" & mapcode)
                            sheet1.GetRow(0).Cells(10).SetCellValue("权属单位：" & rtjs02)
                            sheet1.GetRow(0).Cells(16).SetCellValue("调查日期：" & combelong)

                            ' Only the left section of the footer is set, joining the four staff
                            ' names with fixed spacing.
                            headerFooter01 = sheet1.Footer
                            headerFooter01.Left = " 制表：" & weiye & "               校对：" & jiaodui & "               检查：" & jiancha & "               项目负责人：" & fzr
                        End If

                    Next

                    Dim sheet_f As HSSFSheet
                    ' The cover and responsibility sheets are found by name and written at fixed
                    ' rows in column 0, so their layout must match the template.
                    sheet_f = workbook.GetSheet("封面")
                    sheet_f.GetRow(0).Cells(0).SetCellValue(khhz)
                    sheet_f.GetRow(4).Cells(0).SetCellValue("图幅号：" & mapcode)
                    sheet_f.GetRow(6).Cells(0).SetCellValue(fhm)
                    sheet_f.GetRow(8).Cells(0).SetCellValue(wbw)

                    Dim sheet_zrb As HSSFSheet
                    sheet_zrb = workbook.GetSheet("责任表")
                    sheet_zrb.GetRow(0).Cells(0).SetCellValue(khhz)
                    sheet_zrb.GetRow(9).Cells(0).SetCellValue("工程负责人：" & fzr)
                    sheet_zrb.GetRow(11).Cells(0).SetCellValue("校　  　对：" & jiaodui)
                    sheet_zrb.GetRow(13).Cells(0).SetCellValue("检　  　查：" & jiancha)
                    sheet_zrb.GetRow(16).Cells(0).SetCellValue(fhm)
                    sheet_zrb.GetRow(18).Cells(0).SetCellValue(wbw)

                    Dim sheet_mulu As HSSFSheet
                    ' The contents sheet lists one entry per exported type from row 5 downward, in
                    ' the order the types were added to gxcount.
                    sheet_mulu = workbook.GetSheet("目录")
                    sheet_mulu.GetRow(3).Cells(2).SetCellValue("图幅号：" & mapcode)
                    Dim page As Integer = 0
                    For ii As Integer = 0 To gxcount.Count - 1

                        ' Page span of a type: padded data rows divided by 25, minus one, but not
                        ' below zero; 75 rows give pages page+1 to page+3, and a type with no data
                        ' rows still claims one page. page carries the last page number into the
                        ' next entry.
                        Dim itemcounts As Integer = gxcount.ElementAt(ii).Value - 3
                        Dim counts As Integer = Math.Max(itemcounts \ 25 - 1, 0)
                        Dim page1 As Integer = page + 1
                        Dim epage As Integer = page1 + counts
                        Dim key As String = gxcount.ElementAt(ii).Key

                        ' Module1.GetCNName gives the name shown in brackets after the type code;
                        ' its length in characters picks the dot padding that follows: seven dots
                        ' for two characters, five for three, three for four, none otherwise.
                        Dim cnname As String = Module1.GetCNName(key)

                        Dim mulustr As String = ""
                        If cnname.Length = 2 Then
                            mulustr = key & "（" & cnname & "）......."
                        ElseIf cnname.Length = 3 Then
                            mulustr = key & "（" & cnname & "）....."
                        ElseIf cnname.Length = 4 Then
                            mulustr = key & "（" & cnname & "）..."
                        Else
                            mulustr = key & "（" & cnname & "）"
                        End If

                        ' Column 2 holds a fixed dot leader and column 3 the page range text; the
                        ' contents template must have a row from 5 onward for every exported type.
                        sheet_mulu.GetRow(ii + 5).Cells(1).SetCellValue(mulustr)
                        sheet_mulu.GetRow(ii + 5).Cells(2).SetCellValue(".........................................................................")
                        sheet_mulu.GetRow(ii + 5).Cells(3).SetCellValue("第" & page1.ToString() & "-" & epage.ToString() & "页")

                        page = epage

                    Next
                    Try
                        ' SetActiveSheet takes a zero-based index, so the fourth remaining sheet
                        ' becomes active, and the fifth has its active flag cleared if set. Any
                        ' failure here, such as too few sheets left after removals, is ignored.
                        workbook.SetActiveSheet(3)

                        If workbook.GetSheetAt(4).IsActive Then
                            workbook.GetSheetAt(4).SetActive(False)
                        End If
                    Catch

                    End Try

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ' Only AutoCAD runtime exceptions are reported here; any other exception still
                    ' runs the Finally and then reaches the outer handler, which ends the loop
                    ' over map codes.
                    MsgBox(ex.Message)
                Finally
                    ' The workbook is written back over the template copy even when filling
                    ' stopped part way, so a partly filled file can remain in the output folder.
                    fs = File.Create(excelstr)
                    workbook.Write(fs)
                    fs.Close()
                End Try


            Next
        Catch ex As System.Exception
            ' An error that escapes one map sheet stops all remaining map sheets; the message is
            ' shown and control falls through to the cleanup below.
            MsgBox(ex.Message)
        End Try
        Try
            ' Cleanup and the completion message run after normal completion and after a reported
            ' error; an exception during cleanup skips the remaining steps and is ignored.
            oledbconn.Close()
            szoledbconn.Close()
            pm.Stop()
            MsgBox("导出分幅成果表完毕")
        Catch

        End Try


    End Sub


End Class
