' Saves a pipeline segment to an OLE DB database and shows the segment's fields as grouped,
' ordered property-grid entries. In GYLine, InsertDX builds a parameterized insert into Line from
' the segment's fields. It also derives a line number, a flow direction and a type code, the code
' being looked up through a second connection. It then reads the new row back to keep its record
' id, which DeleteLine uses to remove rows. In QTLine, setting the start or end point code looks
' up the Point table of the database at dbSource and fills that end's coordinates, ground height
' and Exp_No value.
Option Strict Off
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Text
Imports PipelineTools.PropertyOrdering
Partial Public Class GXLine
    Partial Public Class GYLine

        ''' <summary>
        ''' Members take the default values 0 to 3 in the order listed, which is the numbering
        ''' quoted in the 现状 description. InsertDX stores the member name text, not the number.
        ''' </summary>
        Enum statusEnum
            新建
            改建
            扩建
            报废
        End Enum


        ''' <summary>
        ''' Values are set explicitly to 1 through 4 to match the 数据来源 description, so no member has
        ''' the value 0. For these values ToString gives the member name, which is what InsertDX
        ''' stores.
        ''' </summary>
        Enum DataSourceEnum
            探测 = 1
            施工图 = 2
            竣工图 = 3
            推测 = 4
        End Enum

        '插入对效管线
        Public Sub InsertDX(ByVal conn1 As OleDb.OleDbConnection, ByVal conn2 As OleDb.OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String, ByVal lx As String)
            ' Precondition: conn1 must be open, because ExecuteNonQuery needs an open connection.
            ' conn2 is used only through a data adapter, which opens and closes a closed
            ' connection by itself. lx is kept when it is "+" or "-"; any other value, including
            ' Nothing, is recomputed from the coordinates.
            Dim comm As OleDbCommand
            Dim sql As String
            Dim sqlBrand As String
            Dim dt As DataTable
            Dim da As OleDbDataAdapter
            ' field, ziduan and values grow in lockstep: each column adds one "?" placeholder, one
            ' bracketed column name and one value. OLE DB binds "?" markers by position, so a new
            ' column must be appended to all three at the same point.
            Dim field As New StringBuilder()
            Dim ziduan As New StringBuilder()
            Dim values As New List(Of Object)()
            field.Append("?,")
            ' If(x, "") turns a Nothing string into an empty string, so string columns never
            ' receive a null parameter. Numeric fields such as S_Deep are added as they are.
            values.Add(If(Prj_Name, ""))
            ziduan.Append("[Prj_Name],")
            field.Append("?,")
            values.Add(If(Prj_No, ""))
            ziduan.Append("[Prj_No],")
            field.Append("?,")
            values.Add(If(Type, ""))
            ziduan.Append("[Type],")
            ' ZType receives whatever Getdalei returns for the current Type.
            Dim d As String = Getdalei(Type)
            field.Append("?,")
            values.Add(If(d, ""))
            ziduan.Append("[ZType],")
            field.Append("?,")
            values.Add(If(_startNodeId, ""))
            ziduan.Append("[qdh],")
            field.Append("?,")
            values.Add(S_Deep)
            ziduan.Append("[S_Deep],")
            field.Append("?,")
            values.Add(If(_endNodeId, ""))
            ziduan.Append("[zdh],")
            field.Append("?,")
            values.Add(E_Deep)
            ziduan.Append("[E_Deep],")
            field.Append("?,")
            values.Add(If(PSize, ""))
            ziduan.Append("[PSize],")
            field.Append("?,")
            values.Add(If(EmbedMode, ""))
            ziduan.Append("[EmBed],")
            field.Append("?,")
            values.Add(If(Material, ""))
            ziduan.Append("[Material],")
            field.Append("?,")
            values.Add(ServiceLife)
            ziduan.Append("[ServiceLife],")
            field.Append("?,")
            values.Add(startx)
            ziduan.Append("[startx],")
            field.Append("?,")
            values.Add(starty)
            ziduan.Append("[starty],")
            field.Append("?,")
            values.Add(starth)
            ziduan.Append("[starth],")
            field.Append("?,")
            values.Add(endx)
            ziduan.Append("[endx],")
            field.Append("?,")
            values.Add(endy)
            ziduan.Append("[endy],")
            field.Append("?,")
            values.Add(endh)
            ziduan.Append("[endh],")
            field.Append("?,")
            values.Add(If(Address, ""))
            ziduan.Append("[Address],")
            field.Append("?,")
            values.Add(If(Note, ""))
            ziduan.Append("[Note],")
            field.Append("?,")
            ' Stores the enum member name, for example 新建 rather than 0.
            values.Add(status.ToString())
            ziduan.Append("[status],")
            field.Append("?,")
            values.Add(If(Pressure, ""))
            ziduan.Append("[Pressure],")
            field.Append("?,")
            ' Both dates are stored as text in the long date format of the current culture, so the
            ' stored text depends on the machine's regional settings.
            values.Add(MDate.ToLongDateString)
            ziduan.Append("[MDate],")
            field.Append("?,")
            values.Add(SDate.ToLongDateString)
            ziduan.Append("[SDate],")
            field.Append("?,")
            values.Add(If(Belong, ""))
            ziduan.Append("[Belong],")
            field.Append("?,")
            values.Add(If(SUnit, ""))
            ziduan.Append("[SUnit],")
            field.Append("?,")
            values.Add(If([Operator], ""))
            ziduan.Append("[Operator],")
            field.Append("?,")
            ' Stores the DataSourceEnum member name, for example 探测 rather than 1.
            values.Add(DataSource.ToString)
            ziduan.Append("[DataSource],")
            field.Append("?,")
            values.Add(If(LLong, ""))
            ziduan.Append("[LLong],")
            field.Append("?,")
            values.Add(If(SType, ""))
            ziduan.Append("[SType],")
            field.Append("?,")
            values.Add(If(Plan, ""))
            ziduan.Append("[Plan],")
            field.Append("?,")
            ' Gxbh joins the start and end node ids with no separator. For example, "A1" and "B2"
            ' give "A1B2".
            values.Add(If(_startNodeId, "") & If(_endNodeId, ""))
            ziduan.Append("[Gxbh],")


            field.Append("?,")
            values.Add(If(S_Point, ""))
            ziduan.Append("[S_Point],")
            field.Append("?,")
            values.Add(If(E_Point, ""))
            ziduan.Append("[E_Point],")

            ' The Lno column is added only when both point values exist and are longer than 6
            ' characters. Otherwise the column is left out of the insert and _lineNo keeps its old
            ' value. Example: Type "RL", Prj_No "P01", S_Point "XY123456" and E_Point "XY654321"
            ' give "RLP01123456654321". A value of exactly 6 characters fails the > 6 test.
            If Not S_Point Is Nothing And Not E_Point Is Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    Me._lineNo = Type & Prj_No & S_Point.Substring(S_Point.Length - 6) & E_Point.Substring(E_Point.Length - 6)
                    field.Append("?,")
                    values.Add(If(Me._lineNo, ""))
                    ziduan.Append("[Lno],")
                End If
            End If

            ' Derives the direction from the segment vector (dx, dy) = (endx - startx, endy -
            ' starty).
            If lx <> "+" And lx <> "-" Then
                Dim dy As Double = 0
                Dim dx As Double = 0
                dx = endx - startx
                dy = endy - starty
                ' When dx is 0, the sign of dy decides the direction. When both are 0, the two
                ' ends coincide and the node ids are compared as strings: "-" when the start id
                ' sorts at or after the end id, otherwise "+".
                If dx = 0 Then
                    If dy > 0 Then
                        lx = "+"
                    ElseIf dy = 0 Then
                        '否则起点编号大的靠近北
                        If StrComp(_startNodeId, _endNodeId) >= 0 Then
                            lx = "-"
                        Else
                            lx = "+"
                        End If
                    Else
                        lx = "-"
                    End If
                ElseIf dx > 0 And dy / dx >= -1 Or dx < 0 And dy / dx <= -1 Then
                    lx = "+"
                Else
                    lx = "-"
                End If
            End If
            field.Append("?,")
            values.Add(If(lx, ""))
            ziduan.Append("[Flowdir],")
            Dim code As String = ""
            ' The type code comes from the gxbm table on conn2, matching GXZL against Type.
            sqlBrand = "select * from gxbm where GXZL = ?"
            da = New OleDbDataAdapter(sqlBrand, conn2)
            da.SelectCommand.Parameters.AddWithValue("@GXZL", If(Type, ""))
            dt = New DataTable
            da.Fill(dt)
            ' When several rows match, only the first one's GXBM is used. When none match, Code is
            ' stored as an empty string.
            If dt.Rows.Count > 0 Then
                code = dt.Rows(0).Item("GXBM").ToString
            End If
            field.Append("?,")
            values.Add(If(code, ""))
            ziduan.Append("[Code],")

            '删除最后一个逗号
            field.Length = field.Length - 1
            ziduan.Length = ziduan.Length - 1
            ' Column names are fixed text in this method; every value reaches the database only
            ' through parameters.
            sql = "insert into Line(" & ziduan.ToString & ") values(" & field.ToString & ")"
            comm = New OleDbCommand(sql, conn1)
            For Each value As Object In values
                ' Each parameter is named "?" because binding is positional. AddWithValue infers
                ' the OLE DB type from each value's runtime type.
                comm.Parameters.AddWithValue("?", value)
            Next
            comm.ExecuteNonQuery()
            ' The row just inserted is read back by start and end node id to get its record
            ' id. If several rows share these ids, the one with the highest ID is kept. If none
            ' is found, Row and _firstRecordId keep their earlier values.
            sql = "select * from Line where qdh = ? and zdh = ? order by ID desc"
            dt = New DataTable
            da = New OleDbDataAdapter(sql, conn1)
            da.SelectCommand.Parameters.AddWithValue("@qdh", If(_startNodeId, ""))
            da.SelectCommand.Parameters.AddWithValue("@zdh", If(_endNodeId, ""))
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                Row = dt.Rows(0)
                ' Item(0) is the first column of the selected row, and it is taken as the record
                ' id.
                _firstRecordId = Row.Item(0)
            End If
        End Sub
        ''' <summary>
        ''' Removes every Line row whose ID equals _firstRecordId or _endRecordId, with both ids
        ''' written into the SQL text as they stand. "delete * from" is the Access SQL form of
        ''' DELETE. conn1 must be open for ExecuteNonQuery.
        ''' </summary>
        Public Sub DeleteLine(ByVal conn1 As OleDb.OleDbConnection)
            Dim comm As OleDbCommand
            Dim sql As String
            '删除对效管线
            sql = "delete * from Line where ID=" & _firstRecordId & " or ID =" & _endRecordId
            comm = New OleDbCommand(sql, conn1)
            comm.ExecuteNonQuery()
        End Sub
        '数据类型
        Public Class GY_Type
            Inherits StringArray
            ''' <summary>
            ''' Supplies the four type codes as the standard values offered by the property grid; a
            ''' new array is built on every call.
            ''' </summary>
            Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(New String() _
                {
                    "SY",
                    "RL",
                    "DQ",
                    "FS"
                    })
            End Function
        End Class
        ''' <summary>
        ''' Supplies the fixed list of material names as standard values, built fresh on each call.
        ''' </summary>
        Public Class GY_Material
            Inherits StringArray
            Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(New String() _
                {
                    "钢",
                    "铸铁",
                    "PE",
                    "塑胶",
                    "铁",
                    "其它"
                    })
            End Function
        End Class
        ''' <summary>
        ''' Supplies the four pressure levels as standard values, built fresh on each call.
        ''' </summary>
        Public Class GY_Pressure
            Inherits StringArray
            Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(New String() _
                {
                    "无压",
                    "低压",
                    "中压",
                    "高压"
                    })
            End Function
        End Class
    End Class

    <TypeConverter(GetType(PropertySorter))> Partial Public Class QTLine

        ''' <summary>
        ''' Category names begin with a digit because a PropertyGrid sorts categories
        ''' alphabetically, so "1." to "4." keeps them in that order. The QT_Type converter provides
        ''' the choices for this property, which reads and writes Type.
        ''' </summary>
        <CategoryAttribute("1.基本属性"), _
        PropertyOrder(1), _
        TypeConverter(GetType(GXLine.QTLine.QT_Type)), _
       DescriptionAttribute("管线种类代码")> _
        Public Property 管线类别() As String
            Get
                Return Type
            End Get
            Set(ByVal Value As String)
                Type = Value
            End Set
        End Property
        <CategoryAttribute("1.基本属性"), _
    PropertyOrder(5), _
    DescriptionAttribute("管线起始点的预编点号")> _
    Public Property 起点预编点号() As String
            Get
                Return _startPointCode
            End Get
            Set(ByVal Value As String)
                ' The lookup runs before the code is stored. If no Point row matches, or the
                ' database cannot be opened, the code is still stored and the start coordinates
                ' keep their previous values.
                Call SetStartPoint(Value)
                _startPointCode = Value
            End Set
        End Property


        <CategoryAttribute("1.基本属性"), _
        PropertyOrder(6), _
       DescriptionAttribute("管线起点相对于地表的埋深")> _
        Public Property 起点埋深() As Double
            Get
                Return S_Deep
            End Get
            Set(ByVal Value As Double)
                S_Deep = Value
            End Set
        End Property

        <CategoryAttribute("1.基本属性"), _
     PropertyOrder(8), _
       DescriptionAttribute("管线终点的预编点号")> _
        Public Property 终点预编点号() As String
            Get
                Return _endPointCode
            End Get
            Set(ByVal Value As String)
                ' Same as the start code: SetZDH fills E_Point and the end coordinates when a
                ' match is found, and the code is stored either way.
                Call SetZDH(Value)
                _endPointCode = Value
            End Set
        End Property

        <CategoryAttribute("1.基本属性"), _
        PropertyOrder(9), _
        DescriptionAttribute("管线终点相对于地表的埋深")> _
        Public Property 终点埋深() As Double
            Get
                Return E_Deep
            End Get
            Set(ByVal Value As Double)
                E_Deep = Value
            End Set
        End Property
        ''' <summary>
        ''' Free text that is stored as entered; nothing here checks the diameter or width-by-height
        ''' form described.
        ''' </summary>
        <CategoryAttribute("1.基本属性"), _
        PropertyOrder(10), _
        DescriptionAttribute("如果是管道则直接填写管道管径，单位为毫米，壁厚不用测量；如果为断面则表示为：宽X高，单位为毫米，其中""X""为大写的英文X。直埋方式的缆线，不需填写此字段")> _
        Public Property 管径或断面尺寸() As String
            Get
                Return PSize
            End Get
            Set(ByVal Value As String)
                PSize = Value
            End Set
        End Property
        ''' <summary>
        ''' The EmbedMethodValues converter supplies the choices. The value is kept in EmBed, while
        ''' InsertDX writes EmbedMode to the EmBed column.
        ''' </summary>
        <CategoryAttribute("1.基本属性"), _
        TypeConverter(GetType(GXLine.EmbedMethodValues)), _
        PropertyOrder(11), _
        DescriptionAttribute("可选择的埋设方式有直埋、矩形管沟、圆形管沟、拱形管沟、人防、管块、套管、小管沟（宽度小于1.0米的小管沟）架空、隧道、坚井")> _
        Public Property 埋设方式() As String
            Get
                Return EmBed
            End Get
            Set(ByVal Value As String)
                EmBed = Value
            End Set
        End Property
        <CategoryAttribute("1.基本属性"), _
        PropertyOrder(12), _
        DescriptionAttribute("材质都填承压材质，多种材质用"" / ""分开")> _
        Public Property 材质() As String
            Get
                Return Material
            End Get
            Set(ByVal Value As String)
                Material = Value
            End Set
        End Property
        ''' <summary>
        ''' A whole number of years, written to ServiceLife unchanged.
        ''' </summary>
        <CategoryAttribute("1.基本属性"), _
        PropertyOrder(13), _
        DescriptionAttribute("根据材质填写最长使用年限")> _
        Public Property 使用寿命() As Long
            Get
                Return ServiceLife
            End Get
            Set(ByVal Value As Long)
                ServiceLife = Value
            End Set
        End Property
        ''' <summary>
        ''' The coordinate properties use the pEditor UI editor. SetStartPoint and SetZDH also
        ''' assign through these properties rather than the fields.
        ''' </summary>
        <CategoryAttribute("2.位置"), _
        PropertyOrder(14), _
        Editor(GetType(GXLine.pEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        DescriptionAttribute("管线起始点纵坐标")> _
        Public Property 起点X() As Double
            Get
                Return startx
            End Get
            Set(ByVal Value As Double)
                startx = Value
            End Set
        End Property
        <CategoryAttribute("2.位置"), _
        PropertyOrder(15), _
        Editor(GetType(GXLine.pEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        DescriptionAttribute("管线起始点横坐标")> _
        Public Property 起点Y() As Double
            Get
                Return starty
            End Get
            Set(ByVal Value As Double)
                starty = Value
            End Set
        End Property
        <CategoryAttribute("2.位置"), _
        PropertyOrder(16), _
       Editor(GetType(GXLine.pEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        DescriptionAttribute("管线起始点地面高程")> _
        Public Property 起点高程() As Double
            Get
                Return starth
            End Get
            Set(ByVal Value As Double)
                starth = Value
            End Set
        End Property
        <CategoryAttribute("2.位置"), _
        PropertyOrder(17), _
        Editor(GetType(GXLine.pEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        DescriptionAttribute("管线终点纵坐标")> _
        Public Property 终点X() As Double
            Get
                Return endx
            End Get
            Set(ByVal Value As Double)
                endx = Value
            End Set
        End Property
        <CategoryAttribute("2.位置"), _
        PropertyOrder(18), _
        Editor(GetType(GXLine.pEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        DescriptionAttribute("管线终点横坐标")> _
        Public Property 终点Y() As Double
            Get
                Return endy
            End Get
            Set(ByVal Value As Double)
                endy = Value
            End Set
        End Property
        <CategoryAttribute("2.位置"), _
        PropertyOrder(19), _
        Editor(GetType(GXLine.pEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        DescriptionAttribute("管线终点地面高程")> _
        Public Property 终点高程() As Double
            Get
                Return endh
            End Get
            Set(ByVal Value As Double)
                endh = Value
            End Set
        End Property
        <CategoryAttribute("2.位置"), _
        PropertyOrder(20), _
        DescriptionAttribute("管线段所在的地址或道路名称。当测区内有道路，但是调查图上和实地都无道路名称时，此项填""无""。")> _
        Public Property 管线段地址() As String
            Get
                Return Address
            End Get
            Set(ByVal Value As String)
                Address = Value
            End Set
        End Property
        <CategoryAttribute("3.主要属性"), _
        PropertyOrder(21), _
        DescriptionAttribute("特殊情况的说明")> _
        Public Property 备注() As String
            Get
                Return Note
            End Get
            Set(ByVal Value As String)
                Note = Value
            End Set
        End Property

        ''' <summary>
        ''' Typed as statusEnum, so the grid offers the four member names. InsertDX saves the chosen
        ''' name as text.
        ''' </summary>
        <CategoryAttribute("3.主要属性"), _
        PropertyOrder(24), _
        DescriptionAttribute("0新建、1改建、2扩建、3报废")> _
        Public Property 现状() As statusEnum
            Get
                Return status
            End Get
            Set(ByVal Value As statusEnum)
                status = Value
            End Set
        End Property


        ''' <summary>
        ''' The yyyy/mm/dd format in the description is guidance for users only. The value is a
        ''' DateTime, and InsertDX writes it as a long date string.
        ''' </summary>
        <CategoryAttribute("4.其他属性"), _
         PropertyOrder(32), _
         DescriptionAttribute("埋设日期以管线铺设日期或穿管日期为准，填写年、月、日之间用""/""连接。如：2010/03/10。若月日不清，可用01代替")> _
        Public Property 埋设日期() As DateTime
            Get
                Return MDate
            End Get
            Set(ByVal Value As DateTime)
                MDate = Value
            End Set
        End Property
        <CategoryAttribute("4.其他属性"), _
        PropertyOrder(33), _
        DescriptionAttribute("填写年、月、日之间用""/""连接。如：2010/03/10")> _
        Public Property 探测日期() As DateTime
            Get
                Return SDate
            End Get
            Set(ByVal Value As DateTime)
                SDate = Value
            End Set
        End Property
        <CategoryAttribute("4.其他属性"), _
         PropertyOrder(34), _
         DescriptionAttribute("根据登记的权属单位名称填写，若无相关登记信息时填写""无""")> _
        Public Property 权属单位() As String
            Get
                Return Belong
            End Get
            Set(ByVal Value As String)
                Belong = Value
            End Set
        End Property
        <CategoryAttribute("4.其他属性"), _
        PropertyOrder(35), _
        DescriptionAttribute("根据登记的探测单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        Public Property 探测单位() As String
            Get
                Return SUnit
            End Get
            Set(ByVal Value As String)
                SUnit = Value
            End Set
        End Property
        <CategoryAttribute("4.其他属性"), _
        PropertyOrder(36), _
                    DescriptionAttribute("根据登记的运营单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        Public Property 运营单位() As String
            Get
                Return [Operator]
            End Get
            Set(ByVal Value As String)
                [Operator] = Value
            End Set
        End Property
        ''' <summary>
        ''' DefaultValue(1) corresponds to 探测, the member whose value is 1.
        ''' </summary>
        <CategoryAttribute("4.其他属性"), _
        PropertyOrder(37), _
        DescriptionAttribute("1探测、2施工图、3竣工图、4推测"), _
        DefaultValue(1)> _
        Public Property 数据来源() As DataSourceEnum
            Get
                Return DataSource
            End Get
            Set(ByVal Value As DataSourceEnum)
                DataSource = Value
            End Set
        End Property
        ''' <summary>
        ''' The 1/0 flag is held as a string, with choices from GX_LLong, and is inserted as that
        ''' string.
        ''' </summary>
        <CategoryAttribute("4.其他属性"), _
        TypeConverter(GetType(GXLine.GX_LLong)), _
        PropertyOrder(38), _
        DescriptionAttribute("1长输、0非长输")> _
        Public Property 是否长输() As String
            Get
                Return LLong
            End Get
            Set(ByVal Value As String)
                LLong = Value
            End Set
        End Property
        ''' <summary>
        ''' Same pattern as 是否长输, with choices from GX_SType stored in SType.
        ''' </summary>
        <CategoryAttribute("4.其他属性"), _
        TypeConverter(GetType(GXLine.GX_SType)), _
        PropertyOrder(39), _
        DescriptionAttribute("1预埋、0非预埋")> _
        Public Property 是否预埋() As String
            Get
                Return SType
            End Get
            Set(ByVal Value As String)
                SType = Value
            End Set
        End Property
        ''' <summary>
        ''' Same pattern, with choices from GX_Plan stored in Plan.
        ''' </summary>
        <CategoryAttribute("4.其他属性"), _
        TypeConverter(GetType(GXLine.GX_Plan)), _
        PropertyOrder(40), _
        DescriptionAttribute("1按规划、0非规划")> _
        Public Property 是否按规划() As String
            Get
                Return Plan
            End Get
            Set(ByVal Value As String)
                Plan = Value
            End Set
        End Property

        '根据预编点号填写前端属性
        Private Sub SetStartPoint(ByVal qdh As String)
            ' Does nothing when dbSource is Nothing. It opens with the ACE 12.0 provider first and
            ' retries with Jet 4.0. If both attempts fail, it returns silently with no state
            ' changed.
            If Not (Me.dbSource Is Nothing) Then
                Dim conn As New OleDbConnection
                conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Me.dbSource
                Try
                    conn.Open()
                Catch ex As Exception
                    conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Me.dbSource
                    Try
                        conn.Open()
                    Catch ex1 As Exception
                        Exit Sub
                    End Try
                End Try
                Try
                    ' Looks the point up by its dh code. Only the first matching row is used.
                    Dim sql As String = "select * from Point where dh = ?"
                    Dim da As New OleDbDataAdapter(sql, conn)
                    da.SelectCommand.Parameters.AddWithValue("@dh", If(qdh, ""))
                    Dim dt As New DataTable
                    da.Fill(dt)
                    If dt.Rows.Count > 0 Then
                        Dim x As Double
                        Dim y As Double
                        Dim h As Double
                        ' All three conversions finish before any assignment. So if a conversion
                        ' throws, for example InvalidCastException on a DBNull column, the
                        ' exception is swallowed and S_Point and the coordinates stay unchanged.
                        x = Convert.ToDouble(dt.Rows(0).Item("X"))
                        y = Convert.ToDouble(dt.Rows(0).Item("Y"))
                        h = Convert.ToDouble(dt.Rows(0).Item("High"))
                        ' S_Point takes the row's Exp_No value. InsertDX later uses its last six
                        ' characters to build the line number.
                        S_Point = dt.Rows(0).Item("Exp_No").ToString
                        起点X = x
                        起点Y = y
                        起点高程 = h
                    End If
                Catch ex As Exception
                End Try
                ' Closing is wrapped in its own Try, so a failure on close is also silent.
                Try
                    conn.Close()
                Catch ex As Exception
                End Try
            End If

        End Sub

        '根据预编点号填写后端属性
        Private Sub SetZDH(ByVal zdh As String)
            ' Mirrors SetStartPoint for the end point, with the same provider fallback and silent
            ' failure, but fills E_Point and the end coordinates.
            If Not (Me.dbSource Is Nothing) Then
                Dim conn As New OleDbConnection
                conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Me.dbSource
                Try
                    conn.Open()
                Catch ex As Exception
                    conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Me.dbSource
                    Try
                        conn.Open()
                    Catch ex1 As Exception
                        Exit Sub
                    End Try
                End Try
                Try
                    Dim sql As String = "select * from Point where dh = ?"
                    Dim da As New OleDbDataAdapter(sql, conn)
                    da.SelectCommand.Parameters.AddWithValue("@dh", If(zdh, ""))
                    Dim dt As New DataTable
                    da.Fill(dt)
                    If dt.Rows.Count > 0 Then
                        Dim x As Double
                        Dim y As Double
                        Dim h As Double
                        ' As at the start point, X, Y and High are all converted before any
                        ' assignment, so a failing conversion leaves the end point unchanged.
                        x = Convert.ToDouble(dt.Rows(0).Item("X"))
                        y = Convert.ToDouble(dt.Rows(0).Item("Y"))
                        h = Convert.ToDouble(dt.Rows(0).Item("High"))
                        E_Point = dt.Rows(0).Item("Exp_No").ToString
                        终点X = x
                        终点Y = y
                        终点高程 = h
                    End If
                Catch ex As Exception
                End Try
                Try
                    conn.Close()
                Catch ex As Exception
                End Try
            End If

        End Sub


    End Class
End Class
