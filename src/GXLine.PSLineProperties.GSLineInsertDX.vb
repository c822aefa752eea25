' Holds the editable attributes of a pipeline segment for a property grid, and writes a segment
' into the Line table of an OLE DB database. PSLine keeps each attribute in a private field behind
' a Chinese-named property. The attributes on each property set its grid category, description,
' choice list or editor, and a PropertyOrder number read by the PropertySorter converter on the
' class. Entering a start or end pre-assigned point number looks that point up in the Point table
' of the database file named by dbSource, then copies its coordinates, ground height and Exp_No
' into the segment. GSLine supplies fixed material and joint choice lists. Its InsertDX builds one
' parameterized insert from its fields, derives a line number, flow direction and code, then reads
' the new row back so DeleteLine can later remove it by ID.
Partial Public Class GXLine
    <System.ComponentModel.TypeConverter(GetType(PropertyOrdering.PropertySorter))> _
    Partial Public Class PSLine
        ''' <summary>
        ''' Each field backs one grid property, except S_Point, E_Point and dbSource, which have no
        ''' property here; S_Point and E_Point are written in this class only by the point lookups.
        ''' </summary>
        Private FirstRecordId As Long
        Private SecondRecordId As Long
        ''' <summary>
        ''' Path of the Access-format database file used by the point lookups; while it is Nothing,
        ''' setting a pre-assigned point number stores the value without any lookup.
        ''' </summary>
        Private dbSource As String
        Private S_Point As String
        Private E_Point As String
        Private LineNumber As String
        Private GxCode As String
        Public DataRow As System.Data.DataRow
        Private Type As String
        Private StartPreCode As String
        Private S_Deep As Double
        Private EndPreCode As String
        Private E_Deep As Double
        Private PSize As String
        Private EmbedMode As String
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
        Private status As statusEnum
        Private MDate As Date
        Private SDate As Date
        Private Belong As String
        Private SUnit As String
        Private [Operator] As String
        Private DataSource As DataSourceEnum
        Private LLong As String
        Private SType As String
        Private Plan As String

        ''' <summary>
        ''' The choices come from the PS_Type converter, and this is the first property in the grid
        ''' because its PropertyOrder is the lowest.
        ''' </summary>
        <System.ComponentModel.Description("管线种类代码"), _
        System.ComponentModel.Category("1.基本属性"), _
        System.ComponentModel.TypeConverter(GetType(PS_Type)), _
        PropertyOrdering.PropertyOrder(1)> _
        Public Property 管线类别() As String
            Get
                Return Type
            End Get
            Set(ByVal value As String)
                Type = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(5), _
         System.ComponentModel.Description("管线起始点的预编点号"), _
         System.ComponentModel.Category("1.基本属性")> _
            Public Property 起点预编点号() As String
            Get
                Return StartPreCode
            End Get
            Set(ByVal value As String)
                ' The lookup runs before the field is assigned, and the field is stored even when
                ' the lookup finds no row or fails; in that case the start coordinates keep their
                ' earlier values.
                SetStartPreCode(value)
                StartPreCode = value
            End Set
        End Property

        ''' <summary>
        ''' Finds the first Point row whose dh equals qdh, copies its X, Y and High into the start
        ''' coordinate properties and its Exp_No into S_Point; any further matching rows are
        ''' ignored.
        ''' </summary>
        Private Sub SetStartPreCode(ByVal qdh As String)
            '从数据库查起点的坐标和地下管点号
            If dbSource Is Nothing Then
                Exit Sub
            End If
            Dim conn As New System.Data.OleDb.OleDbConnection()
            conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
            ' The ACE 12.0 provider is tried first and Jet 4.0 second; if neither can open the
            ' file, the method returns and nothing changes.
            Try
                conn.Open()
            Catch ex As Exception
                conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
                Try
                    conn.Open()
                Catch ex1 As Exception
                    Exit Sub
                End Try
            End Try
            Dim sqlstring As String
            Try
                sqlstring = "select * from Point where dh = ?"
                Dim adp1 As New OleDb.OleDbDataAdapter(sqlstring, conn)
                ' A Nothing point number is bound as an empty string, so the query still runs and
                ' only matches a row whose dh is empty.
                adp1.SelectCommand.Parameters.AddWithValue("?", If(qdh, ""))
                Dim dt1 As New DataTable
                adp1.Fill(dt1)
                If dt1.Rows.Count > 0 Then
                    Dim x1 As Double = Convert.ToDouble(dt1.Rows(0)("X"))
                    Dim y1 As Double = Convert.ToDouble(dt1.Rows(0)("Y"))
                    Dim h1 As Double = Convert.ToDouble(dt1.Rows(0)("High"))
                    S_Point = dt1.Rows(0)("Exp_No").ToString
                    起点X = x1
                    起点Y = y1
                    起点高程 = h1
                End If
            Catch ex As Exception

            End Try
            ' Closing has its own Try, so a failure while closing is ignored as well.
            Try
                conn.Close()
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Same lookup as SetStartPreCode but for the end point: fills E_Point and the end X, Y and
        ''' height from the first matching Point row, with the same provider fallback and silent
        ''' failure.
        ''' </summary>
        Private Sub SetZDH(ByVal zdh As String)
            '从数据库查终点的坐标和地下管点号
            If dbSource Is Nothing Then
                Exit Sub
            End If
            Dim conn As New System.Data.OleDb.OleDbConnection()
            conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
            Try
                conn.Open()
            Catch ex As Exception
                conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
                Try
                    conn.Open()
                Catch ex1 As Exception
                    Exit Sub
                End Try
            End Try
            Dim sqlstring As String
            Try
                sqlstring = "select * from Point where dh = ?"
                Dim adp1 As New OleDb.OleDbDataAdapter(sqlstring, conn)
                adp1.SelectCommand.Parameters.AddWithValue("?", If(zdh, ""))
                Dim dt1 As New DataTable
                adp1.Fill(dt1)
                If dt1.Rows.Count > 0 Then
                    Dim x1 As Double = Convert.ToDouble(dt1.Rows(0)("X"))
                    Dim y1 As Double = Convert.ToDouble(dt1.Rows(0)("Y"))
                    Dim h1 As Double = Convert.ToDouble(dt1.Rows(0)("High"))
                    E_Point = dt1.Rows(0)("Exp_No").ToString
                    终点X = x1
                    终点Y = y1
                    终点高程 = h1
                End If
            Catch ex As Exception

            End Try
            Try
                conn.Close()
            Catch ex As Exception

            End Try
        End Sub


        <System.ComponentModel.Description("管线起点相对于地表的埋深"), PropertyOrdering.PropertyOrder(6), _
         System.ComponentModel.Category("1.基本属性")> _
