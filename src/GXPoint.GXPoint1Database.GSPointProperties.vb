' Saves pipeline survey points to an OleDb database and shows their attributes in a property grid.
' GXPoint1 builds SQL text from the point's fields. Insert adds a Point row, Update rewrites that
' row and carries number, elevation and coordinate changes into Line and ZB, and deletePoint
' removes the row. Insert and Update both derive MapCode from the coordinates and look up Code in
' the gxdbm table on the second connection, then reload DataRow from Point so it holds what was
' stored. GSPoint declares fields with the names the SQL builders read, behind Chinese-named
' properties whose categories and order numbers arrange the grid.
Option Strict Off
Imports System.Data.OleDb
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Text
Imports System.Windows.Forms.Form
Imports System.Drawing.Design
Imports Acdg = Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Partial Public Class GXPoint

    Partial Class GXPoint1

        ''' <summary>
        ''' No value is given explicitly, so 新建 through 报废 are 0 to 3; Insert and Update store the
        ''' number as quoted text, for example 扩建 is written as '2'.
        ''' </summary>
        Enum statusEnum
            新建
            改建
            扩建
            报废
        End Enum
        ''' <summary>
        ''' Numbering starts at 1 so the stored digit matches the 位置 description, 人行道 = 1 through 其它
        ''' = 5; 车行道 is written as '2'.
        ''' </summary>
        Enum PointPositionEnum
            人行道 = 1
            车行道
            辅道
            绿化
            其它

        End Enum


        ''' <summary>
        ''' Starts at 1 like PointPositionEnum, so 竣工图 is stored as '3'.
        ''' </summary>
        Enum DataSourceEnum
            探测 = 1
            施工图
            竣工图
            推测
        End Enum

        ''' <summary>
        ''' Writes the edited point back to Point and keeps Line and ZB in step. conn1 is the
        ''' survey database; conn2 holds the gxdbm code table. Steps run in a fixed order:
        ''' elevation shift, Point row, renaming in Line and ZB, then coordinates.
        ''' </summary>
        Public Sub Update(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection)


            Dim cmd As OleDbCommand
            Dim sql As String
            Dim dadapter As OleDbDataAdapter
            Dim dtb As DataTable
            Dim code As String
            Dim oldX As Double
            Dim oldY As Double
            Dim oldH As Double
            ' old_dh holds the point number as stored before this call; every statement that must
            ' find existing rows filters on it, and the later statements use the new number.
            Dim old_dh As String
            Dim dy As Integer
            Dim dx As Integer


            ' str1 collects "column = value" pairs for a single UPDATE SET clause; each pair
            ' except the final Code pair ends with a comma, so the list needs no trimming.
            Dim str1 As New StringBuilder
            str1.Append("dh = '" & SqlText(_pointNumber) & "',")
            str1.Append("Type = '" & SqlText(Type) & "',")
            str1.Append("Feature = '" & SqlText(Feature) & "',")
            str1.Append("Subsid = '" & SqlText(Subsid) & "',")
            ' The same zero-means-unchanged rule covers Y, High, WellPipes, WellDeep, MudDeep,
            ' WaterDeep, LampNum and PoleHigh, so none of them can be set back to 0 through
            ' Update.
            If _coordX <> 0 Then
                str1.Append("X = " & _coordX & ",")
            End If
            If _coordY <> 0 Then
                str1.Append("Y = " & _coordY & ",")
            End If
            If High <> 0 Then
                str1.Append("High = " & High & ",")
            End If
            str1.Append("Address = '" & SqlText(Address) & "',")
            str1.Append("Belong = '" & SqlText(Belong) & "',")
            str1.Append("SUnit = '" & SqlText(SUnit) & "',")
            ' Dates are written as Insert writes them, with the time of day; an empty date as Null.
            str1.Append("MDate = " & If(MDate = Date.MinValue, "Null", "'" & Convert.ToString(MDate) & "'") & ",")
            str1.Append("SDate = " & If(SDate = Date.MinValue, "Null", "'" & Convert.ToString(SDate) & "'") & ",")
            ' Enum fields go in as their integer value inside quotes, the same form Insert writes.
            str1.Append("status = '" & Convert.ToString(CInt(status)) & "',")
            str1.Append("PointPosition = '" & Convert.ToString(CInt(PointPosition)) & "',")
            ' If(x, "") gives an empty string when [Operator] is Nothing; WellShape and Interface
            ' get the same treatment below.
            str1.Append("Operator = '" & SqlText(If([Operator], "")) & "',")
            str1.Append("[Note] = '" & SqlText(Note) & "',")
            If WellPipes <> 0 Then
                str1.Append("WellPipes = " & WellPipes & ",")
            End If
            str1.Append("SurfBldg = '" & SqlText(SurfBldg) & "',")

            If WellDeep <> 0 Then
                str1.Append("WellDeep = " & WellDeep & ",")
            End If
            str1.Append("WellShape = '" & SqlText(If(WellShape, "")) & "',")
            str1.Append("WellMaterial = '" & SqlText(WellMaterial) & "',")
            str1.Append("WellSize = '" & SqlText(WellSize) & "',")

            If MudDeep <> 0 Then
                str1.Append("MudDeep = " & MudDeep & ",")
            End If
            If WaterDeep <> 0 Then
                str1.Append("WaterDeep = " & WaterDeep & ",")
            End If

            If LampNum <> 0 Then
                str1.Append("LampNum = " & LampNum & ",")
            End If

            str1.Append("Offset = '" & SqlText(Offset) & "',")
            str1.Append("FeaMaterial = '" & SqlText(FeaMaterial) & "',")
            str1.Append("Spec = '" & SqlText(Spec) & "',")
            str1.Append("Model = '" & SqlText(Model) & "',")
            str1.Append("Interface = '" & SqlText(If([Interface], "")) & "',")
            str1.Append("DataSource = '" & Convert.ToString(CInt(DataSource)) & "',")

            Dim gxzl, zlbm As String
            Dim pointinsertstr As String


            If PoleHigh <> 0 Then
                str1.Append("PoleHigh = " & PoleHigh & ",")
            End If
            ' Whatever Getdalei returns for Type is stored as ZType and is also the GXZL key of
            ' the gxdbm lookup below.
            gxzl = Getdalei(Type)
            str1.Append("ZType = '" & SqlText(gxzl) & "',")
            Dim tfbh As String = ""


            Try


                ' Map sheet code: 500-unit cells offset from Y = 80000 and X = 8000. Example:
                ' Y = 81250, X = 9100 gives dy = Fix(1250 / 500) = 2 and dx = Fix(1100 / 500) = 2, so
                ' tfbh = "00202". If the result overflows Integer, tfbh stays "".
                dy = CInt(Fix((_coordY - 80000) / 500))
                dx = CInt(Fix((_coordX - 8000) / 500))
                ' dy is padded to three digits and dx to two; a negative offset keeps its sign,
                ' for example Y = 79000 gives dy = -2 and the text "-002".
                tfbh = dy.ToString("000") & dx.ToString("00")
            Catch

            End Try

            ' MapCode is written even when tfbh is empty, so an overflowing coordinate pair clears
            ' the stored map code.
            str1.Append("MapCode = '" & tfbh & "',")

            pointinsertstr = ""
            ' The lookup name prefers the ground structure, then the appendage, then the point
            ' feature, else 直线点; VB compares Nothing equal to "", so a Nothing SurfBldg or Subsid
            ' counts as empty.
            code = "直线点"
            If SurfBldg <> "" Then
                code = SurfBldg
            ElseIf Subsid <> "" Then
                code = Subsid
            ElseIf Not String.IsNullOrEmpty(Feature) Then
                code = Feature
            End If

            zlbm = gxzl
            ' Finds the gxdbm row whose DTZFSW is that name within pipe class gxzl; the GXBM of
            ' the first row returned becomes Code.
            sql = "select * from gxdbm where DTZFSW = '" & SqlText(code) & "' and GXZL  =" & "'" & SqlText(zlbm) & "'"

            dadapter = New OleDbDataAdapter(sql, conn2)
            dtb = New DataTable()
            dadapter.Fill(dtb)
            If dtb.Rows.Count > 0 Then
                ' Item returns Object and Option Strict Off lets it assign to String implicitly; a
                ' DBNull in GXBM would fail that conversion.
                pointinsertstr = dtb.Rows(0).Item("GXBM")


            Else
                ' When the chosen name has no row for this class, the 直线点 row of the same class is
                ' used; if that is missing too, Code is written as an empty string.
                sql = "select * from gxdbm where DTZFSW = '" & "直线点" & "' and GXZL  =" & "'" & SqlText(zlbm) & "'"

                dadapter = New OleDbDataAdapter(sql, conn2)
                dtb = New DataTable()
                dadapter.Fill(dtb)
                If dtb.Rows.Count > 0 Then
                    pointinsertstr = dtb.Rows(0).Item("GXBM")


                End If

            End If

            ' Code is the final pair and carries no comma, which closes the SET list.
            str1.Append("Code = '" & SqlText(pointinsertstr) & "'")


            ' The prior values come from DataRow, which must already hold this point's Point row,
            ' as Insert or an earlier Update leaves it; a Null X, Y or High reads as 0.
            oldX = If(DataRow.IsNull("X"), 0, Convert.ToDouble(DataRow("X")))
            oldY = If(DataRow.IsNull("Y"), 0, Convert.ToDouble(DataRow("Y")))
            oldH = If(DataRow.IsNull("High"), 0, Convert.ToDouble(DataRow("High")))
            old_dh = DataRow("dh").ToString
            ' A zero X, Y or High keeps the stored value, as in the SET list above.
            Dim X1 As Double = If(_coordX <> 0, _coordX, oldX)
            Dim Y1 As Double = If(_coordY <> 0, _coordY, oldY)
            Dim H1 As Double = If(High <> 0, High, oldH)


            ' Applies the elevation difference H1 - oldH to the bottom and crown columns of
            ' lines that start (qdh) or end (zdh) at this point. These updates match on
            ' old_dh, so they must run before the point number is renamed in Line.
            If oldH <> H1 Then
                ' For example, oldH = 10.50 and H1 = 10.80 give dh = 0.30, raising startbottom and
                ' startcrow of lines starting here, and endbottom and endcrow of lines ending
                ' here, by 0.30.
                Dim dh As Double = H1 - oldH
                Dim str As String
                str = "update line set startbottom= startbottom +  " & dh & ",startcrow = startcrow + " & dh & " where qdh = '" & SqlText(old_dh) & "'"
                cmd = New OleDbCommand(str, conn1)
                cmd.ExecuteNonQuery()
                str = "update line set endbottom= endbottom  + " & dh & ",endcrow =endcrow  + " & dh & " where zdh = '" & SqlText(old_dh) & "'"
                cmd = New OleDbCommand(str, conn1)
                cmd.ExecuteNonQuery()
            End If



            ' The WHERE uses old_dh because the SET list may already be changing dh to the new
            ' number.
            sql = "update Point set " & str1.ToString & " where dh = '" & SqlText(old_dh) & "'"
            cmd = New OleDbCommand(sql, conn1)
            cmd.ExecuteNonQuery()
            ' The rename cascades only when the number changed; qdh and zdh are updated separately
            ' because a line refers to the point from either end.
            If _pointNumber <> old_dh Then
                sql = "update Line set qdh ='" & SqlText(_pointNumber) & "' where qdh = '" & SqlText(old_dh) & "'"
                cmd = New OleDbCommand(sql, conn1)
                cmd.ExecuteNonQuery()
                sql = "update Line set zdh ='" & SqlText(_pointNumber) & "' where zdh = '" & SqlText(old_dh) & "'"
                cmd = New OleDbCommand(sql, conn1)
                cmd.ExecuteNonQuery()
                sql = "update ZB set DH ='" & SqlText(_pointNumber) & "' where DH = '" & SqlText(old_dh) & "'"
                cmd = New OleDbCommand(sql, conn1)
                cmd.ExecuteNonQuery()

                ' This statement has no WHERE, so Gxbh is rebuilt from qdh and zdh on every Line
                ' row, for example qdh 'J1' and zdh 'J2' give 'J1J2'.
                sql = "update Line set Gxbh =qdh + zdh"
                cmd = New OleDbCommand(sql, conn1)
                cmd.ExecuteNonQuery()
            End If
            ' Runs after the rename so these WHERE clauses can match on _pointNumber; before the
            ' rename, ZB and Line still carried old_dh.
            If X1 <> oldX Or Y1 <> oldY Or H1 <> oldH Then
                ' ZB.tfbh receives the same map code as Point.MapCode.
                sql = "update ZB set X=" & X1 & ",Y=" & Y1 & ",H=" & H1 & ",tfbh='" & tfbh & "' where DH='" & SqlText(_pointNumber) & "'"
                cmd = New OleDbCommand(sql, conn1)
                cmd.ExecuteNonQuery()

                sql = "update Line set startx=" & X1 & ",starty=" & Y1 & ",starth=" & H1 & " where qdh='" & SqlText(_pointNumber) & "'"
                cmd = New OleDbCommand(sql, conn1)
                cmd.ExecuteNonQuery()
                sql = "update Line set endx=" & X1 & ",endy=" & Y1 & ",endh=" & H1 & " where zdh='" & SqlText(_pointNumber) & "'"
                cmd = New OleDbCommand(sql, conn1)
                cmd.ExecuteNonQuery()

            End If

            ' Reloads the row so that a later Update compares against what is now stored.
            dtb = New DataTable()
            ' Reads by the new number; if no row comes back, DataRow keeps its previous row.
            dadapter = New OleDbDataAdapter("select * from Point where dh = '" & SqlText(_pointNumber) & "'", conn1)
            dadapter.Fill(dtb)
            If dtb.Rows.Count > 0 Then
                DataRow = dtb.Rows(0)
            End If

        End Sub

        ''' <summary>
        ''' Adds a new Point row from the fields plus the project name and number, then loads that
        ''' row into DataRow. Unlike Update it writes every numeric field as it stands, zeros
        ''' included, and always writes dates quoted, even Date.MinValue. conn2 serves the same
        ''' gxdbm code lookup that Update performs.
        ''' </summary>
        Public Sub Insert(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String)
            Dim string_val1, string_val2 As New StringBuilder
            Dim cmd As OleDbCommand
            Dim sql As String
            Dim dadapter As OleDbDataAdapter
            Dim dtb As DataTable
            Dim dy, dx As Integer


            Dim gxzl, zlbm As String
            Dim pointinsertstr As String

            Dim code As String
            Dim visibility As String


            ' string_val1 holds the values and string_val2 the bracketed column names in the same
            ' order; each append to one is paired with an append to the other, so a new column
            ' must be added to both or the INSERT's column and value counts will differ.
            string_val1.Append("'" & SqlText(Prj_Name) & "',")
            string_val2.Append("[Prj_Name],")
            string_val1.Append("'" & SqlText(Prj_No) & "',")
            string_val2.Append("[Prj_No],")
            string_val1.Append("'" & SqlText(_pointNumber) & "',")
            string_val2.Append("[dh],")
            string_val1.Append("'" & SqlText(Type) & "',")
            string_val2.Append("[Type],")
            gxzl = Getdalei(Type)
            string_val1.Append("'" & SqlText(gxzl) & "',")
            string_val2.Append("[ZType],")
            string_val1.Append("'" & SqlText(Feature) & "',")
            string_val2.Append("[Feature],")
            string_val1.Append("'" & SqlText(Subsid) & "',")
            string_val2.Append("[Subsid],")
            ' Numbers are joined as text; Option Strict Off also lets WaterDeep, MudDeep, LampNum
            ' and PoleHigh be joined with & below without an explicit conversion.
            string_val1.Append(_coordX.ToString & ",")
            string_val2.Append("[X],")
            string_val1.Append(_coordY.ToString & ",")
            string_val2.Append("[Y],")
            string_val1.Append(High.ToString & ",")
            string_val2.Append("[High],")
            string_val1.Append("'" & SqlText(Address) & "',")
            string_val2.Append("[Address],")
            string_val1.Append("'" & SqlText(Belong) & "',")
            string_val2.Append("[Belong],")
            string_val1.Append("'" & SqlText(SUnit) & "',")
            string_val2.Append("[SUnit],")
            string_val1.Append("'" & Convert.ToString(MDate) & "',")
            string_val2.Append("[MDate],")
            string_val1.Append("'" & Convert.ToString(SDate) & "',")
            string_val2.Append("[SDate],")
            string_val1.Append("'" & Convert.ToString(CInt(status)) & "',")
            string_val2.Append("[status],")
            string_val1.Append("'" & Convert.ToString(CInt(PointPosition)) & "',")
            string_val2.Append("[PointPosition],")
            string_val1.Append("'" & SqlText([Operator]) & "',")
            string_val2.Append("[Operator],")
            string_val1.Append("'" & SqlText(Note) & "',")
            string_val2.Append("[Note],")
            string_val1.Append(WellPipes.ToString & ",")
            string_val2.Append("[WellPipes],")
            string_val1.Append("'" & SqlText(SurfBldg) & "',")
            string_val2.Append("[SurfBldg],")
            string_val1.Append(WellDeep.ToString & ",")
            string_val2.Append("[WellDeep],")
            string_val1.Append("'" & SqlText(WellShape) & "',")
            string_val2.Append("[WellShape],")
            string_val1.Append("'" & SqlText(WellMaterial) & "',")
            string_val2.Append("[WellMaterial],")
            string_val1.Append("'" & SqlText(WellSize) & "',")
            string_val2.Append("[WellSize],")
            string_val1.Append(WaterDeep & ",")
            string_val2.Append("[WaterDeep],")
            string_val1.Append(MudDeep & ",")
            string_val2.Append("[MudDeep],")
            string_val1.Append(LampNum & ",")
            string_val2.Append("[LampNum],")
            string_val1.Append("'" & SqlText(Offset) & "',")
            string_val2.Append("[Offset],")
            string_val1.Append("'" & SqlText(FeaMaterial) & "',")
            string_val2.Append("[FeaMaterial],")
            string_val1.Append("'" & SqlText(Spec) & "',")
            string_val2.Append("[Spec],")
            string_val1.Append("'" & SqlText(Model) & "',")
            string_val2.Append("[Model],")
            string_val1.Append("'" & SqlText([Interface]) & "',")
            string_val2.Append("[Interface],")
            string_val1.Append(PoleHigh & ",")
            string_val2.Append("[PoleHigh],")
            string_val1.Append("'" & Convert.ToString(CInt(DataSource)) & "',")
            string_val2.Append("[DataSource],")

            Dim tfbh As String = ""


            ' Same map code as Update: 500-unit cells counted from Y = 80000 and X = 8000, left
            ' empty when the conversion to Integer overflows.
            Try


                dy = CInt(Fix((_coordY - 80000) / 500))
                dx = CInt(Fix((_coordX - 8000) / 500))
                tfbh = dy.ToString("000") & dx.ToString("00")
            Catch

            End Try

            string_val1.Append("'" & tfbh & "',")
            string_val2.Append("[MapCode],")



            pointinsertstr = ""
            ' The lookup name and the GXBM code are chosen exactly as in Update, including the
            ' fallback to the 直线点 row of the same class.
            code = "直线点"
            If SurfBldg <> "" Then
                code = SurfBldg
            ElseIf Subsid <> "" Then
                code = Subsid
            ElseIf Not String.IsNullOrEmpty(Feature) Then
                code = Feature.ToString

            End If

            zlbm = gxzl
            sql = "select * from gxdbm where DTZFSW = '" & SqlText(code) & "' and GXZL  =" & "'" & SqlText(zlbm) & "'"

            dadapter = New OleDbDataAdapter(sql, conn2)
            dtb = New DataTable()
            dadapter.Fill(dtb)
            If dtb.Rows.Count > 0 Then
                pointinsertstr = dtb.Rows(0).Item("GXBM")


            Else
                sql = "select * from gxdbm where DTZFSW = '" & "直线点" & "' and GXZL  =" & "'" & SqlText(zlbm) & "'"

                dadapter = New OleDbDataAdapter(sql, conn2)
                dtb = New DataTable()
                dadapter.Fill(dtb)
                If dtb.Rows.Count > 0 Then
                    pointinsertstr = dtb.Rows(0).Item("GXBM")


                End If

            End If

            string_val1.Append("'" & SqlText(pointinsertstr) & "',")
            string_val2.Append("[Code],")

            ' Visibility is 明显 when the point has an appendage or a ground structure and 隐蔽
            ' otherwise; Update never writes this column.
            visibility = "隐蔽"
            If (Subsid <> "") Or (SurfBldg <> "") Then
                visibility = "明显"

            End If


            string_val1.Append("'" & visibility & "',")
            string_val2.Append("[Visibility],")


            ' Every item ended with a comma, so one character is cut from each builder to drop the
            ' trailing comma before both go into the statement.
            string_val1.Length -= 1
            string_val2.Length -= 1

            sql = "insert into Point(" & string_val2.ToString & ") values(" & string_val1.ToString & ")"


            cmd = New OleDbCommand(sql, conn1)
            cmd.ExecuteNonQuery()


            ' Reads the new row back by its number so DataRow holds the stored values that the
            ' next Update compares against.
            sql = "select * from Point where dh = '" & SqlText(_pointNumber) & "'"
            dtb = New DataTable()
            dadapter = New OleDbDataAdapter(sql, conn1)
            dadapter.Fill(dtb)
            If dtb.Rows.Count > 0 Then
                DataRow = dtb.Rows(0)

            End If


        End Sub
        ''' <summary>
        ''' Removes the Point row whose dh equals the current number, using the Access "delete *
        ''' from" form; Line and ZB rows that refer to the point are left as they are.
        ''' </summary>
        Sub deletePoint(ByVal conn1 As OleDbConnection)
            Dim cmd As OleDbCommand
            Dim sql As String
            sql = "delete  * from Point where dh = '" & SqlText(_pointNumber) & "'"
            cmd = New OleDbCommand(sql, conn1)
            cmd.ExecuteNonQuery()


        End Sub

        ''' <summary>
        ''' Doubles each single quote so a value can sit inside the '...' literals that every
        ''' statement above builds, for example Lane's End becomes Lane''s End.
        ''' </summary>
        Private Shared Function SqlText(ByVal value As String) As String
            Return Replace(value, "'", "''")
        End Function


    End Class

    <TypeConverterAttribute(GetType(PropertyOrdering.PropertySorter))> _
    Partial Class GSPoint

        ''' <summary>
        ''' Public copy of this point's Point row as last read; Insert and Update replace it after
        ''' writing, and Update reads the previous X, Y, High and dh from it.
        ''' </summary>
        Public DataRow As System.Data.DataRow

        Private _pointId As Long
        ''' <summary>
        ''' Used only as the second argument to cfdh when a new point number is checked.
        ''' </summary>
        Private dbSource As String
        Private Type As String                              '　1.管线点类别
        Private _pointNumber As String                      '　2.预编点号
        Private Feature As String                           '   3.点特征
        Private Subsid As String                            '   4.附属物
        Private SurfBldg As String                          '   5.地面构筑物
        Private FeaMaterial As String                       '　7.材料
        Private Model As String                             '　8.附属物类型
        Private [Interface] As String                       '   9.接口方式
        ''' <summary>
        ''' MapCode measures _coordX from 8000 and _coordY from 80000, each in 500-unit steps.
        ''' </summary>
        Private _coordX As Double                           '  10.平面纵坐标
        Private _coordY As Double                           '  11.平面横坐标
        Private High As Double                              '  12.地面高程
        Private PointPosition As PointPositionEnum          '  13.位置  人行道1、车行道2、辅道3、绿化4、其它5填写数字
        Private Address As String                           '  14.道路名称
        Private Note As String                              '  15.备注
        Private WellDeep As Double                          '  16.井底深
        Private WellShape As String                         '  17.井盖形状
        Private WellMaterial As String                      '  18.井盖材质
        Private WellSize As String                          '  19.井盖尺寸
        Private Offset As String                            '  20.偏心点
        ''' <summary>
        ''' An unset DateTime is Date.MinValue, which Update writes as Null for MDate and SDate.
        ''' </summary>
        Private MDate As DateTime                           '  21.埋设日期
        Private SDate As DateTime                           '  22.探测日期
        Private Belong As String                            '  23.权属单位
        Private SUnit As String                             '  24.探测单位
        Private [Operator] As String                        '  25.运营单位
        Private Spec As String                              '  26.配件规格
        Private DataSource As DataSourceEnum                '  27.数据来源
        Private status As statusEnum                        '　28.现状

        ''' <summary>
        ''' The numeric prefixes in the Category names keep the groups in order, and each
        ''' PropertyOrderAttribute number serves the PropertySorter converter on the class; GS_Type
        ''' is this property's TypeConverter.
        ''' </summary>
        <Category("1.基本属性"), PropertyOrdering.PropertyOrderAttribute(1), Description("管线点类别"), TypeConverterAttribute(GetType(GS_Type))> _
        Public Property 管线点类别() As String
            Get
                Return Type
            End Get
            Set(ByVal value As String)
                Type = value
            End Set
        End Property

        <Category("1.基本属性"), PropertyOrdering.PropertyOrderAttribute(3), Description("管点预编点号")> _
        Public Property 管点预编点号() As String
            Get
                Return _pointNumber
            End Get
            Set(ByVal value As String)
                ' The new number is checked with cfdh before it is stored; when cfdh returns True,
                ' a 点号重复 message appears and the setter returns, so _pointNumber keeps its
                ' previous value and the grid sees no exception. Because Update renames Line and
                ' ZB rows only when _pointNumber differs from the stored dh, a rejected number
                ' leaves those tables alone too.
                Dim isDuplicate As Boolean = cfdh(value, dbSource)
                If isDuplicate Then
                    MsgBox("点号重复", MsgBoxStyle.OkOnly)
                    Return
                End If
                _pointNumber = value
            End Set
        End Property

        <Category("1.基本属性"), PropertyOrdering.PropertyOrderAttribute(4), Description(""), TypeConverterAttribute(GetType(GS_Feature))> _
        Public Property 点特征() As String
            Get
                Return Feature
            End Get
            Set(ByVal value As String)
                Feature = value
            End Set
        End Property

        <Category("1.基本属性"), PropertyOrdering.PropertyOrderAttribute(5), Description(""), TypeConverterAttribute(GetType(GS_Subsid))> _
        Public Property 附属物() As String
            Get
                Return Subsid
            End Get
            Set(ByVal value As String)
                Subsid = value
            End Set
        End Property

        <Category("1.基本属性"), PropertyOrdering.PropertyOrderAttribute(6), Description(""), TypeConverterAttribute(GetType(GS_SurfBldg))> _
        Public Property 地面构筑物() As String
            Get
                Return SurfBldg
            End Get
            Set(ByVal value As String)
                SurfBldg = value
            End Set
        End Property

        <Category("1.基本属性"), PropertyOrdering.PropertyOrderAttribute(7), Description("点特征、附属物和地面建（构）筑物的材质")> _
        Public Property 点特征材质() As String
            Get
                Return FeaMaterial
            End Get
            Set(ByVal value As String)
                FeaMaterial = value
            End Set
        End Property

        <Category("1.基本属性"), PropertyOrdering.PropertyOrderAttribute(8), Description("对应于管线点附属物的类型，如弹性座封阀、普通闸阀、控制柜、控制箱等")> _
        Public Property 附属物类型() As String
            Get
                Return Model
            End Get
            Set(ByVal value As String)
                Model = value
            End Set
        End Property

        <Category("1.基本属性"), PropertyOrdering.PropertyOrderAttribute(9), Description("对应于管线点附属物的接口方式"), TypeConverterAttribute(GetType(GS_Interface))> _
        Public Property 接口方式() As String
            Get
                Return [Interface]
            End Get
            Set(ByVal value As String)
                [Interface] = value
            End Set
        End Property

        ''' <summary>
        ''' The grid edits this value through pEditor, registered as its UITypeEditor; 0 leaves the
        ''' stored X as it is on Update but is written as 0 by Insert.
        ''' </summary>
        <Category("2.位置"), PropertyOrdering.PropertyOrderAttribute(10), Description("采用深圳市独立坐标系，为平面纵坐标"), Editor(GetType(pEditor), GetType(UITypeEditor))> _
        Public Property X坐标() As Double
            Get
                Return _coordX
            End Get
            Set(ByVal value As Double)
                _coordX = value
            End Set
        End Property

        <Category("2.位置"), PropertyOrdering.PropertyOrderAttribute(11), Description("采用深圳市独立坐标系，为平面横坐标"), Editor(GetType(pEditor), GetType(UITypeEditor))> _
        Public Property Y坐标() As Double
            Get
                Return _coordY
            End Get
            Set(ByVal value As Double)
                _coordY = value
            End Set
        End Property

        ''' <summary>
        ''' Changing this value makes Update shift the bottom and crown elevations of every line
        ''' that starts or ends at the point by the same amount.
        ''' </summary>
        <Category("2.位置"), PropertyOrdering.PropertyOrderAttribute(12), Description("地面高程"), Editor(GetType(pEditor), GetType(UITypeEditor))> _
        Public Property 地面高程() As Double
            Get
                Return High
            End Get
            Set(ByVal value As Double)
                High = value
            End Set
        End Property

        ''' <summary>
        ''' The grid shows enum names, while the database stores the digits 1 to 5.
        ''' </summary>
        <Category("2.位置"), PropertyOrdering.PropertyOrderAttribute(13), Description("1人行道、2车行道、3辅道、4绿化、5其它")> _
        Public Property 位置() As PointPositionEnum
            Get
                Return PointPosition
            End Get
            Set(ByVal value As PointPositionEnum)
                PointPosition = value
            End Set
        End Property

        <Category("2.位置"), PropertyOrdering.PropertyOrderAttribute(14), Description("填写管线点所在的道路名称或具体的地址。当测区内有道路，但是调查图上和实地都无道路名称时，此项填""无""")> _
        Public Property 道路名称() As String
            Get
                Return Address
            End Get
            Set(ByVal value As String)
                Address = value
            End Set
        End Property

        <Category("3.主要属性"), PropertyOrdering.PropertyOrderAttribute(15), Description("特殊情况的说明，例如窨井中的障碍物、隔栅等")> _
        Public Property 备注() As String
            Get
                Return Note
            End Get
            Set(ByVal value As String)
                Note = value
            End Set
        End Property

        <Category("3.主要属性"), PropertyOrdering.PropertyOrderAttribute(16), Description("管线井的井底相对于管线点地表的埋深")> _
        Public Property 井底深() As Double
            Get
                Return WellDeep
            End Get
            Set(ByVal value As Double)
                WellDeep = value
            End Set
        End Property

        <Category("3.主要属性"), PropertyOrdering.PropertyOrderAttribute(17), Description("井盖的形状，填写圆形、矩形"), TypeConverterAttribute(GetType(GX_WellShape))> _
        Public Property 井盖形状() As String
            Get
                Return WellShape
            End Get
            Set(ByVal value As String)
                WellShape = value
            End Set
        End Property

        <Category("3.主要属性"), PropertyOrdering.PropertyOrderAttribute(18), Description("井盖的材料，填写铸铁、钢筋混凝土、复合材料、砼等")> _
        Public Property 井盖材质() As String
            Get
                Return WellMaterial
            End Get
            Set(ByVal value As String)
                WellMaterial = value
            End Set
        End Property

        <Category("3.主要属性"), PropertyOrdering.PropertyOrderAttribute(19), Description("井盖的尺寸，填写井盖的直径或长X宽")> _
        Public Property 井盖尺寸() As String
            Get
                Return WellSize
            End Get
            Set(ByVal value As String)
                WellSize = value
            End Set
        End Property

        <Category("3.主要属性"), PropertyOrdering.PropertyOrderAttribute(20), Description("若此管线点为""偏心点""，则填写其偏离的窨井对应的管线点编号")> _
        Public Property 管偏井的点号() As String
            Get
                Return Offset
            End Get
            Set(ByVal value As String)
                Offset = value
            End Set
        End Property

        ''' <summary>
        ''' Left at the default Date.MinValue, this date becomes Null in Update but that value's
        ''' text in Insert.
        ''' </summary>
        <Category("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(21), Description("填写年、月、日之间用"" / ""连接，如：2010/03/10。若月日不清，可用01代替")> _
        Public Property 埋设日期() As DateTime
            Get
                Return MDate
            End Get
            Set(ByVal value As DateTime)
                MDate = value
            End Set
        End Property

        <Category("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(22), Description("填写年、月、日之间用"" / ""连接，如：2010/03/10。")> _
        Public Property 探测日期() As DateTime
            Get
                Return SDate
            End Get
            Set(ByVal value As DateTime)
                SDate = value
            End Set
        End Property

        <Category("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(23), Description("根据登记的权属单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        Public Property 权属单位() As String
            Get
                Return Belong
            End Get
            Set(ByVal value As String)
                Belong = value
            End Set
        End Property

        <Category("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(24), Description("根据登记的探测单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        Public Property 探测单位() As String
            Get
                Return SUnit
            End Get
            Set(ByVal value As String)
                SUnit = value
            End Set
        End Property

        <Category("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(25), Description("根据登记的运营单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
        Public Property 运营单位() As String
            Get
                Return [Operator]
            End Get
            Set(ByVal value As String)
                [Operator] = value
            End Set
        End Property

        <Category("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(26), Description("弯头：管径×度数；三通：主口径×分口径；变径：大口径×小口径；")> _
        Public Property 配件规格() As String
            Get
                Return Spec
            End Get
            Set(ByVal value As String)
                Spec = value
            End Set
        End Property

        <Category("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(27), Description("1探测、2施工图、3竣工图、4推测")> _
        Public Property 数据来源() As DataSourceEnum
            Get
                Return DataSource
            End Get
            Set(ByVal value As DataSourceEnum)
                DataSource = value
            End Set
        End Property

        ''' <summary>
        ''' statusEnum counts from 0, matching the 0 to 3 in this description, while 位置 and 数据来源
        ''' count from 1.
        ''' </summary>
        <Category("4.其他属性"), PropertyOrdering.PropertyOrderAttribute(28), Description("0新建、1改建、2扩建、3报废")> _
        Public Property 现状() As statusEnum
            Get
                Return status
            End Get
            Set(ByVal value As statusEnum)
                status = value
            End Set
        End Property


    End Class

End Class
