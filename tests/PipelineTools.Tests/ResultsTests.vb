' Tests of the result jobs (管线成果): attribute codes, information codes, result workbooks, work statistics.
Public Module ResultsTestData
    ' A project with water supply JS1-JS2-JS3 (two sheets 01205/01206), rain YS1-YS2 and power GD1-GD2.
    Public Function ResultsProject() As String
        Dim db = NewProject()
        ' Each tuple gives DH (also Exp_No and Pxdh), Type, ZType, X, Y, Feature, Subsid, MapCode,
        ' Visibility and Belong; High is 10.5 for every point. Four points are 明显 (JS1, JS3, YS1,
        ' YS2) and three 隐蔽, which the statistics tests count.
        For Each p In {({"JS1", "JS", "GS", "100", "200", "直线点", "", "01205", "明显", "W01"}),
                       ({"JS2", "JS", "GS", "110", "200", "三通", "阀门", "01205", "隐蔽", "W01"}),
                       ({"JS3", "JS", "GS", "130", "200", "直线点", "消防栓", "01206", "明显", ""}),
                       ({"YS1", "YS", "PS", "100", "220", "直线点", "雨水井", "01205", "明显", "R01"}),
                       ({"YS2", "YS", "PS", "130", "220", "直线点", "雨水篦", "01206", "明显", "R01"}),
                       ({"GD1", "GD", "DL", "100", "240", "拐点", "", "01205", "隐蔽", "无"}),
                       ({"GD2", "GD", "DL", "115.5", "240", "直线点", "", "01205", "隐蔽", "E01"})}
            Exec(db, "insert into Point(DH,Exp_No,Pxdh,Type,ZType,X,Y,High,Feature,Subsid,MapCode,Visibility,Belong,MDate) values(?,?,?,?,?,?,?,10.5,?,?,?,?,?,'2020-05-06')",
                        p(0), p(0), p(0), p(1), p(2), CDbl(p(3)), CDbl(p(4)), p(5), p(6), p(7), p(8), p(9))
        Next
        ' Lengths are |ΔX|: JS1-JS2 10, JS2-JS3 20, YS1-YS2 30 and GD1-GD2 15.5, 75.5 in all; each
        ' pipe adds two Line rows, so Line IDs run 1 to 8 in this order.
        ResultsPipe(db, "JS1", "JS2", "DN100")
        ResultsPipe(db, "JS2", "JS3", "DN150")
        ResultsPipe(db, "YS1", "YS2", "300")
        ResultsPipe(db, "GD1", "GD2", "200")
        Return db
    End Function

    ' A pipe as the add-in stores it: the '+' row a -> b and the '-' row b -> a, length and coordinates from the points.
    Public Sub ResultsPipe(db As String, a As String, b As String, size As String)
        For Each r In {({a, b, "+"}), ({b, a, "-"})}
            ' Type, ZType, Belong and MapCode come from the row's start point p, so the '-' row
            ' takes them from b. PipeLength uses only X because each pipe's points share a Y.
            ' S_Deep 1.2 and E_Deep 1.4 are the same on both rows.
            Exec(db, "insert into Line(qdh,zdh,S_Point,E_Point,Type,ZType,startx,starty,endx,endy,S_Deep,E_Deep,PSize,Material,EmBed,Belong,FlowDir,PipeLength,MDate,MapCode) " &
                 "select ?,?,?,?,p.Type,p.ZType,p.X,p.Y,q.X,q.Y,1.2,1.4,?,'PE','直埋',p.Belong,?,abs(q.X-p.X),'2020-05-06',p.MapCode from Point p, Point q where p.DH=? and q.DH=?",
                 r(0), r(1), r(0), r(1), size, r(2), r(0), r(1))
        Next
    End Sub


    ' The cgsz dialog answered: the given flags, the sheet folder, area and title, then its OK or 其他汇总表 button.
    Public Function CgbAnswers(dir As String, flags As String, button As String) As String()
        Dim a As New List(Of String)
        For Each f In {"zcgb", "fcgb", "xccgb", "xcdlcgb", "fswjgCGB"}
            ' A flag is ticked only when its name is followed by a space, so "zcgb fcgb " ticks
            ' the first two, and a last name without a trailing space would stay unticked.
            a.Add(f & "CheckBox=" & flags.Contains(f & " "))
        Next
        a.AddRange({"cgbljTextBox=" & dir, "AreaTextBox=测区A", "TitleTextBox=管线工程", button, "", ""})
        Return a.ToArray()
    End Function

    ' Row r of a sheet as "column=text" items joined by "|", blank cells left out.
    Public Function RowText(sh As NPOI.SS.UserModel.ISheet, r As Integer) As String
        ' Blank cells are dropped but column indexes are kept, so a gap such as "11=…|13=…" shows
        ' an empty column 12.
        Return String.Join("|", sh.GetRow(r).Cells.Where(Function(c) c.ToString() <> "").Select(Function(c) c.ColumnIndex & "=" & c.ToString()))
    End Function

    Public Function ReadBook(file As String) As NPOI.HSSF.UserModel.HSSFWorkbook
        ' HSSFWorkbook reads the old .xls format; the stream is closed once the constructor has
        ' read it.
        Using fs = System.IO.File.OpenRead(file)
            Return New NPOI.HSSF.UserModel.HSSFWorkbook(fs)
        End Using
    End Function
