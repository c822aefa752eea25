' Two AutoCAD commands check how the rows of the survey database's line table pair up by start
' point qdh and end point zdh, and log each problem to the err table of error.mdb and to a text
' file under datamulu. wfjljc looks up, for every line row, a row running the opposite way and
' reports rows that have none. dljljc self-joins line to find opposite-running rows that record
' the same FlowDir. Both open the survey database first and error.mdb second, delete their own
' earlier err rows, and number each finding with jdh. Both write the file through file number 1
' and finish in a Finally block that closes the file, stops the progress meter and may queue the
' _xsjcck command.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports System.Data
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.Geometry
Partial Public Class PipelineCommands


    Implements IExtensionApplication

    ''' <summary>
    ''' Each line row must have a partner running the opposite way. For example, a row with qdh=A
    ''' and zdh=B passes only if some row has qdh=B and zdh=A.
    ''' </summary>
    <CommandMethod("wfjljc")> _
    Public Sub wfjljc()
        ' An empty SurveyDbPath means no survey database is connected, so the command stops before
        ' opening anything.
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!")
            Exit Sub
        End If
        Dim myconn As New OleDbConnection
        Dim myadapter As OleDbDataAdapter
        Dim myadapter10 As OleDbDataAdapter
        Dim Conn As OleDbConnection
        Dim Rs As DataSet
        Dim sqlstr As String
        Dim ds As DataSet
        Dim ds10 As New DataSet
        Dim RowCount As Long
        Dim str As String
        Dim str1 As String
        Dim cmd As OleDb.OleDbCommand
        ' The ACE 12.0 provider is tried first and Jet 4.0 second. If both fail, the command ends
        ' without any message.
        myconn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
        Try
            myconn.Open()
        Catch
            myconn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
            Try
                myconn.Open()
            Catch
                Exit Sub
            End Try
        End Try
        Conn = New OleDbConnection()
        Rs = New DataSet()
        ' If error.mdb cannot be opened, the survey connection is closed before exiting, so
        ' neither connection is left open.
        Conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & syspath & "\gxsystem\error.mdb"
        Try
            Conn.Open()
        Catch
            Conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & syspath & "\gxsystem\error.mdb"
            Try
                Conn.Open()
            Catch
                myconn.Close()
                Exit Sub
            End Try
        End Try
        Try
            ' Only earlier rows of this check's own errtype are removed, so a rerun does not pile
            ' up duplicates and other checks' results stay. A failed delete is ignored.
            str1 = "delete * from err where errtype='" & "往返记录" & "'"
            cmd = New OleDbCommand(str1, Conn)
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '点号对
        sqlstr = "select * from line order by type,Pxdh,ID"
        ' The type, Pxdh, ID ordering fixes the order in which missing pairs are found and
        ' numbered.
        myadapter = New OleDbDataAdapter(sqlstr, myconn)
        ds = New DataSet
        Try
            myadapter.Fill(ds)
        Catch ex As System.Exception
            myconn.Close()
            Conn.Close()
            MsgBox(ex.Message)
            Exit Sub
        End Try
        RowCount = ds.Tables(0).Rows.Count()
        Dim aPm As New ProgressMeter()
        ' Progress meter errors are swallowed, so the check still runs without a progress display.
        Try
            aPm.Start("管线检查")
            aPm.SetLimit(CInt(RowCount))
        Catch ex As Exception

        End Try
        System.Windows.Forms.Application.DoEvents()
        Dim d1 As String = ""
        Dim d2 As String = ""
        Dim jdh As Integer = 0
        Try
            Try
                ' The file is opened in append mode, so each run adds a new block framed by
                ' timestamps. If the open fails, every later PrintLine throws and is caught on its
                ' own.
                FileOpen(1, datamulu + "\" + "往返记录检查.txt", Microsoft.VisualBasic.OpenMode.Append)
                PrintLine(1, "")
                PrintLine(1, "**********" & System.DateTime.Now.ToString & "*********")
            Catch ex As System.Exception
            End Try
            ' An empty table gives the range 0 To -1, so the loop body never runs and only the
            ' framing lines are written.
            For i As Integer = 0 To RowCount - 1
                d1 = ds.Tables(0).Rows(i).Item("qdh").ToString()
                d2 = ds.Tables(0).Rows(i).Item("zdh").ToString()
                Try
                    ' OleDb binds "?" placeholders by position, not by name. The first value added
                    ' (d2) fills qdh and the second (d1) fills zdh, which searches for the reverse
                    ' row.
                    Dim selectCmd As New OleDbCommand("select qdh,zdh from line where qdh=? and zdh=?", myconn)
                    selectCmd.Parameters.AddWithValue("@qdh", d2)
                    selectCmd.Parameters.AddWithValue("@zdh", d1)
                    myadapter10 = New OleDbDataAdapter(selectCmd)
                    ds10 = New DataSet
                    myadapter10.Fill(ds10)
                    ' jdh counts only rows with no reverse, so error numbers run 1, 2, 3 across
                    ' findings rather than across table rows.
                    If ds10.Tables(0).Rows().Count() = 0 Then
                        jdh = jdh + 1
                        Try
                            PrintLine(1, jdh & " 点号 " & d1 & " -> " & d2 & " 少往返记录")
                        Catch ex As System.Exception
                        End Try
                        Dim Errtype1 As String = "往返记录"
                        Dim StrErr1 As String = "少往返记录"
                        str = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                        cmd = New OleDbCommand(str, Conn)
                        cmd.Parameters.AddWithValue("@Errtype", Errtype1)
                        ' The number is padded to three digits: 7 becomes "007", while 1234 stays
                        ' "1234".
                        cmd.Parameters.AddWithValue("@IID", Format(jdh, "000"))
                        cmd.Parameters.AddWithValue("@QDH", d1)
                        cmd.Parameters.AddWithValue("@ZDH", d2)
                        cmd.Parameters.AddWithValue("@STRERR", StrErr1)
                        cmd.ExecuteNonQuery()
                    End If
                    ' Any failure in the lookup or insert for one row is swallowed. That row is
                    ' skipped and the loop continues.
                    ds10.Clear()
                    myadapter10.Dispose()
                Catch ex As Exception

                End Try
                ' The meter advances once per source row, whether or not a finding was logged.
                aPm.MeterProgress()
            Next
            Try
                ds.Clear()
                myadapter.Dispose()
            Catch ex As Exception

            End Try
            Try
                myconn.Close()
                Conn.Close()
            Catch ex As Exception

            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            Try
                ' The closing timestamp is written here so it also appears after an exception in
                ' the main block.
                PrintLine(1, "**********" & System.DateTime.Now.ToString & "*********")
                FileClose(1)
            Catch ex As System.Exception

            End Try

            '进度条控件 20061208
            Try
                aPm.Stop()
            Catch ex As Exception

            End Try

            Try
                Dim acDoc As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor

                acDoc.WriteMessage("管线检查完成!" & System.Environment.NewLine)
            Catch ex As Exception

            End Try

            Try
                ' Only when ComprehensiveCheckFlag is "N" is this check's name stored in
                ' DuplicateCheckText and _xsjcck queued. The trailing space submits the command,
                ' and the command runs only after this one returns.
                If ComprehensiveCheckFlag = "N" Then
                    DuplicateCheckText = "往返记录检查"
                    Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                    acDoc.SendStringToExecute("_xsjcck ", True, False, True)
                End If
            Catch ex As System.Exception

            End Try
        End Try

        ' Pending window messages are processed before control goes back to AutoCAD.
        System.Windows.Forms.Application.DoEvents()
    End Sub



    ''' <summary>
    ''' Pairs of opposite-running rows that record the same FlowDir are flagged. Unlike wfjljc,
    ''' every joined row is a finding, so no per-row lookup is needed.
    ''' </summary>
    <CommandMethod("dljljc")> _
    Public Sub dljljc()
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!", , "管线")
            Exit Sub
        End If
        Dim myconn As New OleDbConnection
        Dim myadapter As OleDbDataAdapter
        Dim Conn As OleDbConnection
        Dim Rs As DataSet
        Dim sqlstr1 As String
        Dim ds As DataSet
        Dim RowCount As Long
        Dim str As String
        Dim str1 As String
        Dim cmd As OleDb.OleDbCommand
        myconn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
        Try
            myconn.Open()
        Catch
            myconn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
            Try
                myconn.Open()
            Catch
                Exit Sub
            End Try
        End Try
        Conn = New OleDbConnection()
        Rs = New DataSet()
        Conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & syspath & "\gxsystem\error.mdb"
        Try
            Conn.Open()
        Catch
            Conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & syspath & "\gxsystem\error.mdb"
            Try
                Conn.Open()
            Catch
                myconn.Close()
                Exit Sub
            End Try
        End Try
        Try
            ' Only earlier "记录对流" rows are deleted, leaving the results of wfjljc and other checks
            ' in err.
            str1 = "delete * from err where errtype='" & "记录对流" & "'"
            cmd = New OleDbCommand(str1, Conn)
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '点号对
        sqlstr1 = "SELECT * FROM Line AS a, line AS b WHERE a.qdh =b.zdh and a.zdh =b.qdh and a.FlowDir =b.FlowDir order by a.pxdh,a.id"
        ' Each conflicting pair matches twice, once with each row as a. For example, rows A->B and
        ' B->A with equal FlowDir give two results, logged as A->B and B->A. A row whose qdh
        ' equals its zdh joins to itself and is reported too.
        myadapter = New OleDbDataAdapter(sqlstr1, myconn)
        ds = New DataSet
        Try
            myadapter.Fill(ds)
        Catch ex As System.Exception
            myconn.Close()
            Conn.Close()
            MsgBox(ex.Message)
            Exit Sub
        End Try
        ' The meter limit is the number of joined rows, not the size of the line table.
        RowCount = ds.Tables(0).Rows.Count()
        Dim aPm As New ProgressMeter()
        Try
            aPm.Start("管线检查")
            aPm.SetLimit(CInt(RowCount))
        Catch ex As Exception

        End Try
        System.Windows.Forms.Application.DoEvents()
        Dim d1 As String = ""
        Dim d2 As String = ""
        Dim jdh As Integer = 0
        Dim dl1 As String = ""
        Dim dl2 As String = ""
        Try
            Try
                FileOpen(1, datamulu + "\" + "记录对流检查.txt", Microsoft.VisualBasic.OpenMode.Append)
                PrintLine(1, "")
                PrintLine(1, "**********" & System.DateTime.Now.ToString & "*********")
            Catch ex As System.Exception
            End Try
            For i As Integer = 0 To RowCount - 1
                dl1 = ""
                dl2 = ""
                ' Both aliases expose the same column names, so the a side is read through its
                ' qualified names "a.qdh" and "a.zdh".
                d1 = ds.Tables(0).Rows(i).Item("a.qdh").ToString()
                d2 = ds.Tables(0).Rows(i).Item("a.zdh").ToString()
                Try
                    ' jdh is raised before the insert is tried, so a failed insert leaves a gap in
                    ' the IID sequence.
                    jdh = jdh + 1
                    Try
                        PrintLine(1, jdh & " 点号 " & d1 & " -> " & d2 & " 记录往返对流")
                    Catch ex As System.Exception
                    End Try
                    Dim Errtype1 As String = "记录对流"
                    Dim StrErr1 As String = "往返记录对流"
                    str = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                    cmd = New OleDbCommand(str, Conn)
                    cmd.Parameters.AddWithValue("@Errtype", Errtype1)
                    cmd.Parameters.AddWithValue("@IID", Format(jdh, "000"))
                    cmd.Parameters.AddWithValue("@QDH", d1)
                    cmd.Parameters.AddWithValue("@ZDH", d2)
                    cmd.Parameters.AddWithValue("@STRERR", StrErr1)
                    cmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                ' The meter advances once per joined row, including rows whose insert failed.
                aPm.MeterProgress()
            Next
            Try
                ds.Clear()
                myadapter.Dispose()
            Catch ex As Exception

            End Try
            Try
                myconn.Close()
                Conn.Close()
            Catch ex As Exception

            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            Try
                ' As in wfjljc, the closing line and FileClose run even if the file never opened,
                ' and the resulting errors are swallowed.
                PrintLine(1, "**********" & System.DateTime.Now.ToString & "*********")
                FileClose(1)
            Catch ex As System.Exception

            End Try

            '进度条控件 20061208
            Try
                aPm.Stop()
            Catch ex As Exception

            End Try

            Try
                Dim acDoc As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor

                acDoc.WriteMessage("管线检查完成!" & System.Environment.NewLine)
            Catch ex As Exception

            End Try

            Try
                ' This mirrors wfjljc but stores "记录对流检查" as the check name before queueing
                ' _xsjcck.
                If ComprehensiveCheckFlag = "N" Then
                    DuplicateCheckText = "记录对流检查"
                    Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                    acDoc.SendStringToExecute("_xsjcck ", True, False, True)
                End If
            Catch ex As System.Exception

            End Try
        End Try

        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
