' Defines the fixed choice lists and numeric enums for power-line points, and a property-grid view
' of one pipeline point record. The nested DL_ classes override GetStandardValues so that a grid
' offers fixed Chinese terms as choices. TXPoint keeps one point's attributes in private fields
' and shows them as Chinese-named properties, grouped by Category and positioned by PropertyOrder.
' A TXPoint is built either from an existing DataRow, read field by field, or from raw values that
' are defaulted, checked for a duplicate point number and then written to the database through
' Insert. dbSource is set first in every constructor because the point-number setter checks for
' duplicates against it.
Imports NPOI.SS.UserModel
Imports NPOI.HSSF.UserModel
Imports NPOI.XSSF.UserModel
Imports System.ComponentModel
Imports System.Data.OleDb

Partial Public Class GXPoint

    Partial Public Class DLPoint

        Partial Public Class DL_Subsid
            Inherits StringArray

            ''' <summary>
            ''' Returns the 26 power-line fitting names (indices 0 to 25) that the grid offers as
            ''' choices; a new entry needs the array bound raised and the next index used.
            ''' </summary>
            Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
                ' VB array bounds are inclusive, so items(25) holds 26 slots, and every index from
                ' 0 to 25 is filled below.
                Dim items(25) As String
                items(0) = "检修井"
                items(1) = "人孔井"
                items(2) = "手孔井"
                items(3) = "未知井"
                items(4) = "通风井"
                items(5) = "中间接头井"
                items(6) = "灯杆"
                items(7) = "电线杆"
                items(8) = "配电房箱"
                items(9) = "杆上变压器"
                items(10) = "地面变压器"
                items(11) = "路灯专用变压器"
                items(12) = "低压开关柜"
                items(13) = "电力盖板"
                items(14) = "分线箱"
                items(15) = "交通监控器"
                items(16) = "交通信号杆"
                items(17) = "控制柜"
                items(18) = "地灯"
                items(19) = "景观灯"
                items(20) = "照明分线盒"
                items(21) = "灯箱（广告牌）"
                items(22) = "上杆"
                items(23) = "出入地"
                items(24) = "预留口"
                items(25) = "配电箱"
                Return New StandardValuesCollection(items)
            End Function
        End Class

        ''' <summary>
        ''' Supplies the choice list of nine surface-building names for power points, used in the
        ''' same way as DL_Subsid.
        ''' </summary>
        Public Class DL_SurfBldg
            Inherits StringArray

            Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
                Dim items(8) As String
                items(0) = "变电站"
                items(1) = "变电所"
                items(2) = "变电室"
                items(3) = "配电房"
                items(4) = "配电室"
                items(5) = "高压环网开关站"
                items(6) = "电缆终端站"
                items(7) = "箱式开关站"
                items(8) = "照明控制室"
                Return New StandardValuesCollection(items)
            End Function
        End Class

        ''' <summary>
        ''' The numbers match the "1探测、2施工图、3竣工图、4推测" text shown for 数据来源, so values kept as
        ''' integers map straight onto these members.
        ''' </summary>
        Public Enum DataSourceEnum As Integer
            探测 = 1
            施工图 = 2
            竣工图 = 3
            推测 = 4
        End Enum

        ''' <summary>
        ''' Numbered 1 to 5 to match the 位置 description; a stored 0 has no member here.
        ''' </summary>
        Public Enum PointPositionEnum As Integer
            人行道 = 1
            车行道 = 2
            辅道 = 3
            绿化 = 4
            其它 = 5
        End Enum

        ''' <summary>
        ''' Unlike the other enums this one starts at 0, matching the "0新建、1改建、2扩建、3报废" description
        ''' of 现状.
        ''' </summary>
        Public Enum statusEnum As Integer
            新建 = 0
            改建 = 1
            扩建 = 2
            报废 = 3
        End Enum
    End Class

    <System.ComponentModel.TypeConverter(GetType(PropertyOrdering.PropertySorter))> _
   Partial Public Class TXPoint
        Private changeZB As Boolean = False
#Region "数据库属性"
        ''' <summary>
        ''' Holds the row the point was loaded from; only the DataRow constructor sets it, so it is
        ''' Nothing for points built from raw values.
        ''' </summary>
        Public CurrentRow As DataRow
        ''' <summary>
        ''' Filled only from the row's ID column, and no property exposes it.
        ''' </summary>
        Private _pointId As Long

        '管线库数据库属性
        Private dbSource As String 'GX数据库缺省路径
        ''' <summary>
        ''' These fields hold the raw values; the DataRow constructor writes them directly, so it
        ''' skips the duplicate check that the 管点预编点号 setter does.
        ''' </summary>
        Private Type As String
        Private PointCode As String
        Private Feature As String
        Private Subsid As String
        Private SurfBldg As String
        Private FeaMaterial As String '点特征、附属物和地面建（构）筑物的材质
        Private XCoordinate As Double
        Private YCoordinate As Double
        Private High As Double
        Private PointPosition As PointPositionEnum '位置
        Private Address As String
        Private Note As String '备注
        Private WellDeep As Double '井底深
        Private WellShape As String
        Private WellMaterial As String '井盖材质
        Private WellSize As String '井盖尺寸
        Private Offset As String
        Private MDate As DateTime
        Private SDate As DateTime
        Private Belong As String
        Private SUnit As String
        Private [Operator] As String
        Private DataSource As DataSourceEnum '数据来源
        Private status As statusEnum '现状类别 
