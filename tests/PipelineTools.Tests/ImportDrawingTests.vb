' Tests of data import and automatic drawing: gxsjdr, gxsjdrj, clsjdr, gxct, clzdh, clzgc, zjgxtc, hzgx, hzgx1, hzlg, clljgx.
Public Module ImportTestData
    ''' <summary>
    ''' Headers shared by every sheet, in this order; SurveyHeaders appends a sheet's extra columns
    ''' after them, so each common column has the same index on every sheet.
    ''' </summary>
    Private ReadOnly Common As String() = {"管线点号", "连接点号", "管线种类", "特征", "附属物", "材质", "管径", "埋深", "埋设方式",
        "埋设日期", "探查日期", "探查方法", "权属单位", "所属道路", "使用状态", "管线位置", "备注", "井深", "井盖尺寸", "井盖形状",
        "井盖材质", "附属物规格", "附属物类型", "附属物接口方式"}

    ' Writes an .xls with one sheet per name, its rows as given (a cell holds a number where its text parses; Nothing leaves the row out).
    Public Function SurveyXls(sheets As Dictionary(Of String, String()())) As String
        ' HSSFWorkbook writes the binary .xls format; the import tests pass this path straight to
        ' the command.
        Dim wb As New NPOI.HSSF.UserModel.HSSFWorkbook()
        For Each kv In sheets
            Dim st = wb.CreateSheet(kv.Key)
            ' The array index is used as the sheet row number, so a Nothing entry leaves a gap:
            ' {header, row, Nothing, row} writes rows 0, 1 and 3, and row 2 is absent.
            For r = 0 To kv.Value.Length - 1
                If kv.Value(r) Is Nothing Then Continue For ' a blank row: none is written
                Dim row = st.CreateRow(r)
                For c = 0 To kv.Value(r).Length - 1
                    Dim d As Double
                    ' Text that parses as a double becomes a numeric cell ("200", "1.2", "10");
                    ' text such as "约1米", "400X300", "2010-05-01" or "" stays a string cell.
                    ' TryParse uses the current culture.
                    If Double.TryParse(kv.Value(r)(c), d) Then row.CreateCell(c).SetCellValue(d) Else row.CreateCell(c).SetCellValue(kv.Value(r)(c))
                Next
            Next
        Next
        ' A new GUID in each name keeps several workbooks written in one test from overwriting
        ' each other.
        Dim file = Path.Combine(datamulu, "survey" & Guid.NewGuid().ToString("N") & ".xls")
        Using fs = IO.File.Create(file)
            ' The Using block closes the stream before the path is returned, so the command can
            ' open the file.
            wb.Write(fs)
        End Using
        Return file
    End Function

    ' The import's header names for a sheet: the common ones plus the sheet's own.
    Public Function SurveyHeaders(sheet As String) As String()
        ' Sheets not named below, such as 给水, get only the common headers.
        Dim extra As String() = {}
        Select Case sheet
            Case "排水" : extra = {"水深", "泥深", "宽X高"}
            Case "电力", "电信" : extra = {"灯头数", "灯杆高", "宽X高", "电压", "行X列", "电缆数", "总孔已用孔数"}
            Case "燃气" : extra = {"压力"}
            Case "工业", "综合管沟", "不明管线" : extra = {"压力", "宽X高"}
        End Select
        Return Common.Concat(extra).ToArray()
    End Function

    ' A row by header name: point, connected point, type, feature, fitting, material, size, depth.
    Public Function SurveyRow(sheet As String, dh As String, zdh As String, type As String, feature As String, fitting As String, size As String, depth As String) As String()
        ' The row is laid out against the same header list the sheet uses, so each value lands
        ' under its header whatever extra columns the sheet has.
        Dim h = SurveyHeaders(sheet)
        Dim cells(h.Length - 1) As String
        For c = 0 To h.Length - 1
            ' Every unset column is written as an empty text cell rather than left out.
            cells(c) = ""
        Next
        ' Each name looked up here is in Common, so IndexOf never returns -1 for any sheet.
        cells(Array.IndexOf(h, "管线点号")) = dh
        cells(Array.IndexOf(h, "连接点号")) = zdh
        cells(Array.IndexOf(h, "管线种类")) = type
        cells(Array.IndexOf(h, "特征")) = feature
        cells(Array.IndexOf(h, "附属物")) = fitting
        cells(Array.IndexOf(h, "材质")) = "砼"
        cells(Array.IndexOf(h, "管径")) = size
        cells(Array.IndexOf(h, "埋深")) = depth
        cells(Array.IndexOf(h, "埋设方式")) = "直埋"
        cells(Array.IndexOf(h, "所属道路")) = "人民路"
        cells(Array.IndexOf(h, "权属单位")) = "水务"
        Return cells
    End Function

    ' The survey workbook: water JS1-JS2-JS3 (with the reverse records), rain YS1-YS2, power GD1-GD2.
    Public Function SurveyWorkbook() As String
        ' Each sheet's first row is its header; a connection is recorded once from each end, so
        ' JS2 has two rows, one toward JS1 and one toward JS3.
        Dim s As New Dictionary(Of String, String()())
        s("给水") = {SurveyHeaders("给水"), SurveyRow("给水", "JS1", "JS2", "JS", "", "阀门井", "200", "1.2"),
                     SurveyRow("给水", "JS2", "JS1", "JS", "三通", "", "200", "1.3"),
                     SurveyRow("给水", "JS2", "JS3", "JS", "三通", "", "150", "1.3"),
                     SurveyRow("给水", "JS3", "JS2", "JS", "", "消防栓", "150", "1.1")}
        s("排水") = {SurveyHeaders("排水"), SurveyRow("排水", "YS1", "YS2", "YS", "", "雨水检修井", "400", "2.0"),
                     SurveyRow("排水", "YS2", "YS1", "YS", "出水口", "", "400", "2.4")}
        s("电力") = {SurveyHeaders("电力"), SurveyRow("电力", "GD1", "GD2", "GD", "", "人孔井", "400X300", "0.8"),
                     SurveyRow("电力", "GD2", "GD1", "GD", "直线点", "", "400X300", "0.9")}
        Return SurveyXls(s)
    End Function

    ' The coordinates of those points as X,Y,H,point lines (and a blank line).
    Public Function SurveyCsv() As String
        ' Unlike the workbook, this name is fixed, so each call rewrites the same file; one test
        ' appends to it and later replaces its contents.
        Dim file = Path.Combine(datamulu, "zb.csv")
        ' The coordinates test expects 8 ZB rows from these seven points plus one appended point,
        ' so the empty third line yields no row.
        IO.File.WriteAllLines(file, {"20100.000,100100.000,10.5,JS1", "20100.000,100120.000,10.6,JS2", "",
            "20115.000,100120.000,10.4,JS3", "20105.000,100100.000,10.2,YS1", "20105.000,100130.000,10.1,YS2",
            "20110.000,100100.000,10.3,GD1", "20110.000,100110.000,10.3,GD2"})
        Return file
    End Function

    ' One column of a query result, as text.
    Public Function ColumnOf(t As System.Data.DataTable, name As String) As String()
        ' ToString turns DBNull into "" and numbers into current-culture text, so comparisons are
        ' made on text.
        Return t.Rows.Cast(Of System.Data.DataRow).Select(Function(r) r(name).ToString()).ToArray()
    End Function

    ' A project with the workbook and the coordinates imported.
    Public Function ImportedProject() As String
        ' The workbook is imported before the coordinates, because the coordinate import fills in
        ' points and lines that the first import created.
        Dim db = NewProject()
        Run("_gxsjdr ", SurveyWorkbook(), "")
        Run("_clsjdr ", SurveyCsv(), "")
        Return db
    End Function

    ' The entities of the drawing saved with SAVEAS, read back from its DXF text: "TYPE|layer|name or text|x,y".
    Public Function SavedEntities() As String()
        ' The saved file is read back as text lines and parsed as alternating group-code and value
        ' lines.
        Dim file = Path.Combine(datamulu, "drawing" & Guid.NewGuid().ToString("N") & ".dwg")
        Run("SAVEAS " & file)
        ' Trimming strips the padding around group codes, so "  0" compares equal to "0".
        Dim l = IO.File.ReadAllLines(file).Select(Function(x) x.Trim()).ToArray()
        Dim found As New List(Of String)
        Dim inEntities = False
        Dim cur As Dictionary(Of String, String) = Nothing
        ' Step 2 walks code/value pairs: l(k) is the code and l(k+1) its value; stopping at
        ' Length-2 keeps k+1 in range.
        For k = 0 To l.Length - 2 Step 2
            ' A "0" code ends the entity being collected. It is recorded before the checks below
            ' can start the next one, as "TYPE|layer|third|x,y", where third is the block name
            ' (code 2) for INSERT and the text (code 1) otherwise.
            If l(k) = "0" AndAlso cur IsNot Nothing Then
                found.Add(cur("0") & "|" & DxfValue(cur, "8") & "|" & If(cur("0") = "INSERT", DxfValue(cur, "2"), DxfValue(cur, "1")) & "|" & DxfValue(cur, "10") & "," & DxfValue(cur, "20"))
                cur = Nothing
            End If
            ' Collecting happens only between the ENTITIES section header and its ENDSEC, so table
            ' and block-definition entities are skipped.
            If l(k) = "2" AndAlso l(k + 1) = "ENTITIES" Then inEntities = True
            ' The "0 ENDSEC" pair has already flushed the last entity at the check above, so that
            ' entity is kept.
            If l(k) = "0" AndAlso l(k + 1) = "ENDSEC" Then inEntities = False
            ' A fresh dictionary starts at each entity; its "0" entry, stored by the next line, is
            ' the entity type.
            If l(k) = "0" AndAlso inEntities AndAlso l(k + 1) <> "SECTION" Then cur = New Dictionary(Of String, String)
            ' Only the first value of each code is kept, so a LINE reports its start point (codes
            ' 10/20), not its end point.
            If cur IsNot Nothing AndAlso Not cur.ContainsKey(l(k)) Then cur(l(k)) = l(k + 1)
        Next
        Return found.ToArray()
    End Function

    ''' <summary>
    ''' A missing code gives "", which is why a LINE has an empty third field, as in
    ''' "LINE|JSLine||100100,20100".
    ''' </summary>
    Private Function DxfValue(d As Dictionary(Of String, String), code As String) As String
        Return If(d.ContainsKey(code), d(code), "")
    End Function

    ' Makes a layer current through the COM document, as the user picks it.
    Public Sub SetActiveLayer(name As String)
        ' The layer is set through the COM ActiveDocument; ZjgxtcMakesThePipeLayersAndBlocks reads
        ' the current layer back through the same object.
        Dim doc = CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, AutoCAD.AcadApplication).ActiveDocument
        doc.ActiveLayer = doc.Layers.Item(name)
    End Sub
