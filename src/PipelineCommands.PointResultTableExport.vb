' Builds a per-type pipeline point results workbook from the survey Access database. A template
' workbook is copied next to the data, and the database connection, a progress meter and Excel are
' opened. For each of 34 type codes it reads that type's line segments, joins each new start point
' to its point record, and writes one row per segment into the sheet named after the code; sheets
' for codes with no segments are deleted. Column layout depends on which of six code groups the
' index falls in. Excel, the meter and the connection are closed after the loop.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Math
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices.Marshal
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD
Partial Public Class PipelineCommands : Implements IExtensionApplication


    <CommandMethod("gxdcgb")> _
    Public Sub gxdcgb()
        Exit Sub
        ' With On Error Resume Next a failing statement is passed over and the next one runs, so,
        ' for example, a start point with no point record leaves the blank values set just before
        ' its lookup.
        On Error Resume Next
        Dim i As Long = 0
        Dim str1 As String
        Dim rs As DataSet
        Dim conn As OleDbConnection
        Dim sqlstr As String
        Dim intsnum As Integer
        Dim ds As DataSet
        Dim da As OleDbDataAdapter
        Dim dm As ProgressMeter
        Dim fname1, fname2 As String

        Dim qdstr, zdstr As String
        Dim isnum As Integer
        Dim startFeature As String
        Dim startsubsid As String
        Dim startaddress As String
        Dim Startwelldeep As Double
        Dim startwellshape As String
        Dim startmaterial As String
        Dim startwellsize As String
        Dim row1 As Long
        str1 = ""
        ' Without a database path nothing is copied or opened.
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!", MsgBoxStyle.OkOnly, "管线PIPE")
            Exit Sub
        End If
        fname1 = syspath & "\gxsystem\GXCGB_SZ.xlsx"
        ' The output name drops the last four characters of the database name, e.g. "abc.mdb"
        ' gives "abc_管线点成果表.xlsx" in the data folder.
        fname2 = datamulu & "\" & Left(SurveyDbName, Len(SurveyDbName) - 4) & "_管线点成果表.xlsx"
        FileSystem.FileCopy(fname1, fname2)
        conn = New OleDbConnection
        ds = New DataSet
        conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
        conn.Open()
        dm = New ProgressMeter
        dm.Start()
        ' This query only sizes the progress meter; the meter then advances once per segment
        ' written in the type loop.
        da = New OleDbDataAdapter("select * from line", conn)
        rs = New DataSet
        da.Fill(rs)
        isnum = rs.Tables(0).Rows.Count
        dm.SetLimit(isnum)
        xlapp = CreateObject("Excel.Application")
        ExcelWorkbook = xlapp.Workbooks.Open(fname2, False)
        ' Alerts are off before the loop so the sheet deletions below run without a confirmation
        ' prompt.
        xlapp.DisplayAlerts = False
        i = 1
        ' Indexes 1–32 fall into six column layouts (1–3, 4–7, 8–13, 14–16, 17–25, 26–32); 33 and
        ' 34 match none, so only columns A–K and N–R are written and the formatting range ends at
        ' U.
        While i <= 34
            str1 = GetPipeTypeCode(i)
            ' Sorting by S_POINT, QDH, PXDH keeps segments from the same start point together,
            ' which the qdh-change test below depends on.
            Dim da1 As OleDbDataAdapter = New OleDbDataAdapter("select * from line where Type=? order by S_POINT,QDH,PXDH", conn)
            da1.SelectCommand.Parameters.AddWithValue("@Type", str1)
            Dim ds1 As DataSet = New DataSet
            da1.Fill(ds1)
            intsnum = ds1.Tables(0).Rows.Count
            If intsnum = 0 Then
                ' The template is expected to hold a sheet per type code; an empty type loses its
                ' sheet and jumps to the cleanup at 333, skipping formatting and the per-sheet
                ' save.
                ExcelWorkbook.Worksheets(str1).delete()
                GoTo 333
            End If

            '创建Excel工作表对象
            xlsheet = ExcelWorkbook.Worksheets(str1)
            ' Data starts at row 4; rows above are left as the template has them.
            row1 = 4
            ' Clearing qdstr per type makes the first segment of every sheet look up its start
            ' point and fill A and B.
            qdstr = ""
            zdstr = ""
            startFeature = ""
            startsubsid = ""
            startaddress = ""
            Startwelldeep = ""
            startwellshape = ""
            startmaterial = ""
            startwellsize = ""
            For line1 As Integer = 0 To intsnum - 1
                zdstr = ""
                ' The EmBed value decides, for two of the groups, whether the bottom or crown
                ' elevation is written.
                zdstr = ds1.Tables(0).Rows(line1).Item("EmBed").ToString
                '取起点信息
                If ds1.Tables(0).Rows(line1).Item("qdh").ToString <> qdstr Then
                    qdstr = ds1.Tables(0).Rows(line1).Item("qdh").ToString

                    ' The start fields are blanked before the lookup so a failed lookup does not
                    ' carry over the previous point's values.
                    startFeature = ""
                    startsubsid = ""
                    startaddress = ""
                    Startwelldeep = 0.0
                    startwellshape = ""
                    startmaterial = ""
                    startwellsize = ""
                    ' OLE DB binds the ? placeholder by position; the parameter name is not used
                    ' for matching.
                    sqlstr = "select * from point where dh=?"
                    Dim da2 = New OleDbDataAdapter(sqlstr, conn)
                    da2.SelectCommand.Parameters.AddWithValue("@dh", qdstr)
                    Dim ds2 As DataSet = New DataSet
                    da2.Fill(ds2)
                    startFeature = ds2.Tables(0).Rows(0).Item("Feature").ToString
                    startsubsid = ds2.Tables(0).Rows(0).Item("Subsid").ToString
                    startaddress = ds2.Tables(0).Rows(0).Item("Address").ToString
                    Startwelldeep = Format(ds2.Tables(0).Rows(0).Item("WellDeep"), "0.00")
                    startwellshape = ds2.Tables(0).Rows(0).Item("WellShape").ToString
                    startmaterial = ds2.Tables(0).Rows(0).Item("WellMaterial").ToString
                    startwellsize = ds2.Tables(0).Rows(0).Item("WellSize").ToString
                    ds2.Clear()
                    da2.Dispose()
                    xlsheet.Range("A" & row1).Value = ds1.Tables(0).Rows(line1).Item("qdh").ToString
                    xlsheet.Range("B" & row1).Value = ds1.Tables(0).Rows(line1).Item("S_Point").ToString

                End If
                ' Columns C–K and N–R are filled for every segment; G, H and O–R repeat the cached
                ' start point values on each row.
                xlsheet.Range("C" & row1).Value = ds1.Tables(0).Rows(line1).Item("E_Point").ToString
                xlsheet.Range("D" & row1).Value = ds1.Tables(0).Rows(line1).Item("EmBed").ToString
                xlsheet.Range("E" & row1).Value = ds1.Tables(0).Rows(line1).Item("Material").ToString
                xlsheet.Range("F" & row1).Value = ds1.Tables(0).Rows(line1).Item("PSize").ToString
                xlsheet.Range("G" & row1).Value = startFeature
                xlsheet.Range("H" & row1).Value = startsubsid
                xlsheet.Range("I" & row1).Value = Format(ds1.Tables(0).Rows(line1).Item("startx"), "0.00")
                xlsheet.Range("J" & row1).Value = Format(ds1.Tables(0).Rows(line1).Item("starty"), "0.00")
                xlsheet.Range("K" & row1).Value = Format(ds1.Tables(0).Rows(line1).Item("starth"), "0.00")

                ' Column L gets the crown elevation and M the bottom elevation; groups 3 and 5
                ' choose between them by the burial type in zdstr.
                If i = 1 Or i = 2 Or i = 3 Then  '表1
                    xlsheet.Range("L" & row1).Value = Format(ds1.Tables(0).Rows(line1).Item("startcrow"), "0.00")
                ElseIf i = 4 Or i = 5 Or i = 6 Or i = 7 Then '表2
                    xlsheet.Range("M" & row1).Value = Format(ds1.Tables(0).Rows(line1).Item("startbottom"), "0.00")
                ElseIf i = 8 Or i = 9 Or i = 10 Or i = 11 Or i = 12 Or i = 13 Then  '表3
                    If zdstr = "方沟" Or zdstr = "管沟" Then
                        xlsheet.Range("M" & row1).Value = Format(ds1.Tables(0).Rows(line1).Item("startbottom"), "0.00")
                    Else
                        xlsheet.Range("L" & row1).Value = Format(ds1.Tables(0).Rows(line1).Item("startcrow"), "0.00")
                    End If
                ElseIf i = 14 Or i = 15 Or i = 16 Then  '表4
                    xlsheet.Range("L" & row1).Value = Format(ds1.Tables(0).Rows(line1).Item("startcrow"), "0.00")
                ElseIf i = 17 Or i = 18 Or i = 19 Or i = 20 Or i = 21 Or i = 22 Or i = 23 Or i = 24 Or i = 25 Then  '表5
                    If zdstr = "方沟" Or zdstr = "管沟" Then
                        xlsheet.Range("M" & row1).Value = Format(ds1.Tables(0).Rows(line1).Item("startbottom"), "0.00")
                    Else
                        xlsheet.Range("L" & row1).Value = Format(ds1.Tables(0).Rows(line1).Item("startcrow"), "0.00")
                    End If
                ElseIf i = 26 Or i = 27 Or i = 28 Or i = 29 Or i = 30 Or i = 31 Or i = 32 Then  '表6
                    xlsheet.Range("L" & row1).Value = Format(ds1.Tables(0).Rows(line1).Item("startcrow"), "0.00")
                End If
                xlsheet.Range("N" & row1).Value = Format(ds1.Tables(0).Rows(line1).Item("S_Deep"), "0.00")
                ' A zero well depth leaves column O empty rather than showing 0.00.
                If Startwelldeep <> 0 Then
                    xlsheet.Range("O" & row1).Value = Format(Startwelldeep, "0.00")
                End If
                xlsheet.Range("P" & row1).Value = startwellshape
                xlsheet.Range("Q" & row1).Value = startmaterial
                xlsheet.Range("R" & row1).Value = startwellsize

                ' The trailing columns (date, address, note and type-specific values) shift right
                ' as each group adds its own fields, so the last column differs per group.
                If i = 1 Or i = 2 Or i = 3 Then  '表1
                    xlsheet.Range("S" & row1).Value = ds1.Tables(0).Rows(line1).Item("MDate").ToString
                    xlsheet.Range("T" & row1).Value = startaddress
                    xlsheet.Range("U" & row1).Value = ds1.Tables(0).Rows(line1).Item("Note").ToString
                ElseIf i = 4 Or i = 5 Or i = 6 Or i = 7 Then '表2
                    xlsheet.Range("S" & row1).Value = ds1.Tables(0).Rows(line1).Item("WaterDeep").ToString
                    xlsheet.Range("T" & row1).Value = ds1.Tables(0).Rows(line1).Item("MudDeep").ToString
                    xlsheet.Range("U" & row1).Value = ds1.Tables(0).Rows(line1).Item("MDate").ToString
                    xlsheet.Range("V" & row1).Value = startaddress
                    xlsheet.Range("W" & row1).Value = ds1.Tables(0).Rows(line1).Item("Note").ToString
                ElseIf i = 8 Or i = 9 Or i = 10 Or i = 11 Or i = 12 Or i = 13 Then  '表3
                    ' In group 3 a zero cable count or zero total holes leaves the cell empty;
                    ' group 5 writes them unconditionally, so zero holes appear as "0/0".
                    If CInt(ds1.Tables(0).Rows(line1).Item("CabNum")) <> 0 Then
                        xlsheet.Range("S" & row1).Value = ds1.Tables(0).Rows(line1).Item("CabNum").ToString
                    End If
                    xlsheet.Range("T" & row1).Value = ds1.Tables(0).Rows(line1).Item("PDS").ToString
                    If CInt(ds1.Tables(0).Rows(line1).Item("TotalHole")) <> 0 Then
                        xlsheet.Range("U" & row1).Value = ds1.Tables(0).Rows(line1).Item("TotalHole").ToString & "/" & ds1.Tables(0).Rows(line1).Item("UsedHole").ToString
                    End If
                    xlsheet.Range("V" & row1).Value = ds1.Tables(0).Rows(line1).Item("Voltage").ToString
                    xlsheet.Range("W" & row1).Value = ds1.Tables(0).Rows(line1).Item("MDate").ToString
                    xlsheet.Range("X" & row1).Value = startaddress
                    xlsheet.Range("Y" & row1).Value = ds1.Tables(0).Rows(line1).Item("Note").ToString
                ElseIf i = 14 Or i = 15 Or i = 16 Then  '表4
                    xlsheet.Range("S" & row1).Value = ds1.Tables(0).Rows(line1).Item("Pressure").ToString
                    xlsheet.Range("T" & row1).Value = ds1.Tables(0).Rows(line1).Item("MDate").ToString
                    xlsheet.Range("U" & row1).Value = startaddress
                    xlsheet.Range("V" & row1).Value = ds1.Tables(0).Rows(line1).Item("Note").ToString
                ElseIf i = 17 Or i = 18 Or i = 19 Or i = 20 Or i = 21 Or i = 22 Or i = 23 Or i = 24 Or i = 25 Then  '表5
                    xlsheet.Range("S" & row1).Value = ds1.Tables(0).Rows(line1).Item("CabNum").ToString
                    xlsheet.Range("T" & row1).Value = ds1.Tables(0).Rows(line1).Item("PDS").ToString
                    xlsheet.Range("U" & row1).Value = ds1.Tables(0).Rows(line1).Item("TotalHole").ToString & "/" & ds1.Tables(0).Rows(line1).Item("UsedHole").ToString
                    xlsheet.Range("V" & row1).Value = ds1.Tables(0).Rows(line1).Item("MDate").ToString
                    xlsheet.Range("W" & row1).Value = startaddress
                    xlsheet.Range("X" & row1).Value = ds1.Tables(0).Rows(line1).Item("Note").ToString
                ElseIf i = 26 Or i = 27 Or i = 28 Or i = 29 Or i = 30 Or i = 31 Or i = 32 Then  '表6
                    xlsheet.Range("S" & row1).Value = ds1.Tables(0).Rows(line1).Item("Pressure").ToString
                    xlsheet.Range("T" & row1).Value = ds1.Tables(0).Rows(line1).Item("MDate").ToString
                    xlsheet.Range("U" & row1).Value = startaddress
                    xlsheet.Range("V" & row1).Value = ds1.Tables(0).Rows(line1).Item("Note").ToString
                End If
                ' row1 advances once per segment, so after the loop it is one past the last
                ' written row.
                row1 = row1 + 1
