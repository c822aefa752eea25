' Creates and rewrites records for one pipeline segment in an Access table named Line. The
' constructor checks its inputs in a fixed order and fills defaults. It then opens the project
' database and a second database under syspath, and hands both connections to Insert. Update and
' UpdateDX take connections that are already open: conn2 is only read, for the gxbm lookup, and
' every write goes to conn1. Update keeps two rows in step, StartLineId in the given direction and
' EndLineId with start and end swapped, while UpdateDX writes only the StartLineId row.
Imports System.Data.OleDb
Imports System.Text

Partial Public Class GXLine
    Partial Public Class TXLine

        ''' <summary>
        ''' Fields are assigned only while each nested guard passes. A Nothing node id, a zero start
        ''' or end X or Y, or an empty Type stops the constructor quietly, with the object partly
        ''' filled and nothing inserted. Past those guards, empty inputs are replaced by defaults,
        ''' status becomes 新建, and the row is written through Insert.
        ''' </summary>
        Sub New(ByVal dbSource As String, Prj_Name As String, Prj_No As String, ByVal Type As String, ByVal qdh As String, ByVal S_Deep As Double, ByVal startx As Double, ByVal starty As Double, starth As Double, ByVal zdh As String, ByVal E_Deep As Double, ByVal endx As Double, ByVal endy As Double, ByVal endh As Double, ByVal Material As String, ByVal ServiceLife As Int64, ByVal PSize As String, ByVal Address As String, ByVal EmBed As String, ByVal MDate As DateTime, ByVal SDate As DateTime, ByVal Belong As String, ByVal SUnit As String, ByVal [Operator] As String, ByVal Voltage As String, ByVal CabNum As Int64, ByVal TotalHole As Int64, ByVal UsedHole As Int64, ByVal PDS As String, ByVal Note As String, ByVal Mat_Cen As String, ByVal HXL As String)
            Me.dbSource = dbSource
            ' Only Nothing stops the constructor here; an empty qdh passes and is stored as it is.
            If Not qdh Is Nothing Then
                Me._startNodeId = qdh
                起点埋深 = Math.Round(S_Deep, 2)
                ' A Double used in an If is converted to Boolean, so this tests for a nonzero
                ' value. A start X of exactly 0 skips everything below, and so does a Y of 0 in
                ' the next test. starth is not tested, so a height of 0 is accepted.
                If startx Then
                    起点X = Math.Round(startx, 3)
                    If starty Then
                        起点Y = Math.Round(starty, 3)
                        起点高程 = Math.Round(starth, 3)
                        If Not zdh Is Nothing Then
                            Me._endNodeId = zdh
                            终点埋深 = Math.Round(E_Deep, 2)
                            If endx Then
                                终点X = Math.Round(endx, 3)
                                If endy Then
                                    终点Y = Math.Round(endy, 3)
                                    终点高程 = Math.Round(endh, 3)
                                    ' In Visual Basic a Nothing string compares equal to "", so a
                                    ' missing Type also ends the constructor here.
                                    If Type <> "" Then
                                        管线类别 = Type
                                        ' Empty or missing Material, PSize, EmBed, Belong, SUnit,
                                        ' Operator and Voltage get default values. ServiceLife,
                                        ' the hole and cable counts, PDS, Note, Mat_Cen and HXL
                                        ' are stored exactly as given.
                                        If Not String.IsNullOrEmpty(Material) Then
                                            材质 = Material
                                        Else
                                            材质 = "PVC"
                                        End If

                                        使用寿命 = ServiceLife
                                        '断面尺寸
                                        If Not String.IsNullOrEmpty(PSize) Then
                                            管径或断面尺寸 = PSize
                                        Else
                                            管径或断面尺寸 = "600"
                                        End If
                                        ' Only Nothing is replaced here. Unlike the other text
                                        ' inputs, an empty Address is kept as an empty string.
                                        If Not Address Is Nothing Then
                                            管线段地址 = Address
                                        Else
                                            管线段地址 = "无"
                                        End If

                                        If Not String.IsNullOrEmpty(EmBed) Then
                                            埋设方式 = EmBed
                                        Else
                                            埋设方式 = "直埋"
                                        End If
                                        ' MDate is a value type, so comparing it with Nothing
                                        ' tests for DateTime.MinValue, the value of an unset date;
                                        ' that case gets a fixed default date. SDate below falls
                                        ' back to the current time instead.
                                        If MDate = Nothing Then
                                            埋设日期 = New DateTime(2010, 1, 1)
                                        Else
                                            埋设日期 = MDate
                                        End If
                                        If SDate = Nothing Then
                                            探测日期 = DateTime.Now
                                        Else
                                            探测日期 = SDate
                                        End If

                                        If Not String.IsNullOrEmpty(Belong) Then
                                            权属单位 = Belong
                                        Else
                                            权属单位 = "无"
                                        End If

                                        If Not String.IsNullOrEmpty(SUnit) Then
                                            探测单位 = SUnit
                                        Else
                                            探测单位 = "无"
                                        End If

                                        If Not String.IsNullOrEmpty([Operator]) Then
                                            运营单位 = [Operator]
                                        Else
                                            运营单位 = "无"
                                        End If
                                        ' The record is marked 新建 before the insert; Update later
                                        ' writes this status back as its enum name.
                                        Me.status = statusEnum.新建

                                        If Not String.IsNullOrEmpty(Voltage) Then
                                            电压值 = Voltage
                                        Else
                                            电压值 = "0kV"
                                        End If
                                        电缆条数 = CabNum
                                        总孔数 = TotalHole
                                        已用孔数 = UsedHole
                                        套管尺寸 = PDS
                                        备注 = Note
                                        线芯材质 = Mat_Cen
                                        行X列 = HXL
                                        数据来源 = DataSourceEnum.探测
                                        是否长输 = "0"
                                        是否预埋 = "0"
                                        是否按规划 = "1"
                                        ' The ACE provider is tried first and the Jet provider
                                        ' second, so the file opens with whichever of the two is
                                        ' installed and able to read it.
                                        Dim conn1 As New OleDbConnection
                                        conn1.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + dbSource
                                        Try
                                            conn1.Open()
                                        Catch
                                            conn1.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + dbSource
                                            Try
                                                conn1.Open()
                                            Catch
                                                ' When the project database cannot be opened,
                                                ' construction ends silently and the caller gets an
                                                ' object for which no record was inserted.
                                                Return
                                            End Try
                                        End Try
                                        ' The second database sits at a fixed path under syspath
                                        ' and is opened the same way. Insert receives this
                                        ' connection too, and Update reads its gxbm table through
                                        ' it.
                                        Dim dbSource2 As String = syspath + "\gxsystem\GXSJBZK_SZ.mdb"
                                        Dim conn2 As New OleDbConnection
                                        conn2.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + dbSource2
                                        Try
                                            conn2.Open()
                                        Catch
                                            conn2.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + dbSource2
                                            Try
                                                conn2.Open()
                                            Catch
                                                ' conn1 is already open at this point, so it is
                                                ' closed before giving up.
                                                conn1.Close()
                                                Return
                                            End Try
                                        End Try

                                        ' Errors from Insert are not caught and propagate out of
                                        ' the constructor, but the Finally still closes both
                                        ' connections. Errors from Close are swallowed, so one
                                        ' failing close cannot block the other or replace the
                                        ' Insert error.
                                        Try
                                            Insert(conn1, conn2, Prj_Name, Prj_No)
                                        Finally
                                            Try
                                                conn1.Close()
                                            Catch
                                            End Try

                                            Try
                                                conn2.Close()
                                            Catch
                                            End Try
                                        End Try
                                    End If

                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Prepares a value for a single-quoted SQL literal: Nothing becomes an empty string and
        ''' each quote is doubled, so a'b is written as 'a''b'.
        ''' </summary>
        Private Shared Function SqlText(ByVal value As String) As String
            If value Is Nothing Then Return ""
            Return value.Replace("'", "''")
        End Function

        ''' <summary>
        ''' Writes the current state of the segment to both of its Line rows over conn1, and reads
        ''' the code table over conn2; both connections must already be open. The steps run in this
        ''' order: text fields of the forward row, then its coordinates, then computed bottom and
        ''' crown values for both rows, then every field of the reverse row. Last come S_Point,
        ''' E_Point and Lno for both rows, when the point names are long enough.
        ''' </summary>
        Public Sub Update(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection)
            Dim sql As String
            Dim sb As New StringBuilder
            ' Each clause ends with a comma, and the trailing one is removed by the Length
            ' decrement before the WHERE clause is added.
            sb.Append("Type = '" & SqlText(Type) & "',")
            sb.Append("qdh = '" & SqlText(_startNodeId) & "',")
            sb.Append("S_Deep = " & SqlNumber(S_Deep) & ",")
            sb.Append("zdh = '" & SqlText(_endNodeId) & "',")
            sb.Append("E_Deep = " & SqlNumber(E_Deep) & ",")
            sb.Append("PSize = '" & SqlText(PSize) & "',")
            sb.Append("EmBed = '" & SqlText(EmbedMode) & "',")
            sb.Append("Material = '" & SqlText(Material) & "',")
            sb.Append("ServiceLife = " & ServiceLife & ",")
            sb.Append("Address = '" & SqlText(Address) & "',")
            sb.Append("[Note] = '" & SqlText(Note) & "',")
            sb.Append("status = '" & status.ToString & "',")
            sb.Append("Voltage = '" & SqlText(Voltage) & "',")
            sb.Append("CabNum = " & CabNum & ",")
            sb.Append("TotalHole = " & TotalHole & ",")
            sb.Append("UsedHole = " & UsedHole & ",")
            sb.Append("HXL = '" & SqlText(_layoutSpec) & "',")
            sb.Append("PDS = '" & SqlText(_casingSize) & "',")
            sb.Append("Mat_Cen = '" & SqlText(_coreMaterial) & "',")
            ' A DateTime.MinValue date is stored as Null. Any other date is written in quotes as
            ' the long date string of the current culture.
            sb.Append("MDate = " & If(MDate = Date.MinValue, "Null", "'" & MDate.ToLongDateString & "'") & ",")
            sb.Append("SDate = " & If(SDate = Date.MinValue, "Null", "'" & SDate.ToLongDateString & "'") & ",")
            sb.Append("Belong = '" & SqlText(Belong) & "',")
            sb.Append("SUnit = '" & SqlText(SUnit) & "',")
            sb.Append("Operator = '" & SqlText([Operator]) & "',")
            sb.Append("DataSource = '" & DataSource.ToString & "',")
            sb.Append("LLong = '" & SqlText(LLong) & "',")
            sb.Append("SType = '" & SqlText(SType) & "',")
            sb.Append("Plan = '" & SqlText(Plan) & "',")

            ' The code for this pipe type comes from the first gxbm row whose GXZL equals Type. If
            ' no row matches, Code is written as an empty string.
            Dim code As String = ""
            sql = "select * from gxbm where GXZL = '" & SqlText(Type) & "'"
            Dim dap As New OleDbDataAdapter(sql, conn2)
            Dim dt As New DataTable
            dap.Fill(dt)
            If dt.Rows.Count > 0 Then '说明已存在相应规则设置
                code = dt.Rows(0)("GXBM").ToString
            End If
            sb.Append("Code = '" & SqlText(code) & "',")
            ' Gxbh joins the start and end node ids with no separator, so A1 and B2 give A1B2; the
            ' reverse row below gets B2A1.
            sb.Append("Gxbh = '" & SqlText(_startNodeId & _endNodeId) & "',")
            Dim Zdalei As String = Getdalei(Type)
            sb.Append("ZType = '" & SqlText(Zdalei) & "',")
            ' Removes the comma after the last clause so the SET list is valid SQL.
            sb.Length -= 1
            ' StartLineId is joined into the statement without quotes, so the ID column is
            ' compared as a number.
            sql = "update Line set " & sb.ToString & " where ID=" & StartLineId

            Dim cmd As New OleDbCommand(sql, conn1)
            cmd.ExecuteNonQuery()

            ' Coordinates are written by a separate statement after the attribute update; both
            ' statements target the same StartLineId row.
            sql = "update Line set startx=" & SqlNumber(startx) & ",starty=" & SqlNumber(starty) & ",starth=" & SqlNumber(starth) & ",endx=" & SqlNumber(endx) & ",endy=" & SqlNumber(endy) & ",endh=" & SqlNumber(endh) & " where line.ID=" & StartLineId

            cmd = New OleDbCommand(sql, conn1)
            cmd.ExecuteNonQuery()
            Dim dn As String = ""
            Dim kj As String = "0"
            Dim sbd As String = ""
            Dim eb As String = ""
            Dim wskj As String = ""
            Dim sd As Double = 0
            Dim ed As Double = 0
            Dim s_h As String = "0"
            Dim s_z As String = "0"
            Dim e_h As String = "0"
            Dim e_z As String = "0"
            Dim px As Integer = 0 '包含X子串的位置索引号
            ' Any conversion error in this block shows its message. Both rows then keep their
            ' previous bottom and crown values, and the reverse row update below still runs.
            Try

                ' With an empty Type this block is skipped, and no bottom or crown value is
                ' written to either row.
                If Type <> "" Then
                    wskj = PSize
                    dn = EmbedMode
                    sd = starth
                    ed = endh
                    sbd = S_Deep.ToString
                    eb = E_Deep.ToString
                    s_h = "0"
                    s_z = "0"
                    e_h = "0"
                    e_z = "0"


                    ' An empty PSize counts as a size of 0, which makes the width 0 and the bottom
                    ' equal to the crown.
                    If wskj = "" Then
                        wskj = "0"
                    End If
                    '如果是扁圆形、方沟或拱形，则分别计算口宽和口底
                    px = 0
                    ' The search is case sensitive, so only an upper-case X marks the
                    ' length-by-width form.
                    px = wskj.IndexOf("X")

                    If px > 0 Then '长X宽格式计算
                        kj = (Convert.ToDouble((wskj.Substring(px + 1))) / 1000).ToString
                    Else
                        kj = Convert.ToString(Convert.ToDouble(wskj) / 1000)
                    End If

                    ' For these four types, and for the trench embed modes in the next branch,
                    ' ground height minus depth gives the bottom, and the crown lies one width
                    ' above it. For instance, starth 10.5, S_Deep 1.2 and width 0.3 give a bottom
                    ' of about 9.3 and a crown of about 9.6.
                    If Type = "HS" Or Type = "YS" Or Type = "WS" Or Type = "AS" Then '包含HS
                        s_h = Convert.ToString(sd - Convert.ToDouble(sbd)).Trim
                        s_z = Convert.ToString(sd - Convert.ToDouble(sbd) + Convert.ToDouble(kj)).Trim

                    ElseIf dn = "方沟" Or dn = "管沟" Or dn = "矩形管沟" Then
                        s_h = Convert.ToString(sd - Convert.ToDouble(sbd)).Trim
                        s_z = Convert.ToString(sd - Convert.ToDouble(sbd) + Convert.ToDouble(kj)).Trim
                    Else
                        ' For every other line the depth is measured to the crown, so the bottom
                        ' lies one width below it. With the same numbers the crown is about 9.3
                        ' and the bottom about 9.0.
                        s_h = Convert.ToString(sd - Convert.ToDouble(sbd) - Convert.ToDouble(kj)).Trim
                        s_z = Convert.ToString(sd - Convert.ToDouble(sbd)).Trim

                    End If

                    ' The end point uses the same rules, with endh, E_Deep and the same width.
                    If Type = "HS" Or Type = "YS" Or Type = "WS" Or Type = "AS" Then '包含HS
                        e_h = Convert.ToString(ed - Convert.ToDouble(eb)).Trim
                        e_z = Convert.ToString(ed - Convert.ToDouble(eb) + Convert.ToDouble(kj)).Trim

                    ElseIf dn = "方沟" Or dn = "管沟" Or dn = "矩形管沟" Then
                        e_h = Convert.ToString(ed - Convert.ToDouble(eb)).Trim
                        e_z = Convert.ToString(ed - Convert.ToDouble(eb) + Convert.ToDouble(kj)).Trim
                    Else
                        e_h = Convert.ToString(ed - Convert.ToDouble(eb) - Convert.ToDouble(kj)).Trim
                        e_z = Convert.ToString(ed - Convert.ToDouble(eb)).Trim


                    End If

                    ' The four results are written as quoted text into the forward row.
                    sql = "update line set startbottom='" & s_h & "',endbottom='" & e_h & "',startcrow='" & s_z & "',endcrow='" & e_z & "' where ID=" & StartLineId

                    cmd = New OleDbCommand(sql, conn1)
                    cmd.ExecuteNonQuery()
                    ' The reverse row gets the same four values with start and end exchanged, so
                    ' its start bottom is the forward row's end bottom.
                    sql = "update line set startbottom='" & e_h & "',endbottom='" & s_h & "',startcrow='" & e_z & "',endcrow='" & s_z & "' where ID=" & EndLineId


                    cmd = New OleDbCommand(sql, conn1)
                    cmd.ExecuteNonQuery()
                End If

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try


            ' A new builder holds the reverse row. It has the same fields as the forward row, but
            ' the node ids, depths, Gxbh and the three coordinate pairs are swapped, and the
            ' coordinates go into this one statement instead of a second one.
            sb = New StringBuilder
            sb.Append("Type = '" & SqlText(Type) & "',")
            sb.Append("qdh = '" & SqlText(_endNodeId) & "',")
            sb.Append("S_Deep = " & SqlNumber(E_Deep) & ",")
            sb.Append("zdh = '" & SqlText(_startNodeId) & "',")
            sb.Append("E_Deep = " & SqlNumber(S_Deep) & ",")
            sb.Append("PSize = '" & SqlText(PSize) & "',")
            sb.Append("EmBed = '" & SqlText(EmbedMode) & "',")
            sb.Append("Material = '" & SqlText(Material) & "',")
            sb.Append("ServiceLife = '" & ServiceLife & "',")
            sb.Append("Address = '" & SqlText(Address) & "',")
            sb.Append("[Note] = '" & SqlText(Note) & "',")
            sb.Append("status = '" & status.ToString & "',")
            sb.Append("Voltage = '" & SqlText(Voltage) & "',")
            sb.Append("CabNum = " & CabNum & ",")
            sb.Append("TotalHole = " & TotalHole & ",")
            sb.Append("UsedHole = " & UsedHole & ",")
            sb.Append("HXL = '" & SqlText(_layoutSpec) & "',")
            sb.Append("PDS = '" & SqlText(_casingSize) & "',")
            sb.Append("Mat_Cen = '" & SqlText(_coreMaterial) & "',")
            sb.Append("MDate = " & If(MDate = Date.MinValue, "Null", "'" & MDate.ToLongDateString & "'") & ",")
            sb.Append("SDate = " & If(SDate = Date.MinValue, "Null", "'" & SDate.ToLongDateString & "'") & ",")
            sb.Append("Belong = '" & SqlText(Belong) & "',")
            sb.Append("SUnit = '" & SqlText(SUnit) & "',")
            sb.Append("Operator = '" & SqlText([Operator]) & "',")
            sb.Append("DataSource = '" & DataSource.ToString & "',")
            sb.Append("LLong = '" & SqlText(LLong) & "',")
            sb.Append("SType = '" & SqlText(SType) & "',")
            sb.Append("Plan = '" & SqlText(Plan) & "',")
            ' Code and Zdalei are reused from the forward row, so gxbm is queried only once per
            ' call.
            sb.Append("Code = '" & SqlText(code) & "',")
            sb.Append("Gxbh = '" & SqlText(_endNodeId & _startNodeId) & "',")
            sb.Append("ZType = '" & SqlText(Zdalei) & "',")
            sb.Append("startx = " & SqlNumber(endx) & ",")
            sb.Append("starty = " & SqlNumber(endy) & ",")
            sb.Append("starth = " & SqlNumber(endh) & ",")
            sb.Append("endx = " & SqlNumber(startx) & ",")
            sb.Append("endy = " & SqlNumber(starty) & ",")
            sb.Append("endh = " & SqlNumber(starth) & ",")
            sb.Length -= 1
            ' The reverse row is found by EndLineId, so both ids must refer to existing rows for
            ' the two directions to stay in step.
            sql = "update Line set " & sb.ToString & " where ID=" & EndLineId

            cmd = New OleDbCommand(sql, conn1)
            cmd.ExecuteNonQuery()

            Dim Prj_No As String
            ' Both point names must be set and longer than six characters. Otherwise S_Point,
            ' E_Point and Lno keep their previous values in both rows.
            If S_Point Is Nothing = False And E_Point Is Nothing = False Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    ' Prj_No is read from LineRow, not passed in, so LineRow must hold a row with
                    ' a Prj_No column.
                    Prj_No = LineRow("Prj_No")
                    ' Lno is made of Type, Prj_No, then the last six characters of S_Point and of
                    ' E_Point. Type JS, Prj_No 01, S_Point AB1234567 and E_Point CD7654321 give
                    ' JS01234567654321; the reverse value puts the E_Point part first, giving
                    ' JS01654321234567.
                    _lineNo = Type & Prj_No & S_Point.Substring(S_Point.Length - 6) + E_Point.Substring(E_Point.Length - 6)
                    Dim Llno As String = Type & Prj_No & E_Point.Substring(E_Point.Length - 6) + S_Point.Substring(S_Point.Length - 6)
                    sql = "update Line set S_Point='" & SqlText(S_Point) & "',E_Point='" & SqlText(E_Point) & "',Lno='" & SqlText(_lineNo) & "' where ID=" & StartLineId
                    cmd = New OleDbCommand(sql, conn1)
                    cmd.ExecuteNonQuery()
                    ' The reverse row stores the point names swapped, together with the reversed
                    ' number.
                    sql = "update Line set S_Point='" & SqlText(E_Point) & "',E_Point='" & SqlText(S_Point) & "',Lno='" & SqlText(Llno) & "' where ID=" & EndLineId
                    cmd = New OleDbCommand(sql, conn1)
                    cmd.ExecuteNonQuery()

                End If
            End If



        End Sub
        ''' <summary>
        ''' Does the same forward-row work as Update, with the same connections, but writes only the
        ''' StartLineId row. The EndLineId row is left untouched: it gets no reverse attributes,
        ''' bottom, crown, points or Lno.
        ''' </summary>
        Public Sub UpdateDX(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection)
            Dim sql As String
            Dim sb As New StringBuilder
            sb.Append("Type = '" & SqlText(Type) & "',")
            sb.Append("qdh = '" & SqlText(_startNodeId) & "',")
            sb.Append("S_Deep = " & SqlNumber(S_Deep) & ",")
            sb.Append("zdh = '" & SqlText(_endNodeId) & "',")
            sb.Append("E_Deep = " & SqlNumber(E_Deep) & ",")
            sb.Append("PSize = '" & SqlText(PSize) & "',")
            sb.Append("EmBed = '" & SqlText(EmbedMode) & "',")
            sb.Append("Material = '" & SqlText(Material) & "',")
            sb.Append("ServiceLife = " & ServiceLife & ",")
            sb.Append("Address = '" & SqlText(Address) & "',")
            sb.Append("[Note] = '" & SqlText(Note) & "',")
            sb.Append("status = '" & status.ToString & "',")
            sb.Append("Voltage = '" & SqlText(Voltage) & "',")
            sb.Append("CabNum = " & CabNum & ",")
            sb.Append("TotalHole = " & TotalHole & ",")
            sb.Append("UsedHole = " & UsedHole & ",")
            sb.Append("HXL = '" & SqlText(_layoutSpec) & "',")
            sb.Append("PDS = '" & SqlText(_casingSize) & "',")
            sb.Append("Mat_Cen = '" & SqlText(_coreMaterial) & "',")
            sb.Append("MDate = " & If(MDate = Date.MinValue, "Null", "'" & MDate.ToLongDateString & "'") & ",")
            sb.Append("SDate = " & If(SDate = Date.MinValue, "Null", "'" & SDate.ToLongDateString & "'") & ",")
            sb.Append("Belong = '" & SqlText(Belong) & "',")
            sb.Append("SUnit = '" & SqlText(SUnit) & "',")
            sb.Append("Operator = '" & SqlText([Operator]) & "',")
            sb.Append("DataSource = '" & DataSource.ToString & "',")
            sb.Append("LLong = '" & SqlText(LLong) & "',")
            sb.Append("SType = '" & SqlText(SType) & "',")
            sb.Append("Plan = '" & SqlText(Plan) & "',")

            Dim code As String = ""
            sql = "select * from gxbm where GXZL = '" & SqlText(Type) & "'"
            Dim dap As New OleDbDataAdapter(sql, conn2)
            Dim dt As New DataTable
            dap.Fill(dt)
            If dt.Rows.Count > 0 Then '说明已存在相应规则设置
                code = dt.Rows(0)("GXBM").ToString
            End If
            sb.Append("Code = '" & SqlText(code) & "',")
            sb.Append("Gxbh = '" & SqlText(_startNodeId & _endNodeId) & "',")
            Dim Zdalei As String = Getdalei(Type)
            sb.Append("ZType = '" & SqlText(Zdalei) & "',")
            sb.Length -= 1
            sql = "update Line set " & sb.ToString & " where ID=" & StartLineId

            Dim cmd As New OleDbCommand(sql, conn1)
            cmd.ExecuteNonQuery()

            ' As in Update, the coordinates follow in their own statement for the same row.
            sql = "update Line set startx=" & SqlNumber(startx) & ",starty=" & SqlNumber(starty) & ",starth=" & SqlNumber(starth) & ",endx=" & SqlNumber(endx) & ",endy=" & SqlNumber(endy) & ",endh=" & SqlNumber(endh) & " where line.ID=" & StartLineId

            cmd = New OleDbCommand(sql, conn1)
            cmd.ExecuteNonQuery()
            Dim dn As String = ""
            Dim kj As String = "0"
            Dim sbd As String = ""
            Dim eb As String = ""
            Dim wskj As String = ""
            Dim sd As Double = 0
            Dim ed As Double = 0
            Dim s_h As String = "0"
            Dim s_z As String = "0"
            Dim e_h As String = "0"
            Dim e_z As String = "0"
            Dim px As Integer = 0 '包含X子串的位置索引号
            ' The width, bottom and crown follow the same rules as in Update. A conversion error
            ' shows its message and leaves this row's previous bottom and crown values.
            Try

                If Type <> "" Then
                    wskj = PSize
                    dn = EmbedMode
                    sd = starth
                    ed = endh
                    sbd = S_Deep.ToString
                    eb = E_Deep.ToString
                    s_h = "0"
                    s_z = "0"
                    e_h = "0"
                    e_z = "0"


                    If wskj = "" Then
                        wskj = "0"
                    End If
                    '如果是扁圆形、方沟或拱形，则分别计算口宽和口底
                    px = 0
                    px = wskj.IndexOf("X")

                    If px > 0 Then '长X宽格式计算
                        kj = (Convert.ToDouble((wskj.Substring(px + 1))) / 1000).ToString
                    Else
                        kj = Convert.ToString(Convert.ToDouble(wskj) / 1000)
                    End If

                    If Type = "HS" Or Type = "YS" Or Type = "WS" Or Type = "AS" Then '包含HS
                        s_h = Convert.ToString(sd - Convert.ToDouble(sbd)).Trim
                        s_z = Convert.ToString(sd - Convert.ToDouble(sbd) + Convert.ToDouble(kj)).Trim

                    ElseIf dn = "方沟" Or dn = "管沟" Or dn = "矩形管沟" Then
                        s_h = Convert.ToString(sd - Convert.ToDouble(sbd)).Trim
                        s_z = Convert.ToString(sd - Convert.ToDouble(sbd) + Convert.ToDouble(kj)).Trim
                    Else
                        s_h = Convert.ToString(sd - Convert.ToDouble(sbd) - Convert.ToDouble(kj)).Trim
                        s_z = Convert.ToString(sd - Convert.ToDouble(sbd)).Trim

                    End If

                    If Type = "HS" Or Type = "YS" Or Type = "WS" Or Type = "AS" Then '包含HS
                        e_h = Convert.ToString(ed - Convert.ToDouble(eb)).Trim
                        e_z = Convert.ToString(ed - Convert.ToDouble(eb) + Convert.ToDouble(kj)).Trim

                    ElseIf dn = "方沟" Or dn = "管沟" Or dn = "矩形管沟" Then
                        e_h = Convert.ToString(ed - Convert.ToDouble(eb)).Trim
                        e_z = Convert.ToString(ed - Convert.ToDouble(eb) + Convert.ToDouble(kj)).Trim
                    Else
                        e_h = Convert.ToString(ed - Convert.ToDouble(eb) - Convert.ToDouble(kj)).Trim
                        e_z = Convert.ToString(ed - Convert.ToDouble(eb)).Trim


                    End If

                    ' Only the forward row receives the computed values here.
                    sql = "update line set startbottom='" & s_h & "',endbottom='" & e_h & "',startcrow='" & s_z & "',endcrow='" & e_z & "' where ID=" & StartLineId

                    cmd = New OleDbCommand(sql, conn1)
                    cmd.ExecuteNonQuery()
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            Dim Prj_No As String
            If S_Point Is Nothing = False And E_Point Is Nothing = False Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    Prj_No = LineRow("Prj_No")
                    ' Lno is built as in Update, from Type, Prj_No and the last six characters of
                    ' each point name, and only the StartLineId row is updated with it.
                    _lineNo = Type & Prj_No & S_Point.Substring(S_Point.Length - 6) + E_Point.Substring(E_Point.Length - 6)
                    Dim Llno As String = Type & Prj_No & E_Point.Substring(E_Point.Length - 6) + S_Point.Substring(S_Point.Length - 6)
                    sql = "update Line set S_Point='" & SqlText(S_Point) & "',E_Point='" & SqlText(E_Point) & "',Lno='" & SqlText(_lineNo) & "' where ID=" & StartLineId
                    cmd = New OleDbCommand(sql, conn1)
                    cmd.ExecuteNonQuery()

                End If
            End If



        End Sub

    End Class
End Class