Public Property 起点埋深() As Double
            Get
                Return S_Deep
            End Get
            Set(ByVal value As Double)
                S_Deep = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(8), _
         System.ComponentModel.Description("管线终点的预编点号"), _
         System.ComponentModel.Category("1.基本属性")> _
Public Property 终点预编点号() As String
            Get
                Return EndPreCode
            End Get
            Set(ByVal value As String)
                ' As with the start number, the lookup runs first and the field is stored whatever
                ' the lookup finds.
                SetZDH(value)
                EndPreCode = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(9), _
         System.ComponentModel.Description("管线终点相对于地表的埋深"), _
         System.ComponentModel.Category("1.基本属性")> _
Public Property 终点埋深() As Double
            Get
                Return E_Deep
            End Get
            Set(ByVal value As Double)
                E_Deep = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as free text, so the width-X-height form given in the description is not checked
        ''' here.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(10), _
         System.ComponentModel.Description("如果是管道则直接填写管道管径，单位为毫米，壁厚不用测量；如果为断面则表示为：宽X高，单位为毫米，其中""X""为大写的英文X。直埋方式的缆线，不需填写此字段"), _
             System.ComponentModel.Category("1.基本属性")> _
Public Property 管径或断面尺寸() As String
            Get
                Return PSize
            End Get
            Set(ByVal value As String)
                PSize = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(11), _
             System.ComponentModel.Description("可选择的埋设方式有直埋、矩形管沟、圆形管沟、拱形管沟、人防、管块、套管、小管沟" & _
                "（宽度小于1.0米的小管沟）架空、隧道、坚井"), _
         System.ComponentModel.Category("1.基本属性"), _
         System.ComponentModel.TypeConverter(GetType(EmbedMethodValues))> _
Public Property 埋设方式() As String
            Get
                Return EmbedMode
            End Get
            Set(ByVal value As String)
                EmbedMode = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(12), _
         System.ComponentModel.Description("材质都填承压材质"), _
         System.ComponentModel.Category("1.基本属性"), _
         System.ComponentModel.TypeConverter(GetType(GX_Material))> _
Public Property 材质() As String
            Get
                Return Material
            End Get
            Set(ByVal value As String)
                Material = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(13), _
         System.ComponentModel.Description("根据材质填写最长使用年限"), _
         System.ComponentModel.Category("1.基本属性")> _
Public Property 使用寿命() As Long
            Get
                Return ServiceLife
            End Get
            Set(ByVal value As Long)
                ServiceLife = value
            End Set
        End Property

        ''' <summary>
        ''' The coordinates can be typed or set through the pEditor UI type editor; the point
        ''' lookups also write them through these setters.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(14), _
         System.ComponentModel.Description("管线起始点纵坐标"), _
         System.ComponentModel.Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor)), _
             System.ComponentModel.Category("2.位置")> _
