' Reads and writes a single point record in the Point table through OleDb, and keeps the Line and
' ZB tables in step with it. Update and Insert build SQL text from the point's own properties: a
' code lookup in the gxdbm table goes over conn2, and every write goes over conn1. Both methods
' finish by reloading the stored row into _dataRow, and Update later reads that row as the point's
' previous state, so Insert or a load must run before Update. The nested StringConverter
' subclasses and enums give PropertyGrid drop-down values for the properties, and pEditor records
' which property's button was clicked.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design


Partial Public Class GXPoint

     Partial Public Class QTPoint
        '原有信息 
        '附加字段的属性信息 

        Private Shared Function SqlText(ByVal value As String) As String
            ' Nothing is returned unchanged; concatenating Nothing in VB gives an empty string, so
            ' it becomes an empty literal. Otherwise each single quote is doubled so the text can
            ' sit inside a quoted SQL literal, for example a'b becomes a''b.
            If value Is Nothing Then Return value
            Return value.Replace("'", "''")
        End Function

        ''' <summary>
        ''' Builds a SET list from the current properties and applies it to the Point row whose dh
        ''' equals the value stored in _dataRow. It then shifts the elevations of connected Line
        ''' rows, renames Line and ZB references to the new dh, and, when coordinates changed,
        ''' copies them into ZB and Line.
        ''' </summary>
        Public Sub Update(ByVal conn1 As OleDb.OleDbConnection, ByVal conn2 As OleDb.OleDbConnection)
            Dim strSql As String
            Dim cmd As OleDb.OleDbCommand


            Dim sbString As New System.Text.StringBuilder
            sbString.Append("dh = '" & SqlText(dh) & "',") '点号 
            sbString.Append("Type = '" & SqlText(Type) & "',") '类型 
            sbString.Append("Feature = '" & SqlText(Feature) & "',") '特征描述 
            sbString.Append("Subsid = '" & SqlText(Subsid) & "',") '窨井 
            ' X, Y, High and WellDeep are written only when non-zero, so a zero leaves the stored
            ' value untouched rather than overwriting it with 0.
            If X <> 0 Then sbString.Append("X = " & X & ",") '原 图面X坐标(东) 
            If Y <> 0 Then sbString.Append("Y = " & Y & ",") '图面Y坐标(北) 
            If High <> 0 Then sbString.Append("High = " & High & ",") '海拔高程 
            sbString.Append("Address = '" & SqlText(Address) & "',") '安装地址 
            sbString.Append("Belong = '" & SqlText(Belong) & "',") '权属单位 
            sbString.Append("SUnit = '" & SqlText(SUnit) & "',") '测量单位 
            ' Dates and enums are written as Insert writes them: the full
            ' date-time text and the enum's numeric value. An empty date is written as Null.
            sbString.Append("MDate = " & If(MDate = Date.MinValue, "Null", "'" & Convert.ToString(MDate) & "'") & ",") '测量时间 
            sbString.Append("SDate = " & If(SDate = Date.MinValue, "Null", "'" & Convert.ToString(SDate) & "'") & ",") '上传时间 
            ' Enum properties are stored as their integer value written as quoted text, for
            ' example statusEnum value 2 is written as '2'.
            sbString.Append("status = '" & Convert.ToString(CInt(status)) & "',") '状态 
            sbString.Append("PointPosition = '" & Convert.ToString(CInt(PointPosition)) & "',") '点位位置 
            sbString.Append("Operator = '" & SqlText(If([Operator], "")) & "',") '测量人员 
            sbString.Append("[Note] = '" & SqlText(Note) & "',")


            sbString.Append("SurfBldg = '" & SqlText(SurfBldg) & "',")
            If WellDeep <> 0 Then sbString.Append("WellDeep = " & WellDeep & ",") '沉头深 
            sbString.Append("WellShape = '" & SqlText(If(WellShape, "")) & "',") '窨井形状 
            sbString.Append("WellMaterial = '" & SqlText(WellMaterial) & "',") '窨井材质 
            sbString.Append("WellSize = '" & SqlText(WellSize) & "',") '窨井规格 
            sbString.Append("Offset = '" & SqlText(Offset) & "',") '点位偏心 

            sbString.Append("FeaMaterial = '" & SqlText(FeaMaterial) & "',") '特征材质 
            sbString.Append("DataSource = '" & Convert.ToString(CInt(DataSource)) & "',") '数据来源 

            Dim strZType As String
            '根据code得到附加的图层
            strZType = Getdalei(Type)

            ' The ZType column stores Getdalei's result for Type, and the same value narrows the
            ' gxdbm code lookup below.
            sbString.Append("ZType = '" & SqlText(strZType) & "',") '类型 

            '得到图幅编号(MapCode)
            Dim px As Integer
            Dim py As Integer
            Dim strmapCode As String = ""
            ' The map code is the two whole-number cell indices in 500-unit steps, truncated
            ' toward zero. Example: Y 81250 and X 9750 give py Fix(1250/500) = 2 and px
            ' Fix(1750/500) = 3, so the result is "00203". A Y just below the origin, such as
            ' 79800, also gives 0 because of truncation.
            Try
                '以广州独立坐标为准 
                py = CInt(Fix((Y - 80000) / 500))
                px = CInt(Fix((X - 8000) / 500))
                strmapCode = py.ToString("000") & px.ToString("00")
            Catch
            End Try
            ' strmapCode is assigned only after both indices succeed, so any exception in the Try,
            ' such as an overflow in CInt, leaves it empty and an empty MapCode is written.
            sbString.Append("MapCode = '" & strmapCode & "',") '图幅编号 


            '得到code
            '(1)如果窨井不为空，则code永远是窨井
            '(2)否则 如果地面建筑不为空，则code永远是地面建筑
            '(3)其他情况根据编码列表进行匹配(匹配不上则使用直线点)
            Dim strCode As String = ""
            Dim strDefaultCode As String = "直线点"
            ' In this code SurfBldg is checked first, then Subsid, then Feature. In VB a Nothing
            ' string compares equal to "", so Nothing counts as empty here.
            If SurfBldg <> "" Then
                strDefaultCode = SurfBldg
            ElseIf Subsid <> "" Then
                strDefaultCode = (Subsid)
            ElseIf Not String.IsNullOrEmpty(Feature) Then
                strDefaultCode = Feature
            End If

            ' Takes GXBM from the first gxdbm row that matches both the chosen text and ZType. If
            ' nothing matches, the lookup is retried with the fixed default text, and if that also
            ' fails Code stays empty.
            strSql = "select * from gxdbm where DTZFSW = '" & SqlText(strDefaultCode) & "' and GXZL  ='" & SqlText(strZType) & "'"
            Dim da As New OleDb.OleDbDataAdapter(strSql, conn2)

            Dim dt As New DataTable
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                strCode = CStr(dt.Rows(0)("GXBM"))
            Else
                '匹配不上则使用直线点进行匹配
                strSql = "select * from gxdbm where DTZFSW = '直线点' and GXZL  ='" & SqlText(strZType) & "'"
                da = New OleDb.OleDbDataAdapter(strSql, conn2)
                dt = New DataTable
                da.Fill(dt)
                If dt.Rows.Count > 0 Then
                    strCode = CStr(dt.Rows(0)("GXBM"))
                End If
            End If

            ' Code is appended last and without a trailing comma, so it closes the SET list. Any
            ' new column must be added before it with its own comma.
            sbString.Append("Code = '" & SqlText(strCode) & "'") '管线编码


            Dim X0, Y0, H0 As Double

            ' The previously stored values come from _dataRow, with a database Null read as 0.
            X0 = If(_dataRow.IsNull("X"), 0, Convert.ToDouble(_dataRow("X")))
            Y0 = If(_dataRow.IsNull("Y"), 0, Convert.ToDouble(_dataRow("Y")))
            H0 = If(_dataRow.IsNull("High"), 0, Convert.ToDouble(_dataRow("High")))
            '原点号 
            Dim qdh As String
            qdh = _dataRow("dh").ToString()
            ' A zero property means no new value, which mirrors the SET list above: X 0 with a
            ' stored X0 of 500 gives X1 500 and no coordinate change.
            Dim X1 As Double = If(X <> 0, X, X0)
            Dim Y1 As Double = If(Y <> 0, Y, Y0)
            Dim H1 As Double = If(High <> 0, High, H0)
            If X1 <> X0 Or Y1 <> Y0 Or H1 <> H0 Then
                changeZB = True
            End If

            '海拔差
            Dim VH As Double
            ' VH is the new elevation minus the old one. Example: H0 12.50 and High 13.00 give VH
            ' 0.50, which is added to the bottom and crown of every segment that starts or ends at
            ' this point.
            VH = H1 - H0

            '更新起点
            strSql = "update line set startbottom= startbottom +  " & VH & ",startcrow = startcrow  + " & VH & " where qdh = '" & SqlText(qdh) & "'"
            ' The elevation shift matches Line rows by the old name qdh, so it must run before the
            ' rename statements below. It runs even when VH is 0, in which case it adds nothing.
            cmd = New OleDb.OleDbCommand(strSql, conn1)
            cmd.ExecuteNonQuery()
            '更新终点
            strSql = "update line set endbottom= endbottom  + " & VH & ",endcrow =endcrow  + " & VH & " where zdh = '" & SqlText(qdh) & "'"
            cmd = New OleDb.OleDbCommand(strSql, conn1)
            cmd.ExecuteNonQuery()

            ' The Point row is matched by the old point number taken from _dataRow, so renaming dh
            ' in the grid still finds the stored row. _dataRow must therefore hold the row as last
            ' loaded, inserted or updated.
            strSql = "update Point set " & sbString.ToString & " where dh = '" & SqlText(qdh) & "'"
            cmd = New OleDb.OleDbCommand(strSql, conn1)
            cmd.ExecuteNonQuery()
            ' Line endpoints and ZB rows are renamed only after the Point row is written. The
            ' lookup uses the old number qdh and writes the new dh.
            strSql = "update Line set qdh ='" & SqlText(dh) & "' where qdh = '" & SqlText(qdh) & "'"
            cmd = New OleDb.OleDbCommand(strSql, conn1)
            cmd.ExecuteNonQuery()
            strSql = "update Line set zdh ='" & SqlText(dh) & "' where zdh = '" & SqlText(qdh) & "'"
            cmd = New OleDb.OleDbCommand(strSql, conn1)
            cmd.ExecuteNonQuery()
            strSql = "update ZB set DH ='" & SqlText(dh) & "' where DH = '" & SqlText(qdh) & "'"
            cmd = New OleDb.OleDbCommand(strSql, conn1)
            cmd.ExecuteNonQuery()
            ' Gxbh is rebuilt by concatenating qdh and zdh on every line that touches the renamed
            ' point. It runs after both renames so it picks up the new name.
            strSql = "update Line set Gxbh =qdh + zdh where qdh = '" & SqlText(dh) & "' or zdh = '" & SqlText(dh) & "'"
            cmd = New OleDb.OleDbCommand(strSql, conn1)
            cmd.ExecuteNonQuery()

            ' These statements match on the new dh because the renames have already run. X1, Y1
            ' and H1 keep the stored values for any coordinate left at zero.
            If changeZB = True Then
                strSql = "update ZB set X=" & X1 & ",Y=" & Y1 & ",H=" & H1 & ",tfbh='" & strmapCode & "' where DH='" & SqlText(dh) & "'"
                cmd = New OleDb.OleDbCommand(strSql, conn1)
                cmd.ExecuteNonQuery()
                strSql = "update Line set startx=" & X1 & ",starty=" & Y1 & ",starth=" & H1 & " where qdh='" & SqlText(dh) & "'"
                cmd = New OleDb.OleDbCommand(strSql, conn1)
                cmd.ExecuteNonQuery()
                strSql = "update Line set endx=" & X1 & ",endy=" & Y1 & ",endh=" & H1 & " where zdh='" & SqlText(dh) & "'"
                cmd = New OleDb.OleDbCommand(strSql, conn1)
                cmd.ExecuteNonQuery()
            End If

            ' Reloads the row so that a later Update compares against what is now stored.
            Dim adapter As New OleDb.OleDbDataAdapter("select * from Point where dh = '" & SqlText(dh) & "'", conn1)
            dt = New DataTable
            adapter.Fill(dt)
            If dt.Rows.Count > 0 Then
                _dataRow = dt.Rows(0)
            End If

        End Sub
        ''' <summary>
        ''' Adds one Point row from the current properties plus the project name and number, and
        ''' resolves ZType, MapCode, Code and Visibility the same way Update does. It then loads the
        ''' stored row into _dataRow so that a later Update has a baseline to compare against.
        ''' </summary>
        Public Sub Insert(ByVal conn1 As OleDb.OleDbConnection, ByVal conn2 As OleDb.OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String)
            Dim strSql As String
            Dim cmd As OleDb.OleDbCommand


            ' sb collects the values and sbString the matching bracketed column names. Each value
            ' is appended together with its column, so the nth value lines up with the nth column.
            Dim sb As New System.Text.StringBuilder
            Dim sbString As New System.Text.StringBuilder
            sb.Append("'" & SqlText(Prj_Name) & "',")
            sbString.Append("[Prj_Name],")
            sb.Append("'" & SqlText(Prj_No) & "',")
            sbString.Append("[Prj_No],")
            sb.Append("'" & SqlText(dh) & "',")
            sbString.Append("[dh],")
            sb.Append("'" & SqlText(Type) & "',")
            sbString.Append("[Type],")

            Dim ZType As String
            ZType = Getdalei(Type)
            sb.Append("'" & SqlText(ZType) & "',")
            sbString.Append("[ZType],")
            sb.Append("'" & SqlText(Feature) & "',")
            sbString.Append("[Feature],")
            sb.Append("'" & SqlText(Subsid) & "',")
            sbString.Append("[Subsid],")
            ' Unlike Update, the numeric fields are always written, including zero.
            sb.Append(X.ToString & ",")
            sbString.Append("[X],")
            sb.Append(Y.ToString & ",")
            sbString.Append("[Y],")
            sb.Append(High.ToString & ",")
            sbString.Append("[High],")
            sb.Append("'" & SqlText(Address) & "',")
            sbString.Append("[Address],")
            sb.Append("'" & SqlText(Belong) & "',")
            sbString.Append("[Belong],")
            sb.Append("'" & SqlText(SUnit) & "',")
            sbString.Append("[SUnit],")
            ' Dates are written as quoted text even when unset, so Date.MinValue is stored as its
            ' text form rather than Null.
            sb.Append("'" & Convert.ToString(MDate) & "',")
            sbString.Append("[MDate],")
            sb.Append("'" & Convert.ToString(SDate) & "',")
            sbString.Append("[SDate],")
            sb.Append("'" & Convert.ToString(CInt(status)) & "',")
            sbString.Append("[status],")
            sb.Append("'" & Convert.ToString(CInt(PointPosition)) & "',")
            sbString.Append("[PointPosition],")
            sb.Append("'" & SqlText([Operator]) & "',")
            sbString.Append("[Operator],")
            sb.Append("'" & SqlText(Note) & "',")
            sbString.Append("[Note],")

            sb.Append("'" & SqlText(SurfBldg) & "',")
            sbString.Append("[SurfBldg],")
            sb.Append(WellDeep.ToString & ",")
            sbString.Append("[WellDeep],")
            sb.Append("'" & SqlText(WellShape) & "',")
            sbString.Append("[WellShape],")
            sb.Append("'" & SqlText(WellMaterial) & "',")
            sbString.Append("[WellMaterial],")
            sb.Append("'" & SqlText(WellSize) & "',")
            sbString.Append("[WellSize],")
            sb.Append("'" & SqlText(Offset) & "',")
            sbString.Append("[Offset],")
            sb.Append("'" & SqlText(FeaMaterial) & "',")
            sbString.Append("[FeaMaterial],")
            sb.Append("'" & Convert.ToString(CInt(DataSource)) & "',")
            sbString.Append("[DataSource],")
            '得到图幅编号(MapCode)
            Dim px As Integer
            Dim py As Integer
            Dim strmapCode As String = ""
            ' The map code is computed exactly as in Update, with an empty string when the
            ' conversion throws.
            Try
                '以广州独立坐标为准 
                py = CInt(Fix((Y - 80000) / 500))
                px = CInt(Fix((X - 8000) / 500))
                strmapCode = py.ToString("000") & px.ToString("00")
            Catch
            End Try
            sb.Append("'" & strmapCode & "',")
            sbString.Append("[MapCode],")


            '得到code
            '(1)如果窨井不为空，则code永远是窨井
            '(2)否则 如果地面建筑不为空，则code永远是地面建筑
            '(3)其他情况根据编码列表进行匹配(匹配不上则使用直线点)
            Dim VisibleStr As String
            Dim strSql1 As String
            Dim da As OleDb.OleDbDataAdapter
            Dim dt As DataTable

            Dim strCode As String = ""
            Dim strDefaultCode As String = "直线点"
            ' The code lookup here uses the same priority order and the same fallback rules as
            ' Update.
            If SurfBldg <> "" Then
                strDefaultCode = SurfBldg
            ElseIf Subsid <> "" Then
                strDefaultCode = (Subsid)
            ElseIf Not String.IsNullOrEmpty(Feature) Then
                strDefaultCode = (Feature.ToString)
            End If

            strSql1 = "select * from gxdbm where DTZFSW = '" & SqlText(strDefaultCode) & "' and GXZL  ='" & SqlText(ZType) & "'"
            da = New OleDb.OleDbDataAdapter(strSql1, conn2)
            dt = New DataTable
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                strCode = CStr(dt.Rows(0)("GXBM"))
            Else
                '匹配不上则使用直线点进行匹配
                strSql1 = "select * from gxdbm where DTZFSW = '直线点' and GXZL  ='" & SqlText(ZType) & "'"
                da = New OleDb.OleDbDataAdapter(strSql1, conn2)
                dt = New DataTable
                da.Fill(dt)
                If dt.Rows.Count > 0 Then
                    strCode = CStr(dt.Rows(0)("GXBM"))
                End If
            End If

            sb.Append("'" & SqlText(strCode) & "',")
            sbString.Append("[Code],")

            ' Visibility takes the second value when either Subsid or SurfBldg is non-empty, and
            ' the first value otherwise.
            VisibleStr = "隐蔽"
            If Subsid <> "" Or SurfBldg <> "" Then
                VisibleStr = "明显"
            End If
            sb.Append("'" & VisibleStr & "',")
            sbString.Append("[Visibility],")

            '删除最后一个逗号
            sb.Length -= 1
            ' Every append above ends with a comma, so one character is removed from each builder
            ' to close the lists.
            sbString.Length -= 1

            strSql = "insert into Point(" & sbString.ToString & ") values(" & sb.ToString & ")"

            cmd = New OleDb.OleDbCommand(strSql, conn1)
            cmd.ExecuteNonQuery()


            ' If several rows share this dh, the first one returned becomes _dataRow.
            strSql = "select * from Point where dh = '" & SqlText(dh) & "'"
            dt = New DataTable
            Dim adapter As New OleDb.OleDbDataAdapter(strSql, conn1)
            adapter.Fill(dt)
            If dt.Rows.Count > 0 Then
                _dataRow = dt.Rows(0)
            End If


        End Sub
        ''' <summary>
        ''' Deletes the Point rows matching the current dh property, not the value kept in _dataRow.
        ''' Line and ZB rows are not touched.
        ''' </summary>
        Public Sub deletePoint(ByVal conn1 As OleDb.OleDbConnection)
            Dim strSql As String
            Dim cmd As OleDb.OleDbCommand
            strSql = "delete  * from Point where dh = '" & SqlText(dh) & "'"
            cmd = New OleDb.OleDbCommand(strSql, conn1)
            cmd.ExecuteNonQuery()

        End Sub
        '图层 
        Public Class QT_Type
            Inherits StringArray
            ''' <summary>
            ''' Fixed drop-down choices for Type. Because the base class marks the list as
            ''' non-exclusive, other text can still be typed.
            ''' </summary>
            Public Overloads Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
                Return New StandardValuesCollection(New String() {"BM", "ZH"})
            End Function
        End Class
        '特征描述 
        Public Class QT_Feature
            Inherits StringArray
            Public Overloads Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
                Return New StandardValuesCollection(New String() {"直线点", "弯头", "拐点", "交叉点", "三通", "四通", "五通", "多通", "非普查区去向", "变径", "变材点", "变坡点", "变深点", "井边点", "偏心点", "裸露点", "起始点", "终止点"})
            End Function
        End Class
        '窨井 
        Public Class QT_Subsid
            Inherits StringArray
            Public Overloads Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
                Return New StandardValuesCollection(New String() {"窨井"})
            End Function
        End Class
        '数据来源 
        Public Enum DataSourceEnum
            探测 = 1
            施工图 = 2
            竣工图 = 3
            推测 = 4
        End Enum
        '状态 
        Public Enum statusEnum
            新建 = 0
            改建 = 1
            扩建 = 2
            报废 = 3
        End Enum
        '点位位置 
        Public Enum PointPositionEnum
            人行道 = 1
            车行道 = 2
            辅道 = 3
            绿化 = 4
            其它 = 5
        End Enum

    End Class
    ''' <summary>
    ''' Base converter that turns on a standard-values drop-down in the PropertyGrid. The list is
    ''' empty here, and GetStandardValuesExclusive returns False so free text stays allowed;
    ''' subclasses only override GetStandardValues.
    ''' </summary>
    Public Class StringArray
        Inherits StringConverter
        Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
            Return New StandardValuesCollection(New String() {})
        End Function
        Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
            Return False
        End Function
    End Class
    '窨井形状 
    Public Class GX_WellShape

        Inherits StringArray
        ''' <summary>
        ''' Drop-down choices for WellShape, which stay open to typed values through StringArray.
        ''' </summary>
        Public Overloads Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
            Return New StandardValuesCollection(New String() {"圆形", "矩形"})
        End Function
    End Class
    ''' <summary>
    ''' The Modal edit style makes the PropertyGrid show a button for the property. EditValue opens
    ''' no dialog and returns the value unchanged.
    ''' </summary>
    Public Class pEditor
        Inherits UITypeEditor
        Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.Modal
        End Function
        Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As [Object]
            Dim editorService As IWindowsFormsEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
            If editorService IsNot Nothing Then
                ' This runs only when the editor service is available. It stores the name of the
                ' clicked property in ClickStatus so other code can react to which button was
                ' pressed.
                ClickStatus = context.PropertyDescriptor.Name
            End If
            Return value
        End Function
        Public Overrides Function GetPaintValueSupported(ByVal context As ITypeDescriptorContext) As Boolean
            Return False
        End Function
    End Class

End Class
