' Edits the line records that start at one survey point, stored in the Line table of an Access
' database at SurveyDbPath. Loading the form fills the combo box with the end point codes of the
' rows whose qdh equals StartNodeCode and selects the first. That selection loads the row into the
' property grid as the GXLine class picked by the category Getdalei returns for LineType. The copy
' button clears the end point of the shown object and sets add, so the next save inserts a new row
' through InsertDX instead of updating through UpdateDX, while other buttons delete the selected
' row or insert reversed copies of rows whose opposite direction is absent. Each handler that
' touches the database opens its own connection, trying the Jet provider first and the ACE
' provider second.
Imports System.Data.OleDb

Public Class 连接关系
    ''' <summary>
    ''' Set by the caller before the form is shown; Load copies it to ToolStripLabel1, and it is the
    ''' qdh that the selection, copy and reverse-insert queries filter on.
    ''' </summary>
    Public StartNodeCode As String
    ''' <summary>
    ''' Set by the caller, then overwritten by LoadConnections with the type column of the last row
    ''' read; when no rows are found the caller's value is kept.
    ''' </summary>
    Public LineType As String
    ''' <summary>
    ''' True after a copy so the next save inserts; cleared by an insert-mode save and by every
    ''' selection change.
    ''' </summary>
    Private add As Boolean = False
    ''' <summary>
    ''' Direction choice for PS copies, read from 上游ToolStripMenuItem at copy time and passed on to
    ''' InsertDX at save time.
    ''' </summary>
    Private addSY As Boolean = True
    Private Sub 连接关系_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ToolStripLabel1.Text = StartNodeCode
        LoadConnections(StartNodeCode)
        ' This test runs after LoadConnections, so it sees the type of the last row read rather
        ' than the caller's value whenever rows exist.
        If LineType = "YS" Or LineType = "HS" Or LineType = "WS" Or LineType = "AS" Then
            上游ToolStripMenuItem.Enabled = True
            下游ToolStripMenuItem.Enabled = True
        Else
            上游ToolStripMenuItem.Enabled = False
            下游ToolStripMenuItem.Enabled = False
        End If
        ' Setting index 0 raises SelectedIndexChanged, which loads the first connection into the
        ' grid; with no rows the grid stays empty and the save and copy buttons return at once.
        If ToolStripComboBox1.Items.Count > 0 Then
            ToolStripComboBox1.SelectedIndex = 0
        End If
    End Sub
    ''' <summary>
    ''' Adds the zdh of each Line row starting at dh to the combo box in query order; items already
    ''' in the list are kept, and if both providers fail a message is shown and nothing is added.
    ''' </summary>
    Public Sub LoadConnections(ByVal dh As String)

        Dim ConnStr As String
        Dim conn As OleDbConnection
        ConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
        conn = New OleDbConnection
        conn.ConnectionString = ConnStr
        ' The Jet provider is tried first; if Open throws, the same path is retried with the ACE
        ' provider, and only a second failure aborts with a message. The same two-step open is
        ' repeated in the handlers below.
        Try
            conn.Open()
        Catch
            ConnStr = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
            conn.ConnectionString = ConnStr

            Try
                conn.Open()
            Catch
                MsgBox("打开项目失败")
                Exit Sub
            End Try

        End Try
        Dim sqlstr As String
        sqlstr = "select * from line where qdh = ?"
        Dim da As New System.Data.OleDb.OleDbDataAdapter(sqlstr, conn)
        ' If(dh, "") turns Nothing into an empty string so the parameter always has a value; OleDb
        ' binds ? markers by their order, not by name.
        da.SelectCommand.Parameters.AddWithValue("@qdh", If(dh, ""))
        Dim dt As New DataTable
        da.Fill(dt)
        Dim l0 As Integer
        Dim zdh As String
        Dim dalei As String

        For l0 = 0 To dt.Rows.Count - 1
            dalei = dt.Rows(l0).Item("type").ToString()
            ' Overwritten on every row, so rows typed GS then PS leave LineType as PS.
            LineType = dalei
            zdh = dt.Rows(l0).Item("zdh")
            ToolStripComboBox1.Items.Add(zdh)
        Next

        Try
            conn.Close()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Reloads the row joining StartNodeCode to the selected end code and shows it as the GXLine
    ''' class for its category; with no matching row or an unmatched category the grid keeps its
    ''' previous object.
    ''' </summary>
    Private Sub ToolStripComboBox1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ToolStripComboBox1.SelectedIndexChanged
        Dim sqlstr As String
        Dim dalei As String
        Dim zdh As String
        zdh = ToolStripComboBox1.Text
        Dim ConnStr As String
        Dim conn As OleDbConnection
        ConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
        conn = New OleDbConnection
        conn.ConnectionString = ConnStr
        Try
            conn.Open()
        Catch
            ConnStr = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
            conn.ConnectionString = ConnStr

            Try
                conn.Open()
            Catch
                MsgBox("打开项目失败")
                Exit Sub
            End Try
        End Try
        sqlstr = "select * from line where qdh = ? and zdh  = ?"
        Dim da As New System.Data.OleDb.OleDbDataAdapter(sqlstr, conn)
        da.SelectCommand.Parameters.AddWithValue("@qdh", If(StartNodeCode, ""))
        da.SelectCommand.Parameters.AddWithValue("@zdh", If(zdh, ""))
        Dim dt As New DataTable
        da.Fill(dt)
        ' Only the first matching row is used when several rows join the same two points.
        If dt.Rows.Count > 0 Then
            dalei = Getdalei(LineType)
            If dalei = "GS" Then
                PropertyGrid1.SelectedObject = New GXLine.GSLine(dt.Rows(0), SurveyDbPath)
            ElseIf dalei = "PS" Then
                Dim ss As String = dt.Rows(0).Item("FLowdir").ToString()
                ' A "+" flow direction labels the connection 下游; any other value, including an
                ' empty one, labels it 上游.
                If ss = "+" Then
                    ToolStripLabel4.Text = "下游"
                Else
                    ToolStripLabel4.Text = "上游"
                End If
                PropertyGrid1.SelectedObject = New GXLine.PSLine(dt.Rows(0), SurveyDbPath)
            ElseIf dalei = "DL" Then
                PropertyGrid1.SelectedObject = New GXLine.DLLine(dt.Rows(0), SurveyDbPath)
            ElseIf dalei = "TX" Then
                PropertyGrid1.SelectedObject = New GXLine.TXLine(dt.Rows(0), SurveyDbPath)
            ElseIf dalei = "RQ" Then
                PropertyGrid1.SelectedObject = New GXLine.RQLine(dt.Rows(0), SurveyDbPath)
            ElseIf dalei = "GY" Then
                PropertyGrid1.SelectedObject = New GXLine.GYLine(dt.Rows(0), SurveyDbPath)
            ElseIf dalei = "QT" Then
                PropertyGrid1.SelectedObject = New GXLine.QTLine(dt.Rows(0), SurveyDbPath)
            End If
        End If
        ' Any selection change, even one that finds no row, abandons a pending copy so the next
        ' save updates instead of inserting.
        add = False

        Try
            conn.Close()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Writes the grid's object back, through InsertDX with the project name and code in insert
    ''' mode and through UpdateDX otherwise; both receive the project connection and the base data
    ''' connection.
    ''' </summary>
    Private Sub ToolStripButton1_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton1.Click
        ' With no connection listed the grid is empty and there is nothing to save.
        If PropertyGrid1.SelectedObject Is Nothing Then Exit Sub
        Dim dalei As String
        '线连接关系项目库的连接
        Dim ConnStrjk As String
        Dim connjk As OleDbConnection
        ConnStrjk = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
        connjk = New OleDbConnection
        connjk.ConnectionString = ConnStrjk
        Try
            connjk.Open()
        Catch
            ConnStrjk = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
            connjk.ConnectionString = ConnStrjk

            Try
                connjk.Open()
            Catch
                MsgBox("打开项目失败")
                Exit Sub
            End Try
        End Try

        '基础数据的连接
        Dim ConnStrjcsj As String
        Dim connjcsj As OleDbConnection
        ' The base data database lives under syspath and uses the same Jet-then-ACE fallback; a
        ' failure here ends the save before any write.
        Dim jcsjsql As String = syspath & "/gxsystem/GXSJBZK_SZ.mdb"
        ConnStrjcsj = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & jcsjsql
        connjcsj = New OleDbConnection
        connjcsj.ConnectionString = ConnStrjcsj
        Try
            connjcsj.Open()
        Catch
            ConnStrjcsj = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & jcsjsql
            connjcsj.ConnectionString = ConnStrjcsj

            Try
                connjcsj.Open()
            Catch
                MsgBox("打开项目失败")
                Exit Sub
            End Try
        End Try
        dalei = Getdalei(LineType)
        Dim obj As Object
        obj = PropertyGrid1.SelectedObject
        If add Then '如果是增加
            If dalei = "PS" Then
                Dim ob As GXLine.PSLine
                ob = obj
                ' Only PS passes a flow direction to InsertDX; the other categories pass an empty
                ' string.
                If addSY Then
                    ob.InsertDX(connjk, connjcsj, ProjectName, ProjectCode, "-")
                Else
                    ob.InsertDX(connjk, connjcsj, ProjectName, ProjectCode, "+")
                End If
            ElseIf dalei = "GS" Then
                Dim ob As GXLine.GSLine
                ob = obj
                ob.InsertDX(connjk, connjcsj, ProjectName, ProjectCode, "")
            ElseIf dalei = "DL" Then '电力
                Dim ob As GXLine.DLLine
                ob = obj
                ob.InsertDX(connjk, connjcsj, ProjectName, ProjectCode, "")
            ElseIf dalei = "TX" Then '通信
                Dim ob As GXLine.TXLine
                ob = obj
                ob.InsertDX(connjk, connjcsj, ProjectName, ProjectCode, "")
            ElseIf dalei = "RQ" Then '燃气
                Dim ob As GXLine.RQLine
                ob = obj
                ob.InsertDX(connjk, connjcsj, ProjectName, ProjectCode, "")
            ElseIf dalei = "GY" Then '工业
                Dim ob As GXLine.GYLine
                ob = obj
                ob.InsertDX(connjk, connjcsj, ProjectName, ProjectCode, "")
            ElseIf dalei = "QT" Then '其他
                Dim ob As GXLine.QTLine
                ob = obj
                ob.InsertDX(connjk, connjcsj, ProjectName, ProjectCode, "")
            End If
            ' Reset after the insert so a second click on save goes through UpdateDX instead of
            ' inserting again.
            add = False
        Else '修改
            If dalei = "PS" Then
                Dim ob As GXLine.PSLine
                ob = obj
                ob.UpdateDX(connjk, connjcsj)
            ElseIf dalei = "GS" Then
                Dim ob As GXLine.GSLine
                ob = obj
                ob.UpdateDX(connjk, connjcsj)
            ElseIf dalei = "DL" Then
                Dim ob As GXLine.DLLine
                ob = obj
                ob.UpdateDX(connjk, connjcsj)
            ElseIf dalei = "TX" Then
                Dim ob As GXLine.TXLine
                ob = obj
                ob.UpdateDX(connjk, connjcsj)
            ElseIf dalei = "RQ" Then
                Dim ob As GXLine.RQLine
                ob = obj
                ob.UpdateDX(connjk, connjcsj)
            ElseIf dalei = "GY" Then
                Dim ob As GXLine.GYLine
                ob = obj
                ob.UpdateDX(connjk, connjcsj)
            ElseIf dalei = "QT" Then
                Dim ob As GXLine.QTLine
                ob = obj
                ob.UpdateDX(connjk, connjcsj)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prepares a new connection from an existing one by clearing the end point X, Y, elevation and
    ''' pre-numbered code, then sets add so the next save inserts it.
    ''' </summary>
    Private Sub ToolStripSplitButton1_ButtonClick(sender As System.Object, e As System.EventArgs) Handles ToolStripSplitButton1.ButtonClick
        ' With no connection listed the grid is empty and there is nothing to copy.
        If PropertyGrid1.SelectedObject Is Nothing Then Exit Sub

        Dim ConnStr As String
        Dim conn As OleDbConnection
        ConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
        conn = New OleDbConnection
        conn.ConnectionString = ConnStr
        Try
            conn.Open()
        Catch
            ConnStr = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
            conn.ConnectionString = ConnStr

            Try
                conn.Open()
            Catch
                MsgBox("打开项目失败")
                Exit Sub
            End Try

        End Try

        Dim dalei As String
        dalei = Getdalei(LineType)
        Dim sqlstr As String
        Dim da0 As OleDbDataAdapter
        If dalei = "PS" Then
            ' With 上游 checked, a "+" row is the template and the save uses "-"; with 下游 checked,
            ' a "-" row is the template and the save uses "+".
            addSY = 上游ToolStripMenuItem.Checked
            ' PS copies start from a fresh PSLine built from the first row at StartNodeCode with
            ' the opposite flow direction to the one that will be saved, not from the object in
            ' the grid.
            If addSY Then
                sqlstr = "select * from Line where qdh = ? and Flowdir = '+'"
            Else
                sqlstr = "select * from Line where qdh = ? and Flowdir = '-'"
            End If
            da0 = New OleDbDataAdapter(sqlstr, conn)
            da0.SelectCommand.Parameters.AddWithValue("@qdh", If(StartNodeCode, ""))
            Dim dt0 As New DataTable
            da0.Fill(dt0)
            ' When no such row exists the grid keeps its current object, and add is still set
            ' below.
            If dt0.Rows.Count > 0 Then
                Dim ob As GXLine.PSLine
                ob = New GXLine.PSLine(dt0.Rows(0), SurveyDbPath)
                ob.终点X = 0
                ob.终点Y = 0
                ob.终点高程 = 0
                ob.终点预编点号 = ""

                PropertyGrid1.SelectedObject = ob

            End If
        ElseIf dalei = "GS" Then
            Dim ob As GXLine.GSLine
            ' The other categories change the object already in the grid in place, so the shown
            ' row becomes the template and its cleared end point exists only in that object until
            ' the save inserts it.
            ob = PropertyGrid1.SelectedObject
            ob.终点X = 0
            ob.终点Y = 0
            ob.终点高程 = 0
            ob.终点预编点号 = ""
        ElseIf dalei = "DL" Then
            Dim ob As GXLine.DLLine
            ob = PropertyGrid1.SelectedObject
            ob.终点X = 0
            ob.终点Y = 0
            ob.终点高程 = 0
            ob.终点预编点号 = ""
        ElseIf dalei = "TX" Then
            Dim ob As GXLine.TXLine
            ob = PropertyGrid1.SelectedObject
            ob.终点X = 0
            ob.终点Y = 0
            ob.终点高程 = 0
            ob.终点预编点号 = ""
        ElseIf dalei = "RQ" Then
            Dim ob As GXLine.RQLine
            ob = PropertyGrid1.SelectedObject
            ob.终点X = 0
            ob.终点Y = 0
            ob.终点高程 = 0
            ob.终点预编点号 = ""
        ElseIf dalei = "GY" Then
            Dim ob As GXLine.GYLine
            ob = PropertyGrid1.SelectedObject
            ob.终点X = 0
            ob.终点Y = 0
            ob.终点高程 = 0
            ob.终点预编点号 = ""
        ElseIf dalei = "QT" Then
            Dim ob As GXLine.QTLine
            ob = PropertyGrid1.SelectedObject
            ob.终点X = 0
            ob.终点Y = 0
            ob.终点高程 = 0
            ob.终点预编点号 = ""
        End If
        ' Set for every category, so the following save takes the InsertDX branch.
        add = True

        Try
            conn.Close()
        Catch
        End Try
    End Sub

    Private Sub 上游ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles 上游ToolStripMenuItem.Click
        上游ToolStripMenuItem.Checked = True
        下游ToolStripMenuItem.Checked = False
    End Sub

    Private Sub 下游ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles 下游ToolStripMenuItem.Click
        上游ToolStripMenuItem.Checked = False
        下游ToolStripMenuItem.Checked = True
    End Sub

    Private Sub ToolStripButton2_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton2.Click
        ' The label holds StartNodeCode from Load, so the delete targets the rows from that start
        ' point to the selected end code.
        deleteFX(ToolStripLabel1.Text, ToolStripComboBox1.Text)
        Me.Update()
    End Sub
    '删除方向
    Private Sub deleteFX(ByVal qdh As String, ByVal zdh As String)
        '管线图属性库的连接
        Dim ConnStr As String
        Dim conn As OleDbConnection
        ConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
        conn = New OleDbConnection
        conn.ConnectionString = ConnStr
        Try
            conn.Open()
        Catch
            ConnStr = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
            conn.ConnectionString = ConnStr
            Try
                conn.Open()
            Catch
                MsgBox("打开项目失败")
                Exit Sub
            End Try
        End Try
        ' Every row joining qdh to zdh is removed; a reverse row from zdh back to qdh is left in
        ' place.
        Dim sql As String = "delete * from Line where qdh = ? and zdh = ?"
        Dim com As New System.Data.OleDb.OleDbCommand(sql, conn)
        com.Parameters.AddWithValue("@qdh", If(qdh, ""))
        com.Parameters.AddWithValue("@zdh", If(zdh, ""))
        com.ExecuteNonQuery()
        ' The selected item is removed rather than a search by zdh; the two agree because the
        ' caller passes the combo text as zdh.
        ToolStripComboBox1.Items.Remove(ToolStripComboBox1.SelectedItem)
        Try
            conn.Close()
        Catch
        End Try
    End Sub

    Private Sub ToolStripButton3_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton3.Click
        Call AutoAdd()
    End Sub
    '添加所有点号存在的反方向
    Private Sub AutoAdd()
        '管线图属性库的连接
        Dim ConnStr As String
        Dim conn As OleDbConnection
        ConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
        conn = New OleDbConnection
        conn.ConnectionString = ConnStr
        Try
            conn.Open()
        Catch
            ConnStr = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
            conn.ConnectionString = ConnStr
            Try
                conn.Open()
            Catch
                MsgBox("打开项目失败")
                Exit Sub
            End Try
        End Try
        ' For each row leaving StartNodeCode, checks for a row running the opposite way and
        ' inserts a mirrored copy when none exists.
        Dim sql As String
        sql = "select * from line where qdh = ?"
        Dim da As New OleDbDataAdapter(sql, conn)
        da.SelectCommand.Parameters.AddWithValue("@qdh", If(StartNodeCode, ""))
        Dim dt As New DataTable
        da.Fill(dt)
        Dim l0 As Integer
        For l0 = 0 To dt.Rows.Count - 1

            Dim zdh As String = dt.Rows(l0).Item("zdh")
            '查询当前点号存不存在
            sql = "select * from line where zdh = ? and qdh = ?"
            Dim da0 As New OleDbDataAdapter(sql, conn)
            ' The parameters are swapped relative to the outer query: zdh receives StartNodeCode
            ' and qdh receives the neighbour's code.
            da0.SelectCommand.Parameters.AddWithValue("@zdh", If(StartNodeCode, ""))
            da0.SelectCommand.Parameters.AddWithValue("@qdh", If(zdh, ""))
            Dim dt0 As New DataTable
            da0.Fill(dt0)
            ' The check queries the database on each pass, so if two rows lead to the same
            ' neighbour, the reverse inserted for the first is found for the second and no
            ' duplicate is made.
            If dt0.Rows.Count = 0 Then '添加反方向
                Dim strc As New System.Text.StringBuilder
                Dim strv As New System.Text.StringBuilder
                Dim strp As New List(Of String)

                Dim l1 As Integer
                Dim lm As String
                For l1 = 0 To dt.Columns.Count - 1
                    lm = dt.Columns(l1).ColumnName

                    ' Null columns are left out of the insert, so the table supplies their values;
                    ' the null test is on the column's own value, not on the partner it is swapped
                    ' with.
                    If Not IsDBNull(dt.Rows(l0).Item(l1)) Then
                        Dim v As String = dt.Rows(l0).Item(l1).ToString
                        If lm = "ID" Then '忽略ID
                            Continue For
                        End If
                        ' Start and end fields are exchanged in pairs; for example qdh A, zdh B,
                        ' startx 10, endx 20 becomes qdh B, zdh A, startx 20, endx 10.
                        If lm = "qdh" Then
                            v = dt.Rows(l0).Item("zdh")
                        ElseIf lm = "zdh" Then
                            v = dt.Rows(l0).Item("qdh")
                        ElseIf lm = "S_Deep" Then
                            v = dt.Rows(l0).Item("E_Deep")
                        ElseIf lm = "E_Deep" Then
                            v = dt.Rows(l0).Item("S_Deep")
                        ElseIf lm = "S_Point" Then
                            v = dt.Rows(l0).Item("E_Point")
                        ElseIf lm = "E_Point" Then
                            v = dt.Rows(l0).Item("S_Point")
                        ElseIf lm = "startx" Then
                            v = dt.Rows(l0).Item("endx")
                        ElseIf lm = "starty" Then
                            v = dt.Rows(l0).Item("endy")
                        ElseIf lm = "starth" Then
                            v = dt.Rows(l0).Item("endh")
                        ElseIf lm = "startbottom" Then
                            v = dt.Rows(l0).Item("endbottom")
                        ElseIf lm = "startcrow" Then
                            v = dt.Rows(l0).Item("endcrow")

                        ElseIf lm = "endx" Then
                            v = dt.Rows(l0).Item("startx")
                        ElseIf lm = "endy" Then
                            v = dt.Rows(l0).Item("starty")
                        ElseIf lm = "endh" Then
                            v = dt.Rows(l0).Item("starth")
                        ElseIf lm = "endbottom" Then
                            v = dt.Rows(l0).Item("startbottom")
                        ElseIf lm = "endcrow" Then
                            v = dt.Rows(l0).Item("startcrow")

                        ElseIf lm = "FlowDir" Then
                            ' A "+" direction is flipped to "-" and a "-" to "+"; any other value
                            ' is copied unchanged.
                            If dt.Rows(l0).Item("FlowDir") = "+" Then
                                v = "-"
                            ElseIf dt.Rows(l0).Item("FlowDir") = "-" Then
                                v = "+"
                            End If
                        ElseIf lm = "lxjd" Then
                            Dim d As Double
                            Try
                                d = Convert.ToDouble(v)
                                ' A positive value is lowered by 3.1416 and a negative one raised
                                ' by it, so 1.0 becomes -2.1416 and -1.0 becomes 2.1416; zero and
                                ' text that does not parse stay as they are.
                                If d > 0 Then
                                    v = d - 3.1416
                                ElseIf d < 0 Then
                                    v = d + 3.1416
                                End If
                            Catch

                            End Try

                        End If
                        ' Double, Int32 and Int64 columns are written straight into the SQL text;
                        ' every other type becomes a ? marker whose value goes into strp in the
                        ' same order, since OleDb matches them by position.
                        If dt.Columns(l1).DataType.Name = "Double" Or dt.Columns(l1).DataType.Name = "Int32" Or dt.Columns(l1).DataType.Name = "Int64" Then '数值型
                            strv.Append(v & ",")
                        Else '字符型
                            strv.Append("?,")
                            strp.Add(v)
                        End If

                        strc.Append(lm & ",")
                    End If
                Next
                ' Each column name and value was followed by a comma, so cutting one character
                ' drops the trailing one; a row with no usable columns inserts nothing.
                If strc.Length > 1 And strv.Length > 1 Then
                    strc.Length -= 1
                    strv.Length -= 1
                    Try
                        sql = "insert into Line(" & strc.ToString & ") values(" & strv.ToString & ")"
                        Dim c As New OleDbCommand(sql, conn)
                        Dim pi As Integer
                        For pi = 0 To strp.Count - 1
                            ' The parameter names are only labels; their order must match the ?
                            ' markers in strv.
                            c.Parameters.AddWithValue("@p" & pi, strp(pi))
                        Next

                        c.ExecuteNonQuery()
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try

                End If

            End If
        Next
        ' The reversed rows start at the neighbours, so they would not appear in this form's combo
        ' list, which is left as it is.
        Try
            conn.Close()
        Catch
        End Try
    End Sub
End Class
