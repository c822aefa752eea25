' Represents one pipeline point so it can be edited in a property grid and read from or written to
' an OLE DB database. Nested GSPoint types supply dropdown value lists and enumerations whose
' numeric codes match the text shown in property descriptions. PSPoint keeps each attribute in a
' private field exposed through a categorised, ordered property. It is built in one of three ways:
' from an existing DataRow, from explicit values that are defaulted and then inserted into the
' database at dbSource, or empty with only the database path set. The point-number setter and the
' value constructor both consult cfdh with dbSource, so dbSource must be assigned before any point
' number is set.
Imports System.ComponentModel
Imports System.Data.OleDb

Partial Public Class GXPoint

    Partial Public Class GSPoint
        Partial Public Class GS_SurfBldg
            Inherits StringArray
            ''' <summary>
            ''' Returns the fixed list the property grid offers as choices; each call builds a new
            ''' array, and the order written here is the order of the dropdown.
            ''' </summary>
            Public Overrides Function GetStandardValues(context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim windSpeeds() As String = {"水源井", "清水池", "沉淀池", "净化池", _
                                   "取水构筑物", "水厂", "水塔", "给水泵站"}
                Return New StandardValuesCollection(windSpeeds)
            End Function
        End Class
        Public Class GS_Interface
            Inherits StringArray
            ''' <summary>
            ''' Follows the same pattern as GS_SurfBldg, returning a fixed list of interface methods
            ''' as standard values through the StringArray override.
            ''' </summary>
            Public Overrides Function GetStandardValues(context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim windSpeeds() As String = {"柔性接口", "刚性接口", "焊接", "热熔", "粘接", _
                                   "螺纹连接", "卡套连接", "其它"}
                Return New StandardValuesCollection(windSpeeds)
            End Function
        End Class
        ''' <summary>
        ''' Stored values start at 1 and match the 1 to 4 codes in the 数据来源 property description;
        ''' the row constructor parses stored text or numbers back into this enum.
        ''' </summary>
        Public Enum DataSourceEnum As Integer
            探测 = 1
            施工图 = 2
            竣工图 = 3
            推测 = 4
        End Enum
        ''' <summary>
        ''' Codes 1 to 5 match the 位置 property description; a point whose stored value cannot be
        ''' parsed keeps 0, which has no named member.
        ''' </summary>
        Public Enum PointPositionEnum As Integer
            人行道 = 1
            车行道 = 2
            辅道 = 3
            绿化 = 4
            其它 = 5
        End Enum


        ''' <summary>
        ''' Unlike the other two enums this one starts at 0, so 新建 is also the value that any
        ''' unparsed or unset status falls back to.
        ''' </summary>
        Public Enum statusEnum As Integer
            新建 = 0
            改建 = 1
            扩建 = 2
            报废 = 3
        End Enum

    End Class

    <TypeConverter(GetType(PropertyOrdering.PropertySorter))> _
    Partial Public Class PSPoint
        Private changeZB As Boolean = False
        ''' <summary>
        ''' Keeps the row the point was loaded from; only the DataRow constructor sets it, so it
        ''' stays Nothing for the other two constructors.
        ''' </summary>
        Public _dataRow As DataRow
        ''' <summary>
        ''' Read from the ID column in the row constructor; a failed conversion there jumps to the
        ''' outer handler and skips loading every later column.
        ''' </summary>
        Dim id As Long
        ''' <summary>
        ''' Database path used for duplicate checks through cfdh and, in the value constructor, for
        ''' opening the connection; it must be set before the point-number setter runs.
        ''' </summary>
        Dim dbSource As String
        Private [Type] As String
        Private _pointNo As String
        Private Feature As String
        Private Subsid As String
        Private SurfBldg As String
        Private WellPipes As Long
        Private FeaMaterial As String
        Private Model As String
        Private [Interface] As String
        Private _xCoord As Double
        Private _yCoord As Double
        Private High As Double
        Private PointPosition As PointPositionEnum
        Private Address As String
        Private Note As String
        Private WellDeep As Double
        Private WellShape As String
        Private WellMaterial As String
        Private WellSize As String
        Private WaterDeep As Double
        Private MudDeep As Double
        Private Offset As String
        Private MDate As DateTime
        Private SDate As DateTime
        Private Belong As String
        Private SUnit As String
        Private [Operator] As String
        Private Spec As String
        Private DataSource As DataSourceEnum
        Private status As statusEnum
        ''' <summary>
        ''' The class-level PropertySorter converter orders properties by their PropertyOrder
        ''' values; only relative order matters, so gaps such as 2, 23 and 24 have no effect.
        ''' Category names carry numeric prefixes because the grid sorts categories by name.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(1), Category("1.基本属性"), Description("管线点类别")> _
        <TypeConverter(GetType(PS_Type))>
        Public Property 管线点类别 As String
            Get
                Return [Type]
            End Get
            Set(ByVal value As String)
                [Type] = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(3), Category("1.基本属性"), Description("管点预编点号")>
        Public Property 管点预编点号 As String
            Get
                Return _pointNo
            End Get
            Set(ByVal value As String)
                ' Rejects a number for which cfdh reports a match in dbSource: a message box is
                ' shown and the previous value stays, so the caller gets no exception and must
                ' read the property back to know whether the change took.
                Dim bl As Boolean = cfdh(value, dbSource)
                If bl = True Then
                    MsgBox("点号重复")
                Else
                    _pointNo = value

                End If
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(4), Category("1.基本属性"), Description("")>
        <TypeConverter(GetType(PS_Feature))>
        Public Property 点特征 As String
            Get
                Return Feature
            End Get
            Set(ByVal value As String)
                Feature = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(5), Category("1.基本属性"), Description("")>
        <TypeConverter(GetType(PS_Subsid))>
        Public Property 附属物 As String
            Get
                Return Subsid
            End Get
            Set(ByVal value As String)
                Subsid = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(6), Category("1.基本属性"), Description("")> _
        <TypeConverter(GetType(PS_SurfBldg))>
        Public Property 地面构筑物 As String
            Get
                Return SurfBldg
            End Get
            Set(ByVal value As String)
                SurfBldg = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(7), Category("1.基本属性"), Description("排水窨井中的接入管数")>
        Public Property 接入管数 As Long
            Get
                Return WellPipes
            End Get
            Set(ByVal value As Long)
                WellPipes = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(8), Category("1.基本属性"), Description("点特征、附属物和地面建（构）筑物的材质")>
        Public Property 点特征材质 As String
            Get
                Return FeaMaterial
            End Get
            Set(ByVal value As String)
                FeaMaterial = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(9), Category("1.基本属性"), Description("对应于管线点附属物的类型，如弹性座封阀、普通闸阀、控制柜、控制箱等")>
        Public Property 附属物类型 As String
            Get
                Return Model
            End Get
            Set(ByVal value As String)
                Model = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(10), Category("1.基本属性"), Description("对应于管线点附属物的接口方式")>
        <TypeConverter(GetType(PS_Interface))>
        Public Property 接口方式 As String
            Get
                Return [Interface]
            End Get
            Set(ByVal value As String)
                [Interface] = value
            End Set
        End Property
        ''' <summary>
        ''' X, Y and ground height share the pEditor UI editor; these setters store the value as
        ''' given, and only the value constructor rounds to three decimals.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(11), Category("2.位置"), Description("采用深圳市独立坐标系，为平面纵坐标"), Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))>
        Public Property X坐标 As Double
            Get
                Return _xCoord
            End Get
            Set(ByVal value As Double)
                _xCoord = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(12), Category("2.位置"), Description("采用深圳市独立坐标系，为平面横坐标"), Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))>
        Public Property Y坐标 As Double
            Get
                Return _yCoord
            End Get
            Set(ByVal value As Double)
                _yCoord = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(13), Category("2.位置"), Description("地面高程"), Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))>
        Public Property 地面高程 As Double
            Get
                Return High
            End Get
            Set(ByVal value As Double)
                High = value
            End Set
        End Property
        ''' <summary>
        ''' The setter does no range check, so values outside 1 to 5 can still be assigned in code.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(14), Category("2.位置"), Description("1人行道、2车行道、3辅道、4绿化、5其它")>
        Public Property 位置 As PointPositionEnum
            Get
                Return PointPosition
            End Get
            Set(ByVal value As PointPositionEnum)
                PointPosition = value
            End Set
        End Property
        ''' <summary>
        ''' Chr(34) inserts double quotes into the attribute text, which has to be a constant
        ''' expression.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(15), Category("2.位置"), Description("填写管线点所在的道路名称或具体的地址。当测区内有道路，但是调查图上和实地都无道路名称时，此项填" & Chr(34) & "无" & Chr(34))>
        Public Property 道路名称 As String
            Get
                Return Address
            End Get
            Set(ByVal value As String)
                Address = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(16), Category("3.主要属性"), Description("特殊情况的说明，例如窨井中的障碍物、隔栅等")>
        Public Property 备注 As String
            Get
                Return Note
            End Get
            Set(ByVal value As String)
                Note = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(17), Category("3.主要属性"), Description("管线井的井底相对于管线点地表的埋深")>
        Public Property 井底深 As Double
            Get
                Return WellDeep
            End Get
            Set(ByVal value As Double)
                WellDeep = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(18), Category("3.主要属性"), Description("井盖的形状，填写圆形、矩形"), TypeConverter(GetType(GX_WellShape))>
        Public Property 井盖形状 As String
            Get
                Return WellShape
            End Get
            Set(ByVal value As String)
                WellShape = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(19), Category("3.主要属性"), Description("井盖的材料，填写铸铁、钢筋混凝土、复合材料、砼等")>
        Public Property 井盖材质 As String
            Get
                Return WellMaterial
            End Get
            Set(ByVal value As String)
                WellMaterial = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(20), Category("3.主要属性"), Description("井盖的尺寸，填写井盖的直径或长X宽")>
        Public Property 井盖尺寸 As String
            Get
                Return WellSize
            End Get
            Set(ByVal value As String)
                WellSize = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(21), Category("3.主要属性"), Description("仅排水管线填写")>
        Public Property 排水井内水深 As Double
            Get
                Return WaterDeep
            End Get
            Set(ByVal value As Double)
                WaterDeep = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(22), Category("3.主要属性"), Description("仅排水管线填写")>
        Public Property 排水井内泥深 As Double
            Get
                Return MudDeep
            End Get
            Set(ByVal value As Double)
                MudDeep = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(25), Category("3.主要属性"), Description("若此管线点为" & Chr(34) & "偏心点" & Chr(34) & "，则填写其偏离的窨井对应的管线点编号")>
        Public Property 管偏井的点号 As String
            Get
                Return Offset
            End Get
            Set(ByVal value As String)
                Offset = value
            End Set
        End Property
        ''' <summary>
        ''' The stored value is a DateTime, so the format in the description concerns only how text
        ''' is entered; an unset date is Date.MinValue.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(26), Category("4.其他属性"), Description("填写年、月、日之间用" & Chr(34) & " / " & Chr(34) & "连接，如：2010/03/10。若月日不清，可用01代替")>
        Public Property 埋设日期 As DateTime
            Get
                Return MDate
            End Get
            Set(ByVal value As DateTime)
                MDate = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(27), Category("4.其他属性"), Description("填写年、月、日之间用" & Chr(34) & " / " & Chr(34) & "连接，如：2010/03/10。")>
        Public Property 探测日期 As DateTime
            Get
                Return SDate
            End Get
            Set(ByVal value As DateTime)
                SDate = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(28), Category("4.其他属性"), Description("根据登记的权属单位名称填写参考本文相应的代码规定，若无相关登记信息时填写" & Chr(34) & "无" & Chr(34))>
        Public Property 权属单位 As String
            Get
                Return Belong
            End Get
            Set(ByVal value As String)
                Belong = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(29), Category("4.其他属性"), Description("根据登记的探测单位名称填写参考本文相应的代码规定，若无相关登记信息时填写" & Chr(34) & "无" & Chr(34))>
        Public Property 探测单位 As String
            Get
                Return SUnit
            End Get
            Set(ByVal value As String)
                SUnit = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(30), Category("4.其他属性"), Description("根据登记的运营单位名称填写参考本文相应的代码规定，若无相关登记信息时填写" & Chr(34) & "无" & Chr(34))>
        Public Property 运营单位 As String
            Get
                Return [Operator]
            End Get
            Set(ByVal value As String)
                [Operator] = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(31), Category("4.其他属性"), Description("三通：主口径×分口径")>
        Public Property 配件规格 As String
            Get
                Return Spec
            End Get
            Set(ByVal value As String)
                Spec = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(32), Category("4.其他属性"), Description("1探测、2施工图、3竣工图、4推测")>
        Public Property 数据来源 As DataSourceEnum
            Get
                Return DataSource
            End Get
            Set(ByVal value As DataSourceEnum)
                DataSource = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(33), Category("4.其他属性"), Description("0新建、1改建、2扩建、3报废")>
        Public Property 现状 As statusEnum
            Get
                Return status
            End Get
            Set(ByVal value As statusEnum)
                status = value
            End Set
        End Property
        ''' <summary>
        ''' Loads every field from a row by column name. Each numeric, date and enum column has its
        ''' own Try, so a bad or DBNull value leaves that field at its default and loading
        ''' continues; string columns use ToString, which turns DBNull into an empty string.
        ''' </summary>
        Public Sub New(dr As DataRow, dbSource As String)
            Me._dataRow = dr
            Me.dbSource = dbSource
            Try
                ' A missing column or an ID that cannot become a Long raises here, and the outer
                ' Catch shows the message with all later fields left unset.
                id = CLng(dr("ID"))
                _pointNo = dr("dh").ToString
                [Type] = dr("Type").ToString
                Feature = dr("Feature").ToString
                Subsid = dr("Subsid").ToString
                Try
                    _xCoord = Convert.ToDouble(dr("X"))
                Catch

                End Try
                Try
                    _yCoord = Convert.ToDouble(dr("Y"))
                Catch

                End Try
                Try
                    High = Convert.ToDouble(dr("High"))
                Catch

                End Try
                ' Unlike the conversions above, these direct lookups are not individually guarded,
                ' so a missing column stops loading at this point through the outer handler.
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
                    ' Enum.Parse accepts either a member name or its number as text, so "1" and
                    ' "改建" both give 改建; CStr on DBNull throws, and the field stays 0.
                    status = CInt([Enum].Parse(GetType(statusEnum), CStr(dr("status"))))
                Catch

                End Try
                Try
                    PointPosition = CInt([Enum].Parse(GetType(PointPositionEnum), CStr(dr("PointPosition"))))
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
                Offset = dr("Offset").ToString
                FeaMaterial = dr("FeaMaterial").ToString
                Spec = dr("Spec").ToString
                Model = dr("Model").ToString
                [Interface] = dr("Interface").ToString
                Try
                    ' Uses ToString rather than CStr, so DBNull becomes an empty string, which
                    ' Enum.Parse rejects, leaving DataSource at 0.
                    DataSource = CInt([Enum].Parse(GetType(DataSourceEnum), dr("DataSource").ToString))
                Catch

                End Try

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Builds a new point from supplied values, fills defaults for missing ones, then inserts
        ''' it. Prj_Name and Prj_No are not stored on the object; they are passed only to Insert.
        ''' </summary>
        Public Sub New(dbSource As String, dh As String, [Type] As String, x As Double, y As Double, h As Double, Prj_Name As String, Prj_No As String, _
                       Feature As String, Subsid As String, SurfBldg As String, Address As String, Belong As String, SUnit As String, [Operator] As String, _
                       MDate As DateTime, SDate As DateTime, Note As String, WellPipes As Long, WellDeep As Double, WellShape As String, _
                       WellMaterial As String, WellSize As String, WaterDeep As Double, MudDeep As Double, Offset As String, FeaMaterial As String, _
                       Spec As String, Model As String, [Interface] As String)
            Me.dbSource = dbSource
            ' Each early exit below returns with the object only partly filled and with nothing
            ' inserted: a Nothing number, a zero X or Y, or a Nothing type each stops construction
            ' at that step.
            If dh Is Nothing Then Return
            Dim dh2 As String = dh
            ' Appends the suffix until cfdh no longer reports a match; for example, if "A1" and
            ' "A1_重号" both exist, the result is "A1_重号_重号". The final assignment goes through the
            ' property setter, which checks cfdh once more before storing.
            Dim isDuplicate As Boolean = cfdh(dh2, dbSource)
            Do While isDuplicate
                dh2 = dh2 & "_重号"
                isDuplicate = cfdh(dh2, dbSource)
            Loop
            管点预编点号 = dh2
            If x = 0 Then Exit Sub
            ' Rounds to three decimals, so 123.45678 is stored as 123.457.
            X坐标 = Math.Round(x, 3)
            If y = 0 Then Exit Sub
            Y坐标 = Math.Round(y, 3)
            If [Type] Is Nothing Then Exit Sub
            管线点类别 = [Type]
            ' An empty or Nothing feature falls back to "直线点"; the subsidiary and surface
            ' structure below treat only Nothing as missing and keep an empty string as given.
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
            ' A height of exactly 0 is treated as missing and replaced with 75, so a true zero
            ' elevation cannot be stored through this constructor.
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
            ' Date.MinValue marks a missing value for both dates: burial date falls back to a
            ' fixed date built here, and detection date falls back to the current time.
            If MDate <> Date.MinValue Then
                Me.埋设日期 = MDate
            Else
                Me.埋设日期 = New Date(2010, 1, 1)
            End If
            If SDate <> Date.MinValue Then
                Me.探测日期 = SDate
            Else
                Me.探测日期 = DateTime.Now
            End If
            ' Status, position and data source are set to fixed values here; the constructor takes
            ' no parameter for them.
            Me.现状 = statusEnum.新建
            Me.位置 = PointPositionEnum.人行道
            Me.备注 = Note
            Me.接入管数 = WellPipes
            ' Depth is rounded to two decimals, so 1.456 becomes 1.46. A zero depth gets 0.5 only
            ' when the subsidiary contains 井 or 孔; otherwise it stays 0.
            If WellDeep <> 0 Then
                Me.井底深 = Math.Round(WellDeep, 2)
            Else
                If Not String.IsNullOrEmpty(Me.Subsid) AndAlso (Me.Subsid.Contains("井") Or Me.Subsid.Contains("孔")) Then
                    Me.井底深 = 0.5
                End If

            End If

            ' Cover shape, material and size follow one rule. A Nothing argument takes a default
            ' ("圆形", "铸铁", "750") only when Me.Subsid, already filled above, contains 井 or 孔. Any
            ' non-Nothing value, including an empty one, is kept.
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
            Me.排水井内水深 = WaterDeep
            Me.排水井内泥深 = MudDeep
            Me.管偏井的点号 = Offset
            Me.点特征材质 = FeaMaterial
            Me.配件规格 = Spec
            Me.附属物类型 = Model
            Me.接口方式 = [Interface]
            Me.DataSource = DataSourceEnum.探测
            ' Tries the ACE provider first and falls back to Jet; if neither can open dbSource,
            ' the point stays built but is not inserted, and no error is raised.
            Dim ocn As OleDbConnection = New OleDbConnection()
            ocn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
            Try
                ocn.Open()
            Catch
                ocn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
                Try
                    ocn.Open()
                Catch
                    Exit Sub
                End Try
            End Try
            ' A second database under syspath is opened the same way and handed to Insert together
            ' with the first connection.
            Dim mdbPath As String = syspath & "\gxsystem\GXSJBZK_SZ.mdb"
            Dim ocn2 As OleDbConnection = New OleDbConnection()
            ocn2.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & mdbPath
            Try
                ocn2.Open()
            Catch
                ocn2.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mdbPath
                Try
                    ocn2.Open()
                Catch
                    ' Closes the already open first connection before giving up, since the Finally
                    ' below is not reached from here.
                    ocn.Close()
                    Exit Sub
                End Try
            End Try
            ' Finally closes both connections even if Insert throws; that exception still reaches
            ' the caller because there is no Catch. Each Close has its own Try so that a failure
            ' closing one connection does not skip the other.
            Try
                Me.Insert(ocn, ocn2, Prj_Name, Prj_No)
            Finally
                Try
                    ocn.Close()
                Catch
                End Try
                Try
                    ocn2.Close()
                Catch

                End Try
            End Try
        End Sub
        ''' <summary>
        ''' Creates an empty point holding only the database path; every field keeps its type
        ''' default until set through the properties, and the point-number setter already needs
        ''' dbSource.
        ''' </summary>
        Public Sub New(dbSource As String)
            Me.dbSource = dbSource
        End Sub
    End Class
End Class
