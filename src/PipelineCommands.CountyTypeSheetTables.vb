' Builds one Excel workbook per map sheet from a pipeline survey Access database. Each workbook is
' copied from a template, and each distinct MapCode in the Point table becomes a file named after
' that code. For each of 34 type indexes, the points of that type and map code are read, and every
' line starting or ending at a point becomes one row on that type's sheet. Each sheet is padded to
' whole 25-row pages, and its final row count is kept in a dictionary. That dictionary later fills
' the page ranges on the contents sheet, after the cover and responsibility sheets are filled from
' the arguments. A progress meter sized to all Point rows is advanced once per point handled, and
' each workbook is written back to disk in a Finally block.
Imports System.IO
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports NPOI.HSSF.UserModel
Imports NPOI.POIFS.FileSystem
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util
Imports NPOI.HSSF.Util
Imports NPOI.SS
Imports NPOI

Partial Public Class PipelineCommands
    Implements IExtensionApplication

    ''' <summary>
    ''' The argument is expected to be an Object array of at least 11 items read by fixed index. Any
    ''' other value makes tp Nothing, so the first index throws before any connection is opened.
    ''' </summary>
    Public Sub ExportSheetTables(ByVal arg As Object)
        Dim tp As Object() = TryCast(arg, Object())
        Dim kzd As String = tp(0).ToString()
        Dim dbpath As String = tp(1).ToString()
        ' This second database is used only to turn an owner code into a name through its jsunit
        ' table. The path is built from syspath, not from the arguments.
        Dim szpath As String = syspath + "\gxsystem\GXSJBZK_SZ.mdb"
        Dim quyu As String = tp(2).ToString()
        Dim jclx As String = tp(8).ToString()
        Dim date1 As String = tp(3).ToString()
        Dim diaochadanwei As String = tp(9).ToString()
        Dim biaozhun As String = tp(6).ToString()
        Dim zhizao As String = tp(4).ToString()
        Dim jiancha As String = tp(5).ToString()
        Dim fuzeren As String = tp(7).ToString()
        Dim tubianhao As String = tp(10).ToString()


        ' The ACE provider is tried first and Jet only if opening fails. If both fail, the sub
        ' returns with no message and no file written.
        Dim accessconn As New OleDbConnection
        accessconn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + dbpath
        Try
            accessconn.Open()
        Catch
            accessconn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + dbpath
            Try
                accessconn.Open()
            Catch
                Exit Sub
            End Try
        End Try

        ' The system database is opened the same way. If both providers fail here, the project
        ' connection already opened is closed before returning.
        Dim mycon As New OleDbConnection
        mycon.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + szpath
        Try
            mycon.Open()
        Catch
            mycon.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + szpath
            Try
                mycon.Open()
            Catch
                accessconn.Close()
                Exit Sub
            End Try
        End Try
        ' Every Point row is loaded here only so that its count can size the progress meter below.
        Dim sqlstr As String = "select * from Point"
        Dim dt2 As New DataTable
        Dim da2 As New OleDbDataAdapter(sqlstr, accessconn)
        da2.Fill(dt2)

        ' The limit is the total number of points, while MeterProgress is called once per point of
        ' a matched type and map code. Points whose Type matches none of the 34 codes never
        ' advance the meter.
        Dim pm3 As New ProgressMeter
        pm3.Start("生成分幅成果表")
        pm3.SetLimit(dt2.Rows.Count)

        ' Declared outside the loop so that each pass over a map code overwrites it before it is
        ' used in file names and headers.
        Dim mapcode As String = ""
        Try
            ' Each distinct MapCode yields exactly one output file, written into the folder given
            ' by the first argument.
            sqlstr = "select distinct MapCode from Point"
            Dim dt As New DataTable
            Dim da As New OleDbDataAdapter(sqlstr, accessconn)
            da.Fill(dt)

            For n As Integer = 0 To dt.Rows.Count - 1
                mapcode = dt.Rows(n)("MapCode").ToString()
                Dim file As String = kzd + "\" + mapcode + ".xls"

                ' Any old output is removed and the template is copied over it. Copy also
                ' overwrites, so the delete only matters if the copy is changed.
                If System.IO.File.Exists(file) Then
                    System.IO.File.Delete(file)
                End If

                System.IO.File.Copy(syspath + "\gxsystem\cgbmbxcxl.xls", file, True)
                ' The whole workbook is read into memory and the stream is closed at once. This
                ' lets the Finally block recreate the same path for writing.
                Dim fs As FileStream = System.IO.File.OpenRead(file)
                Dim workbook As IWorkbook = New HSSFWorkbook(fs)
                fs.Close()
                Try
                    ' One font and two styles are made per workbook and shared by every cell.
                    ' Making them per cell would grow the workbook's style table with each row.
                    ' cellstyle2 differs only by its 0.00 number format and is used for numeric
                    ' cells.
                    Dim font As IFont = workbook.CreateFont
                    font.FontHeightInPoints = 9
                    font.FontName = "宋体"

                    Dim cellstyle2 As ICellStyle = workbook.CreateCellStyle
                    cellstyle2.SetFont(font)
                    cellstyle2.VerticalAlignment = NPOI.SS.UserModel.VerticalAlignment.Center
                    cellstyle2.Alignment = NPOI.SS.UserModel.HorizontalAlignment.Center
                    cellstyle2.DataFormat = HSSFDataFormat.GetBuiltinFormat("0.00")
                    cellstyle2.BorderBottom = NPOI.SS.UserModel.BorderStyle.Thin
                    cellstyle2.BorderLeft = NPOI.SS.UserModel.BorderStyle.Thin
                    cellstyle2.BorderRight = NPOI.SS.UserModel.BorderStyle.Thin
                    cellstyle2.BorderTop = NPOI.SS.UserModel.BorderStyle.Thin
                    cellstyle2.ShrinkToFit = True

                    Dim cellstyle As ICellStyle = workbook.CreateCellStyle
                    cellstyle.SetFont(font)
                    cellstyle.VerticalAlignment = NPOI.SS.UserModel.VerticalAlignment.Center
                    cellstyle.Alignment = NPOI.SS.UserModel.HorizontalAlignment.Center
                    cellstyle.BorderBottom = NPOI.SS.UserModel.BorderStyle.Thin
                    cellstyle.BorderLeft = NPOI.SS.UserModel.BorderStyle.Thin
                    cellstyle.BorderRight = NPOI.SS.UserModel.BorderStyle.Thin
                    cellstyle.BorderTop = NPOI.SS.UserModel.BorderStyle.Thin
                    cellstyle.ShrinkToFit = True

                    ' Maps each kept type sheet name to its final row index after padding. Entries
                    ' stay in insertion order, which is ascending type index, and that order
                    ' drives the contents list. Add throws if two type indexes give the same sheet
                    ' name.
                    Dim dict As New Dictionary(Of String, Integer)


                    ' The index ii selects the template sheet through GetPipeTypeCode and also
                    ' picks the depth and extra columns below. The depth branches handle only 1 to
                    ' 32, so types 33 and 34 never get a depth value.
                    For ii = 1 To 34
                        Dim ssn As String = GetPipeTypeCode(ii)

                        ' OleDb parameters are positional, so the two AddWithValue calls must stay
                        ' in the same order as the question marks. Their names are ignored. The
                        ' Exp_No, PXDH, DH ordering sets the order in which points appear on the
                        ' sheet.
                        sqlstr = "select * from Point where Type = ? and MapCode = ? order by Exp_No,PXDH,DH"
                        Dim dt1 As New DataTable
                        Dim da1 As New OleDbDataAdapter(sqlstr, accessconn)
                        da1.SelectCommand.Parameters.AddWithValue("@Type", If(ssn, ""))
                        da1.SelectCommand.Parameters.AddWithValue("@MapCode", mapcode)
                        da1.Fill(dt1)

                        ' The template must contain a sheet named by this code. Sheets of types
                        ' with no points in this map code are removed, so the output keeps only
                        ' the types that are present.
                        Dim sheet As ISheet = workbook.GetSheet(ssn)

                        If dt1.Rows.Count = 0 Then
                            workbook.RemoveSheetAt(workbook.GetSheetIndex(sheet))
                            Continue For
                        End If

                        ' Rows 0 to 2 are the template header and repeat on every printed page
                        ' across columns 0 to 17. Data therefore starts at row 3.
                        sheet.RepeatingRows = New CellRangeAddress(0, 2, 0, 17)

                        Dim klldw As String = ""

                        ' The owner shown in the header comes from the first point, by PXDH and
                        ' DH, whose Belong is non-empty and not '无'. Only that one row is used,
                        ' even if points on the sheet differ.
                        sqlstr = "select * from Point where Type = ? and MapCode = ? and (Belong is not null and Belong<>'' and Belong<>'无') order by PXDH,DH"
                        Dim daa As New OleDbDataAdapter(sqlstr, accessconn)
                        daa.SelectCommand.Parameters.AddWithValue("@Type", If(ssn, ""))
                        daa.SelectCommand.Parameters.AddWithValue("@MapCode", mapcode)
                        Dim dtt As New DataTable
                        daa.Fill(dtt)
                        If dtt.Rows.Count > 0 Then klldw = dtt.Rows(0)("Belong").ToString()
                        daa.Dispose()
                        dtt.Dispose()

                        ' If the owner code is found in jsunit, it is replaced by that row's
                        ' mingcheng. Otherwise the raw code is shown, or nothing when no point had
                        ' an owner.
                        sqlstr = "select * from jsunit where bm = ?"
                        Dim daa1 As New OleDbDataAdapter(sqlstr, mycon)
                        daa1.SelectCommand.Parameters.AddWithValue("@bm", klldw)
                        Dim dtt1 As New DataTable
                        daa1.Fill(dtt1)
                        If dtt1.Rows.Count > 0 Then klldw = dtt1.Rows(0)("mingcheng").ToString()


                        ' Next free row on the sheet. It only grows, across both line passes of
                        ' every point and then the padding.
                        Dim ssnm As Integer = 3

                        ' Each point is written in two passes: first the lines that start at it,
                        ' then the lines that end at it. A point with neither writes no rows at
                        ' all.
                        For kk = 0 To dt1.Rows.Count - 1
                            Dim name As String = dt1.Rows(kk)("dh").ToString
                            Dim pxdh As String = name
                            ' Drops a trailing two-character "_n" suffix, so "A12_1" is shown as
                            ' "A12". A name shorter than two characters is kept as it is.
                            If name.Length >= 2 AndAlso name.Substring(name.Length - 2, 1) = "_" Then
                                pxdh = name.Substring(0, name.Length - 2)
                            End If

                            ' Counts the rows already written for this point across both passes.
                            ' Only its first row gets the point name in column 0, so the name
                            ' appears once per group.
                            Dim hszd As Integer = 0

                            ' The full point name, suffix included, is matched against the line
                            ' start qdh. Only lines with Flowdir '+' are listed, and each one
                            ' gives one row.
                            sqlstr = "select * from Line where qdh = ? and Flowdir='+' order by E_Point,zdh,ID"
                            Dim daa2 As New OleDbDataAdapter(sqlstr, accessconn)
                            daa2.SelectCommand.Parameters.AddWithValue("@qdh", name)
                            Dim dtt2 As New DataTable
                            daa2.Fill(dtt2)

                            For hh = 0 To dtt2.Rows.Count - 1
                                ' All 18 cells are created in column order with the bordered style
                                ' first. Because of that, Cells(n) below is the cell at column n
                                ' and later writes never hit a missing cell.
                                Dim row As IRow = sheet.CreateRow(ssnm)
                                row.HeightInPoints = 14.5
                                For rr = 0 To 17
                                    row.CreateCell(rr).CellStyle = cellstyle
                                Next
                                If hszd = 0 Then
                                    row.Cells(0).SetCellValue(pxdh)
                                End If

                                ' Point attributes are repeated on every row of the point. Only
                                ' the name in column 0 is limited to the first row.
                                Dim bb As String = dt1.Rows(kk)("Feature").ToString()
                                row.Cells(5).SetCellValue(bb)

                                Dim zb As String = dt1.Rows(kk)("Subsid").ToString()
                                row.Cells(6).SetCellValue(zb)


                                ' A DBNull or non-numeric X fails the conversion to Double, and
                                ' the Catch leaves the cell blank. An X of exactly 0 is also left
                                ' blank.
                                Try
                                    Dim x As Double = dt1.Rows(kk)("X")
                                    If x <> 0 Then
                                        Dim hh7 As ICell = row.Cells(7)
                                        hh7.SetCellValue(x)
                                        hh7.CellStyle = cellstyle2
                                    End If

                                Catch ex As System.Exception
                                End Try


                                Try
                                    Dim y As Double = dt1.Rows(kk)("Y")
                                    If y <> 0 Then
                                        Dim hh8 As ICell = row.Cells(8)
                                        hh8.SetCellValue(y)
                                        hh8.CellStyle = cellstyle2
                                    End If

                                Catch ex As System.Exception
                                End Try

                                ' Declared outside the Try so that the depth calculation below
                                ' sees 0 when High is missing or unreadable.
                                Dim high As Double = 0
                                Try
                                    high = dt1.Rows(kk)("High")
                                    If high <> 0 Then
                                        Dim hh9 As ICell = row.Cells(9)
                                        hh9.SetCellValue(high)
                                        hh9.CellStyle = cellstyle2
                                    End If
                                Catch ex As System.Exception

                                End Try

                                ' The far end of the line is trimmed by the same two-character
                                ' suffix rule as the point name. For example, "B7_2" is shown as
                                ' "B7".
                                Dim name1 As String = dtt2.Rows(hh)("zdh").ToString()
                                Dim wjzdh As String = name1
                                If name1.Length >= 2 AndAlso name1.Substring(name1.Length - 2, 1) = "_" Then
                                    wjzdh = name1.Substring(0, name1.Length - 2)
                                End If

                                row.Cells(1).SetCellValue(wjzdh)

                                Dim Sburied As String = dtt2.Rows(hh)("EmBed").ToString()
                                row.Cells(2).SetCellValue(Sburied)

                                Dim material As String = dtt2.Rows(hh)("Material").ToString()
                                row.Cells(3).SetCellValue(material)

                                Dim psizes As String = dtt2.Rows(hh)("PSize").ToString()

                                row.Cells(4).SetCellValue(psizes)

                                ' The start depth is written to column 12 without the zero check
                                ' used for X, Y and High. A stored 0 is therefore shown, and only
                                ' an unreadable value leaves the cell blank.
                                Dim sburieddeep As Double = 0
                                Try
                                    sburieddeep = dtt2.Rows(hh)("S_Deep")
                                    Dim hh12 As ICell = row.Cells(12)
                                    hh12.SetCellValue(sburieddeep)
                                    hh12.CellStyle = cellstyle2
                                Catch ex As System.Exception

                                End Try

                                ' Depth is worked from values already rounded to two places, so it
                                ' matches the two-decimal cells. Example: High 12.346 and S_Deep
                                ' 1.204 give 12.35 - 1.20 = 11.15. If either field could not be
                                ' read, no depth is written.
                                Dim burieddeepth As Double = Round(high, 2) - Round(sburieddeep, 2)
                                If Not IsNumeric(dt1.Rows(kk)("High")) Or Not IsNumeric(dtt2.Rows(hh)("S_Deep")) Then burieddeepth = 0

                                ' The depth goes to column 10 or 11 by type. Types 1 to 3, 14 to
                                ' 16 and 28 to 32 use column 10, and types 4 to 7 use column 11.
                                ' Types 8 to 13 and 17 to 27 use column 11 only when EmBed is one
                                ' of the six listed trench values, and column 10 otherwise. For
                                ' example, ii 9 with EmBed "管沟" writes column 11.
                                If ii = 1 Or ii = 2 Or ii = 3 Then
                                    Try
                                        If burieddeepth <> 0 Then
                                            Dim hh10 As ICell = row.Cells(10)
                                            hh10.SetCellValue(burieddeepth)
                                            hh10.CellStyle = cellstyle2
                                        End If
                                    Catch ex As System.Exception
                                    End Try
                                ElseIf ii = 4 Or ii = 5 Or ii = 6 Or ii = 7 Then
                                    Try
                                        If burieddeepth <> 0 Then
                                            Dim hh11 As ICell = row.Cells(11)
                                            hh11.SetCellValue(burieddeepth)
                                            hh11.CellStyle = cellstyle2
                                        End If
                                    Catch ex As System.Exception
                                    End Try
                                ElseIf ii = 8 Or ii = 9 Or ii = 10 Or ii = 11 Or ii = 12 Or ii = 13 Then
                                    If Sburied = "方沟" Or Sburied = "管沟" Or Sburied = "矩形管沟" Or Sburied = "圆形管沟" Or Sburied = "拱形管沟" Or Sburied = "小管沟" Then
                                        Try
                                            If burieddeepth <> 0 Then
                                                Dim hh11 As ICell = row.Cells(11)
                                                hh11.SetCellValue(burieddeepth)
                                                hh11.CellStyle = cellstyle2
                                            End If
                                        Catch ex As System.Exception
                                        End Try
                                    Else
                                        Try
                                            If burieddeepth <> 0 Then
                                                Dim hh10 As ICell = row.Cells(10)
                                                hh10.SetCellValue(burieddeepth)
                                                hh10.CellStyle = cellstyle2
                                            End If
                                        Catch ex As System.Exception
                                        End Try
                                    End If
                                Else
                                    If ii = 14 Or ii = 15 Or ii = 16 Then
                                        Try
                                            If burieddeepth <> 0 Then
                                                Dim hh10 As ICell = row.Cells(10)
                                                hh10.SetCellValue(burieddeepth)
                                                hh10.CellStyle = cellstyle2
                                            End If
                                        Catch ex As System.Exception
                                        End Try
                                    ElseIf ii = 17 Or ii = 18 Or ii = 19 Or ii = 20 Or ii = 21 Or ii = 22 Or ii = 23 Or ii = 24 Or ii = 25 Or ii = 26 Or ii = 27 Then
                                        If Sburied = "方沟" Or Sburied = "管沟" Or Sburied = "矩形管沟" Or Sburied = "圆形管沟" Or Sburied = "拱形管沟" Or Sburied = "小管沟" Then
                                            Try
                                                If burieddeepth <> 0 Then
                                                    Dim hh11 As ICell = row.Cells(11)
                                                    hh11.SetCellValue(burieddeepth)
                                                    hh11.CellStyle = cellstyle2
                                                End If
                                            Catch ex As System.Exception
                                            End Try
                                        Else
                                            Try
                                                If burieddeepth <> 0 Then
                                                    Dim hh10 As ICell = row.Cells(10)
                                                    hh10.SetCellValue(burieddeepth)
                                                    hh10.CellStyle = cellstyle2
                                                End If
                                            Catch ex As System.Exception
                                            End Try
                                        End If
                                    ElseIf ii = 28 Or ii = 29 Or ii = 30 Or ii = 31 Or ii = 32 Then
                                        Try
                                            If burieddeepth <> 0 Then
                                                Dim hh10 As ICell = row.Cells(10)
                                                hh10.SetCellValue(burieddeepth)
                                                hh10.CellStyle = cellstyle2
                                            End If
                                        Catch ex As System.Exception
                                        End Try
                                    End If
                                End If


                                ' Cable count applies only to types 8 to 13 and 17 to 27. A DBNull
                                ' or non-integer CabNum throws in Convert.ToInt32 and is skipped,
                                ' and 0 is also left blank.
                                If ii = 8 Or ii = 9 Or ii = 10 Or ii = 11 Or ii = 12 Or ii = 13 Or ii = 17 Or ii = 18 Or ii = 19 Or ii = 20 Or ii = 21 Or ii = 22 Or ii = 23 Or ii = 24 Or ii = 25 Or ii = 26 Or ii = 27 Then
                                    Try
                                        Dim Holenumber As Integer = Convert.ToInt32(dtt2.Rows(hh)("CabNum"))
                                        If Holenumber <> 0 Then
                                            row.Cells(13).SetCellValue(CDbl(Holenumber))
                                        End If
                                    Catch ex As System.Exception
                                    End Try
                                End If

                                ' Written as text in the form total/used. For example, TotalHole
                                ' "12" and UsedHole "5" give "12/5". A total of 0 or one that does
                                ' not parse as an integer leaves the cell blank, while UsedHole is
                                ' copied as it is, even when empty.
                                If ii = 8 Or ii = 9 Or ii = 10 Or ii = 11 Or ii = 12 Or ii = 13 Or ii = 17 Or ii = 18 Or ii = 19 Or ii = 20 Or ii = 21 Or ii = 22 Or ii = 23 Or ii = 24 Or ii = 25 Or ii = 26 Or ii = 27 Then
                                    Try
                                        Dim Totalhole As String = dtt2.Rows(hh)("TotalHole").ToString()
                                        Dim Usedhole As String = dtt2.Rows(hh)("UsedHole").ToString()
                                        Dim s As Integer = Convert.ToInt32(Totalhole)
                                        If s <> 0 Then
                                            row.Cells(14).SetCellValue(Totalhole + "/" + Usedhole)
                                        End If
                                    Catch ex As System.Exception
                                    End Try
                                End If

                                ' For types 8 to 13, Voltage loses its last two characters only
                                ' when it is longer than three characters. For example, "10kV"
                                ' becomes "10", while "380" is not written at all and a trimmed
                                ' result of "0" is skipped. Every other type writes HXL as plain
                                ' text instead.
                                If ii = 8 Or ii = 9 Or ii = 10 Or ii = 11 Or ii = 12 Or ii = 13 Then
                                    Dim voltage As String = dtt2.Rows(hh)("Voltage").ToString()
                                    If voltage.Length > 3 Then
                                        Dim voltage1 As String = voltage.Substring(0, voltage.Length - 2)
                                        If voltage1 <> "0" Then
                                            row.Cells(15).SetCellValue(voltage1)
                                        End If
                                    End If
                                Else
                                    Dim Capacity As String = dtt2.Rows(hh)("HXL").ToString()
                                    row.Cells(15).SetCellValue(Capacity)
                                End If


                                Try

                                    ' The date is formatted with the current culture's short date
                                    ' pattern, so the text depends on the machine's regional
                                    ' settings. A DBNull or unparseable value leaves the cell
                                    ' blank.
                                    Dim Mdate As String = Convert.ToDateTime(dtt2.Rows(hh)("Mdate")).ToShortDateString()
                                    row.Cells(16).SetCellValue(Mdate)
                                Catch ex As System.Exception
                                End Try


                                Dim note As String = dt1.Rows(kk)("Note").ToString()
                                row.Cells(17).SetCellValue(note)

                                ' Both counters move together. ssnm places the next row, and hszd
                                ' keeps the point name off this point's later rows.
                                ssnm += 1
                                hszd += 1
                            Next

                            ' Second pass: lines that end at this point. The far end is now qdh
                            ' and the depth comes from E_Deep. hszd is not reset, so if the first
                            ' pass wrote rows, none of these rows repeat the name.
                            sqlstr = "select * from Line where zdh = ? and Flowdir='+' order by S_Point,qdh,ID"
                            Dim daa3 As New OleDbDataAdapter(sqlstr, accessconn)
                            daa3.SelectCommand.Parameters.AddWithValue("@zdh", name)
                            Dim dtt3 As New DataTable
                            daa3.Fill(dtt3)

                            For hh = 0 To dtt3.Rows.Count - 1

                                ' The row layout, point fields and error handling match the first
                                ' pass exactly. A change to one pass needs the same change in the
                                ' other.
                                Dim row As IRow = sheet.CreateRow(ssnm)
                                row.HeightInPoints = 14.5
                                For rr = 0 To 17
                                    row.CreateCell(rr).CellStyle = cellstyle
                                Next

                                If hszd = 0 Then
                                    row.Cells(0).SetCellValue(pxdh)
                                End If

                                Dim bb As String = dt1.Rows(kk)("Feature").ToString()
                                row.Cells(5).SetCellValue(bb)

                                Dim zb As String = dt1.Rows(kk)("Subsid").ToString()
                                row.Cells(6).SetCellValue(zb)


                                Try
                                    Dim x As Double = dt1.Rows(kk)("X")
                                    If x <> 0 Then
                                        Dim hh7 As ICell = row.Cells(7)
                                        hh7.SetCellValue(x)
                                        hh7.CellStyle = cellstyle2
                                    End If

                                Catch ex As System.Exception
                                End Try


                                Try
                                    Dim y As Double = dt1.Rows(kk)("Y")
                                    If y <> 0 Then
                                        Dim hh8 As ICell = row.Cells(8)
                                        hh8.SetCellValue(y)
                                        hh8.CellStyle = cellstyle2
                                    End If

                                Catch ex As System.Exception
                                End Try

                                Dim high As Double = 0
                                Try
                                    high = dt1.Rows(kk)("High")
                                    If high <> 0 Then
                                        Dim hh9 As ICell = row.Cells(9)
                                        hh9.SetCellValue(high)
                                        hh9.CellStyle = cellstyle2
                                    End If
                                Catch ex As System.Exception

                                End Try

                                ' Here the far end is the line's start point, shown in column 1
                                ' with the same suffix trimming.
                                Dim name1 As String = dtt3.Rows(hh)("qdh").ToString()
                                Dim wjzdh As String = name1
                                If name1.Length >= 2 AndAlso name1.Substring(name1.Length - 2, 1) = "_" Then
                                    wjzdh = name1.Substring(0, name1.Length - 2)
                                End If

                                row.Cells(1).SetCellValue(wjzdh)

                                Dim Sburied As String = dtt3.Rows(hh)("EmBed").ToString()
                                row.Cells(2).SetCellValue(Sburied)

                                Dim material As String = dtt3.Rows(hh)("Material").ToString()
                                row.Cells(3).SetCellValue(material)

                                Dim psizes As String = dtt3.Rows(hh)("PSize").ToString()

                                row.Cells(4).SetCellValue(psizes)

                                ' The end depth is written to column 12 with the same handling as
                                ' S_Deep above.
                                Dim eburieddeep As Double = 0
                                Try
                                    eburieddeep = dtt3.Rows(hh)("E_Deep")
                                    Dim hh12 As ICell = row.Cells(12)
                                    hh12.SetCellValue(eburieddeep)
                                    hh12.CellStyle = cellstyle2
                                Catch ex As System.Exception

                                End Try

                                ' Depth follows the same two-place rounding rule as above, using
                                ' the end depth instead of the start depth.
                                Dim burieddeepth As Double = Round(high, 2) - Round(eburieddeep, 2)
                                If Not IsNumeric(dt1.Rows(kk)("High")) Or Not IsNumeric(dtt3.Rows(hh)("E_Deep")) Then burieddeepth = 0

                                ' Same column choice by type and EmBed as in the first pass.
                                If ii = 1 Or ii = 2 Or ii = 3 Then
                                    Try
                                        If burieddeepth <> 0 Then
                                            Dim hh10 As ICell = row.Cells(10)
                                            hh10.SetCellValue(burieddeepth)
                                            hh10.CellStyle = cellstyle2
                                        End If
                                    Catch ex As System.Exception
                                    End Try
                                ElseIf ii = 4 Or ii = 5 Or ii = 6 Or ii = 7 Then
                                    Try
                                        If burieddeepth <> 0 Then
                                            Dim hh11 As ICell = row.Cells(11)
                                            hh11.SetCellValue(burieddeepth)
                                            hh11.CellStyle = cellstyle2
                                        End If
                                    Catch ex As System.Exception
                                    End Try
                                ElseIf ii = 8 Or ii = 9 Or ii = 10 Or ii = 11 Or ii = 12 Or ii = 13 Then
                                    If Sburied = "方沟" Or Sburied = "管沟" Or Sburied = "矩形管沟" Or Sburied = "圆形管沟" Or Sburied = "拱形管沟" Or Sburied = "小管沟" Then
                                        Try
                                            If burieddeepth <> 0 Then
                                                Dim hh11 As ICell = row.Cells(11)
                                                hh11.SetCellValue(burieddeepth)
                                                hh11.CellStyle = cellstyle2
                                            End If
                                        Catch ex As System.Exception
                                        End Try
                                    Else
                                        Try
                                            If burieddeepth <> 0 Then
                                                Dim hh10 As ICell = row.Cells(10)
                                                hh10.SetCellValue(burieddeepth)
                                                hh10.CellStyle = cellstyle2
                                            End If
                                        Catch ex As System.Exception
                                        End Try
                                    End If
                                Else
                                    If ii = 14 Or ii = 15 Or ii = 16 Then
                                        Try
                                            If burieddeepth <> 0 Then
                                                Dim hh10 As ICell = row.Cells(10)
                                                hh10.SetCellValue(burieddeepth)
                                                hh10.CellStyle = cellstyle2
                                            End If
                                        Catch ex As System.Exception
                                        End Try
                                    ElseIf ii = 17 Or ii = 18 Or ii = 19 Or ii = 20 Or ii = 21 Or ii = 22 Or ii = 23 Or ii = 24 Or ii = 25 Or ii = 26 Or ii = 27 Then
                                        If Sburied = "方沟" Or Sburied = "管沟" Or Sburied = "矩形管沟" Or Sburied = "圆形管沟" Or Sburied = "拱形管沟" Or Sburied = "小管沟" Then
                                            Try
                                                If burieddeepth <> 0 Then
                                                    Dim hh11 As ICell = row.Cells(11)
                                                    hh11.SetCellValue(burieddeepth)
                                                    hh11.CellStyle = cellstyle2
                                                End If
                                            Catch ex As System.Exception
                                            End Try
                                        Else
                                            Try
                                                If burieddeepth <> 0 Then
                                                    Dim hh10 As ICell = row.Cells(10)
                                                    hh10.SetCellValue(burieddeepth)
                                                    hh10.CellStyle = cellstyle2
                                                End If
                                            Catch ex As System.Exception
                                            End Try
                                        End If
                                    ElseIf ii = 28 Or ii = 29 Or ii = 30 Or ii = 31 Or ii = 32 Then
                                        Try
                                            If burieddeepth <> 0 Then
                                                Dim hh10 As ICell = row.Cells(10)
                                                hh10.SetCellValue(burieddeepth)
                                                hh10.CellStyle = cellstyle2
                                            End If
                                        Catch ex As System.Exception
                                        End Try
                                    End If
                                End If


                                ' Cable count and hole columns follow the same type rules as the
                                ' first pass, reading the ending line's fields.
                                If ii = 8 Or ii = 9 Or ii = 10 Or ii = 11 Or ii = 12 Or ii = 13 Or ii = 17 Or ii = 18 Or ii = 19 Or ii = 20 Or ii = 21 Or ii = 22 Or ii = 23 Or ii = 24 Or ii = 25 Or ii = 26 Or ii = 27 Then
                                    Try
                                        Dim Holenumber As Integer = Convert.ToInt32(dtt3.Rows(hh)("CabNum"))
                                        If Holenumber <> 0 Then
                                            row.Cells(13).SetCellValue(CDbl(Holenumber))
                                        End If
                                    Catch ex As System.Exception
                                    End Try
                                End If

                                If ii = 8 Or ii = 9 Or ii = 10 Or ii = 11 Or ii = 12 Or ii = 13 Or ii = 17 Or ii = 18 Or ii = 19 Or ii = 20 Or ii = 21 Or ii = 22 Or ii = 23 Or ii = 24 Or ii = 25 Or ii = 26 Or ii = 27 Then
                                    Try
                                        Dim Totalhole As String = dtt3.Rows(hh)("TotalHole").ToString()
                                        Dim Usedhole As String = dtt3.Rows(hh)("UsedHole").ToString()
                                        Dim s As Integer = Convert.ToInt32(Totalhole)
                                        If s <> 0 Then
                                            row.Cells(14).SetCellValue(Totalhole + "/" + Usedhole)
                                        End If
                                    Catch ex As System.Exception
                                    End Try
                                End If

                                If ii = 8 Or ii = 9 Or ii = 10 Or ii = 11 Or ii = 12 Or ii = 13 Then
                                    Dim voltage As String = dtt3.Rows(hh)("Voltage").ToString()
                                    If voltage.Length > 3 Then
                                        Dim voltage1 As String = voltage.Substring(0, voltage.Length - 2)
                                        If voltage1 <> "0" Then
                                            row.Cells(15).SetCellValue(voltage1)
                                        End If
                                    End If
                                Else
                                    Dim Capacity As String = dtt3.Rows(hh)("HXL").ToString()
                                    row.Cells(15).SetCellValue(Capacity)
                                End If

                                ' Same culture-dependent date formatting as in the first pass.
                                Try
                                    Dim Mdate As String = Convert.ToDateTime(dtt3.Rows(hh)("Mdate")).ToShortDateString()
                                    row.Cells(16).SetCellValue(Mdate)
                                Catch ex As System.Exception
                                End Try


                                Dim note As String = dt1.Rows(kk)("Note").ToString()
                                row.Cells(17).SetCellValue(note)

                                ssnm += 1
                                hszd += 1
                            Next
                            ' Advanced once per point whether or not it produced any rows.
                            pm3.MeterProgress()
                        Next
                        ' Blank bordered rows are added until the data rows fill whole 25-row
                        ' pages. For example, 30 data rows leave ssnm at 33 and iii at 5, so 20
                        ' rows are added and ssnm ends at 53. A sheet with no rows written keeps
                        ' ssnm at 3 and gets no padding.
                        Dim iii As Integer = (ssnm - 3) Mod 25
                        If iii > 0 Then
                            For ll = 0 To 25 - iii - 1
                                Dim row As IRow = sheet.CreateRow(ssnm)
                                row.HeightInPoints = 14.5
                                For rr = 0 To 17
                                    row.CreateCell(rr).CellStyle = cellstyle
                                Next
                                ssnm += 1
                            Next
                        End If

                        ' The value stored is the padded row index, so the value minus 3 is always
                        ' a multiple of 25, which the page count below relies on.
                        dict.Add(ssn, ssnm)

                        ' Cells(n) indexes the row's existing cell list, not its column. The
                        ' template's row 0 must therefore already hold cells at these list
                        ' positions.
                        sheet.GetRow(0).Cells(0).SetCellValue("测区：" + quyu)
                        sheet.GetRow(0).Cells(7).SetCellValue("图幅号：" + mapcode)
                        sheet.GetRow(0).Cells(9).SetCellValue("权属单位：" + klldw)
                        sheet.GetRow(0).Cells(15).SetCellValue("调查日期：" + date1)
                        ' The footer is built from the fourth to eighth arguments and placed on
                        ' the left of every printed page of this sheet.
                        Dim header As String = " 制表：" + zhizao + "               校对：" + jiancha + "               检查：" + biaozhun + "               项目负责人：" + fuzeren
                        sheet.Footer.Left = header
                    Next

                    ' The cover, responsibility and contents sheets are found by their fixed
                    ' template names. Their rows and cells must already exist, because GetRow and
                    ' Cells create nothing.
                    Dim sheet1 As ISheet = workbook.GetSheet("封面")
                    sheet1.GetRow(0).Cells(0).SetCellValue(jclx)
                    sheet1.GetRow(4).Cells(0).SetCellValue("图幅号：" + mapcode)
                    sheet1.GetRow(6).Cells(0).SetCellValue(diaochadanwei)
                    sheet1.GetRow(8).Cells(0).SetCellValue(tubianhao)

                    ' The responsibility sheet repeats the survey type, people, unit and number
                    ' arguments used on the cover.
                    Dim sheet4 As ISheet = workbook.GetSheet("责任表")
                    sheet4.GetRow(0).Cells(0).SetCellValue(jclx)
                    sheet4.GetRow(9).Cells(0).SetCellValue("工程负责人：" + fuzeren)
                    sheet4.GetRow(11).Cells(0).SetCellValue("校　  　对：" + jiancha)
                    sheet4.GetRow(13).Cells(0).SetCellValue("检　  　查：" + biaozhun)
                    sheet4.GetRow(16).Cells(0).SetCellValue(diaochadanwei)
                    sheet4.GetRow(18).Cells(0).SetCellValue(tubianhao)

                    ' The contents sheet gets the map code here and one line per kept type sheet
                    ' below.
                    Dim sheet2 As ISheet = workbook.GetSheet("目录")
                    sheet2.GetRow(3).Cells(2).SetCellValue("图幅号：" + mapcode)


                    ' The page ranges assume every type sheet holds whole 25-row pages, which the
                    ' padding above ensures. Example: a first sheet of 75 rows gives pages 1-3,
                    ' and a second sheet of 50 rows gives pages 4-5. A sheet with no data rows
                    ' still takes one page.
                    Dim startpage As Integer = 0
                    For ff = 0 To dict.Count - 1
                        Dim ccount As Integer = dict.ElementAt(ff).Value - 3
                        ' pagecount counts the pages after the first. A 50-row sheet gives 50 \ 25
                        ' - 1 = 1, so its range ends one page after it starts.
                        Dim pagecount As Integer = Math.Max(ccount \ 25 - 1, 0)
                        Dim start1 As Integer = startpage + 1
                        Dim endpage As Integer = start1 + pagecount

                        Dim name As String = dict.ElementAt(ff).Key
                        ' GetCNName supplies the display name for the sheet code, and its length
                        ' decides how many dots are added.
                        Dim cnname As String = GetCNName(name)
                        Dim recordname As String
                        ' Shorter names get more dots so entries line up: a 2-character name gets
                        ' 7 dots, 3 characters get 5 and 4 characters get 3. Any other length gets
                        ' none.
                        If cnname.Length = 2 Then
                            recordname = name + "（" + cnname + "）......."
                        ElseIf cnname.Length = 3 Then
                            recordname = name + "（" + cnname + "）....."
                        ElseIf cnname.Length = 4 Then
                            recordname = name + "（" + cnname + "）..."
                        Else
                            recordname = name + "（" + cnname + "）"
                        End If
                        ' Contents entries start at row 5, one per kept sheet in dictionary order.
                        ' The template must provide one existing row for each possible entry.
                        sheet2.GetRow(ff + 5).Cells(1).SetCellValue(recordname)
                        sheet2.GetRow(ff + 5).Cells(2).SetCellValue(".........................................................................")
                        sheet2.GetRow(ff + 5).Cells(3).SetCellValue("第" + start1.ToString() + "-" + endpage.ToString() + "页")
                        startpage = endpage
                    Next
                    Try
                        ' Sheet positions 3 and 4 refer to the workbook after empty type sheets
                        ' were removed, so which sheets they are depends on the template order.
                        ' Any failure here is ignored.
                        workbook.SetActiveSheet(3)
                        If workbook.GetSheetAt(4).IsActive Then
                            workbook.GetSheetAt(4).SetActive(False)
                        End If
                    Catch

                    End Try


                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ' Only AutoCAD runtime exceptions are caught and shown here, and the loop then
                    ' moves on to the next map code. Any other exception passes to the outer
                    ' handler after the Finally block.
                    MsgBox(ex.Message)
                Finally
                    ' This runs even when an exception leaves the loop part way through, so the
                    ' file is overwritten with whatever the workbook holds at that point. Only
                    ' AutoCAD runtime exceptions are caught and shown. Any other exception still
                    ' saves the file and then ends the loop over the remaining map codes.
                    Dim fs1 As FileStream = System.IO.File.Create(file)
                    workbook.Write(fs1)
                    fs1.Close()

                End Try
            Next
        Catch ex As System.Exception
            ' After this message, the remaining map codes are not exported, but cleanup below
            ' still runs.
            MsgBox(ex.Message)
        End Try
        ' Both connections are closed and the meter stopped after all map codes. The completion
        ' message is shown even when an error message came first, and errors during cleanup are
        ' ignored.
        Try
            accessconn.Close()
            mycon.Close()
            pm3.Stop()
            MsgBox("导出详查分幅成果表完毕")
        Catch

        End Try
    End Sub

End Class
