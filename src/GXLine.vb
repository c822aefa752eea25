' Holds one pipeline segment's attributes in a nested class whose Chinese-named properties carry
' category, description and ordering attributes for display in a property grid. The row
' constructor fills the fields from a DataRow and tolerates bad numeric and date cells one at a
' time. It opens an OLE DB connection to the given database only to look up the IDs of the Line
' records running the same way and the opposite way between the segment's start and end numbers.
' The parameter constructor instead applies rounding and defaults through the properties, then
' opens the project database and a standard library database and passes both to Insert with the
' project name and number. Each connection tries the ACE provider first and falls back to Jet, and
' the constructor returns quietly when neither opens.
Imports Microsoft.VisualBasic
Imports System

Partial Public Class GXLine
    <System.ComponentModel.TypeConverter(GetType(PropertyOrdering.PropertySorter))> _
    Partial Public Class GXLine1

        ''' <summary>
        ''' ID of the first Line record whose qdh and zdh equal this segment's start and end
        ''' numbers. Only the row constructor fills it, and it stays 0 when no record matches.
        ''' </summary>
        Private _forwardLineId As Long
        ''' <summary>
        ''' ID of the first Line record running the other way, with qdh equal to this end number and
        ''' zdh equal to this start number. It is 0 when none matches.
        ''' </summary>
        Private _endRecordId As Long
        ''' <summary>
        ''' Path of the Access database file, appended to the connection strings after Data Source=.
        ''' </summary>
        Private dbSource As String
        ''' <summary>
        ''' S_Point, E_Point, _lineNo and _gxCode are filled only by the row constructor, from the
        ''' S_Point, E_Point, Lno and Gxbh columns. None of the properties below reads them.
        ''' </summary>
        Private S_Point As String
        Private E_Point As String
        Private _lineNo As String
        Private _gxCode As String
        ''' <summary>
        ''' The row this object was built from. It is stored before any connection attempt, so it is
        ''' kept even when the database cannot be opened.
        ''' </summary>
        Public _sourceRow As DataRow
        Private Type As String
        ''' <summary>
        ''' _startNumber and _endNumber hold the pre-assigned point numbers (the qdh and zdh
        ''' columns) that both Line lookups match on.
        ''' </summary>
        Private _startNumber As String
        ''' <summary>
        ''' Depths are relative to the ground surface, and the parameter constructor rounds them to
        ''' two decimals.
        ''' </summary>
        Private S_Deep As Double
        Private _endNumber As String
        Private E_Deep As Double
        Private PSize As String
        Private _embedType As String
        Private Material As String
        Private ServiceLife As Long
        Private startx As Double
        Private starty As Double
        Private starth As Double
        Private endx As Double
        Private endy As Double
        Private endh As Double
        Private Address As String
        Private Note As String
        Private [Interface] As String
        ''' <summary>
        ''' The row constructor parses this from the status column. The parameter constructor sets
        ''' it to 新建 once all its required inputs pass; otherwise the enum default applies.
        ''' </summary>
        Private status As statusEnum
        ''' <summary>
        ''' Holds text such as 10kV. Only the 电压值 setter checks the format; the row constructor
        ''' bypasses it.
        ''' </summary>
        Private Voltage As String
        Private Pressure As String
        Private CabNum As Long
        Private TotalHole As Long
        Private UsedHole As Long
        Private _hxlCode As String
        Private _casingSize As String
        Private _coreMaterial As String
        Private MDate As DateTime
        Private SDate As DateTime
        Private Belong As String
        Private SUnit As String
        Private [Operator] As String
        Private DataSource As DataSourceEnum
        ''' <summary>
        ''' LLong, SType and Plan hold flag values as text. The parameter constructor sets them to
        ''' "0", "0" and "1".
        ''' </summary>
        Private LLong As String
        Private SType As String
        Private Plan As String

        ''' <summary>
        ''' Category names carry numeric prefixes because the PropertyGrid sorts categories
        ''' alphabetically, which keeps the basic, position, main and other groups in that order.
        ''' </summary>
        <System.ComponentModel.Category("1.基本属性")> _
        <System.ComponentModel.Description("管线种类代码")> _
        <PropertyOrdering.PropertyOrder(1)> _
        Public Property 管线类别() As String
            Get
                Return Type
            End Get
            Set(ByVal value As String)
                Type = value
            End Set
        End Property

        <System.ComponentModel.Category("1.基本属性")> _
        <PropertyOrdering.PropertyOrder(5)> _
        <System.ComponentModel.Description("管线起始点的预编点号")> _
        Public Property 起点预编点号() As String
            Get
                Return _startNumber
            End Get
            Set(ByVal value As String)
                ' SetStartPoint runs before the field changes, so during that call _startNumber
                ' still holds the previous number.
                SetStartPoint(value)
                _startNumber = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(6)> _
        <System.ComponentModel.Description("管线起点相对于地表的埋深")> _
        <System.ComponentModel.Category("1.基本属性")> _
        Public Property 起点埋深() As Double
            Get
                Return S_Deep
            End Get
            Set(ByVal value As Double)
                S_Deep = value
            End Set
        End Property

        <System.ComponentModel.Description("管线终点的预编点号")> _
        <PropertyOrdering.PropertyOrder(8)> _
        <System.ComponentModel.Category("1.基本属性")> _
        Public Property 终点预编点号() As String
            Get
                Return _endNumber
            End Get
            Set(ByVal value As String)
                ' SetZDH runs before _endNumber is overwritten, so the old end number is still in
                ' the field while it executes.
                SetZDH(value)
                _endNumber = value
            End Set
        End Property

        <System.ComponentModel.Description("管线终点相对于地表的埋深")> _
        <System.ComponentModel.Category("1.基本属性")> _
        <PropertyOrdering.PropertyOrder(9)> _
        Public Property 终点埋深() As Double
            Get
                Return E_Deep
            End Get
            Set(ByVal value As Double)
                E_Deep = value
            End Set
        End Property

        <System.ComponentModel.Description("如果是管道则直接填写管道管径，单位为毫米，壁厚不用测量；如果为断面则表示为：宽X高，单位为毫米，其中""X""为大写的英文X。直埋方式的缆线，不需填写此字段")> _
        <System.ComponentModel.Category("1.基本属性")> _
        <PropertyOrdering.PropertyOrder(10)> _
        Public Property 管径或断面尺寸() As String
            Get
                Return PSize
            End Get
            Set(ByVal value As String)
                PSize = value
            End Set
        End Property

        ''' <summary>
        ''' The EmbedMethodValues converter governs how the grid edits this plain text value. The
        ''' parameter constructor defaults it to 直埋 when no value is given.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(11)> _
        <System.ComponentModel.TypeConverter(GetType(GXLine.EmbedMethodValues))> _
        <System.ComponentModel.Category("1.基本属性")> _
        <System.ComponentModel.Description("可选择的埋设方式有直埋、矩形管沟、圆形管沟、拱形管沟、人防、管块、套管、小管沟（宽度小于1.0米的小管沟）架空、隧道、坚井")> _
        Public Property 埋设方式() As String
            Get
                Return _embedType
            End Get
            Set(ByVal value As String)
                _embedType = value
            End Set
        End Property

        <System.ComponentModel.Description("材质都填承压材质，多种材质用"" / ""分开")> _
        <PropertyOrdering.PropertyOrder(12)> _
        <System.ComponentModel.Category("1.基本属性")> _
        Public Property 材质() As String
            Get
                Return Material
            End Get
            Set(ByVal value As String)
                Material = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(13)> _
        <System.ComponentModel.Description("根据材质填写最长使用年限")> _
        <System.ComponentModel.Category("1.基本属性")> _
        Public Property 使用寿命() As Long
            Get
                Return ServiceLife
            End Get
            Set(ByVal value As Long)
                ServiceLife = value
            End Set
        End Property

        ''' <summary>
        ''' The descriptions label X as the vertical coordinate and Y as the horizontal one. The
        ''' parameter constructor rounds both to three decimals.
        ''' </summary>
        <System.ComponentModel.Description("管线起始点纵坐标")> _
        <System.ComponentModel.Category("2.位置")> _
        <PropertyOrdering.PropertyOrder(14)> _
        Public Property 起点X() As Double
            Get
                Return startx
            End Get
            Set(ByVal value As Double)
                startx = value
            End Set
        End Property

        <System.ComponentModel.Category("2.位置")> _
        <System.ComponentModel.Description("管线起始点横坐标")> _
        <PropertyOrdering.PropertyOrder(15)> _
        Public Property 起点Y() As Double
            Get
                Return starty
            End Get
            Set(ByVal value As Double)
                starty = value
            End Set
        End Property

        ''' <summary>
        ''' Grid edits of the elevation go through the pEditor UITypeEditor, but the stored value is
        ''' a plain Double.
        ''' </summary>
        <System.ComponentModel.Description("管线起始点地面高程")> _
        <PropertyOrdering.PropertyOrder(16)> _
        <System.ComponentModel.Category("2.位置")> _
        <System.ComponentModel.Editor(GetType(GXLine.pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property 起点高程() As Double
            Get
                Return starth
            End Get
            Set(ByVal value As Double)
                starth = value
            End Set
        End Property

        <System.ComponentModel.Category("2.位置")> _
        <PropertyOrdering.PropertyOrder(17)> _
        <System.ComponentModel.Description("管线终点纵坐标")> _
        Public Property 终点X() As Double
            Get
                Return endx
            End Get
            Set(ByVal value As Double)
                endx = value
            End Set
        End Property

        <System.ComponentModel.Category("2.位置")> _
        <PropertyOrdering.PropertyOrder(18)> _
        <System.ComponentModel.Description("管线终点横坐标")> _
        Public Property 终点Y() As Double
            Get
                Return endy
            End Get
            Set(ByVal value As Double)
                endy = value
            End Set
        End Property

        <System.ComponentModel.Category("2.位置")> _
        <System.ComponentModel.Editor(GetType(GXLine.pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.Description("管线终点地面高程")> _
        <PropertyOrdering.PropertyOrder(19)> _
        Public Property 终点高程() As Double
            Get
                Return endh
            End Get
            Set(ByVal value As Double)
                endh = value
            End Set
        End Property

        ''' <summary>
        ''' The parameter constructor replaces only a Nothing address with 无 and keeps an empty one.
        ''' </summary>
        <System.ComponentModel.Category("2.位置")> _
        <System.ComponentModel.Description("管线段所在的地址或道路名称。当测区内有道路，但是调查图上和实地都无道路名称时，此项填""无""。")> _
        <PropertyOrdering.PropertyOrder(20)> _
        Public Property 管线段地址() As String
            Get
                Return Address
            End Get
            Set(ByVal value As String)
                Address = value
            End Set
        End Property

        <System.ComponentModel.Description("特殊情况的说明")> _
        <System.ComponentModel.Category("3.主要属性")> _
        <PropertyOrdering.PropertyOrder(21)> _
        Public Property 备注() As String
            Get
                Return Note
            End Get
            Set(ByVal value As String)
                Note = value
            End Set
        End Property

        <System.ComponentModel.Description("接口方式")> _
        <System.ComponentModel.Category("3.主要属性")> _
        <PropertyOrdering.PropertyOrder(22)> _
        Public Property 接口方式() As String
            Get
                Return [Interface]
            End Get
            Set(ByVal value As String)
                [Interface] = value
            End Set
        End Property

        <System.ComponentModel.Category("3.主要属性")> _
        <PropertyOrdering.PropertyOrder(23)> _
        <System.ComponentModel.Description("0新建、1改建、2扩建、3报废")> _
        Public Property 现状() As statusEnum
            Get
                Return status
            End Get
            Set(ByVal value As statusEnum)
                status = value
            End Set
        End Property

        <System.ComponentModel.Category("3.主要属性")> _
        <PropertyOrdering.PropertyOrder(24)> _
        <System.ComponentModel.Description("电压以千伏（kV）为单位，其中k为小写，V为大写")> _
        Public Property 电压值() As String
            Get
                Return Voltage
            End Get
            Set(ByVal value As String)
                ' Nothing, or a one-character value, cannot contain the two-character unit suffix.
                ' Such values are rejected before Substring could throw, and the previous voltage
                ' is kept.
                If value Is Nothing OrElse value.Length < 2 Then
                    MsgBox("电压以千伏（kV）为单位，其中k为小写，V为大写")
                    Exit Property
                End If
                ' Splits off the last two characters: "10kV" gives "10" and "kV", while "0.4KV"
                ' gives "0.4" and "KV".
                Dim numberPart As String = value.Substring(0, value.Length - 2)
                Dim unitPart As String = value.Substring(value.Length - 2)
                Try
                    Dim number As Double = Convert.ToDouble(numberPart)
                Catch ex As Exception
                    MsgBox("电压以千伏（kV）为单位，其中k为小写，V为大写")
                    Exit Property
                End Try
                ' Under the default binary Option Compare the match is case-sensitive, so "0.4KV"
                ' fails here even though its number part parsed. Only an accepted value replaces
                ' the stored text, and it is stored whole, unit included.
                If unitPart = "kV" Then
                    Voltage = value
                Else
                    MsgBox("电压以千伏（kV）为单位，其中k为小写，V为大写")
                End If
            End Set
        End Property

        <System.ComponentModel.Description("燃气管道按压力P大小分为低压、中压和高压：工业管道按管内压力可分为无压、低压、中压和高压")> _
        <System.ComponentModel.Category("3.主要属性")> _
        <PropertyOrdering.PropertyOrder(25)> _
        Public Property 压力() As String
            Get
                Return Pressure
            End Get
            Set(ByVal value As String)
                Pressure = value
            End Set
        End Property

        <System.ComponentModel.Description("该栏只对电力、广播电视、通讯电缆的管线填写，填写电缆的总条数")> _
        <System.ComponentModel.Category("3.主要属性")> _
        <PropertyOrdering.PropertyOrder(26)> _
        Public Property 电缆条数() As Long
            Get
                Return CabNum
            End Get
            Set(ByVal value As Long)
                CabNum = value
            End Set
        End Property

        <System.ComponentModel.Category("3.主要属性")> _
        <PropertyOrdering.PropertyOrder(27)> _
        <System.ComponentModel.Description("只对电力、广播电视、通讯电缆的管线填写，填写管块的总孔数")> _
        Public Property 总孔数() As Long
            Get
                Return TotalHole
            End Get
            Set(ByVal value As Long)
                TotalHole = value
            End Set
        End Property

        <System.ComponentModel.Category("3.主要属性")> _
        <PropertyOrdering.PropertyOrder(28)> _
        <System.ComponentModel.Description("只对电力、广播电视、通讯电缆的管线填写，填写线占用的孔数")> _
        Public Property 已用孔数() As Long
            Get
                Return UsedHole
            End Get
            Set(ByVal value As Long)
                UsedHole = value
            End Set
        End Property

        <System.ComponentModel.Category("3.主要属性")> _
        <PropertyOrdering.PropertyOrder(29)> _
        <System.ComponentModel.Description("行乘列，例如2X3，其中X为大写")> _
        Public Property 行X列() As String
            Get
                Return _hxlCode
            End Get
            Set(ByVal value As String)
                _hxlCode = value
            End Set
        End Property

        <System.ComponentModel.Description("填写套管的尺寸")> _
        <System.ComponentModel.Category("3.主要属性")> _
        <PropertyOrdering.PropertyOrder(30)> _
        Public Property 套管尺寸() As String
            Get
                Return _casingSize
            End Get
            Set(ByVal value As String)
                _casingSize = value
            End Set
        End Property

        <System.ComponentModel.Category("3.主要属性")> _
        <System.ComponentModel.Description("线缆类填写")> _
        <PropertyOrdering.PropertyOrder(31)> _
        Public Property 线芯材质() As String
            Get
                Return _coreMaterial
            End Get
            Set(ByVal value As String)
                _coreMaterial = value
            End Set
        End Property

        ''' <summary>
        ''' The format in the description concerns entry of the date; the value itself is stored as
        ''' a DateTime. The parameter constructor supplies a fixed default when no burial date is
        ''' given.
        ''' </summary>
        <System.ComponentModel.Category("4.其他属性")> _
        <System.ComponentModel.Description("埋设日期以管线铺设日期或穿管日期为准，填写年、月、日之间用""/ ""连接。如：2010/03/10。若月日不清，可用01代替")> _
        <PropertyOrdering.PropertyOrder(32)> _
        Public Property 埋设日期() As DateTime
            Get
                Return MDate
            End Get
            Set(ByVal value As DateTime)
                MDate = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(33)> _
        <System.ComponentModel.Description("填写年、月、日之间用""/ ""连接。如：2010/03/10")> _
        <System.ComponentModel.Category("4.其他属性")> _
        Public Property 探测日期() As DateTime
            Get
                Return SDate
            End Get
            Set(ByVal value As DateTime)
                SDate = value
            End Set
        End Property

        <System.ComponentModel.Description("根据登记的权属单位名称填写，若无相关登记信息时填写""无""")> _
        <PropertyOrdering.PropertyOrder(34)> _
        <System.ComponentModel.Category("4.其他属性")> _
        Public Property 权属单位() As String
            Get
                Return Belong
            End Get
            Set(ByVal value As String)
                Belong = value
            End Set
        End Property

        <System.ComponentModel.Description("根据登记的探测单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        <System.ComponentModel.Category("4.其他属性")> _
        <PropertyOrdering.PropertyOrder(35)> _
        Public Property 探测单位() As String
            Get
                Return SUnit
            End Get
            Set(ByVal value As String)
                SUnit = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(36)> _
        <System.ComponentModel.Category("4.其他属性")> _
        <System.ComponentModel.Description("根据登记的运营单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        Public Property 运营单位() As String
            Get
                Return [Operator]
            End Get
            Set(ByVal value As String)
                [Operator] = value
            End Set
        End Property

        ''' <summary>
        ''' DefaultValue(1) only tells the grid which value counts as default for reset and bold
        ''' display. It does not initialize DataSource, which starts at the enum's zero value unless
        ''' set.
        ''' </summary>
        <System.ComponentModel.DefaultValue(1)> _
        <System.ComponentModel.Category("4.其他属性")> _
        <System.ComponentModel.Description("1探测、2施工图、3竣工图、4推测")> _
        <PropertyOrdering.PropertyOrder(37)> _
        Public Property 数据来源() As DataSourceEnum
            Get
                Return DataSource
            End Get
            Set(ByVal value As DataSourceEnum)
                DataSource = value
            End Set
        End Property

        ''' <summary>
        ''' The GX_LLong, GX_SType and GX_Plan converters govern grid editing of these text flags.
        ''' </summary>
        <System.ComponentModel.Description("1长输、0非长输")> _
        <PropertyOrdering.PropertyOrder(38)> _
        <System.ComponentModel.Category("4.其他属性")> _
        <System.ComponentModel.TypeConverter(GetType(GXLine.GX_LLong))> _
        Public Property 是否长输() As String
            Get
                Return LLong
            End Get
            Set(ByVal value As String)
                LLong = value
            End Set
        End Property

        <System.ComponentModel.Description("1预埋、0非预埋")> _
        <System.ComponentModel.Category("4.其他属性")> _
        <PropertyOrdering.PropertyOrder(39)> _
        <System.ComponentModel.TypeConverter(GetType(GXLine.GX_SType))> _
        Public Property 是否预埋() As String
            Get
                Return SType
            End Get
            Set(ByVal value As String)
                SType = value
            End Set
        End Property

        <System.ComponentModel.TypeConverter(GetType(GXLine.GX_Plan))> _
        <System.ComponentModel.Description("1按规划、0非规划")> _
        <PropertyOrdering.PropertyOrder(40)> _
        <System.ComponentModel.Category("4.其他属性")> _
        Public Property 是否按规划() As String
            Get
                Return Plan
            End Get
            Set(ByVal value As String)
                Plan = value
            End Set
        End Property

        ''' <summary>
        ''' Builds the segment from a Line row. It returns with every field at its default when dr
        ''' is Nothing, and it reads no columns when neither provider can open dbSource.
        ''' </summary>
        Sub New(ByVal dr As DataRow, ByVal dbSource As String)
            If dr Is Nothing Then
                Exit Sub
            End If

            Me._sourceRow = dr
            Me.dbSource = dbSource

            ' The ACE provider is tried first. If Open throws, the same path is retried with Jet,
            ' and a second failure ends the constructor before any column is read.
            Dim conn As New OleDb.OleDbConnection()
            Dim connstr As String
            connstr = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
            conn.ConnectionString = connstr
            Try
                conn.Open()
            Catch
                connstr = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
                conn.ConnectionString = connstr
                Try
                    conn.Open()
                Catch
                    Exit Sub
                End Try
            End Try
            ' One outer Try covers the column reads. A missing column in a plain ToString read, or
            ' a failing lookup query, shows its message and skips every read after it. Numeric and
            ' date cells each have their own empty Catch, so a DBNull or unconvertible value only
            ' leaves that field at its default.
            Try
                Me._gxCode = dr("Gxbh").ToString()
                _lineNo = dr("Lno").ToString()
                Me.S_Point = dr("S_Point").ToString()
                Me.E_Point = dr("E_Point").ToString()
                _startNumber = dr("qdh").ToString()
                Try
                    ' This uses an implicit Object-to-Double conversion, and a DBNull cell throws
                    ' here, leaving the depth at 0.
                    Me.S_Deep = dr("S_Deep")
                Catch
                End Try
                Me._endNumber = dr("zdh").ToString()
                Try
                    Me.E_Deep = dr("E_Deep")
                Catch

                End Try
                ' OLE DB parameters are positional, so the order of the AddWithValue calls decides
                ' which value meets qdh and which meets zdh. The "?" names play no part.
                Dim sql As String
                sql = "select * from Line where qdh = ? and zdh = ?"
                Dim ada As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter(sql, conn)
                ada.SelectCommand.Parameters.AddWithValue("?", _startNumber)
                ada.SelectCommand.Parameters.AddWithValue("?", _endNumber)
                Dim dt As DataTable = New DataTable()
                ada.Fill(dt)
                ' Only the first matching row is used. With no match, _forwardLineId keeps its
                ' initial 0.
                If dt.Rows.Count > 0 Then
                    _forwardLineId = dt.Rows(0)("ID")
                End If

                ' The same query with the two numbers swapped finds a record drawn in the reverse
                ' direction. For example, for start P1 and end P2 it matches a row with qdh P2 and
                ' zdh P1.
                sql = "select * from Line where qdh = ? and zdh = ?"
                ada = New OleDb.OleDbDataAdapter(sql, conn)
                ada.SelectCommand.Parameters.AddWithValue("?", _endNumber)
                ada.SelectCommand.Parameters.AddWithValue("?", _startNumber)
                dt = New DataTable()
                ada.Fill(dt)
                If dt.Rows.Count > 0 Then
                    _endRecordId = dt.Rows(0)("ID")
                End If

                Me.Type = dr("Type").ToString()
                Me.Material = dr("Material").ToString()
                Try
                    Me.ServiceLife = dr("ServiceLife")
                Catch
                End Try
                Me.PSize = dr("PSize").ToString()
                Try
                    startx = dr("startx")
                Catch
                End Try
                Try
                    starty = dr("starty")
                Catch
                End Try
                Try
                    starth = dr("starth")
                Catch
                End Try
                Try
                    endx = dr("endx")
                Catch
                End Try
                Try
                    endy = dr("endy")
                Catch
                End Try
                Try
                    endh = dr("endh")
                Catch
                End Try
                Me.Address = dr("Address").ToString()
                Me._embedType = dr("EmBed").ToString()
                Try
                    ' Convert.ToDateTime throws on a DBNull, which leaves the date at
                    ' DateTime.MinValue.
                    Me.MDate = Convert.ToDateTime(dr("MDate"))
                Catch
                End Try
                Try
                    Me.SDate = Convert.ToDateTime(dr("SDate"))
                Catch
                End Try
                Me.Belong = dr("Belong").ToString()
                Me.SUnit = dr("SUnit").ToString()
                Me.[Operator] = dr("Operator").ToString()
                Try
                    ' Enum.Parse accepts either a member name or a numeric string. A DBNull makes
                    ' CStr throw, which leaves status unchanged.
                    Me.status = [Enum].Parse(GetType(statusEnum), CStr(dr("status")))
                Catch
                End Try

                ' This assigns the field directly, so stored voltages skip the kV check in 电压值. A
                ' DBNull becomes an empty string.
                Me.Voltage = dr("Voltage").ToString()
                Me.Pressure = dr("Pressure").ToString()
                Try
                    ' Convert.ToInt64 accepts numeric cells or numeric text. A DBNull throws,
                    ' leaving the count at 0.
                    Me.CabNum = Convert.ToInt64(dr("CabNum"))
                Catch
                End Try
                Try
                    Me.TotalHole = Convert.ToInt64(dr("TotalHole"))
                Catch
                End Try
                Try
                    Me.UsedHole = Convert.ToInt64(dr("UsedHole"))
                Catch
                End Try
                ' As with Voltage, a DBNull in PDS or Mat_Cen becomes an empty string.
                Me._casingSize = dr("PDS").ToString()
                Me.Note = dr("Note").ToString()
                Me._coreMaterial = dr("Mat_Cen").ToString()
                Me.[Interface] = dr("Interface").ToString()
                Try
                    Me.status = [Enum].Parse(GetType(statusEnum), CStr(dr("status")))
                Catch
                End Try
                Me.LLong = dr("LLong").ToString()
                Me.SType = dr("SType").ToString
                Me.Plan = dr("Plan").ToString()
                Me._hxlCode = dr("HXL").ToString()
            Catch ex As Exception
                ' The failure is shown to the user instead of rethrown, so the caller still gets
                ' an object holding whatever was read before it.
                MsgBox(ex.Message)

            End Try
            ' The connection is closed after both successful and failed reads, and any error from
            ' Close is ignored.
            Try
                conn.Close()

            Catch

            End Try
        End Sub

        ''' <summary>
        ''' Creates a segment that knows only its database path. No connection is opened, and every
        ''' other field keeps its default.
        ''' </summary>
        Sub New(ByVal dbSource As String)
            Me.dbSource = dbSource

        End Sub


        ''' <summary>
        ''' Normalizes the inputs through the property setters, then writes the segment by calling
        ''' Insert with connections to dbSource and to the standard library database. A missing
        ''' start or end number, a zero coordinate or an empty Type ends the constructor early,
        ''' which leaves later fields at their defaults and skips Insert.
        ''' </summary>
        Sub New(ByVal dbSource As String, ByVal Prj_Name As String, ByVal Prj_No As String, ByVal Type As String, ByVal qdh As String, ByVal S_Deep As Double, ByVal startx As Double, ByVal starty As Double, ByVal starth As Double, ByVal zdh As String, ByVal E_Deep As Double, ByVal endx As Double, ByVal endy As Double, ByVal endh As Double, ByVal Material As String, ByVal ServiceLife As Long, ByVal PSize As String, ByVal Address As String, ByVal EmBed As String, ByVal MDate As DateTime, ByVal SDate As DateTime, ByVal Belong As String, ByVal SUnit As String, ByVal [Operator] As String, ByVal Voltage As String, ByVal Pressure As String, ByVal CabNum As Long, ByVal TotalHole As Long, ByVal UsedHole As Long, ByVal PDS As String, ByVal Note As String, ByVal Mat_Cen As String, ByVal [Interface] As String)
            Me.dbSource = dbSource

            ' The start number is assigned to the field directly, so SetStartPoint is not called
            ' on this path.
            If qdh Is Nothing Then
                Exit Sub
            Else
                Me._startNumber = qdh
            End If

            ' Depths keep two decimals, and coordinates and elevations keep three. For example,
            ' 1.2345 becomes 1.23 and 512345.67891 becomes 512345.679.
            Me.起点埋深 = Math.Round(S_Deep, 2)

            ' For a Double, Nothing is 0.0, so any coordinate that is exactly 0 ends construction
            ' at this check.
            If startx = Nothing Then
                Exit Sub
            Else
                Me.起点X = Math.Round(startx, 3)
            End If


            If starty = Nothing Then
                Exit Sub
            Else
                Me.起点Y = Math.Round(starty, 3)
            End If
            起点高程 = Math.Round(starth, 3)
            ' The end number is also stored directly, bypassing SetZDH; Nothing stops here with
            ' all end values unset.
            If zdh Is Nothing Then
                Exit Sub
            Else
                Me._endNumber = zdh
            End If
            终点埋深 = Math.Round(E_Deep, 2)
            If endx = Nothing Then
                Exit Sub
            Else
                Me.终点X = Math.Round(endx, 3)
            End If

            If endy = Nothing Then
                Exit Sub
            Else
                Me.终点Y = Math.Round(endy, 3)
            End If
            终点高程 = Math.Round(endh, 3)
            ' Type is the only required text input; the remaining text fields fall back to
            ' defaults instead of stopping.
            If String.IsNullOrEmpty(Type) Then
                Exit Sub
            Else
                Me.管线类别 = Type
            End If

            ' An empty material becomes PVC, and an empty size becomes 600 a few lines below.
            If String.IsNullOrEmpty(Material) Then
                Me.材质 = "PVC"
            Else
                Me.材质 = Material
            End If

            Me.使用寿命 = ServiceLife
            If String.IsNullOrEmpty(PSize) Then
                Me.管径或断面尺寸 = "600"
            Else
                Me.管径或断面尺寸 = PSize
            End If

            ' Only Nothing is replaced with 无, so an empty string is kept. Belong, SUnit and
            ' Operator below differ: there an empty string also becomes 无.
            If Address Is Nothing Then
                管线段地址 = "无"
            Else
                管线段地址 = Address
            End If

            If String.IsNullOrEmpty(EmBed) Then
                Me.埋设方式 = "直埋"
            Else
                Me.埋设方式 = EmBed
            End If
            ' Nothing for a DateTime is DateTime.MinValue. An unset burial date therefore becomes
            ' a fixed default, and an unset survey date becomes the current time.
            If MDate <> Nothing Then
                Me.埋设日期 = MDate
            Else
                Me.埋设日期 = New DateTime(2010, 1, 1)
            End If

            If SDate <> Nothing Then
                Me.探测日期 = SDate
            Else
                Me.探测日期 = DateTime.Now
            End If
            If String.IsNullOrEmpty(Belong) Then
                权属单位 = "无"
            Else
                权属单位 = Belong
            End If

            If String.IsNullOrEmpty(SUnit) Then
                探测单位 = "无"
            Else
                探测单位 = SUnit
            End If
            If String.IsNullOrEmpty([Operator]) Then
                运营单位 = "无"
            Else
                运营单位 = [Operator]
            End If

            ' Every segment built this way is marked as new, whatever it represents.
            Me.status = statusEnum.新建

            ' Assigning through 电压值 applies the kV check. An input such as 10KV shows the message
            ' box during construction and leaves the voltage as Nothing, while the 0kV default
            ' passes.
            If String.IsNullOrEmpty(Voltage) Then
                Me.电压值 = "0kV"
            Else
                Me.电压值 = Voltage
            End If

            If String.IsNullOrEmpty(Pressure) Then
                Me.压力 = "低压"
            Else
                Me.压力 = Pressure
            End If

            ' Counts and the casing, note, core material and interface values are copied as given,
            ' with no defaults.
            Me.电缆条数 = CabNum
            Me.总孔数 = TotalHole
            Me.已用孔数 = UsedHole
            Me.套管尺寸 = PDS
            Me.备注 = Note
            Me.线芯材质 = Mat_Cen
            Me.接口方式 = [Interface]
            数据来源 = DataSourceEnum.探测
            Me.是否长输 = "0"
            Me.是否预埋 = "0"
            Me.是否按规划 = "1"
            ' This uses the same ACE-then-Jet fallback as the row constructor. A failure returns
            ' before the library database is opened, so Insert never runs.
            Dim conn As New OleDb.OleDbConnection()
            Dim connstr As String
            connstr = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
            conn.ConnectionString = connstr
            Try
                conn.Open()
            Catch
                connstr = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
                conn.ConnectionString = connstr
                Try
                    conn.Open()
                Catch
                    Exit Sub
                End Try
            End Try
            Dim mdbsource As String
            ' The standard library database is found under Module1.syspath at a fixed relative
            ' path.
            mdbsource = Module1.syspath & "\gxsystem\GXSJBZK_SZ.mdb"
            Dim conn1 As New OleDb.OleDbConnection()
            Dim connstr1 As String
            connstr1 = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & mdbsource
            conn1.ConnectionString = connstr1
            Try
                conn1.Open()
            Catch
                connstr1 = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mdbsource
                conn1.ConnectionString = connstr1
                Try
                    conn1.Open()
                Catch
                    ' Closes the project connection that did open before giving up, because Insert
                    ' will not run.
                    conn.Close()
                    Exit Sub
                End Try
            End Try
            ' Insert receives both open connections together with the project name and number,
            ' which nothing else in this constructor uses.
            Me.Insert(conn, conn1, Prj_Name, Prj_No)
            ' Each Close has its own empty Catch, so an error closing one connection does not
            ' prevent closing the other.
            Try
                conn.Close()

            Catch

            End Try
            Try
                conn1.Close()

            Catch

            End Try
        End Sub


    End Class
End Class
