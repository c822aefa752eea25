' Persists pipeline points to an OLE DB database and describes their editable properties for a
' property grid. TXPoint's Update and Insert build parameterized SQL from the point's values, look
' up a pipeline code in the gxdbm table over a second connection, and derive a map-sheet code from
' the coordinates. Update also carries a renamed or moved point through the Line and ZB tables.
' Both methods end by reloading the saved Point row into CurrentRow, and Update later reads the
' stored code, coordinates and height from it, so a point must be inserted or loaded before it is
' updated. The nested converter classes supply fixed drop-down lists. RQPoint wraps its private
' fields in ordered, categorized properties whose setters store the value directly, except the
' point code, which is rejected when cfdh reports a duplicate.
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Drawing.Design
Imports PipelineTools.PropertyOrdering

Partial Public Class GXPoint
    Partial Public Class TXPoint

#Region "私有属性"
#End Region

        ''' <summary>
        ''' Supplies the fixed list of point-type codes through the TypeConverter standard-values
        ''' hook, building a new array on every call.
        ''' </summary>
        Class TX_Type
            Inherits StringArray
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim names() As String = {"DX", "YD", "LT", "TV", "GB", "EX", "JX", "JT", "KX", "SZ", "QT"}
                Return New StandardValuesCollection(names)
            End Function
        End Class
        ''' <summary>
        ''' Lists the point-feature values offered for selection. Update and Insert use Feature as
        ''' the gxdbm lookup key only when Subsid and SurfBldg are both empty.
        ''' </summary>
        Class TX_Feature
            Inherits StringArray
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim names() As String = {"直线点", "拐点", "弯头", _
                                         "交叉点", "分支点", "非普查区去向", _
                                         "变材点", "变坡点", "变深点", _
                                         "起始点", _
                                         "终止点", _
                                         "进出房点", "裸露点", _
                                         "井边点", "偏心点", "断头", "引上点"}
                Return New StandardValuesCollection(names)
            End Function
        End Class
        ''' <summary>
        ''' Lists ancillary-facility values. In Update and Insert a non-empty Subsid outranks
        ''' Feature as the lookup key, and in Insert it makes the point's Visibility 明显.
        ''' </summary>
        Class TX_Subsid
            Inherits StringArray
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

                Dim names() As String = _
                {"人孔井", "手孔井", "未知井", _
                "通风井", "分线箱", "接线箱", _
                "杆上交接箱", "电话亭", "单车控制箱", _
                "监视器", "电杆", "喇叭", _
                "预留口", "出入地", "杆上交接箱", _
                 "信号灯", "红绿灯"}
                Return New StandardValuesCollection(names)
            End Function
        End Class

        ''' <summary>
        ''' Lists surface-structure values. A non-empty SurfBldg is the first choice for the gxdbm
        ''' lookup key in Update and Insert, and it also sets Visibility to 明显 on insert.
        ''' </summary>
        Class TX_SurfBldg
            Inherits StringArray
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim names() As String = _
                {"变电站", "机楼", "差转台", _
                "发射塔", "放大器", "交换站", _
                "控制室"}
                Return New StandardValuesCollection(names)
            End Function
        End Class

        ''' <summary>
        ''' 数据来源： 1探测  2施工图  3竣工图  4推测
        ''' </summary>
        Public Enum DataSourceEnum
            探测 = 1
            施工图 = 2
            竣工图 = 3
            推测 = 4
        End Enum
        ''' <summary>
        ''' Values start at 1, so a field of this type left at its default holds 0, which is no
        ''' member. ToString then yields "0", and that digit text is what Update and Insert store.
        ''' </summary>
        Public Enum PointPositionEnum
            人行道 = 1
            车行道 = 2
            辅道 = 3
            绿化 = 4
            其它 = 5
        End Enum
        ''' <summary>
        ''' Unlike the other two enums this one starts at 0, so a default status is 新建 and is
        ''' written as that name.
        ''' </summary>
        Public Enum statusEnum
            新建 = 0
            改建 = 1
            扩建 = 2
            报废 = 3
        End Enum

        ''' <summary>
        ''' 添加SQL参数，返回参数占位符
        ''' </summary>
        Private Shared Function AddSqlParam(ByVal pars As List(Of OleDbParameter), ByVal value As String) As String
            ' OLE DB binds ? placeholders by position, not by the @p name, so the list order must
            ' equal the order in which the returned ? appears in the command text. A Nothing value
            ' is stored as an empty string, so this helper never sends DBNull.
            pars.Add(New OleDbParameter("@p" + pars.Count.ToString, If(value, "")))
            Return "?"
        End Function

        ''' <summary>
        ''' 修正线条
        ''' </summary>
        Public Sub Update(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection)
            ' Builds the SET clause for this point, looks up its pipeline code, shifts the heights
            ' of connected lines, rewrites the Point row, renames references in Line and ZB,
            ' rewrites coordinates when the point moved, and then reloads CurrentRow. conn1
            ' carries every read and write of Point, Line and ZB, while conn2 is used only for the
            ' gxdbm lookup.
            Dim strSQL As New Text.StringBuilder  '点set语句
            Dim pars As New List(Of OleDbParameter) '点set语句的参数
            ' dh is set to the possibly new PointCode while the WHERE clause matches the old code
            ' taken from CurrentRow, which is how renumbering a point works.
            strSQL.Append("dh = " + AddSqlParam(pars, PointCode) + ",")
            strSQL.Append("Type = " + AddSqlParam(pars, Type) + ",")
            strSQL.Append("Feature = " + AddSqlParam(pars, Feature) + ",")
            strSQL.Append("Subsid = " + AddSqlParam(pars, Subsid) + ",")
            ' A zero X, Y, High or WellDeep is read as not entered: the column is left out of the
            ' SET list and keeps its stored value. These numbers are inlined as text and add no
            ' parameter.
            If XCoordinate <> 0 Then
                strSQL.Append("X = " + CType(XCoordinate, String) + ",")
            End If
            If YCoordinate <> 0 Then
                strSQL.Append("Y = " + CType(YCoordinate, String) + ",")
            End If
            If High <> 0 Then
                strSQL.Append("High = " + CType(High, String) + ",")
            End If
            strSQL.Append("Address = " + AddSqlParam(pars, Address) + ",")
            strSQL.Append("Belong = " + AddSqlParam(pars, Belong) + ",")
            strSQL.Append("SUnit = " + AddSqlParam(pars, SUnit) + ",")
            ' Date and time of day are written as invariant text.
            strSQL.Append("MDate = " + If(MDate = Date.MinValue, "Null", AddSqlParam(pars, MDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture))) + ",")
            ' An unset date (Date.MinValue) becomes the literal Null with no parameter added, so
            ' the placeholder count still matches pars.
            strSQL.Append("SDate = " + If(SDate = Date.MinValue, "Null", AddSqlParam(pars, SDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture))) + ",")
            ' Enum ToString writes the member name; for example, status 报废 stores "报废", not 3.
            strSQL.Append("status = " + AddSqlParam(pars, status.ToString) + ",")
            strSQL.Append("PointPosition = " + AddSqlParam(pars, PointPosition.ToString) + ",")
            strSQL.Append("Operator = " + AddSqlParam(pars, If([Operator], "")) + ",")
            strSQL.Append("[Note] = " + AddSqlParam(pars, Note) + ",")
            strSQL.Append("SurfBldg = " + AddSqlParam(pars, SurfBldg) + ",")
            If WellDeep <> 0 Then
                strSQL.Append("WellDeep = " + CType(WellDeep, String) + ",")
            End If
            strSQL.Append("WellShape = " + AddSqlParam(pars, WellShape) + ",")
            strSQL.Append("WellMaterial = " + AddSqlParam(pars, WellMaterial) + ",")
            strSQL.Append("WellSize = " + AddSqlParam(pars, WellSize) + ",")
            strSQL.Append("Offset = " + AddSqlParam(pars, Offset) + ",")
            strSQL.Append("FeaMaterial = " + AddSqlParam(pars, FeaMaterial) + ",")
            strSQL.Append("DataSource = " + AddSqlParam(pars, DataSource.ToString) + ",")

            Dim cmd As OleDbCommand
            Dim sql As String

            Dim ZType As String '自定义 类别字段
            ' The Getdalei result fills the ZType column and also serves as the GXZL key in the
            ' pipeline-code lookup below.
            ZType = Getdalei(Type)
            strSQL.Append("ZType = " + AddSqlParam(pars, ZType) + ",")

            '自动计算图幅号
            Dim tfbh As String = "" '图幅编号
            ' Fix returns a Double that is then narrowed into an Integer. If the value is out of
            ' Integer range the conversion throws, the empty Catch swallows it, and MapCode is
            ' written as an empty string.
            Try
                ' The exact offsets are divided and each quotient is truncated toward zero. For
                ' example, Y=92500 and X=13000 give 12500/500=25 and 5000/500=10, so MapCode is "02510". The formats set a minimum width, so values
                ' over 999 or negative values produce longer codes.
                Dim x1 As Integer = Fix((YCoordinate - 80000) / 500)
                Dim y1 As Integer = Fix((XCoordinate - 8000) / 500)
                tfbh = x1.ToString("000") + y1.ToString("00")
            Catch
            End Try
            ' tfbh goes into the SQL text in quotes rather than as a parameter, so it adds nothing
            ' to pars.
            strSQL.Append("MapCode = '" + tfbh + "',")

            '自动赋值  GXBM 管线代码
            Dim GXBM As String = ""
            Dim f As String '点特征
            f = "直线点"
            ' The lookup key is chosen by priority: SurfBldg, then Subsid, then Feature, else 直线点.
            ' VB compares a Nothing string as equal to "", so Nothing counts as empty. Example:
            ' SurfBldg empty, Subsid 人孔井 and Feature 拐点 give f = 人孔井.
            If SurfBldg <> "" Then
                f = SurfBldg
            Else
                If Subsid <> "" Then
                    f = Subsid
                Else
                    If Not String.IsNullOrEmpty(Feature) Then
                        f = Feature
                    End If
                End If
            End If
            sql = "select * from gxdbm where DTZFSW = ? and GXZL  = ?"

            Dim Adp As New OleDbDataAdapter(sql, conn2)
            Adp.SelectCommand.Parameters.AddWithValue("DTZFSW", f)
            Adp.SelectCommand.Parameters.AddWithValue("GXZL", If(ZType, ""))
            Dim dt As New DataTable
            Adp.Fill(dt)
            ' Only the first matching row is used. When the chosen key has no row for this ZType,
            ' the lookup is repeated with 直线点; if that also finds nothing, Code is written as an
            ' empty string.
            If dt.Rows.Count > 0 Then
                GXBM = dt.Rows(0).Item("GXBM")
            Else
                '默认 为 直线点
                sql = "select * from gxdbm where DTZFSW = '直线点' and GXZL  = ?"
                Adp = New OleDbDataAdapter(sql, conn2)
                Adp.SelectCommand.Parameters.AddWithValue("GXZL", If(ZType, ""))
                dt = New DataTable
                Adp.Fill(dt)
                If dt.Rows.Count > 0 Then
                    GXBM = dt.Rows(0).Item("GXBM")
                End If
            End If
            ' Code is the last SET item and carries no trailing comma, so any new column must be
            ' appended before it, together with its comma.
            strSQL.Append("Code = " + AddSqlParam(pars, GXBM))

            Dim OX, OY, OH As Double
            Dim oPoint As String
            ' Stored values come from CurrentRow, which must already hold this point's row, set by
            ' Insert or a previous Update. DBNull values count as 0.
            OX = If(IsDBNull(CurrentRow.Item("X")), 0.0, Convert.ToDouble(CurrentRow.Item("X")))
            OY = If(IsDBNull(CurrentRow.Item("Y")), 0.0, Convert.ToDouble(CurrentRow.Item("Y")))
            OH = If(IsDBNull(CurrentRow.Item("High")), 0.0, Convert.ToDouble(CurrentRow.Item("High")))
            oPoint = CurrentRow.Item("dh").ToString '记录原点号
            ' A zero coordinate or height keeps the stored value, so NX, NY and NH are what the
            ' point ends up with.
            Dim NX As Double = If(XCoordinate <> 0, XCoordinate, OX)
            Dim NY As Double = If(YCoordinate <> 0, YCoordinate, OY)
            Dim NH As Double = If(High <> 0, High, OH)
            ' This method only ever sets changeZB and never clears it, so once a move has been
            ' detected the ZB and Line coordinate rewrites below also run on any later call that
            ' sees the same flag.
            If NX <> OX Or NY <> OY Or NH <> OH Then changeZB = True

            Dim start_end As String
            Dim t As Double
            ' t is the new ground height minus the old one. For example, 10.5 to 10.2 gives t=-0.3,
            ' which is added to the bottom and crown values at this end of every connected line.
            t = NH - OH
            ' These height shifts match lines by the old point code, so they must run before the
            ' qdh and zdh renames below; after the renames the old code would no longer be found.
            ' When t is 0 they still run and add nothing.
            start_end = "update line set startbottom= startbottom +  " + CStr(t) + ",startcrow = startcrow  + " + CStr(t) + " where qdh = ?"
            cmd = New OleDbCommand(start_end, conn1)
            cmd.Parameters.AddWithValue("qdh", CurrentRow.Item("dh").ToString)
            cmd.ExecuteNonQuery()
            start_end = "update line set endbottom= endbottom  + " + CStr(t) + ",endcrow =endcrow  + " + CStr(t) + " where zdh = ?"
            cmd = New OleDbCommand(start_end, conn1)
            cmd.Parameters.AddWithValue("zdh", CurrentRow.Item("dh").ToString)
            cmd.ExecuteNonQuery()
            '更新数据库里的信息

            sql = "update Point set " + strSQL.ToString + " where dh = ?"
            ' All parameters in pars are added first, in order, and then the old code for the
            ' trailing WHERE placeholder.
            cmd = New OleDbCommand(sql, conn1)
            cmd.Parameters.AddRange(pars.ToArray)
            cmd.Parameters.AddWithValue("odh", oPoint)
            cmd.ExecuteNonQuery()

            ' Lines that started or ended at the old code are repointed to the new one, which
            ' keeps the link from Line to Point.
            sql = "update Line set qdh = ? where qdh = ?"
            cmd = New OleDbCommand(sql, conn1)
            cmd.Parameters.AddWithValue("dh", If(PointCode, ""))
            cmd.Parameters.AddWithValue("odh", oPoint)
            cmd.ExecuteNonQuery()

            sql = "update Line set zdh = ? where zdh = ?"
            cmd = New OleDbCommand(sql, conn1)
            cmd.Parameters.AddWithValue("dh", If(PointCode, ""))
            cmd.Parameters.AddWithValue("odh", oPoint)
            cmd.ExecuteNonQuery()

            ' Gxbh is rebuilt by joining the two end codes for every line now touching this point;
            ' for example, qdh J3 and zdh J4 give J3J4.
            sql = "update Line set Gxbh =qdh + zdh where qdh = ? or zdh = ?"
            cmd = New OleDbCommand(sql, conn1)
            cmd.Parameters.AddWithValue("qdh", If(PointCode, ""))
            cmd.Parameters.AddWithValue("zdh", If(PointCode, ""))
            cmd.ExecuteNonQuery()

            ' Moves ZB rows from the old point code to the new one.
            sql = "update ZB set DH = ? where DH = ?"
            cmd = New OleDbCommand(sql, conn1)
            cmd.Parameters.AddWithValue("dh", If(PointCode, ""))
            cmd.Parameters.AddWithValue("odh", oPoint)
            cmd.ExecuteNonQuery()


            ' These writes match on the new code, so they must follow the ZB and Line renames
            ' above. NX, NY and NH replace the stored coordinates in ZB and at the matching end of
            ' each connected line.
            If changeZB = True Then
                ' tfbh is inserted as quoted text here.
                sql = "update ZB set X=" + CStr(NX) + ",Y=" + CStr(NY) + ",H=" + CStr(NH) + ",tfbh='" + tfbh + "' where DH=?"
                cmd = New OleDbCommand(sql, conn1)
                cmd.Parameters.AddWithValue("DH", If(PointCode, ""))
                cmd.ExecuteNonQuery()

                sql = "update Line set startx=" + CStr(NX) + ",starty=" + CStr(NY) + ",starth=" + CStr(NH) + " where qdh=?"
                cmd = New OleDbCommand(sql, conn1)
                cmd.Parameters.AddWithValue("qdh", If(PointCode, ""))
                cmd.ExecuteNonQuery()

                sql = "update Line set endx=" + CStr(NX) + ",endy=" + CStr(NY) + ",endh=" + CStr(NH) + " where zdh=?"
                cmd = New OleDbCommand(sql, conn1)
                cmd.Parameters.AddWithValue("zdh", If(PointCode, ""))
                cmd.ExecuteNonQuery()
            End If

            ' The saved row is read back, so a later Update compares against it and finds it by
            ' its new code.
            Dim dtNew As New DataTable
            Adp = New OleDbDataAdapter("select * from Point where dh = ?", conn1)
            Adp.SelectCommand.Parameters.AddWithValue("dh", If(PointCode, ""))
            Adp.Fill(dtNew)
            ' If several rows share the new code, the first one returned is kept; if none is
            ' found, CurrentRow stays on the row read before the update.
            If dtNew.Rows.Count > 0 Then
                CurrentRow = dtNew.Rows(0)
            End If
        End Sub


        ''' <summary>
        ''' Adds this point as a new Point row with the given project name and number. ZType,
        ''' MapCode and Code are derived the same way Update derives them, and Visibility is set
        ''' from Subsid and SurfBldg. The inserted row is then reloaded into CurrentRow, so a later
        ''' Update has stored values and the original code to compare against.
        ''' </summary>
        Public Sub Insert(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String)
            ' The value list and the field list are built in lockstep. Each value append must sit
            ' next to its matching field append, or values land in the wrong columns.
            Dim strSQL As New Text.StringBuilder  '点set语句
            Dim strfield As New Text.StringBuilder '字段名
            Dim pars As New List(Of OleDbParameter) '值的参数

            ' Prj_Name and Prj_No are written only here; Update never changes them.
            strSQL.Append(AddSqlParam(pars, Prj_Name) + ",")
            strfield.Append("[Prj_Name],")

            strSQL.Append(AddSqlParam(pars, Prj_No) + ",")
            strfield.Append("[Prj_No],")

            strSQL.Append(AddSqlParam(pars, PointCode) + ",")
            strfield.Append("[dh],")

            strSQL.Append(AddSqlParam(pars, Type) + ",")
            strfield.Append("[Type],")

            Dim ZType As String '自定义 类别字段
            ZType = Getdalei(Type)
            strSQL.Append(AddSqlParam(pars, ZType) + ",")
            strfield.Append("[ZType],")

            strSQL.Append(AddSqlParam(pars, Feature) + ",")
            strfield.Append("[Feature],")

            strSQL.Append(AddSqlParam(pars, Subsid) + ",")
            strfield.Append("[Subsid],")

            ' Unlike in Update, the numbers are always written, zero included, and they are
            ' inlined as text rather than passed as parameters.
            strSQL.Append(XCoordinate.ToString + ",")
            strfield.Append("[X],")

            strSQL.Append(YCoordinate.ToString + ",")
            strfield.Append("[Y],")

            strSQL.Append(High.ToString + ",")
            strfield.Append("[High],")

            strSQL.Append(AddSqlParam(pars, Address) + ",")
            strfield.Append("[Address],")

            strSQL.Append(AddSqlParam(pars, Belong) + ",")
            strfield.Append("[Belong],")

            strSQL.Append(AddSqlParam(pars, SUnit) + ",")
            strfield.Append("[SUnit],")

            ' Like Update, this writes the date with its time of day.
            strSQL.Append(AddSqlParam(pars, Convert.ToString(MDate)) + ",")
            strfield.Append("[MDate],")

            ' Unlike in Update, an unset date (DateTime.MinValue) is not turned into Null. It is
            ' converted to text in the current culture's format, like any other date.
            strSQL.Append(AddSqlParam(pars, Convert.ToString(SDate)) + ",")
            strfield.Append("[SDate],")

            ' Convert.ToString on an enum gives its member name, which matches what Update stores.
            strSQL.Append(AddSqlParam(pars, Convert.ToString(status)) + ",")
            strfield.Append("[status],")

            strSQL.Append(AddSqlParam(pars, Convert.ToString(PointPosition)) + ",")
            strfield.Append("[PointPosition],")

            strSQL.Append(AddSqlParam(pars, [Operator]) + ",")
            strfield.Append("[Operator],")

            strSQL.Append(AddSqlParam(pars, Note) + ",")
            strfield.Append("[Note],")

            strSQL.Append(AddSqlParam(pars, SurfBldg) + ",")
            strfield.Append("[SurfBldg],")

            strSQL.Append(WellDeep.ToString + ",")
            strfield.Append("[WellDeep],")

            strSQL.Append(AddSqlParam(pars, WellShape) + ",")
            strfield.Append("[WellShape],")

            strSQL.Append(AddSqlParam(pars, WellMaterial) + ",")
            strfield.Append("[WellMaterial],")

            strSQL.Append(AddSqlParam(pars, WellSize) + ",")
            strfield.Append("[WellSize],")

            strSQL.Append(AddSqlParam(pars, Offset) + ",")
            strfield.Append("[Offset],")

            strSQL.Append(AddSqlParam(pars, FeaMaterial) + ",")
            strfield.Append("[FeaMaterial],")

            strSQL.Append(AddSqlParam(pars, Convert.ToString(DataSource)) + ",")
            strfield.Append("[DataSource],")

            '自动计算图幅号
            Dim tfbh As String = "" '图幅编号
            Try
                ' This is the same formula, with the same fall-back to an empty code on overflow,
                ' as in Update, so the two copies must change together.
                Dim x1 As Integer = Fix((YCoordinate - 80000) / 500)
                Dim y1 As Integer = Fix((XCoordinate - 8000) / 500)
                tfbh = x1.ToString("000") + y1.ToString("00")
            Catch
            End Try
            ' The map code is inlined in quotes, so no parameter is added for it.
            strSQL.Append("'" + tfbh + "',")
            strfield.Append("[MapCode],")

            '自动赋值  GXBM 管线代码
            Dim GXBM As String = ""
            Dim f As String '点特征
            f = "直线点"
            ' Same key priority and 直线点 fall-back as in Update; Feature.ToString is reached only
            ' when Feature is non-empty.
            If SurfBldg <> "" Then
                f = SurfBldg
            Else
                If Subsid <> "" Then
                    f = Subsid
                Else
                    If Not String.IsNullOrEmpty(Feature) Then
                        f = Feature.ToString
                    End If
                End If
            End If
            Dim sql As String = "select * from gxdbm where DTZFSW = ? and GXZL  = ?"

            Dim Adp As New OleDbDataAdapter(sql, conn2)
            Adp.SelectCommand.Parameters.AddWithValue("DTZFSW", f)
            Adp.SelectCommand.Parameters.AddWithValue("GXZL", If(ZType, ""))
            Dim dt As New DataTable
            Adp.Fill(dt)
            If dt.Rows.Count > 0 Then
                GXBM = dt.Rows(0).Item("GXBM")
            Else
                '默认 为 直线点
                sql = "select * from gxdbm where DTZFSW = '直线点' and GXZL  = ?"
                Adp = New OleDbDataAdapter(sql, conn2)
                Adp.SelectCommand.Parameters.AddWithValue("GXZL", If(ZType, ""))
                dt = New DataTable
                Adp.Fill(dt)
                If dt.Rows.Count > 0 Then
                    GXBM = dt.Rows(0).Item("GXBM")
                End If
            End If
            strSQL.Append(AddSqlParam(pars, GXBM) + ",")
            strfield.Append("[Code],")


            '有附属物或地面构筑物时为“明显”，否则为“隐蔽”
            Dim isYB As String = "隐蔽"
            ' Or evaluates both tests. A Nothing Subsid or SurfBldg compares equal to "" and
            ' leaves the point 隐蔽.
            If Subsid <> "" Or SurfBldg <> "" Then
                isYB = "明显"
            End If
            strSQL.Append(AddSqlParam(pars, isYB) + ",")
            strfield.Append("[Visibility],")

            ' Every entry ends with a comma, so one character is trimmed from both builders to
            ' close the two lists.
            strSQL.Length -= 1
            strfield.Length -= 1

            sql = "insert into Point(" + strfield.ToString + ") values(" + strSQL.ToString + ")"
            Dim cmd As OleDbCommand = New OleDbCommand(sql, conn1)
            ' The order of pars equals the order of ? in the values list, because both come from
            ' the same sequence of AddSqlParam calls.
            cmd.Parameters.AddRange(pars.ToArray)
            cmd.ExecuteNonQuery()

            ' The row is read back by PointCode. If several rows share that code, the first one
            ' returned becomes CurrentRow; if none is found, CurrentRow is left as it was.
            sql = "select * from Point where dh = ?"
            dt = New DataTable
            Adp = New OleDbDataAdapter(sql, conn1)
            Adp.SelectCommand.Parameters.AddWithValue("dh", If(PointCode, ""))
            Adp.Fill(dt)

            If dt.Rows.Count > 0 Then
                CurrentRow = dt.Rows(0)
            End If

        End Sub

        ''' <summary>
        ''' Deletes every Point row whose dh equals PointCode, and a Nothing code is sent as an
        ''' empty string. This method does not touch Line or ZB rows that reference the code, and
        ''' CurrentRow still holds the deleted row afterwards.
        ''' </summary>
        Public Sub deletePoint(ByVal conn1 As OleDbConnection)
            Dim strSQL As String  '删除语句
            strSQL = "delete  * from Point where dh = ?"
            Dim cmd As OleDbCommand
            cmd = New OleDbCommand(strSQL, conn1)
            cmd.Parameters.AddWithValue("dh", If(PointCode, ""))
            cmd.ExecuteNonQuery()
        End Sub
    End Class

    <TypeConverter(GetType(PropertyOrdering.PropertySorter))> _
    Partial Public Class RQPoint

        '所操作的数据库类型
        Private dbSource As String

        ''' <summary>
        ''' 对应数据库中的一行
        ''' </summary>
        Public CurrentRow As DataRow

#Region "私有属性"
        Private RecordId As Long
        Private Type As String '管线点类别： DX地下、DS地上 ...
        ''' <summary>
        ''' Changed only through 管点预编点号, whose setter refuses codes that cfdh flags.
        ''' </summary>
        Private _pointCode As String '点号
        Private Feature As String  '点特征
        Private Subsid As String '附属物
        Private SurfBldg As String  '地面构筑物：变电站 、 机楼 ...
        Private FeaMaterial As String '点特征、附属物和地面建筑的材质
        Private [Interface] As String '对应于管线点附属物的接口方式
        Private _xCoordinate As Double 'X坐标
        Private _yCoordinate As Double 'Y坐标
        Private High As Double '地面高程
        ''' <summary>
        ''' When left unset it holds 0, which is not a PointPositionEnum member.
        ''' </summary>
        Private PointPosition As PointPositionEnum  '位置:1人行道、2车行道、3辅道、4绿化、5其它
        Private Address As String  '道路名称
        Private Note As String  '备注
        Private WellDeep As Double  '井底深
        Private WellShape As String   '井盖形状
        Private WellMaterial As String  '井盖材质：铸铁、钢筋混凝土、复合材料
        Private WellSize As String   '井盖尺寸
        Private Offset As String    ' 管偏井的点号
        ''' <summary>
        ''' A date that was never set holds DateTime.MinValue, as does SDate below.
        ''' </summary>
        Private MDate As DateTime   ' 埋设日期
        Private SDate As DateTime    '探测日期
        Private Belong As String   ' 权属单位
        Private SUnit As String   ' 探测单位：SUnit
        Private [Operator] As String   '运营单位
        Private Spec As String  'Spec 配件规格
        ''' <summary>
        ''' DataSourceEnum starts at 1, so an unset value is 0 and matches no member.
        ''' </summary>
        Private DataSource As DataSourceEnum  '数据来源
        Private status As statusEnum
#End Region

        '属性

        <Category("1.基本属性")> _
            <Description("管线点类别")> _
        <PropertyOrder(1)> _
            <TypeConverter(GetType(RQ_Type))> _
        Public Property 管线点类别() As String
            Get
                Return Type
            End Get
            Set(ByVal value As String)
                Type = value
            End Set
        End Property

        ''' <summary>
        ''' The only property whose setter can refuse a value; all the others store whatever they
        ''' are given.
        ''' </summary>
        <PropertyOrder(3)> _
        <Description("管点预编点号")> _
        <Category("1.基本属性")> _
        Public Property 管点预编点号() As String
            Get
                Return _pointCode
            End Get
            Set(ByVal value As String)
                ' The duplicate check runs before the assignment. When cfdh returns True for the
                ' value and dbSource, a message box is shown and Exit Property leaves _pointCode
                ' unchanged, with no exception or return value to tell the caller.
                Dim f As Boolean = cfdh(value, dbSource)
                If f = True Then
                    MsgBox("点号重复")
                    Exit Property
                End If
                _pointCode = value
            End Set
        End Property

        <TypeConverter(GetType(RQ_Feature))> _
        <PropertyOrder(4)> _
        <Description("")> _
        <Category("1.基本属性")> _
        Public Property 点特征() As String
            Get
                Return Feature
            End Get
            Set(ByVal value As String)
                Feature = value
            End Set
        End Property

        <TypeConverter(GetType(RQ_Subsid))> _
        <PropertyOrder(5)> _
        <Description("")> _
        <Category("1.基本属性")> _
        Public Property 附属物() As String
            Get
                Return Subsid
            End Get
            Set(ByVal value As String)
                Subsid = value
            End Set
        End Property

        <TypeConverter(GetType(RQ_SurfBldg))> _
        <PropertyOrder(6)> _
        <Category("1.基本属性")> _
<Description("")> _
        Public Property 地面构筑物() As String
            Get
                Return SurfBldg
            End Get
            Set(ByVal value As String)
                SurfBldg = value
            End Set
        End Property

        <PropertyOrder(8)> _
        <Description("点特征、附属物和地面建（构）筑物的材质")> _
        <Category("1.基本属性")> _
        Public Property 点特征材质() As String
            Get
                Return FeaMaterial
            End Get
            Set(ByVal value As String)
                FeaMaterial = value
            End Set
        End Property

        ''' <summary>
        ''' The drop-down comes from RQ_Interface, but the setter itself stores any text.
        ''' </summary>
        <PropertyOrder(10)> _
        <TypeConverter(GetType(RQ_Interface))> _
        <Category("1.基本属性")> _
        <Description("对应于管线点附属物的接口方式")> _
        Public Property 接口方式() As String
            Get
                Return [Interface]
            End Get
            Set(ByVal value As String)
                [Interface] = value
            End Set
        End Property

        ''' <summary>
        ''' X, Y and ground height share the pEditor UI editor, and their setters accept any Double
        ''' without a range check.
        ''' </summary>
        <Category("2.位置")> _
