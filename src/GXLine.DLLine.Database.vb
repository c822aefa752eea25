' Writes pipeline line records into a Line table over OLE DB and exposes line attributes for
' editing in a property grid. The GXLine helpers SqlArg and NewParamCommand turn field values into
' positional ? parameters, and every DLLine write method uses them. Insert stores a forward row
' and a swapped reverse row, InsertDX stores one row with a computed flow direction, and both then
' reload the new rows to set LineRow and FirstRowId (Insert also sets EndLineId). UpdateDX and
' DeleteLine depend on those IDs, so one of the insert methods, or other code setting them, must
' run first. Each write also reads a code from the gxbm table through the second connection.
Imports System.Data.OleDb

Partial Public Class GXLine

    ''' <summary>
    ''' Adds the value to the caller's parameter list and returns the ? marker. OLE DB matches
    ''' markers by position, so SqlArg calls must run in the same order their markers appear in the
    ''' final SQL text. Values spliced in as literals, such as SqlNumber output or Long fields, add
    ''' no entry.
    ''' </summary>
    Friend Shared Function SqlArg(ByVal values As List(Of Object), ByVal value As Object) As String
        values.Add(value)
        Return "?"
    End Function

    ''' <summary>
    ''' Binds each value in enumeration order as a positional parameter. A Nothing value is bound as
    ''' an empty string, so an unset text field is written as '' rather than as database Null.
    ''' </summary>
    Friend Shared Function NewParamCommand(ByVal sql As String, ByVal conn As OleDbConnection, ByVal values As IEnumerable(Of Object)) As OleDbCommand
        Dim cmd As New OleDbCommand(sql, conn)
        For Each value As Object In values
            cmd.Parameters.AddWithValue("?", If(value, ""))
        Next
        Return cmd
    End Function

    Partial Public Class DLLine

        ''' <summary>
        ''' Rewrites the row whose ID is FirstRowId in separate statements: attributes, coordinates,
        ''' bottom and crown heights, then point numbers and Lno. They are not wrapped in a
        ''' transaction, so an exception partway leaves the earlier statements applied. conn1 holds
        ''' the Line table and conn2 the gxbm lookup.
        ''' </summary>
        Public Sub UpdateDX(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection)
            Dim s As String
            Dim cmd As OleDbCommand
            Dim sb As New Text.StringBuilder
            Dim ps As New List(Of Object)
            sb.Append("Type = " & SqlArg(ps, Type) & ",")
            sb.Append("qdh = " & SqlArg(ps, qdh) & ",")
            ' Doubles and Long fields are concatenated into the text and take no parameter; only
            ' the SqlArg fields fill ps, in the order they appear.
            sb.Append("S_Deep = " & SqlNumber(S_Deep) & ",")
            sb.Append("zdh = " & SqlArg(ps, zdh) & ",")
            sb.Append("E_Deep = " & SqlNumber(E_Deep) & ",")
            sb.Append("PSize = " & SqlArg(ps, PSize) & ",")
            sb.Append("EmBed = " & SqlArg(ps, EmBed) & ",")
            sb.Append("Material = " & SqlArg(ps, Material) & ",")
            sb.Append("ServiceLife = " & ServiceLife & ",")
            sb.Append("Address = " & SqlArg(ps, Address) & ",")
            sb.Append("[Note] = " & SqlArg(ps, Note) & ",")
            sb.Append("status = " & SqlArg(ps, status.ToString) & ",")
            sb.Append("Voltage = " & SqlArg(ps, Voltage) & ",")
            sb.Append("CabNum = " & CabNum & ",")
            sb.Append("TotalHole = " & TotalHole & ",")
            sb.Append("UsedHole = " & UsedHole & ",")
            sb.Append("HXL = " & SqlArg(ps, HXL) & ",")
            sb.Append("PDS = " & SqlArg(ps, PDS) & ",")
            sb.Append("Mat_Cen = " & SqlArg(ps, Mat_Cen) & ",")
            ' Date.MinValue marks an unset date and becomes a literal Null with no parameter.
            ' Other dates are sent as ToLongDateString text, which follows the current culture.
            sb.Append("MDate = " & If(MDate = Date.MinValue, "Null", SqlArg(ps, MDate.ToLongDateString)) & ",")
            sb.Append("SDate = " & If(SDate = Date.MinValue, "Null", SqlArg(ps, SDate.ToLongDateString)) & ",")
            sb.Append("Belong = " & SqlArg(ps, Belong) & ",")
            sb.Append("SUnit = " & SqlArg(ps, SUnit) & ",")
            sb.Append("Operator = " & SqlArg(ps, [Operator]) & ",")
            sb.Append("DataSource = " & SqlArg(ps, DataSource.ToString) & ",")
            sb.Append("LLong = " & SqlArg(ps, LLong) & ",")
            sb.Append("SType = " & SqlArg(ps, SType) & ",")
            sb.Append("Plan = " & SqlArg(ps, Plan) & ",")

            Dim code As String = ""
            ' Code is the GXBM value of the first gxbm row whose GXZL equals Type. If no row
            ' matches, an empty string is written.
            Dim sql As String = "select * from gxbm where GXZL = ?"
            Dim da As New OleDbDataAdapter(NewParamCommand(sql, conn2, New Object() {Type}))
            Dim dt As New DataTable
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                code = dt.Rows(0).Item("GXBM").ToString
            End If
            sb.Append("Code = " & SqlArg(ps, code) & ",")
            ' Gxbh joins qdh and zdh with no separator, so J1 and J2 give J1J2.
            sb.Append("Gxbh = " & SqlArg(ps, qdh & zdh) & ",")

            Dim dl As String = Getdalei(Type)

            sb.Append("ZType = " & SqlArg(ps, dl) & ",")

            ' Removes the trailing comma, because every field above ends with one.
            sb.Length = sb.Length - 1
            ' FirstRowId is concatenated directly, so it must already hold the target row's ID.
            s = "update Line set " & sb.ToString & " where ID=" & FirstRowId
            cmd = NewParamCommand(s, conn1, ps)
            cmd.ExecuteNonQuery()

            ' Coordinates go in as SqlNumber literals only, so this statement uses a plain command
            ' with no parameters.
            s = "update Line set startx=" & SqlNumber(startx) & ",starty=" & SqlNumber(starty) & ",starth=" & SqlNumber(starth) & _
                ",endx=" & SqlNumber(endx) & ",endy=" & SqlNumber(endy) & ",endh=" & SqlNumber(endh) & _
                " where line.ID=" & FirstRowId

            cmd = New OleDbCommand(s, conn1)
            cmd.ExecuteNonQuery()
            '地沟计算
            Dim psizex As String
            Dim psize1 As String
            Dim em As String
            Dim sder As String
            Dim eder As String
            Dim asx As Double
            Dim aex As Double
            Dim sbx As String
            Dim sbbx As String
            Dim sby As String
            Dim sbby As String
            Dim iposition As Integer
            ' Any conversion failure here, such as a non-numeric PSize or depth, shows its message.
            ' The bottom and top columns then keep their old values, while the updates above have
            ' already run and the line number update below still runs.
            Try
                ' With an empty Type this whole block is skipped, and the bottom and crown columns
                ' are left as they were.
                If Type <> "" Then
                    psize1 = PSize
                    psizex = "0"
                    sder = ""
                    eder = ""
                    em = EmBed
                    asx = starth
                    aex = endh
                    sder = S_Deep.ToString
                    eder = E_Deep.ToString
                    sbx = "0"
                    sbbx = "0"
                    sby = "0"
                    sbby = "0"
                    ' An empty PSize counts as 0, so bottom and crown come out equal.
                    If psize1 = "" Then psize1 = "0"
                    iposition = 0
                    ' For a size such as 400X300, the text after the first upper-case X is used:
                    ' 300 / 1000 gives 0.3. A single value such as 200 gives 0.2. An X at index 0
                    ' falls to the Else branch, and that conversion throws.
                    iposition = psize1.IndexOf("X")
                    If iposition > 0 Then
                        psizex = (Convert.ToDouble(psize1.Substring(iposition + 1)) / 1000).ToString
                    Else
                        psizex = Convert.ToString(Convert.ToDouble(psize1) / 1000)
                    End If
                    ' For types HS, YS, WS and AS, and for the three ditch embed values, the depth
                    ' point is the bottom: bottom = starth − S_Deep and crown adds the size.
                    ' Otherwise the depth point is the crown and bottom subtracts the size. With
                    ' starth 50, S_Deep 1.2 and size 0.3, the first case gives about 48.8 and
                    ' 49.1, the other 48.5 and 48.8.
                    If Type = "HS" Or Type = "YS" Or Type = "WS" Or Type = "AS" Then
                        sbx = Convert.ToString(asx - Convert.ToDouble(sder)).Trim
                        sbbx = Convert.ToString(asx - Convert.ToDouble(sder) + Convert.ToDouble(psizex)).Trim
                    ElseIf em = "方沟" Or em = "管沟" Or em = "矩形管沟" Then
                        sbx = Convert.ToString(asx - Convert.ToDouble(sder)).Trim
                        sbbx = Convert.ToString(asx - Convert.ToDouble(sder) + Convert.ToDouble(psizex)).Trim
                    Else
                        sbx = Convert.ToString(asx - Convert.ToDouble(sder) - Convert.ToDouble(psizex)).Trim
                        sbbx = Convert.ToString(asx - Convert.ToDouble(sder)).Trim
                    End If
                    ' The same three cases are applied at the end point, using endh and E_Deep.
                    If Type = "HS" Or Type = "YS" Or Type = "WS" Or Type = "AS" Then
                        sby = Convert.ToString(aex - Convert.ToDouble(eder)).Trim
                        sbby = Convert.ToString(aex - Convert.ToDouble(eder) + Convert.ToDouble(psizex)).Trim
                    ElseIf em = "方沟" Or em = "管沟" Or em = "矩形管沟" Then
                        sby = Convert.ToString(aex - Convert.ToDouble(eder)).Trim
                        sbby = Convert.ToString(aex - Convert.ToDouble(eder) + Convert.ToDouble(psizex)).Trim
                    Else
                        sby = Convert.ToString(aex - Convert.ToDouble(eder) - Convert.ToDouble(psizex)).Trim
                        sbby = Convert.ToString(aex - Convert.ToDouble(eder)).Trim
                    End If
                    ' Heights are stored as quoted text from Double.ToString, so the decimal
                    ' separator follows the current culture.
                    s = "update line set startbottom='" & sbx & "',endbottom='" & sby & "',startcrow='" & sbbx & "',endcrow='" & sbby & "' where ID=" & FirstRowId
                    cmd = New OleDbCommand(s, conn1)
                    cmd.ExecuteNonQuery()
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            ' The length test is nested because VB's And does not short-circuit; in one combined
            ' condition, Length would be read on a Nothing point.
            If S_Point IsNot Nothing And E_Point IsNot Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    ' The project number is read from LineRow, so LineRow must already hold this
                    ' line's row, as Insert and InsertDX leave it.
                    Dim prj_no As String = LineRow.Item("Prj_No")
                    ' Lno is Type, project number, and the last six characters of each point
                    ' number. With Type JS, project 01 and points P0000123456 and P0000123457, it
                    ' is JS01123456123457.
                    LineNo = Type & prj_no & S_Point.Substring(S_Point.Length - 6) & E_Point.Substring(E_Point.Length - 6)
                    Dim Lno1 As String = Type & prj_no & E_Point.Substring(E_Point.Length - 6) & S_Point.Substring(S_Point.Length - 6)
                    s = "update Line set S_Point=?,E_Point=?,Lno=? where ID=" & FirstRowId
                    cmd = NewParamCommand(s, conn1, New Object() {S_Point, E_Point, LineNo})
                    cmd.ExecuteNonQuery()
                End If
            End If
        End Sub
        ''' <summary>
        ''' Stores the line as two rows sharing one column list: a forward row with Flowdir '+' and
        ''' a reverse row with Flowdir '-'. The reverse row swaps start and end for point ids,
        ''' depths, coordinates, point numbers, Gxbh and Lno. Both rows are then reloaded so
        ''' FirstRowId and EndLineId hold their IDs for UpdateDX and DeleteLine.
        ''' </summary>
        Public Sub Insert(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection, _
                           ByVal Prj_Name As String, ByVal Prj_No As String)
            Dim s As String
            Dim cmd As OleDbCommand
            Dim sbd, sdb As New Text.StringBuilder
            Dim sbfield As New Text.StringBuilder
            ' pd and sbd build the forward row, pdb and sdb the reverse. Each field must be added
            ' to both in the same order so their markers stay aligned with the shared sbfield
            ' list.
            Dim pd, pdb As New List(Of Object)

            sbd.Append(SqlArg(pd, Prj_Name) & ",")
            sdb.Append(SqlArg(pdb, Prj_Name) & ",")
            sbfield.Append("[Prj_Name],")
            sbd.Append(SqlArg(pd, Prj_No) & ",")
            sdb.Append(SqlArg(pdb, Prj_No) & ",")
            sbfield.Append("[Prj_No],")
            sbd.Append(SqlArg(pd, Type) & ",")
            sdb.Append(SqlArg(pdb, Type) & ",")
            sbfield.Append("[Type],")
            Dim dl As String = Getdalei(Type)
            sbd.Append(SqlArg(pd, dl) & ",")
            sdb.Append(SqlArg(pdb, dl) & ",")
            sbfield.Append("[ZType],")
            sbd.Append(SqlArg(pd, qdh) & ",")
            ' The reverse row's qdh column receives zdh, and its zdh column below receives qdh.
            sdb.Append(SqlArg(pdb, zdh) & ",")
            sbfield.Append("[qdh],")
            sbd.Append(SqlNumber(S_Deep) & ",")
            sdb.Append(SqlNumber(E_Deep) & ",")
            sbfield.Append("[S_Deep],")
            sbd.Append(SqlArg(pd, zdh) & ",")
            sdb.Append(SqlArg(pdb, qdh) & ",")
            sbfield.Append("[zdh],")
            sbd.Append(SqlNumber(E_Deep) & ",")
            sdb.Append(SqlNumber(S_Deep) & ",")
            sbfield.Append("[E_Deep],")
            sbd.Append(SqlArg(pd, PSize) & ",")
            sdb.Append(SqlArg(pdb, PSize) & ",")
            sbfield.Append("[PSize],")
            sbd.Append(SqlArg(pd, EmBed) & ",")
            sdb.Append(SqlArg(pdb, EmBed) & ",")
            sbfield.Append("[EmBed],")
            sbd.Append(SqlArg(pd, Material) & ",")
            sdb.Append(SqlArg(pdb, Material) & ",")
            sbfield.Append("[Material],")
            sbd.Append(ServiceLife & ",")
            sdb.Append(ServiceLife & ",")
            sbfield.Append("[ServiceLife],")
            sbd.Append(SqlNumber(startx) & ",")
            sdb.Append(SqlNumber(endx) & ",")
            sbfield.Append("[startx],")
            sbd.Append(SqlNumber(starty) & ",")
            sdb.Append(SqlNumber(endy) & ",")
            sbfield.Append("[starty],")
            sbd.Append(SqlNumber(starth) & ",")
            sdb.Append(SqlNumber(endh) & ",")
            sbfield.Append("[starth],")
            sbd.Append(SqlNumber(endx) & ",")
            sdb.Append(SqlNumber(startx) & ",")
            sbfield.Append("[endx],")
            sbd.Append(SqlNumber(endy) & ",")
            sdb.Append(SqlNumber(starty) & ",")
            sbfield.Append("[endy],")
            sbd.Append(SqlNumber(endh) & ",")
            sdb.Append(SqlNumber(starth) & ",")
            sbfield.Append("[endh],")
            sbd.Append(SqlArg(pd, Address) & ",")
            sdb.Append(SqlArg(pdb, Address) & ",")
            sbfield.Append("[Address],")
            sbd.Append(SqlArg(pd, Note) & ",")
            sdb.Append(SqlArg(pdb, Note) & ",")
            sbfield.Append("[Note],")
            sbd.Append(SqlArg(pd, status.ToString) & ",")
            sdb.Append(SqlArg(pdb, status.ToString) & ",")
            sbfield.Append("[status],")
            sbd.Append(SqlArg(pd, Voltage) & ",")
            sdb.Append(SqlArg(pdb, Voltage) & ",")
            sbfield.Append("[Voltage],")
            sbd.Append(CabNum & ",")
            sdb.Append(CabNum & ",")
            sbfield.Append("[CabNum],")
            sbd.Append(TotalHole & ",")
            sdb.Append(TotalHole & ",")
            sbfield.Append("[TotalHole],")
            sbd.Append(UsedHole & ",")
            sdb.Append(UsedHole & ",")
            sbfield.Append("[UsedHole],")
            sbd.Append(SqlArg(pd, HXL) & ",")
            sdb.Append(SqlArg(pdb, HXL) & ",")
            sbfield.Append("[HXL],")
            sbd.Append(SqlArg(pd, PDS) & ",")
            sdb.Append(SqlArg(pdb, PDS) & ",")
            sbfield.Append("[PDS],")
            sbd.Append(SqlArg(pd, Mat_Cen) & ",")
            sdb.Append(SqlArg(pdb, Mat_Cen) & ",")
            sbfield.Append("[Mat_Cen],")
            ' Unlike UpdateDX, an unset Date.MinValue is not turned into Null here; it is written
            ' as its long date string.
            sbd.Append(SqlArg(pd, MDate.ToLongDateString) & ",")
            sdb.Append(SqlArg(pdb, MDate.ToLongDateString) & ",")
            sbfield.Append("[MDate],")
            sbd.Append(SqlArg(pd, SDate.ToLongDateString) & ",")
            sdb.Append(SqlArg(pdb, SDate.ToLongDateString) & ",")
            sbfield.Append("[SDate],")
            sbd.Append(SqlArg(pd, Belong) & ",")
            sdb.Append(SqlArg(pdb, Belong) & ",")
            sbfield.Append("[Belong],")
            sbd.Append(SqlArg(pd, SUnit) & ",")
            sdb.Append(SqlArg(pdb, SUnit) & ",")
            sbfield.Append("[SUnit],")
            sbd.Append(SqlArg(pd, [Operator]) & ",")
            sdb.Append(SqlArg(pdb, [Operator]) & ",")
            sbfield.Append("[Operator],")
            sbd.Append(SqlArg(pd, DataSource.ToString) & ",")
            sdb.Append(SqlArg(pdb, DataSource.ToString) & ",")
            sbfield.Append("[DataSource],")
            sbd.Append(SqlArg(pd, LLong) & ",")
            sdb.Append(SqlArg(pdb, LLong) & ",")
            sbfield.Append("[LLong],")
            sbd.Append(SqlArg(pd, SType) & ",")
            sdb.Append(SqlArg(pdb, SType) & ",")
            sbfield.Append("[SType],")
            sbd.Append(SqlArg(pd, Plan) & ",")
            sdb.Append(SqlArg(pdb, Plan) & ",")
            sbfield.Append("[Plan],")
            sbd.Append(SqlArg(pd, qdh & zdh) & ",")
            sdb.Append(SqlArg(pdb, zdh & qdh) & ",")
            sbfield.Append("[Gxbh],")
            sbd.Append(SqlArg(pd, S_Point) & ",")
            sdb.Append(SqlArg(pdb, E_Point) & ",")
            sbfield.Append("[S_Point],")
            sbd.Append(SqlArg(pd, E_Point) & ",")
            sdb.Append(SqlArg(pdb, S_Point) & ",")
            sbfield.Append("[E_Point],")
            ' Lno is added to both rows or to neither, which keeps column and value counts equal.
            ' The reverse Lno puts the end point's six characters first.
            If S_Point IsNot Nothing And E_Point IsNot Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    LineNo = Type & Prj_No & S_Point.Substring(S_Point.Length - 6) & E_Point.Substring(E_Point.Length - 6)
                    sbd.Append(SqlArg(pd, LineNo) & ",")
                    sdb.Append(SqlArg(pdb, Type & Prj_No & E_Point.Substring(E_Point.Length - 6) & S_Point.Substring(S_Point.Length - 6)) & ",")
                    sbfield.Append("[Lno],")
                End If
            End If
            ' Flowdir is a literal, '+' for the forward row and '-' for the reverse row. The
            ' lookups below rely on this to tell the rows apart.
            sbd.Append("'+',")
            sdb.Append("'-',")
            sbfield.Append("[Flowdir],")
            Dim code As String = ""
            Dim sql As String = "select * from gxbm where GXZL = ?"
            Dim da As New OleDbDataAdapter(NewParamCommand(sql, conn2, New Object() {Type}))
            Dim dt As New DataTable
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                code = dt.Rows(0).Item("GXBM").ToString
            End If
            sbd.Append(SqlArg(pd, code) & ",")
            sdb.Append(SqlArg(pdb, code) & ",")
            sbfield.Append("[Code],")
            ' Removes the trailing comma from both value lists and from the column list.
            sbd.Length = sbd.Length - 1
            sdb.Length = sdb.Length - 1
            sbfield.Length = sbfield.Length - 1
            s = "insert into Line(" & sbfield.ToString & ") values(" & sbd.ToString & ")"
            cmd = NewParamCommand(s, conn1, pd)
            ' The two inserts are separate statements. If the second one throws, the forward row
            ' remains without its reverse.
            cmd.ExecuteNonQuery()
            s = "insert into Line(" & sbfield.ToString & ") values(" & sdb.ToString & ")"
            cmd = NewParamCommand(s, conn1, pdb)
            cmd.ExecuteNonQuery()
            ' Looks up the new forward row by its qdh/zdh pair and Flowdir. If earlier rows share
            ' them, the newest (highest ID) is used. If nothing is found, LineRow and FirstRowId
            ' keep their previous values.
            s = "select * from Line where qdh = ? and zdh = ? and FlowDir = '+' order by ID desc"
            dt = New DataTable
            da = New OleDbDataAdapter(NewParamCommand(s, conn1, New Object() {qdh, zdh}))
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                LineRow = dt.Rows(0)
                ' Column 0 of the row is taken as its ID.
                FirstRowId = LineRow(0)
            End If
            s = "select * from Line where qdh = ? and zdh = ? and FlowDir = '-' order by ID desc"
            dt = New DataTable
            ' The reverse row stores zdh in its qdh column and qdh in its zdh column, so the
            ' parameters are passed swapped.
            da = New OleDbDataAdapter(NewParamCommand(s, conn1, New Object() {zdh, qdh}))
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                EndLineId = dt.Rows(0).Item("ID")
            End If
        End Sub
        ''' <summary>
        ''' Inserts one row with no reverse counterpart. lx is used as Flowdir when it is '+' or
        ''' '-'; any other value is replaced by a direction derived from the coordinates. Afterwards
        ''' only LineRow and FirstRowId are refreshed, and EndLineId is not set here.
        ''' </summary>
        Public Sub InsertDX(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection, _
                           ByVal Prj_Name As String, ByVal Prj_No As String, ByVal lx As String)
            Dim s As String
            Dim cmd As OleDbCommand
            Dim sbd As New Text.StringBuilder
            Dim sbfield As New Text.StringBuilder
            Dim pd As New List(Of Object)

            sbd.Append(SqlArg(pd, Prj_Name) & ",")
            sbfield.Append("[Prj_Name],")
            sbd.Append(SqlArg(pd, Prj_No) & ",")
            sbfield.Append("[Prj_No],")
            sbd.Append(SqlArg(pd, Type) & ",")
            sbfield.Append("[Type],")
            Dim dl As String = Getdalei(Type)
            sbd.Append(SqlArg(pd, dl) & ",")
            sbfield.Append("[ZType],")
            sbd.Append(SqlArg(pd, qdh) & ",")
            sbfield.Append("[qdh],")
            sbd.Append(SqlNumber(S_Deep) & ",")
            sbfield.Append("[S_Deep],")
            sbd.Append(SqlArg(pd, zdh) & ",")
            sbfield.Append("[zdh],")
            sbd.Append(SqlNumber(E_Deep) & ",")
            sbfield.Append("[E_Deep],")
            sbd.Append(SqlArg(pd, PSize) & ",")
            sbfield.Append("[PSize],")
            sbd.Append(SqlArg(pd, EmBed) & ",")
            sbfield.Append("[EmBed],")
            sbd.Append(SqlArg(pd, Material) & ",")
            sbfield.Append("[Material],")
            sbd.Append(ServiceLife & ",")
            sbfield.Append("[ServiceLife],")
            sbd.Append(SqlNumber(startx) & ",")
            sbfield.Append("[startx],")
            sbd.Append(SqlNumber(starty) & ",")
            sbfield.Append("[starty],")
            sbd.Append(SqlNumber(starth) & ",")
            sbfield.Append("[starth],")
            sbd.Append(SqlNumber(endx) & ",")
            sbfield.Append("[endx],")
            sbd.Append(SqlNumber(endy) & ",")
            sbfield.Append("[endy],")
            sbd.Append(SqlNumber(endh) & ",")
            sbfield.Append("[endh],")
            sbd.Append(SqlArg(pd, Address) & ",")
            sbfield.Append("[Address],")
            sbd.Append(SqlArg(pd, Note) & ",")
            sbfield.Append("[Note],")
            sbd.Append(SqlArg(pd, status.ToString) & ",")
            sbfield.Append("[status],")
            sbd.Append(SqlArg(pd, Voltage) & ",")
            sbfield.Append("[Voltage],")
            sbd.Append(CabNum & ",")
            sbfield.Append("[CabNum],")
            sbd.Append(TotalHole & ",")
            sbfield.Append("[TotalHole],")
            sbd.Append(UsedHole & ",")
            sbfield.Append("[UsedHole],")
            sbd.Append(SqlArg(pd, HXL) & ",")
            sbfield.Append("[HXL],")
            sbd.Append(SqlArg(pd, PDS) & ",")
            sbfield.Append("[PDS],")
            sbd.Append(SqlArg(pd, Mat_Cen) & ",")
            sbfield.Append("[Mat_Cen],")
            sbd.Append(SqlArg(pd, MDate.ToLongDateString) & ",")
            sbfield.Append("[MDate],")
            sbd.Append(SqlArg(pd, SDate.ToLongDateString) & ",")
            sbfield.Append("[SDate],")
            sbd.Append(SqlArg(pd, Belong) & ",")
            sbfield.Append("[Belong],")
            sbd.Append(SqlArg(pd, SUnit) & ",")
            sbfield.Append("[SUnit],")
            sbd.Append(SqlArg(pd, [Operator]) & ",")
            sbfield.Append("[Operator],")
            sbd.Append(SqlArg(pd, DataSource.ToString) & ",")
            sbfield.Append("[DataSource],")
            sbd.Append(SqlArg(pd, LLong) & ",")
            sbfield.Append("[LLong],")
            sbd.Append(SqlArg(pd, SType) & ",")
            sbfield.Append("[SType],")
            sbd.Append(SqlArg(pd, Plan) & ",")
            sbfield.Append("[Plan],")
            sbd.Append(SqlArg(pd, qdh & zdh) & ",")
            sbfield.Append("[Gxbh],")

            sbd.Append(SqlArg(pd, S_Point) & ",")
            sbfield.Append("[S_Point],")
            sbd.Append(SqlArg(pd, E_Point) & ",")
            sbfield.Append("[E_Point],")
            If S_Point IsNot Nothing And E_Point IsNot Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    LineNo = Type & Prj_No & S_Point.Substring(S_Point.Length - 6) & E_Point.Substring(E_Point.Length - 6)
                    sbd.Append(SqlArg(pd, LineNo) & ",")
                    sbfield.Append("[Lno],")
                End If
            End If
            ' 获取流向(Flowdir)
            If lx <> "+" And lx <> "-" Then
                Dim flowdir As String
                Dim dy As Double = 0, dx As Double = 0
                ' The rule below reduces to '+' when dx + dy ≥ 0. From (0,0), an end at (10,−5)
                ' has slope −0.5 and gives '+'. An end at (10,−20) has slope −2 and gives '-'. An
                ' end at (−10,20) has dx < 0 and slope −2, so it gives '+'.
                dx = endx - startx
                dy = endy - starty
                If dx = 0 Then
                    If dy > 0 Then
                        flowdir = "+"
                    ElseIf dy = 0 Then
                        ' For a zero-length line the point ids decide: '-' when qdh sorts at or
                        ' after zdh under StrComp, otherwise '+'.
                        If StrComp(qdh, zdh) >= 0 Then
                            flowdir = "-"
                        Else
                            flowdir = "+"
                        End If
                    Else
                        flowdir = "-"
                    End If
                ElseIf dx > 0 And dy / dx >= -1 Or dx < 0 And dy / dx <= -1 Then
                    flowdir = "+"
                Else
                    flowdir = "-"
                End If
                lx = flowdir
            End If
            sbd.Append(SqlArg(pd, lx) & ",")
            sbfield.Append("[Flowdir],")

            Dim code As String = ""
            Dim sql As String = "select * from gxbm where GXZL = ?"
            Dim da As New OleDbDataAdapter(NewParamCommand(sql, conn2, New Object() {Type}))
            Dim dt As New DataTable
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                code = dt.Rows(0).Item("GXBM").ToString
            End If
            sbd.Append(SqlArg(pd, code) & ",")
            sbfield.Append("[Code],")
            sbd.Length = sbd.Length - 1
            sbfield.Length = sbfield.Length - 1
            s = "insert into Line(" & sbfield.ToString & ") values(" & sbd.ToString & ")"
            cmd = NewParamCommand(s, conn1, pd)
            cmd.ExecuteNonQuery()
            ' There is no Flowdir filter, so the highest-ID row with this qdh and zdh is taken,
            ' whatever its direction.
            s = "select * from Line where qdh = ? and zdh = ? order by ID desc"
            dt = New DataTable
            da = New OleDbDataAdapter(NewParamCommand(s, conn1, New Object() {qdh, zdh}))
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                LineRow = dt.Rows(0)
                ' Column 0 is again taken as the ID.
                FirstRowId = LineRow(0)
            End If
        End Sub
        Public Sub DeleteLine(ByVal conn1 As OleDbConnection)
            ' Removes both rows of an Insert pair in one statement, using the Access-style delete
            ' * form. An ID that matches no row removes nothing.
            Dim s As String = "delete * from Line where ID=" & FirstRowId & " or ID =" & EndLineId
            Dim cmd As OleDbCommand = New OleDbCommand(s, conn1)
            cmd.ExecuteNonQuery()
        End Sub
        ''' <summary>
        ''' Supplies the fixed choice list a property grid shows for a property that uses this
        ''' converter.
        ''' </summary>
        Public Class DL_Type
            Inherits StringArray
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) _
                        As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim myStringArray() As String = {"GD", "SD", "FD", "LD", "ZX"}
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(myStringArray)
            End Function
        End Class
        ''' <summary>
        ''' Fixed material choices offered in the property grid's drop-down.
        ''' </summary>
        Public Class DL_Material
            Inherits StringArray
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) _
                        As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim myStringArray() As String = {"砼", "PVC", "砖", "钢", "塑胶", "HDPE", "MPP", "其它"}
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(myStringArray)
            End Function
        End Class
        ''' <summary>
        ''' Fixed voltage choices offered in the property grid's drop-down.
        ''' </summary>
        Public Class DL_Voltage
            Inherits StringArray
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) _
                        As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim myStringArray() As String = {"0.22kV", "0.38kV", "10kV", "220kV"}
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(myStringArray)
            End Function
        End Class
        ''' <summary>
        ''' The database receives DataSource.ToString, which is the member name, not the number 1–4.
        ''' Renaming a member changes the text written for new rows.
        ''' </summary>
        Public Enum DataSourceEnum
            探测 = 1
            施工图 = 2
            竣工图 = 3
            推测 = 4
        End Enum
        ''' <summary>
        ''' Status is stored through ToString as the member name, not its value 0–3, so renaming
        ''' members changes stored text.
        ''' </summary>
        Public Enum statusEnum
            新建 = 0
            改建 = 1
            扩建 = 2
            报废 = 3
        End Enum

    End Class

    <System.ComponentModel.TypeConverter(GetType(PropertyOrdering.PropertySorter))> _
    Partial Public Class TXLine
        Private StartLineId, EndLineId As Long
        Private dbSource As String
        Private S_Point As String        '起点物探点号
        Private E_Point As String        '终点物探点号
        Private _lineNo As String        '线标
        Private _lineCode As String      '线段编号/管线编号
        ''' <summary>
        ''' Public row holding this line's record, set from the database by other code.
        ''' </summary>
        Public LineRow As DataRow
        Private Type As String
        Private _startNodeId As String
        Private S_Deep As Double
        Private _endNodeId As String
        Private E_Deep As Double
        Private PSize As String
        Private EmbedMode As String
        Private Material As String
        Private ServiceLife As Long
        Private startx As Double
        Private starty As Double
        Private starth As Double
        Private endx As Double
        Private endy As Double
        Private endh As Double
        Private Address As String
        Private Note As String
        Private status As statusEnum
        Private Voltage As String
        Private CabNum As Long
        Private TotalHole As Long
        Private UsedHole As Long
        Private _layoutSpec As String
        Private _casingSize As String
        Private _coreMaterial As String
        Private MDate As Date
        Private SDate As Date
        Private Belong As String
        Private SUnit As String
        Private [Operator] As String
        Private DataSource As DataSourceEnum
        Private LLong As String
        Private SType As String
        Private Plan As String
        ''' <summary>
        ''' PropertyOrder places the property in the grid through the class-level PropertySorter,
        ''' Category groups it and Description is its help text. TX_Type supplies the choice list.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(1), System.ComponentModel.TypeConverter(GetType(TX_Type)), ComponentModel.Description("管线种类代码"), ComponentModel.Category("1.基本属性")> _
        Public Property 管线类别() As String
            Get
                Return Type
            End Get
            Set(ByVal value As String)
                Type = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(5), ComponentModel.Description("管线起始点的预编点号"), ComponentModel.Category("1.基本属性")> _
        Public Property 起点预编点号() As String
            Get
                Return _startNodeId
            End Get
            Set(ByVal value As String)
                ' SetQDH is called before _startNodeId is assigned, so during that call the field
                ' still holds the previous id.
                SetQDH(value)
                _startNodeId = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(6), ComponentModel.Category("1.基本属性"), ComponentModel.Description("管线起点相对于地表的埋深")> _
        Public Property 起点埋深() As Double
            Get
                Return S_Deep
            End Get
            Set(ByVal value As Double)
                S_Deep = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(8), ComponentModel.Category("1.基本属性"), ComponentModel.Description("管线终点的预编点号")> _
        Public Property 终点预编点号() As String
            Get
                Return _endNodeId
            End Get
            Set(ByVal value As String)
                ' SetZDH runs before _endNodeId changes, so it can still read the old end id.
                SetZDH(value)
                _endNodeId = value
            End Set
        End Property

        <ComponentModel.Category("1.基本属性"), PropertyOrdering.PropertyOrder(9), ComponentModel.Description("管线终点相对于地表的埋深")> _
        Public Property 终点埋深() As Double
            Get
                Return E_Deep
            End Get
            Set(ByVal value As Double)
                E_Deep = value
            End Set
        End Property

    End Class

End Class
