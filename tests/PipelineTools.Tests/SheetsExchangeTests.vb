' Map sheets, result drawings, cross-sections and exchange files (issue 12).
Public Class SheetsExchangeTests

    <Fact>
    Public Sub Explore()
        Dim db = SheetsExchangeData.Project()
        Dim o = Run("_gxct ")
        o &= Run("_gxff _gxffzs ")
        File.WriteAllText("/tmp/j12out.txt", o)
    End Sub
End Class

' The input: a project whose points and lines lie in the sheets 01203 and 01303 (a JS line crosses
' from one into the other) and a YS line in 01203.
Public Module SheetsExchangeData
    Public Function Project() As String
        Dim db = NewProject()
        ' Exp_No, Type, X (north), Y (east), High, MapCode
        For Each p In {({"JS000001", "JS", "9700", "86100", "10.5", "01203"}), ({"JS000002", "JS", "9700", "86400", "10.7", "01203"}),
                       ({"JS000003", "JS", "9700", "86700", "10.9", "01303"}), ({"YS000011", "YS", "9800", "86100", "10.4", "01203"}),
                       ({"YS000012", "YS", "9800", "86300", "10.6", "01203"})}
            Exec(db, "insert into Point(Prj_No,Exp_No,Type,ZType,X,Y,High,MapCode,Feature) values('P1',?,?,?,?,?,?,?,'')", p(0), p(1), If(p(1) = "JS", "JS", "PS"), p(2), p(3), p(4), p(5))
        Next
        For Each l In {({"JS000001", "JS000002", "JS", "300", "1.2"}), ({"JS000002", "JS000003", "JS", "300", "1.3"}), ({"YS000011", "YS000012", "YS", "500", "2.0"})}
            Exec(db, "insert into Line(Prj_No,S_Point,E_Point,Type,PSize,S_Deep,E_Deep,FlowDir,Material,EmBed) values('P1',?,?,?,?,?,?,'+','铸铁','直埋')", l(0), l(1), l(2), l(3), l(4), l(4))
        Next
        Exec(db, "update Line set startx=(select X from Point where Exp_No=S_Point), starty=(select Y from Point where Exp_No=S_Point), starth=(select High from Point where Exp_No=S_Point)," &
                 " endx=(select X from Point where Exp_No=E_Point), endy=(select Y from Point where Exp_No=E_Point), endh=(select High from Point where Exp_No=E_Point)")
        Return db
    End Function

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
End Module
