' Presents one line segment's stored fields as Chinese-named properties for a property grid,
' grouped by category, ordered by PropertyOrderAttribute, and given type converters or editors
' where a pick list or custom editor is needed. Every property reads and writes a backing field,
' and only the voltage setter checks its input. The DataRow constructor fills those fields from
' column values. It also opens the database at dbSource with OLE DB, trying ACE first and then
' Jet, to find the IDs of the Line records in each direction between the two node numbers. SetQDH
' and SetZDH use the same connection pattern to copy a Point record's number, coordinates and
' height into the start or end properties.
Imports System.ComponentModel
Partial Public Class GXLine
    Partial Public Class TXLine
        ''' <summary>
        ''' Stored in PSize exactly as entered; the setter does not check the width-X-height format
        ''' that the description asks for. The constructor loads it from the PSize column.
        ''' </summary>
        <CategoryAttribute("1.基本属性"), Description("如果是管道则直接填写管道管径，单位为毫米，壁厚不用测量；如果为断面则表示为：宽X高，单位为毫米，其中""X""为大写的英文X。直埋方式的缆线，不需填写此字段")> _
        <PropertyOrdering.PropertyOrderAttribute(10)> Public Property 管径或断面尺寸() As String
            Get
                Return Me.PSize
            End Get
            Set(ByVal value As String)
                Me.PSize = value
            End Set
        End Property
        ''' <summary>
        ''' EmbedMethodValues supplies the grid's pick list, but the setter accepts any string into
        ''' EmbedMode. The constructor loads this value from the EmBed column.
        ''' </summary>
        <TypeConverterAttribute(GetType(EmbedMethodValues)), CategoryAttribute("1.基本属性"), PropertyOrdering.PropertyOrderAttribute(11), Description("可选择的埋设方式有直埋、矩形管沟、圆形管沟、拱形管沟、人防、管块、套管、小管沟（宽度小于1.0米的小管沟）架空、隧道、坚井")> Public Property 埋设方式() As String
            Get
                Return Me.EmbedMode
            End Get
            Set(ByVal value As String)
                Me.EmbedMode = value
            End Set
        End Property
        ''' <summary>
        ''' TX_Material provides the grid's choices; the value is kept in Material and loaded from
        ''' the Material column.
        ''' </summary>
        <TypeConverter(GetType(TX_Material)), CategoryAttribute("1.基本属性"), PropertyOrdering.PropertyOrderAttribute(12), Description("材质都填承压材质")> _
        Public Property 材质() As String
            Get
                Return Me.Material
            End Get
            Set(ByVal value As String)
                Me.Material = value
            End Set
        End Property
        ''' <summary>
        ''' The constructor assigns dr("ServiceLife") inside its own Try, so a DBNull or non-numeric
        ''' cell leaves the Long at 0 instead of stopping the load.
        ''' </summary>
        <CategoryAttribute("1.基本属性"), PropertyOrdering.PropertyOrderAttribute(13), Description("根据材质填写最长使用年限")> _
        Public Property 使用寿命() As Long
            Get
                Return Me.ServiceLife
            End Get
            Set(ByVal value As Long)
                Me.ServiceLife = value
            End Set
        End Property
        ''' <summary>
        ''' pEditor supplies the grid's editor. SetQDH also writes through this property when it
        ''' copies the X column of a Point row.
        ''' </summary>
        <CategoryAttribute("2.位置"), PropertyOrdering.PropertyOrderAttribute(14), Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor)), Description("管线起始点纵坐标")> _
        Public Property 起点X() As Double
            Get
                Return Me.startx
            End Get
            Set(ByVal value As Double)
                Me.startx = value
            End Set
        End Property
        ''' <summary>
        ''' SetQDH sets this from the Point row's Y column; the constructor reads the starty column
        ''' under its own Try.
        ''' </summary>
        <CategoryAttribute("2.位置"), Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor)), PropertyOrdering.PropertyOrderAttribute(15), Description("管线起始点横坐标")> _
        Public Property 起点Y() As Double
            Get
                Return Me.starty
            End Get
            Set(ByVal value As Double)
                Me.starty = value
            End Set
        End Property
        ''' <summary>
        ''' Filled from the High column of a Point row by SetQDH, or from starth by the constructor.
        ''' </summary>
        <CategoryAttribute("2.位置"), Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor)), PropertyOrdering.PropertyOrderAttribute(16), Description("管线起始点地面高程")> _
        Public Property 起点高程() As Double
            Get
                Return Me.starth
            End Get
            Set(ByVal value As Double)
                Me.starth = value
            End Set
        End Property
        ''' <summary>
        ''' SetZDH writes the end point's X through this property, in the same way SetQDH sets the
        ''' start.
        ''' </summary>
        <CategoryAttribute("2.位置"), Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor)), PropertyOrdering.PropertyOrderAttribute(17), Description("管线终点纵坐标")> _
        Public Property 终点X() As Double
            Get
                Return Me.endx
            End Get
            Set(ByVal value As Double)
                Me.endx = value
            End Set
        End Property
        ''' <summary>
        ''' SetZDH sets this from the matching Point row's Y column; the constructor reads endy.
        ''' </summary>
        <CategoryAttribute("2.位置"), Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor)), PropertyOrdering.PropertyOrderAttribute(18), Description("管线终点横坐标")> _
        Public Property 终点Y() As Double
            Get
                Return Me.endy
            End Get
            Set(ByVal value As Double)
                Me.endy = value
            End Set
        End Property
        ''' <summary>
        ''' Taken from the High column in SetZDH, or from endh in the constructor.
        ''' </summary>
        <CategoryAttribute("2.位置"), Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor)), PropertyOrdering.PropertyOrderAttribute(19), Description("管线终点地面高程")> _
        Public Property 终点高程() As Double
            Get
                Return Me.endh
            End Get
            Set(ByVal value As Double)
                Me.endh = value
            End Set
        End Property
        ''' <summary>
        ''' Loaded from the Address column with ToString, so a DBNull cell becomes an empty string
        ''' rather than Nothing.
        ''' </summary>
        <CategoryAttribute("2.位置"), PropertyOrdering.PropertyOrderAttribute(20), Description("管线段所在的地址或道路名称。当测区内有道路，但是调查图上和实地都无道路名称时，此项填""无""。")> Public Property 管线段地址() As String
            Get
                Return Me.Address
            End Get
            Set(ByVal value As String)
                Me.Address = value
            End Set
        End Property
        <CategoryAttribute("3.主要属性"), PropertyOrdering.PropertyOrderAttribute(21), Description("特殊情况的说明")> _
        Public Property 备注() As String
            Get
                Return Me.Note
            End Get
            Set(ByVal value As String)
                Me.Note = value
            End Set
        End Property
        ''' <summary>
        ''' The constructor fills the status field with Enum.Parse on the status column; a cell that
        ''' cannot be parsed leaves the enum's default value.
        ''' </summary>
        <CategoryAttribute("3.主要属性"), PropertyOrdering.PropertyOrderAttribute(24), Description("0新建、1改建、2扩建、3报废")> Public Property 现状() As statusEnum
            Get
                Return Me.status
            End Get
            Set(ByVal value As statusEnum)
                Me.status = value
            End Set
        End Property
        ''' <summary>
        ''' The setter keeps a value only when it ends in exactly "kV" and the text before that
        ''' parses as a Double. For example, "10kV" splits into "10" and "kV" and is stored. "10KV"
        ''' fails the suffix test, and "kV" alone leaves an empty prefix that fails the parse. Each
        ''' rejected value shows the same message box and leaves the previous voltage in place.
        ''' </summary>
        <CategoryAttribute("3.主要属性"), PropertyOrdering.PropertyOrderAttribute(25), Description("电压以千伏（kV）为单位，其中k为小写，V为大写")> Public Property 电压值() As String
            Get
                Return Me.Voltage
            End Get
            Set(ByVal value As String)
                ' Rejects the value before the Substring calls, because a length under 2 would
                ' make value.Length - 2 negative and throw.
                If value Is Nothing OrElse value.Length < 2 Then
                    MsgBox("电压以千伏（kV）为单位，其中k为小写，V为大写")
                    Return
                End If
                ' num is everything but the last two characters, and hz is those two characters.
                Dim num As String = value.Substring(0, value.Length - 2)
                Dim hz As String = value.Substring(value.Length - 2)
                Try
                    Dim num1 As Double = Convert.ToDouble(num)
                Catch e As Exception
                    ' A non-numeric prefix such as "abckV" shows this message, and the previous
                    ' voltage stays.
                    MsgBox("电压以千伏（kV）为单位，其中k为小写，V为大写")
                    Return
                End Try
                ' Reaching this point means the prefix is numeric, so only the unit suffix decides
                ' whether the value is kept.
                If hz = "kV" Then
                    Me.Voltage = value
                Else
                    MsgBox("电压以千伏（kV）为单位，其中k为小写，V为大写")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Loaded from CabNum under its own Try; a null cell leaves 0.
        ''' </summary>
        <CategoryAttribute("3.主要属性"), PropertyOrdering.PropertyOrderAttribute(26), Description("该栏只对电力、广播电视、通讯电缆的管线填写，填写电缆的总条数")> Public Property 电缆条数() As Long
            Get
                Return Me.CabNum
            End Get
            Set(ByVal value As Long)
                Me.CabNum = value
            End Set
        End Property
        ''' <summary>
        ''' Read from the TotalHole column inside its own Try, so a DBNull cell leaves 0 and the
        ''' rest of the load goes on.
        ''' </summary>
        <CategoryAttribute("3.主要属性"), PropertyOrdering.PropertyOrderAttribute(27), Description("只对电力、广播电视、通讯电缆的管线填写，填写管块的总孔数")> Public Property 总孔数() As Long
            Get
                Return Me.TotalHole
            End Get
            Set(ByVal value As Long)
                Me.TotalHole = value
            End Set
        End Property
        ''' <summary>
        ''' Read from UsedHole in the same guarded way as the total.
        ''' </summary>
        <CategoryAttribute("3.主要属性"), PropertyOrdering.PropertyOrderAttribute(28), Description("只对电力、广播电视、通讯电缆的管线填写，填写线占用的孔数")> Public Property 已用孔数() As Long
            Get
                Return Me.UsedHole
            End Get
            Set(ByVal value As Long)
                Me.UsedHole = value
            End Set
        End Property
        ''' <summary>
        ''' Backed by _layoutSpec, which the constructor fills from the HXL column; the setter does
        ''' not check the rows-X-columns format.
        ''' </summary>
        <CategoryAttribute("3.主要属性"), PropertyOrdering.PropertyOrderAttribute(29), Description("行乘列，例如2X3，其中X为大写")> Public Property 行X列() As String
            Get
                Return Me._layoutSpec
            End Get
            Set(ByVal value As String)
                Me._layoutSpec = value
            End Set
        End Property
        ''' <summary>
        ''' The casing size is kept in _casingSize and read from the PDS column.
        ''' </summary>
        <CategoryAttribute("3.主要属性"), PropertyOrdering.PropertyOrderAttribute(30), Description("填写套管的尺寸")> Public Property 套管尺寸() As String
            Get
                Return Me._casingSize
            End Get
            Set(ByVal value As String)
                Me._casingSize = value
            End Set
        End Property
        ''' <summary>
        ''' Stored in _coreMaterial and loaded from the Mat_Cen column.
        ''' </summary>
        <CategoryAttribute("3.主要属性"), PropertyOrdering.PropertyOrderAttribute(31), Description("线缆类填写")> Public Property 线芯材质() As String
            Get
                Return Me._coreMaterial
            End Get
            Set(ByVal value As String)
                Me._coreMaterial = value
            End Set
        End Property
        ''' <summary>
        ''' A Date, so the slash format in the description applies only to how the grid parses text.
        ''' A DBNull MDate cell is caught in the constructor and leaves Date's default value.
        ''' </summary>
        <CategoryAttribute("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(32), Description("埋设日期以管线铺设日期或穿管日期为准，填写年、月、日之间用""/""连接。如：2010/03/10。若月日不清，可用01代替")> Public Property 埋设日期() As Date
            Get
                Return Me.MDate
            End Get
            Set(ByVal value As Date)
                Me.MDate = value
            End Set
        End Property
        ''' <summary>
        ''' Loaded from SDate under its own Try, so an empty cell leaves the default Date.
        ''' </summary>
        <CategoryAttribute("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(33), Description("填写年、月、日之间用""/""连接。如：2010/03/10")> Public Property 探测日期() As Date
            Get
                Return Me.SDate
            End Get
            Set(ByVal value As Date)
                Me.SDate = value
            End Set
        End Property
        <CategoryAttribute("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(34), Description("根据登记的权属单位名称填写，若无相关登记信息时填写""无""")> Public Property 权属单位() As String
            Get
                Return Me.Belong
            End Get
            Set(ByVal value As String)
                Me.Belong = value
            End Set
        End Property
        <CategoryAttribute("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(35), Description("根据登记的探测单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> Public Property 探测单位() As String
            Get
                Return Me.SUnit
            End Get
            Set(ByVal value As String)
                Me.SUnit = value
            End Set
        End Property
        <CategoryAttribute("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(36), Description("根据登记的运营单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> Public Property 运营单位() As String
            Get
                Return Me.[Operator]
            End Get
            Set(ByVal value As String)
                Me.[Operator] = value
            End Set
        End Property
        ''' <summary>
        ''' DefaultValue(1) only tells the property grid which value counts as the default for reset
        ''' and bold display; it does not set the field when the object is created.
        ''' </summary>
        <CategoryAttribute("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(37), DefaultValue(1), Description("1探测、2施工图、3竣工图、4推测")> Public Property 数据来源() As DataSourceEnum
            Get
                Return Me.DataSource
            End Get
            Set(ByVal value As DataSourceEnum)
                Me.DataSource = value
            End Set
        End Property
        ''' <summary>
        ''' GX_LLong supplies the grid's choices, but the value is stored as a string in LLong,
        ''' loaded from the LLong column.
        ''' </summary>
        <CategoryAttribute("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(38), TypeConverter(GetType(GX_LLong)), Description("1长输、0非长输")> Public Property 是否长输() As String
            Get
                Return Me.LLong
            End Get
            Set(ByVal value As String)
                Me.LLong = value
            End Set
        End Property
        ''' <summary>
        ''' Kept as a string in SType, with choices from GX_SType; the constructor reads the SType
        ''' column.
        ''' </summary>
        <CategoryAttribute("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(39), TypeConverter(GetType(GX_SType)), Description("1预埋、0非预埋")> Public Property 是否预埋() As String
            Get
                Return Me.SType
            End Get
            Set(ByVal value As String)
                Me.SType = value
            End Set
        End Property
        ''' <summary>
        ''' String value in Plan, with the pick list from GX_Plan, loaded from the Plan column.
        ''' </summary>
        <CategoryAttribute("4.其他属性"), TypeConverter(GetType(GX_Plan)), PropertyOrdering.PropertyOrderAttribute(40), Description("1按规划、0非规划")> Public Property 是否按规划() As String
            Get
                Return Me.Plan
            End Get
            Set(ByVal value As String)
                Me.Plan = value
            End Set
        End Property
        ''' <summary>
        ''' Fills the start end of the segment from the Point record whose dh equals qdh. It does
        ''' nothing when dbSource is Nothing, and it returns quietly when neither provider can open
        ''' the file. Query and conversion errors are swallowed, so a failed lookup leaves the
        ''' current values as they were.
        ''' </summary>
        Private Sub SetQDH(ByVal qdh As String)
            If Not Me.dbSource Is Nothing Then
                Dim conn As New OleDb.OleDbConnection
                ' The Jet 4.0 provider is tried next if the ACE provider cannot open the file.
                conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Me.dbSource
                Try
                    conn.Open()
                Catch
                    conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Me.dbSource
                    Try
                        conn.Open()
                    Catch
                        Return
                    End Try
                End Try
                Try
                    ' OLE DB binds "?" placeholders by position, so the name given to AddWithValue
                    ' is not used for matching.
                    Dim sql As String = "select * from Point where dh = ?"
                    Dim oda As New OleDb.OleDbDataAdapter(sql, conn)
                    ' A Nothing qdh is sent as an empty string rather than a null parameter.
                    oda.SelectCommand.Parameters.AddWithValue("dh", If(qdh, ""))
                    Dim dt As New DataTable
                    oda.Fill(dt)
                    ' Only the first matching row is used. X, Y and High are converted into locals
                    ' before any property is set, so a bad value in one of them leaves all three
                    ' coordinates unchanged.
                    If dt.Rows.Count > 0 Then
                        Dim x As Double = Convert.ToDouble(dt.Rows(0)("X"))
                        Dim y As Double = Convert.ToDouble(dt.Rows(0)("Y"))
                        Dim h As Double = Convert.ToDouble(dt.Rows(0)("High"))
                        Me.S_Point = dt.Rows(0)("Exp_No").ToString
                        Me.起点X = x
                        Me.起点Y = y
                        Me.起点高程 = h
                    End If
                Catch
                End Try
                ' Closing is wrapped separately so a failure here cannot escape the method.
                Try
                    conn.Close()
                Catch
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Mirrors SetQDH for the end node: it matches Point.dh against zdh and writes E_Point,
        ''' 终点X, 终点Y and 终点高程, with the same silent return when the database cannot be opened.
        ''' </summary>
        Private Sub SetZDH(ByVal zdh As String)
            If Not Me.dbSource Is Nothing Then
                Dim conn As New OleDb.OleDbConnection
                conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Me.dbSource
                Try
                    conn.Open()
                Catch
                    conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Me.dbSource
                    Try
                        conn.Open()
                    Catch
                        Return
                    End Try
                End Try
                Try
                    Dim sql As String = "select * from Point where dh = ?"
                    Dim oda As New OleDb.OleDbDataAdapter(sql, conn)
                    oda.SelectCommand.Parameters.AddWithValue("dh", If(zdh, ""))
                    Dim dt As New DataTable
                    oda.Fill(dt)
                    If dt.Rows.Count > 0 Then
                        Dim x As Double = Convert.ToDouble(dt.Rows(0)("X"))
                        Dim y As Double = Convert.ToDouble(dt.Rows(0)("Y"))
                        Dim h As Double = Convert.ToDouble(dt.Rows(0)("High"))
                        Me.E_Point = dt.Rows(0)("Exp_No").ToString
                        Me.终点X = x
                        Me.终点Y = y
                        Me.终点高程 = h
                    End If
                Catch
                End Try
                Try
                    conn.Close()
                Catch
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Keeps the row and database path, then copies column values into the fields. qdh and zdh
        ''' must be read before the Line lookups, because both queries use those node numbers as
        ''' parameters.
        ''' </summary>
        Sub New(ByVal dr As DataRow, ByVal dbSource As String)
            Me.LineRow = dr
            Me.dbSource = dbSource
            Dim conn As New OleDb.OleDbConnection
            ' Cleared when neither provider opens the file, so the column reads still run but the
            ' two Line queries are skipped.
            Dim opened As Boolean = True
            conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
            Try
                conn.Open()
            Catch
                conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
                Try
                    conn.Open()
                Catch
                    ' If neither provider can open dbSource, the columns of dr are still read
                    ' but the line ID lookups are skipped.
                    opened = False
                End Try
            End Try

            ' Columns read without their own Try, such as Gxbh or Type, throw if missing. The
            ' catch below then shows the error and skips every later assignment, so those fields
            ' keep their defaults.
            Try
                _lineCode = dr("Gxbh").ToString
                Me._lineNo = dr("Lno").ToString
                Me.S_Point = dr("S_Point").ToString
                Me.E_Point = dr("E_Point").ToString
                Me._startNodeId = dr("qdh").ToString
                ' S_Deep receives the raw cell value; a conversion failure, for example on DBNull,
                ' is ignored.
                Try
                    Me.S_Deep = dr("S_Deep")
                Catch
                End Try
                Me._endNodeId = dr("zdh").ToString
                Try
                    Me.E_Deep = dr("E_Deep")
                Catch
                End Try
                If opened Then
                ' Finds the Line record that runs from this row's start node to its end node and
                ' keeps its ID as StartLineId.
                Dim sql As String = "select * from Line where qdh = ? and zdh = ?"
                Dim oda As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter(sql, conn)
                oda.SelectCommand.Parameters.AddWithValue("qdh", _startNodeId)
                oda.SelectCommand.Parameters.AddWithValue("zdh", _endNodeId)
                Dim dt As New DataTable
                oda.Fill(dt)
                If dt.Rows.Count > 0 Then
                    Me.StartLineId = dt.Rows(0)("ID")
                End If
                ' The same query with the parameters swapped finds the record for the opposite
                ' direction. For example, with qdh "A1" and zdh "A2" it matches a row with qdh
                ' "A2" and zdh "A1", and stores its ID as EndLineId.
                sql = "select * from Line where qdh = ? and zdh = ?"
                oda = New OleDb.OleDbDataAdapter(sql, conn)
                oda.SelectCommand.Parameters.AddWithValue("qdh", Me._endNodeId)
                oda.SelectCommand.Parameters.AddWithValue("zdh", Me._startNodeId)
                dt = New DataTable
                oda.Fill(dt)
                If dt.Rows.Count > 0 Then
                    Me.EndLineId = dt.Rows(0)("ID")
                End If
                End If
                Me.Type = dr("Type").ToString
                Me.Material = dr("Material").ToString
                Try
                    Me.ServiceLife = dr("ServiceLife")
                Catch
                End Try
                Me.PSize = dr("PSize").ToString
                Try
                    Me.startx = dr("startx")
                Catch
                End Try
                Try
                    Me.starty = dr("starty")
                Catch
                End Try
                Try
                    Me.starth = dr("starth")
                Catch
                End Try
                Try
                    Me.endx = dr("endx")
                Catch
                End Try
                Try
                    Me.endy = dr("endy")
                Catch
                End Try
                Try
                    Me.endh = dr("endh")
                Catch
                End Try
                Me.Address = dr("Address").ToString
                Me.EmbedMode = dr("EmBed").ToString
                Try
                    Me.MDate = dr("MDate")
                Catch
                End Try
                Try
                    Me.SDate = dr("SDate")
                Catch
                End Try
                Me.Belong = dr("Belong").ToString
                Me.SUnit = dr("SUnit").ToString
                Me.[Operator] = dr("Operator").ToString
                Try
                    ' dr("status") is turned into a string for Enum.Parse, so either a member name
                    ' or a numeric string works; a stored 2 becomes "2" and maps to the member
                    ' whose value is 2.
                    Me.status = [Enum].Parse(GetType(statusEnum), dr("status"))
                Catch
                End Try

                ' Assigned to the field directly, so loaded data skips the kV check in the 电压值
                ' setter.
                Me.Voltage = dr("Voltage").ToString
                Try
                    Me.CabNum = dr("CabNum")
                Catch
                End Try
                Try
                    Me.TotalHole = dr("TotalHole")
                Catch
                End Try
                Try
                    Me.UsedHole = dr("UsedHole")
                Catch
                End Try
                ' The PDS column holds the casing size shown by 套管尺寸.
                Me._casingSize = dr("PDS").ToString
                Me.Note = dr("Note").ToString
                Me._coreMaterial = dr("Mat_Cen").ToString
                Try
                    Me.status = [Enum].Parse(GetType(statusEnum), dr("status"))
                Catch
                End Try
                Me.LLong = dr("LLong").ToString
                Me.SType = dr("SType").ToString
                Me.Plan = dr("Plan").ToString
                Me._layoutSpec = dr("HXL").ToString
            Catch ex As Exception
                ' Shows the exception text; the object is still built with whatever fields were
                ' filled before the failure.
                MsgBox(ex.Message)
            End Try
            ' Closed in its own Try, which also covers a connection that was never opened.
            Try
                conn.Close()
            Catch
            End Try
        End Sub
        ''' <summary>
        ''' Sets only the database path, leaving every field at its default and LineRow unset.
        ''' SetQDH and SetZDH can still query Point with this path.
        ''' </summary>
        Sub New(ByVal dbSource As String)
            Me.dbSource = dbSource
        End Sub
    End Class
End Class
