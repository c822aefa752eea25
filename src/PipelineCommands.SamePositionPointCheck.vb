' Registers an AutoCAD command that looks through the survey database for points stored at exactly
' the same x and y as another point with a different point number. It opens the survey database
' and a separate error database, clears this check's earlier entries from the error table, then
' walks the points while a progress meter advances once per row. Each hit is appended to a text
' log and inserted into the error table under a running sequence number. The Finally block closes
' the log, meter and error connection, and in standalone mode queues a follow-up command to show
' the results.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.FileIO
Imports System.Math
Imports Autodesk.AutoCAD.Runtime


Partial Public Class PipelineCommands
    Implements IExtensionApplication


    <CommandMethod("tdwdhjc")> _
    Public Sub tdwdhjc()


        ' Without a survey path there is nothing to query, so the command stops before opening any
        ' connection.
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!", 0, "管线")
            Exit Sub
        End If

        Dim dbconn, dbcomm As OleDbConnection
        Dim cmd As OleDbCommand
        Dim strSql As String

        dbconn = New OleDbConnection
        Dim dbdatar As OleDbDataAdapter
        Dim dbdatas, errdatas As DataSet

        errdatas = New DataSet
        dbdatas = New DataSet


        '**********************************

        dbconn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + SurveyDbPath
        ' The ACE provider is tried first and Jet is the fallback. If both fail, the command exits
        ' without a message.
        Try
            dbconn.Open()
        Catch
            dbconn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + SurveyDbPath
            Try
                dbconn.Open()
            Catch
                Exit Sub
            End Try
        End Try


        dbcomm = New OleDbConnection
        Dim dbdatar_err As OleDbDataAdapter

        Dim I, I1 As Integer
        Dim tbstr As String

        ' Results go to error.mdb under the gxsystem folder. If it cannot be opened, the already
        ' open survey connection is closed before exiting.
        dbcomm.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + syspath + "\gxsystem\error.mdb"
        Try
            dbcomm.Open()
        Catch
            dbcomm.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + syspath + "\gxsystem\error.mdb"
            Try
                dbcomm.Open()
            Catch
                dbconn.Close()
                Exit Sub
            End Try
        End Try


        Try
            ' Deleting earlier rows of this error type makes a rerun replace its results instead
            ' of adding to them. A failure here is ignored so the scan still runs.
            strSql = "delete * from err where errtype='同点位点号'"
            cmd = New OleDbCommand(strSql, dbcomm)
            cmd.ExecuteNonQuery()

        Catch ex As Exception

        End Try


        Dim strdh As String = ""
        Dim str As String = ""

        Dim n As Integer, rowscount As Long
        Dim i3 As Integer
        Dim x, y, x1, y1 As Double

        ' The points are loaded once, and this ordering sets the order of log entries and sequence
        ' numbers.
        strSql = "select dh,x,y from point order by type,Pxdh,ID"
        dbdatar = New OleDbDataAdapter(strSql, dbconn)
        dbdatas = New DataSet
        Try
            dbdatar.Fill(dbdatas)
        Catch ex As System.Exception
            dbconn.Close()
            dbcomm.Close()
            Throw
        End Try

        rowscount = dbdatas.Tables(0).Rows.Count

        Dim acedMeter As ProgressMeter = New ProgressMeter()

        Try
            acedMeter.Start("管线检查")
            ' The limit equals the row count because MeterProgress is called once per row, skipped
            ' rows included.
            acedMeter.SetLimit(rowscount)
        Catch ex As Exception

        End Try
        System.Windows.Forms.Application.DoEvents()

        Try

            Try
                ' File number 1 is used by every PrintLine below and is closed in Finally. Append
                ' mode keeps earlier runs, each bracketed by timestamp lines.
                FileOpen(1, datamulu + "\同点位点号检查.txt", Microsoft.VisualBasic.OpenMode.Append)
                PrintLine(1, "")
                PrintLine(1, "**********" + DateTime.Now.ToString() + "*********")
            Catch ex As System.Exception

            End Try
            For n = 0 To rowscount - 1
                strdh = dbdatas.Tables(0).Rows.Item(n)("dh").ToString()
                x = 0
                y = 0
                Try

                    ' A null coordinate leaves x and y at 0, which the next test treats as a point
                    ' to skip.
                    If IsDBNull(dbdatas.Tables(0).Rows.Item(n)("x")) = False And IsDBNull(dbdatas.Tables(0).Rows.Item(n)("y")) = False Then
                        x = dbdatas.Tables(0).Rows.Item(n)("x")
                        y = dbdatas.Tables(0).Rows.Item(n)("y")

                    End If
                Catch ex As Exception

                End Try
                ' A zero in either coordinate counts as unset. The jump still reaches the meter
                ' step.
                If x = 0 Or y = 0 Then
                    GoTo 222
                End If

                Try
                    ' Matching is exact equality, and dh<>? excludes the scanned point itself.
                    ' Because every point is scanned, a pair A and B at one spot is reported
                    ' twice, as A -> B and later B -> A.
                    dbdatar_err = New OleDbDataAdapter("select dh,x,y from point where x=? and y=? and dh<>?", dbconn)
                    dbdatar_err.SelectCommand.Parameters.AddWithValue("@x", x)
                    dbdatar_err.SelectCommand.Parameters.AddWithValue("@y", y)
                    dbdatar_err.SelectCommand.Parameters.AddWithValue("@dh", strdh)
                    errdatas = New DataSet
                    dbdatar_err.Fill(errdatas)
                    If errdatas.Tables(0).Rows.Count <> 0 Then
                        ' Only the first match is recorded. With three points at one position,
                        ' each one logs a single neighbour.
                        str = errdatas.Tables(0).Rows.Item(0)("dh").ToString()

                        ' i3 starts at 0 and counts hits across the whole scan. Format(i3, "000")
                        ' turns 7 into "007" for the IID column.
                        i3 = i3 + 1
                        Try
                            PrintLine(1, i3.ToString() + " 点号 " + strdh + " -> " + str + " 同点位点号")
                        Catch ex As System.Exception

                        End Try
                        tbstr = "同点位点号"


                        Dim errshuo As String = "同点位点号"
                        ' QDH holds the scanned point and ZDH holds its matching point.
                        strSql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                        cmd = New OleDbCommand(strSql, dbcomm)
                        cmd.Parameters.AddWithValue("@Errtype", tbstr)
                        cmd.Parameters.AddWithValue("@IID", Format(i3, "000"))
                        cmd.Parameters.AddWithValue("@QDH", strdh)
                        cmd.Parameters.AddWithValue("@ZDH", str)
                        cmd.Parameters.AddWithValue("@STRERR", errshuo)
                        cmd.ExecuteNonQuery()
                    End If
                    ' Errors for one row are swallowed so a bad row does not stop the rest of the
                    ' scan.
                    errdatas.Clear()
                    dbdatar_err.Dispose()

                Catch ex As Exception

                End Try

