Option Strict Off
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Partial Public Class GXLine
    Partial Class GYLine

#Region "fields"
#End Region
#Region "properities"
#End Region


        ''' <summary>
        ''' Writes the segment's fields back to both stored records: the forward row at
        ''' _firstRecordId and the reverse row at _endRecordId, which holds the same segment with
        ''' start and end swapped. conn1 is the project database holding Line, and conn2 is used
        ''' only to look up the code in gxbm. Both must already be open. The order is forward
        ''' fields, forward coordinates, bottom and crown levels for both rows, reverse fields, then
        ''' point and line numbers.
        ''' </summary>
        Public Sub Update(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection)
            Dim sql As String
            Dim sqlh As String
            Dim str As New Text.StringBuilder
            Dim ps As New List(Of Object)
            ' Text values go through SqlArg and are collected in ps, which NewParamCommand binds
            ' by position. The order of these appends must therefore match the order of their
            ' placeholders. Numbers such as S_Deep, E_Deep and ServiceLife are written straight
            ' into the text.
            str.Append("Type = " & SqlArg(ps, Type) & ",")
            str.Append("qdh = " & SqlArg(ps, _startNodeId) & ",")
            str.Append("S_Deep = " & S_Deep & ",")
            str.Append("zdh = " & SqlArg(ps, _endNodeId) & ",")
            str.Append("E_Deep = " & E_Deep & ",")
            str.Append("PSize = " & SqlArg(ps, PSize) & ",")
            str.Append("EmBed = " & SqlArg(ps, EmbedMode) & ",")
            str.Append("Material = " & SqlArg(ps, Material) & ",")
            str.Append("ServiceLife = " & ServiceLife & ",")
            str.Append("Address = " & SqlArg(ps, Address) & ",")
            str.Append("[Note] = " & SqlArg(ps, Note) & ",")
            str.Append("status = " & SqlArg(ps, status.ToString) & ",")
            str.Append("Pressure = " & SqlArg(ps, Pressure) & ",")
            ' A date equal to Date.MinValue, the value of an unset Date, is stored as Null. Any
            ' other date is written as quoted long-date text.
            str.Append("MDate = " & If(MDate = Date.MinValue, "Null", "'" & MDate.ToLongDateString & "'") & ",")
            str.Append("SDate = " & If(SDate = Date.MinValue, "Null", "'" & SDate.ToLongDateString & "'") & ",")
            str.Append("Belong = " & SqlArg(ps, Belong) & ",")
            str.Append("SUnit = " & SqlArg(ps, SUnit) & ",")
            str.Append("Operator = " & SqlArg(ps, [Operator]) & ",")
            str.Append("DataSource = " & SqlArg(ps, DataSource.ToString) & ",")
            str.Append("LLong = " & SqlArg(ps, LLong) & ",")
            str.Append("SType = " & SqlArg(ps, SType) & ",")
            str.Append("Plan = " & SqlArg(ps, Plan) & ",")
            ' The code comes from the first gxbm row whose GXZL equals Type, read through conn2.
            ' With no match it stays empty. A Nothing Type is searched as an empty string.
            Dim gxdm As String = ""
            sqlh = "select * from gxbm where GXZL = ?"
            Dim lda As New OleDbDataAdapter(sqlh, conn2)
            lda.SelectCommand.Parameters.AddWithValue("@GXZL", If(Type, ""))
            Dim ldt As New System.Data.DataTable
            lda.Fill(ldt)
            If ldt.Rows.Count > 0 Then
                gxdm = ldt.Rows(0)("GXBM").ToString()
            End If
            str.Append("Code = " & SqlArg(ps, gxdm) & ",")
            ' Gxbh joins the start and end node numbers, so nodes "A1" and "B2" give "A1B2". The
            ' reverse record below gets "B2A1".
            str.Append("Gxbh = " & SqlArg(ps, _startNodeId & _endNodeId) & ",")
            Dim zt As String = Getdalei(Type)
            str.Append("ZType = " & SqlArg(ps, zt) & ",")
            ' Drops the trailing comma left by the last append.
            str.Length -= 1
            ' _firstRecordId is set by the DataRow constructor or by Insert. If neither found a
            ' row, it is 0 and the statement only touches a row whose ID is 0.
            sql = "update Line set " + str.ToString + " where ID=" & _firstRecordId
            Dim cmd As OleDbCommand = NewParamCommand(sql, conn1, ps)
            cmd.ExecuteNonQuery()
            ' Coordinates are written in a separate statement, with their values as text in the
            ' SQL.
            sql = "update Line set startx=" & startx.ToString + ",starty=" & starty.ToString + ",starth=" & starth.ToString + ",endx=" & endx.ToString + ",endy=" & endy.ToString + ",endh=" & endh.ToString
            sql = sql + " where line.ID=" & _firstRecordId
            cmd = New OleDbCommand(sql, conn1)
            cmd.ExecuteNonQuery()
            ' Bottom and crown levels at both ends come from the stored elevation, the depth and a
            ' size taken from PSize divided by 1000. For PSize "500", len is 0.5. For "800X500",
            ' the part after the uppercase X is used, which also gives 0.5. Any failure here, such
            ' as a PSize that is not a number or an X at position 0, shows a message, and the
            ' method goes on to the reverse record.
            Try
                ' Type is compared as a VB string, so Nothing counts as empty and skips the level
                ' calculation.
                If Type <> "" Then
                    Dim pipeSize As String, len As String = "0"
                    Dim s, e As String
                    ' These locals shadow the coordinate properties: starty holds the start
                    ' elevation starth, not the Y coordinate, and enddy holds endh.
                    Dim starty, enddy As Double
                    s = "" : e = ""
                    pipeSize = PSize : Dim xIndex As Integer = 0
                    Dim d As String = EmbedMode : starty = starth : enddy = endh
                    s = S_Deep.ToString : e = E_Deep.ToString
                    Dim sstartb As String = "0", sendb As String = "0", estartb As String = "0", eendb As String = "0"
                    If pipeSize = "" Then pipeSize = "0"
                    xIndex = 0
                    xIndex = pipeSize.IndexOf("X")
                    If xIndex > 0 Then
                        len = (Convert.ToDouble(pipeSize.Substring(xIndex + 1)) / 1000).ToString()
                    Else
                        ' A size with no X, such as "600", is read whole and gives 0.6.
                        len = Convert.ToString(Convert.ToDouble(pipeSize) / 1000)
                    End If
                    ' For the four type codes listed, and for the three ditch embedding modes
                    ' below, elevation minus depth is the bottom and adding len gives the crown.
                    ' All other segments treat elevation minus depth as the crown and subtract len
                    ' for the bottom. With starth 10, S_Deep 1.5 and len 0.5, the first case gives
                    ' 8.5 and 9, and the second gives 8 and 8.5.
                    If Type = "HS" Or Type = "YS" Or Type = "WS" Or Type = "AS" Then
                        sstartb = Convert.ToString(starty - Convert.ToDouble(s)).Trim : sendb = Convert.ToString(starty - Convert.ToDouble(s) + Convert.ToDouble(len)).Trim
                    Else
                        If d = "方沟" Or d = "管沟" Or d = "矩形管沟" Then
                            sstartb = Convert.ToString(starty - Convert.ToDouble(s)).Trim : sendb = Convert.ToString(starty - Convert.ToDouble(s) + Convert.ToDouble(len)).Trim
                        Else
                            sstartb = Convert.ToString(starty - Convert.ToDouble(s) - Convert.ToDouble(len)).Trim : sendb = Convert.ToString(starty - Convert.ToDouble(s)).Trim
                        End If
                    End If
                    ' The end of the segment follows the same rule, using enddy and E_Deep.
                    If Type = "HS" Or Type = "YS" Or Type = "WS" Or Type = "AS" Then
                        estartb = Convert.ToString(enddy - Convert.ToDouble(e)).Trim : eendb = Convert.ToString(enddy - Convert.ToDouble(e) + Convert.ToDouble(len)).Trim
                    Else
                        If d = "方沟" Or d = "管沟" Or d = "矩形管沟" Then
                            estartb = Convert.ToString(enddy - Convert.ToDouble(e)).Trim : eendb = Convert.ToString(enddy - Convert.ToDouble(e) + Convert.ToDouble(len)).Trim
                        Else
                            estartb = Convert.ToString(enddy - Convert.ToDouble(e) - Convert.ToDouble(len)).Trim : eendb = Convert.ToString(enddy - Convert.ToDouble(e)).Trim
                        End If
                    End If
                    ' The forward row gets the start bottom and crown as startbottom and
                    ' startcrow, and the end values as endbottom and endcrow. All four are stored
                    ' as quoted text.
                    sql = "update line set startbottom='" + sstartb + "',endbottom='" + estartb + "',startcrow='" + sendb + "',endcrow='" + eendb + "' where ID=" + _firstRecordId.ToString
                    cmd = New OleDbCommand(sql, conn1)
                    cmd.ExecuteNonQuery()
                    ' The reverse row receives the same four values with start and end exchanged,
                    ' so both records describe one pipe.
                    sql = "update line set startbottom='" + estartb + "',endbottom='" + sstartb + "',startcrow='" + eendb + "',endcrow='" + sendb + "' where ID=" + _endRecordId.ToString
                    cmd = New OleDbCommand(sql, conn1)
                    cmd.ExecuteNonQuery()
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            ' The reverse record is rebuilt from scratch. Node numbers, depths and coordinates are
            ' swapped, while Code and ZType reuse the values found above. A fresh ps is needed
            ' because its parameters are bound by position for this statement alone.
            str = New Text.StringBuilder
            ps = New List(Of Object)
            str.Append("Type = " & SqlArg(ps, Type) & ",")
            str.Append("qdh = " & SqlArg(ps, _endNodeId) & ",")
            str.Append("S_Deep = " & E_Deep & ",")
            str.Append("zdh = " & SqlArg(ps, _startNodeId) & ",")
            str.Append("E_Deep = " & S_Deep & ",")
            str.Append("PSize = " & SqlArg(ps, PSize) & ",")
            str.Append("EmBed = " & SqlArg(ps, EmbedMode) & ",")
            str.Append("Material = " & SqlArg(ps, Material) & ",")
            str.Append("ServiceLife = '" & ServiceLife & "',")
            str.Append("Address = " & SqlArg(ps, Address) & ",")
            str.Append("[Note] = " & SqlArg(ps, Note) & ",")
            str.Append("status = " & SqlArg(ps, status.ToString) & ",")
            str.Append("Pressure = " & SqlArg(ps, Pressure) & ",")
            str.Append("MDate = " & If(MDate = Date.MinValue, "Null", "'" & MDate.ToLongDateString & "'") & ",")
            str.Append("SDate = " & If(SDate = Date.MinValue, "Null", "'" & SDate.ToLongDateString & "'") & ",")
            str.Append("Belong = " & SqlArg(ps, Belong) & ",")
            str.Append("SUnit = " & SqlArg(ps, SUnit) & ",")
            str.Append("Operator = " & SqlArg(ps, [Operator]) & ",")
            str.Append("DataSource = " & SqlArg(ps, DataSource.ToString) & ",")
            str.Append("LLong = " & SqlArg(ps, LLong) & ",")
            str.Append("SType = " & SqlArg(ps, SType) & ",")
            str.Append("Plan = " & SqlArg(ps, Plan) & ",")
            str.Append("Code = " & SqlArg(ps, gxdm) & ",")
            str.Append("Gxbh = " & SqlArg(ps, _endNodeId & _startNodeId) & ",")
            str.Append("ZType = " & SqlArg(ps, zt) & ",")
            ' Unlike the forward record, the coordinates go into the same statement here, with the
            ' end coordinates becoming the start ones.
            str.Append("startx = " & endx & ",")
            str.Append("starty = " & endy & ",")
            str.Append("starth = " & endh & ",")
            str.Append("endx = " & startx & ",")
            str.Append("endy = " & starty & ",")
            str.Append("endh = " & starth & ",")

            str.Length -= 1
            sql = "update Line set " + str.ToString + " where ID=" & _endRecordId
            cmd = NewParamCommand(sql, conn1, ps)
            ' If _endRecordId was never found, it is 0, and the statement only touches a row whose
            ' ID is 0.
            cmd.ExecuteNonQuery()

            ' Point and line numbers are rewritten only when both point numbers are set and longer
            ' than 6 characters. Otherwise Lno stays as stored. VB's And evaluates both sides, and
            ' the Length checks sit in their own nested If.
            If S_Point IsNot Nothing And E_Point IsNot Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    ' Row must hold a row with a Prj_No column. It is set by the DataRow
                    ' constructor and replaced by Insert.
                    Dim prjno As String = Row("Prj_No")
                    ' The line number joins Type, the project number and the last 6 characters of
                    ' each point number. With Type "T", project "P", S_Point "AB123456" and
                    ' E_Point "CD654321", _lineNo is "TP123456654321" and the reverse number is
                    ' "TP654321123456".
                    _lineNo = Type & prjno & S_Point.Substring(S_Point.Length - 6) & E_Point.Substring(E_Point.Length - 6)
                    Dim lno2 As String = Type & prjno & E_Point.Substring(E_Point.Length - 6) & S_Point.Substring(S_Point.Length - 6)
                    sql = "update Line set S_Point=?,E_Point=?,Lno=? where ID=" & _firstRecordId
                    cmd = NewParamCommand(sql, conn1, New Object() {S_Point, E_Point, _lineNo})
                    cmd.ExecuteNonQuery()
                    sql = "update Line set S_Point=?,E_Point=?,Lno=? where ID=" & _endRecordId
                    cmd = NewParamCommand(sql, conn1, New Object() {E_Point, S_Point, lno2})
                    cmd.ExecuteNonQuery()
                End If
            End If

        End Sub
        ''' <summary>
        ''' Does the forward part of Update only: fields, coordinates, bottom and crown levels, and
        ''' point and line numbers all go to the row at _firstRecordId. The reverse record at
        ''' _endRecordId is not written by this method. conn1 and conn2 play the same roles as in
        ''' Update and must already be open.
        ''' </summary>
        Public Sub UpdateDX(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection)
            Dim sql As String
            Dim sqlh As String
            Dim str As New Text.StringBuilder
            Dim ps As New List(Of Object)
            str.Append("Type = " & SqlArg(ps, Type) & ",")
            str.Append("qdh = " & SqlArg(ps, _startNodeId) & ",")
            str.Append("S_Deep = " & S_Deep & ",")
            str.Append("zdh = " & SqlArg(ps, _endNodeId) & ",")
            str.Append("E_Deep = " & E_Deep & ",")
            str.Append("PSize = " & SqlArg(ps, PSize) & ",")
            str.Append("EmBed = " & SqlArg(ps, EmbedMode) & ",")
            str.Append("Material = " & SqlArg(ps, Material) & ",")
            str.Append("ServiceLife = " & ServiceLife & ",")
            str.Append("Address = " & SqlArg(ps, Address) & ",")
            str.Append("[Note] = " & SqlArg(ps, Note) & ",")
            str.Append("status = " & SqlArg(ps, status.ToString) & ",")
            str.Append("Pressure = " & SqlArg(ps, Pressure) & ",")
            str.Append("MDate = " & If(MDate = Date.MinValue, "Null", "'" & MDate.ToLongDateString & "'") & ",")
            str.Append("SDate = " & If(SDate = Date.MinValue, "Null", "'" & SDate.ToLongDateString & "'") & ",")
            str.Append("Belong = " & SqlArg(ps, Belong) & ",")
            str.Append("SUnit = " & SqlArg(ps, SUnit) & ",")
            str.Append("Operator = " & SqlArg(ps, [Operator]) & ",")
            str.Append("DataSource = " & SqlArg(ps, DataSource.ToString) & ",")
            str.Append("LLong = " & SqlArg(ps, LLong) & ",")
            str.Append("SType = " & SqlArg(ps, SType) & ",")
            str.Append("Plan = " & SqlArg(ps, Plan) & ",")
            Dim gxdm As String = ""
            sqlh = "select * from gxbm where GXZL = ?"
            Dim lda As New OleDbDataAdapter(sqlh, conn2)
            lda.SelectCommand.Parameters.AddWithValue("@GXZL", If(Type, ""))
            Dim ldt As New System.Data.DataTable
            lda.Fill(ldt)
            If ldt.Rows.Count > 0 Then
                gxdm = ldt.Rows(0)("GXBM").ToString()
            End If
            str.Append("Code = " & SqlArg(ps, gxdm) & ",")
            str.Append("Gxbh = " & SqlArg(ps, _startNodeId & _endNodeId) & ",")
            Dim zt As String = Getdalei(Type)
            str.Append("ZType = " & SqlArg(ps, zt) & ",")
            str.Length -= 1
            sql = "update Line set " + str.ToString + " where ID=" & _firstRecordId
            Dim cmd As OleDbCommand = NewParamCommand(sql, conn1, ps)
            cmd.ExecuteNonQuery()
            ' Coordinates are written separately after the field update, as text in the SQL.
            sql = "update Line set startx=" & startx.ToString + ",starty=" & starty.ToString + ",starth=" & starth.ToString + ",endx=" & endx.ToString + ",endy=" & endy.ToString + ",endh=" & endh.ToString
            sql = sql + " where line.ID=" & _firstRecordId
            cmd = New OleDbCommand(sql, conn1)
            cmd.ExecuteNonQuery()
            Try
                If Type <> "" Then
                    Dim pipeSize As String, len As String = "0"
                    Dim s, e As String

                    s = "" : e = ""
                    pipeSize = PSize : Dim xIndex As Integer = 0
                    ' As in Update, the local starty holds starth rather than the Y coordinate.
                    Dim d As String = EmbedMode : Dim starty, enddy As Double
                    starty = starth : enddy = endh
                    s = S_Deep.ToString : e = E_Deep.ToString
                    Dim sstartb As String = "0", sendb As String = "0", estartb As String = "0", eendb As String = "0"
                    If pipeSize = "" Then pipeSize = "0"
                    xIndex = 0
                    xIndex = pipeSize.IndexOf("X")
                    ' Only an uppercase X marks a two-part size, and the part after it is the one
                    ' used.
                    If xIndex > 0 Then
                        len = (Convert.ToDouble(pipeSize.Substring(xIndex + 1)) / 1000).ToString()
                    Else
                        len = Convert.ToString(Convert.ToDouble(pipeSize) / 1000)
                    End If
                    If Type = "HS" Or Type = "YS" Or Type = "WS" Or Type = "AS" Then
                        sstartb = Convert.ToString(starty - Convert.ToDouble(s)).Trim : sendb = Convert.ToString(starty - Convert.ToDouble(s) + Convert.ToDouble(len)).Trim
                    Else
                        If d = "方沟" Or d = "管沟" Or d = "矩形管沟" Then
                            sstartb = Convert.ToString(starty - Convert.ToDouble(s)).Trim : sendb = Convert.ToString(starty - Convert.ToDouble(s) + Convert.ToDouble(len)).Trim
                        Else
                            sstartb = Convert.ToString(starty - Convert.ToDouble(s) - Convert.ToDouble(len)).Trim : sendb = Convert.ToString(starty - Convert.ToDouble(s)).Trim
                        End If
                    End If
                    If Type = "HS" Or Type = "YS" Or Type = "WS" Or Type = "AS" Then
                        estartb = Convert.ToString(enddy - Convert.ToDouble(e)).Trim : eendb = Convert.ToString(enddy - Convert.ToDouble(e) + Convert.ToDouble(len)).Trim
                    Else
                        If d = "方沟" Or d = "管沟" Or d = "矩形管沟" Then
                            estartb = Convert.ToString(enddy - Convert.ToDouble(e)).Trim : eendb = Convert.ToString(enddy - Convert.ToDouble(e) + Convert.ToDouble(len)).Trim
                        Else
                            estartb = Convert.ToString(enddy - Convert.ToDouble(e) - Convert.ToDouble(len)).Trim : eendb = Convert.ToString(enddy - Convert.ToDouble(e)).Trim
                        End If
                    End If
                    ' Only the forward row gets bottom and crown levels here. A failure in this
                    ' block shows a message, and the line-number step still runs.
                    sql = "update line set startbottom='" + sstartb + "',endbottom='" + estartb + "',startcrow='" + sendb + "',endcrow='" + eendb + "' where ID=" + _firstRecordId.ToString
                    cmd = New OleDbCommand(sql, conn1)
                    cmd.ExecuteNonQuery()

                End If

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try


            ' Only the forward record's point and line numbers are updated. Row must be set, as in
            ' Update.
            If S_Point IsNot Nothing And E_Point IsNot Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    Dim prjno As String = Row("Prj_No")
                    _lineNo = Type & prjno & S_Point.Substring(S_Point.Length - 6) & E_Point.Substring(E_Point.Length - 6)
                    Dim lno2 As String = Type & prjno & E_Point.Substring(E_Point.Length - 6) & S_Point.Substring(S_Point.Length - 6)
                    sql = "update Line set S_Point=?,E_Point=?,Lno=? where ID=" & _firstRecordId
                    cmd = NewParamCommand(sql, conn1, New Object() {S_Point, E_Point, _lineNo})
                    cmd.ExecuteNonQuery()
                End If
            End If

        End Sub
        ''' <summary>
        ''' Stores the segment as two Line rows: a forward row flagged '+' and a reverse row flagged
        ''' '-' with nodes, depths, coordinates and point numbers swapped. Afterwards it reads back
        ''' both new rows, setting _firstRecordId, _endRecordId and Row, which Update and UpdateDX
        ''' rely on. conn1 receives the rows, and conn2 supplies the code from gxbm. The constructor
        ''' that takes all fields calls this once both connections are open.
        ''' </summary>
        Public Sub Insert(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection, _
                          ByVal Prj_Name As String, ByVal Prj_No As String)
            Dim sql As String
            Dim sqlh As String
            ' Each name in a Dim with As New gets its own instance. strf and pf build the forward
            ' values, str and ps the reverse values, and str2 the single column list both
            ' statements share. Every column added to str2 therefore needs one value in strf and
            ' one in str, at the same position.
            Dim str, str2 As New Text.StringBuilder
            Dim strf As New Text.StringBuilder
            Dim pf, ps As New List(Of Object)
            strf.Append(SqlArg(pf, Prj_Name) & ",")
            str.Append(SqlArg(ps, Prj_Name) & ",")
            str2.Append("[Prj_Name],")
            strf.Append(SqlArg(pf, Prj_No) & ",")
            str.Append(SqlArg(ps, Prj_No) & ",")
            str2.Append("[Prj_No],")
            strf.Append(SqlArg(pf, Type) & ",")
            str.Append(SqlArg(ps, Type) & ",")
            str2.Append("[Type],")
            ' ZType holds whatever Getdalei returns for Type and is the same in both rows.
            Dim zt As String = Getdalei(Type)
            strf.Append(SqlArg(pf, zt) & ",")
            str.Append(SqlArg(ps, zt) & ",")
            str2.Append("[ZType],")
            ' From here on, the reverse row takes the opposite end's value for each start or end
            ' column: qdh gets the end node, S_Deep the end depth, and so on.
            strf.Append(SqlArg(pf, _startNodeId) & ",")
            str.Append(SqlArg(ps, _endNodeId) & ",")
            str2.Append("[qdh],")
            strf.Append("" & S_Deep & ",")
            str.Append("" & E_Deep & ",")
            str2.Append("[S_Deep],")
            strf.Append(SqlArg(pf, _endNodeId) & ",")
            str.Append(SqlArg(ps, _startNodeId) & ",")
            str2.Append("[zdh],")
            strf.Append("" & E_Deep & ",")
            str.Append("" & S_Deep & ",")
            str2.Append("[E_Deep],")
            strf.Append(SqlArg(pf, PSize) & ",")
            str.Append(SqlArg(ps, PSize) & ",")
            str2.Append("[PSize],")
            strf.Append(SqlArg(pf, EmbedMode) & ",")
            str.Append(SqlArg(ps, EmbedMode) & ",")
            str2.Append("[EmBed],")
            strf.Append(SqlArg(pf, Material) & ",")
            str.Append(SqlArg(ps, Material) & ",")
            str2.Append("[Material],")
            ' Numbers are appended as text in the SQL rather than as parameters.
            strf.Append("" & ServiceLife & ",")
            str.Append("" & ServiceLife & ",")
            str2.Append("[ServiceLife],")
            strf.Append("" & startx & ",")
            str.Append("" & endx & ",")
            str2.Append("[startx],")
            strf.Append("" & starty & ",")
            str.Append("" & endy & ",")
            str2.Append("[starty],")
            strf.Append("" & starth & ",")
            str.Append("" & endh & ",")
            str2.Append("[starth],")
            strf.Append("" & endx & ",")
            str.Append("" & startx & ",")
            str2.Append("[endx],")
            strf.Append("" & endy & ",")
            str.Append("" & starty & ",")
            str2.Append("[endy],")
            strf.Append("" & endh & ",")
            str.Append("" & starth & ",")
            str2.Append("[endh],")
            strf.Append(SqlArg(pf, Address) & ",")
            str.Append(SqlArg(ps, Address) & ",")
            str2.Append("[Address],")
            strf.Append(SqlArg(pf, Note) & ",")
            str.Append(SqlArg(ps, Note) & ",")
            str2.Append("[Note],")
            strf.Append(SqlArg(pf, status.ToString) & ",")
            str.Append(SqlArg(ps, status.ToString) & ",")
            str2.Append("[status],")
            strf.Append(SqlArg(pf, Pressure) & ",")
            str.Append(SqlArg(ps, Pressure) & ",")
            str2.Append("[Pressure],")
            ' Dates are always stored as long-date text here. An unset date is written as the text
            ' of Date.MinValue, not as Null as in Update.
            strf.Append(SqlArg(pf, MDate.ToLongDateString) & ",")
            str.Append(SqlArg(ps, MDate.ToLongDateString) & ",")
            str2.Append("[MDate],")
            strf.Append(SqlArg(pf, SDate.ToLongDateString) & ",")
            str.Append(SqlArg(ps, SDate.ToLongDateString) & ",")
            str2.Append("[SDate],")
            strf.Append(SqlArg(pf, Belong) & ",")
            str.Append(SqlArg(ps, Belong) & ",")
            str2.Append("[Belong],")
            strf.Append(SqlArg(pf, SUnit) & ",")
            str.Append(SqlArg(ps, SUnit) & ",")
            str2.Append("[SUnit],")
            strf.Append(SqlArg(pf, [Operator]) & ",")
            str.Append(SqlArg(ps, [Operator]) & ",")
            str2.Append("[Operator],")
            strf.Append(SqlArg(pf, DataSource.ToString) & ",")
            str.Append(SqlArg(ps, DataSource.ToString) & ",")
            str2.Append("[DataSource],")
            strf.Append(SqlArg(pf, LLong) & ",")
            str.Append(SqlArg(ps, LLong) & ",")
            str2.Append("[LLong],")
            strf.Append(SqlArg(pf, SType) & ",")
            str.Append(SqlArg(ps, SType) & ",")
            str2.Append("[SType],")
            strf.Append(SqlArg(pf, Plan) & ",")
            str.Append(SqlArg(ps, Plan) & ",")
            str2.Append("[Plan],")
            ' Gxbh joins the node numbers in each row's own direction, as in Update.
            strf.Append(SqlArg(pf, _startNodeId & _endNodeId) & ",")
            str.Append(SqlArg(ps, _endNodeId & _startNodeId) & ",")
            str2.Append("[Gxbh],")
            strf.Append(SqlArg(pf, S_Point) & ",")
            str.Append(SqlArg(ps, E_Point) & ",")
            str2.Append("[S_Point],")
            strf.Append(SqlArg(pf, E_Point) & ",")
            str.Append(SqlArg(ps, S_Point) & ",")
            str2.Append("[E_Point],")
            ' Lno is added to the column list only when both point numbers have more than 6
            ' characters. Otherwise the rows are inserted without it. The number is built as in
            ' Update, but from the Prj_No argument instead of Row.
            If S_Point IsNot Nothing And E_Point IsNot Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    _lineNo = Type & Prj_No & S_Point.Substring(S_Point.Length - 6) & E_Point.Substring(E_Point.Length - 6)
                    strf.Append(SqlArg(pf, _lineNo) & ",")
                    str.Append(SqlArg(ps, Type & Prj_No & E_Point.Substring(E_Point.Length - 6) & S_Point.Substring(S_Point.Length - 6)) & ",")
                    str2.Append("[Lno],")
                End If
            End If
            ' FlowDir tells the two rows apart. The lookups at the end depend on '+' for the
            ' forward row and '-' for the reverse row.
            strf.Append("'+',")
            str.Append("'-',")
            str2.Append("[Flowdir],")
            ' The code lookup is the same as in Update, and its result goes into both rows.
            Dim gxdm As String = ""
            sqlh = "select * from gxbm where GXZL = ?"
            Dim lda As New OleDbDataAdapter(sqlh, conn2)
            lda.SelectCommand.Parameters.AddWithValue("@GXZL", If(Type, ""))
            Dim ldt As New System.Data.DataTable
            lda.Fill(ldt)
            If ldt.Rows.Count > 0 Then
                gxdm = ldt.Rows(0)("GXBM").ToString()
            End If
            strf.Append(SqlArg(pf, gxdm) & ",")
            str.Append(SqlArg(ps, gxdm) & ",")
            str2.Append("[Code],")
            ' Trims the trailing comma from the forward values, the reverse values and the column
            ' list.
            strf.Length -= 1 : str.Length -= 1 : str2.Length -= 1
            sql = "insert into Line(" & str2.ToString & ") values(" & strf.ToString & ")"
            ' The forward row is inserted first, then the reverse row. If either insert throws,
            ' neither ID is read back.
            Dim cmd As OleDbCommand = NewParamCommand(sql, conn1, pf)
            cmd.ExecuteNonQuery()
            sql = "insert into Line(" & str2.ToString & ") values(" & str.ToString & ")"
            cmd = NewParamCommand(sql, conn1, ps)
            cmd.ExecuteNonQuery()
            ' Reads back the forward row by its nodes and flag, highest ID first, so with several
            ' matching rows the one with the largest ID is used. Row becomes that row, and
            ' _firstRecordId takes its first column.
            sql = "select * from Line where qdh = ? and zdh = ? and FlowDir = '+' order by ID desc"
            ldt = New System.Data.DataTable
            lda = New OleDbDataAdapter(sql, conn1)
            lda.SelectCommand.Parameters.AddWithValue("@qdh", If(_startNodeId, ""))
            lda.SelectCommand.Parameters.AddWithValue("@zdh", If(_endNodeId, ""))
            lda.Fill(ldt)
            If ldt.Rows.Count > 0 Then
                Row = ldt.Rows(0)
                _firstRecordId = Row(0)
            End If

            ' The reverse row is found with the nodes swapped and the '-' flag, and its ID field
            ' goes to _endRecordId. If either lookup finds nothing, that ID keeps its previous
            ' value.
            sql = "select * from Line where qdh = ? and zdh = ? and FlowDir = '-' order by ID desc"
            ldt = New System.Data.DataTable
            lda = New OleDbDataAdapter(sql, conn1)
            lda.SelectCommand.Parameters.AddWithValue("@qdh", If(_endNodeId, ""))
            lda.SelectCommand.Parameters.AddWithValue("@zdh", If(_startNodeId, ""))
            lda.Fill(ldt)
            If ldt.Rows.Count > 0 Then
                _endRecordId = ldt.Rows(0)("ID")
            End If
        End Sub

    End Class
End Class
