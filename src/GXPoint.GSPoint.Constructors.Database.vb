' Reads, creates, updates, inserts and deletes pipe-point records in an Access database through
' OLE DB, and supplies the fixed drop-down lists for some point properties. The DataRow
' constructor copies a stored row into the object. The full constructor fills in defaults, opens
' the project database (conn1) and the code-standard database (conn2), and calls Insert. Insert
' and Update both derive ZType through Getdalei, build MapCode from the coordinates and look up
' Code in gxdbm on conn2, then re-read the Point row into DataRow. Update treats that DataRow as
' the stored state: it finds rows by the old number and carries number, height and coordinate
' changes into the Line and ZB tables.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Text

''' <summary>
''' 管线类
''' </summary>
Partial Public Class GXPoint

    '************************************************定义GSPoint类********************************************

    Partial Public Class GSPoint

        ''' <summary>
        ''' 坐标是否改变
        ''' </summary>
        Private changeZB As Boolean = False

        ''' <summary>
        ''' 初始化GSPoint类，给点添加属性
        ''' </summary>
        Public Sub New(ByVal dr As System.Data.DataRow, ByVal dbSource As String)
            ' DataRow is the only thing Update checks before doing any work, and it is the
            ' baseline Update compares against.
            Me.dbSource = dbSource
            Me.DataRow = dr
            ' The outer Try swallows any failure in a plain column read. A missing column stops
            ' the copy at that point, and every later member keeps its default with no error
            ' raised.
            Try
                ' CLng throws on DBNull or non-numeric text, and the outer Catch then skips every
                ' remaining field.
                _pointId = CLng(dr.Item("ID"))
                _pointNumber = dr.Item("dh").ToString
                Type = dr.Item("Type").ToString
                Feature = dr.Item("Feature").ToString
                Subsid = dr.Item("Subsid").ToString

                ' Each numeric, date and enum conversion has its own Try, so a null or unparseable
                ' cell leaves only that member unchanged and reading continues with the next
                ' column.
                Try
                    _coordX = Convert.ToDouble(dr.Item("X"))
                Catch

                End Try

                Try
                    _coordY = Convert.ToDouble(dr.Item("Y"))
                Catch

                End Try

                Try
                    High = Convert.ToDouble(dr.Item("High"))
                Catch

                End Try

                ' ToString on DBNull gives an empty string, so the text columns read here come out
                ' empty rather than Nothing.
                Address = dr.Item("Address").ToString
                Belong = dr.Item("Belong").ToString
                SUnit = dr.Item("SUnit").ToString

                Try
                    MDate = Convert.ToDateTime(dr.Item("MDate"))
                Catch

                End Try
                Try
                    SDate = Convert.ToDateTime(dr.Item("SDate"))
                Catch

                End Try
                Try
                    ' Enum.Parse accepts either a member name or numeric text. Insert and Update
                    ' store the integer value, so rows they wrote parse back through the numeric
                    ' form. CStr on a DBNull cell throws and is caught here.
                    status = [Enum].Parse(GetType(statusEnum), CStr(dr.Item("status")))
                Catch

                End Try
                Try
                    PointPosition = [Enum].Parse(GetType(PointPositionEnum), CStr(dr.Item("PointPosition")))
                Catch

                End Try
                [Operator] = dr.Item("Operator").ToString

                Note = dr.Item("Note").ToString
                SurfBldg = dr.Item("SurfBldg").ToString

                Try
                    WellDeep = Convert.ToDouble(dr.Item("WellDeep"))
                Catch

                End Try

                WellShape = dr.Item("WellShape").ToString
                WellMaterial = dr.Item("WellMaterial").ToString
                WellSize = dr.Item("WellSize").ToString
                Offset = dr.Item("Offset").ToString
                FeaMaterial = dr.Item("FeaMaterial").ToString
                Spec = dr.Item("Spec").ToString
                Model = dr.Item("Model").ToString
                [Interface] = dr.Item("Interface").ToString
                Try
                    ' A null cell becomes an empty string through ToString, Enum.Parse rejects it,
                    ' and DataSource keeps its prior value.
                    DataSource = [Enum].Parse(GetType(DataSourceEnum), dr.Item("DataSource").ToString)
                Catch
                End Try
            Catch

            End Try
        End Sub
        ''' <summary>
        ''' 初始化GSPoint类，给点添加属性
        ''' </summary>
        Public Sub New(ByVal dbSource As String)
            ' Only dbSource is set and DataRow stays Nothing, so Update does nothing on this
            ' object until Insert has run and re-read the row.
            Me.dbSource = dbSource
        End Sub
        ''' <summary>
        ''' 初始化GSPoint类，给点添加属性
        ''' </summary>
        Public Sub New(ByVal dbSource As String, ByVal dh As String, ByVal Type As String, _
                       ByVal x As Double, ByVal y As Double, ByVal h As Double, _
                       ByVal Prj_Name As String, ByVal Prj_No As String, _
                       ByVal Feature As String, ByVal Subsid As String, ByVal SurfBldg As String, _
                       ByVal Address As String, ByVal Belong As String, ByVal SUnit As String, ByVal [Operator] As String, _
                       ByVal MDate As DateTime, ByVal SDate As DateTime, ByVal Note As String, ByVal WellDeep As Double, ByVal WellShape As String, _
                       ByVal WellMaterial As String, ByVal WellSize As String, ByVal Offset As String, ByVal FeaMaterial As String, _
                       ByVal Spec As String, ByVal Model As String, ByVal [Interface] As String)


            ' A Nothing dh skips everything below, including the insert, and leaves an object with
            ' only dbSource set.
            Me.dbSource = dbSource
            If dh IsNot Nothing Then
                Dim dh1 As String = dh
                ' cfdh is called with the candidate number and the database path, and the suffix
                ' is appended for as long as it returns True. If both "J1" and "J1_重号" return
                ' True, the result is "J1_重号_重号".
                While cfdh(dh1, dbSource)
                    dh1 &= "_重号"
                End While
                Me.管点预编点号 = dh1

                ' A zero X, a zero Y or a Nothing Type ends the constructor before any database
                ' work, so such a point is never inserted and every later member keeps its
                ' default.
                If x <> 0 Then
                    X坐标 = Math.Round(x, 3)
                Else
                    Exit Sub
                End If

                If y <> 0 Then

                    Y坐标 = Math.Round(y, 3)
                Else
                    Exit Sub
                End If

                If Type IsNot Nothing Then
                    Me.管线点类别 = Type
                Else
                    Exit Sub
                End If
                ' Feature is tested with IsNullOrEmpty, so an empty string also gets the default.
                ' Subsid and SurfBldg below test only for Nothing and keep an empty string as
                ' given.
                If Not String.IsNullOrEmpty(Feature) Then
                    Me.点特征 = Feature
                Else
                    Me.点特征 = "直线点"
                End If
                If Subsid IsNot Nothing Then
                    Me.附属物 = Subsid
                Else
                    Me.附属物 = ""
                End If
                If SurfBldg IsNot Nothing Then
                    Me.地面构筑物 = SurfBldg
                Else
                    Me.地面构筑物 = ""
                End If

                ' A height of exactly 0 counts as missing and becomes 75, so a ground height of 0
                ' cannot be stored through this constructor.
                If h <> 0 Then
                    Me.地面高程 = Math.Round(h, 3)
                Else
                    Me.地面高程 = 75
                End If
                ' Address, Belong, SUnit and Operator treat both Nothing and "" as missing and
                ' store "无" instead.
                If Not String.IsNullOrEmpty(Address) Then
                    Me.道路名称 = Address
                Else
                    Me.道路名称 = "无"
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
                ' Comparing a Date with Nothing compares it against Date.MinValue, the value of an
                ' unset DateTime. A default MDate becomes 1 January 2010 and a default SDate
                ' becomes the current time.
                If MDate <> Nothing Then
                    Me.埋设日期 = MDate
                Else
                    Me.埋设日期 = New Date(2010, 1, 1)
                End If
                If SDate <> Nothing Then
                    Me.探测日期 = SDate
                Else
                    Me.探测日期 = Date.Now
                End If
                ' Status, position and data source are fixed here whatever arguments are passed.
                Me.现状 = statusEnum.新建

                Me.位置 = PointPositionEnum.人行道

                Me.备注 = Note
                ' For a Double, Nothing is 0, so a zero depth counts as missing. The fallback
                ' tests the object's Subsid property, not the parameter, and applies only when it
                ' contains 井 or 孔. For example, "检修井" with depth 0 gives 0.5, while "阀门" leaves
                ' the depth unset.
                If WellDeep <> Nothing Then
                    Me.井底深 = Math.Round(WellDeep, 2)
                Else
                    If Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") = True Or Me.Subsid.Contains("孔") = True) Then
                        Me.井底深 = 0.5
                    End If
                End If
                ' Shape, material and size follow the same rule: the default is used only when the
                ' argument is Nothing and Subsid contains 井 or 孔. An empty-string argument is kept
                ' as is.
                If WellShape IsNot Nothing Then
                    Me.井盖形状 = WellShape
                Else
                    If Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") = True Or Me.Subsid.Contains("孔") = True) Then
                        Me.井盖形状 = "圆形"
                    End If
                End If
                If WellMaterial IsNot Nothing Then
                    Me.井盖材质 = WellMaterial
                Else
                    If Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") = True Or Me.Subsid.Contains("孔") = True) Then
                        Me.井盖材质 = "铸铁"
                    End If
                End If
                If WellSize IsNot Nothing Then
                    Me.井盖尺寸 = WellSize
                Else
                    If Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") = True Or Me.Subsid.Contains("孔") = True) Then
                        Me.井盖尺寸 = "750"
                    End If
                End If
                Me.管偏井的点号 = Offset
                Me.点特征材质 = FeaMaterial
                Me.配件规格 = Spec
                Me.附属物类型 = Model
                Me.接口方式 = [Interface]
                Me.DataSource = DataSourceEnum.探测

                ' The ACE provider is tried first, then Jet. If neither opens, the constructor
                ' returns silently and no row is written.
                Dim conn1 As New OleDbConnection
                conn1.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
                Try
                    conn1.Open()
                Catch
                    conn1.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
                    Try
                        conn1.Open()
                    Catch

                        Exit Sub
                    End Try
                End Try

                ' This database, under syspath, is the one conn2 uses for the gxdbm code lookup
                ' inside Insert.
                Dim mdbPath As String = syspath & "\gxsystem\GXSJBZK_SZ.mdb" '数据库路径

                Dim conn2 As New OleDbConnection
                conn2.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & mdbPath
                Try
                    conn2.Open()
                Catch
                    conn2.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mdbPath
                    Try
                        conn2.Open()
                    Catch
                        ' If the code-standard database cannot be opened, conn1 is closed before
                        ' returning so it is not left open.
                        Try
                            conn1.Close()
                        Catch

                        End Try
                        Exit Sub
                    End Try
                End Try
                ' Finally closes both connections whether Insert succeeds, throws or returns early
                ' on a duplicate number. An exception from Insert still reaches the caller after
                ' the close.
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
        End Sub
        ''' <summary>
        ''' 在线更新
        ''' </summary>
        Public Sub Update(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection)

            ' The old number read from DataRow is the key for every WHERE clause below, so only a
            ' loaded or re-read point can be updated.
            If Me.DataRow IsNot Nothing Then
                ' builder holds the SET list and values holds its parameters. Each "?" must be
                ' added to values in the same order, because OLE DB binds parameters by position,
                ' and the old number is bound last for the WHERE clause.
                Dim builder As New StringBuilder
                Dim values As New List(Of String)
                builder.Append("dh = ?,")
                values.Add(Me._pointNumber)
                builder.Append("Type = ?,")
                values.Add(Me.Type)
                builder.Append("Feature = ?,")
                values.Add(If(Me.Feature, ""))
                builder.Append("Subsid = ?,")
                values.Add(Me.Subsid)
                ' X, Y, High and WellDeep are written inline and only when nonzero, so a zero
                ' leaves the stored value as it is instead of overwriting it with 0.
                If Me._coordX <> 0 Then
                    builder.Append("X = " & Me._coordX & ",")
                End If
                If Me._coordY <> 0 Then
                    builder.Append("Y = " & Me._coordY & ",")
                End If
                If Me.High <> 0 Then
                    builder.Append("High = " & Me.High & ",")
                End If
                builder.Append("Address = ?,")
                values.Add(Me.Address)
                builder.Append("Belong = ?,")
                values.Add(Me.Belong)
                builder.Append("SUnit = ?,")
                values.Add(Me.SUnit)
                ' Dates and enums are written as Insert writes them: the full date-time text and
                ' the enum's integer value. An empty date is written as Null.
                builder.Append("MDate = " & If(Me.MDate = Date.MinValue, "Null", "'" & Convert.ToString(Me.MDate) & "'") & ",")
                builder.Append("SDate = " & If(Me.SDate = Date.MinValue, "Null", "'" & Convert.ToString(Me.SDate) & "'") & ",")
                builder.Append("status = '" & Convert.ToString(CInt(Me.status)) & "',")
                builder.Append("PointPosition = '" & Convert.ToString(CInt(Me.PointPosition)) & "',")
                builder.Append("Operator = ?,")
                values.Add(If(Me.Operator, ""))
                builder.Append("[Note] = ?,")
                values.Add(Me.Note)
                builder.Append("SurfBldg = ?,")
                values.Add(Me.SurfBldg)
                If Me.WellDeep <> 0 Then
                    builder.Append("WellDeep = " & Me.WellDeep & ",")
                End If
                builder.Append("WellShape = ?,")
                values.Add(If(Me.WellShape, ""))
                builder.Append("WellMaterial = ?,")
                values.Add(Me.WellMaterial)
                builder.Append("WellSize = ?,")
                values.Add(Me.WellSize)
                builder.Append("Offset = ?,")
                values.Add(Me.Offset)
                builder.Append("FeaMaterial = ?,")
                values.Add(Me.FeaMaterial)
                builder.Append("Spec = ?,")
                values.Add(Me.Spec)
                builder.Append("Model = ?,")
                values.Add(Me.Model)
                '添加Interface
                builder.Append("Interface = ?,")
                values.Add(If(Me.Interface, ""))
                builder.Append("DataSource = '" & Convert.ToString(CInt(Me.DataSource)) & "',")

                '添加ZType
                Dim sql As String
                ' Getdalei turns Type into the value written to ZType, which is also used as GXZL
                ' in the Code lookup below.
                Dim zgxzl As String = Getdalei(Me.Type)
                builder.Append("ZType = ?,")
                values.Add(zgxzl)
                '添加MapCode图幅编号
                Dim MapCode As String = ""
                Try
                    ' Sheet index from 500-unit cells, truncated: Y 81234.6 gives Fix(1234.6 / 500)
                    ' = 2; X 9100.2 gives Fix(1100.2 / 500) = 2; MapCode is "002" & "02" =
                    ' "00202". Coordinates below the origin give a negative index with a minus
                    ' sign. If the calculation throws, MapCode stays empty.
                    Dim row As Integer = CInt(Fix((Me._coordY - 80000) / 500))
                    Dim col As Integer = CInt(Fix((Me._coordX - 8000) / 500))

                    MapCode = row.ToString("000") & col.ToString("00")

                Catch
                End Try
                builder.Append("MapCode = '" & MapCode & "',")
                '添加Code管线编码
                Dim Code As String = ""
                Dim GSPointCodeType As String = "直线点"
                ' VB's <> treats Nothing as equal to "", so a Nothing SurfBldg or Subsid falls
                ' through to the next candidate instead of throwing. The first nonempty of
                ' SurfBldg, Subsid and Feature is matched against DTZFSW; for example, SurfBldg ""
                ' with Subsid "阀门井" looks up "阀门井".
                If Me.SurfBldg <> "" Then
                    GSPointCodeType = Me.SurfBldg
                ElseIf Me.Subsid <> "" Then
                    GSPointCodeType = Me.Subsid.ToString
                ElseIf String.IsNullOrEmpty(Me.Feature) = False Then
                    GSPointCodeType = Me.Feature.ToString
                End If
                ' This query runs on conn2. If nothing matches, the lookup is retried with '直线点'
                ' for the same GXZL, and if that also finds nothing, Code stays empty.
                sql = "select * from gxdbm where DTZFSW = ? and GXZL  =?"
                Dim da1 As OleDbDataAdapter = New OleDbDataAdapter(sql, conn2)
                da1.SelectCommand.Parameters.AddWithValue("?", If(GSPointCodeType, ""))
                da1.SelectCommand.Parameters.AddWithValue("?", If(zgxzl, ""))
                Dim dt1 As New DataTable
                da1.Fill(dt1)
                If dt1.Rows.Count > 0 Then
                    Code = CType(dt1.Rows(0)("GXBM"), String)
                Else
                    sql = "select * from gxdbm where DTZFSW = '直线点' and GXZL  =?"
                    da1 = New OleDbDataAdapter(sql, conn2)
                    da1.SelectCommand.Parameters.AddWithValue("?", If(zgxzl, ""))
                    dt1 = New DataTable
                    da1.Fill(dt1)
                    If dt1.Rows.Count > 0 Then
                        Code = CType(dt1.Rows(0)("GXBM"), String)
                    End If

                End If
                builder.Append("Code = ?")
                values.Add(Code)

                ' Null cells in the stored row count as 0, so the comparisons and height
                ' difference below still work.
                Dim gtypeoldx As Double = If(Me.DataRow.IsNull("X"), 0, Convert.ToDouble(Me.DataRow.Item("X")))
                Dim gtypeoldy As Double = If(Me.DataRow.IsNull("Y"), 0, Convert.ToDouble(Me.DataRow.Item("Y")))
                Dim gtypeoldh As Double = If(Me.DataRow.IsNull("High"), 0, Convert.ToDouble(Me.DataRow.Item("High"))) '旧管点的高程
                Dim GtypeOldDh As String = Me.DataRow.Item("dh").ToString '旧管点的点号
                ' A zero X, Y or High keeps the stored value, as in the SET list above.
                Dim X1 As Double = If(Me._coordX <> 0, Me._coordX, gtypeoldx)
                Dim Y1 As Double = If(Me._coordY <> 0, Me._coordY, gtypeoldy)
                Dim H1 As Double = If(Me.High <> 0, Me.High, gtypeoldh)
                ' Compares against DataRow, which holds the values as loaded or re-read after
                ' Insert or Update, not against earlier edits of this object.
                If X1 <> gtypeoldx Or Y1 <> gtypeoldy Or H1 <> gtypeoldh Then
                    ' changeZB is only ever set to True in this code. Once set, later Update calls
                    ' on the same object also rewrite the ZB and Line coordinates, even when
                    ' nothing has moved.
                    changeZB = True
                End If

                ' When High is 0, H1 equals the stored height, so dxh is 0 and the line ends are
                ' not shifted.
                Dim dxh As Double = H1 - gtypeoldh '高差处理
                Dim sqlstr As String
                ' This runs before Line.qdh and Line.zdh are renamed, so it must still match on
                ' the old point number. dxh is new height minus old height: old 75.0 and new 74.6
                ' give -0.4, which is added to the start bottom and crown of every segment that
                ' starts here.
                sqlstr = "update line set startbottom= startbottom +  " & dxh & ",startcrow = startcrow  + " & dxh & " where qdh = ?"
                Dim comm As New OleDbCommand(sqlstr, conn1)
                comm.Parameters.AddWithValue("?", GtypeOldDh)
                comm.ExecuteNonQuery()
                sqlstr = "update line set endbottom= endbottom  + " & dxh & ",endcrow =endcrow  + " & dxh & " where zdh = ?"
                comm = New OleDbCommand(sqlstr, conn1)
                comm.Parameters.AddWithValue("?", GtypeOldDh)
                comm.ExecuteNonQuery()

                '更新Point表
                sqlstr = "update Point set " & builder.ToString & " where dh = ?"
                ' The Point row is found by the old number. Its SET list includes dh, so a renamed
                ' point gets its new number in this same statement.
                comm = New OleDbCommand(sqlstr, conn1)
                For Each value As String In values
                    comm.Parameters.AddWithValue("?", If(value, ""))
                Next
                comm.Parameters.AddWithValue("?", GtypeOldDh)
                comm.ExecuteNonQuery()
                '更新Line表
                sqlstr = "update Line set qdh =? where qdh = ?"
                ' Line ends and the ZB row are renamed from the old number to the new one. When
                ' the number has not changed, these statements rewrite the same values.
                comm = New OleDbCommand(sqlstr, conn1)
                comm.Parameters.AddWithValue("?", If(Me._pointNumber, ""))
                comm.Parameters.AddWithValue("?", GtypeOldDh)
                comm.ExecuteNonQuery()
                sqlstr = "update Line set zdh =? where zdh = ?"
                comm = New OleDbCommand(sqlstr, conn1)
                comm.Parameters.AddWithValue("?", If(Me._pointNumber, ""))
                comm.Parameters.AddWithValue("?", GtypeOldDh)
                comm.ExecuteNonQuery()
                sqlstr = "update ZB set DH =? where DH = ?"
                comm = New OleDbCommand(sqlstr, conn1)
                comm.Parameters.AddWithValue("?", If(Me._pointNumber, ""))
                comm.Parameters.AddWithValue("?", GtypeOldDh)
                comm.ExecuteNonQuery()

                ' Gxbh is rebuilt by joining the start and end numbers of every segment touching
                ' the point. It runs after the renames so that the new number is used.
                sqlstr = "update Line set Gxbh =qdh + zdh where qdh = ? or zdh = ?"
                comm = New OleDbCommand(sqlstr, conn1)
                comm.Parameters.AddWithValue("?", If(Me._pointNumber, ""))
                comm.Parameters.AddWithValue("?", If(Me._pointNumber, ""))
                comm.ExecuteNonQuery()
                ' These statements run after the renames, so they match on the new number. ZB also
                ' receives MapCode as tfbh.
                If changeZB = True Then
                    ' 同时修改ZB表、Line表坐标
                    sqlstr = "update ZB set X=" & X1 & ",Y=" & Y1 & ",H=" & H1 & ",tfbh='" & MapCode & "' where DH=?"
                    comm = New OleDbCommand(sqlstr, conn1)
                    comm.Parameters.AddWithValue("?", If(Me._pointNumber, ""))
                    comm.ExecuteNonQuery()
                    sqlstr = "update Line set startx=" & X1 & ",starty=" & Y1 & ",starth=" & H1 & " where qdh=?"

                    comm = New OleDbCommand(sqlstr, conn1)
                    comm.Parameters.AddWithValue("?", If(Me._pointNumber, ""))
                    comm.ExecuteNonQuery()
                    sqlstr = "update Line set endx=" & X1 & ",endy=" & Y1 & ",endh=" & H1 & " where zdh=?"
                    comm = New OleDbCommand(sqlstr, conn1)
                    comm.Parameters.AddWithValue("?", If(Me._pointNumber, ""))
                    comm.ExecuteNonQuery()
                    comm.ExecuteNonQuery()
                End If

                ' Re-reading by the new number refreshes DataRow, so the next Update compares
                ' against what is now stored. If no row is found, DataRow keeps the old row.
                sqlstr = "select * from Point where dh = ?"
                Dim dtNew As New DataTable
                da1 = New OleDbDataAdapter(sqlstr, conn1)
                da1.SelectCommand.Parameters.AddWithValue("?", If(Me._pointNumber, ""))
                da1.Fill(dtNew)
                If dtNew.Rows.Count > 0 Then
                    Me.DataRow = dtNew.Rows(0)
                End If

            End If
        End Sub
        ''' <summary>
        ''' 在线插入
        ''' </summary>
        Public Sub Insert(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String)
            '插入之前先检查是否重号
            If cfdh(_pointNumber, conn1) Then
                ' A number that cfdh reports as already used gets a message box and nothing is
                ' written. Unlike the full constructor, no suffix is added here.
                MsgBox("点号重复")
                Exit Sub
            End If
            ' builder collects the VALUES list and builder2 the column names, and each "?" adds
            ' one entry to values. All three must stay aligned whenever a column is added or
            ' removed.
            Dim builder As New StringBuilder
            Dim builder2 As New StringBuilder
            Dim values As New List(Of String)
            builder.Append("?,")
            values.Add(Prj_Name)
            builder2.Append("[Prj_Name],")
            builder.Append("?,")
            values.Add(Prj_No)
            builder2.Append("[Prj_No],")
            builder.Append("?,")
            values.Add(Me._pointNumber)
            builder2.Append("[dh],")
            builder.Append("?,")
            values.Add(Me.Type)
            builder2.Append("[Type],")
            '计算ZType
            Dim zgxzl As String = Getdalei(Me.Type)
            builder.Append("?,")
            values.Add(zgxzl)
            builder2.Append("[ZType],")
            builder.Append("?,")
            values.Add(If(Me.Feature, ""))
            builder2.Append("[Feature],")
            builder.Append("?,")
            values.Add(Me.Subsid)
            builder2.Append("[Subsid],")
            ' Numbers are written inline with ToString, zeros included, whereas Update skips zero
            ' values.
            builder.Append(Me._coordX.ToString & ",")
            builder2.Append("[X],")
            builder.Append(Me._coordY.ToString & ",")
            builder2.Append("[Y],")
            builder.Append(Me.High.ToString & ",")
            builder2.Append("[High],")
            builder.Append("?,")
            values.Add(Me.Address)
            builder2.Append("[Address],")
            builder.Append("?,")
            values.Add(Me.Belong)
            builder2.Append("[Belong],")
            builder.Append("?,")
            values.Add(Me.SUnit)
            builder2.Append("[SUnit],")
            ' An unset MDate or SDate is written as the text of Date.MinValue, whereas Update
            ' writes Null for it.
            builder.Append("'" & Convert.ToString(Me.MDate) & "',")
            builder2.Append("[MDate],")
            builder.Append("'" & Convert.ToString(Me.SDate) & "',")
            builder2.Append("[SDate],")
            builder.Append("'" & Convert.ToString(CInt(Me.status)) & "',")
            builder2.Append("[status],")
            builder.Append("'" & Convert.ToString(CInt(Me.PointPosition)) & "',")
            builder2.Append("[PointPosition],")
            builder.Append("?,")
            values.Add(Me.Operator)
            builder2.Append("[Operator],")
            builder.Append("?,")
            values.Add(Me.Note)
            builder2.Append("[Note],")
            builder.Append("?,")
            values.Add(Me.SurfBldg)
            builder2.Append("[SurfBldg],")
            builder.Append(Me.WellDeep.ToString & ",")
            builder2.Append("[WellDeep],")
            builder.Append("?,")
            values.Add(Me.WellShape)
            builder2.Append("[WellShape],")
            builder.Append("?,")
            values.Add(Me.WellMaterial)
            builder2.Append("[WellMaterial],")
            builder.Append("?,")
            values.Add(Me.WellSize)
            builder2.Append("[WellSize],")
            builder.Append("?,")
            values.Add(Me.Offset)
            builder2.Append("[Offset],")
            builder.Append("?,")
            values.Add(Me.FeaMaterial)
            builder2.Append("[FeaMaterial],")
            builder.Append("?,")
            values.Add(Me.Spec)
            builder2.Append("[Spec],")
            builder.Append("?,")
            values.Add(Me.Model)
            builder2.Append("[Model],")
            '添加Interface
            builder.Append("?,")
            values.Add(Me.Interface)
            builder2.Append("[Interface],")
            builder.Append("'" & Convert.ToString(CInt(Me.DataSource)) & "',")
            builder2.Append("[DataSource],")

            '添加MapCode图幅编号
            Dim MapCode As String = ""
            Try
                ' Fix truncates toward zero. Y 79800 gives Fix(-0.4) = 0, so it lands in row "000"
                ' together with Y 80000 to 80499; the same holds for X just below 8000.
                Dim row As Integer = CInt(Fix((Me._coordY - 80000) / 500))
                Dim col As Integer = CInt(Fix((Me._coordX - 8000) / 500))

                MapCode = row.ToString("000") & col.ToString("00")

            Catch
            End Try
            builder.Append("'" & MapCode & "',")
            builder2.Append("[MapCode],")

            '添加Code管线编码
            Dim Code As String = ""
            ' The code kind chosen here and the gxdbm lookup that follows match Update step for
            ' step, so a point saved again without changes keeps the same Code.
            Dim GSPointCodeType As String = "直线点"
            If Me.SurfBldg <> "" Then
                GSPointCodeType = Me.SurfBldg
            ElseIf Me.Subsid <> "" Then
                GSPointCodeType = Me.Subsid.ToString
            ElseIf String.IsNullOrEmpty(Me.Feature) = False Then
                GSPointCodeType = Me.Feature.ToString
            End If
            Dim sql As String = "select * from gxdbm where DTZFSW = ? and GXZL  =?"
            Dim da1 As OleDbDataAdapter = New OleDbDataAdapter(sql, conn2)
            da1.SelectCommand.Parameters.AddWithValue("?", If(GSPointCodeType, ""))
            da1.SelectCommand.Parameters.AddWithValue("?", If(zgxzl, ""))
            Dim dt1 As New DataTable
            da1.Fill(dt1)
            If dt1.Rows.Count > 0 Then
                Code = CType(dt1.Rows(0)("GXBM"), String)
            Else
                sql = "select * from gxdbm where DTZFSW = '直线点' and GXZL  =?"
                da1 = New OleDbDataAdapter(sql, conn2)
                da1.SelectCommand.Parameters.AddWithValue("?", If(zgxzl, ""))
                dt1 = New DataTable
                da1.Fill(dt1)
                If dt1.Rows.Count > 0 Then
                    Code = CType(dt1.Rows(0)("GXBM"), String)
                End If

            End If
            builder.Append("?,")
            values.Add(Code)
            builder2.Append("[Code],")
            ' Nothing compares equal to "", so a point whose Subsid and SurfBldg are both Nothing
            ' stays 隐蔽. Visibility is set only on insert; Update never writes it.
            Dim visibility As String = "隐蔽"
            If Me.Subsid <> "" Or Me.SurfBldg <> "" Then visibility = "明显"
            builder.Append("'" & visibility & "',")
            builder2.Append("[Visibility],")
            ' Every column appends a trailing comma, so exactly one surplus comma is removed from
            ' each list before the SQL is built.
            builder.Length -= 1
            builder2.Length -= 1


            Dim strSql As String = "insert into Point(" & builder2.ToString & ") values(" & builder.ToString & ")"
            Dim comm As New OleDbCommand(strSql, conn1)
            For Each value As String In values
                ' Nothing values are bound as empty strings, so parameterised text columns never
                ' receive Null from this method.
                comm.Parameters.AddWithValue("?", If(value, ""))
            Next
            comm.ExecuteNonQuery()


            ' Re-reading the inserted row sets DataRow, which is what lets a later Update work on
            ' this object.
            strSql = "select * from Point where dh = ?"
            Dim dt As New DataTable
            da1 = New OleDbDataAdapter(strSql, conn1)
            da1.SelectCommand.Parameters.AddWithValue("?", If(Me._pointNumber, ""))
            da1.Fill(dt)
            If dt.Rows.Count > 0 Then
                Me.DataRow = dt.Rows(0)
            End If


        End Sub
        ''' <summary>
        ''' 在线删除
        ''' </summary>
        Public Sub deletePoint(ByVal conn1 As OleDbConnection)

            '删除Point表点
            Dim sqlstr As String
            ' Only the Point row is deleted. Line and ZB rows that use this number are left as
            ' they are.
            sqlstr = "delete  * from Point where dh = ?"
            Dim comm As New OleDbCommand(sqlstr, conn1)
            comm.Parameters.AddWithValue("?", If(Me._pointNumber, ""))
            comm.ExecuteNonQuery()

        End Sub
        Public Class GS_Type
            Inherits StringArray
            Public Sub New()
            End Sub
            ''' <summary>
            ''' Returns the fixed list of type codes offered for the property; the context argument
            ''' is not used.
            ''' </summary>
            Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection

                Dim Stype() As String = {"JS", "ZS", "OS"}
                Return New StandardValuesCollection(Stype)
            End Function
        End Class
        Public Class GS_Feature
            Inherits StringArray
            Public Sub New()
            End Sub

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                ' The first entry, "直线点", is also the Feature default in the full constructor and
                ' the fallback kind in the Code lookup.
                Dim Stype() As String = {"直线点", "拐点", "弯头", "交叉点", "三通", "四通", "五通", "多通", "非普查区去向", "变径", "变材点", "变坡点", "变深点", "起始点", "终止点", "裸露点", "井边点", "偏心点"}
                Return New StandardValuesCollection(Stype)
            End Function
        End Class

        Public Class GS_Subsid
            Inherits StringArray
            Public Sub New()
            End Sub

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                ' The entries containing 井 are the values that trigger the well depth and cover
                ' defaults in the full constructor.
                Dim Stype() As String = {"检修井", "阀门井", "水表井", "消防井", "未知井", "通风井", "阀门", "水表", "消火栓", "排气阀", "排泥阀", "止回阀", "闸阀", "蝶阀", "水鹤", "流量计", "预留口", "蒙板", "进水口", "出水口", "伸缩器", "出地点", "入地点"}
                Return New StandardValuesCollection(Stype)
            End Function
        End Class

        Partial Public Class GS_SurfBldg
            Inherits StringArray
            Public Sub New()

            End Sub
        End Class
    End Class
End Class
