' Tests of map sheets, result drawings, cross-sections and exchange files.
Public Class SheetsExchangeTests

    <Fact>
    Public Sub GxffThenGxffzsWriteAndFinishEachSheet()
        ' With the project path empty, _gxff must stop at the not-connected message box; the empty
        ' answer dismisses that box.
        SurveyDbPath = ""
        Assert.Contains("[MsgBox] 没有连接数据库!", Run("_gxff ", ""))
        ' SxProject makes a fresh project and points datamulu at its new temporary folder, so the
        ' sheet files below are written there.
        SheetsExchangeData.SxProject()
        ' _gxct draws the project into the current drawing first, and the sheet commands work on
        ' that drawing.
        Run("_gxct ", "")
        ' Two commands are typed on one line: _gxff writes the sheets and _gxffzs finishes each of
        ' them. With no answers, Run feeds a single empty line.
        Dim o = Run("_gxff _gxffzs ")
        Assert.Contains("图形分幅完毕", o)
        ' The point without a MapCode gives no sheet; the two codes give one each.
        Assert.Equal({"01203.dwg", "01303.dwg"}, Directory.GetFiles(datamulu, "*.dwg").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
        ' JS000001 has MapCode 01203 and JS000003 has 01303, so only the first one's label belongs
        ' in 01203.
        Dim t = SheetsExchangeData.SxTexts(Path.Combine(datamulu, "01203.dwg"))
        Assert.Contains("JS1", t)
        Assert.DoesNotContain("JS3", t)
        ' Frame, title, sheet number and the neighbour grid with the full five-digit codes.
        Assert.Contains("TK1000", SheetsExchangeData.SxBlocks(Path.Combine(datamulu, "01203.dwg")))
        ' The sheet number is the lower-left corner in kilometres: north 9500 gives 9.5 and east
        ' 86000 gives 86.0.
        Assert.Contains("9.5-86.0", t)
        Assert.Contains("图名", t)
        ' The first three digits step east (01203 to 01303 is the next 500 m column) and the last
        ' two step north, so the eight codes are the ±1 combinations around 012/03.
        For Each n In {"01102", "01202", "01302", "01103", "01303", "01104", "01204", "01304"}
            Assert.Contains(n, t)
        Next
        ' Only the grid codes start with "01". Sheet 01303 must name 01203 as its western
        ' neighbour.
        Assert.Contains("01203", SheetsExchangeData.SxTexts(Path.Combine(datamulu, "01303.dwg")).Where(Function(s) s.StartsWith("01")))
    End Sub

    <Fact>
    Public Sub GxffxjFinishesTheDrawingAtTheLastSheetAndClosesIt()
        Dim db = SheetsExchangeData.SxProject()
        ' This drops YS000012, the one point with an empty MapCode, so every remaining point
        ' belongs to 01203 or 01303.
        Exec(db, "delete from Point where MapCode=''")
        Dim app = CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, AutoCAD.AcadApplication)
        ' The active document is kept so the test can check that _gxffxj returns to it after
        ' closing the split drawing.
        Dim before = app.ActiveDocument
        app.Documents.Add()
        Dim whole = Path.Combine(datamulu, "whole.dwg")
        ' Saving the new drawing gives it a file name, so it can be read back from disk after the
        ' command closes it.
        Run("SAVEAS " & whole)
        Run("_gxct ", "")
        Run("_gxff _gxffzs ")
        Run("_gxffxj ")
        Assert.Same(before, app.ActiveDocument)
        Dim frame = SheetsExchangeData.SxEntities(whole).OfType(Of Autodesk.AutoCAD.DatabaseServices.BlockReference).Single(Function(b) b.Name = "TK1000")
        ' 01303 is the column east of 01203, so its corner is 86000 + 500 = 86500 east at the same
        ' 9500 north.
        Assert.Equal(New Autodesk.AutoCAD.Geometry.Point3d(86500, 9500, 0), frame.Position)
    End Sub

    <Fact>
    Public Sub GxzyffSplitsTheDrawingIntoFreeSheetsAndFinishesThem()
        SheetsExchangeData.SxProject()
        Run("_gxct ", "")
        Dim dir = Path.Combine(datamulu, "free")
        Directory.CreateDirectory(dir)
        Dim list = Path.Combine(datamulu, "sheets.txt")
        ' Four 250 m sheets in a square; the blank line ends the list, so sheet 9 is not written.
        File.WriteAllLines(list, {"1,86000,9500,86250,9750", "2,86250,9500,86500,9750", "3,86000,9750,86250,10000", "4,86250,9750,86500,10000", "", "9,86500,9500,86750,9750"})
        ' The answers fill the dialog's text boxes by name and then press the button that cuts the
        ' drawing into one file per listed sheet.
        Run("_gxzyff ", "gxfftxtwjTextBox=" & list, "gxfftxtmlTextBox=" & dir, "ButtonGxzyff1")
        Assert.Equal({"1.dwg", "2.dwg", "3.dwg", "4.dwg"}, Directory.GetFiles(dir).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
        ' JS000001 lies at east 86100, north 9700. That is inside sheet 1 (86000–86250, 9500–9750)
        ' and outside sheet 2 (86250–86500).
        Assert.Contains("JS1", SheetsExchangeData.SxTexts(Path.Combine(dir, "1.dwg")))
        Assert.DoesNotContain("JS1", SheetsExchangeData.SxTexts(Path.Combine(dir, "2.dwg")))
        ' No text boxes are filled this time, so the list and folder given above are used again,
        ' now to finish the sheets.
        Run("_gxzyff ", "ButtonGxzyff2")
        Dim t = SheetsExchangeData.SxTexts(Path.Combine(dir, "1.dwg"))
        ' Free sheets get the TK500 frame, while the coded sheets above get TK1000.
        Assert.Contains("TK500", SheetsExchangeData.SxBlocks(Path.Combine(dir, "1.dwg")))
        Assert.Contains("9.5-86.0", t)
        Assert.Contains("9.50", t)
        ' Neighbours of sheet 1: 2 to its right, 3 above, 4 above right; its own number only in the title.
        Assert.Equal({"1", "2", "3", "4"}, t.Where(Function(s) s.Length = 1).OrderBy(Function(s) s).ToArray())
        ' A sheet number that is not a whole number stops the run with a message; the list can be read again.
        File.WriteAllLines(list, {"A,86000,9500,86250,9750"})
        Assert.Contains("[MsgBox] ", Run("_gxzyff ", "ButtonGxzyff2"))
        ' The cutting step accepts the sheet number A, as the written A.dwg shows; only the
        ' finishing step refused it.
        Run("_gxzyff ", "ButtonGxzyff1")
        Assert.True(File.Exists(Path.Combine(dir, "A.dwg")))
    End Sub

    <Fact>
    Public Sub ZscgtckCombinesBaseMapsWithPipeSheets()
        SheetsExchangeData.SxProject()
        Run("_gxct ", "")
        ' _gxff writes 01203.dwg into datamulu; it is copied below as the pipe sheet.
        Run("_gxff ")
        Dim dx = Path.Combine(datamulu, "dx"), gx = Path.Combine(datamulu, "gx"), cgt = Path.Combine(datamulu, "cgt")
        For Each d In {dx, gx, cgt}
            Directory.CreateDirectory(d)
        Next
        ' The pipe sheet and the base map are matched by file name: gx\01203.dwg pairs with
        ' dx\01203.dwg.
        File.Copy(Path.Combine(datamulu, "01203.dwg"), Path.Combine(gx, "01203.dwg"))
        ' A pipe sheet without a base map is skipped.
        File.Copy(Path.Combine(datamulu, "01203.dwg"), Path.Combine(gx, "01204.dwg"))
        ' The base map: its road title and a placeholder in the title band, a frame line (TK), a grid line
        ' (NET) and a kerb line.
        SheetsExchangeData.SxDrawing(Path.Combine(dx, "01203.dwg"),
            New Autodesk.AutoCAD.DatabaseServices.DBText() With {.TextString = "深南大道", .Position = New Autodesk.AutoCAD.Geometry.Point3d(86200, 10025, 0)},
            New Autodesk.AutoCAD.DatabaseServices.DBText() With {.TextString = "图名", .Position = New Autodesk.AutoCAD.Geometry.Point3d(86260, 10023, 0)},
            New Autodesk.AutoCAD.DatabaseServices.Line(New Autodesk.AutoCAD.Geometry.Point3d(86000, 9500, 0), New Autodesk.AutoCAD.Geometry.Point3d(86500, 9500, 0)) With {.Layer = "TK"},
            New Autodesk.AutoCAD.DatabaseServices.Line(New Autodesk.AutoCAD.Geometry.Point3d(86100, 9500, 0), New Autodesk.AutoCAD.Geometry.Point3d(86100, 10000, 0)) With {.Layer = "NET"},
            New Autodesk.AutoCAD.DatabaseServices.Line(New Autodesk.AutoCAD.Geometry.Point3d(86000, 9650, 0), New Autodesk.AutoCAD.Geometry.Point3d(86500, 9650, 0)) With {.Layer = "KERB"})
        ' The drawing the user works in has a text where the title band lies: it must stay as it is.
        Dim app = CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, AutoCAD.AcadApplication)
        Dim mine = app.Documents.Add()
        mine.ModelSpace.AddText("我的标注", New Double() {86200, 10022, 0}, 2)
        ' acaddoc is set to the user's own drawing, which the command must leave untouched and
        ' active.
        acaddoc = mine
        ' The three text boxes name the base-map, pipe-sheet and output folders; ButtonZscgt runs
        ' the combination.
        Run("_zscgtck ", "dxmuluTextBox=" & dx, "gxmuluTextBox=" & gx, "cgtmuluTextBox=" & cgt, "ButtonZscgt")
        Dim result = Path.Combine(cgt, "01203.dwg")
        Dim ents = SheetsExchangeData.SxEntities(result)
        ' Of the base map's five entities only three remain, all on layer DX. Both remaining texts
        ' carry the road name, so the title placeholder takes the road title.
        Assert.Equal(3, ents.Count)
        Assert.True(ents.All(Function(e) e.Layer = "DX"))
        Assert.Equal({"深南大道", "深南大道"}, SheetsExchangeData.SxTexts(result))
        Assert.Same(mine, app.ActiveDocument)
        Assert.Contains("我的标注", SheetsExchangeData.SxTexts(mine))
        ' gx\01204.dwg has no dx\01204.dwg, so no output is written for it.
        Assert.False(File.Exists(Path.Combine(cgt, "01204.dwg")))
        ' The extra drawing is closed unsaved so later tests start from the earlier document.
        mine.Close(False)
    End Sub

    <Fact>
    Public Sub HdmDrawsTheCrossSectionOfThePipesItCrosses()
        SheetsExchangeData.SxProject()
        Dim app = CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, AutoCAD.AcadApplication)
        Dim sheet = app.Documents.Add()
        ' The dialog sets the scales and road name, then three points are picked. The section runs
        ' along east 86200 from north 9650 to 9850, crossing the JS line at north 9700 and the YS
        ' line at 9800.
        Run("_hdm ", "horizontalScaleTextBox=500", "verticalScacleTextBox=100", "dm_roadNameTextBox=深南大道", "OK",
            "86200,9650", "86200,9850", "87000,9000")
        ' SxTexts on a document first makes it active, then reads its database.
        Dim t = SheetsExchangeData.SxTexts(sheet)
        Assert.Contains("所在道路：深南大道", t)
        Assert.Contains("水平：500", t)
        Assert.Contains("垂直：100", t)
        ' The JS line (300, 给水) and the YS line (500, 雨水) are crossed.
        Assert.Contains("300", t)
        Assert.Contains("给水", t)
        Assert.Contains("雨水", t)
        sheet.Close(False)
        ' Drawn north to south over the drawn network (gxct loads BLOCK.dwg): the crossings come from the
        ' section's start, YS 50 m from it and JS 100 m further; the ruler's blocks BC are drawn from 8 m up.
        sheet = app.Documents.Add()
        Run("_gxct ", "")
        ' Only rulerBottom is typed, so the other dialog values stay as set above. Going north to
        ' south, YS at 9800 is 50 m from 9850 and JS at 9700 a further 100 m.
        Run("_hdm ", "rulerBottomTextBox=8", "OK", "86200,9850", "86200,9650", "87000,9000")
        t = SheetsExchangeData.SxTexts(sheet)
        Assert.Contains("50", t)
        ' 150, JS's distance from the start, must not appear; the spacing from the previous
        ' crossing is written instead.
        Assert.DoesNotContain("150", t)
        Assert.Contains("BC", SheetsExchangeData.SxEntities(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database).OfType(Of Autodesk.AutoCAD.DatabaseServices.BlockReference).Select(Function(b) b.Name))
        ' rulerBottom is shared state, so it is set back to 50 so later runs don't inherit the 8
        ' typed here.
        rulerBottom = 50
        sheet.Close(False)
    End Sub

    <Fact>
    Public Sub ScrkwjWritesTheStorageFileAndLeavesTheProject()
        ' Both commands get the same checks, each on a fresh project.
        For Each cmd In {"_scrkwj ", "_scrkwj1 "}
            Dim db = SheetsExchangeData.SxProject()
            ' The same two rule rows go into both rule databases: Point.Note is cut to varchar(2)
            ' and Point.DH is deleted.
            Dim rules = {Path.Combine(syspath, "gxsystem", "GXSJBZK_SZ.mdb"), Path.Combine(syspath, "gxsystem", "error.mdb")}
            For Each r In rules
                Exec(r, "insert into ToSZCAD(TbName,fieldName,att,cz) values('Point','Note','varchar(2)','change'),('Point','DH',null,'delete')")
            Next
            ' The four-character note must come out as its first two characters in the storage
            ' file.
            Exec(db, "update Point set Note='井盖破损'")
            Try
                Dim o = Run(cmd)
                Assert.Contains("[MsgBox] 输出入库文件mdb完成!", o)
            Finally
                For Each r In rules
                    Exec(r, "delete from ToSZCAD")
                Next
            End Try
            Dim rk = Path.Combine(datamulu, "project_rk.mdb")
            ' The project holds three JS points and two JS lines.
            Assert.Equal(3L, Query(rk, "select count(*) from JSPoint").Rows(0)(0))
            Assert.Equal("井盖", Query(rk, "select Note from YSPoint where Exp_No='YS000011'").Rows(0)(0))
            Assert.Equal(2L, Query(rk, "select count(*) from JSLine").Rows(0)(0))
            ' Types the project does not hold are dropped from the storage file.
            Assert.Equal(0L, Query(rk, "select count(*) from sqlite_master where name='GDPoint'").Rows(0)(0))
            ' The project keeps its columns and values.
            Assert.Equal("井盖破损", Query(db, "select Note from Point where Exp_No='YS000011'").Rows(0)(0))
            ' DH is still a column of the project's Point table; the delete rule touched only the
            ' storage file.
            Assert.Equal(1L, Query(db, "select count(*) from pragma_table_info('Point') where name='DH'").Rows(0)(0))
        Next
    End Sub

    <Fact>
    Public Sub SjkzhRktokeyBuildsAProjectFromAStorageFile()
        SheetsExchangeData.SxProject()
        Run("_scrkwj ", "")
        Dim rk = Path.Combine(datamulu, "project_rk.mdb")
        Dim target = Path.Combine(datamulu, "back.mdb")
        ' After the source and target paths and the button, the empty answer dismisses the finish
        ' message.
        Dim o = Run("_sjkzh ", "sourcePathTextBox=" & rk, "savePathTextBox=" & target, "ButtonRktokey", "")
        Assert.Contains("[MsgBox] 转换完成", o)
        Assert.Equal(5L, Query(target, "select count(*) from Point").Rows(0)(0))
        ' dh is rebuilt from Exp_No: JS000002 becomes JS2.
        Assert.Equal("JS2", Query(target, "select dh from Point where Exp_No='JS000002'").Rows(0)(0))
        Assert.Equal(5L, Query(target, "select count(*) from ZB").Rows(0)(0))
        Dim l = Query(target, "select Gxbh,ZType,BZJD,startbottom,startcrow from Line where S_Point='JS000002'").Rows(0)
        ' Gxbh joins the two point labels: JS2 and JS3 give JS2JS3.
        Assert.Equal("JS2JS3", l("Gxbh"))
        Assert.Equal(Getdalei("JS"), l("ZType"))
        ' 10.7 - 1.3 deep, 0.3 pipe measured to its top (a JS line).
        Assert.Equal(9.1, CDbl(l("startbottom")), 6)
        Assert.Equal(9.4, CDbl(l("startcrow")), 6)
        ' A storage file with the danger table but no project table: the danger rows are copied.
        Exec(rk, "drop table ProjectInfo")
        Exec(rk, "insert into Dangerinfo(Dg_No,DName) values('D1','燃气阀')")
        Run("_sjkzh ", "sourcePathTextBox=" & rk, "savePathTextBox=" & target, "ButtonRktokey", "")
        Assert.Equal("燃气阀", Query(target, "select DName from DangerInfo where Dg_No='D1'").Rows(0)(0))
        Assert.Equal(5L, Query(target, "select count(*) from ZB").Rows(0)(0))
        ' A point number whose last six characters are no number: the error is shown, not the finish message.
        Exec(rk, "update JSPoint set Exp_No='JS00001A' where Exp_No='JS000001'")
        o = Run("_sjkzh ", "sourcePathTextBox=" & rk, "savePathTextBox=" & target, "ButtonRktokey", "")
        Assert.DoesNotContain("[MsgBox] 转换完成", o)
        Assert.Contains("[MsgBox] ", o)
        ' A storage file that is not there is refused.
        sourcePath = Path.Combine(datamulu, "none.mdb")
        Assert.Contains("[MsgBox] 文件不存在！", Run("_rktokey ", ""))
    End Sub

    <Fact>
    Public Sub OldtonewConvertsAnOldFormatProject()
        Dim db = NewProject()
        Dim old = Path.Combine(datamulu, "old.mdb")
        File.Copy(db, old)
        ' These are the old-format point and line tables; the converter reads them in place of the
        ' current ones.
        Exec(old, "create table GXD(CG_WTBH text, CG_PXDH text, CG_GXZL text, CG_X real, CG_Y real, CG_DMGC real, CG_DTZ text, CG_FSW text, CG_GXCL text, CG_QSDW text, CG_MSRQ text, CG_TFBH text, CG_DCRQ text, CG_BZ text)")
        Exec(old, "create table GX(管线号 text, 起点号 text, 终点号 text, 管线种类 text, 材质 text, 断面尺寸 text, 埋设方式 text, 长度 real, 起X real, 起Y real, 起Z real, 终X real, 终Y real, 终Z real, 流向角度 real, 标角度 real, 标X real, 标Y real, 埋深 real, 终埋深 real)")
        ' The same point twice is taken once.
        Exec(old, "insert into GXD values('JS1','JS000001','JS',9700,86100,10.5,'','检修井','','','','01203','','')," &
                                     "('JS2','JS000002','JS',9700,86400,10.7,'','检修井','','','','01203','',''),('JS2','JS000002','JS',9700,86400,10.7,'','检修井','','','','01203','','')")
        Exec(old, "insert into GX values('JS1JS2','JS1','JS2','JS','铸铁','300','直埋',300,9700,86100,10.5,9700,86400,10.7,0,0,0,0,1.2,1.2)")
        SurveyDbPath = old
        SurveyDbName = "old.mdb"
        ' The converted project is written beside the old one with _new appended to its name.
        Assert.Contains("[MsgBox] 转换mdb完成!", Run("_OLDTONEW ", ""))
        Dim nw = Path.Combine(datamulu, "old_new.mdb")
        ' Three rows were inserted but JS2 is duplicated, so two points remain.
        Assert.Equal(2L, Query(nw, "select count(*) from Point").Rows(0)(0))
        Dim l = Query(nw, "select qdh,zdh,PSize,starty from Line").Rows(0)
        Assert.Equal("JS1", l("qdh"))
        ' starty comes from the old line's 起Y column, 86100.
        Assert.Equal(86100.0, CDbl(l("starty")))
    End Sub

    ' On an imported project (DH, qdh, zdh filled; Exp_No, S_Point, E_Point empty).
    <Fact>
    Public Sub BzzsdxhGivesFormalNumbersAndBzdxljmConnectionCodes()
        Dim code = ProjectCode
        ' The project code goes into every formal number, so it is set here and put back in
        ' Finally.
        ProjectCode = "2016B00801"
        Try
            SurveyDbPath = ""
            Assert.Contains("[MsgBox] 没有连接数据库!", Run("_bzzsdxh ", ""))
            Assert.Contains("[MsgBox] 没有连接数据库!", Run("_bzdxljm ", ""))
            Dim db = ImportedProject()
            Exec(db, "insert into Point(DH,Pxdh,Type) values('JS3-1','JS00003-1','JS')")
            Assert.Contains("[MsgBox] 管线点线正式编号完毕", Run("_bzzsdxh ", ""))
            Dim p = Query(db, "select DH,Pxdh,Exp_No from Point where DH='JS2'").Rows(0)
            ' Exp_No is the type, then the project code, then DH's tail padded to six digits: JS +
            ' 2016B00801 + 000002.
            Assert.Equal({"JS2", "JS00002", "JS2016B00801000002"}, p.ItemArray.Select(Function(v) v.ToString()).ToArray())
            ' A DH whose tail is not a number gets no formal number.
            Assert.True(IsDBNull(Query(db, "select Exp_No from Point where DH='JS3-1'").Rows(0)(0)))
            Dim l = Query(db, "select qdh,zdh,S_Point,E_Point,Gxbh,Lno,Gxzsbh from Line where qdh='JS2' and zdh='JS3'").Rows(0)
            ' Lno and Gxzsbh are the start point's Exp_No followed by the last six digits of the
            ' end point's: …000002 + 000003.
            Assert.Equal({"JS2", "JS3", "JS2016B00801000002", "JS2016B00801000003", "JS2JS3", "JS2016B00801000002000003", "JS2016B00801000002000003"}, l.ItemArray.Select(Function(v) v.ToString()).ToArray())
            ' Every line meets its two points.
            Assert.Equal(8L, Query(db, "select count(*) from Line where S_Point in (select Exp_No from Point) and E_Point in (select Exp_No from Point)").Rows(0)(0))
            Assert.Contains("[MsgBox] 管线点线连接码完毕", Run("_bzdxljm ", ""))
            ' Each table's rows are numbered in ID order.
            Dim serial = Enumerable.Range(1, 8).Select(Function(i) i.ToString()).ToArray()
            Assert.Equal(serial, ColumnOf(Query(db, "select ljm from Point order by ID"), "ljm"))
            Assert.Equal(serial, ColumnOf(Query(db, "select ljm from Line order by ID"), "ljm"))
        Finally
            ProjectCode = code
        End Try
    End Sub

    <Fact>
    Public Sub KbNtAndGxff1RunAsTyped()
        Dim db = SheetsExchangeData.SxProject()
        ' strcom holds the command that _kb runs again, here _bzdxljm.
        strcom = "_bzdxljm "
        Assert.Contains("[MsgBox] 管线点线连接码完毕", Run("_kb ", ""))
        Dim app = CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, AutoCAD.AcadApplication)
        Dim before = app.ActiveDocument
        ' _nt opens a new drawing and pastes with PASTEORIG, so the active document changes.
        Dim o = Run("_nt ")
        Assert.Contains("PASTEORIG", o)
        Assert.NotSame(before, app.ActiveDocument)
        app.ActiveDocument.Close(False)
        ' Its two drawings are not on this machine.
        Assert.Contains("eFileNotFound", Run("_gxff1 "))
        Assert.Same(before, app.ActiveDocument)
    End Sub
