' Loads, creates and saves a pipe-line segment that the Access database keeps as two Line records,
' one for each direction with start and end swapped. The DataRow constructor copies the row's
' fields and finds both records' IDs by their qdh/zdh pair. Update then rewrites both records from
' the object's fields, mirroring every start/end value for the reverse record and computing bottom
' and crown elevations. The survey constructor checks and defaults its arguments, then opens the
' line database and a code database and passes both connections to Insert. Every connection is
' tried first with the ACE provider and then with the Jet 4.0 provider.
Partial Class GXLine
    Partial Public Class PSLine

        ''' <summary>
        ''' Builds the object from a Line row and looks up the IDs of both direction records, which
        ''' Update needs later. If neither provider can open the database, the constructor returns
        ''' with only DataRow and dbSource set.
        ''' </summary>
        Public Sub New(ByVal dr As System.Data.DataRow, ByVal dbSource As String)
            Me.DataRow = dr
            Me.dbSource = dbSource
            Dim conn As New OleDb.OleDbConnection
            conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
            ' A failure with the ACE provider, for example when it is not installed, falls back to
            ' Jet 4.0 on the same file before giving up.
            Try
                conn.Open()
            Catch ex As Exception
                conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
                Try
                    conn.Open()
                Catch ee As Exception
                    Exit Sub
                End Try
            End Try
            ' An error outside the inner Try blocks, such as a missing column, shows a message
            ' box, and every field after that point keeps its prior value.
            Try
                GxCode = dr.Item("Gxbh").ToString
                LineNumber = dr.Item("Lno").ToString
                S_Point = dr.Item("S_Point").ToString
                E_Point = dr.Item("E_Point").ToString
                StartPreCode = dr.Item("qdh").ToString
                ' Each numeric or date conversion has its own empty Catch, so a DBNull or
                ' non-numeric cell leaves just that field unchanged and reading goes on.
                Try
                    S_Deep = CDbl(dr.Item("S_Deep"))
                Catch ex As Exception

                End Try

                EndPreCode = dr.Item("zdh").ToString
                Try
                    E_Deep = CDbl(dr.Item("E_Deep"))
                Catch ex As Exception

                End Try

                Dim sql As String
                Dim da As OleDb.OleDbDataAdapter
                Dim odt As DataTable
                ' The forward record is the one whose qdh/zdh equal this segment's start and end
                ' codes; when several match, the first row returned wins.
                sql = "select * from Line where qdh = ? and zdh = ?"
                da = New System.Data.OleDb.OleDbDataAdapter(sql, conn)
                AddValues(da.SelectCommand, New List(Of Object) From {StartPreCode, EndPreCode})
                odt = New DataTable
                da.Fill(odt)
                If odt.Rows.Count > 0 Then
                    FirstRecordId = CLng(odt.Rows(0).Item("ID"))
                End If
                ' Same query with the parameters swapped, which finds the reverse-direction record
                ' and fills SecondRecordId.
                sql = "select * from Line where qdh = ? and zdh = ?"
                da = New System.Data.OleDb.OleDbDataAdapter(sql, conn)
                AddValues(da.SelectCommand, New List(Of Object) From {EndPreCode, StartPreCode})
                odt = New DataTable
                da.Fill(odt)
                If odt.Rows.Count > 0 Then
                    SecondRecordId = CLng(odt.Rows(0).Item("ID"))
                End If
                Type = dr.Item("Type").ToString
                Material = dr.Item("Material").ToString
                Try
                    ServiceLife = CLng(dr.Item("ServiceLife"))
                Catch ex As Exception
                End Try
                PSize = dr.Item("PSize").ToString
                Try
                    startx = CDbl(dr.Item("startx"))
                Catch ex As Exception
                End Try
                Try
                    starty = CDbl(dr.Item("starty"))
                Catch ex As Exception
                End Try
                Try
                    starth = CDbl(dr.Item("starth"))
                Catch ex As Exception
                End Try

                Try
                    endx = CDbl(dr.Item("endx"))
                Catch ex As Exception
                End Try
                Try
                    endy = CDbl(dr.Item("endy"))
                Catch ex As Exception
                End Try
                Try
                    endh = CDbl(dr.Item("endh"))
                Catch ex As Exception
                End Try
                Address = dr.Item("Address").ToString
                EmbedMode = dr.Item("EmBed").ToString
                Try
                    MDate = CDate(dr.Item("MDate"))
                Catch ex As Exception
                End Try
                Try
                    SDate = CDate(dr.Item("SDate"))
                Catch ex As Exception
                End Try
                Belong = dr.Item("Belong").ToString
                SUnit = dr.Item("SUnit").ToString
                [Operator] = dr.Item("Operator").ToString
                ' The stored status text must match a statusEnum member name exactly, or the field
                ' is left unchanged.
                Try
                    status = CInt(System.Enum.Parse(GetType(PSLine.statusEnum), CStr(dr.Item("status"))))
                Catch ex As Exception
                End Try
                Note = dr.Item("Note").ToString
                [Interface] = dr.Item("Interface").ToString
                Try
                    status = CInt(System.Enum.Parse(GetType(PSLine.statusEnum), CStr(dr.Item("status"))))
                Catch ex As Exception
                End Try
                LLong = dr.Item("LLong").ToString
                SType = dr.Item("SType").ToString
                Plan = dr.Item("Plan").ToString

            Catch ex As Exception


                MsgBox(ex.Message)


            End Try
            Try
                conn.Close()
            Catch

            End Try
        End Sub

        ''' <summary>
        ''' Sets only the database path; no record IDs are loaded, so Update has no records to
        ''' target until they are set elsewhere.
        ''' </summary>
        Public Sub New(ByVal dbSource As String)
            Me.dbSource = dbSource
        End Sub

        '新建和探测对象的构造函数
        Public Sub New(ByVal dbSource As String, ByVal Prj_Name As String, ByVal Prj_No As String, ByVal Type As String, ByVal qdh As String, ByVal S_Deep As Double,
                       ByVal startx As Double, ByVal starty As Double, ByVal starth As Double, ByVal zdh As String, ByVal E_Deep As Double,
                       ByVal endx As Double, ByVal endy As Double, ByVal endh As Double, ByVal Material As String, ByVal ServiceLife As Int64,
                       ByVal PSize As String, ByVal Address As String, ByVal EmBed As String, ByVal MDate As Date,
                       ByVal SDate As Date, ByVal Belong As String, ByVal SUnit As String, ByVal [Operator] As String, ByVal Note As String,
                       ByVal [Interface] As String)


            Me.dbSource = dbSource

            ' A Nothing start code ends construction here, before any connection is opened.
            If qdh Is Nothing Then '起点号为空
                Exit Sub
            End If
            Me.StartPreCode = qdh
            起点埋深 = Math.Round(S_Deep, 2)
            ' A zero X or Y coordinate is taken as missing and also stops construction; depths are
            ' rounded to 2 places and coordinates and elevations to 3.
            If startx = 0 Then Exit Sub
            起点X = Math.Round(startx, 3)
            If starty = 0 Then Exit Sub
            起点Y = Math.Round(starty, 3)
            起点高程 = Math.Round(starth, 3)
            If zdh Is Nothing Then '终点号为空
                Exit Sub
            End If
            Me.EndPreCode = zdh
            终点埋深 = Math.Round(E_Deep, 2)
            If endx = 0 Then Exit Sub
            终点X = Math.Round(endx, 3)
            If endy = 0 Then Exit Sub
            终点Y = Math.Round(endy, 3)
            终点高程 = Math.Round(endh, 3)
            ' Type is required, while the optional text fields after it receive fixed defaults
            ' when they are empty.
            If String.IsNullOrEmpty(Type) Then Exit Sub

            管线类别 = Type


            ' For example, an empty Material becomes "PVC" and an empty PSize becomes "600".
            If Not String.IsNullOrEmpty(Material) Then
                材质 = Material
            Else
                材质 = "PVC"
            End If
            使用寿命 = ServiceLife

            If Not String.IsNullOrEmpty(PSize) Then
                管径或断面尺寸 = PSize
            Else
                管径或断面尺寸 = "600"
            End If
            ' Address is only tested for Nothing, so an empty string is kept as it is, unlike the
            ' IsNullOrEmpty checks on the other fields.
            If Address Is Nothing Then
                管线段地址 = "无"
            Else
                管线段地址 = Address
            End If


            If Not String.IsNullOrEmpty(EmBed) Then
                埋设方式 = EmBed
            Else

                埋设方式 = "直埋"
            End If

            ' Comparing a Date with Nothing compares it with Date.MinValue; an unset MDate gets a
            ' fixed default date and an unset SDate gets the current time.
            If MDate <> Nothing Then
                埋设日期 = MDate
            Else
                埋设日期 = New Date(2010, 1, 1)
            End If


            If SDate <> Nothing Then
                探测日期 = SDate
            Else
                探测日期 = Date.Now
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
            ' Every object built this way is marked as new and as coming from a survey, with fixed
            ' flag values for the three yes/no fields.
            Me.status = statusEnum.新建
            备注 = Note
            接口方式 = [Interface]
            数据来源 = DataSourceEnum.探测
            是否长输 = "0"
            是否预埋 = "0"
            是否按规划 = "1"

            ' The line database is opened only after all fields are filled, so an early Exit Sub
            ' above never leaves a connection open.
            Dim conn As New OleDb.OleDbConnection
            conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
            Try
                conn.Open()
            Catch ex As Exception
                conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
                Try
                    conn.Open()
                Catch ee As Exception
                    Exit Sub
                End Try
            End Try
            ' The second database, under syspath, supplies lookup data; if it cannot be opened,
            ' the first connection is closed before returning.
            Dim dbSource2 As String = syspath & "\gxsystem\GXSJBZK_SZ.mdb"
            Dim conn2 As New OleDb.OleDbConnection
            conn2.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource2
            Try
                conn2.Open()
            Catch ex As Exception
                conn2.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource2
                Try
                    conn2.Open()
                Catch ee As Exception
                    conn.Close()
                    Exit Sub
                End Try
            End Try


            ' The Finally block closes both connections even when Insert throws, while the
            ' exception itself still reaches the caller.
            Try
                Insert(conn, conn2, Prj_Name, Prj_No)
            Finally
                Try
                    conn.Close()
                Catch

                End Try
                Try
                    conn2.Close()
                Catch

                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Writes the object's fields to both direction records. conn1 must be the open line
        ''' database and conn2 the open code database, and FirstRecordId and SecondRecordId must
        ''' already point to the two records.
        ''' </summary>
        Public Sub Update(ByVal conn1 As OleDb.OleDbConnection, ByVal conn2 As OleDb.OleDbConnection)

            Dim cmd As OleDb.OleDbCommand
            Dim sqlstr As String
            Dim ss As New System.Text.StringBuilder
            Dim values As New List(Of Object)

            ' Every "?" appended here needs its value added to the list in the same position,
            ' because OleDb binds parameters by order; fields written as inline literals, such as
            ' S_Deep, add no entry.
            ss.Append("Type = ?,")
            values.Add(Type)
            ss.Append("qdh = ?,")
            values.Add(StartPreCode)
            ss.Append("S_Deep = " & S_Deep & ",")
            ss.Append("zdh = ?,")
            values.Add(EndPreCode)
            ss.Append("E_Deep = " & E_Deep & ",")
            ss.Append("PSize = ?,")
            values.Add(PSize)
            ss.Append("EmBed = ?,")
            values.Add(EmbedMode)

            ss.Append("Material = ?,")
            values.Add(Material)
            ss.Append("ServiceLife = " & ServiceLife & ",")

            ss.Append("Address = ?,")
            values.Add(Address)
            ss.Append("[Note] = ?,")
            values.Add(Note)
            ss.Append("Interface = ?,")
            values.Add([Interface])
            ' Status and DataSource are stored as their enum member names; a Date.MinValue date is
            ' written as Null.
            ss.Append("status = '" & status.ToString & "',")
            ss.Append("MDate = " & If(MDate = Date.MinValue, "Null", "'" & MDate.ToLongDateString & "'") & ",")
            ss.Append("SDate = " & If(SDate = Date.MinValue, "Null", "'" & SDate.ToLongDateString & "'") & ",")
            ss.Append("Belong = ?,")
            values.Add(Belong)
            ss.Append("SUnit = ?,")
            values.Add(SUnit)
            ss.Append("Operator = ?,")
            values.Add([Operator])

            ss.Append("DataSource = '" & DataSource.ToString & "',")
            ss.Append("LLong = ?,")
            values.Add(LLong)
            ss.Append("SType = ?,")
            values.Add(SType)
            ss.Append("Plan = ?,")
            values.Add(Plan)
            Dim Code As String = ""
            ' Code is the GXBM of the first gxbm row whose GXZL equals Type, or an empty string
            ' when no row matches.
            Dim sql As String = "select * from gxbm where GXZL = ?"
            Dim da As New OleDb.OleDbDataAdapter(sql, conn2)
            AddValues(da.SelectCommand, New List(Of Object) From {Type})
            Dim dt As New DataTable
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                Code = dt.Rows(0).Item("GXBM").ToString
            End If
            ss.Append("Code = ?,")
            values.Add(Code)

            ss.Append("Gxbh = ?,")
            ' Gxbh is the start code joined directly to the end code, for example "A1" and "B2"
            ' give "A1B2".
            values.Add(StartPreCode & EndPreCode)
            Dim ZType As String = Getdalei(Type)
            ss.Append("ZType = ?,")
            values.Add(ZType)
            ' Removes the trailing comma left by the last appended assignment.
            ss.Length = ss.Length - 1

            sqlstr = "update Line set " + ss.ToString + " where ID=" & FirstRecordId
            cmd = New OleDb.OleDbCommand(sqlstr, conn1)
            AddValues(cmd, values)
            cmd.ExecuteNonQuery()
            ' The forward record's coordinates are written in a separate statement, while the
            ' reverse record gets its swapped coordinates inside its main update further below.
            sqlstr = "update Line set startx=" & startx.ToString & ",starty=" & starty.ToString & ",starth=" & starth.ToString & ",endx=" & endx.ToString & ",endy=" & endy.ToString & ",endh=" & endh.ToString & " where line.ID=" & FirstRecordId
            cmd = New OleDb.OleDbCommand(sqlstr, conn1)
            cmd.ExecuteNonQuery()
            ' An error in the elevation calculation, such as a PSize that does not parse as a
            ' number, is shown in a message box and does not stop the reverse-record update after
            ' it.
            Try
                If Type <> "" Then

                    Dim size As String = PSize
                    Dim R As String = "0"
                    Dim xIndex As Integer
                    Dim sstr As String = ""
                    Dim sstr2 As String = ""

                    Dim EmBed1 As String = EmbedMode
                    Dim qxBottom As Double = starth '起点高程
                    Dim zxBottom As Double = endh '终点高程

                    sstr = S_Deep.ToString
                    sstr2 = E_Deep.ToString

                    Dim Startbottom As String = "0"
                    Dim StartCrow As String = "0"
                    Dim EndBottom As String = "0"
                    Dim EndCrow As String = "0"

                    If size = "" Then
                        size = "0"
                    End If



                    xIndex = 0
                    ' A size such as "800X600" uses the part after the uppercase X, so R = 0.6; a
                    ' plain "600" gives R = 0.6 as well, and an empty size gives R = 0.
                    xIndex = size.IndexOf("X")
                    If xIndex > 0 Then
                        R = (Convert.ToDouble(size.Substring(xIndex + 1)) / 1000).ToString
                    Else
                        R = Convert.ToString(Convert.ToDouble(size) / 1000)
                    End If

                    ' For these four types the depth is taken to the pipe bottom: with starth
                    ' 10.0, S_Deep 1.5 and R 0.6, bottom = 8.5 and crown = 9.1.
                    If Type = "HS" Or Type = "YS" Or Type = "WS" Or Type = "AS" Then
                        Startbottom = Convert.ToString(qxBottom - Convert.ToDouble(sstr)).Trim
                        StartCrow = Convert.ToString(qxBottom - Convert.ToDouble(sstr) + Convert.ToDouble(R)).Trim
                    Else
                        ' The three trench embed modes use the same bottom-based rule as the four
                        ' types above.
                        If EmBed1 = "方沟" Or EmBed1 = "管沟" Or EmBed1 = "矩形管沟" Then
                            Startbottom = Convert.ToString(qxBottom - Convert.ToDouble(sstr)).Trim
                            StartCrow = Convert.ToString(qxBottom - Convert.ToDouble(sstr) + Convert.ToDouble(R)).Trim

                        Else
                            ' Otherwise the depth is taken to the crown: with the same numbers,
                            ' crown = 8.5 and bottom = 10.0 - 1.5 - 0.6 = 7.9.
                            Startbottom = Convert.ToString(qxBottom - Convert.ToDouble(sstr) - Convert.ToDouble(R)).Trim
                            StartCrow = Convert.ToString(qxBottom - Convert.ToDouble(sstr)).Trim

                        End If
                    End If


                    ' The end point repeats the same three rules using endh and E_Deep.
                    If Type = "HS" Or Type = "YS" Or Type = "WS" Or Type = "AS" Then
                        EndBottom = Convert.ToString(zxBottom - Convert.ToDouble(sstr2)).Trim
                        EndCrow = Convert.ToString(zxBottom - Convert.ToDouble(sstr2) + Convert.ToDouble(R)).Trim
                    Else
                        If EmBed1 = "方沟" Or EmBed1 = "管沟" Or EmBed1 = "矩形管沟" Then
                            EndBottom = Convert.ToString(zxBottom - Convert.ToDouble(sstr2)).Trim
                            EndCrow = Convert.ToString(zxBottom - Convert.ToDouble(sstr2) + Convert.ToDouble(R)).Trim
                        Else
                            EndBottom = Convert.ToString(zxBottom - Convert.ToDouble(sstr2) - Convert.ToDouble(R)).Trim
                            EndCrow = Convert.ToString(zxBottom - Convert.ToDouble(sstr2)).Trim
                        End If
                    End If

                    sqlstr = "update line set startbottom='" & Startbottom & "',endbottom='" & EndBottom & "',startcrow='" & StartCrow & "',endcrow='" & EndCrow & "' where ID=" & FirstRecordId
                    cmd = New OleDb.OleDbCommand(sqlstr, conn1)
                    cmd.ExecuteNonQuery()
                    ' The reverse record's start is the forward record's end, so its bottom and
                    ' crown values are swapped.
                    sqlstr = "update line set startbottom='" & EndBottom & "',endbottom='" & Startbottom & "',startcrow='" & EndCrow & "',endcrow='" & StartCrow & "' where ID=" & SecondRecordId
                    cmd = New OleDb.OleDbCommand(sqlstr, conn1)
                    cmd.ExecuteNonQuery()

                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try


            ' Builds the reverse record's update, with codes, depths, coordinates and Gxbh swapped
            ' and Code and ZType reused from the forward pass.
            ss = New System.Text.StringBuilder
            values = New List(Of Object)
            ss.Append("Type = ?,")
            values.Add(Type)
            ss.Append("qdh = ?,")
            values.Add(EndPreCode)
            ss.Append("S_Deep = " & E_Deep & ",")
            ss.Append("zdh = ?,")
            values.Add(StartPreCode)
            ss.Append("E_Deep = " & S_Deep & ",")
            ss.Append("PSize = ?,")
            values.Add(PSize)
            ss.Append("EmBed = ?,")
            values.Add(EmbedMode)

            ss.Append("Material = ?,")
            values.Add(Material)
            ss.Append("ServiceLife = '" & ServiceLife & "',")

            ss.Append("Address = ?,")
            values.Add(Address)
            ss.Append("[Note] = ?,")
            values.Add(Note)
            ss.Append("Interface = ?,")
            values.Add([Interface])
            ss.Append("status = '" & status.ToString & "',")
            ss.Append("MDate = " & If(MDate = Date.MinValue, "Null", "'" & MDate.ToLongDateString & "'") & ",")
            ss.Append("SDate = " & If(SDate = Date.MinValue, "Null", "'" & SDate.ToLongDateString & "'") & ",")
            ss.Append("Belong = ?,")
            values.Add(Belong)
            ss.Append("SUnit = ?,")
            values.Add(SUnit)
            ss.Append("Operator = ?,")
            values.Add([Operator])

            ss.Append("DataSource = '" & DataSource.ToString & "',")
            ss.Append("LLong = ?,")
            values.Add(LLong)
            ss.Append("SType = ?,")
            values.Add(SType)
            ss.Append("Plan = ?,")
            values.Add(Plan)
            ss.Append("Code = ?,")
            values.Add(Code)
            ss.Append("Gxbh = ?,")
            values.Add(EndPreCode & StartPreCode)
            ss.Append("ZType = ?,")
            values.Add(ZType)

            ss.Append("startx = " & endx & ",")
            ss.Append("starty = " & endy & ",")
            ss.Append("starth = " & endh & ",")
            ss.Append("endx = " & startx & ",")
            ss.Append("endy = " & starty & ",")
            ss.Append("endh = " & starth & ",")

            ss.Length = ss.Length - 1
            sqlstr = "update Line set " + ss.ToString + " where ID=" & SecondRecordId
            cmd = New OleDb.OleDbCommand(sqlstr, conn1)
            AddValues(cmd, values)
            cmd.ExecuteNonQuery()


            ' Line numbers are rebuilt only when both point codes have more than six characters.
            If Not S_Point Is Nothing And Not E_Point Is Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    ' Prj_No comes from the row the object was built from, so DataRow must be set
                    ' here.
                    Dim Prj_No As String = CStr(Me.DataRow.Item("Prj_No"))
                    With Me
                        ' For example, Type "WS", Prj_No "P01", S_Point "X1234567" and E_Point
                        ' "Y7654321" give "WSP01234567654321".
                        LineNumber = Type & Prj_No & S_Point.Substring(S_Point.Length - 6) & E_Point.Substring(E_Point.Length - 6)
                    End With
                    '修改ACCESS中起点,终点编号和线号
                    Dim Lno2 As String = Type & Prj_No & E_Point.Substring(E_Point.Length - 6) & S_Point.Substring(S_Point.Length - 6)
                    sqlstr = "update Line set S_Point=?,E_Point=?,Lno=? where ID=" & FirstRecordId
                    cmd = New OleDb.OleDbCommand(sqlstr, conn1)
                    AddValues(cmd, New List(Of Object) From {S_Point, E_Point, LineNumber})
                    cmd.ExecuteNonQuery()

                    sqlstr = "update Line set S_Point=?,E_Point=?,Lno=? where ID=" & SecondRecordId
                    cmd = New OleDb.OleDbCommand(sqlstr, conn1)
                    ' The reverse record gets the swapped point codes and Lno2, which joins the
                    ' last six characters in reverse order.
                    AddValues(cmd, New List(Of Object) From {E_Point, S_Point, Lno2})
                    cmd.ExecuteNonQuery()
                    'Lno2起点点号和终点点号调换之后，主要用于更新另一条线的数据
                End If
            End If


        End Sub

        ''' <summary>
        ''' The "?" name is ignored by OleDb, which binds by position, so the list order must follow
        ''' the order of the markers; a Nothing value is bound as an empty string.
        ''' </summary>
        Private Shared Sub AddValues(ByVal cmd As OleDb.OleDbCommand, ByVal values As List(Of Object))
            For Each value As Object In values
                cmd.Parameters.AddWithValue("?", If(value, ""))
            Next
        End Sub

    End Class

End Class
