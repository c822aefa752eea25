Imports System.Text
Imports System.Data.OleDb
Imports System.ComponentModel
Imports PipelineTools.PropertyOrdering
Partial Public Class GXPoint

    <System.ComponentModel.TypeConverter(GetType(PropertyOrdering.PropertySorter))> _
    Partial Public Class GYPoint
        ''' <summary>
        ''' Set to True by Update when the position or elevation differs from the values held in
        ''' DataRow; while it is True, Update also overwrites the ZB row and the start or end
        ''' coordinates of connected Line rows.
        ''' </summary>
        Private changeZB As Boolean = False
        ''' <summary>
        ''' Update reads the original dh, X, Y and High from this row to find the records to change
        ''' and to measure the elevation shift. It then replaces the row with the one read back
        ''' after saving. Of the constructors here, only the one taking a DataRow sets it, so Update
        ''' needs an instance built that way or a row assigned afterwards.
        ''' </summary>
        Public DataRow As System.Data.DataRow '记录原始的记录集定义，用于对照是否已修改
        ''' <summary>
        ''' Filled from the ID column in the DataRow constructor. An ID that cannot convert to Long
        ''' raises the exception that ends that constructor's field loading.
        ''' </summary>
        Dim id As Long
        '数据库表结构
        Dim dbSource As String
        Dim Type As String
        Dim PointNumber As String
        Dim Feature As String
        Dim Subsid As String
        Dim SurfBldg As String
        Dim FeaMaterial As String
        ''' <summary>
        ''' X, Y, High and WellDeep hold 0 when unset. Update leaves those columns unchanged while
        ''' the value is 0, and the long constructor treats an x or y of 0 as missing.
        ''' </summary>
        Dim X As Double
        Dim Y As Double
        Dim High As Double
        ''' <summary>
        ''' Enum fields are written to the database by member name through ToString. The DataRow
        ''' constructor parses them back with Enum.Parse.
        ''' </summary>
        Dim PointPosition As PointPositionEnum
        Dim Address As String
        Dim Note As String
        Dim WellDeep As Double
        Dim WellShape As String
        Dim WellMaterial As String
        Dim WellSize As String
        Dim Offset As String
        ''' <summary>
        ''' MDate and SDate hold DateTime.MinValue when unset or unreadable, and Update writes that
        ''' value as DBNull.
        ''' </summary>
        Dim MDate As DateTime
        Dim SDate As DateTime
        Dim Belong As String
        Dim SUnit As String
        Dim [Operator] As String
        Dim DataSource As DataSourceEnum
        Dim status As statusEnum
     
        ''' <summary>
        ''' The PropertyOrder and Category attributes are read by the sorting converter named on the
        ''' class to place and group the property in the grid. The getter and setter only wrap the
        ''' field.
        ''' </summary>
        <PropertyOrder(1)> _
         <Category("1.基本属性")> _
         <System.ComponentModel.Description("管线点类别")> _
         <TypeConverter(GetType(GY_Type))> _
        Public Property 管线点类别() As String
            Get
                Return Type
            End Get
            Set(ByVal Value As String)
                Type = Value
            End Set
        End Property
        ''' <summary>
        ''' The long constructor also assigns through this property, so the duplicate check below
        ''' runs there as well as in the grid.
        ''' </summary>
        <PropertyOrder(3)> _
        <Category("1.基本属性")> _
        <System.ComponentModel.Description("管点预编点号")> _
        Public Property 管点预编点号() As String
            Get
                Return PointNumber
            End Get
            Set(ByVal Value As String)
                ' Rejects a number for which cfdh reports True against dbSource. A message box is
                ' shown and PointNumber keeps its old value, so the edit is dropped. The check
                ' also runs when the number is unchanged, so re-entering a point's current number
                ' is refused if cfdh finds it.
                Dim rno As Boolean
                rno = cfdh(Value, dbSource)
                If rno = True Then
                    MsgBox("点号重复")
                    Return
                End If
                PointNumber = Value
            End Set
        End Property
        <PropertyOrder(4)> _
        <Category("1.基本属性")> _
         <System.ComponentModel.Description("")> _
         <TypeConverter(GetType(GY_Feature))> _
        Public Property 点特征() As String
            Get
                Return Feature
            End Get
            Set(ByVal Value As String)
                Feature = Value
            End Set
        End Property
        <PropertyOrder(5)> _
         <Category("1.基本属性")> _
          <System.ComponentModel.Description("")> _
        <TypeConverter(GetType(GY_Subsid))> _
       Public Property 附属物() As String
            Get
                Return Subsid
            End Get
            Set(ByVal Value As String)
                Subsid = Value
            End Set
        End Property
        <PropertyOrder(6)> _
         <Category("1.基本属性")> _
         <System.ComponentModel.Description("")> _
         <TypeConverter(GetType(GY_SurfBldg))> _
       Public Property 地面构筑物() As String
            Get
                Return SurfBldg
            End Get
            Set(ByVal Value As String)
                SurfBldg = Value
            End Set
        End Property
         
        <PropertyOrder(8)> _
        <Category("1.基本属性")> _
         <System.ComponentModel.Description("点特征、附属物和地面建（构）筑物的材质")> _
         Public Property 点特征材质() As String
            Get
                Return FeaMaterial
            End Get
            Set(ByVal Value As String)
                FeaMaterial = Value
            End Set
        End Property
 
        ''' <summary>
        ''' Values are stored exactly as entered. Only the long constructor rounds coordinates to
        ''' three decimals before calling this setter.
        ''' </summary>
        <PropertyOrder(11)> _
        <Category("2.位置")> _
         <System.ComponentModel.Description("采用深圳市独立坐标系，为平面纵坐标")> _
         <System.ComponentModel.Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property X坐标() As Double
            Get
                Return X
            End Get
            Set(ByVal Value As Double)
                X = Value
            End Set
        End Property
        <PropertyOrder(12)> _
        <Category("2.位置")> _
         <System.ComponentModel.Description("采用深圳市独立坐标系，为平面横坐标")> _
         <System.ComponentModel.Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property Y坐标() As Double
            Get
                Return Y
            End Get
            Set(ByVal Value As Double)
                Y = Value
            End Set
        End Property
        <PropertyOrder(13)> _
       <Category("2.位置")> _
         <System.ComponentModel.Description("地面高程")> _
          <System.ComponentModel.Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property 地面高程() As Double
            Get
                Return High
            End Get
            Set(ByVal Value As Double)
                High = Value
            End Set
        End Property
 
        ''' <summary>
        ''' The description lists the codes of PointPositionEnum. Update stores the member name, not
        ''' the code.
        ''' </summary>
        <PropertyOrder(14)> _
         <Category("2.位置")> _
         <System.ComponentModel.Description("1人行道、2车行道、3辅道、4绿化、5其它")> _
        Public Property 位置() As PointPositionEnum
            Get
                Return PointPosition
            End Get
            Set(ByVal Value As PointPositionEnum)
                PointPosition = Value
            End Set
        End Property
        <PropertyOrder(15)> _
      <Category("2.位置")> _
       <System.ComponentModel.Description("填写管线点所在的道路名称或具体的地址。当测区内有道路，但是调查图上和实地都无道路名称时，此项填""无""")> _
        Public Property 道路名称() As String
            Get
                Return Address
            End Get
            Set(ByVal Value As String)
                Address = Value
            End Set
        End Property
        <PropertyOrder(16)> _
         <Category("3.主要属性")> _
         <System.ComponentModel.Description("特殊情况的说明，例如窨井中的障碍物、隔栅等")> _
        Public Property 备注() As String
            Get
                Return Note
            End Get
            Set(ByVal Value As String)
                Note = Value
            End Set
        End Property
        <PropertyOrder(17)> _
        <Category("3.主要属性")> _
         <System.ComponentModel.Description("管线井的井底相对于管线点地表的埋深")> _
        Public Property 井底深() As Double
            Get
                Return WellDeep
            End Get
            Set(ByVal Value As Double)
                WellDeep = Value
            End Set
        End Property
        <PropertyOrder(18)> _
         <Category("3.主要属性")> _
         <System.ComponentModel.Description("井盖的形状，填写圆形、矩形")> _
        <TypeConverter(GetType(GX_WellShape))> _
        Public Property 井盖形状() As String
            Get
                Return WellShape
            End Get
            Set(ByVal Value As String)
                WellShape = Value
            End Set
        End Property
        <PropertyOrder(19)> _
        <Category("3.主要属性")> _
         <System.ComponentModel.Description("井盖的材料，填写铸铁、钢筋混凝土、复合材料、砼等")> _
        Public Property 井盖材质() As String
            Get
                Return WellMaterial
            End Get
            Set(ByVal Value As String)
                WellMaterial = Value
            End Set
        End Property
        <PropertyOrder(20)> _
         <Category("3.主要属性")> _
         <System.ComponentModel.Description("井盖的尺寸，填写井盖的直径或长X宽")> _
        Public Property 井盖尺寸() As String
            Get
                Return WellSize
            End Get
            Set(ByVal Value As String)
                WellSize = Value
            End Set
        End Property
 
 
 
        <PropertyOrder(25)> _
        <Category("3.主要属性")> _
        <System.ComponentModel.Description("若此管线点为""偏心点""，则填写其偏离的窨井对应的管线点编号")> _
        Public Property 管偏井的点号() As String
            Get
                Return Offset
            End Get
            Set(ByVal Value As String)
                Offset = Value
            End Set
        End Property
        ''' <summary>
        ''' The description shows the expected entry format, but the setter accepts any DateTime
        ''' without checking it.
        ''' </summary>
        <PropertyOrder(26)> _
          <Category("4.其他属性")> _
          <System.ComponentModel.Description("填写年、月、日之间用"" / ""连接，如：2010/03/10。若月日不清，可用01代替")> _
        Public Property 埋设日期() As DateTime
            Get
                Return MDate
            End Get
            Set(ByVal Value As DateTime)
                MDate = Value
            End Set
        End Property
 
        <PropertyOrder(27)> _
        <Category("4.其他属性")> _
         <System.ComponentModel.Description("填写年、月、日之间用"" / ""连接，如：2010/03/10。")> _
        Public Property 探测日期() As DateTime
            Get
                Return SDate
            End Get
            Set(ByVal Value As DateTime)
                SDate = Value
            End Set
        End Property
        <PropertyOrder(28)> _
       <Category("4.其他属性")> _
       <System.ComponentModel.Description("根据登记的权属单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        Public Property 权属单位() As String
            Get
                Return Belong
            End Get
            Set(ByVal Value As String)
                Belong = Value
            End Set
        End Property
        <PropertyOrder(29)> _
          <Category("4.其他属性")> _
          <System.ComponentModel.Description("根据登记的探测单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        Public Property 探测单位() As String
            Get
                Return SUnit
            End Get
            Set(ByVal Value As String)
                SUnit = Value
            End Set
        End Property
 
        <PropertyOrder(30)> _
          <Category("4.其他属性")> _
          <System.ComponentModel.Description("根据登记的运营单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        Public Property 运营单位() As String
            Get
                Return [Operator]
            End Get
            Set(ByVal Value As String)
                [Operator] = Value
            End Set
        End Property
        ''' <summary>
        ''' The long constructor always sets the field behind this property to 探测.
        ''' </summary>
        <PropertyOrder(32)> _
         <Category("4.其他属性")> _
         <System.ComponentModel.Description("1探测、2施工图、3竣工图、4推测")> _
        Public Property 数据来源() As DataSourceEnum
            Get
                Return DataSource
            End Get
            Set(ByVal Value As DataSourceEnum)
                DataSource = Value
            End Set
        End Property
        ''' <summary>
        ''' The long constructor always sets this to 新建.
        ''' </summary>
        <PropertyOrder(33)> _
         <Category("4.其他属性")> _
         <System.ComponentModel.Description("0新建、1改建、2扩建、3报废")> _
        Public Property 现状() As statusEnum
            Get
                Return status
            End Get
            Set(ByVal Value As statusEnum)
                status = Value
            End Set
        End Property
 
       
        ''' <summary>
        ''' Builds a point from an existing Point row and keeps the row for Update's comparisons.
        ''' Text columns go through ToString, so DBNull becomes an empty string. Numeric, date and
        ''' enum columns each have their own Try, so a null or unconvertible value leaves the field
        ''' at its default (0, DateTime.MinValue or the enum's zero value) and loading continues. A
        ''' missing column lands in the outer Catch, which shows the message and leaves every later
        ''' field unset.
        ''' </summary>
        Public Sub New(ByVal dr As System.Data.DataRow, ByVal dbSource As String)
            Me.dbSource = dbSource
            Me.DataRow = dr
            'assign table data to class members.

            Try
                ' ID is read first, so a failure here stops every other field from loading.
                id = dr("ID")
               
                ' The point number comes from column dh, which is also the key that every Update
                ' statement filters on.
                PointNumber = dr("dh").ToString
                Type = dr("Type").ToString
                Feature = dr("Feature").ToString
                Subsid = dr("Subsid").ToString
                Try
                    X = Convert.ToDouble(dr("X"))
                Catch
                End Try
                Try
                    Y = Convert.ToDouble(dr("Y"))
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
                    ' dr("status") is converted to a string implicitly, so Enum.Parse accepts
                    ' either the member name that Update writes or a numeric code. DBNull fails
                    ' the conversion, and the Catch swallows the error.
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
                    ' ToString turns DBNull into an empty string, which Enum.Parse rejects. This
                    ' leaves DataSource at the enum's zero value.
                    DataSource = [Enum].Parse(GetType(DataSourceEnum), dr("DataSource").ToString)
                Catch
                End Try

            Catch ex2 As Exception
                MsgBox(ex2.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Creates a point bound only to a database path. Every other field keeps its default, and
        ''' DataRow stays Nothing.
        ''' </summary>
        Public Sub New(ByVal dbSource As String)
            Me.dbSource = dbSource
        End Sub
        ''' <summary>
        ''' Creates a new point from surveyed values, fills defaults for missing ones and inserts it
        ''' through Insert with both databases open. A Nothing dh, an x or y of 0, or a Nothing Type
        ''' ends construction before any connection is opened, so nothing is inserted and the
        ''' remaining fields keep their defaults. Prj_Name and Prj_No are only passed on to Insert.
        ''' </summary>
        Public Sub New(ByVal dbSource As String, ByVal dh As String, ByVal Type As String, ByVal x As Double, ByVal y As Double, ByVal h As Double, ByVal Prj_Name As String, ByVal Prj_No As String, ByVal Feature As String, ByVal Subsid As String, ByVal SurfBldg As String, ByVal Address As String, ByVal Belong As String, ByVal SUnit As String, ByVal [Operator] As String, ByVal MDate As DateTime, ByVal SDate As DateTime, ByVal Note As String, ByVal WellDeep As Double, ByVal WellShape As String, ByVal WellMaterial As String, ByVal WellSize As String, ByVal Offset As String, ByVal FeaMaterial As String)
            Me.dbSource = dbSource
            ' A taken number is renamed rather than rejected. For example, with J1 and J1_重号 both
            ' taken, the loop ends at J1_重号_重号. The property assignment after the loop runs cfdh
            ' again on the number the loop found free.
            If Not dh Is Nothing Then
                Dim NewDH As String
                NewDH = dh
                While (cfdh(NewDH, dbSource) = True)
                    NewDH = NewDH + "_重号"
                End While
                管点预编点号 = NewDH
            Else
                Exit Sub
            End If
            ' x is a Double, so comparing it with Nothing tests for 0. A point lying at coordinate
            ' 0 is treated as missing.
            If x = Nothing Then Exit Sub
            X坐标 = Math.Round(x, 3)
            If y = Nothing Then Exit Sub
            Y坐标 = Math.Round(y, 3)
            If Type Is Nothing Then Exit Sub
            管线点类别 = Type
            ' An empty or Nothing feature defaults to 直线点. Later blocks give the text fields
            ' either an empty string or 无 in the same way.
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
            ' A zero elevation is replaced by a fixed 75. Any other value is rounded to three
            ' decimals, like the coordinates.
            If h = Nothing Then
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
            ' Nothing for DateTime is DateTime.MinValue. An unset burial date therefore gets a
            ' fixed default, and an unset survey date gets the current time.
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
            现状 = statusEnum.新建
            位置 = PointPositionEnum.人行道
            备注 = Note
            ' A depth of 0 counts as missing, and a given depth is rounded to two decimals.
            ' Me.Subsid is required because the parameter Subsid hides the field. The field was
            ' assigned above and may be an empty string. Only points whose 附属物 contains 井 or 孔
            ' receive well defaults.
            If WellDeep <> Nothing Then
                井底深 = Math.Round(WellDeep, 2)
            Else
                If Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔")) Then
                    井底深 = 0.5
                End If
            End If
            ' The shape, material and size follow the depth rule, except that only Nothing counts
            ' as missing. An empty string passed in is kept as it is.
            If Not WellShape Is Nothing Then
                井盖形状 = WellShape
            Else
                If Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔")) Then
                    井盖形状 = "圆形"
                End If
            End If
            If Not WellMaterial Is Nothing Then
                井盖材质 = WellMaterial
            Else
                If Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔")) Then
                    井盖材质 = "铸铁"
                End If
            End If
            If Not WellSize Is Nothing Then
                井盖尺寸 = WellSize
            Else
                If Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔")) Then
                    井盖尺寸 = "750"
                End If
            End If
            管偏井的点号 = Offset
            点特征材质 = FeaMaterial
            ' There is no DataSource parameter, so this assigns the field directly. Every point
            ' created here is marked 探测.
            DataSource = DataSourceEnum.探测


            ' Tries the ACE provider first and the Jet 4.0 provider second. If neither opens,
            ' construction ends with the point filled in but not inserted.
            Dim cn1 As New OleDbConnection
            cn1.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;" & "Data Source=" & dbSource
            Try
                cn1.Open()
            Catch
                cn1.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;" & "Data Source=" & dbSource
                Try
                    cn1.Open()
                Catch
                    Exit Sub
                End Try

            End Try

            ' The code table database is found under syspath and opened with the same fallback. If
            ' it fails, cn1 is closed before leaving.
            Dim strDBM As String = syspath & "\gxsystem\GXSJBZK_SZ.mdb"

            Dim cn2 As New OleDbConnection
            cn2.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;" & "Data Source=" & strDBM
            Try
                cn2.Open()
            Catch
                cn2.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;" & "Data Source=" & strDBM
                Try
                    cn2.Open()
                Catch
                    cn1.Close()
                    Exit Sub
                End Try

            End Try

            ' Insert runs with both connections open. There is no Catch, so an exception from
            ' Insert reaches the caller after both connections are closed, and errors from Close
            ' are ignored.
            Try
                Me.Insert(cn1, cn2, Prj_Name, Prj_No)
            Finally
                Try
                    cn1.Close()
                Catch
                End Try
                Try
                    cn2.Close()
                Catch

                End Try
            End Try
        End Sub
        ''' <summary>
        ''' Saves this point back to Point and keeps linked records consistent, using conn1 for the
        ''' point data and conn2 for the gxdbm code table. Records are located by the old number DH0
        ''' taken from DataRow. Connected Line bottoms are shifted first, then the Point row is
        ''' rewritten, then Line and ZB references are renamed. Only after the renames do statements
        ''' filter on PointNumber. An exception from any statement reaches the caller, and
        ''' statements already run stay applied.
        ''' </summary>
        Public Sub Update(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection)
            Dim cmd As OleDbCommand
            Dim strsql As String
            Dim strDBM As String
            Dim da As OleDbDataAdapter
            Dim DH0 As String
            Dim dt As DataTable
            Dim _GXBM As String
            Dim str1 As String

            ' The SET clause and its values are built in parallel. Each "?" fragment is followed
            ' by exactly one Add, because OleDb binds parameters by position. Adding or removing a
            ' fragment without its value shifts every later binding.
            Dim sbf As New StringBuilder()
            Dim sbfValues As New List(Of Object)()
            sbf.Append("dh = ?,")
            sbfValues.Add(PointNumber)
            sbf.Append("Type = ?,")
            sbfValues.Add(Type)
            sbf.Append("Feature = ?,")
            sbfValues.Add(Feature)
            sbf.Append("Subsid = ?,")
            sbfValues.Add(Subsid)
            ' These four values are written as literal text and only when nonzero. A value of 0
            ' leaves the stored column untouched and adds no parameter.
            If X <> Nothing Then sbf.Append("X = " & X & ",")
            If Y <> Nothing Then sbf.Append("Y = " & Y & ",")
            If High <> Nothing Then sbf.Append("High = " & High & ",")
            sbf.Append("Address = ?,")
            sbfValues.Add(Address)
            sbf.Append("Belong = ?,")
            sbfValues.Add(Belong)
            sbf.Append("SUnit = ?,")
            sbfValues.Add(SUnit)
            sbf.Append("MDate = ?,")
            ' DateTime.MinValue, the unset value, is written as DBNull. Other dates are written as
            ' their string form.
            sbfValues.Add(If(MDate = Date.MinValue, DBNull.Value, CObj(Convert.ToString(MDate))))
            sbf.Append("SDate = ?,")
            sbfValues.Add(If(SDate = Date.MinValue, DBNull.Value, CObj(Convert.ToString(SDate))))
            sbf.Append("status = ?,")
            sbfValues.Add(status.ToString)
            sbf.Append("PointPosition = ?,")
            sbfValues.Add(PointPosition.ToString)
            sbf.Append("Operator = ?,")
            sbfValues.Add(If([Operator], ""))
            sbf.Append("[Note] = ?,")
            sbfValues.Add(Note)
            sbf.Append("SurfBldg = ?,")
            sbfValues.Add(SurfBldg)
            If WellDeep <> Nothing Then sbf.Append("WellDeep = " & WellDeep & ",")
            sbf.Append("WellShape = ?,")
            sbfValues.Add(WellShape)
            sbf.Append("WellMaterial = ?,")
            sbfValues.Add(WellMaterial)
            sbf.Append("WellSize = ?,")
            sbfValues.Add(WellSize)
            sbf.Append("Offset = ?,")
            sbfValues.Add(Offset)
            sbf.Append("FeaMaterial = ?,")
            sbfValues.Add(FeaMaterial)
            sbf.Append("DataSource = ?,")
            sbfValues.Add(DataSource.ToString)
            ' The value Getdalei returns for Type is saved as ZType and also filters the gxdbm
            ' lookup below.
            Dim dalei As String = Getdalei(Type)
            sbf.Append("ZType = ?,")
            sbfValues.Add(dalei)
            ' mapcode is derived from the coordinates in steps of 500. For Y 81250 and X 9100, j =
            ' Fix(1250 / 500) = 2 and k = Fix(1100 / 500) = 2, formatted as 002 and 02 to give
            ' 00202. A Y below 80000 gives a negative j, e.g. -002. If CInt overflows, the Catch
            ' leaves mapcode empty.
            Dim j, k As Integer, mapcode As String
            mapcode = ""
            Try
                j = CInt(Fix((Y - 80000) / 500))
                k = CInt(Fix((X - 8000) / 500))

                mapcode = j.ToString("000") & k.ToString("00")
            Catch
            End Try
            sbf.Append("MapCode = ?,")
            sbfValues.Add(mapcode)
            ' The feature name for the code lookup is chosen by priority: 地面构筑物 if not empty, else
            ' 附属物, else 点特征, else 直线点. In VB, comparing a Nothing string with "" returns True, so
            ' Nothing counts as empty.
            _GXBM = ""
            str1 = "直线点"
            If SurfBldg <> "" Then
                str1 = SurfBldg
            ElseIf Subsid <> "" Then
                str1 = Subsid
            ElseIf String.IsNullOrEmpty(Feature) = False Then
                str1 = Feature
            End If
            ' GXBM is taken from the first row matching both the feature name and the class. With
            ' no match, the query is retried with 直线点 for the same class. If that also finds
            ' nothing, Code is saved empty.
            strDBM = "select * from gxdbm where DTZFSW = ? and GXZL  =?"

            da = New OleDbDataAdapter(strDBM, conn2)
            AddSqlParameters(da.SelectCommand, str1, dalei)
            dt = New DataTable
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                _GXBM = dt.Rows(0)("GXBM")
            Else
                strDBM = "select * from gxdbm where DTZFSW = '直线点' and GXZL  =?"
                da = New OleDbDataAdapter(strDBM, conn2)
                AddSqlParameters(da.SelectCommand, dalei)
                dt = New DataTable
                da.Fill(dt)
                If dt.Rows.Count > 0 Then
                    _GXBM = dt.Rows(0)("GXBM")
                End If
            End If

            ' Code must stay last because it is the only fragment without a trailing comma.
            sbf.Append("Code = ?")
            sbfValues.Add(_GXBM)

            ' The stored values form the baseline, with null columns counting as 0. A current
            ' value of 0 falls back to the stored one, so X1, Y1 and H1 are what the rows will
            ' hold after saving.
            Dim x0 As Double = If(DataRow.IsNull("X"), 0, Convert.ToDouble(DataRow("X")))
            Dim y0 As Double = If(DataRow.IsNull("Y"), 0, Convert.ToDouble(DataRow("Y")))
            Dim h0 As Double = If(DataRow.IsNull("High"), 0, Convert.ToDouble(DataRow("High")))
            DH0 = DataRow("dh").ToString
            Dim X1 As Double = If(X <> 0, X, x0)
            Dim Y1 As Double = If(Y <> 0, Y, y0)
            Dim H1 As Double = If(High <> 0, High, h0)
            If X1 <> x0 Or Y1 <> y0 Or H1 <> h0 Then
                changeZB = True
            End If

            ' Lines starting or ending at this point have their bottom and crow values shifted by
            ' the elevation change. For example, with h0 10.2 and H1 10.5, 0.3 is added; with no
            ' change, 0 is added. These statements filter on DH0 because the Line rows still carry
            ' the old number.
            Dim dchange As Double = H1 - h0
            strsql = "update line set startbottom= startbottom +  " & dchange & ",startcrow = startcrow  + " & dchange & " where qdh = ?"
            cmd = New OleDbCommand(strsql, conn1)
            AddSqlParameters(cmd, DH0)
            cmd.ExecuteNonQuery()
            strsql = "update line set endbottom= endbottom  + " & dchange & ",endcrow =endcrow  + " & dchange & " where zdh = ?"
            cmd = New OleDbCommand(strsql, conn1)
            AddSqlParameters(cmd, DH0)
            cmd.ExecuteNonQuery()

            ' DH0 is added after all the SET values because the WHERE placeholder comes last in
            ' the statement.
            strsql = "update Point set " & sbf.ToString & " where dh = ?"
            cmd = New OleDbCommand(strsql, conn1)
            sbfValues.Add(DH0)
            AddSqlParameters(cmd, sbfValues.ToArray())
            cmd.ExecuteNonQuery()

            ' The renames run after the Point update. When PointNumber equals DH0, they write the
            ' same number back.
            strsql = "update Line set qdh =? where qdh = ?"
            cmd = New OleDbCommand(strsql, conn1)
            AddSqlParameters(cmd, PointNumber, DH0)
            cmd.ExecuteNonQuery()

            strsql = "update Line set zdh =? where zdh = ?"
            cmd = New OleDbCommand(strsql, conn1)
            AddSqlParameters(cmd, PointNumber, DH0)
            cmd.ExecuteNonQuery()

            strsql = "update ZB set DH =? where DH = ?"
            cmd = New OleDbCommand(strsql, conn1)
            AddSqlParameters(cmd, PointNumber, DH0)
            cmd.ExecuteNonQuery()

            ' Gxbh is rebuilt from the two end numbers for every line touching the new number, so
            ' qdh J1 and zdh J2 give J1J2. This runs after both renames, so the new number is
            ' already in place.
            strsql = "update Line set Gxbh =qdh + zdh where qdh = ? or zdh = ?"
            cmd = New OleDbCommand(strsql, conn1)
            AddSqlParameters(cmd, PointNumber, PointNumber)
            cmd.ExecuteNonQuery()
            ' Only when the position or elevation changed are the ZB row and the line end
            ' coordinates overwritten, filtered by the new number. tfbh receives the mapcode
            ' computed above.
            If changeZB Then
                strsql = "update ZB set X=" & X1 & ",Y=" & Y1 & ",H=" & H1 & ",tfbh=? where DH=?"
                cmd = New OleDbCommand(strsql, conn1)
                AddSqlParameters(cmd, mapcode, PointNumber)
                cmd.ExecuteNonQuery()

                strsql = "update Line set startx=" & X1 & ",starty=" & Y1 & ",starth=" & H1 & " where qdh=?"
                cmd = New OleDbCommand(strsql, conn1)
                AddSqlParameters(cmd, PointNumber)
                cmd.ExecuteNonQuery()

                strsql = "update Line set endx=" & X1 & ",endy=" & Y1 & ",endh=" & H1 & " where zdh=?"
                cmd = New OleDbCommand(strsql, conn1)
                AddSqlParameters(cmd, PointNumber)
                cmd.ExecuteNonQuery()

            End If

            ' Reading the row back by the new number makes it the baseline for the next Update. If
            ' no row is found, the old DataRow stays, and the next call still uses its dh.
            da = New OleDbDataAdapter("select * from Point where dh = ?", conn1)
            AddSqlParameters(da.SelectCommand, PointNumber)
            dt = New DataTable
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                DataRow = dt.Rows(0)
            End If
        End Sub

        ''' <summary>
        ''' Adds each value as a positional parameter in the order given. Nothing becomes an empty
        ''' string, while DBNull.Value passes through as a database null. The name "?" is only a
        ''' label, since OleDb matches parameters by position.
        ''' </summary>
        Private Shared Sub AddSqlParameters(ByVal cmd As OleDbCommand, ByVal ParamArray values() As Object)
            For Each value As Object In values
                cmd.Parameters.AddWithValue("?", If(value, ""))
            Next
        End Sub
    End Class
End Class