Public Property 起点X() As Double
            Get
                Return startx
            End Get
            Set(ByVal value As Double)
                startx = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(15), _
         System.ComponentModel.Description("管线起始点横坐标"), _
         System.ComponentModel.Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor)), _
             System.ComponentModel.Category("2.位置")> _
Public Property 起点Y() As Double
            Get
                Return starty
            End Get
            Set(ByVal value As Double)
                starty = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(16), _
         System.ComponentModel.Description("管线起始点地面高程"), _
         System.ComponentModel.Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor)), _
             System.ComponentModel.Category("2.位置")> _
Public Property 起点高程() As Double
            Get
                Return starth
            End Get
            Set(ByVal value As Double)
                starth = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(17), _
         System.ComponentModel.Description("管线终点纵坐标"), _
         System.ComponentModel.Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor)), _
             System.ComponentModel.Category("2.位置")> _
Public Property 终点X() As Double
            Get
                Return endx
            End Get
            Set(ByVal value As Double)
                endx = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(18), _
         System.ComponentModel.Description("管线终点横坐标"), _
         System.ComponentModel.Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor)), _
             System.ComponentModel.Category("2.位置")> _
Public Property 终点Y() As Double
            Get
                Return endy
            End Get
            Set(ByVal value As Double)
                endy = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(19), _
         System.ComponentModel.Description("管线终点地面高程"), _
         System.ComponentModel.Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor)), _
             System.ComponentModel.Category("2.位置")> _
Public Property 终点高程() As Double
            Get
                Return endh
            End Get
            Set(ByVal value As Double)
                endh = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(20), _
         System.ComponentModel.Description("管线段所在的地址或道路名称。当测区内有道路，但是调查图上和实地都无道路名称时，此项填""无""。"), _
             System.ComponentModel.Category("2.位置")> _
Public Property 管线段地址() As String
            Get
                Return Address
            End Get
            Set(ByVal value As String)
                Address = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(21), _
         System.ComponentModel.Description("特殊情况的说明"), _
         System.ComponentModel.Category("3.主要属性")> _
Public Property 备注() As String
            Get
                Return Note
            End Get
            Set(ByVal value As String)
                Note = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(22), _
         System.ComponentModel.Description("接口方式"), _
         System.ComponentModel.Category("3.主要属性"), _
         System.ComponentModel.TypeConverter(GetType(PS_Interface))> _
Public Property 接口方式() As String
            Get
                Return [Interface]
            End Get
            Set(ByVal value As String)
                [Interface] = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(24), _
         System.ComponentModel.Description("0新建、1改建、2扩建、3报废"), _
         System.ComponentModel.Category("3.主要属性")> _
