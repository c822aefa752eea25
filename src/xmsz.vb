''' <summary>
''' Project settings (xmsz): the ProjectInfo row of the project database at dbSource, and the
''' globals that new rows are stamped with: ProjectCode (Prj_No), sunit (TCUnit, the survey unit)
''' and ProjectName, which ProjectInfo has no column for. With no database only the globals are
''' set. OK also writes them into GXSJBZK_SZ.mdb's LastPRJInfo, which xjxm fills a new project from.
''' The command shows the form modeless, so its buttons close it themselves.
''' </summary>
Public Class xmsz
    Public dbSource As String
    Private Shared ReadOnly Cols As String() = {"Prj_No", "Area", "PCoord", "ECoord", "JSUnit", "KCUnit", "SJUnit",
        "SGUnit", "TCUnit", "StartDate", "FinishDate", "Principal", "Surveyor", "Checker", "SuperUnit", "Supervisor"}
    Private hasRow As Boolean

    Private Sub xmsz_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ProjectNameTextBox.Text = ProjectName
        Prj_NoTextBox.Text = ProjectCode
        TCUnitTextBox.Text = sunit
        hasRow = Fill(dbSource, "select * from ProjectInfo")
        ' With no ProjectInfo row to show, the boxes show what the last OK stored in LastPRJInfo.
        If Not hasRow Then Fill(syspath & "\gxsystem\GXSJBZK_SZ.mdb", "select *, jsdwDM as JSUnit, Prj_Name as ProjectName from LastPRJInfo")
    End Sub

    ' Shows the first row that sql gives on the database file in the boxes named for its columns;
    ' False when the file doesn't open or there is no row.
    Private Function Fill(file As String, sql As String) As Boolean
        Dim cn As System.Data.OleDb.OleDbConnection = PipelineCommands.OpenAccessFile(file)
        If cn Is Nothing Then Return False
        Dim dt As New System.Data.DataTable
        Dim da As New System.Data.OleDb.OleDbDataAdapter(sql, cn)
        da.Fill(dt)
        cn.Close()
        If dt.Rows.Count = 0 Then Return False
        For Each c As String In Cols.Concat({"ProjectName"})
            If Not dt.Columns.Contains(c) Then Continue For
            Dim v As Object = dt.Rows(0)(c)
            If TypeOf v Is Date Then v = CDate(v).ToString("yyyy-MM-dd")
            ' An empty code or unit leaves the current global shown.
            If v.ToString <> "" Then Controls(c & "TextBox").Text = v.ToString
        Next
        Return True
    End Function

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        ProjectName = ProjectNameTextBox.Text
        ProjectCode = Prj_NoTextBox.Text
        sunit = TCUnitTextBox.Text
        If hasRow Then
            Save(dbSource, "update ProjectInfo set " & String.Join("=?,", Cols) & "=?")
        Else
            Save(dbSource, "insert into ProjectInfo (" & String.Join(",", Cols) & ") values (" &
                String.Join(",", System.Linq.Enumerable.Repeat("?", Cols.Length)) & ")")
        End If
        ' The same values into GXSJBZK_SZ.mdb's LastPRJInfo, in the columns xjxm and dkxm fill a new
        ' project and the globals from.
        Save(syspath & "\gxsystem\GXSJBZK_SZ.mdb", "update LastPRJInfo set " & String.Join("=?,", Cols).Replace("JSUnit", "jsdwDM").Replace("TCUnit", "dwmcDM") & "=?,Prj_Name=?,TCUnit=?", ProjectName, sunit)
        Close()
    End Sub

    ' Runs sql on the database file (when it opens) with the boxes' values in Cols order, then extra.
    Private Sub Save(file As String, sql As String, ParamArray extra As Object())
        Dim cn As System.Data.OleDb.OleDbConnection = PipelineCommands.OpenAccessFile(file)
        If cn Is Nothing Then Return
        Dim cmd As New System.Data.OleDb.OleDbCommand(sql, cn)
        For Each c As String In Cols
            Dim t As String = Controls(c & "TextBox").Text
            ' An empty date is stored as null, not as empty text.
            cmd.Parameters.AddWithValue("?", If(t = "" And c.EndsWith("Date"), CObj(DBNull.Value), t))
        Next
        For Each v As Object In extra
            cmd.Parameters.AddWithValue("?", v)
        Next
        cmd.ExecuteNonQuery()
        cn.Close()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Close()
    End Sub
End Class
