' Builds GYLine objects from an Access database through OLE DB and, for new lines, prepares a
' record and hands it to Insert. SetQDH and SetZDH look up a point by its dh key in the Point
' table and copy its X, Y, High and Exp_No into the start-side or end-side fields. The DataRow
' constructor copies the row's columns into the object and looks up the IDs of Line rows running
' in each direction between qdh and zdh. The long parameter constructor checks and rounds its
' arguments, fills defaults, then opens the project database and a library database and passes
' both connections to Insert. Every database access tries the ACE provider first and falls back to
' Jet, returning quietly if neither opens.
Partial Public Class GXLine
      Partial Public Class GYLine


#Region "属性"

#Region "标记"

#End Region

#Region "点号"

#End Region

#Region "对象编号"

#End Region

#Region "属性"

#Region "管道"


#End Region

#Region "管道材料"

#End Region

#Region "起点坐标"

#End Region
#Region "终点坐标"

#End Region

#Region "其他"

#End Region

#End Region

#End Region

        ''' <summary>
        ''' Does nothing when dbSource is Nothing; when no Point row matches qdh, the start fields
        ''' keep their previous values.
        ''' </summary>
        Private Sub SetQDH(ByVal qdh As String)
            If Not dbSource Is Nothing Then
                Dim cn As New OleDb.OleDbConnection
                ' The Jet fallback covers machines without the ACE provider; if both opens fail
                ' the method returns with no lookup.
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
                Try
                    Dim str As String = "select * from Point where dh = ?"
                    Dim da As New OleDb.OleDbDataAdapter(str, cn)
                    ' OLE DB binds ? placeholders by position, so the "@dh" name is ignored and
                    ' only the order of AddWithValue calls matters.
                    da.SelectCommand.Parameters.AddWithValue("@dh", qdh)
                    Dim dt As New DataTable
                    da.Fill(dt)
                    If dt.Rows.Count > 0 Then
                        Dim x As Double
                        Dim y As Double
                        Dim h As Double
                        ' All three values are converted into locals before any field is written,
                        ' so a null or non-numeric X, Y or High throws into the empty Catch and
                        ' leaves every start field unchanged.
                        x = Convert.ToDouble(dt.Rows(0)("X"))
                        y = Convert.ToDouble(dt.Rows(0)("Y"))
                        h = Convert.ToDouble(dt.Rows(0)("High"))
                        S_Point = dt.Rows(0)("Exp_No").ToString
                        起点X = x
                        起点Y = y
                        起点高程 = h
                    End If
                Catch

                End Try
                ' Close is attempted whether or not the query succeeded, and any error from it is
                ' ignored.
                Try
                    cn.Close()
                Catch
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Same steps as SetQDH, but the matched point fills E_Point and the end-side coordinate
        ''' and elevation fields.
        ''' </summary>
        Private Sub SetZDH(ByVal zdh As String)
            If Not dbSource Is Nothing Then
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
                Try
                    Dim str As String = "select * from Point where dh = ?"
                    Dim da As New OleDb.OleDbDataAdapter(str, cn)
                    da.SelectCommand.Parameters.AddWithValue("@dh", zdh)
                    Dim dt As New DataTable
                    da.Fill(dt)
                    If dt.Rows.Count > 0 Then
                        Dim x As Double
                        Dim y As Double
                        Dim h As Double
                        x = Convert.ToDouble(dt.Rows(0)("X"))
                        y = Convert.ToDouble(dt.Rows(0)("Y"))
                        h = Convert.ToDouble(dt.Rows(0)("High"))
                        E_Point = dt.Rows(0)("Exp_No").ToString
                        终点X = x
                        终点Y = y
                        终点高程 = h
                    End If
                Catch

                End Try
                Try
                    cn.Close()
                Catch
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Loads an existing line from a DataRow, keeping the row in Row and dbSource for later
        ''' lookups.
        ''' </summary>
        Sub New(ByVal dr As DataRow, ByVal dbSource As String)

            Me.Row = dr
            Me.dbSource = dbSource
            ' The connection is opened before any column is read; if both providers fail, the
            ' constructor exits with only Row and dbSource set.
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
            Try
                ' Text columns use ToString, so DBNull becomes an empty string; numeric and date
                ' columns each have their own Try, so a null value leaves that field at its
                ' default without stopping the rest.
                _lineCode = dr.Item("Gxbh").ToString
                _lineNo = dr.Item("Lno").ToString
                S_Point = dr.Item("S_Point").ToString
                E_Point = dr.Item("E_Point").ToString
                _startNodeId = dr.Item("qdh").ToString
                Try
                    S_Deep = CDbl(dr.Item("S_Deep"))
                Catch
                End Try
                _endNodeId = dr.Item("zdh").ToString
                Try
                    E_Deep = CDbl(dr.Item("E_Deep"))
                Catch
                End Try
                ' Finds the Line row whose direction matches this row (qdh to zdh) and keeps its
                ' ID in _firstRecordId; with no match the field keeps its prior value.
                Dim str As String = "select * from Line where qdh = ? and zdh = ?"
                Dim da As New OleDb.OleDbDataAdapter(str, cn)
                da.SelectCommand.Parameters.AddWithValue("@qdh", _startNodeId)
                da.SelectCommand.Parameters.AddWithValue("@zdh", _endNodeId)
                Dim dt As New DataTable
                da.Fill(dt)
                If dt.Rows.Count > 0 Then
                    _firstRecordId = CLng(dt.Rows(0)("ID"))
                End If
                ' Same query with the parameters swapped, to find the reverse row: for qdh "A" and
                ' zdh "B", the first query matches qdh=A, zdh=B and this one matches qdh=B, zdh=A.
                str = "select * from Line where qdh = ? and zdh = ?"
                da = New OleDb.OleDbDataAdapter(str, cn)
                da.SelectCommand.Parameters.AddWithValue("@qdh", _endNodeId)
                da.SelectCommand.Parameters.AddWithValue("@zdh", _startNodeId)
                dt = New DataTable
                da.Fill(dt)
                If dt.Rows.Count > 0 Then
                    _endRecordId = CLng(dt.Rows(0)("ID"))
                End If

                Type = dr.Item("Type").ToString

                Material = dr.Item("Material").ToString
                Try
                    ServiceLife = CLng(dr.Item("ServiceLife"))
                Catch
                End Try

                PSize = dr.Item("PSize").ToString

                '起点坐标
                Try
                    startx = CDbl(dr.Item("startx"))
                Catch
                End Try
                Try
                    starty = CDbl(dr.Item("starty"))
                Catch
                End Try
                Try
                    starth = CDbl(dr.Item("starth"))
                Catch
                End Try
                '终点坐标
                Try
                    endx = CDbl(dr.Item("endx"))
                Catch
                End Try
                Try
                    endy = CDbl(dr.Item("endy"))
                Catch
                End Try
                Try
                    endh = CDbl(dr.Item("endh"))
                Catch
                End Try

                Address = dr.Item("Address").ToString

                EmbedMode = dr.Item("EmBed").ToString

                Try
                    MDate = CDate(dr.Item("MDate"))
                Catch
                End Try

                Try
                    SDate = CDate(dr.Item("SDate"))
                Catch
                End Try

                Belong = dr.Item("Belong").ToString

                SUnit = dr.Item("SUnit").ToString

                [Operator] = dr.Item("Operator").ToString

                Try
                    ' The status column text is parsed against statusEnum names; if parsing fails,
                    ' status keeps its prior value.
                    status = CInt([Enum].Parse(GetType(statusEnum), dr.Item("status")))
                Catch
                End Try

                Pressure = dr.Item("Pressure").ToString

                Note = dr.Item("Note").ToString

                Try
                    status = CInt([Enum].Parse(GetType(statusEnum), dr.Item("status")))
                Catch
                End Try


                ' These reads come last, so a missing column or other error in any unguarded read
                ' above skips them and goes straight to the Catch.
                LLong = dr.Item("LLong").ToString
                SType = dr.Item("SType").ToString
                Plan = dr.Item("Plan").ToString



            Catch ex As Exception
                ' The error is shown to the user rather than raised, so the caller receives a
                ' partly filled object and the connection is still closed below.
                MsgBox(ex.Message)
            End Try
            Try
                cn.Close()
            Catch
            End Try

        End Sub
        ''' <summary>
        ''' Sets only dbSource; every other field keeps its type default.
        ''' </summary>
        Sub New(ByVal dbSource As String)
            Me.dbSource = dbSource
        End Sub
        ''' <summary>
        ''' Creates a new line from explicit values; Prj_Name and Prj_No are not stored on the
        ''' object and are only passed to Insert.
        ''' </summary>
        Sub New(ByVal dbSource As String, ByVal Prj_Name As String, ByVal Prj_No As String, ByVal Type As String, ByVal qdh As String, ByVal S_Deep As Double, ByVal startx As Double, ByVal starty As Double, ByVal starth As Double, ByVal zdh As String, ByVal E_Deep As Double, ByVal endx As Double, ByVal endy As Double, ByVal endh As Double, ByVal Material As String, ByVal ServiceLife As Long, ByVal PSize As String, ByVal Address As String, ByVal EmBed As String, ByVal MDate As Date, ByVal SDate As Date, ByVal Belong As String, ByVal SUnit As String, ByVal [Operator] As String, ByVal Pressure As String, ByVal Note As String)

            Me.dbSource = dbSource
            ' Required values are checked in order and the first failure exits with the earlier
            ' fields already set and nothing written to the database; for example, startx = 0
            ' leaves 起点埋深 set but no coordinates.
            If qdh Is Nothing Then Exit Sub
            Me._startNodeId = qdh

            起点埋深 = System.Math.Round(S_Deep, 2)
            ' A zero coordinate counts as missing. Depths round to 2 decimals and coordinates to 3
            ' using Math.Round's default to-even rule, so 1.23456 becomes 1.23 and 512345.67891
            ' becomes 512345.679.
            If startx = 0 Then Exit Sub
            起点X = System.Math.Round(startx, 3)
            If starty = 0 Then Exit Sub
            起点Y = System.Math.Round(starty, 3)
            起点高程 = System.Math.Round(starth, 3)

            If zdh Is Nothing Then Exit Sub
            Me._endNodeId = zdh

            终点埋深 = System.Math.Round(E_Deep, 2)
            If endx = 0 Then Exit Sub
            终点X = System.Math.Round(endx, 3)
            If endy = 0 Then Exit Sub
            终点Y = System.Math.Round(endy, 3)
            终点高程 = System.Math.Round(endh, 3)
            ' An empty Type exits before any defaults are applied or any connection is opened.
            If String.IsNullOrEmpty(Type) Then Exit Sub
            管线类别 = Type


            ' Each optional text argument that is null or empty is replaced by a fixed default
            ' string, so the record is never inserted with those fields blank.
            If Not String.IsNullOrEmpty(Material) Then
                材质 = Material

            Else
                材质 = "PVC"
            End If
            使用寿命 = ServiceLife

            If Not String.IsNullOrEmpty(PSize) Then
                管径或断面尺寸 = PSize
            Else
                管径或断面尺寸 = "600"
            End If

            ' Only Nothing is tested here, so an empty Address is kept as an empty string instead
            ' of taking the default.
            If Not Address Is Nothing Then
                管线段地址 = Address
            Else
                管线段地址 = "无"
            End If

            If Not String.IsNullOrEmpty(EmBed) Then
                埋设方式 = EmBed
            Else
                埋设方式 = "直埋"
            End If
            ' Date is a value type, so comparing it to Nothing tests for the default
            ' Date.MinValue; only an unset date is replaced with the fixed default.
            If Not MDate = Nothing Then
                埋设日期 = MDate
            Else
                埋设日期 = New Date(2010, 1, 1)
            End If

            ' An unset survey date falls back to the current date and time.
            If Not SDate = Nothing Then
                探测日期 = SDate
            Else
                探测日期 = Date.Now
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
            ' Status, data source and the three flag strings are fixed for every new record,
            ' whatever the arguments.
            status = statusEnum.新建

            If Not String.IsNullOrEmpty(Pressure) Then
                压力 = Pressure
            Else
                压力 = "低压"
            End If

            备注 = Note
            数据来源 = DataSourceEnum.探测
            是否长输 = "0"
            是否预埋 = "0"
            是否按规划 = "1"

            ' The database is opened only after every check has passed.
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

            ' The second connection targets a library database under syspath and is opened with
            ' the same provider fallback.
            Dim gylibpath As String = syspath & "\gxsystem\GXSJBZK_SZ.mdb"
            Dim cn2 As New OleDb.OleDbConnection
            cn2.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & gylibpath
            Try
                cn2.Open()
            Catch
                cn2.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & gylibpath
                Try
                    cn2.Open()
                Catch
                    ' The project connection is already open at this point, so it is closed before
                    ' returning when the library database cannot be opened.
                    cn.Close()
                    Exit Sub
                End Try
            End Try

            ' The Finally closes both connections even if Insert throws; with no Catch here, that
            ' exception still reaches the caller of the constructor.
            Try
                Insert(cn, cn2, Prj_Name, Prj_No)
            Finally
                Try
                    cn.Close()
                Catch
                End Try
                Try
                    cn2.Close()
                Catch
                End Try
            End Try

        End Sub


    End Class
End Class
