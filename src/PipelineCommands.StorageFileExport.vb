' Registers AutoCAD commands that move pipeline survey data out of the Access database at
' SurveyDbPath, using the class-level paths syspath, datamulu, SurveyDbPath and SurveyDbName.
' dcgxcd copies an Excel template and fills it through NPOI with one row per '+' line, grouped by
' the 34 type codes from GetPipeTypeCode. scrkwj copies an inbound mdb template, then KEYCAD_SZCAD
' reshapes a temporary copy of the survey database using the ToSZCAD rules table and pushes its
' rows into per-type tables of the new file. sjkzh only opens a dialog. Every database connection
' tries one OLE DB provider and falls back to the other.
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.IO


Imports NPOI
Imports NPOI.SS
Imports NPOI.SS.UserModel
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.Util


Partial Public Class PipelineCommands
    Implements IExtensionApplication


    ''' <summary>
    ''' Exports pipe lengths to a spreadsheet; the template supplies the header row and the sheet
    ''' named 管线长度.
    ''' </summary>
    <CommandMethod("dcgxcd")> _
    Sub ExportPipeLengths()
        Dim filename As String = datamulu + "\管线长度.xls"
        ' Copying with overwrite True means each run replaces the previous export at the same
        ' fixed path.
        IO.File.Copy(syspath + "\gxsystem\gxcd.xls", filename, True)
        ' Jet 4.0 is tried first, then ACE 12.0. If both fail, the command stops after the
        ' template has already been copied, leaving an unfilled file.
        Dim constr As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
        Dim con As OleDbConnection = New OleDbConnection
        con.ConnectionString = constr
        Try
            con.Open()
        Catch
            constr = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
            con.ConnectionString = constr
            Try
                con.Open()
            Catch
                MsgBox("打开数据库失败")
                Exit Sub
            End Try
        End Try

        Dim fs As FileStream = File.OpenRead(filename)
        Dim workbook As IWorkbook = New HSSFWorkbook(fs)
        ' The stream is closed as soon as the workbook is read, so the same path can be recreated
        ' by File.Create when saving.
        fs.Close()
        Dim f As IFont = workbook.CreateFont()
        f.FontHeightInPoints = 11
        f.FontName = "宋体"
        Dim style As ICellStyle = workbook.CreateCellStyle
        style.SetFont(f)
        style.VerticalAlignment = VerticalAlignment.CENTER
        style.Alignment = HorizontalAlignment.CENTER
        ' style is used only for the length column, so lengths display with two decimals; style2
        ' below is the same without the number format.
        style.DataFormat = HSSFDataFormat.GetBuiltinFormat("0.00")


        style.BorderBottom = BorderStyle.THIN
        style.BorderLeft = BorderStyle.THIN
        style.BorderRight = BorderStyle.THIN
        style.BorderTop = BorderStyle.THIN
        style.ShrinkToFit = True
        Dim style2 As ICellStyle = workbook.CreateCellStyle
        style2.SetFont(f)
        style2.VerticalAlignment = VerticalAlignment.CENTER
        style2.Alignment = HorizontalAlignment.CENTER
        style2.BorderBottom = BorderStyle.THIN
        style2.BorderLeft = BorderStyle.THIN
        style2.BorderRight = BorderStyle.THIN
        style2.BorderTop = BorderStyle.THIN
        style2.ShrinkToFit = True


        Dim sheet As ISheet = workbook.GetSheet("管线长度")
        ' Row 0 repeats as a print title over columns A–D on every page.
        sheet.RepeatingRows = New CellRangeAddress(0, 0, 0, 3)


        Dim numberofpoint As Integer

        ' This query only sizes the progress meter with the count of all '+' lines. Lines whose
        ' Type is none of the 34 codes count toward the limit, but they are never written or
        ' metered.
        Dim sqlstr As String = "select * from Line where Flowdir ='+'"
        Dim da As OleDbDataAdapter = New OleDbDataAdapter(sqlstr, con)
        Dim dt As System.Data.DataTable = New System.Data.DataTable
        da.Fill(dt)
        Dim pm As ProgressMeter = New ProgressMeter
        pm.Start("导出管线长度")
        pm.SetLimit(dt.Rows.Count)
        ' Data starts under the header at row 1, and rows are appended without gaps across types,
        ' so the sheet is ordered by code 1 to 34.
        numberofpoint = 1
        For j As Integer = 1 To 34
            Dim type As String = GetPipeTypeCode(j)

            sqlstr = "select * from Line where Flowdir ='+' and Type = '" + type + "'"
            da = New OleDbDataAdapter(sqlstr, con)
            dt = New System.Data.DataTable
            da.Fill(dt)


            For i As Integer = 0 To dt.Rows.Count - 1
                Try
                    ' A DBNull length or point number throws here. The Catch skips the row before
                    ' CreateRow, and numberofpoint only advances for rows that are written.
                    Dim length As Double = dt.Rows(i).Item("PipeLength")
                    ' For example, 3.14159 becomes 3.14 before it is stored as a numeric cell.
                    length = Math.Round(length, 2)

                    Dim qdh As String = dt.Rows(i).Item("qdh")
                    Dim zdh As String = dt.Rows(i).Item("zdh")
                    ' The row is created only after all three reads succeed, so a failing record
                    ' leaves no half-filled row.
                    Dim gxrow As IRow = sheet.CreateRow(numberofpoint)
                    gxrow.HeightInPoints = 14.5
                    ' All four cells get the bordered text style first; the length cell is then
                    ' switched to the numeric style.
                    For l As Integer = 0 To 3
                        gxrow.CreateCell(l).CellStyle = style2
                    Next
                    gxrow.Cells(0).SetCellValue(type)
                    gxrow.Cells(1).SetCellValue(qdh)
                    gxrow.Cells(2).SetCellValue(zdh)
                    Dim lc As ICell = gxrow.Cells(3)
                    lc.SetCellValue(length)
                    lc.CellStyle = style
                    numberofpoint += 1
                Catch

                End Try

                ' The meter advances for skipped rows too, so it moves once per queried line.
                pm.MeterProgress()
            Next
        Next
        pm.Stop()
        ' A failed write is reported, and the completion message below is skipped.
        Dim written As Boolean = False
        Dim newfs As FileStream = Nothing
        Try
            ' File.Create truncates the copied template and replaces it with the in-memory
            ' workbook, which still holds the template's header.
            newfs = File.Create(filename)
            workbook.Write(newfs)
            newfs.Close()
            written = True
        Catch ex As System.Exception
            MsgBox(ex.Message)
        Finally
            If newfs IsNot Nothing Then newfs.Dispose()
        End Try


        Try
            ' The connection is closed only after saving, and errors from closing are ignored.
            con.Close()
        Catch
        End Try

        If written Then MsgBox("导出完毕")

    End Sub


    ''' <summary>
    ''' Builds the inbound (_rk) database from the Szrkwj.mdb template and fills it from the survey
    ''' database.
    ''' </summary>
    <CommandMethod("scrkwj")> _
    Sub PrepareInboundDatabase()
        Dim myrkmdb As String = syspath + "\gxsystem\Szrkwj.mdb"
        ' The last four characters of SurveyDbName are dropped as the extension, e.g. "demo.mdb"
        ' gives datamulu\demo_rk.mdb.
        Dim rkmdb As String = datamulu + "\" + Left(SurveyDbName, Len(SurveyDbName) - 4) + "_rk.mdb"
        Try
            ' If the copy fails, for example because the target is open elsewhere, the command
            ' ends without a message.
            IO.File.Copy(myrkmdb, rkmdb, True)
        Catch ex As System.Exception
            Exit Sub
        End Try


        Dim szdb As String = syspath + "\gxsystem\GXSJBZK_SZ.mdb"
        Dim args As Object
        ' KEYCAD_SZCAD reads the array by position: target file, survey source, then standards
        ' database.
        args = New Object() {rkmdb, SurveyDbPath, szdb}
        KEYCAD_SZCAD(args)


    End Sub


    ''' <summary>
    ''' Reshapes a temporary copy of the source with the ToSZCAD change and delete rules. It then
    ''' inserts the rows into the target's per-type tables and drops target tables for codes that
    ''' have no data.
    ''' </summary>
    Private Sub KEYCAD_SZCAD(ByVal arg As Object)
        Dim args As Object() = TryCast(arg, Object())
        Dim tomdb As String = args(0).ToString()
        Dim frommdb As String = args(1).ToString()
        Dim szdb As String = args(2).ToString()
        Dim tempmdb As String = syspath + "\gxsystem\tempDC.mdb"
        ' All ALTER and UPDATE statements run on this copy, so the survey database itself keeps
        ' its original columns and values.
        IO.File.Copy(frommdb, tempmdb, True)


        Dim toconn As OleDbConnection = New OleDbConnection
        Dim fromconn As OleDbConnection = New OleDbConnection
        Dim myds As DataSet = New DataSet
        ' Here ACE is tried before Jet, the reverse of the export command.
        toconn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + tempmdb
        Try
            toconn.Open()
        Catch

            toconn.ConnectionString = "provider=Microsoft.JET.OLEDB.4.0;Data Source=" + tempmdb
            Try
                toconn.Open()
            Catch
                Exit Sub
            End Try

        End Try

        ' fromconn actually opens the target tomdb. Inserts run on toconn with an IN clause that
        ' writes into tomdb, while UpdateTime stamps and table drops run directly on fromconn.
        fromconn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + tomdb
        Try
            fromconn.Open()
        Catch

            fromconn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + tomdb
            Try
                fromconn.Open()
            Catch
                ' Each later open failure closes the connections opened before it; the temp copy
                ' is left on disk in these cases.
                toconn.Close()
                Exit Sub
            End Try

        End Try

        Dim szconn As OleDbConnection = New OleDbConnection
        szconn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + szdb
        Try
            szconn.Open()
        Catch
            szconn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + szdb
            Try
                szconn.Open()
            Catch
                toconn.Close()
                fromconn.Close()
                Exit Sub
            End Try

        End Try
        ' This Try has only a Finally. Any exception outside the per-rule catch still closes all
        ' three connections, but it then propagates, so the temp file is not deleted and no
        ' completion message appears.
        Try
        Dim sqlstr As String
        Dim myda As OleDbDataAdapter
        Dim mydt As System.Data.DataTable

        Dim mytype, myname, mytable As String


        Dim now As DateTime = System.DateTime.Now
        ' The long date string follows the current culture and is written into UpdateTime as text.
        Dim hqdate As String = now.ToLongDateString()


        Dim pn As Integer
        Dim da As OleDbDataAdapter
        Dim dt As System.Data.DataTable
        Dim sqlstr3 As String
        Dim tablename, fieldname, fieldtype, fieldtypelength As String
        Dim comm2 As OleDbCommand
        ' Each change rule gives a table (TbName), a column (fieldName) and the new column type
        ' (att).
        sqlstr = "select * from ToSZCAD where cz='change'"
        da = New OleDbDataAdapter(sqlstr, szconn)
        dt = New System.Data.DataTable
        da.Fill(dt)
        
        For pn = 0 To dt.Rows.Count - 1
            Try
                tablename = dt.Rows(pn)("TbName").ToString()
                fieldname = dt.Rows(pn)("fieldName").ToString()
                fieldtype = dt.Rows(pn)("att").ToString()
                If fieldtype.ToLower.Contains("varchar") Then
                    ' For "varchar(50)" the length is 11, and Substring(8, 2) yields "50", so
                    ' values are cut to left(field,50). This depends on att starting with exactly
                    ' "varchar(".
                    fieldtypelength = fieldtype.Substring(8, fieldtype.Length - 9)
                    ' Values are truncated to the new width before the column type is altered
                    ' below.
                    sqlstr3 = "update " + tablename + " set [" + fieldname + "] =left([" + fieldname + "]," + fieldtypelength + ")"
                    comm2 = New OleDbCommand(sqlstr3, toconn)
                    comm2.ExecuteNonQuery()
                End If

                If fieldtype.ToLower = "long" Then
                    ' AND binds tighter than OR, so a value is blanked if it is non-numeric,
                    ' numeric with a decimal point, or contains '-' in any case.
                    sqlstr3 = "update " + tablename + " set [" + fieldname + "] ='' where (not IsNumeric([" + fieldname + "])) " + "or (IsNumeric([" + fieldname + "]) and InStr(1,[" + fieldname + "],'.',0)>0  or InStr(1,[" + fieldname + "],'-',0)>0) "
                    comm2 = New OleDbCommand(sqlstr3, toconn)
                    comm2.ExecuteNonQuery()
                End If

                ' The ALTER runs for every change rule, whatever its type; the truncating and
                ' blanking steps above only prepare varchar and long columns.
                sqlstr3 = "alter table " + tablename + " alter column [" + fieldname + "] " + fieldtype
                comm2 = New OleDbCommand(sqlstr3, toconn)
                comm2.ExecuteNonQuery()
            Catch

            End Try


        Next

        ' Delete rules have no per-row catch, so a column that cannot be dropped aborts the whole
        ' routine through the outer Finally.
        sqlstr = "select * from ToSZCAD where cz='delete'"
        da = New OleDbDataAdapter(sqlstr, szconn)
        dt = New System.Data.DataTable
        da.Fill(dt)

        For pn = 0 To dt.Rows.Count - 1
            tablename = dt.Rows(pn)("TbName").ToString()
            fieldname = dt.Rows(pn)("fieldName").ToString()
            sqlstr3 = "alter table " + tablename + " drop column [" + fieldname + "]"
            comm2 = New OleDbCommand(sqlstr3, toconn)
            comm2.ExecuteNonQuery()
        Next




        mytype = "JS"
        myname = "JSPOINT"

        ' The IN clause makes Jet insert into tables of the external tomdb while reading from the
        ' temp copy; Dangerinfo and ProjectInfo are copied in full.
        sqlstr = "INSERT INTO Dangerinfo (ID,[Dg_No],[DType],[DName],[Ytype],[DPart],[Address],[DRemark],[ZrUnit],[Contanctor],[Tele],[IsFlag],[IsStep]) IN '" + tomdb + "' SELECT ID,[Dg_No],[DType],[DName],[Ytype],[DPart],[Address],[DRemark],[ZrUnit],[Contanctor],[Tele],[IsFlag],[IsStep] FROM Dangerinfo"
        Dim mycomm5 As OleDbCommand = New OleDbCommand(sqlstr, toconn)
        Dim num5 As Integer = mycomm5.ExecuteNonQuery()
        sqlstr = "INSERT INTO ProjectInfo (ID,[Prj_No],[Area],[PCoord],[ECoord],[JSUnit],[KCUnit],[SJUnit],[SGUnit],[TCUnit],[StartDate],[FinishDate],[PLNumber],[PLLength],[EPoints],[HPoints],[JPoints],[Principal],[Surveyor],[Checker],[SuperUnit],[Supervisor]) IN '" + tomdb + "' SELECT ID,[Prj_No],[Area],[PCoord],[ECoord],[JSUnit],[KCUnit],[SJUnit],[SGUnit],[TCUnit],[StartDate],[FinishDate],[PLNumber],[PLLength],[EPoints],[HPoints],[JPoints],[Principal],[Surveyor],[Checker],[SuperUnit],[Supervisor] FROM ProjectInfo"
        Dim mycomm6 As OleDbCommand = New OleDbCommand(sqlstr, toconn)
        Dim num6 As Integer = mycomm6.ExecuteNonQuery()

        Dim adp As OleDbDataAdapter
        Dim ds As DataSet
        Dim i, j, value, value2 As Integer

        Dim sqlstr1 As String
        Dim mycomm As OleDbCommand
        Dim mycomm2 As OleDbCommand

        ' One target table, named <type>Point, is filled for each distinct point type found in the
        ' temp copy.
        adp = New OleDbDataAdapter("select distinct type from point", toconn)
        ds = New DataSet
        adp.Fill(ds)
        value = ds.Tables(0).Rows.Count
        If value > 0 Then
            For i = 0 To value - 1
                mytype = ""
                mytype = ds.Tables(0).Rows(i)("Type").ToString()
                myname = mytype + "Point"
                If Not String.IsNullOrEmpty(mytype) Then
                    ' MIN(ID) is grouped by Exp_No across the whole Point table. For example, with
                    ' IDs 5 and 9 sharing Exp_No "A1", only ID 5 is copied, and only into the
                    ' table of ID 5's own TYPE.
                    sqlstr1 = "INSERT INTO " & myname & " (ID,Prj_No,Prj_Name,Exp_No,[TYPE],[X],[Y],[HIGH],[Offset],[Rotation],[Code],Feature,Subsid,SurfBldg,FeaMaterial,Spec,Model,Interface,WellDeep,WellShape,WellMaterial,WellSize,WellPipes,[Address],[Roadcode],[Belong],[MDate],[MapCode],[SUnit],[SDate],[UpdateTime],[WaterDeep],[MudDeep],[LampNum],[PoleHigh],[Visibility],[status],[DataSource],[PointPosition],[Operator],[Note],LJM) IN '" & tomdb & "' SELECT ID,Prj_No,Prj_Name,Exp_No,TYPE,X,Y,HIGH,Offset,Rotation,Code,Feature,Subsid,SurfBldg,FeaMaterial,Spec,Model,Interface,WellDeep,WellShape,WellMaterial,WellSize,WellPipes,Address,Roadcode,Belong,MDate,MapCode,SUnit,SDate,UpdateTime,WaterDeep,MudDeep,LampNum,PoleHigh,Visibility,status,DataSource,PointPosition,Operator,Note,LJM FROM Point WHERE TYPE='" + mytype + "' and ID IN (SELECT MIN(ID) FROM Point GROUP BY Exp_No)"
                    mycomm = New OleDbCommand(sqlstr1, toconn)
                    value2 = mycomm.ExecuteNonQuery()
                    ' This stamps every row of the target table, including any rows the template
                    ' already held.
                    sqlstr1 = "update " & myname & " set UpdateTime = '" & hqdate & "'"
                    mycomm = New OleDbCommand(sqlstr1, fromconn)
                    mycomm.ExecuteNonQuery()
                End If

            Next
        End If
        ds.Clear()
        adp.Dispose()

        Dim adp0 As OleDbDataAdapter
        Dim ds0 As DataSet
        adp0 = New OleDbDataAdapter("select distinct type from Line", toconn)
        ds0 = New DataSet
        adp0.Fill(ds0)
        j = ds0.Tables(0).Rows.Count
        If j > 0 Then
            For k As Integer = 0 To j - 1
                mytype = ""
                mytype = ds0.Tables(0).Rows(k)("Type").ToString()
                myname = mytype + "Line"
                If Not String.IsNullOrEmpty(mytype) Then
                    ' Only these four codes copy the FlowDir column. Both branches copy only lines
                    ' whose FlowDir is '+'.
                    If mytype = "YS" Or mytype = "WS" Or mytype = "HS" Or mytype = "AS" Then
                        sqlstr1 = "INSERT INTO " & myname & " (ID,Prj_No,Prj_Name,S_Point,S_Deep,E_Point,E_Deep,[Type],[Code],Material,ServiceLife,Mat_Cen,[Interface],[PSize],[Voltage],[Pressure],[CabNum],[TotalHole],[UsedHole],[FlowDir],[Address],[Roadcode],[EmBed],[MDate],[Belong],[SUnit],[SDate],[UpdateTime],[Lno],[LineType],[PDS],[status],[DataSource],LLong,[SType],[PipeLength],[Plan],[Operator],[Note],LJM) IN '" & tomdb & "' SELECT ID,Prj_No,Prj_Name,S_Point,S_Deep,E_Point,E_Deep,Type,Code,Material,ServiceLife,Mat_Cen,Interface,PSize,Voltage,Pressure,CabNum,TotalHole,UsedHole,FlowDir,Address,Roadcode,EmBed,MDate,Belong,SUnit,SDate,UpdateTime,Lno,LineType,PDS,status,DataSource,LLong,SType,PipeLength,Plan,Operator,Note,LJM FROM Line WHERE FlowDir='+' and TYPE='" + mytype + "'"
                        mycomm = New OleDbCommand(sqlstr1, toconn)
                        Dim num As Integer = mycomm.ExecuteNonQuery()
                        sqlstr1 = "update " & myname & " set UpdateTime = '" & hqdate & "'"
                        mycomm = New OleDbCommand(sqlstr1, fromconn)
                        mycomm.ExecuteNonQuery()
                    Else
                        sqlstr1 = "INSERT INTO " & myname & " (ID,Prj_No,Prj_Name,S_Point,S_Deep,E_Point,E_Deep,[Type],[Code],Material,ServiceLife,Mat_Cen,[Interface],[PSize],[Voltage],[Pressure],[CabNum],[TotalHole],[UsedHole],[Address],[Roadcode],[EmBed],[MDate],[Belong],[SUnit],[SDate],[UpdateTime],[Lno],[LineType],[PDS],[status],[DataSource],LLong,[SType],[PipeLength],[Plan],[Operator],[Note],LJM) IN '" & tomdb & "' SELECT ID,Prj_No,Prj_Name,S_Point,S_Deep,E_Point,E_Deep,Type,Code,Material,ServiceLife,Mat_Cen,Interface,PSize,Voltage,Pressure,CabNum,TotalHole,UsedHole,Address,Roadcode,EmBed,MDate,Belong,SUnit,SDate,UpdateTime,Lno,LineType,PDS,status,DataSource,LLong,SType,PipeLength,Plan,Operator,Note,LJM FROM Line WHERE FlowDir='+' and TYPE='" + mytype + "'"
                        mycomm = New OleDbCommand(sqlstr1, toconn)
                        Dim num1 As Integer = mycomm.ExecuteNonQuery()
                        sqlstr1 = "update " & myname & " set UpdateTime = '" & hqdate & "'"
                        mycomm = New OleDbCommand(sqlstr1, fromconn)
                        mycomm.ExecuteNonQuery()
                    End If
                End If
            Next
        End If


        ds0.Clear()
        adp0.Dispose()

        Dim kk As Integer

        ' Removes from the target each <code>Point table whose code has no points in the temp
        ' copy. Tables for types outside the 34 codes are never dropped here.
        For kk = 1 To 34
            mytype = GetPipeTypeCode(kk)
            myname = GetPipeTypeCode(kk) + "Point"
            Dim ada As OleDbDataAdapter = New OleDbDataAdapter("select * from Point where type='" + mytype + "'", toconn)
            Dim aDs As DataSet = New DataSet
            ada.Fill(aDs)
            Dim xh As Long = aDs.Tables(0).Rows.Count
            If xh = 0 Then
                sqlstr3 = "drop table " + myname
                comm2 = New OleDbCommand(sqlstr3, fromconn)
                pn = comm2.ExecuteNonQuery()
            End If
            aDs.Clear()
            ada.Dispose()

        Next

        ' The line check counts lines of all directions, so a code with only non-'+' lines keeps
        ' its empty <code>Line table.
        For ll As Integer = 1 To 34
            mytype = GetPipeTypeCode(ll)
            myname = GetPipeTypeCode(ll) + "Line"
            Dim adB As OleDbDataAdapter = New OleDbDataAdapter("select * from Line where type='" + mytype + "'", toconn)
            Dim bDs As DataSet = New DataSet
            adB.Fill(bDs)
            Dim xh As Long = bDs.Tables(0).Rows.Count
            If xh = 0 Then
                sqlstr3 = "drop table " + myname
                comm2 = New OleDbCommand(sqlstr3, fromconn)
                pn = comm2.ExecuteNonQuery()
            End If
            bDs.Clear()
            adB.Dispose()

        Next

        Finally
            toconn.Close()
            fromconn.Close()
            szconn.Close()
        End Try

        Try
            ' The temp copy is removed only when the routine reaches this point; a failed delete
            ' is ignored.
            IO.File.Delete(tempmdb)
        Catch ex As System.Exception
        End Try
        MsgBox("输出入库文件mdb完成!")
    End Sub

    ''' <summary>
    ''' Opens the database consolidation form modally, so the command returns only when the form is
    ''' closed.
    ''' </summary>
    <CommandMethod("sjkzh")> _
    Sub ShowConsolidationDialog()
        Dim mdd As DatabaseConsolidationForm = New DatabaseConsolidationForm
        mdd.ShowDialog()
    End Sub







End Class
