' Represents one pipeline survey point as an object that can be edited in a PropertyGrid. Each
' private field backs a property with a Chinese name, and the Category, Description and
' PropertyOrder attributes on that property decide the grid section, help text and sort position.
' An instance is built in one of three ways: from an existing DataRow by copying columns into
' fields, empty with only a database path, or from a full set of values. The full-value path
' removes duplicate point numbers, fills in defaults and writes the point through Insert over two
' OLE DB connections. The stored database path is what the point-number setter checks duplicates
' against, so it is set first in every constructor.
Imports System.ComponentModel
Partial Public Class GXPoint
    <TypeConverter(GetType(PropertyOrdering.PropertySorter))> _
     Partial Public Class GXPoint1
        ''' <summary>
        ''' Only the DataRow constructor fills this; the other two constructors leave it Nothing.
        ''' </summary>
        Public DataRow As System.Data.DataRow
        ''' <summary>
        ''' Comes from the row's ID column and has no property, so it never shows in the grid and is
        ''' not set by the creating constructors.
        ''' </summary>
        Private _pointId As Long
        ''' <summary>
        ''' Path of the Access database file; the point-number setter passes it to cfdh, and the
        ''' full constructor opens it as the OLE DB data source.
        ''' </summary>
        Private dbSource As String
        '1.基本属性
        Private Type, exp_No, _pointNumber, Feature, Subsid, SurfBldg As String
        Private WellPipes As Long
        Private FeaMaterial, Model, [Interface] As String
        '2.位置
        Private _coordX, _coordY, High As Double
        ''' <summary>
        ''' Holds the enum's zero value until it is assigned or parsed successfully from a row.
        ''' </summary>
        Private PointPosition As PointPositionEnum
        Private Address As String
        '3.主要属性
        Private Note As String
        Private WellDeep As Double
        Private WellShape, WellMaterial, WellSize As String
        Private WaterDeep, MudDeep As Double
        Private LampNum As Long
        Private PoleHigh As Double
        Private Offset As String
        '4其他属性
        Private MDate, SDate As DateTime
        Private Belong, SUnit, [Operator] As String
        Private Spec As String
        ''' <summary>
        ''' Written straight to the field by the full constructor, bypassing the 数据来源 property.
        ''' </summary>
        Private DataSource As DataSourceEnum
        '状态栏
        Private status As statusEnum
        '项目信息
        Private Prj_Name As String
        Private _projectNo As String


        '1.基本属性
        <Category("1.基本属性"), Description("管线点类别"), PropertyOrdering.PropertyOrder(1)> Public Property 管线点类别 As String
            Get
                Return Type
            End Get
            Set(value As String)
                Type = value
            End Set
        End Property
        <Category("1.基本属性"), Description("管点正式点号"), PropertyOrdering.PropertyOrder(2)> Public Property 管点正式点号 As String
            Get
                Return exp_No
            End Get
            Set(value As String)
                exp_No = value
            End Set
        End Property
        <Category("1.基本属性"), Description("管点预编点号"), PropertyOrdering.PropertyOrder(3)> Public Property 管点预编点号 As String
            Get
                Return _pointNumber
            End Get
            Set(value As String)
                ' Asks cfdh whether the number already exists in the database at dbSource. On True
                ' the user sees a message box and the old number is kept without an exception, so
                ' a caller can only tell the change was refused by reading the property back.
                Dim s As Boolean = cfdh(value, dbSource)
                If s = True Then
                    MsgBox("点号重复")
                    Exit Property
                Else
                    _pointNumber = value
                End If
            End Set
        End Property
        <Category("1.基本属性"), Description(""), PropertyOrdering.PropertyOrder(4)> Public Property 点特征 As String
            Get
                Return Feature
            End Get
            Set(value As String)
                Feature = value
            End Set
        End Property
        <Category("1.基本属性"), Description(""), PropertyOrdering.PropertyOrder(5)> Public Property 附属物 As String
            Get
                Return Subsid
            End Get
            Set(value As String)
                Subsid = value
            End Set
        End Property
        <Category("1.基本属性"), Description(""), PropertyOrdering.PropertyOrder(6)> Public Property 地面构筑物 As String
            Get
                Return SurfBldg
            End Get
            Set(value As String)
                SurfBldg = value
            End Set
        End Property
        <Category("1.基本属性"), Description("排水窨井中的接入管数"), PropertyOrdering.PropertyOrder(7)> Public Property 接入管数 As Long
            Get
                Return WellPipes
            End Get
            Set(value As Long)
                WellPipes = value
            End Set
        End Property
        <Category("1.基本属性"), Description("点特征、附属物和地面建（构）筑物的材质"), PropertyOrdering.PropertyOrder(8)> Public Property 点特征材质 As String
            Get
                Return FeaMaterial
            End Get
            Set(value As String)
                FeaMaterial = value
            End Set
        End Property
        <Category("1.基本属性"), Description("对应于管线点附属物的类型，如弹性座封阀、普通闸阀、控制柜、控制箱等"), PropertyOrdering.PropertyOrder(9)> Public Property 附属物类型 As String
            Get
                Return Model
            End Get
            Set(value As String)
                Model = value
            End Set
        End Property
        <Category("1.基本属性"), Description("对应于管线点附属物的接口方式"), PropertyOrdering.PropertyOrder(10)> Public Property 接口方式 As String
            Get
                Return [Interface]
            End Get
            Set(value As String)
                [Interface] = value
            End Set
        End Property
        '2.位置
        <Category("2.位置"), Description("采用深圳市独立坐标系，为平面纵坐标"), Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor)), PropertyOrdering.PropertyOrder(11)> Public Property X坐标 As Double
            Get
                Return _coordX
            End Get
            Set(value As Double)
                _coordX = value
            End Set
        End Property
        ''' <summary>
        ''' Like X and ground elevation, this value is edited in the grid through pEditor,
        ''' registered as a UITypeEditor, rather than as plain typed text.
        ''' </summary>
        <Category("2.位置"), Description("采用深圳市独立坐标系，为平面横坐标"), Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor)), PropertyOrdering.PropertyOrder(12)> Public Property Y坐标 As Double
            Get
                Return _coordY
            End Get
            Set(value As Double)
                _coordY = value
            End Set
        End Property
        <Category("2.位置"), Description("地面高程"), Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor)), PropertyOrdering.PropertyOrder(13)> Public Property 地面高程 As Double
            Get
                Return High
            End Get
            Set(value As Double)
                High = value
            End Set
        End Property
        ''' <summary>
        ''' Because this is an enum property, the grid shows its members in a drop-down; the row
        ''' constructor parses it from the PointPosition column.
        ''' </summary>
        <Category("2.位置"), Description("1人行道、2车行道、3辅道、4绿化、5其它"), PropertyOrdering.PropertyOrder(14)> Public Property 位置 As PointPositionEnum
            Get
                Return PointPosition
            End Get
            Set(value As PointPositionEnum)
                PointPosition = value
            End Set
        End Property
        <Category("2.位置"), Description("填写管线点所在的道路名称或具体的地址。当测区内有道路，但是调查图上和实地都无道路名称时，此项填""无"""), PropertyOrdering.PropertyOrder(15)> Public Property 道路名称 As String
            Get
                Return Address
            End Get
            Set(value As String)
                Address = value
            End Set
        End Property
        '3.主要属性
        <Category("3.主要属性"), Description("特殊情况的说明，例如窨井中的障碍物、隔栅等"), PropertyOrdering.PropertyOrder(16)> Public Property 备注 As String
            Get
                Return Note
            End Get
            Set(value As String)
                Note = value
            End Set
        End Property
        <Category("3.主要属性"), Description("管线井的井底相对于管线点地表的埋深"), PropertyOrdering.PropertyOrder(17)> Public Property 井底深 As Double
            Get
                Return WellDeep
            End Get
            Set(value As Double)
                WellDeep = value
            End Set
        End Property
        ''' <summary>
        ''' The grid converts this value through GX_WellShape rather than the default string
        ''' converter used by the other text properties.
        ''' </summary>
        <Category("3.主要属性"), Description("井盖的形状，填写圆形、矩形"), PropertyOrdering.PropertyOrder(18), TypeConverter(GetType(GX_WellShape))> Public Property 井盖形状 As String
            Get
                Return WellShape
            End Get
            Set(value As String)
                WellShape = value
            End Set
        End Property
        <Category("3.主要属性"), Description("井盖的材料，填写铸铁、钢筋混凝土、复合材料、砼等"), PropertyOrdering.PropertyOrder(19)> Public Property 井盖材质 As String
            Get
                Return WellMaterial
            End Get
            Set(value As String)
                WellMaterial = value
            End Set
        End Property
        <Category("3.主要属性"), Description("井盖的尺寸，填写井盖的直径或长X宽"), PropertyOrdering.PropertyOrder(20)> Public Property 井盖尺寸 As String
            Get
                Return WellSize
            End Get
            Set(value As String)
                WellSize = value
            End Set
        End Property
        <Category("3.主要属性"), Description("仅排水管线填写"), PropertyOrdering.PropertyOrder(21)> Public Property 排水井内水深 As Double
            Get
                Return WaterDeep
            End Get
            Set(value As Double)
                WaterDeep = value
            End Set
        End Property
        <Category("3.主要属性"), Description("仅排水管线填写"), PropertyOrdering.PropertyOrder(22)> Public Property 排水井内泥深 As Double
            Get
                Return MudDeep
            End Get
            Set(value As Double)
                MudDeep = value
            End Set
        End Property
        <Category("3.主要属性"), Description("仅城市照明管线填写，灯杆上的灯头数量，不包括装饰灯"), PropertyOrdering.PropertyOrder(23)> Public Property 灯头数 As Long
            Get
                Return LampNum
            End Get
            Set(value As Long)
                LampNum = value
            End Set
        End Property
        <Category("3.主要属性"), Description("仅城市照明管线填写，灯杆的高度，单位米。一般标准值为：路灯（6m－10m，12m－14m）、景观灯（2.5m、3m、3.5m、4m）、高杆灯18m－40m不等"), PropertyOrdering.PropertyOrder(24)> Public Property 灯杆高度 As Double
            Get
                Return PoleHigh
            End Get
            Set(value As Double)
                PoleHigh = value
            End Set
        End Property
        <Category("3.主要属性"), Description("若此管线点为""偏心点""，则填写其偏离的窨井对应的管线点编号"), PropertyOrdering.PropertyOrder(25)> Public Property 管偏井的点号 As String
            Get
                Return Offset
            End Get
            Set(value As String)
                Offset = value
            End Set
        End Property
        '4.其他属性
        <Category("4.其他属性"), Description("填写年、月、日之间用"" / ""连接，如：2010/03/10。若月日不清，可用01代替"), PropertyOrdering.PropertyOrder(26)> Public Property 埋设日期 As DateTime
            Get
                Return MDate
            End Get
            Set(value As DateTime)
                MDate = value
            End Set
        End Property
        <Category("4.其他属性"), Description("填写年、月、日之间用"" / ""连接，如：2010/03/10。"), PropertyOrdering.PropertyOrder(27)> Public Property 探测日期 As DateTime
            Get
                Return SDate
            End Get
            Set(value As DateTime)
                SDate = value
            End Set
        End Property
        ''' <summary>
        ''' The Category attribute, not the source comment grouping, decides the grid section, so
        ''' the three unit properties appear under 3.主要属性 while the dates and 配件规格 sit under 4.其他属性.
        ''' </summary>
        <Category("3.主要属性"), Description("根据登记的权属单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无"""), PropertyOrdering.PropertyOrder(28)> Public Property 权属单位 As String
            Get
                Return Belong
            End Get
            Set(value As String)
                Belong = value
            End Set
        End Property
        <Category("3.主要属性"), Description("根据登记的探测单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无"""), PropertyOrdering.PropertyOrder(29)> Public Property 探测单位 As String
            Get
                Return SUnit
            End Get
            Set(value As String)
                SUnit = value
            End Set
        End Property
        <Category("3.主要属性"), Description("根据登记的运营单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无"""), PropertyOrdering.PropertyOrder(30)> Public Property 运营单位 As String
            Get
                Return [Operator]
            End Get
            Set(value As String)
                [Operator] = value
            End Set
        End Property
        <Category("4.其他属性"), Description("对应于管线点附属物的规格"), PropertyOrdering.PropertyOrder(31)> Public Property 配件规格 As String
            Get
                Return Spec
            End Get
            Set(value As String)
                Spec = value
            End Set
        End Property
        <Category("4.其他属性"), Description("1探测、2施工图、3竣工图、4推测"), PropertyOrdering.PropertyOrder(32)> Public Property 数据来源 As DataSourceEnum
            Get
                Return DataSource
            End Get
            Set(value As DataSourceEnum)
                DataSource = value
            End Set
        End Property
        '状态栏
        <Category("3.主要属性"), Description("0新建、1改建、2扩建、3报废"), PropertyOrdering.PropertyOrder(33)> Public Property 现状 As statusEnum
            Get
                Return status
            End Get
            Set(value As statusEnum)
                status = value
            End Set
        End Property
        '项目信息
        <Category("1.基本属性"), Description("管线普查或是管线竣工测量/动态修补测项目名称"), PropertyOrdering.PropertyOrder(34)> Public Property 项目名称 As String
            Get
                Return Prj_Name
            End Get
            Set(value As String)
                Prj_Name = value
            End Set
        End Property
        <Category("1.基本属性"), Description("管线普查或管线竣工测量/动态修补测的项目编号"), PropertyOrdering.PropertyOrder(35)> Public Property 项目编号 As String
            Get
                Return _projectNo
            End Get
            Set(value As String)
                _projectNo = value
            End Set
        End Property
        '初始化
        Public Sub New(ByVal dr As System.Data.DataRow, ByVal dbSource As String)
            ' Loads a stored point. Every value is assigned straight to its field, so the
            ' duplicate check in the point-number setter does not run for rows already in the
            ' database.
            Me.dbSource = dbSource
            Me.DataRow = dr
            ' ID, exp_No, Prj_Name and Prj_No are read without ToString or Try and rely on
            ' implicit conversion from Object, so their column values must convert to the field
            ' types or the constructor throws.
            _pointId = dr("ID")

            exp_No = dr("exp_No")
            ' ToString turns DBNull into an empty string, so the text columns read this way come
            ' through as empty rather than failing when data is missing.
            _pointNumber = dr("dh").ToString
            Type = dr("Type").ToString
            Feature = dr("Feature").ToString
            Subsid = dr("Subsid").ToString
            Prj_Name = dr("Prj_Name")
            _projectNo = dr("Prj_No")
            Try
                _coordX = Convert.ToDouble(dr("X"))
            Catch
            End Try
            Try
                _coordY = Convert.ToDouble(dr("Y"))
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
                ' Enum.Parse accepts either a member name or numeric text. An empty or
                ' unrecognised string throws, and the Catch keeps the zero default.
                status = [Enum].Parse(GetType(statusEnum), dr("status"))
            Catch
            End Try
            Try
                PointPosition = [Enum].Parse(GetType(PointPositionEnum), dr("PointPosition"))
            Catch
            End Try
            [Operator] = dr("Operator").ToString
            Note = dr("Note").ToString
            Try
                WellPipes = Convert.ToInt64(dr("WellPipes"))
            Catch
            End Try
            SurfBldg = dr("SurfBldg").ToString
            Try
                WellDeep = Convert.ToDouble(dr("WellDeep"))
            Catch
            End Try
            WellShape = dr("WellShape").ToString
            WellMaterial = dr("WellMaterial").ToString
            WellSize = dr("WellSize").ToString
            Try
                WaterDeep = Convert.ToDouble(dr("WaterDeep"))
            Catch
            End Try
            Try
                MudDeep = Convert.ToDouble(dr("MudDeep"))
            Catch
            End Try
            Try
                LampNum = Convert.ToInt64(dr("LampNum"))
            Catch
            End Try
            Offset = dr("Offset").ToString
            FeaMaterial = dr("FeaMaterial").ToString
            Spec = dr("Spec").ToString
            Model = dr("Model").ToString
            [Interface] = dr("Interface").ToString
            Try
                PoleHigh = Convert.ToDouble(dr("PoleHigh"))
            Catch
            End Try
            Try
                ' The column text goes through CInt and is then converted implicitly to
                ' DataSourceEnum; empty text makes CInt throw, which leaves the zero default.
                DataSource = CInt(dr("DataSource").ToString)
            Catch
            End Try
        End Sub
        '创建
        Public Sub New(ByVal dbSource As String)
            ' Creates an empty point for the grid: only dbSource is set, every other field keeps
            ' its type default, and nothing is written to the database.
            Me.dbSource = dbSource
        End Sub
        Public Sub New(ByVal dbSource As String, ByVal dh As String, ByVal Type As String, ByVal x As Double, ByVal y As Double, ByVal h As Double, ByVal Prj_Name As String, ByVal Prj_No As String, ByVal Feature As String, ByVal Subsid As String, ByVal SurfBldg As String, ByVal Address As String, ByVal Belong As String, ByVal SUnit As String, ByVal [Operator] As String, ByVal MDate As DateTime, ByVal SDate As DateTime, ByVal Note As String, ByVal WellPipes As Long, ByVal WellDeep As Double, ByVal WellShape As String, ByVal WellMaterial As String, ByVal WellSize As String, ByVal WaterDeep As Double, ByVal MudDeep As Double, ByVal Offset As String, ByVal FeaMaterial As String, ByVal Spec As String, ByVal Model As String, ByVal [Interface] As String, ByVal LampNum As Long, ByVal PoleHigh As Double)
            ' Me. is needed here because the parameter has the same name as the field. Most other
            ' parameters shadow fields the same way, so below a bare name means the argument and
            ' Me.Name means the field.
            Me.dbSource = dbSource
            ' A Nothing point number skips all initialisation and the insert, leaving only
            ' dbSource set.
            If Not dh Is Nothing Then
                Dim gxdh_new As String = dh
                ' Appends the suffix until cfdh stops reporting a duplicate. For example, if P1
                ' and P1_重号 both exist, the number becomes P1_重号_重号. The property setter then
                ' checks the final value once more.
                Do While cfdh(gxdh_new, dbSource) = True
                    gxdh_new = gxdh_new & "_重号"
                Loop
                管点预编点号 = gxdh_new

                ' For a Double, Nothing compares as 0, so this test and the y and h tests below
                ' treat a zero value as missing. If x or y is 0, the rest of the setup and the
                ' insert are skipped. Coordinates are rounded to three decimals, so 12345.67891
                ' becomes 12345.679.
                If Not x = Nothing Then
                    X坐标 = Math.Round(x, 3)
                    If Not y = Nothing Then
                        Y坐标 = Math.Round(y, 3)
                        ' Only a Nothing type stops here; an empty string passes and the point is
                        ' still inserted.
                        If Not Type Is Nothing Then
                            管线点类别 = Type
                            ' Feature is tested with IsNullOrEmpty, but Subsid and SurfBldg below
                            ' are tested only for Nothing. So an empty Feature gets the default
                            ' 直线点, while an empty Subsid stays empty.
                            If Not String.IsNullOrEmpty(Feature) Then
                                点特征 = Feature
                            Else
                                点特征 = "直线点"
                            End If
                            If Not Subsid Is Nothing Then
                                附属物 = Subsid
                            Else
                                附属物 = ""
                            End If
                            If Not SurfBldg Is Nothing Then
                                地面构筑物 = SurfBldg
                            Else
                                地面构筑物 = ""
                            End If
                            ' An elevation of 0 counts as missing and is replaced by the fixed
                            ' default 75; any other value is rounded to three decimals.
                            If Not h = Nothing Then
                                地面高程 = Math.Round(h, 3)
                            Else
                                地面高程 = 75
                            End If
                            ' The address and the three unit names each fall back to 无 when the
                            ' argument is Nothing or empty.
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
                            ' For a DateTime, Nothing is DateTime.MinValue. So a missing burial
                            ' date falls back to a fixed default, and a missing survey date falls
                            ' back to the current local time.
                            If Not MDate = Nothing Then
                                埋设日期 = MDate
                            Else
                                埋设日期 = New Date(2010, 1, 1)
                            End If
                            If Not SDate = Nothing Then
                                探测日期 = SDate
                            Else
                                探测日期 = Now
                            End If
                            现状 = statusEnum.新建
                            位置 = PointPositionEnum.人行道
                            备注 = Note
                            接入管数 = WellPipes
                            ' WellDeep here is the argument, while Me.Subsid is the field assigned
                            ' above. A 0 depth is replaced by 0.5 only when that attachment text
                            ' contains 井 or 孔; otherwise the depth stays 0. A nonzero depth is
                            ' rounded to two decimals, so 1.236 becomes 1.24.
                            If Not WellDeep = Nothing Then
                                井底深 = Math.Round(WellDeep, 2)
                            Else
                                If Not String.IsNullOrEmpty(Me.Subsid) Then
                                    If Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔") Then
                                        井底深 = 0.5
                                    End If
                                End If
                            End If
                            ' The well-cover defaults use the same 井 or 孔 test but apply only when
                            ' the argument is Nothing. An empty string is kept as given, and a
                            ' point without such an attachment keeps Nothing.
                            If Not WellShape Is Nothing Then
                                井盖形状 = WellShape
                            Else
                                If Not String.IsNullOrEmpty(Me.Subsid) Then
                                    If Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔") Then
                                        井盖形状 = "圆形"
                                    End If
                                End If
                            End If
                            If Not WellMaterial Is Nothing Then
                                井盖材质 = WellMaterial
                            Else
                                If Not String.IsNullOrEmpty(Me.Subsid) Then
                                    If Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔") Then
                                        井盖材质 = "铸铁"
                                    End If
                                End If
                            End If
                            ' The default size is stored as the text 750, since this property is a
                            ' string like the other cover fields.
                            If Not WellSize Is Nothing Then
                                井盖尺寸 = WellSize
                            Else
                                If Not String.IsNullOrEmpty(Me.Subsid) Then
                                    If Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔") Then
                                        井盖尺寸 = "750"
                                    End If
                                End If
                            End If
                            排水井内水深 = WaterDeep
                            排水井内泥深 = MudDeep
                            管偏井的点号 = Offset
                            点特征材质 = FeaMaterial
                            配件规格 = Spec
                            附属物类型 = Model
                            接口方式 = [Interface]
                            灯头数 = LampNum
                            灯杆高度 = PoleHigh
                            DataSource = DataSourceEnum.探测

                            ' The project database is opened with the ACE 12.0 provider first and
                            ' the Jet 4.0 provider as a fallback. If neither opens, the
                            ' constructor returns silently: the object is fully populated but no
                            ' row is written.
                            Dim cn As New OleDb.OleDbConnection
                            cn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
                            Try
                                cn.Open()
                            Catch
                                cn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
                                Try
                                    cn.Open()
                                Catch
                                    Exit Sub
                                End Try
                            End Try

                            ' The second connection opens a standard database under syspath, using
                            ' the same provider fallback; Insert receives both connections.
                            Dim dbSource_std As String = syspath & "\gxsystem\GXSJBZK_SZ.mdb"
                            Dim cn_std As New OleDb.OleDbConnection
                            cn_std.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource_std
                            Try
                                cn_std.Open()
                            Catch
                                cn_std.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource_std
                                Try
                                    cn_std.Open()
                                Catch
                                    Try
                                        ' Closes the project connection, which is already open,
                                        ' before giving up, because the Finally block below is not
                                        ' reached on this path.
                                        cn.Close()
                                    Catch : End Try
                                    Exit Sub
                                End Try
                            End Try

                            ' Finally closes both connections whether Insert succeeds or throws.
                            ' Each Close has its own empty Catch, so a failure on one still lets
                            ' the other close. An exception from Insert still reaches whoever
                            ' called New.
                            Try
                                Insert(cn, cn_std, Prj_Name, Prj_No)
                            Finally
                                Try
                                    cn.Close()
                                Catch : End Try
                                Try
                                    cn_std.Close()
                                Catch : End Try
                            End Try
                        End If
                    End If
                End If
            End If

        End Sub

    End Class
End Class
