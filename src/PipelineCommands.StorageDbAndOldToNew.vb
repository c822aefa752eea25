' Two AutoCAD commands export the survey database into other Access files. Each copies a template
' .mdb into datamulu and appends survey rows to it with INSERT ... IN statements. scrkwj1 first
' reshapes a temporary copy of the survey database using column rules read from error.mdb. It then
' fills per-type Point and Line tables in the copied template, stamps them with one update time
' and drops the template tables whose type has no rows. OLDTONEW maps the GXD and GX tables
' straight into a fresh NewData.mdb copy, and both commands read datamulu, SurveyDbName,
' SurveyDbPath and syspath.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Math
Imports Autodesk.AutoCAD.Colors

Imports System.Management

Imports System.Data.OleDb

Imports System.Runtime.InteropServices
Imports System.Security

Imports ACCOREMANAGED = Autodesk.AutoCAD.DatabaseServices

Imports NPOI
Imports System.Text.RegularExpressions


Partial Public Class PipelineCommands
    Implements IExtensionApplication
    ''' <summary>
    ''' Connections: conn reads the rules in error.mdb, conn1 reads and alters the temporary survey
    ''' copy, and conn2 writes the output file; every INSERT runs on conn1 and targets the output
    ''' through its IN clause.
    ''' </summary>
    <CommandMethod("scrkwj1")> _
    Public Sub BuildStorageDatabase()
        Dim cmdOb1 As OleDbCommand
        Dim conn1 As New OleDbConnection
        Dim conn        As OleDbConnection
        Dim conn2 As New OleDbConnection
        Dim DscmdOb As OleDbCommand
        Dim DelcmdOb As OleDbCommand
        Dim dam1 As OleDbDataAdapter
        Dim strSQL As String
        Dim strSQL1 As String
        Dim strSQL2 As String
        Dim maxTxhm As String
        Dim ds As System.Data.DataTable
        Dim ddsource As String
        Dim name As String
        Dim resu As Integer
        Dim cmdOb As OleDbCommand
        Dim resu1 As Integer
        Dim DT As New DataSet
        Dim sqlstr4 As String
        Dim cz As String
        Dim tablename As String
        Dim att As String
        Dim TbName As String
        Dim sjfff As String
        Dim dam As OleDbDataAdapter
        Dim Ds1 As System.Data.DataTable
        Dim yzpd As String = ""
        Dim mdbsj1 As String
        Dim filestr As String
        Dim dam3 As OleDbDataAdapter
        Dim da4 As OleDbDataAdapter
        Dim ds2 As DataSet
        Dim ds3 As DataSet
        Dim i As Integer
        Dim j As Integer
        ' The last four characters of SurveyDbName are cut off before the suffix is added, so
        ' "survey.mdb" gives "survey_rk.mdb"; a name shorter than four characters makes Left raise
        ' an ArgumentException.
        filestr = datamulu + "\" + Left(SurveyDbName, Len(SurveyDbName) - 4) + "_rk" + ".mdb"

        FileCopy(syspath & "\gxsystem\" & "Szrkwj.mdb", filestr)  '复制入库数据库

        ' The column changes below run on a copy of the survey database, as in scrkwj.
        Dim tempmdb As String = syspath + "\gxsystem\tempDC.mdb"
        ' Copying with overwrite set to True replaces any tempDC.mdb left from an earlier run, and
        ' the ALTER statements below change only this copy, never SurveyDbPath.
        IO.File.Copy(SurveyDbPath, tempmdb, True)
        conn1.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & tempmdb
        conn1.Open()

        conn2.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filestr
        conn2.Open()

        conn = New OleDbConnection
        ' error.mdb is tried with the ACE provider first and then with Jet 4.0; if both fail, the
        ' command returns with no message after the two files have already been copied.
        conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & syspath & "\gxsystem\error.mdb"
        Try
            conn.Open()
        Catch
            conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & syspath & "\gxsystem\error.mdb"
            Try
                conn.Open()
            Catch
                Exit Sub
            End Try
        End Try

        Dim datetm1 As Date = Date.Now
        Dim DateTime As String = datetm1.ToLongDateString()

        strSQL = "select * from ToSZCAD where cz='change'"
        dam = New OleDbDataAdapter(strSQL, conn)
        Ds = New System.Data.DataTable
        dam.Fill(Ds)
        ' Each rule names a table (TbName), a column (fieldName) and a new type (att); a failure
        ' in any step only skips that rule, because the Catch is empty.
        For i = 0 To Ds.Rows.Count - 1
            Try
                TbName = Ds.Rows(i)("TbName").ToString
                tablename = Ds.Rows(i)("fieldName").ToString
                att = Ds.Rows(i)("att").ToString

                If att.ToLower.Contains("varchar") Then
                    ' For att = "varchar(50)" (length 11), Substring(8, 2) yields "50", so
                    ' existing values are cut to 50 characters before the type change and fit the
                    ' narrower column.
                    Dim attsz As String = att.Substring(8, att.Length - 9)
                    strSQL = "update " + TbName + " set [" + tablename + "] =left([" + tablename + "]," + attsz + ")"
                    cmdOb = New OleDbCommand(strSQL, conn1)
                    cmdOb.ExecuteNonQuery()
                End If
                If att.ToLower = "long" Then
                    ' AND binds tighter than OR here, so a value is blanked when it is not
                    ' numeric, when it is numeric and has a '.', or when it has a '-' anywhere:
                    ' "12.5", "-3" and "abc" become '', while "42" stays.
                    strSQL = "update " + TbName + " set [" + tablename + "] ='' where (not IsNumeric([" + tablename + "])) or (IsNumeric([" + tablename + "]) and InStr(1,[" + tablename + "],'.',0)>0  or InStr(1,[" + tablename + "],'-',0)>0) "
                    cmdOb = New OleDbCommand(strSQL, conn1)
                    cmdOb.ExecuteNonQuery()
                End If
                ' The type change runs for every rule, after any cleanup above, so existing values
                ' already fit the new type when the column is altered.
                strSQL = "alter table " + TbName + " alter column [" + tablename + "] " + att
                cmdOb = New OleDbCommand(strSQL, conn1)
                cmdOb.ExecuteNonQuery()

            Catch
            End Try
        Next


        strSQL = "select * from ToSZCAD where cz='delete'"
        dam = New OleDbDataAdapter(strSQL, conn)
        Ds = New System.Data.DataTable
        dam.Fill(Ds)
        ' These drops have no Try, so one failing statement raises out of the command before any
        ' rows are exported.
        For i = 0 To Ds.Rows.Count - 1
            TbName = Ds.Rows(i)("TbName").ToString
            tablename = Ds.Rows(i)("fieldName").ToString
            strSQL = "alter table " + TbName + " drop column [" + tablename + "]"
            DscmdOb = New OleDbCommand(strSQL, conn1)
            DscmdOb.ExecuteNonQuery()
        Next

        ddsource = "JS"    '井井图层默认值
        name = "JSPOINT"   '井井表名默认值


        ' Rows are read through conn1, so they reflect the altered columns of the temporary copy,
        ' and the IN clause appends them to Dangerinfo in the output file.
        sjfff = "INSERT INTO Dangerinfo (ID,[Dg_No],[DType],[DName],[Ytype],[DPart],[Address],[DRemark],[ZrUnit],[Contanctor],[Tele],[IsFlag],[IsStep])" + " IN '" + filestr + "' " + "SELECT ID,[Dg_No],[DType],[DName],[Ytype],[DPart],[Address],[DRemark],[ZrUnit],[Contanctor],[Tele],[IsFlag],[IsStep] FROM Dangerinfo"
        Dim cmdOb11 As New OleDbCommand(sjfff, conn1)
        resu1 = cmdOb11.ExecuteNonQuery

        Dim projectInfoSql As String = "INSERT INTO ProjectInfo (ID,[Prj_No],[Area],[PCoord],[ECoord],[JSUnit],[KCUnit],[SJUnit],[SGUnit],[TCUnit],[StartDate],[FinishDate],[PLNumber],[PLLength],[EPoints],[HPoints],[JPoints],[Principal],[Surveyor],[Checker],[SuperUnit],[Supervisor])" + " IN '" + filestr + "' " + "SELECT ID,[Prj_No],[Area],[PCoord],[ECoord],[JSUnit],[KCUnit],[SJUnit],[SGUnit],[TCUnit],[StartDate],[FinishDate],[PLNumber],[PLLength],[EPoints],[HPoints],[JPoints],[Principal],[Surveyor],[Checker],[SuperUnit],[Supervisor] FROM ProjectInfo"
        DelcmdOb = New OleDbCommand(projectInfoSql, conn1)
        resu = DelcmdOb.ExecuteNonQuery

        Dim zxten1 As Date = Date.Now  '统一更新时间

        ' Each distinct Type value in Point chooses a destination table named Type + "Point"; an
        ' empty Type is skipped.
        dam3 = New OleDbDataAdapter("select distinct type from point", conn1)
        ds2 = New DataSet
        dam3.Fill(ds2)
        Dim ds2num = ds2.Tables(0).Rows.Count
        If ds2num > 0 Then
            For j = 0 To ds2num - 1
                ddsource = ""
                ddsource = ds2.Tables(0).Rows(j)("Type").ToString
                name = ddsource + "Point"  '表名=源图层+POINT
                If ddsource <> "" Then  '当图层不为空
                    ' The MIN(ID) subquery keeps only the lowest-ID row for each Exp_No: if IDs 3
                    ' and 7 share Exp_No "A1", only row 3 is copied, and only when its TYPE
                    ' matches the current type.
                    sjfff = "INSERT INTO " + name + " (ID,Prj_No,Prj_Name,Exp_No,[TYPE],[X],[Y],[HIGH],[Offset],[Rotation],[Code],Feature,Subsid,SurfBldg,FeaMaterial,Spec,Model,Interface,WellDeep,WellShape,WellMaterial,WellSize,WellPipes,[Address],[Roadcode],[Belong],[MDate],[MapCode],[SUnit],[SDate],[UpdateTime],[WaterDeep],[MudDeep],[LampNum],[PoleHigh],[Visibility],[status],[DataSource],[PointPosition],[Operator],[Note],LJM)" + " IN '" + filestr + "' " + "SELECT ID,Prj_No,Prj_Name,Exp_No,TYPE,X,Y,HIGH,Offset,Rotation,Code,Feature,Subsid,SurfBldg,FeaMaterial,Spec,Model,Interface,WellDeep,WellShape,WellMaterial,WellSize,WellPipes,Address,Roadcode,Belong,MDate,MapCode,SUnit,SDate,UpdateTime,WaterDeep,MudDeep,LampNum,PoleHigh,Visibility,status,DataSource,PointPosition,Operator,Note,LJM FROM Point" + " WHERE TYPE=? and ID IN (SELECT MIN(ID) FROM Point GROUP BY Exp_No)"
                    Dim conn3 As New OleDbCommand(sjfff, conn1)
                    conn3.Parameters.AddWithValue("@type", ddsource)
                    Dim saveok1 = conn3.ExecuteNonQuery
                    ' One timestamp is written to every row of the target table through conn2,
                    ' including any rows the template already held, so all exported tables carry
                    ' the same UpdateTime.
                    sjfff = "update " + name + " set Updatetime=?"
                    Dim cmdsjk6 As New OleDbCommand(sjfff, conn2)
                    ' OleDb binds "?" markers by position, so the parameter names given to
                    ' AddWithValue are not used to match them.
                    cmdsjk6.Parameters.AddWithValue("@time", CStr(zxten1))
                    Dim resu11 = cmdsjk6.ExecuteNonQuery
                End If
            Next
        End If
        ds2.Clear()
        dam3.Dispose()

        da4 = New OleDbDataAdapter("select distinct type from Line", conn1)
        ds3 = New DataSet
        da4.Fill(ds3)
        Dim ds3num = ds3.Tables(0).Rows.Count
        If ds3num > 0 Then
            For j = 0 To ds3num - 1
                ddsource = ""
                ddsource = ds3.Tables(0).Rows(j)("Type").ToString
                name = ddsource + "Line" '表名=源图层+Line
                If ddsource <> "" Then  '当图层不为空
                    ' YS, WS, HS and AS lines also carry FlowDir into their destination table, and
                    ' other types omit that column; both branches copy only rows whose FlowDir is
                    ' '+'.
                    If ddsource = "YS" Or ddsource = "WS" Or ddsource = "HS" Or ddsource = "AS" Then
                        sjfff = "INSERT INTO " + name + " (ID,Prj_No,Prj_Name,S_Point,S_Deep,E_Point,E_Deep,[Type],[Code],Material,ServiceLife,Mat_Cen,[Interface],[PSize],[Voltage],[Pressure],[CabNum],[TotalHole],[UsedHole],[FlowDir],[Address],[Roadcode],[EmBed],[MDate],[Belong],[SUnit],[SDate],[UpdateTime],[Lno],[LineType],[PDS],[status],[DataSource],LLONG,[SType],[PipeLength],[Plan],[Operator],[Note],LJM)" + " IN '" + filestr + "' " + "SELECT ID,Prj_No,Prj_Name,S_Point,S_Deep,E_Point,E_Deep,Type,Code,Material,ServiceLife,Mat_Cen,Interface,PSize,Voltage,Pressure,CabNum,TotalHole,UsedHole,FlowDir,Address,Roadcode,EmBed,MDate,Belong,SUnit,SDate,UpdateTime,Lno,LineType,PDS,status,DataSource,LLONG,SType,PipeLength,Plan,Operator,Note,LJM FROM Line" + " WHERE FlowDir='+' and TYPE=?"
                        Dim conn3 As New OleDbCommand(sjfff, conn1)
                        conn3.Parameters.AddWithValue("@type", ddsource)
                        Dim saveok1 = conn3.ExecuteNonQuery
                    Else
                        ' A destination table missing from the template makes this insert raise,
                        ' and nothing here catches it.
                        sjfff = "INSERT INTO " + name + " (ID,Prj_No,Prj_Name,S_Point,S_Deep,E_Point,E_Deep,[Type],[Code],Material,ServiceLife,Mat_Cen,[Interface],[PSize],[Voltage],[Pressure],[CabNum],[TotalHole],[UsedHole],[Address],[Roadcode],[EmBed],[MDate],[Belong],[SUnit],[SDate],[UpdateTime],[Lno],[LineType],[PDS],[status],[DataSource],LLONG,[SType],[PipeLength],[Plan],[Operator],[Note],LJM)" + " IN '" + filestr + "' " + "SELECT ID,Prj_No,Prj_Name,S_Point,S_Deep,E_Point,E_Deep,Type,Code,Material,ServiceLife,Mat_Cen,Interface,PSize,Voltage,Pressure,CabNum,TotalHole,UsedHole,Address,Roadcode,EmBed,MDate,Belong,SUnit,SDate,UpdateTime,Lno,LineType,PDS,status,DataSource,LLONG,SType,PipeLength,Plan,Operator,Note,LJM FROM Line" + " WHERE FlowDir='+' and TYPE=?"
                        Dim conn3 As New OleDbCommand(sjfff, conn1)
                        conn3.Parameters.AddWithValue("@type", ddsource)
                        Dim saveok1 = conn3.ExecuteNonQuery
                    End If

                    sjfff = "update " + name + " set Updatetime=?"
                    Dim cmdsjk6 As New OleDbCommand(sjfff, conn2)
                    cmdsjk6.Parameters.AddWithValue("@time", CStr(zxten1))
                    Dim resu11 = cmdsjk6.ExecuteNonQuery
                End If
            Next
        End If
        ds3.Clear()
        da4.Dispose()

        Dim tbnum As Integer
        ' For the 34 type codes from GetPipeTypeCode, a Point table in the output is dropped when
        ' the temporary copy has no Point rows of that type, so the file keeps only tables with
        ' data.
        For tbnum = 1 To 34
            ddsource = GetPipeTypeCode(tbnum)
            name = GetPipeTypeCode(tbnum) + "Point" '表名=源图层+POINT
            Dim da1 As OleDbDataAdapter = New OleDbDataAdapter("select * from Point where type=?", conn1)
            da1.SelectCommand.Parameters.AddWithValue("@type", ddsource)
            Dim ds11 As DataSet = New DataSet
            da1.Fill(ds11)
            Dim num As Long = ds11.Tables(0).Rows.Count
            If num = 0 Then
                ' Dropping a table that the template lacks raises an error, and nothing here
                ' catches it.
                Dim conn3 As New OleDbCommand("drop table " & name, conn2)
                Dim saveok1 = conn3.ExecuteNonQuery
            End If
            ds11.Clear()
            da1.Dispose()
        Next

        ' The Line tables are pruned the same way, each type checked against the Line table of the
        ' temporary copy.
        For tbnum = 1 To 34
            ddsource = GetPipeTypeCode(tbnum)
            name = GetPipeTypeCode(tbnum) + "Line" '表名=源图层+Line
            Dim da1 As OleDbDataAdapter = New OleDbDataAdapter("select * from Line where type=?", conn1)
            da1.SelectCommand.Parameters.AddWithValue("@type", ddsource)
            Dim ds11 As DataSet = New DataSet
            da1.Fill(ds11)
            Dim num As Long = ds11.Tables(0).Rows.Count
            If num = 0 Then
                Dim conn3 As New OleDbCommand("drop table " & name, conn2)
                Dim saveok1 = conn3.ExecuteNonQuery
            End If
            ds11.Clear()
            da1.Dispose()
        Next

        ' Both connections must be closed before the temporary copy is deleted, because an open
        ' Access connection holds a lock on the file.
        conn1.Close()
        conn2.Close()
        IO.File.Delete(tempmdb)
        MsgBox("输出入库文件mdb完成!")
    End Sub

    ''' <summary>
    ''' The output file name is built as in scrkwj1 but with "_new", for example "survey.mdb" giving
    ''' "survey_new.mdb".
    ''' </summary>
    <CommandMethod("OLDTONEW")> _
    Public Sub OLDTONEW()
        ' On Error Resume Next skips any statement that fails, so a failed copy, open or insert
        ' still goes on to the completion message.
        On Error Resume Next
        Dim cmdOb1 As OleDbCommand
        Dim conn1 As New OleDbConnection
        Dim conn As OleDbConnection
        Dim conn2 As New OleDbConnection
        Dim strSQL As String
        Dim strSQL1 As String
        Dim maxTxhm As String
        Dim resu As Integer
        Dim resu1 As Integer
        Dim DT As New DataSet
        Dim projectInfoSql As String
        Dim filestr As String
        Dim i As Integer
        Dim j As Integer

        filestr = datamulu + "\" + Left(SurveyDbName, Len(SurveyDbName) - 4) + "_new" + ".mdb"

        FileCopy(syspath & "\gxsystem\" & "NewData.mdb", filestr)  '复制入库数据库

        ' The survey database is opened in place, and its GXD and GX tables are only read as the
        ' sources of the INSERT ... IN statements.
        conn1.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
        conn1.Open()

        conn2.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filestr
        conn2.Open()

        Dim ddsource As String = "JS"    '井井图层默认值
        Dim name As String = "JSPOINT"   '井井表名默认值

        ' DISTINCT drops GXD rows that are equal in every selected column; the CG_ columns fill
        ' the Point fields by position, in the order listed.
        strSQL = "INSERT INTO Point ([DH],pxdh,[Type],[X],[Y],[High],[Feature],[Subsid],[FeaMaterial],[Belong],[MDate],[MapCode],[SDate],[Note])" + " IN '" + filestr + "' " + "SELECT DISTINCT CG_WTBH,CG_PXDH,CG_GXZL,CG_X,CG_Y,CG_DMGC,CG_DTZ,CG_FSW,CG_GXCL,CG_QSDW,CG_MSRQ,CG_TFBH,CG_DCRQ,CG_BZ FROM GXD"
        cmdOb1 = New OleDbCommand(strSQL, conn1)
        resu1 = cmdOb1.ExecuteNonQuery

        ' Columns of GX are matched to the Line fields by position, so the SELECT list must keep
        ' the same order and count as the column list.
        strSQL = "INSERT INTO Line (Gxbh,qdh,zdh,Type,Material,PSize,EmBed,PipeLength,startx,starty,starth,endx,endy,endh,lxjd,bzjd,diax,diay,S_Deep,E_Deep)" + " IN '" + filestr + "' " + "SELECT 管线号,起点号,终点号,管线种类,材质,断面尺寸,埋设方式,长度,起X,起Y,起Z,终X,终Y,终Z,流向角度,标角度,标X,标Y,埋深,终埋深 FROM GX"
        Dim DelcmdOb As New OleDbCommand(strSQL, conn1)
        resu = DelcmdOb.ExecuteNonQuery

        conn1.Close()
        conn2.Close()
        MsgBox("转换mdb完成!", , "管线GX")
    End Sub
End Class
