' Holds two kinds of pipeline point, each of which can become one row of the Point table in an OLE
' DB database. GYPoint's Insert builds a parameterized insert column by column, derives the
' category group, map sheet code, pipeline code and visibility along the way, then reads the new
' row back by point number into DataRow. deletePoint removes rows by that same number. QTPoint
' exposes its fields as ordered, categorized properties for a property grid and can be loaded from
' a DataRow. Its long constructor fills in defaults, opens the point database and the code
' database, and inserts itself at once. The GY_ classes supply fixed lists of standard values for
' property editing.
Imports System.Math
Imports System.Text
Imports System.Data.OleDb
Imports System.ComponentModel
Imports PipelineTools.PropertyOrdering
Imports System.Drawing.Design

Partial Public Class GXPoint

    Partial Public Class GYPoint

        ''' <summary>
        ''' Insert stores these enums by name, not by number, because Convert.ToString on an enum
        ''' value yields the member name, for example "施工图" rather than "2".
        ''' </summary>
        Public Enum DataSourceEnum        '数据来源  1探测、2施工图、3竣工图、4推测
            探测 = 1
            施工图 = 2
            竣工图 = 3
            推测 = 4
        End Enum
        Public Enum PointPositionEnum     '1人行道、2车行道、3辅道、4绿化、5其它
            人行道 = 1
            车行道 = 2
            辅道 = 3
            绿化 = 4
            其它 = 5
        End Enum
        ''' <summary>
        ''' 新建 is 0, so a status field that was never assigned already reads as 新建.
        ''' </summary>
        Public Enum statusEnum    '0新建、1改建、2扩建、3报废
            新建 = 0
            改建 = 1
            扩建 = 2
            报废 = 3
        End Enum

        ''' <summary>
        ''' Both connections must already be open: conn1 receives the new Point row, and conn2
        ''' supplies the gxdbm code table. Column names go into builder2, one ? placeholder per
        ''' column goes into builder, and the value goes into values, all in the same order. OLE DB
        ''' binds ? parameters by position, so adding or removing a column means changing all three
        ''' together.
        ''' </summary>
        Public Sub Insert(ByVal conn1 As Data.OleDb.OleDbConnection, ByVal conn2 As Data.OleDb.OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String)

            Dim cmd As OleDbCommand '定义SQL命令
            Dim sql As String
            Dim da As OleDbDataAdapter '定义数据适配器
            Dim dt As DataTable '定义数据表

            Dim builder As New StringBuilder
            Dim builder2 As StringBuilder
            builder2 = New StringBuilder
            Dim values As New List(Of Object)

            ' Project name and number come from the caller rather than from the point, so every
            ' inserted row is tagged with its project.
            builder.Append("?,")
            values.Add(Prj_Name)
            builder2.Append("[Prj_Name],")

            builder.Append("?,")
            values.Add(Prj_No)
            builder2.Append("[Prj_No],")

            ' The point number goes into column dh, which is also the key used below to read the
            ' row back and by deletePoint to remove it.
            builder.Append("?,")
            values.Add(PointNumber)
            builder2.Append("[dh],")

            builder.Append("?,")    '管线点类别
            values.Add(Type)
            builder2.Append("[Type],")

            ' ZType is written as its own column and is also the GXZL filter for both code lookups
            ' further down.
            Dim ZType As String = Module1.Getdalei(Type)        '根据管线点类别获取管线点大类
            builder.Append("?,")
            values.Add(ZType)
            builder2.Append("[ZType],")

            builder.Append("?,")    '点特征
            values.Add(Feature)
            builder2.Append("[Feature],")

            builder.Append("?,")    '附属物
            values.Add(Subsid)
            builder2.Append("[Subsid],")

            builder.Append("?,")    '坐标X
            values.Add(X)
            builder2.Append("[X],")

            builder.Append("?,")    '坐标Y
            values.Add(Y)
            builder2.Append("[Y],")

            builder.Append("?,")    '地面高程
            values.Add(High)
            builder2.Append("[High],")

            builder.Append("?,")    '地址
            values.Add(Address)
            builder2.Append("[Address],")

            builder.Append("?,")    '权属单位
            values.Add(Belong)
            builder2.Append("[Belong],")

            builder.Append("?,")    '探测单位
            values.Add(SUnit)
            builder2.Append("[SUnit],")

            ' Convert.ToString formats dates with the current culture, so the stored text depends
            ' on the machine's regional settings.
            builder.Append("?,")    '埋设日期
            values.Add(Convert.ToString(MDate))
            builder2.Append("[MDate],")

            builder.Append("?,")    '探测日期
            values.Add(Convert.ToString(SDate))
            builder2.Append("[SDate],")

            builder.Append("?,")    '现状
            values.Add(Convert.ToString(status))
            builder2.Append("[status],")

            builder.Append("?,")    '位置
            values.Add(Convert.ToString(PointPosition))
            builder2.Append("[PointPosition],")

            builder.Append("?,")    '运营单位
            values.Add([Operator])
            builder2.Append("[Operator],")

            builder.Append("?,")   '备注
            values.Add(Note)
            builder2.Append("[Note],")

            builder.Append("?,")    '地面建构筑物
            values.Add(SurfBldg)
            builder2.Append("[SurfBldg],")

            builder.Append("?,")    '井底深
            values.Add(WellDeep)
            builder2.Append("[WellDeep],")

            builder.Append("?,")  '井盖形状
            values.Add(WellShape)
            builder2.Append("[WellShape],")

            builder.Append("?,")  '井盖材质
            values.Add(WellMaterial)
            builder2.Append("[WellMaterial],")

            builder.Append("?,")  '井盖尺寸
            values.Add(WellSize)
            builder2.Append("[WellSize],")

            builder.Append("?,")  '偏心点号
            values.Add(Offset)
            builder2.Append("[Offset],")

            builder.Append("?,")  '点特征材质
            values.Add(FeaMaterial)
            builder2.Append("[FeaMaterial],")

            builder.Append("?,")  '数据来源
            values.Add(Convert.ToString(DataSource))
            builder2.Append("[DataSource],")

            ' If the conversion throws, for example when a far-off coordinate overflows Integer in
            ' CInt, MapCode stays empty and the insert goes ahead. Points below the offsets give
            ' negative parts: hh = -3 formats as "-003". Fix truncates toward zero, so anything
            ' within 500 below an offset still gives 0.
            Dim MapCode As String = ""
            Try
                ' The sheet row comes from Y and the sheet column from X, in steps of 500 after
                ' offsets of 80000 and 8000, truncated. For example, Y = 112345.6 and X = 9800 give
                ' Fix(32345.6 / 500) = 64 and Fix(1800 / 500) = 3, so MapCode is "06403".
                Dim hh As Integer = CInt(Fix((Y - 80000) / 500))
                Dim ll As Integer = CInt(Fix((X - 8000) / 500))
                MapCode = (hh).ToString("000") & (ll).ToString("00")
            Catch
            End Try
            builder.Append("?,")    '图幅号
            values.Add(MapCode)
            builder2.Append("[MapCode],")

            ' Code stays empty when neither lookup below finds a row.
            Dim Code As String = ""
            ' The lookup name is chosen by priority: surface structure, then appurtenance, then
            ' feature, then "直线点". For example, Subsid "阀门井" with Feature "三通" gives "阀门井". In VB
            ' a Nothing string compares equal to "", so Nothing counts as empty in the first two
            ' tests.
            Dim name As String = "直线点"
            If SurfBldg <> "" Then
                name = SurfBldg
            ElseIf Subsid <> "" Then
                name = (Subsid)
            ElseIf Not String.IsNullOrEmpty(Feature) Then
                name = Feature.ToString
            End If
            ' This matches the chosen name and the category group together. Only the GXBM of the
            ' first matching row is used, and any further matches are ignored.
            Dim ss As String = "select * from gxdbm where DTZFSW = ? and GXZL  =?"
            da = New OleDbDataAdapter(ss, conn2)
            da.SelectCommand.Parameters.AddWithValue("?", name)
            da.SelectCommand.Parameters.AddWithValue("?", If(ZType, ""))
            dt = New DataTable
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                Code = dt.Rows(0)("GXBM")
            Else
                ' Fallback: a name with no entry for this group takes the group's generic "直线点"
                ' code. A point therefore still gets a code unless the group itself is missing
                ' from gxdbm.
                ss = "select * from gxdbm where DTZFSW = '直线点' and GXZL  =?"
                da = New OleDbDataAdapter(ss, conn2)
                da.SelectCommand.Parameters.AddWithValue("?", If(ZType, ""))
                dt = New DataTable
                da.Fill(dt)
                If dt.Rows.Count > 0 Then
                    Code = dt.Rows(0)("GXBM")
                End If
            End If
            builder.Append("?,")    '管线编码
            values.Add(Code)
            builder2.Append("[Code],")

            ' A point counts as 明显 when it has an appurtenance or a surface structure. A feature
            ' alone leaves it 隐蔽, and Nothing compares equal to "" here as well.
            Dim Visibility As String = "隐蔽"      '隐蔽性
            If Not Subsid = "" Or Not SurfBldg = "" Then Visibility = "明显"
            builder.Append("?,")        '隐蔽性
            values.Add(Visibility)
            builder2.Append("[Visibility],")

            ' This drops the trailing comma from both lists. Every column appends one, so both
            ' lists end with a comma here.
            builder.Length -= 1
            builder2.Length -= 1
            sql = "insert into Point(" & builder2.ToString & ") values(" & builder.ToString & ")"
            cmd = New OleDbCommand(sql, conn1)
            ' Nothing values are bound as "". Non-null values such as the doubles go through with
            ' their own types, in the same order as the column list.
            For Each v As Object In values
                cmd.Parameters.AddWithValue("?", If(v, CObj("")))
            Next
            ' Any database error propagates to the caller. No row is read back in that case.
            cmd.ExecuteNonQuery()

            ' The row is read back by point number. If several rows share that number, whichever
            ' the query returns first becomes DataRow. If none is found, DataRow keeps its
            ' previous value.
            sql = "select * from Point where dh = ?"
            dt = New DataTable
            da = New OleDbDataAdapter(sql, conn1)
            da.SelectCommand.Parameters.AddWithValue("?", If(PointNumber, ""))
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                DataRow = dt.Rows(0)
            End If
        End Sub

        ''' <summary>
        ''' Removes every Point row with this point number, not just one. A Nothing number is sent
        ''' as "", which targets rows with an empty dh.
        ''' </summary>
        Public Sub deletePoint(ByVal conn1 As Data.OleDb.OleDbConnection)
            Dim cmd As OleDbCommand = New OleDbCommand("delete  * from Point where dh = ?", conn1)
            cmd.Parameters.AddWithValue("?", If(PointNumber, ""))
            cmd.ExecuteNonQuery()
        End Sub

        ''' <summary>
        ''' Offers these four type codes as the standard values of a property that uses this
        ''' converter.
        ''' </summary>
        Public Class GY_Type
            Inherits StringArray

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

                Dim s(3) As String
                s(0) = "SY"
                s(1) = "RL"
                s(2) = "DQ"
                s(3) = "FS"

                Return New StandardValuesCollection(s)
            End Function
        End Class

        ''' <summary>
        ''' Offers the point features. "直线点" is also the fallback name that Insert uses when a point
        ''' has no feature.
        ''' </summary>
        Public Class GY_Feature
            Inherits StringArray

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

                Dim s(17) As String
                s(0) = "直线点"
                s(1) = "弯头"
                s(2) = "拐点"
                s(3) = "交叉点"
                s(4) = "三通"
                s(5) = "四通"
                s(6) = "五通"
                s(7) = "多通"
                s(8) = "非普查区去向"
                s(9) = "变径"
                s(10) = "变材点"
                s(11) = "变坡点"
                s(12) = "变深点"
                s(13) = "井边点"
                s(14) = "偏心点"
                s(15) = "裸露点"
                s(16) = "起始点"
                s(17) = "终止点"

                Return New StandardValuesCollection(s)
            End Function
        End Class

        ''' <summary>
        ''' Offers the appurtenance names. Many end in 井, which the QTPoint constructor treats as a
        ''' cue for well-cover defaults.
        ''' </summary>
        Public Class GY_Subsid
            Inherits StringArray

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

                Dim s(20) As String
                s(0) = "检修井"
                s(1) = "阀门井"
                s(2) = "未知井"
                s(3) = "通风井"
                s(4) = "排污装置"
                s(5) = "排液装置"
                s(6) = "预留口"
                s(7) = "盖堵"
                s(8) = "凝水缸"
                s(9) = "出入地"
                s(10) = "调压箱"
                s(11) = "燃气柜"
                s(12) = "排气阀"
                s(13) = "阀门"
                s(14) = "标志桩"
                s(15) = "测试桩"
                s(16) = "穿越桩"
                s(17) = "通讯桩"
                s(18) = "转角桩"
                s(19) = "水工保护"
                s(20) = "阀室"
                Return New StandardValuesCollection(s)
            End Function
        End Class

        ''' <summary>
        ''' Offers the surface structure names. Insert gives a non-empty surface structure first
        ''' priority as the code lookup name and marks such a point 明显.
        ''' </summary>
        Public Class GY_SurfBldg
            Inherits StringArray

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

                Dim s(2) As String
                s(0) = "锅炉房"
                s(1) = "动力站"
                s(2) = "冷却塔"

                Return New StandardValuesCollection(s)
            End Function
        End Class
    End Class

    <TypeConverterAttribute(GetType(PropertySorter))> _
    Partial Public Class QTPoint
        Private changeZB As Boolean = False
        ''' <summary>
        ''' Set only by the DataRow constructor, from the ID column.
        ''' </summary>
        Private id As Long

        ''' <summary>
        ''' Path to the point database. The duplicate-number check uses it, and the long constructor
        ''' opens it for the insert.
        ''' </summary>
        Private dbSource As String      '数据库地址

        ''' <summary>
        ''' The row this object was loaded from. Only the DataRow constructor sets it.
        ''' </summary>
        Public _dataRow As DataRow '点所对应的属性datarow
        ''' <summary>
        ''' PropertySorter orders the grid rows by PropertyOrder within each category. The numeric
        ''' prefixes on the category names keep the categories in the intended order.
        ''' </summary>
        <Category("1.基本属性"), PropertyOrder(1), _
        DescriptionAttribute("管线点类别"), _
        TypeConverterAttribute(GetType(QT_Type))> _
        Public Property 管线点类别() As String
            Get
                Return Type
            End Get
            Set(ByVal value As String)
                Type = value
            End Set
        End Property

        Private Type As String              '管线点类别
        Private dh As String              '管线点编号
            <PropertyOrderAttribute(3),
            Category("1.基本属性"),
            Description("管点预编点号")>
        Public Property 管点预编点号 As String
            Get
                Return dh
            End Get
            Set(value As String)
                ' When cfdh reports the number as taken, a message box is shown and the old number
                ' is kept, so the setter never stores a number that cfdh flags.
                Dim bl = cfdh(value, Me.dbSource)
                If bl Then
                    MsgBox("点号重复")
                Else
                    dh = value
                End If
            End Set
        End Property
            <TypeConverterAttribute(GetType(QT_Feature)),
            PropertyOrderAttribute(4),
            Category("1.基本属性"),
            Description("")>
        Public Property 点特征 As String
            Get
                Return Feature
            End Get
            Set(value As String)
                Feature = value
            End Set
        End Property
        Private Feature As String           '点特征

    <PropertyOrderAttribute(5),
    Category("1.基本属性"),
    TypeConverterAttribute(GetType(QT_Subsid)),
    Description("")>
        Public Property 附属物 As String
            Get
                Return Subsid
            End Get
            Set(value As String)
                Subsid = value
            End Set
        End Property
        Private Subsid As String            '附属物

        Private SurfBldg As String          '地面建构筑物
    <Category("1.基本属性"),
     PropertyOrderAttribute(6),
     Description("")>
        Public Property 地面构筑物 As String
            Get
                Return SurfBldg
            End Get
            Set(value As String)
                SurfBldg = value
            End Set
        End Property

        Private FeaMaterial As String       '点特征材质
    <Category("1.基本属性"),
     PropertyOrderAttribute(8),
     Description("点特征、附属物和地面建（构）筑物的材质")>
        Public Property 点特征材质 As String
            Get
                Return FeaMaterial
            End Get
            Set(value As String)
                FeaMaterial = value
            End Set
        End Property

        Private X As Double  '坐标X
        <PropertyOrderAttribute(11),
        Category("2.位置"),
        Editor(GetType(pEditor), GetType(UITypeEditor)),
        Description("采用深圳市独立坐标系，为平面纵坐标")>
        Public Property X坐标 As Double
            Get
                Return X
            End Get
            Set(value As Double)
                X = value
            End Set
        End Property

        Private Y As Double        '坐标Y值
            <Category("2.位置"),
            PropertyOrderAttribute(12),
            Editor(GetType(pEditor), GetType(UITypeEditor)),
            Description("采用深圳市独立坐标系，为平面横坐标")>
        Public Property Y坐标 As Double
            Get
                Return Y
            End Get
            Set(value As Double)
                Y = value
            End Set
        End Property

        Private High As Double      '地面高程
        <Category("2.位置"),
         PropertyOrderAttribute(13),
         Editor(GetType(pEditor), GetType(UITypeEditor)),
         Description("地面高程")>
        Public Property 地面高程 As Double
            Get
                Return High
            End Get
            Set(value As Double)
                High = value
            End Set
        End Property

        Private PointPosition As PointPositionEnum   '位置
        <Category("2.位置"),
         Description("1人行道、2车行道、3辅道、4绿化、5其它"),
         PropertyOrderAttribute(14)>
        Public Property 位置 As PointPositionEnum
            Get
                Return PointPosition
            End Get
            Set(value As PointPositionEnum)
                PointPosition = value
            End Set
        End Property
        Private Address As String          '地址
        <Category("2.位置"),
         PropertyOrderAttribute(15),
         Description("填写管线点所在的道路名称或具体的地址。当测区内有道路，但是调查图上和实地都无道路名称时，此项填""无""")>
        Public Property 道路名称 As String
            Get
                Return Address
            End Get
            Set(value As String)
                Address = value
            End Set
        End Property

        Private Note As String              '备注
        <PropertyOrderAttribute(16),
         Description("特殊情况的说明，例如窨井中的障碍物、隔栅等"),
         Category("3.主要属性")>
        Public Property 备注 As String
            Get
                Return Note
            End Get
            Set(value As String)
                Note = value
            End Set
        End Property

        Private WellDeep As Double      '井底深
        <PropertyOrderAttribute(17),
         Description("管线井的井底相对于管线点地表的埋深"),
         Category("3.主要属性")>
        Public Property 井底深 As Double
            Get
                Return WellDeep
            End Get
            Set(value As Double)
                WellDeep = value
            End Set
        End Property

        Private WellShape As String         '井盖形状
            <PropertyOrderAttribute(18),
            Category("3.主要属性"),
            Description("井盖的形状，填写圆形、矩形"),
            TypeConverterAttribute(GetType(GX_WellShape))>
        Public Property 井盖形状 As String
            Get
                Return WellShape
            End Get
            Set(value As String)
                WellShape = value
            End Set
        End Property

        Private WellMaterial As String      '井盖材质
        <PropertyOrderAttribute(19),
        Category("3.主要属性"),
        Description("井盖的材料，填写铸铁、钢筋混凝土、复合材料、砼等")>
        Public Property 井盖材质 As String
            Get
                Return WellMaterial
            End Get
            Set(value As String)
                WellMaterial = value
            End Set
        End Property

        Private WellSize As String          '井盖尺寸
        <PropertyOrderAttribute(20),
         Category("3.主要属性"),
        Description("井盖的尺寸，填写井盖的直径或长X宽")>
        Public Property 井盖尺寸 As String
            Get
                Return WellSize
            End Get
            Set(value As String)
                WellSize = value
            End Set
        End Property

        Private Offset As String            '偏心点，记录所偏离的井编号
        <PropertyOrderAttribute(25),
         Category("3.主要属性"),
         Description("若此管线点为""偏心点""，则填写其偏离的窨井对应的管线点编号")>
        Public Property 管偏井的点号 As String
            Get
                Return Offset
            End Get
            Set(value As String)
                Offset = value
            End Set
        End Property

        Private MDate As DateTime           '埋设日期
            <PropertyOrderAttribute(26),
            Description("填写年、月、日之间用"" / ""连接，如：2010/03/10。若月日不清，可用01代替"),
            Category("4.其他属性")>
        Public Property 埋设日期 As Date
            Get
                Return MDate
            End Get
            Set(value As Date)
                MDate = value
            End Set
        End Property

        Private SDate As DateTime           '探测日期
        <PropertyOrderAttribute(27),
        Description("填写年、月、日之间用"" / ""连接，如：2010/03/10。"),
        Category("4.其他属性")>
        Public Property 探测日期 As Date
            Get
                Return SDate
            End Get
            Set(value As Date)
                SDate = value
            End Set
        End Property
            <PropertyOrderAttribute(28),
            Description("根据登记的权属单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无"""),
            Category("4.其他属性")>
        Public Property 权属单位 As String
            Get
                Return Belong
            End Get
            Set(value As String)
                Belong = value
            End Set
        End Property
        Private Belong As String            '权属单位

            <PropertyOrderAttribute(29),
            Description("根据登记的探测单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无"""),
            Category("4.其他属性")>
        Public Property 探测单位 As String
            Get
                Return SUnit
            End Get
            Set(value As String)
                SUnit = value
            End Set
        End Property
        Private SUnit As String             '探测单位

            <PropertyOrderAttribute(30),
            Description("根据登记的运营单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无"""),
            Category("4.其他属性")>
        Public Property 运营单位 As String
            Get
                Return [Operator]
            End Get
            Set(value As String)
                [Operator] = value
            End Set
        End Property
        Private [Operator] As String          '运营单位

        Private DataSource As DataSourceEnum    '数据来源

        <PropertyOrderAttribute(32),
        Category("4.其他属性"),
        Description("1探测、2施工图、3竣工图、4推测")>
        Public Property 数据来源 As DataSourceEnum
            Get
                Return DataSource
            End Get
            Set(value As DataSourceEnum)
                DataSource = value
            End Set
        End Property

        Private status As statusEnum        '现状
        <PropertyOrderAttribute(33),
         Category("4.其他属性"),
         Description("0新建、1改建、2扩建、3报废")>
        Public Property 现状 As statusEnum
            Get
                Return status
            End Get
            Set(value As statusEnum)
                status = value
            End Set
        End Property

        ''' <summary>
        ''' String columns go through ToString, so DBNull becomes "". Each numeric, date and enum
        ''' column is read in its own Try, so a DBNull or unparseable value leaves that field at its
        ''' default. A missing column or a failed ID conversion drops to the outer Catch. That Catch
        ''' shows the message, and every field after the failing one stays unset.
        ''' </summary>
        Sub New(ByVal dr As DataRow, ByVal dbSource As String)
            Me.dbSource = dbSource
            Me._dataRow = dr
            Try
                Me.id = dr.Item("ID")
                Me.dh = dr.Item("dh").ToString
                Me.Type = dr.Item("Type").ToString
                Me.Feature = dr.Item("Feature").ToString
                Me.Subsid = dr.Item("Subsid").ToString
                Try
                    Me.X = Convert.ToDouble(dr.Item("X"))
                Catch ex As Exception

                End Try
                Try
                    Me.Y = Convert.ToDouble(dr.Item("Y"))
                Catch ex As Exception

                End Try
                Try
                    Me.High = Convert.ToDouble(dr.Item("High"))
                Catch ex As Exception

                End Try
                Me.Address = dr.Item("Address").ToString
                Me.Belong = dr.Item("Belong").ToString
                Me.SUnit = dr.Item("SUnit").ToString
                Try
                    Me.MDate = Convert.ToDateTime(dr.Item("MDate"))
                Catch ex As Exception

                End Try
                Try
                    Me.SDate = Convert.ToDateTime(dr.Item("SDate"))
                Catch ex As Exception

                End Try
                Try
                    ' Enum.Parse accepts either a member name, as Insert writes, or a numeric
                    ' string. A number that matches no member parses without error into an
                    ' undefined value.
                    Me.status = [Enum].Parse(GetType(GXPoint.QTPoint.statusEnum), dr.Item("status"))
                Catch ex As Exception

                End Try
                Try
                    Me.PointPosition = [Enum].Parse(GetType(GXPoint.QTPoint.PointPositionEnum), dr.Item("PointPosition"))
                Catch ex As Exception

                End Try
                Me.[Operator] = dr.Item("Operator").ToString
                Me.Note = dr.Item("Note").ToString
                Me.SurfBldg = dr.Item("SurfBldg").ToString

                Try
                    WellDeep = Convert.ToDouble(dr.Item("WellDeep"))
                Catch ex As Exception

                End Try
                Me.WellShape = dr.Item("WellShape").ToString
                Me.WellMaterial = dr.Item("WellMaterial").ToString
                Me.WellSize = dr.Item("WellSize").ToString
                Me.Offset = dr.Item("Offset").ToString
                Me.FeaMaterial = dr.Item("FeaMaterial").ToString
                Try
                    DataSource = [Enum].Parse(GetType(DataSourceEnum), dr.Item("DataSource").ToString)
                Catch ex As Exception

                End Try

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Records only the database path, so every other field keeps its default until it is set
        ''' through the properties.
        ''' </summary>
        Sub New(ByVal dbSource As String)
            Me.dbSource = dbSource
        End Sub

        ''' <summary>
        ''' Builds a point from imported values, fills gaps with defaults and writes it straight to
        ''' the database. A Nothing number, a zero X or Y, or a Nothing type ends construction
        ''' early. The object is then left partly filled, and no row is inserted.
        ''' </summary>
        Sub New(ByVal dbSource As String, ByVal dh As String, ByVal Type As String, ByVal xCoord As Double, ByVal yCoord As Double, ByVal h As Double, ByVal Prj_Name As String, ByVal Prj_No As String, ByVal Feature As String, ByVal Subsid As String, ByVal SurfBldg As String, ByVal Address As String, ByVal Belong As String, ByVal SUnit As String, ByVal [Operator] As String, ByVal MDate As Date, ByVal SDate As Date, ByVal Note As String, ByVal WellDeep As Double, ByVal WellShape As String, ByVal WellMaterial As String, ByVal WellSize As String, ByVal Offset As String, ByVal FeaMaterial As String)

            Me.dbSource = dbSource
            If dh Is Nothing Then Exit Sub
            Dim newdh As String
            newdh = dh

            ' Suffixes are added until the number is free. For example, if "J1" and "J1_重号" both
            ' exist, the result is "J1_重号_重号". The property setter then checks again and accepts
            ' the free number.
            Do While cfdh(newdh, dbSource)
                newdh = newdh & "_重号"
            Loop
            管点预编点号 = newdh

            ' A zero coordinate is treated as missing. Kept values are rounded to three decimals.
            If xCoord = 0 Then Exit Sub
            X坐标 = Math.Round(xCoord, 3)
            If yCoord = 0 Then Exit Sub
            Y坐标 = Math.Round(yCoord, 3)
            If Type Is Nothing Then Exit Sub
            管线点类别 = Type
            ' An empty or Nothing feature becomes "直线点", which is the same name Insert falls back
            ' to for the code lookup.
            If Not String.IsNullOrEmpty(Feature) Then
                点特征 = Feature
            Else
                点特征 = "直线点"
            End If
            If Subsid Is Nothing Then
                附属物 = ""
            Else
                附属物 = Subsid
            End If
            If SurfBldg Is Nothing Then
                地面构筑物 = ""
            Else
                地面构筑物 = SurfBldg
            End If
            ' A zero elevation is treated as missing and replaced by the fixed value 75.
            If h = 0 Then
                地面高程 = 75
            Else
                地面高程 = Math.Round(h, 3)
            End If

            If Not String.IsNullOrEmpty(Address) Then
                道路名称 = Address
            Else
                道路名称 = "无"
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

            ' Comparing a Date with Nothing tests for the default Date value. An unset burial date
            ' gets the fixed date in the code, and an unset survey date below gets the current
            ' time.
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

            现状 = statusEnum.新建
            位置 = PointPositionEnum.人行道
            备注 = Note
            ' A depth of 0 counts as missing. Appurtenances whose names contain 井 or 孔 then get
            ' 0.5; for example, Subsid "检修井" with depth 0 gives 0.5. Any other point keeps 0, and
            ' non-zero depths are rounded to two decimals.
            If WellDeep <> Nothing Then
                井底深 = Math.Round(WellDeep, 2)
            ElseIf Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔")) Then
                井底深 = 0.5
            End If

            ' Only Nothing triggers the defaults here and in the next two blocks; an empty string
            ' is stored as given. For well-like appurtenances, the defaults are a round cover,
            ' cast iron and size "750".
            If Not WellShape Is Nothing Then
                井盖形状 = WellShape
            ElseIf (Not String.IsNullOrEmpty(Me.Subsid)) AndAlso (Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔")) Then
                井盖形状 = "圆形"
            End If

            If Not WellMaterial Is Nothing Then
                井盖材质 = WellMaterial
            ElseIf (Not String.IsNullOrEmpty(Me.Subsid)) AndAlso (Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔")) Then
                井盖材质 = "铸铁"
            End If

            If Not WellSize Is Nothing Then
                井盖尺寸 = WellSize
            ElseIf (Not String.IsNullOrEmpty(Me.Subsid)) AndAlso (Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔")) Then
                井盖尺寸 = "750"
            End If

            管偏井的点号 = Offset
            点特征材质 = FeaMaterial
            ' Every point built by this constructor is marked as surveyed, whatever its source.
            Me.DataSource = DataSourceEnum.探测

            '直接将管点写入点资料库
            Dim conn1 As New OleDbConnection '点资料库的位置
                ' Tries the ACE provider first and falls back to Jet 4.0. If both fail, the
                ' constructor returns quietly without inserting.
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

            '编码所在的位置
            Dim gxdbmk As String = syspath & "\gxsystem\GXSJBZK_SZ.mdb"
            ' The code database sits under syspath. If neither provider can open it, the already
            ' open point connection is closed before returning, and nothing is inserted.
            Dim conn2 As New OleDbConnection
                conn2.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & gxdbmk
            Try
                conn2.Open()
            Catch
                conn2.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & gxdbmk
                Try
                    conn2.Open()
                Catch
                    conn1.Close()
                    Exit Sub
                End Try
            End Try

            ' Finally closes both connections even when Insert throws. The exception still reaches
            ' whoever called New, while errors from Close itself are swallowed.
            Try
                Call Insert(conn1, conn2, Prj_Name, Prj_No)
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

    End Class

End Class
