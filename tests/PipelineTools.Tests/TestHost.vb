' Shared set-up for the tests: the add-in loaded once into the AutoCAD stand-in host, as acad.exe loads it.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestHost
    Public StartOutput As String
    Private started As Boolean

    ' Loads the add-in (Initialize runs; its licence message box is answered by an empty line).
    Public Sub Start()
        If started Then Return
        started = True
        Dim sw As New StringWriter()
        Host.Output = sw
        Host.Input = New StringReader(vbLf)
        Host.Load(GetType(PipelineCommands).Assembly.Location)
        StartOutput = sw.ToString()
    End Sub

    ' Runs one typed line; answers are the lines typed after it (prompts, message boxes, dialogs). Returns what was printed.
    Public Function Run(line As String, ParamArray answers As String()) As String
        Start()
        Dim sw As New StringWriter()
        Host.Output = sw
        Host.Input = New StringReader(String.Join(vbLf, answers) & vbLf)
        Host.RunLine(line)
        Return sw.ToString()
    End Function

    ' A new project as xjxm leaves it once the licence has passed: a copy of NewData.mdb, the counters at 1.
    Public Function NewProject() As String
        Start()
        Dim dir = Path.Combine(Path.GetTempPath(), "pt" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim db = Path.Combine(dir, "project.mdb")
        File.Copy(Path.Combine(syspath, "gxsystem", "NewData.mdb"), db)
        SurveyDbPath = db
        SurveyDbName = Path.GetFileName(db)
        datamulu = dir
        SerialNumberTable.Clear()
        For i = 1 To 34
            SerialNumberTable.Add(GetPipeTypeCode(i), 1)
        Next
        Return db
    End Function

    ' Runs statements on a database file with positional values (writes it behind the add-in's back).
    Public Sub Exec(db As String, sql As String, ParamArray values As Object())
        Using c As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & db)
            c.Open()
            Using cmd As New Mono.Data.Sqlite.SqliteCommand(sql, c)
                For Each v In values
                    cmd.Parameters.Add(New Mono.Data.Sqlite.SqliteParameter() With {.Value = v})
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' Runs SQL on a database file (reads or writes it behind the add-in's back).
    Public Function Query(db As String, sql As String) As System.Data.DataTable
        Using c As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & db)
            c.Open()
            Dim t As New System.Data.DataTable()
            Using cmd As New Mono.Data.Sqlite.SqliteCommand(sql, c)
                t.Load(cmd.ExecuteReader())
            End Using
            Return t
        End Using
    End Function
End Module
