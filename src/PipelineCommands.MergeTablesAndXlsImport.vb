' Provides AutoCAD commands and a helper for bringing earlier survey data into the database at
' SurveyDbPath. CopyTablesFromFile appends the Point, Line and DangerInfo rows of another Jet/ACE
' database file into that database, running one INSERT ... IN ... SELECT statement per table on
' the source connection. The gxsjdr command requires SurveyDbPath to be set, lets the user pick an
' .xls file, copies it next to the assembly as aa.xls and passes that copy to ImportPipelineData.
' The ctsz command only shows the settings dialog modally.
Imports Acmg = Autodesk.AutoCAD
Imports Acapp = Autodesk.AutoCAD.ApplicationServices
Imports Acedit = Autodesk.AutoCAD.EditorInput
Imports Acgem = Autodesk.AutoCAD.Geometry
Imports Acdm = Autodesk.AutoCAD.DatabaseServices

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Partial Public Class PipelineCommands
    Implements IExtensionApplication

    '导入历次数据
    Private Sub CopyTablesFromFile(ByVal fileName As String)
        Dim cmd As OleDb.OleDbCommand

        ' Each connection tries the ACE 12.0 provider first and falls back to Jet 4.0; if neither
        ' opens, the method returns with nothing copied.
        Dim conn As New OleDb.OleDbConnection
        conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
        Try
            conn.Open()
        Catch
            conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
            Try
                conn.Open()
            Catch
                Exit Sub
            End Try

        End Try


        ' The source file is opened the same way; only this connection runs the inserts, because
        ' the IN clause names the target database by path.
        Dim conn1 As New OleDb.OleDbConnection
        conn1.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & fileName
        Try
            conn1.Open()
        Catch
            conn1.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & fileName
            Try
                conn1.Open()
            Catch
                Exit Sub
            End Try
        End Try
        Dim da As OleDb.OleDbDataAdapter
        Dim dt As System.Data.DataTable
        Dim sql As String
        Dim sb As New System.Text.StringBuilder

        ' Only one row is read, just to learn the column list; an empty Point table gives no rows,
        ' so its insert is skipped.
        sql = "select top 1 * from Point"
        da = New OleDb.OleDbDataAdapter(sql, conn1)

        dt = New System.Data.DataTable
        da.Fill(dt)
        Dim i As Integer
        Dim oStr1 As String = ""
        If dt.Rows.Count > 0 Then
            Try

                For i = 0 To dt.Columns.Count - 1
                    oStr1 = dt.Columns(i).ColumnName
                    '标识列表过滤掉
                    If oStr1 = "ID" Or oStr1.Contains("ID") Then Continue For
                    ' Names are checked case-sensitively for the text ID, so columns ID, PointNo,
                    ' X, PipeID give [PointNo],[X], while a column named Id is kept.
                    sb.Append("[" + oStr1 + "],")

                Next
                ' Drops the trailing comma left by the loop.
                If sb.Length > 0 Then sb.Length -= 1


                ' Single quotes in the target path are doubled for the SQL literal, e.g.
                ' C:\a'b\s.mdb becomes C:\a''b\s.mdb; the same column list is used on both sides,
                ' so values map by position.
                sql = "Insert into point(" & sb.ToString & ") in '" & Replace(SurveyDbPath, "'", "''") & "' select " & sb.ToString & " from point"


                cmd = New OleDb.OleDbCommand(sql, conn1)
                ' Any error is discarded here, so a failed copy of one table does not stop the
                ' next table.
                cmd.ExecuteNonQuery()
            Catch ex As Exception

            End Try
        End If


        ' A fresh builder keeps Line's columns from being appended to Point's list.
        sb = New System.Text.StringBuilder

        sql = "select top 1 * from Line"
        da = New OleDb.OleDbDataAdapter(sql, conn1)

        dt = New System.Data.DataTable
        da.Fill(dt)
        Dim str1 As String = ""
        If dt.Rows.Count > 0 Then
            Try

                For i = 0 To dt.Columns.Count - 1
                    str1 = dt.Columns(i).ColumnName
                    '标识列表过滤掉
                    If str1 = "ID" Or str1.Contains("ID") Then Continue For
                    sb.Append("[" & str1 & "],")

                Next
                If sb.Length > 0 Then sb.Length -= 1


                sql = "Insert into Line(" & sb.ToString & ") in '" & Replace(SurveyDbPath, "'", "''") & "' select " & sb.ToString & " from Line"


                cmd = New OleDb.OleDbCommand(sql, conn1)
                cmd.ExecuteNonQuery()
            Catch ex As Exception

            End Try
        End If


        ' Same pattern again for DangerInfo, with its own column list.
        sb = New System.Text.StringBuilder

        sql = "select top 1 * from DangerInfo"
        da = New OleDb.OleDbDataAdapter(sql, conn1)

        dt = New System.Data.DataTable
        da.Fill(dt)
        Dim str As String = ""
        If dt.Rows.Count > 0 Then
            Try

                For i = 0 To dt.Columns.Count - 1
                    str = dt.Columns(i).ColumnName
                    '标识列表过滤掉
                    If str = "ID" Or str.Contains("ID") Then Continue For
                    sb.Append("[" & str & "],")

                Next
                If sb.Length > 0 Then sb.Length -= 1


                sql = "Insert into DangerInfo(" & sb.ToString & ") in '" & Replace(SurveyDbPath, "'", "''") & "' select " & sb.ToString & " from DangerInfo"


                cmd = New OleDb.OleDbCommand(sql, conn1)
                cmd.ExecuteNonQuery()
            Catch ex As Exception

            End Try
        End If
        ' Errors while closing are ignored.
        Try
            conn.Close()
        Catch

        End Try

        Try
            conn1.Close()
        Catch

        End Try

    End Sub

    '连接数据库设置
    <CommandMethod("ctsz")> _
    Public Sub ctsz()

        Dim jt_sjk_file As New PipelineMapSettingsForm
        Dim sdws As System.Windows.Forms.DialogResult

        ' ShowModalDialog blocks until the form closes; an OK result starts no further work here.
        sdws = Acmg.ApplicationServices.Application.ShowModalDialog(jt_sjk_file)


        If sdws = Windows.Forms.DialogResult.OK Then

        End If


    End Sub

    '历次数据导入
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)> _
    <CommandMethod("gxsjdr")> _
    Public Sub gxsjdr()
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        ' The import is refused while no database path is configured.
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!")
            Exit Sub
        End If

        Dim fileName As String
        Dim opf As New Windows.Forms.OpenFileDialog
        Dim strPaths As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) '程序集所在的文件夹
        With opf
            .Filter = "*.xls|*.xls"
            .FileName = ""
            .ShowDialog()
        End With
        fileName = opf.FileName
        ' A cancelled dialog leaves FileName empty; only names ending in xls, in any letter case,
        ' go on.
        If fileName = "" Or Not Right(fileName, 3).ToLower = "xls" Then Exit Sub

        ' FileCopy overwrites any earlier aa.xls in the assembly folder, so the import always
        ' reads a fresh copy and the chosen file itself is not opened by it.
        FileCopy(fileName, strPaths & "\aa.xls")

        fileName = strPaths & "\aa.xls"
        ImportPipelineData(fileName)

    End Sub

End Class
