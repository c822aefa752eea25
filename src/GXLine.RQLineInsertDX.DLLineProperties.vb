' Builds and runs an INSERT that stores one line segment in the Line table, then reads the new row
' back so later calls can reuse the row and its ID. DeleteLine deletes rows by those IDs. RQLine
' also holds enums and fixed value lists that feed property-grid dropdowns. DLLine exposes its
' fields as ordered, categorized properties with Chinese display names. Setting its start or end
' point number looks that point up in the Point table of the database at dbSource and fills the
' coordinates, ground height and feature point number. InsertDX reads everything straight from
' instance fields, so those fields must be set before it is called.
Imports System.Data.OleDb
Imports System.ComponentModel
Imports PipelineTools.PropertyOrdering
Imports System.Text

Partial Public Class GXLine
    Partial Public Class RQLine
        'id1,id2 表示所属点的ID，若管线段为点与点的连线形态，则id1,id2代表所连点；若表现为路线信息，则不具标。

        Public Enum statusEnum
            新建
            改建
            扩建
            报废
        End Enum
        ''' <summary>
        ''' Members start at 1, so a value of 0 matches no member and its ToString gives "0" instead
        ''' of a name.
        ''' </summary>
        Public Enum DataSourceEnum
            探测 = 1
            施工图 = 2
            竣工图 = 3
            推测 = 4
        End Enum

        '将线信息添加到线库中，前提是界面已建好，将图上信息采集到界面上，程序触发将数据添加入库并建立坐标关系表
        '插入某一点时，需在Z_T 含有字段act_position,act_x,act_y
        'Sel_DL_Gxcode.Cgxcode 获取GXS 获取种类代码。
        'qdh:起点预编点号、zdh:效点点号
        'Id1 id2 表示所属点的ID，若管线段为点与点的连线形态，则id1,id2代表所连点；若表现为路线信息点，则不具标。
        Public Sub InsertDX(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String, ByVal lx As String)
            ' conn1 must be open on the database holding the Line table, and conn2 on the one
            ' holding the gxbm code table. lx is the flow direction: "+" or "-" is stored as
            ' given, and any other value is replaced by a direction computed from the coordinates.
            Dim sql As String
            Dim dbco As OleDbCommand
            Dim dadp As OleDbDataAdapter
            Dim dbtable As DataTable
            ' dbstr1 collects the SQL value literals and dbstr2 the bracketed column names. Both
            ' are appended in lockstep so the n-th value lines up with the n-th column. Each entry
            ' ends with a comma that is trimmed once all fields are in.
            Dim dbstr1, dbstr2 As New StringBuilder '插入的字段,插入的值

            Dim constr As String
            ' SqlText doubles every single quote so the text stays one quoted literal, for example
            ' a'b becomes 'a''b'.
            dbstr1.Append("'" + SqlText(Prj_Name) + "',")
            dbstr2.Append("[Prj_Name],")
            dbstr1.Append("'" + SqlText(Prj_No) + "',")
            dbstr2.Append("[Prj_No],")

            dbstr1.Append("'" + SqlText([Type]) + "',")
            dbstr2.Append("[Type],")

            ' ZType gets whatever Getdalei derives from Type, quoted like the other text fields.
            constr = Getdalei([Type])
            dbstr1.Append("'" + SqlText(constr) + "',")
            dbstr2.Append("[ZType],")

            dbstr1.Append("'" + SqlText(StartNode) + "',")
            dbstr2.Append("[qdh],")

            ' Numeric fields go through SqlNumber and are written without quotes, unlike the text
            ' fields around them.
            dbstr1.Append(SqlNumber(S_Deep) & ",")
            dbstr2.Append("[S_Deep],")

            dbstr1.Append("'" + SqlText(EndNode) + "',")
            dbstr2.Append("[zdh],")

            dbstr1.Append(SqlNumber(E_Deep) & ",")
            dbstr2.Append("[E_Deep],")

            dbstr1.Append("'" + SqlText(PSize) + "',")
            dbstr2.Append("[PSize],")

            dbstr1.Append("'" + SqlText(Embedding) + "',")
            dbstr2.Append("[EmBed],")

            dbstr1.Append("'" + SqlText(Material) + "',")
            dbstr2.Append("[Material],")

            ' ServiceLife is appended as its plain number text without quotes, so 30 becomes
            ' "30,".
            dbstr1.Append(ServiceLife & ",")
            dbstr2.Append("[ServiceLife],")

            dbstr1.Append(SqlNumber(startx) & ",")
            dbstr2.Append("[startx],")

            dbstr1.Append(SqlNumber(starty) & ",")
            dbstr2.Append("[starty],")

            dbstr1.Append(SqlNumber(starth) & ",")
            dbstr2.Append("[starth],")

            dbstr1.Append(SqlNumber(endx) & ",")
            dbstr2.Append("[endx],")

            dbstr1.Append(SqlNumber(endy) & ",")
            dbstr2.Append("[endy],")

            dbstr1.Append(SqlNumber(endh) & ",")
            dbstr2.Append("[endh],")

            dbstr1.Append("'" + SqlText(Address) & "',")
            dbstr2.Append("[Address],")

            dbstr1.Append("'" + SqlText(Note) & "',")
            dbstr2.Append("[Note],")

            dbstr1.Append("'" + SqlText([Interface]) & "',")
            dbstr2.Append("[Interface],")

            ' status here and DataSource further down are written by enum member name, so 改建 or
            ' 施工图 is stored, not 1 or 2.
            dbstr1.Append("'" + Me.status.ToString & "',")
            dbstr2.Append("[status],")

            dbstr1.Append("'" + SqlText(Pressure) & "',")
            dbstr2.Append("[Pressure],")

            ' ToLongDateString follows the current culture's long date pattern, so the stored text
            ' depends on the machine's regional settings.
            dbstr1.Append("'" + MDate.ToLongDateString & "',")
            dbstr2.Append("[MDate],")

            dbstr1.Append("'" + SDate.ToLongDateString & "',")
            dbstr2.Append("[SDate],")

            dbstr1.Append("'" + SqlText(Belong) & "',")
            dbstr2.Append("[Belong],")

            dbstr1.Append("'" + SqlText(SUnit) & "',")
            dbstr2.Append("[SUnit],")

            dbstr1.Append("'" + SqlText([Operator]) & "',")
            dbstr2.Append("[Operator],")
            '            数据来源
            dbstr1.Append("'" + DataSource.ToString & "',")
            dbstr2.Append("[DataSource],")

            dbstr1.Append("'" + SqlText(LLong) & "',")
            dbstr2.Append("[LLong],")

            dbstr1.Append("'" + SqlText(SType) & "',")
            dbstr2.Append("[SType],")

            dbstr1.Append("'" + SqlText(Plan) & "',")
            dbstr2.Append("[Plan],")

            ' Gxbh is the two point numbers joined with no separator, so "J1" and "J2" give
            ' "J1J2".
            dbstr1.Append("'" + SqlText(StartNode + EndNode) & "',")
            dbstr2.Append("[Gxbh],")

            dbstr1.Append("'" + SqlText(S_Point) & "',") '起点特征点号
            dbstr2.Append("[S_Point],")

            dbstr1.Append("'" + SqlText(E_Point) & "',") '终点特征点号
            dbstr2.Append("[E_Point],")

            '            要注意查看生成的LineNo是否符合规范
            If (Not S_Point Is Nothing And Not E_Point Is Nothing) AndAlso (S_Point.Length > 6 And E_Point.Length > 6) Then
                ' Lno is only inserted when both feature point numbers exist and are longer than
                ' six characters; otherwise the column is left out of the statement entirely.
                ' AndAlso keeps Length from being read on Nothing. Example: Type "MQ", Prj_No
                ' "P1", S_Point "AB123456", E_Point "CD654321" give "MQP1123456654321". LineNo on
                ' the instance is also updated.
                LineNo = [Type] + Prj_No + S_Point.Substring(S_Point.Length - 6) + E_Point.Substring(E_Point.Length - 6)
                dbstr1.Append("'" + SqlText(LineNo) + "',") '线编号
                dbstr2.Append("[Lno],")
            End If


            'lx:Flowdir   +流向表示流向例如：Z_Z。-：流向表示流向例如S_X
            If (lx <> "+" And lx <> "-") Then
                ' T is the x change and k the y change from start to end. "+" covers directions
                ' from -45° up to and including 135° measured from the +x axis, and everything
                ' else is "-".
                Dim k As Double = 0
                Dim T As Double = 0
                T = endx - startx
                k = endy - starty
                ' A vertical segment cannot use the slope test, so its sign is taken from the y
                ' change alone: up is "+" and down is "-".
                If (T = 0) Then
                    If k > 0 Then
                        lx = "+"
                    ElseIf k = 0 Then
                        ' When both ends share coordinates, the point numbers decide: a start
                        ' number that sorts before the end gives "+", and an equal or later one
                        ' gives "-".
                        If StrComp(StartNode, EndNode) >= 0 Then
                            lx = "-"
                        Else
                            lx = "+"
                        End If
                    Else
                        lx = "-"
                    End If
                Else
                    ' Worked cases: (0,0) to (10,5) has slope 0.5 ≥ -1, so "+". (0,0) to (-10,5)
                    ' has slope -0.5, not ≤ -1, so "-". (0,0) to (-2,10) has slope -5 ≤ -1, so
                    ' "+".
                    If ((T > 0 And k / T >= -1) Or (T < 0 And k / T <= -1)) Then
                        lx = "+"
                    Else
                        lx = "-"
                    End If
                End If
            End If
            dbstr1.Append("'" + lx + "',") '流向，+代表起始点到终点的方向，-代表起始点到终点的反方向
            dbstr2.Append("[Flowdir],")


            '            找到管线的管线编码
            Dim gxcode As String = ""
            ' Looks up the code for this Type in gxbm on conn2 and takes GXBM from the first
            ' matching row. With no match the Code column gets an empty string. A Nothing Type is
            ' sent as an empty string.
            sql = "select * from gxbm where GXZL = ?"
            dadp = New OleDbDataAdapter(sql, conn2)
            dadp.SelectCommand.Parameters.AddWithValue("GXZL", If([Type], ""))
            dbtable = New DataTable
            dadp.Fill(dbtable)
            If dbtable.Rows.Count > 0 Then
                gxcode = dbtable.Rows(0).Item("GXBM").ToString
            End If
            dbstr1.Append("'" + SqlText(gxcode) + "',") '管线编码
            dbstr2.Append("[Code],")

            ' Drops the trailing comma from both lists. At least one field is always appended
            ' above, so neither length can go below zero.
            dbstr1.Length -= 1
            dbstr2.Length -= 1
            '先点击sel_dl函数，录入所需的预编点号信息，再点击Z_T函数
            sql = "insert into Line(" & dbstr2.ToString & ") values(" & dbstr1.ToString & ")" '自动更新创建
            ' The statement is run as concatenated text rather than with parameters, so every text
            ' value depends on the quote doubling done above.
            dbco = New OleDbCommand(sql, conn1)
            dbco.ExecuteNonQuery()

            ' 为ProjectRow赋值,目的是为了可以直接将line的ProjectRow传给点管点
            sql = "select * from Line where qdh = ? and zdh = ? order by ID desc"
            ' OleDb binds "?" placeholders by position, so the qdh parameter must be added before
            ' zdh. Ordering by ID descending puts the highest ID first when earlier rows share the
            ' same start and end numbers.
            dbtable = New DataTable
            dadp = New OleDbDataAdapter(sql, conn1)
            dadp.SelectCommand.Parameters.AddWithValue("qdh", If(StartNode, ""))
            dadp.SelectCommand.Parameters.AddWithValue("zdh", If(EndNode, ""))
            dadp.Fill(dbtable)
            If dbtable.Rows.Count > 0 Then
                ProjectRow = dbtable.Rows(0) '可能有重名的，最新建的第一个重名的放在这
                ' FirstRowId is taken from the first column of that row. It stays unchanged if the
                ' read-back finds nothing.
                FirstRowId = CLng(ProjectRow(0)) '记录ID

            End If
        End Sub
        '删除管线库中的测线,需同时删除与所连点之间的关联关系
        Public Sub DeleteLine(ByVal conn1 As OleDbConnection)
            ' Deletes the row whose ID is FirstRowId or EndId, so InsertDX (or some other code)
            ' must have set these on this instance first. Both IDs are spliced in as number text.
            Dim sql As String
            Dim dbco As OleDbCommand
            sql = "delete * from Line where ID=" & FirstRowId & " or ID =" & EndId
            dbco = New OleDbCommand(sql, conn1)
            dbco.ExecuteNonQuery()
        End Sub

        ''' <summary>
        ''' Used only for values placed inside single-quoted SQL literals; doubling the quote keeps
        ''' it from ending the literal early.
        ''' </summary>
        Private Shared Function SqlText(ByVal value As String) As String
            Return Replace(value, "'", "''")
        End Function

        Public Class RQ_Type
            Inherits StringArray
            ''' <summary>
            ''' Supplies the three fixed type codes offered for the line type.
            ''' </summary>
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New TypeConverter.StandardValuesCollection(New String(2) {"MQ", "YQ", "TQ"})
            End Function
        End Class
        '有焊接、热熔、法兰连接和其它
        Public Class RQ_Interface
            Inherits StringArray
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                ' Supplies the four joint types offered in the dropdown for the Interface field.
                Return New TypeConverter.StandardValuesCollection(New String(3) {"焊接", "热熔", "法兰连接", "其它"})
            End Function
        End Class
        '管线压力 
        '分为高压（0.4 Mpa以上）、中压（0.01—0.4 Mpa）和低压（0.01Mpa及以下）
        Public Class RQ_Pressure
            Inherits StringArray
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                ' Supplies the three pressure levels offered in the dropdown, in low-to-high
                ' order.
                Return New TypeConverter.StandardValuesCollection(New String(2) {"低压", "中压", "高压"})
            End Function
        End Class
        '材质都填承压材质，多种材质用“ / ”分开
        Public Class RQ_Material
            Inherits StringArray
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                ' Supplies the six material choices offered in the dropdown; free text is still
                ' possible per the note above it.
                Return New TypeConverter.StandardValuesCollection(New String(5) {"钢", "钢骨架", "灰口铸铁", "PE", "塑胶", "其它"})
            End Function
        End Class


    End Class
    <TypeConverter(GetType(PropertySorter))> _
    Partial Public Class DLLine

        '管线点/段的通用属性:线属性在一个类中.有些属性与GXPoint类中的属性有关系
        '1基本属性
        <TypeConverter(GetType(DL_Type)), CategoryAttribute("1.基本属性"), DescriptionAttribute("管线种类代码"), PropertyOrder(1)> _
        Public Property 管线类别() As String '线类型,Type只包含到第三位 参照下面的dalei属性
            Get
                Return [Type]
            End Get
            Set(ByVal value As String)
                [Type] = value
            End Set
        End Property

        ''' <summary>
        ''' The setter runs the Point lookup first, then stores the number. If the lookup finds
        ''' nothing or fails, qdh still changes but the coordinates and S_Point keep their old
        ''' values.
        ''' </summary>
        <CategoryAttribute("1.基本属性"), DescriptionAttribute("管线起始点的预编点号"), PropertyOrder(5)> _
        Public Property 起点预编点号() As String
            Get
                Return qdh
            End Get
            Set(ByVal value As String)
                SetStartPoint(value)
                qdh = value
            End Set
        End Property

        <CategoryAttribute("1.基本属性"), DescriptionAttribute("管线起点相对于地表的埋深"), PropertyOrder(6)> _
        Public Property 起点埋深() As Double
            Get
                Return S_Deep
            End Get
            Set(ByVal value As Double)
                S_Deep = value
            End Set
        End Property

        ''' <summary>
        ''' Same order as the start point: SetZDH tries to fill the end coordinates and E_Point,
        ''' then zdh is stored whether or not the lookup succeeded.
        ''' </summary>
        <CategoryAttribute("1.基本属性"), DescriptionAttribute("管线终点的预编点号"), PropertyOrder(8)> _
        Public Property 终点预编点号() As String
            Get
                Return zdh
            End Get
            Set(ByVal value As String)
                SetZDH(value)
                zdh = value
            End Set
        End Property
        <CategoryAttribute("1.基本属性"), DescriptionAttribute("管线终点相对于地表的埋深"), PropertyOrder(9)> _
        Public Property 终点埋深() As Double
            Get
                Return E_Deep
            End Get
            Set(ByVal value As Double)
                E_Deep = value
            End Set
        End Property

        <CategoryAttribute("1.基本属性"), DescriptionAttribute("如果是管道则直接填写管道管径，单位为毫米，壁厚不用测量；如果为断面则表示为：宽X高，单位为毫米，其中""X""为大写的英文X。直埋方式的缆线，不需填写此字段"), PropertyOrder(10)> _
        Public Property 管径或断面尺寸() As String
            Get
                Return PSize
            End Get
            Set(ByVal value As String)
                PSize = value
            End Set
        End Property
        <TypeConverter(GetType(EmbedMethodValues)), CategoryAttribute("1.基本属性"), DescriptionAttribute("可选择的埋设方式有直埋、矩形管沟、圆形管沟、拱形管沟、人防、管块、套管、小管沟（宽度小于1.0米的小管沟）架空、隧道、坚井"), PropertyOrder(11)> _
        Public Property 埋设方式() As String '管线埋设方式 
            Get
                Return EmBed
            End Get
            Set(ByVal value As String)
                EmBed = value
            End Set
        End Property
        <TypeConverter(GetType(DL_Material)), CategoryAttribute("1.基本属性"), DescriptionAttribute("材质都填承压材质，多种材质用"" / ""分开"), PropertyOrder(12)> _
        Public Property 材质() As String '填承压材质 钢/钢骨架/灰口铸铁/聚乙烯
            Get
                Return Material
            End Get
            Set(ByVal value As String)
                Material = value
            End Set
        End Property
        <CategoryAttribute("1.基本属性"), DescriptionAttribute("根据材质填写最长使用年限"), PropertyOrder(13)> _
        Public Property 使用寿命() As Long '使用寿命
            Get
                Return ServiceLife
            End Get
            Set(ByVal value As Long)
                ServiceLife = value
            End Set
        End Property

        '2位置
        <CategoryAttribute("2.位置"), DescriptionAttribute("管线起始点纵坐标"), PropertyOrder(14), Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property 起点X() As Double '管线起点位置信息。代表管线起始点的坐标、物探管线的断面形状、断面尺寸或管径、埋设深度等
            Get
                Return startx
            End Get
            Set(ByVal value As Double)
                startx = value
            End Set
        End Property
        <CategoryAttribute("2.位置"), DescriptionAttribute("管线起始点横坐标"), PropertyOrder(15), Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property 起点Y() As Double
            Get
                Return starty
            End Get
            Set(ByVal value As Double)
                starty = value
            End Set
        End Property
        <CategoryAttribute("2.位置"), DescriptionAttribute("管线起始点地面高程"), PropertyOrder(16), Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property 起点高程() As Double
            Get
                Return starth
            End Get
            Set(ByVal value As Double)
                starth = value
            End Set
        End Property


        <CategoryAttribute("2.位置"), DescriptionAttribute("管线终点纵坐标"), PropertyOrder(17), Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property 终点X() As Double '管线终点位置信息，增加管线点中点的信息，以满足四个点的位置信息输入
            Get
                Return endx
            End Get
            Set(ByVal value As Double)
                endx = value
            End Set
        End Property
        <CategoryAttribute("2.位置"), DescriptionAttribute("管线终点横坐标"), PropertyOrder(18), Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property 终点Y() As Double
            Get
                Return endy
            End Get
            Set(ByVal value As Double)
                endy = value
            End Set
        End Property
        <CategoryAttribute("2.位置"), DescriptionAttribute("管线终点地面高程"), PropertyOrder(19), Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property 终点高程() As Double
            Get
                Return endh
            End Get
            Set(ByVal value As Double)
                endh = value
            End Set
        End Property

        <CategoryAttribute("2.位置"), DescriptionAttribute("管线段所在的地址或道路名称。当测区内有道路，但是调查图上和实地都无道路名称时，此项填""无""。"), PropertyOrder(20)> _
        Public Property 管线段地址() As String
            Get
                Return Address
            End Get
            Set(ByVal value As String)
                Address = value
            End Set
        End Property

        '3主要属性
        <CategoryAttribute("3.主要属性"), PropertyOrder(21), DescriptionAttribute("特殊情况的说明")> _
        Public Property 备注() As String '如果一条管线，包含不同的属性，此项编号
            Get
                Return Note
            End Get
            Set(ByVal value As String)
                Note = value
            End Set
        End Property
        ''' <summary>
        ''' statusEnum declares no explicit values, so its members are 0 to 3 in declaration order,
        ''' matching this description.
        ''' </summary>
        <CategoryAttribute("3.主要属性"), PropertyOrder(24), DescriptionAttribute("0新建、1改建、2扩建、3报废")> _
        Public Property 现状() As statusEnum
            Get
                Return status
            End Get
            Set(ByVal value As statusEnum)
                status = value
            End Set
        End Property

        <TypeConverter(GetType(DL_Voltage)), CategoryAttribute("3.主要属性"), DescriptionAttribute("电压以千伏（kV）为单位，其中k为小写，V为大写"), PropertyOrder(25)> _
        Public Property 电压值() As String
            Get
                Return Voltage
            End Get
            Set(ByVal value As String)
                ' The last two characters must be the unit. "10kV" splits into "10" and "kV" and
                ' is accepted; "10KV", an empty value or a single character shows the message and
                ' keeps the old value.
                If value Is Nothing OrElse value.Length < 2 Then
                    MsgBox("电压以千伏（kV）为单位，其中k为小写，V为大写")
                    Exit Property
                End If
                Dim numberPart As String = value.Substring(0, value.Length - 2)
                Dim unitPart As String = value.Substring(value.Length - 2)
                Try
                    ' The conversion only checks that the number part is numeric. A non-numeric
                    ' prefix shows the message and leaves Voltage unchanged.
                    Dim number As Double = Convert.ToDouble(numberPart)
                Catch
                    MsgBox("电压以千伏（kV）为单位，其中k为小写，V为大写")
                    Exit Property
                End Try
                If unitPart = "kV" Then
                    Voltage = value
                Else
                    MsgBox("电压以千伏（kV）为单位，其中k为小写，V为大写")
                End If
            End Set
        End Property
        <CategoryAttribute("3.主要属性"), PropertyOrder(26), DescriptionAttribute("该栏只对电力、广播电视、通讯电缆的管线填写，填写电缆的总条数")> _
        Public Property 电缆条数() As Long
            Get
                Return CabNum
            End Get
            Set(ByVal value As Long)
                CabNum = value
            End Set
        End Property
        <CategoryAttribute("3.主要属性"), PropertyOrder(27), DescriptionAttribute("只对电力、广播电视、通讯电缆的管线填写，填写管块的总孔数")> _
        Public Property 总孔数() As Long
            Get
                Return TotalHole
            End Get
            Set(ByVal value As Long)
                TotalHole = value
            End Set
        End Property
        <CategoryAttribute("3.主要属性"), PropertyOrder(28), DescriptionAttribute("只对电力、广播电视、通讯电缆的管线填写，填写线占用的孔数")> _
        Public Property 已用孔数() As Long
            Get
                Return UsedHole
            End Get
            Set(ByVal value As Long)
                UsedHole = value
            End Set
        End Property
        <CategoryAttribute("3.主要属性"), PropertyOrder(29), DescriptionAttribute("行乘列，例如2X3，其中X为大写")> _
        Public Property 行X列() As String
            Get
                Return HXL
            End Get
            Set(ByVal value As String)
                HXL = value
            End Set
        End Property
        <CategoryAttribute("3.主要属性"), PropertyOrder(30), DescriptionAttribute("填写套管的尺寸")> _
        Public Property 套管尺寸() As String
            Get
                Return PDS
            End Get
            Set(ByVal value As String)
                PDS = value
            End Set
        End Property

        <CategoryAttribute("3.主要属性"), PropertyOrder(31), DescriptionAttribute("线缆类填写")> _
        Public Property 线芯材质() As String
            Get
                Return Mat_Cen
            End Get
            Set(ByVal value As String)
                Mat_Cen = value
            End Set
        End Property

        '4其它属性
        <CategoryAttribute("4.其他属性"), PropertyOrder(32), DescriptionAttribute("埋设日期以管线铺设日期或穿管日期为准，填写年、月、日之间用""/""连接。如：2010/03/10。若月日不清，可用01代替")> _
        Public Property 埋设日期() As Date '管线埋设日期为4位 若月日不清，可用01代替
            Get
                Return MDate
            End Get
            Set(ByVal value As Date)
                MDate = value
            End Set
        End Property
        <DescriptionAttribute("填写年、月、日之间用""/""连接。如：2010/03/10"), CategoryAttribute("4.其他属性"), PropertyOrder(33)> _
        Public Property 探测日期() As Date
            Get
                Return SDate
            End Get
            Set(ByVal value As Date)
                SDate = value
            End Set
        End Property
        <CategoryAttribute("4.其他属性"), PropertyOrder(34), DescriptionAttribute("根据登记的权属单位名称填写，若无相关登记信息时填写""无""")> _
        Public Property 权属单位() As String '管线所属单位，所有单位名称都应按命名格式填写，若无相关登记信息时填写“无”
            Get
                Return Belong
            End Get
            Set(ByVal value As String)
                Belong = value
            End Set
        End Property
        <CategoryAttribute("4.其他属性"), PropertyOrder(35), DescriptionAttribute("根据登记的探测单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        Public Property 探测单位() As String
            Get
                Return SUnit
            End Get
            Set(ByVal value As String)
                SUnit = value
            End Set
        End Property
        <CategoryAttribute("4.其他属性"), PropertyOrder(36), DescriptionAttribute("根据登记的运营单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        Public Property 运营单位() As String
            Get
                Return [Operator]
            End Get
            Set(ByVal value As String)
                [Operator] = value
            End Set
        End Property
        <CategoryAttribute("4.其他属性"), PropertyOrder(37), DescriptionAttribute("1探测、2施工图、3竣工图、4推测"), DefaultValue(1)> _
        Public Property 数据来源() As DataSourceEnum
            Get
                Return DataSource
            End Get
            Set(ByVal value As DataSourceEnum)
                DataSource = value
            End Set
        End Property
        <TypeConverter(GetType(GX_LLong)), CategoryAttribute("4.其他属性"), PropertyOrder(38), DescriptionAttribute("1长输、0非长输")> _
        Public Property 是否长输() As String '是否长输，1长输，0非长输 
            Get
                Return LLong
            End Get
            Set(ByVal value As String)
                LLong = value
            End Set
        End Property
        <TypeConverter(GetType(GX_SType)), CategoryAttribute("4.其他属性"), PropertyOrder(39), DescriptionAttribute("1预埋、0非预埋")> _
        Public Property 是否预埋() As String '是否预埋，缺省0非预埋 1为预埋
            Get
                Return SType
            End Get
            Set(ByVal value As String)
                SType = value
            End Set
        End Property
        <TypeConverter(GetType(GX_Plan)), CategoryAttribute("4.其他属性"), PropertyOrder(40), DescriptionAttribute("1按规划、0非规划")> _
        Public Property 是否按规划() As String '是否按规划建设1是0否
            Get
                Return Plan
            End Get
            Set(ByVal value As String)
                Plan = value
            End Set
        End Property


        ''' <summary>
        ''' Does nothing when dbSource is Nothing. Otherwise it opens its own connection, reads the
        ''' point whose dh equals the given number, and copies X, Y and High into the start
        ''' coordinates and Exp_No into S_Point.
        ''' </summary>
        Private Sub SetStartPoint(ByVal qdh As String)
            '设置起点坐标和高程信息
            If Not Me.dbSource Is Nothing Then
                Dim conn1 As OleDbConnection
                Dim adp1 As OleDbDataAdapter
                Dim dt As DataTable
                Dim str As String
                ' Tries the ACE 12.0 provider first and falls back to Jet 4.0. If neither opens,
                ' the method returns quietly without changing anything.
                conn1 = New OleDbConnection
                conn1.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
                Try
                    conn1.Open()
                Catch
                    conn1.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
                    Try
                        conn1.Open()
                    Catch
                        Exit Sub
                    End Try
                End Try

                ' Any exception from the query or the conversions is swallowed, so a missing table
                ' or bad data leaves every start field as it was.
                Try
                    str = "select * from Point where dh = ?"
                    adp1 = New OleDbDataAdapter(str, conn1)
                    adp1.SelectCommand.Parameters.AddWithValue("dh", If(qdh, ""))
                    dt = New DataTable
                    adp1.Fill(dt)
                    If dt.Rows.Count > 0 Then
                        Dim topx, topy, tophigh As Double
                        ' All three conversions run before any field is assigned, so a non-numeric
                        ' value in any column skips the whole update, including S_Point.
                        topx = Convert.ToDouble(dt.Rows(0).Item("X"))
                        topy = Convert.ToDouble(dt.Rows(0).Item("Y"))
                        tophigh = Convert.ToDouble(dt.Rows(0).Item("High"))
                        S_Point = dt.Rows(0).Item("Exp_No").ToString
                        起点X = topx
                        起点Y = topy
                        起点高程 = tophigh
                    End If
                Catch

                End Try
                ' Closing sits in its own Try so a close error cannot escape the property setter.
                Try
                    conn1.Close()
                Catch

                End Try
            End If
        End Sub
        ''' <summary>
        ''' Mirror of SetStartPoint for the end of the line: same provider fallback and error
        ''' handling, but it fills the end coordinates, end height and E_Point.
        ''' </summary>
        Private Sub SetZDH(ByVal zdh As String)
            '设置终点坐标和高程信息
            If Not Me.dbSource Is Nothing Then
                Dim conn1 As OleDbConnection
                Dim adp1 As OleDbDataAdapter
                Dim dt As DataTable
                Dim str As String
                conn1 = New OleDbConnection
                conn1.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
                Try
                    conn1.Open()
                Catch
                    conn1.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
                    Try
                        conn1.Open()
                    Catch
                        Exit Sub
                    End Try
                End Try

                Try
                    str = "select * from Point where dh = ?"
                    adp1 = New OleDbDataAdapter(str, conn1)
                    adp1.SelectCommand.Parameters.AddWithValue("dh", If(zdh, ""))
                    dt = New DataTable
                    adp1.Fill(dt)
                    ' Only the first matching Point row is used if several share the same dh.
                    If dt.Rows.Count > 0 Then
                        Dim topx, topy, tophigh As Double
                        topx = Convert.ToDouble(dt.Rows(0).Item("X"))
                        topy = Convert.ToDouble(dt.Rows(0).Item("Y"))
                        tophigh = Convert.ToDouble(dt.Rows(0).Item("High"))
                        E_Point = dt.Rows(0).Item("Exp_No").ToString
                        终点X = topx
                        终点Y = topy
                        终点高程 = tophigh
                    End If
                Catch

                End Try
                Try
                    conn1.Close()
                Catch

                End Try

            End If
        End Sub

    End Class
End Class
