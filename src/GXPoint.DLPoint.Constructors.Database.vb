Option Strict Off
Imports System.Data.OleDb
Partial Public Class GXPoint

    Partial Public Class DLPoint

        ''' <summary>
        ''' Set to True by Update when the coordinates or height held in this object differ from
        ''' those in the stored row. Nothing in Update sets it back to False, so once set it stays
        ''' True for later Update calls on the same object.
        ''' </summary>
        Private changeZB As Boolean = False

        ''' <summary>
        ''' Loads a point from an existing Point row and keeps both the row and dbSource. Update
        ''' later reads the old dh, X, Y and High from that row, so the row must come from the same
        ''' table that Update writes to.
        ''' </summary>
        Public Sub New(ByVal dr As DataRow, ByVal dbSource As String)
            Me.dr = dr
            Me.dbSource = dbSource
            Try

                ' ID is read without its own Try, so a missing or unconvertible ID column jumps
                ' straight to the outer Catch, and no later member is filled.
                Me.id = dr("ID")

                ' Text columns go through ToString, so a DBNull value becomes an empty string
                ' instead of raising an error.
                Me.dh = dr("dh").ToString
                Me.Type = dr("Type").ToString
                Me.Feature = dr("Feature").ToString
                Me.Subsid = dr("Subsid").ToString
                ' Each numeric, date and enum column has its own empty Catch, so a DBNull or bad
                ' value leaves only that member at its default (0, Date.MinValue or the first enum
                ' value) and loading goes on.
                Try
                    Me.X = Convert.ToDouble(dr("X"))
                Catch
                End Try
                Try
                    Me.Y = Convert.ToDouble(dr("Y"))
                Catch
                End Try
                Try
                    Me.High = Convert.ToDouble(dr("High"))
                Catch
                End Try
                Me.Address = dr("Address").ToString
                Me.Belong = dr("Belong").ToString
                Me.SUnit = dr("SUnit").ToString

                Try
                    Me.MDate = Convert.ToDateTime(dr("MDate"))
                Catch
                End Try
                Try
                    Me.SDate = Convert.ToDateTime(dr("SDate"))
                Catch
                End Try
                Try
                    ' dr("status") is passed as an Object, which Option Strict Off allows. A
                    ' DBNull or a name that isn't in statusEnum throws and is swallowed here, so
                    ' status keeps its default.
                    Me.status = [Enum].Parse(GetType(statusEnum), dr("status"))
                Catch
                End Try
                Try
                    Me.PointPosition = [Enum].Parse(GetType(PointPositionEnum), dr("PointPosition"))
                Catch
                End Try
                Me.[Operator] = dr("Operator").ToString
                Me.Note = dr("Note").ToString
                Me.SurfBldg = dr("SurfBldg").ToString
                Try
                    Me.WellDeep = Convert.ToDouble(dr("WellDeep"))
                Catch
                End Try
                Me.WellShape = dr("WellShape").ToString
                Me.WellMaterial = dr("WellMaterial").ToString
                Me.WellSize = dr("WellSize").ToString
                Try
                    Me.LampNum = Convert.ToInt64(dr("LampNum"))
                Catch
                End Try
                Me.Offset = dr("Offset").ToString
                Me.FeaMaterial = dr("FeaMaterial").ToString
                Me.Model = dr("Model").ToString
                Try
                    Me.PoleHigh = Convert.ToDouble(dr("PoleHigh"))
                Catch
                End Try
                Try
                    Me.DataSource = [Enum].Parse(GetType(DataSourceEnum), dr("DataSource").ToString)
                Catch
                End Try
            Catch ex As Exception
                ' Only failures outside the inner Try blocks get here. The user sees the message,
                ' and the object keeps whatever members were set before the failure.
                MsgBox(ex.Message)
                Exit Sub
            End Try

        End Sub

        ''' <summary>
        ''' Stores only the database path. dr is left unset, and Update reads dr("X") and the other
        ''' stored columns, so this object needs a row before Update is called.
        ''' </summary>
        Public Sub New(ByVal dbSource As String)
            Me.dbSource = dbSource
        End Sub

        ''' <summary>
        ''' Builds a new point from raw values and fills in defaults. It then opens the point
        ''' database and the code-lookup database and inserts the row through Insert. A Nothing dh
        ''' does nothing beyond storing dbSource.
        ''' </summary>
        Public Sub New(ByVal dbSource As String, ByVal dh As String, ByVal Type As String, ByVal x As Double, ByVal y As Double, ByVal h As Double, ByVal Prj_Name As String, ByVal Prj_No As String, ByVal Feature As String, ByVal Subsid As String, ByVal SurfBldg As String, ByVal Address As String, ByVal Belong As String, ByVal SUnit As String, ByVal [Operator] As String, ByVal MDate As DateTime, ByVal SDate As DateTime, ByVal Note As String, ByVal WellDeep As Double, ByVal WellShape As String, ByVal WellMaterial As String, ByVal WellSize As String, ByVal Offset As String, ByVal FeaMaterial As String, ByVal Model As String, ByVal LampNum As Long, ByVal PoleHigh As Double)
            Me.dbSource = dbSource


            Dim conn1 As OleDb.OleDbConnection
            Dim conn2 As OleDb.OleDbConnection
            If Not dh Is Nothing Then
                Dim tempdh As String = dh
                ' The suffix "_重号" is added once more for each time cfdh returns True for the
                ' candidate. For example, "A1" becomes "A1_重号" and then "A1_重号_重号" until cfdh
                ' returns False.
                Do While cfdh(tempdh, dbSource)
                    tempdh = tempdh & "_重号"
                Loop
                Me.管点预编点号 = tempdh
                ' An x or y of exactly 0, or a Nothing Type, ends the constructor here. No
                ' connection is opened and no row is inserted, and later members keep their
                ' defaults.
                If x = 0 Then Exit Sub
                Me.X坐标 = Math.Round(x, 3)
                If y = 0 Then Exit Sub
                Me.Y坐标 = Math.Round(y, 3)
                If Type Is Nothing Then Exit Sub
                Me.管线点类别 = Type
                ' Feature, Address, Belong, SUnit and Operator treat both Nothing and "" as
                ' missing. Subsid and SurfBldg test only for Nothing, so an empty string passes
                ' through as it is.
                If Not String.IsNullOrEmpty(Feature) Then
                    Me.点特征 = Feature
                Else
                    Me.点特征 = "直线点"
                End If
                If Not Subsid Is Nothing Then
                    Me.附属物 = Subsid
                Else
                    Me.附属物 = ""
                End If
                If Not SurfBldg Is Nothing Then
                    Me.地面构筑物 = SurfBldg
                Else
                    Me.地面构筑物 = ""
                End If
                ' A height of exactly 0 is stored as 75. Any other height is rounded to three
                ' decimals, so 12.34567 becomes 12.346.
                If h = 0 Then
                    Me.地面高程 = 75
                Else
                    Me.地面高程 = Math.Round(h, 3)
                End If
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
                ' For a DateTime, Nothing is Date.MinValue. A date left at its default is
                ' therefore replaced: MDate by a fixed date literal, and SDate by the current
                ' time.
                If MDate <> Nothing Then
                    Me.埋设日期 = MDate
                Else
                    Me.埋设日期 = #1/1/2010#
                End If
                If SDate <> Nothing Then
                    Me.探测日期 = SDate
                Else
                    Me.探测日期 = Now
                End If
                ' Status and position are always set to these fixed values, because the
                ' constructor takes no arguments for them.
                Me.现状 = statusEnum.新建
                Me.位置 = PointPositionEnum.人行道
                Me.备注 = Note
                ' This fallback and the three below test Me.Subsid, not the Subsid argument. The
                ' well defaults apply only when Me.Subsid already holds "井" or "孔" at this point.
                If WellDeep <> 0 Then
                    Me.井底深 = Math.Round(WellDeep, 2)
                ElseIf Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔")) Then
                    Me.井底深 = 0.5
                End If
                ' A WellShape of "" counts as given and is kept. Only Nothing falls through to the
                ' "圆形" default.
                If Not WellShape Is Nothing Then
                    Me.井盖形状 = WellShape
                ElseIf Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔")) Then
                    Me.井盖形状 = "圆形"
                End If
                If Not WellMaterial Is Nothing Then
                    Me.井盖材质 = WellMaterial
                ElseIf Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔")) Then
                    Me.井盖材质 = "铸铁"
                End If
                If Not WellSize Is Nothing Then
                    Me.井盖尺寸 = WellSize
                ElseIf Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔")) Then
                    Me.井盖尺寸 = "750"
                End If

                ' These five members are copied as given, without defaults. Nothing strings become
                ' "" when Insert binds them as parameters.
                Me.管偏井的点号 = Offset
                Me.点特征材质 = FeaMaterial
                Me.附属物类型 = Model
                Me.灯头数 = LampNum
                Me.灯杆高度 = PoleHigh
                Me.DataSource = DataSourceEnum.探测


                ' The connection string is tried with the ACE provider first and then with Jet
                ' 4.0. If both fail, the constructor returns quietly and no row is inserted.
                conn1 = New OleDb.OleDbConnection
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

                ' The second database is found from syspath plus a fixed relative path. Insert
                ' reads its gxdbm table to choose the Code value.
                Dim gxdbmdbSource As String = syspath + "\gxsystem\GXSJBZK_SZ.mdb"
                conn2 = New OleDb.OleDbConnection
                conn2.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & gxdbmdbSource
                Try
                    conn2.Open()
                Catch
                    conn2.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & gxdbmdbSource
                    Try
                        conn2.Open()
                    Catch
                        ' conn1 is already open at this point, so it is closed before returning
                        ' when the lookup database can't be opened.
                        conn1.Close()
                        Exit Sub
                    End Try
                End Try

                ' The Finally closes both connections even if Insert throws. The exception still
                ' travels on to whoever called the constructor, and each Close has its own Try so
                ' a failing first Close can't skip the second.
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
        ''' Writes this object's members back to the Point row found by the dh stored in dr. It then
        ''' renames the point in Line and ZB, moves linked line depths and coordinates, and reloads
        ''' dr so the next call compares against the saved values.
        ''' </summary>
        Public Sub Update(ByVal conn1 As OleDb.OleDbConnection, ByVal conn2 As OleDb.OleDbConnection)

            Dim cmd As OleDb.OleDbCommand
            Dim sql As String
            Dim sql2 As String
            Dim oledb2 As OleDb.OleDbDataAdapter
            Dim dt As DataTable
            Dim Code As String
            Dim sbsql As New Text.StringBuilder
            Dim pars As New List(Of String)
            ' OleDb parameters are positional, so each "?" added to sbsql needs its value added to
            ' pars in the same order. Inserting a field between two others without its matching
            ' pars.Add would shift every later value onto the wrong column.
            sbsql.Append("dh = ?,")
            pars.Add(Me.dh)
            sbsql.Append("Type = ?,")
            pars.Add(Me.Type)
            sbsql.Append("Feature = ?,")
            pars.Add(Me.Feature)
            sbsql.Append("Subsid = ?,")
            pars.Add(Me.Subsid)
            ' Numeric columns are written inline and are skipped when their value is 0, so a zero
            ' leaves the stored value unchanged. There is no way to set X, Y, High, WellDeep,
            ' LampNum or PoleHigh back to 0 through this method.
            If X <> 0 Then
                sbsql.Append("X = " & Me.X & ",")
            End If
            If Me.Y <> 0 Then
                sbsql.Append("Y = " & Me.Y & ",")
            End If
            If Me.High <> 0 Then
                sbsql.Append("High = " & Me.High & ",")
            End If
            sbsql.Append("Address = ?,")
            pars.Add(Me.Address)
            sbsql.Append("Belong = ?,")
            pars.Add(Me.Belong)
            sbsql.Append("SUnit = ?,")
            pars.Add(Me.SUnit)
            ' A date at Date.MinValue is written as Null. Any other date is written as quoted
            ' invariant text, so 5 March 2021 at 14:00 becomes '2021-03-05 14:00:00' whatever the
            ' machine's culture.
            sbsql.Append("MDate = " & If(Me.MDate = Date.MinValue, "Null", "'" & Me.MDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'") & ",")
            sbsql.Append("SDate = " & If(Me.SDate = Date.MinValue, "Null", "'" & Me.SDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'") & ",")
            sbsql.Append("status = '" & Me.status.ToString & "',")
            sbsql.Append("PointPosition = '" & Me.PointPosition.ToString & "',")
            sbsql.Append("Operator = ?,")
            ' Operator is the only text field given a "" fallback here. The loop that binds all
            ' values also maps Nothing to "".
            pars.Add(If(Me.[Operator], ""))
            sbsql.Append("[Note] = ?,")
            pars.Add(Me.Note)
            sbsql.Append("SurfBldg = ?,")
            pars.Add(Me.SurfBldg)
            If WellDeep <> 0 Then
                sbsql.Append("WellDeep = " & Me.WellDeep & ",")
            End If
            sbsql.Append("WellShape = ?,")
            pars.Add(Me.WellShape)
            sbsql.Append("WellMaterial = ?,")
            pars.Add(Me.WellMaterial)
            sbsql.Append("WellSize = ?,")
            pars.Add(Me.WellSize)
            If Me.LampNum <> 0 Then
                sbsql.Append("LampNum = " & Me.LampNum & ",")
            End If
            sbsql.Append("Offset = ?,")
            pars.Add(Me.Offset)
            sbsql.Append("FeaMaterial = ?,")
            pars.Add(Me.FeaMaterial)
            sbsql.Append("Model = ?,")
            pars.Add(Me.Model)
            ' Enum members are written by their names, which matches how the row constructor reads
            ' them back with Enum.Parse.
            sbsql.Append("DataSource = '" & Me.DataSource.ToString & "',")
            If Me.PoleHigh <> 0 Then
                sbsql.Append("PoleHigh = " & Me.PoleHigh & ",")
            End If

            ' The Getdalei result is stored in ZType and also used as the GXZL key in the gxdbm
            ' lookup below.
            Dim dalei = Getdalei(Type)
            sbsql.Append("ZType = ?,")
            pars.Add(dalei)

            Dim tfbh As String = ""
            Try
                ' Fix truncates toward zero. For example, Y = 81250 gives 1250 / 500 = 2.5, so
                ' levelY = 2, and X = 9100 gives 2.2, so levelX = 2, which yields MapCode "00202".
                ' A value too large for Integer throws, which leaves tfbh empty.
                Dim levelY As Integer = Fix((Y - 80000) / 500)
                Dim levelX As Integer = Fix((X - 8000) / 500)
                tfbh = levelY.ToString("000") & levelX.ToString("00")
            Catch
            End Try
            sbsql.Append("MapCode = '" & tfbh & "',")

            Code = ""
            ' Lookup key priority is SurfBldg, then Subsid, then Feature, then "直线点". In VB a
            ' Nothing string equals "", so a Nothing SurfBldg or Subsid is skipped like an empty
            ' one.
            Dim guanxingfu As String = "直线点"
            If SurfBldg <> "" Then
                guanxingfu = SurfBldg
            ElseIf Subsid <> "" Then
                guanxingfu = Subsid
            Else
                If Not String.IsNullOrEmpty(Feature) Then
                    guanxingfu = Feature.ToString
                End If
            End If
            ' Only the first matching gxdbm row is used, and its GXBM becomes Code. If nothing
            ' matches, a second query retries with "直线点" for the same GXZL. If that also fails,
            ' Code stays "".
            sql2 = "select * from gxdbm where DTZFSW = ? and GXZL  =?"
            oledb2 = New OleDb.OleDbDataAdapter(sql2, conn2)
            oledb2.SelectCommand.Parameters.AddWithValue("?", If(guanxingfu, ""))
            oledb2.SelectCommand.Parameters.AddWithValue("?", If(dalei, ""))
            dt = New DataTable
            oledb2.Fill(dt)
            If dt.Rows.Count > 0 Then
                Code = dt.Rows(0).Item("GXBM")
            Else
                sql2 = "select * from gxdbm where DTZFSW = '" & "直线点" & "' and GXZL  =?"
                oledb2 = New OleDb.OleDbDataAdapter(sql2, conn2)
                oledb2.SelectCommand.Parameters.AddWithValue("?", If(dalei, ""))
                dt = New DataTable
                oledb2.Fill(dt)
                If dt.Rows.Count > 0 Then
                    Code = dt.Rows(0).Item("GXBM")
                End If
            End If
            ' This is the last entry and has no trailing comma, so it must stay at the end of the
            ' SET list. Any field added after it needs a comma placed before it.
            sbsql.Append("Code = ?")
            pars.Add(Code)

            'Update Line
            Dim odx As Double = If(IsDBNull(dr("X")), 0.0, Convert.ToDouble(dr("X")))
            ' The stored coordinates come from dr, which holds the row as loaded or as reloaded
            ' after the last Insert or Update. A DBNull value counts as 0.
            Dim ody As Double = If(IsDBNull(dr("Y")), 0.0, Convert.ToDouble(dr("Y")))
            Dim odh As Double = If(IsDBNull(dr("High")), 0.0, Convert.ToDouble(dr("High")))
            Dim dh1 = dr("dh").ToString
            ' Any difference in X, Y or High marks the coordinates as changed. This includes a
            ' member that is 0 while the stored value isn't, even though the zero is not written
            ' to Point.
            If X = odx And Y = ody And High = odh Then
            Else
                Me.changeZB = True
            End If
            If Me.changeZB Then

                Try

                Catch

                End Try


            End If
            Dim dif As Double = 0
            ' dif is the change in height, and it is 0 when High is 0. For example, an old height
            ' of 10.0 and a new one of 10.5 add 0.5 to the start values of lines that begin at
            ' this point and to the end values of lines that end here.
            dif = If(High <> 0, High - odh, 0)
            ' The line updates match on dh1, the old number, so they must run before qdh and zdh
            ' are renamed below.
            sql = "update line set startbottom= startbottom +  " & dif & ",startcrow = startcrow  + " & dif & " where qdh = ?"
            cmd = New OleDb.OleDbCommand(sql, conn1)
            cmd.Parameters.AddWithValue("?", dh1)
            cmd.ExecuteNonQuery()
            sql = "update line set endbottom= endbottom  + " & dif & ",endcrow =endcrow  + " & dif & " where zdh = ?"
            cmd = New OleDb.OleDbCommand(sql, conn1)
            cmd.Parameters.AddWithValue("?", dh1)
            cmd.ExecuteNonQuery()

            ' dh1 is appended last because the WHERE placeholder follows every SET placeholder.
            ' The row is found by its old number even when Me.dh holds a new one.
            sql = "update Point set " & sbsql.ToString & " where dh = ?"
            pars.Add(dh1)
            cmd = New OleDb.OleDbCommand(sql, conn1)
            For Each value As String In pars
                cmd.Parameters.AddWithValue("?", If(value, ""))
            Next
            cmd.ExecuteNonQuery()
            ' These statements carry a change of point number from the old value dh1 to Me.dh in
            ' every line endpoint and in ZB. When dh is unchanged they rewrite the same values.
            sql = "update Line set qdh =? where qdh = ?"
            cmd = New OleDb.OleDbCommand(sql, conn1)
            cmd.Parameters.AddWithValue("?", If(dh, ""))
            cmd.Parameters.AddWithValue("?", dh1)
            cmd.ExecuteNonQuery()
            sql = "update Line set zdh =? where zdh = ?"
            cmd = New OleDb.OleDbCommand(sql, conn1)
            cmd.Parameters.AddWithValue("?", If(dh, ""))
            cmd.Parameters.AddWithValue("?", dh1)
            cmd.ExecuteNonQuery()
            ' Gxbh is rebuilt from the two endpoint numbers for every line touching the point
            ' after the rename. For example, qdh "A1" and zdh "A2" give "A1A2".
            sql = "update Line set Gxbh =qdh + zdh where qdh = ? or zdh = ?"
            cmd = New OleDb.OleDbCommand(sql, conn1)
            cmd.Parameters.AddWithValue("?", If(dh, ""))
            cmd.Parameters.AddWithValue("?", If(dh, ""))
            cmd.ExecuteNonQuery()
            sql = "update ZB set DH =? where DH = ?"
            cmd = New OleDb.OleDbCommand(sql, conn1)
            cmd.Parameters.AddWithValue("?", If(dh, ""))
            cmd.Parameters.AddWithValue("?", dh1)
            cmd.ExecuteNonQuery()

            If Me.changeZB Then
                ' A zero member falls back to the stored value, so ZB and the line endpoints get
                ' the same coordinates that Point keeps. These statements match on the new dh
                ' because the rename has already run.
                Dim nx As Double = If(X <> 0, X, odx)
                Dim ny As Double = If(Y <> 0, Y, ody)
                Dim nh As Double = If(High <> 0, High, odh)
                sql = "update ZB set X=" & nx & ",Y=" & ny & ",H=" & nh & ",tfbh='" & tfbh & "' where DH=?"
                cmd = New OleDb.OleDbCommand(sql, conn1)
                cmd.Parameters.AddWithValue("?", If(dh, ""))
                cmd.ExecuteNonQuery()

                sql = "update Line set startx=" & nx & ",starty=" & ny & ",starth=" & nh & " where qdh=?"
                cmd = New OleDb.OleDbCommand(sql, conn1)
                cmd.Parameters.AddWithValue("?", If(dh, ""))
                cmd.ExecuteNonQuery()
                sql = "update Line set endx=" & nx & ",endy=" & ny & ",endh=" & nh & " where zdh=?"
                cmd = New OleDb.OleDbCommand(sql, conn1)
                cmd.Parameters.AddWithValue("?", If(dh, ""))
                cmd.ExecuteNonQuery()
            End If

            ' Reloading dr makes the saved values the baseline for the next Update. If no row has
            ' the new dh, dr keeps the old row.
            dt = New DataTable
            Dim oledba As New OleDb.OleDbDataAdapter("select * from Point where dh = ?", conn1)
            oledba.SelectCommand.Parameters.AddWithValue("?", If(dh, ""))
            oledba.Fill(dt)
            If dt.Rows.Count > 0 Then
                dr = dt.Rows(0)
            End If
        End Sub

        ''' <summary>
        ''' Inserts this point into Point on conn1 and fills Code from gxdbm on conn2. It then
        ''' reloads dr from the new row, which Update needs to find the point and compare its
        ''' coordinates.
        ''' </summary>
        Public Sub Insert(ByVal conn1 As OleDb.OleDbConnection, ByVal conn2 As OleDb.OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String)
            Dim cmd As OleDb.OleDbCommand
            Dim sql As String
            Dim sql2 As String
            Dim oledb2 As OleDb.OleDbDataAdapter
            Dim str As String
            Dim dt As DataTable
            Dim Code As String
            Dim sbValu As New Text.StringBuilder
            Dim sbFild As New Text.StringBuilder
            Dim pars As New List(Of String)
            ' Column names go into sbFild and values into sbValu in the same order. Text values
            ' are bound as "?" parameters from pars in order, and numbers, dates and enums are
            ' written inline.
            sbValu.Append("?,")
            pars.Add(Prj_Name)
            sbFild.Append("[Prj_Name],")
            sbValu.Append("?,")
            pars.Add(Prj_No)
            sbFild.Append("[Prj_No],")
            sbValu.Append("?,")
            pars.Add(Me.dh)
            sbFild.Append("[dh],")
            sbValu.Append("?,")
            pars.Add(Me.Type)
            sbFild.Append("[Type],")

            Dim dalei = Getdalei(Type)
            sbValu.Append("?,")
            pars.Add(dalei)
            sbFild.Append("[ZType],")

            sbValu.Append("?,")
            pars.Add(Me.Feature)
            sbFild.Append("[Feature],")
            sbValu.Append("?,")
            pars.Add(Me.Subsid)
            sbFild.Append("[Subsid],")
            ' Zero values are written as they are here, unlike in Update, where zeros are skipped.
            sbValu.Append(Me.X.ToString & ",")
            sbFild.Append("[X],")
            sbValu.Append(Me.Y.ToString & ",")
            sbFild.Append("[Y],")
            sbValu.Append(Me.High.ToString & ",")
            sbFild.Append("[High],")
            sbValu.Append("?,")
            pars.Add(Me.Address)
            sbFild.Append("[Address],")
            sbValu.Append("?,")
            pars.Add(Me.Belong)
            sbFild.Append("[Belong],")
            sbValu.Append("?,")
            pars.Add(Me.SUnit)
            sbFild.Append("[SUnit],")
            ' Dates are written with Convert.ToString, so their text follows the current culture's
            ' format. Update uses a fixed invariant pattern instead.
            sbValu.Append("'" & Convert.ToString(Me.MDate) & "',")
            sbFild.Append("[MDate],")
            sbValu.Append("'" & Convert.ToString(Me.SDate) & "',")
            sbFild.Append("[SDate],")
            sbValu.Append("'" & Convert.ToString(Me.status) & "',")
            sbFild.Append("[status],")
            sbValu.Append("'" & Convert.ToString(Me.PointPosition) & "',")
            sbFild.Append("[PointPosition],")
            sbValu.Append("?,")
            pars.Add(Me.[Operator])
            sbFild.Append("[Operator],")
            sbValu.Append("?,")
            pars.Add(Me.Note)
            sbFild.Append("[Note],")
            sbValu.Append("?,")
            pars.Add(Me.SurfBldg)
            sbFild.Append("[SurfBldg],")
            sbValu.Append(Me.WellDeep.ToString & ",")
            sbFild.Append("[WellDeep],")
            sbValu.Append("?,")
            pars.Add(Me.WellShape)
            sbFild.Append("[WellShape],")
            sbValu.Append("?,")
            pars.Add(Me.WellMaterial)
            sbFild.Append("[WellMaterial],")
            sbValu.Append("?,")
            pars.Add(Me.WellSize)
            sbFild.Append("[WellSize],")
            sbValu.Append(Me.LampNum & ",")
            sbFild.Append("[LampNum],")
            sbValu.Append("?,")
            pars.Add(Me.Offset)
            sbFild.Append("[Offset],")
            sbValu.Append("?,")
            pars.Add(Me.FeaMaterial)
            sbFild.Append("[FeaMaterial],")
            sbValu.Append("?,")
            pars.Add(Me.Model)
            sbFild.Append("[Model],")
            sbValu.Append(Me.PoleHigh & ",")
            sbFild.Append("[PoleHigh],")
            sbValu.Append("'" & Convert.ToString(Me.DataSource) & "',")
            sbFild.Append("[DataSource],")
            ' The MapCode and Code steps repeat those in Update, so both methods give the same
            ' values for the same X, Y, type and features.
            Dim tfbh As String = ""
            Try
                Dim levelY As Integer = Fix((Y - 80000) / 500)
                Dim levelX As Integer = Fix((X - 8000) / 500)
                tfbh = levelY.ToString("000") & levelX.ToString("00")
            Catch
            End Try
            sbValu.Append("'" & tfbh & "',")
            sbFild.Append("[MapCode],")
            Code = ""
            Dim guanxingfu As String = "直线点"
            If SurfBldg <> "" Then
                guanxingfu = SurfBldg
            ElseIf Subsid <> "" Then
                guanxingfu = Subsid
            Else
                If Not String.IsNullOrEmpty(Feature) Then
                    guanxingfu = Feature.ToString
                End If
            End If
            sql2 = "select * from gxdbm where DTZFSW = ? and GXZL  =?"
            oledb2 = New OleDb.OleDbDataAdapter(sql2, conn2)
            oledb2.SelectCommand.Parameters.AddWithValue("?", If(guanxingfu, ""))
            oledb2.SelectCommand.Parameters.AddWithValue("?", If(dalei, ""))
            dt = New DataTable
            oledb2.Fill(dt)
            If dt.Rows.Count > 0 Then
                Code = dt.Rows(0).Item("GXBM")
            Else
                sql2 = "select * from gxdbm where DTZFSW = '" & "直线点" & "' and GXZL  =?"
                oledb2 = New OleDb.OleDbDataAdapter(sql2, conn2)
                oledb2.SelectCommand.Parameters.AddWithValue("?", If(dalei, ""))
                dt = New DataTable
                oledb2.Fill(dt)
                If dt.Rows.Count > 0 Then
                    Code = dt.Rows(0).Item("GXBM")
                End If
            End If
            sbValu.Append("?,")
            pars.Add(Code)
            sbFild.Append("[Code],")

            ' The point is stored as "明显" when Subsid or SurfBldg has text, and as "隐蔽" otherwise.
            ' A Nothing value counts as empty.
            Dim Visibility As String = "隐蔽"
            If Not Subsid = "" Or Not SurfBldg = "" Then
                Visibility = "明显"
            End If
            sbValu.Append("'" & Visibility & "',")
            sbFild.Append("[Visibility],")

            ' Each builder ends with a comma after its last entry. Trimming one character from
            ' each closes both lists.
            sbValu.Length -= 1
            sbFild.Length -= 1

            sql = "insert into Point(" & sbFild.ToString & ")" & " values(" & sbValu.ToString & ")"
            cmd = New OleDb.OleDbCommand(sql, conn1)
            ' Every value in pars is a String, and a Nothing value is bound as "".
            For Each value As String In pars
                cmd.Parameters.AddWithValue("?", If(value, ""))
            Next
            cmd.ExecuteNonQuery()

            ' The new row is found again by dh. If several rows share that dh, dr takes the first
            ' one returned.
            str = "select * from Point where dh = ?"
            dt = New DataTable
            Dim oledba As New OleDb.OleDbDataAdapter(str, conn1)
            oledba.SelectCommand.Parameters.AddWithValue("?", If(dh, ""))
            oledba.Fill(dt)
            If dt.Rows.Count > 0 Then
                dr = dt.Rows(0)
            End If
        End Sub

        'Delete Point
        Public Sub deletePoint(ByVal conn1 As OleDb.OleDbConnection)
            ' Removes only the Point rows whose dh equals this object's dh, with "" used when dh
            ' is Nothing. Line and ZB rows that refer to the point are not touched here.
            Dim cmd As OleDb.OleDbCommand
            Dim sql As String
            sql = "delete  * from Point where dh = ?"
            cmd = New OleDb.OleDbCommand(sql, conn1)
            cmd.Parameters.AddWithValue("?", If(dh, ""))
            cmd.ExecuteNonQuery()
        End Sub


        ''' <summary>
        ''' Provides a fixed list of type codes as the standard values offered to a designer or
        ''' property grid through the TypeConverter mechanism.
        ''' </summary>
        Public Class DL_Type
            Inherits StringArray

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                ' A new array is built on each call, so changes to the returned collection don't
                ' carry over to later calls.
                Dim LineTypes() As String = {"GD", "SD", "FD", "LD", "ZX"}
                ' Return values as StandardValuesCollection
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(LineTypes)
            End Function
        End Class

        ''' <summary>
        ''' Provides the fixed set of feature names. Its first entry matches the "直线点" default used
        ''' by the constructor and by the gxdbm lookup fallback.
        ''' </summary>
        Public Class DL_Feature
            Inherits StringArray

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                ' Values added here become choices in the editor. Code lookup still depends on a
                ' matching DTZFSW row in gxdbm, and without one it falls back to "直线点".
                Dim LineFeatures() As String = {"直线点", "拐点", "弯头", "交叉点", "分支点", "非普查区去向", "变材点", "变坡点", "变深点", "起始点", "终止点", "进出房点", "裸露点", "井边点", "偏心点", "电缆接头", "电缆盘留点", "转折点"}
                ' Return values as StandardValuesCollection
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(LineFeatures)
            End Function
        End Class

        Partial Public Class DL_Subsid
            Inherits StringArray

        End Class

    End Class
End Class
