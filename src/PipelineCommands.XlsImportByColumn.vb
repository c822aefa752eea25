' Imports the rows of up to six named sheets of a binary .xls workbook into the Point and Line
' tables of a database reached through OLE DB. ImportPipelineData opens the connection and loads
' the workbook. It then sizes a progress meter from the sheets' row counts and walks each sheet
' that is present, row by row, in a fixed order. For each row it derives codes through GetNewType,
' Getdalei and ConvertOldPointCode and inserts records whose positional parameters are filled by
' AddParameterValues. After the last sheet, two updates turn the placeholder date into NULL, and a
' Finally block closes the connection.
Option Strict Off
Imports System
Imports System.IO
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.PlottingServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.GraphicsInterface
Imports NPOI.HSSF.UserModel
Imports NPOI.HSSF.Util
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util
Imports NPOI.HPSF
Imports NPOI.POIFS
Imports NPOI.Util

Partial Public Class PipelineCommands


    ''' <summary>
    ''' Walks the present sheets in the fixed order gs, mq, ps, dx, dl, gy. Each sheet has its own
    ''' column layout, but every row follows the same pattern: an optional Point insert when the row
    ''' names a point, then a Line insert when column 1 is filled. All inserts use one open
    ''' connection with no transaction. Each row's failure is contained by its own Try, so a run can
    ''' finish with some rows not imported and no message about them.
    ''' </summary>
    Private Sub ImportPipelineData(ByVal arg As Object)
        Dim args() As Object = TryCast(arg, Object())

        Dim myCommand As OleDbCommand
        Dim myConnection As OleDbConnection
        Dim dataSource As String
        Dim fs As FileStream
        Dim ws_gs As ISheet
        Dim ws_ps As ISheet
        Dim ws_mq As ISheet
        Dim pm As ProgressMeter
        Dim ws_dl As ISheet
        Dim ws_dx As ISheet
        Dim ws_gy As ISheet
        Dim sql As String
        Dim pxdh As String
        Dim rowmax As Integer
        Dim workbook As NPOI.SS.UserModel.IWorkbook
        Dim filename As String
        Dim project_no As String
        Dim project_name As String
        ' arg must be an Object array whose first five items are, in order: the workbook path, the
        ' database file path, the project number, the project name, and a value stored in every
        ' record's SUnit column. ToString is called on each item, so a Nothing item, a shorter
        ' array or a non-array argument throws here, before any connection is created.
        filename = args(0).ToString
        dataSource = args(1).ToString
        project_no = args(2).ToString
        project_name = args(3).ToString
        pxdh = args(4).ToString
        myConnection = New OleDbConnection
        myConnection.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dataSource
        ' The ACE 12.0 provider is tried first. If Open throws for any reason, the connection
        ' string is rebuilt for the Jet 4.0 provider with the same data source and opened again.
        Try
            myConnection.Open()
        Catch
            myConnection.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dataSource
            Try
                myConnection.Open()
            Catch ex As System.Exception
                ' If neither provider opens the database, the provider's error is shown and the
                ' method returns without reading any sheet.
                MsgBox(ex.Message)
                Exit Sub
            End Try

        End Try
        ' HSSFWorkbook reads only the binary .xls format. The whole workbook is loaded into
        ' memory, so the stream can be closed straight after. A missing or unreadable file throws
        ' to the caller, and the connection is closed on the way out.
        Try
        fs = System.IO.File.OpenRead(filename)
        Try
            workbook = New HSSFWorkbook(fs)
        Finally
            fs.Close()
        End Try
        ' GetSheet gives Nothing when the workbook has no sheet of that name. Every later use of a
        ' sheet is guarded, so any subset of the six sheets can be present. A workbook with none
        ' of them still runs the two final updates and shows the completion message.
        ws_gs = workbook.GetSheet("给水")
        ws_ps = workbook.GetSheet("排水")
        ws_mq = workbook.GetSheet("煤气")
        ws_dl = workbook.GetSheet("电力")
        ws_dx = workbook.GetSheet("电信")
        ws_gy = workbook.GetSheet("工业")
        ' Row 0 is treated as the header. Each sheet present adds LastRowNum to the meter
        ' limit. LastRowNum is the zero-based index of the last row, so a sheet with rows 0 to 10
        ' adds 10, matching the 10 steps of its loop below.
        rowmax = 0
        If Not ws_gs Is Nothing Then rowmax = rowmax + ws_gs.LastRowNum
        If Not ws_ps Is Nothing Then rowmax = rowmax + ws_ps.LastRowNum
        If Not ws_mq Is Nothing Then rowmax = rowmax + ws_mq.LastRowNum
        If Not ws_dl Is Nothing Then rowmax = rowmax + ws_dl.LastRowNum
        If Not ws_dx Is Nothing Then rowmax = rowmax + ws_dx.LastRowNum
        If Not ws_gy Is Nothing Then rowmax = rowmax + ws_gy.LastRowNum
        pm = New ProgressMeter
        ' A failure to start the meter is ignored, and SetLimit and MeterProgress are still called
        ' on the same object afterwards.
        Try
            pm.Start("导入管线数据表")
        Catch ex As System.Exception
        End Try
        ' Every loop step calls MeterProgress once, including steps whose row fails, so the meter
        ' reaches this limit exactly when the last sheet finishes. For example, two sheets ending
        ' at rows 10 and 25 give a limit of 35 and 35 steps.
        pm.SetLimit(rowmax)
        ' lastpxdh is declared once for all sheets, so it carries the last written point code from
        ' one sheet into the next. The first data row of each sheet skips the comparison with it,
        ' but later rows do not.
        Dim lastpxdh As String
        lastpxdh = ""
        ' Columns of this sheet, by variable: 0 dh, 1 type2, 2 ywunit, 3 zType, 4 zgx_type, 5
        ' pipestyle, 6 embed, 7 diameter, 8 depth, 9 qdh, 10 date, 11 sunit. The mq and gy sheets
        ' use the same twelve-column layout.
        If Not ws_gs Is Nothing Then
            ws_gs.GetRowEnumerator().Reset()
            ws_gs.GetRowEnumerator().MoveNext()
            Dim i As Integer
            Dim tmppxdh As String
            ' tmppxdh holds the most recent non-blank column-0 code of this sheet and restarts
            ' empty for each sheet. Continuation rows that come before the sheet's first named row
            ' are therefore keyed to an empty code.
            tmppxdh = ""
            ' Row 0 is skipped as the header. Each row is read by index through GetRow, which
            ' gives Nothing for a row that was never written. The NullReferenceException from the
            ' next GetCell is absorbed by the row's Catch, so gaps in the sheet insert nothing but
            ' still advance the meter.
            For i = 1 To ws_gs.LastRowNum

                ' Any exception in a row, from a cell of the wrong type to a failed insert,
                ' abandons only the rest of that row. An insert already executed for the row stays
                ' in the database, because no transaction wraps it.
                Try
                    Dim dh As String
                    Dim type2 As String
                    Dim zType As String
                    Dim zgx_type As String
                    Dim pipestyle As String
                    Dim mdate As String
                    Dim sunit As String
                    Dim qdh As String
                    Dim s_deep As Double
                    Dim diameter As String
                    Dim ywunit As String
                    Dim embed As String

                    Dim newtype As String
                    Dim dalei As String
                    Dim oldpxdh As String
                    Dim prjpxdh As String
                    Dim fx As String
                    ' CREATE_NULL_AS_BLANK turns a missing cell into a blank one, whose
                    ' StringCellValue is an empty string. A cell holding a number, however, makes
                    ' StringCellValue throw. A numeric value in any column read only as text
                    ' therefore skips the whole row.
                    dh = ws_gs.GetRow(i).GetCell(0, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    fx = "+"
                    ' A blank code marks a continuation row. It keeps the previous row's code in
                    ' tmppxdh, and its line is stored with FlowDir "-". A row with its own code
                    ' stores "+".
                    If (Not String.IsNullOrEmpty(dh)) Then
                        tmppxdh = dh
                    Else
                        fx = "-" '分叉
                    End If
                    type2 = ws_gs.GetRow(i).GetCell(1, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    ywunit = ws_gs.GetRow(i).GetCell(2, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    zType = ws_gs.GetRow(i).GetCell(3, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    zgx_type = ""
                    ' Column 4 is the one text column here that also accepts numbers. A numeric
                    ' cell fails the string read and is stored as the number's text, so 300
                    ' becomes "300". If both reads fail, zgx_type stays empty and the row carries
                    ' on.
                    Try
                        zgx_type = ws_gs.GetRow(i).GetCell(4, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    Catch
                        Try
                            zgx_type = ws_gs.GetRow(i).GetCell(4, MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue.ToString
                        Catch
                        End Try
                    End Try

                    pipestyle = ws_gs.GetRow(i).GetCell(5, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    embed = ws_gs.GetRow(i).GetCell(6, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    diameter = ws_gs.GetRow(i).GetCell(7, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    s_deep = 0
                    ' Depth is read from column 8 with no missing-cell policy. A numeric cell is
                    ' rounded to two places using Math.Round's default to-even midpoint rule, so
                    ' 1.2367 gives 1.24. A text cell such as " 1.5 " is trimmed and parsed with
                    ' the current culture. An absent cell, or text that does not parse, gives -99.
                    Try
                        s_deep = Math.Round(ws_gs.GetRow(i).GetCell(8).NumericCellValue, 2)
                    Catch ex As System.Exception

                        Try
                            s_deep = Math.Round(Convert.ToDouble(ws_gs.GetRow(i).GetCell(8).StringCellValue.Trim), 2)
                        Catch
                            s_deep = -99
                        End Try

                    End Try
                    qdh = ws_gs.GetRow(i).GetCell(9, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    ' The sentinel stands for "no date"; a blank cell (no date, no text) is given its date,
                    ' Date.MaxValue. It survives when the cell is neither a date cell nor text that parses
                    ' as a date. The updates at the end of the method turn it into NULL, so they must run
                    ' after every sheet is imported.
                    mdate = "9999/12/31"
                    Try
                        ' ToLongDateString formats with the current culture's long date pattern,
                        ' so MDate receives text rather than a Date value and depends on the
                        ' provider converting it. A text cell fails this read and falls through to
                        ' Convert.ToDateTime, which also follows the current culture.
                        mdate = ws_gs.GetRow(i).GetCell(10, MissingCellPolicy.CREATE_NULL_AS_BLANK).DateCellValue.Value.ToLongDateString
                    Catch

                        Try
                            Dim cellText As String = ws_gs.GetRow(i).GetCell(10, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                            Dim da As Date
                            ' Text that Convert.ToDateTime cannot parse throws into the empty
                            ' Catch, which leaves the sentinel assigned above in mdate.
                            da = If(cellText = "", Date.MaxValue, Convert.ToDateTime(cellText))
                            mdate = da.ToLongDateString
                        Catch

                        End Try

                    End Try

                    ' Column 11 is read without Trim, unlike the other text columns, so any
                    ' surrounding spaces reach the [Note] column exactly as typed.
                    sunit = ws_gs.GetRow(i).GetCell(11, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue
                    ' All three derived codes come from tmppxdh, so a continuation row gets the
                    ' codes of the last named point above it. A row before any named point gets
                    ' codes derived from an empty string.
                    newtype = GetNewType(tmppxdh)
                    dalei = Getdalei(newtype)
                    oldpxdh = ConvertOldPointCode(tmppxdh)
                    ' The line key joins the start code and the end code with no separator, so
                    ' "J12" and "J13" give "J12J13". Two different pairs whose text concatenates
                    ' the same way get the same key.
                    prjpxdh = tmppxdh & type2

                    ' A point is written only for a row with its own code. On the first data row
                    ' it is always written. Later it is skipped when the code equals the last
                    ' written point. So rows J1 to J2 and then J1 to J3 yield one J1 point and two
                    ' lines, while J1, J2, J1 in sequence write J1 twice.
                    If dh <> "" Then
                        If (i > 1) Then

                            If tmppxdh <> lastpxdh Then
                                ' OleDb binds ? markers by position, so values line up with the
                                ' column list in order. Pxdh takes oldpxdh, DH tmppxdh, Type
                                ' newtype, ZType dalei, Offset qdh, Feature embed, Subsid
                                ' diameter, MDate mdate, SUnit the pxdh argument, DataSource
                                ' ywunit and [Note] sunit.
                                sql = "Insert into Point(Prj_No,Prj_Name,Pxdh,DH,Type,ZType,Offset,Feature,Subsid,MDate,SUnit,DataSource,[Note]) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"

                                myCommand = New OleDbCommand(sql, myConnection)
                                AddParameterValues(myCommand, project_no, project_name, oldpxdh, tmppxdh, newtype, dalei, qdh, embed, diameter, mdate, pxdh, ywunit, sunit)
                                myCommand.ExecuteNonQuery()
                            End If
                        Else

                            ' This branch is reached only when i is 1 and skips the lastpxdh test.
                            ' At the start of a later sheet, lastpxdh still holds the previous
                            ' sheet's last code, and this branch keeps that code from suppressing
                            ' the sheet's first point.
                            sql = "Insert into Point(Prj_No,Prj_Name,Pxdh,DH,Type,ZType,Offset,Feature,Subsid,MDate,SUnit,DataSource,[Note]) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"

                            myCommand = New OleDbCommand(sql, myConnection)
                            AddParameterValues(myCommand, project_no, project_name, oldpxdh, tmppxdh, newtype, dalei, qdh, embed, diameter, mdate, pxdh, ywunit, sunit)
                            myCommand.ExecuteNonQuery()

                        End If
                        ' This is reached only after the insert succeeds or is skipped as a
                        ' repeat. If ExecuteNonQuery throws, control jumps to the row's Catch,
                        ' lastpxdh keeps its earlier value, and this row's line is not written.
                        lastpxdh = dh
                    End If
                    ' A line is written for every row whose column 1 is non-empty. That includes
                    ' continuation rows and rows whose point was skipped as a repeat.
                    If Not String.IsNullOrEmpty(type2) Then
                        ' By position: Gxbh gets prjpxdh, Pxdh oldpxdh, qdh tmppxdh, S_Deep the
                        ' rounded depth, zdh type2, Type newtype, ZType dalei, Material zType,
                        ' PSize zgx_type and EmBed pipestyle. MDate, SUnit, DataSource and [Note]
                        ' take the same values as the point, and FlowDir takes the "+" or "-"
                        ' flag.
                        sql = "Insert into Line(Prj_No,Prj_Name,Gxbh,Pxdh,qdh,S_Deep,zdh,Type,ZType,Material,PSize,EmBed,MDate,SUnit,DataSource,[Note],FlowDir) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                        myCommand = New OleDbCommand(sql, myConnection)
                        AddParameterValues(myCommand, project_no, project_name, prjpxdh, oldpxdh, tmppxdh, s_deep, type2, newtype, dalei, zType, zgx_type, pipestyle, mdate, pxdh, ywunit, sunit, fx)
                        myCommand.ExecuteNonQuery()
                    End If


                Catch
                End Try
                pm.MeterProgress()
            Next
        End If
        ' This sheet has the same twelve columns and the same inserts as the first. It is
        ' processed second, ahead of the ps sheet, although it was looked up third.
        If Not ws_mq Is Nothing Then
            ws_mq.GetRowEnumerator().Reset()
            ws_mq.GetRowEnumerator().MoveNext()
            Dim i As Integer
            Dim tmppxdh As String
            tmppxdh = ""
            For i = 1 To ws_mq.LastRowNum
                Try
                    Dim dh As String
                    Dim type2 As String
                    Dim zType As String
                    Dim zgx_type As String
                    Dim pipestyle As String
                    Dim mdate As String
                    Dim sunit As String
                    Dim qdh As String
                    Dim s_deep As Double
                    Dim diameter As String
                    Dim ywunit As String
                    Dim embed As String

                    Dim newtype As String
                    Dim dalei As String
                    Dim oldpxdh As String
                    Dim prjpxdh As String
                    Dim fx As String
                    dh = ws_mq.GetRow(i).GetCell(0, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    fx = "+"
                    If (Not String.IsNullOrEmpty(dh)) Then
                        tmppxdh = dh
                    Else
                        fx = "-" '分叉
                    End If
                    type2 = ws_mq.GetRow(i).GetCell(1, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    ywunit = ws_mq.GetRow(i).GetCell(2, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    zType = ws_mq.GetRow(i).GetCell(3, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    zgx_type = ""
                    Try
                        zgx_type = ws_mq.GetRow(i).GetCell(4, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    Catch
                        Try
                            zgx_type = ws_mq.GetRow(i).GetCell(4, MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue.ToString
                        Catch
                        End Try
                    End Try

                    pipestyle = ws_mq.GetRow(i).GetCell(5, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    embed = ws_mq.GetRow(i).GetCell(6, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    diameter = ws_mq.GetRow(i).GetCell(7, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    s_deep = 0
                    Try
                        s_deep = Math.Round(ws_mq.GetRow(i).GetCell(8).NumericCellValue, 2)
                    Catch ex As System.Exception

                        Try
                            s_deep = Math.Round(Convert.ToDouble(ws_mq.GetRow(i).GetCell(8).StringCellValue.Trim), 2)
                        Catch
                            s_deep = -99
                        End Try

                    End Try

                    qdh = ws_mq.GetRow(i).GetCell(9, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    mdate = "9999/12/31"
                    Try
                        mdate = ws_mq.GetRow(i).GetCell(10, MissingCellPolicy.CREATE_NULL_AS_BLANK).DateCellValue.Value.ToLongDateString
                    Catch

                        Try
                            Dim cellText As String = ws_mq.GetRow(i).GetCell(10, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                            Dim da As Date
                            da = If(cellText = "", Date.MaxValue, Convert.ToDateTime(cellText))
                            mdate = da.ToLongDateString
                        Catch

                        End Try

                    End Try

                    sunit = ws_mq.GetRow(i).GetCell(11, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue
                    newtype = GetNewType(tmppxdh)
                    dalei = Getdalei(newtype)
                    oldpxdh = ConvertOldPointCode(tmppxdh)
                    prjpxdh = tmppxdh & type2

                    If dh <> "" Then
                        If (i > 1) Then

                            ' If this sheet's first data row has a blank code, lastpxdh still
                            ' holds the previous sheet's last code here. A named row equal to that
                            ' code is then not written as a point.
                            If tmppxdh <> lastpxdh Then
                                sql = "Insert into Point(Prj_No,Prj_Name,Pxdh,DH,Type,ZType,Offset,Feature,Subsid,MDate,SUnit,DataSource,[Note]) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                                myCommand = New OleDbCommand(sql, myConnection)
                                AddParameterValues(myCommand, project_no, project_name, oldpxdh, tmppxdh, newtype, dalei, qdh, embed, diameter, mdate, pxdh, ywunit, sunit)
                                myCommand.ExecuteNonQuery()
                            End If
                        Else
                            sql = "Insert into Point(Prj_No,Prj_Name,Pxdh,DH,Type,ZType,Offset,Feature,Subsid,MDate,SUnit,DataSource,[Note]) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                            myCommand = New OleDbCommand(sql, myConnection)
                            AddParameterValues(myCommand, project_no, project_name, oldpxdh, tmppxdh, newtype, dalei, qdh, embed, diameter, mdate, pxdh, ywunit, sunit)
                            myCommand.ExecuteNonQuery()

                        End If
                        lastpxdh = dh
                    End If
                    If Not String.IsNullOrEmpty(type2) Then
                        sql = "Insert into Line(Prj_No,Prj_Name,Gxbh,Pxdh,qdh,S_Deep,zdh,Type,ZType,Material,PSize,EmBed,MDate,SUnit,DataSource,[Note],FlowDir) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                        myCommand = New OleDbCommand(sql, myConnection)
                        AddParameterValues(myCommand, project_no, project_name, prjpxdh, oldpxdh, tmppxdh, s_deep, type2, newtype, dalei, zType, zgx_type, pipestyle, mdate, pxdh, ywunit, sunit, fx)
                        myCommand.ExecuteNonQuery()
                    End If


                Catch
                End Try
                pm.MeterProgress()
            Next
        End If
        '---------------排水
        If Not ws_ps Is Nothing Then
            ws_ps.GetRowEnumerator().Reset()
            ws_ps.GetRowEnumerator().MoveNext()
            Dim i As Integer
            Dim tmppxdh As String
            tmppxdh = ""
            For i = 1 To ws_ps.LastRowNum
                Try
                    Dim dh As String
                    Dim type2 As String
                    Dim zType As String
                    Dim zgx_type As String
                    Dim pipestyle As String
                    Dim mdate As String
                    Dim sunit As String
                    Dim qdh As String
                    Dim s_deep As Double
                    Dim diameter As String
                    Dim note As String
                    Dim ywunit As String
                    Dim embed As String

                    Dim newtype As String
                    Dim dalei As String
                    Dim oldpxdh As String
                    Dim prjpxdh As String
                    Dim fx As String
                    dh = ws_ps.GetRow(i).GetCell(0, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    fx = "+"
                    If (Not String.IsNullOrEmpty(dh)) Then
                        tmppxdh = dh
                    Else
                        fx = "-" '分叉
                    End If
                    type2 = ws_ps.GetRow(i).GetCell(1, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    ywunit = ws_ps.GetRow(i).GetCell(2, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    zType = ws_ps.GetRow(i).GetCell(3, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    zgx_type = ""
                    Try
                        zgx_type = ws_ps.GetRow(i).GetCell(4, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    Catch
                        Try
                            zgx_type = ws_ps.GetRow(i).GetCell(4, MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue.ToString
                        Catch
                        End Try
                    End Try

                    pipestyle = ws_ps.GetRow(i).GetCell(5, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    ' A non-empty column 5 replaces whatever column 4 gave for zgx_type, so column
                    ' 4 is used only when column 5 is blank.
                    If Not String.IsNullOrEmpty(pipestyle) Then
                        zgx_type = pipestyle
                    End If
                    embed = ws_ps.GetRow(i).GetCell(6, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    diameter = ws_ps.GetRow(i).GetCell(7, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    note = ws_ps.GetRow(i).GetCell(8, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    s_deep = 0
                    Try
                        s_deep = Math.Round(ws_ps.GetRow(i).GetCell(9).NumericCellValue, 2)
                    Catch ex As System.Exception

                        Try
                            s_deep = Math.Round(Convert.ToDouble(ws_ps.GetRow(i).GetCell(9).StringCellValue.Trim), 2)
                        Catch
                            s_deep = -99
                        End Try

                    End Try

                    qdh = ws_ps.GetRow(i).GetCell(10, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    mdate = "9999/12/31"
                    Try
                        mdate = ws_ps.GetRow(i).GetCell(11, MissingCellPolicy.CREATE_NULL_AS_BLANK).DateCellValue.Value.ToLongDateString
                    Catch

                        Try
                            Dim cellText As String = ws_ps.GetRow(i).GetCell(11, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                            Dim da As Date
                            da = If(cellText = "", Date.MaxValue, Convert.ToDateTime(cellText))
                            mdate = da.ToLongDateString
                        Catch

                        End Try

                    End Try

                    sunit = ws_ps.GetRow(i).GetCell(12, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue
                    newtype = GetNewType(tmppxdh)
                    dalei = Getdalei(newtype)
                    oldpxdh = ConvertOldPointCode(tmppxdh)
                    prjpxdh = tmppxdh & type2

                    If dh <> "" Then
                        If (i > 1) Then

                            If tmppxdh <> lastpxdh Then
                                ' For this sheet the point's Offset still takes qdh, but Feature
                                ' takes diameter and Subsid takes note, where the first sheet used
                                ' embed and diameter.
                                sql = "Insert into Point(Prj_No,Prj_Name,Pxdh,DH,Type,ZType,Offset,Feature,Subsid,MDate,SUnit,DataSource,[Note]) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                                myCommand = New OleDbCommand(sql, myConnection)
                                AddParameterValues(myCommand, project_no, project_name, oldpxdh, tmppxdh, newtype, dalei, qdh, diameter, note, mdate, pxdh, ywunit, sunit)
                                myCommand.ExecuteNonQuery()
                            End If
                        Else
                            sql = "Insert into Point(Prj_No,Prj_Name,Pxdh,DH,Type,ZType,Offset,Feature,Subsid,MDate,SUnit,DataSource,[Note]) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                            myCommand = New OleDbCommand(sql, myConnection)
                            AddParameterValues(myCommand, project_no, project_name, oldpxdh, tmppxdh, newtype, dalei, qdh, diameter, note, mdate, pxdh, ywunit, sunit)
                            myCommand.ExecuteNonQuery()

                        End If
                        lastpxdh = dh
                    End If
                    If Not String.IsNullOrEmpty(type2) Then
                        sql = "Insert into Line(Prj_No,Prj_Name,Gxbh,Pxdh,qdh,S_Deep,zdh,Type,ZType,Material,PSize,EmBed,MDate,SUnit,DataSource,[Note],FlowDir) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                        myCommand = New OleDbCommand(sql, myConnection)
                        ' EmBed receives embed from column 6 here, whereas the first sheet put
                        ' column 5 there. Column 5 already reaches PSize through zgx_type when it
                        ' is filled.
                        AddParameterValues(myCommand, project_no, project_name, prjpxdh, oldpxdh, tmppxdh, s_deep, type2, newtype, dalei, zType, zgx_type, embed, mdate, pxdh, ywunit, sunit, fx)
                        myCommand.ExecuteNonQuery()
                    End If


                Catch
                End Try
                pm.MeterProgress()
            Next
        End If
        '---------------电信
        If Not ws_dx Is Nothing Then
            ws_dx.GetRowEnumerator().Reset()
            ws_dx.GetRowEnumerator().MoveNext()
            Dim i As Integer
            Dim tmppxdh As String
            tmppxdh = ""
            For i = 1 To ws_dx.LastRowNum
                Try
                    Dim dh As String
                    Dim type2 As String
                    Dim zType As String
                    Dim zgx_type As String
                    Dim pipestyle As String
                    Dim mdate As String
                    Dim sunit As String
                    Dim qdh As String
                    Dim s_deep As Double
                    Dim diameter As String
                    Dim note As String
                    Dim ywunit As String
                    Dim embed As String

                    Dim newtype As String
                    Dim dalei As String
                    Dim oldpxdh As String
                    Dim prjpxdh As String
                    Dim fx As String
                    dh = ws_dx.GetRow(i).GetCell(0, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    fx = "+"
                    If (Not String.IsNullOrEmpty(dh)) Then
                        tmppxdh = dh
                    Else
                        fx = "-" '分叉
                    End If
                    type2 = ws_dx.GetRow(i).GetCell(1, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    ywunit = ws_dx.GetRow(i).GetCell(2, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    zType = ws_dx.GetRow(i).GetCell(3, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    zgx_type = ""
                    Try
                        zgx_type = ws_dx.GetRow(i).GetCell(4, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    Catch
                        Try
                            zgx_type = ws_dx.GetRow(i).GetCell(4, MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue.ToString
                        Catch
                        End Try
                    End Try

                    pipestyle = ws_dx.GetRow(i).GetCell(5, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    If Not String.IsNullOrEmpty(pipestyle) Then
                        zgx_type = pipestyle
                    End If
                    embed = ws_dx.GetRow(i).GetCell(6, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    Dim ligts() As String
                    Dim holes As String
                    Dim totalhole As Integer
                    Dim usehole As Integer
                    holes = ws_dx.GetRow(i).GetCell(7, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    ' Column 7 is expected as two integers separated by a slash. "12/4" gives 12
                    ' total and 4 used. "12" and "12/4/1" do not split into exactly two parts and
                    ' leave both at 0. "12/x" sets 12 and then fails, leaving used at 0. "/4"
                    ' fails on the empty first part and leaves both at 0.
                    ligts = holes.Split("/".ToCharArray())
                    totalhole = 0
                    usehole = 0
                    If ligts.Count = 2 Then
                        Try
                            totalhole = Convert.ToInt32(ligts(0))
                            usehole = Convert.ToInt32(ligts(1))
                        Catch
                        End Try
                    End If
                    diameter = ws_dx.GetRow(i).GetCell(8, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    note = ws_dx.GetRow(i).GetCell(9, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    qdh = ws_dx.GetRow(i).GetCell(10, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    s_deep = 0
                    Try
                        s_deep = Math.Round(ws_dx.GetRow(i).GetCell(11).NumericCellValue, 2)
                    Catch ex As System.Exception

                        Try
                            s_deep = Math.Round(Convert.ToDouble(ws_dx.GetRow(i).GetCell(11).StringCellValue.Trim), 2)
                        Catch
                            s_deep = -99
                        End Try

                    End Try
                    Dim v_date As String
                    ' Column 12 is read as text only. A numeric or date-formatted cell there makes
                    ' StringCellValue throw and skips the row.
                    v_date = ws_dx.GetRow(i).GetCell(12, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    mdate = "9999/12/31"
                    Try
                        mdate = ws_dx.GetRow(i).GetCell(13, MissingCellPolicy.CREATE_NULL_AS_BLANK).DateCellValue.Value.ToLongDateString
                    Catch

                        Try
                            Dim cellText As String = ws_dx.GetRow(i).GetCell(13, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                            Dim da As Date
                            da = If(cellText = "", Date.MaxValue, Convert.ToDateTime(cellText))
                            mdate = da.ToLongDateString
                        Catch

                        End Try

                    End Try

                    sunit = ws_dx.GetRow(i).GetCell(14, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue
                    newtype = GetNewType(tmppxdh)
                    dalei = Getdalei(newtype)
                    oldpxdh = ConvertOldPointCode(tmppxdh)
                    prjpxdh = tmppxdh & type2

                    If dh <> "" Then
                        If (i > 1) Then

                            If tmppxdh <> lastpxdh Then
                                sql = "Insert into Point(Prj_No,Prj_Name,Pxdh,DH,Type,ZType,Offset,Feature,Subsid,MDate,SUnit,DataSource,[Note]) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                                myCommand = New OleDbCommand(sql, myConnection)
                                ' For this sheet the point's Offset takes v_date, Feature takes
                                ' note and Subsid takes qdh. The same point columns therefore hold
                                ' different sheet columns than on the gs, mq and gy sheets.
                                AddParameterValues(myCommand, project_no, project_name, oldpxdh, tmppxdh, newtype, dalei, v_date, note, qdh, mdate, pxdh, ywunit, sunit)
                                myCommand.ExecuteNonQuery()
                            End If
                        Else
                            sql = "Insert into Point(Prj_No,Prj_Name,Pxdh,DH,Type,ZType,Offset,Feature,Subsid,MDate,SUnit,DataSource,[Note]) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                            myCommand = New OleDbCommand(sql, myConnection)
                            AddParameterValues(myCommand, project_no, project_name, oldpxdh, tmppxdh, newtype, dalei, v_date, note, qdh, mdate, pxdh, ywunit, sunit)
                            myCommand.ExecuteNonQuery()

                        End If
                        lastpxdh = dh
                    End If
                    If Not String.IsNullOrEmpty(type2) Then
                        ' Three columns follow FlowDir: HXL takes embed from column 6, and
                        ' TotalHole and UsedHole take the parsed integers. EmBed here receives
                        ' diameter from column 8. The two counts are passed as Integer values, not
                        ' text.
                        sql = "Insert into Line(Prj_No,Prj_Name,Gxbh,Pxdh,qdh,S_Deep,zdh,Type,ZType,Material,PSize,EmBed,MDate,SUnit,DataSource,[Note],FlowDir,HXL,TotalHole,UsedHole) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                        myCommand = New OleDbCommand(sql, myConnection)
                        AddParameterValues(myCommand, project_no, project_name, prjpxdh, oldpxdh, tmppxdh, s_deep, type2, newtype, dalei, zType, zgx_type, diameter, mdate, pxdh, ywunit, sunit, fx, embed, totalhole, usehole)
                        myCommand.ExecuteNonQuery()
                    End If


                Catch
                End Try
                pm.MeterProgress()
            Next
        End If
        '-----------电力
        If Not ws_dl Is Nothing Then
            ws_dl.GetRowEnumerator().Reset()
            ws_dl.GetRowEnumerator().MoveNext()
            Dim i As Integer
            Dim tmppxdh As String
            tmppxdh = ""
            For i = 1 To ws_dl.LastRowNum
                Try
                    Dim dh As String
                    Dim type2 As String
                    Dim zType As String
                    Dim zgx_type As String
                    Dim pipestyle As String
                    Dim mdate As String
                    Dim sunit As String
                    Dim qdh As String
                    Dim s_deep As Double
                    Dim diameter As String
                    Dim note As String
                    Dim ywunit As String
                    Dim embed As String

                    Dim newtype As String
                    Dim dalei As String
                    Dim oldpxdh As String
                    Dim prjpxdh As String
                    Dim fx As String
                    dh = ws_dl.GetRow(i).GetCell(0, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    fx = "+"
                    If (Not String.IsNullOrEmpty(dh)) Then
                        tmppxdh = dh
                    Else
                        fx = "-" '分叉
                    End If
                    type2 = ws_dl.GetRow(i).GetCell(1, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    ywunit = ws_dl.GetRow(i).GetCell(2, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    zType = ws_dl.GetRow(i).GetCell(3, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    zgx_type = ""
                    Try
                        zgx_type = ws_dl.GetRow(i).GetCell(4, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    Catch
                        Try
                            zgx_type = ws_dl.GetRow(i).GetCell(4, MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue.ToString
                        Catch
                        End Try
                    End Try

                    pipestyle = ws_dl.GetRow(i).GetCell(5, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    If Not String.IsNullOrEmpty(pipestyle) Then
                        zgx_type = pipestyle
                    End If
                    embed = ws_dl.GetRow(i).GetCell(6, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    Dim ligts() As String
                    Dim holes As String
                    Dim totalhole As Integer
                    Dim usehole As Integer
                    holes = ws_dl.GetRow(i).GetCell(7, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    ligts = holes.Split("/".ToCharArray())
                    totalhole = 0
                    usehole = 0
                    If ligts.Count = 2 Then
                        Try
                            totalhole = Convert.ToInt32(ligts(0))
                            usehole = Convert.ToInt32(ligts(1))
                        Catch
                        End Try
                    End If

                    diameter = ws_dl.GetRow(i).GetCell(8, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    note = ws_dl.GetRow(i).GetCell(9, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    qdh = ws_dl.GetRow(i).GetCell(10, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    s_deep = 0
                    Try
                        s_deep = Math.Round(ws_dl.GetRow(i).GetCell(11).NumericCellValue, 2)
                    Catch ex As System.Exception

                        Try
                            s_deep = Math.Round(Convert.ToDouble(ws_dl.GetRow(i).GetCell(11).StringCellValue.Trim), 2)
                        Catch
                            s_deep = -99
                        End Try

                    End Try
                    Dim v_date As String
                    v_date = ws_dl.GetRow(i).GetCell(12, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    Dim Voltage As String
                    ' Voltage accepts a text or a numeric cell, and a numeric 10 is stored as "10kV".
                    Try
                        Voltage = ws_dl.GetRow(i).GetCell(13, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    Catch
                        ' A numeric 0.4 likewise becomes "0.4kV". A blank cell takes the first
                        ' branch and gives an empty string. A cell that fails both reads throws
                        ' out of this Catch, and the row's outer Catch skips the row.
                        Voltage = ws_dl.GetRow(i).GetCell(13, MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue & "kV"
                    End Try
                    mdate = "9999/12/31"
                    Try
                        mdate = ws_dl.GetRow(i).GetCell(14, MissingCellPolicy.CREATE_NULL_AS_BLANK).DateCellValue.Value.ToLongDateString
                    Catch

                        Try
                            Dim cellText As String = ws_dl.GetRow(i).GetCell(14, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                            Dim da As Date
                            da = If(cellText = "", Date.MaxValue, Convert.ToDateTime(cellText))
                            mdate = da.ToLongDateString
                        Catch

                        End Try

                    End Try
                    sunit = ws_dl.GetRow(i).GetCell(15, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue
                    newtype = GetNewType(tmppxdh)
                    dalei = Getdalei(newtype)
                    oldpxdh = ConvertOldPointCode(tmppxdh)
                    prjpxdh = tmppxdh & type2

                    If dh <> "" Then
                        If (i > 1) Then

                            If tmppxdh <> lastpxdh Then
                                sql = "Insert into Point(Prj_No,Prj_Name,Pxdh,DH,Type,ZType,Offset,Feature,Subsid,MDate,SUnit,DataSource,[Note]) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                                myCommand = New OleDbCommand(sql, myConnection)
                                AddParameterValues(myCommand, project_no, project_name, oldpxdh, tmppxdh, newtype, dalei, v_date, note, qdh, mdate, pxdh, ywunit, sunit)
                                myCommand.ExecuteNonQuery()
                            End If
                        Else
                            sql = "Insert into Point(Prj_No,Prj_Name,Pxdh,DH,Type,ZType,Offset,Feature,Subsid,MDate,SUnit,DataSource,[Note]) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                            myCommand = New OleDbCommand(sql, myConnection)
                            AddParameterValues(myCommand, project_no, project_name, oldpxdh, tmppxdh, newtype, dalei, v_date, note, qdh, mdate, pxdh, ywunit, sunit)
                            myCommand.ExecuteNonQuery()

                        End If
                        lastpxdh = dh
                    End If
                    If Not String.IsNullOrEmpty(type2) Then
                        ' This is the dx line insert with Voltage appended as the twenty-first
                        ' value. The placeholder count grows to match.
                        sql = "Insert into Line(Prj_No,Prj_Name,Gxbh,Pxdh,qdh,S_Deep,zdh,Type,ZType,Material,PSize,EmBed,MDate,SUnit,DataSource,[Note],FlowDir,HXL,TotalHole,UsedHole,Voltage) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                        myCommand = New OleDbCommand(sql, myConnection)
                        AddParameterValues(myCommand, project_no, project_name, prjpxdh, oldpxdh, tmppxdh, s_deep, type2, newtype, dalei, zType, zgx_type, diameter, mdate, pxdh, ywunit, sunit, fx, embed, totalhole, usehole, Voltage)
                        myCommand.ExecuteNonQuery()
                    End If


                Catch
                End Try
                pm.MeterProgress()
            Next
        End If
        ' The last sheet uses the first sheet's twelve-column layout and identical inserts. It
        ' runs after dl, so lastpxdh enters it holding the last code written by any earlier sheet.
        If Not ws_gy Is Nothing Then
            ws_gy.GetRowEnumerator().Reset()
            ws_gy.GetRowEnumerator().MoveNext()
            Dim i As Integer
            Dim tmppxdh As String
            tmppxdh = ""
            For i = 1 To ws_gy.LastRowNum
                Try
                    Dim dh As String
                    Dim type2 As String
                    Dim zType As String
                    Dim zgx_type As String
                    Dim pipestyle As String
                    Dim mdate As String
                    Dim sunit As String
                    Dim qdh As String
                    Dim s_deep As Double
                    Dim diameter As String
                    Dim ywunit As String
                    Dim embed As String

                    Dim newtype As String
                    Dim dalei As String
                    Dim oldpxdh As String
                    Dim prjpxdh As String
                    Dim fx As String
                    dh = ws_gy.GetRow(i).GetCell(0, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    fx = "+"
                    If (Not String.IsNullOrEmpty(dh)) Then
                        tmppxdh = dh
                    Else
                        fx = "-" '分叉
                    End If
                    type2 = ws_gy.GetRow(i).GetCell(1, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    ywunit = ws_gy.GetRow(i).GetCell(2, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    zType = ws_gy.GetRow(i).GetCell(3, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    zgx_type = ""
                    Try
                        zgx_type = ws_gy.GetRow(i).GetCell(4, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    Catch
                        Try
                            zgx_type = ws_gy.GetRow(i).GetCell(4, MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue.ToString
                        Catch
                        End Try
                    End Try

                    pipestyle = ws_gy.GetRow(i).GetCell(5, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    embed = ws_gy.GetRow(i).GetCell(6, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    diameter = ws_gy.GetRow(i).GetCell(7, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    s_deep = 0
                    Try
                        s_deep = Math.Round(ws_gy.GetRow(i).GetCell(8).NumericCellValue, 2)
                    Catch ex As System.Exception

                        Try
                            s_deep = Math.Round(Convert.ToDouble(ws_gy.GetRow(i).GetCell(8).StringCellValue.Trim), 2)
                        Catch
                            s_deep = -99
                        End Try

                    End Try
                    qdh = ws_gy.GetRow(i).GetCell(9, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                    mdate = "9999/12/31"
                    Try
                        mdate = ws_gy.GetRow(i).GetCell(10, MissingCellPolicy.CREATE_NULL_AS_BLANK).DateCellValue.Value.ToLongDateString
                    Catch

                        Try
                            Dim cellText As String = ws_gy.GetRow(i).GetCell(10, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim
                            Dim da As Date
                            da = If(cellText = "", Date.MaxValue, Convert.ToDateTime(cellText))
                            mdate = da.ToLongDateString
                        Catch

                        End Try

                    End Try

                    sunit = ws_gy.GetRow(i).GetCell(11, MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue
                    newtype = GetNewType(tmppxdh)
                    dalei = Getdalei(newtype)
                    oldpxdh = ConvertOldPointCode(tmppxdh)
                    prjpxdh = tmppxdh & type2

                    If dh <> "" Then
                        If (i > 1) Then

                            If tmppxdh <> lastpxdh Then
                                sql = "Insert into Point(Prj_No,Prj_Name,Pxdh,DH,Type,ZType,Offset,Feature,Subsid,MDate,SUnit,DataSource,[Note]) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"

                                myCommand = New OleDbCommand(sql, myConnection)
                                AddParameterValues(myCommand, project_no, project_name, oldpxdh, tmppxdh, newtype, dalei, qdh, embed, diameter, mdate, pxdh, ywunit, sunit)
                                myCommand.ExecuteNonQuery()
                            End If
                        Else

                            sql = "Insert into Point(Prj_No,Prj_Name,Pxdh,DH,Type,ZType,Offset,Feature,Subsid,MDate,SUnit,DataSource,[Note]) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"

                            myCommand = New OleDbCommand(sql, myConnection)
                            AddParameterValues(myCommand, project_no, project_name, oldpxdh, tmppxdh, newtype, dalei, qdh, embed, diameter, mdate, pxdh, ywunit, sunit)
                            myCommand.ExecuteNonQuery()

                        End If
                        lastpxdh = dh
                    End If
                    If Not String.IsNullOrEmpty(type2) Then
                        sql = "Insert into Line(Prj_No,Prj_Name,Gxbh,Pxdh,qdh,S_Deep,zdh,Type,ZType,Material,PSize,EmBed,MDate,SUnit,DataSource,[Note],FlowDir) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                        myCommand = New OleDbCommand(sql, myConnection)
                        AddParameterValues(myCommand, project_no, project_name, prjpxdh, oldpxdh, tmppxdh, s_deep, type2, newtype, dalei, zType, zgx_type, pipestyle, mdate, pxdh, ywunit, sunit, fx)
                        myCommand.ExecuteNonQuery()
                    End If


                Catch
                End Try
                pm.MeterProgress()
            Next
        End If
        ' Replaces the sentinel with NULL in both tables. A genuine date of 31 December 9999 is
        ' cleared too. A failure here propagates to the caller after the connection is closed,
        ' and the completion message is never shown.
        sql = "update point set MDate= null where MDate =CDate('9999/12/31')"
        myCommand = New OleDbCommand(sql, myConnection)
        ' Both updates run even when no sheet was present or every row failed. In that case they
        ' simply match no records.
        myCommand.ExecuteNonQuery()

        sql = "update line set MDate= null where MDate =CDate('9999/12/31')"
        myCommand = New OleDbCommand(sql, myConnection)
        myCommand.ExecuteNonQuery()


        ' MsgBox is modal, so the progress meter stays up until the message is dismissed. pm.Stop
        ' is reached only when every step above has completed without an escaping exception.
        MsgBox("完毕！")
        pm.Stop()
        Finally
        Try
            ' Close errors are swallowed so that they cannot replace an exception already
            ' propagating out of the Try body.
            myConnection.Close()
        Catch

        End Try
        End Try


    End Sub

    ''' <summary>
    ''' Appends one parameter per value, in argument order, each named "?". OleDb ignores the names
    ''' and matches values to the ? markers by order, so callers must pass exactly as many values as
    ''' the SQL has markers. A Nothing value is sent as an empty string rather than DBNull. Each
    ''' parameter's type is inferred from the value, so depth goes as Double, hole counts as Integer
    ''' and mdate as text.
    ''' </summary>
    Private Shared Sub AddParameterValues(ByVal command As OleDbCommand, ByVal ParamArray values() As Object)
        For Each value As Object In values
            command.Parameters.AddWithValue("?", If(value, ""))
        Next
    End Sub

End Class