<Editor(GetType(pEditor), GetType(UITypeEditor))> _
<PropertyOrder(11)> _
<Description("采用深圳市独立坐标系，为平面纵坐标")> _
        Public Property X坐标() As Double
            Get
                Return _xCoordinate
            End Get
            Set(ByVal value As Double)
                _xCoordinate = value
            End Set
        End Property

        <Category("2.位置")> _
<Editor(GetType(pEditor), GetType(UITypeEditor))> _
<PropertyOrder(12)> _
<Description("采用深圳市独立坐标系，为平面横坐标")> _
        Public Property Y坐标() As Double
            Get
                Return _yCoordinate
            End Get
            Set(ByVal value As Double)
                _yCoordinate = value
            End Set
        End Property

        <PropertyOrder(13)> _
        <Category("2.位置")> _
        <Editor(GetType(pEditor), GetType(UITypeEditor))> _
        <Description("地面高程")> _
        Public Property 地面高程() As Double
            Get
                Return High
            End Get
            Set(ByVal value As Double)
                High = value
            End Set
        End Property

        ''' <summary>
        ''' The grid lists this enum by member name, and the numbers in the Description equal the
        ''' enum values.
        ''' </summary>
        <PropertyOrder(14)> _
        <Description("1人行道、2车行道、3辅道、4绿化、5其它")> _
        <Category("2.位置")> _
        Public Property 位置() As PointPositionEnum
            Get
                Return PointPosition
            End Get
            Set(ByVal value As PointPositionEnum)
                PointPosition = value
            End Set
        End Property

        <Category("2.位置")> _
          <Description("填写管线点所在的道路名称或具体的地址。当测区内有道路，但是调查图上和实地都无道路名称时，此项填""无""")> _
        <PropertyOrder(15)> _
        Public Property 道路名称() As String
            Get
                Return Address
            End Get
            Set(ByVal value As String)
                Address = value
            End Set
        End Property

        <PropertyOrder(16)> _
        <Category("3.主要属性")> _
        <Description("特殊情况的说明，例如窨井中的障碍物、隔栅等")> _
        Public Property 备注() As String
            Get
                Return Note
            End Get
            Set(ByVal value As String)
                Note = value
            End Set
        End Property

        <PropertyOrder(17)> _
        <Description("管线井的井底相对于管线点地表的埋深")> _
        <Category("3.主要属性")> _
        Public Property 井底深() As Double
            Get
                Return WellDeep
            End Get
            Set(ByVal value As Double)
                WellDeep = value
            End Set
        End Property

        <Category("3.主要属性")> _
