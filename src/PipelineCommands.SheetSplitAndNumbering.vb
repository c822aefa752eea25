Partial Public Class PipelineCommands

    ''' <summary>
    ''' 图形分幅 (menu "_gxff _gxffzs"): writes, for each distinct Point.MapCode, the entities in or
    ''' crossing its 500 m square to datamulu\MapCode.dwg, the sheet gxffzs then opens and finishes.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("gxff")> _
    Public Sub gxff()
        Dim cn As System.Data.OleDb.OleDbConnection = OpenAccessFile(SurveyDbPath)
        If cn Is Nothing Then MsgBox("没有连接数据库!") : Exit Sub
        Dim ds As New System.Data.DataSet
        Call New System.Data.OleDb.OleDbDataAdapter("select distinct mapcode from point", cn).Fill(ds)
        cn.Close()
        Dim db As Autodesk.AutoCAD.DatabaseServices.Database = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase
        Dim ed As Autodesk.AutoCAD.EditorInput.Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        ' The crossing selection sees only what is in view, as in gxffzs.
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acadapp.ZoomExtents()
        Try
            For Each r As System.Data.DataRow In ds.Tables(0).Rows
                Dim code As String = r("mapcode").ToString
                If code <> "" Then
                    ' The square exactly as gxffzs computes tfxx (PipelineCommands.SheetFinishing.vb).
                    Dim x As Long = (CLng(Left(code, 3)) + 160) * 500, y As Long = (CLng(Right(code, 2)) + 16) * 500
                    copyent(New Autodesk.AutoCAD.Geometry.Point3d(x, y, 0), New Autodesk.AutoCAD.Geometry.Point3d(x + 500, y + 500, 0), db, ed, datamulu & "\" & code & ".dwg")
                End If
            Next
            ed.WriteMessage(vbLf & "图形分幅完毕")
        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' 管线点线正式编号, on the open project: Point Exp_No from DH as zshtoybh builds it
    ''' (PipelineCommands.CoordinateExportTools.vb), Line S_Point/E_Point from the Exp_No of its qdh/zdh points, Gxbh,
    ''' Lno as the GXLine classes build it, Gxzsbh = Lno. DH, qdh, zdh and Pxdh stay.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("bzzsdxh")> _
    Public Sub bzzsdxh()
        Dim cn As System.Data.OleDb.OleDbConnection = OpenAccessFile(SurveyDbPath)
        If cn Is Nothing Then MsgBox("没有连接数据库!") : Exit Sub
        Try
            ' Exp_No = the first two characters of DH, ProjectCode, the number after them as six
            ' digits ("JS12" gives "JS2016B00801000012"); a DH whose tail is not a number gets none.
            Dim pts As New System.Data.DataTable
            Call New System.Data.OleDb.OleDbDataAdapter("select ID,DH from Point", cn).Fill(pts)
            For Each r As System.Data.DataRow In pts.Rows
                Dim dh As String = r("DH").ToString
                If IsNumeric(Mid(dh, 3)) Then
                    Dim cmd As New System.Data.OleDb.OleDbCommand("update Point set Exp_No = ? where ID = ?", cn)
                    cmd.Parameters.AddWithValue("@Exp_No", Left(dh, 2) & ProjectCode & CLng(Mid(dh, 3)).ToString("000000"))
                    cmd.Parameters.AddWithValue("@ID", r("ID"))
                    cmd.ExecuteNonQuery()
                End If
            Next
            For Each s As String In New String() {"update line,point set line.S_Point = point.Exp_No where line.qdh =point.dh", _
                "update line,point set line.E_Point = point.Exp_No where line.zdh =point.dh", "update line set Gxbh = [qdh] & [zdh]"}
                Call New System.Data.OleDb.OleDbCommand(s, cn).ExecuteNonQuery()
            Next
            ' Lno = Type & Prj_No & the last six characters of S_Point and of E_Point, only when both
            ' are longer than six (GXLine.TXLineInsert.GYLineProperties.vb); otherwise Lno stays.
            Dim lines As New System.Data.DataTable
            Call New System.Data.OleDb.OleDbDataAdapter("select ID,Type,Prj_No,S_Point,E_Point from Line", cn).Fill(lines)
            For Each r As System.Data.DataRow In lines.Rows
                Dim sp As String = r("S_Point").ToString, ep As String = r("E_Point").ToString
                If sp.Length > 6 And ep.Length > 6 Then
                    Dim cmd As New System.Data.OleDb.OleDbCommand("update Line set Lno = ? where ID = ?", cn)
                    cmd.Parameters.AddWithValue("@Lno", r("Type").ToString & r("Prj_No").ToString & Right(sp, 6) & Right(ep, 6))
                    cmd.Parameters.AddWithValue("@ID", r("ID"))
                    cmd.ExecuteNonQuery()
                End If
            Next
            Call New System.Data.OleDb.OleDbCommand("update Line set Gxzsbh = [Lno]", cn).ExecuteNonQuery()
            MsgBox("管线点线正式编号完毕")
        Catch ex As System.Exception
            MsgBox(ex.Message)
        Finally
            cn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' 管线点线连接码: gxct reads ljm as a whole number (序号) into each entity: Point rows are
    ''' numbered 1, 2, ... and Line rows 1, 2, ..., each in order of ID.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("bzdxljm")> _
    Public Sub bzdxljm()
        Dim cn As System.Data.OleDb.OleDbConnection = OpenAccessFile(SurveyDbPath)
        If cn Is Nothing Then MsgBox("没有连接数据库!") : Exit Sub
        Try
            Dim pts As New System.Data.DataTable, lines As New System.Data.DataTable
            Call New System.Data.OleDb.OleDbDataAdapter("select ID from Point order by ID", cn).Fill(pts)
            Call New System.Data.OleDb.OleDbDataAdapter("select ID from Line order by ID", cn).Fill(lines)
            For Each t As System.Data.DataTable In New System.Data.DataTable() {pts, lines}
                For Each r As System.Data.DataRow In t.Rows
                    Dim cmd As New System.Data.OleDb.OleDbCommand("update " & If(t Is pts, "Point", "Line") & " set ljm = ? where ID = ?", cn)
                    cmd.Parameters.AddWithValue("@ljm", t.Rows.IndexOf(r) + 1)
                    cmd.Parameters.AddWithValue("@ID", r("ID"))
                    cmd.ExecuteNonQuery()
                Next
            Next
            MsgBox("管线点线连接码完毕")
        Catch ex As System.Exception
            MsgBox(ex.Message)
        Finally
            cn.Close()
        End Try
    End Sub

    ' An Access file opened as gxffzs opens the project: ACE, then Jet; Nothing when no path is given or
    ' neither opens.
    Friend Shared Function OpenAccessFile(path As String) As System.Data.OleDb.OleDbConnection
        If path = "" Then Return Nothing
        Dim cn As New System.Data.OleDb.OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & path)
        Try
            cn.Open()
        Catch
            cn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & path
            Try
                cn.Open()
            Catch
                Return Nothing
            End Try
        End Try
        Return cn
    End Function
End Class