End Class

' The input: a project whose points and lines lie in the sheets 01203 and 01303 (a JS line crosses
' from one into the other), a YS line in 01203 and a point without a sheet code.
Public Module SheetsExchangeData
    Public Function SxProject() As String
        Dim db = NewProject()
        ' Exp_No, Type, X (north), Y (east), High, MapCode
        For Each p In {({"JS000001", "JS", "9700", "86100", "10.5", "01203"}), ({"JS000002", "JS", "9700", "86400", "10.7", "01203"}),
                       ({"JS000003", "JS", "9700", "86700", "10.9", "01303"}), ({"YS000011", "YS", "9800", "86100", "10.4", "01203"}),
                       ({"YS000012", "YS", "9800", "86300", "10.6", ""})}
            ' ZType is JS for JS points and PS for every other type.
            Exec(db, "insert into Point(Prj_No,Exp_No,Type,ZType,X,Y,High,MapCode,Feature) values('P1',?,?,?,?,?,?,?,'')", p(0), p(1), If(p(1) = "JS", "JS", "PS"), p(2), p(3), p(4), p(5))
        Next
        For Each l In {({"JS000001", "JS000002", "JS", "300", "1.2"}), ({"JS000002", "JS000003", "JS", "300", "1.3"}), ({"YS000011", "YS000012", "YS", "500", "2.0"})}
            ' Both the start and end depth take the single depth value l(4).
            Exec(db, "insert into Line(Prj_No,S_Point,E_Point,Type,PSize,S_Deep,E_Deep,FlowDir,Material,EmBed) values('P1',?,?,?,?,?,?,'+','铸铁','直埋')", l(0), l(1), l(2), l(3), l(4), l(4))
        Next
        Exec(db, "update Line set startx=(select X from Point where Exp_No=S_Point), starty=(select Y from Point where Exp_No=S_Point), starth=(select High from Point where Exp_No=S_Point)," &
                 " endx=(select X from Point where Exp_No=E_Point), endy=(select Y from Point where Exp_No=E_Point), endh=(select High from Point where Exp_No=E_Point)")
        ' Example for JS000001–JS000002: crown 10.5 − 1.2 = 9.3, bottom 9.3 − 300/1000 = 9.0,
        ' length |86400 − 86100| = 300.
        Exec(db, "update Line set startbottom=starth-S_Deep-PSize/1000.0, startcrow=starth-S_Deep, endbottom=endh-E_Deep-PSize/1000.0, endcrow=endh-E_Deep, PipeLength=abs(endy-starty)")
        Return db
    End Function


    ' Writes a drawing file holding the given entities.
    Public Sub SxDrawing(file As String, ParamArray items As Autodesk.AutoCAD.DatabaseServices.Entity())
        ' The in-memory database starts from a default drawing, so CurrentSpaceId names its model
        ' space.
        Dim d As New Autodesk.AutoCAD.DatabaseServices.Database()
        Using tr = d.TransactionManager.StartTransaction()
            Dim ms = CType(tr.GetObject(d.CurrentSpaceId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
            For Each e In items
                ms.AppendEntity(e)
                tr.AddNewlyCreatedDBObject(e, True)
            Next
            tr.Commit()
        End Using
        ' The file is written in the current DWG format, overwriting any existing file.
        d.SaveAs(file, Autodesk.AutoCAD.DatabaseServices.DwgVersion.Current)
    End Sub

    Public Function SxEntities(d As Autodesk.AutoCAD.DatabaseServices.Database) As List(Of Autodesk.AutoCAD.DatabaseServices.Entity)
        Dim list As New List(Of Autodesk.AutoCAD.DatabaseServices.Entity)
        Using tr = d.TransactionManager.StartTransaction()
            ' Only the current space's entities are listed; each is opened for read inside a
            ' transaction that is never committed.
            For Each id As Autodesk.AutoCAD.DatabaseServices.ObjectId In CType(tr.GetObject(d.CurrentSpaceId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
                list.Add(CType(tr.GetObject(id, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.Entity))
            Next
        End Using
        Return list
    End Function

    Public Function SxEntities(file As String) As List(Of Autodesk.AutoCAD.DatabaseServices.Entity)
        ' The database is built with no default drawing, since ReadDwgFile fills it from the file.
        Dim d As New Autodesk.AutoCAD.DatabaseServices.Database(False, True)
        d.ReadDwgFile(file, FileShare.Read, True, "")
        Return SxEntities(d)
    End Function

    Public Function SxTexts(file As String) As List(Of String)
        Return SxEntities(file).OfType(Of Autodesk.AutoCAD.DatabaseServices.DBText).Select(Function(t) t.TextString).ToList()
    End Function

    Public Function SxTexts(doc As AutoCAD.AcadDocument) As List(Of String)
        ' The document is made active first, so MdiActiveDocument returns its database.
        doc.Application.ActiveDocument = doc
        Dim d = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
        Return SxEntities(d).OfType(Of Autodesk.AutoCAD.DatabaseServices.DBText).Select(Function(t) t.TextString).ToList()
    End Function

    Public Function SxBlocks(file As String) As List(Of String)
        ' Block names only distinguish frames such as TK500 and TK1000 from other blocks.
        Return SxEntities(file).OfType(Of Autodesk.AutoCAD.DatabaseServices.BlockReference).Select(Function(b) b.Name).ToList()
    End Function
End Module
