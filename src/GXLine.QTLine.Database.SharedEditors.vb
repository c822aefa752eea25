' Stores one pipe segment (QTLine) in an OLE DB table named Line and supplies value lists and an
' editor hook for a property grid. Insert writes a forward row and a reverse row with ends
' swapped, flagged by Flowdir '+' and '-', then reads their IDs back into _firstRecordId and
' _secondRecordId. InsertDX writes a single row whose flow direction is given or derived from
' coordinates. UpdateDX rewrites the row at _firstRecordId, and DeleteLine removes the rows at
' both stored IDs. conn1 holds the Line table, and conn2 is used only to look up the code for the
' segment's Type in gxbm. Every statement is built by string concatenation, with text values
' passed through SqlText.
Imports System.Text

Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.CSharp
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Partial Public Class GXLine
    Partial Public Class QTLine

        ''' <summary>
        ''' Doubles each single quote so the value can sit inside a '...' SQL literal, e.g. a'b
        ''' becomes a''b; numeric, date and enum values elsewhere are concatenated without it.
        ''' </summary>
        Private Shared Function SqlText(ByVal value As String) As String
            Return Replace(value, "'", "''")
        End Function

        ''' <summary>
        ''' Rewrites the single row whose ID is _firstRecordId, so that field must already hold a
        ''' valid ID. Attributes, coordinates, elevations and key fields each go in a separate
        ''' UPDATE, so a failure partway leaves the earlier statements written. The reverse row that
        ''' Insert creates is not touched here.
        ''' </summary>
        Public Overloads Sub UpdateDX(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection)

            Dim cmd As OleDbCommand
            Dim sqlstr As String

            '更新Line属性表            
            Dim buildercolumn As New System.Text.StringBuilder

            buildercolumn.Append("Type = '" & SqlText(Me.Type) & "',")
            buildercolumn.Append("qdh = '" & SqlText(Me._startPointCode) & "',")
            buildercolumn.Append("S_Deep = " & Me.S_Deep & ",")
            buildercolumn.Append("zdh = '" & SqlText(Me._endPointCode) & "',")
            buildercolumn.Append("E_Deep = " & Me.E_Deep & ",")
            buildercolumn.Append("PSize = '" & SqlText(Me.PSize) & "',")
            buildercolumn.Append("EmBed = '" & SqlText(Me.EmBed) & "',")
            buildercolumn.Append("Material = '" & SqlText(Me.Material) & "',")
            buildercolumn.Append("ServiceLife = " & Me.ServiceLife & ",")
            buildercolumn.Append("Address = '" & SqlText(Me.Address) & "',")
            buildercolumn.Append("[Note] = '" & SqlText(Me.Note) & "',")
            ' status and DataSource are enums, so ToString writes the member name text rather than
            ' its integer value.
            buildercolumn.Append("status = '" & Me.status.ToString & "',")
            ' Date.MinValue stands for "no date" and is written as SQL Null; any other date
            ' becomes its culture-dependent long date string, without the time part.
            buildercolumn.Append("MDate = " & If(Me.MDate = Date.MinValue, "Null", "'" & Me.MDate.ToLongDateString & "'") & ",")
            buildercolumn.Append("SDate = " & If(Me.SDate = Date.MinValue, "Null", "'" & Me.SDate.ToLongDateString & "'") & ",")
            buildercolumn.Append("Belong = '" & SqlText(Me.Belong) & "',")
            buildercolumn.Append("SUnit = '" & SqlText(Me.SUnit) & "',")
            buildercolumn.Append("Operator = '" & SqlText(Me.Operator) & "',")
            buildercolumn.Append("DataSource = '" & Me.DataSource.ToString & "',")
            buildercolumn.Append("LLong = '" & SqlText(Me.LLong) & "',")
            buildercolumn.Append("SType = '" & SqlText(Me.SType) & "',")
            buildercolumn.Append("Plan = '" & SqlText(Me.Plan) & "',")

            Dim Code As String = ""

            ' Matches GXZL to Type on conn2 and takes GXBM from the first row; when nothing
            ' matches, Code stays empty and an empty string is stored.
            sqlstr = "select * from gxbm where GXZL = '" & SqlText(Me.Type) & "'"
            Dim da As New OleDbDataAdapter(sqlstr, conn2)
            Dim dt As New System.Data.DataTable
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                Code = dt.Rows(0).Item("GXBM").ToString
            End If

            buildercolumn.Append("Code = '" & SqlText(Code) & "',")
            ' Gxbh joins start and end codes with no separator, e.g. "J1" and "J2" give "J1J2".
            buildercolumn.Append("Gxbh = '" & SqlText(Me._startPointCode + Me._endPointCode) & "',")
            Dim ZType As String = Module1.Getdalei((Me.Type))
            buildercolumn.Append("ZType = '" & SqlText(ZType) & "',")
            ' Drops the comma left after the last column assignment.
            buildercolumn.Length = buildercolumn.Length - 1
            ' _firstRecordId is concatenated unquoted, so it has to render as a number.
            sqlstr = "update Line set " & buildercolumn.ToString & " where ID=" & _firstRecordId
            cmd = New OleDbCommand(sqlstr, conn1)
            cmd.ExecuteNonQuery()

            '更新坐标
            sqlstr = "update Line set startx=" & Me.startx.ToString & ",starty=" & Me.starty.ToString & ",starth=" & Me.starth.ToString _
              & ",endx=" & Me.endx.ToString & ",endy=" & Me.endy.ToString & ",endh=" & Me.endh.ToString & " where line.ID=" & _firstRecordId
            ' Coordinates go in their own statement against the same ID, after the attribute
            ' update has already run.
            cmd = New OleDbCommand(sqlstr, conn1)
            cmd.ExecuteNonQuery()

            '更新底部标高
            Try
                ' This step runs only when Type is set. Any conversion failure, such as
                ' non-numeric PSize or a lowercase "x", ends the step before the update and is
                ' shown in a message box. The four elevation columns then keep their old values,
                ' while the earlier attribute and coordinate updates stay written.
                If Not Me.Type = "" Then
                    Dim pipeSize, pSize1, EmBed As String
                    Dim startbottom, endbottom As String
                    Dim startcrow, endcrow As String
                    Dim starth, endh As Double
                    Dim deep1, deep2 As String
                    Dim n As Integer
                    pipeSize = Me.PSize
                    pSize1 = "0"
                    deep1 = ""
                    deep2 = ""
                    EmBed = Me.EmBed
                    starth = Me.starth
                    endh = Me.endh
                    deep1 = Me.S_Deep.ToString
                    deep2 = Me.E_Deep.ToString
                    startbottom = "0"
                    startcrow = "0"
                    endbottom = "0"
                    endcrow = "0"
                    ' An empty PSize is treated as 0, so bottom and crown both equal the ground
                    ' elevation minus depth.
                    If pipeSize = "" Then
                        pipeSize = "0"
                    End If
                    n = 0
                    ' Only an uppercase X marks a two-part size; the part after it is used, e.g.
                    ' "800X600" gives 0.6. Without X the whole value is divided by 1000, e.g.
                    ' "300" gives 0.3. "X600" has n = 0, so it falls to the Else branch, where the
                    ' conversion throws.
                    n = pipeSize.IndexOf("X")
                    If n > 0 Then
                        pSize1 = (Convert.ToDouble(pipeSize.Substring(n + 1)) / 1000).ToString
                    Else
                        pSize1 = Convert.ToString(Convert.ToDouble(pipeSize) / 1000)
                    End If
                    ' For Type HS, YS, WS or AS the depth reaches the pipe bottom: bottom = starth
                    ' - S_Deep, crown = bottom + size. With starth 10.5, S_Deep 1.2 and PSize
                    ' "300", bottom is about 9.3 and crown about 9.6.
                    If Me.Type = "HS" Or Me.Type = "YS" Or Me.Type = "WS" Or Me.Type = "AS" Then
                        startbottom = Convert.ToString(starth - Convert.ToDouble(deep1)).Trim()
                        startcrow = Convert.ToString(starth - Convert.ToDouble(deep1) + Convert.ToDouble(pSize1)).Trim()
                    ElseIf EmBed = "方沟" Or EmBed = "管沟" Or EmBed = "矩形管沟" Then
                        startbottom = Convert.ToString(starth - Convert.ToDouble(deep1)).Trim()
                        startcrow = Convert.ToString(starth - Convert.ToDouble(deep1) + Convert.ToDouble(pSize1)).Trim()
                    Else
                        startbottom = Convert.ToString(starth - Convert.ToDouble(deep1) - Convert.ToDouble(pSize1)).Trim()
                        startcrow = Convert.ToString(starth - Convert.ToDouble(deep1)).Trim()
                    End If

                    ' The end elevations follow the same three rules, using endh and E_Deep.
                    If Me.Type = "HS" Or Me.Type = "YS" Or Me.Type = "WS" Or Me.Type = "AS" Then
                        endbottom = Convert.ToString(endh - Convert.ToDouble(deep2)).Trim()
                        endcrow = Convert.ToString(endh - Convert.ToDouble(deep2) + Convert.ToDouble(pSize1)).Trim()
                    ElseIf EmBed = "方沟" Or EmBed = "管沟" Or EmBed = "矩形管沟" Then
                        endbottom = Convert.ToString(endh - Convert.ToDouble(deep2)).Trim()
                        endcrow = Convert.ToString(endh - Convert.ToDouble(deep2) + Convert.ToDouble(pSize1)).Trim()
                    Else
                        endbottom = Convert.ToString(endh - Convert.ToDouble(deep2) - Convert.ToDouble(pSize1)).Trim()
                        endcrow = Convert.ToString(endh - Convert.ToDouble(deep2)).Trim()
                    End If

                    ' The four elevations are stored as quoted text built from Double.ToString.
                    sqlstr = "update line set startbottom='" & startbottom & "',endbottom='" & endbottom & "',startcrow='" & startcrow & "',endcrow='" & endcrow & "' where ID=" & _firstRecordId
                    cmd = New OleDbCommand(sqlstr, conn1)
                    cmd.ExecuteNonQuery()
                End If
            Catch ex As Exception
                ' The error is only shown to the user; execution then continues to the key update
                ' below.
                MsgBox(ex.Message)
            End Try

            ' The key fields are rewritten only when both point IDs exist and each is longer than
            ' six characters.
            If Not S_Point Is Nothing And Not E_Point Is Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    '更新存盘主键
                    Dim Lno As String
                    Dim sno As String
                    ' Prj_No comes from the cached Row that Insert and InsertDX assign after their
                    ' read-back, so Row must be set before this line runs.
                    sno = Row("Prj_No")
                    ' Lno is Type + project number + the last six characters of each point ID. For
                    ' example, Type "JS", project "P01", S_Point "AB123456" and E_Point "AB654321"
                    ' give "JSP01123456654321".
                    Lno = Me.Type + sno + S_Point.Substring(S_Point.Length - 6) + E_Point.Substring(E_Point.Length - 6)
                    Me._lineNo = Lno

                    sqlstr = "update Line set S_Point='" & SqlText(S_Point) & "',E_Point='" & SqlText(E_Point) & "',Lno='" & SqlText(Lno) & "' where ID=" & _firstRecordId

                    cmd = New OleDbCommand(sqlstr, conn1)
                    cmd.ExecuteNonQuery()

                End If
            End If
        End Sub

        ''' <summary>
        ''' Inserts the segment twice. The forward row keeps start and end as given and has Flowdir
        ''' '+'; the reverse row swaps them and has Flowdir '-'. Both value builders share one
        ''' column list, so every column needs exactly one append to each, in the same order, or the
        ''' INSERT column and value counts stop matching.
        ''' </summary>
        Public Overloads Sub Insert(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String)
            Dim cmd As OleDbCommand
            Dim sqlstr, sqlstr2, sqlstr3 As String
            Dim buildercolumn As System.Text.StringBuilder
            Dim buildervalue As New System.Text.StringBuilder
            Dim buildervalueduals As New System.Text.StringBuilder
            buildercolumn = New System.Text.StringBuilder

            buildervalue.Append("'" & SqlText(Prj_Name) & "',")
            buildervalueduals.Append("'" & SqlText(Prj_Name) & "',")
            buildercolumn.Append("[Prj_Name],")
            buildervalue.Append("'" & SqlText(Prj_No) & "',")
            buildervalueduals.Append("'" & SqlText(Prj_No) & "',")
            buildercolumn.Append("[Prj_No],")
            buildervalue.Append("'" & SqlText(Me.Type) & "',")
            buildervalueduals.Append("'" & SqlText(Me.Type) & "',")
            buildercolumn.Append("[Type],")
            Dim ZType As String = Module1.Getdalei((Me.Type))
            buildervalue.Append("'" & SqlText(ZType) & "',")
            buildervalueduals.Append("'" & SqlText(ZType) & "',")
            buildercolumn.Append("[ZType],")
            ' From here on the reverse row swaps the point codes, depths, coordinates, Gxbh,
            ' S_Point/E_Point and the Lno halves; all other attributes are identical in both rows.
            buildervalue.Append("'" & SqlText(Me._startPointCode) & "',")
            buildervalueduals.Append("'" & SqlText(Me._endPointCode) & "',")
            buildercolumn.Append("[qdh],")
            buildervalue.Append(Me.S_Deep & ",")
            buildervalueduals.Append(Me.E_Deep & ",")
            buildercolumn.Append("[S_Deep],")
            buildervalue.Append("'" & SqlText(Me._endPointCode) & "',")
            buildervalueduals.Append("'" & SqlText(Me._startPointCode) & "',")
            buildercolumn.Append("[zdh],")
            buildervalue.Append(Me.E_Deep & ",")
            buildervalueduals.Append(Me.S_Deep & ",")
            buildercolumn.Append("[E_Deep],")
            buildervalue.Append("'" & SqlText(Me.PSize) & "',")
            buildervalueduals.Append("'" & SqlText(Me.PSize) & "',")
            buildercolumn.Append("[PSize],")
            buildervalue.Append("'" & SqlText(Me.EmBed) & "',")
            buildervalueduals.Append("'" & SqlText(Me.EmBed) & "',")
            buildercolumn.Append("[EmBed],")
            buildervalue.Append("'" & SqlText(Me.Material) & "',")
            buildervalueduals.Append("'" & SqlText(Me.Material) & "',")
            buildercolumn.Append("[Material],")
            buildervalue.Append(Me.ServiceLife & ",")
            buildervalueduals.Append(Me.ServiceLife & ",")
            buildercolumn.Append("[ServiceLife],")
            buildervalue.Append(Me.startx & ",")
            buildervalueduals.Append(Me.endx & ",")
            buildercolumn.Append("[startx],")
            buildervalue.Append(Me.starty & ",")
            buildervalueduals.Append(Me.endy & ",")
            buildercolumn.Append("[starty],")
            buildervalue.Append(Me.starth & ",")
            buildervalueduals.Append(Me.endh & ",")
            buildercolumn.Append("[starth],")
            buildervalue.Append(Me.endx & ",")
            buildervalueduals.Append(Me.startx & ",")
            buildercolumn.Append("[endx],")
            buildervalue.Append(Me.endy & ",")
            buildervalueduals.Append(Me.starty & ",")
            buildercolumn.Append("[endy],")
            buildervalue.Append(Me.endh & ",")
            buildervalueduals.Append(Me.starth & ",")
            buildercolumn.Append("[endh],")
            buildervalue.Append("'" & SqlText(Me.Address) & "',")
            buildervalueduals.Append("'" & SqlText(Me.Address) & "',")
            buildercolumn.Append("[Address],")
            buildervalue.Append("'" & SqlText(Me.Note) & "',")
            buildervalueduals.Append("'" & SqlText(Me.Note) & "',")
            buildercolumn.Append("[Note],")
            buildervalue.Append("'" & Me.status.ToString & "',")
            buildervalueduals.Append("'" & Me.status.ToString & "',")
            buildercolumn.Append("[status],")
            ' Unlike UpdateDX, Date.MinValue is not mapped to Null here; the long date string is
            ' always written.
            buildervalue.Append("'" & Me.MDate.ToLongDateString & "',")
            buildervalueduals.Append("'" & Me.MDate.ToLongDateString & "',")
            buildercolumn.Append("[MDate],")
            buildervalue.Append("'" & Me.SDate.ToLongDateString & "',")
            buildervalueduals.Append("'" & Me.SDate.ToLongDateString & "',")
            buildercolumn.Append("[SDate],")
            buildervalue.Append("'" & SqlText(Me.Belong) & "',")
            buildervalueduals.Append("'" & SqlText(Me.Belong) & "',")
            buildercolumn.Append("[Belong],")
            buildervalue.Append("'" & SqlText(Me.SUnit) & "',")
            buildervalueduals.Append("'" & SqlText(Me.SUnit) & "',")
            buildercolumn.Append("[SUnit],")
            buildervalue.Append("'" & SqlText(Me.Operator) & "',")
            buildervalueduals.Append("'" & SqlText(Me.Operator) & "',")
            buildercolumn.Append("[Operator],")
            buildervalue.Append("'" & Me.DataSource.ToString & "',")
            buildervalueduals.Append("'" & Me.DataSource.ToString & "',")
            buildercolumn.Append("[DataSource],")
            buildervalue.Append("'" & SqlText(Me.LLong) & "',")
            buildervalueduals.Append("'" & SqlText(Me.LLong) & "',")
            buildercolumn.Append("[LLong],")
            buildervalue.Append("'" & SqlText(Me.SType) & "',")
            buildervalueduals.Append("'" & SqlText(Me.SType) & "',")
            buildercolumn.Append("[SType],")
            buildervalue.Append("'" & SqlText(Me.Plan) & "',")
            buildervalueduals.Append("'" & SqlText(Me.Plan) & "',")
            buildercolumn.Append("[Plan],")
            buildervalue.Append("'" & SqlText(Me._startPointCode + Me._endPointCode) & "',")
            buildervalueduals.Append("'" & SqlText(Me._endPointCode + Me._startPointCode) & "',")
            buildercolumn.Append("[Gxbh],")
            buildervalue.Append("'" & SqlText(Me.S_Point) & "',")
            buildervalueduals.Append("'" & SqlText(Me.E_Point) & "',")
            buildercolumn.Append("[S_Point],")
            buildervalue.Append("'" & SqlText(Me.E_Point) & "',")
            buildervalueduals.Append("'" & SqlText(Me.S_Point) & "',")
            buildercolumn.Append("[E_Point],")

            ' The Lno column is added to all three builders or to none, which keeps the counts
            ' aligned. Only the forward key is kept in _lineNo; the reverse key puts the end
            ' suffix before the start suffix.
            If Not S_Point Is Nothing And Not E_Point Is Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    '更新存盘主键
                    _lineNo = Me.Type + Prj_No + S_Point.Substring(S_Point.Length - 6) + E_Point.Substring(E_Point.Length - 6)
                    buildervalue.Append("'" + SqlText(_lineNo) + "',")
                    buildervalueduals.Append("'" + SqlText(Me.Type + Prj_No + E_Point.Substring(E_Point.Length - 6) + S_Point.Substring(S_Point.Length - 6)) + "',")
                    buildercolumn.Append("[Lno],")
                End If
            End If

            ' The fixed '+' and '-' values are what the read-back queries below filter on to tell
            ' the two rows apart.
            buildervalue.Append("'+',")
            buildervalueduals.Append("'-',")
            buildercolumn.Append("[Flowdir],")

            Dim Code As String = ""

            ' This is the same gxbm lookup as in UpdateDX; both rows receive the same Code.
            sqlstr3 = "select * from gxbm where GXZL = '" & SqlText(Me.Type) & "'"
            Dim da As New OleDbDataAdapter(sqlstr3, conn2)
            Dim dt As New System.Data.DataTable
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                Code = dt.Rows(0).Item("GXBM").ToString
            End If

            buildervalue.Append("'" & SqlText(Code) & "',")
            buildervalueduals.Append("'" & SqlText(Code) & "',")
            buildercolumn.Append("[Code],")

            ' Removes the trailing comma from all three builders so the column and value lists end
            ' cleanly.
            buildervalue.Length = buildervalue.Length - 1
            buildervalueduals.Length = buildervalueduals.Length - 1
            buildercolumn.Length = buildercolumn.Length - 1

            ' The forward row is inserted before the reverse row, each in its own statement; if
            ' the second insert fails, the first row stays.
            sqlstr = "insert into Line(" & buildercolumn.ToString & ") values(" & buildervalue.ToString & ")"
            cmd = New OleDbCommand(sqlstr, conn1)
            cmd.ExecuteNonQuery()

            sqlstr2 = "insert into Line(" & buildercolumn.ToString & ") values(" & buildervalueduals.ToString & ")"
            cmd = New OleDbCommand(sqlstr2, conn1)
            cmd.ExecuteNonQuery()

            Dim sqlstr1 As String
            ' With several rows sharing this qdh/zdh pair and Flowdir, the one with the highest ID
            ' is taken.
            sqlstr1 = "select * from Line where qdh = '" & SqlText(_startPointCode) & "' and zdh = '" + SqlText(_endPointCode) + "' and FlowDir = '+' order by ID desc"
            Dim dt1 As New System.Data.DataTable
            Dim da1 As New OleDbDataAdapter(sqlstr1, conn1)
            da1.Fill(dt1)
            ' The whole forward row is cached in Row, which UpdateDX later reads Prj_No from.
            ' Column 0 is taken as the ID. If no row matches, both Row and _firstRecordId keep
            ' their previous values.
            If dt1.Rows.Count > 0 Then
                Row = dt1.Rows(0)

                _firstRecordId = Row(0)

            End If
            ' The reverse row is found by the swapped codes and '-', and its ID is read by column
            ' name into _secondRecordId.
            sqlstr1 = "select * from Line where qdh = '" + SqlText(_endPointCode) + "' and zdh = '" + SqlText(_startPointCode) + "' and FlowDir = '-' order by ID desc"
            dt1 = New System.Data.DataTable
            da1 = New OleDbDataAdapter(sqlstr1, conn1)
            da1.Fill(dt1)
            If dt1.Rows.Count > 0 Then
                _secondRecordId = dt1.Rows(0).Item("ID")
            End If
        End Sub

        ''' <summary>
        ''' Inserts a single row and sets only _firstRecordId and Row. lx supplies Flowdir; any
        ''' value other than "+" or "-" makes the method derive it from the coordinates.
        ''' </summary>
        Public Overloads Sub InsertDX(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String, ByVal lx As String)
            Dim cmd As OleDbCommand
            Dim sqlstr, sqlstr3 As String
            Dim buildercolumn As System.Text.StringBuilder
            Dim buildervalue As New System.Text.StringBuilder
            buildercolumn = New System.Text.StringBuilder

            buildervalue.Append("'" & SqlText(Prj_Name) & "',")
            buildercolumn.Append("[Prj_Name],")
            buildervalue.Append("'" & SqlText(Prj_No) & "',")
            buildercolumn.Append("[Prj_No],")
            buildervalue.Append("'" & SqlText(Me.Type) & "',")
            buildercolumn.Append("[Type],")
            Dim ZType As String = Module1.Getdalei((Me.Type))
            buildervalue.Append("'" & SqlText(ZType) & "',")
            buildercolumn.Append("[ZType],")
            buildervalue.Append("'" & SqlText(Me._startPointCode) & "',")
            buildercolumn.Append("[qdh],")
            buildervalue.Append(Me.S_Deep & ",")
            buildercolumn.Append("[S_Deep],")
            buildervalue.Append("'" & SqlText(Me._endPointCode) & "',")
            buildercolumn.Append("[zdh],")
            buildervalue.Append(Me.E_Deep & ",")
            buildercolumn.Append("[E_Deep],")
            buildervalue.Append("'" & SqlText(Me.PSize) & "',")
            buildercolumn.Append("[PSize],")
            buildervalue.Append("'" & SqlText(Me.EmBed) & "',")
            buildercolumn.Append("[EmBed],")
            buildervalue.Append("'" & SqlText(Me.Material) & "',")
            buildercolumn.Append("[Material],")
            buildervalue.Append(Me.ServiceLife & ",")
            buildercolumn.Append("[ServiceLife],")
            buildervalue.Append(Me.startx & ",")
            buildercolumn.Append("[startx],")
            buildervalue.Append(Me.starty & ",")
            buildercolumn.Append("[starty],")
            buildervalue.Append(Me.starth & ",")
            buildercolumn.Append("[starth],")
            buildervalue.Append(Me.endx & ",")
            buildercolumn.Append("[endx],")
            buildervalue.Append(Me.endy & ",")
            buildercolumn.Append("[endy],")
            buildervalue.Append(Me.endh & ",")
            buildercolumn.Append("[endh],")
            buildervalue.Append("'" & SqlText(Me.Address) & "',")
            buildercolumn.Append("[Address],")
            buildervalue.Append("'" & SqlText(Me.Note) & "',")
            buildercolumn.Append("[Note],")
            buildervalue.Append("'" & Me.status.ToString & "',")
            buildercolumn.Append("[status],")
            buildervalue.Append("'" & Me.MDate.ToLongDateString & "',")
            buildercolumn.Append("[MDate],")
            buildervalue.Append("'" & Me.SDate.ToLongDateString & "',")
            buildercolumn.Append("[SDate],")
            buildervalue.Append("'" & SqlText(Me.Belong) & "',")
            buildercolumn.Append("[Belong],")
            buildervalue.Append("'" & SqlText(Me.SUnit) & "',")
            buildercolumn.Append("[SUnit],")
            buildervalue.Append("'" & SqlText(Me.Operator) & "',")
            buildercolumn.Append("[Operator],")
            buildervalue.Append("'" & Me.DataSource.ToString & "',")
            buildercolumn.Append("[DataSource],")
            buildervalue.Append("'" & SqlText(Me.LLong) & "',")
            buildercolumn.Append("[LLong],")
            buildervalue.Append("'" & SqlText(Me.SType) & "',")
            buildercolumn.Append("[SType],")
            buildervalue.Append("'" & SqlText(Me.Plan) & "',")
            buildercolumn.Append("[Plan],")
            buildervalue.Append("'" & SqlText(Me._startPointCode + Me._endPointCode) & "',")
            buildercolumn.Append("[Gxbh],")
            buildervalue.Append("'" & SqlText(Me.S_Point) & "',")
            buildercolumn.Append("[S_Point],")
            buildervalue.Append("'" & SqlText(Me.E_Point) & "',")
            buildercolumn.Append("[E_Point],")

            If Not S_Point Is Nothing And Not E_Point Is Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    '更新存盘主键
                    _lineNo = Me.Type + Prj_No + S_Point.Substring(S_Point.Length - 6) + E_Point.Substring(E_Point.Length - 6)
                    buildervalue.Append("'" + SqlText(_lineNo) + "',")
                    buildercolumn.Append("[Lno],")
                End If
            End If

            '生成flowdir

            If lx <> "+" And lx <> "-" Then
                Dim yc1, yc2 As Double
                yc1 = 0
                yc2 = 0
                ' yc1 and yc2 are the x and y offsets from the start point to the end point.
                yc1 = Me.endx - Me.startx
                yc2 = Me.endy - Me.starty
                ' For a vertical segment, a positive y offset gives '+' and a negative one gives
                ' '-'. For a zero-length segment the point codes decide through StrComp: start
                ' "A1" against end "A2" returns -1, which gives '+', while equal codes give '-'.
                If yc1 = 0 Then
                    If yc2 > 0 Then
                        lx = "+"
                    ElseIf yc2 = 0 Then
                        If StrComp(_startPointCode, _endPointCode) >= 0 Then
                            lx = "-"
                        Else
                            lx = "+"
                        End If
                    Else
                        lx = "-"
                    End If
                Else
                    ' Both tests reduce to yc1 + yc2 >= 0. For example, (1, 1) gives '+', (1, -2)
                    ' gives '-', (-1, 2) gives '+' and (-1, -1) gives '-'. Opposite directions
                    ' therefore get opposite signs, except on the slope -1 line, where (1, -1) and
                    ' (-1, 1) both give '+'.
                    If (yc1 > 0 And yc2 / yc1 >= -1.0) Or (yc1 < 0 And yc2 / yc1 <= -1) Then
                        lx = "+"
                    Else
                        lx = "-"
                    End If
                End If
            End If
            ' Flowdir follows the optional Lno column and precedes Code, matching the column list
            ' built alongside it.
            buildervalue.Append("'" & SqlText(lx) & "',")
            buildercolumn.Append("[Flowdir],")

            Dim Code As String = ""

            sqlstr3 = "select * from gxbm where GXZL = '" & SqlText(Me.Type) & "'"
            Dim da As New OleDbDataAdapter(sqlstr3, conn2)
            Dim dt As New System.Data.DataTable
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                Code = dt.Rows(0).Item("GXBM").ToString
            End If

            buildervalue.Append("'" & SqlText(Code) & "',")
            buildercolumn.Append("[Code],")

            buildervalue.Length = buildervalue.Length - 1
            buildercolumn.Length = buildercolumn.Length - 1

            sqlstr = "insert into Line(" & buildercolumn.ToString & ") values(" & buildervalue.ToString & ")"
            cmd = New OleDbCommand(sqlstr, conn1)
            cmd.ExecuteNonQuery()

            Dim sqlstr1 As String
            ' This read-back filters on qdh and zdh only, not Flowdir, and takes the highest ID
            ' among all rows with that pair.
            sqlstr1 = "select * from Line where qdh = '" & SqlText(_startPointCode) & "' and zdh = '" + SqlText(_endPointCode) + "' order by ID desc"
            Dim dt1 As New System.Data.DataTable
            Dim da1 As New OleDbDataAdapter(sqlstr1, conn1)
            da1.Fill(dt1)
            If dt1.Rows.Count > 0 Then
                Row = dt1.Rows(0)
                _firstRecordId = Row(0)

            End If

        End Sub

        ''' <summary>
        ''' Deletes by both stored IDs in one statement using Jet-style "delete *". After InsertDX,
        ''' which never assigns _secondRecordId, the second condition uses whatever value that field
        ''' already holds.
        ''' </summary>
        Public Sub DeleteLine(ByVal conn1 As OleDbConnection)

            Dim cmd As OleDbCommand
            Dim sqlstr As String
            sqlstr = "delete * from Line where ID=" + _firstRecordId.ToString + " or ID =" + _secondRecordId.ToString
            cmd = New OleDbCommand(sqlstr, conn1)
            cmd.ExecuteNonQuery()
        End Sub

        ''' <summary>
        ''' Gives a property grid a drop-down of two fixed values; the inherited non-exclusive
        ''' setting still lets users type other text.
        ''' </summary>
        Public Class QT_Type
            Inherits StringArray

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(New String() {"BM", "ZH"})
            End Function
        End Class

        ''' <summary>
        ''' Values in the DataSource column are written as these member names via ToString, not as
        ''' the numbers.
        ''' </summary>
        Public Enum DataSourceEnum As Integer
            探测 = 1
            施工图 = 2
            竣工图 = 3
            推测 = 4
        End Enum

        ''' <summary>
        ''' UpdateDX and both insert methods store these member names in the status column.
        ''' </summary>
        Public Enum statusEnum As Integer
            新建 = 0
            改建 = 1
            扩建 = 2
            报废 = 3
        End Enum
    End Class

    ''' <summary>
    ''' Drop-down choices for the embedding method. UpdateDX's elevation rule checks 矩形管沟 from this
    ''' list, along with 方沟 and 管沟, which are not in it.
    ''' </summary>
    Public Class EmbedMethodValues
        Inherits StringArray

        Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            Return New System.ComponentModel.TypeConverter.StandardValuesCollection(New String() {"直埋", "矩形管沟", "圆形管沟", "拱形管沟", "人防", "管块", "套管", "小管沟", "架空", _
                                                                                                  "隧道", "坚井"})
        End Function
    End Class

    ''' <summary>
    ''' Drop-down choices for the LLong attribute, which the insert and update methods write as
    ''' plain text.
    ''' </summary>
    Public Class GX_LLong
        Inherits StringArray

        Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            Return New System.ComponentModel.TypeConverter.StandardValuesCollection(New String() {"非长输", "长输"})
        End Function
    End Class

    ''' <summary>
    ''' Drop-down choices for the SType attribute, stored as text.
    ''' </summary>
    Public Class GX_SType
        Inherits StringArray

        Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            Return New System.ComponentModel.TypeConverter.StandardValuesCollection(New String() {"非预埋", "预埋"})
        End Function
    End Class

    ''' <summary>
    ''' Drop-down choices for the Plan attribute, stored as text.
    ''' </summary>
    Public Class GX_Plan
        Inherits StringArray

        Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            Return New System.ComponentModel.TypeConverter.StandardValuesCollection(New String() {"非规划", "按规划"})
        End Function
    End Class

    ''' <summary>
    ''' Base converter for the value lists: a true Supported result makes the property grid show a
    ''' drop-down, and a false Exclusive result keeps free text entry. The base list is empty, and
    ''' each subclass overrides GetStandardValues with its own fixed list.
    ''' </summary>
    Public Class StringArray
        Inherits StringConverter

        Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
            Return New StandardValuesCollection(New String(-1) {})
        End Function

        Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
            Return False
        End Function
    End Class

    ' 定义一个PEditor类，继承于System.Drawing.Design.UITypeEditor类。
    '   完成编辑器的自定义设计
    Public Class pEditor
        Inherits System.Drawing.Design.UITypeEditor

        ' 得到编辑器的样式  如按钮类型的 
        Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
            ' Modal style makes the property grid show an ellipsis button for the property.
            Return System.Drawing.Design.UITypeEditorEditStyle.Modal
        End Function


        ' 自定义编辑器的编辑事件
        Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, _
          ByVal provider As System.IServiceProvider, _
          ByVal value As Object) As Object

            ' 得到IWindowsFormsEditorService实例的引用
            Dim wfes As System.Windows.Forms.Design.IWindowsFormsEditorService = CType(provider.GetService _
              (GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)
            ' When the editor service is available, the method records the name of the clicked
            ' property in ClickStatus. It opens no dialog here and returns the value unchanged, so
            ' the property itself is not modified.
            If (Not (wfes Is Nothing)) Then
                ClickStatus = context.PropertyDescriptor.Name
            End If
            Return value

        End Function

        ''' <summary>
        ''' Returning False means the grid draws no preview next to the value.
        ''' </summary>
        Overrides Function GetPaintValueSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return False
        End Function ' GetPaintValueSupported
    End Class

End Class
