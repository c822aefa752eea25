' Trims a copy of a survey Access database to a polygon drawn in AutoCAD, and edits one field of
' the point or line records inside such a polygon. The xgfwsj command reads the vertices of one
' selected polyline into a closed list of two-value arrays, shows ModifyAttributesForm, and on OK
' calls UpdateRegionFieldValues against the database at SurveyDbPath. CutData1 and
' UpdateRegionFieldValues both narrow records in SQL with the polygon's bounding box first, then
' test each remaining record with Point_Rgn or Line_Rgn. Both open their OLE DB connections by
' trying one of the Jet and ACE providers and then the other.
Imports System.Text
Imports System.Data.OleDb

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

Partial Public Class PipelineCommands
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    ''' <summary>
    ''' Builds at saveName a copy of sjk that keeps only data near the polygon pointList1. con1
    ''' reads the source and con2 edits the copy. Points and lines are deleted from the copy in
    ''' stages. Then every point that a kept line still names in qdh or zdh, but that the copy no
    ''' longer has, is copied back from the source.
    ''' </summary>
    Private Sub CutData1(ByVal pointList1 As List(Of Double()), ByVal saveName As String, ByVal sjk As String)
        ' The copy is made before any connection opens. If both providers fail below, the method
        ' exits and leaves an untrimmed copy at saveName.
        ' At least three vertices are needed to form a region.
        If pointList1.Count < 3 Then Exit Sub
        System.IO.File.Copy(sjk, saveName, True) '复制文件
        Dim cmd As OleDbCommand
        Dim conStr1 As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + sjk

        Dim con1 As OleDbConnection = New OleDbConnection
        con1.ConnectionString = conStr1
        Try
            con1.Open()
        Catch
            conStr1 = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sjk
            con1.ConnectionString = conStr1
            Try
                con1.Open()
            Catch
                Exit Sub
            End Try
        End Try

        Dim conStr2 As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + saveName
        Dim con2 As OleDbConnection = New OleDbConnection
        con2.ConnectionString = conStr2
        Try
            con2.Open()
        Catch
            conStr2 = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & saveName
            con2.ConnectionString = conStr2
            Try
                con2.Open()
            Catch
                Exit Sub
            End Try
        End Try

        ' Bounding box of the polygon, taken from element 0 and element 1 of each vertex. For
        ' example, vertices (10,20), (30,5) and (15,40) give minX=10, maxX=30, minY=5 and maxY=40.
        Dim maxX, minX, maxY, minY As Double
        maxX = pointList1(0)(0) : minX = pointList1(0)(0)
        maxY = pointList1(0)(1) : minY = pointList1(0)(1)

        For i As Integer = 0 To pointList1.Count - 1
            Dim x As Double = pointList1(i)(0)
            Dim y As Double = pointList1(i)(1)

            If x > maxX Then maxX = x
            If x < minX Then minX = x

            If y > maxY Then maxY = y
            If y < minY Then minY = y
        Next
        ' "maxX-startx<0" means startx>maxX, so each bracket is true when that endpoint lies
        ' outside the box on any side. A line matches only when both endpoints are outside. With
        ' the box above, a line from (35,10) to (12,50) matches: the start has X>30 and the end
        ' has Y>40.
        Dim strwh As String = "(" + CStr(maxX) + "-startx<0 or startx-" + CStr(minX) + "<0 or " + _
            CStr(maxY) + "-starty<0 or starty-" + CStr(minY) + "<0) and (" + CStr(maxX) + "-endx<0 " + _
            "or endx-" + CStr(minX) + "<0 or " + CStr(maxY) + "-endy<0 or endy-" + CStr(minY) + "<0)"

        ' Matches any point outside the box. With the box above, X=35 matches because 30-35<0, and
        ' (12,20) does not match.
        Dim strwh2 As String = CStr(maxX) + "-X<0 or X-" + CStr(minX) + "<0 or " + CStr(maxY) + "-Y<0 or Y-" + CStr(minY) + "<0"
        Dim sqlstr As String

        ' Points go first and may include endpoints of lines that survive. Those endpoints are
        ' restored by the insert near the end of the method.
        sqlstr = "delete * from Point where " + strwh2
        cmd = New OleDbCommand(sqlstr, con2)
        cmd.ExecuteNonQuery()

        sqlstr = "delete * from Line where " + strwh
        cmd = New OleDbCommand(sqlstr, con2)
        cmd.ExecuteNonQuery()

        '剪掉可以删除的线
        Dim da2 As OleDbDataAdapter = New OleDbDataAdapter("select * from Line", con2)
        Dim dt2 As System.Data.DataTable = New System.Data.DataTable
        da2.Fill(dt2)

        Dim qdh, zdh As String
        Dim startx, starty, endx, endy As Double
        ' Each line left after the box filter is tested against the polygon with Line_Rgn. A line
        ' that fails loses its own row and both endpoint rows, matched on dh. A point shared with
        ' a kept line can be removed here too, and the repair step further down covers that case.
        For i As Integer = 0 To dt2.Rows.Count - 1
            qdh = dt2.Rows(i)("qdh").ToString
            zdh = dt2.Rows(i)("zdh").ToString
            startx = Convert.ToDouble(dt2.Rows(i)("startx")) : starty = Convert.ToDouble(dt2.Rows(i)("starty"))
            endx = Convert.ToDouble(dt2.Rows(i)("endx")) : endy = Convert.ToDouble(dt2.Rows(i)("endy"))
            If Not Line_Rgn(startx, starty, endx, endy, pointList1) Then
                sqlstr = "delete * from point where dh =?"
                cmd = New OleDbCommand(sqlstr, con2)
                cmd.Parameters.AddWithValue("@dh", qdh)
                cmd.ExecuteNonQuery()
                sqlstr = "delete * from point where dh =?"
                cmd = New OleDbCommand(sqlstr, con2)
                cmd.Parameters.AddWithValue("@dh", zdh)
                cmd.ExecuteNonQuery()
                sqlstr = "delete * from Line where qdh =? and zdh =?"
                cmd = New OleDbCommand(sqlstr, con2)
                cmd.Parameters.AddWithValue("@qdh", qdh)
                cmd.Parameters.AddWithValue("@zdh", zdh)
                cmd.ExecuteNonQuery()
            End If
        Next

        Dim sf As StringBuilder = New StringBuilder

        sqlstr = "Select top 1 * from Point"
        Dim da1 As OleDbDataAdapter = New OleDbDataAdapter(sqlstr, con1)
        Dim dt1 As System.Data.DataTable = New System.Data.DataTable

        da1.Fill(dt1)
        For i As Integer = 0 To dt1.Columns.Count - 1
            Dim columnName As String = dt1.Columns(i).ColumnName
            If columnName.ToUpper = "ID" Then Continue For

            sf.Append("[" + columnName + "],")
        Next
        sf.Length -= 1

        Dim listBH As IList(Of String) = New List(Of String)
        Dim sf2 As StringBuilder = New StringBuilder
        ' The left join with the null test finds lines in the copy whose qdh has no matching
        ' point. Each distinct number goes into listBH, and one "?" is added to sf2 for it.
        sqlstr = "select Line.* from line left join point b on line.qdh =b.dh  where b.ID is null"

        da2 = New OleDbDataAdapter(sqlstr, con2)
        dt2 = New System.Data.DataTable
        da2.Fill(dt2)
        Dim dh As String
        For i As Integer = 0 To dt2.Rows.Count - 1
            dh = dt2.Rows(i)("qdh").ToString
            If Not listBH.Contains(dh) Then
                listBH.Add(dh)
                sf2.Append("?,")
            End If
        Next

        ' Same check for zdh. It shares listBH, so a number missing at both ends of one or more
        ' lines is listed and bound only once.
        sqlstr = "select Line.* from line left join point b on line.zdh =b.dh  where b.ID is null"

        da2 = New OleDbDataAdapter(sqlstr, con2)
        dt2 = New System.Data.DataTable
        da2.Fill(dt2)
        Dim dh2 As String
        For i As Integer = 0 To dt2.Rows.Count - 1
            dh2 = dt2.Rows(i)("zdh").ToString
            If Not listBH.Contains(dh2) Then
                listBH.Add(dh2)
                sf2.Append("?,")
            End If
        Next
        ' Runs only when some endpoint is missing. Otherwise sf2 is empty and an "in ()" clause
        ' would be built.
        If listBH.Count > 0 Then
            sf2.Length -= 1
            Try
                ' This runs on the source connection and copies the missing point rows into the
                ' Point table of the copy through IN '...'. The placeholders are positional, so
                ' parameters are added in listBH order. A failure closes both connections and
                ' is passed to the caller.
                sqlstr = "Insert into point(" + sf.ToString + ") in '" + saveName + "' select " + sf.ToString + _
                       " from point where dh in (" + sf2.ToString + ")"
                cmd = New OleDbCommand(sqlstr, con1)
                For Each bh As String In listBH
                    cmd.Parameters.AddWithValue("@dh", bh)
                Next
                cmd.ExecuteNonQuery()
            Catch
                con2.Close()
                con1.Close()
                Throw
            End Try
        End If

        ' Errors on closing are ignored, so the method still ends normally.
        Try
            con2.Close()
        Catch

        End Try
        Try
            con1.Close()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The command xgfwsj edits the field values of points or lines lying inside one selected
    ''' polyline.
    ''' </summary>
    <CommandMethod("xgfwsj")> _
    Public Sub xgfwsj() '修改范围数据
        ' Any later runtime error, including one raised by UpdateRegionFieldValues, continues at
        ' the next statement. Err is only inspected after the update call.
        On Error Resume Next
        If SurveyDbPath = "" Then MsgBox("没有连接数据库!") : Exit Sub

        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim res As PromptSelectionResult
        Dim Psoptions As PromptSelectionOptions
        Dim pline As Polyline
        Dim sf As Integer
        Dim objIDs
        Dim aId As ObjectId
        Dim strType As String

        Dim pointList1 As List(Of Double()) = New List(Of Double())
        Psoptions = New PromptSelectionOptions
        Psoptions.MessageForAdding = "请选择对象"
        res = ed.GetSelection(Psoptions) '选择对象 
        sf = 0
        If res.Status = PromptStatus.OK Then
            Dim sset As SelectionSet = res.Value

            If sset.Count > 1 Then MsgBox("请选择单个多段线！") : Exit Sub
            objIDs = sset.GetObjectIds()
            Using trans As Transaction = db.TransactionManager.StartTransaction()
                For Each aId In objIDs
                    Dim ent As Entity = trans.GetObject(aId, OpenMode.ForRead)
                    strType = ent.GetType().Name
                    If strType = "Polyline" Then
                        sf += 1
                        pline = trans.GetObject(aId, OpenMode.ForRead)

                        Dim vertexCount As Integer = pline.NumberOfVertices
                        Dim pt As Point2d
                        Dim i As Integer
                        Dim outputArray() As Double
                        For i = 0 To vertexCount - 1
                            pt = pline.GetPoint2dAt(i)
                            ' Each vertex is stored as {Y, X} of the drawing. In
                            ' UpdateRegionFieldValues, element 0 is compared with the database X
                            ' column, so drawing Y is matched against X.
                            outputArray = New Double() {pt.Coordinate(1), pt.Coordinate(0)}
                            pointList1.Add(outputArray)
                        Next
                    End If
                Next
                ' Closes the ring by appending the first vertex again, as the same array. A
                ' triangle gives four entries.
                pointList1.Add(pointList1(0))
            End Using
        End If

        ' More than three entries means at least three vertices plus the closing copy.
        If pointList1.Count > 3 Then

            Dim subFM As ModifyAttributesForm = New ModifyAttributesForm
            subFM.pointlist1 = pointList1
            If subFM.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                Err.Clear()
                UpdateRegionFieldValues(pointList1)
                If Err.Number <> 0 Then MsgBox(Err.Description) : Exit Sub
                MsgBox("修改完毕！")
                Exit Sub
            End If
        Else
            MsgBox("多段线不符合规范!")
        End If
    End Sub

    ''' <summary>
    ''' Sets one field on every Point or Line record whose geometry falls inside pointlist1. It uses
    ''' a box query first and then an exact Point_Rgn or Line_Rgn test per record, with the same
    ''' bounding box as CutData1. Records are matched by dh for points, and by the qdh and zdh pair
    ''' for lines.
    ''' </summary>
    Public Sub UpdateRegionFieldValues(ByVal pointlist1 As List(Of Double()))
        Dim maxX, minX, maxY, minY As Double
        maxX = pointlist1(0)(0) : minX = pointlist1(0)(0)
        maxY = pointlist1(0)(1) : minY = pointlist1(0)(1)

        For i As Integer = 0 To pointlist1.Count - 1
            Dim x As Double = pointlist1(i)(0)
            Dim y As Double = pointlist1(i)(1)

            If x > maxX Then maxX = x
            If x < minX Then minX = x

            If y > maxY Then maxY = y
            If y < minY Then minY = y
        Next

        Dim cmd As OleDbCommand
        ' ACE is tried first here, the reverse of CutData1. If both providers fail, the method
        ' returns without changing anything and without raising an error.
        Dim conStr As String = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + SurveyDbPath
        Dim con As OleDbConnection = New OleDbConnection
        con.ConnectionString = conStr
        Try
            con.Open()
        Catch
            conStr = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + SurveyDbPath
            con.ConnectionString = conStr
            Try
                con.Open()
            Catch
                Exit Sub
            End Try
        End Try
        Dim sqlstr As String
        ' isPoint chooses the Point table or the Line table. In both branches the column comes
        ' from GetFieldName(aliasName), and the new value is value.
        If isPoint Then
            Dim fieldName As String = GetFieldName(aliasName)
            ' Both bounds are inclusive. With minX=10 and maxX=30, a point at X=30 is still read
            ' and then tested by Point_Rgn.
            sqlstr = "select * from Point where X>=" + CStr(minX) + " and X<= " + CStr(maxX) + " and Y>= " + CStr(minY) + " and Y<= " + CStr(maxY)
            Dim da1 As OleDbDataAdapter = New OleDbDataAdapter(sqlstr, con)
            Dim dt1 As System.Data.DataTable = New System.Data.DataTable
            da1.Fill(dt1)
            Dim dh As String, x, y As Double
            For i As Integer = 0 To dt1.Rows.Count - 1
                y = Convert.ToDouble(dt1.Rows(i)("Y")) : x = Convert.ToDouble(dt1.Rows(i)("X"))
                ' The box keeps points in the polygon's corners outside the shape, so Point_Rgn
                ' decides which rows are updated.
                If Point_Rgn(x, y, pointlist1) Then
                    dh = dt1.Rows(i)("dh").ToString
                    '需要更新的
                    Try
                        sqlstr = "update Point set [" + fieldName + "]=? where dh = ?"
                        cmd = New OleDbCommand(sqlstr, con)
                        ' The value is first passed as it is. If the column rejects it, the update
                        ' is retried as a Double for numeric fields. If that also fails, the
                        ' connection is closed and the error is passed to the caller.
                        cmd.Parameters.AddWithValue("@value", value)
                        cmd.Parameters.AddWithValue("@dh", dh)
                        cmd.ExecuteNonQuery()
                    Catch
                        Try
                            sqlstr = "update Point set [" + fieldName + "]=? where dh = ?"
                            cmd = New OleDbCommand(sqlstr, con)
                            cmd.Parameters.AddWithValue("@value", CDbl(value))
                            cmd.Parameters.AddWithValue("@dh", dh)
                            cmd.ExecuteNonQuery()
                        Catch
                            con.Close()
                            Throw
                        End Try
                    End Try

                End If
            Next
        Else
            Dim fieldName As String = GetFieldName(aliasName)
            ' A line is read when either endpoint lies inside the box, and Line_Rgn then decides.
            ' This differs from CutData1, where a line is dropped in SQL only when both endpoints
            ' are outside.
            sqlstr = "select * from Line where (startx >=" + CStr(minX) + " and startx <= " + CStr(maxX) + " and starty >= " + CStr(minY) + " and starty <= " + CStr(maxY) + ") or (endx >=" + _
                CStr(minX) + " and endx <= " + CStr(maxX) + " and endy >= " + CStr(minY) + " and endy <= " + CStr(maxY) + ")"
            Dim da1 As OleDbDataAdapter = New OleDbDataAdapter(sqlstr, con)
            Dim dt1 As System.Data.DataTable = New System.Data.DataTable
            da1.Fill(dt1)
            Dim qdh, zdh As String, sy, sx, zy, zx As Double
            For i As Integer = 0 To dt1.Rows.Count - 1
                ' sy, sx, zy and zx hold startx, starty, endx and endy, in that order. They are
                ' passed to Line_Rgn in the same order that CutData1 uses.
                sy = Convert.ToDouble(dt1.Rows(i)("startx")) : sx = Convert.ToDouble(dt1.Rows(i)("starty"))
                zy = Convert.ToDouble(dt1.Rows(i)("endx")) : zx = Convert.ToDouble(dt1.Rows(i)("endy"))
                If Line_Rgn(sy, sx, zy, zx, pointlist1) Then
                    qdh = dt1.Rows(i)("qdh").ToString : zdh = dt1.Rows(i)("zdh").ToString
                    '需要更新的
                    Try
                        sqlstr = "update Line set [" + fieldName + "]=? where qdh = ? and zdh =?"
                        cmd = New OleDbCommand(sqlstr, con)
                        ' Same two-step attempt as the point branch: the raw value first, then
                        ' CDbl(value). If both fail, the connection is closed and the error goes
                        ' back to xgfwsj through Err.
                        cmd.Parameters.AddWithValue("@value", value)
                        cmd.Parameters.AddWithValue("@qdh", qdh)
                        cmd.Parameters.AddWithValue("@zdh", zdh)
                        cmd.ExecuteNonQuery()
                    Catch
                        Try

                            sqlstr = "update Line set [" + fieldName + "]=? where qdh = ? and zdh =?"
                            cmd = New OleDbCommand(sqlstr, con)
                            cmd.Parameters.AddWithValue("@value", CDbl(value))
                            cmd.Parameters.AddWithValue("@qdh", qdh)
                            cmd.Parameters.AddWithValue("@zdh", zdh)
                            cmd.ExecuteNonQuery()
                        Catch
                            con.Close()
                            Throw
                        End Try
                    End Try


                End If
            Next

        End If

        ' Close errors are ignored, so a completed update is still reported as done.
        Try
            con.Close()
        Catch

        End Try
    End Sub

End Class
