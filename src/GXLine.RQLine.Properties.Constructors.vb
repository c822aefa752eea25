' Exposes a gas pipeline segment's end point, address, pressure, dates, ownership and flag
' attributes as property-grid properties, each read from and written to a backing field. Two
' private helpers look up a point number in the Point table of the Access database at dbSource and
' copy its coordinates, ground elevation and Exp_No into the start or end side of the segment.
' Three constructors cover different cases: one loads an existing segment from a DataRow and finds
' its Line IDs in both directions, one only stores the database path, and one checks and defaults
' a full set of values before writing a new segment through Insert. Every connection first tries
' the ACE 12.0 OLE DB provider and then falls back to Jet 4.0. If both providers fail, the method
' returns silently and nothing further happens.
Imports System.Data.OleDb

Partial Public Class GXLine

    Partial Public Class RQLine


        ''' <summary>
        ''' PropertyOrder fixes the grid position, and the Editor attribute opens GXLine.pEditor for
        ''' editing. The setter stores the value in endx unchanged; the long constructor passes it
        ''' in already rounded to three decimals.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(17)> _
        <System.ComponentModel.Editor(GetType(GXLine.pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.Category("2.位置")> <System.ComponentModel.Description("管线终点纵坐标")> _
        Public Property 终点X As Double
            Get
                Return endx
            End Get
            Set(ByVal value As Double)
                endx = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(18)> _
        <System.ComponentModel.Editor(GetType(GXLine.pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.Category("2.位置")> <System.ComponentModel.Description("管线终点横坐标")> _
        Public Property 终点Y As Double
            Get
                Return endy
            End Get
            Set(ByVal value As Double)
                endy = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(19)> _
        <System.ComponentModel.Editor(GetType(GXLine.pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.Category("2.位置")> <System.ComponentModel.Description("管线终点地面高程")> _
        Public Property 终点高程 As Double
            Get
                Return endh
            End Get
            Set(ByVal value As Double)
                endh = value
            End Set
        End Property
        ''' <summary>
        ''' The long constructor stores "无" only when Address is Nothing. An empty string passes
        ''' that test and is stored as empty.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(20)> _
        <System.ComponentModel.Category("2.位置")> <System.ComponentModel.Description("管线段所在的地址或道路名称。当测区内有道路，但是调查图上和实地都无道路名称时，此项填""无""。")> _
        Public Property 管线段地址 As String
            Get
                Return Address
            End Get
            Set(ByVal value As String)
                Address = value
            End Set
        End Property

        <PropertyOrdering.PropertyOrder(21)> _
        <System.ComponentModel.Category("3.主要属性")> <System.ComponentModel.Description("特殊情况的说明")> _
        Public Property 备注 As String
            Get
                Return Note
            End Get
            Set(ByVal value As String)
                Note = value
            End Set
        End Property
        ''' <summary>
        ''' RQ_Interface is the converter the property grid uses to show and parse this string. The
        ''' long constructor assigns it with no default, so it can stay Nothing.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(22)> _
        <System.ComponentModel.Category("3.主要属性")> <System.ComponentModel.Description("接口方式")> <System.ComponentModel.TypeConverter(GetType(RQ_Interface))> _
        Public Property 接口方式 As String
            Get
                Return [Interface]
            End Get
            Set(ByVal value As String)
                [Interface] = value
            End Set
        End Property
        ''' <summary>
        ''' Backed by the status field. The long constructor writes statusEnum.新建 straight to that
        ''' field, and the DataRow constructor parses the field from the "status" column.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(24)> _
        <System.ComponentModel.Category("3.主要属性")> <System.ComponentModel.Description("0新建、1改建、2扩建、3报废")> _
        Public Property 现状 As statusEnum
            Get
                Return status
            End Get
            Set(ByVal value As statusEnum)
                status = value
            End Set
        End Property
        ''' <summary>
        ''' The long constructor puts "低压" here when the given pressure is Nothing or empty.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(26)> _
        <System.ComponentModel.Category("3.主要属性")> _
        <System.ComponentModel.TypeConverter(GetType(RQ_Pressure))> _
        <System.ComponentModel.Description("燃气管道按压力P大小分为低压、中压和高压")> _
        Public Property 压力 As String
            Get
                Return Pressure
            End Get
            Set(ByVal value As String)
                Pressure = value
            End Set
        End Property
        ''' <summary>
        ''' When the long constructor receives a date equal to Nothing, which is Date.MinValue, it
        ''' stores a fixed default date here instead.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(32)> _
        <System.ComponentModel.Category("4.其他属性")> <System.ComponentModel.Description("埋设日期以管线铺设日期或穿管日期为准，填写年、月、日之间用""/""连接。如：2010/03/10。若月日不清，可用01代替")> _
        Public Property 埋设日期 As Date
            Get
                Return MDate
            End Get
            Set(ByVal value As Date)
                MDate = value
            End Set
        End Property
        ''' <summary>
        ''' The long constructor stores the current time when the given survey date equals
        ''' Date.MinValue.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(33)> _
        <System.ComponentModel.Category("4.其他属性")> <System.ComponentModel.Description("填写年、月、日之间用""/""连接。如：2010/03/10")> _
        Public Property 探测日期 As Date
            Get
                Return SDate
            End Get
            Set(ByVal value As Date)
                SDate = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(34)> _
        <System.ComponentModel.Category("4.其他属性")> <System.ComponentModel.Description("根据登记的权属单位名称填写，若无相关登记信息时填写""无""")> _
        Public Property 权属单位 As String
            Get
                Return Belong
            End Get
            Set(ByVal value As String)
                Belong = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(35)> _
        <System.ComponentModel.Category("4.其他属性")> <System.ComponentModel.Description("根据登记的探测单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        Public Property 探测单位 As String
            Get
                Return SUnit
            End Get
            Set(ByVal value As String)
                SUnit = value
            End Set
        End Property
        <PropertyOrdering.PropertyOrder(36)> _
        <System.ComponentModel.Category("4.其他属性")> <System.ComponentModel.Description("根据登记的运营单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        Public Property 运营单位 As String
            Get
                Return [Operator]
            End Get
            Set(ByVal value As String)
                [Operator] = value
            End Set
        End Property
        ''' <summary>
        ''' DefaultValue(1) only affects how the grid shows and resets the value. It does not
        ''' initialise the field; the long constructor sets DataSourceEnum.探测 explicitly.
        ''' </summary>
        <PropertyOrdering.PropertyOrder(37)> _
        <System.ComponentModel.Category("4.其他属性")> <System.ComponentModel.Description("1探测、2施工图、3竣工图、4推测")> _
        <System.ComponentModel.DefaultValue(1)> _
        Public Property 数据来源 As DataSourceEnum
            Get
                Return DataSource
            End Get
            Set(ByVal value As DataSourceEnum)
                DataSource = value
            End Set
        End Property

        ''' <summary>
        ''' These three flags are stored as the strings "1" or "0" and share the GX_LLong converter.
        ''' The long constructor always sets this one to "0".
        ''' </summary>
        <PropertyOrdering.PropertyOrder(38)> _
        <System.ComponentModel.Category("4.其他属性")> <System.ComponentModel.Description("1长输、0非长输")> _
        <System.ComponentModel.TypeConverter(GetType(GX_LLong))> _
        Public Property 是否长输 As String                   '1长输、0非长输
            Get
                Return LLong
            End Get
            Set(ByVal value As String)
                LLong = value
            End Set
        End Property
        ''' <summary>
        ''' The long constructor always sets this flag to "0".
        ''' </summary>
        <PropertyOrdering.PropertyOrder(39)> _
        <System.ComponentModel.Category("4.其他属性")> <System.ComponentModel.Description("1预埋、0非预埋")> _
        <System.ComponentModel.TypeConverter(GetType(GX_LLong))> _
        Public Property 是否预埋 As String
            Get
                Return SType
            End Get
            Set(ByVal value As String)
                SType = value
            End Set
        End Property
        ''' <summary>
        ''' The long constructor always sets this flag to "1".
        ''' </summary>
        <PropertyOrdering.PropertyOrder(40)> _
        <System.ComponentModel.Category("4.其他属性")> <System.ComponentModel.Description("1按规划、0非规划")> _
        <System.ComponentModel.TypeConverter(GetType(GX_LLong))> _
        Public Property 是否按规划 As String                   '1按规划、0非规划
            Get
                Return Plan
            End Get
            Set(ByVal value As String)
                Plan = value
            End Set
        End Property

        ''' <summary>
        ''' Copies a point's X, Y, High and Exp_No into the start coordinates, start elevation and
        ''' S_Point. The method does nothing when dbSource is Nothing, when neither provider can
        ''' open the file, or when no row matches.
        ''' </summary>
        Private Sub LoadStartPoint(ByVal qdh As String)
            If Me.dbSource IsNot Nothing Then
                ' The ACE provider is tried first. The catch retries the same file with Jet 4.0,
                ' and a second failure leaves the method with nothing loaded.
                Dim Conn As New OleDb.OleDbConnection
                Conn.connectionstring = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + dbSource
                Try
                    Conn.Open()
                Catch
                    Conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + dbSource
                    Try
                        Conn.Open()
                    Catch
                        Exit Sub
                    End Try
                End Try

                Try
                    Dim strSql As String = "select * from Point where dh = ?"
                    Dim da As New OleDb.OleDbDataAdapter(strSql, Conn)
                    ' OleDb binds "?" markers by position, so the parameter name is not used. A
                    ' Nothing point number is sent as an empty string rather than a null value.
                    da.SelectCommand.Parameters.AddWithValue("@dh", If(qdh, String.Empty))
                    Dim dt As New DataTable
                    da.Fill(dt)
                    If dt.Rows.Count > 0 Then
                        Dim x, y, h As Double
                        x = Convert.ToDouble(dt.Rows(0)("X"))
                        y = Convert.ToDouble(dt.Rows(0)("Y"))
                        h = Convert.ToDouble(dt.Rows(0)("High"))
                        Me.S_Point = dt.Rows(0)("Exp_No").ToString

                        Me.起点X = x
                        Me.起点Y = y
                        Me.起点高程 = h
                    End If
                Catch
                End Try
                ' Closing sits in its own Try so that a failed close cannot escape the method.
                Try
                    Conn.close()
                Catch

                End Try
            End If
        End Sub
        ''' <summary>
        ''' Mirrors LoadStartPoint for the end side. It writes Exp_No to E_Point and X, Y, High to
        ''' 终点X, 终点Y and 终点高程, and follows the same rules for a missing path, a failed open, no row
        ''' or a bad value.
        ''' </summary>
        Private Sub SetZDH(ByVal zdh As String)
            If Me.dbSource IsNot Nothing Then
                Dim Conn As New OleDb.OleDbConnection
                Conn.connectionstring = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + dbSource
                Try
                    Conn.Open()
                Catch
                    Conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + dbSource
                    Try
                        Conn.Open()
                    Catch
                        Exit Sub
                    End Try
                End Try

                Try
                    Dim strSql As String = "select * from Point where dh = ?"
                    Dim da As New OleDb.OleDbDataAdapter(strSql, Conn)
                    da.SelectCommand.Parameters.AddWithValue("@dh", If(zdh, String.Empty))
                    Dim dt As New DataTable
                    da.Fill(dt)
                    If dt.Rows.Count > 0 Then
                        Dim x, y, h As Double
                        x = Convert.ToDouble(dt.Rows(0)("X"))
                        y = Convert.ToDouble(dt.Rows(0)("Y"))
                        h = Convert.ToDouble(dt.Rows(0)("High"))
                        Me.E_Point = dt.Rows(0)("Exp_No").ToString

                        Me.终点X = x
                        Me.终点Y = y
                        Me.终点高程 = h
                    End If
                Catch
                End Try
                Try
                    Conn.close()
                Catch

                End Try
            End If
        End Sub

        ''' <summary>
        ''' Builds a segment from an existing row. ProjectRow and dbSource are stored before the
        ''' connection is opened, so if both providers fail the object keeps only those two values.
        ''' </summary>
        Public Sub New(ByVal dr As DataRow, ByVal dbSource As String)
            Me.ProjectRow = dr
            Me.dbSource = dbSource
            Dim Conn As New OleDb.OleDbConnection
            Conn.connectionstring = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
            Try
                Conn.Open()
            Catch
                Conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
                Try
                    Conn.Open()
                Catch
                    Exit Sub
                End Try
            End Try
            Try
                ' Text columns are read with ToString. A missing column throws into the outer
                ' Catch, which skips every later assignment in this block.
                PipeCode = dr("Gxbh").ToString
                LineNo = dr("Lno").ToString
                S_Point = dr("S_Point").ToString
                E_Point = dr("E_Point").ToString
                StartNode = dr("qdh").ToString
                Try
                    ' Numeric and date columns are each wrapped in their own Try. A DBNull value,
                    ' a missing column or a failed conversion then leaves only that field at its
                    ' default and loading continues.
                    S_Deep = dr("S_Deep")
                Catch

                End Try


                EndNode = dr("zdh").ToString
                Try
                    E_Deep = dr("E_Deep")
                Catch

                End Try
                ' Finds the Line row running from StartNode to EndNode and keeps its ID in
                ' FirstRowId. When nothing matches, FirstRowId is left unchanged.
                Dim strsql As String = "select * from Line where qdh = ? and zdh = ?"
                Dim da As New OleDb.OleDbDataAdapter(strsql, Conn)
                da.SelectCommand.Parameters.AddWithValue("@qdh", StartNode)
                da.SelectCommand.Parameters.AddWithValue("@zdh", EndNode)
                Dim dt As New DataTable
                da.Fill(dt)
                If dt.Rows.Count > 0 Then
                    FirstRowId = dt.Rows(0)("ID")
                End If
                ' The same query with the two nodes swapped finds a row stored in the opposite
                ' direction. Its ID goes to EndId.
                strsql = "select * from Line where qdh = ? and zdh = ?"
                da = New OleDb.OleDbDataAdapter(strsql, Conn)
                da.SelectCommand.Parameters.AddWithValue("@qdh", EndNode)
                da.SelectCommand.Parameters.AddWithValue("@zdh", StartNode)
                dt = New DataTable
                da.Fill(dt)
                If dt.Rows.Count > 0 Then
                    EndId = dt.Rows(0)("ID")
                End If


                Type = dr("Type").ToString
                Material = dr("Material").ToString
                Try
                    ServiceLife = dr("ServiceLife")
                Catch

                End Try
                PSize = dr("PSize").ToString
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

                Address = dr("Address").ToString
                Embedding = dr("EmBed").ToString
                Try
                    MDate = dr("MDate")
                Catch

                End Try
                Try
                    SDate = dr("SDate")
                Catch

                End Try
                Belong = dr("Belong").ToString
                SUnit = dr("SUnit").ToString
                [Operator] = dr("Operator").ToString
                Try
                    ' Enum.Parse accepts either a member name or its numeric text. A DBNull or
                    ' unknown value throws, and status keeps its previous value.
                    status = System.Enum.Parse(GetType(statusEnum), dr("status"))
                Catch

                End Try
                Pressure = dr("Pressure").ToString
                Note = dr("Note").ToString
                [Interface] = dr("Interface").ToString
                Try
                    status = System.Enum.Parse(GetType(statusEnum), dr("status"))
                Catch

                End Try
                LLong = dr("LLong").ToString
                SType = dr("SType").ToString
                Plan = dr("Plan").ToString


            Catch ex As Exception
                ' Any failure outside the per-column Try blocks is shown to the user in a message
                ' box. The connection is still closed afterwards.
                MsgBox(ex.Message)
            End Try
            Try
                Conn.close()
            Catch

            End Try
        End Sub

        ''' <summary>
        ''' Stores only the database path and leaves every attribute at its default.
        ''' </summary>
        Public Sub New(ByVal dbSource As String)
            Me.dbSource = dbSource
        End Sub
        ''' <summary>
        ''' Fills in a new segment and inserts it. Construction stops before any database work if
        ''' qdh or zdh is Nothing, if Type is Nothing or empty, or if any X or Y equals Nothing. For
        ''' a Double, Nothing is 0, so a start X of 0 ends construction after the start node and
        ''' depth have been set.
        ''' </summary>
        Public Sub New(ByVal dbSource As String, ByVal Prj_Name As String, ByVal Prj_No As String, ByVal Type As String, ByVal qdh As String, ByVal S_Deep As Double, ByVal startx As Double, ByVal starty As Double, ByVal starth As Double, ByVal zdh As String, ByVal E_Deep As Double, ByVal endx As Double, ByVal endy As Double, ByVal endh As Double, ByVal Material As String, ByVal ServiceLife As Long, ByVal PSize As String, ByVal Address As String, ByVal EmBed As String, ByVal MDate As Date, ByVal SDate As Date, ByVal Belong As String, ByVal SUnit As String, ByVal [Operator] As String, ByVal Pressure As String, ByVal Note As String, ByVal [Interface] As String)
            Me.dbSource = dbSource
            If qdh Is Nothing Then Exit Sub
            Me.StartNode = qdh
            ' Depths are rounded to two decimals and coordinates and elevations to three. For
            ' example, 1.2345 becomes 1.23 and 500123.45678 becomes 500123.457.
            Me.起点埋深 = Math.Round(S_Deep, 2)

            If startx = Nothing Then Exit Sub
            Me.起点X = Math.Round(startx, 3)
            If starty = Nothing Then Exit Sub
            Me.起点Y = Math.Round(starty, 3)
            Me.起点高程 = Math.Round(starth, 3)
            If zdh Is Nothing Then Exit Sub
            Me.EndNode = zdh
            Me.终点埋深 = Math.Round(E_Deep, 2)

            If endx = Nothing Then Exit Sub
            Me.终点X = Math.Round(endx, 3)
            If endy = Nothing Then Exit Sub
            Me.终点Y = Math.Round(endy, 3)
            Me.终点高程 = Math.Round(endh, 3)
            If String.IsNullOrEmpty(Type) Then Exit Sub
            Me.管线类别 = Type

            ' Each empty text value is replaced with a default: "PVC" for material, "600" for
            ' size, "直埋" for burial method and "无" for the owner and unit fields.
            If String.IsNullOrEmpty(Material) = False Then
                Me.材质 = Material
            Else
                Me.材质 = "PVC"
            End If

            ' ServiceLife is copied without any check, so 0 is stored as given.
            Me.使用寿命 = ServiceLife
            If String.IsNullOrEmpty(PSize) = False Then
                Me.管径或断面尺寸 = PSize
            Else : Me.管径或断面尺寸 = "600"
            End If
            If Address IsNot Nothing Then
                Me.管线段地址 = Address
            Else
                Me.管线段地址 = "无"
            End If

            If String.IsNullOrEmpty(EmBed) = False Then
                Me.埋设方式 = EmBed
            Else : Me.埋设方式 = "直埋"
            End If

            ' Comparing with Nothing here means comparing with Date.MinValue. Only that exact
            ' value triggers the fallback.
            If MDate <> Nothing Then
                Me.埋设日期 = MDate
            Else : Me.埋设日期 = New Date(2010, 1, 1)
            End If
            If SDate <> Nothing Then
                Me.探测日期 = SDate
            Else : Me.探测日期 = Now
            End If
            If String.IsNullOrEmpty(Belong) = False Then
                Me.权属单位 = Belong
            Else : Me.权属单位 = "无"
            End If
            If String.IsNullOrEmpty(SUnit) = False Then
                Me.探测单位 = SUnit
            Else : Me.探测单位 = "无"
            End If
            If String.IsNullOrEmpty([Operator]) = False Then
                Me.运营单位 = [Operator]
            Else : Me.运营单位 = "无"
            End If

            ' Writes the field directly, so every segment built here starts as 新建 whatever the
            ' caller passes.
            Me.status = statusEnum.新建
            If String.IsNullOrEmpty(Pressure) = False Then
                Me.压力 = Pressure
            Else : Me.压力 = "低压"

            End If
            ' Note and Interface get no defaults and are stored exactly as passed.
            Me.备注 = Note
            Me.接口方式 = [Interface]
            Me.数据来源 = DataSourceEnum.探测
            Me.是否长输 = "0"
            Me.是否预埋 = "0"
            Me.是否按规划 = "1"

            ' Opens the project database with the same ACE-then-Jet fallback. A second failure
            ' ends construction without inserting anything.
            Dim conn As New OleDb.OleDbConnection
            conn.connectionstring = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + dbSource
            Try
                conn.Open()
            Catch
                conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + dbSource
                Try
                    conn.Open()
                Catch
                    Exit Sub
                End Try
            End Try
            ' The second database is GXSJBZK_SZ.mdb in the gxsystem folder under syspath. If it
            ' cannot be opened, the already-open project connection is closed before returning, so
            ' no connection is left open.
            Dim GXSJBZK_SZpath As String = syspath + "\gxsystem\GXSJBZK_SZ.mdb"
            Dim GXSJBZK_SZ As New OleDb.OleDbConnection
            GXSJBZK_SZ.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + GXSJBZK_SZpath
            Try
                GXSJBZK_SZ.Open()
            Catch
                GXSJBZK_SZ.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + GXSJBZK_SZpath
                Try
                    GXSJBZK_SZ.Open()
                Catch
                    Try
                        conn.Close()
                    Catch

                    End Try
                    Exit Sub
                End Try
            End Try

            ' Insert receives both open connections plus the project name and number. The Finally
            ' block closes both connections even when Insert throws, and the exception still
            ' reaches the caller.
            Try
                Insert(conn, GXSJBZK_SZ, Prj_Name, Prj_No)
            Finally
                Try
                    conn.Close()
                Catch

                End Try
                Try
                    GXSJBZK_SZ.Close()
                Catch

                End Try
            End Try
        End Sub
     
    End Class
End Class
