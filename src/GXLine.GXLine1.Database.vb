' Reads and writes pipeline line records in an OLE DB database. SetStartPoint and SetZDH open
' their own connection to the file in dbSource and copy one point's coordinates, elevation and
' number from the Point table into the object's start or end fields. Insert, Update and DeleteLine
' instead work on connections the caller has already opened. Each line is stored as two rows of
' the Line table: a forward row flagged '+' and a reverse row flagged '-' with start and end
' swapped. Insert reads both rows back to set _forwardLineId, _endRecordId and _sourceRow, which
' Update and DeleteLine then use. String values go through BuildCommand as positional parameters,
' while numbers, dates and enum names are written into the SQL text.
Imports System.Data.OleDb
Imports System.ComponentModel
Imports PipelineTools.PropertyOrdering



Partial Public Class GXLine
    Partial Public Class GXLine1

        ''' <summary>
        ''' Looks up the point whose dh equals qdh and copies its X, Y and High into 起点X, 起点Y and
        ''' 起点高程, and its Exp_No into S_Point. Nothing changes when dbSource is Nothing, when
        ''' neither provider can open the file, or when no row matches. Query and conversion errors
        ''' are swallowed.
        ''' </summary>
        Private Sub SetStartPoint(ByVal qdh As String)
            If dbSource Is Nothing Then
                Return
            End If


            Dim conn As New OleDbConnection()
            ' The ACE provider is tried first. If Open fails, the Jet 4.0 provider is tried on the
            ' same file, and if that also fails the method returns with no field changed.
            conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + dbSource
            Try
                conn.Open()
            Catch
                conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + dbSource

                Try
                    conn.Open()
                Catch
                    Return
                End Try
            End Try

            Try

                ' The ? is filled by BuildCommand with qdh; a Nothing qdh is sent as an empty
                ' string.
                Dim sql As String = "select * from Point where dh = ?"


                '初始化并赋值适配器

                Dim sda As New OleDbDataAdapter(BuildCommand(sql, conn, qdh))

                '创建数据集

                Dim dt As New DataTable

                '打开的时候就要给数据集填充数据，不然数据还在数据库中，软件怎么拿到放到DataTable中供我们读取呢?

                '这个方法就是用将数据库中的数据填充到DataTable中

                sda.Fill(dt)

                '判断查询结果是否为空

                If dt.Rows.Count > 0 Then
                    ' Only the first row is read when several points share a dh. All three
                    ' conversions run before any field is set, so a null or non-numeric X, Y or
                    ' High throws into the empty Catch and leaves every field unchanged.
                    Dim x2 As Double
                    x2 = Convert.ToDouble(dt.Rows(0)("X"))
                    Dim y2 As Double
                    y2 = Convert.ToDouble(dt.Rows(0)("Y"))
                    Dim z2 As Double
                    z2 = Convert.ToDouble(dt.Rows(0)("High"))

                    S_Point = dt.Rows(0)("Exp_No").ToString()

                    起点X = x2
                    起点Y = y2
                    起点高程 = z2
                End If

            Catch

            End Try

            ' Close is attempted whether or not the query succeeded, and any error from it is
            ' ignored.
            Try
                conn.Close()
            Catch

            End Try


        End Sub

        ''' <summary>
        ''' Same lookup and fallback as SetStartPoint, but the matched point fills E_Point and 终点X,
        ''' 终点Y and 终点高程 at the end of the line. It opens and closes its own connection and fails
        ''' silently in the same cases.
        ''' </summary>
        Private Sub SetZDH(ByVal zdh As String)


            If dbSource Is Nothing Then
                Return
            End If
            Dim conn As New OleDbConnection()
            conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + dbSource
            Try
                conn.Open()
            Catch
                conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + dbSource

                Try
                    conn.Open()
                Catch
                    Return
                End Try
            End Try
            Try

                Dim sql As String = "select * from Point where dh = ?"


                '初始化并赋值适配器

                Dim sda As New OleDbDataAdapter(BuildCommand(sql, conn, zdh))

                '创建数据集

                Dim dt As New DataTable

                '打开的时候就要给数据集填充数据，不然数据还在数据库中，软件怎么拿到放到DataTable中供我们读取呢?

                '这个方法就是用将数据库中的数据填充到DataTable中

                sda.Fill(dt)

                '判断查询结果是否为空

                If dt.Rows.Count > 0 Then
                    Dim x2 As Double
                    x2 = Convert.ToDouble(dt.Rows(0)("X"))
                    Dim y2 As Double
                    y2 = Convert.ToDouble(dt.Rows(0)("Y"))
                    Dim z2 As Double
                    z2 = Convert.ToDouble(dt.Rows(0)("High"))

                    E_Point = dt.Rows(0)("Exp_No").ToString()

                    终点X = x2
                    终点Y = y2
                    终点高程 = z2
                End If
            Catch

            End Try

            Try
                conn.Close()
            Catch

            End Try


        End Sub
        ''' <summary>
        ''' Rewrites both stored rows of the line from the current field values, using five kinds of
        ''' command on conn1. It updates the forward row's attributes, then its coordinates, then
        ''' the bottom and crown elevations of both rows, then the reverse row with every start/end
        ''' value swapped, and finally S_Point, E_Point and Lno. The commands run one after another
        ''' with no transaction. An exception outside the elevation step stops the method with the
        ''' earlier rows already changed. conn2 must hold the gxbm code table.
        ''' </summary>
        Public Sub Update(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection)
            Dim cmd As OleDbCommand

            Dim str_Sql As String
            Dim sbValue As New System.Text.StringBuilder()
            Dim values As New List(Of String)()
            ' Each "?" appended to sbValue must be matched by a values.Add in the same position,
            ' because OleDb binds parameters by order, not by name. Numeric columns, status,
            ' DataSource and the dates are written into the SQL text and take no entry in values.
            sbValue.Append("Type = ?,")
            values.Add(Type)
            sbValue.Append("qdh = ?,")
            values.Add(_startNumber)
            sbValue.Append("S_Deep = " & S_Deep & ",")
            sbValue.Append("zdh = ?,")
            values.Add(_endNumber)
            sbValue.Append("E_Deep = " & E_Deep & ",")
            sbValue.Append("PSize = ?,")
            values.Add(PSize)
            sbValue.Append("EmBed = ?,")
            values.Add(_embedType)
            sbValue.Append("Material = ?,")
            values.Add(Material)
            sbValue.Append("ServiceLife = " & ServiceLife & ",")
            sbValue.Append("Address = ?,")
            values.Add(Address)
            sbValue.Append("[Note] = ?,")
            values.Add(Note)
            sbValue.Append("Interface = ?,")
            values.Add([Interface])
            ' status and DataSource are written as their enum member names, such as 新建 or 探测, not
            ' as numbers, so these columns hold text.
            sbValue.Append("status = '" & status.ToString() & "',")
            sbValue.Append("Voltage = ?,")
            values.Add(Voltage)
            sbValue.Append("Pressure = ?,")
            values.Add(Pressure)
            sbValue.Append("CabNum = " & CabNum & ",")
            sbValue.Append("TotalHole = " & TotalHole & ",")
            sbValue.Append("UsedHole = " & UsedHole & ",")
            sbValue.Append("HXL = ?,")
            values.Add(_hxlCode)
            sbValue.Append("PDS = ?,")
            values.Add(_casingSize)
            sbValue.Append("Mat_Cen = ?,")
            values.Add(_coreMaterial)
            ' A date equal to Date.MinValue counts as unset and is written as Null. Any other date
            ' is written as a quoted long date string in the current culture's format.
            sbValue.Append("MDate = " & If(MDate = Date.MinValue, "Null", "'" & MDate.ToLongDateString() & "'") & ",")
            sbValue.Append("SDate = " & If(SDate = Date.MinValue, "Null", "'" & SDate.ToLongDateString() & "'") & ",")
            sbValue.Append("Belong = ?,")
            values.Add(Belong)
            sbValue.Append("SUnit = ?,")
            values.Add(SUnit)
            sbValue.Append("Operator = ?,")
            values.Add([Operator])
            sbValue.Append("DataSource = '" & DataSource.ToString() & "',")
            sbValue.Append("LLong = ?,")
            values.Add(LLong)
            sbValue.Append("SType = ?,")
            values.Add(SType)
            sbValue.Append("Plan = ?,")
            values.Add(Plan)
            Dim gxbm As String = ""
            ' The code for the line kind comes from the gxbm table on conn2, matched by GXZL =
            ' Type. The first row returned is used, and with no match Code is set to an empty
            ' string.
            Dim str_sql1 As String = "select * from gxbm where GXZL = ?"
            Dim sd As New OleDbDataAdapter(BuildCommand(str_sql1, conn2, Type))
            Dim dt As New DataTable
            sd.Fill(dt)
            If dt.Rows.Count > 0 Then
                gxbm = dt.Rows(0)("GXBM").ToString()

            End If
            sbValue.Append("Code = ?,")
            values.Add(gxbm)
            sbValue.Append("Gxbh = ?,")
            ' Gxbh is the start number followed directly by the end number: "J12" and "J13" give
            ' "J12J13" here, and the reverse row gets "J13J12".
            values.Add(_startNumber & _endNumber)
            Dim zt As String = Getdalei(Type)
            sbValue.Append("ZType = ?,")
            values.Add(zt)
            ' Drops the trailing comma left by the last Append so the SET list is valid. The row
            ' ID is concatenated into the WHERE clause rather than passed as a parameter.
            sbValue.Remove(sbValue.Length - 1, 1)
            str_Sql = "update Line set " + sbValue.ToString() + " where ID=" & _forwardLineId

            cmd = BuildCommand(str_Sql, conn1, values.ToArray())
            cmd.ExecuteNonQuery()


            '更新坐标
            str_Sql = "update Line set startx=" + startx.ToString() + ",starty=" + starty.ToString() + ",starth=" + starth.ToString() + ",endx=" + endx.ToString() + ",endy=" + endy.ToString() + ",endh=" + endh.ToString() + " where line.ID=" & _forwardLineId
            ' The forward row's coordinates go in a separate statement with no parameters. The
            ' reverse row gets the same values swapped inside its own attribute update further
            ' down.
            cmd = New OleDbCommand(str_Sql, conn1)
            cmd.ExecuteNonQuery()

            ' A conversion failure here, such as a PSize or depth that is not a number, is shown
            ' in a message box. The bottom and top columns keep their old values, and the
            ' reverse-row update below still runs.
            Try
                '更新底端、顶端等信息
                If Type <> "" Then
                    ' Elevations are computed only when Type is not empty. elhigh and rlhigh are
                    ' the start and end elevations, and the depths S_Deep and E_Deep are
                    ' subtracted from them.
                    Dim psi As String = PSize
                    Dim xj As String = "0"
                    Dim sstart As String = ""
                    Dim bstart As String = ""
                    Dim burialMode As String = _embedType
                    Dim elhigh As Double = starth
                    Dim rlhigh As Double = endh

                    sstart = S_Deep.ToString()

                    bstart = E_Deep.ToString()

                    Dim startbottom As String = "0"
                    Dim startcrow As String = "0"
                    Dim endbottom As String = "0"
                    Dim endcrow As String = "0"


                    If psi = "" Then psi = "0"
                    Dim index As Integer = 0
                    index = psi.IndexOf("X")
                    If index > 0 Then
                        xj = (Convert.ToDouble(psi.Substring(index + 1)) / 1000).ToString()

                    Else
                        xj = Convert.ToString((Convert.ToDouble(psi) / 1000))
                    End If

                    ' For the type codes HS, YS, WS and AS, the depth marks the bottom and the
                    ' crown is bottom plus xj. Other types follow the same rule for the modes 方沟,
                    ' 管沟 and 矩形管沟. All remaining types take the depth as the crown and subtract xj
                    ' for the bottom. Example with starth 10, S_Deep 1.5 and xj 0.3: HS gives
                    ' bottom 8.5 and crown 8.8, while a non-trench other type gives bottom 8.2 and
                    ' crown 8.5.
                    If Type = "HS" Or Type = "YS" Or Type = "WS" Or Type = "AS" Then
                        startbottom = Convert.ToString(elhigh - Convert.ToDouble(sstart)).Trim()
                        startcrow = Convert.ToString(elhigh - Convert.ToDouble(sstart) + Convert.ToDouble(xj)).Trim()
                    Else

                        If burialMode = "方沟" Or burialMode = "管沟" Or burialMode = "矩形管沟" Then
                            startbottom = Convert.ToString(elhigh - Convert.ToDouble(sstart)).Trim()
                            startcrow = Convert.ToString(elhigh - Convert.ToDouble(sstart) + Convert.ToDouble(xj)).Trim()
                        Else
                            startbottom = Convert.ToString(elhigh - Convert.ToDouble(sstart) - Convert.ToDouble(xj)).Trim()
                            startcrow = Convert.ToString(elhigh - Convert.ToDouble(sstart)).Trim()
                        End If
                    End If

                    ' The end of the line uses the same three-way rule, with rlhigh and E_Deep in
                    ' place of the start values.
                    If Type = "HS" Or Type = "YS" Or Type = "WS" Or Type = "AS" Then
                        endbottom = Convert.ToString(rlhigh - Convert.ToDouble(bstart)).Trim()
                        endcrow = Convert.ToString(rlhigh - Convert.ToDouble(bstart) + Convert.ToDouble(xj)).Trim()
                    Else

                        If burialMode = "方沟" Or burialMode = "管沟" Or burialMode = "矩形管沟" Then
                            endbottom = Convert.ToString(rlhigh - Convert.ToDouble(bstart)).Trim()
                            endcrow = Convert.ToString(rlhigh - Convert.ToDouble(bstart) + Convert.ToDouble(xj)).Trim()
                        Else
                            endbottom = Convert.ToString(rlhigh - Convert.ToDouble(bstart) - Convert.ToDouble(xj)).Trim()
                            endcrow = Convert.ToString(rlhigh - Convert.ToDouble(bstart)).Trim()
                        End If
                    End If




                    ' The four results are written as quoted text into the forward row.
                    str_Sql = "update line set startbottom='" + startbottom + "',endbottom='" + endbottom + "',startcrow='" + startcrow + "',endcrow='" + endcrow + "' where ID=" & _forwardLineId


                    cmd = New OleDbCommand(str_Sql, conn1)

                    cmd.ExecuteNonQuery()


                    ' The reverse row runs from end to start, so its start columns get the
                    ' end-point results and its end columns get the start-point results.
                    str_Sql = "update line set startbottom='" + endbottom + "',endbottom='" + startbottom + "',startcrow='" + endcrow + "',endcrow='" + startcrow + "' where ID=" & _endRecordId

                    cmd = New OleDbCommand(str_Sql, conn1)

                    cmd.ExecuteNonQuery()
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            ' The reverse row's update is built afresh with the same column list as the forward
            ' one, but with qdh/zdh, S_Deep/E_Deep and the coordinates swapped. gxbm and zt
            ' computed above are reused, so the gxbm table is queried once per Update.
            sbValue = New System.Text.StringBuilder()
            values = New List(Of String)()
            sbValue.Append("Type = ?,")
            values.Add(Type)
            sbValue.Append("qdh = ?,")
            values.Add(_endNumber)
            sbValue.Append("S_Deep = " & E_Deep & ",")
            sbValue.Append("zdh = ?,")
            values.Add(_startNumber)
            sbValue.Append("E_Deep = " & S_Deep & ",")
            sbValue.Append("PSize = ?,")
            values.Add(PSize)
            sbValue.Append("EmBed = ?,")
            values.Add(_embedType)
            sbValue.Append("Material = ?,")
            values.Add(Material)
            sbValue.Append("ServiceLife = '" & ServiceLife & "',")
            sbValue.Append("Address = ?,")
            values.Add(Address)
            sbValue.Append("[Note] = ?,")
            values.Add(Note)
            sbValue.Append("Interface = ?,")
            values.Add([Interface])
            sbValue.Append("status = '" & status.ToString() & "',")
            sbValue.Append("Voltage = ?,")
            values.Add(Voltage)
            sbValue.Append("Pressure = ?,")
            values.Add(Pressure)
            sbValue.Append("CabNum = " & CabNum & ",")
            sbValue.Append("TotalHole = " & TotalHole & ",")
            sbValue.Append("UsedHole = " & UsedHole & ",")
            sbValue.Append("HXL = ?,")
            values.Add(_hxlCode)
            sbValue.Append("PDS = ?,")
            values.Add(_casingSize)
            sbValue.Append("Mat_Cen = ?,")
            values.Add(_coreMaterial)
            sbValue.Append("MDate = " & If(MDate = Date.MinValue, "Null", "'" & MDate.ToLongDateString() & "'") & ",")
            sbValue.Append("SDate = " & If(SDate = Date.MinValue, "Null", "'" & SDate.ToLongDateString() & "'") & ",")
            sbValue.Append("Belong = ?,")
            values.Add(Belong)
            sbValue.Append("SUnit = ?,")
            values.Add(SUnit)
            sbValue.Append("Operator = ?,")
            values.Add([Operator])
            sbValue.Append("DataSource = '" & DataSource.ToString() & "',")
            sbValue.Append("LLong = ?,")
            values.Add(LLong)
            sbValue.Append("SType = ?,")
            values.Add(SType)
            sbValue.Append("Plan = ?,")
            values.Add(Plan)
            sbValue.Append("Code = ?,")
            values.Add(gxbm)
            sbValue.Append("Gxbh = ?,")
            values.Add(_endNumber & _startNumber)
            sbValue.Append("ZType = ?,")
            values.Add(zt)
            ' Unlike the forward row, the reverse row's coordinates are set in the same statement
            ' as its attributes, written as literals.
            sbValue.Append("startx = " & endx & ",")
            sbValue.Append("starty = " & endy & ",")
            sbValue.Append("starth = " & endh & ",")
            sbValue.Append("endx = " & startx & ",")
            sbValue.Append("endy = " & starty & ",")
            sbValue.Append("endh = " & starth & ",")
            sbValue.Remove(sbValue.Length - 1, 1)
            str_Sql = "update Line set " + sbValue.ToString() + " where ID=" & _endRecordId

            cmd = BuildCommand(str_Sql, conn1, values.ToArray())

            cmd.ExecuteNonQuery()

            ' S_Point, E_Point and Lno are rewritten only when both point numbers exist and are
            ' longer than six characters; otherwise both rows keep their old values. Prj_No is
            ' read from _sourceRow, so that row must already be set, as Insert does.
            If S_Point IsNot Nothing And E_Point IsNot Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    Dim prj_no As String = _sourceRow("Prj_No")
                    ' Lno is Type, then Prj_No, then the last six characters of each point number.
                    ' For example, Type "JS", Prj_No "P1", S_Point "PT1234567" and E_Point
                    ' "PT7654321" give "JSP1234567654321" forward and "JSP1654321234567" in
                    ' reverse. _lineNo keeps the forward value.
                    _lineNo = Type + prj_no + S_Point.Substring(S_Point.Length - 6) + E_Point.Substring(E_Point.Length - 6)
                    Dim lno2 As String = Type + prj_no + E_Point.Substring(E_Point.Length - 6) + S_Point.Substring(S_Point.Length - 6)
                    '起止点
                    str_Sql = "update Line set S_Point=?,E_Point=?,Lno=? where ID=" & _forwardLineId
                    cmd = BuildCommand(str_Sql, conn1, S_Point, E_Point, _lineNo)
                    cmd.ExecuteNonQuery()

                    str_Sql = "update Line set S_Point=?,E_Point=?,Lno=? where ID=" & _endRecordId
                    cmd = BuildCommand(str_Sql, conn1, E_Point, S_Point, lno2)
                    cmd.ExecuteNonQuery()
                End If
            End If


        End Sub

        ''' <summary>
        ''' Writes the line as two new Line rows in one pass. sbField holds the column list shared
        ''' by both rows; sbValue/values build the forward row and sbValue2/values2 the reverse row.
        ''' The reverse row swaps start and end numbers, depths, coordinates, Gxbh, S_Point/E_Point
        ''' and Lno. After both inserts it reads the rows back to set _sourceRow, _forwardLineId and
        ''' _endRecordId. conn1 must be open, and conn2 supplies the gxbm codes.
        ''' </summary>
        Public Sub Insert(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String)


            Dim cmd As OleDbCommand
            'Insert
            Dim str_Sql As String, str_Value As String
            Dim sbValue As System.Text.StringBuilder = New System.Text.StringBuilder()
            Dim sbValue2 As System.Text.StringBuilder = New System.Text.StringBuilder()
            Dim sbField As System.Text.StringBuilder = New System.Text.StringBuilder()
            Dim values As New List(Of String)()
            Dim values2 As New List(Of String)()
            ' Each column step appends to all three builders together, so field N lines up with
            ' value N in both rows. A column added to sbField without a matching value in both
            ' sbValue and sbValue2 would shift every later column.
            sbValue.Append("?,")
            values.Add(Prj_Name)
            sbValue2.Append("?,")
            values2.Add(Prj_Name)
            sbField.Append("[Prj_Name],")

            sbValue.Append("?,")
            values.Add(Prj_No)
            sbValue2.Append("?,")
            values2.Add(Prj_No)
            sbField.Append("[Prj_No],")

            sbValue.Append("?,")
            values.Add(Type)
            sbValue2.Append("?,")
            values2.Add(Type)
            sbField.Append("[Type],")

            sbValue.Append("?,")
            values.Add(_startNumber)
            sbValue2.Append("?,")
            values2.Add(_endNumber)
            sbField.Append("[qdh],")

            ' Numeric columns are written as literals and take no parameter entry, so they do not
            ' disturb the order of values and values2.
            sbValue.Append("" & S_Deep & ",")
            sbValue2.Append("" & E_Deep & ",")
            sbField.Append("[S_Deep],")

            sbValue.Append("?,")
            values.Add(_endNumber)
            sbValue2.Append("?,")
            values2.Add(_startNumber)
            sbField.Append("[zdh],")

            sbValue.Append("" & E_Deep & ",")
            sbValue2.Append("" & S_Deep & ",")
            sbField.Append("[E_Deep],")

            sbValue.Append("?,")
            values.Add(PSize)
            sbValue2.Append("?,")
            values2.Add(PSize)
            sbField.Append("[PSize],")

            sbValue.Append("?,")
            values.Add(_embedType)
            sbValue2.Append("?,")
            values2.Add(_embedType)
            sbField.Append("[EmBed],")

            sbValue.Append("?,")
            values.Add(Material)
            sbValue2.Append("?,")
            values2.Add(Material)
            sbField.Append("[Material],")

            sbValue.Append("" & ServiceLife & ",")
            sbValue2.Append("" & ServiceLife & ",")
            sbField.Append("[ServiceLife],")

            sbValue.Append("" & startx & ",")
            sbValue2.Append("" & endx & ",")
            sbField.Append("[startx],")

            sbValue.Append("" & starty & ",")
            sbValue2.Append("" & endy & ",")
            sbField.Append("[starty],")

            sbValue.Append("" & starth & ",")
            sbValue2.Append("" & endh & ",")
            sbField.Append("[starth],")

            sbValue.Append("" & endx & ",")
            sbValue2.Append("" & startx & ",")
            sbField.Append("[endx],")

            sbValue.Append("" & endy & ",")
            sbValue2.Append("" & starty & ",")
            sbField.Append("[endy],")

            sbValue.Append("" & endh & ",")
            sbValue2.Append("" & starth & ",")
            sbField.Append("[endh],")

            sbValue.Append("?,")
            values.Add(Address)
            sbValue2.Append("?,")
            values2.Add(Address)
            sbField.Append("[Address],")

            sbValue.Append("?,")
            values.Add(Note)
            sbValue2.Append("?,")
            values2.Add(Note)
            sbField.Append("[Note],")

            sbValue.Append("?,")
            values.Add([Interface])
            sbValue2.Append("?,")
            values2.Add([Interface])
            sbField.Append("[Interface],")

            sbValue.Append("'" & status.ToString() & "',")
            sbValue2.Append("'" & status.ToString() & "',")
            sbField.Append("[status],")

            sbValue.Append("?,")
            values.Add(Voltage)
            sbValue2.Append("?,")
            values2.Add(Voltage)
            sbField.Append("[Voltage],")

            sbValue.Append("?,")
            values.Add(Pressure)
            sbValue2.Append("?,")
            values2.Add(Pressure)
            sbField.Append("[Pressure],")

            sbValue.Append("" & CabNum & ",")
            sbValue2.Append("" & CabNum & ",")
            sbField.Append("[CabNum],")

            sbValue.Append("" & TotalHole & ",")
            sbValue2.Append("" & TotalHole & ",")
            sbField.Append("[TotalHole],")

            sbValue.Append("" & UsedHole & ",")
            sbValue2.Append("" & UsedHole & ",")
            sbField.Append("[UsedHole],")

            sbValue.Append("?,")
            values.Add(_hxlCode)
            sbValue2.Append("?,")
            values2.Add(_hxlCode)
            sbField.Append("[HXL],")

            sbValue.Append("?,")
            values.Add(_casingSize)
            sbValue2.Append("?,")
            values2.Add(_casingSize)
            sbField.Append("[PDS],")

            sbValue.Append("?,")
            values.Add(_coreMaterial)
            sbValue2.Append("?,")
            values2.Add(_coreMaterial)
            sbField.Append("[Mat_Cen],")

            ' Here both dates are always written as quoted long date strings, including
            ' Date.MinValue, whereas Update writes Null for that value.
            sbValue.Append("'" & MDate.ToLongDateString() & "',")
            sbValue2.Append("'" & MDate.ToLongDateString() & "',")
            sbField.Append("[MDate],")

            sbValue.Append("'" & SDate.ToLongDateString() & "',")
            sbValue2.Append("'" & SDate.ToLongDateString() & "',")
            sbField.Append("[SDate],")

            sbValue.Append("?,")
            values.Add(Belong)
            sbValue2.Append("?,")
            values2.Add(Belong)
            sbField.Append("[Belong],")

            sbValue.Append("?,")
            values.Add(SUnit)
            sbValue2.Append("?,")
            values2.Add(SUnit)
            sbField.Append("[SUnit],")

            sbValue.Append("?,")
            values.Add([Operator])
            sbValue2.Append("?,")
            values2.Add([Operator])
            sbField.Append("[Operator],")

            sbValue.Append("'" & DataSource.ToString() & "',")
            sbValue2.Append("'" & DataSource.ToString() & "',")
            sbField.Append("[DataSource],")

            sbValue.Append("?,")
            values.Add(LLong)
            sbValue2.Append("?,")
            values2.Add(LLong)
            sbField.Append("[LLong],")

            sbValue.Append("?,")
            values.Add(SType)
            sbValue2.Append("?,")
            values2.Add(SType)
            sbField.Append("[SType],")

            sbValue.Append("?,")
            values.Add(Plan)
            sbValue2.Append("?,")
            values2.Add(Plan)
            sbField.Append("[Plan],")

            sbValue.Append("?,")
            values.Add(_startNumber & _endNumber)
            sbValue2.Append("?,")
            values2.Add(_endNumber & _startNumber)
            sbField.Append("[Gxbh],")

            sbValue.Append("?,")
            values.Add(S_Point)
            sbValue2.Append("?,")
            values2.Add(E_Point)
            sbField.Append("[S_Point],")

            sbValue.Append("?,")
            values.Add(E_Point)
            sbValue2.Append("?,")
            values2.Add(S_Point)
            sbField.Append("[E_Point],")

            ' The Lno column is added only when both point numbers are longer than six characters.
            ' Its field name is appended in the same branch, so the column list stays aligned
            ' whether or not Lno is present.
            If S_Point IsNot Nothing And E_Point IsNot Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    _lineNo = Type + Prj_No + S_Point.Substring(S_Point.Length - 6) + E_Point.Substring(E_Point.Length - 6)
                    sbValue.Append("?,")
                    values.Add(_lineNo)
                    sbValue2.Append("?,")
                    values2.Add(Type + Prj_No + E_Point.Substring(E_Point.Length - 6) + S_Point.Substring(S_Point.Length - 6))
                    sbField.Append("[Lno],")

                End If
            End If


            ' Flowdir marks the forward row '+' and the reverse row '-'. The lookups after the
            ' inserts use these marks to tell the two rows apart.
            sbValue.Append("'+',")
            sbValue2.Append("'-',")
            sbField.Append("[Flowdir],")

            ' Same gxbm lookup as in Update; both rows get the same Code and the same ZType.
            Dim gxbm As String = ""
            Dim str_sql1 As String = "select * from gxbm where GXZL = ?"

            Dim sd As New OleDbDataAdapter(BuildCommand(str_sql1, conn2, Type))
            Dim dt As New DataTable
            sd.Fill(dt)
            If dt.Rows.Count > 0 Then

                gxbm = dt.Rows(0)("GXBM").ToString()

            End If


            sbValue.Append("?,")
            values.Add(gxbm)
            sbValue2.Append("?,")
            values2.Add(gxbm)
            sbField.Append("[Code],")

            Dim zt As String = Getdalei(Type)

            sbValue.Append("?,")
            values.Add(zt)
            sbValue2.Append("?,")
            values2.Add(zt)
            sbField.Append("[ZType],")

            ' Removes the trailing comma from all three builders before they are joined into SQL.
            sbValue.Remove(sbValue.Length - 1, 1)
            sbValue2.Remove(sbValue2.Length - 1, 1)
            sbField.Remove(sbField.Length - 1, 1)
            str_Value = sbValue.ToString

            ' The forward row is inserted first, then the reverse row with the same field list and
            ' its own values.
            str_Sql = "insert into Line(" + sbField.ToString() + ") values(" + str_Value + ")"

            cmd = BuildCommand(str_Sql, conn1, values.ToArray())

            cmd.ExecuteNonQuery()


            str_Value = sbValue2.ToString
            str_Sql = "insert into Line(" + sbField.ToString() + ") values(" + str_Value + ")"
            cmd = BuildCommand(str_Sql, conn1, values2.ToArray())

            cmd.ExecuteNonQuery()

            ' The new IDs are found again by qdh, zdh and Flowdir, and the matching row with the
            ' highest ID is taken, which is the row just inserted. If no row matches, the ID keeps
            ' its previous value.
            Dim strquery As String = "select * from Line where qdh = ? and zdh = ? and FlowDir = '+' order by ID desc"
            Dim dtLine As New DataTable
            Dim oaDALine As OleDbDataAdapter = New OleDbDataAdapter(BuildCommand(strquery, conn1, _startNumber, _endNumber))
            oaDALine.Fill(dtLine)

            If dtLine.Rows.Count > 0 Then
                ' _sourceRow keeps the whole forward row, from which Update later reads Prj_No.
                ' The forward ID is taken from the row's first column.
                _sourceRow = dtLine.Rows(0)
                _forwardLineId = _sourceRow(0)

            End If


            strquery = "select * from Line where qdh = ? and zdh = ? and FlowDir = '-' order by ID desc"

            dtLine = New DataTable
            ' For the reverse row the parameters are swapped, since its qdh holds the end number
            ' and its zdh the start number.
            oaDALine = New OleDbDataAdapter(BuildCommand(strquery, conn1, _endNumber, _startNumber))
            oaDALine.Fill(dtLine)
            If dtLine.Rows.Count > 0 Then

                _endRecordId = dtLine.Rows(0)("ID")

            End If
        End Sub

        ''' <summary>
        ''' Removes both rows of the line in one statement, using the two stored IDs written into
        ''' the SQL text. conn1 must already be open.
        ''' </summary>
        Public Sub DeleteLine(ByVal conn1 As OleDbConnection)




            Dim cmd As OleDbCommand
            Dim str_Sql As String

            str_Sql = "delete * from Line where ID=" & _forwardLineId.ToString & " or ID =" & _endRecordId.ToString
            cmd = New OleDbCommand(str_Sql, conn1)
            cmd.ExecuteNonQuery()
        End Sub

        ''' <summary>
        ''' Creates a command on conn with one parameter per value, in the order given. Every
        ''' parameter is named "?", which works because OleDb matches parameters by position. A
        ''' Nothing value is replaced by an empty string, so a null field is stored as "" rather
        ''' than Null, and every value is passed as a string.
        ''' </summary>
        Private Shared Function BuildCommand(ByVal sql As String, ByVal conn As OleDbConnection, ByVal ParamArray values() As String) As OleDbCommand
            Dim cmd As New OleDbCommand(sql, conn)
            For Each v As String In values
                cmd.Parameters.AddWithValue("?", If(v, ""))
            Next
            Return cmd
        End Function

        '状态
        Public Enum statusEnum

            新建

            改建

            扩建

            报废
        End Enum
        '数据源类型
        Public Enum DataSourceEnum
            探测 = 1
            施工图 = 2
            竣工图 = 3
            推测 = 4
        End Enum
    End Class

    <TypeConverter(GetType(PropertySorter))> _
    Partial Public Class GSLine
        ''' <summary>
        ''' Backing fields for the property-grid properties below. Each property shown reads and
        ''' writes its field directly, except the 起点预编点号 setter, which also calls SetQDH.
        ''' </summary>
        Private FirstRecordId As Long
        Private EndLineId As Long
        Private dbSource As String
        Private S_Point As String
        Private E_Point As String
        Private LineNo As String
        Private GxCode As String
        Public DataRecord As DataRow
        Private Type As String
        Private StartHoleNo As String
        Private S_Deep As Double
        Private EndHoleNo As String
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
        Private [Interface] As String
        Private status As statusEnum
        Private MDate As DateTime
        Private SDate As DateTime
        Private Belong As String
        Private SUnit As String
        Private [Operator] As String
        Private DataSource As DataSourceEnum
        Private LLong As String
        Private SType As String
        Private Plan As String


