' Three AutoCAD commands work on pipeline survey data held in an Access-format database at
' SurveyDbPath. sxcx asks the user to pick a drawing entity, finds the Point or Line record at the
' same coordinates, and places a typed wrapper of that record in pointsx.PropertyGrid1; for points
' it also fills and shows a related grid in PointSettings. mbqzb passes ClickStatus and that same
' property grid to pointsx.GetZB, so it works on whatever sxcx last put there. gxsxdh opens the
' project database and a standard-library database under syspath, rewrites descriptive attribute
' texts in Point and Line as codes, and replaces unit names with codes looked up in the standard
' library. The commands share class-level state such as SurveyDbPath, SelectedEntity, acadapp and
' acaddoc.
Option Explicit On
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports System.Data.OleDb
Imports System.Data.OleDb.OleDbCommand
Imports System.Data.OleDb.OleDbConnection
Imports System.Data.OleDb.OleDbDataAdapter
Imports System.Data.OleDb.OleDbParameter
Imports System.Data.OleDb.OleDbParameterCollection
Imports System.Data.OleDb.OleDbTransaction
Imports System.Data
Imports System.IO
Imports System.Management
Imports System.Math
Partial Public Class PipelineCommands
    Implements IExtensionApplication
#Region "属性点修改"

    ''' <summary>
    ''' 查询所选点或线的属性
    ''' </summary>
    <CommandMethod("sxcx")> _
    Public Sub sxcx()
        ' With On Error Resume Next, any runtime error moves on to the next statement instead of
        ' ending the command. That includes a failed Open, an empty pick or a failed query. The
        ' later check on dr is what keeps the property grid unchanged when no record was read.
        On Error Resume Next
        Dim oleconn As New OleDbConnection
        ' Only the ACE 12.0 provider is tried here, while gxsxdh tries Jet 4.0 first and then
        ' falls back to ACE.
        oleconn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
        Dim ds As New DataSet
        oleconn.Open()
        Dim sel_point As Object = Nothing
        Dim sel_point1 As Object = Nothing
        Dim sel_point2 As Object = Nothing
        Dim ds1 As Object = Nothing
        Dim dr As DataRow = Nothing
        ' isdian selects between point wrappers (GXPoint) and line wrappers (GXLine) further down;
        ' only a line pick sets it to False.
        Dim isdian As Boolean
        Dim dalei As String
        ' The default keeps Getdalei supplied with a value when no record matches, but dr then
        ' stays Nothing, so nothing is displayed.
        Dim [type] As String = "JS"
        isdian = True
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        ' GetEntity stores the picked object in SelectedEntity and the pick location in sel_point.
        ' For block references and shapes, sel_point is then replaced by the insertion point.
        acaddoc.Utility.GetEntity(SelectedEntity, sel_point, "获取对象")
        If SelectedEntity IsNot Nothing Then
            Dim lx As String = SelectedEntity.EntityName
            ' Block references and shapes are looked up in the Point table and lines in the Line
            ' table. Any other entity type leaves dr as Nothing, so the grid is not touched.
            If lx = "AcDbBlockReference" Or lx = "AcDbShape" Then
                sel_point = SelectedEntity.insertionPoint
                isdian = True
                ' The table's X is compared with element 1 (drawing Y) and its Y with element 0
                ' (drawing X), as exact equality on the numbers written into the SQL text. For
                ' example, an insertion point (500.25, 300.5) gives "X= 300.5 and Y= 500.25".
                Dim sql As String = "select * from point where X= " & sel_point(1) & " and Y= " & sel_point(0)
                Dim da As New OleDbDataAdapter(sql, oleconn)
                Dim ds2 As New DataSet
                da.Fill(ds2)
                ' If several records share the coordinates, only the first row returned is used.
                If ds2.Tables(0).Rows.Count > 0 Then
                    dr = ds2.Tables(0).Rows(0)
                    [type] = dr.Item("Type").ToString
                End If
            ElseIf lx = "AcDbLine" Then
                sel_point1 = SelectedEntity.StartPoint
                sel_point2 = SelectedEntity.EndPoint
                isdian = False
                ' Start and end are matched separately, with the same X/Y swap as for points. A
                ' line drawn from the record's end point to its start point therefore does not
                ' match, because StartPoint is compared only with startx/starty.
                Dim sql As String = "select * from Line where startx= " & sel_point1(1) & " and starty= " & sel_point1(0) & " and endx= " & sel_point2(1) & " and endy= " & sel_point2(0)
                Dim da As New OleDbDataAdapter(sql, oleconn)
                Dim ds3 As New DataSet
                da.Fill(ds3)
                If ds3.Tables(0).Rows.Count > 0 Then
                    dr = ds3.Tables(0).Rows(0)
                    [type] = dr.Item("Type").ToString
                End If
            End If
        End If
        ' The connection can be closed before the UI work because the filled DataSet is
        ' disconnected, so dr keeps its values.
        oleconn.Close()
        ' The result is compared with the group codes below. A value matching none of them leaves
        ' the grid as it was, even when a record was found.
        dalei = Getdalei([type])

        If dr IsNot Nothing Then
            If isdian = True Then '属性点 
                ' dh is read from the point record and passed to cxljgx, which fills
                ' PointSettings.DataGridView1 for the picked point.
                Dim dh As String = dr.Item("dh")
                If dalei = "GS" Then
                    ' Each branch wraps the same DataRow, together with the database path, in the
                    ' GXPoint class for its group. It then fills the related grid and expands its
                    ' panel.
                    pointsx.PropertyGrid1.SelectedObject = New GXPoint.GSPoint(dr, SurveyDbPath)
                    PointSettings.cxljgx(dh, PointSettings.DataGridView1, False)
                    PointSettings.SplitContainer1.Panel1Collapsed = False
                ElseIf dalei = "PS" Then
                    pointsx.PropertyGrid1.SelectedObject = New GXPoint.PSPoint(dr, SurveyDbPath)
                    ' PS is the only point group that passes True as the third argument of cxljgx;
                    ' every other group passes False.
                    PointSettings.cxljgx(dh, PointSettings.DataGridView1, True)
                    PointSettings.SplitContainer1.Panel1Collapsed = False
                ElseIf dalei = "DL" Then
                    pointsx.PropertyGrid1.SelectedObject = New GXPoint.DLPoint(dr, SurveyDbPath)
                    PointSettings.cxljgx(dh, PointSettings.DataGridView1, False)
                    PointSettings.SplitContainer1.Panel1Collapsed = False
                ElseIf dalei = "TX" Then
                    pointsx.PropertyGrid1.SelectedObject = New GXPoint.TXPoint(dr, SurveyDbPath)
                    PointSettings.cxljgx(dh, PointSettings.DataGridView1, False)
                    PointSettings.SplitContainer1.Panel1Collapsed = False
                ElseIf dalei = "RQ" Then
                    pointsx.PropertyGrid1.SelectedObject = New GXPoint.RQPoint(dr, SurveyDbPath)
                    PointSettings.cxljgx(dh, PointSettings.DataGridView1, False)
                    PointSettings.SplitContainer1.Panel1Collapsed = False
                ElseIf dalei = "GY" Then
                    pointsx.PropertyGrid1.SelectedObject = New GXPoint.GYPoint(dr, SurveyDbPath)
                    PointSettings.cxljgx(dh, PointSettings.DataGridView1, False)
                    PointSettings.SplitContainer1.Panel1Collapsed = False
                ElseIf dalei = "QT" Then
                    pointsx.PropertyGrid1.SelectedObject = New GXPoint.QTPoint(dr, SurveyDbPath)
                    PointSettings.cxljgx(dh, PointSettings.DataGridView1, False)
                    PointSettings.SplitContainer1.Panel1Collapsed = False
                End If
            Else '属性线
                ' Line records have no related-grid data, so the panel that points use is
                ' collapsed before the line wrapper is shown.
                PointSettings.SplitContainer1.Panel1Collapsed = True
                If dalei = "GS" Then
                    pointsx.PropertyGrid1.SelectedObject = New GXLine.GSLine(dr, SurveyDbPath)
                ElseIf dalei = "PS" Then
                    pointsx.PropertyGrid1.SelectedObject = New GXLine.PSLine(dr, SurveyDbPath)
                ElseIf dalei = "DL" Then
                    pointsx.PropertyGrid1.SelectedObject = New GXLine.DLLine(dr, SurveyDbPath)
                ElseIf dalei = "TX" Then
                    pointsx.PropertyGrid1.SelectedObject = New GXLine.TXLine(dr, SurveyDbPath)
                ElseIf dalei = "RQ" Then
                    pointsx.PropertyGrid1.SelectedObject = New GXLine.RQLine(dr, SurveyDbPath)
                ElseIf dalei = "GY" Then
                    pointsx.PropertyGrid1.SelectedObject = New GXLine.GYLine(dr, SurveyDbPath)
                ElseIf dalei = "QT" Then
                    pointsx.PropertyGrid1.SelectedObject = New GXLine.QTLine(dr, SurveyDbPath)
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' 获取坐标
    ''' </summary>
    <CommandMethod("mbqzb")> _
    Public Sub MBQZB()
        ' The grid passed in holds the object sxcx placed there last, so the coordinates are taken
        ' for that point or line record.
        pointsx.GetZB(ClickStatus, pointsx.PropertyGrid1)
    End Sub
    ''' <summary>
    ''' 将属性文字更新为代码
    ''' </summary>
    <CommandMethod("gxsxdh")> _
    Public Sub gxsxdh()
        ' Without an existing project database file, the command only shows a message and changes
        ' nothing.
        If File.Exists(SurveyDbPath) Then
            '项目数据库
            Dim sjk1 As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
            Dim conStr As New OleDb.OleDbConnection
            conStr.ConnectionString = sjk1
            Try
                ' Jet 4.0 is tried first. It reads .mdb files but not .accdb, so an .accdb
                ' project, or a machine without Jet, reaches the ACE 12.0 fallback in the Catch.
                conStr.Open()
            Catch
                sjk1 = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
                conStr.ConnectionString = sjk1
                Try
                    conStr.Open()
                Catch
                    ' When neither provider can open the file, the command ends here before
                    ' anything is written.
                    MsgBox("打开项目失败")
                    Exit Sub
                End Try
            End Try
            '系统标准库
            Dim sjk2 As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & syspath & "\gxsystem\GXSJBZK_SZ.mdb"
            ' The standard library is always the fixed GXSJBZK_SZ.mdb under syspath\gxsystem. It
            ' is opened with the same Jet-then-ACE fallback and is only read, for the unit code
            ' lookups.
            Dim conStr2 As New OleDb.OleDbConnection
            conStr2.ConnectionString = sjk2
            Try
                conStr2.Open()
            Catch
                sjk2 = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & syspath & "\gxsystem\GXSJBZK_SZ.mdb"
                conStr2.ConnectionString = sjk2
                Try
                    conStr2.Open()
                Catch
                    MsgBox("打开项目失败")
                    Exit Sub
                End Try
            End Try
            ' Each statement takes effect on its own and no transaction is used. An exception here
            ' skips every later statement, earlier ones stay applied, and the error is shown instead
            ' of the completion message. The text-to-code updates match only descriptive texts, so a
            ' second run leaves already converted codes unchanged.
            Dim updateFailed As Boolean = False
            Try
                Dim sql As String
                Dim cmd As OleDbCommand
                ' DataSource texts become the codes 1 to 4. The same four updates are repeated for
                ' the Point table further down.
                sql = "update Line set DataSource ='1' where DataSource ='探测'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set DataSource ='2' where DataSource ='施工图'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set DataSource ='3' where DataSource ='竣工图'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set DataSource ='4' where DataSource ='推测'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                ' The ZType-specific Interface updates must run before the general ones. For
                ' example, an RQ line holding the welded-joint text becomes '1' here, so the later
                ' general update that maps the same text to '3' no longer matches it. Likewise, a
                ' PS line's 其它 becomes '6' here rather than the general '8'.
                sql = "update Line set Interface ='6' where Interface ='其它' and ZType = 'PS'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set Interface ='1' where Interface ='焊接' and ZType = 'RQ'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set Interface ='2' where Interface ='热熔' and ZType = 'RQ'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set Interface ='3' where Interface ='法兰连接' and ZType = 'RQ'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set Interface ='4' where Interface ='其它' and ZType = 'RQ'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                ' These general Interface mappings apply to every ZType not already converted
                ' above. Because each one matches only a text value, none of them touches a code
                ' written earlier.
                sql = "update Line set Interface ='1' where Interface ='柔性接口'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set Interface ='2' where Interface ='刚性接口'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set Interface ='3' where Interface ='焊接'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set Interface ='4' where Interface ='热熔'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set Interface ='5' where Interface ='粘接'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set Interface ='6' where Interface ='螺纹连接'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set Interface ='7' where Interface ='卡套连接'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set Interface ='8' where Interface ='其它'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                ' LineType is recomputed from ZType and CabNum on every run, and the three steps
                ' must stay in this order. First every line gets '0', then TX and DL lines get
                ' '1', then TX and DL lines with CabNum > 0 go back to '0'. A DL line with CabNum
                ' 0 ends as '1'; with CabNum 3 it ends as '0'.
                sql = "update Line set LineType ='0'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set LineType ='1' where ZType ='TX' or ZType ='DL'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set LineType ='0' where (ZType ='TX' or ZType ='DL') and CabNum>0"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set LLONG ='1' where LLONG ='长输'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set LLONG ='0' where LLONG ='非长输'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                ' The Plan and SType updates each have their own Try with an empty Catch. An error
                ' in one of them is ignored, and the remaining updates still run without setting
                ' updateFailed.
                Try
                    sql = "update Line set Plan ='1' where Plan ='按规划'"
                    cmd = New OleDbCommand(sql, conStr)
                    cmd.ExecuteNonQuery()
                Catch

                End Try
                Try
                    sql = "update Line set Plan ='0' where Plan ='非规划'"
                    cmd = New OleDbCommand(sql, conStr)
                    cmd.ExecuteNonQuery()
                Catch

                End Try
                sql = "update Line set status ='0' where status ='新建'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set status ='1' where status ='改建'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set status ='2' where status ='扩建'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Line set status ='3' where status ='报废'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                Try
                    sql = "update Line set SType ='1' where SType ='预埋'"
                    cmd = New OleDbCommand(sql, conStr)
                    cmd.ExecuteNonQuery()
                Catch

                End Try
                Try
                    sql = "update Line set SType ='0' where SType ='非预埋'"
                    cmd = New OleDbCommand(sql, conStr)
                    cmd.ExecuteNonQuery()
                Catch

                End Try

                ' The Point table gets the same DataSource and status mappings as Line, plus
                ' PointPosition, which is converted only here.
                sql = "update Point set DataSource ='1' where DataSource ='探测'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set DataSource ='2' where DataSource ='施工图'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set DataSource ='3' where DataSource ='竣工图'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set DataSource ='4' where DataSource ='推测'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set status ='0' where status ='新建'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set status ='1' where status ='改建'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set status ='2' where status ='扩建'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set status ='3' where status ='报废'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set PointPosition ='1' where PointPosition ='人行道'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set PointPosition ='2' where PointPosition ='车行道'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set PointPosition ='3' where PointPosition ='辅道'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set PointPosition ='4' where PointPosition ='绿化'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set PointPosition ='5' where PointPosition ='其它'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                ' As for Line, the PS and RQ specific Interface updates come first, so the general
                ' mappings below cannot overwrite them.
                sql = "update Point set Interface ='6' where Interface ='其它' and ZType = 'PS'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set Interface ='1' where Interface ='焊接' and ZType = 'RQ'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set Interface ='2' where Interface ='热熔' and ZType = 'RQ'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set Interface ='3' where Interface ='法兰连接' and ZType = 'RQ'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set Interface ='4' where Interface ='其它' and ZType = 'RQ'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set Interface ='1' where Interface ='柔性接口'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set Interface ='2' where Interface ='刚性接口'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set Interface ='3' where Interface ='焊接'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set Interface ='4' where Interface ='热熔'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set Interface ='5' where Interface ='粘接'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set Interface ='6' where Interface ='螺纹连接'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set Interface ='7' where Interface ='卡套连接'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                sql = "update Point set Interface ='8' where Interface ='其它'"
                cmd = New OleDbCommand(sql, conStr)
                cmd.ExecuteNonQuery()
                '————————————————————將單位名稱改為編碼————————————————————
                '所屬單位
                sql = "select distinct Belong from Line"
                ' Distinct Belong values are read only from Line, but each conversion below
                ' updates both Point and Line. A value found only in Point is therefore never
                ' looked up.
                Dim da7 As New OleDbDataAdapter(sql, conStr)
                Dim dt7 As New System.Data.DataTable
                da7.Fill(dt7)
                '------將單位名稱改為編碼------

                For k = 0 To dt7.Rows.Count - 1
                    ' A null Belong reads as an empty string here and goes through the lookup like
                    ' any other name.
                    Dim belongbm As String = dt7.Rows(k).Item("Belong").ToString
                    Dim bm2 As String = "无"
                    ' "无" is left as it is, and it is also the result when a name is found neither
                    ' as a code nor as a name.
                    If belongbm <> "无" Then
                        sql = "select * from jsunit where bm = ?"
                        Dim da10 As New OleDbDataAdapter(sql, conStr2)
                        ' OleDb binds ? placeholders by position, not by name, so the order of
                        ' AddWithValue calls must follow the order of the ? marks.
                        da10.SelectCommand.Parameters.AddWithValue("@bm", belongbm)
                        Dim dt10 As New System.Data.DataTable
                        da10.Fill(dt10)
                        ' A value already present as a jsunit code is left unchanged, which keeps
                        ' reruns from touching converted values. Only otherwise is it treated as a
                        ' name: for example, a name whose jsunit row has bm "12" is replaced by
                        ' "12" everywhere, and a name not in jsunit becomes "无".
                        If dt10.Rows.Count = 0 Then
                            sql = "select * from jsunit where mingcheng = ?"
                            da10 = New OleDbDataAdapter(sql, conStr2)
                            da10.SelectCommand.Parameters.AddWithValue("@mingcheng", belongbm)
                            dt10 = New System.Data.DataTable
                            da10.Fill(dt10)
                            If dt10.Rows.Count > 0 Then
                                bm2 = dt10.Rows(0).Item("bm").ToString
                            End If
                            sql = "update Point set Belong = ? where Belong = ?"
                            cmd = New OleDbCommand(sql, conStr)
                            ' The new value is added first and the old value second, matching the
                            ' SET ? and WHERE ? order of the statement.
                            cmd.Parameters.AddWithValue("@newBelong", bm2)
                            cmd.Parameters.AddWithValue("@oldBelong", belongbm)
                            cmd.ExecuteNonQuery()
                            sql = "update Line set Belong = ? where Belong = ?"
                            cmd = New OleDbCommand(sql, conStr)
                            cmd.Parameters.AddWithValue("@newBelong", bm2)
                            cmd.Parameters.AddWithValue("@oldBelong", belongbm)
                            cmd.ExecuteNonQuery()
                        End If
                    End If
                Next
                '所在管养单位
                sql = "select distinct Operator from Line"
                ' Operator values follow the same code-then-name lookup in jsunit as Belong, again
                ' read from Line and written to both tables.
                Dim da8 As New OleDbDataAdapter(sql, conStr)
                Dim dt8 As New System.Data.DataTable
                da8.Fill(dt8)
                '------將單位名稱改為編碼------

                For k = 0 To dt8.Rows.Count - 1
                    Dim operatorbm As String = dt8.Rows(k).Item("Operator").ToString
                    Dim bm2 As String = "无"
                    If operatorbm <> "无" Then
                        sql = "select * from jsunit where bm = ?"
                        Dim da11 As New OleDbDataAdapter(sql, conStr2)
                        da11.SelectCommand.Parameters.AddWithValue("@bm", operatorbm)
                        Dim dt11 As New System.Data.DataTable
                        da11.Fill(dt11)
                        If dt11.Rows.Count = 0 Then
                            sql = "select * from jsunit where mingcheng = ?"
                            da11 = New OleDbDataAdapter(sql, conStr2)
                            da11.SelectCommand.Parameters.AddWithValue("@mingcheng", operatorbm)
                            dt11 = New System.Data.DataTable
                            da11.Fill(dt11)
                            If dt11.Rows.Count > 0 Then
                                bm2 = dt11.Rows(0).Item("bm").ToString
                            End If
                            sql = "update Point set Operator = ? where Operator = ?"
                            cmd = New OleDbCommand(sql, conStr)
                            cmd.Parameters.AddWithValue("@newOperator", bm2)
                            cmd.Parameters.AddWithValue("@oldOperator", operatorbm)
                            cmd.ExecuteNonQuery()
                            sql = "update Line set Operator = ? where Operator = ?"
                            cmd = New OleDbCommand(sql, conStr)
                            cmd.Parameters.AddWithValue("@newOperator", bm2)
                            cmd.Parameters.AddWithValue("@oldOperator", operatorbm)
                            cmd.ExecuteNonQuery()
                        End If
                    End If
                Next
                '施工單位
                sql = "select distinct SUnit from Line"
                ' SUnit values follow the same pattern, but they are looked up in the tcunit table
                ' instead of jsunit.
                Dim da9 As New OleDbDataAdapter(sql, conStr)
                Dim dt9 As New System.Data.DataTable
                da9.Fill(dt9)
                '------將單位名稱改為編碼------

                For k = 0 To dt9.Rows.Count - 1
                    Dim suntbm As String = dt9.Rows(k).Item("SUnit").ToString
                    Dim bm2 As String = "无"
                    If suntbm <> "无" Then
                        sql = "select * from tcunit where bm = ?"
                        Dim da12 As New OleDbDataAdapter(sql, conStr2)
                        da12.SelectCommand.Parameters.AddWithValue("@bm", suntbm)
                        Dim dt12 As New System.Data.DataTable
                        da12.Fill(dt12)
                        ' Only a value that is not already a tcunit code is looked up by name and
                        ' rewritten. An unknown name becomes "无" in both Point and Line.
                        If dt12.Rows.Count = 0 Then
                            sql = "select * from tcunit where mingcheng = ?"
                            da12 = New OleDbDataAdapter(sql, conStr2)
                            da12.SelectCommand.Parameters.AddWithValue("@mingcheng", suntbm)
                            dt12 = New System.Data.DataTable
                            da12.Fill(dt12)
                            If dt12.Rows.Count > 0 Then
                                bm2 = dt12.Rows(0).Item("bm").ToString
                            End If
                            sql = "update Point set SUnit = ? where SUnit = ?"
                            cmd = New OleDbCommand(sql, conStr)
                            cmd.Parameters.AddWithValue("@newSUnit", bm2)
                            cmd.Parameters.AddWithValue("@oldSUnit", suntbm)
                            cmd.ExecuteNonQuery()
                            sql = "update Line set SUnit = ? where SUnit = ?"
                            cmd = New OleDbCommand(sql, conStr)
                            cmd.Parameters.AddWithValue("@newSUnit", bm2)
                            cmd.Parameters.AddWithValue("@oldSUnit", suntbm)
                            cmd.ExecuteNonQuery()
                        End If
                    End If
                Next
            Catch ex As System.Exception
                ' Setting the flag suppresses the completion message, so the user sees only the
                ' error text.
                updateFailed = True
                MsgBox(ex.Message)
            End Try
            Try
                ' Each close has its own Try, so a failure closing one connection still lets the
                ' other close. Both are reached whether or not the updates succeeded.
                conStr.Close()
            Catch

            End Try
            Try
                conStr2.Close()
            Catch

            End Try
            If Not updateFailed Then MsgBox("更新完毕")
        Else
            MsgBox("请先打开或新建一个项目")
        End If
        ' DoEvents lets pending Windows Forms messages, such as repaints after the message boxes,
        ' run before control returns to AutoCAD.
        System.Windows.Forms.Application.DoEvents()
    End Sub
#End Region

End Class
