' Adds two AutoCAD commands. jcsz shows CheckSettingsForm as a modal dialog. sjcfjc opens the
' survey Access database at SurveyDbPath and error.mdb, then deletes the old 重复数据 rows from err.
' It queries table line for repeated gxbh, Point for repeated dh and zb for repeated dh, and gives
' each hit a log line through WriteCheckLog and an err record numbered by one shared counter. Each
' zb row also gets a block and a label in the drawing. One progress meter covers all three result
' sets, and the command can finish by queuing _xsjcck.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports Microsoft
Imports Autodesk
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports System.Data
Imports System.Data.OleDb
Imports NPOI.HSSF
Imports System.Activator
Imports System.Drawing

Imports System.Windows.Forms
Imports System.Drawing.Color
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices.DllImportAttribute
Imports System.Management
Imports System.ComponentModel

Partial Public Class PipelineCommands
    Implements IExtensionApplication

    ''' <summary>
    ''' The dialog result changes nothing here, because OK and any other result both end the
    ''' command, so any effect of the dialog lies inside CheckSettingsForm itself.
    ''' </summary>
    <CommandMethod("jcsz")> Public Sub jcsz()
        Dim frm As CheckSettingsForm = New CheckSettingsForm()
        If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frm) = DialogResult.OK Then
            Return
        End If
    End Sub
    '重复数据检查
    <CommandMethod("sjcfjc")> Public Sub sjcfjc()
        Dim db As Database = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim x, y, h As Double
        Dim stlayer As String
        Dim blkname As String
        Dim ctm As Long
        Dim strsql As String
        Dim myCmd As OleDbCommand
        ' An empty SurveyDbPath stops the command before any connection or file is opened.
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!")
            Return
        End If
        Dim oledbjj = New OleDbConnection
        Dim jj As DataSet = New DataSet
        oledbjj.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + SurveyDbPath
        ' The ACE 12.0 provider is tried first and Jet 4.0 second; if both fail, the command
        ' returns with no message.
        Try
            oledbjj.Open()
        Catch
            oledbjj.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + SurveyDbPath
            Try
                oledbjj.Open()
            Catch
                Return
            End Try

        End Try
        Dim oledberr = New OleDbConnection
        Dim err As DataSet = New DataSet
        ' error.mdb is looked for under syspath\gxsystem; if neither provider opens it, the survey
        ' connection that is already open is closed before returning.
        oledberr.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + syspath + "\gxsystem\error.mdb"
        Try
            oledberr.Open()
        Catch
            oledberr.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + syspath + "\gxsystem\error.mdb"
            Try
                oledberr.Open()
            Catch
                oledbjj.Close()
                Return
            End Try

        End Try
        Try
            ' Only err rows of type 重复数据 are deleted, so rows written by other checks stay; a
            ' failure here is shown but the check still continues.
            strsql = "delete * from err where errtype='重复数据'"
            myCmd = New OleDbCommand(strsql, oledberr)
            myCmd.ExecuteNonQuery()
        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try
        '检查管线
        Dim ddstr1 As String
        ' The first subquery keeps gxbh values that occur more than once, and the second keeps the
        ' highest id of each such group, so one row per duplicated gxbh comes back: with ids 4, 7
        ' and 9 sharing a gxbh, only the row with id 9 gives its qdh and zdh.
        ddstr1 = "select qdh,zdh from line where gxbh in (select gxbh from line group by gxbh " & _
         "having count(gxbh)>1) and id in (select max(id) from line group by gxbh " & _
         "having count(gxbh)>1) order by type,Pxdh,ID"
        Dim gxjcda As New OleDbDataAdapter(ddstr1, oledbjj)
        Dim gxjcds As New DataSet
        Try
            gxjcda.Fill(gxjcds)
        Catch ex As System.Exception
            MsgBox(ex.Message)
            oledbjj.Close()
            oledberr.Close()
            Return
        End Try
        ' This counts duplicated gxbh groups, not every duplicated row.
        Dim gxctm As Long = gxjcds.Tables(0).Rows.Count
        '检查控制点
        Dim ddstr2 As String
        ' Unlike the line query, every copy of a repeated dh is returned, ordered by DH then ID so
        ' the copies stay together; each copy gets its own log line, err row and drawing marker.
        ddstr2 = "select * from zb where dh in (select dh from zb group by dh having count(dh)>1) order by DH,ID"
        Dim zdjcda As New OleDbDataAdapter(ddstr2, oledbjj)
        Dim zdjcds As New DataSet
        Try
            zdjcda.Fill(zdjcds)
        Catch ex As System.Exception
            MsgBox(ex.Message)
            oledbjj.Close()
            oledberr.Close()
            Return
        End Try
        ctm = zdjcds.Tables(0).Rows.Count
        '检查管线点
        Dim ddstr3 As String
        ' Only the point number and its count are read, so each repeated Point dh is reported once
        ' and has no coordinates.
        ddstr3 = "SELECT [dh],Count(*) AS c FROM Point GROUP BY [dh] HAVING Count(*) >1"

        Dim gxdjcda As New OleDbDataAdapter(ddstr3, oledbjj)
        Dim gxdjcds As New DataSet
        Try
            gxdjcda.Fill(gxdjcds)
        Catch ex As System.Exception
            MsgBox(ex.Message)
            oledbjj.Close()
            oledberr.Close()
            Return
        End Try
        Dim gxdctm As Long = gxdjcds.Tables(0).Rows.Count
        Dim pm As New ProgressMeter
        Try
            pm.Start("管线检查")
            ' The limit is the sum of the three counts, and each loop step calls MeterProgress
            ' once; errors while starting the meter are ignored.
            pm.SetLimit(gxctm + ctm + gxdctm)
            System.Windows.Forms.Application.DoEvents()
        Catch ex As System.Exception
        End Try
        Dim dh As String = ""
        Dim zdh As String = ""
        ' ys carries across all three loops, so IID numbers run on: two line hits and one Point
        ' hit give 001, 002 and 003, and the first zb row then gets 004.
        Dim ys As Integer = 0
        Try
            Try
                ' File number 1 is opened for appending and gets a timestamp header; the Finally
                ' block writes the closing timestamp and closes it. If opening fails, the error is
                ' swallowed and the check goes on.
                FileOpen(1, datamulu + "\重复数据检查.txt", Microsoft.VisualBasic.OpenMode.Append)
                PrintLine(1, "")
                PrintLine(1, "**********" + DateTime.Now.ToString + "*********")
            Catch ex As System.Exception
            End Try
            Try
                ' Only AutoCAD runtime exceptions are caught around this loop and the next one;
                ' any other exception skips the rest of the work and is shown by the outer Catch.
                For i As Integer = 0 To gxctm - 1
                    dh = gxjcds.Tables(0).Rows(i)("qdh").ToString
                    zdh = gxjcds.Tables(0).Rows(i)("zdh").ToString
                    ys = ys + 1
                    WriteCheckLog(ys & " 点号 " & dh & " -> " & zdh & " 管线记录重复")
                    Try
                        Dim istr As String = "管线记录重复数据"
                        Dim todbstr As String = "重复数据"
                        strsql = "insert into err (Errtype,IID,QDH,STRERR) values(?,?,?,?)"
                        myCmd = New OleDbCommand(strsql, oledberr)
                        myCmd.Parameters.AddWithValue("@Errtype", todbstr)
                        ' The "000" format pads to at least three digits, and larger counts are
                        ' not cut, so 1234 stays 1234.
                        myCmd.Parameters.AddWithValue("@IID", Format(ys, "000"))
                        ' For line hits QDH holds both ends as "qdh -> zdh", while Point and zb
                        ' hits store only dh.
                        myCmd.Parameters.AddWithValue("@QDH", dh & " -> " & zdh)
                        myCmd.Parameters.AddWithValue("@STRERR", istr)

                        myCmd.ExecuteNonQuery()
                    Catch ex As System.Exception
                    End Try

                    pm.MeterProgress()
                Next
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            End Try
            Try
                For i As Integer = 0 To gxdctm - 1
                    dh = gxdjcds.Tables(0).Rows(i)("dh").ToString
                    ys = ys + 1
                    WriteCheckLog(ys & " 点号 " & dh & " 管线点记录重复")
                    Try
                        Dim istr As String = "管线点记录重复数据"
                        Dim todbstr As String = "重复数据"
                        strsql = "insert into err (Errtype,IID,QDH,STRERR) values(?,?,?,?)"
                        myCmd = New OleDbCommand(strsql, oledberr)
                        myCmd.Parameters.AddWithValue("@Errtype", todbstr)
                        myCmd.Parameters.AddWithValue("@IID", Format(ys, "000"))
                        myCmd.Parameters.AddWithValue("@QDH", dh)
                        myCmd.Parameters.AddWithValue("@STRERR", istr)

                        myCmd.ExecuteNonQuery()
                    Catch ex As System.Exception
                    End Try

                    pm.MeterProgress()
                Next
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            End Try

            '设置图层
            stlayer = "ZBCF"
            Dim layname As String = "ZBCF"
            Try
                ' ZBCF is created in white; a failure is shown, but the loop still runs, and the
                ' drawing step below then fails on its own.
                createlayer(stlayer, 255, 255, 255)

            Catch ex As System.Exception
                MsgBox(ex.Message)
            End Try
            Dim zbs As String = ""
            For i As Integer = 0 To ctm - 1
                Try
                    Try
                        dh = zdjcds.Tables(0).Rows(i)("dh").ToString
                        ' y, x and h each come from the row, 0 where it is null, not the previous
                        ' row's value. The block and label are then placed there.
                        y = 0 : x = 0 : h = 0
                        If Not IsDBNull(zdjcds.Tables(0).Rows(i)("y")) Then y = zdjcds.Tables(0).Rows(i)("y")
                        If Not IsDBNull(zdjcds.Tables(0).Rows(i)("x")) Then x = zdjcds.Tables(0).Rows(i)("x")
                        If Not IsDBNull(zdjcds.Tables(0).Rows(i)("h")) Then h = zdjcds.Tables(0).Rows(i)("h")
                        ' zbs keeps the coordinates in y,x,h order and becomes STRERR of the err
                        ' row.
                        zbs = y & "," & x & "," & h
                        ys = ys + 1
                        WriteCheckLog(ys & " 点号 " & dh & " -> " & zbs & " 坐标重复点号")


                    Catch ex As System.Exception
                        MsgBox(ex.Message)
                    End Try
                    Try
                        ' Each row opens a short transaction that makes ZBCF the current layer and
                        ' commits before Insertblockref and addtext run; ZBCF stays current after
                        ' the command ends.
                        Dim tm As Transaction = db.TransactionManager.StartTransaction
                        Using (tm)
                            Dim acLyrTbl As LayerTable
                            acLyrTbl = tm.GetObject(db.LayerTableId, OpenMode.ForWrite)

                            Dim acLyrTblRec As LayerTableRecord = New LayerTableRecord

                            acLyrTblRec = tm.GetObject(acLyrTbl(layname), OpenMode.ForWrite)
                            db.Clayer = acLyrTblRec.ObjectId
                            tm.Commit()
                        End Using
                        ' The row's y goes into the drawing X and its x into the drawing Y.
                        Dim ptz As New Point3d(y, x, h)
                        blkname = ""
                        ' blkname is cleared just before this test, so the marker is always block
                        ' C_TGKZD at scale 0.5 and rotation 0, labelled dh plus _重号.
                        If blkname = "" Then
                            blkname = "C_TGKZD"
                        End If
                        Dim sle As Scale3d = New Scale3d(0.5, 0.5, 0.5)
                        Call Insertblockref(blkname, ptz, sle, 0)
                        addtext(ptz, dh & "_重号", 1.0, 0)
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    End Try
                    ' This insert has its own Try, so the err row is still written when drawing
                    ' the marker failed.
                    Try
                        Dim todbstr As String = "重复数据"
                        strsql = "insert into err (Errtype,IID,QDH,STRERR) values(?,?,?,?)"
                        myCmd = New OleDbCommand(strsql, oledberr)
                        myCmd.Parameters.AddWithValue("@Errtype", todbstr)
                        myCmd.Parameters.AddWithValue("@IID", Format(ys, "000"))
                        myCmd.Parameters.AddWithValue("@QDH", dh)
                        myCmd.Parameters.AddWithValue("@STRERR", zbs)

                        myCmd.ExecuteNonQuery()
                    Catch ex As System.Exception
                    End Try

                Catch ex As System.Exception
                End Try
                ' The meter advances even when the row failed, which keeps the count in line with
                ' the limit set above.
                pm.MeterProgress()
            Next

            Try
                gxjcds.Clear()
                gxjcda.Dispose()
                zdjcds.Clear()
                zdjcda.Dispose()
            Catch ex As System.Exception
            End Try


            ' The connections are closed again in Finally; calling Close on a closed
            ' OleDbConnection does nothing.
            Try
                oledbjj.Close()
                oledberr.Close()
            Catch ex As System.Exception
            End Try
        Catch ex As System.Exception
            MsgBox(ex.Message)
        Finally
            ' The earlier Return paths run before this Try, so this Finally only runs once the log
            ' file has been attempted.
            Try
                PrintLine(1, "**********" + DateTime.Now.ToString + "*********")
                FileClose(1)
            Catch ex As System.Exception
            End Try
            Try
                oledbjj.Close()
                oledberr.Close()
            Catch ex As System.Exception
            End Try
            Try
                pm.Stop()
            Catch ex As System.Exception
            End Try
            Try
                ed.WriteMessage("管线检查完成!" + Environment.NewLine)
            Catch ex As System.Exception
            End Try
            Try
                ' Only when ComprehensiveCheckFlag is "N" is DuplicateCheckText set and _xsjcck
                ' queued; SendStringToExecute runs it after this command returns.
                If ComprehensiveCheckFlag = "N" Then
                    DuplicateCheckText = "重复数据检查"
                    Dim doc2 As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                    doc2.SendStringToExecute("_xsjcck ", True, False, True)
                End If
            Catch ex As System.Exception
            End Try
        End Try
        ' Pending window messages are handled before the command returns.
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