End Module

''' <summary>
''' Each test builds a fresh project with NewProject or ImportedProject, runs commands through Run
''' with the strings after the command fed as its answers, then checks the database with Query and
''' the drawing with SavedEntities.
''' </summary>
Public Class ImportDrawingTests
    <Fact>
    Public Sub GxsjdrImportsPointsAndLinesFromTheSheets()
        Dim db = NewProject()
        Dim out = Run("_gxsjdr ", SurveyWorkbook(), "")
        Assert.Contains("管线数据导入完成", out)
        Dim pts = Query(db, "select DH,ZType,Subsid,Pxdh,Prj_No from Point order by Pxdh")
        ' Rows are ordered by Pxdh, which zero-pads the number after the type prefix (JS1 becomes
        ' JS00001), so GD sorts before JS and JS before YS, and each type is in numeric order.
        Assert.Equal({"GD1", "GD2", "JS1", "JS2", "JS3", "YS1", "YS2"}, ColumnOf(pts, "DH"))
        Assert.Equal({"GD00001", "GD00002", "JS00001", "JS00002", "JS00003", "YS00001", "YS00002"}, ColumnOf(pts, "Pxdh"))
        ' Each point type is expected to map to its own class code: JS to GS, YS to PS, GD to DL.
        Assert.Equal({"DL", "DL", "GS", "GS", "GS", "PS", "PS"}, ColumnOf(pts, "ZType"))
        ' Row 2 in Pxdh order is JS1, the only water point with the fitting 阀门井.
        Assert.Equal("阀门井", pts.Rows(2)("Subsid"))
        Assert.Equal(ProjectCode, pts.Rows(0)("Prj_No"))
        Assert.Equal(0, Query(db, "select * from Point where MDate is not null or SDate is not null").Rows.Count) ' blank dates stay blank
        Dim lines = Query(db, "select qdh || '-' || zdh as seg, PSize, S_Deep from Line order by ID")
        ' One Line row per sheet record, in sheet order (给水, 排水, 电力) and then row order, so every
        ' connection appears once from each end.
        Assert.Equal({"JS1-JS2", "JS2-JS1", "JS2-JS3", "JS3-JS2", "YS1-YS2", "YS2-YS1", "GD1-GD2", "GD2-GD1"}, ColumnOf(lines, "seg"))
        ' Row 6 is GD1-GD2; its size "400X300" was written as a text cell and is kept as text.
        Assert.Equal("400X300", lines.Rows(6)("PSize"))
        ' Row 2 is JS2-JS3, taken from the record whose depth is 1.3.
        Assert.Equal(1.3, CDbl(lines.Rows(2)("S_Deep")))
        ' A failing update after the rows is shown as a failed import.
        Exec(db, "alter table Point drop column Operator")
        Assert.Contains("[MsgBox] 管线数据导入失败", Run("_gxsjdr ", SurveyWorkbook(), ""))
    End Sub

    ' The sort key keeps the whole number and a "-" suffix; a sheet without a column it reads is skipped,
    ' an unreadable depth becomes -99, a continuation row (no point number) adds a "-" line, and an .xlsx is refused.
    <Fact>
    Public Sub GxsjdrRefusesXlsxSkipsIncompleteSheetsAndReadsContinuationRows()
        Dim db = NewProject()
        Dim s As New Dictionary(Of String, String()())
        ' JS12's depth "约1米" does not parse; the second row has no point number and continues from
        ' JS12 to JS12-1; Nothing leaves an empty sheet row between the records.
        s("给水") = {SurveyHeaders("给水"), SurveyRow("给水", "JS12", "JS13", "JS", "", "", "100", "约1米"),
                     SurveyRow("给水", "", "JS12-1", "JS", "", "", "100", "1.0"), Nothing,
                     SurveyRow("给水", "JS13", "JS12", "JS", "", "", "100", "1.1"),
                     SurveyRow("给水", "JS12-1", "JS12", "JS", "", "", "100", "1.1")}
        ' The 燃气 sheet is written with the 给水 headers, so it lacks the 压力 column that
        ' SurveyHeaders("燃气") adds; the test expects no RQ point to be imported from it.
        s("燃气") = {SurveyHeaders("给水"), SurveyRow("给水", "RQ1", "RQ2", "MQ", "", "", "100", "1.0")}
        Dim book = SurveyXls(s)
        ' Only the extension of the path is changed and nothing is written there; the next
        ' assertion checks that no point was imported.
        Run("_gxsjdr ", Path.ChangeExtension(book, ".xlsx"))
        Assert.Equal(0, Query(db, "select * from Point").Rows.Count)
        Assert.Contains("[MsgBox] 管线数据导入失败", Run("_gxsjdr ", book, "")) ' the skipped sheet is reported
        ' "JS00012" sorts before "JS00012-1" because it is a prefix of it, and "JS00012-1" sorts
        ' before "JS00013" because '2' comes before '3' at the seventh character.
        Assert.Equal({"JS00012", "JS00012-1", "JS00013"}, ColumnOf(Query(db, "select Pxdh from Point order by Pxdh"), "Pxdh"))
        Dim lines = Query(db, "select qdh, zdh, S_Deep, FlowDir from Line order by ID")
        ' The four lines by ID: JS12-JS13 (-99 from the unreadable depth), the continuation
        ' JS12-JS12-1 (1.0), JS13-JS12 (1.1) and JS12-1-JS12 (1.1).
        Assert.Equal({"-99.0", "1.0", "1.1", "1.1"}, lines.Rows.Cast(Of System.Data.DataRow).Select(Function(r) CDbl(r("S_Deep")).ToString("0.0")).ToArray())
        Assert.Equal({"JS12", "JS12-1", "-"}, {lines.Rows(1)("qdh").ToString, lines.Rows(1)("zdh").ToString, lines.Rows(1)("FlowDir").ToString})
    End Sub

    <Fact>
    Public Sub GxsjdrjImportsTheOldFixedColumnWorkbook()
        Dim db = NewProject()
        Dim s As New Dictionary(Of String, String()())
        ' In this layout, columns are read by position: the power sheet below has a value at index
        ' 13, past the twelve header names.
        Dim head = {"点号", "连接点号", "单位", "材质", "管径", "埋设方式", "特征", "附属物", "埋深", "偏距", "日期", "备注"}
        ' The third record has no point number, so it continues from J2 to J3; the expected
        ' FlowDir is "-" for it and "+" for the numbered records.
        s("给水") = New String()() {head, New String() {"J1", "J2", "测绘院", "铸铁", "200", "直埋", "", "阀门", "1.2", "", "2010-05-01", ""},
                           New String() {"J2", "J1", "测绘院", "铸铁", "200", "直埋", "三通", "", "约1米", "", "2010-05-02", ""},
                           New String() {"", "J3", "测绘院", "铸铁", "150", "直埋", "三通", "", "1.3", "", "2010-05-02", ""}}
        ' R1's date cell is blank, R2's holds text that is no date: both are stored as null.
        s("煤气") = New String()() {head, New String() {"R1", "R2", "燃气公司", "钢", "100", "直埋", "", "", "0.9", ""},
                           New String() {"R2", "R1", "燃气公司", "钢", "100", "直埋", "", "", "0.9", "", "不详"}}
        Dim out = Run("_gxsjdrj ", SurveyXls(s), "")
        Assert.Contains("完毕！", out)
        ' MDate is compared as text with the long date form of the current culture.
        Dim pts = Query(db, "select DH,Type,ZType,Subsid,cast(MDate as text) as d from Point order by ID")
        Assert.Equal({"J1", "J2", "R1", "R2"}, ColumnOf(pts, "DH"))
        Assert.Equal({"JS", "JS", "TQ", "TQ"}, ColumnOf(pts, "Type"))
        Assert.Equal({"GS", "GS", "RQ", "RQ"}, ColumnOf(pts, "ZType"))
        Assert.Equal("阀门", pts.Rows(0)("Subsid"))
        Assert.Equal(New Date(2010, 5, 1).ToLongDateString(), pts.Rows(0)("d"))
        Assert.True(IsDBNull(pts.Rows(2)("d")) And IsDBNull(pts.Rows(3)("d")))
        Dim lines = Query(db, "select qdh || '-' || zdh || FlowDir as seg, S_Deep from Line order by ID")
        Assert.Equal({"J1-J2+", "J2-J1+", "J2-J3-", "R1-R2+", "R2-R1+"}, ColumnOf(lines, "seg"))
        ' Row 1 is J2-J1, whose depth "约1米" does not parse.
        Assert.Equal(-99.0, CDbl(lines.Rows(1)("S_Deep")))
        ' The power sheet's voltage (column 13) typed as a number is stored in the kV form.
        db = NewProject()
        s.Clear()
        ' SurveyXls writes "10" as a numeric cell, and the test expects it stored as the text
        ' "10kV".
        s("电力") = New String()() {head, New String() {"L1", "L2", "供电局", "铜", "", "", "直埋", "", "", "", "", "0.8", "", "10", ""}}
        Run("_gxsjdrj ", SurveyXls(s), "")
        Assert.Equal({"10kV"}, ColumnOf(Query(db, "select Voltage from Line where qdh='L1'"), "Voltage"))
    End Sub

    <Fact>
    Public Sub ClsjdrCarriesCoordinatesIntoPointsAndLines()
        Dim db = NewProject()
        Run("_gxsjdr ", SurveyWorkbook(), "")
        ' JS4 lies south-west of JS3: FlowDir follows the coordinates, not the point numbers.
        Exec(db, "insert into Line(qdh,zdh,Type) values('JS3','JS4','JS'),('JS4','JS3','JS')")
        ' A segment without its reverse record keeps its recorded end depth; an unreadable depth (-99) counts as missing.
        Exec(db, "insert into Line(qdh,zdh,Type,S_Deep,E_Deep) values('JS1','YS1','JS',1.0,1.4)")
        ' YS1's height is 10.2, and the test expects startbottom 10.2 with S_Deep empty, so
        ' neither the depth nor the 400 size is subtracted.
        Exec(db, "update Line set S_Deep=-99 where qdh='YS1' and zdh='YS2'")
        Dim csv = SurveyCsv()
        ' JS4 is at X 20100, Y 100110, so both of its coordinates are smaller than JS3's (20115,
        ' 100120).
        IO.File.AppendAllLines(csv, {"20100.000,100110.000,10.0,JS4"})
        Dim out = Run("_clsjdr ", csv, "")
        Assert.Contains("测量数据导入完成!", out)
        Dim zb = Query(db, "select DH,tfbh from ZB order by ID")
        ' Seven points come from the file as written plus JS4; the blank line adds no row.
        Assert.Equal(8, zb.Rows.Count)
        Assert.Equal({"-", "+"}, ColumnOf(Query(db, "select FlowDir from Line where qdh in ('JS3','JS4') and zdh in ('JS3','JS4') order by ID"), "FlowDir"))
        ' The first ZB row is JS1's; the same sheet code is expected later in JS2's MapCode.
        Assert.Equal("04024", zb.Rows(0)("tfbh"))
        Dim p = Query(db, "select X,Y,High,MapCode,Visibility from Point where DH='JS2'").Rows(0)
        Assert.Equal({20100.0, 100120.0, 10.6}, {CDbl(p("X")), CDbl(p("Y")), CDbl(p("High"))})
        ' JS2's records carry a feature and no fitting, while JS1's carry a fitting, and the two
        ' are expected to get different visibility values.
        Assert.Equal("隐蔽", p("Visibility"))
        Assert.Equal("明显", Query(db, "select Visibility from Point where DH='JS1'").Rows(0)(0))
        Dim l = Query(db, "select * from Line where qdh='JS2' and zdh='JS3'").Rows(0)
        ' JS2 (20100, 100120) to JS3 (20115, 100120) is 15 along X with no change in Y, so the
        ' length is 15. In drawing coordinates, where x is Y, the segment points straight up,
        ' which gives the bearing π/2.
        Assert.Equal(15.0, CDbl(l("PipeLength")))
        ' E_Deep comes from the reverse record JS3-JS2, whose start depth is 1.1.
        Assert.Equal(1.1, CDbl(l("E_Deep")), 6)
        Assert.Equal(Math.PI / 2, CDbl(l("BZJD")), 6)
        ' startcrow = JS2's height 10.6 minus the depth 1.3 = 9.3; startbottom = 9.3 minus the 150
        ' mm size (0.15) = 9.15.
        Assert.Equal({"+", "9.15", "9.3"}, {l("FlowDir").ToString, CDbl(l("startbottom")).ToString("0.0#"), CDbl(l("startcrow")).ToString("0.0#")})
        Assert.Equal("-", Query(db, "select FlowDir from Line where qdh='JS3' and zdh='JS2'").Rows(0)(0))
        Assert.Equal(1.4, CDbl(Query(db, "select E_Deep from Line where qdh='JS1' and zdh='YS1'").Rows(0)(0)), 6)
        l = Query(db, "select * from Line where qdh='YS1' and zdh='YS2'").Rows(0)
        Assert.Equal({"", "10.2"}, {l("S_Deep").ToString, CDbl(l("startbottom")).ToString("0.0#")})
        ' A project with points and no lines still takes the coordinates into its points.
        Exec(db, "delete from Line")
        Exec(db, "delete from ZB")
        ' X is zeroed so that a nonzero value afterwards shows the import rewrote it.
        Exec(db, "update Point set X=0")
        Run("_clsjdr ", csv, "")
        Assert.Equal("20100", Query(db, "select X from Point where DH='JS2'").Rows(0)(0).ToString)
        ' A second run with a corrected coordinate replaces the point's earlier ZB row.
        IO.File.WriteAllLines(csv, {"20101.000,100120.000,10.6,JS2"})
        Run("_clsjdr ", csv, "")
        ' A single ZB row for JS2 is expected, carrying the new X.
        Assert.Equal({"20101"}, ColumnOf(Query(db, "select X from ZB where DH='JS2'"), "X"))
        Assert.Equal("20101", Query(db, "select X from Point where DH='JS2'").Rows(0)(0).ToString)
        ' Under a locale with a decimal comma, the sheet code, the reverse depth and the grate's angle are still stored.
        Exec(db, "insert into Line(qdh,zdh,Type,S_Deep) values('JS1','JS2','JS',1.5),('JS2','JS1','JS',1.25)")
        Exec(db, "update Point set Subsid='雨篦' where DH='JS2'")
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE uses a decimal comma, so the stored values must not depend on the thread culture;
        ' Finally restores the culture even if the command throws.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Run("_clsjdr ", SurveyCsv(), "")
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Assert.Equal("04024", Query(db, "select MapCode from Point where DH='JS2'").Rows(0)(0))
        Assert.Equal(1.25, CDbl(Query(db, "select E_Deep from Line where qdh='JS1' and zdh='JS2'").Rows(0)(0)), 6)
        ' 1.5708 is π/2 to four places, the same bearing as the segment JS2-JS3.
        Assert.Equal(1.5708, CDbl(Query(db, "select rotation from Point where DH='JS2'").Rows(0)(0)), 6)
    End Sub

    <Fact>
    Public Sub GxctDrawsLinesSymbolsAndLabelsOnTheirLayers()
        ImportedProject()
        ' xjctbz is shared state: "0" selects layer names per type (JSLine, JSPoint, JSText); the
        ' next test sets "1" for the grouped names.
        xjctbz = "0"
        Dim out = Run("_gxct ")
        Assert.Contains("管线图绘制完成!", out)
        ' Entity positions are drawing x,y, where x is the survey Y and y the survey X: JS1 (X
        ' 20100, Y 100100) is drawn at 100100,20100.
        Dim ents = SavedEntities()
        Assert.Contains("LINE|JSLine||100100,20100", ents)
        Assert.Contains("LINE|YSLine||100100,20105", ents)
        Assert.Contains("INSERT|JSPoint|GS_FMJ_1|100100,20100", ents)
        Assert.Contains("INSERT|YSPoint|PS_CSK|100130,20105", ents)
        ' 100115 is midway between YS1 (100100) and YS2 (100130) in drawing x.
        Assert.Contains("INSERT|YSLine|PS_LX|100115,20105", ents)
        ' Point-number labels sit 0.25 right of and 0.25 above the point: JS3 is at 100120,20115.
        Assert.Contains("TEXT|JSText|JS3|100120.25,20115.25", ents)
        ' The size label sits at the midpoint of GD1-GD2 (100100 to 100110, giving 100105), 0.3
        ' above the line.
        Assert.Contains("TEXT|GDMARK|400X300|100105,20110.3", ents)
    End Sub

    ' The grouped layer scheme (xjctbz other than "0") and an empty project, which draws nothing.
    <Fact>
    Public Sub GxctGroupedLayersAndEmptyProject()
        NewProject()
        Assert.Contains("没有管线数据！", Run("_gxct ", ""))
        ImportedProject()
        xjctbz = "1"
        ' Finally puts xjctbz back to "0" so that later tests see the default scheme even if the
        ' command fails.
        Try
            Run("_gxct ", "")
        Finally
            xjctbz = "0"
        End Try
        Dim ents = SavedEntities()
        Assert.Contains("LINE|JL||100100,20100", ents)
        Assert.Contains("LINE|LL||100100,20110", ents)
        Assert.Contains("TEXT|JT|JS1|100100.25,20100.25", ents)
        ' GD1 (人孔井) is drawn as DL_RK on the grouped power layer LL.
        Assert.Contains("INSERT|LL|DL_RK|100100,20110", ents)
    End Sub

    <Fact>
    Public Sub ClzdhPlotsSurveyPointsWithNumbers()
        ImportedProject()
        Dim out = Run("_clzdh ")
        Assert.Contains("测点展点完成!", out)
        Dim ents = SavedEntities()
        Assert.Contains("INSERT|CL_DH|C_TGKZD|100130,20105", ents)
        Assert.Contains("TEXT|CL_DH|YS2|100130.25,20105.25", ents)
        NewProject()
        ' A fresh project has no ZB rows, so the command reports that there is no data and draws
        ' nothing.
        Assert.Contains("没有测点数据", Run("_clzdh ", ""))
    End Sub

    <Fact>
    Public Sub ClzgcPlotsSurveyPointsWithHeights()
        ImportedProject()
        Dim out = Run("_clzgc ")
        Assert.Contains("测点展高程完成!", out)
        Dim ents = SavedEntities()
        Assert.Contains("INSERT|CL_GC|C_GCD|100130,20105", ents)
        ' Heights are labelled with two decimals, 0.25 right of and 0.25 below the point, unlike
        ' number labels, which sit above.
        Assert.Contains("TEXT|CL_GC|10.10|100130.25,20104.75", ents)
    End Sub

    <Fact>
    Public Sub ZjgxtcMakesThePipeLayersAndBlocks()
        NewProject()
        ' Layer "0" is made current first, so the check below shows that the command switched the
        ' current layer to JL.
        SetActiveLayer("0")
        Run("_zjgxtc ")
        Dim doc = CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, AutoCAD.AcadApplication).ActiveDocument
        Assert.Equal("JL", doc.ActiveLayer.Name)
        ' Fourteen layers: an L/T pair for each of J, W, Y, L, D, R and G.
        For Each name In {"JL", "JT", "WL", "WT", "YL", "YT", "LL", "LT", "DL", "DT", "RL", "RT", "GL", "GT"}
            Assert.Equal(name, doc.Layers.Item(name).Name)
        Next
        Assert.Equal(40, doc.Layers.Item("YL").color)
        Dim db = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase
        ' The block table is only read, to check that the two block names exist.
        Using tr = db.TransactionManager.StartTransaction()
            Dim bt = CType(tr.GetObject(db.BlockTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockTable)
            Assert.True(bt.Has("PS_LX") AndAlso bt.Has("GS_FM"))
        End Using
    End Sub

    <Fact>
    Public Sub HzgxDrawsAPipeAndWritesItsPointsAndLines()
        Dim db = NewProject()
        Run("_zjgxtc ")
        ' "13-200" is expected to give material PE and size 200, and "1.2-1.3" start and end
        ' depths of 1.2 and 1.3.
        Run("_hzgx ", "13-200", "300,700", "JS10", "10.5", "7", "2", "320,700", "JS11", "10.4", "1", "0", "1.2-1.3", "")
        Dim pts = Query(db, "select DH,X,Y,High,Feature,Subsid from Point order by ID")
        Assert.Equal({"JS10", "JS11"}, ColumnOf(pts, "DH"))
        ' The picked drawing point 300,700 is stored as X 700, Y 300, the inverse of the swap used
        ' when drawing imported points.
        Assert.Equal({700.0, 300.0, 10.5}, {CDbl(pts.Rows(0)("X")), CDbl(pts.Rows(0)("Y")), CDbl(pts.Rows(0)("High"))})
        Assert.Equal({"起始点", "阀门"}, {pts.Rows(0)("Feature").ToString, pts.Rows(0)("Subsid").ToString})
        Dim lines = Query(db, "select qdh || '-' || zdh || FlowDir as seg, Material, PSize, S_Deep, E_Deep from Line order by ID")
        Assert.Equal({"JS10-JS11+", "JS11-JS10-"}, ColumnOf(lines, "seg"))
        Assert.Equal({"PE", "200", "1.2", "1.3"}, {lines.Rows(0)("Material").ToString, lines.Rows(0)("PSize").ToString, lines.Rows(0)("S_Deep").ToString, lines.Rows(0)("E_Deep").ToString})
        ' The JS serial counter is expected at 12, one past the last drawn number, JS11.
        Assert.Equal(12, SerialNumberTable("JS"))
        Dim ents = SavedEntities()
        Assert.Contains("INSERT|JL|GS_FM|300,700", ents)
        Assert.Contains("TEXT|JT|JS11|320.25,700.25", ents)
        Assert.Contains("LINE|JL||300,700", ents)
        ' The size label sits at the segment midpoint (310) and 0.3 above it, the same offset gxct
        ' uses.
        Assert.Contains("TEXT|JL|200|310,700.3", ents)
        ' A segment that the database does not take is reported, not dropped silently.
        Exec(db, "alter table Line drop column Plan")
        Assert.Contains("[MsgBox] 管线入库失败", Run("_hzgx ", "13-200", "300,760", "JS12", "10.5", "7", "2", "320,760", "JS13", "10.4", "1", "0", "1.2-1.3", "", ""))
    End Sub

    ' A malformed size is asked again; a pick on a stored point of the type reuses it without prompts;
    ' a layer that is not a pipe layer is refused.
    <Fact>
    Public Sub HzgxReusesStoredPointsAndChecksItsInput()
        Dim db = NewProject()
        Run("_zjgxtc ")
        Run("_hzgx ", "13-200", "300,700", "JS10", "10.5", "7", "0", "")
        ' "PE200" is rejected and asked again; picking 300,700 lands on JS10 and reuses it, and
        ' only the new end point JS12 at 300,740 is numbered.
        Dim out = Run("_hzgx ", "PE200", "13-150", "300,700", "300,740", "JS12", "高", "1", "0", "1.0-1.1", "")
        Assert.Contains("管线参数格式错误", out)
        Assert.Equal({"JS10", "JS12"}, ColumnOf(Query(db, "select DH from Point order by ID"), "DH"))
        Assert.Equal("10.5", Query(db, "select High from Point where DH='JS12'").Rows(0)(0).ToString) ' a non-numeric elevation takes the default
        Assert.Equal({"JS10-JS12+", "JS12-JS10-"}, ColumnOf(Query(db, "select qdh || '-' || zdh || FlowDir as seg from Line order by ID"), "seg"))
        ' A segment drawn straight up is labelled beside its midpoint.
        Assert.Contains(SavedEntities(), Function(e) e.StartsWith("TEXT|JL|150|299.7"))
        ' A point number without a serial is asked again; a depth that is not two numbers stores 0.
        Assert.Contains("点号格式错误", Run("_hzgx ", "13-150", "400,700", "JSA", "JS20", "10.5", "7", "0", "420,700", "JS21", "10.4", "1", "0", "1.0-1.1m", ""))
        ' "JSA" has no serial and is asked again as JS20; the depth text "1.0-1.1m" is not two
        ' numbers, so S_Deep is 0.
        Assert.Equal({"JS20-JS21+0.0", "JS21-JS20-0.0"}, ColumnOf(Query(db, "select qdh || '-' || zdh || FlowDir || S_Deep as seg from Line where qdh like 'JS2_' order by ID"), "seg"))
        SetActiveLayer("0")
        Assert.Contains("[MsgBox] 请选择管线图层!", Run("_hzgx ", ""))
    End Sub

    <Fact>
    Public Sub Hzgx1FormSetsTheAttributesAndStartsHzgx()
        NewProject()
        Run("_zjgxtc ")
        SetActiveLayer("YL")
        ' The form's title carries YS, the type of the current layer YL.
        Run("_hzgx1 ")
        Dim f = System.Windows.Forms.Application.OpenForms.OfType(Of 输入属性)().Last()
        Assert.Equal("输入属性 YS", f.Text)
        ' TextBox1 "2" is expected to select material PVC, and TextBox2 sets size 300.
        f.Controls.Find("TextBox1", True)(0).Text = "2"
        f.Controls.Find("TextBox2", True)(0).Text = "300"
        CType(f.Controls.Find("Button1", True)(0), System.Windows.Forms.Button).PerformClick()
        Assert.Equal({"PVC", "300"}, {Material, PSize})
        ' The command the form started is continued with an empty answer, and its prompt is
        ' expected to show the chosen material and size.
        Assert.Contains("<PVC-300>", Run("", ""))
        SetActiveLayer("0")
        Assert.Contains("[MsgBox] 请选择管线图层!", Run("_hzgx1 ", ""))
    End Sub

    ' Also refused on a layer that is not a pipe layer.
    <Fact>
    Public Sub HzlgDrawsAManualRunWithTheLegendSettings()
        NewProject()
        Run("_zjgxtc ")
        SetActiveLayer("YL")
        ' The form fields are filled by name=value, OK is pressed, then three vertices are given:
        ' 500,800, 520,800 and 520,820, which make two segments.
        Run("_hzlg ", "LegendHeightTextBox=DN300", "LegendBlockCountComboBox=1000", "ButtonOK", "2", "500,800", "7", "520,800", "7", "520,820", "")
        Assert.Equal({"DN300", "1000"}, {LegendHeight, LegendBlockCount.ToString})
        Dim ents = SavedEntities()
        Assert.Contains("INSERT|YL|PS_JCJ|500,800", ents)
        Assert.Contains("INSERT|YL|PS_CSK|520,800", ents)
        ' 510,800 is the midpoint of the first, horizontal segment.
        Assert.Contains("INSERT|YL|PS_LX|510,800", ents)
        Assert.Contains("LINE|YL||500,800", ents)
        ' Labels sit 0.6 from the line: above the horizontal segment and, at x 519.4, left of the
        ' vertical one.
        Assert.Contains("TEXT|YL|DN300|510,800.6", ents)
        Assert.Contains(ents, Function(e) e.StartsWith("TEXT|YL|DN300|519.4"))
        SetActiveLayer("0")
        Assert.Contains("[MsgBox] 请选择管线图层!", Run("_hzlg ", ""))
    End Sub

    ' Recomputes what was cleared; a line whose size is not a number keeps its old elevations.
    <Fact>
    Public Sub ClljgxRecomputesAnglesLengthsElevationsAndVisibility()
        Dim db = ImportedProject()
        ' These updates go through Query; the fields cleared here are the ones the command must
        ' compute again.
        Query(db, "update Line set BZJD=null, PipeLength=null, startbottom=null, startcrow=null")
        ' "约400" does not parse as a number, so the GD lines' cleared elevations are expected to
        ' stay null.
        Query(db, "update Line set PSize='约400' where Type='GD'")
        Query(db, "update Point set Visibility=null")
        Assert.Contains("处理完毕!", Run("_clljgx ", ""))
        Dim l = Query(db, "select * from Line where qdh='JS2' and zdh='JS3'").Rows(0)
        Assert.Equal(Math.PI / 2, CDbl(l("BZJD")), 6)
        ' The same figures as the coordinate import: length 15, crown 10.6 - 1.3 = 9.3, bottom 9.3
        ' - 0.15 = 9.15.
        Assert.Equal({15.0, 9.15, 9.3}, {CDbl(l("PipeLength")), Math.Round(CDbl(l("startbottom")), 4), Math.Round(CDbl(l("startcrow")), 4)})
        Assert.Equal(DBNull.Value, Query(db, "select startbottom from Line where qdh='GD1'").Rows(0)(0))
        Assert.Equal({"明显", "隐蔽"}, ColumnOf(Query(db, "select Visibility from Point where DH in ('JS1','JS2') order by DH"), "Visibility"))
    End Sub
End Class
