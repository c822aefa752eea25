' Models one pipeline segment that is stored as two mirrored rows of the Line table, one for each
' direction, and moves it between a DataRow, in-memory fields and an Access database reached
' through OleDb. The DataRow constructor copies the row's columns into fields and looks up the ID
' of the forward row (qdh to zdh) and the reverse row (zdh to qdh). Update then rewrites both rows
' from those fields, so the reverse row receives swapped endpoints, depths, coordinates and
' elevations. The long constructor checks and defaults its arguments, then hands Insert two open
' connections: one to the project database and one to the standards database under syspath. Every
' database-opening path tries the ACE provider first and falls back to Jet.
Partial Public Class GXLine

    Partial Public Class DLLine
        '核心属性定义
        '线主表ID
        Private FirstRowId As Long
        ''' <summary>
        ''' ID of the mirrored row whose qdh and zdh are swapped relative to this segment. Like
        ''' FirstRowId, only the DataRow constructor sets it, so it stays 0 otherwise; every
        ''' reverse-direction statement in Update targets it.
        ''' </summary>
        Private EndLineId As Long
        Private dbSource As String
        ''' <summary>
        ''' Point codes whose last six characters build the Lno of both rows in Update. They are
        ''' only used when both codes are longer than six characters.
        ''' </summary>
        Private S_Point As String
        Private E_Point As String

        ''' <summary>
        ''' Read from the Lno column, and overwritten in Update with the rebuilt forward line
        ''' number.
        ''' </summary>
        Private LineNo As String
        Private PipelineCode As String
        ''' <summary>
        ''' The row given to the DataRow constructor. Update reads its Prj_No column, so the
        ''' renumbering step at the end of Update needs an instance built from a DataRow.
        ''' </summary>
        Public LineRow As DataRow

        Private Type As String
        Private qdh As String '起点号
        Private S_Deep As Double '起点埋深
        Private zdh As String '终点点号
        Private E_Deep As Double '终点埋深
        Private PSize As String '管径
        Private EmBed As String '埋设方式

        Private Material As String '材质
        Private ServiceLife As Long '使用寿命
        ''' <summary>
        ''' Plan coordinates and elevations of both ends. The long constructor rounds them to three
        ''' decimals, and Update writes them exchanged into the reverse row.
        ''' </summary>
        Private startx As Double
        Private starty As Double
        Private starth As Double

        Private endx As Double
        Private endy As Double
        Private endh As Double
        Private Address As String
        Private Note As String
        ''' <summary>
        ''' Written to both rows as the enum member name, not as a number.
        ''' </summary>
        Private status As statusEnum

        Private Voltage As String
        Private CabNum As Long
        Private TotalHole As Long
        Private UsedHole As Long
        Private HXL As String '行x列
        Private PDS As String
        Private Mat_Cen As String

        Private MDate As DateTime
        Private SDate As DateTime
        Private Belong As String
        Private SUnit As String
        Private [Operator] As String
        ''' <summary>
        ''' Update writes its enum name, but the DataRow constructor does not set it.
        ''' </summary>
        Private DataSource As DataSourceEnum
        Private LLong As String
        Private SType As String
        Private Plan As String

        ''' <summary>
        ''' Loads the segment from a Line row and resolves both mirrored row IDs against the
        ''' database at dbSource. A numeric or date column that cannot convert, such as DBNull,
        ''' leaves its field at the default. A missing text column or a failed query falls to the
        ''' outer handler instead, which shows the message and skips every column after it.
        ''' </summary>
        Public Sub New(ByVal dr As DataRow, ByVal dbSource As String)
            Me.LineRow = dr
            Me.dbSource = dbSource
            Dim conn1 As New System.Data.OleDb.OleDbConnection
            ' ACE is tried first, then Jet. If neither opens, the constructor returns with only
            ' LineRow and dbSource set and no column read.
            conn1.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + dbSource
            Try
                conn1.Open()
            Catch
                conn1.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + dbSource
                Try
                    conn1.Open()
                Catch
                    Return
                End Try
            End Try
            Try
                Me.PipelineCode = dr("Gxbh").ToString
                Me.LineNo = dr("Lno").ToString
                Me.S_Point = dr("S_Point").ToString
                Me.E_Point = dr("E_Point").ToString

                Me.qdh = dr("qdh").ToString
                Try
                    ' A DBNull or non-numeric value throws on conversion and is ignored here,
                    ' leaving the depth at 0.
                    Me.S_Deep = dr("S_Deep")
                Catch
                End Try
                Me.zdh = dr("zdh").ToString
                Try
                    Me.E_Deep = dr("E_Deep")
                Catch
                End Try
                ' Finds the forward row by its endpoint pair. With no match FirstRowId stays 0,
                ' and with duplicates the first row returned wins.
                Dim strSql As String = "select * from Line where qdh = ? and zdh = ?"
                Dim da As New System.Data.OleDb.OleDbDataAdapter(strSql, conn1)
                da.SelectCommand.Parameters.AddWithValue("?", Me.qdh)
                da.SelectCommand.Parameters.AddWithValue("?", Me.zdh)
                Dim dt As New DataTable
                da.Fill(dt)
                If dt.Rows.Count > 0 Then
                    Me.FirstRowId = dt.Rows(0)("ID")
                End If
                ' Same query, but OleDb binds ? by position, so adding zdh first matches rows
                ' whose qdh is this zdh. That finds the reverse row.
                strSql = "select * from Line where qdh = ? and zdh = ?"
                da = New System.Data.OleDb.OleDbDataAdapter(strSql, conn1)
                da.SelectCommand.Parameters.AddWithValue("?", Me.zdh)
                da.SelectCommand.Parameters.AddWithValue("?", Me.qdh)
                dt = New DataTable
                da.Fill(dt)
                If dt.Rows.Count > 0 Then
                    Me.EndLineId = dt.Rows(0)("ID")
                End If


                Me.Type = dr("Type").ToString
                Me.Material = dr("Material").ToString
                Try
                    Me.ServiceLife = dr("ServiceLife")
                Catch
                End Try
                Me.PSize = dr("PSize").ToString
                Try
                    Me.startx = dr("startx")
                Catch
                End Try
                Try
                    Me.starty = dr("starty")
                Catch
                End Try
                Try
                    Me.starth = dr("starth")
                Catch
                End Try
                Try
                    Me.endx = dr("endx")
                Catch
                End Try
                Try
                    Me.endy = dr("endy")
                Catch
                End Try
                Try
                    Me.endh = dr("endh")
                Catch
                End Try

                Me.Address = dr("Address").ToString

                Me.EmBed = dr("EmBed").ToString
                Try
                    ' Dates that fail conversion stay at DateTime.MinValue, which Update later
                    ' writes as Null.
                    Me.MDate = dr("MDate")
                Catch
                End Try
                Try
                    Me.SDate = dr("SDate")
                Catch
                End Try
                Me.Belong = dr("Belong").ToString
                Me.SUnit = dr("SUnit").ToString
                Me.[Operator] = dr("Operator").ToString
                Try
                    ' Parses the stored enum name. An unknown name or DBNull is ignored and leaves
                    ' the current status.
                    Me.status = System.Enum.Parse(GetType(statusEnum), dr("status"))
                Catch
                End Try

                Me.Voltage = dr("Voltage").ToString
                Try
                    Me.CabNum = dr("CabNum")
                Catch
                End Try
                Try
                    Me.TotalHole = dr("TotalHole")
                Catch
                End Try
                Try
                    Me.UsedHole = dr("UsedHole")
                Catch
                End Try

                Me.PDS = dr("PDS").ToString
                Me.Note = dr("Note").ToString
                Me.Mat_Cen = dr("Mat_Cen").ToString
                Try
                    Me.status = System.Enum.Parse(GetType(statusEnum), dr("status"))
                Catch
                End Try


                Me.LLong = dr("LLong").ToString
                Me.SType = dr("SType").ToString
                Me.Plan = dr("Plan").ToString
                Me.HXL = dr("HXL").ToString
            Catch ex As Exception
                ' Shows the error text; fields after the failing column stay unread, while IDs
                ' already found are kept.
                MsgBox(ex.Message)
            End Try
            Try
                ' The connection is closed whether or not loading succeeded.
                conn1.Close()
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Binds a segment to a database path only. Both row IDs stay 0, LineRow stays Nothing and
        ''' every other field keeps its default.
        ''' </summary>
        Public Sub New(ByVal dbSource As String)
            Me.dbSource = dbSource
        End Sub

        ''' <summary>
        ''' Builds a new segment and passes it to Insert only when qdh, zdh and Type are given and
        ''' all four plan coordinates are nonzero. If any check fails, the constructor ends silently
        ''' with whatever was assigned before that check, and nothing is written. Depths are rounded
        ''' to two decimals, coordinates and elevations to three, and missing text arguments get
        ''' fixed defaults.
        ''' </summary>
        Public Sub New(ByVal dbSource As String, ByVal Prj_Name As String, ByVal Prj_No As String, ByVal Type As String, ByVal qdh As String, ByVal S_Deep As Double, ByVal startx As Double, ByVal starty As Double, ByVal starth As Double, ByVal zdh As String, ByVal E_Deep As Double, ByVal endx As Double, ByVal endy As Double, ByVal endh As Double, ByVal Material As String, ByVal ServiceLife As Long, ByVal PSize As String, ByVal Address As String, ByVal EmBed As String, ByVal MDate As DateTime, ByVal SDate As DateTime, ByVal Belong As String, ByVal SUnit As String, ByVal [Operator] As String, ByVal Voltage As String, ByVal CabNum As Long, ByVal TotalHole As Long, ByVal UsedHole As Long, ByVal PDS As String, ByVal Note As String, ByVal Mat_Cen As String, ByVal HXL As String)
            Me.dbSource = dbSource
            If Not qdh Is Nothing Then
                Me.qdh = qdh
                起点埋深 = Math.Round(S_Deep, 2)
                ' A zero coordinate counts as missing, so a point at x = 0 or y = 0 stops
                ' construction before any database work.
                If Not startx = 0 Then
                    起点X = Math.Round(startx, 3)
                    If Not starty = 0 Then
                        起点Y = Math.Round(starty, 3)
                        起点高程 = Math.Round(starth, 3)
                        If Not zdh Is Nothing Then
                            Me.zdh = zdh
                            终点埋深 = Math.Round(E_Deep, 2)
                            If Not endx = 0 Then
                                终点X = Math.Round(endx, 3)
                                If Not endy = 0 Then
                                    终点Y = Math.Round(endy, 3)
                                    终点高程 = Math.Round(endh, 3)
                                    If Not String.IsNullOrEmpty(Type) Then
                                        管线类别 = Type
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
                                        ' Only Nothing triggers the default here, so an empty
                                        ' address string is kept, unlike the other text arguments,
                                        ' which also replace empty strings.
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
                                        ' Comparing a DateTime with Nothing tests against
                                        ' DateTime.MinValue, so only an unset date gets the
                                        ' default.
                                        If MDate <> Nothing Then
                                            埋设日期 = MDate
                                        Else
                                            埋设日期 = New DateTime(2010, 1, 1)
                                        End If
                                        If SDate <> Nothing Then
                                            探测日期 = SDate
                                        Else
                                            探测日期 = DateTime.Now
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
                                        ' New segments always start in the 新建 status, whatever the
                                        ' caller passes.
                                        status = statusEnum.新建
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

                                        Dim conn1 As New System.Data.OleDb.OleDbConnection
                                        conn1.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + dbSource
                                        Try
                                            conn1.Open()
                                        Catch
                                            conn1.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + dbSource
                                            Try
                                                conn1.Open()
                                            Catch
                                                Return
                                            End Try

                                        End Try
                                        ' The second connection goes to the standards database
                                        ' under syspath, opened with the same ACE-then-Jet
                                        ' fallback. If it cannot open, the already open project
                                        ' connection is closed before returning, and Insert is
                                        ' never called.
                                        Dim mdbPath As String = syspath + "\gxsystem\GXSJBZK_SZ.mdb"
                                        Dim conn2 As New System.Data.OleDb.OleDbConnection
                                        conn2.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + mdbPath
                                        Try
                                            conn2.Open()
                                        Catch
                                            conn2.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + mdbPath
                                            Try
                                                conn2.Open()
                                            Catch
                                                conn1.Close()
                                                Return
                                            End Try
                                        End Try
                                        ' Finally closes both connections whether Insert succeeds
                                        ' or throws. An exception from Insert still reaches the
                                        ' caller of the constructor.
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
        ''' Rewrites the forward row (FirstRowId) and then the reverse row (EndLineId) from the
        ''' fields; conn1 is used for Line and conn2 for the gxbm lookup, and both must already be
        ''' open. Text values are bound as positional ? parameters, while numbers and enum names are
        ''' inlined, so the order of values.Add calls must match the order of ? in the clause.
        ''' Statements run one at a time without a transaction, so a failure partway keeps the
        ''' earlier updates.
        ''' </summary>
        Public Sub Update(ByVal conn1 As OleDb.OleDbConnection, ByVal conn2 As OleDb.OleDbConnection)
            '根据管线段编号
            Dim strsql As String
            Dim comm As OleDb.OleDbCommand
            Dim sb As New System.Text.StringBuilder
            Dim values As New List(Of String)
            sb.Append("Type = ?,")
            values.Add(Me.Type)
            sb.Append("qdh = ?,")
            values.Add(Me.qdh)
            ' Numbers go inline through SqlNumber and are not bound, so they add no entry to
            ' values and do not shift the parameter order.
            sb.Append("S_Deep = " & SqlNumber(Me.S_Deep) & ",")
            sb.Append("zdh = ?,")
            values.Add(Me.zdh)
            sb.Append("E_Deep = " & SqlNumber(Me.E_Deep) & ",")
            sb.Append("PSize = ?,")
            values.Add(Me.PSize)
            sb.Append("EmBed = ?,")
            values.Add(Me.EmBed)
            sb.Append("Material = ?,")
            values.Add(Me.Material)
            sb.Append("ServiceLife = " & Me.ServiceLife & ",")
            sb.Append("Address = ?,")
            values.Add(Me.Address)
            sb.Append("[Note] = ?,")
            values.Add(Me.Note)
            sb.Append("status = '" + Me.status.ToString() + "',")
            sb.Append("Voltage = ?,")
            values.Add(Me.Voltage)
            sb.Append("CabNum = " & Me.CabNum & ",")
            sb.Append("TotalHole = " & Me.TotalHole & ",")
            sb.Append("UsedHole = " & Me.UsedHole & ",")
            sb.Append("HXL = ?,")
            values.Add(Me.HXL)
            sb.Append("PDS = ?,")
            values.Add(Me.PDS)
            sb.Append("Mat_Cen = ?,")
            values.Add(Me.Mat_Cen)
            ' DateTime.MinValue marks an unset date and becomes Null. Other dates are quoted as
            ' long date strings, whose text follows the current culture.
            sb.Append("MDate = " + If(Me.MDate = Date.MinValue, "Null", "'" + Me.MDate.ToLongDateString + "'") + ",")
            sb.Append("SDate = " + If(Me.SDate = Date.MinValue, "Null", "'" + Me.SDate.ToLongDateString + "'") + ",")
            sb.Append("Belong = ?,")
            values.Add(Me.Belong)
            sb.Append("SUnit = ?,")
            values.Add(Me.SUnit)
            sb.Append("Operator = ?,")
            values.Add(Me.[Operator])
            sb.Append("DataSource = '" + Me.DataSource.ToString() + "',")
            sb.Append("LLong = ?,")
            values.Add(Me.LLong)
            sb.Append("SType = ?,")
            values.Add(Me.SType)
            sb.Append("Plan = ?,")
            values.Add(Me.Plan)
            Dim Code As String = ""
            ' Code is the GXBM value of the first gxbm row whose GXZL equals Type. With no match
            ' it stays empty, and the same Code is reused for the reverse row.
            strsql = "select * from gxbm where GXZL = ?"
            Dim da As New OleDb.OleDbDataAdapter(strsql, conn2)
            da.SelectCommand.Parameters.AddWithValue("?", If(Type, ""))
            Dim dt As New DataTable
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                Code = dt.Rows(0)("GXBM").ToString
            End If
            sb.Append("Code = ?,")
            values.Add(Code)
            sb.Append("Gxbh = ?,")
            ' Gxbh is the plain concatenation of the point numbers: qdh P1 and zdh P2 give P1P2,
            ' and the reverse row gets P2P1.
            values.Add(qdh + zdh)
            Dim ZType As String = Getdalei(Type)
            sb.Append("ZType = ?,")
            values.Add(ZType)
            ' Drops the trailing comma left by the last Append so the SET list is valid.
            sb.Length -= 1
            strsql = "update Line set " & sb.ToString() & " where ID=" & FirstRowId
            comm = New OleDb.OleDbCommand(strsql, conn1)
            For Each value As String In values
                comm.Parameters.AddWithValue("?", If(value, ""))
            Next
            comm.ExecuteNonQuery()

            '更新line坐标
            strsql = "update Line set startx=" & SqlNumber(startx) & ",starty=" & SqlNumber(starty) & ",starth=" & SqlNumber(starth) & ",endx=" & SqlNumber(endx) & ",endy=" & SqlNumber(endy) & ",endh=" & SqlNumber(endh) & " where line.ID=" & FirstRowId
            ' Coordinates go to the same forward row in a separate statement. The reverse row gets
            ' its exchanged coordinates inside its own attribute update further down.
            comm = New OleDb.OleDbCommand(strsql, conn1)
            comm.ExecuteNonQuery()
            '更新样db
            Dim hasyp As Boolean
            hasyp = False
            If startx > 0 And starty > 0 And endx > 0 And endy > 0 Then
                hasyp = True
            End If
            ' Any failure in this block shows its message. The attribute updates above have already
            ' run, and the reverse-record update below still runs.
            Try
                ' Bottom and crown elevations are derived only for a non-empty Type. Any
                ' conversion error in this block is reported and leaves both rows' elevation
                ' columns unchanged.
                If Type <> "" Then
                    Dim strType As String
                    strType = Me.PSize
                    Dim width As String = "0"
                    Dim distance As String = ""
                    Dim distance2 As String = ""
                    Dim EmBedf As String = EmBed
                    Dim sh As Double = starth
                    Dim eh As Double = endh
                    distance = S_Deep.ToString
                    distance2 = E_Deep.ToString
                    Dim sdeepNum As String = "0"
                    Dim startcrow As String = "0"
                    Dim eSideNum As String = "0"
                    Dim endcrow As String = "0"
                    ' An empty size counts as 0 and gives zero width.
                    If strType = "" Then strType = "0"
                    Dim number As Integer = 0
                    ' Width in metres comes from the size in millimetres: for a section such as
                    ' 800X600 the part after X is used (600 gives 0.6), otherwise the whole value
                    ' (600 gives 0.6). A size starting with X, using a lowercase x, or not numeric
                    ' throws and lands in the handler.
                    number = strType.IndexOf("X")
                    If number > 0 Then
                        width = (Convert.ToDouble(strType.Substring(number + 1)) / 1000).ToString
                    Else
                        width = Convert.ToString(Convert.ToDouble(strType) / 1000)
                    End If
                    ' For these types, and for the trench lay methods below, the depth reaches the
                    ' pipe bottom: bottom = elevation − depth and crown = bottom + width. For
                    ' example, starth 12.5, S_Deep 1.2 and width 0.6 give bottom 11.3 and crown
                    ' 11.9.
                    If Me.Type = "HS" Or Me.Type = "YS" Or Me.Type = "WS" Or Me.Type = "AS" Then '雨水、污水等管线
                        sdeepNum = Convert.ToString(sh - Convert.ToDouble(distance)).Trim
                        startcrow = Convert.ToString(sh - Convert.ToDouble(distance) + Convert.ToDouble(width)).Trim

                    Else
                        If EmBedf = "方沟" Or EmBedf = "管沟" Or EmBedf = "矩形管沟" Then
                            sdeepNum = Convert.ToString(sh - Convert.ToDouble(distance)).Trim
                            startcrow = Convert.ToString(sh - Convert.ToDouble(distance) + Convert.ToDouble(width)).Trim
                        Else
                            ' Other types and lay methods take the depth to the top instead, so
                            ' the same inputs give crown 11.3 and bottom 10.7.
                            sdeepNum = Convert.ToString(sh - Convert.ToDouble(distance) - Convert.ToDouble(width)).Trim
                            startcrow = Convert.ToString(sh - Convert.ToDouble(distance)).Trim
                        End If

                    End If
                    ' The end point follows the same rules, using endh and E_Deep.
                    If Me.Type = "HS" Or Me.Type = "YS" Or Me.Type = "WS" Or Me.Type = "AS" Then '雨水、污水等管线
                        eSideNum = Convert.ToString(eh - Convert.ToDouble(distance2)).Trim
                        endcrow = Convert.ToString(eh - Convert.ToDouble(distance2) + Convert.ToDouble(width)).Trim
                    Else
                        If EmBedf = "方沟" Or EmBedf = "管沟" Or EmBedf = "矩形管沟" Then
                            eSideNum = Convert.ToString(eh - Convert.ToDouble(distance2)).Trim
                            endcrow = Convert.ToString(eh - Convert.ToDouble(distance2) + Convert.ToDouble(width)).Trim
                        Else
                            eSideNum = Convert.ToString(eh - Convert.ToDouble(distance2) - Convert.ToDouble(width)).Trim
                            endcrow = Convert.ToString(eh - Convert.ToDouble(distance2)).Trim
                        End If
                    End If

                    ' The four derived values are written to the forward row as quoted strings.
                    strsql = "update line set startbottom='" & sdeepNum & "',endbottom='" & eSideNum & "',startcrow='" & startcrow & "',endcrow='" & endcrow & "' where ID=" & FirstRowId
                    comm = New OleDb.OleDbCommand(strsql, conn1)
                    comm.ExecuteNonQuery()
                    '对向
                    strsql = "update line set startbottom='" & eSideNum & "',endbottom='" & sdeepNum & "',startcrow='" & endcrow & "',endcrow='" & startcrow & "' where ID=" & EndLineId
                    ' The reverse row gets the same four values with start and end exchanged, so
                    ' its start bottom is this segment's end bottom.
                    comm = New OleDb.OleDbCommand(strsql, conn1)
                    comm.ExecuteNonQuery()

                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try


            '更新对向记录
            sb = New System.Text.StringBuilder
            ' Rebuilds the clause for the reverse row. qdh/zdh, S_Deep/E_Deep and the coordinates
            ' are exchanged, while Type, Code, ZType and the other attributes match the forward
            ' row. The values list must again follow the ? order.
            values = New List(Of String)
            sb.Append("Type = ?,")
            values.Add(Me.Type)
            sb.Append("qdh = ?,")
            values.Add(Me.zdh)
            sb.Append("S_Deep = " & SqlNumber(Me.E_Deep) & ",")
            sb.Append("zdh = ?,")
            values.Add(Me.qdh)
            sb.Append("E_Deep = " & SqlNumber(Me.S_Deep) & ",")
            sb.Append("PSize = ?,")
            values.Add(Me.PSize)
            sb.Append("EmBed = ?,")
            values.Add(Me.EmBed)
            sb.Append("Material = ?,")
            values.Add(Me.Material)
            sb.Append("ServiceLife = '" & Me.ServiceLife & "',")
            sb.Append("Address = ?,")
            values.Add(Me.Address)
            sb.Append("[Note] = ?,")
            values.Add(Me.Note)
            sb.Append("status = '" + Me.status.ToString() + "',")
            sb.Append("Voltage = ?,")
            values.Add(Me.Voltage)
            sb.Append("CabNum = " & Me.CabNum & ",")
            sb.Append("TotalHole = " & Me.TotalHole & ",")
            sb.Append("UsedHole = " & Me.UsedHole & ",")
            sb.Append("HXL = ?,")
            values.Add(Me.HXL)
            sb.Append("PDS = ?,")
            values.Add(Me.PDS)
            sb.Append("Mat_Cen = ?,")
            values.Add(Me.Mat_Cen)
            sb.Append("MDate = " + If(Me.MDate = Date.MinValue, "Null", "'" + Me.MDate.ToLongDateString + "'") + ",")
            sb.Append("SDate = " + If(Me.SDate = Date.MinValue, "Null", "'" + Me.SDate.ToLongDateString + "'") + ",")
            sb.Append("Belong = ?,")
            values.Add(Me.Belong)
            sb.Append("SUnit = ?,")
            values.Add(Me.SUnit)
            sb.Append("Operator = ?,")
            values.Add(Me.[Operator])
            sb.Append("DataSource = '" + Me.DataSource.ToString() + "',")
            sb.Append("LLong = ?,")
            values.Add(Me.LLong)
            sb.Append("SType = ?,")
            values.Add(Me.SType)
            sb.Append("Plan = ?,")
            values.Add(Me.Plan)

            sb.Append("Code = ?,")
            values.Add(Code)
            sb.Append("Gxbh = ?,")
            values.Add(zdh + qdh)
            sb.Append("ZType = ?,")
            values.Add(ZType)
            ' Unlike the forward row, the coordinates go in the same statement as the attributes,
            ' each taken from the opposite end.
            sb.Append("startx = " & SqlNumber(Me.endx) & ",")
            sb.Append("starty = " & SqlNumber(Me.endy) & ",")
            sb.Append("starth = " & SqlNumber(Me.endh) & ",")
            sb.Append("endx = " & SqlNumber(Me.startx) & ",")
            sb.Append("endy = " & SqlNumber(Me.starty) & ",")
            sb.Append("endh = " & SqlNumber(Me.starth) & ",")
            sb.Length -= 1
            strsql = "update Line set " & sb.ToString() & " where ID=" & EndLineId
            comm = New OleDb.OleDbCommand(strsql, conn1)
            For Each value As String In values
                comm.Parameters.AddWithValue("?", If(value, ""))
            Next
            comm.ExecuteNonQuery()
            ' Line numbers are rebuilt only when both point codes exist and are longer than six
            ' characters. Lno = Type + project number + last six of the start code + last six of
            ' the end code; for example, Type JS, Prj_No 01, S_Point ABC123456 and E_Point
            ' ABC654321 give JS01123456654321, and the reverse row gets JS01654321123456.
            If S_Point IsNot Nothing And E_Point IsNot Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    ' Prj_No is read from LineRow, so this step throws for an instance not built
                    ' from a DataRow or for a DBNull project number.
                    Dim Prj_Code As String = LineRow("Prj_No")
                    Dim lno2 As String
                    LineNo = Type + Prj_Code + S_Point.Substring(S_Point.Length - 6) + E_Point.Substring(E_Point.Length - 6)
                    lno2 = Type + Prj_Code + E_Point.Substring(E_Point.Length - 6) + S_Point.Substring(S_Point.Length - 6)

                    ' The rebuilt number is also kept in LineNo, and the forward row gets its
                    ' point codes in their own order.
                    strsql = "update Line set S_Point=?,E_Point=?,Lno=? where ID=" & FirstRowId
                    comm = New OleDb.OleDbCommand(strsql, conn1)
                    comm.Parameters.AddWithValue("?", S_Point)
                    comm.Parameters.AddWithValue("?", E_Point)
                    comm.Parameters.AddWithValue("?", If(LineNo, ""))
                    comm.ExecuteNonQuery()
                    ' The reverse row gets the two point codes exchanged and the mirrored number
                    ' lno2.
                    strsql = "update Line set S_Point=?,E_Point=?,Lno=? where ID=" & EndLineId
                    comm = New OleDb.OleDbCommand(strsql, conn1)
                    comm.Parameters.AddWithValue("?", E_Point)
                    comm.Parameters.AddWithValue("?", S_Point)
                    comm.Parameters.AddWithValue("?", If(lno2, ""))
                    comm.ExecuteNonQuery()

                End If
            End If

        End Sub
    End Class
End Class
