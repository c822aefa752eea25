' Checks each survey point's feature against the number of line records that start at it.
' Mismatches are logged both to a text report and to the err table of a separate error database.
' The command opens the database at SurveyDbPath and error.mdb under syspath, trying the ACE
' provider first and then Jet for each. It deletes earlier rows of this error type, reads all
' points ordered by type, Pxdh and ID, then runs one parameterized query on line per point. File
' number 1 stays open across the loop and is closed in Finally, after which a result command may
' be queued.
Imports System.Management
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Core.Application

Partial Public Class PipelineCommands
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication
    ''' <summary>
    ''' Registers the routine as the AutoCAD command dtzfxsjc, so it runs on the active document's
    ''' command thread.
    ''' </summary>
    <CommandMethod("dtzfxsjc")> _
    Public Sub CheckPointDirections() '点特征和方向数检查

        ' An empty path means no survey database has been chosen, so the check stops before any
        ' connection or file is touched.
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!", , "管线")
            Exit Sub
        End If

        Dim conn As New OleDbConnection
        Dim myDs As New DataSet
        Dim conn2 As OleDbConnection
        Dim strSQL As String
        Dim cmd As OleDbCommand

        ' The ACE provider is tried first, then Jet 4.0; if both fail the command ends silently
        ' without a message.
        conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
        Try
            conn.Open()
        Catch ex As Exception
            conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
            Try
                conn.Open()
            Catch
                Exit Sub
            End Try
        End Try

        conn2 = New OleDbConnection()
        Dim myDs2 As New DataSet
        ' The error database always lives in gxsystem under syspath; if it cannot be opened, the
        ' already open survey connection is closed before leaving.
        conn2.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & syspath & "\gxsystem\error.mdb"
        Try
            conn2.Open()
        Catch ex As Exception
            conn2.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & syspath & "\gxsystem\error.mdb"
            Try
                conn2.Open()
            Catch
                conn.Close()
                Exit Sub
            End Try
        End Try

        Try
            ' Only rows of this error type are removed, so rerunning the check does not duplicate
            ' entries; a failure here is ignored and checking continues.
            strSQL = "delete * from err where errtype='点特征方向数'"
            cmd = New OleDbCommand(strSQL, conn2)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        ' A failure while reading points closes both connections and rethrows, so the exception
        ' reaches the caller instead of the MsgBox handler below.
        Dim Da As New OleDbDataAdapter("select * from point order by type,Pxdh,ID", conn)
        Dim ds As New DataSet
        Try
            Da.Fill(ds)
        Catch
            conn.Close()
            conn2.Close()
            Throw
        End Try
        Dim n As Long = ds.Tables(0).Rows.Count

        Dim Meter As New Autodesk.AutoCAD.Runtime.ProgressMeter

        Try
            Meter.Start("管线检查")
            Meter.SetLimit(CInt(n))
        Catch ex As Exception
        End Try

        System.Windows.Forms.Application.DoEvents()

        Dim Dh As String = ""
        Dim str As String = ""
        Dim cc As Integer = 0

        Dim hh As Integer

        Dim J As Integer
        Dim feature As String = ""
        Dim subsid As String = ""

        Try
            Try
                ' Append mode keeps earlier runs in the report, and each run is framed by
                ' timestamp lines; if opening fails, later PrintLine calls throw and are
                ' swallowed.
                FileOpen(1, datamulu & "\点特征和方向数检查.txt", Microsoft.VisualBasic.OpenMode.Append)
                PrintLine(1, "")
                PrintLine(1, "******************" & DateTime.Now.ToString & "*****************")
            Catch EX As System.Exception

            End Try

            ' With zero points, n - 1 is -1 and the loop body never runs.
            For J = 0 To CInt(n - 1)
                Dh = ""
                feature = ""
                Dh = ds.Tables(0).Rows(J).Item("dh").ToString
                feature = ds.Tables(0).Rows(J).Item("Feature").ToString
                subsid = ds.Tables(0).Rows(J).Item("Subsid").ToString
                ' str is never filled, so the ZDH column of each error row receives an empty
                ' string.
                str = ""

                Try
                    ' Only lines whose start point qdh equals this point are counted, so hh is the
                    ' number of lines leaving the point; lines that merely end here through zdh
                    ' are not counted.
                    Dim myAdapter As New OleDbDataAdapter("select qdh,zdh from line where qdh=?", conn)
                    myAdapter.SelectCommand.Parameters.AddWithValue("@qdh", Dh)
                    Dim myDa As New DataSet
                    myAdapter.Fill(myDa)
                    hh = myDa.Tables(0).Rows.Count
                    Dim b As String = "N"
                    ' The ElseIf chain tests only the first matching feature name: exact counts of
                    ' 3, 4, 5 or 6 for the fitting types, exactly 2 for pass-through features,
                    ' exactly 1 for end features, and minimums of 3 for branch or crossing points
                    ' and 6 for 多通. For example, a 弯头 with hh = 3 is flagged, while a 分支点 with hh
                    ' = 4 passes; unlisted features stay "N".
                    If feature = "三通" And hh <> 3 Then
                        b = "Y"
                    ElseIf feature = "分支点" And hh < 3 Then
                        b = "Y"
                    ElseIf feature = "分支" And hh < 3 Then
                        b = "Y"
                    ElseIf feature = "多分支" And hh < 3 Then
                        b = "Y"
                    ElseIf feature = "交叉点" And hh < 3 Then
                        b = "Y"
                    ElseIf feature = "多通" And hh < 6 Then
                        b = "Y"
                    ElseIf feature = "六通" And hh <> 6 Then
                        b = "Y"
                    ElseIf feature = "五通" And hh <> 5 Then
                        b = "Y"
                    ElseIf feature = "四通" And hh <> 4 Then
                        b = "Y"
                    ElseIf feature = "直线点" And hh <> 2 Then
                        b = "Y"
                    ElseIf feature = "拐点" And hh <> 2 Then
                        b = "Y"
                    ElseIf feature = "转折点" And hh <> 2 Then
                        b = "Y"
                    ElseIf feature = "弯头" And hh <> 2 Then
                        b = "Y"
                    ElseIf feature = "变径" And hh <> 2 Then
                        b = "Y"
                    ElseIf feature = "变材点" And hh <> 2 Then
                        b = "Y"
                    ElseIf feature = "井边点" And hh <> 2 Then
                        b = "Y"
                    ElseIf feature = "变深点" And hh <> 2 Then
                        b = "Y"
                    ElseIf feature = "裸露点" And hh <> 2 Then
                        b = "Y"
                    ElseIf feature = "变坡点" And hh <> 2 Then
                        b = "Y"
                    ElseIf feature = "终止点" And hh <> 1 Then
                        b = "Y"
                    ElseIf feature = "起始点" And hh <> 1 Then
                        b = "Y"
                    ElseIf feature = "非普查区去向" And hh <> 1 Then
                        b = "Y"
                    ElseIf feature = "管帽" And hh <> 1 Then
                        b = "Y"
                    ElseIf feature = "上杆" And hh <> 1 Then
                        b = "Y"
                    ElseIf feature = "管末" And hh <> 1 Then
                        b = "Y"
                    ElseIf feature = "引上点" And hh <> 1 Then
                        b = "Y"
                    ElseIf feature = "进出房点" And hh <> 1 Then
                        b = "Y"
                    ElseIf feature = "进房点" And hh <> 1 Then
                        b = "Y"
                    ElseIf feature = "出房点" And hh <> 1 Then
                        b = "Y"
                    ElseIf feature = "断头" And hh <> 1 Then
                        b = "Y"
                    ElseIf feature = "电缆接头" And hh <> 1 Then
                        b = "Y"
                    End If

                    ' cc numbers errors in order across the run; Format(cc, "000") turns 7 into
                    ' "007", while 1234 stays "1234".
                    If b = "Y" Then '有错
                        cc = cc + 1
                        Try
                            PrintLine(1, cc & " 点号 " & Dh & " -> " & feature & " " & hh & " 个方向 点特征与方向数不符")
                        Catch
                        End Try
                        Dim str2 As String = "点特征方向数"
                        Dim mess As String = feature & " " & hh & "个方向，点特征与方向数不符"
                        ' OleDb binds ? placeholders by position, not by name, so the AddWithValue
                        ' calls must follow the column order Errtype, IID, QDH, ZDH, STRERR.
                        strSQL = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                        cmd = New OleDbCommand(strSQL, conn2)
                        cmd.Parameters.AddWithValue("@Errtype", str2)
                        cmd.Parameters.AddWithValue("@IID", Format(cc, "000"))
                        cmd.Parameters.AddWithValue("@QDH", Dh)
                        cmd.Parameters.AddWithValue("@ZDH", str)
                        cmd.Parameters.AddWithValue("@STRERR", mess)
                        cmd.ExecuteNonQuery()
                    End If

                    myDa.Clear()
                    myAdapter.Dispose()

                Catch ex As Exception
                End Try

                ' The meter advances once per point row, including rows whose check failed.
                Meter.MeterProgress()
            Next
            Try
                ds.Clear()
                Da.Dispose()
            Catch
            End Try

            Try
                conn.Close()
                conn2.Close()
            Catch
            End Try
        Catch ex As Exception
            ' Errors outside the per-point handler end the loop and are shown in a message box.
            MsgBox(ex.Message)
        Finally
            Try
                ' The closing timestamp is written even after an error, provided file 1 was
                ' opened.
                PrintLine(1, "******************" & DateTime.Now.ToString & "*****************")
                FileClose(1)
            Catch ex As System.Exception
            End Try

            Try
                Meter.Stop()
            Catch ex As Exception

            End Try

            Try
                ' The follow-up runs only when this check is not part of a comprehensive run.
                ' DuplicateCheckText records this check's name, and _xsjcck is queued on the
                ' active document; SendStringToExecute runs it once the current command ends, and
                ' the trailing space acts as Enter.
                If ComprehensiveCheckFlag = "N" Then
                    DuplicateCheckText = "点特征和方向数检查"
                    Dim doc As Document = Acad.DocumentManager.MdiActiveDocument
                    doc.SendStringToExecute("_xsjcck ", True, False, True)
                End If

            Catch ex As Exception

            End Try

            Try
                Dim ed As Editor = Acad.DocumentManager.MdiActiveDocument.Editor
                ed.WriteMessage("管线检查完成!" & Environment.NewLine)
            Catch ex As Exception

            End Try
        End Try

        ' Pumps pending window messages so AutoCAD's interface repaints before control returns.
        System.Windows.Forms.Application.DoEvents()

    End Sub
End Class