#Region "基本属性，起点，对应编辑器的fmLineAttriEdit"




        ''' <summary>
        ''' Category groups the property under "1.基本属性" in a property grid. The PropertyOrder
        ''' numbers 1, 5 and 6 on these properties give the order used with the PropertySorter
        ''' converter declared on the class.
        ''' </summary>
        <Category("1.基本属性")>
        <PropertyOrder(1)>
        <Description("管线种类代码")>
        Public Property 管线类别() As String
            Get
                Return Type
            End Get
            Set(ByVal value As String)
                Type = value
            End Set
        End Property

        <Category("1.基本属性")>
        <PropertyOrder(5)>
        <Description("管线起始点的预编点号")>
        Public Property 起点预编点号() As String
            Get
                Return StartHoleNo
            End Get
            Set(ByVal value As String)
                ' SetQDH is called with the new number before StartHoleNo is assigned, so during
                ' that call StartHoleNo still holds the previous number.
                SetQDH(value)
                StartHoleNo = value
            End Set
        End Property

        <Category("1.基本属性")>
        <PropertyOrder(6)>
        <Description("管线起点相对于地表的埋深")>
        Public Property 起点埋深() As Double
            Get
                Return S_Deep
            End Get
            Set(ByVal value As Double)
                ' The depth is stored as given, with no range check, so zero or negative values
                ' are accepted.
                S_Deep = value
            End Set
        End Property



#End Region

#Region "附属设施属性"

#End Region




    End Class
End Class
