' Two AutoCAD commands each scan the survey database's line table for one kind of pipe defect.
' Each defect found is reported to WriteCheckLog, a text file under datamulu, and the err table of
' gxsystem\error.mdb. Both commands follow the same sequence. They open the survey database and
' the error database, trying the ACE provider first and Jet as a fallback. They delete earlier err
' rows of their own error type, query the offending lines, then insert one row per hit while a
' progress meter advances. Afterwards, only when ComprehensiveCheckFlag is "N", each stores its
' check title in the shared DuplicateCheckText and queues the _xsjcck command.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.Colors
Imports System.Runtime.InteropServices

Partial Public Class PipelineCommands
    Implements IExtensionApplication
    ''' <summary>
    ''' psdljc reports drainage lines of type HS, YS, WS or AS with FlowDir '+' whose end invert is
    ''' higher than the start invert by more than PipeSlopeLimit. An empty SurveyDbPath stops it
    ''' with a message before any connection is opened.
    ''' </summary>
    <CommandMethod("psdljc")> _
    Public Sub psdljc()
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!")
            Exit Sub
        End If
        Dim mycomm As OleDbCommand
        Dim myconn As New OleDbConnection
        Dim myAdapter As OleDbDataAdapter
        Dim myDS As DataSet
        Dim pm As ProgressMeter
        Dim sql As String
        myconn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + SurveyDbPath
        ' If the ACE provider cannot open the file, Jet 4.0 is tried; if both fail the command
        ' exits without a message.
        Try
            myconn.Open()
        Catch
            myconn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + SurveyDbPath
            Try
                myconn.Open()
            Catch
                Exit Sub
            End Try
        End Try

        Dim myconn3 As New OleDbConnection '连接数据库
        Dim myds3 As New DataSet
        myconn3.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + syspath + "\gxsystem\error.mdb"
        Try
            myconn3.Open()
        Catch
            myconn3.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + syspath + "\gxsystem\error.mdb"
            Try
                myconn3.Open()
            Catch
                Exit Sub
            End Try
        End Try

        ' Only rows of this error type are deleted, so results of other checks stay in err; a
        ' failed delete is ignored, and old rows may then remain beside the new ones.
        Try
            sql = "delete * from err where errtype='排水倒流'"
            mycomm = New OleDbCommand(sql, myconn3)
            mycomm.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        Dim qdh, zdh As String
        Dim tanz, tanz1 As Double
        Dim rowcount As Long '返回长度
        Dim errstr As String
        ' Worked example: startbottom 12.30 and endbottom 12.45 differ by 0.15, so the line is
        ' selected whenever PipeSlopeLimit is below 0.15 and is later printed as 倒流 0.15 m. The
        ' limit is concatenated into the SQL text as a number.
        sql = "select * from line where endbottom-startbottom>" & PipeSlopeLimit & " and type in (select type from line where type='HS' or type='YS' or type='WS' or type='AS') and FlowDir='+'"
        myAdapter = New OleDbDataAdapter(sql, myconn) '查询语句
        myDS = New DataSet()
        myAdapter.Fill(myDS)

        rowcount = myDS.Tables(0).Rows.Count
        pm = New ProgressMeter()
        Try
            pm.Start("管线检查")
            pm.SetLimit(rowcount)
        Catch ex As Exception

        End Try
        ' DoEvents lets the AutoCAD window repaint the meter before the loop starts.
        System.Windows.Forms.Application.DoEvents()
        Dim ca As String = "" '检查类型
        Dim zbmc As String = ""
        Dim k As Integer = 0
        Try
            Try
                ' File number 1 is opened in append mode, so each run adds a block framed by
                ' timestamp lines. If it cannot be opened, the loop still runs and the later
                ' PrintLine and FileClose failures are swallowed.
                FileOpen(1, datamulu & "\排水倒流检查.txt", Microsoft.VisualBasic.OpenMode.Append, OpenAccess.Default, OpenShare.Default, -1)
                PrintLine(1, "")
                PrintLine(1, "**********" + System.DateTime.Now.ToString + "*********")
            Catch ex As System.Exception
            End Try
            For i As Integer = 0 To rowcount - 1
                ' An error in any row, such as an empty elevation that cannot convert, skips only
                ' that row; the meter still advances after the inner Try.
                Try
                    qdh = myDS.Tables(0).Rows(i)("qdh").ToString
                    zdh = myDS.Tables(0).Rows(i)("zdh").ToString
                    ' The elevations are read as strings and converted implicitly to Double on
                    ' assignment.
                    tanz = myDS.Tables(0).Rows(i)("startbottom").ToString
                    tanz1 = myDS.Tables(0).Rows(i)("endbottom").ToString
                    ' k counts rows whose values were read, and it numbers both the log lines and
                    ' the err IID. Format(k, "000") turns 7 into "007", while 1234 stays "1234".
                    k = k + 1
                    WriteCheckLog(CStr(k) & " 点号 " & qdh & "/" & Format(tanz, "0.00") & " -> " & zdh & "/" & Format(tanz1, "0.00") & " 倒流 " & Format(tanz1 - tanz, "0.00") & " m")
                    Dim errstyle = "排水倒流" '错误类型
                    Dim strerr = "排水倒流 " & Format(tanz, "0.00") & "->" & Format(tanz1, "0.00") & "倒流" & Format(tanz1 - tanz, "0.00") & "m"
                    ' OLE DB matches ? placeholders by position, not by parameter name, so the
                    ' AddWithValue calls must stay in the same order as the column list.
                    sql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                    mycomm = New OleDbCommand(sql, myconn3)
                    mycomm.Parameters.AddWithValue("@Errtype", errstyle)
                    mycomm.Parameters.AddWithValue("@IID", Format(k, "000"))
                    mycomm.Parameters.AddWithValue("@QDH", qdh)
                    mycomm.Parameters.AddWithValue("@ZDH", zdh)
                    mycomm.Parameters.AddWithValue("@STRERR", strerr)
                    mycomm.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                pm.MeterProgress()
            Next
            Try
                myDS.Clear()
                myAdapter.Dispose()
            Catch ex As Exception

            End Try
            Try
                myconn.Close()
                myconn3.Close()
            Catch ex As Exception

            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' The Finally steps run whether or not the loop threw: close the log, stop the meter,
            ' report completion, queue the follow-up. Each step has its own Try, so one failure
            ' does not skip the rest.
            Try
                PrintLine(1, "**********" + System.DateTime.Now.ToString + "*********")
                FileClose(1)
            Catch ex As System.Exception

            End Try
            Try
                pm.Stop()
            Catch ex As Exception

            End Try
            Try
                Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
                ed.WriteMessage("管线检查完成!" & System.Environment.NewLine)
            Catch ex As Exception

            End Try
            Try
                ' The trailing space ends the command string, and SendStringToExecute runs _xsjcck
                ' only after this command returns. DuplicateCheckText is assigned first, so it
                ' holds this check's title by then.
                If ComprehensiveCheckFlag = "N" Then
                    DuplicateCheckText = "排水倒流检查"
                    Dim adoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                    adoc.SendStringToExecute("_xsjcck ", True, False, True)
                End If
            Catch ex As Exception

            End Try
        End Try
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' gxdjjjc reports '+' direction lines whose PipeLength exceeds PipeLengthTolerance. It uses
    ''' the same open, clear, query, insert and follow-up sequence as psdljc, but with error type
    ''' 管线点间距.
    ''' </summary>
    <CommandMethod("gxdjjjc")> _
    Public Sub gxdjjjc()
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!")
            Exit Sub
        End If
        Dim mycomm As OleDbCommand
        Dim myconn As New OleDbConnection
        Dim myAdapter As OleDbDataAdapter
        Dim myDS As DataSet
        Dim pm As ProgressMeter
        Dim sql As String
        myconn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + SurveyDbPath
        Try
            myconn.Open()
        Catch
            myconn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + SurveyDbPath
            Try
                myconn.Open()
            Catch
                Exit Sub
            End Try
        End Try

        Dim myconn3 As New OleDbConnection '连接数据库
        Dim myds3 As New DataSet
        myconn3.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + syspath + "\gxsystem\error.mdb"
        Try
            myconn3.Open()
        Catch
            myconn3.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + syspath + "\gxsystem\error.mdb"
            Try
                myconn3.Open()
            Catch
                Exit Sub
            End Try
        End Try

        ' As in psdljc, only this check's earlier err rows are removed, and a failed delete is
        ' ignored.
        Try
            sql = "delete * from err where errtype='管线点间距'"
            mycomm = New OleDbCommand(sql, myconn3)
            mycomm.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        Dim qdh, zdh As String
        Dim linelen As Double
        Dim rowcount As Long '返回长度
        Dim errstr As String
        ' Ordering by type, pxdh and id fixes the sequence in which k is assigned, so IID values
        ' and log lines follow that order.
        sql = "select * from line where PipeLength>" & PipeLengthTolerance & " and FlowDir='+' order by type,pxdh,id"
        myAdapter = New OleDbDataAdapter(sql, myconn) '查询语句
        myDS = New DataSet()
        myAdapter.Fill(myDS)

        rowcount = myDS.Tables(0).Rows.Count
        pm = New ProgressMeter()
        Try
            pm.Start("管线检查")
            pm.SetLimit(rowcount)
        Catch ex As Exception

        End Try
        System.Windows.Forms.Application.DoEvents()
        Dim ca As String = "" '检查类型
        Dim zbmc As String = ""
        Dim k As Integer = 0
        Try
            Try
                ' This check appends to its own log file, so the two checks never share one text
                ' report.
                FileOpen(1, datamulu & "\管线点间距检查.txt", Microsoft.VisualBasic.OpenMode.Append, OpenAccess.Default, OpenShare.Default, -1)
                PrintLine(1, "")
                PrintLine(1, "*******************" + System.DateTime.Now.ToString + "******************")
            Catch ex As System.Exception
            End Try
            For i As Integer = 0 To rowcount - 1
                Try
                    qdh = myDS.Tables(0).Rows(i)("qdh").ToString
                    zdh = myDS.Tables(0).Rows(i)("zdh").ToString
                    ' PipeLength is converted straight to Double, so a null value throws and skips
                    ' the row. Format "0.0" rounds 85.26 to 85.3 in both the log line and STRERR.
                    linelen = myDS.Tables(0).Rows(i)("PipeLength")
                    k = k + 1
                    WriteCheckLog(CStr(k) & " 点号 " & qdh & " -> " & zdh & " 长度 " & Format(linelen, "0.0") & " m 管线点间距超长")

                    Dim errstyle = "管线点间距" '错误类型
                    Dim strerr = "长度" & Format(linelen, "0.0") & "m管线点间距超长"
                    sql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                    mycomm = New OleDbCommand(sql, myconn3)
                    mycomm.Parameters.AddWithValue("@Errtype", errstyle)
                    mycomm.Parameters.AddWithValue("@IID", Format(k, "000"))
                    mycomm.Parameters.AddWithValue("@QDH", qdh)
                    mycomm.Parameters.AddWithValue("@ZDH", zdh)
                    mycomm.Parameters.AddWithValue("@STRERR", strerr)
                    mycomm.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                pm.MeterProgress()
            Next
            Try
                myDS.Clear()
                myAdapter.Dispose()
            Catch ex As Exception

            End Try
            Try
                myconn.Close()
                myconn3.Close()
            Catch ex As Exception

            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            Try
                PrintLine(1, "*******************" + System.DateTime.Now.ToString + "******************")
                FileClose(1)
            Catch ex As System.Exception

            End Try
            Try
                pm.Stop()
            Catch ex As Exception

            End Try
            Try
                Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
                ed.WriteMessage("管线检查完成!" & System.Environment.NewLine)
            Catch ex As Exception

            End Try
            Try
                ' This is the same follow-up as in the drainage check, with the title 管线点间距检查
                ' stored before _xsjcck is queued.
                If ComprehensiveCheckFlag = "N" Then
                    DuplicateCheckText = "管线点间距检查"
                    Dim adoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                    adoc.SendStringToExecute("_xsjcck ", True, False, True)
                End If
            Catch ex As Exception

            End Try
        End Try
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
