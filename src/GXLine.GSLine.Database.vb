Imports System.Data.OleDb
Imports System.Text

Partial Public Class GXLine
    Partial Public Class GSLine

        ''' <summary>
        ''' Writes this line back to its two Line rows. The forward row is at FirstRecordId, and the
        ''' reverse row is at EndLineId, which stores the same line with start and end swapped. Both
        ''' IDs must already be set, as Insert leaves them. conn1 holds the Line table and conn2 the
        ''' gxbm code table. The steps run in this order: forward attributes, forward coordinates,
        ''' elevations for both rows, reverse attributes and coordinates, then point names and line
        ''' numbers for both rows.
        ''' </summary>
        Public Sub Update(ByVal conn1 As OleDb.OleDbConnection, ByVal conn2 As OleDb.OleDbConnection)
            Dim cmd As OleDbCommand
            Dim sql As String
            Dim sqlupdate As New StringBuilder
            Dim values As New List(Of Object)
            ' Text fields go through AppendValue, so each "?" in the SET clause gets its value at
            ' the same position in values. Numbers, status, dates and DataSource are written
            ' straight into the text and add no parameter, so placeholder order and list order
            ' stay matched.
            AppendValue(sqlupdate, values, "Type = ?,", Me.Type)
            AppendValue(sqlupdate, values, "qdh = ?,", Me.StartHoleNo)
            sqlupdate.Append("S_Deep = " & Me.S_Deep & ",")
            AppendValue(sqlupdate, values, "zdh = ?,", Me.EndHoleNo)
            sqlupdate.Append("E_Deep = " & Me.E_Deep & ",")
            AppendValue(sqlupdate, values, "PSize = ?,", Me.PSize)
            AppendValue(sqlupdate, values, "EmBed = ?,", Me.EmbedMode)
            AppendValue(sqlupdate, values, "Material = ?,", Me.Material)
            sqlupdate.Append("ServiceLife = " & Me.ServiceLife & ",")
            AppendValue(sqlupdate, values, "Address = ?,", Me.Address)
            AppendValue(sqlupdate, values, "[Note] = ?,", Me.Note)
            AppendValue(sqlupdate, values, "Interface = ?,", Me.Interface)
            sqlupdate.Append("status = '" + Me.status.ToString + "',")
            ' A date equal to Date.MinValue counts as unset and is written as Null. Any other date
            ' is quoted in its long date form.
            sqlupdate.Append("MDate = " + If(Me.MDate = Date.MinValue, "Null", "'" + Me.MDate.ToLongDateString + "'") + ",")
            sqlupdate.Append("SDate = " + If(Me.SDate = Date.MinValue, "Null", "'" + Me.SDate.ToLongDateString + "'") + ",")
            AppendValue(sqlupdate, values, "Belong = ?,", Me.Belong)
            AppendValue(sqlupdate, values, "SUnit = ?,", Me.SUnit)
            AppendValue(sqlupdate, values, "Operator = ?,", Me.Operator)
            sqlupdate.Append("DataSource = '" + Me.DataSource.ToString + "',")
            AppendValue(sqlupdate, values, "LLong = ?,", Me.LLong)
            AppendValue(sqlupdate, values, "SType = ?,", Me.SType)
            AppendValue(sqlupdate, values, "Plan = ?,", Me.Plan)
            ' Looks up the code for this Type in gxbm on conn2. When several rows match, the first
            ' one returned wins. When none match, Code is written as an empty string. The same
            ' sqlcode is reused for the reverse row below.
            Dim sqlcode As String = ""
            Dim sqlcode1 As String
            sqlcode1 = "select * from gxbm where GXZL = ?"
            ' Fill opens conn2 itself if it is closed and closes it again afterwards.
            Dim da1 As New OleDbDataAdapter(NewCommand(sqlcode1, conn2, Me.Type))
            Dim dt1 As New DataTable
            da1.Fill(dt1)
            If dt1.Rows.Count > 0 Then
                sqlcode = dt1.Rows(0)("GXBM").ToString
            End If
            AppendValue(sqlupdate, values, "Code = ?,", sqlcode)

            ' Gxbh joins the start hole then the end hole; the reverse row below uses the opposite
            ' order.
            AppendValue(sqlupdate, values, "Gxbh = ?,", Me.StartHoleNo + Me.EndHoleNo)

            Dim gxdl As String = Module1.Getdalei(Me.Type)
            AppendValue(sqlupdate, values, "ZType = ?,", gxdl)
            ' Every fragment ends in a comma, so this drops only the trailing one and the list is
            ' never empty here.
            sqlupdate.Length = sqlupdate.Length - 1
            ' FirstRecordId is joined into the text rather than bound, so it sits outside the
            ' parameter list built above.
            sql = "update Line set " + sqlupdate.ToString + " where ID=" & Me.FirstRecordId

            cmd = NewCommand(sql, conn1, values.ToArray())
            ' conn1 must already be open, because ExecuteNonQuery does not open it, unlike the
            ' Fill call on conn2.
            cmd.ExecuteNonQuery()

            ' Coordinates go in a separate statement, each value in its ToString form.
            sql = "update Line set startx=" + Me.startx.ToString + _
                  ",starty=" + Me.starty.ToString + _
                  ",starth=" + Me.starth.ToString + _
                  ",endx=" + Me.endx.ToString + _
                  ",endy=" + Me.endy.ToString + _
                  ",endh=" + Me.endh.ToString + _
                  " where line.ID=" & Me.FirstRecordId
            cmd = New OleDbCommand(sql, conn1)
            cmd.ExecuteNonQuery()

            ' Derives bottom and crown elevations at each end from the point height (starth or
            ' endh), the depth and the pipe height taken from PSize. Any failure here, such as a
            ' PSize that does not convert to a number, is shown in a message box. The method then
            ' carries on to the reverse row, and the four elevation columns keep their stored
            ' values.
            Try
                If Me.Type <> "" Then
                    Dim line_size As String = Me.PSize
                    Dim line_height As String = "0"
                    Dim startDeep As String = ""
                    Dim endDeep As String = ""
                    Dim line_embed As String = Me.EmbedMode
                    Dim startz As Double = Me.starth
                    Dim endz As Double = Me.endh
                    startDeep = Me.S_Deep.ToString
                    endDeep = Me.E_Deep.ToString
                    Dim startbottom As String = "0"
                    Dim startcrow As String = "0"
                    Dim endbottom As String = "0"
                    Dim endcrow As String = "0"
                    If line_size = "" Then line_size = "0"
                    Dim lin As Integer = 0
                    ' Pipe height is a PSize value divided by 1000. When an "X" appears after the
                    ' first character, only the part after the X is used; otherwise the whole size
                    ' is used. "800X600" gives 0.6, "300" gives 0.3, and an empty PSize counts as
                    ' 0. The search is case-sensitive, so a lowercase "x" falls to the whole-size
                    ' branch, fails to convert and is caught below.
                    lin = line_size.IndexOf("X")
                    If lin > 0 Then
                        line_height = (Convert.ToDouble(line_size.Substring(lin + 1)) / 1000).ToString
                    Else
                        line_height = Convert.ToString(Convert.ToDouble(line_size) / 1000)
                    End If
                    ' For the four listed type codes, and for the three listed embed modes, bottom
                    ' = height - depth and crown = bottom + pipe height. In every other case,
                    ' crown = height - depth and bottom = crown - pipe height. Example for the
                    ' last branch: starth 10.5, S_Deep 1.2 and PSize "300" give crown 9.3 and
                    ' bottom 9.0.
                    If Me.Type = "HS" Or Me.Type = "YS" Or Me.Type = "WS" Or Me.Type = "AS" Then
                        startbottom = Convert.ToString(startz - Convert.ToDouble(startDeep)).Trim
                        startcrow = Convert.ToString(startz - Convert.ToDouble(startDeep) + Convert.ToDouble(line_height)).Trim
                    ElseIf line_embed = "方沟" Or _
                           line_embed = "管沟" Or _
                           line_embed = "矩形管沟" Then
                        startbottom = Convert.ToString(startz - Convert.ToDouble(startDeep)).Trim
                        startcrow = Convert.ToString(startz - Convert.ToDouble(startDeep) + Convert.ToDouble(line_height)).Trim
                    Else
                        startbottom = Convert.ToString(startz - Convert.ToDouble(startDeep) - Convert.ToDouble(line_height)).Trim
                        startcrow = Convert.ToString(startz - Convert.ToDouble(startDeep)).Trim
                    End If
                    ' The end of the line uses the same three-way choice with endh and E_Deep.
                    If Me.Type = "HS" Or Me.Type = "YS" Or Me.Type = "WS" Or Me.Type = "AS" Then
                        endbottom = Convert.ToString(endz - Convert.ToDouble(endDeep)).Trim
                        endcrow = Convert.ToString(endz - Convert.ToDouble(endDeep) + Convert.ToDouble(line_height)).Trim
                    ElseIf line_embed = "方沟" Or _
                           line_embed = "管沟" Or _
                           line_embed = "矩形管沟" Then
                        endbottom = Convert.ToString(endz - Convert.ToDouble(endDeep)).Trim
                        endcrow = Convert.ToString(endz - Convert.ToDouble(endDeep) + Convert.ToDouble(line_height)).Trim
                    Else
                        endbottom = Convert.ToString(endz - Convert.ToDouble(endDeep) - Convert.ToDouble(line_height)).Trim
                        endcrow = Convert.ToString(endz - Convert.ToDouble(endDeep)).Trim
                    End If
                    ' The four elevations are stored as quoted text on the forward row.
                    sql = "update line set startbottom='" + startbottom + "',endbottom='" + endbottom + "',startcrow='" + startcrow + "',endcrow='" + endcrow + "' where ID=" & Me.FirstRecordId
                    cmd = New OleDbCommand(sql, conn1)
                    cmd.ExecuteNonQuery()

                    ' The reverse row gets the same four values with start and end swapped, since
                    ' its start is this line's end. The full reverse update below does not set
                    ' these columns, so they keep what is written here.
                    sql = "update line set startbottom='" + endbottom + "',endbottom='" + startbottom + "',startcrow='" + endcrow + "',endcrow='" + startcrow + "' where ID=" & Me.EndLineId
                    cmd = New OleDbCommand(sql, conn1)
                    cmd.ExecuteNonQuery()
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            ' Builds the reverse row's SET clause with fresh lists, so its placeholders and values
            ' start again from position one.
            sqlupdate = New StringBuilder
            values = New List(Of Object)
            AppendValue(sqlupdate, values, "Type = ?,", Me.Type)
            AppendValue(sqlupdate, values, "qdh = ?,", Me.EndHoleNo)
            ' Hole numbers and depths are swapped for the reverse row; the other attributes match
            ' the forward row.
            sqlupdate.Append("S_Deep = " & Me.E_Deep & ",")
            AppendValue(sqlupdate, values, "zdh = ?,", Me.StartHoleNo)
            sqlupdate.Append("E_Deep = " & Me.S_Deep & ",")
            AppendValue(sqlupdate, values, "PSize = ?,", Me.PSize)
            AppendValue(sqlupdate, values, "EmBed = ?,", Me.EmbedMode)
            AppendValue(sqlupdate, values, "Material = ?,", Me.Material)
            sqlupdate.Append("ServiceLife = '" & Me.ServiceLife & "',")
            AppendValue(sqlupdate, values, "Address = ?,", Me.Address)
            AppendValue(sqlupdate, values, "[Note] = ?,", Me.Note)
            AppendValue(sqlupdate, values, "Interface = ?,", Me.Interface)
            sqlupdate.Append("status = '" + Me.status.ToString + "',")
            sqlupdate.Append("MDate = " + If(Me.MDate = Date.MinValue, "Null", "'" + Me.MDate.ToLongDateString + "'") + ",")
            sqlupdate.Append("SDate = " + If(Me.SDate = Date.MinValue, "Null", "'" + Me.SDate.ToLongDateString + "'") + ",")
            AppendValue(sqlupdate, values, "Belong = ?,", Me.Belong)
            AppendValue(sqlupdate, values, "SUnit = ?,", Me.SUnit)
            AppendValue(sqlupdate, values, "Operator = ?,", Me.Operator)
            sqlupdate.Append("DataSource = '" + Me.DataSource.ToString + "',")
            AppendValue(sqlupdate, values, "LLong = ?,", Me.LLong)
            AppendValue(sqlupdate, values, "SType = ?,", Me.SType)
            AppendValue(sqlupdate, values, "Plan = ?,", Me.Plan)

            AppendValue(sqlupdate, values, "Code = ?,", sqlcode)
            AppendValue(sqlupdate, values, "Gxbh = ?,", Me.EndHoleNo + Me.StartHoleNo)
            AppendValue(sqlupdate, values, "ZType = ?,", gxdl)
            ' Coordinates are swapped as well, so the reverse row's start is this line's end
            ' point.
            sqlupdate.Append("startx = " & Me.endx & ",")
            sqlupdate.Append("starty = " & Me.endy & ",")
            sqlupdate.Append("starth = " & Me.endh & ",")
            sqlupdate.Append("endx = " & Me.startx & ",")
            sqlupdate.Append("endy = " & Me.starty & ",")
            sqlupdate.Append("endh = " & Me.starth & ",")
            sqlupdate.Length = sqlupdate.Length - 1
            sql = "update Line set " + sqlupdate.ToString + " where ID=" & Me.EndLineId

            ' The forward and reverse writes are separate statements with no shared transaction,
            ' so a failure here leaves the forward row already changed.
            cmd = NewCommand(sql, conn1, values.ToArray())
            cmd.ExecuteNonQuery()

            ' Both point names must be non-null and longer than six characters before line numbers
            ' are rebuilt; otherwise S_Point, E_Point and Lno stay as stored. VB's And evaluates
            ' both sides, but the outer null test means the Length checks only run on non-null
            ' strings.
            If Me.S_Point IsNot Nothing And Me.E_Point IsNot Nothing Then
                If Me.S_Point.Length > 6 And Me.E_Point.Length > 6 Then
                    ' Needs DataRecord to hold a row with a Prj_No column, as Insert leaves it.
                    Dim pno As String = DataRecord.Item("Prj_No")
                    ' The line number is Type, then the project number, then the last six
                    ' characters of each point name. Example: Type "T", project "P01", S_Point
                    ' "AB1234567" and E_Point "CD7654321" give "TP01234567654321" forward and
                    ' "TP01654321234567" for the reverse row.
                    Me.LineNo = Me.Type + pno + S_Point.Substring(Me.S_Point.Length - 6) + E_Point.Substring(Me.E_Point.Length - 6)
                    Dim lno2 As String = Me.Type + pno + E_Point.Substring(Me.E_Point.Length - 6) + S_Point.Substring(Me.S_Point.Length - 6)
                    sql = "update Line set S_Point=?,E_Point=?,Lno=? where ID=" & Me.FirstRecordId
                    cmd = NewCommand(sql, conn1, Me.S_Point, Me.E_Point, Me.LineNo)
                    cmd.ExecuteNonQuery()
                    ' The reverse row stores the point names swapped, with the reversed line
                    ' number.
                    sql = "update Line set S_Point=?,E_Point=?,Lno=? where ID=" & Me.EndLineId
                    cmd = NewCommand(sql, conn1, Me.E_Point, Me.S_Point, lno2)
                    cmd.ExecuteNonQuery()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Works like Update but writes only the forward row at FirstRecordId. That covers its
        ''' attributes, coordinates, elevations and, when both point names qualify, its point names
        ''' and Lno. The row at EndLineId is never touched.
        ''' </summary>
        Public Sub UpdateDX(ByVal conn1 As OleDb.OleDbConnection, ByVal conn2 As OleDb.OleDbConnection)
            Dim cmd As OleDbCommand
            Dim sql As String
            Dim sqlupdate As New StringBuilder
            Dim values As New List(Of Object)
            AppendValue(sqlupdate, values, "Type = ?,", Me.Type)
            AppendValue(sqlupdate, values, "qdh = ?,", Me.StartHoleNo)
            sqlupdate.Append("S_Deep = " & Me.S_Deep & ",")
            AppendValue(sqlupdate, values, "zdh = ?,", Me.EndHoleNo)
            sqlupdate.Append("E_Deep = " & Me.E_Deep & ",")
            AppendValue(sqlupdate, values, "PSize = ?,", Me.PSize)
            AppendValue(sqlupdate, values, "EmBed = ?,", Me.EmbedMode)
            AppendValue(sqlupdate, values, "Material = ?,", Me.Material)
            sqlupdate.Append("ServiceLife = " & Me.ServiceLife & ",")
            AppendValue(sqlupdate, values, "Address = ?,", Me.Address)
            AppendValue(sqlupdate, values, "[Note] = ?,", Me.Note)
            AppendValue(sqlupdate, values, "Interface = ?,", Me.Interface)
            sqlupdate.Append("status = '" + Me.status.ToString + "',")
            sqlupdate.Append("MDate = " + If(Me.MDate = Date.MinValue, "Null", "'" + Me.MDate.ToLongDateString + "'") + ",")
            sqlupdate.Append("SDate = " + If(Me.SDate = Date.MinValue, "Null", "'" + Me.SDate.ToLongDateString + "'") + ",")
            AppendValue(sqlupdate, values, "Belong = ?,", Me.Belong)
            AppendValue(sqlupdate, values, "SUnit = ?,", Me.SUnit)
            AppendValue(sqlupdate, values, "Operator = ?,", Me.Operator)
            sqlupdate.Append("DataSource = '" + Me.DataSource.ToString + "',")
            AppendValue(sqlupdate, values, "LLong = ?,", Me.LLong)
            AppendValue(sqlupdate, values, "SType = ?,", Me.SType)
            AppendValue(sqlupdate, values, "Plan = ?,", Me.Plan)
            Dim sqlcode As String = ""
            Dim sqlcode1 As String
            sqlcode1 = "select * from gxbm where GXZL = ?"
            ' Same gxbm lookup as Update; Code is empty when Type has no match.
            Dim da1 As New OleDbDataAdapter(NewCommand(sqlcode1, conn2, Me.Type))
            Dim dt1 As New DataTable
            da1.Fill(dt1)
            If dt1.Rows.Count > 0 Then
                sqlcode = dt1.Rows(0)("GXBM").ToString
            End If
            AppendValue(sqlupdate, values, "Code = ?,", sqlcode)

            ' Gxbh joins the start hole then the end hole, as on the forward row in Update.
            AppendValue(sqlupdate, values, "Gxbh = ?,", Me.StartHoleNo + Me.EndHoleNo)

            Dim gxdl As String = Module1.Getdalei(Me.Type)
            AppendValue(sqlupdate, values, "ZType = ?,", gxdl)
            sqlupdate.Length = sqlupdate.Length - 1
            sql = "update Line set " + sqlupdate.ToString + " where ID=" & Me.FirstRecordId

            ' Both this statement and the coordinate statement below target only FirstRecordId.
            cmd = NewCommand(sql, conn1, values.ToArray())
            cmd.ExecuteNonQuery()

            sql = "update Line set startx=" + Me.startx.ToString + _
                  ",starty=" + Me.starty.ToString + _
                  ",starth=" + Me.starth.ToString + _
                  ",endx=" + Me.endx.ToString + _
                  ",endy=" + Me.endy.ToString + _
                  ",endh=" + Me.endh.ToString + _
                  " where line.ID=" & Me.FirstRecordId
            cmd = New OleDbCommand(sql, conn1)
            cmd.ExecuteNonQuery()

            ' Same elevation rule as Update, written to the forward row only. A failure is shown
            ' in a message box, and the point-name step still runs.
            Try
                If Me.Type <> "" Then
                    Dim line_size As String = Me.PSize
                    Dim line_height As String = "0"
                    Dim startDeep As String = ""
                    Dim endDeep As String = ""
                    Dim line_embed As String = Me.EmbedMode
                    Dim startz As Double = Me.starth
                    Dim endz As Double = Me.endh
                    startDeep = Me.S_Deep.ToString
                    endDeep = Me.E_Deep.ToString
                    Dim startbottom As String = "0"
                    Dim startcrow As String = "0"
                    Dim endbottom As String = "0"
                    Dim endcrow As String = "0"
                    If line_size = "" Then line_size = "0"
                    Dim lin As Integer = 0
                    lin = line_size.IndexOf("X")
                    If lin > 0 Then
                        line_height = (Convert.ToDouble(line_size.Substring(lin + 1)) / 1000).ToString
                    Else
                        line_height = Convert.ToString(Convert.ToDouble(line_size) / 1000)
                    End If
                    If Me.Type = "HS" Or Me.Type = "YS" Or Me.Type = "WS" Or Me.Type = "AS" Then
                        startbottom = Convert.ToString(startz - Convert.ToDouble(startDeep)).Trim
                        startcrow = Convert.ToString(startz - Convert.ToDouble(startDeep) + Convert.ToDouble(line_height)).Trim
                    ElseIf line_embed = "方沟" Or _
                           line_embed = "管沟" Or _
                           line_embed = "矩形管沟" Then
                        startbottom = Convert.ToString(startz - Convert.ToDouble(startDeep)).Trim
                        startcrow = Convert.ToString(startz - Convert.ToDouble(startDeep) + Convert.ToDouble(line_height)).Trim
                    Else
                        startbottom = Convert.ToString(startz - Convert.ToDouble(startDeep) - Convert.ToDouble(line_height)).Trim
                        startcrow = Convert.ToString(startz - Convert.ToDouble(startDeep)).Trim
                    End If
                    If Me.Type = "HS" Or Me.Type = "YS" Or Me.Type = "WS" Or Me.Type = "AS" Then
                        endbottom = Convert.ToString(endz - Convert.ToDouble(endDeep)).Trim
                        endcrow = Convert.ToString(endz - Convert.ToDouble(endDeep) + Convert.ToDouble(line_height)).Trim
                    ElseIf line_embed = "方沟" Or _
                           line_embed = "管沟" Or _
                           line_embed = "矩形管沟" Then
                        endbottom = Convert.ToString(endz - Convert.ToDouble(endDeep)).Trim
                        endcrow = Convert.ToString(endz - Convert.ToDouble(endDeep) + Convert.ToDouble(line_height)).Trim
                    Else
                        endbottom = Convert.ToString(endz - Convert.ToDouble(endDeep) - Convert.ToDouble(line_height)).Trim
                        endcrow = Convert.ToString(endz - Convert.ToDouble(endDeep)).Trim
                    End If
                    sql = "update line set startbottom='" + startbottom + "',endbottom='" + endbottom + "',startcrow='" + startcrow + "',endcrow='" + endcrow + "' where ID=" & Me.FirstRecordId
                    cmd = New OleDbCommand(sql, conn1)
                    cmd.ExecuteNonQuery()

                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            ' Rebuilds the line number as in Update, when both point names are non-null and longer
            ' than six characters. Only the forward row receives it.
            If Me.S_Point IsNot Nothing And Me.E_Point IsNot Nothing Then
                If Me.S_Point.Length > 6 And Me.E_Point.Length > 6 Then
                    Dim pno As String = DataRecord.Item("Prj_No")
                    Me.LineNo = Me.Type + pno + S_Point.Substring(Me.S_Point.Length - 6) + E_Point.Substring(Me.E_Point.Length - 6)
                    Dim lno2 As String = Me.Type + pno + E_Point.Substring(Me.E_Point.Length - 6) + S_Point.Substring(Me.S_Point.Length - 6)
                    sql = "update Line set S_Point=?,E_Point=?,Lno=? where ID=" & Me.FirstRecordId
                    cmd = NewCommand(sql, conn1, Me.S_Point, Me.E_Point, Me.LineNo)
                    cmd.ExecuteNonQuery()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Inserts a new line as two Line rows: a forward row (FlowDir '+') and a reverse row
        ''' (FlowDir '-'). It then reads back their IDs into FirstRecordId and EndLineId, and the
        ''' forward row into DataRecord; Update and UpdateDX rely on all three. Prj_Name and Prj_No
        ''' are stored on both rows.
        ''' </summary>
        Public Sub Insert(ByVal conn1 As OleDb.OleDbConnection, ByVal conn2 As OleDb.OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String)
            Dim cmd As OleDbCommand
            Dim sql As String

            ' s3 is the shared column list. s1 and s2 are the forward and reverse value lists,
            ' each with its own parameter list. Each column must add exactly one entry to s3 and
            ' one to each of s1 and s2, in the same order, or columns and values fall out of step.
            Dim s1, s2 As New StringBuilder
            Dim s3 As New StringBuilder
            Dim values1, values2 As New List(Of Object)
            AppendValue(s1, values1, "?,", Prj_Name)
            AppendValue(s2, values2, "?,", Prj_Name)
            s3.Append("[Prj_Name],")
            AppendValue(s1, values1, "?,", Prj_No)
            AppendValue(s2, values2, "?,", Prj_No)
            s3.Append("[Prj_No],")
            AppendValue(s1, values1, "?,", Me.Type)
            AppendValue(s2, values2, "?,", Me.Type)
            s3.Append("[Type],")
            Dim gxdl As String = Module1.Getdalei(Me.Type)
            AppendValue(s1, values1, "?,", gxdl)
            AppendValue(s2, values2, "?,", gxdl)
            s3.Append("[ZType],")

            ' qdh and zdh, their depths, the coordinates and the point names are swapped between
            ' the two rows; all other values are the same on both.
            AppendValue(s1, values1, "?,", Me.StartHoleNo)
            AppendValue(s2, values2, "?,", Me.EndHoleNo)
            s3.Append("[qdh],")

            ' Depths, ServiceLife and coordinates are written as literal text and add no
            ' parameter.
            s1.Append(Me.S_Deep & ",")
            s2.Append(Me.E_Deep & ",")
            s3.Append("[S_Deep],")

            AppendValue(s1, values1, "?,", Me.EndHoleNo)
            AppendValue(s2, values2, "?,", Me.StartHoleNo)
            s3.Append("[zdh],")

            s1.Append(Me.E_Deep & ",")
            s2.Append(Me.S_Deep & ",")
            s3.Append("[E_Deep],")

            AppendValue(s1, values1, "?,", Me.PSize)
            AppendValue(s2, values2, "?,", Me.PSize)
            s3.Append("[PSize],")

            AppendValue(s1, values1, "?,", Me.EmbedMode)
            AppendValue(s2, values2, "?,", Me.EmbedMode)
            s3.Append("[EmBed],")

            AppendValue(s1, values1, "?,", Me.Material)
            AppendValue(s2, values2, "?,", Me.Material)
            s3.Append("[Material],")

            s1.Append(Me.ServiceLife & ",")
            s2.Append(Me.ServiceLife & ",")
            s3.Append("[ServiceLife],")

            s1.Append(Me.startx & ",")
            s2.Append(Me.endx & ",")
            s3.Append("[startx],")

            s1.Append(Me.starty & ",")
            s2.Append(Me.endy & ",")
            s3.Append("[starty],")

            s1.Append(Me.starth & ",")
            s2.Append(Me.endh & ",")
            s3.Append("[starth],")

            s1.Append(Me.endx & ",")
            s2.Append(Me.startx & ",")
            s3.Append("[endx],")

            s1.Append(Me.endy & ",")
            s2.Append(Me.starty & ",")
            s3.Append("[endy],")

            s1.Append(Me.endh & ",")
            s2.Append(Me.starth & ",")
            s3.Append("[endh],")

            AppendValue(s1, values1, "?,", Me.Address)
            AppendValue(s2, values2, "?,", Me.Address)
            s3.Append("[Address],")

            AppendValue(s1, values1, "?,", Me.Note)
            AppendValue(s2, values2, "?,", Me.Note)
            s3.Append("[Note],")

            AppendValue(s1, values1, "?,", Me.Interface)
            AppendValue(s2, values2, "?,", Me.Interface)
            s3.Append("[Interface],")

            s1.Append("'" + Me.status.ToString + "',")
            s2.Append("'" + Me.status.ToString + "',")
            s3.Append("[status],")

            ' Unlike Update, dates are always written as long date strings, with no Null case for
            ' Date.MinValue.
            s1.Append("'" + Me.MDate.ToLongDateString + "',")
            s2.Append("'" + Me.MDate.ToLongDateString + "',")
            s3.Append("[MDate],")

            s1.Append("'" + Me.SDate.ToLongDateString + "',")
            s2.Append("'" + Me.SDate.ToLongDateString + "',")
            s3.Append("[SDate],")

            AppendValue(s1, values1, "?,", Me.Belong)
            AppendValue(s2, values2, "?,", Me.Belong)
            s3.Append("[Belong],")

            AppendValue(s1, values1, "?,", Me.SUnit)
            AppendValue(s2, values2, "?,", Me.SUnit)
            s3.Append("[SUnit],")

            AppendValue(s1, values1, "?,", Me.Operator)
            AppendValue(s2, values2, "?,", Me.Operator)
            s3.Append("[Operator],")

            s1.Append("'" + Me.DataSource.ToString + "',")
            s2.Append("'" + Me.DataSource.ToString + "',")
            s3.Append("[DataSource],")

            AppendValue(s1, values1, "?,", Me.LLong)
            AppendValue(s2, values2, "?,", Me.LLong)
            s3.Append("[LLong],")

            AppendValue(s1, values1, "?,", Me.SType)
            AppendValue(s2, values2, "?,", Me.SType)
            s3.Append("[SType],")

            AppendValue(s1, values1, "?,", Me.Plan)
            AppendValue(s2, values2, "?,", Me.Plan)
            s3.Append("[Plan],")

            ' Gxbh joins the holes start-then-end on the forward row and end-then-start on the
            ' reverse row.
            AppendValue(s1, values1, "?,", Me.StartHoleNo + Me.EndHoleNo)
            AppendValue(s2, values2, "?,", Me.EndHoleNo + Me.StartHoleNo)
            s3.Append("[Gxbh],")

            AppendValue(s1, values1, "?,", S_Point)
            AppendValue(s2, values2, "?,", E_Point)
            s3.Append("[S_Point],")

            AppendValue(s1, values1, "?,", E_Point)
            AppendValue(s2, values2, "?,", S_Point)
            s3.Append("[E_Point],")

            ' Lno is added only when both point names are longer than six characters, and then to
            ' s1, s2 and s3 together so the column count stays aligned. Otherwise both rows are
            ' inserted without Lno, and LineNo on this object is left as it was.
            If Me.S_Point IsNot Nothing And Me.E_Point IsNot Nothing Then
                If Me.S_Point.Length > 6 And Me.E_Point.Length > 6 Then
                    Me.LineNo = Me.Type + Prj_No + S_Point.Substring(Me.S_Point.Length - 6) + E_Point.Substring(Me.E_Point.Length - 6)
                    AppendValue(s1, values1, "?,", Me.LineNo)
                    AppendValue(s2, values2, "?,", Me.Type + Prj_No + E_Point.Substring(Me.E_Point.Length - 6) + S_Point.Substring(Me.S_Point.Length - 6))
                    s3.Append("[Lno],")
                End If
            End If

            ' FlowDir marks which row is forward and which is reverse, and the queries below use
            ' it to find each row again.
            s1.Append("'+',")
            s2.Append("'-',")
            s3.Append("[Flowdir],")

            ' Code lookup on conn2 as in Update; empty when Type has no gxbm row.
            Dim sqlcode As String = ""
            Dim sqlcode1 As String
            sqlcode1 = "select * from gxbm where GXZL = ?"
            Dim da1 As New OleDbDataAdapter(NewCommand(sqlcode1, conn2, Me.Type))
            Dim dt1 As New DataTable
            da1.Fill(dt1)
            If dt1.Rows.Count > 0 Then
                sqlcode = dt1.Rows(0)("GXBM").ToString
            End If
            AppendValue(s1, values1, "?,", sqlcode)
            AppendValue(s2, values2, "?,", sqlcode)
            s3.Append("[Code],")

            ' Each builder ends in a comma, so one character is cut from each before the
            ' statements are built.
            s1.Length = s1.Length - 1
            s2.Length = s2.Length - 1
            s3.Length = s3.Length - 1
            ' Both inserts share one column list; the forward row goes in first.
            sql = "insert into Line(" + s3.ToString + ") values(" + s1.ToString + ")"
            cmd = NewCommand(sql, conn1, values1.ToArray())
            cmd.ExecuteNonQuery()

            sql = "insert into Line(" + s3.ToString + ") values(" + s2.ToString + ")"
            cmd = NewCommand(sql, conn1, values2.ToArray())
            cmd.ExecuteNonQuery()

            ' Finds the newest forward row for this start and end pair by ordering on ID
            ' descending, so an older line with the same holes does not win. Item(0), the row's
            ' first column, becomes FirstRecordId. If nothing matches, FirstRecordId and
            ' DataRecord keep their previous values.
            sql = "select * from Line where qdh = ? and zdh = ? and FlowDir = '+' order by ID desc"
            Dim dt As New DataTable
            Dim da As New OleDbDataAdapter(NewCommand(sql, conn1, Me.StartHoleNo, Me.EndHoleNo))
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                DataRecord = dt.Rows(0)
                Me.FirstRecordId = DataRecord.Item(0)
            End If

            ' The reverse row is matched with the hole numbers swapped and FlowDir '-'. Its ID
            ' column becomes EndLineId, which is left unchanged when no row matches.
            sql = "select * from Line where qdh = ? and zdh = ? and FlowDir = '-' order by ID desc"
            dt = New DataTable
            da = New OleDbDataAdapter(NewCommand(sql, conn1, Me.EndHoleNo, Me.StartHoleNo))
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                Me.EndLineId = dt.Rows(0)("ID")
            End If
        End Sub

        ''' <summary>
        ''' Keeps a SQL fragment and its value together. The fragment's "?" and the value are
        ''' appended in the same call, so the nth placeholder in the text lines up with the nth
        ''' entry in the list. Every caller passes a fragment with exactly one "?".
        ''' </summary>
        Private Shared Sub AppendValue(ByVal sb As StringBuilder, ByVal values As List(Of Object), ByVal text As String, ByVal value As Object)
            sb.Append(text)
            values.Add(value)
        End Sub

        ''' <summary>
        ''' Wraps sql in a command on conn and adds one parameter per value, in order. OleDb binds
        ''' "?" placeholders by position, so every parameter can share the name "?". A Nothing value
        ''' is sent as an empty string, so such fields are stored as "" rather than Null.
        ''' AddWithValue infers each parameter's type from its value.
        ''' </summary>
        Private Shared Function NewCommand(ByVal sql As String, ByVal conn As OleDbConnection, ByVal ParamArray values() As Object) As OleDbCommand
            Dim cmd As New OleDbCommand(sql, conn)
            For Each value As Object In values
                cmd.Parameters.AddWithValue("?", If(value, ""))
            Next
            Return cmd
        End Function
    End Class
End Class
