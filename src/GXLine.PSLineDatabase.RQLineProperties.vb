' Saves a pipe segment to an OLE DB table named Line, and declares the fields a property grid
' shows for editing segments. Insert writes each segment twice: a '+' row from start to end, and a
' '-' row with start and end swapped. It then reads both new row IDs back into FirstRecordId and
' SecondRecordId. InsertDX writes a single row in a direction the caller picks, UpdateDX rewrites
' the row at FirstRecordId and adds bottom and crown elevations, and DeleteLine removes the rows
' at both stored IDs. Text values go in as positional "?" parameters collected by SqlText and
' bound by AddSqlValues; numbers, enums and dates are written into the SQL text, and each writer
' looks up a type code in gxbm on the second connection.
Imports System.ComponentModel
Imports PipelineTools.PropertyOrdering
Imports System.Drawing.Design
Imports System.Data.OleDb
Imports System.Text

Partial Public Class GXLine
    Partial Public Class PSLine

        ''' <summary>
        ''' The writers store this value by name through status.ToString, so the column holds the
        ''' member's text, not its ordinal.
        ''' </summary>
        Public Enum statusEnum      '管线状态
            新建
            改建
            扩建
            报废
        End Enum
        ''' <summary>
        ''' The members are numbered 1 to 4, but the writers store DataSource.ToString. The database
        ''' therefore receives the member name (for example 探测), not the number.
        ''' </summary>
        Public Enum DataSourceEnum      '数据来源
            探测 = 1
            施工图 = 2
            竣工图 = 3
            推测 = 4
        End Enum
        ''' <summary>
        ''' Supplies the fixed code list that a property grid offers through this converter. These
        ''' four codes are also the ones UpdateDX treats as having their depth measured to the pipe
        ''' bottom.
        ''' </summary>
        Public Class PS_Type
            Inherits StringArray
            Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim ary As String() = {"HS", "YS", "WS", "AS"}
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(ary)
            End Function
        End Class
        ''' <summary>
        ''' Same pattern as PS_Type: the override builds a new array on each call and returns it as
        ''' the standard values for a material property.
        ''' </summary>
        Public Class GX_Material
            Inherits StringArray
            Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim ary As String() = {"砼", "PVC", "砖", "钢", "铸铁", "玻璃钢", "塑料", "陶瓷", "塑胶", "铁", "其它"}
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(ary)
            End Function
        End Class

        ''' <summary>
        ''' Same pattern again, listing the joint kinds offered for the interface property.
        ''' </summary>
        Public Class PS_Interface
            Inherits StringArray
            Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim ary As String() = {"柔性接口", "刚性接口", "焊接", "热熔", "粘接", "其它"}
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(ary)
            End Function
        End Class

        ''' <summary>
        ''' Records value as the next positional parameter and returns the "?" placeholder to splice
        ''' into the SQL. OLE DB binds "?" by position, so the order of SqlText calls on one list
        ''' must match the order of the placeholders in the final statement. Nothing becomes an
        ''' empty string, so the column receives "" rather than Null.
        ''' </summary>
        Private Shared Function SqlText(ByVal values As List(Of String), ByVal value As String) As String
            If value Is Nothing Then
                value = ""
            End If
            values.Add(value)
            Return "?"
        End Function

        Private Shared Sub AddSqlValues(ByVal command As OleDbCommand, ByVal values As List(Of String))
            For Each value As String In values
                command.Parameters.AddWithValue("@p" & command.Parameters.Count, value)
            Next
        End Sub

        ''' <summary>
        ''' Updates the row at FirstRecordId in up to four statements, run in this order: the
        ''' descriptive columns, then the six coordinates, then the computed bottom and crown
        ''' elevations, then the point codes and Lno. No transaction is used here, so an exception
        ''' in a later statement leaves the earlier updates applied.
        ''' </summary>
        Public Sub UpdateDX(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection)
            Dim sqlselect As String
            Dim myreader As OleDbDataReader
            Dim sqlupdate As String
            Dim odcommand As OleDbCommand
            Dim myAdapter As OleDbDataAdapter
            Dim myTable As DataTable
            Dim values As New List(Of String)

            Dim sql As New StringBuilder
            ' Every fragment ends with a comma, and the last one is trimmed once after the final
            ' column. A new column must call SqlText in the same order its "?" appears in the
            ' text.
            sql.Append("Type = " & SqlText(values, Type) & ",")
            sql.Append("qdh = " & SqlText(values, StartPreCode) & ",")
            ' Numeric columns are joined into the SQL as text in the current culture's number
            ' format; they are not bound as parameters.
            sql.Append("S_Deep = " & S_Deep & ",")
            sql.Append("zdh = " & SqlText(values, EndPreCode) & ",")
            sql.Append("E_Deep = " & E_Deep & ",")
            sql.Append("PSize = " & SqlText(values, PSize) & ",")
            sql.Append("EmBed = " & SqlText(values, EmbedMode) & ",")
            sql.Append("Material = " & SqlText(values, Material) & ",")
            sql.Append("ServiceLife = " & ServiceLife & ",")
            sql.Append("Address = " & SqlText(values, Address) & ",")
            sql.Append("[Note] = " & SqlText(values, Note) & ",")
            sql.Append("Interface = " & SqlText(values, [Interface]) & ",")
            sql.Append("status = '" & status.ToString & "',")
            ' Date.MinValue stands for no date and is written as SQL Null. Any other date goes in
            ' as quoted ToLongDateString text in the current culture.
            sql.Append("MDate = " & If(MDate = Date.MinValue, "Null", "'" & MDate.ToLongDateString & "'") & ",")
            sql.Append("SDate = " & If(SDate = Date.MinValue, "Null", "'" & SDate.ToLongDateString & "'") & ",")
            sql.Append("Belong = " & SqlText(values, Belong) & ",")
            sql.Append("SUnit = " & SqlText(values, SUnit) & ",")
            sql.Append("Operator = " & SqlText(values, [Operator]) & ",")
            sql.Append("DataSource = '" & DataSource.ToString & "',")
            sql.Append("LLong = " & SqlText(values, LLong) & ",")
            sql.Append("SType = " & SqlText(values, SType) & ",")
            sql.Append("Plan = " & SqlText(values, Plan) & ",")
            ' The gxbm lookup uses its own keyValues list, so its placeholder does not disturb the
            ' positions already collected in values.
            Dim code As String = ""
            Dim keyValues As New List(Of String)
            sqlselect = "select * from gxbm where GXZL = " & SqlText(keyValues, Type)
            myAdapter = New OleDbDataAdapter(sqlselect, conn2)
            AddSqlValues(myAdapter.SelectCommand, keyValues)
            myTable = New DataTable
            myAdapter.Fill(myTable)
            ' Only the first matching gxbm row is used, and with no match Code is written as an
            ' empty string. A Type of Nothing is looked up as "", because SqlText converts it.
            If myTable.Rows.Count > 0 Then

                code = myTable.Rows(0).Item("GXBM").ToString
            End If
            sql.Append("Code = " & SqlText(values, code) & ",")
            ' Gxbh joins the two point codes with nothing between them; for example, "J1" and "J2"
            ' give "J1J2".
            sql.Append("Gxbh = " & SqlText(values, StartPreCode & EndPreCode) & ",")
            Dim str As String = Module1.Getdalei(Type)
            sql.Append("ZType = " & SqlText(values, str) & ",")

            ' Drops the final comma. The list cannot be empty here, because every column above is
            ' appended unconditionally.
            sql.Length = sql.Length - 1
            ' FirstRecordId is joined into the WHERE clause, so it must already hold a row ID,
            ' such as the one Insert or InsertDX reads back. If it matches no row, the update
            ' changes zero rows.
            sqlupdate = "update Line set " & sql.ToString & " where ID=" & FirstRecordId
            odcommand = New OleDbCommand(sqlupdate, conn1)
            AddSqlValues(odcommand, values)
            odcommand.ExecuteNonQuery()

            ' Coordinates are rewritten in a separate statement after the main update, using each
            ' Double's ToString.
            sqlupdate = "update Line set startx=" & startx.ToString & ",starty=" & _
                            starty.ToString & ",starth=" & starth.ToString & ",endx=" & _
                            endx.ToString & ",endy=" & endy.ToString & ",endh=" & _
                            endh.ToString & " where line.ID=" & FirstRecordId
            odcommand = New OleDbCommand(sqlupdate, conn1)
            odcommand.ExecuteNonQuery()
            '添加开始和结束的管块深度，注意判断是否是管沟
            Dim b1 As Boolean = startx > 0 And starty > 0 And endx > 0 And endy > 0
            ' Any conversion failure in this block (blank size part, "X" in lower case or first,
            ' units inside PSize) is shown in a message box, and only the bottom/crown update is
            ' skipped.
            Try
                ' VB string comparison treats Nothing as equal to "", so a missing type skips the
                ' elevation block just as an empty one does.
                If Type <> "" Then
                    Dim PSize_temp As String = PSize
                    Dim HSize As String = "0"
                    Dim S_Deep_temp As String = "", E_Deep_temp As String = ""
                    Dim E_Deep_tempb As String = ""
                    Dim EmBed_temp As String = EmbedMode
                    Dim starth_temp As Double = starth
                    Dim endh_temp As Double = endh
                    S_Deep_temp = S_Deep.ToString
                    E_Deep_tempb = E_Deep.ToString
                    Dim startbottom As String = "0"
                    Dim startcrow As String = "0"
                    Dim endbottom As String = "0"
                    Dim endcrow As String = "0"
                    ' An empty size is read as 0. The height is then 0, so bottom and crown come
                    ' out the same.
                    If PSize_temp = "" Then
                        PSize_temp = "0"
                    End If
                    Dim m As Integer = 0
                    ' The search is case-sensitive and takes the part after the first upper-case X
                    ' as the height in millimetres. For example, "800X600" gives m = 3 and HSize
                    ' 0.6 m, while "300" has no X and gives 0.3.
                    m = PSize_temp.IndexOf("X")
                    ' The test is m > 0, not m >= 0, so a size that starts with X falls to the
                    ' else branch, where the whole string must convert as a number.
                    If m > 0 Then
                        HSize = (Convert.ToDouble(PSize_temp.Substring(m + 1)) / 1000).ToString
                    Else
                        HSize = Convert.ToString(Convert.ToDouble(PSize_temp) / 1000)
                    End If
                    ' For these four types the depth is measured to the pipe bottom. With starth
                    ' 10.5, S_Deep 1.5 and HSize 0.5, startbottom is 9 and startcrow is 9.5.
                    If Type = "HS" Or Type = "YS" Or Type = "WS" Or Type = "AS" Then
                        startbottom = Convert.ToString(starth_temp - Convert.ToDouble(S_Deep_temp)).Trim()
                        startcrow = Convert.ToString(starth_temp - Convert.ToDouble(S_Deep_temp) + Convert.ToDouble(HSize)).Trim()

                    Else
                        ' The trench modes named here follow the same rule as the four types
                        ' above: depth to the bottom, and the crown one height higher.
                        If EmBed_temp = "方沟" Or EmBed_temp = "管沟" Or EmBed_temp = "矩形管沟" Then
                            startbottom = Convert.ToString(starth_temp - Convert.ToDouble(S_Deep_temp)).Trim()
                            startcrow = Convert.ToString(starth_temp - Convert.ToDouble(S_Deep_temp) + Convert.ToDouble(HSize)).Trim()
                        Else
                            ' Every other pipe has its depth measured to the crown. With the same
                            ' 10.5, 1.5 and 0.5, startcrow is 9 and startbottom is 8.5.
                            startbottom = Convert.ToString(starth_temp - Convert.ToDouble(S_Deep_temp) - Convert.ToDouble(HSize)).Trim()
                            startcrow = Convert.ToString(starth_temp - Convert.ToDouble(S_Deep_temp)).Trim()
                        End If
                    End If
                    ' The end elevations repeat the same three cases with endh and E_Deep, so a
                    ' change to one side's rule needs the same change on the other side.
                    If Type = "HS" Or Type = "YS" Or Type = "WS" Or Type = "AS" Then
                        endbottom = Convert.ToString(endh - Convert.ToDouble(E_Deep_tempb)).Trim()
                        endcrow = Convert.ToString(endh - Convert.ToDouble(E_Deep_tempb) + Convert.ToDouble(HSize)).Trim()
                    Else
                        If EmBed_temp = "方沟" Or EmBed_temp = "管沟" Or EmBed_temp = "矩形管沟" Then
                            endbottom = Convert.ToString(endh - Convert.ToDouble(E_Deep_tempb)).Trim()
                            endcrow = Convert.ToString(endh - Convert.ToDouble(E_Deep_tempb) + Convert.ToDouble(HSize)).Trim()
                        Else
                            endbottom = Convert.ToString(endh - Convert.ToDouble(E_Deep_tempb) - Convert.ToDouble(HSize)).Trim()
                            endcrow = Convert.ToString(endh - Convert.ToDouble(E_Deep_tempb)).Trim()
                        End If
                    End If

                    ' The four results are stored as quoted text built from Double.ToString, not
                    ' as numeric literals.
                    sqlupdate = "update line set startbottom='" & startbottom & _
                    "',endbottom='" & endbottom & "',startcrow='" & startcrow & "',endcrow='" & _
                    endcrow & "' where ID=" & FirstRecordId
                    odcommand = New OleDbCommand(sqlupdate, conn1)
                    odcommand.ExecuteNonQuery()
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            ' VB's And evaluates both operands, but each Nothing test here is self-contained. The
            ' Length tests on the next line therefore run only for points that are not Nothing.
            If Not S_Point Is Nothing And Not E_Point Is Nothing Then
                ' Lno is built only when both codes are longer than six characters. It joins Type,
                ' Prj_No and the last six characters of each point; for example, "WS", "P1",
                ' "AB000012" and "AB000034" give "WSP1000012000034".
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    ' Prj_No comes from the stored DataRow, which Insert and InsertDX set from the
                    ' row they read back. This read sits outside the Try, so a missing row or
                    ' column ends the method with an exception.
                    Dim Prj_No As String = DataRow("Prj_No")
                    LineNumber = Type & Prj_No & S_Point.Substring(S_Point.Length - 6) & E_Point.Substring(E_Point.Length - 6)
                    Dim lno1 As String = Type & Prj_No & E_Point.Substring(E_Point.Length - 6) & S_Point.Substring(S_Point.Length - 6)
                    Dim pointValues As New List(Of String)
                    ' This statement uses its own parameter list, bound in the order S_Point,
                    ' E_Point, Lno.
                    sqlupdate = "update Line set S_Point=" & SqlText(pointValues, S_Point) & ",E_Point=" & SqlText(pointValues, E_Point) & ",Lno=" & SqlText(pointValues, LineNumber) & " where ID=" & FirstRecordId
                    odcommand = New OleDbCommand(sqlupdate, conn1)
                    AddSqlValues(odcommand, pointValues)
                    odcommand.ExecuteNonQuery()
                End If
            End If


        End Sub
        ''' <summary>
        ''' Inserts two rows that share one column list. The forward row (Setup, values) has Flowdir
        ''' '+'. The reverse row (Setup2, values2) has start and end codes, depths, coordinates,
        ''' points, Gxbh and Lno swapped, and Flowdir '-'. The new IDs are then read into
        ''' FirstRecordId and SecondRecordId, which DeleteLine uses.
        ''' </summary>
        Public Sub Insert(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String)
            Dim sqlselect As String
            Dim sqlinsert As String
            Dim myreader As OleDbDataReader
            Dim odcommand As OleDbCommand
            Dim myAdapter As OleDbDataAdapter
            Dim myTable As DataTable
            Dim Setup As New StringBuilder
            Dim Setup2 As New StringBuilder
            Dim Sqlstr As New StringBuilder
            Dim values As New List(Of String)
            Dim values2 As New List(Of String)


            ' Each column appended to Sqlstr must be matched by exactly one Setup append and one
            ' Setup2 append; otherwise both value lists drift out of line with the columns.
            Setup.Append(SqlText(values, Prj_Name) & ",")
            Setup2.Append(SqlText(values2, Prj_Name) & ",")
            Sqlstr.Append("[Prj_Name],")
            Setup.Append(SqlText(values, Prj_No) & ",")
            Setup2.Append(SqlText(values2, Prj_No) & ",")
            Sqlstr.Append("[Prj_No],")

            Setup.Append(SqlText(values, Type) & ",")
            Setup2.Append(SqlText(values2, Type) & ",")
            Sqlstr.Append("[Type],")
            Dim dalei As String = Module1.Getdalei(Type)

            Setup.Append(SqlText(values, dalei) & ",")
            Setup2.Append(SqlText(values2, dalei) & ",")
            Sqlstr.Append("[ZType],")
            ' From here on, Setup2 swaps start and end. With StartPreCode "J1" and EndPreCode
            ' "J2", the forward row gets qdh J1 and zdh J2, and the reverse row gets qdh J2 and
            ' zdh J1.
            Setup.Append(SqlText(values, StartPreCode) & ",")              '起点预编点号
            Setup2.Append(SqlText(values2, EndPreCode) & ",")              '起点预编点号
            Sqlstr.Append("[qdh],")

            Setup.Append(S_Deep & ",")               '起点埋深
            Setup2.Append(E_Deep & ",")               '起点埋深
            Sqlstr.Append("[S_Deep],")

            Setup.Append(SqlText(values, EndPreCode) & ",")              '终点预编点号
            Setup2.Append(SqlText(values2, StartPreCode) & ",")              '终点预编点号

            Sqlstr.Append("[zdh],")
            Setup.Append(E_Deep & ",")                '终点埋深
            Setup2.Append(S_Deep & ",")
            Sqlstr.Append("[E_Deep],")

            Setup.Append(SqlText(values, PSize) & ",")              '管径或断面尺寸
            Setup2.Append(SqlText(values2, PSize) & ",")              '管径或断面尺寸
            Sqlstr.Append("[PSize],")
            Setup.Append(SqlText(values, EmbedMode) & ",")           '埋设方式
            Setup2.Append(SqlText(values2, EmbedMode) & ",")           '埋设方式
            Sqlstr.Append("[EmBed],")
            Setup.Append(SqlText(values, Material) & ",")        '材质
            Setup2.Append(SqlText(values2, Material) & ",")        '材质
            Sqlstr.Append("[Material],")
            Setup.Append(ServiceLife & ",")         '使用寿命
            Setup2.Append(ServiceLife & ",")         '使用寿命
            Sqlstr.Append("[ServiceLife],")

            ' Coordinates swap the same way, so the '-' row starts at the forward row's end point.
            Setup.Append(startx & ",")              '起点x
            Setup2.Append(endx & ",")              '起点x
            Sqlstr.Append("[startx],")
            Setup.Append(starty & ",")
            Setup2.Append(endy & ",")
            Sqlstr.Append("[starty],")
            Setup.Append(starth & ",")
            Setup2.Append(endh & ",")
            Sqlstr.Append("[starth],")
            Setup.Append(endx & ",")
            Setup2.Append(startx & ",")
            Sqlstr.Append("[endx],")
            Setup.Append(endy & ",")
            Setup2.Append(starty & ",")
            Sqlstr.Append("[endy],")
            Setup.Append(endh & ",")
            Setup2.Append(starth & ",")
            Sqlstr.Append("[endh],")
            Setup.Append(SqlText(values, Address) & ",")        '建设地点
            Setup2.Append(SqlText(values2, Address) & ",")        '建设地点
            Sqlstr.Append("[Address],")
            Setup.Append(SqlText(values, Note) & ",")           '备注
            Setup2.Append(SqlText(values2, Note) & ",")           '备注
            Sqlstr.Append("[Note],")
            Setup.Append(SqlText(values, [Interface]) & ",")      '管线接口
            Setup2.Append(SqlText(values2, [Interface]) & ",")      '管线接口
            Sqlstr.Append("[Interface],")
            Setup.Append("'" & status.ToString & "',")      '管线状态
            Setup2.Append("'" & status.ToString & "',")      '管线状态
            Sqlstr.Append("[status],")
            ' Unlike UpdateDX, this method does not check dates against Date.MinValue, so an unset
            ' date is written as that value's long-date text.
            Setup.Append("'" & MDate.ToLongDateString & "',")    '起止时间
            Setup2.Append("'" & MDate.ToLongDateString & "',")    '起止时间
            Sqlstr.Append("[MDate],")
            Setup.Append("'" & SDate.ToLongDateString & "',")    '起止时间
            Setup2.Append("'" & SDate.ToLongDateString & "',")    '起止时间
            Sqlstr.Append("[SDate],")
            Setup.Append(SqlText(values, Belong) & ",")         '管线产权单位编号
            Setup2.Append(SqlText(values2, Belong) & ",")         '管线产权单位编号
            Sqlstr.Append("[Belong],")
            Setup.Append(SqlText(values, SUnit) & ",")           '测绘单位
            Setup2.Append(SqlText(values2, SUnit) & ",")           '测绘单位
            Sqlstr.Append("[SUnit],")
            Setup.Append(SqlText(values, [Operator]) & ",")        '测量者
            Setup2.Append(SqlText(values2, [Operator]) & ",")        '测量者
            Sqlstr.Append("[Operator],")
            Setup.Append("'" & DataSource.ToString & "',")      '数据来源
            Setup2.Append("'" & DataSource.ToString & "',")      '数据来源
            Sqlstr.Append("[DataSource],")
            Setup.Append(SqlText(values, LLong) & ",")         '坐标系
            Setup2.Append(SqlText(values2, LLong) & ",")         '坐标系
            Sqlstr.Append("[LLong],")
            Setup.Append(SqlText(values, SType) & ",")         '测量方法
            Setup2.Append(SqlText(values2, SType) & ",")         '测量方法
            Sqlstr.Append("[SType],")
            Setup.Append(SqlText(values, Plan) & ",")          '方案
            Setup2.Append(SqlText(values2, Plan) & ",")          '方案
            Sqlstr.Append("[Plan],")
            ' Gxbh follows each row's direction: "J1J2" for the '+' row and "J2J1" for the '-'
            ' row.
            Setup.Append(SqlText(values, StartPreCode & EndPreCode) & ",")
            Setup2.Append(SqlText(values2, EndPreCode & StartPreCode) & ",")
            Sqlstr.Append("[Gxbh],")
            Setup.Append(SqlText(values, S_Point) & ",")
            Setup2.Append(SqlText(values2, E_Point) & ",")
            Sqlstr.Append("[S_Point],")
            Setup.Append(SqlText(values, E_Point) & ",")
            Setup2.Append(SqlText(values2, S_Point) & ",")
            Sqlstr.Append("[E_Point],")
            ' Lno is added to both rows or to neither, which keeps the column count equal. The
            ' reverse row's number puts the last six characters of E_Point first.
            If Not S_Point Is Nothing And Not E_Point Is Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    LineNumber = Type & Prj_No & S_Point.Substring(S_Point.Length - 6) & E_Point.Substring(E_Point.Length - 6)
                    Setup.Append(SqlText(values, LineNumber) & ",")
                    Setup2.Append(SqlText(values2, Type & Prj_No & E_Point.Substring(E_Point.Length - 6) & S_Point.Substring(S_Point.Length - 6)) & ",")
                    Sqlstr.Append("[Lno],")
                End If
            End If
            ' Flowdir is what tells the pair apart, and the read-back queries below depend on it.
            Setup.Append("'+',")
            Setup2.Append("'-',")
            Sqlstr.Append("[Flowdir],")
            Dim code As String = ""
            Dim keyValues As New List(Of String)
            ' One gxbm lookup serves both rows. It has its own parameter list, so values and
            ' values2 keep their order.
            sqlselect = "select * from gxbm where GXZL = " & SqlText(keyValues, Type)
            myAdapter = New OleDbDataAdapter(sqlselect, conn2)
            AddSqlValues(myAdapter.SelectCommand, keyValues)
            myTable = New DataTable
            myAdapter.Fill(myTable)
            If myTable.Rows.Count > 0 Then

                code = myTable.Rows(0).Item("GXBM").ToString
            End If
            Setup.Append(SqlText(values, code) & ",")
            Setup2.Append(SqlText(values2, code) & ",")
            Sqlstr.Append("[Code],")

            ' Removes the trailing comma from all three builders. None of them can be empty,
            ' because the unconditional columns come first.
            Setup.Length = Setup.Length - 1
            Setup2.Length = Setup2.Length - 1
            Sqlstr.Length = Sqlstr.Length - 1
            sqlinsert = "insert into Line(" & Sqlstr.ToString & ") values(" & Setup.ToString & ")"
            odcommand = New OleDbCommand(sqlinsert, conn1)
            AddSqlValues(odcommand, values)
            odcommand.ExecuteNonQuery()

            ' The reverse row reuses the same column list but binds its own parameter list.
            sqlinsert = "insert into Line(" & Sqlstr.ToString & ") values(" & Setup2.ToString & ")"
            odcommand = New OleDbCommand(sqlinsert, conn1)
            AddSqlValues(odcommand, values2)
            odcommand.ExecuteNonQuery()

            ' IDs are read back by their codes and Flowdir. If several rows share them, the one
            ' with the highest ID is taken; if none is found, the previous ID stays.
            keyValues = New List(Of String)
            sqlselect = "select * from Line where qdh = " & SqlText(keyValues, StartPreCode) & " and zdh = " & SqlText(keyValues, EndPreCode) & " and FlowDir = '+' order by ID desc"
            myTable = New DataTable
            myAdapter = New OleDbDataAdapter(sqlselect, conn1)
            AddSqlValues(myAdapter.SelectCommand, keyValues)
            myAdapter.Fill(myTable)

            If myTable.Rows.Count > 0 Then
                DataRow = myTable.Rows(0)
                ' FirstRecordId takes the row's first column as the ID. DataRow keeps the whole
                ' row, and UpdateDX later reads Prj_No from it.
                FirstRecordId = DataRow(0)

            End If

            keyValues = New List(Of String)
            ' The reverse row is found with the codes swapped and Flowdir '-'; its ID is read by
            ' column name.
            sqlselect = "select * from Line where qdh = " & SqlText(keyValues, EndPreCode) & " and zdh = " & SqlText(keyValues, StartPreCode) & " and FlowDir = '-' order by ID desc"
            myTable = New DataTable
            myAdapter = New OleDbDataAdapter(sqlselect, conn1)
            AddSqlValues(myAdapter.SelectCommand, keyValues)
            myAdapter.Fill(myTable)

            If myTable.Rows.Count > 0 Then
                SecondRecordId = myTable.Rows(0).Item("ID")
            End If

        End Sub
        ''' <summary>
        ''' Inserts a single row whose direction is given by lx. Only "+" and "-" are accepted.
        ''' Unlike Insert, nothing is swapped: the start and end fields are written as they stand,
        ''' whatever lx is.
        ''' </summary>
        Public Sub InsertDX(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String, ByVal lx As String)
            Dim sqlselect As String
            Dim sqlinsert As String
            Dim myreader As OleDbDataReader
            Dim odcommand As OleDbCommand
            Dim myAdapter As OleDbDataAdapter
            Dim myTable As DataTable
            Dim Setup As New StringBuilder
            Dim Sqlstr As New StringBuilder
            Dim values As New List(Of String)
            Setup.Append(SqlText(values, Prj_Name) & ",")
            Sqlstr.Append("[Prj_Name],")
            Setup.Append(SqlText(values, Prj_No) & ",")
            Sqlstr.Append("[Prj_No],")
            '管线种类
            Setup.Append(SqlText(values, Type) & ",")
            Sqlstr.Append("[Type],")
            Dim dalei As String = Module1.Getdalei(Type)
            Setup.Append(SqlText(values, dalei) & ",")
            Sqlstr.Append("[ZType],")
            Setup.Append(SqlText(values, StartPreCode) & ",")
            Sqlstr.Append("[qdh],")
            ' As in Insert, depths, service life and coordinates are joined into the SQL text
            ' rather than bound.
            Setup.Append(S_Deep & ",")
            Sqlstr.Append("[S_Deep],")


            Setup.Append(SqlText(values, EndPreCode) & ",")
            Sqlstr.Append("[zdh],")
            Setup.Append(E_Deep & ",")
            Sqlstr.Append("[E_Deep],")

            Setup.Append(SqlText(values, PSize) & ",")
            Sqlstr.Append("[PSize],")
            Setup.Append(SqlText(values, EmbedMode) & ",")
            Sqlstr.Append("[EmBed],")
            Setup.Append(SqlText(values, Material) & ",")
            Sqlstr.Append("[Material],")
            Setup.Append(ServiceLife & ",")
            Sqlstr.Append("[ServiceLife],")

            Setup.Append(startx & ",")
            Sqlstr.Append("[startx],")
            Setup.Append(starty & ",")
            Sqlstr.Append("[starty],")
            Setup.Append(starth & ",")
            Sqlstr.Append("[starth],")
            Setup.Append(endx & ",")
            Sqlstr.Append("[endx],")
            Setup.Append(endy & ",")
            Sqlstr.Append("[endy],")
            Setup.Append(endh & ",")
            Sqlstr.Append("[endh],")
            Setup.Append(SqlText(values, Address) & ",")
            Sqlstr.Append("[Address],")
            Setup.Append(SqlText(values, Note) & ",")
            Sqlstr.Append("[Note],")
            Setup.Append(SqlText(values, [Interface]) & ",")
            Sqlstr.Append("[Interface],")
            Setup.Append("'" & status.ToString & "',")
            Sqlstr.Append("[status],")
            Setup.Append("'" & MDate.ToLongDateString & "',")
            Sqlstr.Append("[MDate],")
            Setup.Append("'" & SDate.ToLongDateString & "',")
            Sqlstr.Append("[SDate],")
            Setup.Append(SqlText(values, Belong) & ",")
            Sqlstr.Append("[Belong],")
            Setup.Append(SqlText(values, SUnit) & ",")
            Sqlstr.Append("[SUnit],")
            Setup.Append(SqlText(values, [Operator]) & ",")
            Sqlstr.Append("[Operator],")
            Setup.Append("'" & DataSource.ToString & "',")
            Sqlstr.Append("[DataSource],")
            Setup.Append(SqlText(values, LLong) & ",")
            Sqlstr.Append("[LLong],")
            Setup.Append(SqlText(values, SType) & ",")
            Sqlstr.Append("[SType],")
            Setup.Append(SqlText(values, Plan) & ",")
            Sqlstr.Append("[Plan],")
            Setup.Append(SqlText(values, StartPreCode & EndPreCode) & ",")
            Sqlstr.Append("[Gxbh],")
            Setup.Append(SqlText(values, S_Point) & ",")
            Sqlstr.Append("[S_Point],")
            Setup.Append(SqlText(values, E_Point) & ",")
            Sqlstr.Append("[E_Point],")
            ' Lno is added only when both points are longer than six characters, using the same
            ' rule as Insert.
            If Not S_Point Is Nothing And Not E_Point Is Nothing Then
                If S_Point.Length > 6 And E_Point.Length > 6 Then
                    LineNumber = Type & Prj_No & S_Point.Substring(S_Point.Length - 6) & E_Point.Substring(E_Point.Length - 6)
                    Setup.Append(SqlText(values, LineNumber) & ",")
                    Sqlstr.Append("[Lno],")
                End If
            End If
            ' The whole insert, including the gxbm lookup, sits inside this check. Any lx other
            ' than "+" or "-" leaves the table, FirstRecordId and DataRow unchanged.
            If lx = "+" Or lx = "-" Then
                Setup.Append("'" & lx & "',")
                Sqlstr.Append("[Flowdir],")
                Dim code As String = ""
                Dim keyValues As New List(Of String)
                sqlselect = "select * from gxbm where GXZL = " & SqlText(keyValues, Type)
                myAdapter = New OleDbDataAdapter(sqlselect, conn2)
                AddSqlValues(myAdapter.SelectCommand, keyValues)
                myTable = New DataTable
                myAdapter.Fill(myTable)
                If myTable.Rows.Count > 0 Then

                    code = myTable.Rows(0).Item("GXBM").ToString
                End If
                Setup.Append(SqlText(values, code) & ",")
                Sqlstr.Append("[Code],")

                Setup.Length = Setup.Length - 1
                Sqlstr.Length = Sqlstr.Length - 1
                sqlinsert = "insert into Line(" & Sqlstr.ToString & ") values(" & Setup.ToString & ")"
                odcommand = New OleDbCommand(sqlinsert, conn1)
                AddSqlValues(odcommand, values)
                odcommand.ExecuteNonQuery()
                keyValues = New List(Of String)
                ' This read-back does not filter on FlowDir, so it takes the highest ID among all
                ' rows with these qdh and zdh, whatever their direction. SecondRecordId is never
                ' set by this method.
                sqlselect = "select * from Line where qdh = " & SqlText(keyValues, StartPreCode) & " and zdh = " & SqlText(keyValues, EndPreCode) & " order by ID desc"
                myTable = New DataTable
                myAdapter = New OleDbDataAdapter(sqlselect, conn1)
                AddSqlValues(myAdapter.SelectCommand, keyValues)
                myAdapter.Fill(myTable)

                If myTable.Rows.Count > 0 Then
                    DataRow = myTable.Rows(0)
                    FirstRecordId = DataRow(0)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Removes both rows of a pair in one statement, using whatever FirstRecordId and
        ''' SecondRecordId hold now. After InsertDX, only FirstRecordId has been refreshed. "delete
        ''' * from" is a form that Access SQL accepts.
        ''' </summary>
        Public Sub DeleteLine(ByVal conn1 As OleDbConnection)

            Dim sqlDelete As String
            Dim odcommand As OleDbCommand
            ' If the two IDs are equal, one row is removed. If one ID matches nothing, only the
            ' other row is deleted.
            sqlDelete = "delete * from Line where ID=" & FirstRecordId & " or ID =" & SecondRecordId
            odcommand = New OleDbCommand(sqlDelete, conn1)
            odcommand.ExecuteNonQuery()

        End Sub
    End Class