#End Region
#Region "GX管线库数据属性"

        ''' <summary>
        ''' Category groups the property in the grid, and PropertyOrder fixes its position through
        ''' the PropertySorter converter on the class.
        ''' </summary>
        <Category("1.基本属性"), PropertyOrdering.PropertyOrder(1), _
        Description("管线点类别"), TypeConverter(GetType(TX_Type))> _
        Public Property 管线点类别() As String
            Get
                Return Type
            End Get
            Set(ByVal value As String)
                Type = value
            End Set
        End Property

        <Category("1.基本属性"), PropertyOrdering.PropertyOrder(3), Description("管点预编点号")> _
        Public Property 管点预编点号() As String
            Get
                Return PointCode
            End Get
            Set(ByVal value As String)
                ' Asks Module1.cfdh whether the number already exists in dbSource. On True a
                ' message is shown and the old PointCode is kept, so the assignment is silently
                ' dropped for the caller, and dbSource must be set before this setter runs.
                Dim tj As Boolean = Module1.cfdh(value, dbSource)
                If tj = True Then
                    MsgBox("点号重复")
                Else
                    PointCode = value
                End If
            End Set
        End Property

        <Category("1.基本属性"), PropertyOrdering.PropertyOrder(4), Description(""), TypeConverter(GetType(TX_Feature))> _
        Public Property 点特征() As String
            Get
                Return Feature
            End Get
            Set(ByVal value As String)
                Feature = value
            End Set
        End Property

        <Category("1.基本属性"), PropertyOrdering.PropertyOrder(5), Description(""), TypeConverter(GetType(TX_Subsid))> _
        Public Property 附属物() As String
            Get
                Return Subsid
            End Get
            Set(ByVal value As String)
                Subsid = value
            End Set
        End Property

        <Category("1.基本属性"), PropertyOrdering.PropertyOrder(6), Description(""), TypeConverter(GetType(TX_SurfBldg))> _
        Public Property 地面构筑物() As String
            Get
                Return SurfBldg
            End Get
            Set(ByVal value As String)
                SurfBldg = value
            End Set
        End Property

        <Category("1.基本属性"), PropertyOrdering.PropertyOrder(8), Description("点特征、附属物和地面建（构）筑物的材质")> _
        Public Property 点特征材质() As String
            Get
                Return FeaMaterial
            End Get
            Set(ByVal value As String)
                FeaMaterial = value
            End Set
        End Property

        ''' <summary>
        ''' The pEditor editor attribute is shared by X坐标, Y坐标 and 地面高程, so all three use the same
        ''' grid editor.
        ''' </summary>
        <Category("2.位置"), PropertyOrdering.PropertyOrder(11), Description("采用深圳市独立坐标系，为平面纵坐标"), _
         Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property X坐标() As Double
            Get
                Return XCoordinate
            End Get
            Set(ByVal value As Double)
                XCoordinate = value
            End Set
        End Property

        <Category("2.位置"), PropertyOrdering.PropertyOrder(12), Description("采用深圳市独立坐标系，为平面横坐标"), _
         Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property Y坐标() As Double
            Get
                Return YCoordinate
            End Get
            Set(ByVal value As Double)
                YCoordinate = value
            End Set
        End Property

        <Category("2.位置"), PropertyOrdering.PropertyOrder(13), Description("地面高程"), _
         Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property 地面高程() As Double
            Get
                Return High
            End Get
            Set(ByVal value As Double)
                High = value
            End Set
        End Property

        ''' <summary>
        ''' 1人行道、2车行道、3辅道、4绿化、5其它
        ''' </summary>
        ''' <remarks></remarks>
        <Category("2.位置"), PropertyOrdering.PropertyOrder(14), Description("1人行道、2车行道、3辅道、4绿化、5其它")> _
        Public Property 位置() As PointPositionEnum
            Get
                Return PointPosition
            End Get
            Set(ByVal value As PointPositionEnum)
                PointPosition = value
            End Set
        End Property

        <Category("2.位置"), PropertyOrdering.PropertyOrder(15), Description("填写管线点所在的道路名称或具体的地址。当测区内有道路，但是调查图上和实地都无道路名称时，此项填""无""")> _
        Public Property 道路名称() As String
            Get
                Return Address
            End Get
            Set(ByVal value As String)
                Address = value
            End Set
        End Property

        <Category("3.主要属性"), PropertyOrdering.PropertyOrder(16), Description("特殊情况的说明，例如窨井中的障碍物、隔栅等")> _
        Public Property 备注() As String
            Get
                Return Note
            End Get
            Set(ByVal value As String)
                Note = value
            End Set
        End Property

        <Category("3.主要属性"), PropertyOrdering.PropertyOrder(17), Description("管线井的井底相对于管线点地表的埋深")> _
        Public Property 井底深() As Double
            Get
                Return WellDeep
            End Get
            Set(ByVal value As Double)
                WellDeep = value
            End Set
        End Property

        <Category("3.主要属性"), PropertyOrdering.PropertyOrder(18), Description("井盖的形状，填写圆形、矩形"), TypeConverter(GetType(GX_WellShape))> _
        Public Property 井盖形状() As String
            Get
                Return WellShape
            End Get
            Set(ByVal value As String)
                WellShape = value
            End Set
        End Property

        <Category("3.主要属性"), PropertyOrdering.PropertyOrder(19), Description("井盖的材料，填写铸铁、钢筋混凝土、复合材料、砼等")> _
        Public Property 井盖材质() As String
            Get
                Return WellMaterial
            End Get
            Set(ByVal value As String)
                WellMaterial = value
            End Set
        End Property

        <Category("3.主要属性"), PropertyOrdering.PropertyOrder(20), Description("井盖的尺寸，填写井盖的直径或长X宽")> _
        Public Property 井盖尺寸() As String
            Get
                Return WellSize
            End Get
            Set(ByVal value As String)
                WellSize = value
            End Set
        End Property
        <Category("3.主要属性"), PropertyOrdering.PropertyOrder(25), Description("若此管线点为""偏心点""，则填写其偏离的窨井对应的管线点编号")> _
        Public Property 管偏井的点号() As String
            Get
                Return Offset
            End Get
            Set(ByVal value As String)
                Offset = value
            End Set
        End Property
        <Category("4.其他属性"), PropertyOrdering.PropertyOrder(26), Description("填写年、月、日之间用"" / ""连接，如：2010/03/10。若月日不清，可用01代替")> _
        Public Property 埋设日期() As Date
            Get
                Return MDate
            End Get
            Set(ByVal value As Date)
                MDate = value
            End Set
        End Property

        <Category("4.其他属性"), PropertyOrdering.PropertyOrder(27), Description("填写年、月、日之间用"" / ""连接，如：2010/03/10。")> _
        Public Property 探测日期() As Date
            Get
                Return SDate
            End Get
            Set(ByVal value As Date)
                SDate = value
            End Set
        End Property

        <Category("4.其他属性"), PropertyOrdering.PropertyOrder(28), Description("根据登记的权属单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        Public Property 权属单位() As String
            Get
                Return Belong
            End Get
            Set(ByVal value As String)
                Belong = value
            End Set
        End Property

        <Category("4.其他属性"), PropertyOrdering.PropertyOrder(29), Description("根据登记的探测单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        Public Property 探测单位() As String
            Get
                Return SUnit
            End Get
            Set(ByVal value As String)
                SUnit = value
            End Set
        End Property

        <Category("4.其他属性"), PropertyOrdering.PropertyOrder(30), Description("根据登记的运营单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        Public Property 运营单位() As String
            Get
                Return [Operator]
            End Get
            Set(ByVal value As String)
                [Operator] = value
            End Set
        End Property

        <Category("4.其他属性"), PropertyOrdering.PropertyOrder(32), Description("1探测、2施工图、3竣工图、4推测")> _
        Public Property 数据来源() As DataSourceEnum
            Get
                Return DataSource
            End Get
            Set(ByVal value As DataSourceEnum)
                DataSource = value
            End Set
        End Property

        <Category("4.其他属性"), PropertyOrdering.PropertyOrder(33), Description("0新建、1改建、2扩建、3报废")> _
        Public Property 现状() As statusEnum
            Get
                Return status
            End Get
            Set(ByVal value As statusEnum)
                status = value
            End Set
        End Property
#End Region
#Region "构造函数"
        ''' <summary>
        ''' Loads an existing record without writing anything. String columns go through ToString,
        ''' so DBNull becomes an empty string, while numeric, date and enum columns each sit in
        ''' their own Try.
        ''' </summary>
        Sub New(ByVal dr As DataRow, ByVal dbSource As String)
            Me.dbSource = dbSource
            Me.CurrentRow = dr
            Try
                ' ID is read outside any inner Try, so a missing or non-numeric ID jumps to the
                ' outer Catch, and every field after it keeps its default.
                _pointId = CLng(dr("ID"))
                PointCode = dr("dh").ToString
                Type = dr("Type").ToString
                Feature = dr("Feature").ToString
                Subsid = dr("Subsid").ToString
                ' A failed conversion, for example DBNull in X, is swallowed, and the field stays
                ' at its default of 0. Loading goes on with the next column.
                Try
                    XCoordinate = Convert.ToDouble(dr("X"))
                Catch
                End Try
                Try
                    YCoordinate = Convert.ToDouble(dr("Y"))
                Catch
                End Try
                Try
                    High = Convert.ToDouble(dr("High"))
                Catch
                End Try
                Address = dr("Address").ToString
                Belong = dr("Belong").ToString
                SUnit = dr("SUnit").ToString
                Try
                    MDate = Convert.ToDateTime(dr("MDate"))
                Catch
                End Try
                Try
                    SDate = Convert.ToDateTime(dr("SDate"))
                Catch
                End Try
                Try
                    ' Enum.Parse accepts the stored name or number, for example "1" maps to 改建.
                    ' When parsing fails, status keeps its default value 0, which is 新建.
                    status = [Enum].Parse(GetType(statusEnum), dr("status"))
                Catch
                End Try
                Try
                    PointPosition = [Enum].Parse(GetType(PointPositionEnum), dr("PointPosition"))
                Catch
                End Try
                [Operator] = dr("Operator").ToString
                Note = dr("Note").ToString
                SurfBldg = dr("SurfBldg").ToString

                Try
                    WellDeep = Convert.ToDouble(dr("WellDeep"))
                Catch
                End Try
                WellShape = dr("WellShape").ToString
                WellMaterial = dr("WellMaterial").ToString
                WellSize = dr("WellSize").ToString
                Offset = dr("Offset").ToString
                FeaMaterial = dr("FeaMaterial").ToString
                Try
                    DataSource = [Enum].Parse(GetType(DataSourceEnum), dr("DataSource").ToString)
                Catch
                End Try

            Catch ex As Exception
                ' Reports only the first failure outside the inner Try blocks, and the object is
                ' still created with its remaining fields unset.
                MsgBox(ex.Message)
            End Try

        End Sub
        ''' <summary>
        ''' Makes an empty point tied to a database path. Fields stay at their defaults until the
        ''' properties are set, and later number assignments still get the duplicate check.
        ''' </summary>
        Sub New(ByVal dbSource As String)
            Me.dbSource = dbSource
        End Sub

        ''' <summary>
        ''' Builds a new point from raw values, fills the defaults, and inserts it. Prj_Name and
        ''' Prj_No are not stored on the object and are only passed to Insert.
        ''' </summary>
        Sub New(ByVal dbSource As String, ByVal dh As String, ByVal Type As String, _
            ByVal x As Double, ByVal y As Double, ByVal h As Double, _
            ByVal Prj_Name As String, ByVal Prj_No As String, ByVal Feature As String, _
            ByVal Subsid As String, ByVal SurfBldg As String, ByVal Address As String, _
            ByVal Belong As String, ByVal SUnit As String, ByVal [Operator] As String, ByVal MDate As Date, _
            ByVal SDate As Date, ByVal Note As String, ByVal WellDeep As Double, ByVal WellShape As String, _
            ByVal WellMaterial As String, ByVal WellSize As String, ByVal Offset As String, ByVal FeaMaterial As String)
            Me.dbSource = dbSource
            ' A Nothing number, a zero X or Y, or a Nothing Type returns at once. The point is
            ' then left partly filled, and nothing is written to the database.
            If dh Is Nothing Then Return
            Dim dhtmp As String = dh
            ' Appends "_重号" until the number is unused, so "J1" becomes "J1_重号" and then
            ' "J1_重号_重号" if that also exists. The setter below repeats the check and should accept
            ' the result.
            While Module1.cfdh(dhtmp, dbSource) = True
                dhtmp = dhtmp & "_重号"
            End While
            Me.管点预编点号 = dhtmp
            ' Zero counts as a missing coordinate, and values are rounded to three decimals, so
            ' 12345.67891 becomes 12345.679.
            If x = 0 Then Return
            X坐标 = Math.Round(x, 3)
            If y = 0 Then Return
            Y坐标 = Math.Round(y, 3)
            If Type Is Nothing Then Return
            Me.管线点类别 = Type

            ' Empty or Nothing feature text defaults to "直线点". Subsid and SurfBldg are tested only
            ' for Nothing, so an empty string passes through unchanged.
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
            ' A zero elevation is taken as missing and replaced by 75. Otherwise it is rounded to
            ' three decimals.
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
            ' Nothing stands for the default Date value here, so a caller's unset burial date
            ' becomes a fixed default date. An unset survey date becomes the current time.
            If MDate <> Nothing Then
                Me.埋设日期 = MDate
            Else
                Me.埋设日期 = New Date(2010, 1, 1)
            End If
            If SDate <> Nothing Then
                Me.探测日期 = SDate
            Else
                Me.探测日期 = Now()
            End If
            ' Status, position and data source are always set to 新建, 人行道 and 探测, whatever the
            ' inputs are.
            Me.现状 = TXPoint.statusEnum.新建
            Me.位置 = TXPoint.PointPositionEnum.人行道
            Me.备注 = Note
            If WellDeep <> 0 Then
                Me.井底深 = Math.Round(WellDeep, 2)
            Else
                ' Reads Me.Subsid, which is set above, so 附属物 must be assigned before this block.
                ' Depth 1.234 is rounded to 1.23. A zero depth becomes 0.5 only when the fitting
                ' name has "井" or "孔" in it, otherwise it stays 0.
                If Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔")) Then
                    Me.井底深 = 0.5
                End If
            End If
            If WellShape IsNot Nothing Then
                Me.井盖形状 = WellShape
            Else
                If Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔")) Then
                    Me.井盖形状 = "圆形"
                End If
            End If
            If WellMaterial IsNot Nothing Then
                Me.井盖材质 = WellMaterial
            Else
                If Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔")) Then
                    Me.井盖材质 = "铸铁"
                End If
            End If
            If WellSize IsNot Nothing Then
                Me.井盖尺寸 = WellSize
            Else
                If Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔")) Then
                    Me.井盖尺寸 = "750"
                End If
            End If
            ' Offset, FeaMaterial and Note are copied as given, with no default, so they may stay
            ' Nothing.
            Me.管偏井的点号 = Offset
            Me.点特征材质 = FeaMaterial
            Me.DataSource = TXPoint.DataSourceEnum.探测

            ' Tries the ACE OLE DB provider first and falls back to Jet 4.0. If both fail, the sub
            ' exits, and the point exists in memory but not in the database.
            Dim gmdbcnn As New OleDbConnection()
            gmdbcnn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
            Try
                gmdbcnn.Open()
            Catch
                gmdbcnn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
                Try
                    gmdbcnn.Open()
                Catch
                    Exit Sub
                End Try
            End Try

            ' The standard library database sits at a fixed place under Module1.syspath. It opens
            ' with the same two-provider fallback, and on failure the already-open point
            ' connection is closed before exiting.
            Dim BZK_Path As String = Module1.syspath & "\gxsystem\GXSJBZK_SZ.mdb"
            Dim bzkcnn As New OleDbConnection
            bzkcnn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & BZK_Path
            Try
                bzkcnn.Open()
            Catch
                bzkcnn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & BZK_Path
                Try
                    bzkcnn.Open()
                Catch
                    Try
                        gmdbcnn.Close()
                    Catch

                    End Try
                    Exit Sub
                End Try
            End Try

            ' Insert gets both open connections. The Finally closes them even if Insert throws,
            ' and each Close has its own Try so a failure in the first does not skip the second.
            Try
                Insert(gmdbcnn, bzkcnn, Prj_Name, Prj_No)
            Finally
                Try
                    gmdbcnn.Close()
                Catch

                End Try
                Try
                    bzkcnn.Close()
                Catch

                End Try
            End Try
        End Sub

#End Region


    End Class
End Class
