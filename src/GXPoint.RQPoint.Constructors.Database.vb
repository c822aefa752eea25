' Loads, creates, saves and deletes point records kept in an Access database through OleDb, along
' with the drop-down value lists and enums that the point's properties use. A point is either read
' from an existing Point row, or built from arguments that are defaulted and rounded and then
' inserted straight away. Insert and Update both work out a map sheet code from the coordinates
' and a symbol code from the gxdbm table in a second, configuration database. CurrentRow holds the
' row last read or saved, and Update compares against it, so it must be set first by the row
' constructor or by Insert. Update keeps the Line and ZB tables in step with the point's code,
' height and position.
Partial Public Class GXPoint
    Partial Public Class RQPoint

        ''' <summary>
        ''' Set by Update when the coordinates or height differ from CurrentRow. While it is True,
        ''' Update also rewrites the ZB row and the start or end coordinates of the attached Line
        ''' rows.
        ''' </summary>
        Public changeZB As Boolean = False

        ''' <summary>
        ''' Builds a point from an existing Point row and keeps that row as CurrentRow, which is the
        ''' baseline for a later Update. Text columns are read with ToString, so a DBNull becomes
        ''' "". Each number, date and enum conversion has its own Try, so a null or unparsable value
        ''' leaves that member at its default. A missing column or a failed ID read jumps to the
        ''' outer Catch, which shows the message and leaves the remaining members unset.
        ''' </summary>
        Public Sub New(ByVal dr As DataRow, ByVal dbSource As String)
            Me.dbSource = dbSource
            Me.CurrentRow = dr

            Try
                Me.RecordId = dr("ID")
                Me._pointCode = dr("dh").ToString
                Me.Type = dr("Type").ToString
                Me.Feature = dr("Feature").ToString
                Me.Subsid = dr("Subsid").ToString
                Me.Interface = dr("Interface").ToString
                Try
                    Me._xCoordinate = Convert.ToDouble(dr("X"))
                Catch
                End Try
                Try
                    Me._yCoordinate = Convert.ToDouble(dr("Y"))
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
                    ' Enum.Parse accepts either the member name or its numeric text, so rows
                    ' written by Insert and Update as names load back.
                    Me.status = [Enum].Parse(GetType(statusEnum), dr("status"))
                Catch
                End Try
                Try
                    Me.PointPosition = [Enum].Parse(GetType(PointPositionEnum), dr("PointPosition"))
                Catch
                End Try
                Me.Operator = dr("Operator").ToString
                Me.Note = dr("Note").ToString
                Me.SurfBldg = dr("SurfBldg").ToString
                Try
                    Me.WellDeep = Convert.ToDouble(dr("WellDeep"))
                Catch
                End Try
                Me.WellShape = dr("WellShape").ToString
                Me.WellMaterial = dr("WellMaterial").ToString
                Me.WellSize = dr("WellSize").ToString
                Me.Offset = dr("Offset").ToString
                Me.FeaMaterial = dr("FeaMaterial").ToString
                Me.Spec = dr("Spec").ToString
                Try
                    Me.DataSource = [Enum].Parse(GetType(DataSourceEnum), dr("DataSource").ToString)
                Catch
                End Try

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try


        End Sub

        ''' <summary>
        ''' Sets only the database path and writes nothing, for callers that fill the properties
        ''' themselves.
        ''' </summary>
        Public Sub New(ByVal dbSource As String)
            Me.dbSource = dbSource
        End Sub

        '有参数的构造函数
        Public Sub New(ByVal dbSource As String, ByVal dh As String, ByVal Type As String, ByVal x As Double, _
                       ByVal y As Double, ByVal h As Double, _
                       ByVal Prj_Name As String, ByVal Prj_No As String, _
                       ByVal Feature As String, ByVal Subsid As String, ByVal SurfBldg As String, ByVal Address As String, ByVal Belong As String, _
                       ByVal SUnit As String, ByVal [Operator] As String, ByVal MDate As Date, ByVal SDate As Date, _
                       ByVal Note As String, ByVal WellDeep As Double, ByVal WellShape As String, _
                       ByVal WellMaterial As String, ByVal WellSize As String, ByVal Offset As String, _
                       ByVal FeaMaterial As String, _
                       ByVal Spec As String, _
                       ByVal [Interface] As String)
            ' dbSource is stored before any early exit, so even a point that is left incomplete
            ' still knows its database.
            Me.dbSource = dbSource
            ' A Nothing code returns at once, leaving every other member at its default, and
            ' nothing is inserted.
            If dh Is Nothing Then Exit Sub
            Dim name As String = dh
            ' Adds the suffix again for as long as cfdh returns True for the candidate. For
            ' example, "J1" becomes "J1_重号" and then "J1_重号_重号" until a name is accepted.
            While cfdh(name, dbSource)
                name = name & "_重号"
            End While

            Me.管点预编点号 = name
            ' A zero X or Y ends construction here, before the remaining properties are set and
            ' before any insert.
            If x = 0 Then Exit Sub
            If y = 0 Then Exit Sub
            ' Rounds to three decimals. For example, 512345.67891 becomes 512345.679.
            Me.X坐标 = Math.Round(x, 3)
            Me.Y坐标 = Math.Round(y, 3)
            If Type Is Nothing Then Exit Sub
            Me.管线点类别 = Type
            If Not System.String.IsNullOrEmpty(Feature) Then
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

            ' A zero height counts as unknown and is replaced by 75. Any other height is rounded
            ' to three decimals.
            If h <> 0 Then
                Me.地面高程 = Math.Round(h, 3)
            Else
                Me.地面高程 = 75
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
            ' Date.MinValue marks a missing date. A missing burial date becomes 1 January 2010,
            ' and a missing survey date becomes the current time.
            If MDate <> Date.MinValue Then
                Me.埋设日期 = MDate
            Else
                Me.埋设日期 = New Date(2010, 1, 1)
            End If
            If SDate <> Date.MinValue Then
                Me.探测日期 = SDate
            Else
                Me.探测日期 = Date.Now
            End If

            ' Status, position and data source are always fixed here, whatever values the caller
            ' holds.
            Me.现状 = statusEnum.新建
            Me.位置 = PointPositionEnum.人行道
            Me.备注 = Note

            ' A non-zero depth is rounded to two decimals, so 1.456 becomes 1.46. Otherwise the
            ' depth defaults to 0.5, but only when Subsid contains 井 or 孔. If it contains neither,
            ' the depth is left unset.
            If WellDeep <> 0 Then
                Me.井底深 = Math.Round(WellDeep, 2)
            ElseIf Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔")) Then
                Me.井底深 = 0.5
            End If
            ' The three well-cover values below follow the same rule. A non-Nothing argument is
            ' used as given, even an empty one. A Nothing argument gets a default only when Subsid
            ' contains 井 or 孔.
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
            Me.管偏井的点号 = Offset
            Me.点特征材质 = FeaMaterial
            Me.配件规格 = Spec
            Me.接口方式 = [Interface]
            Me.DataSource = DataSourceEnum.探测

            ' Opens the point database with the ACE provider first and falls back to Jet 4.0. If
            ' both fail, the constructor returns quietly and no row is inserted.
            Dim conn1 As New OleDb.OleDbConnection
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

            '配置信息数据库
            Dim mdbPath As String = syspath & "\gxsystem\GXSJBZK_SZ.mdb"
            ' The configuration database supplies the gxdbm code table that Insert reads. If it
            ' cannot be opened, the point database is closed and nothing is inserted.
            Dim conn2 As New OleDb.OleDbConnection
            conn2.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & mdbPath
            Try
                conn2.Open()
            Catch
                conn2.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mdbPath
                Try
                    conn2.Open()
                Catch
                    conn1.Close()
                    Exit Sub
                End Try
            End Try
            ' The Finally closes both connections even when Insert throws. The exception still
            ' reaches the caller of the constructor. Errors from Close are swallowed so they
            ' cannot hide it.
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
        End Sub

        ''' <summary>
        ''' Doubles each single quote so a value can sit inside a quoted SQL literal. For example,
        ''' a'b becomes a''b. Nothing is returned unchanged, and concatenating Nothing into the SQL
        ''' text gives '' in the statement.
        ''' </summary>
        Private Shared Function SqlText(ByVal value As String) As String
            If value Is Nothing Then Return Nothing
            Return value.Replace("'", "''")
        End Function

        ''' <summary>
        ''' Writes the edited point back under its old code and carries the new code, height change
        ''' and coordinates into Line and ZB. Order matters: depth shifts by old code, then the
        ''' Point row, then the Line and ZB renames, then coordinates by new code.
        ''' </summary>
        Public Sub Update(ByVal conn1 As System.Data.OleDb.OleDbConnection, ByVal conn2 As System.Data.OleDb.OleDbConnection)
            Dim cmd As OleDb.OleDbCommand
            Dim sqlstr As String
            '点库设置
            Dim strSet As New System.Text.StringBuilder
            ' Every clause in the SET list ends with a comma. The Code clause, appended last, has
            ' none, so the list closes cleanly.
            strSet.Append("dh = '" & SqlText(Me._pointCode) & "',")
            strSet.Append("Type = '" & SqlText(Me.Type) & "',")
            strSet.Append("Feature = '" & SqlText(Me.Feature) & "',")
            strSet.Append("Subsid = '" & SqlText(Me.Subsid) & "',")
            ' A zero X, Y, height or well depth is left out of the SET list, so the stored column
            ' keeps its value.
            If Me._xCoordinate <> 0 Then
                strSet.Append("X = " & Me._xCoordinate & ",")
            End If
            If Me._yCoordinate <> 0 Then
                strSet.Append("Y = " & Me._yCoordinate & ",")
            End If
            If Me.High <> 0 Then
                strSet.Append("High = " & Me.High & ",")
            End If
            strSet.Append("Address = '" & SqlText(Me.Address) & "',")
            strSet.Append("Belong = '" & SqlText(Me.Belong) & "',")
            strSet.Append("SUnit = '" & SqlText(Me.SUnit) & "',")
            ' Dates keep their time of day and are written as invariant text.
            strSet.Append("MDate = " & If(Me.MDate = Date.MinValue, "Null", "'" & Me.MDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'") & ",")
            strSet.Append("SDate = " & If(Me.SDate = Date.MinValue, "Null", "'" & Me.SDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'") & ",")
            ' Enum members are written by name, which the row constructor's Enum.Parse reads back.
            strSet.Append("status = '" & Me.status.ToString & "',")
            strSet.Append("PointPosition = '" & Me.PointPosition.ToString & "',")
            strSet.Append("Operator = '" & SqlText(If(Me.Operator, "")) & "',")
            strSet.Append("[Note] = '" & SqlText(Me.Note) & "',")
            strSet.Append("SurfBldg = '" & SqlText(Me.SurfBldg) & "',")
            If Me.WellDeep <> 0 Then
                strSet.Append("WellDeep = " & Me.WellDeep & ",")
            End If

            strSet.Append("WellShape = '" & SqlText(Me.WellShape) & "',")
            strSet.Append("WellMaterial = '" & SqlText(Me.WellMaterial) & "',")
            strSet.Append("WellSize = '" & SqlText(Me.WellSize) & "',")
            strSet.Append("Offset = '" & SqlText(Me.Offset) & "',")
            strSet.Append("FeaMaterial = '" & SqlText(Me.FeaMaterial) & "',")
            strSet.Append("Spec = '" & SqlText(Me.Spec) & "',")
            strSet.Append("Interface = '" & SqlText(If(Me.Interface, "")) & "',")
            strSet.Append("DataSource = '" & Me.DataSource.ToString & "',")

            Dim sqlstr2, zbdm, dh1, Code, strFeature As String
            Dim oldX, oldY, oldH, Cz As Double
            ' Getdalei's result is stored as ZType. It is also the GXZL key for the code lookup
            ' below.
            Dim ZType As String = Getdalei(Type)
            strSet.Append("ZType = '" & SqlText(ZType) & "',")

            '根据坐标转换图幅编码
            Dim X1, Y1 As Integer
            zbdm = ""
            Try
                ' Map sheet code: X1 is (Y - 80000) divided by 500 and truncated, padded to
                ' three digits; Y1 is (X - 8000) the same way, padded to two. Y = 81234.6 and X =
                ' 9100.2 give 1234.6 / 500 -> 2 and 1100.2 / 500 -> 2, so "00202". Values below the
                ' offsets truncate toward zero or carry a minus sign, and an overflow leaves
                ' MapCode empty.
                X1 = Fix((_yCoordinate - 80000) / 500)
                Y1 = Fix((_xCoordinate - 8000) / 500)
                zbdm = X1.ToString("000") + Y1.ToString("00")
            Catch
            End Try
            strSet.Append("MapCode = '" & zbdm & "',")

            '根据类型及天正附属物获得线型编码
            Dim Linetype As OleDb.OleDbDataAdapter
            Dim gxbmtable As DataTable
            Code = ""
            strFeature = "直线点"
            '附属物不为空取附属物，附属物为0取点特征，点和特征都为空取直线点
            If Not SurfBldg = "" Then
                strFeature = SurfBldg
            ElseIf Not Subsid = "" Then
                strFeature = Subsid
            ElseIf Not String.IsNullOrEmpty(Feature) Then
                strFeature = Feature
            End If
            ' Only the first matching row's GXBM is used. If nothing matches, the 直线点 row for the
            ' same ZType is tried. If that is also missing, Code stays "".
            sqlstr2 = "select * from gxdbm where DTZFSW = '" & SqlText(strFeature) & "' and GXZL  ='" & SqlText(ZType) & "'"
            Linetype = New OleDb.OleDbDataAdapter(sqlstr2, conn2)
            gxbmtable = New DataTable()
            Linetype.Fill(gxbmtable)

            If gxbmtable.Rows.Count > 0 Then
                Code = gxbmtable.Rows(0)("GXBM")
            Else
                sqlstr2 = "select * from gxdbm where DTZFSW = '直线点' and GXZL  ='" & SqlText(ZType) & "'"
                Linetype = New OleDb.OleDbDataAdapter(sqlstr2, conn2)
                gxbmtable = New DataTable()
                Linetype.Fill(gxbmtable)
                If gxbmtable.Rows.Count > 0 Then
                    Code = gxbmtable.Rows(0)("GXBM")
                End If
            End If
            strSet.Append("Code = '" & SqlText(Code) & "'")

            ' Reads the stored values from CurrentRow, with DBNull read as 0. CurrentRow must
            ' already be set, or these reads fail before anything is written. dh1 is the code the
            ' rows are still stored under.
            oldX = If(IsDBNull(CurrentRow("X")), 0.0, Convert.ToDouble(CurrentRow("X")))
            oldY = If(IsDBNull(CurrentRow("Y")), 0.0, Convert.ToDouble(CurrentRow("Y")))
            oldH = If(IsDBNull(CurrentRow("High")), 0.0, Convert.ToDouble(CurrentRow("High")))
            dh1 = CurrentRow("dh").ToString
            ' Any difference in X, Y or height marks the point as moved. This includes a new value
            ' of zero, even though a zero is not written to Point.
            If Not _xCoordinate = oldX Or Not _yCoordinate = oldY Or Not High = oldH Then
                changeZB = True
            End If
            If changeZB Then
                Try
                Catch
                End Try
            End If
            ' Cz is new height minus old height and is added to bottom and crown elevations of
            ' attached lines: 10.50 changed to 10.20 gives -0.30.
            Cz = If(High <> 0, High - oldH, 0)
            '管线表管线和点表里原来的点号在Line表里如果在qdh位置，将高程和埋深一块修改
            sqlstr = "update line set startbottom= startbottom +  " & Cz & ",startcrow = startcrow  + " & Cz & " where qdh = '" & SqlText(dh1) & "'"
            cmd = New OleDb.OleDbCommand(sqlstr, conn1)
            cmd.ExecuteNonQuery()
            '管线表管线和点表里原来的点号在Line表里如果在zdh位置，将高程和埋深一块修改
            sqlstr = "update line set endbottom= endbottom  + " & Cz & ",endcrow =endcrow  + " & Cz & " where zdh = '" & SqlText(dh1) & "'"
            cmd = New OleDb.OleDbCommand(sqlstr, conn1)
            cmd.ExecuteNonQuery()

            '修改点表的点号
            sqlstr = "update Point set " & strSet.ToString & " where dh = '" & SqlText(dh1) & "'"
            cmd = New OleDb.OleDbCommand(sqlstr, conn1)
            cmd.ExecuteNonQuery()
            '修改管线图层里的点号
            sqlstr = "update Line set qdh ='" & SqlText(Me._pointCode) & "' where qdh = '" & SqlText(dh1) & "'"
            cmd = New OleDb.OleDbCommand(sqlstr, conn1)
            cmd.ExecuteNonQuery()
            sqlstr = "update Line set zdh ='" & SqlText(Me._pointCode) & "' where zdh = '" & SqlText(dh1) & "'"
            cmd = New OleDb.OleDbCommand(sqlstr, conn1)
            cmd.ExecuteNonQuery()
            sqlstr = "update Line set Gxbh =qdh + zdh where qdh = '" & SqlText(Me._pointCode) & "' or zdh = '" & SqlText(Me._pointCode) & "'"
            cmd = New OleDb.OleDbCommand(sqlstr, conn1)
            cmd.ExecuteNonQuery()
            ' ZB is renamed before its coordinates are written, because the coordinate update
            ' below selects ZB rows by the new code.
            sqlstr = "update ZB set DH ='" & SqlText(Me._pointCode) & "' where DH = '" & SqlText(dh1) & "'"
            cmd = New OleDb.OleDbCommand(sqlstr, conn1)
            cmd.ExecuteNonQuery()
            '修改坐标的点号，坐标和zbdm
            If changeZB Then
                ' A zero coordinate or height keeps the stored value, as in the Point row.
                Dim nx As Double = If(_xCoordinate <> 0, _xCoordinate, oldX)
                Dim ny As Double = If(_yCoordinate <> 0, _yCoordinate, oldY)
                Dim nh As Double = If(High <> 0, High, oldH)
                ' tfbh receives the same sheet code written to MapCode. If that code could not be
                ' computed, tfbh is set to "".
                sqlstr = "update ZB set X=" & nx & ",Y=" & ny & ",H=" & nh & ",tfbh='" & zbdm & "' where DH='" & SqlText(_pointCode) & "'"
                cmd = New OleDb.OleDbCommand(sqlstr, conn1)
                cmd.ExecuteNonQuery()
                sqlstr = "update Line set startx=" & nx & ",starty=" & ny & ",starth=" & nh & " where qdh='" & SqlText(_pointCode) & "'"

                cmd = New OleDb.OleDbCommand(sqlstr, conn1)
                cmd.ExecuteNonQuery()
                sqlstr = "update Line set endx=" & nx & ",endy=" & ny & ",endh=" & nh & " where zdh='" & SqlText(_pointCode) & "'"
                cmd = New OleDb.OleDbCommand(sqlstr, conn1)
                cmd.ExecuteNonQuery()
            End If
            ' The saved row is read back, so a later Update compares against it and finds it by
            ' its new code.
            Dim xltable As New DataTable()
            ' If several rows share the new code, the first one filled becomes CurrentRow. If none
            ' is found, the old row is kept.
            Dim ada As New OleDb.OleDbDataAdapter("select * from Point where dh = '" & SqlText(_pointCode) & "'", conn1)
            ada.Fill(xltable)
            If xltable.Rows.Count > 0 Then
                CurrentRow = xltable.Rows(0)
            End If

        End Sub
        ''' <summary>
        ''' Inserts the point into Point in the open conn1 and looks up its symbol code in conn2.
        ''' The column list and the value list are built in parallel, one pair per field, so their
        ''' order must stay matched when a column is added. Unlike Update, zero coordinates, height
        ''' and depth are written as they are.
        ''' </summary>
        Public Sub Insert(ByVal conn1 As System.Data.OleDb.OleDbConnection, ByVal conn2 As System.Data.OleDb.OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String)

            Dim strValue As New System.Text.StringBuilder
            Dim str1 As New System.Text.StringBuilder
            strValue.Append("'" & SqlText(Prj_Name) & "',")
            str1.Append("[Prj_Name],")
            strValue.Append("'" & SqlText(Prj_No) & "',")
            str1.Append("[Prj_No],")
            strValue.Append("'" & SqlText(_pointCode) & "',")
            str1.Append("[dh],")
            strValue.Append("'" & SqlText(Type) & "',")
            str1.Append("[Type],")
            ' ZType, MapCode and Code are derived the same way as in Update, so an inserted row
            ' and an updated row agree.
            Dim ZType As String = Getdalei(Type)
            strValue.Append("'" & SqlText(ZType) & "',")
            str1.Append("[ZType],")
            strValue.Append("'" & SqlText(Feature) & "',")
            str1.Append("[Feature],")
            strValue.Append("'" & SqlText(Subsid) & "',")
            str1.Append("[Subsid],")
            strValue.Append(_xCoordinate.ToString & ",")
            str1.Append("[X],")
            strValue.Append(_yCoordinate.ToString & ",")
            str1.Append("[Y],")
            strValue.Append(High.ToString & ",")
            str1.Append("[High],")
            strValue.Append("'" & SqlText(Address) & "',")
            str1.Append("[Address],")
            strValue.Append("'" & SqlText(Belong) & "',")
            str1.Append("[Belong],")
            strValue.Append("'" & SqlText(SUnit) & "',")
            str1.Append("[SUnit],")
            ' The dates and enums go through Convert.ToString, so the enums are stored by name.
            strValue.Append("'" & System.Convert.ToString(MDate) & "',")
            str1.Append("[MDate],")
            strValue.Append("'" & System.Convert.ToString(SDate) & "',")
            str1.Append("[SDate],")
            strValue.Append("'" & System.Convert.ToString(status) & "',")
            str1.Append("[status],")
            strValue.Append("'" & System.Convert.ToString(PointPosition) & "',")
            str1.Append("[PointPosition],")
            strValue.Append("'" & SqlText([Operator]) & "',")
            str1.Append("[Operator],")
            strValue.Append("'" & SqlText(Note) & "',")
            str1.Append("[Note],")
            strValue.Append("'" & SqlText(SurfBldg) & "',")
            str1.Append("[SurfBldg],")
            strValue.Append(WellDeep.ToString & ",")
            str1.Append("[WellDeep],")
            strValue.Append("'" & SqlText(WellShape) & "',")
            str1.Append("[WellShape],")
            strValue.Append("'" & SqlText(WellMaterial) & "',")
            str1.Append("[WellMaterial],")
            strValue.Append("'" & SqlText(WellSize) & "',")
            str1.Append("[WellSize],")
            strValue.Append("'" & SqlText(Offset) & "',")
            str1.Append("[Offset],")
            strValue.Append("'" & SqlText(FeaMaterial) & "',")
            str1.Append("[FeaMaterial],")
            strValue.Append("'" & SqlText(Spec) & "',")
            str1.Append("[Spec],")
            strValue.Append("'" & SqlText([Interface]) & "',")
            str1.Append("[Interface],")
            strValue.Append("'" & System.Convert.ToString(DataSource) & "',")
            str1.Append("[DataSource],")

            '根据坐标转换图幅编码
            Dim X1, Y1 As Integer
            Dim zbdm As String = ""
            Try
                ' Uses the same sheet-code arithmetic as Update. If the conversion overflows, the
                ' code is left empty.
                X1 = Fix((_yCoordinate - 80000) / 500)
                Y1 = Fix((_xCoordinate - 8000) / 500)
                zbdm = X1.ToString("000") + Y1.ToString("00")
            Catch
            End Try
            strValue.Append("'" & zbdm & "',")
            str1.Append("[MapCode],")

            Dim sqlstr, sqlstr2, Code, strFeature, Visibility As String
            '根据类型及天正附属物获得线型编码
            Dim Linetype As OleDb.OleDbDataAdapter
            Dim gxbmtable As DataTable
            Code = ""
            strFeature = "直线点"
            ' In VB, Nothing = "" is True, so a Nothing SurfBldg or Subsid is treated as empty
            ' when the lookup key is chosen.
            If Not SurfBldg = "" Then
                strFeature = SurfBldg
            ElseIf Not Subsid = "" Then
                strFeature = Subsid
            ElseIf Not String.IsNullOrEmpty(Feature) Then
                strFeature = Feature.ToString
            End If
            sqlstr2 = "select * from gxdbm where DTZFSW = '" & SqlText(strFeature) & "' and GXZL  ='" & SqlText(ZType) & "'"
            Linetype = New OleDb.OleDbDataAdapter(sqlstr2, conn2)
            gxbmtable = New DataTable()
            Linetype.Fill(gxbmtable)

            If gxbmtable.Rows.Count > 0 Then
                Code = gxbmtable.Rows(0)("GXBM")
            Else
                sqlstr2 = "select * from gxdbm where DTZFSW = '直线点' and GXZL  ='" & SqlText(ZType) & "'"
                Linetype = New OleDb.OleDbDataAdapter(sqlstr2, conn2)
                gxbmtable = New DataTable()
                Linetype.Fill(gxbmtable)
                If gxbmtable.Rows.Count > 0 Then
                    Code = gxbmtable.Rows(0)("GXBM")
                End If
            End If
            strValue.Append("'" & SqlText(Code) & "',")
            str1.Append("[Code],")
            '增加隐蔽属性
            '点特性：附属物为空，地面构筑物为空；是明显点（有显示）物，否则隐蔽物（无符号）
            Visibility = "隐蔽"
            ' A point counts as 明显 when it has a Subsid or a SurfBldg, and as 隐蔽 otherwise. In VB,
            ' Nothing = "" is True, so Nothing counts as empty here.
            If Not Subsid = "" Or Not SurfBldg = "" Then
                Visibility = "明显"
            End If
            strValue.Append("'" & Visibility & "',")
            str1.Append("[Visibility],")

            ' Removes the trailing comma from each list, which every append above leaves.
            strValue.Length -= 1
            str1.Length -= 1

            sqlstr = "insert into Point(" & str1.ToString & ") values(" & strValue.ToString & ")"
            Dim cmd As OleDb.OleDbCommand
            Dim xltable As DataTable
            cmd = New OleDb.OleDbCommand(sqlstr, conn1)
            cmd.ExecuteNonQuery()

            ' Reads the new row back by its code to set CurrentRow, so a later Update has a
            ' baseline and finds the row by dh.
            sqlstr = "select * from Point where dh = '" & SqlText(_pointCode) & "'"
            xltable = New DataTable()
            Dim ada As New OleDb.OleDbDataAdapter(sqlstr, conn1)
            ada.Fill(xltable)
            If xltable.Rows.Count > 0 Then
                CurrentRow = xltable.Rows(0)
            End If
        End Sub

        ''' <summary>
        ''' Deletes every Point row that carries the current code. Line and ZB rows that refer to it
        ''' are left as they are.
        ''' </summary>
        Public Sub deletePoint(ByVal conn1 As System.Data.OleDb.OleDbConnection)
            Dim cmd As System.Data.OleDb.OleDbCommand
            Dim sqlstr As String
            sqlstr = "delete  * from Point where dh = '" & SqlText(Me._pointCode) & "'"
            cmd = New OleDb.OleDbCommand(sqlstr, conn1)
            cmd.ExecuteNonQuery()
        End Sub

        ''' <summary>
        ''' Supplies the fixed type codes as the standard values a TypeConverter offers, such as the
        ''' entries of a property drop-down list.
        ''' </summary>
        Public Class RQ_Type
            Inherits StringArray
            Public Overrides Function [GetStandardValues](ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(New String(2) {"MQ", "YQ", "TQ"})

            End Function


        End Class

        ''' <summary>
        ''' Lists the point feature values offered for Feature. 直线点, the first entry, is also the
        ''' fallback key in the code lookup.
        ''' </summary>
        Public Class RQ_Feature
            Inherits StringArray
            Public Overrides Function [GetStandardValues](ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(New String(21) {"直线点", _
                    "拐点", "弯头", "交叉点", "三通", "四通", _
                                           "五通", "多通", "非普查区去向", "变径", _
                                           "变材点", "变坡点", "变深点", "转折点", _
                                           "起始点", "终止点", _
                                           "进出房点", "裸露点", "井边点", "偏心点", "管末", "出地点"})
            End Function
        End Class

        ''' <summary>
        ''' Lists the Subsid values. The entries containing 井 trigger the well-cover defaults in the
        ''' argument constructor.
        ''' </summary>
        Public Class RQ_Subsid
            Inherits StringArray
            Public Overrides Function [GetStandardValues](ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(New String(11) {"检修井", "阀门井", _
                    "未知井", "通风井", "阀门", "放散装置", "凝水缸", "盖堵", "镁块", "出入地", "预留口", "阀室"})
            End Function
        End Class
        ''' <summary>
        ''' Lists the SurfBldg values. A SurfBldg takes priority over Subsid and Feature as the
        ''' lookup key for Code.
        ''' </summary>
        Public Class RQ_SurfBldg
            Inherits StringArray
            Public Overrides Function [GetStandardValues](ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(New String(4) {"调压站", _
                    "储气柜", "调压箱", "计量站", "燃气柜"})
            End Function
        End Class
        ''' <summary>
        ''' Lists the joint methods offered for Interface.
        ''' </summary>
        Public Class RQ_Interface
            Inherits StringArray
            Public Overrides Function [GetStandardValues](ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(New String() {"焊接", "热熔", "法兰连接", "其它"})
            End Function
        End Class

        ''' <summary>
        ''' DataSourceEnum starts at 1, so a member that was never assigned holds 0. Zero has no
        ''' name, so ToString writes it as "0".
        ''' </summary>
        Public Enum DataSourceEnum As Integer
            探测 = 1
            施工图 = 2
            竣工图 = 3
            推测 = 4
        End Enum

        ''' <summary>
        ''' Numbering starts at 1, as in DataSourceEnum, so an unassigned position is 0 and is
        ''' written as "0".
        ''' </summary>
        Public Enum PointPositionEnum As Integer
            人行道 = 1
            车行道 = 2
            辅道 = 3
            绿化 = 4
            其它 = 5
        End Enum

        ''' <summary>
        ''' statusEnum starts at 0, so an unassigned status already reads as 新建, the value the
        ''' argument constructor sets.
        ''' </summary>
        Public Enum statusEnum As Integer
            新建 = 0
            改建 = 1
            扩建 = 2
            报废 = 3
        End Enum
    End Class

End Class
