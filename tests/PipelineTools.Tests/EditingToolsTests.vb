' Tests of the editing, sheet, coordinate and drawing tools (管线编辑).
Public Module EditingToolsTestData
    ' A new empty drawing made the active one, as File > New does.
    Public Sub EdNewDrawing()
        ' Starts the host before adding a document, because the document manager used on the next
        ' line belongs to it. Every drawing test begins here so that model space holds only what
        ' the test itself draws or inserts.
        TestHost.Start()
        Autodesk.AutoCAD.ApplicationServices.DocumentCollectionExtension.Add(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager, "")
    End Sub

    ' The model-space entities of the active drawing.
    Public Function EdEnts() As List(Of Autodesk.AutoCAD.DatabaseServices.Entity)
        ' Reads MdiActiveDocument, so the result follows whichever drawing was added or opened
        ' last. The entities are collected in model-space enumeration order, and callers such as
        ' the jxqt test compare that order without sorting.
        Dim db = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
        Dim r As New List(Of Autodesk.AutoCAD.DatabaseServices.Entity)
        Using tr = db.TransactionManager.StartTransaction()
            ' Assigning the DBObject straight to a BlockTable relies on the implicit narrowing
            ' that Option Strict Off allows; EdLayerOff does the same with its LayerTable.
            Dim bt As Autodesk.AutoCAD.DatabaseServices.BlockTable = tr.GetObject(db.BlockTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            For Each id As Autodesk.AutoCAD.DatabaseServices.ObjectId In CType(tr.GetObject(bt(Autodesk.AutoCAD.DatabaseServices.BlockTableRecord.ModelSpace), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
                ' Each entity is opened ForRead and kept after the transaction ends. Callers only
                ' read properties from them, such as Layer, Position, TextString or Handle.
                r.Add(tr.GetObject(id, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead))
            Next
        End Using
        Return r
    End Function

    ''' <summary>
    ''' Only single-line DBText entities count. Texts held inside block definitions are not reached,
    ''' because only model space's own entities are listed.
    ''' </summary>
    Public Function EdTexts() As List(Of String)
        Return EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.DBText)().Select(Function(t) t.TextString).ToList()
    End Function

    ''' <summary>
    ''' The handle's text is what the tests pass to Run as the answer to a selection prompt; several
    ''' handles joined by a space answer one prompt that takes several objects.
    ''' </summary>
    Public Function EdHx(e As Autodesk.AutoCAD.DatabaseServices.Entity) As String
        Return e.Handle.ToString()
    End Function

    ' A small drawing as DXF text on layer lay: "text@x,y" gives a TEXT (height 5), "x1,y1-x2,y2" a LINE, "x,y;x,y;..." a closed LWPOLYLINE.
    Public Sub EdWriteDxf(path As String, lay As String, ParamArray items As String())
        ' Writes a minimal DXF: a TABLES section with one LAYER table holding the single layer lay
        ' (flags 0, colour 7), then opens ENTITIES. Each group code and its value go on separate
        ' lines, joined with vbLf.
        Dim sb As New System.Text.StringBuilder(String.Join(vbLf, {"0", "SECTION", "2", "TABLES", "0", "TABLE", "2", "LAYER", "0", "LAYER", "2", lay, "70", "0", "62", "7",
                                                                   "0", "ENDTAB", "0", "ENDSEC", "0", "SECTION", "2", "ENTITIES"}) & vbLf)
        For Each it In items
            ' The item kinds are tested in this order: ';' first, then '@', otherwise a LINE. So
            ' "JS13/5.30@3,3" becomes a TEXT, and any item holding a ';' becomes a polyline even
            ' if it also holds an '@'.
            If it.Contains(";") Then
                ' Flag 70=1 closes the LWPOLYLINE, so "1990,990;2040,990;2040,1030" gives a
                ' triangle whose third edge back to 1990,990 comes from the flag alone. No vertex
                ' count is written.
                sb.Append(String.Join(vbLf, {"0", "LWPOLYLINE", "8", lay, "70", "1"}) & vbLf)
                For Each v In it.Split(";"c)
                    ' Each vertex becomes a 10/20 pair (X then Y) with no elevation. The pairs
                    ' stay in the item's order, and EdDesc lists them back in that same order.
                    sb.Append("10" & vbLf & v.Split(","c)(0) & vbLf & "20" & vbLf & v.Split(","c)(1) & vbLf)
                Next
            ElseIf it.Contains("@") Then
                ' Everything left of the first '@' is the text and the part after it is the
                ' insertion point. Height 40=5 is why EdDesc reports " h5" for every text written
                ' here.
                Dim xy = it.Split("@"c)(1).Split(","c)
                sb.Append(String.Join(vbLf, {"0", "TEXT", "8", lay, "10", xy(0), "20", xy(1), "30", "0", "40", "5", "1", it.Split("@"c)(0)}) & vbLf)
            Else
                ' The two ends are split on '-', so this form only fits non-negative coordinates.
                ' "0,0-1,1" gives p = {{"0","0"},{"1","1"}}, and both Z values are written as 0.
                Dim p = it.Split("-"c).Select(Function(s) s.Split(","c)).ToArray()
                sb.Append(String.Join(vbLf, {"0", "LINE", "8", lay, "10", p(0)(0), "20", p(0)(1), "30", "0", "11", p(1)(0), "21", p(1)(1), "31", "0"}) & vbLf)
            End If
        Next
        ' Closes ENTITIES and ends the file. The tests save this DXF text under .dwg names, such
        ' as 00203.dwg or input.dwg, and then open or insert it as a drawing.
        sb.Append("0" & vbLf & "ENDSEC" & vbLf & "0" & vbLf & "EOF" & vbLf)
        File.WriteAllText(path, sb.ToString())
    End Sub

    ''' <summary>
    ''' Because e is Object, members such as StartPoint and GetPoint2dAt bind late at run time.
    ''' Numbers are joined with &amp;, so 50.25 prints as "50.25" and whole numbers show no
    ''' decimals. The forms mirror EdWriteDxf's item syntax, so tests can compare drawn entities
    ''' with the strings they wrote.
    ''' </summary>
    Public Function EdDesc(e As Object) As String
        If TypeOf e Is Autodesk.AutoCAD.DatabaseServices.Line Then Return e.StartPoint.X & "," & e.StartPoint.Y & "-" & e.EndPoint.X & "," & e.EndPoint.Y
        If TypeOf e Is Autodesk.AutoCAD.DatabaseServices.DBText Then Return e.TextString & "@" & e.Position.X & "," & e.Position.Y & " h" & e.Height
        ' Only 2D vertices are listed, and closure is not shown. The fdt frame reads
        ' "0,0;0,20;20,20;20,0;0,0", so a polyline drawn with a repeated start vertex lists five
        ' points.
        If TypeOf e Is Autodesk.AutoCAD.DatabaseServices.Polyline Then Return String.Join(";", Enumerable.Range(0, e.NumberOfVertices).Select(Function(i) e.GetPoint2dAt(i).X & "," & e.GetPoint2dAt(i).Y))
        ' A block reference is described by its block name and insertion X,Y, for example
        ' "GS_TCD@2030,1005.5". Its Z value, scale and rotation are left out.
        If TypeOf e Is Autodesk.AutoCAD.DatabaseServices.BlockReference Then Return e.Name & "@" & e.Position.X & "," & e.Position.Y
        ' Any other entity type, such as a Circle, gives an empty string, so filters that compare
        ' descriptions never match it.
        Return ""
    End Function

    ' A project of water (JS) and rain (YS) points and lines, as the import leaves them: survey X is drawing Y.
    Public Function EdNewPipeProject() As String
        ' Exp_No is the type, then ProjectCode, then "00000", then the number after the first two
        ' characters. "JS1" gives "JS" & code & "000001", the same six-digit tail that the
        ' zshtoybh test writes by hand as "000012".
        Dim db = NewProject()
        ' These are survey X,Y values. The drawing puts each point at (Y,X), so JS1 (1000,2000) is
        ' the block that EdBlockAt(2000,1000) finds, and YS1 is the one at 2000,1040.
        For Each p In {"JS1,JS,1000,2000,三通", "JS2,JS,1000,2030,直线点", "JS3,JS,1020,2030,预留口", "YS1,YS,1040,2000,雨篦", "YS2,YS,1040,2030,直线点"}
            Dim v = p.Split(","c)
            Exec(db, "INSERT INTO Point(Prj_No,DH,Exp_No,Type,ZType,X,Y,High,Feature) VALUES(?,?,?,?,?,?,?,5,?)", ProjectCode, v(0), v(1) & ProjectCode & "00000" & v(0).Substring(2), v(1), Getdalei(v(1)), CDbl(v(2)), CDbl(v(3)), v(4))
        Next
        ' JS1–JS2 is stored as a '+' row and a reverse '-' row, while JS2–JS3 and YS1–YS2 have
        ' only '+' rows. gxct still draws a single line per pipe, as the dctxzxzb test's three
        ' lines show.
        For Each l In {"JS1,JS2,+", "JS2,JS1,-", "JS2,JS3,+", "YS1,YS2,+"}
            Dim v = l.Split(","c)
            ' Each row copies its type, ZType and end coordinates and heights from the two Point
            ' rows through a self-join. If either number is missing from Point, the SELECT returns
            ' nothing and no row is added. The parameters go in the order FlowDir, qdh, zdh.
            Exec(db, "INSERT INTO Line(qdh,zdh,Type,ZType,startx,starty,starth,endx,endy,endh,PSize,Material,FlowDir,S_Deep,E_Deep) SELECT a.DH,b.DH,a.Type,a.ZType,a.X,a.Y,a.High,b.X,b.Y,b.High,'200','PE',?,1,1 FROM Point a, Point b WHERE a.DH=? AND b.DH=?", v(2), v(0), v(1))
        Next
        Return db
    End Function

    ' A control or menu item of a palette or form (its Friend WithEvents member).
    Public Function EdMember(owner As Object, name As String) As Object
        ' Looks the member up as a property, public or not, because VB turns Friend WithEvents
        ' fields into properties. If the name is not found, GetProperty returns Nothing and the
        ' GetValue call fails.
        Return owner.GetType().GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(owner)
    End Function

    ' Clicks a palette or form button as the user does (an @click line), then runs what it queued; answers go to its
    ' prompts and dialogs.
    Public Function EdPress(owner As Object, name As String, ParamArray answers As String()) As String
        ' A Form is addressed by its Name and anything else, such as a palette control, by its
        ' type name. EdPress(f, "ToolStripButton1") on a 连接关系 form therefore sends "@click
        ' <f.Name>/ToolStripButton1".
        Return Run("@click " & If(TypeOf owner Is System.Windows.Forms.Form, owner.Name, owner.GetType().Name) & "/" & name, answers)
    End Function

    ' A drawing of the pipe project made by gxct.
    Public Function EdDrawnProject() As String
        ' The drawing must exist and the project must be filled before gxct runs, because the
        ' tests then find its blocks at the points' (Y,X) places. The single empty answer goes to
        ' gxct's prompt.
        EdNewDrawing()
        Dim db = EdNewPipeProject()
        Run("_gxct ", "")
        Return db
    End Function

    ' The same with the attribute palette (pointsx) open and the pipe layers (zjgxtc) made.
    Public Function EdPaletteProject() As String
        Dim db = EdDrawnProject()
        ' FourthPalette outlives a single test, so gxsxcx runs only when the palette is missing or
        ' hidden; otherwise the open one is reused.
        If FourthPalette Is Nothing OrElse Not FourthPalette.Visible Then Run("_gxsxcx ")
        ' add is shared state: 新增 sets it to True, as the drain-copy test asserts. Resetting it
        ' here keeps a new-feature mode from an earlier test out of the next test's saves.
        PointSettings.add = False
        ' The layers made here are the ones the later tests expect: JL and JT for a new point, and
        ' YL and YT for a copied drain line.
        Run("_zjgxtc ")
        Return db
    End Function

    Public Function EdGrid() As Object
        ' Returned as Object so that tests can read and set the Chinese-named properties of
        ' GSPoint or PSLine through late binding, for example EdGrid().X坐标 = 1005.5.
        Return pointsx.PropertyGrid1.SelectedObject
    End Function

    Public Function EdLayerOff(name As String) As Boolean
        Dim db = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
        Using tr = db.TransactionManager.StartTransaction()
            Dim lt As Autodesk.AutoCAD.DatabaseServices.LayerTable = tr.GetObject(db.LayerTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            Return CType(tr.GetObject(lt(name), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.LayerTableRecord).IsOff
        End Using
    End Function

    ''' <summary>
    ''' Each row is its ItemArray joined with ','. A NULL field prints as empty text, so a point
    ''' with no Address reads "JS1,".
    ''' </summary>
    Public Function EdRows(db As String, sql As String) As String()
        Return Query(db, sql).Rows.Cast(Of System.Data.DataRow)().Select(Function(r) String.Join(",", r.ItemArray)).ToArray()
    End Function

    Public Function EdBlockAt(x As Double, y As Double) As String
        ' Matches the insertion point exactly, with no tolerance. First throws if no block lies
        ' there, which makes a wrong coordinate fail the test at once.
        Return EdHx(EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.BlockReference)().First(Function(b) b.Position.X = x AndAlso b.Position.Y = y))
    End Function

    Public Function EdLineFrom(x As Double, y As Double) As String
        ' Lines are found by start point only. EdLineFrom(2000,1000) is the JS1–JS2 line drawn
        ' 2000,1000-2030,1000, and EdLineFrom(2000,1040) is YS1–YS2.
        Return EdHx(EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.Line)().First(Function(b) b.StartPoint.X = x AndAlso b.StartPoint.Y = y))
    End Function

    Public Sub EdOpenDxf(lay As String, ParamArray items As String())
        TestHost.Start()
        ' Each call writes into a new temp folder, so repeated opens never meet a file left from
        ' an earlier test.
        Dim f = Path.Combine(EdTempDir(), "input.dwg")
        EdWriteDxf(f, lay, items)
        ' Opens the file with forReadOnly = False. The helpers that follow read MdiActiveDocument
        ' and so act on this drawing.
        Autodesk.AutoCAD.ApplicationServices.DocumentCollectionExtension.Open(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager, f, False)
    End Sub

    Public Function EdTextAt(text As String) As Autodesk.AutoCAD.DatabaseServices.DBText
        ' With duplicate strings, such as the two "JS1" texts in the fdt test, the first one in
        ' model-space order is returned.
        Return EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.DBText)().First(Function(t) t.TextString = text)
    End Function

    Public Function EdTempDir() As String
        ' GUID format "N" gives 32 hex digits with no hyphens, so every folder name is unique. The
        ' folders are not deleted afterwards.
        Dim d = Path.Combine(Path.GetTempPath(), "pt" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function
End Module

Public Class EditingToolsTests
    <Fact>
    Public Sub BjszSetsTheSheetFolderAndCrdxtInsertsThePickedSheet()
        EdNewDrawing()
        Dim d = EdTempDir()
        ' The dialog answers name the text boxes and a check box, and ButtonOK confirms them. The
        ' asserts then read the globals the dialog stored.
        Run("_bjsz ", "TopoMapFolderTextBox=" & d, "tfhsxCheckBox=0", "txtwjTextBox=" & Path.Combine(d, "frames.txt"), "ButtonOK")
        Assert.Equal(d, TopoMapFolder)
        Assert.Equal(Path.Combine(d, "frames.txt"), txtwj)
        ' Only sheet 00203 exists on disk. Its text and line lie near the pick 81250,9700 that is
        ' used next.
        EdWriteDxf(Path.Combine(d, "00203.dwg"), "DXT", "深南路@81300,9800", "81250,9750-81400,9900")
        Run("_crdxt ", "81250,9700")
        Run("_crdxt ", "90000,9700") ' no sheet 02003 in the folder: nothing is added
        ' The sheet comes in as loose entities at their own coordinates, not as a block reference.
        ' Sorting makes the check independent of insertion order, and only these two entities
        ' exist, so the second pick added nothing.
        Assert.Equal({"DBText:深南路@81300,9800 h5", "Line:81250,9750-81400,9900"}, EdEnts().Select(Function(e) e.GetType().Name & ":" & EdDesc(e)).OrderBy(Function(x) x).ToArray())
    End Sub

    <Fact>
    Public Sub PlcrdxtDrawsTheSheetGridAndInsertsEverySheet()
        EdNewDrawing()
        TopoMapFolder = EdTempDir()
        Dim sheets = {"00203", "00303", "00204", "00304"} ' a 2x2 window, and only its sheets on disk
        For Each s In sheets
            EdWriteDxf(Path.Combine(TopoMapFolder, s & ".dwg"), "DXT", "图" & s & "@81000,9500")
        Next
        ' The answers are the scale 1000 and two window corners. The result must hold each sheet's
        ' own text, a text naming each grid cell, and one closed TK frame per cell.
        Assert.Contains("插入地形图完成!", Run("_plcrdxt ", "1000", "81250,9750", "81750,10100"))
        Assert.Equal(sheets.Concat(sheets.Select(Function(s) "图" & s)).OrderBy(Function(x) x), EdTexts().OrderBy(Function(x) x))
        Assert.Equal(4, EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.Polyline)().Count(Function(p) p.Layer = "TK" AndAlso p.Closed))
        ' The first sheet file missing: the other three are still inserted.
        EdNewDrawing()
        ' The drawing is new, so only the entities from the three sheets still on disk can appear.
        File.Delete(Path.Combine(TopoMapFolder, "00203.dwg"))
        Run("_plcrdxt ", "1000", "81250,9750", "81750,10100")
        Assert.Equal({"图00204", "图00303", "图00304"}, EdTexts().Where(Function(t) t.StartsWith("图")).OrderBy(Function(x) x))
        ' 1500 is not an accepted scale, so the command stops at its message. The empty answer
        ' covers the dialog.
        Assert.Contains("[MsgBox] 请输入正规比例尺", Run("_plcrdxt ", "1500", ""))
    End Sub

    <Fact>
    Public Sub HztfwgszAndHzzbthwgNumberTheSheetGrid()
        EdNewDrawing()
        ' tfhsx is a global that the bjsz dialog also sets, so it is fixed here before numbering.
        ' The labels expected below are taken as given for these corners and scales.
        tfhsx = "0"
        Run("_hztfwgsz ", "2000", "81100,9100", "82900,9900")
        Assert.Equal({"20101", "20201"}, EdTexts().OrderBy(Function(x) x).ToArray())
        EdNewDrawing()
        Run("_hzzbthwg ", "1000", "81100,9100", "81600,9400")
        ' Not sorted: the two labels must come out in drawing order.
        Assert.Equal({"9.0-81.0", "9.0-81.5"}, EdTexts().ToArray())
        Assert.Contains("[MsgBox] 请输入正规比例尺", Run("_hzzbthwg ", "5000", ""))
    End Sub

    <Fact>
    Public Sub GxtkzbdtAppendsTheFrameNameAndExtents()
        EdNewDrawing()
        ' With no output file set, gxtkzbdt refuses before asking for any pick.
        txtwj = ""
        Assert.Contains("[MsgBox] 请保存输出文件!", Run("_gxtkzbdt ", ""))
        txtwj = Path.Combine(EdTempDir(), "frames.txt")
        Run("_hztfwgsz ", "1000", "81100,9100", "81600,9400")
        Dim frames = EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.Polyline)().ToList()
        ' Each call takes a frame and then a text, and appends "name,minX,minY,maxX,maxY". Frame
        ' 00202 writes its extents 81000,9000 to 81500,9500.
        Run("_gxtkzbdt ", EdHx(frames(0)), EdHx(EdTextAt("00202")))
        Run("_gxtkzbdt ", EdHx(frames(1)), EdHx(EdTextAt("00302")))
        ' Picking the frame again where a text is wanted gives only the prompt message. The file
        ' keeps exactly two lines.
        Assert.Contains("请选择文字作为分幅图号", Run("_gxtkzbdt ", EdHx(frames(1)), EdHx(frames(1))))
        Assert.Equal({"00202,81000,9000,81500,9500", "00302,81500,9000,82000,9500"}, File.ReadAllLines(txtwj))
    End Sub

    <Fact>
    Public Sub BjcqPaletteButtonSendsItsCommand()
        EdNewDrawing()
        ' bjcq toggles the palette, so a palette left visible is hidden first and the next bjcq is
        ' sure to show it.
        If ThirdPalette IsNot Nothing AndAlso ThirdPalette.Visible Then Run("_bjcq ")
        Run("_bjcq ")
        Assert.True(ThirdPalette.Visible)
        Assert.Contains("Command: zjgxtc", Run("@click 管线编辑/增加管线图层"))
        Assert.False(EdLayerOff("GT"))
        ' The active layer is read through the COM application object; the button's zjgxtc leaves
        ' JL current and GT switched on.
        Assert.Equal("JL", CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, AutoCAD.AcadApplication).ActiveDocument.ActiveLayer.Name)
    End Sub

    <Fact>
    Public Sub QzbPanelTakesPickedPointsBlocksAndTexts()
        EdDrawnProject()
        qzbwj = ""
        ' qd needs the output file chosen with the palette's 保存 button first, so with qzbwj empty
        ' it only shows the message.
        Assert.Contains("[MsgBox] 请点'保存'选择文件!", Run("_qd ", ""))
        If FifthPalette Is Nothing OrElse Not FifthPalette.Visible Then Run("_qzb ")
        Dim f = Path.Combine(EdTempDir(), "zb.txt")
        ' Button3 with no file yet set takes the path answer and stores it in qzbwj. Later Button3
        ' presses append a line to that file.
        EdPress(CoordinateFormInstance, "Button3", f)
        Assert.Equal(f, qzbwj)
        EdPress(CoordinateFormInstance, "Button1", "2015.5,1010.25")
        Assert.Equal({"2015.5", "1010.25"}, {CoordinateFormInstance.TextBox1.Text, CoordinateFormInstance.TextBox2.Text})
        ' Button1 puts the picked X and Y into the text boxes and marks the pick with a circle of
        ' radius 1.
        Assert.Single(EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.Circle)(), Function(c) c.Center.X = 2015.5 AndAlso c.Radius = 1)
        EdPress(CoordinateFormInstance, "Button2", EdBlockAt(2030, 1020))
        EdPress(CoordinateFormInstance, "Button3")
        EdPress(CoordinateFormInstance, "Button2", EdHx(EdTextAt("JS3")))
        EdPress(CoordinateFormInstance, "Button3")
        ' A picked block writes its position and the point's height 5 with an empty name. The
        ' picked JS3 label adds "JS3" after the same coordinates.
        Assert.Equal({"2030.000,1020.000,5.000,", "2030.000,1020.000,5.000,JS3"}, File.ReadAllLines(f)) ' gxct draws at the point's height
    End Sub

    <Fact>
    Public Sub CqndMovesTheTextToTheFlagAndDrawsTheLeader()
        EdOpenDxf("DLT", "JS1@10,10", "DN200@30,10")
        ' The answers are the anchor text, the text to move, the flag point and an empty reply
        ' that ends the command.
        Run("_cqnd ", EdHx(EdTextAt("JS1")), EdHx(EdTextAt("DN200")), "50,60", "")
        ' The moved text sits 0.25 right of and above the flag point 50,60. The leader runs from
        ' the JS1 text's place 10,10 to the flag, then along a bar: 54.2 − 50 = 4.2 = 5 × 1.4 ×
        ' 0.6, so BlockCount/500 is 1 here.
        Assert.Equal("DN200@50.25,60.25 h5", EdDesc(EdTextAt("DN200")))
        ' the bar runs 5 characters * 1.4 * (0.6 * BlockCount / 500) to the right of the flag point
        Assert.Equal("10,10;50,60;54.2,60", EdDesc(EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.Polyline)().Single()))
    End Sub

    <Fact>
    Public Sub FdtFramesTheWindowSendsTheEnlargingCommandsAndSetsTextHeights()
        EdOpenDxf("JT", "JS1@5,5", "JS1@105,105", "JS2@300,300")
        ' The answers are a corner 20,20, the base 0,0, the target 100,100, and a dialog setting
        ' TextBox to 3.
        Dim out = Run("_fdt ", "20,20", "0,0", "100,100", "TextBox=3", "OK")
        Assert.Equal("0,0;0,20;20,20;20,0;0,0", EdDesc(EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.Polyline)().Single()))
        ' COPYBASE takes the frame's window grown by 0.01 on each side: -0.01,-0.01 to
        ' 20.01,20.01.
        Assert.Contains("[AutoCAD command not rebuilt] COPYBASE 0,0 C -0.01,-0.01 20.01,20.01", out)
        Assert.Contains("[AutoCAD command not rebuilt] SCALE C 100,100 120,120 100,100 3", out)
        ' Only the text inside the enlarged window 100,100–120,120 changes height. The texts at
        ' 5,5 and 300,300 keep 5.
        Assert.Equal({"h5", "h2", "h5"}, EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.DBText)().Select(Function(t) "h" & t.Height).ToArray())
    End Sub

    <Fact>
    Public Sub JxqtDrawsTheWindowEdgesAndTrimsAlongEach()
        EdNewDrawing()
        ' The two corners 20,25 and 1,1 give four edges, drawn in the order left, top, right,
        ' bottom starting at 1,1.
        Dim out = Run("_jxqt ", "20,25", "1,1")
        Assert.Equal({"1,1-1,25", "1,25-20,25", "20,25-20,1", "20,1-1,1"}, EdEnts().Select(Function(e) EdDesc(e)).ToArray())
        Assert.Equal(4, out.Split({"[AutoCAD command not rebuilt] TRIM"}, StringSplitOptions.None).Length - 1)
        ' Each TRIM uses an edge's start as the object and a fence 0.1 outside the rectangle. The
        ' left edge's fence runs along x = 0.9 from 0.9 to 25.1.
        Assert.Contains("TRIM 1,1 F 0.9,0.9 0.9,25.1", out)
        ' Every fence lies outside the rectangle, so only the parts outside it are trimmed.
        Assert.Contains("TRIM 1,25 F 0.9,25.1 20.1,25.1", out)
        Assert.Contains("TRIM 20,25 F 20.1,25.1 20.1,0.9", out)
        Assert.Contains("TRIM 20,1 F 20.1,0.9 0.9,0.9", out)
    End Sub

    <Fact>
    Public Sub LayerToolsTurnLayersOffAndOnAndMoveToDxt()
        EdDrawnProject()
        ' Picking the two water lines turns off only their layer, JSLine; the point layer JSPoint
        ' stays on.
        Run("_gbdxtc ", EdLineFrom(2000, 1000) & " " & EdLineFrom(2030, 1000))
        Assert.Equal({True, False}, {EdLayerOff("JSLine"), EdLayerOff("JSPoint")})
        ' The YS1 label and the JS1 block keep their layers YSText and JSPoint on, while YSLine
        ' and JSText go off.
        Run("_gbqttc ", EdHx(EdTextAt("YS1")) & " " & EdBlockAt(2000, 1000))
        Assert.Equal({True, False, False, True}, {EdLayerOff("YSLine"), EdLayerOff("YSText"), EdLayerOff("JSPoint"), EdLayerOff("JSText")})
        Run("_dksytc ")
        Assert.False({"0", "JSLine", "JSPoint", "JSText", "YSLine", "YSPoint", "YSText"}.Any(Function(l) EdLayerOff(l)))
        ' The picked line and text move to layer dxt, and the text's colour becomes ByLayer (256).
        Run("_gdxtys ", EdLineFrom(2000, 1040) & " " & EdHx(EdTextAt("YS2")))
        Assert.Equal({"dxt", "dxt"}, {EdEnts().First(Function(e) EdDesc(e) = "2000,1040-2030,1040").Layer, EdTextAt("YS2").Layer})
        Assert.Equal(256, EdTextAt("YS2").ColorIndex)
    End Sub

    <Fact>
    Public Sub ScksydxDeletesEveryReferenceOfThePickedBlock()
        EdDrawnProject()
        ' The block at 2000,1000 is GS_TCD, the same name as JS2's block at 2030,1000, so both
        ' references go. The other names stay.
        Run("_scksydx ", EdBlockAt(2000, 1000))
        Assert.Equal({"GS_YLK", "PS_LX", "PS_TCD", "PS_TCD"}, EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.BlockReference)().Select(Function(b) b.Name).OrderBy(Function(x) x).ToArray())
    End Sub

    <Fact>
    Public Sub DctxzxzbAndDctxwzExportLinesAndTextsToGxsystem()
        EdDrawnProject()
        Run("_dctxzxzb ")
        Run("_dctxwz ")
        Dim lines = File.ReadAllLines(Path.Combine(syspath, "gxsystem", "图上直线坐标.txt"))
        ' The first and last lines of the file are skipped. There are three lines, one per drawn
        ' pipe, even though JS1–JS2 has two rows.
        Assert.Equal({"1,起点,2000,1000,终点,2030,1000", "2,起点,2030,1000,终点,2030,1020", "3,起点,2000,1040,终点,2030,1040"}, lines.Skip(1).Take(lines.Length - 2).ToArray())
        Dim texts = File.ReadAllLines(Path.Combine(syspath, "gxsystem", "图上文字坐标.txt"))
        Assert.Equal(7, texts.Length)
        ' The JS1 label sits 0.25 right of and above its point and carries the height 5.
        Assert.Equal("1,JS1,2000.250,1000.250,5.000", texts(1))
    End Sub

    <Fact>
    Public Sub TxplclckPlsckDeletesTheListedBlocksInEverySheet()
        Dim src = EdTempDir(), out = EdTempDir()
        EdDrawnProject()
        Run("SAVEAS " & Path.Combine(src, "a.dwg"))
        ' b.dwg is saved after the block at 2000,1040 was deleted, so PS_TCD is already gone in b
        ' before plsck runs.
        Run("_scksydx ", EdBlockAt(2000, 1040))
        Run("SAVEAS " & Path.Combine(src, "b.dwg"))
        kwj = Path.Combine(src, "blocks.txt")
        File.WriteAllLines(kwj, {"GS_TCD", "PS_LX"})
        ' The dialog gets the source folder, the block list file and the output folder.
        ' ButtonPlsck deletes GS_TCD and PS_LX from each drawing and writes the copies to out.
        Dim said = Run("_txplclck ", "TopoMapCatalogTextBox=" & src, "kwjTextBox=" & kwj, "dxtlcmlTextBox=" & out, "ButtonPlsck", "")
        Assert.Contains("[MsgBox] 删除完成", said)
        For Each f In {"a.dwg", "b.dwg"}
            Autodesk.AutoCAD.ApplicationServices.DocumentCollectionExtension.Open(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager, Path.Combine(out, f), False)
            Dim names = EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.BlockReference)().Select(Function(b) b.Name).Distinct().OrderBy(Function(x) x).ToArray()
            Assert.Equal(If(f = "a.dwg", {"GS_YLK", "PS_TCD"}, {"GS_YLK"}), names)
        Next
        ' A folder with no drawings makes plsck stop at its message.
        TopoMapCatalog = EdTempDir() ' no drawings there
        Assert.Contains("[MsgBox] 请选择图形目录", Run("_plsck ", "", ""))
    End Sub

    <Fact>
    Public Sub ZshtoybhRenamesSurveyLabelsWithTheOpenProjectsPointNumbers()
        Dim db = NewProject(), code = ProjectCode
        ' ProjectCode is a global. It is put back at the end so later tests build Exp_No with the
        ' usual code.
        ProjectCode = "2020A00005"
        ' JS12 matches Exp_No "JS" + ProjectCode + "000012", so that label should become J101. The
        ' project row Y7_1 is expected to turn YS3 into "Y7".
        Query(db, "INSERT INTO Point(DH,Exp_No,Type) VALUES('J101','JS2020A00005000012','JS'),('Y7_1','YS2020A00005000003','YS')")
        Dim src = EdTempDir(), out = EdTempDir()
        EdWriteDxf(Path.Combine(src, "00203.dwg"), "JT", "JS12@1,1", "YS3@2,2", "道路@3,3")
        EdWriteDxf(Path.Combine(src, "00204.dwg"), "JT", "JS12@1,1", "JS13/5.30@3,3", "JS99@2,2")
        Assert.Contains("[MsgBox] 完成", Run("_txplclck ", "TopoMapCatalogTextBox=" & src, "dxtlcmlTextBox=" & out, "ButtonZshtoybh", ""))
        For Each f In {"00203", "00204"}
            Autodesk.AutoCAD.ApplicationServices.DocumentCollectionExtension.Open(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager, Path.Combine(out, f & ".dwg"), False)
            ' Labels with no matching row (JS99, JS13/5.30, 道路) keep their text, and the renamed
            ' drawings are written to out under the same names.
            Assert.Equal(If(f = "00203", {"J101", "Y7", "道路"}, {"J101", "JS13/5.30", "JS99"}), EdTexts().ToArray())
        Next
        ProjectCode = code
    End Sub

    <Fact>
    Public Sub QfwsjCutsTheProjectToThePickedPolygon()
        Dim db = EdNewPipeProject()
        EdOpenDxf("FW", "1990,990;2040,990;2040,1030", "0,0-1,1")
        Dim poly = EdHx(EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.Polyline)().Single())
        Dim cut = Path.Combine(EdTempDir(), "cut.mdb")
        ' The answers are the output database and then the polygon's handle. The cut takes every
        ' JS point and all three JS rows, while the source database keeps all five points.
        Assert.Contains("[MsgBox] 导出完毕！", Run("_QFWSJ ", cut, poly))
        Assert.Equal({"JS1", "JS2", "JS3"}, EdRows(cut, "select DH from Point order by DH"))
        Assert.Equal({"JS1,JS2", "JS2,JS1", "JS2,JS3"}, EdRows(cut, "select qdh,zdh from Line order by qdh,zdh"))
        Assert.Equal(5, Query(db, "select * from Point").Rows.Count)
        Dim line = EdHx(EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.Line)().Single())
        ' A plain line is refused as a boundary. The empty answer covers the message.
        Assert.Contains("[MsgBox] 多段线不符合规范!", Run("_QFWSJ ", cut & "2", line, ""))
        Assert.Contains("[MsgBox] 请选择单个多段线！", Run("_QFWSJ ", cut & "3", poly & " " & line, ""))
    End Sub

    <Fact>
    Public Sub XgfwsjSetsTheAttributeOfThePointsAndLinesInsideThePolygon()
        Dim db = EdNewPipeProject()
        ' a triangle in the drawing; in survey terms (X = drawing Y) it holds JS2 and JS3, not JS1
        EdOpenDxf("FW", "1990,990;2040,990;2040,1030")
        ' In drawing terms JS1 lies at 2000,1000, where the hypotenuse from 1990,990 to 2040,1030
        ' is at y 998, so JS1 is outside. JS2 (2030,1000) and JS3 (2030,1020) lie under the
        ' hypotenuse, which is at y 1022 when x is 2030.
        Dim poly = EdHx(EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.Polyline)().Single())
        ' RadioButton1 chooses points. The field 所属道路 is written to Address for the points inside
        ' only, and the others stay NULL.
        Assert.Contains("[MsgBox] 修改完毕！", Run("_xgfwsj ", poly, "RadioButton1=1", "ComboBox1=所属道路", "TextBox1=深南大道", "Button1", ""))
        Assert.Equal({"JS1,", "JS2,深南大道", "JS3,深南大道", "YS1,", "YS2,"}, EdRows(db, "select DH,Address from Point order by DH"))
        ' RadioButton2 chooses lines. Every JS row, including both JS1–JS2 directions, takes PVC,
        ' while the YS line keeps PE.
        Run("_xgfwsj ", poly, "RadioButton2=1", "ComboBox1=材质", "TextBox1=PVC", "Button1", "")
        Assert.Equal({"JS1,JS2,PVC", "JS2,JS1,PVC", "JS2,JS3,PVC", "YS1,YS2,PE"}, EdRows(db, "select qdh,zdh,Material from Line order by qdh,zdh"))
    End Sub

    <Fact>
    Public Sub SxcxQueriesThePickedPointOrLineIntoThePalette()
        EdPaletteProject()
        Assert.True(FourthPalette.Visible)
        Run("_sxcx ", EdBlockAt(2030, 1000))
        Assert.IsType(Of GXPoint.GSPoint)(EdGrid())
        Assert.Equal("JS2", EdGrid().管点预编点号)
        ' The connection grid lists JS2's rows as upstream,downstream pairs. JS1 fills both cells
        ' of the first row, and the JS3 row has only its second cell filled.
        Assert.Equal({"JS2,JS1", ",JS3"}, PointSettings.DataGridView1.Rows.Cast(Of System.Windows.Forms.DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells(0).Value & "," & r.Cells(1).Value).ToArray())
        Assert.False(PointSettings.SplitContainer1.Panel1Collapsed)
        ' For a line the panel holding the connection grid is collapsed, and the grid shows PSLine
        ' with both end numbers and the size 200.
        EdPress(PointSettings, "ToolStripButton1", EdLineFrom(2000, 1040))
        Assert.IsType(Of GXLine.PSLine)(EdGrid())
        Assert.Equal({"YS1", "YS2", "200"}, {EdGrid().起点预编点号, EdGrid().终点预编点号, EdGrid().管径或断面尺寸})
        Assert.True(PointSettings.SplitContainer1.Panel1Collapsed)
        Run("_sxcx ", EdHx(EdTextAt("JS1"))) ' a label has no record: the grid keeps the line
        Assert.IsType(Of GXLine.PSLine)(EdGrid())
    End Sub

    <Fact>
    Public Sub SaveUpdatesThePointAndMovesItsSymbolAndLines()
        Dim db = EdPaletteProject()
        Run("_sxcx ", EdBlockAt(2030, 1000))
        ' A ZB row for JS2 lets the save be checked for carrying the new X and the sheet code into
        ' ZB.
        Exec(db, "INSERT INTO ZB(DH,X,Y,H,tfbh) VALUES('JS2',1000,2030,5,'')")
        ' Survey X 1005.5 is drawing Y, so the block moves to 2030,1005.5, and both lines ending
        ' at JS2 follow it.
        EdGrid().X坐标 = 1005.5
        EdPress(PointSettings, "ToolStripButton2")
        Assert.Equal({"1005.5,2030"}, EdRows(db, "select X,Y from Point where DH='JS2'"))
        Assert.Equal({""}, EdRows(db, "select ifnull(MDate,'') || ifnull(SDate,'') from Point where DH='JS2'")) ' no dates were stored: none are made up
        Assert.Equal(EdRows(db, "select DH,X,MapCode from Point where DH='JS2'"), EdRows(db, "select DH,X,tfbh from ZB")) ' the sheet code is stored as text
        Assert.Equal("GS_TCD@2030,1005.5", EdDesc(EdEnts().First(Function(e) EdHx(e) = EdBlockAt(2030, 1005.5))))
        Assert.Equal(2, EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.Line)().Count(Function(l) EdDesc(l).Contains("2030,1005.5")))
        ' 新增 of a copy, then 保存 twice: the second save moves the copy it drew, not the point 查询 picked.
        EdPress(PointSettings, "复制当前ToolStripMenuItem")
        EdPress(PointSettings, "ToolStripDropDownButton1")
        EdPress(PointSettings, "ToolStripButton2")
        EdGrid().X坐标 = 1010
        EdPress(PointSettings, "ToolStripButton2")
        Assert.Equal({"GS_TCD@2000,1000", "GS_TCD@2030,1005.5", "GS_TCD@2031,1010"}, EdEnts().Select(Function(e) EdDesc(e)).Where(Function(d) d.StartsWith("GS_TCD@")).ToArray())
        Assert.Equal(2, EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.Line)().Count(Function(l) EdDesc(l).Contains("2030,1005.5")))
        ' A save that renames the copy, then one that moves it: the second still finds the renamed row.
        EdGrid().管点预编点号 = "JS8"
        EdPress(PointSettings, "ToolStripButton2")
        EdGrid().X坐标 = 1012
        EdPress(PointSettings, "ToolStripButton2")
        Assert.Equal({"JS8,1012"}, EdRows(db, "select DH,X from Point where DH='JS8'"))
        ' A drain point renumbered and moved: its ZB row follows, with the sheet of the 500-unit cell it lies in.
        Exec(db, "insert into ZB(DH,X,Y,H) values('YS2',1040,2030,5)")
        Run("_sxcx ", EdBlockAt(2030, 1040))
        EdGrid().管点预编点号 = "YS9"
        EdGrid().X坐标 = 9499.6
        EdGrid().Y坐标 = 81250
        ' The drain point's ground rises from 5 to 6. The line ending here has its endbottom
        ' raised by the same 1, from 3.5 to 4.5.
        EdGrid().地面高程 = 6 ' raised by 1: the bottom of the line ending here (3.5) rises with it
        Exec(db, "update Line set endbottom=3.5 where zdh='YS2'")
        EdPress(PointSettings, "ToolStripButton2")
        Assert.Equal({"YS9,9499.6,81250,00202"}, EdRows(db, "select DH,X,Y,tfbh from ZB where X=9499.6"))
        Assert.Equal({"4.5"}, EdRows(db, "select endbottom from Line where zdh='YS9'"))
        ' Saving the same point again finds it under its new number.
        EdGrid().备注 = "复测"
        EdPress(PointSettings, "ToolStripButton2")
        Assert.Equal({"YS9,复测"}, EdRows(db, "select DH,Note from Point where DH like 'YS_' and X=9499.6"))
        ' A power line saved from the palette keeps its 行X列.
        Exec(db, "update Line set Type='GD',ZType='DL',HXL='2X3' where qdh='YS1'")
        Run("_sxcx ", EdLineFrom(2000, 1040))
        EdGrid().材质 = "铜"
        EdPress(PointSettings, "ToolStripButton2")
        Assert.Equal({"铜,2X3"}, EdRows(db, "select Material,HXL from Line where qdh='YS1'"))
        ' An industrial line: a note with an apostrophe is stored as typed in both rows, and in a copy of the line.
        Exec(db, "update Line set Type='RL',ZType='GY' where qdh='YS1'")
        Exec(db, "insert into Line(qdh,zdh,Type,ZType,FlowDir) values('YS9','YS1','RL','GY','-')")
        Run("_sxcx ", EdLineFrom(2000, 1040))
        EdGrid().备注 = "O'Neil"
        ' The apostrophe reaches both the '+' and '-' rows of YS1 unchanged.
        EdPress(PointSettings, "ToolStripButton2")
        Assert.Equal({"O'Neil", "O'Neil"}, EdRows(db, "select Note from Line where 'YS1' in (qdh,zdh)"))
        EdPress(PointSettings, "复制当前ToolStripMenuItem")
        EdPress(PointSettings, "ToolStripDropDownButton1")
        ' ClickStatus names the grid property that the next pick fills. The pick 2090,1060 sets
        ' start Y 2090 and start X 1060.
        ClickStatus = "起点Y"
        Run("", "2090,1060")
        ClickStatus = "终点Y"
        Run("", "2090,1090")
        EdPress(PointSettings, "ToolStripButton2")
        ' The copy is stored as a '+' row and a '-' row, each keeping the note with its
        ' apostrophe.
        Assert.Equal({"+,O'Neil", "-,O'Neil"}, EdRows(db, "select FlowDir,Note from Line where starty=2090 order by ID"))
    End Sub

    <Fact>
    Public Sub NewBlankPointThroughSelectLayerIsSavedAndDrawn()
        Dim db = EdPaletteProject()
        EdPress(PointSettings, "无任何属性ToolStripMenuItem")
        ' The dialog chooses the JS type, so the grid holds an empty GSPoint for the new point.
        EdPress(PointSettings, "ToolStripDropDownButton1", "RadioButton1=1", "ComboBox1=JS", "OK")
        Assert.IsType(Of GXPoint.GSPoint)(EdGrid())
        EdGrid().管点预编点号 = "JS9"
        EdGrid().附属物 = "阀门井" ' no 点特征, 运营单位, 井盖形状 or 接口方式: each is stored as empty text
        ClickStatus = "X坐标"
        ' The pick 2050,1050 gives X 1050 and Y 2050. The second save changes X to 1060 on the
        ' same row instead of adding another.
        Run("", "2050,1050")
        EdPress(PointSettings, "ToolStripButton2")
        EdGrid().X坐标 = 1060
        EdPress(PointSettings, "ToolStripButton2")
        ' The four unset fields are joined with ||. Because they are stored as empty text and not
        ' NULL, the joined value is empty rather than NULL.
        Assert.Equal({"JS9,JS,GS,1060,2050,"}, EdRows(db, "select DH,Type,ZType,X,Y,Feature || Operator || WellShape || Interface from Point where DH='JS9'"))
        Assert.Equal("JL", EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.BlockReference)().Single(Function(b) b.Position.X = 2050).Layer)
        Assert.Equal("JT", EdTextAt("JS9").Layer)
        EdPress(PointSettings, "复制当前ToolStripMenuItem")
        CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, AutoCAD.AcadApplication).ActiveDocument.ActiveLayer = CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, AutoCAD.AcadApplication).ActiveDocument.Layers.Item("0")
        ' With layer 0 made current through COM and the grid cleared, 新增 refuses and asks for a
        ' pipe layer.
        EdPress(PointSettings, "ToolStripButton4")
        Assert.Contains("[MsgBox] 请选择管线图层!", EdPress(PointSettings, "ToolStripDropDownButton1", ""))
    End Sub

    <Fact>
    Public Sub CopyOfADrainLineTakesBothPickedEndsAndIsLabelledWithItsSize()
        Dim db = EdPaletteProject()
        EdPress(PointSettings, "复制当前ToolStripMenuItem")
        Run("_sxcx ", EdLineFrom(2000, 1040))
        EdPress(PointSettings, "ToolStripDropDownButton1")
        Assert.True(PointSettings.add)
        ClickStatus = "起点Y"
        Run("", "2000,1060")
        ClickStatus = "终点Y"
        Run("", "2000,1090")
        ' Each pick maps its drawing X to survey Y and its drawing Y to survey X, so 2000,1060
        ' sets start X 1060 and start Y 2000.
        Assert.Equal({1060.0, 2000.0, 1090.0, 2000.0}, {EdGrid().起点X, EdGrid().起点Y, EdGrid().终点X, EdGrid().终点Y})
        EdPress(PointSettings, "ToolStripButton2")
        Assert.Contains("YS,1060,2000,1090,2000,200", EdRows(db, "select Type,startx,starty,endx,endy,PSize from Line"))
        Assert.Equal("YL", EdEnts().First(Function(e) EdDesc(e) = "2000,1060-2000,1090").Layer)
        Assert.Equal("YT", EdTextAt("200").Layer)
        ' Drawn straight up, the line's size label sits beside its midpoint.
        Assert.Contains(EdEnts().OfType(Of Autodesk.AutoCAD.DatabaseServices.DBText)(), Function(t) t.TextString = "200" AndAlso Math.Abs(t.Position.X - 1999.7) < 0.001 AndAlso Math.Abs(t.Position.Y - 1075) < 0.001)
        ' A second save moves the line the first one drew, not the drain line it was copied from.
        EdGrid().终点X = 1100
        EdPress(PointSettings, "ToolStripButton2")
        Assert.Contains(EdEnts(), Function(e) EdDesc(e) = "2000,1060-2000,1100")
        Assert.Contains(EdEnts(), Function(e) EdDesc(e) = "2000,1040-2030,1040")
        ' Both rows of the copy have an empty qdh. The second save changed each row in its own
        ' direction, so '+' runs 1060→1100 and '-' runs 1100→1060.
        Assert.Equal({"+,1060,1100", "-,1100,1060"}, EdRows(db, "select FlowDir,startx,endx from Line where Type='YS' and qdh='' order by ID"))
        ' A water line copied the same way (no point numbers, like the drain copy): the second save edits each new row in its own direction.
        Run("_sxcx ", EdLineFrom(2000, 1000))
        EdPress(PointSettings, "ToolStripDropDownButton1")
        ClickStatus = "起点Y"
        Run("", "2060,1060")
        ClickStatus = "终点Y"
        Run("", "2060,1090")
        EdPress(PointSettings, "ToolStripButton2")
        EdGrid().终点X = 1100
        EdPress(PointSettings, "ToolStripButton2")
        ' The water copy must give the same pair of rows as the drain copy, with the end moved by
        ' the second save.
        Assert.Equal({"+,1060,1100", "-,1100,1060"}, EdRows(db, "select FlowDir,startx,endx from Line where Type='JS' and qdh='' order by ID"))
    End Sub

    <Fact>
    Public Sub DeleteClearAndZoomActOnTheQueriedFeature()
        Dim db = EdPaletteProject()
        Run("_sxcx ", EdBlockAt(2030, 1020))
        ' ToolStripButton3 deletes JS3's row and its GS_YLK block at 2030,1020.
        EdPress(PointSettings, "ToolStripButton3")
        Assert.Empty(EdRows(db, "select DH from Point where DH='JS3'"))
        Assert.DoesNotContain(EdEnts(), Function(e) EdDesc(e) = "GS_YLK@2030,1020")
        Run("_sxcx ", EdLineFrom(2000, 1000))
        ' The line runs 2000,1000 to 2030,1000. The zoom window 2010,1010 to 2020,990 is centred
        ' on its midpoint 2015,1000.
        Assert.Contains("[AutoCAD command not rebuilt] ZOOM w 2010,1010 2020,990", EdPress(PointSettings, "ToolStripButton5"))
        EdPress(PointSettings, "ToolStripButton4")
        Assert.Null(EdGrid())
    End Sub

    <Fact>
    Public Sub ConnectionEditorListsSavesAddsAndDeletesDirections()
        Dim db = EdPaletteProject()
        Run("_sxcx ", EdBlockAt(2030, 1000))
        EdPress(PointSettings, "编辑ToolStripMenuItem")
        Dim f = System.Windows.Forms.Application.OpenForms.OfType(Of 连接关系)().Last()
        Dim combo = CType(EdMember(f, "ToolStripComboBox1"), System.Windows.Forms.ToolStripComboBox)
        ' The combo lists JS2's neighbours, and the grid starts on the JS2→JS1 row.
        Assert.Equal({"JS1", "JS3"}, combo.Items.Cast(Of String)().ToArray())
        Dim grid = CType(EdMember(f, "PropertyGrid1"), System.Windows.Forms.PropertyGrid)
        Assert.Equal("JS1", grid.SelectedObject.终点预编点号)
        grid.SelectedObject.材质 = "PVC"
        EdPress(f, "ToolStripButton1")
        Assert.Equal({"JS2,JS1,PVC"}, EdRows(db, "select qdh,zdh,Material from Line where qdh='JS2' and zdh='JS1'"))
        Assert.Equal({""}, EdRows(db, "select ifnull(MDate,'') || ifnull(SDate,'') from Line where qdh='JS2' and zdh='JS1'")) ' no dates were stored: none are made up
        ' ToolStripSplitButton1 starts a new row from JS2. It is saved with the end number JS4 and
        ' end X,Y 1000,2060 entered by the test.
        EdPress(f, "ToolStripSplitButton1")
        grid.SelectedObject.终点预编点号 = "JS4"
        grid.SelectedObject.终点X = 1000
        grid.SelectedObject.终点Y = 2060
        EdPress(f, "ToolStripButton1")
        Assert.Equal({"JS2,JS4,1000,2060"}, EdRows(db, "select qdh,zdh,endx,endy from Line where zdh='JS4'"))
        ' Index 1 is JS3, so ToolStripButton2 deletes the JS2→JS3 row.
        combo.SelectedIndex = 1
        EdPress(f, "ToolStripButton2")
        Assert.Empty(EdRows(db, "select * from Line where qdh='JS2' and zdh='JS3'"))
        Query(db, "update Line set lxjd=1.2 where qdh='JS2' and zdh='JS4'")
        ' Reversing JS2→JS4 writes JS4→JS2 with the ends swapped, and lxjd changes from the 1.2
        ' set just before.
        EdPress(f, "ToolStripButton3")
        Assert.Equal({"JS4,JS2,1000,2060,1000,2030"}, EdRows(db, "select qdh,zdh,startx,starty,endx,endy from Line where qdh='JS4'"))
        Assert.Equal(-1.9416, CDbl(Query(db, "select lxjd from Line where qdh='JS4'").Rows(0)(0)), 6)
        f.Close()
        ' A drain point: its '+' row is labelled 下游, a new 上游 row is saved '-', and the reverses flip both ways.
        Run("_sxcx ", EdBlockAt(2000, 1040))
        EdPress(PointSettings, "编辑ToolStripMenuItem")
        f = System.Windows.Forms.Application.OpenForms.OfType(Of 连接关系)().Last()
        grid = CType(EdMember(f, "PropertyGrid1"), System.Windows.Forms.PropertyGrid)
        ' The drain point's '+' row is labelled 下游. The new row toward YS0 is saved as '-', and
        ' the reverse step then yields both YS0↔YS1 directions with opposite flags.
        Assert.Equal("下游", CType(EdMember(f, "ToolStripLabel4"), System.Windows.Forms.ToolStripLabel).Text)
        EdPress(f, "ToolStripSplitButton1")
        grid.SelectedObject.终点预编点号 = "YS0"
        grid.SelectedObject.终点X = 1040
        grid.SelectedObject.终点Y = 1970
        EdPress(f, "ToolStripButton1")
        EdPress(f, "ToolStripButton3")
        Assert.Equal({"YS0,YS1,+", "YS1,YS0,-", "YS1,YS2,+", "YS2,YS1,-"}, EdRows(db, "select qdh,zdh,FlowDir from Line where Type='YS' order by qdh,zdh"))
        f.Close()
        ' An industrial point's line: a note with an apostrophe is stored as typed.
        Exec(db, "update Point set Type='RL',ZType='GY' where DH='JS2'")
        Exec(db, "update Line set Type='RL',ZType='GY' where 'JS2' in (qdh,zdh)")
        Run("_sxcx ", EdBlockAt(2030, 1000))
        EdPress(PointSettings, "编辑ToolStripMenuItem")
        f = System.Windows.Forms.Application.OpenForms.OfType(Of 连接关系)().Last()
        grid = CType(EdMember(f, "PropertyGrid1"), System.Windows.Forms.PropertyGrid)
        grid.SelectedObject.备注 = "O'Neil"
        EdPress(f, "ToolStripButton1")
        ' The SQL doubles the quote to match O'Neil, so the stored note has exactly one
        ' apostrophe.
        Assert.Equal({"JS2,JS1"}, EdRows(db, "select qdh,zdh from Line where Note='O''Neil'"))
        f.Close()
        ' A drain end point that starts no line: with the grid empty, copying and saving do nothing.
        Exec(db, "delete from Line where qdh='YS2'")
        Run("_sxcx ", EdBlockAt(2030, 1040))
        EdPress(PointSettings, "编辑ToolStripMenuItem")
        f = System.Windows.Forms.Application.OpenForms.OfType(Of 连接关系)().Last()
        ' YS2 starts no line once its row is deleted. Pressing 新增 and 保存 on the empty grid must
        ' not raise an exception.
        Assert.DoesNotContain("[Exception]", EdPress(f, "ToolStripSplitButton1") & EdPress(f, "ToolStripButton1"))
        f.Close()
    End Sub
End Class
