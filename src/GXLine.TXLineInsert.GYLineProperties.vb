' Turns one line segment into rows of an OLE DB Line table, and exposes a second segment class's
' fields as categorised, ordered property-grid entries. TXLine.Insert writes a forward row plus a
' reverse row with the two ends swapped, while InsertDX writes a single row whose flow direction
' is passed in or worked out from the coordinates. Both methods look up a code in the gxbm table
' on the second connection by Type, then read the new rows back to set StartLineId (and, for
' Insert, EndLineId), which DeleteLine later uses. Text values travel as positional '?' parameters
' gathered in placeholder order, while numbers are written straight into the SQL text. GYLine
' holds its fields behind attributed properties and does no database work in this file.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Text
Imports PipelineTools.PropertyOrdering
Partial Public Class GXLine
    ''' <summary>
    ''' A number as it is written into SQL text: with '.' as the decimal separator whatever the
    ''' culture, so that it stays one SQL value.
    ''' </summary>
    Friend Shared Function SqlNumber(ByVal value As Object) As String
        Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
    End Function

  Partial Public Class TXLine

    ''' <summary>
    ''' Adds one OleDb positional placeholder and its value in step, so the n-th '?' in the values
    ''' text always matches the n-th entry of args. A Nothing string is stored as an empty string
    ''' rather than DBNull.
    ''' </summary>
    Private Shared Sub AppendText(ByVal values As StringBuilder, ByVal args As List(Of Object), ByVal value As String)
      values.Append("?,")
      args.Add(If(value, ""))
    End Sub

    ''' <summary>
    ''' Writes each segment twice into Line. The '+' row runs from _startNodeId to _endNodeId. The
    ''' '-' row swaps every start/end pair: qdh/zdh, depths, coordinates, Gxbh, S_Point/E_Point and
    ''' Lno. Both rows share one column list (sTable), so each field must be appended to all three
    ''' builders in the same order. conn1 must already be open, because ExecuteNonQuery does not
    ''' open it; the adapter Fill calls open and close a closed connection themselves.
    ''' </summary>
    Public Sub Insert(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String)
      Dim cmd As OleDbCommand
      Dim SQLcom As String
      Dim daorg As OleDbDataAdapter
      Dim strGXBM As String
      Dim Sqlstr As String
      Dim dt As DataTable
      Dim SqlStrbuilder As New StringBuilder
      Dim SqlStrbuilder1 As New StringBuilder
      Dim args As New List(Of Object)
      Dim args1 As New List(Of Object)
      Dim zName As String
      Dim sTable As StringBuilder

      sTable = New StringBuilder
      ' SqlStrbuilder/args build the forward row and SqlStrbuilder1/args1 the reverse row. Every
      ' value below is added to both, followed by exactly one column name.
      AppendText(SqlStrbuilder, args, Prj_Name)
      AppendText(SqlStrbuilder1, args1, Prj_Name)
      sTable.Append("[Prj_Name],")
      AppendText(SqlStrbuilder, args, Prj_No)
      AppendText(SqlStrbuilder1, args1, Prj_No)
      sTable.Append("[Prj_No],")
      AppendText(SqlStrbuilder, args, Type)
      AppendText(SqlStrbuilder1, args1, Type)
      sTable.Append("[Type],")
      ' ZType holds whatever Getdalei returns for Type, and the value is the same in both rows.
      zName = Getdalei(Type)
      AppendText(SqlStrbuilder, args, zName)
      AppendText(SqlStrbuilder1, args1, zName)
      sTable.Append("[ZType],")
      ' The first swap: the forward row's qdh is the start node and the reverse row's is the end
      ' node. zdh below mirrors this.
      AppendText(SqlStrbuilder, args, _startNodeId)
      AppendText(SqlStrbuilder1, args1, _endNodeId)
      sTable.Append("[qdh],")
      ' Numbers are written into the SQL text rather than as parameters, so they add nothing to
      ' args. Depths and coordinates are written with the invariant culture.
      SqlStrbuilder.Append(SqlNumber(S_Deep) & ",")
      ' The reverse row pairs E_Deep with the S_Deep column, so depths follow the swapped node
      ' order. Being numbers, they add nothing to args1.
      SqlStrbuilder1.Append(SqlNumber(E_Deep) & ",")
      sTable.Append("[S_Deep],")
      AppendText(SqlStrbuilder, args, _endNodeId)
      AppendText(SqlStrbuilder1, args1, _startNodeId)
      sTable.Append("[zdh],")
      SqlStrbuilder.Append(SqlNumber(E_Deep) & ",")
      SqlStrbuilder1.Append(SqlNumber(S_Deep) & ",")
      sTable.Append("[E_Deep],")
      AppendText(SqlStrbuilder, args, PSize)
      AppendText(SqlStrbuilder1, args1, PSize)
      sTable.Append("[PSize],")
      AppendText(SqlStrbuilder, args, EmbedMode)
      AppendText(SqlStrbuilder1, args1, EmbedMode)
      sTable.Append("[EmBed],")
      AppendText(SqlStrbuilder, args, Material)
      AppendText(SqlStrbuilder1, args1, Material)
      sTable.Append("[Material],")
      ' ServiceLife is concatenated directly rather than passed through SqlNumber. It adds no
      ' parameter, so the placeholder count is unaffected.
      SqlStrbuilder.Append(ServiceLife & ",")
      SqlStrbuilder1.Append(ServiceLife & ",")
      sTable.Append("[ServiceLife],")
      ' The six coordinate columns are swapped like the nodes. The reverse row gets end x/y/h in
      ' startx/starty/starth and start x/y/h in endx/endy/endh.
      SqlStrbuilder.Append(SqlNumber(startx) & ",")
      SqlStrbuilder1.Append(SqlNumber(endx) & ",")
      sTable.Append("[startx],")
      SqlStrbuilder.Append(SqlNumber(starty) & ",")
      SqlStrbuilder1.Append(SqlNumber(endy) & ",")
      sTable.Append("[starty],")
      SqlStrbuilder.Append(SqlNumber(starth) & ",")
      SqlStrbuilder1.Append(SqlNumber(endh) & ",")
      sTable.Append("[starth],")
      SqlStrbuilder.Append(SqlNumber(endx) & ",")
      SqlStrbuilder1.Append(SqlNumber(startx) & ",")
      sTable.Append("[endx],")
      SqlStrbuilder.Append(SqlNumber(endy) & ",")
      SqlStrbuilder1.Append(SqlNumber(starty) & ",")
      sTable.Append("[endy],")
      SqlStrbuilder.Append(SqlNumber(endh) & ",")
      SqlStrbuilder1.Append(SqlNumber(starth) & ",")
      sTable.Append("[endh],")
      AppendText(SqlStrbuilder, args, Address)
      AppendText(SqlStrbuilder1, args1, Address)
      sTable.Append("[Address],")
      AppendText(SqlStrbuilder, args, Note)
      AppendText(SqlStrbuilder1, args1, Note)
      sTable.Append("[Note],")
      ' The enum goes in as its member name text, not its number, so renaming a statusEnum member
      ' changes what is stored.
      AppendText(SqlStrbuilder, args, status.ToString())
      AppendText(SqlStrbuilder1, args1, status.ToString())
      sTable.Append("[status],")
      AppendText(SqlStrbuilder, args, Voltage)
      AppendText(SqlStrbuilder1, args1, Voltage)
      sTable.Append("[Voltage],")
      SqlStrbuilder.Append(CabNum & ",")
      SqlStrbuilder1.Append(CabNum & ",")
      sTable.Append("[CabNum],")
      SqlStrbuilder.Append(TotalHole & ",")
      SqlStrbuilder1.Append(TotalHole & ",")
      sTable.Append("[TotalHole],")
      SqlStrbuilder.Append(UsedHole & ",")
      SqlStrbuilder1.Append(UsedHole & ",")
      sTable.Append("[UsedHole],")
      AppendText(SqlStrbuilder, args, _layoutSpec)
      AppendText(SqlStrbuilder1, args1, _layoutSpec)
      sTable.Append("[HXL],")
      AppendText(SqlStrbuilder, args, _casingSize)
      AppendText(SqlStrbuilder1, args1, _casingSize)
      sTable.Append("[PDS],")
      AppendText(SqlStrbuilder, args, _coreMaterial)
      AppendText(SqlStrbuilder1, args1, _coreMaterial)
      sTable.Append("[Mat_Cen],")
      ' Dates are sent as text in the current culture's long date pattern. The stored text
      ' therefore depends on the regional settings of the machine running this.
      AppendText(SqlStrbuilder, args, MDate.ToLongDateString())
      AppendText(SqlStrbuilder1, args1, MDate.ToLongDateString())
      sTable.Append("[MDate],")
      AppendText(SqlStrbuilder, args, SDate.ToLongDateString())
      AppendText(SqlStrbuilder1, args1, SDate.ToLongDateString())
      sTable.Append("[SDate],")
      AppendText(SqlStrbuilder, args, Belong)
      AppendText(SqlStrbuilder1, args1, Belong)
      sTable.Append("[Belong],")
      AppendText(SqlStrbuilder, args, SUnit)
      AppendText(SqlStrbuilder1, args1, SUnit)
      sTable.Append("[SUnit],")
      AppendText(SqlStrbuilder, args, [Operator])
      AppendText(SqlStrbuilder1, args1, [Operator])
      sTable.Append("[Operator],")
      AppendText(SqlStrbuilder, args, DataSource.ToString())
      AppendText(SqlStrbuilder1, args1, DataSource.ToString())
      sTable.Append("[DataSource],")
      AppendText(SqlStrbuilder, args, LLong)
      AppendText(SqlStrbuilder1, args1, LLong)
      sTable.Append("[LLong],")
      AppendText(SqlStrbuilder, args, SType)
      AppendText(SqlStrbuilder1, args1, SType)
      sTable.Append("[SType],")
      AppendText(SqlStrbuilder, args, Plan)
      AppendText(SqlStrbuilder1, args1, Plan)
      sTable.Append("[Plan],")
      ' Gxbh is the two node ids joined, start then end. For example, "J1" and "J2" give "J1J2" in
      ' the forward row and "J2J1" in the reverse row.
      AppendText(SqlStrbuilder, args, _startNodeId & _endNodeId)
      AppendText(SqlStrbuilder1, args1, _endNodeId & _startNodeId)
      sTable.Append("[Gxbh],")
      AppendText(SqlStrbuilder, args, S_Point)
      AppendText(SqlStrbuilder1, args1, E_Point)
      sTable.Append("[S_Point],")
      AppendText(SqlStrbuilder, args, E_Point)
      AppendText(SqlStrbuilder1, args1, S_Point)
      sTable.Append("[E_Point],")
      ' The plain And evaluates both null checks, and AndAlso reads the lengths only when both are
      ' non-null. When either point has 6 characters or fewer, the Lno column is left out of both
      ' rows. Example: Type "DX", Prj_No "P1", S_Point "AB1234567" and E_Point "CD7654321" give
      ' "DXP1234567654321" forward and "DXP1654321234567" reverse. Only the forward value is kept
      ' in _lineNo.
      If Not S_Point Is Nothing And Not E_Point Is Nothing AndAlso (S_Point.Length > 6 And E_Point.Length > 6) Then
        _lineNo = Type & Prj_No & S_Point.Substring(S_Point.Length - 6) & E_Point.Substring(E_Point.Length - 6)
        AppendText(SqlStrbuilder, args, _lineNo)
        AppendText(SqlStrbuilder1, args1, Type & Prj_No & E_Point.Substring(E_Point.Length - 6) & S_Point.Substring(S_Point.Length - 6))
        sTable.Append("[Lno],")
      End If
      ' Flowdir is written as a SQL literal, not a parameter: '+' marks the forward row and '-'
      ' the reverse row. The read-back queries below depend on these two values.
      SqlStrbuilder.Append("'+',")
      SqlStrbuilder1.Append("'-',")
      sTable.Append("[Flowdir],")

      ' Looks up the row in the gxbm table on conn2 whose GXZL equals Type and takes GXBM from the
      ' first row returned. With no match, Code is stored as an empty string in both rows.
      strGXBM = ""
      Sqlstr = "select * from gxbm where GXZL = ?"
      daorg = New OleDbDataAdapter(Sqlstr, conn2)
      daorg.SelectCommand.Parameters.AddWithValue("?", If(Type, ""))
      dt = New DataTable
      daorg.Fill(dt)
      If dt.Rows.Count > 0 Then
        strGXBM = dt.Rows(0).Item("GXBM").ToString
      End If
      AppendText(SqlStrbuilder, args, strGXBM)
      AppendText(SqlStrbuilder1, args1, strGXBM)
      sTable.Append("[Code],")
      ' Every builder ends with a trailing comma, because the last append (Code) always adds "?,".
      ' Cutting one character from each closes the lists evenly.
      SqlStrbuilder.Length = SqlStrbuilder.Length - 1
      SqlStrbuilder1.Length = SqlStrbuilder1.Length - 1
      sTable.Length = sTable.Length - 1

      SQLcom = "insert into Line(" & sTable.ToString & ") " & "values(" & SqlStrbuilder.ToString & ")"
      cmd = New OleDbCommand(SQLcom, conn1)
      ' OleDb ignores the parameter names and binds by position, so args must stay in the exact
      ' order of the '?' marks in SqlStrbuilder.
      For Each arg As Object In args
        cmd.Parameters.AddWithValue("?", arg)
      Next
      cmd.ExecuteNonQuery()
      SQLcom = "insert into Line(" & sTable.ToString & ") " & "values(" & SqlStrbuilder1.ToString & ")"
      cmd = New OleDbCommand(SQLcom, conn1)
      For Each arg As Object In args1
        cmd.Parameters.AddWithValue("?", arg)
      Next
      cmd.ExecuteNonQuery()
      ' Finds the newest forward row for this node pair, taking the highest ID, which is taken as
      ' the row just inserted. If nothing matches, LineRow and StartLineId keep their earlier
      ' values.
      Sqlstr = "select * from Line where qdh = ? and zdh = ? and FlowDir = '+' order by ID desc"
      dt = New DataTable
      daorg = New OleDbDataAdapter(Sqlstr, conn1)
      daorg.SelectCommand.Parameters.AddWithValue("?", If(_startNodeId, ""))
      daorg.SelectCommand.Parameters.AddWithValue("?", If(_endNodeId, ""))
      daorg.Fill(dt)
      If dt.Rows.Count > 0 Then
        LineRow = dt.Rows(0)
        ' StartLineId is read from the row's first column by position, whereas EndLineId below is
        ' read by the column name ID.
        StartLineId = LineRow(0)
      End If
      ' The reverse row is matched with the nodes swapped (qdh = end, zdh = start) and FlowDir
      ' '-'.
      Sqlstr = "select * from Line where qdh = ? and zdh = ? and FlowDir = '-' order by ID desc"
      dt = New DataTable
      daorg = New OleDbDataAdapter(Sqlstr, conn1)
      daorg.SelectCommand.Parameters.AddWithValue("?", If(_endNodeId, ""))
      daorg.SelectCommand.Parameters.AddWithValue("?", If(_startNodeId, ""))
      daorg.Fill(dt)
      If dt.Rows.Count > 0 Then
        EndLineId = dt.Rows(0).Item("ID")
      End If
    End Sub

    ''' <summary>
    ''' Writes a single row in the same column order as Insert's forward row, with no reverse copy.
    ''' lx supplies the Flowdir value. Any value other than "+" or "-" makes the method derive a
    ''' direction from the coordinates.
    ''' </summary>
    Public Sub InsertDX(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection, ByVal Prj_Name As String, ByVal Prj_No As String, ByVal lx As String)
      Dim cmd As OleDbCommand
      Dim SQLcom As String
      Dim daorg As OleDbDataAdapter
      Dim strGXBM As String
      Dim Sqlstr As String
      Dim dt As DataTable
      Dim SqlStrbuilder As New StringBuilder
      Dim args As New List(Of Object)
      Dim zName As String
      Dim sTable As StringBuilder

      sTable = New StringBuilder
      AppendText(SqlStrbuilder, args, Prj_Name)
      sTable.Append("[Prj_Name],")
      AppendText(SqlStrbuilder, args, Prj_No)
      sTable.Append("[Prj_No],")
      AppendText(SqlStrbuilder, args, Type)
      sTable.Append("[Type],")
      zName = Getdalei(Type)
      AppendText(SqlStrbuilder, args, zName)
      sTable.Append("[ZType],")
      AppendText(SqlStrbuilder, args, _startNodeId)
      sTable.Append("[qdh],")
      SqlStrbuilder.Append(SqlNumber(S_Deep) & ",")
      sTable.Append("[S_Deep],")
      AppendText(SqlStrbuilder, args, _endNodeId)
      sTable.Append("[zdh],")
      SqlStrbuilder.Append(SqlNumber(E_Deep) & ",")
      sTable.Append("[E_Deep],")
      AppendText(SqlStrbuilder, args, PSize)
      sTable.Append("[PSize],")
      AppendText(SqlStrbuilder, args, EmbedMode)
      sTable.Append("[EmBed],")
      AppendText(SqlStrbuilder, args, Material)
      sTable.Append("[Material],")
      SqlStrbuilder.Append(ServiceLife & ",")
      sTable.Append("[ServiceLife],")
      SqlStrbuilder.Append(SqlNumber(startx) & ",")
      sTable.Append("[startx],")
      SqlStrbuilder.Append(SqlNumber(starty) & ",")
      sTable.Append("[starty],")
      SqlStrbuilder.Append(SqlNumber(starth) & ",")
      sTable.Append("[starth],")
      SqlStrbuilder.Append(SqlNumber(endx) & ",")
      sTable.Append("[endx],")
      SqlStrbuilder.Append(SqlNumber(endy) & ",")
      sTable.Append("[endy],")
      SqlStrbuilder.Append(SqlNumber(endh) & ",")
      sTable.Append("[endh],")
      AppendText(SqlStrbuilder, args, Address)
      sTable.Append("[Address],")
      AppendText(SqlStrbuilder, args, Note)
      sTable.Append("[Note],")
      AppendText(SqlStrbuilder, args, status.ToString())
      sTable.Append("[status],")
      AppendText(SqlStrbuilder, args, Voltage)
      sTable.Append("[Voltage],")
      SqlStrbuilder.Append(CabNum & ",")
      sTable.Append("[CabNum],")
      SqlStrbuilder.Append(TotalHole & ",")
      sTable.Append("[TotalHole],")
      SqlStrbuilder.Append(UsedHole & ",")
      sTable.Append("[UsedHole],")
      AppendText(SqlStrbuilder, args, _layoutSpec)
      sTable.Append("[HXL],")
      AppendText(SqlStrbuilder, args, _casingSize)
      sTable.Append("[PDS],")
      AppendText(SqlStrbuilder, args, _coreMaterial)
      sTable.Append("[Mat_Cen],")
      AppendText(SqlStrbuilder, args, MDate.ToLongDateString())
      sTable.Append("[MDate],")
      AppendText(SqlStrbuilder, args, SDate.ToLongDateString())
      sTable.Append("[SDate],")
      AppendText(SqlStrbuilder, args, Belong)
      sTable.Append("[Belong],")
      AppendText(SqlStrbuilder, args, SUnit)
      sTable.Append("[SUnit],")
      AppendText(SqlStrbuilder, args, [Operator])
      sTable.Append("[Operator],")
      AppendText(SqlStrbuilder, args, DataSource.ToString())
      sTable.Append("[DataSource],")
      AppendText(SqlStrbuilder, args, LLong)
      sTable.Append("[LLong],")
      AppendText(SqlStrbuilder, args, SType)
      sTable.Append("[SType],")
      AppendText(SqlStrbuilder, args, Plan)
      sTable.Append("[Plan],")
      AppendText(SqlStrbuilder, args, _startNodeId & _endNodeId)
      sTable.Append("[Gxbh],")
      AppendText(SqlStrbuilder, args, S_Point)
      sTable.Append("[S_Point],")
      AppendText(SqlStrbuilder, args, E_Point)
      sTable.Append("[E_Point],")
      ' The same Lno rule as Insert: start and end suffixes are used only when both points are
      ' longer than 6 characters, and otherwise the column is omitted.
      If Not S_Point Is Nothing And Not E_Point Is Nothing AndAlso (S_Point.Length > 6 And E_Point.Length > 6) Then
        _lineNo = Type & Prj_No & S_Point.Substring(S_Point.Length - 6) & E_Point.Substring(E_Point.Length - 6)
        AppendText(SqlStrbuilder, args, _lineNo)
        sTable.Append("[Lno],")
      End If

      ' With dx = endx - startx and dy = endy - starty, the branches below give "+" exactly when
      ' dx + dy >= 0, and "-" otherwise, except for a zero-length segment. Example: (0,0) to
      ' (10,5) has slope 0.5 >= -1, giving "+". (0,0) to (-10,5) has slope -0.5, not <= -1, giving
      ' "-". (0,0) to (-2,10) has slope -5, giving "+".
      If lx <> "+" And lx <> "-" Then
        Dim lxd As Double
        Dim lxy As Double
        lxd = 0.0
        lxy = 0.0
        lxd = endx - startx
        lxy = endy - starty
        If lxd = 0.0 Then
          If lxy > 0.0 Then
            lx = "+"
          ElseIf lxy = 0.0 Then
            ' When both ends coincide, direction falls back to comparing the node id strings. The
            ' result is "-" when the start id sorts equal to or after the end id, and "+" when it
            ' sorts before.
            If StrComp(_startNodeId, _endNodeId) >= 0 Then
              lx = "-"
            Else
              lx = "+"
            End If
          Else
            lx = "-"
          End If
        ElseIf (lxd > 0.0 And lxy / lxd >= -1) Or (lxd < 0.0 And lxy / lxd <= -1) Then
          lx = "+"
        Else
          lx = "-"
        End If
      End If

      ' Unlike Insert, the direction goes in as a parameter, so a caller-supplied value is stored
      ' as given.
      AppendText(SqlStrbuilder, args, lx)
      sTable.Append("[Flowdir],")

      strGXBM = ""
      Sqlstr = "select * from gxbm where GXZL = ?"
      daorg = New OleDbDataAdapter(Sqlstr, conn2)
      daorg.SelectCommand.Parameters.AddWithValue("?", If(Type, ""))
      dt = New DataTable
      daorg.Fill(dt)
      If dt.Rows.Count > 0 Then
        strGXBM = dt.Rows(0).Item("GXBM").ToString
      End If
      AppendText(SqlStrbuilder, args, strGXBM)
      sTable.Append("[Code],")
      SqlStrbuilder.Length = SqlStrbuilder.Length - 1
      sTable.Length = sTable.Length - 1

      SQLcom = "insert into Line(" & sTable.ToString & ") " & "values(" & SqlStrbuilder.ToString & ")"
      cmd = New OleDbCommand(SQLcom, conn1)
      For Each arg As Object In args
        cmd.Parameters.AddWithValue("?", arg)
      Next
      cmd.ExecuteNonQuery()
      ' The read-back has no FlowDir filter, so it returns the newest row for this qdh/zdh pair,
      ' whatever its direction. EndLineId is not touched here.
      Sqlstr = "select * from Line where qdh = ? and zdh = ? order by ID desc"
      dt = New DataTable
      daorg = New OleDbDataAdapter(Sqlstr, conn1)
      daorg.SelectCommand.Parameters.AddWithValue("?", If(_startNodeId, ""))
      daorg.SelectCommand.Parameters.AddWithValue("?", If(_endNodeId, ""))
      daorg.Fill(dt)
      If dt.Rows.Count > 0 Then
        LineRow = dt.Rows(0)
        StartLineId = LineRow(0)
      End If
    End Sub
    ''' <summary>
    ''' Removes the rows whose IDs were recorded by the last Insert or InsertDX. InsertDX sets only
    ''' StartLineId, so EndLineId keeps whatever value it held before.
    ''' </summary>
    Public Sub DeleteLine(ByVal conn1 As OleDbConnection)
      Dim SQLcom As String
      Dim cmd As OleDbCommand
      SQLcom = "delete * from Line where ID=" & StartLineId & " or ID =" & EndLineId
      cmd = New OleDbCommand(SQLcom, conn1)
      cmd.ExecuteNonQuery()
    End Sub
    ''' <summary>
    ''' The numeric values match the 现状 description text in GYLine (0 to 3). Insert and InsertDX
    ''' store the member name, not the number.
    ''' </summary>
    Public Enum statusEnum
      新建 = 0
      改建 = 1
      扩建 = 2
      报废 = 3
    End Enum
    ''' <summary>
    ''' The values start at 1, matching the 数据来源 description "1探测、2施工图、3竣工图、4推测".
    ''' </summary>
    Public Enum DataSourceEnum
      探测 = 1
      施工图 = 2
      竣工图 = 3
      推测 = 4
    End Enum
    ''' <summary>
    ''' A property-grid type converter that offers the fixed list below as the standard values for
    ''' the properties that use it.
    ''' </summary>
    Public Class TX_Type
      Inherits StringArray
      Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        ' Editing this array changes the dropdown choices only. Values already stored in Line are
        ' unaffected.
        Return New StandardValuesCollection(New String() {"DX", "YD", "LT", "TV", "GB", "EX", "JX", "JT", "KX", "SZ", "QT"})
      End Function
    End Class

    ''' <summary>
    ''' Supplies the fixed material choices offered as standard values for the properties that use
    ''' this converter.
    ''' </summary>
    Public Class TX_Material
      Inherits StringArray
      Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        Return New StandardValuesCollection(New String() {"灰管", "PVC", "钢套塑", "塑胶", "其它"})
      End Function

    End Class

  End Class

  <TypeConverter(GetType(PropertyOrdering.PropertySorter))> _
      Partial Public Class GYLine
    ''' <summary>
    ''' These fields back the public properties below, so the grid edits them directly through the
    ''' getters and setters.
    ''' </summary>
    Private _firstRecordId As Long
    Private _endRecordId As Long
    Private dbSource As String
    Private S_Point As String
    Private E_Point As String
    Private _lineNo As String
    Private _lineCode As String
    Public Row As DataRow
    ''' <summary>
    ''' Backs 管线类别, whose choices come from the GY_Type converter.
    ''' </summary>
    Private Type As String
    Private _startNodeId As String
    Private S_Deep As Double
    Private _endNodeId As String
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
    Private status As statusEnum
    Private Pressure As String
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
    ''' The CategoryAttribute prefixes ("1.", "2.", ...) make the grid's alphabetical category sort
    ''' follow that numbering. PropertyOrder numbers set the order within a category, and gaps in
    ''' the numbers are allowed.
    ''' </summary>
    <CategoryAttribute("1.基本属性"), DescriptionAttribute("管线种类代码"), PropertyOrder(1), TypeConverter(GetType(GY_Type))> _
    Public Property 管线类别() As String
      Get
        Return Type
      End Get
      Set(ByVal value As String)
        Type = value
      End Set
    End Property
    ''' <summary>
    ''' SetQDH runs before the field is assigned, so during that call _startNodeId still holds the
    ''' previous value.
    ''' </summary>
    <CategoryAttribute("1.基本属性"), DescriptionAttribute("管线起始点的预编点号"), PropertyOrder(5)> _
    Public Property 起点预编点号() As String
      Get
        Return _startNodeId
      End Get
      Set(ByVal value As String)
        SetQDH(value)
        _startNodeId = value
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
    ''' As with the start node, SetZDH sees the old _endNodeId, because the field is assigned only
    ''' after the call.
    ''' </summary>
    <CategoryAttribute("1.基本属性"), DescriptionAttribute("管线终点的预编点号"), PropertyOrder(8)> _
    Public Property 终点预编点号() As String
      Get
        Return _endNodeId
      End Get
      Set(ByVal value As String)
        SetZDH(value)
        _endNodeId = value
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
    ''' <summary>
    ''' PSize is free text. The description expects either a diameter or width X height using a
    ''' capital X.
    ''' </summary>
    <CategoryAttribute("1.基本属性"), DescriptionAttribute("如果是管道则直接填写管道管径，单位为毫米，壁厚不用测量；如果为断面" & _
    "则表示为：宽X高，单位为毫米，其中""X""为大写的英文X。直埋方式的缆线，不需填写此字段" _
    ), PropertyOrder(10)> _
    Public Property 管径或断面尺寸() As String
      Get
        Return PSize
      End Get
      Set(ByVal value As String)
        PSize = value
      End Set
    End Property

    <CategoryAttribute("1.基本属性"), DescriptionAttribute("可选择的埋设方式有直埋、矩形管沟、圆形管沟、拱形管沟、人防、管块、套管、小" & _
    "管沟（宽度小于1.0米的小管沟）架空、隧道、坚井"), PropertyOrder(11), TypeConverter(GetType(EmbedMethodValues))> _
    Public Property 埋设方式() As String
      Get
        Return EmbedMode
      End Get
      Set(ByVal value As String)
        EmbedMode = value
      End Set
    End Property

    <CategoryAttribute("1.基本属性"), DescriptionAttribute("材质都填承压材质"), PropertyOrder(12), TypeConverter(GetType(GY_Material))> _
    Public Property 材质() As String
      Get
        Return Material
      End Get
      Set(ByVal value As String)
        Material = value
      End Set
    End Property
    <CategoryAttribute("1.基本属性"), DescriptionAttribute("根据材质填写最长使用年限"), PropertyOrder(13)> _
    Public Property 使用寿命() As Long
      Get
        Return ServiceLife
      End Get
      Set(ByVal value As Long)
        ServiceLife = value
      End Set
    End Property

    ''' <summary>
    ''' Each of the six coordinate and elevation properties uses the pEditor UI editor in the grid
    ''' instead of plain text entry. The stored value is still just the Double field.
    ''' </summary>
    <CategoryAttribute("2.位置"), DescriptionAttribute("管线起始点纵坐标"), PropertyOrder(14), System.ComponentModel.Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property 起点X() As Double
      Get
        Return startx
      End Get
      Set(ByVal value As Double)
        startx = value
      End Set
    End Property
    <CategoryAttribute("2.位置"), DescriptionAttribute("管线起始点横坐标"), PropertyOrder(15), System.ComponentModel.Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property 起点Y() As Double
      Get
        Return starty
      End Get
      Set(ByVal value As Double)
        starty = value
      End Set
    End Property
    <CategoryAttribute("2.位置"), DescriptionAttribute("管线起始点地面高程"), PropertyOrder(16), System.ComponentModel.Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property 起点高程() As Double
      Get
        Return starth
      End Get
      Set(ByVal value As Double)
        starth = value
      End Set
    End Property
    <CategoryAttribute("2.位置"), DescriptionAttribute("管线终点纵坐标"), PropertyOrder(17), System.ComponentModel.Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property 终点X() As Double
      Get
        Return endx
      End Get
      Set(ByVal value As Double)
        endx = value
      End Set
    End Property
    <CategoryAttribute("2.位置"), DescriptionAttribute("管线终点横坐标"), PropertyOrder(18), System.ComponentModel.Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property 终点Y() As Double
      Get
        Return endy
      End Get
      Set(ByVal value As Double)
        endy = value
      End Set
    End Property
    <CategoryAttribute("2.位置"), DescriptionAttribute("管线终点地面高程"), PropertyOrder(19), System.ComponentModel.Editor(GetType(pEditor), GetType(System.Drawing.Design.UITypeEditor))> _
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
    <CategoryAttribute("3.主要属性"), DescriptionAttribute("特殊情况的说明"), PropertyOrder(21)> _
    Public Property 备注() As String
      Get
        Return Note
      End Get
      Set(ByVal value As String)
        Note = value
      End Set
    End Property
    ''' <summary>
    ''' The description's numbers match statusEnum's values, so the grid's named choices and this
    ''' text agree.
    ''' </summary>
    <CategoryAttribute("3.主要属性"), DescriptionAttribute("0新建、1改建、2扩建、3报废"), PropertyOrder(24)> _
    Public Property 现状() As statusEnum
      Get
        Return status
      End Get
      Set(ByVal value As statusEnum)
        status = value
      End Set
    End Property
    ''' <summary>
    ''' Pressure has a property here but no matching column in the TXLine insert statements above.
    ''' </summary>
    <CategoryAttribute("3.主要属性"), DescriptionAttribute("工业管道按管内压力可分为无压、低压、中压和高压"), PropertyOrder(26), TypeConverter(GetType(GY_Pressure))> _
    Public Property 压力() As String
      Get
        Return Pressure
      End Get
      Set(ByVal value As String)
        Pressure = value
      End Set
    End Property
    ''' <summary>
    ''' The grid edits this as a Date. The "/" format in the description is guidance for the user,
    ''' not something the property enforces.
    ''' </summary>
    <CategoryAttribute("4.其他属性"), DescriptionAttribute("埋设日期以管线铺设日期或穿管日期为准，填写年、月、日之间用""/""连接。如：" & _
    "2010/03/10。若月日不清，可用01代替"), PropertyOrder(32)> _
    Public Property 埋设日期() As Date
      Get
        Return MDate
      End Get
      Set(ByVal value As Date)
        MDate = value
      End Set
    End Property
    <CategoryAttribute("4.其他属性"), DescriptionAttribute("填写年、月、日之间用""/""连接。如：2010/03/10"), PropertyOrder(33)> _
    Public Property 探测日期() As Date
      Get
        Return SDate
      End Get
      Set(ByVal value As Date)
        SDate = value
      End Set
    End Property
    <CategoryAttribute("4.其他属性"), DescriptionAttribute("根据登记的权属单位名称填写，若无相关登记信息时填写""无"""), PropertyOrder(34)> _
    Public Property 权属单位() As String
      Get
        Return Belong
      End Get
      Set(ByVal value As String)
        Belong = value
      End Set
    End Property

    <CategoryAttribute("4.其他属性"), DescriptionAttribute("根据登记的探测单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
<PropertyOrder(35)> _
    Public Property 探测单位() As String
      Get
        Return SUnit
      End Get
      Set(ByVal value As String)
        SUnit = value
      End Set
    End Property
    <CategoryAttribute("4.其他属性"), DescriptionAttribute("根据登记的运营单位名称填写参考本文相应的代码规定，若无相关登记信息时填写""无""")> _
<PropertyOrder(36)> Public Property 运营单位() As String
      Get
        Return [Operator]
      End Get
      Set(ByVal value As String)
        [Operator] = value
      End Set
    End Property
    ''' <summary>
    ''' The DefaultValue attribute only tells the grid which value counts as default. It does not
    ''' assign the DataSource field.
    ''' </summary>
    <CategoryAttribute("4.其他属性"), DescriptionAttribute("1探测、2施工图、3竣工图、4推测"), PropertyOrder(37), Global.System.ComponentModel.DefaultValueAttribute(1)> _
    Public Property 数据来源() As DataSourceEnum
      Get
        Return DataSource
      End Get
      Set(ByVal value As DataSourceEnum)
        DataSource = value
      End Set
    End Property
    ''' <summary>
    ''' LLong, SType and Plan are strings whose description expects "1" or "0". The choices come
    ''' from their TypeConverters, not from this class.
    ''' </summary>
    <CategoryAttribute("4.其他属性"), DescriptionAttribute("1长输、0非长输"), PropertyOrder(38), TypeConverter(GetType(GX_LLong))> _
    Public Property 是否长输() As String
      Get
        Return LLong
      End Get
      Set(ByVal value As String)
        LLong = value
      End Set
    End Property
    <CategoryAttribute("4.其他属性"), DescriptionAttribute("1预埋、0非预埋"), PropertyOrder(39), TypeConverter(GetType(GX_SType))> _
        Public Property 是否预埋() As String
      Get
        Return SType
      End Get
      Set(ByVal value As String)
        SType = value
      End Set
    End Property
    <CategoryAttribute("4.其他属性"), DescriptionAttribute("1按规划、0非规划"), PropertyOrder(40), TypeConverter(GetType(GX_Plan))> _
        Public Property 是否按规划() As String
      Get
        Return Plan
      End Get
      Set(ByVal value As String)
        Plan = value
      End Set
    End Property
  End Class

End Class