End Module

Public Class ResultsTests
    ''' <summary>
    ''' Each row's first column as text, in the query's order.
    ''' </summary>
    Private Shared Function Column(db As String, sql As String) As String()
        Return Query(db, sql).Rows.Cast(Of System.Data.DataRow)().Select(Function(r) r(0).ToString()).ToArray()
    End Function

    <Fact>
    Public Sub GxsxdhTurnsAttributeTextsIntoCodes()
        Dim db = ResultsProject()
        Exec(db, "update Line set DataSource='探测', Interface='其它', LLong='长输', Plan='按规划', status='改建', SType='预埋', Belong='市水务集团', SUnit='某施工队' where ZType='PS'")
        Exec(db, "update Line set Interface='焊接', Belong='某公司', SUnit='T01' where ZType='GS'")
        Exec(db, "update Point set PointPosition='车行道', Interface='热熔', Belong='市水务集团' where DH='YS1'")
        ' The unit codes come from jsunit/tcunit of a copy of the reference database.
        Dim sys = Path.Combine(Path.GetDirectoryName(db), "sys")
        Directory.CreateDirectory(Path.Combine(sys, "gxsystem"))
        Dim std = Path.Combine(sys, "gxsystem", "GXSJBZK_SZ.mdb")
        File.Copy(Path.Combine(syspath, "gxsystem", "GXSJBZK_SZ.mdb"), std)
        Exec(std, "insert into jsunit(mingcheng,bm) values('市水务集团','W09')")
        Exec(std, "insert into tcunit(mingcheng,bm) values('某施工队','T01')")
        Dim saved = syspath
        syspath = sys
        Try
            Assert.Contains("[MsgBox] 更新完毕", Run("_gxsxdh ", ""))
        Finally
            syspath = saved
        End Try
        ' IDs 3 and 4 (JS2-JS3) are left out, and ZType desc gives rain (PS) rows, then supply
        ' (GS), then power (DL). Owners found in jsunit become their code (W09); owners not found,
        ' including 某公司, E01 and 无, come out as 无. SUnit 某施工队 becomes T01, and LineType is 0 for
        ' rain and supply and 1 for power.
        Assert.Equal({"6|0|1|1|1|1|W09|T01", "6|0|1|1|1|1|W09|T01", "3|0|||||无|T01", "3|0|||||无|T01", "|1|||||无|", "|1|||||无|"},
                     Column(db, "select ifnull(Interface,'')||'|'||LineType||'|'||ifnull(DataSource,'')||'|'||ifnull(LLong,'')||'|'||ifnull(Plan,'')||'|'||ifnull(SType,'')||'|'||" &
                                "ifnull(Belong,'')||'|'||ifnull(SUnit,'') from Line where ID<>3 and ID<>4 order by ZType desc, ID"))
        ' On the point, 车行道 becomes 2, 热熔 becomes 4 and the owner becomes W09 from jsunit.
        Assert.Equal("2|4|W09", Column(db, "select PointPosition||'|'||Interface||'|'||Belong from Point where DH='YS1'")(0))
        ' A Point table without PointPosition: the error is shown, not the finish message.
        Exec(db, "alter table Point drop column PointPosition")
        Dim o = Run("_gxsxdh ", "", "")
        Assert.DoesNotContain("[MsgBox] 更新完毕", o)
        Assert.Contains("[MsgBox] ", o)
        ' A project path to a file that does not exist gives the open-or-create request, not the
        ' command's error.
        SurveyDbPath = Path.Combine(Path.GetDirectoryName(db), "none.mdb")
        Assert.Contains("[MsgBox] 请先打开或新建一个项目", Run("_gxsxdh ", ""))
    End Sub

    <Fact>
    Public Sub BzgxbmCodesPointsFromTheTablesOrTheirMainClass()
        Dim db = ResultsProject()
        Assert.Contains("[MsgBox] 编制管线编码完成!", Run("_bzgxbm ", ""))
        ' JS2 and GD1 have no gxdbm row: they take the fixed code of their main class (power is DL).
        Assert.Equal({"GS", "030601", "GS", "PS", "PS", "010901", "DL"}, Column(db, "select Code from Point order by ID"))
        ' Each of the eight Line rows takes its Type as its code, in ID order, two rows per pipe.
        Assert.Equal({"JS", "JS", "JS", "JS", "YS", "YS", "GD", "GD"}, Column(db, "select Code from Line order by ID"))
        SurveyDbPath = ""
        Assert.Contains("[MsgBox] 没有连接数据库!", Run("_bzgxbm ", ""))
    End Sub

    <Fact>
    Public Sub CgbWritesTheTotalTableAndOneWorkbookPerSheet()
        Dim db = ResultsProject(), dir = Path.GetDirectoryName(db)
        ' A point without a ground elevation gets no pipe elevation.
        Exec(db, "update Point set High=null where DH='JS1'")
        SummaryExportPath = Path.Combine(dir, "总成果表.xls")
        ' Only the total table and the per-sheet workbooks are ticked.
        Dim o = Run("_cgb ", CgbAnswers(dir, "zcgb fcgb ", "ButtonOK"))
        Assert.Contains("[MsgBox] 导出总成果表完毕", o)
        Assert.Contains("[MsgBox] 导出分幅成果表完毕", o)
        Dim wb = ReadBook(SummaryExportPath)
        ' After the cover, responsibility and contents sheets comes one sheet per Type, in the
        ' order JS, YS, GD.
        Assert.Equal({"封面", "责任表", "目录", "JS", "YS", "GD"}, Enumerable.Range(0, wb.NumberOfSheets).Select(Function(i) wb.GetSheetName(i)).ToArray())
        ' Row 0 holds the area from AreaTextBox and the owner W01 of the JS points.
        Assert.Equal("0=测区：测区A|10=权属单位：W01|16=调查日期：", RowText(wb.GetSheet("JS"), 0))
        ' JS2's outgoing pipe to JS3: ground 10.50 and depth 1.20 give the pipe elevation 10.50 −
        ' 1.20 = 9.30.
        Assert.Equal("0=JS2|1=JS2|2=JS3|3=直埋|4=PE|5=DN150|6=三通|7=阀门|8=110.00|9=200.00|10=10.50|11=9.30|13=1.20|17=" & New Date(2020, 5, 6).ToShortDateString(), RowText(wb.GetSheet("JS"), 4))
        ' The second line at JS2 leaves out the point number columns and uses depth 1.40, so its
        ' elevation is 10.50 − 1.40 = 9.10.
        Assert.Equal("2=JS1|3=直埋|4=PE|5=DN100|6=三通|7=阀门|8=110.00|9=200.00|10=10.50|11=9.10|13=1.40|17=" & New Date(2020, 5, 6).ToShortDateString(), RowText(wb.GetSheet("JS"), 5))
        ' Each of the three types fills one page, so GD is on page 3 of 3.
        Assert.Equal("1=GD（供电）.......|2=.........................................................................|3=第3-3页", RowText(wb.GetSheet("目录"), 7))
        Assert.Equal("0=管线工程", RowText(wb.GetSheet("封面"), 0))
        Dim sheet2 = ReadBook(Path.Combine(dir, "01206.xls"))
        Assert.Equal({"封面", "责任表", "目录", "JS", "YS"}, Enumerable.Range(0, sheet2.NumberOfSheets).Select(Function(i) sheet2.GetSheetName(i)).ToArray())
        ' Only JS3 and YS2 have MapCode 01206, so that workbook has no GD sheet and JS3 is its
        ' first JS row.
        Assert.Equal("0=JS3", RowText(sheet2.GetSheet("JS"), 3).Split("|"c)(0))
        Assert.True(File.Exists(Path.Combine(dir, "01205.xls")))
        ' JS1 has no High after the update, so columns 10 and 11 are empty.
        Dim js1 = "0=JS1|1=JS1|2=JS2|3=直埋|4=PE|5=DN100|6=直线点|8=100.00|9=200.00|13=1.20|17=" & New Date(2020, 5, 6).ToShortDateString()
        Assert.Equal(js1, RowText(wb.GetSheet("JS"), 3))
        Assert.Equal(js1, RowText(ReadBook(Path.Combine(dir, "01205.xls")).GetSheet("JS"), 3))
        ' A type whose points have no '+' line still takes one page in the contents.
        Exec(db, "delete from Line where qdh='GD1' and FlowDir='+'")
        Run("_cgb ", CgbAnswers(dir, "zcgb fcgb ", "ButtonOK"))
        ' The GD entry keeps page 3 of 3 in both the total table and the 01205 workbook.
        For Each book In {SummaryExportPath, Path.Combine(dir, "01205.xls")}
            Assert.Equal("3=第3-3页", RowText(ReadBook(book).GetSheet("目录"), 7).Split("|"c)(2))
        Next
    End Sub

    <Fact>
    Public Sub CgbCountyTablesTakeTheOwnerFromAPointThatHasOne()
        Dim dir = Path.GetDirectoryName(ResultsProject())
        ' A point without a ground elevation gets no pipe elevation.
        Exec(SurveyDbPath, "update Point set High=null where DH='JS1'")
        SummaryExportPath = Path.Combine(dir, "总成果表.xls")
        Dim o = Run("_cgb ", CgbAnswers(dir, "zcgb fcgb xccgb xcdlcgb ", "ButtonOK"))
        Assert.Contains("[MsgBox] 导出详查分幅成果表完毕", o)
        ' In this layout the row starts with JS1 and JS2 in columns 0 and 1, and every later
        ' column is one lower than on the JS sheet.
        Assert.Equal("0=JS1|1=JS2|2=直埋|3=PE|4=DN100|5=直线点|7=100.00|8=200.00|12=1.20|16=" & New Date(2020, 5, 6).ToShortDateString(), RowText(ReadBook(SummaryExportPath).GetSheet("给水"), 3))
        ' GD1 (first in order) has owner 无; the sheet shows GD2's E01.
        Assert.Equal("0=测区：测区A|9=权属单位：E01|15=调查日期：", RowText(ReadBook(SummaryExportPath).GetSheet("电力"), 0))
        ' Per-sheet county tables add the sheet number in column 7; YS2's owner R01 is shown.
        Assert.Equal("0=测区：测区A|7=图幅号：01206|9=权属单位：R01|15=调查日期：", RowText(ReadBook(Path.Combine(dir, "01206.xls")).GetSheet("雨水"), 0))
    End Sub

    <Fact>
    Public Sub CgbSheetWorkbooksAndTheOtherSummary()
        Dim db = ResultsProject(), dir = Path.GetDirectoryName(db)
        SummaryExportPath = Path.Combine(dir, "总成果表.xls")
        Assert.Contains("[MsgBox] 导出分幅成果表完毕", Run("_cgb ", CgbAnswers(dir, "zcgb fswjgCGB ", "ButtonOK")))
        ' With fswjgCGB ticked, only the two sheet workbooks are written and no total table file
        ' appears.
        Assert.Equal({"01205.xls", "01206.xls"}, Directory.GetFiles(dir, "*.xls").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
        Assert.Equal("0=测区：测区A|8=图幅号：01205|10=权属单位：E01|16=调查日期：", RowText(ReadBook(Path.Combine(dir, "01205.xls")).GetSheet("GD"), 0))
        ' Cancel closes the dialog, and no workbook is written.
        Run("_cgb ", "Cancel")
        Assert.False(File.Exists(SummaryExportPath))
        ' An existing file at the export path makes the next export use the name with "_1"
        ' appended.
        File.WriteAllText(SummaryExportPath, "")
        ' Only the '+' row YS1→YS2 changes; its end height 12.25 and start height 12.20 become the
        ' far-end columns of the rows below.
        Exec(db, "update Line set starty=221, starth=12.2, endh=12.25 where qdh='YS1'")
        Assert.Contains("[MsgBox] 导出总成果表完毕", Run("_cgb ", CgbAnswers(dir, "", "ButtonOther")))
        Assert.Equal(Path.Combine(dir, "总成果表_1.xls"), SummaryExportPath)
        ' Far-end pipe elevation is far height minus depth: 12.25 − 1.40 = 10.85.
        Assert.Equal("0=测区A|2=YS1|3=YS1|4=YS2|5=直埋|6=PE|7=300|8=直线点|9=雨水井|10=100.00|11=220.00|12=10.50|14=9.30|15=130.00|16=220.00|17=12.25|19=10.85|20=30.00|21=1.20|25=" & New Date(2020, 5, 6).ToShortDateString(),
                     RowText(ReadBook(SummaryExportPath).GetSheet("YS"), 3))
        ' The line arriving at YS2: the far-end columns are YS1's.
        Assert.Equal("0=测区A|2=YS2|3=YS2|4=YS1|5=直埋|6=PE|7=300|8=直线点|9=雨水篦|10=130.00|11=220.00|12=10.50|14=9.10|15=100.00|16=221.00|17=12.20|19=11.00|20=30.00|21=1.40|25=" & New Date(2020, 5, 6).ToShortDateString(),
                     RowText(ReadBook(SummaryExportPath).GetSheet("YS"), 4))
        ' The flag reads "0" after the other summary run.
        Assert.Equal("0", OtherSummaryFlag)
        ' A line without a length: the error is shown, not the finish message.
        Exec(db, "update Line set PipeLength=null where qdh='YS1'")
        Dim o = Run("_cgb ", CgbAnswers(dir, "", "ButtonOther"))
        Assert.DoesNotContain("[MsgBox] 导出总成果表完毕", o)
        Assert.Contains("[MsgBox] ", o)
    End Sub

    <Fact>
    Public Sub GxgzlReportsLengthsAndPointsAndFillsProjectInfo()
        Dim db = ResultsProject()
        Exec(db, "insert into ProjectInfo(Prj_No) values('P1')")
        ' A segment with a zero coordinate is not counted in the lengths.
        Exec(db, "update Line set startx=0 where qdh='GD1'")
        ' Notepad is not here: that failure is shown, after the report and the totals are written.
        Assert.Contains("[MsgBox] ", Run("_gxgzl ", ""))
        Dim report = File.ReadAllText(Path.Combine(datamulu, "统计工作量.txt"))
        ' JS is 10 + 20 and YS is 30, giving 60.00; no GD length line is expected.
        Assert.Contains("JS 长度：30.00 米" & vbCrLf & "YS 长度：30.00 米" & vbCrLf & "总长度：60.00 米", report)
        ' GD1 and GD2 are both 隐蔽; the totals are 4 明显 and 3 隐蔽 from the fixture.
        Assert.Contains("GD 明显点：0 个 隐蔽点：2 个 总点数：2 个" & vbCrLf & "总计 明显点：4 个 隐蔽点：3 个 总点数：7 个", report)
        ' PLLength 60.0 matches the report without GD, while PLNumber is 4.
        Assert.Equal("4|60.0|4|3", Column(db, "select PLNumber||'|'||PLLength||'|'||EPoints||'|'||HPoints from ProjectInfo")(0))
        SurveyDbPath = ""
        Assert.Contains("[MsgBox] 没有连接数据库!", Run("_gxgzl ", ""))
    End Sub

    <Fact>
    Public Sub TxgzltjSumsTheDrawingLinesOfEachLineLayer()
        ResultsProject()
        Dim doc = CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, AutoCAD.AcadApplication).ActiveDocument
        acaddoc = Nothing ' as in a session where no other command has set it
        SelectedEntity = Nothing
        ' On QQLINE a 3-4-5 line plus a line of 2.5 make 7.50; ZZLINE has 7. Layer "ZZ" lacks the
        ' LINE ending, and its 9-unit line is not added to ZZ, which would otherwise give 16.00.
        For Each l In {({"QQLINE", "0", "0", "3", "4"}), ({"QQLINE", "10", "0", "10", "2.5"}), ({"ZZLINE", "0", "0", "0", "7"}), ({"ZZ", "0", "0", "9", "0"})}
            doc.Layers.Add(l(0))
            doc.ModelSpace.AddLine(New Double() {CDbl(l(1)), CDbl(l(2)), 0}, New Double() {CDbl(l(3)), CDbl(l(4)), 0}).Layer = l(0)
        Next
        Assert.Contains("[MsgBox] ", Run("_txgzltj ", ""))
        Dim report = File.ReadAllText(Path.Combine(datamulu, "图上统计工作量.txt"))
        Assert.Contains("QQ 长度：7.50 米", report)
        Assert.Contains("ZZ 长度：7.00 米", report)
    End Sub

    <Fact>
    Public Sub GjfswtjReportsLengthsBySizeAndFittingCounts()
        ResultsProject()
        Assert.Contains("[MsgBox] ", Run("_gjfswtj ", ""))
        Dim report = File.ReadAllText(Path.Combine(datamulu, "分类统计工作量.txt"))
        ' 75.5 is 10 + 20 + 30 + 15.5; the 4 fittings are the non-empty Subsid values 阀门, 消防栓, 雨水井
        ' and 雨水篦.
        Assert.Contains(String.Join(Environment.NewLine, "项目管线的总长度：75.5 米", "项目附属物总个数为：4"), report)
        Assert.Contains(String.Join(Environment.NewLine, "  给水的总长度：30 米", "  给水，管径DN100的长度：10 米", "  给水，管径DN150的长度：20 米"), report)
        Assert.Contains(String.Join(Environment.NewLine, "  雨水总附属物个数为：2", "  雨水，雨水井的个数：1", "  雨水，雨水篦的个数：1"), report)
        ' A missing database file gives the open-failed message here, unlike gxsxdh's
        ' open-or-create request.
        SurveyDbPath = Path.Combine(datamulu, "none.mdb")
        Assert.Contains("[MsgBox] 打开数据库失败", Run("_gjfswtj ", ""))
    End Sub

    <Fact>
    Public Sub DcgxcdWritesOneRowPerSegment()
        Dim db = ResultsProject()
        ' A segment without a length gets no row.
        Exec(db, "update Line set PipeLength=null where qdh='YS1'")
        Assert.Contains("[MsgBox] 导出完毕", Run("_dcgxcd ", ""))
        Dim sh = ReadBook(Path.Combine(datamulu, "管线长度.xls")).GetSheet("管线长度")
        ' A header and one row for each remaining '+' pipe; the YS pipe has no length, so row 4 is
        ' empty.
        Assert.Equal({"0=管线类型|1=起点点号|2=终点点号|3=长度", "0=JS|1=JS1|2=JS2|3=10.00", "0=JS|1=JS2|2=JS3|3=20.00", "0=GD|1=GD1|2=GD2|3=15.50", ""},
                     Enumerable.Range(0, 5).Select(Function(r) If(sh.GetRow(r) Is Nothing, "", RowText(sh, r))).ToArray())
    End Sub

    <Fact>
    Public Sub DcysjlWritesTheFieldRecordsAndCoordinates()
        ResultsProject()
        Dim xls = Path.Combine(datamulu, "记录.xls")
        ' The first answer is the workbook path, and the CSV is written beside it.
        Assert.Contains("[MsgBox] 导出完毕", Run("_dcysjl ", xls, ""))
        Dim wb = ReadBook(xls)
        Assert.Equal("0=JS|1=JS2|2=JS3|4=PE|5=DN150|6=直埋|7=三通|8=阀门|9=1.20|11=" & New Date(2020, 5, 6).ToShortDateString() & "|24=W01", RowText(wb.GetSheet("给水"), 2))
        ' A drainage well without an outgoing pipe still gets a row.
        Assert.Equal("0=YS|1=YS2|8=直线点|9=雨水篦|12=" & New Date(2020, 5, 6).ToShortDateString() & "|27=R01", RowText(wb.GetSheet("排水"), 2))
        ' One CSV line per point in ID order, as X,Y,High,DH, with numbers in their shortest form
        ' (115.5, 10.5).
        Assert.Equal({"100,200,10.5,JS1", "110,200,10.5,JS2", "130,200,10.5,JS3", "100,220,10.5,YS1", "130,220,10.5,YS2", "100,240,10.5,GD1", "115.5,240,10.5,GD2"},
                     File.ReadAllLines(Path.ChangeExtension(xls, ".csv")))
        File.Delete(xls)
        ' An empty path answer writes no workbook.
        Run("_dcysjl ", "")
        Assert.False(File.Exists(xls))
        ' A point without ZType is still exported.
        Exec(SurveyDbPath, "update Point set ZType=null where DH='GD2'")
        Assert.Contains("[MsgBox] 导出完毕", Run("_dcysjl ", xls, ""))
        Assert.Contains("115.5,240,10.5,GD2", File.ReadAllLines(Path.ChangeExtension(xls, ".csv")))
    End Sub
End Class