Public Property 现状() As statusEnum
            Get
                Return status
            End Get
            Set(ByVal value As statusEnum)
                status = value
            End Set
        End Property


        <PropertyOrdering.PropertyOrder(32), _
         System.ComponentModel.Description("埋设日期以管线铺设日期或穿管日期为准，填写年、月、日之间用""/""连接。如：2010/03/10。若月日不清，可用01代替"), _
         System.ComponentModel.Category("4.其他属性")> _
Public Property 埋设日期() As Date
            Get
                Return MDate
            End Get
            Set(ByVal value As Date)
                MDate = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(33), _
         System.ComponentModel.Description("填写年、月、日之间用""/""连接。如：2010/03/10"), _
         System.ComponentModel.Category("4.其他属性")> _
Public Property 探测日期() As Date
            Get
                Return SDate
            End Get
            Set(ByVal value As Date)
                SDate = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(34), _
         System.ComponentModel.Description("根据登记的权属单位名称填写，若无相关登记信息时填写""无"""), _
         System.ComponentModel.Category("4.其他属性")> _
Public Property 权属单位() As String
            Get
                Return Belong
            End Get
            Set(ByVal value As String)
                Belong = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(35), _
         System.ComponentModel.Description("根据登记的探测单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无"""), _
         System.ComponentModel.Category("4.其他属性")> _
Public Property 探测单位() As String
            Get
                Return SUnit
            End Get
            Set(ByVal value As String)
                SUnit = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(36), _
         System.ComponentModel.Description("根据登记的运营单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无"""), _
         System.ComponentModel.Category("4.其他属性")> _
Public Property 运营单位() As String
            Get
                Return [Operator]
            End Get
            Set(ByVal value As String)
                [Operator] = value
            End Set
        End Property

        ''' <summary>
        ''' DefaultValue only tells the grid that 探测 is the default; it does not set the field,
        ''' which starts at 0.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(37), _
         System.ComponentModel.Description("1探测、2施工图、3竣工图、4推测"), _
         System.ComponentModel.Category("4.其他属性"), _
         System.ComponentModel.DefaultValue(DataSourceEnum.探测)> _
Public Property 数据来源() As DataSourceEnum
            Get
                Return DataSource
            End Get
            Set(ByVal value As DataSourceEnum)
                DataSource = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as a string chosen through the GX_LLong converter rather than as a number or
        ''' Boolean.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(38), _
         System.ComponentModel.Description("1长输、0非长输"), _
         System.ComponentModel.Category("4.其他属性"), _
         System.ComponentModel.TypeConverter(GetType(GX_LLong))> _
Public Property 是否长输() As String
            Get
                Return LLong
            End Get
            Set(ByVal value As String)
                LLong = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(39), _
         System.ComponentModel.Description("1预埋、0非预埋"), _
         System.ComponentModel.Category("4.其他属性"), _
         System.ComponentModel.TypeConverter(GetType(GX_SType))> _
Public Property 是否预埋() As String
            Get
                Return SType
            End Get
            Set(ByVal value As String)
                SType = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(40), _
         System.ComponentModel.Description("1按规划、0非规划"), _
         System.ComponentModel.Category("4.其他属性"), _
         System.ComponentModel.TypeConverter(GetType(GX_Plan))> _
