' Checks that each pipe segment in the survey database's line table matches its reverse record,
' the row whose start and end point numbers are swapped. It compares seven attributes between the
' two records. Each mismatch gets a running sequence number, is passed to WriteCheckLog and is
' inserted into the err table of a separate error database; earlier rows of this check type are
' deleted first. Both databases are opened with the ACE provider, with Jet as the fallback. After
' the loop, the text log and progress meter are closed, and the _xsjcck command is queued unless a
' comprehensive check is running.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Data.OleDb

Partial Public Class PipelineCommands
    Implements IExtensionApplication


#Region "往返记录一致性检查"
    ''' <summary>
    ''' AutoCAD calls this sub when wfjlyzxjc is entered at the command line.
    ''' </summary>
    <CommandMethod("wfjlyzxjc")> _
    Public Sub wfjlyzxjc()
        ' Without a survey database path there is nothing to read, so the command stops before any
        ' connection is opened.
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!", vbOKOnly, "管线")
            Exit Sub
        End If

        Dim djk As New OleDbConnection
        djk.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
        ' If the ACE provider fails to open the file, Jet 4.0 is tried on the same path; if both
        ' fail the command exits without any message.
        Try
            djk.Open()

        Catch
            djk.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
            Try
                djk.Open()
            Catch
                Exit Sub
            End Try
        End Try

        Dim jcdjk As New OleDbConnection
        ' The error database sits at a fixed place under syspath and uses the same provider
        ' fallback; on failure the already open survey connection is closed before exiting.
        jcdjk.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & syspath & "\gxsystem\error.mdb"
        Try
            jcdjk.Open()

        Catch
            jcdjk.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & syspath & "\gxsystem\error.mdb"
            Try
                jcdjk.Open()
            Catch
                djk.Close()
                Exit Sub
            End Try
        End Try

        Dim kcmd As OleDbCommand

        Dim jcsql As String
        Try
            ' Only earlier results of this check type are removed, so numbering that restarts at
            ' 001 does not mix with stale rows; a failure here is ignored and the check still
            ' runs.
            jcsql = "delete * from err where errtype='往返记录一致性'"
            kcmd = New OleDbCommand(jcsql, jcdjk)
            kcmd.ExecuteNonQuery()


        Catch ex As Exception

        End Try


        Dim tsql As String
        Dim tda As OleDbDataAdapter
        Dim tds As DataSet
        ' This order decides how mismatches are numbered. Each pair of records is visited from
        ' both directions, so a mismatch between A->B and B->A is reported twice, once as A -> B
        ' and once as B -> A.
        tsql = "select * from line order by type,Pxdh,ID"
        tda = New OleDbDataAdapter(tsql, djk)
        tds = New DataSet
        Try
            tda.Fill(tds)
        Catch ex As System.Exception
            MsgBox(ex.Message)
            djk.Close()
            jcdjk.Close()
            Exit Sub
        End Try
        Dim rs As Long
        ' The row count is both the loop bound and the progress meter limit; meter errors are
        ' ignored so they cannot stop the check.
        rs = tds.Tables(0).Rows.Count()
        Dim pm1 As New ProgressMeter
        Try
            pm1.Start("管线检查")
            pm1.SetLimit(rs)
        Catch ex As Exception

        End Try
        System.Windows.Forms.Application.DoEvents()
        Dim sStr6 As String
        Dim qdh As String = ""
        Dim zdh As String = ""
        Dim ID As Integer = 0

        ' The 1 variables hold the current row and the 2 variables hold its reverse record; all
        ' are reset on every row so values from the previous pair never carry over.
        Dim PSize1 As String = ""
        Dim PSize2 As String = ""
        Dim Material1 As String = ""
        Dim Material2 As String = ""
        Dim Type1 As String = ""
        Dim Type2 As String = ""
        Dim EmBed1 As String = ""
        Dim EmBed2 As String = ""

        Dim TotalHole1 As Integer = 0
        Dim TotalHole2 As Integer = 0
        Dim UsedHole1 As Integer = 0
        Dim UsedHole2 As Integer = 0
        Dim CabNum1 As Integer = 0
        Dim CabNum2 As Integer = 0
        Try
            Try
                ' File number 1 is appended to under datamulu, and a timestamped header marks each
                ' run; if opening fails the error is swallowed and the check continues.
                FileOpen(1, datamulu & "\往返记录一致性检查.txt", Microsoft.VisualBasic.OpenMode.Append)
                PrintLine(1, "")
                PrintLine(1, "**********" & Date.Now.ToString() & "*********")
            Catch ex As System.Exception

            End Try


            For i As Integer = 0 To rs - 1

                qdh = tds.Tables(0).Rows(i)("qdh").ToString
                zdh = tds.Tables(0).Rows(i)("zdh").ToString
                PSize1 = ""
                PSize2 = ""
                ' ToString turns DBNull into an empty string, so a null text field on one side and
                ' an empty one on the other compare as equal.
                PSize1 = tds.Tables(0).Rows(i)("PSize").ToString()
                Material1 = ""
                Material2 = ""
                Material1 = tds.Tables(0).Rows(i)("Material").ToString()
                Type1 = ""
                Type2 = ""
                Type1 = tds.Tables(0).Rows(i)("Type").ToString()
                EmBed1 = ""
                EmBed2 = ""
                EmBed1 = tds.Tables(0).Rows(i)("EmBed").ToString()

                TotalHole1 = 0
                TotalHole2 = 0
                ' A null count is left at 0, so null on one side and 0 on the other are not
                ' reported; for example, TotalHole null forward and 0 reverse gives no entry.
                If Not IsDBNull(tds.Tables(0).Rows(i)("TotalHole")) Then
                    TotalHole1 = tds.Tables(0).Rows(i)("TotalHole")
                End If
                UsedHole1 = 0
                UsedHole2 = 0
                If Not IsDBNull(tds.Tables(0).Rows(i)("UsedHole")) Then
                    UsedHole1 = tds.Tables(0).Rows(i)("UsedHole")
                End If
                CabNum1 = 0
                CabNum2 = 0
                If Not IsDBNull(tds.Tables(0).Rows(i)("CabNum")) Then
                    CabNum1 = tds.Tables(0).Rows(i)("CabNum")
                End If

                Try
                    Dim sda As OleDbDataAdapter
                    Dim sds As DataSet
                    ' OleDb binds ? placeholders by position, not by name, so the current zdh
                    ' fills the qdh slot and qdh fills the zdh slot, which selects the reverse
                    ' record.
                    sda = New OleDbDataAdapter("select qdh,zdh,PSize,Material,Type,EmBed,TotalHole,UsedHole,CabNum from line where qdh=? and zdh=?", djk)
                    sda.SelectCommand.Parameters.AddWithValue("@qdh", zdh)
                    sda.SelectCommand.Parameters.AddWithValue("@zdh", qdh)
                    sds = New DataSet
                    sda.Fill(sds)
                    ' If no reverse record exists, nothing is compared or reported for this row;
                    ' if several exist, only the first returned row is used.
                    If sds.Tables(0).Rows.Count <> 0 Then
                        PSize2 = sds.Tables(0).Rows(0)("PSize").ToString()
                        Material2 = sds.Tables(0).Rows(0)("Material").ToString()
                        Type2 = sds.Tables(0).Rows(0)("Type").ToString()
                        EmBed2 = sds.Tables(0).Rows(0)("EmBed").ToString()
                        If Not IsDBNull(sds.Tables(0).Rows(0)("TotalHole")) Then
                            TotalHole2 = sds.Tables(0).Rows(0)("TotalHole")
                        End If
                        If Not IsDBNull(sds.Tables(0).Rows(0)("UsedHole")) Then
                            UsedHole2 = sds.Tables(0).Rows(0)("UsedHole")
                        End If
                        If Not IsDBNull(sds.Tables(0).Rows(0)("CabNum")) Then
                            CabNum2 = sds.Tables(0).Rows(0)("CabNum")
                        End If
                        If PSize1 <> PSize2 Then
                            ' ID rises once per mismatch, not once per pair, so a pair with three
                            ' differing attributes uses three numbers; Format pads to three
                            ' digits, so 7 becomes 007 and 1000 stays 1000.
                            ID = ID + 1
                            WriteCheckLog(ID & " 点号 " & qdh & " -> " & zdh & " 断面尺寸往返不一致")
                            sStr6 = "断面尺寸往返不一致"
                            Dim sql3 As String
                            ' The point numbers go in as parameters, while the fixed check type
                            ' and message text are joined directly into the SQL.
                            sql3 = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values('" & "往返记录一致性" & "','" & Format(ID, "000") & "',?,?,'" & sStr6 & "')"
                            kcmd = New OleDbCommand(sql3, jcdjk)
                            kcmd.Parameters.AddWithValue("@qdh", qdh)
                            kcmd.Parameters.AddWithValue("@zdh", zdh)
                            kcmd.ExecuteNonQuery()
                        End If
                        If Material1 <> Material2 Then
                            ID = ID + 1
                            WriteCheckLog(ID & " 点号 " & qdh & " -> " & zdh & " 管线材质往返不一致")
                            sStr6 = "管线材质往返不一致"
                            Dim sql3 As String
                            sql3 = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values('" & "往返记录一致性" & "','" & Format(ID, "000") & "',?,?,'" & sStr6 & "')"
                            kcmd = New OleDbCommand(sql3, jcdjk)
                            kcmd.Parameters.AddWithValue("@qdh", qdh)
                            kcmd.Parameters.AddWithValue("@zdh", zdh)
                            kcmd.ExecuteNonQuery()

                        End If
                        If Type1 <> Type2 Then
                            ID = ID + 1
                            WriteCheckLog(ID & " 点号 " & qdh & " -> " & zdh & " 管线类型往返不一致")
                            sStr6 = "管线类型往返不一致"
                            Dim sql3 As String
                            sql3 = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values('" & "往返记录一致性" & "','" & Format(ID, "000") & "',?,?,'" & sStr6 & "')"
                            kcmd = New OleDbCommand(sql3, jcdjk)
                            kcmd.Parameters.AddWithValue("@qdh", qdh)
                            kcmd.Parameters.AddWithValue("@zdh", zdh)
                            kcmd.ExecuteNonQuery()

                        End If
                        If EmBed1 <> EmBed2 Then
                            ID = ID + 1
                            WriteCheckLog(ID & " 点号 " & qdh & " -> " & zdh & " 埋设方式往返不一致")
                            sStr6 = "埋设方式往返不一致"
                            Dim sql3 As String
                            sql3 = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values('" & "往返记录一致性" & "','" & Format(ID, "000") & "',?,?,'" & sStr6 & "')"
                            kcmd = New OleDbCommand(sql3, jcdjk)
                            kcmd.Parameters.AddWithValue("@qdh", qdh)
                            kcmd.Parameters.AddWithValue("@zdh", zdh)
                            kcmd.ExecuteNonQuery()

                        End If

                        ' Hole and cable counts are compared as integers after the null-to-zero
                        ' step above.
                        If TotalHole1 <> TotalHole2 Then
                            ID = ID + 1
                            WriteCheckLog(ID & " 点号 " & qdh & " -> " & zdh & " 总孔数往返不一致")
                            sStr6 = "总孔数往返不一致"
                            Dim sql3 As String
                            sql3 = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values('" & "往返记录一致性" & "','" & Format(ID, "000") & "',?,?,'" & sStr6 & "')"
                            kcmd = New OleDbCommand(sql3, jcdjk)
                            kcmd.Parameters.AddWithValue("@qdh", qdh)
                            kcmd.Parameters.AddWithValue("@zdh", zdh)
                            kcmd.ExecuteNonQuery()

                        End If
                        If UsedHole1 <> UsedHole2 Then
                            ID = ID + 1
                            WriteCheckLog(ID & " 点号 " & qdh & " -> " & zdh & " 已用孔数往返不一致")
                            sStr6 = "已用孔数往返不一致"
                            Dim sql3 As String
                            sql3 = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values('" & "往返记录一致性" & "','" & Format(ID, "000") & "',?,?,'" & sStr6 & "')"
                            kcmd = New OleDbCommand(sql3, jcdjk)
                            kcmd.Parameters.AddWithValue("@qdh", qdh)
                            kcmd.Parameters.AddWithValue("@zdh", zdh)
                            kcmd.ExecuteNonQuery()

                        End If
                        If CabNum1 <> CabNum2 Then
                            ID = ID + 1
                            WriteCheckLog(ID & " 点号 " & qdh & " -> " & zdh & " 电缆根数往返不一致")
                            sStr6 = "电缆根数往返不一致"
                            Dim sql3 As String
                            sql3 = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values('" & "往返记录一致性" & "','" & Format(ID, "000") & "',?,?,'" & sStr6 & "')"
                            kcmd = New OleDbCommand(sql3, jcdjk)
                            kcmd.Parameters.AddWithValue("@qdh", qdh)
                            kcmd.Parameters.AddWithValue("@zdh", zdh)
                            kcmd.ExecuteNonQuery()

                        End If

                    End If
                    ' The per-row dataset and adapter are released before the next lookup.
                    sds.Clear()
                    sda.Dispose()
                Catch ex As Exception
                    ' An error on one row shows a message box and the loop moves on, so several
                    ' failing rows give several boxes.
                    MsgBox(ex.Message)
                End Try

                ' The meter advances once per row, whether the row matched, mismatched or failed.
                pm1.MeterProgress()
            Next
            Try
                tds.Clear()
                tda.Dispose()
            Catch ex As Exception

            End Try


            Try
                ' The connections are closed here only when the loop finishes; close errors are
                ' ignored.
                djk.Close()
                jcdjk.Close()
            Catch ex As Exception

            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            Try
                ' Inside Finally, the closing timestamp is written and file number 1 is closed
                ' even if the loop threw; both are guarded because the file may never have opened.
                PrintLine(1, "**********" & Date.Now.ToString() & "*********")

                FileClose(1)
            Catch ex As System.Exception

            End Try
            Try
                pm1.Stop()
            Catch ex As Exception

            End Try
            Try
                Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
                ed.WriteMessage("管线检查完成!" & Environment.NewLine)
            Catch ex As Exception

            End Try
            Try
                ' With the flag at N this is a standalone run, so the check name is stored in
                ' DuplicateCheckText and _xsjcck is queued; the trailing space acts as Enter, and
                ' the queued command runs after this one returns.
                If ComprehensiveCheckFlag = "N" Then
                    DuplicateCheckText = "往返记录一致性检查"
                    Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                    doc.SendStringToExecute("_xsjcck ", True, False, True)
                End If

            Catch ex As Exception

            End Try
        End Try
        ' Lets the window process pending messages before the command ends.
        System.Windows.Forms.Application.DoEvents()


    End Sub

#End Region

End Class