222:
                dm.MeterProgress()
            Next
            ' col2 is the last column the group writes (its note column) and bounds the font and
            ' border range.
            Dim col2 As String
            col2 = "U"
            If i = 1 Or i = 2 Or i = 3 Then
                col2 = "U"
            ElseIf i = 4 Or i = 5 Or i = 6 Or i = 7 Then
                col2 = "W"
            ElseIf i = 8 Or i = 9 Or i = 10 Or i = 11 Or i = 12 Or i = 13 Then
                col2 = "Y"
            ElseIf i = 14 Or i = 15 Or i = 16 Then
                col2 = "V"
            ElseIf i = 17 Or i = 18 Or i = 19 Or i = 20 Or i = 21 Or i = 22 Or i = 23 Or i = 24 Or i = 25 Then
                col2 = "X"
            ElseIf i = 26 Or i = 27 Or i = 28 Or i = 29 Or i = 30 Or i = 31 Or i = 32 Then
                col2 = "V"
            End If
            ' row1 is now one past the last data row. With 3 segments, the range is A4:U6.
            xlsheet.Range("A4", col2 & (row1 - 1)).Font.Size = 9
            xlsheet.Range("A4", col2 & (row1 - 1)).Borders.LineStyle = 1
            ' Saving after each finished sheet keeps completed sheets on disk.
            xlsheet = Nothing
            ExcelWorkbook.Save()
333:
            ' Reached both after a filled sheet and from the jump for an empty type, so each
            ' type's query objects are released before the next index.
            ds1.Clear()
            da1.Dispose()
            i = i + 1
        End While
        ' The final save covers the last sheet deletion, which has no save of its own.
        ExcelWorkbook.Save()
        ExcelWorkbook.Close(True)
        ' Alerts are turned back on before Excel quits.
        xlapp.DisplayAlerts = True
        xlapp.Quit()
        ' Meter and connection are closed only after the workbook is saved and Excel has quit.
        dm.Stop()
        conn.Close()
        MsgBox("管线点成果表生成完成!", MsgBoxStyle.OkOnly, "管线GX")
    End Sub

End Class