222:
                acedMeter.MeterProgress()

            Next
            Try
                dbdatas.Clear()
                dbdatar.Dispose()

            Catch ex As Exception

            End Try

            Try
                dbconn.Close()
            Catch ex As Exception

            End Try

        Catch ex As Exception
            ' Any exception outside the per-row handlers is shown to the user, and Finally still
            ' runs.
            MsgBox(ex.Message)
        Finally
            Try
                PrintLine(1, "**********" + DateTime.Now.ToString() + "*********")
                FileClose(1)
            Catch ex As System.Exception

            End Try

            Try
                acedMeter.Stop()
            Catch ex As Exception

            End Try

            Try
                dbcomm.Close()
            Catch ex As Exception

            End Try

            Try
                Dim acDocEd As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor()

                acDocEd.WriteMessage("管线检查完成!" + Environment.NewLine)
            Catch ex As Exception

            End Try
            Try

                ' Outside a comprehensive check, DuplicateCheckText names this check and _xsjcck
                ' is queued to run after this command ends. The trailing space acts as Enter.
                If ComprehensiveCheckFlag = "N" Then
                    DuplicateCheckText = "同点位点号检查"
                    Dim doc1 As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                    doc1.SendStringToExecute("_xsjcck ", True, False, True)
                End If

            Catch ex As Exception

            End Try
        End Try
        System.Windows.Forms.Application.DoEvents()
    End Sub


End Class
