' Stand-in for System.Data.OleDb with the Access (ACE/Jet) provider, which Mono lacks: the classes and
' members the add-in calls, handing on to SQLite through Mono.Data.Sqlite. The Jet SQL is translated
' in JetSql.vb. Values bind by position to the "?" marks, whatever the parameters' names.
Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable
        Public Property ConnectionString As String
        Friend Sqlite As Mono.Data.Sqlite.SqliteConnection

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        ' The provider is ignored; Data Source names the file, which must exist.
        Public Sub Open()
            If Sqlite IsNot Nothing Then Throw New InvalidOperationException("The connection is already open.")
            Dim m = Text.RegularExpressions.Regex.Match(If(ConnectionString, ""), "Data Source\s*=\s*([^;]*)", Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' A missing file throws FileNotFoundException here, where the OleDb provider throws an
            ' OleDbException.
            Dim file = JetSql.FindFile(m.Groups(1).Value.Trim())
            Dim c As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & file & ";Version=3;FailIfMissing=True")
            c.Open()
            Sqlite = c
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Dispose()
            Sqlite = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ' Lists the user tables in column TABLE_NAME.
        Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
            Dim dt As New DataTable("Tables")
            ' The schema Guid and the restrictions are ignored, and only TABLE_NAME and TABLE_TYPE
            ' are filled. The provider also gives catalog, schema, description and date columns,
            ' lists other table types, and filters by the restrictions.
            Call New OleDbDataAdapter("select name as TABLE_NAME, 'TABLE' as TABLE_TYPE from sqlite_master where type='table' and name not like 'sqlite!_%' escape '!'", Me).Fill(dt)
            Return dt
        End Function
    End Class

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
    End Class

    Public Class OleDbParameter
        Public Property ParameterName As String
        Public Property Value As Object

        Public Sub New(name As String, value As Object)
            ParameterName = name
            Me.Value = value
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Inherits Collections.Generic.List(Of OleDbParameter)

        Public Function AddWithValue(name As String, value As Object) As OleDbParameter
            Dim p As New OleDbParameter(name, value)
            Add(p)
            Return p
        End Function
    End Class

    Public Class OleDbCommand
        Implements IDisposable
        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(sql As String, conn As OleDbConnection)
            CommandText = sql
            Connection = conn
        End Sub

        ' The translated statement with its values bound to @p0, @p1... in the order of the marks.
        Friend Function Prepare() As Mono.Data.Sqlite.SqliteCommand
            If Connection Is Nothing OrElse Connection.Sqlite Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
            Dim cmd = Connection.Sqlite.CreateCommand()
            cmd.CommandText = JetSql.Translate(CommandText)
            For i = 0 To Parameters.Count - 1
                cmd.Parameters.AddWithValue("@p" & i, If(Parameters(i).Value, DBNull.Value))
            Next
            Return cmd
        End Function

        ' INSERT ... IN 'file' SELECT writes into the file, attached for the statement.
        Public Function ExecuteNonQuery() As Integer
            Dim target = JetSql.InsertInTarget(CommandText)
            Using cmd = Prepare()
                If target Is Nothing Then Return Checked(cmd.ExecuteNonQuery())
                Using att = Connection.Sqlite.CreateCommand()
                    att.CommandText = "attach database @f as jetin"
                    att.Parameters.AddWithValue("@f", JetSql.FindFile(target))
                    att.ExecuteNonQuery()
                    Try
                        Return Checked(cmd.ExecuteNonQuery())
                    Finally
                        att.CommandText = "detach database jetin"
                        att.ExecuteNonQuery()
                    End Try
                End Using
            End Using
        End Function

        Private Shared Function Checked(n As Integer) As Integer
            JetSql.ThrowFailure()
            Return n
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable
        Public Property SelectCommand As OleDbCommand

        Public Sub New()
        End Sub

        Public Sub New(cmd As OleDbCommand)
            SelectCommand = cmd
        End Sub

        Public Sub New(sql As String, conn As OleDbConnection)
            SelectCommand = New OleDbCommand(sql, conn)
        End Sub

        Public Function Fill(ds As DataSet) As Integer
            Return Fill(ds, "Table")
        End Function

        Public Function Fill(ds As DataSet, name As String) As Integer
            If Not ds.Tables.Contains(name) Then ds.Tables.Add(name)
            Return Fill(ds.Tables(name))
        End Function

        ' Appends the rows, typed as Jet gives them. A closed connection is opened for the Fill and closed again.
        Public Function Fill(dt As DataTable) As Integer
            Dim conn = SelectCommand.Connection
            Dim wasClosed = conn IsNot Nothing AndAlso conn.Sqlite Is Nothing
            If wasClosed Then conn.Open()
            Try
                Using cmd = SelectCommand.Prepare(), r = cmd.ExecuteReader()
                    Dim names = JetSql.ColumnNames(r, SelectCommand.CommandText)
                    For i = 0 To names.Length - 1
                        If Not dt.Columns.Contains(names(i)) Then dt.Columns.Add(names(i), JetSql.ColumnType(r.GetDataTypeName(i)))
                    Next
                    Dim n = 0
                    While r.Read()
                        Dim row = dt.NewRow()
                        For i = 0 To names.Length - 1
                            Dim col = dt.Columns(names(i))
                            row(col) = JetSql.ColumnValue(r, i, col.DataType)
                        Next
                        dt.Rows.Add(row)
                        n += 1
                    End While
                    JetSql.ThrowFailure()
                    Return n
                End Using
            Finally
                If wasClosed Then conn.Close()
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ' Declared by the add-in, never used.
    Public MustInherit Class OleDbDataReader
    End Class

    Public MustInherit Class OleDbTransaction
    End Class

End Namespace
