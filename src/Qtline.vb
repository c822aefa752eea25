' Wraps one pipe segment that the Line table of an Access (.mdb) database stores as two records,
' one for each direction, and keeps the pair in step. The DataRow constructor copies a row's
' columns into private fields and looks up the IDs of the forward record (qdh to zdh) and the
' reverse one (zdh to qdh). The long constructor instead fills defaults for blank inputs and
' passes the project connection and a second fixed database to Insert. Update writes the fields to
' the forward record and derives bottom and crown elevations for both records. It then writes the
' reverse record with every start/end pair swapped and finally rebuilds S_Point, E_Point and Lno
' on both. Every connection tries the ACE OLE DB provider first and falls back to Jet.
Imports Microsoft.VisualBasic.FileIO
Imports System.Math
Imports OleDb = System.Data.OleDb
Partial Public Class GXLine
    Partial Public Class QTLine
        ''' <summary>
        ''' Path of the database file; the same path is used with both the ACE and the Jet provider.
        ''' </summary>
        Private dbSource As String
        ''' <summary>
        ''' Primary keys of the two Line records for this segment: the first has qdh equal to the
        ''' start code and zdh equal to the end code, the second the reverse. Each stays 0 when no
        ''' matching row is found, and Update's statements then target ID 0.
        ''' </summary>
        Private _firstRecordId, _secondRecordId As Long
        Private S_Point As String
        Private E_Point As String
        Private _lineNo As String
        Private _lineCode As String
        ''' <summary>
        ''' Source row set by the DataRow constructor; Update reads Prj_No from it when rebuilding
        ''' line numbers, and the other constructors leave it Nothing.
        ''' </summary>
        Public Row As DataRow
        Private Type As String
        Private _startPointCode As String
        ''' <summary>
        ''' Start depth; Update subtracts it from starth when deriving the start bottom and crown
        ''' elevations.
        ''' </summary>
        Private S_Deep As Double
        Private _endPointCode As String
        Private E_Deep As Double
        ''' <summary>
        ''' Pipe size text; Update reads either a plain number or the number after an upper-case X.
        ''' </summary>
        Private PSize As String
        Private EmBed As String
        Private Material As String
        Private ServiceLife As Long
        ''' <summary>
        ''' Coordinates and elevations; the DataRow constructor leaves any value that fails to
        ''' convert at 0.
        ''' </summary>
        Private startx As Double
        Private starty As Double
        Private starth As Double
        Private endx As Double
        Private endy As Double
        Private endh As Double
        Private Address As String
        Private Note As String
        Private status As statusEnum
        ''' <summary>
        ''' Each date stays Date.MinValue when its column is DBNull or cannot be converted, and
        ''' Update writes Null for that value.
        ''' </summary>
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
        ''' Loads a segment from an existing Line row and resolves the IDs of both direction
        ''' records, using dbSource as the path of the database the row came from.
        ''' </summary>
        Public Sub New(dr As System.Data.DataRow, dbSource As String)
            Me.Row = dr
            Me.dbSource = dbSource
            ' This connection serves only the two ID lookups below and is closed before the
            ' constructor returns.
            Dim conn As New OleDb.OleDbConnection
            conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + dbSource
            Try
                conn.Open()
            Catch ex As Exception
                ' Falls back to Jet when ACE cannot open the file; if that also fails the
                ' constructor returns with only Row and dbSource set, so every other field keeps
                ' its default and both IDs stay 0.
                conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + dbSource
                Try
                    conn.Open()
                Catch ex1 As Exception
                    Return
                End Try
            End Try
            Try


                ' Text columns go through ToString, so DBNull becomes an empty string. A column
                ' absent from the row throws into the outer Catch, which leaves every later field
                ' unset.
                _lineCode = dr("Gxbh").ToString
                _lineNo = dr("Lno").ToString
                S_Point = dr("S_Point").ToString
                E_Point = dr("E_Point").ToString
                _startPointCode = dr("qdh").ToString
                Try
                    ' Numeric and date columns sit in their own Try, so a DBNull or
                    ' non-convertible value leaves the field at 0 or Date.MinValue without
                    ' stopping the load.
                    S_Deep = dr("S_Deep")
                Catch

                End Try
                _endPointCode = dr("zdh").ToString
                Try

                    E_Deep = dr("E_Deep")
                Catch

                End Try
                ' OleDb binds parameters by position, so the first '?' gets qdh and the second
                ' gets zdh; when several rows match, only the first row's ID is kept.
                Dim sql = "select * from Line where qdh = ? and zdh = ?"
                Dim oda As New OleDb.OleDbDataAdapter(sql, conn)
                oda.SelectCommand.Parameters.AddWithValue("?", _startPointCode)
                oda.SelectCommand.Parameters.AddWithValue("?", _endPointCode)
                Dim dt As New DataTable
                oda.Fill(dt)
                If dt.Rows.Count > 0 Then
                    _firstRecordId = dt.Rows(0)("ID")
                End If
                ' The same query with the codes swapped finds the reverse record, e.g. start J1
                ' and end J2 find the row with qdh J2 and zdh J1.
                sql = "select * from Line where qdh = ? and zdh = ?"
                oda = New OleDb.OleDbDataAdapter(sql, conn)
                oda.SelectCommand.Parameters.AddWithValue("?", _endPointCode)
                oda.SelectCommand.Parameters.AddWithValue("?", _startPointCode)
                dt = New DataTable
                oda.Fill(dt)
                If dt.Rows.Count > 0 Then
                    _secondRecordId = dt.Rows(0)("ID")
                End If

                Type = dr("Type").ToString
                Material = dr("Material").ToString
                Try
                    ServiceLife = dr("ServiceLife")
                Catch

                End Try
                PSize = dr("PSize").ToString
                Try
                    startx = dr("startx")
                Catch

                End Try
                Try
                    starty = dr("starty")
                Catch

                End Try
                Try
                    starth = dr("starth")
                Catch

                End Try
                Try
                    endx = dr("endx")
                Catch

                End Try
                Try
                    endy = dr("endy")
                Catch

                End Try
                Try
                    endh = dr("endh")
                Catch

                End Try
                Address = dr("Address").ToString
                EmBed = dr("EmBed").ToString
                Try
                    MDate = dr("MDate")
                Catch

                End Try
                Try
                    SDate = dr("SDate")
                Catch

                End Try
                Belong = dr("Belong").ToString
                SUnit = dr("SUnit").ToString
                [Operator] = dr("Operator").ToString
                Try
                    ' The status column text is matched against statusEnum member names; an
                    ' unknown name or DBNull keeps the earlier value.
                    status = [Enum].Parse(GetType(statusEnum), dr("status"))
                Catch

                End Try
                Note = dr("Note").ToString
                Try
                    status = [Enum].Parse(GetType(statusEnum), dr("status"))
                Catch

                End Try
                LLong = dr("LLong").ToString
                SType = dr("SType").ToString
                Plan = dr("Plan").ToString
            Catch ex As Exception
                ' Errors outside the guarded fields are shown to the user instead of being thrown,
                ' so the caller gets a partly filled object.
                MsgBox(ex.Message)
            End Try
            Try
                conn.Close()
            Catch

            End Try
        End Sub
        '只用于查找线与点关系
        Sub New(dbSource As String)
            Me.dbSource = dbSource
        End Sub
        ''' <summary>
        ''' Builds a new segment from surveyed values and writes it through Insert. Nothing is
        ''' written unless qdh and zdh are not Nothing, startx, starty, endx and endy are non-zero
        ''' (a Double used in an If is True when non-zero), and Type is non-empty.
        ''' </summary>
        Sub New(dbSource As String, Prj_Name As String, Prj_No As String, Type As String, qdh As String, S_Deep As Double, startx As Double, starty As Double, starth As Double, zdh As String, E_Deep As Double, endx As Double, endy As Double, endh As Double, Material As String, ServiceLife As Long, PSize As String, Address As String, EmBed As String, MDate As Date, SDate As Date, Belong As String, SUnit As String, [Operator] As String, Note As String)
            Me.dbSource = dbSource
            If qdh IsNot Nothing Then
                Me._startPointCode = qdh
                ' Depths are rounded to two decimals and coordinates and elevations to three, e.g.
                ' 1.2345 becomes 1.23 and 512.34567 becomes 512.346.
                Me.起点埋深 = System.Math.Round(S_Deep, 2)
                If startx Then
                    Me.起点X = System.Math.Round(startx, 3)
                    If starty Then
                        Me.起点Y = System.Math.Round(starty, 3)
                        ' The start elevation is not tested, so a 0 elevation is accepted.
                        Me.起点高程 = System.Math.Round(starth, 3)
                        If zdh IsNot Nothing Then
                            Me._endPointCode = zdh
                            Me.终点埋深 = System.Math.Round(E_Deep, 2)
                            If endx Then
                                Me.终点X = System.Math.Round(endx, 3)
                                If endy Then
                                    Me.终点Y = System.Math.Round(endy, 3)
                                    Me.终点高程 = System.Math.Round(endh, 3)
                                    If Not String.IsNullOrEmpty(Type) Then
                                        Me.管线类别 = Type
                                        If Not String.IsNullOrEmpty(Material) Then
                                            ' A blank material, size, burial mode or unit falls
                                            ' back to a fixed default text.
                                            Me.材质 = Material
                                        Else
                                            Me.材质 = "PVC"
                                        End If
                                        Me.使用寿命 = ServiceLife
                                        If Not String.IsNullOrEmpty(PSize) Then
                                            Me.管径或断面尺寸 = PSize
                                        Else
                                            Me.管径或断面尺寸 = "600"
                                        End If
                                        ' Address is checked only for Nothing, so an empty string
                                        ' is kept as it is, while the other text fields also fall
                                        ' back when they are empty.
                                        If Address IsNot Nothing Then
                                            Me.管线段地址 = Address
                                        Else
                                            Me.管线段地址 = "无"
                                        End If
                                        If Not String.IsNullOrEmpty(EmBed) Then
                                            Me.埋设方式 = EmBed
                                        Else
                                            Me.埋设方式 = "直埋"
                                        End If

                                        ' Comparing a Date with Nothing tests for its default
                                        ' value, so an unset burial date gets a fixed default and
                                        ' an unset survey date becomes the current time.
                                        If Not MDate = Nothing Then
                                            Me.埋设日期 = MDate
                                        Else
                                            Me.埋设日期 = New Date(2010, 1, 1)
                                        End If
                                        If Not SDate = Nothing Then
                                            Me.探测日期 = SDate
                                        Else
                                            Me.探测日期 = Date.Now
                                        End If
                                        If Not String.IsNullOrEmpty(Belong) Then
                                            Me.权属单位 = Belong
                                        Else
                                            Me.权属单位 = "无"
                                        End If
                                        If Not String.IsNullOrEmpty(SUnit) Then
                                            Me.探测单位 = SUnit
                                        Else
                                            Me.探测单位 = "无"
                                        End If
                                        If Not String.IsNullOrEmpty([Operator]) Then
                                            Me.运营单位 = [Operator]
                                        Else
                                            Me.运营单位 = "无"
                                        End If
                                        ' Every segment created here gets the same fixed status,
                                        ' data source and flag values whatever the arguments; Note
                                        ' is passed on even when it is Nothing.
                                        Me.status = statusEnum.新建
                                        Me.备注 = Note
                                        Me.数据来源 = DataSourceEnum.探测
                                        Me.是否长输 = "0"
                                        Me.是否预埋 = "0"
                                        Me.是否按规划 = "1"
                                        Dim conn As New OleDb.OleDbConnection
                                        conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + dbSource
                                        Try
                                            conn.Open()
                                        Catch ex As Exception
                                            conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + dbSource
                                            Try
                                                conn.Open()
                                            Catch ex1 As Exception
                                                Return
                                            End Try
                                        End Try
                                        ' Second database at a fixed path under syspath; Insert
                                        ' receives both connections, the project connection first.
                                        Dim gxpath = syspath & "\gxsystem\GXSJBZK_SZ.mdb"
                                        Dim conn1 As New OleDb.OleDbConnection
                                        conn1.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + gxpath
                                        Try
                                            conn1.Open()
                                        Catch ex As Exception
                                            conn1.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + gxpath
                                            Try
                                                conn1.Open()
                                            Catch ex1 As Exception
                                                ' The project connection is already open at this
                                                ' point, so it is closed before giving up.
                                                conn.Close()
                                                Return
                                            End Try
                                        End Try

                                        Try
                                            ' Finally closes both connections whether Insert
                                            ' succeeds or throws; any exception still reaches the
                                            ' caller.
                                            Me.Insert(conn, conn1, Prj_Name, Prj_No)
                                        Finally
                                            Try
                                                conn.Close()
                                            Catch

                                            End Try
                                            Try
                                                conn1.Close()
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
        ''' Appends one positional parameter for each list entry, in list order, and replaces
        ''' Nothing with an empty string. The order must match the order of the '?' markers in the
        ''' SQL, because OleDb ignores parameter names.
        ''' </summary>
        Private Shared Sub AddTextParameters(cmd As OleDb.OleDbCommand, args As List(Of String))
            For Each arg As String In args
                cmd.Parameters.AddWithValue("?", If(arg, ""))
            Next
        End Sub
        ''' <summary>
        ''' Writes this segment back to both direction records. conn1 must be open on the database
        ''' that holds Line, and conn2 on the one that holds the gxbm table. Errors from the main
        ''' attribute updates are not caught and reach the caller.
        ''' </summary>
        Public Sub Update(conn1 As OleDb.OleDbConnection, conn2 As OleDb.OleDbConnection)
            Dim str As New Text.StringBuilder
            Dim args As New List(Of String)
            ' Each text field adds a '?' to str and its value to args in the same step, which
            ' keeps the two aligned. Numeric, enum and date values go into the SQL text directly
            ' and take no parameter slot.
            str.Append("Type = ?,")
            args.Add(Type)
            str.Append("qdh = ?,")
            args.Add(_startPointCode)
            str.Append("S_Deep = " & S_Deep & ",")
            str.Append("zdh = ?,")
            args.Add(_endPointCode)
            str.Append("E_Deep = " & E_Deep & ",")
            str.Append("PSize = ?,")
            args.Add(PSize)
            str.Append("EmBed = ?,")
            args.Add(EmBed)
            str.Append("Material = ?,")
            args.Add(Material)
            str.Append("ServiceLife = " & ServiceLife & ",")
            str.Append("Address = ?,")
            args.Add(Address)
            str.Append("[Note] = ?,")
            args.Add(Note)
            str.Append("status = '" & status.ToString + "',")
            ' Date.MinValue, the value left when the row had no date, is written as Null; any
            ' other date is written as its long date string in quotes.
            str.Append("MDate = " & If(MDate = Date.MinValue, "Null", "'" & MDate.ToLongDateString + "'") & ",")
            str.Append("SDate = " & If(SDate = Date.MinValue, "Null", "'" & SDate.ToLongDateString + "'") & ",")
            str.Append("Belong = ?,")
            args.Add(Belong)
            str.Append("SUnit = ?,")
            args.Add(SUnit)
            str.Append("Operator = ?,")
            args.Add([Operator])
            str.Append("DataSource = '" & DataSource.ToString + "',")
            str.Append("LLong = ?,")
            args.Add(LLong)
            str.Append("SType = ?,")
            args.Add(SType)
            str.Append("Plan = ?,")
            args.Add(Plan)
            ' Code is the GXBM value of the first gxbm row whose GXZL equals Type, or empty when
            ' no row matches; it is reused for the reverse record.
            Dim Code As String = ""
            Dim sql = "select * from gxbm where GXZL = ?"
            Dim oda As New OleDb.OleDbDataAdapter(sql, conn2)
            oda.SelectCommand.Parameters.AddWithValue("?", If(Type, ""))
            Dim dt As New DataTable
            oda.Fill(dt)
            If dt.Rows.Count > 0 Then
                Code = dt.Rows(0)("GXBM").ToString
            End If

            str.Append("Code = ?,")
            args.Add(Code)
            str.Append("Gxbh = ?,")
            ' Gxbh joins the two point codes with the start first, e.g. J1 and J2 give J1J2; the
            ' reverse record gets J2J1.
            args.Add(_startPointCode + _endPointCode)
            ' dalei and Code are computed once and reused unchanged for the reverse record.
            Dim dalei = Getdalei(Type)
            str.Append("ZType = ?,")
            args.Add(dalei)

            ' Removes the trailing comma left by the last Append.
            str.Length -= 1
            sql = "update Line set " + str.ToString + " where ID=" + _firstRecordId.ToString
            Dim ocall As New OleDb.OleDbCommand(sql, conn1)
            AddTextParameters(ocall, args)
            ocall.ExecuteNonQuery()
            ' The forward record's coordinates go in a separate statement without parameters,
            ' keyed on the same ID; the reverse record gets its swapped coordinates inside its
            ' main update instead.
            sql = "update Line set startx=" + startx.ToString + ",starty=" + starty.ToString + ",starth=" + starth.ToString + ",endx=" + endx.ToString + ",endy=" + endy.ToString + ",endh=" + endh.ToString + " where line.ID=" + _firstRecordId.ToString
            ocall = New OleDb.OleDbCommand(sql, conn1)
            ocall.ExecuteNonQuery()
            ' Any error while computing or writing the bottom and crown elevations is shown in a
            ' message box; the attribute and coordinate updates above still stand.
            Try
                ' Elevations are derived only when Type is neither empty nor Nothing; otherwise
                ' both records keep their previous bottom and crown values.
                If Type <> "" Then
                    Dim Pipesize As String = PSize
                    Dim Thickness As String = "0"
                    Dim spipecrown As String = ""
                    Dim epipecrown As String = ""
                    Dim burialMode As String = EmBed
                    ' sbottom and ebottom start out as the point elevations, and spipecrown and
                    ' epipecrown hold the depths; each formula below subtracts the depth from the
                    ' elevation.
                    Dim sbottom As Double = starth
                    Dim ebottom As Double = endh
                    spipecrown = S_Deep.ToString
                    epipecrown = E_Deep.ToString
                    Dim startbottom = "0"
                    Dim startcrow = "0"
                    Dim endbottom = "0"
                    Dim endcrow = "0"
                    ' An empty or missing size counts as 0, so the thickness is 0 and bottom
                    ' equals crown.
                    If Pipesize = Nothing Then
                        Pipesize = "0"
                    End If
                    Dim xIndex As Integer = 0
                    xIndex = Pipesize.IndexOf("X")
                    If xIndex > 0 Then
                        Thickness = (Convert.ToDouble(Pipesize.Substring(xIndex + 1)) / 1000).ToString
                    Else
                        Thickness = Convert.ToString((Convert.ToDouble(Pipesize)) / 1000)
                    End If
                    ' For types HS, YS, WS and AS, elevation minus depth is the bottom and the
                    ' crown adds the thickness; e.g. elevation 10.5, depth 1.2 and thickness 0.6
                    ' give bottom 9.3 and crown 9.9.
                    If Type = "HS" Or Type = "YS" Or Type = "WS" Or Type = "AS" Then
                        startbottom = Convert.ToString(sbottom - Convert.ToDouble(spipecrown)).Trim
                        startcrow = Convert.ToString(sbottom - Convert.ToDouble(spipecrown) + Convert.ToDouble(Thickness)).Trim
                    ElseIf burialMode = "方沟" Or burialMode = "管沟" Or burialMode = "矩形管沟" Then
                        startbottom = Convert.ToString(sbottom - Convert.ToDouble(spipecrown)).Trim
                        startcrow = Convert.ToString(sbottom - Convert.ToDouble(spipecrown) + Convert.ToDouble(Thickness)).Trim
                    Else
                        ' Every other case takes elevation minus depth as the crown and subtracts
                        ' the thickness for the bottom; the same example gives crown 9.3 and
                        ' bottom 8.7.
                        startbottom = Convert.ToString(sbottom - Convert.ToDouble(spipecrown) - Convert.ToDouble(Thickness)).Trim
                        startcrow = Convert.ToString(sbottom - Convert.ToDouble(spipecrown)).Trim
                    End If

                    ' End values follow the same three rules, using endh and E_Deep.
                    If Type = "HS" Or Type = "YS" Or Type = "WS" Or Type = "AS" Then
                        endbottom = Convert.ToString(ebottom - Convert.ToDouble(epipecrown)).Trim
                        endcrow = Convert.ToString(ebottom - Convert.ToDouble(epipecrown) + Convert.ToDouble(Thickness)).Trim
                    ElseIf burialMode = "方沟" Or burialMode = "管沟" Or burialMode = "矩形管沟" Then
                        endbottom = Convert.ToString(ebottom - Convert.ToDouble(epipecrown)).Trim
                        endcrow = Convert.ToString(ebottom - Convert.ToDouble(epipecrown) + Convert.ToDouble(Thickness)).Trim
                    Else
                        endbottom = Convert.ToString(ebottom - Convert.ToDouble(epipecrown) - Convert.ToDouble(Thickness)).Trim
                        endcrow = Convert.ToString(ebottom - Convert.ToDouble(epipecrown)).Trim
                    End If

                    ' Values are stored as quoted text; the forward record gets the start and end
                    ' values as computed.
                    sql = "update line set startbottom='" & startbottom & "',endbottom='" & endbottom & "',startcrow='" & startcrow & "',endcrow='" & endcrow & "' where ID=" & _firstRecordId
                    ocall = New OleDb.OleDbCommand(sql, conn1)
                    ocall.ExecuteNonQuery()
                    ' The reverse record runs from the end point, so its start values are the
                    ' computed end values and the other way round, e.g. its startbottom is
                    ' endbottom.
                    sql = "update line set startbottom='" & endbottom & "',endbottom='" & startbottom & "',startcrow='" & endcrow & "',endcrow='" & startcrow & "' where ID=" & _secondRecordId
                    ocall = New OleDb.OleDbCommand(sql, conn1)
                    ocall.ExecuteNonQuery()
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            ' The reverse record uses the same layout with every start/end pair swapped: qdh gets
            ' the end code, S_Deep the end depth, and the coordinates are part of this statement.
            str = New Text.StringBuilder
            args = New List(Of String)
            str.Append("Type = ?,")
            args.Add(Type)
            str.Append("qdh = ?,")
            args.Add(_endPointCode)
            str.Append("S_Deep = " & E_Deep & ",")
            str.Append("zdh = ?,")
            args.Add(_startPointCode)
            str.Append("E_Deep = " & S_Deep & ",")
            str.Append("PSize = ?,")
            args.Add(PSize)
            str.Append("EmBed = ?,")
            args.Add(EmBed)
            str.Append("Material = ?,")
            args.Add(Material)
            str.Append("ServiceLife = '" & ServiceLife & "',")
            str.Append("Address = ?,")
            args.Add(Address)
            str.Append("[Note] = ?,")
            args.Add(Note)
            str.Append("status = '" & status.ToString + "',")
            str.Append("MDate = " & If(MDate = Date.MinValue, "Null", "'" & MDate.ToLongDateString + "'") & ",")
            str.Append("SDate = " & If(SDate = Date.MinValue, "Null", "'" & SDate.ToLongDateString + "'") & ",")
            str.Append("Belong = ?,")
            args.Add(Belong)
            str.Append("SUnit = ?,")
            args.Add(SUnit)
            str.Append("Operator = ?,")
            args.Add([Operator])
            str.Append("DataSource = '" & DataSource.ToString + "',")
            str.Append("LLong = ?,")
            args.Add(LLong)
            str.Append("SType = ?,")
            args.Add(SType)
            str.Append("Plan = ?,")
            args.Add(Plan)
            str.Append("Code = ?,")
            args.Add(Code)
            str.Append("Gxbh = ?,")
            args.Add(_endPointCode + _startPointCode)
            str.Append("ZType = ?,")
            args.Add(dalei)
            str.Append("startx = " & endx & ",")
            str.Append("starty = " & endy & ",")
            str.Append("starth = " & endh & ",")
            str.Append("endx = " & startx & ",")
            str.Append("endy = " & starty & ",")
            str.Append("endh = " & starth & ",")
            str.Length -= 1
            sql = "update Line set " + str.ToString + " where ID=" + _secondRecordId.ToString
            ocall = New OleDb.OleDbCommand(sql, conn1)
            AddTextParameters(ocall, args)
            ocall.ExecuteNonQuery()
            ' Point names and line numbers are rewritten only when both names exist and are longer
            ' than six characters.
            If S_Point IsNot Nothing And E_Point IsNot Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    ' Needs Row, which only the DataRow constructor assigns, and a Prj_No column
                    ' in that row.
                    Dim Prj_No As String = Row("Prj_No")
                    ' Lno joins Type, the project number and the last six characters of each point
                    ' name, e.g. WS, P01, A000123 and B000456 give WSP01000123000456. Lno2 swaps
                    ' the two name parts for the reverse record.
                    _lineNo = Type + Prj_No + S_Point.Substring(S_Point.Length - 6) + E_Point.Substring(E_Point.Length - 6)
                    Dim Lno2 = Type + Prj_No + E_Point.Substring(E_Point.Length - 6) + S_Point.Substring(S_Point.Length - 6)
                    ' The forward record keeps S_Point then E_Point; the reverse record below gets
                    ' them swapped, together with Lno2.
                    sql = "update Line set S_Point=?,E_Point=?,Lno=? where ID=" & _firstRecordId
                    ocall = New OleDb.OleDbCommand(sql, conn1)
                    ocall.Parameters.AddWithValue("?", S_Point)
                    ocall.Parameters.AddWithValue("?", E_Point)
                    ocall.Parameters.AddWithValue("?", _lineNo)
                    ocall.ExecuteNonQuery()
                    sql = "update Line set S_Point=?,E_Point=?,Lno=? where ID=" & _secondRecordId
                    ocall = New OleDb.OleDbCommand(sql, conn1)
                    ocall.Parameters.AddWithValue("?", E_Point)
                    ocall.Parameters.AddWithValue("?", S_Point)
                    ocall.Parameters.AddWithValue("?", Lno2)
                    ocall.ExecuteNonQuery()
                End If
            End If
        End Sub
    End Class
End Class
