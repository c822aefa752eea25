' Checks the coded fields of the survey database's pipe-line and pipe-point records against lookup
' tables of allowed codes in the standard database, and records the mismatches. The sjgfxjc
' command opens three Access connections: survey data, standard codes and error store. It then
' clears this check's earlier findings from err, loads the line and point tables in full and tests
' each row field by field. Each finding takes the next number from one counter shared by both
' loops, goes to the text log through WriteCheckLog, and is inserted into err. Afterwards the log
' banner is closed and the progress meter stopped, and when ComprehensiveCheckFlag is "N" the
' xsjcck command is queued.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Partial Public Class PipelineCommands
    Implements IExtensionApplication
    ''' <summary>
    ''' Registers the method as the AutoCAD command sjgfxjc; it returns nothing and reports through
    ''' err, the log file, message boxes and the command line.
    ''' </summary>
    <CommandMethod("sjgfxjc")> _
    Public Sub sjgfxjc()
        ' An empty SurveyDbPath means no survey database has been chosen, so the command stops
        ' before opening any connection.
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!", , "管线")
            Exit Sub
        End If
        Dim myCmm As OleDbCommand
        Dim mycn As New OleDbConnection
        ' Each of the three connections is tried with the ACE 12.0 provider first and with Jet 4.0
        ' if that fails; if both fail, the command exits without a message.
        mycn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + SurveyDbPath
        Try
            mycn.Open()
        Catch
            mycn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + SurveyDbPath
            Try
                mycn.Open()
            Catch
                Exit Sub
            End Try
        End Try
        Dim mycn2 As New OleDbConnection
        ' The standard-code tables gxmsfs, gxcl, gxdjgxz, gxdjgcl, gxddtz and gxdfsw are all read
        ' through this second connection, with one parameterised query per checked field per row.
        mycn2.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + syspath + "\gxsystem\GXSJBZK_SZ.MDB"
        Try
            mycn2.Open()
        Catch
            mycn2.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + syspath + "\gxsystem\GXSJBZK_SZ.MDB"
            Try
                mycn2.Open()
            Catch
                Exit Sub
            End Try
        End Try
        Dim mycn4 As New OleDbConnection
        Dim ds4 As New DataSet
        ' error.mdb holds the err table; this connection serves the cleanup delete below and every
        ' finding insert.
        mycn4.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + syspath + "\gxsystem\error.mdb"
        Try
            mycn4.Open()
        Catch
            mycn4.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + syspath + "\gxsystem\error.mdb"
            Try
                mycn4.Open()
            Catch
                Exit Sub
            End Try
        End Try
        Dim myCmd As OleDbCommand
        Dim myda As OleDbDataAdapter
        Dim ds As DataSet
        Dim mycount As Long
        Dim strSql As String
        Try
            ' This check's findings of both types, 数据规范性 and the voltage's 电压规范性, are
            ' cleared before the run.
            strSql = "delete * from err where errtype in ('数据规范性','电压规范性')"
            myCmd = New OleDbCommand(strSql, mycn4)
            myCmd.ExecuteNonQuery()
        Catch ex As System.Exception

        End Try
        ' Ordering by Ztype, then Pxdh, then ID groups the findings, and so their sequence
        ' numbers, by pipeline type. These Fill calls sit outside the outer Try, so a failing
        ' query here raises out of the command instead of reaching the message box.
        Dim strSourceSelect As String = "select * from line order by Ztype,Pxdh,ID"
        Dim myDataAdapter As New OleDbDataAdapter(strSourceSelect, mycn)
        Dim myds As New DataSet
        Dim myidx As Integer
        myDataAdapter.Fill(myds)
        Dim rowcount As Long
        rowcount = myds.Tables(0).Rows.Count

        Dim ss As String
        ss = "select * from point order by Ztype,Pxdh,ID"
        Dim myda2 As New OleDbDataAdapter(ss, mycn)
        Dim myds2 As New DataSet
        Dim myidx2 As Integer
        myda2.Fill(myds2)
        Dim rowcount2 As Long
        rowcount2 = myds2.Tables(0).Rows.Count
        Dim m As ProgressMeter
        m = New ProgressMeter
        Try
            m.Start("管线检查")
            ' The limit is the sum of line and point rows because each loop iteration below
            ' advances the meter by exactly one step; for example, 120 lines and 80 points give a
            ' limit of 200.
            m.SetLimit(rowcount + rowcount2)
        Catch es As Autodesk.AutoCAD.Runtime.Exception
        End Try
        ' Lets the window repaint so the meter appears before the long loops begin.
        System.Windows.Forms.Application.DoEvents()
        Dim dh As String = ""
        Dim dh22 As String = ""
        Dim dh2 As String
        ' mycount2 numbers findings across all seven checks and both loops and is never reset
        ' between rows, so IID values in err run 001, 002 and onward over the whole run.
        Dim mycount2 As Integer = 0
        Dim zType As String = ""
        Dim WellShape As String = ""
        Dim Emmbed As String = ""
        Dim Material As String = ""
        Dim Visibility As String = ""
        Dim Voltage As String = ""
        Dim WellMaterial As String = ""
        Dim Feature As String = ""
        Dim Subsid As String = ""
        Try
            Try
                ' File number 1 is opened in append mode, so each run adds a block between two
                ' timestamp banners. If the open fails, the findings are still stored in err;
                ' WriteCheckLog just skips their log lines.
                FileOpen(1, datamulu + "\管线规范性检查.txt", Microsoft.VisualBasic.OpenMode.Append)
                PrintLine(1, "")
                PrintLine(1, "**********" + Date.Now.ToString + "*********")
            Catch ex As System.Exception

            End Try
            ' Line pass: each row is identified by its start point qdh and end point zdh, which go
            ' into QDH and ZDH of every finding from that row. An empty table makes rowcount 0 and
            ' skips the loop.
            For i As Integer = 0 To rowcount - 1
                dh = myds.Tables(0).Rows(i).Item("qdh").ToString
                dh22 = myds.Tables(0).Rows(i).Item("zdh").ToString
                zType = ""
                Material = ""
                Voltage = ""
                Emmbed = ""
                ' ToString turns a DBNull field into an empty string, which the checks below treat
                ' as not filled in and skip; the DL voltage check is the exception.
                zType = myds.Tables(0).Rows(i).Item("ZType").ToString
                Emmbed = myds.Tables(0).Rows(i).Item("EmBed").ToString
                Material = myds.Tables(0).Rows(i).Item("Material").ToString
                Voltage = myds.Tables(0).Rows(i).Item("Voltage").ToString
                '管线
                Try
                    ' Burial-method check: the value must exist in gxmsfs.msfs, and zero matching
                    ' rows marks it as nonstandard. Each check has its own Try with an empty
                    ' Catch, so a failed query or insert loses only that one finding and the row's
                    ' other checks still run.
                    If Emmbed <> "" Then
                        Dim mydatasource As New OleDbDataAdapter("select * from gxmsfs where msfs=?", mycn2)
                        ' OleDb binds ? placeholders by position, not by the @ names, so
                        ' parameters must be added in the same order as the placeholders.
                        mydatasource.SelectCommand.Parameters.AddWithValue("@msfs", Emmbed)
                        Dim myds2h As New DataSet
                        mydatasource.Fill(myds2h)
                        If myds2h.Tables(0).Rows.Count = 0 Then
                            mycount2 = mycount2 + 1
                            WriteCheckLog(mycount2 & " 点号 " & dh & " -> " & dh22 & " 管线埋设方式不规范： " & Emmbed)
                            Dim IType As String = "数据规范性"
                            Dim STRERR As String = "管线埋设方式不规范：" + Emmbed
                            strSql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                            myCmd = New OleDbCommand(strSql, mycn4)
                            myCmd.Parameters.AddWithValue("@Errtype", IType)
                            ' Format pads the counter to at least three digits: 7 becomes "007",
                            ' while 1234 stays "1234".
                            myCmd.Parameters.AddWithValue("@IID", Format(mycount2, "000"))
                            myCmd.Parameters.AddWithValue("@QDH", dh)
                            myCmd.Parameters.AddWithValue("@ZDH", dh22)
                            myCmd.Parameters.AddWithValue("@STRERR", STRERR)
                            myCmd.ExecuteNonQuery()
                        End If
                        myds2h.Clear()
                        mydatasource.Dispose()
                    End If
                Catch ex As System.Exception

                End Try
                Try
                    ' Material is valid only relative to the pipeline type, so both fields must be
                    ' present and the pair is looked up together in gxcl (gxzl = type, gxcl =
                    ' material). A line with a material but no type is not checked.
                    If Material <> "" And zType <> "" Then
                        Dim mydatasource As New OleDbDataAdapter("select * from gxcl where gxzl=? and gxcl=?", mycn2)
                        mydatasource.SelectCommand.Parameters.AddWithValue("@gxzl", zType)
                        mydatasource.SelectCommand.Parameters.AddWithValue("@gxcl", Material)
                        Dim myds2h As New DataSet
                        mydatasource.Fill(myds2h)
                        If myds2h.Tables(0).Rows.Count = 0 Then
                            mycount2 = mycount2 + 1
                            WriteCheckLog(mycount2 & " 点号 " & dh & " -> " & dh22 & " 管线材质不规范： " & Material)
                            Dim IType As String = "数据规范性"
                            Dim STRERR As String = " 管线材质不规范：" + Material
                            strSql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                            myCmd = New OleDbCommand(strSql, mycn4)
                            myCmd.Parameters.AddWithValue("@Errtype", IType)
                            myCmd.Parameters.AddWithValue("@IID", Format(mycount2, "000"))
                            myCmd.Parameters.AddWithValue("@QDH", dh)
                            myCmd.Parameters.AddWithValue("@ZDH", dh22)
                            myCmd.Parameters.AddWithValue("@STRERR", STRERR)
                            myCmd.ExecuteNonQuery()
                        End If
                        myds2h.Clear()
                        mydatasource.Dispose()
                    End If
                Catch ex As System.Exception

                End Try
                Try
                    ' Voltage is checked only for type DL, against a fixed list rather than a
                    ' lookup table, and is filed under its own error type. Any other string is
                    ' flagged, including an empty voltage: "35kV" or "10 kV" are recorded, while
                    ' "10kV" passes.
                    If zType = "DL" Then
                        If Voltage <> "0.22kV" And Voltage <> "0.38kV" And Voltage <> "10kV" And Voltage <> "110kV" And Voltage <> "220kV" And Voltage <> "500kV" And Voltage <> "0kV" Then
                            mycount2 = mycount2 + 1
                            WriteCheckLog(mycount2 & " 点号 " & dh & " -> " & dh22 & " 管线电压不规范：" & Voltage)
                            Dim IType As String = "电压规范性"
                            Dim STRERR As String = " 管线电压不规范：" + Voltage
                            strSql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                            myCmd = New OleDbCommand(strSql, mycn4)
                            myCmd.Parameters.AddWithValue("@Errtype", IType)
                            myCmd.Parameters.AddWithValue("@IID", Format(mycount2, "000"))
                            myCmd.Parameters.AddWithValue("@QDH", dh)
                            myCmd.Parameters.AddWithValue("@ZDH", dh22)
                            myCmd.Parameters.AddWithValue("@STRERR", STRERR)
                            myCmd.ExecuteNonQuery()
                        End If
                    End If
                Catch ex As System.Exception

                End Try
                ' One meter step per line row, matching the limit set above.
                m.MeterProgress()
            Next
            ' Point pass: a point has a single number dh, so dh22 is cleared and ZDH is stored
            ' empty for every point finding.
            For j As Integer = 0 To rowcount2 - 1 '点
                dh = myds2.Tables(0).Rows(j).Item("dh").ToString
                dh22 = ""
                zType = ""
                WellShape = ""
                WellMaterial = ""
                zType = myds2.Tables(0).Rows(j).Item("ZType").ToString
                WellShape = myds2.Tables(0).Rows(j).Item("WellShape").ToString
                WellMaterial = myds2.Tables(0).Rows(j).Item("WellMaterial").ToString
                Feature = ""
                Subsid = ""
                Feature = myds2.Tables(0).Rows(j).Item("Feature").ToString
                Subsid = myds2.Tables(0).Rows(j).Item("Subsid").ToString
                Visibility = ""
                Visibility = myds2.Tables(0).Rows(j).Item("Visibility").ToString
                Try
                    ' Well-cover shape (here, in gxdjgxz.JGXZ) and well-cover material (next
                    ' block, in gxdjgcl.JGCL) are checked whatever the pipeline type.
                    If WellShape <> "" Then
                        Dim mydatasource As New OleDbDataAdapter("select * from gxdjgxz where JGXZ=?", mycn2)
                        mydatasource.SelectCommand.Parameters.AddWithValue("@JGXZ", WellShape)
                        Dim myds2h As New DataSet
                        mydatasource.Fill(myds2h)
                        If myds2h.Tables(0).Rows.Count = 0 Then
                            mycount2 = mycount2 + 1
                            WriteCheckLog(mycount2 & " 点号 " & dh & " 井盖形状不规范： " & WellShape)
                            Dim IType As String = "数据规范性"
                            Dim STRERR As String = "井盖形状不规范：" + WellShape
                            strSql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                            myCmd = New OleDbCommand(strSql, mycn4)
                            myCmd.Parameters.AddWithValue("@Errtype", IType)
                            myCmd.Parameters.AddWithValue("@IID", Format(mycount2, "000"))
                            myCmd.Parameters.AddWithValue("@QDH", dh)
                            myCmd.Parameters.AddWithValue("@ZDH", dh22)
                            myCmd.Parameters.AddWithValue("@STRERR", STRERR)
                            myCmd.ExecuteNonQuery()
                        End If
                        myds2h.Clear()
                        mydatasource.Dispose()
                    End If
                Catch ex As System.Exception

                End Try
                Try
                    If WellMaterial <> "" Then
                        Dim mydatasource As New OleDbDataAdapter("select * from gxdjgcl where JGCL=?", mycn2)
                        mydatasource.SelectCommand.Parameters.AddWithValue("@JGCL", WellMaterial)
                        Dim myds2h As New DataSet
                        mydatasource.Fill(myds2h)
                        If myds2h.Tables(0).Rows.Count = 0 Then
                            mycount2 = mycount2 + 1
                            WriteCheckLog(mycount2 & " 点号 " & dh & " 井盖材质不规范： " & WellMaterial)
                            Dim IType As String = "数据规范性"
                            Dim STRERR As String = "井盖材质不规范：" + WellMaterial
                            strSql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                            myCmd = New OleDbCommand(strSql, mycn4)
                            myCmd.Parameters.AddWithValue("@Errtype", IType)
                            myCmd.Parameters.AddWithValue("@IID", Format(mycount2, "000"))
                            myCmd.Parameters.AddWithValue("@QDH", dh)
                            myCmd.Parameters.AddWithValue("@ZDH", dh22)
                            myCmd.Parameters.AddWithValue("@STRERR", STRERR)
                            myCmd.ExecuteNonQuery()
                        End If
                        myds2h.Clear()
                        mydatasource.Dispose()
                    End If
                Catch ex As System.Exception

                End Try
                Try
                    ' Point feature (here, in gxddtz) and attachment (next block, in gxdfsw)
                    ' depend on the type, so both need zType and look up the pair of type and
                    ' value.
                    If Feature <> "" And zType <> "" Then
                        Dim mydatasource As New OleDbDataAdapter("select * from gxddtz where gxzl=? and DTZ=?", mycn2)
                        mydatasource.SelectCommand.Parameters.AddWithValue("@gxzl", zType)
                        mydatasource.SelectCommand.Parameters.AddWithValue("@DTZ", Feature)
                        Dim myds2h As New DataSet
                        mydatasource.Fill(myds2h)
                        If myds2h.Tables(0).Rows.Count = 0 Then
                            mycount2 = mycount2 + 1
                            WriteCheckLog(mycount2 & " 点号 " & dh & " 点特征不规范： " & Feature)
                            Dim IType As String = "数据规范性"
                            Dim STRERR As String = "点特征不规范：" + Feature
                            strSql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                            myCmd = New OleDbCommand(strSql, mycn4)
                            myCmd.Parameters.AddWithValue("@Errtype", IType)
                            myCmd.Parameters.AddWithValue("@IID", Format(mycount2, "000"))
                            myCmd.Parameters.AddWithValue("@QDH", dh)
                            myCmd.Parameters.AddWithValue("@ZDH", dh22)
                            myCmd.Parameters.AddWithValue("@STRERR", STRERR)
                            myCmd.ExecuteNonQuery()
                        End If
                        myds2h.Clear()
                        mydatasource.Dispose()
                    End If
                Catch ex As System.Exception

                End Try
                Try
                    If Subsid <> "" And zType <> "" Then
                        Dim mydatasource As New OleDbDataAdapter("select * from gxdfsw where gxzl=? and FSW=?", mycn2)
                        mydatasource.SelectCommand.Parameters.AddWithValue("@gxzl", zType)
                        mydatasource.SelectCommand.Parameters.AddWithValue("@FSW", Subsid)
                        Dim myds2h As New DataSet
                        mydatasource.Fill(myds2h)
                        If myds2h.Tables(0).Rows.Count = 0 Then
                            mycount2 = mycount2 + 1
                            WriteCheckLog(mycount2 & " 点号 " & dh & " 附属物不规范： " & Subsid)
                            Dim IType As String = "数据规范性"
                            Dim STRERR As String = "附属物不规范：" + Subsid
                            strSql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                            myCmd = New OleDbCommand(strSql, mycn4)
                            myCmd.Parameters.AddWithValue("@Errtype", IType)
                            myCmd.Parameters.AddWithValue("@IID", Format(mycount2, "000"))
                            myCmd.Parameters.AddWithValue("@QDH", dh)
                            myCmd.Parameters.AddWithValue("@ZDH", dh22)
                            myCmd.Parameters.AddWithValue("@STRERR", STRERR)
                            myCmd.ExecuteNonQuery()
                        End If
                        myds2h.Clear()
                        mydatasource.Dispose()
                    End If
                Catch ex As System.Exception

                End Try
                ' One meter step per point row, which completes the limit of line plus point rows.
                m.MeterProgress()
            Next
            ' Clearing is guarded separately so that a failure here does not stop the connections
            ' from being closed below.
            Try
                myds.Clear()
                myDataAdapter.Dispose()
                myds2.Clear()
                myda2.Dispose()
            Catch ex As System.Exception

            End Try
            Try
                mycn.Close()
                mycn2.Close()
                mycn4.Close()
            Catch ex As System.Exception

            End Try
        Catch ex As System.Exception
            ' Shows any error that escapes the per-check guards inside the loops; the Finally
            ' block still runs afterwards.
            MsgBox(ex.Message)
        Finally
            Try
                ' The closing banner and file close run even after an error; if file 1 never
                ' opened, these calls throw and the error is ignored.
                PrintLine(1, "**********" + Date.Now.ToString + "*********")
                FileClose(1)
            Catch ex As System.Exception

            End Try
            Try
                m.Stop()
            Catch ex As System.Exception

            End Try
            Try
                Dim ed As Editor
                ' Reports completion on the active document's command line; a failure here is
                ' ignored so the step below still runs.
                ed = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
                ed.WriteMessage("管线检查完成!" & System.Environment.NewLine)
            Catch ex As System.Exception

            End Try
            Try
                ' When not running inside a comprehensive check (flag "N"), DuplicateCheckText is
                ' set to this check's name and xsjcck is queued on the active document. The
                ' trailing space in the string acts as Enter, and the queued command runs after
                ' this one returns.
                If ComprehensiveCheckFlag = "N" Then
                    DuplicateCheckText = "管线规范性检查"
                    Dim m_App As Document
                    m_App = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                    m_App.SendStringToExecute("_xsjcck ", True, False, True)
                End If
            Catch ex As System.Exception

            End Try
        End Try
        ' Processes pending UI messages so the command-line message and the meter's removal are
        ' drawn before control returns to AutoCAD.
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
