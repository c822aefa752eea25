' Stores one line segment between a start node and an end node in the Line table as a pair of
' rows. One is a forward row marked '+', and the other is a reversed row marked '-' whose nodes,
' depths, coordinates and point codes are swapped. Insert writes both rows and then reads them
' back to set FirstRowId, EndId and ProjectRow; Update rewrites both rows by those IDs, and
' UpdateDX rewrites only the forward row. Each write looks up a code in the gxbm table through
' conn2 by Type, while all Line reads and writes go through conn1. SQL text uses "?" placeholders
' whose values AddParameter gathers in order and NewCommand binds by position.
Imports System.Data.OleDb

Partial Public Class GXLine
    Partial Public Class RQLine

        ''' <summary>
        ''' Rewrites the forward row at FirstRowId, then the bottom and crown levels of both rows,
        ''' then the reversed row at EndId, and finally the point codes and Lno of both. Code and
        ''' ZType are computed once for the forward row and reused for the reversed row.
        ''' </summary>
        Public Sub Update(ByVal conn1 As OleDb.OleDbConnection, ByVal conn2 As OleDb.OleDbConnection)
            Dim sql As String
            Dim pars As New List(Of Object)
            Dim sbr As New Text.StringBuilder '更新语句
            ' Each Append adds the "?" and its value in the same call, so the placeholder order in
            ' the text matches the order of pars; keep that pairing when adding or moving a
            ' column.
            sbr.Append("Type = " & AddParameter(pars, [Type]) & ",")
            sbr.Append("qdh = " & AddParameter(pars, StartNode) & ",")
            ' S_Deep is written as literal text, not as a parameter, so it takes no slot in pars;
            ' the same holds for E_Deep and ServiceLife in this statement.
            sbr.Append("S_Deep = " & S_Deep & ",")
            sbr.Append("zdh = " & AddParameter(pars, EndNode) & ",")
            sbr.Append("E_Deep = " & E_Deep & ",")
            sbr.Append("PSize = " & AddParameter(pars, PSize) & ",")
            sbr.Append("EmBed = " & AddParameter(pars, Embedding) & ",")
            sbr.Append("Material = " & AddParameter(pars, Material) & ",")
            sbr.Append("ServiceLife = " & ServiceLife & ",")
            sbr.Append("Address = " & AddParameter(pars, Address) & ",")
            sbr.Append("[Note] = " & AddParameter(pars, Note) & ",")
            sbr.Append("Interface = " & AddParameter(pars, [Interface]) & ",")
            sbr.Append("status = " & AddParameter(pars, status.ToString) & ",")
            sbr.Append("Pressure = " & AddParameter(pars, Pressure) & ",")
            ' A date left at Date.MinValue is stored as SQL Null with no parameter; any other date
            ' is sent as its long date string, which follows the current culture's long date
            ' pattern.
            sbr.Append("MDate = " & If(MDate = Date.MinValue, "Null", AddParameter(pars, MDate.ToLongDateString)) & ",")
            sbr.Append("SDate = " & If(SDate = Date.MinValue, "Null", AddParameter(pars, SDate.ToLongDateString)) & ",")
            sbr.Append("Belong = " & AddParameter(pars, Belong) & ",")
            sbr.Append("SUnit = " & AddParameter(pars, SUnit) & ",")
            sbr.Append("Operator = " & AddParameter(pars, [Operator]) & ",")
            ' status and DataSource are stored as the text their ToString returns.
            sbr.Append("DataSource = " & AddParameter(pars, DataSource.ToString) & ",")
            sbr.Append("LLong = " & AddParameter(pars, LLong) & ",")
            sbr.Append("SType = " & AddParameter(pars, SType) & ",")
            sbr.Append("Plan = " & AddParameter(pars, Plan) & ",")
            Dim Code As String = ""
            ' Code comes from the first gxbm row whose GXZL equals Type, read through conn2; with
            ' no match it stays an empty string.
            sql = "select * from gxbm where GXZL = ?"
            Dim sqlAdpter As New OleDbDataAdapter(sql, conn2)
            ' A Nothing Type is sent as "", and the lookup runs on every call, so a changed Type
            ' also changes the stored Code.
            sqlAdpter.SelectCommand.Parameters.AddWithValue("?", If([Type], ""))
            Dim dt As New DataTable
            sqlAdpter.Fill(dt)
            If dt.Rows.Count > 0 Then
                Code = dt.Rows(0)("GXBM").ToString
            End If
            sbr.Append("Code = " & AddParameter(pars, Code) & ",")
            ' Gxbh joins the two node names, so StartNode "J1" and EndNode "J2" give "J1J2"; the
            ' reversed row later gets "J2J1".
            sbr.Append("Gxbh = " & AddParameter(pars, StartNode & EndNode) & ",")
            ' ZType is recomputed from Type on every call, so it follows any change of Type.
            Dim ZType As String = Getdalei([Type])
            sbr.Append("ZType = " & AddParameter(pars, ZType) & ",")
            ' Removes the trailing comma left by the last Append.
            sbr.Length -= 1
            sql = "update Line set " & sbr.ToString & " where ID=" & FirstRowId
            Dim cmd1 As OleDb.OleDbCommand = NewCommand(sql, conn1, pars.ToArray)
            cmd1.ExecuteNonQuery()
            ' The six coordinates go in a second statement as literal text from each value's
            ' ToString.
            sql = "update Line set startx=" & startx.ToString & ",starty=" & starty.ToString & ",starth=" & starth.ToString & ",endx=" & endx.ToString & ",endy=" & endy.ToString & ",endh=" & endh.ToString & " where line.ID=" & FirstRowId
            cmd1 = New OleDb.OleDbCommand(sql, conn1)
            cmd1.ExecuteNonQuery()
            Dim dataxy As Boolean = startx > 0 And starty > 0 And endx > 0 And endy > 0
            '-----------起终点设置------------
            Try
                ' With an empty Type the bottom and crown columns are left as stored. Any failure
                ' in this block, such as a PSize that does not parse as a number, only shows a
                ' message box; the method still goes on to update the reversed row and the point
                ' codes.
                If Not [Type] = "" Then
                    Dim psize1, ps, emb1, df1, dfs, dt2, dfe As String
                    Dim d1, d2 As Double
                    Dim indexx As Integer
                    ps = "0"
                    df1 = ""
                    dt2 = ""
                    psize1 = PSize
                    emb1 = Embedding
                    d1 = starth
                    d2 = endh
                    df1 = S_Deep.ToString
                    dt2 = E_Deep.ToString
                    dfs = "0"
                    dfe = "0"  '起点终点修改为0
                    '增加起点地面到管线顶部深度和起点地面到管线底部深度
                    Dim st, et As String
                    st = "0"
                    et = "0"
                    ' An empty PSize counts as zero, which gives ps "0".
                    If psize1 = "" Then
                        psize1 = "0"
                    End If
                    indexx = 0
                    ' A size with an uppercase "X" after its first character uses only the part
                    ' after the "X", so "800X600" gives ps 0.6, while a plain "300" gives 0.3.
                    indexx = psize1.IndexOf("X")
                    If indexx > 0 Then
                        ps = (Convert.ToDouble(psize1.Substring(indexx + 1)) / 1000).ToString
                    Else
                        ps = Convert.ToString(Convert.ToDouble(psize1) / 1000)
                    End If
                    ' For these four Type codes, and for the three embedding kinds listed below,
                    ' dfs is the start height minus S_Deep and st adds ps to it. In every other
                    ' case st is the height minus S_Deep and dfs subtracts ps again. With starth
                    ' 50, S_Deep 1.5 and ps 0.3, the first rule gives dfs 48.5 and st 48.8; the
                    ' second gives dfs 48.2 and st 48.5.
                    If [Type] = "HS" Or [Type] = "YS" Or [Type] = "WS" Or [Type] = "AS" Then
                        dfs = Convert.ToString(d1 - Convert.ToDouble(df1)).Trim
                        st = Convert.ToString(d1 - Convert.ToDouble(df1) + Convert.ToDouble(ps)).Trim
                    Else
                        If emb1 = "方沟" Or emb1 = "管沟" Or emb1 = "矩形管沟" Then
                            dfs = Convert.ToString(d1 - Convert.ToDouble(df1)).Trim
                            st = Convert.ToString(d1 - Convert.ToDouble(df1) + Convert.ToDouble(ps)).Trim
                        Else
                            dfs = Convert.ToString(d1 - Convert.ToDouble(df1) - Convert.ToDouble(ps)).Trim
                            st = Convert.ToString(d1 - Convert.ToDouble(df1)).Trim
                        End If
                    End If
                    ' The end side follows the same rules, using endh, E_Deep and the same ps.
                    If [Type] = "HS" Or [Type] = "YS" Or [Type] = "WS" Or [Type] = "AS" Then
                        dfe = Convert.ToString(d2 - Convert.ToDouble(dt2)).Trim
                        et = Convert.ToString(d2 - Convert.ToDouble(dt2) + Convert.ToDouble(ps)).Trim
                    Else
                        If emb1 = "方沟" Or emb1 = "管沟" Or emb1 = "矩形管沟" Then
                            dfe = Convert.ToString(d2 - Convert.ToDouble(dt2)).Trim
                            et = Convert.ToString(d2 - Convert.ToDouble(dt2) + Convert.ToDouble(ps)).Trim
                        Else
                            dfe = Convert.ToString(d2 - Convert.ToDouble(dt2) - Convert.ToDouble(ps)).Trim
                            et = Convert.ToString(d2 - Convert.ToDouble(dt2)).Trim
                        End If
                    End If
                    ' The four levels are written as quoted text values on the forward row.
                    sql = "update line set startbottom='" & dfs & "',endbottom='" & dfe & "',startcrow='" & st & "',endcrow='" & et & "' where ID=" & FirstRowId
                    cmd1 = New OleDb.OleDbCommand(sql, conn1)
                    cmd1.ExecuteNonQuery()
                    ' The reversed row gets the same four values with start and end exchanged, so
                    ' each row lists the levels from its own start node.
                    sql = "update line set startbottom='" & dfe & "',endbottom='" & dfs & "',startcrow='" & et & "',endcrow='" & st & "' where ID=" & EndId
                    cmd1 = New OleDb.OleDbCommand(sql, conn1)
                    cmd1.ExecuteNonQuery()
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            '-----------更新反向数据---------
            sbr = New System.Text.StringBuilder
            ' A fresh builder and list start the reversed row, so no parameter from the forward
            ' statement is left in pars.
            pars = New List(Of Object)
            sbr.Append("Type = " & AddParameter(pars, [Type]) & ",")
            ' Start and end nodes and their depths are swapped relative to the forward row.
            sbr.Append("qdh = " & AddParameter(pars, EndNode) & ",")
            sbr.Append("S_Deep = " & E_Deep & ",")
            sbr.Append("zdh = " & AddParameter(pars, StartNode) & ",")
            sbr.Append("E_Deep = " & S_Deep & ",")
            sbr.Append("PSize = " & AddParameter(pars, PSize) & ",")
            sbr.Append("EmBed = " & AddParameter(pars, Embedding) & ",")
            sbr.Append("Material = " & AddParameter(pars, Material) & ",")
            ' Here ServiceLife goes as a string parameter, while the forward statement writes it
            ' as literal text.
            sbr.Append("ServiceLife = " & AddParameter(pars, CStr(ServiceLife)) & ",")
            sbr.Append("Address = " & AddParameter(pars, Address) & ",")
            sbr.Append("[Note] = " & AddParameter(pars, Note) & ",")
            sbr.Append("Interface = " & AddParameter(pars, [Interface]) & ",")
            sbr.Append("status = " & AddParameter(pars, status.ToString) & ",")
            sbr.Append("Pressure = " & AddParameter(pars, Pressure) & ",")
            sbr.Append("MDate = " & If(MDate = Date.MinValue, "Null", AddParameter(pars, MDate.ToLongDateString)) & ",")
            sbr.Append("SDate = " & If(SDate = Date.MinValue, "Null", AddParameter(pars, SDate.ToLongDateString)) & ",")
            sbr.Append("Belong = " & AddParameter(pars, Belong) & ",")
            sbr.Append("SUnit = " & AddParameter(pars, SUnit) & ",")
            sbr.Append("Operator = " & AddParameter(pars, [Operator]) & ",")
            sbr.Append("DataSource = " & AddParameter(pars, DataSource.ToString) & ",")
            sbr.Append("LLong = " & AddParameter(pars, LLong) & ",")
            sbr.Append("SType = " & AddParameter(pars, SType) & ",")
            sbr.Append("Plan = " & AddParameter(pars, Plan) & ",")
            sbr.Append("Code = " & AddParameter(pars, Code) & ",")
            sbr.Append("Gxbh = " & AddParameter(pars, EndNode & StartNode) & ",")
            sbr.Append("ZType = " & AddParameter(pars, ZType) & ",")
            ' The reversed row's start coordinates are the forward end coordinates, and the other
            ' way round, set in this same statement.
            sbr.Append("startx = " & endx & ",")
            sbr.Append("starty = " & endy & ",")
            sbr.Append("starth = " & endh & ",")
            sbr.Append("endx = " & startx & ",")
            sbr.Append("endy = " & starty & ",")
            sbr.Append("endh = " & starth & ",")
            sbr.Length -= 1
            sql = "update Line set " & sbr.ToString & " where ID=" & EndId
            cmd1 = NewCommand(sql, conn1, pars.ToArray)
            cmd1.ExecuteNonQuery()
            '---------更新流向编号
            If Not S_Point Is Nothing And Not E_Point Is Nothing Then
                ' Point codes, Lno and LineNo change only when both point codes are present and
                ' longer than six characters; otherwise those columns and LineNo keep their
                ' current values.
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    ' The project number is read from ProjectRow, the forward row that Insert
                    ' loads.
                    Dim pno As String = ProjectRow("Prj_No")
                    ' Lno is Type, project number and the last six characters of each point code.
                    ' Type "HS", project "P01", S_Point "AB123456" and E_Point "CD654321" give
                    ' "HSP01123456654321", and the reversed row gets "HSP01654321123456".
                    LineNo = [Type] & pno & S_Point.Substring(S_Point.Length - 6) & E_Point.Substring(E_Point.Length - 6)
                    Dim Lno2 As String = [Type] & pno & E_Point.Substring(E_Point.Length - 6) & S_Point.Substring(S_Point.Length - 6)
                    sql = "update Line set S_Point=?,E_Point=?,Lno=? where ID=" & FirstRowId
                    ' The three values bind by position to the three placeholders, in the order
                    ' S_Point, E_Point, Lno.
                    cmd1 = NewCommand(sql, conn1, S_Point, E_Point, LineNo)
                    cmd1.ExecuteNonQuery()
                    sql = "update Line set S_Point=?,E_Point=?,Lno=? where ID=" & EndId
                    ' The reversed row takes the point codes swapped and the Lno whose two tails
                    ' are in reverse order.
                    cmd1 = NewCommand(sql, conn1, E_Point, S_Point, Lno2)
                    cmd1.ExecuteNonQuery()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Writes the same fields, code lookup and levels as Update, but only to the forward row at
        ''' FirstRowId. The reversed row at EndId keeps its fields, levels, coordinates and point
        ''' codes.
        ''' </summary>
        Public Sub UpdateDX(ByVal conn1 As OleDb.OleDbConnection, ByVal conn2 As OleDb.OleDbConnection)
            Dim sql As String
            Dim pars As New List(Of Object)
            Dim sbr As New Text.StringBuilder '更新语句
            sbr.Append("Type = " & AddParameter(pars, [Type]) & ",")
            sbr.Append("qdh = " & AddParameter(pars, StartNode) & ",")
            ' As in Update, depths and ServiceLife are literal text and take no parameter slot.
            sbr.Append("S_Deep = " & S_Deep & ",")
            sbr.Append("zdh = " & AddParameter(pars, EndNode) & ",")
            sbr.Append("E_Deep = " & E_Deep & ",")
            sbr.Append("PSize = " & AddParameter(pars, PSize) & ",")
            sbr.Append("EmBed = " & AddParameter(pars, Embedding) & ",")
            sbr.Append("Material = " & AddParameter(pars, Material) & ",")
            sbr.Append("ServiceLife = " & ServiceLife & ",")
            sbr.Append("Address = " & AddParameter(pars, Address) & ",")
            sbr.Append("[Note] = " & AddParameter(pars, Note) & ",")
            sbr.Append("Interface = " & AddParameter(pars, [Interface]) & ",")
            sbr.Append("status = " & AddParameter(pars, status.ToString) & ",")
            sbr.Append("Pressure = " & AddParameter(pars, Pressure) & ",")
            sbr.Append("MDate = " & If(MDate = Date.MinValue, "Null", AddParameter(pars, MDate.ToLongDateString)) & ",")
            sbr.Append("SDate = " & If(SDate = Date.MinValue, "Null", AddParameter(pars, SDate.ToLongDateString)) & ",")
            sbr.Append("Belong = " & AddParameter(pars, Belong) & ",")
            sbr.Append("SUnit = " & AddParameter(pars, SUnit) & ",")
            sbr.Append("Operator = " & AddParameter(pars, [Operator]) & ",")
            sbr.Append("DataSource = " & AddParameter(pars, DataSource.ToString) & ",")
            sbr.Append("LLong = " & AddParameter(pars, LLong) & ",")
            sbr.Append("SType = " & AddParameter(pars, SType) & ",")
            sbr.Append("Plan = " & AddParameter(pars, Plan) & ",")
            Dim Code As String = ""
            sql = "select * from gxbm where GXZL = ?"
            Dim sqlAdpter As New OleDbDataAdapter(sql, conn2)
            ' With no gxbm match, Code is written as an empty string.
            sqlAdpter.SelectCommand.Parameters.AddWithValue("?", If([Type], ""))
            Dim dt As New DataTable
            sqlAdpter.Fill(dt)
            If dt.Rows.Count > 0 Then
                Code = dt.Rows(0)("GXBM").ToString
            End If
            sbr.Append("Code = " & AddParameter(pars, Code) & ",")
            sbr.Append("Gxbh = " & AddParameter(pars, StartNode & EndNode) & ",")
            Dim ZType As String = Getdalei([Type])
            sbr.Append("ZType = " & AddParameter(pars, ZType) & ",")
            sbr.Length -= 1
            sql = "update Line set " & sbr.ToString & " where ID=" & FirstRowId
            Dim cmd1 As OleDb.OleDbCommand = NewCommand(sql, conn1, pars.ToArray)
            cmd1.ExecuteNonQuery()
            ' Coordinates are written only to the forward row, unlike Update, which also swaps
            ' them into the reversed row.
            sql = "update Line set startx=" & startx.ToString & ",starty=" & starty.ToString & ",starth=" & starth.ToString & ",endx=" & endx.ToString & ",endy=" & endy.ToString & ",endh=" & endh.ToString & " where line.ID=" & FirstRowId
            cmd1 = New OleDb.OleDbCommand(sql, conn1)
            cmd1.ExecuteNonQuery()
            Dim dataxy As Boolean = startx > 0 And starty > 0 And endx > 0 And endy > 0
            '-----------起终点设置------------
            Try
                ' A failure in this block shows its message, and the method still goes on to the
                ' point codes.
                If Not [Type] = "" Then
                    Dim psize1, ps, emb1, df1, dfs, dt2, dfe As String
                    Dim d1, d2 As Double
                    Dim indexx As Integer
                    ps = "0"
                    df1 = ""
                    dt2 = ""
                    psize1 = PSize
                    emb1 = Embedding
                    d1 = starth
                    d2 = endh
                    df1 = S_Deep.ToString
                    dt2 = E_Deep.ToString
                    dfs = "0"
                    dfe = "0"  '起点终点修改为0
                    '增加起点地面到管线顶部深度和起点地面到管线底部深度
                    Dim st, et As String
                    st = "0"
                    et = "0"
                    If psize1 = "" Then
                        psize1 = "0"
                    End If
                    indexx = 0
                    ' Same size rule as in Update: "800X600" uses 600, giving ps 0.6.
                    indexx = psize1.IndexOf("X")
                    If indexx > 0 Then
                        ps = (Convert.ToDouble(psize1.Substring(indexx + 1)) / 1000).ToString
                    Else
                        ps = Convert.ToString(Convert.ToDouble(psize1) / 1000)
                    End If
                    If [Type] = "HS" Or [Type] = "YS" Or [Type] = "WS" Or [Type] = "AS" Then
                        dfs = Convert.ToString(d1 - Convert.ToDouble(df1)).Trim
                        st = Convert.ToString(d1 - Convert.ToDouble(df1) + Convert.ToDouble(ps)).Trim
                    Else
                        If emb1 = "方沟" Or emb1 = "管沟" Or emb1 = "矩形管沟" Then
                            dfs = Convert.ToString(d1 - Convert.ToDouble(df1)).Trim
                            st = Convert.ToString(d1 - Convert.ToDouble(df1) + Convert.ToDouble(ps)).Trim
                        Else
                            dfs = Convert.ToString(d1 - Convert.ToDouble(df1) - Convert.ToDouble(ps)).Trim
                            st = Convert.ToString(d1 - Convert.ToDouble(df1)).Trim
                        End If
                    End If
                    If [Type] = "HS" Or [Type] = "YS" Or [Type] = "WS" Or [Type] = "AS" Then
                        dfe = Convert.ToString(d2 - Convert.ToDouble(dt2)).Trim
                        et = Convert.ToString(d2 - Convert.ToDouble(dt2) + Convert.ToDouble(ps)).Trim
                    Else
                        If emb1 = "方沟" Or emb1 = "管沟" Or emb1 = "矩形管沟" Then
                            dfe = Convert.ToString(d2 - Convert.ToDouble(dt2)).Trim
                            et = Convert.ToString(d2 - Convert.ToDouble(dt2) + Convert.ToDouble(ps)).Trim
                        Else
                            dfe = Convert.ToString(d2 - Convert.ToDouble(dt2) - Convert.ToDouble(ps)).Trim
                            et = Convert.ToString(d2 - Convert.ToDouble(dt2)).Trim
                        End If
                    End If
                    ' Only the forward row gets the new levels; the reversed row's levels stay as
                    ' they were.
                    sql = "update line set startbottom='" & dfs & "',endbottom='" & dfe & "',startcrow='" & st & "',endcrow='" & et & "' where ID=" & FirstRowId
                    cmd1 = New OleDb.OleDbCommand(sql, conn1)
                    cmd1.ExecuteNonQuery()
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            '---------更新流向编号
            If Not S_Point Is Nothing And Not E_Point Is Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    ' Needs ProjectRow to hold a row with a Prj_No column, as Insert leaves it.
                    Dim pno As String = ProjectRow("Prj_No")
                    LineNo = [Type] & pno & S_Point.Substring(S_Point.Length - 6) & E_Point.Substring(E_Point.Length - 6)
                    Dim Lno2 As String = [Type] & pno & E_Point.Substring(E_Point.Length - 6) & S_Point.Substring(S_Point.Length - 6)
                    sql = "update Line set S_Point=?,E_Point=?,Lno=? where ID=" & FirstRowId
                    ' Only the forward row's point codes and Lno change here.
                    cmd1 = NewCommand(sql, conn1, S_Point, E_Point, LineNo)
                    cmd1.ExecuteNonQuery()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Creates the pair of rows from the current field values and then finds their IDs. sbr
        ''' holds the forward values, sbr2 the reversed values, and sbr3 the column list shared by
        ''' both inserts. Every step appends one column name and one value to each, so position n in
        ''' the column list matches position n in both value lists.
        ''' </summary>
        Public Sub Insert(ByVal conn1 As OleDb.OleDbConnection, ByVal conn2 As OleDb.OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String)
            Dim sql As String
            Dim pars1 As New List(Of Object)
            Dim pars2 As New List(Of Object)
            Dim sbr As New System.Text.StringBuilder
            Dim sbr2 As New System.Text.StringBuilder
            Dim sbr3 As New System.Text.StringBuilder
            ' Prj_Name and Prj_No come from the caller, not from the object's fields.
            sbr.Append(AddParameter(pars1, Prj_Name) & ",")
            sbr2.Append(AddParameter(pars2, Prj_Name) & ",")
            sbr3.Append("[Prj_Name],")
            sbr.Append(AddParameter(pars1, Prj_No) & ",")
            sbr2.Append(AddParameter(pars2, Prj_No) & ",")
            sbr3.Append("[Prj_No],")
            sbr.Append(AddParameter(pars1, [Type]) & ",")
            sbr2.Append(AddParameter(pars2, [Type]) & ",")
            sbr3.Append("[Type],")
            Dim ZType As String = Getdalei([Type])
            sbr.Append(AddParameter(pars1, ZType) & ",")
            sbr2.Append(AddParameter(pars2, ZType) & ",")
            sbr3.Append("[ZType],")
            ' From here the reversed values swap nodes, depths, coordinates, Gxbh, point codes and
            ' Lno against the forward ones.
            sbr.Append(AddParameter(pars1, StartNode) & ",")
            sbr2.Append(AddParameter(pars2, EndNode) & ",")
            sbr3.Append("[qdh],")
            ' Depths, ServiceLife and coordinates are appended as literal text, so they take no
            ' slot in pars1 or pars2.
            sbr.Append(S_Deep & ",")
            sbr2.Append(E_Deep & ",")
            sbr3.Append("[S_Deep],")
            sbr.Append(AddParameter(pars1, EndNode) & ",")
            sbr2.Append(AddParameter(pars2, StartNode) & ",")
            sbr3.Append("[zdh],")
            sbr.Append(E_Deep & ",")
            sbr2.Append(S_Deep & ",")
            sbr3.Append("[E_Deep],")
            sbr.Append(AddParameter(pars1, PSize) & ",")
            sbr2.Append(AddParameter(pars2, PSize) & ",")
            sbr3.Append("[PSize],")
            sbr.Append(AddParameter(pars1, Embedding) & ",")
            sbr2.Append(AddParameter(pars2, Embedding) & ",")
            sbr3.Append("[EmBed],")
            sbr.Append(AddParameter(pars1, Material) & ",")
            sbr2.Append(AddParameter(pars2, Material) & ",")
            sbr3.Append("[Material],")
            sbr.Append(ServiceLife & ",")
            sbr2.Append(ServiceLife & ",")
            sbr3.Append("[ServiceLife],")
            sbr.Append(startx & ",")
            sbr2.Append(endx & ",")
            sbr3.Append("[startx],")
            sbr.Append(starty & ",")
            sbr2.Append(endy & ",")
            sbr3.Append("[starty],")
            sbr.Append(starth & ",")
            sbr2.Append(endh & ",")
            sbr3.Append("[starth],")
            sbr.Append(endx & ",")
            sbr2.Append(startx & ",")
            sbr3.Append("[endx],")
            sbr.Append(endy & ",")
            sbr2.Append(starty & ",")
            sbr3.Append("[endy],")
            sbr.Append(endh & ",")
            sbr2.Append(starth & ",")
            sbr3.Append("[endh],")
            sbr.Append(AddParameter(pars1, Address) & ",")
            sbr2.Append(AddParameter(pars2, Address) & ",")
            sbr3.Append("[Address],")
            sbr.Append(AddParameter(pars1, Note) & ",")
            sbr2.Append(AddParameter(pars2, Note) & ",")
            sbr3.Append("[Note],")
            sbr.Append(AddParameter(pars1, [Interface]) & ",")
            sbr2.Append(AddParameter(pars2, [Interface]) & ",")
            sbr3.Append("[Interface],")
            sbr.Append(AddParameter(pars1, status.ToString) & ",")
            sbr2.Append(AddParameter(pars2, status.ToString) & ",")
            sbr3.Append("[status],")
            sbr.Append(AddParameter(pars1, Pressure) & ",")
            sbr2.Append(AddParameter(pars2, Pressure) & ",")
            sbr3.Append("[Pressure],")
            ' Unlike Update, a date at Date.MinValue is not turned into Null here; its long date
            ' string is stored.
            sbr.Append(AddParameter(pars1, MDate.ToLongDateString) & ",")
            sbr2.Append(AddParameter(pars2, MDate.ToLongDateString) & ",")
            sbr3.Append("[MDate],")
            sbr.Append(AddParameter(pars1, SDate.ToLongDateString) & ",")
            sbr2.Append(AddParameter(pars2, SDate.ToLongDateString) & ",")
            sbr3.Append("[SDate],")
            sbr.Append(AddParameter(pars1, Belong) & ",")
            sbr2.Append(AddParameter(pars2, Belong) & ",")
            sbr3.Append("[Belong],")
            sbr.Append(AddParameter(pars1, SUnit) & ",")
            sbr2.Append(AddParameter(pars2, SUnit) & ",")
            sbr3.Append("[SUnit],")
            sbr.Append(AddParameter(pars1, [Operator]) & ",")
            sbr2.Append(AddParameter(pars2, [Operator]) & ",")
            sbr3.Append("[Operator],")
            sbr.Append(AddParameter(pars1, DataSource.ToString) & ",")
            sbr2.Append(AddParameter(pars2, DataSource.ToString) & ",")
            sbr3.Append("[DataSource],")
            sbr.Append(AddParameter(pars1, LLong) & ",")
            sbr2.Append(AddParameter(pars2, LLong) & ",")
            sbr3.Append("[LLong],")
            sbr.Append(AddParameter(pars1, SType) & ",")
            sbr2.Append(AddParameter(pars2, SType) & ",")
            sbr3.Append("[SType],")
            sbr.Append(AddParameter(pars1, Plan) & ",")
            sbr2.Append(AddParameter(pars2, Plan) & ",")
            sbr3.Append("[Plan],")
            sbr.Append(AddParameter(pars1, StartNode & EndNode) & ",")
            sbr2.Append(AddParameter(pars2, EndNode & StartNode) & ",")
            sbr3.Append("[Gxbh],")
            '---------插入流向编号
            sbr.Append(AddParameter(pars1, S_Point) & ",")
            ' A Nothing point code is stored as "" because it passes through AddParameter.
            sbr2.Append(AddParameter(pars2, E_Point) & ",")
            sbr3.Append("[S_Point],")
            sbr.Append(AddParameter(pars1, E_Point) & ",")
            sbr2.Append(AddParameter(pars2, S_Point) & ",")
            sbr3.Append("[E_Point],")
            ' When this condition fails, the Lno column is left out of the column list and out of
            ' both value lists together, so the three stay aligned.
            If Not S_Point Is Nothing And Not E_Point Is Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    ' LineNo uses the Prj_No argument, because ProjectRow is only loaded after the
                    ' inserts.
                    LineNo = [Type] & Prj_No & S_Point.Substring(S_Point.Length - 6) & E_Point.Substring(E_Point.Length - 6)
                    sbr.Append(AddParameter(pars1, LineNo) & ",")
                    sbr2.Append(AddParameter(pars2, [Type] & Prj_No & E_Point.Substring(E_Point.Length - 6) & S_Point.Substring(S_Point.Length - 6)) & ",")
                    sbr3.Append("[Lno],")
                End If
            End If
            ' Flowdir is the only value fixed as a literal: '+' marks the forward row and '-' the
            ' reversed one, and the searches below depend on these marks.
            sbr.Append("'+',")
            sbr2.Append("'-',")
            sbr3.Append("[Flowdir],")
            ' The code lookup works as in Update, through conn2 by Type, and gives an empty string
            ' when nothing matches.
            Dim Code As String = ""
            sql = "select * from gxbm where GXZL = ?"
            Dim sqlAdpter As New OleDbDataAdapter(sql, conn2)
            sqlAdpter.SelectCommand.Parameters.AddWithValue("?", If([Type], ""))
            Dim dt As New DataTable
            sqlAdpter.Fill(dt)
            If dt.Rows.Count > 0 Then
                Code = dt.Rows(0)("GXBM").ToString
            End If
            sbr.Append(AddParameter(pars1, Code) & ",")
            sbr2.Append(AddParameter(pars2, Code) & ",")
            sbr3.Append("[Code],")
            ' Drops the trailing comma from all three builders.
            sbr.Length -= 1
            sbr2.Length -= 1
            sbr3.Length -= 1
            sql = "insert into Line(" & sbr3.ToString & ") values(" & sbr.ToString & ")"
            Dim cmd1 As OleDb.OleDbCommand = NewCommand(sql, conn1, pars1.ToArray)
            cmd1.ExecuteNonQuery()
            ' The reversed row uses the same column list, with its own values and parameters.
            sql = "insert into Line(" & sbr3.ToString & ") values(" & sbr2.ToString & ")"
            cmd1 = NewCommand(sql, conn1, pars2.ToArray)
            cmd1.ExecuteNonQuery()
            ' The new rows are found again by their node pair and Flowdir. If several Line rows
            ' share them, the one with the highest ID is taken. If none is found, FirstRowId
            ' and ProjectRow keep their previous values.
            sql = "select * from Line where qdh = ? and zdh = ? and FlowDir = '+' order by ID desc"
            ' A new table and adapter are used for each search, because Fill would otherwise
            ' append these rows to the gxbm rows already in dt.
            dt = New DataTable
            sqlAdpter = New OleDbDataAdapter(sql, conn1)
            sqlAdpter.SelectCommand.Parameters.AddWithValue("?", If(StartNode, ""))
            sqlAdpter.SelectCommand.Parameters.AddWithValue("?", If(EndNode, ""))
            sqlAdpter.Fill(dt)
            If dt.Rows.Count > 0 Then
                ' ProjectRow keeps the whole forward row; Update and UpdateDX later read Prj_No
                ' from it.
                ProjectRow = dt.Rows(0)
                ' The first column of the row is taken as the forward row's ID.
                FirstRowId = ProjectRow(0) '得到最后插入的行的主键
            End If
            ' The reversed row is searched with the nodes exchanged, because its qdh holds
            ' EndNode.
            sql = "select * from Line where qdh = ? and zdh = ? and FlowDir = '-' order by ID desc"
            dt = New DataTable
            sqlAdpter = New OleDbDataAdapter(sql, conn1)
            sqlAdpter.SelectCommand.Parameters.AddWithValue("?", If(EndNode, ""))
            sqlAdpter.SelectCommand.Parameters.AddWithValue("?", If(StartNode, ""))
            sqlAdpter.Fill(dt)
            If dt.Rows.Count > 0 Then
                ' EndId is read by column name, and it keeps its old value if no row matches.
                EndId = dt.Rows(0)("ID") '得到最后插入的行的主键
            End If

        End Sub

        ''' <summary>
        ''' Queues the value, with Nothing replaced by "", and returns the "?" to place in the SQL
        ''' text in the same expression, which keeps the text and the list in step. Every value
        ''' passes as a String.
        ''' </summary>
        Private Shared Function AddParameter(ByVal pars As List(Of Object), ByVal value As String) As String
            pars.Add(If(value, ""))
            Return "?"
        End Function

        ''' <summary>
        ''' OleDb binds "?" placeholders by position, not by name, so the values must come in
        ''' placeholder order and their count must equal the number of "?" in sql.
        ''' </summary>
        Private Shared Function NewCommand(ByVal sql As String, ByVal conn As OleDb.OleDbConnection, ByVal ParamArray values() As Object) As OleDb.OleDbCommand
            Dim cmd As New OleDb.OleDbCommand(sql, conn)
            For Each value As Object In values
                ' A Nothing value is sent as an empty string rather than as a database null.
                cmd.Parameters.AddWithValue("?", If(value, ""))
            Next
            Return cmd
        End Function
    End Class
End Class