Public Property 是否按规划() As String
            Get
                Return Plan
            End Get
            Set(ByVal value As String)
                Plan = value
            End Set
        End Property
    End Class

    Partial Public Class GSLine
        ''' <summary>
        ''' Supplies the fixed list of material names through GetStandardValues; the remaining
        ''' converter behaviour comes from StringArray.
        ''' </summary>
        Public Class GX_Material
            Inherits StringArray

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                ' New String(15) declares indices 0 to 15, that is 16 elements, one for each of
                ' the 16 names listed.
                Dim sList As String() = New String(15) {"钢塑复合", "铝塑复合", "玻璃钢夹沙", "钢", "灰口铸铁", "球墨铸铁", _
                                                        "自应力混泥土", "预应力混泥土", "热镀锌钢", "不锈钢", "PVC", "PPR", "PE", "塑胶", "铁", "其它"}
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(sList)
            End Function
        End Class

        Public Class GS_Interface
            Inherits StringArray

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                ' New String(7) gives 8 elements, matching the 8 joint types listed.
                Dim sList As String() = New String(7) {"柔性接口", "刚性接口", "焊接", "热熔", "粘接", "螺纹连接", "卡套连接", "其它"}
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(sList)
            End Function
        End Class


        ''' <summary>
        ''' Inserts this segment as one row of the Line table on conn1, taking its code from the
        ''' gxbm table on conn2. lx is the flow direction, kept when it is "+" or "-" and computed
        ''' from the coordinates otherwise. conn1 must already be open, because ExecuteNonQuery does
        ''' not open a connection, while the adapter on conn2 opens and closes it itself if it is
        ''' closed.
        ''' </summary>
        Public Sub InsertDX(ByVal conn1 As OleDb.OleDbConnection, ByVal conn2 As OleDb.OleDbConnection, _
                            ByVal Prj_Name As String, ByVal Prj_No As String, ByVal lx As String)
            ' tmpsb collects the value placeholders, fieldsb the matching column names and pars
            ' the parameter values; OLE DB matches "?" parameters by position, so each AddParam
            ' call must come in the same order as its "?" in tmpsb.
            Dim tmpsb As New System.Text.StringBuilder
            Dim fieldsb As New System.Text.StringBuilder
            Dim pars As New List(Of Object)
            tmpsb.Append(AddParam(pars, Prj_Name) & ",")
            fieldsb.Append("[Prj_Name],")
            tmpsb.Append(AddParam(pars, Prj_No) & ",")
            fieldsb.Append("[Prj_No],")
            tmpsb.Append(AddParam(pars, Type) & ",")
            fieldsb.Append("[Type],")
            ' The ZType column gets whatever Getdalei returns for Type.
            Dim zl As String = Getdalei(Type)
            tmpsb.Append(AddParam(pars, zl) & ",")
            fieldsb.Append("[ZType],")
            tmpsb.Append(AddParam(pars, StartHoleNo) & ",")
            fieldsb.Append("[qdh],")
            ' Numeric values are written into the SQL text directly instead of as parameters, so
            ' they add no entry to pars and the parameter order stays aligned with the
            ' placeholders.
            tmpsb.Append(S_Deep & ",")
            fieldsb.Append("[S_Deep],")
            tmpsb.Append(AddParam(pars, EndHoleNo) & ",")
            fieldsb.Append("[zdh],")
            tmpsb.Append(E_Deep & ",")
            fieldsb.Append("[E_Deep],")
            tmpsb.Append(AddParam(pars, PSize) & ",")
            fieldsb.Append("[PSize],")
            tmpsb.Append(AddParam(pars, EmbedMode) & ",")
            fieldsb.Append("[EmBed],")
            tmpsb.Append(AddParam(pars, Material) & ",")
            fieldsb.Append("[Material],")
            tmpsb.Append(ServiceLife & ",")
            fieldsb.Append("[ServiceLife],")
            tmpsb.Append(startx & ",")
            fieldsb.Append("[startx],")
            tmpsb.Append(starty & ",")
            fieldsb.Append("[starty],")
            tmpsb.Append(starth & ",")
            fieldsb.Append("[starth],")
            tmpsb.Append(endx & ",")
            fieldsb.Append("[endx],")
            tmpsb.Append(endy & ",")
            fieldsb.Append("[endy],")
            tmpsb.Append(endh & ",")
            fieldsb.Append("[endh],")
            tmpsb.Append(AddParam(pars, Address) & ",")
            fieldsb.Append("[Address],")
            tmpsb.Append(AddParam(pars, Note) & ",")
            fieldsb.Append("[Note],")
            tmpsb.Append(AddParam(pars, [Interface]) & ",")
            fieldsb.Append("[Interface],")
            ' Enums are stored by member name, so a status of 1 is written as "改建", not "1".
            tmpsb.Append(AddParam(pars, status.ToString) & ",")
            fieldsb.Append("[status],")
            ' Dates are written as text in the current culture's long date format, not as date
            ' values.
            tmpsb.Append(AddParam(pars, MDate.ToLongDateString) & ",")
            fieldsb.Append("[MDate],")
            tmpsb.Append(AddParam(pars, SDate.ToLongDateString) & ",")
            fieldsb.Append("[SDate],")
            tmpsb.Append(AddParam(pars, Belong) & ",")
            fieldsb.Append("[Belong],")
            tmpsb.Append(AddParam(pars, SUnit) & ",")
            fieldsb.Append("[SUnit],")
            tmpsb.Append(AddParam(pars, [Operator]) & ",")
            fieldsb.Append("[Operator],")
            tmpsb.Append(AddParam(pars, DataSource.ToString) & ",")
            fieldsb.Append("[DataSource],")
            tmpsb.Append(AddParam(pars, LLong) & ",")
            fieldsb.Append("[LLong],")
            tmpsb.Append(AddParam(pars, SType) & ",")
            fieldsb.Append("[SType],")
            tmpsb.Append(AddParam(pars, Plan) & ",")
            fieldsb.Append("[Plan],")
            ' Gxbh is the plain concatenation of the two hole numbers, so "A12" and "A13" give
            ' "A12A13"; a Nothing part adds nothing.
            tmpsb.Append(AddParam(pars, StartHoleNo & EndHoleNo) & ",")
            fieldsb.Append("[Gxbh],")
            tmpsb.Append(AddParam(pars, S_Point) & ",")
            fieldsb.Append("[S_Point],")
            tmpsb.Append(AddParam(pars, E_Point) & ",")
            fieldsb.Append("[E_Point],")
            ' Lno is included only when both point numbers exist and are longer than six
            ' characters; otherwise the column is left out of the insert and LineNo keeps its
            ' previous value.
            If Not S_Point Is Nothing And Not E_Point Is Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    ' Type, project number, then the last six characters of each point number:
                    ' Type "JS", Prj_No "07", S_Point "X1000123" and E_Point "X1000456" give
                    ' "JS07000123000456".
                    LineNo = Type & Prj_No & S_Point.Substring(S_Point.Length - 6) & E_Point.Substring(E_Point.Length - 6)
                    tmpsb.Append(AddParam(pars, LineNo) & ",")
                    fieldsb.Append("[Lno],")
                End If
            End If

            ' Only a caller value of exactly "+" or "-" skips the computation; any other value,
            ' including Nothing or an empty string, is replaced.
            If Not (lx = "+") And Not (lx = "-") Then
                Dim chaX As Double = 0
                Dim chaY As Double = 0
                chaX = endx - startx
                chaY = endy - starty
                ' A segment with no X change is decided by the sign of its Y change alone; when Y
                ' does not change either, the hole numbers decide.
                If chaX = 0 Then
                    If chaY > 0 Then
                        lx = "+"
                    ElseIf chaY = 0 Then
                        ' StrComp returns 0 or more when StartHoleNo sorts at or after EndHoleNo,
                        ' so "B2" to "B1" gives "-" and "B1" to "B2" gives "+".
                        If StrComp(StartHoleNo, EndHoleNo) >= 0 Then
                            lx = "-"
                        Else
                            lx = "+"
                        End If
                    Else
                        lx = "-"
                    End If
                Else
                    ' And binds tighter than Or, so this reads (chaX > 0 and slope >= -1) or (chaX
                    ' < 0 and slope <= -1). From start (0,0): end (10,5) has slope 0.5 and gives
                    ' "+"; end (10,-20) has slope -2 and gives "-"; end (-10,20) has slope -2 and
                    ' gives "+"; end (-10,5) has slope -0.5 and gives "-".
                    If chaX > 0 And (chaY / chaX) >= -1 Or chaX < 0 And (chaY / chaX) <= -1 Then
                        lx = "+"
                    Else
                        lx = "-"
                    End If
                End If
            End If
            tmpsb.Append(AddParam(pars, lx) & ",")
            fieldsb.Append("[Flowdir],")
            ' The Code column takes GXBM from the first gxbm row whose GXZL equals Type, or an
            ' empty string when no row matches or Type is Nothing and no GXZL is empty.
            Dim GXBM As String = ""
            Dim sqlstring As String = "select * from gxbm where GXZL = ?"
            Dim adp1 As System.Data.OleDb.OleDbDataAdapter = New System.Data.OleDb.OleDbDataAdapter(sqlstring, conn2)
            adp1.SelectCommand.Parameters.AddWithValue("?", If(Type, ""))
            Dim dt1 As DataTable = New DataTable
            adp1.Fill(dt1)
            If dt1.Rows.Count > 0 Then
                GXBM = dt1.Rows(0)("GXBM").ToString
            End If
            tmpsb.Append(AddParam(pars, GXBM) & ",")
            fieldsb.Append("[Code],")
            ' Drops the trailing comma from both lists; the project columns are always appended
            ' first, so neither builder is empty at this point.
            tmpsb.Length = tmpsb.Length - 1
            fieldsb.Length = fieldsb.Length - 1
            Dim sql As String = "insert into Line(" + fieldsb.ToString() + ") values(" + tmpsb.ToString + ")"
            Dim cmd As New OleDb.OleDbCommand(sql, conn1)
            ' Parameters are added in the order pars was filled, which is the order of the "?"
            ' marks in the statement.
            For Each par As Object In pars
                cmd.Parameters.AddWithValue("?", par)
            Next
            cmd.ExecuteNonQuery()

            ' The new record is found again by its start and end hole numbers, and the matching
            ' row with the highest ID is kept as this line's record.
            sql = "select * from Line where qdh = ? and zdh = ? order by ID desc"
            Dim da As New OleDb.OleDbDataAdapter(sql, conn1)
            ' A Nothing hole number is matched as an empty string, the same value AddParam wrote
            ' for it, so the new row is still found.
            da.SelectCommand.Parameters.AddWithValue("?", If(StartHoleNo, ""))
            da.SelectCommand.Parameters.AddWithValue("?", If(EndHoleNo, ""))
            Dim dt As New DataTable
            da.Fill(dt)
            ' If no row comes back, DataRecord and FirstRecordId keep their previous values.
            If dt.Rows.Count > 0 Then
                Me.DataRecord = dt.Rows(0)
                ' The first column of the fetched row is read as the record ID that DeleteLine
                ' later uses.
                Me.FirstRecordId = CLng(DataRecord(0))
            End If
        End Sub

        ''' <summary>
        ''' Records one string value and returns its placeholder; Nothing becomes an empty string,
        ''' so the column receives "" rather than NULL.
        ''' </summary>
        Private Shared Function AddParam(ByVal pars As List(Of Object), ByVal value As String) As String
            If value Is Nothing Then
                value = ""
            End If
            pars.Add(value)
            Return "?"
        End Function

        Public Sub DeleteLine(ByVal conn1 As OleDb.OleDbConnection)
            ' Removes up to two rows: the one whose ID InsertDX recorded and the one with ID
            ' EndLineId. Both IDs are Long, so concatenation yields plain digits, and conn1 must
            ' already be open.
            Dim sqlstring As String = "delete * from Line where ID=" & FirstRecordId & " or ID =" & EndLineId
            Dim cmd As OleDb.OleDbCommand
            cmd = New OleDb.OleDbCommand(sqlstring, conn1)
            cmd.ExecuteNonQuery()
        End Sub

        ''' <summary>
        ''' Values 1 to 4 follow the codes in the 数据来源 description; no member has the value 0.
        ''' </summary>
        Public Enum DataSourceEnum
            探测 = 1
            施工图 = 2
            竣工图 = 3
            推测 = 4
        End Enum

        ''' <summary>
        ''' Values 0 to 3 follow the codes in the 现状 description; 0 (新建) is also the value of a
        ''' field that was never set.
        ''' </summary>
        Public Enum statusEnum
            新建 = 0
            改建 = 1
            扩建 = 2
            报废 = 3
        End Enum

    End Class
End Class
