''' <summary>
''' Lists the records of an error database by check type and lets the user zoom the AutoCAD drawing
''' to a listed point or delete a record. Choosing a check in ComboBox1 maps its caption to an
''' errtype filter, reads error.mdb under syspath and fills ListBox1 with columns 2 to 5 of each row
''' joined by commas. The caption is also kept in DuplicateCheckText, which Load restores and
''' Button1 uses to find a text report of the same name. Double-clicking an item takes its second
''' field as a point code, looks it up in the survey database at SurveyDbPath and sends a zoom
''' window command. A right-click stores the item's index in posindex, and the delete menu does
''' nothing until that index is set.
''' </summary>
Public Class Errorfrm
    Dim conn As String
    Dim objconn As OleDb.OleDbConnection
    Dim objadap As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Shared by the double-click lookup, which clears it after each use so table "11" holds only
    ''' the latest point.
    ''' </summary>
    Dim ds As New DataSet
    Dim strsql As String
    Dim strlist As String
    ''' <summary>
    ''' -1 means the last right-click hit no item, and the delete handler then returns at once.
    ''' </summary>
    Dim posindex As Integer = -1
    Private Sub ListBox1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        Dim cnncad As OleDb.OleDbConnection
        Dim s, str1 As String
        Dim numstr As Integer
        Dim s1(2) As Double
        Dim y, x As Double
        Dim s2(2) As Double
        s1(0) = 0.0
        s1(1) = 0.0
        s2(0) = 0.0
        s2(1) = 0.0
        y = 0.0
        x = 0.0
        ' An empty SurveyDbPath means no survey database is open. The ACE provider is tried first,
        ' then Jet as a fallback, and if both fail the handler quits without a message.
        If SurveyDbPath = "" Then
            MsgBox("请打开数据库，再重新尝试")
            Exit Sub
        Else
            cnncad = New OleDb.OleDbConnection
            cnncad.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
            Try
                cnncad.Open()
            Catch
                cnncad.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
                Try
                    cnncad.Open()
                Catch
                    Exit Sub
                End Try
            End Try
        End If
        Try
            strlist = ""
            strlist = ComboBox1.Text
            listext = ListBox1.SelectedItem.ToString
            ' The point code is the second comma field: for "5,J12,pipe,msg" the text after the
            ' first comma is "J12,pipe,msg", and the part before its comma is "J12". With no
            ' second comma, Left gets -1 and throws, and the empty Catch absorbs it, so nothing
            ' zooms.
            numstr = InStr(listext, ",")
            str1 = Microsoft.VisualBasic.Right(listext, Len(listext) - numstr)
            numstr = InStr(str1, ",")
            s = Microsoft.VisualBasic.Left(str1, numstr - 1)
            strsql = "select * from point where dh=?"

            objadap = New OleDb.OleDbDataAdapter(strsql, cnncad)
            objadap.SelectCommand.Parameters.AddWithValue("?", s)
            objadap.Fill(ds, "11")
            ' Rows(0) throws when no point matches, which leaves y and x at 0. The field values
            ' are converted to Double through ToString and implicit conversion.
            y = ds.Tables("11").Rows(0).Item("y").ToString
            x = ds.Tables("11").Rows(0).Item("x").ToString
            ' The window is 20 units square around the point, written with y before x: y=100 and
            ' x=200 give "zoom w 90,190 110,210 ".
            s1(0) = y - 10
            s1(1) = x - 10
            s2(0) = y + 10
            s2(1) = x + 10
            ds.Clear()
            objadap.Dispose()
            cnncad.Close()
            ' Setting it to Nothing keeps the Finally from closing it a second time.
            cnncad = Nothing
        Catch
        Finally
            ' Clearing here as well keeps ds empty after a failed lookup, so a later Rows(0) never
            ' reads a stale point.
            ds.Clear()
            If cnncad IsNot Nothing Then cnncad.Close()
        End Try
        Try
            acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
            acaddoc = acadapp.ActiveDocument
            ' A zero in either coordinate skips the zoom, and that includes the unchanged start
            ' values after any failed lookup. The trailing space ends the command as Enter would.
            If y <> 0 And x <> 0 Then
                acaddoc.SendCommand("zoom w " & s1(0) & "," & s1(1) & " " & s2(0) & "," & s2(1) & " ")
            End If
        Catch
        End Try
        Application.DoEvents()
    End Sub

    Private Sub ListBox1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
        End If

    End Sub

    Private Sub ListBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' IndexFromPoint gives -1 when the click lands below the last item. The list's own
            ' ContextMenuStrip is cleared, so the menu appears only when it is shown here over an
            ' item, and that item is selected first.
            posindex = ListBox1.IndexFromPoint(New Point(e.X, e.Y))
            ListBox1.ContextMenuStrip = Nothing
            If posindex >= 0 AndAlso posindex < ListBox1.Items.Count Then
                ListBox1.SelectedIndex = posindex
                ContextMenuStrip1.Show(ListBox1, New Point(e.X, e.Y))
            End If
        End If
        ListBox1.Refresh()
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged

    End Sub

    Private Sub Errorfrm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Restores the last check caption, which both combo handlers store in DuplicateCheckText.
        ComboBox1.Text = DuplicateCheckText

    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' Because of On Error Resume Next, a failed open or query just moves on and leaves the
        ' list empty or partly filled. This handler tries only the ACE provider.
        On Error Resume Next

        Dim textstr As String
        Dim objconn2 As OleDb.OleDbConnection
        Dim ds As New DataSet
        Dim ds2 As New DataSet
        MainPalette.KeepFocus = False

        textstr = ComboBox1.Text
        ListBox1.Items.Clear()
        DuplicateCheckText = textstr
        objconn2 = New OleDb.OleDbConnection
        Dim ds22 As New DataSet
        objconn2.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Trim(syspath) & "\gxsystem\error.mdb"

        objconn2.Open()

        Dim strsql2 As String

        ' The default query lists every record by ID. Each known caption narrows it to one errtype
        ' ordered by IID, while the comprehensive check keeps all records, and an unknown caption
        ' falls back to the default.
        strsql2 = "select * from err order by ID"
        If textstr = "重复数据检查" Then
            strsql2 = "select * from err where errtype='重复数据' order by IID"
        ElseIf textstr = "往返记录检查" Then
            strsql2 = "select * from err where errtype='往返记录' order by IID"
        ElseIf textstr = "记录对流检查" Then
            strsql2 = "select * from err where errtype='记录对流' order by IID"
        ElseIf textstr = "排水倒流检查" Then
            strsql2 = "select * from err where errtype='排水倒流' order by IID"
        ElseIf textstr = "管线点间距检查" Then
            strsql2 = "select * from err where errtype='管线点间距' order by IID"
        ElseIf textstr = "点特征和方向数检查" Then
            strsql2 = "select * from err where errtype='点特征方向数' order by IID"

        ElseIf textstr = "往返记录一致性检查" Then
            strsql2 = "select * from err where errtype='往返记录一致性' order by IID"
        ElseIf textstr = "同点位点号检查" Then
            strsql2 = "select * from err where errtype='同点位点号' order by IID"
        ElseIf textstr = "管线完整性检查" Then
            strsql2 = "select * from err where errtype='数据完整性'order by IID"
        ElseIf textstr = "管线规范性检查" Then
            strsql2 = "select * from err where errtype='数据规范性' order by IID"
        ElseIf textstr = "管线合理性检查" Then
            strsql2 = "select * from err where errtype='数据合理性' order by IID"
        ElseIf textstr = "管线综合性检查" Then
            strsql2 = "select * from err order by ID"
        ElseIf textstr = "点特征夹角检查" Then
            strsql2 = "select * from err where errtype='点特征与夹角问题' order by IID"
        End If

        Dim objadap2 As New OleDb.OleDbDataAdapter(strsql2, objconn2)
        objadap2.Fill(ds, "66")
        Dim IID As Long
        Dim i As Integer
        IID = 1
        Dim s As String
        s = ""

        ' Each item is columns 2 to 5 joined by commas. The double-click and delete handlers both
        ' parse this layout, so changing it breaks them.
        For i = 0 To ds.Tables("66").Rows.Count - 1

            s = ds.Tables("66").Rows(i).Item(2).ToString & "," & ds.Tables("66").Rows(i).Item(3).ToString & "," & ds.Tables("66").Rows(i).Item(4).ToString & "," & ds.Tables("66").Rows(i).Item(5).ToString
            ListBox1.Items.Add(s)
            ListBox1.ItemHeight = 25
            IID = IID + 1

        Next


        ListBox1.ItemHeight = 25


        strsql2 = ""

        ds.Clear()
        objadap2.Dispose()
        objconn2.Close()


    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim strtype As String
        Try
            ' Dir returns an empty string when the report file is missing, and then nothing opens.
            ' Shell style 1 opens Notepad in a normal window with focus.
            strtype = Dir(datamulu & "\" & DuplicateCheckText & ".txt")
            If strtype <> "" Then
                Call Shell("C:\WINDOWS\system32\notepad.exe " & datamulu & "\" & DuplicateCheckText & ".txt", 1)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub 删除ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 删除ToolStripMenuItem.Click
        ' posindex comes from the last right-click on the list. A -1 means that click missed every
        ' item.
        If posindex = -1 Then
            Return
        End If
        Try
            Dim s As String
            Dim s1 As Object
            Dim qdh As String
            Dim IID As String
            Dim strerr As String
            ' Fields 0, 1 and 3 of the list text are taken as IID, QDH and STRERR, following the
            ' column order the loader joins (columns 2, 3 and 5). It is split into the four fields the
            ' loader joined, so the last one, STRERR, keeps its commas.
            s = ListBox1.Items(posindex).ToString()
            s1 = Split(s, ",", 4)
            IID = s1(0)
            qdh = s1(1)
            strerr = s1(3)
            Dim objconn As OleDb.OleDbConnection
            objconn = New OleDb.OleDbConnection
            objconn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & syspath & "\gxsystem\error.mdb"

            objconn.Open()

            Dim objcmd As OleDb.OleDbCommand
            Try
                Dim strsql As String
                ' OleDb binds the ? markers by position, so the three AddWithValue calls must stay
                ' in this order. Every row that matches all three values is deleted, not just one.
                strsql = "delete * from err where IID=? and QDH=? and STRERR=?"
                objcmd = New OleDb.OleDbCommand(strsql, objconn)
                objcmd.Parameters.AddWithValue("?", IID)
                objcmd.Parameters.AddWithValue("?", qdh)
                objcmd.Parameters.AddWithValue("?", strerr)
                objcmd.ExecuteNonQuery()
            Catch ex As Exception
                objconn.Close()
                MsgBox(ex.Message)
                ' When the delete fails, the item stays in the list.
                Return
            End Try
            objconn.Close()
            ' The list item is removed only after ExecuteNonQuery succeeded. A failure to open the
            ' database is caught by the outer empty Catch, which also leaves the list as it was.
            ListBox1.Items.RemoveAt(posindex)
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Runs the same reload as SelectedIndexChanged but falls back to the Jet provider and quits
    ''' silently if neither provider opens. A pick by the user raises both events, and each handler
    ''' clears and refills the list from the same query, so the list ends up the same.
    ''' </summary>
    Public Sub ComboBox1_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectionChangeCommitted
        Dim textstr As String
        Dim objconn2 As OleDb.OleDbConnection
        Dim ds As New DataSet
        Dim ds2 As New DataSet
        MainPalette.KeepFocus = False

        textstr = ComboBox1.Text
        ListBox1.Items.Clear()
        DuplicateCheckText = textstr
        objconn2 = New OleDb.OleDbConnection
        Dim ds22 As New DataSet
        ' Unlike the other handler, syspath is not trimmed here.
        objconn2.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & syspath & "\gxsystem\error.mdb"
        Try
            objconn2.Open()
        Catch
            objconn2.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & syspath & "\gxsystem\error.mdb"
            Try
                objconn2.Open()
            Catch
                Exit Sub
            End Try
        End Try
        Dim strsql2 As String
        Try

            strsql2 = "select * from err order by ID"
            If textstr = "重复数据检查" Then
                strsql2 = "select * from err where errtype='重复数据' order by IID"
            ElseIf textstr = "往返记录检查" Then
                strsql2 = "select * from err where errtype='往返记录' order by IID"
            ElseIf textstr = "记录对流检查" Then
                strsql2 = "select * from err where errtype='记录对流' order by IID"
            ElseIf textstr = "排水倒流检查" Then
                strsql2 = "select * from err where errtype='排水倒流' order by IID"
            ElseIf textstr = "管线点间距检查" Then
                strsql2 = "select * from err where errtype='管线点间距' order by IID"
            ElseIf textstr = "点特征和方向数检查" Then
                strsql2 = "select * from err where errtype='点特征方向数' order by IID"

            ElseIf textstr = "往返记录一致性检查" Then
                strsql2 = "select * from err where errtype='往返记录一致性' order by IID"
            ElseIf textstr = "同点位点号检查" Then
                strsql2 = "select * from err where errtype='同点位点号' order by IID"
            ElseIf textstr = "管线完整性检查" Then
                strsql2 = "select * from err where errtype='数据完整性' order by IID"
            ElseIf textstr = "管线规范性检查" Then
                strsql2 = "select * from err where errtype='数据规范性' order by IID"
            ElseIf textstr = "管线合理性检查" Then
                strsql2 = "select * from err where errtype='数据合理性' order by IID"
            ElseIf textstr = "管线综合性检查" Then
                strsql2 = "select * from err order by ID"
            ElseIf textstr = "点特征夹角检查" Then
                strsql2 = "select * from err where errtype='点特征与夹角问题' order by IID"
            End If
            ' The adapter declared here exists only inside this Try block.
            Dim objadap As New OleDb.OleDbDataAdapter(strsql2, objconn2)
            objadap.Fill(ds, "66")
            Dim IID As Long
            Dim i As Integer
            IID = 1
            Dim s As String
            s = ""

            For i = 0 To ds.Tables("66").Rows.Count - 1

                s = ds.Tables("66").Rows(i).Item(2).ToString & "," & ds.Tables("66").Rows(i).Item(3).ToString & "," & ds.Tables("66").Rows(i).Item(4).ToString & "," & ds.Tables("66").Rows(i).Item(5).ToString
                ListBox1.Items.Add(s)
                ListBox1.ItemHeight = 25
                IID = IID + 1

            Next


            ListBox1.ItemHeight = 25

        Catch

        End Try
        Try

            strsql2 = ""
            ds.Clear()
            If objadap IsNot Nothing Then objadap.Dispose()
            objconn2.Close()
        Catch

        End Try

    End Sub

End Class