End Class

Partial Public Class GXLine

    <TypeConverter(GetType(PropertySorter))> _
    Partial Public Class RQLine
        Dim FirstRowId As Long     '管线属性表编号ID
        Dim EndId As Long     '管线属性表编号ID
        Dim dbSource As String      '数据来源
        Dim S_Point As String    '起点连接外部点号
        Dim E_Point As String    '终点连接外部点号
        Dim LineNo As String       '管道编码
        Dim PipeCode As String      '管线编号
        Dim Type As String      '管线种类
        Dim StartNode As String       '起始点预编点号
        Dim S_Deep As Double    '起点相对于地表的埋深
        Dim EndNode As String       '终止点预编点号
        Dim E_Deep As Double    '终点相对于地表的埋深
        Dim PSize As String     '管径或断面尺寸
        Dim Embedding As String     '埋设方式
        Dim Material As String      '管材
        Dim ServiceLife As Long  '使用年限
        Dim startx As Double    '起点坐标
        Dim starty As Double    '起点坐标
        Dim starth As Double    '起点地面高程
        Dim endx As Double    '终点坐标
        Dim endy As Double    '终点坐标
        Dim endh As Double    '终点地面高程
        Dim Address As String   '建设地点
        Dim Note As String      '备注
        Dim [Interface] As String             '管道接口
        Dim status As statusEnum
        Dim Pressure As String    '承压压力
        Dim MDate As Date       '起止时间
        Dim SDate As Date          '起止时间
        Dim Belong As String    '管线产权单位编号
        Dim SUnit As String     '测绘单位
        Dim [Operator] As String  '测量者
        Dim DataSource As DataSourceEnum
        Dim LLong As String     '坐标系
        Dim SType As String     '测量方法
        Dim Plan As String      '方案
        ''' <summary>
        ''' Class-level Dim fields are private, so ProjectRow is the only field reachable from
        ''' outside. The others back the grid properties below.
        ''' </summary>
        Public ProjectRow As DataRow

        ''' <summary>
        ''' Category names begin with "1." and "2." so that the grid's alphabetical category sort
        ''' shows the basic attributes before the position ones. The PropertyOrder numbers are meant
        ''' for the PropertySorter converter named on the class.
        ''' </summary>
        <Description("管线种类代码")><Category("1.基本属性")>
        <PropertyOrder(1)>
        <TypeConverter(GetType(RQ_Type))>
        Public Property 管线类别() As String
            Get
                Return Type
            End Get
            Set(ByVal value As String)
                Type = value
            End Set
        End Property

        <Description("管线起始点的预编点号")><Category("1.基本属性")>
        <PropertyOrder(5)>
        Public Property 起点预编点号() As String
            Get
                Return StartNode
            End Get
            Set(ByVal value As String)
                ' LoadStartPoint runs before StartNode is assigned. During that call the field
                ' still holds the previous code while the new one arrives as the argument, and if
                ' the call throws, StartNode keeps its old value.
                LoadStartPoint(value)
                StartNode = value
            End Set
        End Property
        <Description("管线起点相对于地表的埋深")><Category("1.基本属性")>
        <PropertyOrder(6)>
        Public Property 起点埋深() As Double
            Get
                Return S_Deep
            End Get
            Set(ByVal value As Double)
                S_Deep = value
            End Set
        End Property
        <Description("管线终点的预编点号")><Category("1.基本属性")>
        <PropertyOrder(8)>
        Public Property 终点预编点号() As String
            Get
                Return EndNode
            End Get
            Set(ByVal value As String)
                ' SetZDH follows the same order: it sees the new code as its argument while
                ' EndNode still holds the old one.
                SetZDH(value)
                EndNode = value
            End Set
        End Property
        <Description("管线终点相对于地表的埋深")><Category("1.基本属性")>
        <PropertyOrder(9)>
        Public Property 终点埋深() As Double
            Get
                Return E_Deep
            End Get
            Set(ByVal value As Double)
                E_Deep = value
            End Set
        End Property
        ''' <summary>
        ''' The upper-case X this description asks for is the separator PSLine.UpdateDX looks for
        ''' with a case-sensitive IndexOf. That step reads the number after the X as a height in
        ''' millimetres.
        ''' </summary>
        <Description("如果是管道则直接填写管道管径，单位为毫米，壁厚不用测量；如果为断面则表示为：宽X高，单位为毫米，其中""X""为大写的英文X。直埋方式的缆线，不需填写此字段")> _
        <PropertyOrder(10)> _
        <Category("1.基本属性")> _
         Public Property 管径或断面尺寸() As String
            Get
                Return PSize
            End Get
            Set(ByVal value As String)
                PSize = value
            End Set
        End Property
        ''' <summary>
        ''' The EmbedMethodValues converter supplies the choices. Of the modes listed, UpdateDX
        ''' treats 矩形管沟 (along with 方沟 and 管沟) as depth-to-bottom for types other than HS, YS, WS
        ''' and AS.
        ''' </summary>
        <Description("可选择的埋设方式有直埋、矩形管沟、圆形管沟、拱形管沟、人防、管块、套管、小管沟（宽度小于1.0米的小管沟）架空、隧道、坚井")> _
        <PropertyOrder(11)> _
        <TypeConverter(GetType(EmbedMethodValues))> _
        <Category("1.基本属性")> _
        Public Property 埋设方式() As String
            Get
                Return Embedding
            End Get
            Set(ByVal value As String)
                Embedding = value
            End Set
        End Property
        <Description("材质都填承压材质，多种材质用"" / ""分开")> _
        <TypeConverter(GetType(RQ_Material))> _
        <PropertyOrder(12)> _
        <Category("1.基本属性")> _
       Public Property 材质() As String
            Get
                Return Material
            End Get
            Set(ByVal value As String)
                Material = value
            End Set
        End Property
        <Description("根据材质填写最长使用年限")> _
        <PropertyOrder(13)> _
        <Category("1.基本属性")> _
        Public Property 使用寿命() As Long
            Get
                Return ServiceLife
            End Get
            Set(ByVal value As Long)
                ServiceLife = value
            End Set
        End Property
        ''' <summary>
        ''' The position properties open the pEditor UI editor in the grid. Their setters only store
        ''' the value and trigger no recalculation.
        ''' </summary>
        <Description("管线起始点纵坐标")> _
        <PropertyOrder(14)> _
        <Category("2.位置")> _
        <Editor(GetType(pEditor), GetType(UITypeEditor))> _
        Public Property 起点X() As Double
            Get
                Return startx
            End Get
            Set(ByVal value As Double)
                startx = value
            End Set
        End Property
        <Description("管线起始点横坐标")> _
        <PropertyOrder(15)> _
        <Category("2.位置")> _
        <Editor(GetType(pEditor), GetType(UITypeEditor))> _
        Public Property 起点Y() As Double
            Get
                Return starty
            End Get
            Set(ByVal value As Double)
                starty = value
            End Set
        End Property
        <Description("管线起始点地面高程")> _
        <PropertyOrder(16)> _
        <Category("2.位置")> _
        <Editor(GetType(pEditor), GetType(UITypeEditor))> _
        Public Property 起点高程() As Double
            Get
                Return starth
            End Get
            Set(ByVal value As Double)
                starth = value
            End Set
        End Property

    End Class
End Class