<PropertyOrder(18)> _
        <TypeConverter(GetType(GX_WellShape))> _
        <Description("井盖的形状，填写圆形、矩形")> _
        Public Property 井盖形状() As String
            Get
                Return WellShape
            End Get
            Set(ByVal value As String)
                WellShape = value
            End Set
        End Property

        <PropertyOrder(19)> _
        <Category("3.主要属性")> _
        <Description("井盖的材料，填写铸铁、钢筋混凝土、复合材料、砼等")> _
        Public Property 井盖材质() As String
            Get
                Return WellMaterial
            End Get
            Set(ByVal value As String)
                WellMaterial = value
            End Set
        End Property

        <Category("3.主要属性")> _
        <PropertyOrder(20)> _
        <Description("井盖的尺寸，填写井盖的直径或长X宽")> _
        Public Property 井盖尺寸() As String
            Get
                Return WellSize
            End Get
            Set(ByVal value As String)
                WellSize = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as free text, with no lookup against existing point codes, unlike 管点预编点号.
        ''' </summary>
        <PropertyOrder(25)> _
        <Description("若此管线点为""偏心点""，则填写其偏离的窨井对应的管线点编号")> _
        <Category("3.主要属性")> _
        Public Property 管偏井的点号() As String
            Get
                Return Offset
            End Get
            Set(ByVal value As String)
                Offset = value
            End Set
        End Property

        ''' <summary>
        ''' With no TypeConverter attribute, the grid edits this through the standard DateTime
        ''' conversion, and a value never set stays DateTime.MinValue.
        ''' </summary>
        <PropertyOrder(26)> _
        <Description("填写年、月、日之间用"" / ""连接，如：2010/03/10。若月日不清，可用01代替")> _
        <Category("4.其他属性")> _
        Public Property 埋设日期() As DateTime
            Get
                Return MDate
            End Get
            Set(ByVal value As DateTime)
                MDate = value
            End Set
        End Property

        <PropertyOrder(27)> _
        <Description("填写年、月、日之间用"" / ""连接，如：2010/03/10。")> _
        <Category("4.其他属性")> _
        Public Property 探测日期() As DateTime
            Get
                Return SDate
            End Get
            Set(ByVal value As DateTime)
                SDate = value
            End Set
        End Property

        <PropertyOrder(28)> _
        <Description("根据登记的权属单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        <Category("4.其他属性")> _
        Public Property 权属单位() As String
            Get
                Return Belong
            End Get
            Set(ByVal value As String)
                Belong = value
            End Set
        End Property

        <PropertyOrder(29)> _
        <Description("根据登记的探测单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        <Category("4.其他属性")> _
        Public Property 探测单位() As String
            Get
                Return SUnit
            End Get
            Set(ByVal value As String)
                SUnit = value
            End Set
        End Property

        <PropertyOrder(30)> _
        <Description("根据登记的运营单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        <Category("4.其他属性")> _
        Public Property 运营单位() As String
            Get
                Return [Operator]
            End Get
            Set(ByVal value As String)
                [Operator] = value
            End Set
        End Property

        <PropertyOrder(31)> _
        <Description("对应于管线点附属物的规格")> _
        <Category("4.其他属性")> _
        Public Property 配件规格() As String
            Get
                Return Spec
            End Get
            Set(ByVal value As String)
                Spec = value
            End Set
        End Property

        ''' <summary>
        ''' Shown by member name; the numbers 1 to 4 in the Description match the DataSourceEnum
        ''' values.
        ''' </summary>
        <PropertyOrder(32)> _
        <Description("1探测、2施工图、3竣工图、4推测")> _
        <Category("4.其他属性")> _
         Public Property 数据来源() As DataSourceEnum
            Get
                Return DataSource
            End Get
            Set(ByVal value As DataSourceEnum)
                DataSource = value
            End Set
        End Property

        ''' <summary>
        ''' The numbers 0 to 3 in the Description match the statusEnum values, so an unset status
        ''' shows as 新建.
        ''' </summary>
        <PropertyOrder(33)> _
        <Description("0新建、1改建、2扩建、3报废")> _
        <Category("4.其他属性")> _
        Public Property 现状() As statusEnum
            Get
                Return status
            End Get
            Set(ByVal value As statusEnum)
                status = value
            End Set
        End Property

    End Class

End Class
