' Exposes the fields of a pipeline segment (GSLine, nested in GXLine) to a property grid, and
' loads or creates segments against an OLE DB database whose path is kept in dbSource. Each
' property passes straight through to a backing field, grouped and ordered by Category and
' PropertyOrder attributes, with type converters supplying pick lists. Changing the end point
' number looks that point up in the Point table and copies its coordinates and elevation into the
' segment. The DataRow constructor copies columns into fields and finds matching Line rows in both
' directions; the full constructor validates its arguments, fills defaults and hands two open
' connections to Insert. Every connection tries the ACE provider first and falls back to Jet 4.0,
' giving up quietly if neither opens.
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util
Partial Public Class GXLine
    Partial Public Class GSLine


        ''' <summary>
        ''' Writing this property refreshes the end coordinates from the Point table before the
        ''' number itself is stored.
        ''' </summary>
        <CategoryAttribute("1.基本属性"), PropertyOrdering.PropertyOrderAttribute(8), Description("管线终点的预编点号")>
        Public Property 终点预编点号 As String
            Get
                Return EndHoleNo
            End Get
            Set(ByVal Value As String)
                ' SetZDH queries with the incoming value rather than the field, so it can run
                ' first; EndHoleNo is updated afterwards whether or not the lookup found a point
                ' or the database opened.
                SetZDH(Value)
                EndHoleNo = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored as given; rounding to two decimals happens only in the full constructor.
        ''' </summary>
        <CategoryAttribute("1.基本属性"), PropertyOrdering.PropertyOrderAttribute(9), Description("管线终点相对于地表的埋深")>
        Public Property 终点埋深 As Double
            Get
                Return E_Deep
            End Get
            Set(ByVal Value As Double)
                E_Deep = Value
            End Set
        End Property

        ''' <summary>
        ''' The format rules in the description are not checked here; any string, including an empty
        ''' one, is stored.
        ''' </summary>
        <CategoryAttribute("1.基本属性"), PropertyOrdering.PropertyOrderAttribute(10), Description("如果是管道则直接填写管道管径，单位为毫米，壁厚不用测量；如果为断面则表示为：宽X高，单位为毫米，其中""X""为大写的英文X。直埋方式的缆线，不需填写此字段")>
        Public Property 管径或断面尺寸 As String
            Get
                Return PSize
            End Get
            Set(ByVal Value As String)
                PSize = Value
            End Set
        End Property

        ''' <summary>
        ''' EmbedMethodValues supplies the grid's drop-down list, but the setter still accepts any
        ''' string.
        ''' </summary>
        <CategoryAttribute("1.基本属性"), PropertyOrdering.PropertyOrderAttribute(11), Description("可选择的埋设方式有直埋、矩形管沟、圆形管沟、拱形管沟、人防、管块、套管、小管沟（宽度小于1.0米的小管沟）架空、隧道、坚井"), TypeConverterAttribute(GetType(EmbedMethodValues))>
        Public Property 埋设方式 As String
            Get
                Return EmbedMode
            End Get
            Set(ByVal Value As String)
                EmbedMode = Value
            End Set
        End Property

        <CategoryAttribute("1.基本属性"), PropertyOrdering.PropertyOrderAttribute(12), Description("材质都填承压材质"), TypeConverterAttribute(GetType(GX_Material))>
        Public Property 材质 As String
            Get
                Return Material
            End Get
            Set(ByVal Value As String)
                Material = Value
            End Set
        End Property

        <CategoryAttribute("1.基本属性"), PropertyOrdering.PropertyOrderAttribute(13), Description("根据材质填写最长使用年限")>
        Public Property 使用寿命 As Long
            Get
                Return ServiceLife
            End Get
            Set(ByVal Value As Long)
                ServiceLife = Value
            End Set
        End Property

        ''' <summary>
        ''' Per its description X is the vertical coordinate and Y the horizontal one; values pass
        ''' straight to the fields, and pEditor is the grid editor attached to each coordinate.
        ''' </summary>
        <CategoryAttribute("2.位置"), PropertyOrdering.PropertyOrderAttribute(14), Description("管线起始点纵坐标"), EditorAttribute(GetType(pEditor), GetType(UITypeEditor))>
        Public Property 起点X As Double
            Get
                Return startx
            End Get
            Set(value As Double)
                startx = value
            End Set
        End Property

        <CategoryAttribute("2.位置"), PropertyOrdering.PropertyOrderAttribute(15), Description("管线起始点横坐标"), EditorAttribute(GetType(pEditor), GetType(UITypeEditor))>
        Public Property 起点Y As Double
            Get
                Return starty
            End Get
            Set(value As Double)
                starty = value
            End Set
        End Property

        ''' <summary>
        ''' Ground elevation at the start point, kept separate from the burial depth held in S_Deep.
        ''' </summary>
        <CategoryAttribute("2.位置"), PropertyOrdering.PropertyOrderAttribute(16), Description("管线起始点地面高程"), EditorAttribute(GetType(pEditor), GetType(UITypeEditor))>
        Public Property 起点高程 As Double
            Get
                Return starth
            End Get
            Set(value As Double)
                starth = value
            End Set
        End Property

        <CategoryAttribute("2.位置"), PropertyOrdering.PropertyOrderAttribute(17), Description("管线终点纵坐标"), EditorAttribute(GetType(pEditor), GetType(UITypeEditor))>
        Public Property 终点X As Double
            Get
                Return endx
            End Get
            Set(value As Double)
                endx = value
            End Set
        End Property

        <CategoryAttribute("2.位置"), PropertyOrdering.PropertyOrderAttribute(18), Description("管线终点横坐标"), EditorAttribute(GetType(pEditor), GetType(UITypeEditor))>
        Public Property 终点Y As Double
            Get
                Return endy
            End Get
            Set(value As Double)
                endy = value
            End Set
        End Property

        <CategoryAttribute("2.位置"), PropertyOrdering.PropertyOrderAttribute(19), Description("管线终点地面高程"), EditorAttribute(GetType(pEditor), GetType(UITypeEditor))>
        Public Property 终点高程 As Double
            Get
                Return endh
            End Get
            Set(value As Double)
                endh = value
            End Set
        End Property

        <CategoryAttribute("2.位置"), PropertyOrdering.PropertyOrderAttribute(20), Description("管线段所在的地址或道路名称。当测区内有道路，但是调查图上和实地都无道路名称时，此项填""无""。")>
        Public Property 管线段地址 As String
            Get
                Return Address
            End Get
            Set(value As String)
                Address = value
            End Set
        End Property

        <CategoryAttribute("3.主要属性"), PropertyOrdering.PropertyOrderAttribute(21), Description("特殊情况的说明")>
        Public Property 备注 As String
            Get
                Return Note
            End Get
            Set(value As String)
                Note = value
            End Set
        End Property

        <CategoryAttribute("3.主要属性"), PropertyOrdering.PropertyOrderAttribute(22), Description("接口方式"), TypeConverterAttribute(GetType(GS_Interface))>
        Public Property 接口方式 As String
            Get
                Return [Interface]
            End Get
            Set(value As String)
                [Interface] = value
            End Set
        End Property

        ''' <summary>
        ''' With no type converter the grid lists the statusEnum member names; the full constructor
        ''' starts every new segment as 新建.
        ''' </summary>
        <CategoryAttribute("3.主要属性"), PropertyOrdering.PropertyOrderAttribute(24), Description("0新建、1改建、2扩建、3报废")>
        Public Property 现状 As statusEnum
            Get
                Return status
            End Get
            Set(value As statusEnum)
                status = value
            End Set
        End Property

        ''' <summary>
        ''' The slash format in the description concerns how the date is entered and shown; the
        ''' field holds a Date value.
        ''' </summary>
        <CategoryAttribute("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(32), Description("埋设日期以管线铺设日期或穿管日期为准，填写年、月、日之间用""/ ""连接。如：2010/03/10。若月日不清，可用01代替")>
        Public Property 埋设日期 As Date
            Get
                Return MDate
            End Get
            Set(value As Date)
                MDate = value
            End Set
        End Property


        <CategoryAttribute("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(33), Description("填写年、月、日之间用""/ ""连接。如：2010/03/10")>
        Public Property 探测日期 As Date
            Get
                Return SDate
            End Get
            Set(value As Date)
                SDate = value
            End Set
        End Property

        <CategoryAttribute("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(34), Description("根据登记的权属单位名称填写，若无相关登记信息时填写""无""")>
        Public Property 权属单位 As String
            Get
                Return Belong
            End Get
            Set(value As String)
                Belong = value
            End Set
        End Property

        <CategoryAttribute("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(35), Description("根据登记的探测单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")>
        Public Property 探测单位 As String
            Get
                Return SUnit
            End Get
            Set(value As String)
                SUnit = value
            End Set
        End Property

        <CategoryAttribute("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(36), Description("根据登记的运营单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")>
        Public Property 运营单位 As String
            Get
                Return [Operator]
            End Get
            Set(value As String)
                [Operator] = value
            End Set
        End Property

        ''' <summary>
        ''' The full constructor sets this to 探测; the DataRow constructor parses it from the
        ''' DataSource column.
        ''' </summary>
        <CategoryAttribute("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(37), Description("1探测、2施工图、3竣工图、4推测"), DefaultValueAttribute(1)>
        Public Property 数据来源 As DataSourceEnum
            Get
                Return DataSource
            End Get
            Set(value As DataSourceEnum)
                DataSource = value
            End Set
        End Property

        ''' <summary>
        ''' The three yes/no flags here are kept as the strings "1" or "0", with converters
        ''' supplying the choices; the full constructor defaults them to 0, 0 and 1.
        ''' </summary>
        <CategoryAttribute("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(38), Description("1长输、0非长输"), TypeConverterAttribute(GetType(GX_LLong))>
        Public Property 是否长输 As String
            Get
                Return LLong
            End Get
            Set(value As String)
                LLong = value
            End Set
        End Property

        <CategoryAttribute("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(39), Description("1预埋、0非预埋"), TypeConverterAttribute(GetType(GX_SType))>
        Public Property 是否预埋 As String
            Get
                Return SType
            End Get
            Set(value As String)
                SType = value
            End Set
        End Property

        <CategoryAttribute("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(40), Description("1按规划、0非规划"), TypeConverterAttribute(GetType(GX_Plan))>
        Public Property 是否按规划 As String
            Get
                Return Plan
            End Get
            Set(value As String)
                Plan = value
            End Set
        End Property

        ''' <summary>
        ''' Looks up a start point number in the Point table and, on a match, copies its Exp_No into
        ''' S_Point and its X, Y and High into the start coordinates and elevation.
        ''' </summary>
        Private Sub SetQDH(ByVal qdh As String)
            ' With no database path nothing is looked up and the start values stay as they were.
            If dbSource IsNot Nothing Then
                Dim conn As New OleDbConnection
                ' The ACE provider is tried first; if Open throws, Jet 4.0 is tried, and if that
                ' also fails the method returns with nothing changed.
                conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
                Try
                    conn.Open()
                Catch
                    conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
                    Try
                        conn.Open()
                    Catch
                        Exit Sub
                    End Try
                End Try
                Try


                    ' OLE DB binds ? markers by position, so the parameter name is only a label.
                    Dim strSql As String = "select * from Point where dh = ?"
                    Dim oleDa As New OleDbDataAdapter(strSql, conn)
                    ' A Nothing value would leave the parameter without a value, so it is replaced
                    ' by an empty string, which matches only points whose dh is empty.
                    oleDa.SelectCommand.Parameters.AddWithValue("@dh", If(qdh, String.Empty))
                    Dim dataT As New System.Data.DataTable
                    oleDa.Fill(dataT)
                    If dataT.Rows.Count > 0 Then
                        Dim xv, yv, highv As Double
                        xv = Convert.ToDouble(dataT.Rows(0)("X"))
                        yv = Convert.ToDouble(dataT.Rows(0)("Y"))
                        highv = Convert.ToDouble(dataT.Rows(0)("High"))
                        ' S_Point is written before the coordinates, so it is set only when all
                        ' three values converted.
                        S_Point = dataT.Rows(0)("Exp_No").ToString()

                        起点X = xv
                        起点Y = yv
                        起点高程 = highv
                    End If
                Catch
                End Try
                ' Close errors are ignored; the lookup result is already stored by this point.
                Try
                    conn.Close()
                Catch
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Mirror of SetQDH for the end point, filling E_Point, end X, end Y and end elevation; it
        ''' is run from the 终点预编点号 setter.
        ''' </summary>
        Private Sub SetZDH(ByVal zdh As String)
            If dbSource IsNot Nothing Then
                Dim conn As New OleDbConnection
                conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
                Try
                    conn.Open()
                Catch
                    conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
                    Try
                        conn.Open()
                    Catch
                        Exit Sub
                    End Try
                End Try
                Try


                    Dim strSql As String = "select * from Point where dh = ?"
                    Dim oleDa As New OleDbDataAdapter(strSql, conn)
                    ' A Nothing number becomes an empty string so the positional parameter always
                    ' has a value.
                    oleDa.SelectCommand.Parameters.AddWithValue("@dh", If(zdh, String.Empty))
                    Dim dataT As New System.Data.DataTable
                    oleDa.Fill(dataT)
                    ' First match only; any conversion failure leaves E_Point and the end
                    ' coordinates untouched.
                    If dataT.Rows.Count > 0 Then
                        Dim xv, yv, highv As Double
                        xv = Convert.ToDouble(dataT.Rows(0)("X"))
                        yv = Convert.ToDouble(dataT.Rows(0)("Y"))
                        highv = Convert.ToDouble(dataT.Rows(0)("High"))
                        E_Point = dataT.Rows(0)("Exp_No").ToString()

                        终点X = xv
                        终点Y = yv
                        终点高程 = highv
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
        ''' Builds a segment from an existing record, keeping the row in DataRecord and copying its
        ''' columns into fields directly rather than through the properties, so no Point lookups are
        ''' triggered.
        ''' </summary>
        Public Sub New(ByVal dr As DataRow, ByVal dbSource As String)
            Me.DataRecord = dr
            Me.dbSource = dbSource
            ' The connection is needed only for the two Line lookups below, yet if it cannot be
            ' opened the constructor returns here and none of the row's columns are copied.
            Dim conn As New OleDbConnection
            conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
            Try
                conn.Open()
            Catch
                conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
                Try
                    conn.Open()
                Catch
                    Exit Sub
                End Try
            End Try

            Try


                ' String columns go through ToString, so DBNull becomes an empty string; a missing
                ' column throws and is caught by the outer handler.
                GxCode = dr("Gxbh").ToString()
                LineNo = dr("Lno").ToString()
                S_Point = dr("S_Point").ToString()
                E_Point = dr("E_Point").ToString()
                StartHoleNo = dr("qdh").ToString()
                Try
                    ' Numeric and date columns are each wrapped in their own Try, so a DBNull or
                    ' unconvertible value leaves that one field at its prior value and loading
                    ' continues.
                    S_Deep = CType(dr("S_Deep"), Double)
                Catch
                End Try

                EndHoleNo = dr("zdh").ToString()
                Try
                    E_Deep = CType(dr("E_Deep"), Double)
                Catch
                End Try


                Dim strSql As String
                ' Finds the Line record running from the start number to the end number; its ID
                ' goes to FirstRecordId. With no match the field is left unchanged.
                strSql = "select * from Line where qdh = ? and zdh = ?"
                Dim oleDa As New OleDbDataAdapter(strSql, conn)
                ' Parameters are positional, so qdh must be added before zdh.
                oleDa.SelectCommand.Parameters.AddWithValue("@qdh", StartHoleNo)
                oleDa.SelectCommand.Parameters.AddWithValue("@zdh", EndHoleNo)
                Dim dataT As New System.Data.DataTable
                oleDa.Fill(dataT)
                If dataT.Rows.Count > 0 Then
                    FirstRecordId = CType(dataT.Rows(0)("ID"), Long)

                End If

                ' The same query with the numbers swapped finds a record in the opposite
                ' direction: for a segment from A to B, a row with qdh B and zdh A supplies
                ' EndLineId.
                strSql = "select * from Line where qdh = ? and zdh = ?"
                oleDa = New OleDbDataAdapter(strSql, conn)
                oleDa.SelectCommand.Parameters.AddWithValue("@qdh", EndHoleNo)
                oleDa.SelectCommand.Parameters.AddWithValue("@zdh", StartHoleNo)
                dataT = New System.Data.DataTable
                oleDa.Fill(dataT)
                If dataT.Rows.Count > 0 Then
                    EndLineId = CType(dataT.Rows(0)("ID"), Long)

                End If
                Type = dr("Type").ToString()
                Material = dr("Material").ToString()
                Try
                    ServiceLife = CType(dr("ServiceLife"), Long)
                Catch
                End Try
                PSize = dr("PSize").ToString()
                Try
                    startx = CType(dr("startx"), Double)
                Catch
                End Try
                Try
                    starty = CType(dr("starty"), Double)
                Catch
                End Try
                Try
                    starth = CType(dr("starth"), Double)
                Catch
                End Try
                Try
                    endx = CType(dr("endx"), Double)
                Catch
                End Try
                Try
                    endy = CType(dr("endy"), Double)
                Catch
                End Try
                Try
                    endh = CType(dr("endh"), Double)
                Catch
                End Try

                Address = dr("Address").ToString()
                EmbedMode = dr("EmBed").ToString()
                Try
                    MDate = CType(dr("MDate"), Date)
                Catch
                End Try

                Try
                    SDate = CType(dr("SDate"), Date)
                Catch
                End Try

                Belong = dr("Belong").ToString()
                SUnit = dr("SUnit").ToString()
                [Operator] = dr("Operator").ToString()
                Try
                    ' The status column is read as text and parsed either by member name or as a
                    ' numeric string such as "0"; DBNull or an unknown name throws and status
                    ' keeps its prior value. DataSource below is handled the same way.
                    status = System.Enum.Parse(GetType(statusEnum), CType(dr("status"), String))
                Catch
                End Try


                Note = dr("Note").ToString()
                [Interface] = dr("Interface").ToString()
                Try
                    DataSource = System.Enum.Parse(GetType(DataSourceEnum), CType(dr("DataSource"), String))
                Catch
                End Try

                LLong = dr("LLong").ToString()
                SType = dr("SType").ToString()
                Plan = dr("Plan").ToString()
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            Try
                conn.Close()
            Catch

            End Try

        End Sub

        ''' <summary>
        ''' Stores only the database path; with it set, later writes to 终点预编点号 can look up end point
        ''' data.
        ''' </summary>
        Public Sub New(ByVal dbSource As String)
            Me.dbSource = dbSource
        End Sub

        ''' <summary>
        ''' Creates a new segment from explicit values, applies defaults for blank ones and writes
        ''' it through Insert using the project database and the standard database under syspath.
        ''' </summary>
        Public Sub New(ByVal dbSource As String, Prj_Name As String, ByVal Prj_No As String, ByVal Type As String,
                       ByVal qdh As String, ByVal S_Deep As Double, ByVal startx As Double, ByVal starty As Double,
                       ByVal starth As Double, ByVal zdh As String, ByVal E_Deep As Double, ByVal endx As Double,
                       ByVal endy As Double, ByVal endh As Double, ByVal Material As String, ByVal ServiceLife As Long,
                       ByVal PSize As String, ByVal Address As String, ByVal EmBed As String, ByVal MDate As Date,
                       ByVal SDate As Date, ByVal Belong As String, ByVal SUnit As String, ByVal [Operator] As String,
                       ByVal Note As String, ByVal [Interface] As String)
            Dim conn, conn1 As OleDbConnection
            Dim sqlstr1 As String
            Me.dbSource = dbSource
            ' The required values are checked one inside another; the first missing one stops the
            ' constructor, leaving the fields set so far in place and skipping the insert.
            If qdh IsNot Nothing Then
                Me.StartHoleNo = qdh
                起点埋深 = Math.Round(S_Deep, 2)
                ' For a Double, Nothing is 0, so a coordinate of exactly 0 counts as missing and
                ' ends construction here.
                If startx <> Nothing Then
                    起点X = Math.Round(startx, 3)
                    If starty <> Nothing Then
                        起点Y = Math.Round(starty, 3)
                        起点高程 = Math.Round(starth, 3)
                        If zdh IsNot Nothing Then
                            ' Assigned to the field, not to 终点预编点号, so SetZDH is not run and the
                            ' end coordinates come from the arguments.
                            Me.EndHoleNo = zdh
                            终点埋深 = Math.Round(E_Deep, 2)
                            If endx <> Nothing Then
                                终点X = Math.Round(endx, 3)
                                If endy <> Nothing Then
                                    终点Y = Math.Round(endy, 3)
                                    终点高程 = Math.Round(endh, 3)
                                    ' 管线类别 is assigned only when Type is neither Nothing nor
                                    ' empty; everything after, including the insert, depends on
                                    ' it.
                                    If String.IsNullOrEmpty(Type) = False Then
                                        管线类别 = Type
                                        ' Blank optional text values get defaults: PVC for
                                        ' material, 600 for size, 直埋 for embedding and 无 for the
                                        ' unit fields.
                                        If String.IsNullOrEmpty(Material) = False Then
                                            材质 = Material
                                        Else
                                            材质 = "PVC"
                                        End If

                                        使用寿命 = ServiceLife
                                        If String.IsNullOrEmpty(PSize) = False Then
                                            管径或断面尺寸 = PSize
                                        Else
                                            管径或断面尺寸 = "600"
                                        End If
                                        ' Only Nothing triggers the 无 default here; an empty
                                        ' address is stored as empty.
                                        If Address IsNot Nothing Then
                                            管线段地址 = Address
                                        Else
                                            管线段地址 = "无"
                                        End If
                                        If String.IsNullOrEmpty(EmBed) = False Then
                                            埋设方式 = EmBed
                                        Else
                                            埋设方式 = "直埋"
                                        End If
                                        ' Nothing for a Date is its minimum value, so an unset
                                        ' burial date gets a fixed default and an unset survey
                                        ' date becomes the current time.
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
                                        If String.IsNullOrEmpty(Belong) = False Then
                                            权属单位 = Belong
                                        Else
                                            权属单位 = "无"
                                        End If
                                        If String.IsNullOrEmpty(SUnit) = False Then
                                            探测单位 = SUnit
                                        Else
                                            探测单位 = "无"
                                        End If
                                        If String.IsNullOrEmpty([Operator]) = False Then
                                            运营单位 = [Operator]
                                        Else
                                            运营单位 = "无"
                                        End If
                                        ' These values are fixed for every new segment; Note and
                                        ' Interface are copied even when Nothing.
                                        Me.status = statusEnum.新建
                                        备注 = Note
                                        接口方式 = [Interface]
                                        数据来源 = DataSourceEnum.探测
                                        是否长输 = "0"
                                        是否预埋 = "0"
                                        是否按规划 = "1"

                                        ' Opens the project database; if neither provider works
                                        ' the constructor returns without inserting, although all
                                        ' fields are already set.
                                        conn = New OleDbConnection
                                        conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
                                        Try
                                            conn.Open()
                                        Catch
                                            conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
                                            Try
                                                conn.Open()
                                            Catch
                                                Exit Sub
                                            End Try
                                        End Try

                                        ' The second database lives in the gxsystem folder under
                                        ' syspath.
                                        sqlstr1 = syspath & "\gxsystem\GXSJBZK_SZ.mdb"
                                        conn1 = New OleDbConnection
                                        conn1.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sqlstr1
                                        Try
                                            conn1.Open()
                                        Catch
                                            conn1.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sqlstr1
                                            Try
                                                conn1.Open()
                                            Catch
                                                ' The already-open project connection is closed
                                                ' before leaving, so it is not left open when the
                                                ' standard database cannot be reached.
                                                Try
                                                    conn.Close()
                                                Catch
                                                End Try
                                                Exit Sub
                                            End Try
                                        End Try

                                        ' Insert receives both open connections together with the
                                        ' project name and number, which are used nowhere else in
                                        ' this constructor.
                                        Insert(conn, conn1, Prj_Name, Prj_No)

                                        ' Close failures are ignored for both connections.
                                        Try
                                            conn.Close()
                                        Catch

                                        End Try
                                        Try
                                            conn1.Close()
                                        Catch

                                        End Try
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        End Sub

    End Class
End Class
