' Saves one pipe point to OLE DB tables and exposes a related point type for editing in a property
' grid. PSPoint.Update and Insert build SQL from the point's fields, with parameter values kept in
' step with the "?" placeholders. Both look up a code in the gxdbm table on conn2 and write to
' Point, Line and ZB on conn1. Both then reload the saved row into _dataRow, which Update needs
' because it finds and compares against the stored point through that row. Nested StringArray
' subclasses supply drop-down value lists, and DLPoint wraps private fields in ordered,
' categorised grid properties.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Text

Partial Public Class GXPoint
    
    ''' <summary>
    ''' PS排水管线点属性
    ''' </summary>    
    Partial Public Class PSPoint



        ''' <summary>
        ''' Expects _dataRow to hold the row as last stored. Its dh value (dh0) keys every WHERE
        ''' clause, so a point whose number was edited is still found. conn1 holds Point, Line and
        ''' ZB; conn2 is used only for the gxdbm code lookup.
        ''' </summary>
        Public Sub Update(ByVal conn1 As System.Data.OleDb.OleDbConnection, ByVal conn2 As System.Data.OleDb.OleDbConnection)

            ' sb collects "column = ?" fragments and values holds their parameter values in the
            ' same order. OLE DB parameters bind by position, so a placeholder without a matching
            ' value shifts every later value into the wrong column.
            Dim sb As New System.Text.StringBuilder '点属性
            Dim values As New List(Of Object)
            sb.Append("dh = ?,")
            ' A Nothing string is sent as empty text rather than a null parameter.
            values.Add(If(_pointNo, ""))
            sb.Append("Type = ?,")
            values.Add(If(Type, ""))
            sb.Append("Feature = ?,")
            values.Add(If(Feature, ""))
            sb.Append("Subsid = ?,")
            values.Add(If(Subsid, ""))
            ' Zero means "not set". The column is left out of the SET list, so the stored value is
            ' kept: with _xCoord = 0 the X column is untouched. Non-zero numbers are joined into
            ' the SQL text through the default string conversion, not passed as parameters.
            If _xCoord <> 0.0 Then sb.Append("X = " & _xCoord & ",")
            If _yCoord <> 0.0 Then sb.Append("Y = " & _yCoord & ",")
            If High <> 0.0 Then sb.Append("High = " & High & ",")
            sb.Append("Address = ?,")
            values.Add(If(Address, ""))
            sb.Append("Belong = ?,")
            values.Add(If(Belong, ""))
            sb.Append("SUnit = ?,")
            values.Add(If(SUnit, ""))
            ' Date.MinValue stands for "no date" and writes Null. Any other date is quoted in the
            ' invariant "yyyy-MM-dd HH:mm:ss" form.
            sb.Append("MDate = " & If(MDate = Date.MinValue, "Null", "'" & MDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'") & ",")
            sb.Append("SDate = " & If(SDate = Date.MinValue, "Null", "'" & SDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'") & ",")
            ' Enum ToString writes the member name, so status = 改建 writes '改建'. A value with no
            ' defined member writes its number instead.
            sb.Append("status = '" & status.ToString & "',")
            sb.Append("PointPosition = '" & PointPosition.ToString & "',")
            sb.Append("Operator = ?,")
            values.Add(If([Operator], ""))
            sb.Append("[Note] = ?,")
            values.Add(If(Note, ""))
            sb.Append("SurfBldg = ?,")
            values.Add(If(SurfBldg, ""))
            If WellDeep <> 0.0 Then sb.Append("WellDeep = " & WellDeep & ",")
            sb.Append("WellShape = ?,")
            values.Add(If(WellShape, ""))
            sb.Append("WellMaterial = ?,")
            values.Add(If(WellMaterial, ""))
            sb.Append("WellSize = ?,")
            values.Add(If(WellSize, ""))
            sb.Append("Offset = ?,")
            values.Add(If(Offset, ""))
            sb.Append("FeaMaterial = ?,")
            values.Add(If(FeaMaterial, ""))
            sb.Append("Spec = ?,")
            values.Add(If(Spec, ""))
            sb.Append("Model = ?,")
            values.Add(If(Model, ""))
            sb.Append("Interface = ?,")
            values.Add(If([Interface], ""))
            sb.Append("DataSource = '" & DataSource.ToString & "',")

            ' ZType is whatever Module1.Getdalei returns for Type. The same value is the GXZL key
            ' in the code lookup below.
            Dim ztype1 As String = Module1.Getdalei(Me.Type)
            sb.Append("ZType = ?,")
            values.Add(If(ztype1, ""))

            ' Stays empty when the cell arithmetic throws, for example when CInt overflows on an
            ' extreme coordinate. MapCode is then written as ''.
            Dim tfbh1 As String = ""
            Try
                ' The map-sheet number comes from 500-unit cells with Y first, then X. For Y =
                ' 81250 and X = 9100, a1 = 2 and a2 = 2, so tfbh1 = "00202". The exact offsets are
                ' divided and each quotient is truncated toward zero.
                Dim a1 As Integer = CInt(Fix((Me._yCoord - 80000) / 500))
                Dim a2 As Integer = CInt(Fix((Me._xCoord - 8000) / 500))
                ' Offsets below the origin give negative cells. Y = 79000 gives a1 = -2 and the
                ' text "-002".
                tfbh1 = a1.ToString("000") & a2.ToString("00")
            Catch
            End Try
            sb.Append("MapCode = '" & tfbh1 & "',")


            '指标编码
            Dim GXBM1 As String = ""
            ' The lookup key is the first non-empty value among SurfBldg, Subsid and Feature, else
            ' "直线点". In VB, Nothing <> "" is False, so a Nothing field counts as empty. For
            ' example, SurfBldg empty and Subsid "检查井" gives dtzd = "检查井".
            Dim dtzd As String = "直线点"
            If SurfBldg <> "" Then
                dtzd = SurfBldg
            ElseIf Subsid <> "" Then
                dtzd = Subsid
            ElseIf Not String.IsNullOrEmpty(Feature) Then
                dtzd = Feature.ToString
            End If
            ' Only the first matching gxdbm row is used. If no row matches the key and ZType, the
            ' lookup is retried with "直线点" for the same ZType. If that also finds nothing, Code is
            ' written as empty text.
            Dim sql As String = "select * from gxdbm where DTZFSW = ? and GXZL  =?"
            Dim adattable As New System.Data.OleDb.OleDbDataAdapter(sql, conn2)
            adattable.SelectCommand.Parameters.AddWithValue("?", If(dtzd, ""))
            adattable.SelectCommand.Parameters.AddWithValue("?", If(ztype1, ""))
            Dim codeTable As New DataTable
            adattable.Fill(codeTable)
            If codeTable.Rows.Count > 0 Then
                GXBM1 = codeTable.Rows(0).Item("GXBM")
            Else
                sql = "select * from gxdbm where DTZFSW = '直线点' and GXZL  =?"
                adattable = New System.Data.OleDb.OleDbDataAdapter(sql, conn2)
                adattable.SelectCommand.Parameters.AddWithValue("?", If(ztype1, ""))
                codeTable = New DataTable
                adattable.Fill(codeTable)
                If codeTable.Rows.Count > 0 Then
                    GXBM1 = codeTable.Rows(0).Item("GXBM")
                End If
            End If
            ' The last fragment has no trailing comma so the SET list ends cleanly. A new column
            ' must be added before it, or given its own comma.
            sb.Append("Code = ?")
            values.Add(If(GXBM1, ""))


            ' The stored coordinates and height are read back from _dataRow, with DBNull read as 0
            ' to match the zero-means-unset rule above.
            Dim x0 As Double = If(IsDBNull(Me._dataRow("X")), 0.0, Convert.ToDouble(Me._dataRow("X")))
            Dim y0 As Double = If(IsDBNull(Me._dataRow("Y")), 0.0, Convert.ToDouble(Me._dataRow("Y")))
            Dim h0 As Double = If(IsDBNull(Me._dataRow("High")), 0.0, Convert.ToDouble(Me._dataRow("High")))
            Dim dh0 As String = Me._dataRow("dh").ToString
            ' Any difference sets changeZB. It is not cleared in this method, so once it is True
            ' it stays True for later calls on the same object.
            If _xCoord <> x0 Or _yCoord <> y0 Or High <> h0 Then
                changeZB = True
            End If

            If changeZB Then
                Try
                Catch
                End Try
            End If

            ' The elevation shift must run before the renames below, because it matches line ends
            ' on the stored number dh0. With a stored ground level of 12.50 and a new one of
            ' 12.30, dh1 = -0.20 is added to the bottom and crown values at both ends.
            Dim dh1 As Double = If(High <> 0.0, High - h0, 0.0)
            ' Runs even when dh1 is 0, in which case it adds nothing. Start ends are matched on
            ' qdh and end ends on zdh, both by the old number.
            Dim sql1 As String = "update line set startbottom= startbottom +  " & dh1 & ",startcrow = startcrow  + " & dh1 & " where qdh = ?"
            Dim cmd As New System.Data.OleDb.OleDbCommand(sql1, conn1)
            cmd.Parameters.AddWithValue("?", dh0)
            cmd.ExecuteNonQuery()
            sql1 = "update line set endbottom= endbottom  + " & dh1 & ",endcrow =endcrow  + " & dh1 & " where zdh = ?"
            cmd = New System.Data.OleDb.OleDbCommand(sql1, conn1)
            cmd.Parameters.AddWithValue("?", dh0)
            cmd.ExecuteNonQuery()
            ' The point row is found by its old number dh0. That parameter is added after all SET
            ' values, matching the final "?" in the WHERE clause.
            sql1 = "update Point set " & sb.ToString & " where dh = ?"
            cmd = New System.Data.OleDb.OleDbCommand(sql1, conn1)
            For Each value As Object In values
                cmd.Parameters.AddWithValue("?", value)
            Next
            cmd.Parameters.AddWithValue("?", dh0)
            cmd.ExecuteNonQuery()

            ' Moves line references from the old number to the new one, first on start ends and
            ' then on end ends. When the number is unchanged these writes store the same values.
            sql1 = "update Line set qdh =? where qdh = ?"
            cmd = New System.Data.OleDb.OleDbCommand(sql1, conn1)
            cmd.Parameters.AddWithValue("?", If(_pointNo, ""))
            cmd.Parameters.AddWithValue("?", dh0)
            cmd.ExecuteNonQuery()
            sql1 = "update Line set zdh =? where zdh = ?"
            cmd = New System.Data.OleDb.OleDbCommand(sql1, conn1)
            cmd.Parameters.AddWithValue("?", If(_pointNo, ""))
            cmd.Parameters.AddWithValue("?", dh0)
            cmd.ExecuteNonQuery()
            ' Rebuilds Gxbh by joining the start and end numbers of every line that touches the
            ' new number, so qdh "P1" and zdh "P2" give "P1P2". It must follow both renames or it
            ' would join stale numbers.
            sql1 = "update Line set Gxbh =qdh + zdh where qdh = ? or zdh = ?"
            cmd = New System.Data.OleDb.OleDbCommand(sql1, conn1)
            cmd.Parameters.AddWithValue("?", If(_pointNo, ""))
            cmd.Parameters.AddWithValue("?", If(_pointNo, ""))
            cmd.ExecuteNonQuery()
            ' Coordinate rows in ZB are keyed by point number and renamed the same way.
            sql1 = "update ZB set DH =? where DH = ?"
            cmd = New System.Data.OleDb.OleDbCommand(sql1, conn1)
            cmd.Parameters.AddWithValue("?", If(_pointNo, ""))
            cmd.Parameters.AddWithValue("?", dh0)
            cmd.ExecuteNonQuery()


            ' These writes match by the new number, so they must come after the renames. A zero
            ' field falls back to the stored value: _xCoord = 0 with x0 = 9100 gives x1 = 9100.
            If changeZB Then
                Dim x1 As Double = If(_xCoord <> 0.0, _xCoord, x0)
                Dim y1 As Double = If(_yCoord <> 0.0, _yCoord, y0)
                Dim h1 As Double = If(High <> 0.0, High, h0)
                ' ZB also receives the map-sheet number computed above, so it matches
                ' Point.MapCode.
                sql1 = "update ZB set X=" & x1 & ",Y=" & y1 & ",H=" & h1 & ",tfbh='" & tfbh1 & "' where DH=?"
                cmd = New System.Data.OleDb.OleDbCommand(sql1, conn1)
                cmd.Parameters.AddWithValue("?", If(_pointNo, ""))
                cmd.ExecuteNonQuery()

                ' Copies the new position onto the start of every line that begins at this point,
                ' and then onto the end of every line that ends here.
                sql1 = "update Line set startx=" & x1 & ",starty=" & y1 & ",starth=" & h1 & " where qdh=?"
                cmd = New System.Data.OleDb.OleDbCommand(sql1, conn1)
                cmd.Parameters.AddWithValue("?", If(_pointNo, ""))
                cmd.ExecuteNonQuery()
                sql1 = "update Line set endx=" & x1 & ",endy=" & y1 & ",endh=" & h1 & " where zdh=?"
                cmd = New System.Data.OleDb.OleDbCommand(sql1, conn1)
                cmd.Parameters.AddWithValue("?", If(_pointNo, ""))
                cmd.ExecuteNonQuery()
            End If
            ' The saved row is read back, so a later Update compares against it and finds it by
            ' its new number.
            Dim datatable1 As New System.Data.DataTable
            Dim dataadapter1 As New System.Data.OleDb.OleDbDataAdapter("select * from Point where dh = ?", conn1)
            dataadapter1.SelectCommand.Parameters.AddWithValue("?", If(_pointNo, ""))
            dataadapter1.Fill(datatable1)
            ' If no row matches the new number, _dataRow keeps the previous row.
            If datatable1.Rows.Count > 0 Then
                _dataRow = datatable1.Rows(0)
            End If
        End Sub

        ''' <summary>
        ''' sb2 collects column names and sb1 the matching value slots, in lockstep. Each "?" in sb1
        ''' takes the next item of values, in order. Prj_Name and Prj_No are written only here.
        ''' Insert also writes WellPipes, WaterDeep, MudDeep and Visibility, which Update does not
        ''' set.
        ''' </summary>
        Public Sub Insert(ByVal conn1 As System.Data.OleDb.OleDbConnection, ByVal conn2 As System.Data.OleDb.OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String)
            Dim sql As String
            Dim sb1 As New System.Text.StringBuilder
            Dim sb2 As New System.Text.StringBuilder
            Dim values As New List(Of Object)
            sb1.Append("?,")
            values.Add(If(Prj_Name, ""))
            sb2.Append("[Prj_Name],")
            sb1.Append("?,")
            values.Add(If(Prj_No, ""))
            sb2.Append("[Prj_No],")
            sb1.Append("?,")
            values.Add(If(_pointNo, ""))
            sb2.Append("[dh],")
            sb1.Append("?,")
            values.Add(If(Type, ""))
            sb2.Append("[Type],")

            ' The same Getdalei result fills ZType and is the GXZL key for the code lookup.
            Dim ztype1 As String = Module1.Getdalei(Me.Type)
            sb1.Append("?,")
            values.Add(If(ztype1, ""))
            sb2.Append("[ZType],")

            sb1.Append("?,")
            values.Add(If(Feature, ""))
            sb2.Append("[Feature],")
            sb1.Append("?,")
            values.Add(If(Subsid, ""))
            sb2.Append("[Subsid],")
            ' Unlike Update, zero coordinates and height are written as 0 rather than left out.
            ' The numbers are inlined through their default string conversion.
            sb1.Append(_xCoord.ToString & ",")
            sb2.Append("[X],")
            sb1.Append(_yCoord.ToString & ",")
            sb2.Append("[Y],")
            sb1.Append(High.ToString & ",")
            sb2.Append("[High],")
            sb1.Append("?,")
            values.Add(If(Address, ""))
            sb2.Append("[Address],")
            sb1.Append("?,")
            values.Add(If(Belong, ""))
            sb2.Append("[Belong],")
            sb1.Append("?,")
            values.Add(If(SUnit, ""))
            sb2.Append("[SUnit],")

            ' Dates are written in the current culture's general format, while Update uses the
            ' invariant "yyyy-MM-dd HH:mm:ss" text; both keep the time of day.
            sb1.Append("'" & Convert.ToString(MDate) & "',")
            sb2.Append("[MDate],")

            ' SDate is quoted the same way as MDate. A Date.MinValue date is written as that
            ' date's text, not as Null as in Update.
            sb1.Append("'" & Convert.ToString(SDate) & "',")
            sb2.Append("[SDate],")
            ' Enum names are quoted as text, as in Update.
            sb1.Append("'" & Convert.ToString(status) & "',")
            sb2.Append("[status],")
            sb1.Append("'" & Convert.ToString(PointPosition) & "',")
            sb2.Append("[PointPosition],")
            sb1.Append("?,")
            values.Add(If([Operator], ""))
            sb2.Append("[Operator],")
            sb1.Append("?,")
            values.Add(If(Note, ""))
            sb2.Append("[Note],")
            sb1.Append(WellPipes.ToString & ",")
            sb2.Append("[WellPipes],")
            sb1.Append("?,")
            values.Add(If(SurfBldg, ""))
            sb2.Append("[SurfBldg],")
            sb1.Append(WellDeep.ToString & ",")
            sb2.Append("[WellDeep],")
            sb1.Append("?,")
            values.Add(If(WellShape, ""))
            sb2.Append("[WellShape],")
            sb1.Append("?,")
            values.Add(If(WellMaterial, ""))
            sb2.Append("[WellMaterial],")
            sb1.Append("?,")
            values.Add(If(WellSize, ""))
            sb2.Append("[WellSize],")

            ' WaterDeep and MudDeep are joined into the SQL text directly, with no quoting.
            sb1.Append(WaterDeep & ",")
            sb2.Append("[WaterDeep],")

            sb1.Append(MudDeep & ",")
            sb2.Append("[MudDeep],")

            sb1.Append("?,")
            values.Add(If(Offset, ""))
            sb2.Append("[Offset],")
            sb1.Append("?,")
            values.Add(If(FeaMaterial, ""))
            sb2.Append("[FeaMaterial],")
            sb1.Append("?,")
            values.Add(If(Spec, ""))
            sb2.Append("[Spec],")
            sb1.Append("?,")
            values.Add(If(Model, ""))
            sb2.Append("[Model],")
            sb1.Append("?,")
            values.Add(If([Interface], ""))
            sb2.Append("[Interface],")
            sb1.Append("'" & Convert.ToString(DataSource) & "',")
            sb2.Append("[DataSource],")

            '---------------------插入图幅编号
            Dim tfbh1 As String = ""
            Try
                Dim a1 As Integer = CInt(Fix((Me._yCoord - 80000) / 500))
                Dim a2 As Integer = CInt(Fix((Me._xCoord - 8000) / 500))
                tfbh1 = a1.ToString("000") & a2.ToString("00")
            Catch
            End Try
            sb1.Append("'" & tfbh1 & "',")
            sb2.Append("[MapCode],")

            '指标编码
            Dim GXBM1 As String = ""
            ' The same lookup key and fallback as in Update: the first non-empty value among
            ' SurfBldg, Subsid and Feature, then "直线点".
            Dim dtzd As String = "直线点"
            If SurfBldg <> "" Then
                dtzd = SurfBldg
            ElseIf Subsid <> "" Then
                dtzd = Subsid
            ElseIf Not String.IsNullOrEmpty(Feature) Then
                dtzd = Feature.ToString
            End If
            sql = "select * from gxdbm where DTZFSW = ? and GXZL  =?"
            Dim adattable As New System.Data.OleDb.OleDbDataAdapter(sql, conn2)
            adattable.SelectCommand.Parameters.AddWithValue("?", If(dtzd, ""))
            adattable.SelectCommand.Parameters.AddWithValue("?", If(ztype1, ""))
            Dim codeTable As New DataTable
            adattable.Fill(codeTable)
            If codeTable.Rows.Count > 0 Then
                GXBM1 = codeTable.Rows(0).Item("GXBM")
            Else
                sql = "select * from gxdbm where DTZFSW = '直线点' and GXZL  =?"
                adattable = New System.Data.OleDb.OleDbDataAdapter(sql, conn2)
                adattable.SelectCommand.Parameters.AddWithValue("?", If(ztype1, ""))
                codeTable = New DataTable
                adattable.Fill(codeTable)
                If codeTable.Rows.Count > 0 Then
                    GXBM1 = codeTable.Rows(0).Item("GXBM")
                End If
            End If
            sb1.Append("?,")
            values.Add(If(GXBM1, ""))
            sb2.Append("[Code],")

            ' A point with any Subsid or SurfBldg text is stored as 明显, otherwise as 隐蔽. Nothing
            ' counts as empty here.
            Dim c1 As String = "隐蔽"
            If Subsid <> "" Or SurfBldg <> "" Then
                c1 = "明显"
            End If
            sb1.Append("'" & c1 & "',")
            sb2.Append("[Visibility],")
            ' Every entry in both lists ends with a comma, so one character is trimmed from each
            ' before they are placed in the column and value lists.
            sb1.Length -= 1
            sb2.Length -= 1

            ' Column names and value slots line up one to one because both builders were appended
            ' in the same steps.
            sql = "insert into Point(" & sb2.ToString & ") values(" & sb1.ToString & ")"
            Dim cmd As New System.Data.OleDb.OleDbCommand(sql, conn1)
            For Each value As Object In values
                cmd.Parameters.AddWithValue("?", value)
            Next
            cmd.ExecuteNonQuery()
            ' Reloading the inserted row gives Update the stored values and number it needs for
            ' comparisons and WHERE keys.
            sql = "select * from Point where dh = ?"
            Dim datatable1 As New System.Data.DataTable
            Dim dataadapter1 As New System.Data.OleDb.OleDbDataAdapter(sql, conn1)
            dataadapter1.SelectCommand.Parameters.AddWithValue("?", If(_pointNo, ""))
            dataadapter1.Fill(datatable1)
            If datatable1.Rows.Count > 0 Then
                _dataRow = datatable1.Rows(0)
            End If
        End Sub
        ''' <summary>
        ''' Removes only the Point row matching the current _pointNo. Line and ZB rows that
        ''' reference the number are left as they are.
        ''' </summary>
        Public Sub deletePoint(ByVal conn1 As System.Data.OleDb.OleDbConnection)
            Dim sql As String = "delete  * from Point where dh = ?"
            Dim cmd1 As New System.Data.OleDb.OleDbCommand(sql, conn1)
            cmd1.Parameters.AddWithValue("?", If(_pointNo, ""))
            cmd1.ExecuteNonQuery()
        End Sub


#Region "下拉框"
        ''' <summary>
        ''' Each nested class overrides GetStandardValues to hand the property grid a fixed list for
        ''' one property. PS_Type offers four codes.
        ''' </summary>
        Public Class PS_Type
            Inherits StringArray

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New TypeConverter.StandardValuesCollection(New String() {"HS", "YS", "WS", "AS"})
            End Function

        End Class
        ''' <summary>
        ''' The point-feature list. Its first entry, 直线点, is also the default key for the code
        ''' lookup.
        ''' </summary>
        Public Class PS_Feature
            Inherits StringArray

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New TypeConverter.StandardValuesCollection(New String() {"直线点", "拐点", "弯头", "交叉点", "三通", "四通", "五通", "多通", "非普查区去向", "变径", "变材点", "变坡点", "变深点", "转折点", "起始点", "终止点", "进出房点", "裸露点", "井边点", "偏心点"})
            End Function

        End Class
        ''' <summary>
        ''' The list of ancillary items. A point with any of these set is stored as 明显 by Insert.
        ''' </summary>
        Public Class PS_Subsid
            Inherits StringArray
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New TypeConverter.StandardValuesCollection(New String() {"检查井", "跌水井", "水封井", "冲洗井", "排气井", "沉泥井", "溢流井", "倒虹井", "泵井", "连接暗井", "未知井", "通风井", "阀门", "雨落口", "出水口", "进水口", "预留口", "化粪池", "隔油池", "沉淀池", "雨篦", "污篦", "方沟"})
            End Function

        End Class
        ''' <summary>
        ''' The list of surface structures. A non-empty SurfBldg takes priority in the code lookup.
        ''' </summary>
        Public Class PS_SurfBldg
            Inherits StringArray

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New TypeConverter.StandardValuesCollection(New String() {"污水处理厂", "排污装置", "小区污水处理站", "排水泵站", "压力调节塔", "暗沟地面出口", "出口闸"})
            End Function

        End Class
        ''' <summary>
        ''' The list of joint types offered for the Interface field.
        ''' </summary>
        Public Class PS_Interface
            Inherits StringArray
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New TypeConverter.StandardValuesCollection(New String() {"柔性接口", "刚性接口", "焊接", "热熔", "粘接", "其它"})
            End Function
        End Class
#End Region

#Region "枚举"
        ''' <summary>
        ''' Numbered from 1, so 人行道 = 1 through 其它 = 5.
        ''' </summary>
        Public Enum PointPositionEnum
            人行道 = 1
            车行道
            辅道
            绿化
            其它
        End Enum
        ''' <summary>
        ''' No explicit start, so 新建 = 0 through 报废 = 3.
        ''' </summary>
        Public Enum statusEnum
            新建
            改建
            扩建
            报废
        End Enum
        ''' <summary>
        ''' Numbered from 1, so 探测 = 1 through 推测 = 4.
        ''' </summary>
        Public Enum DataSourceEnum
            探测 = 1
            施工图
            竣工图
            推测
        End Enum
#End Region
    End Class


    <TypeConverter(GetType(PropertyOrdering.PropertySorter))> _
    Partial Public Class DLPoint
        ''' <summary>
        ''' dr is a public DataRow field. The private fields below back the grid properties, and the
        ''' PropertySorter converter on the class orders those properties by their PropertyOrder
        ''' values.
        ''' </summary>
        Public dr As System.Data.DataRow
        Private id As Long
        ''' <summary>
        ''' dbSource is passed to Module1.cfdh when the point number is checked for duplicates.
        ''' </summary>
        Private dbSource As String
        Private Type As String
        Private dh As String
        Private Feature As String
        Private Subsid As String
        Private SurfBldg As String
        Private FeaMaterial As String
        Private Model As String
        Private X As Double
        Private Y As Double
        Private High As Double
        Private PointPosition As PointPositionEnum
        Private Address As String
        Private Note As String
        Private WellDeep As Double
        Private WellShape As String
        Private WellMaterial As String
        Private WellSize As String
        Private LampNum As Long
        Private PoleHigh As Double
        Private Offset As String
        Private MDate As Date
        Private SDate As Date
        Private Belong As String
        Private SUnit As String
        Private [Operator] As String
        Private DataSource As DataSourceEnum
        Private status As statusEnum

        ''' <summary>
        ''' PropertyOrder numbers have gaps, such as 2, 7 and 10, so only their relative order
        ''' matters within each category.
        ''' </summary>
        <Category("1.基本属性"), Description("管线点类别"), PropertyOrdering.PropertyOrder(1), TypeConverter(GetType(DL_Type))> _
        Public Property 管线点类别() As String
            Get
                Return Type
            End Get
            Set(ByVal value As String)
                Type = value
            End Set
        End Property

        <Category("1.基本属性"), Description("管点预编点号"), PropertyOrdering.PropertyOrder(3)> _
        Public Property 管点预编点号() As String
            Get
                Return dh
            End Get
            Set(ByVal value As String)
                ' When Module1.cfdh reports the new number as a duplicate for dbSource, a message
                ' box is shown and the old number is kept. Otherwise the new number is stored.
                Dim isDuplicate As Boolean = Module1.cfdh(value, dbSource)
                If isDuplicate Then
                    MsgBox("点号重复", MsgBoxStyle.OkOnly, Nothing)
                    Return
                End If
                dh = value
            End Set
        End Property

        <Category("1.基本属性"), Description(""), PropertyOrdering.PropertyOrder(4), TypeConverter(GetType(DL_Feature))> _
        Public Property 点特征() As String
            Get
                Return Feature
            End Get
            Set(ByVal value As String)
                Feature = value
            End Set
        End Property

        <Category("1.基本属性"), Description(""), PropertyOrdering.PropertyOrder(5), TypeConverter(GetType(DL_Subsid))> _
        Public Property 附属物() As String
            Get
                Return Subsid
            End Get
            Set(ByVal value As String)
                Subsid = value
            End Set
        End Property

        <Category("1.基本属性"), Description(""), PropertyOrdering.PropertyOrder(6), TypeConverter(GetType(DL_SurfBldg))> _
        Public Property 地面构筑物() As String
            Get
                Return SurfBldg
            End Get
            Set(ByVal value As String)
                SurfBldg = value
            End Set
        End Property

        <Category("1.基本属性"), Description("点特征、附属物和地面建（构）筑物的材质"), PropertyOrdering.PropertyOrder(8)> _
        Public Property 点特征材质() As String
            Get
                Return FeaMaterial
            End Get
            Set(ByVal value As String)
                FeaMaterial = value
            End Set
        End Property

        <Category("1.基本属性"), Description("对应于管线点附属物的类型，如弹性座封阀、普通闸阀、控制柜、控制箱等"), PropertyOrdering.PropertyOrder(9)> _
        Public Property 附属物类型() As String
            Get
                Return Model
            End Get
            Set(ByVal value As String)
                Model = value
            End Set
        End Property

        ''' <summary>
        ''' The X, Y and height properties are edited through pEditor rather than the default grid
        ''' editor.
        ''' </summary>
        <Category("2.位置"), Description("采用深圳市独立坐标系，为平面纵坐标"), PropertyOrdering.PropertyOrder(11), Editor(GetType(pEditor), GetType(UITypeEditor))> _
        Public Property X坐标() As Double
            Get
                Return X
            End Get
            Set(ByVal value As Double)
                X = value
            End Set
        End Property

        <Category("2.位置"), Description("采用深圳市独立坐标系，为平面横坐标"), PropertyOrdering.PropertyOrder(12), Editor(GetType(pEditor), GetType(UITypeEditor))> _
        Public Property Y坐标() As Double
            Get
                Return Y
            End Get
            Set(ByVal value As Double)
                Y = value
            End Set
        End Property

        <Category("2.位置"), Description("地面高程"), PropertyOrdering.PropertyOrder(13), Editor(GetType(pEditor), GetType(UITypeEditor))> _
        Public Property 地面高程() As Double
            Get
                Return High
            End Get
            Set(ByVal value As Double)
                High = value
            End Set
        End Property

        ''' <summary>
        ''' The description lists codes 1 to 5, the same order PSPoint.PointPositionEnum uses.
        ''' </summary>
        <Category("2.位置"), Description("1人行道、2车行道、3辅道、4绿化、5其它"), PropertyOrdering.PropertyOrder(14)> _
        Public Property 位置() As PointPositionEnum
            Get
                Return PointPosition
            End Get
            Set(ByVal value As PointPositionEnum)
                PointPosition = value
            End Set
        End Property

        <Category("2.位置"), Description("填写管线点所在的道路名称或具体的地址。当测区内有道路，但是调查图上和实地都无道路名称时，此项填""无"""), PropertyOrdering.PropertyOrder(15)> _
        Public Property 道路名称() As String
            Get
                Return Address
            End Get
            Set(ByVal value As String)
                Address = value
            End Set
        End Property

        <Category("3.主要属性"), Description("特殊情况的说明，例如窨井中的障碍物、隔栅等"), PropertyOrdering.PropertyOrder(16)> _
        Public Property 备注() As String
            Get
                Return Note
            End Get
            Set(ByVal value As String)
                Note = value
            End Set
        End Property

        <Category("3.主要属性"), Description("管线井的井底相对于管线点地表的埋深"), PropertyOrdering.PropertyOrder(17)> _
        Public Property 井底深() As Double
            Get
                Return WellDeep
            End Get
            Set(ByVal value As Double)
                WellDeep = value
            End Set
        End Property

        <Category("3.主要属性"), Description("井盖的形状，填写圆形、矩形"), PropertyOrdering.PropertyOrder(18), TypeConverter(GetType(GX_WellShape))> _
        Public Property 井盖形状() As String
            Get
                Return WellShape
            End Get
            Set(ByVal value As String)
                WellShape = value
            End Set
        End Property

        <Category("3.主要属性"), Description("井盖的材料，填写铸铁、钢筋混凝土、复合材料、砼等"), PropertyOrdering.PropertyOrder(19)> _
        Public Property 井盖材质() As String
            Get
                Return WellMaterial
            End Get
            Set(ByVal value As String)
                WellMaterial = value
            End Set
        End Property

        <Category("3.主要属性"), Description("井盖的尺寸，填写井盖的直径或长X宽"), PropertyOrdering.PropertyOrder(20)> _
        Public Property 井盖尺寸() As String
            Get
                Return WellSize
            End Get
            Set(ByVal value As String)
                WellSize = value
            End Set
        End Property

        ''' <summary>
        ''' LampNum and PoleHigh are plain Long and Double fields with no range check in the setter.
        ''' </summary>
        <Category("3.主要属性"), Description("仅城市照明管线填写，灯杆上的灯头数量，不包括装饰灯"), PropertyOrdering.PropertyOrder(23)> _
        Public Property 灯头数() As Long
            Get
                Return LampNum
            End Get
            Set(ByVal value As Long)
                LampNum = value
            End Set
        End Property

        <Category("3.主要属性"), Description("仅城市照明管线填写，灯杆的高度，单位米。一般标准值为：路灯（6m－10m，12m－14m）、景观灯（2.5m、3m、3.5m、4m）、高杆灯18m－40m不等"), PropertyOrdering.PropertyOrder(24)> _
        Public Property 灯杆高度() As Double
            Get
                Return PoleHigh
            End Get
            Set(ByVal value As Double)
                PoleHigh = value
            End Set
        End Property

        <Category("3.主要属性"), Description("若此管线点为""偏心点""，则填写其偏离的窨井对应的管线点编号"), PropertyOrdering.PropertyOrder(25)> _
        Public Property 管偏井的点号() As String
            Get
                Return Offset
            End Get
            Set(ByVal value As String)
                Offset = value
            End Set
        End Property

        ''' <summary>
        ''' The setter stores any Date the grid parses. The format in the description is guidance
        ''' only and is not checked here.
        ''' </summary>
        <Category("4.其他属性"), Description("填写年、月、日之间用"" / ""连接，如：2010/03/10。若月日不清，可用01代替"), PropertyOrdering.PropertyOrder(26)> _
        Public Property 埋设日期() As Date
            Get
                Return MDate
            End Get
            Set(ByVal value As Date)
                MDate = value
            End Set
        End Property

        <Category("4.其他属性"), Description("填写年、月、日之间用"" / ""连接，如：2010/03/10。"), PropertyOrdering.PropertyOrder(27)> _
        Public Property 探测日期() As Date
            Get
                Return SDate
            End Get
            Set(ByVal value As Date)
                SDate = value
            End Set
        End Property

        <Category("4.其他属性"), Description("根据登记的权属单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无"""), PropertyOrdering.PropertyOrder(28)> _
        Public Property 权属单位() As String
            Get
                Return Belong
            End Get
            Set(ByVal value As String)
                Belong = value
            End Set
        End Property

        <Category("4.其他属性"), Description("根据登记的探测单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无"""), PropertyOrdering.PropertyOrder(29)> _
        Public Property 探测单位() As String
            Get
                Return SUnit
            End Get
            Set(ByVal value As String)
                SUnit = value
            End Set
        End Property

        <Category("4.其他属性"), Description("根据登记的运营单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无"""), PropertyOrdering.PropertyOrder(30)> _
        Public Property 运营单位() As String
            Get
                Return [Operator]
            End Get
            Set(ByVal value As String)
                [Operator] = value
            End Set
        End Property

        ''' <summary>
        ''' The description lists codes 1 to 4 in the same order as PSPoint.DataSourceEnum.
        ''' </summary>
        <Category("4.其他属性"), Description("1探测、2施工图、3竣工图、4推测"), PropertyOrdering.PropertyOrder(32)> _
        Public Property 数据来源() As DataSourceEnum
            Get
                Return DataSource
            End Get
            Set(ByVal value As DataSourceEnum)
                DataSource = value
            End Set
        End Property

        ''' <summary>
        ''' The description lists codes 0 to 3 in the same order as PSPoint.statusEnum.
        ''' </summary>
        <Category("4.其他属性"), Description("0新建、1改建、2扩建、3报废"), PropertyOrdering.PropertyOrder(33)> _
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
