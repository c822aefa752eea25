' Tests of the data checks (管线检查), the check-settings dialog and the check-result window (Errorfrm).
Public Module CheckTestData
    ' A clean JS (water supply) run JS1 - JS2 - JS3 on a diagonal: every check passes it.
    Public Function ChkProject() As String
        Dim db = NewProject()
        ChkPoint(db, "JS1", 1000, 2000, "起始点")
        ChkPoint(db, "JS2", 1020, 2020, "直线点")
        ChkPoint(db, "JS3", 1040, 2040, "终止点")
        ChkPipe(db, "JS1", "JS2")
        ChkPipe(db, "JS2", "JS3")
        Return db
    End Function

    Public Sub ChkPoint(db As String, dh As String, x As Double, y As Double, feature As String)
        Exec(db, "insert into Point(DH,Exp_No,Pxdh,Type,ZType,X,Y,High,Feature,Address,PointPosition,Belong,SUnit,status,DataSource) values(?,?,?,'JS','GS',?,?,10,?,'中山路','人行道','无','无','新建','探测')", dh, dh, dh, x, y, feature)
    End Sub

    ' A pipe as the add-in stores it: the '+' row a -> b and the '-' row b -> a, coordinates from the points.
    Public Sub ChkPipe(db As String, a As String, b As String)
        For Each r In {({a, b, "+"}), ({b, a, "-"})}
            Exec(db, "insert into Line(qdh,zdh,Gxbh,Pxdh,Type,ZType,startx,starty,endx,endy,startbottom,endbottom,PSize,Material,EmBed,Belong,SUnit,status,DataSource,MDate,SDate,FlowDir,PipeLength) " &
                 "select ?,?,?,?,'JS','GS',p.X,p.Y,q.X,q.Y,9,9,'DN100','PE','直埋','无','无','新建','探测','2020-1-1','2020-1-1',?,30 from Point p, Point q where p.DH=? and q.DH=?",
                 r(0), r(1), r(0) & r(1), r(0), r(2), r(0), r(1))
        Next
    End Sub


    Public ReadOnly Property ChkErrorDb As String
        Get
            Return Path.Combine(syspath, "gxsystem", "error.mdb")
        End Get
    End Property

    ' A control of the check-result window Module1.errfrm1.
    Public Function ChkControl(name As String) As System.Windows.Forms.Control
        Return errfrm1.Controls.Find(name, True)(0)
    End Function

    ' The rows listed by the check-result palette on screen.
    Public Function ChkShown() As String()
        Dim palette = System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Last(Function(f) f.Name = "管线检查错误" AndAlso f.Visible)
        Return CType(palette.Controls.Find("ListBox1", True)(0), System.Windows.Forms.ListBox).Items.Cast(Of String)().ToArray()
    End Function

    ' Where the drawing holds texts that read text.
    Public Function ChkTexts(text As String) As Autodesk.AutoCAD.Geometry.Point3d()
        Dim db = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase
        Using tr = db.TransactionManager.StartTransaction()
            Dim bt = CType(tr.GetObject(db.BlockTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockTable)
            Dim ms = CType(tr.GetObject(bt(Autodesk.AutoCAD.DatabaseServices.BlockTableRecord.ModelSpace), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
            Return ms.Cast(Of Autodesk.AutoCAD.DatabaseServices.ObjectId)().Select(Function(id) TryCast(tr.GetObject(id, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.DBText)).
                Where(Function(t) t IsNot Nothing AndAlso t.TextString = text AndAlso t.Layer = "ZBCF").Select(Function(t) t.Position).Distinct().ToArray()
        End Using
    End Function

    ' The err rows of one check type as "IID,QDH,ZDH,STRERR", in IID order.
    Public Function ChkFindings(errtype As String) As String()
        Dim t = Query(ChkErrorDb, "select Errtype,IID,QDH,ZDH,STRERR from err order by IID")
        Return t.Rows.Cast(Of System.Data.DataRow)().Where(Function(r) r(0).ToString() = errtype).Select(Function(r) String.Join(",", r.ItemArray.Skip(1))).ToArray()
    End Function
End Module

Public Class CheckTests
    ' Each check on a clean project with known faults of its kind: exactly those err rows, log lines and window rows.
    <Theory>
    <InlineData("sjcfjc", "重复数据", "重复数据检查", "update Line set Gxbh='JS1JS2' where qdh='JS2' and zdh='JS3';insert into Point(DH,Pxdh,Type,X,Y) values('JS3','JS3','JS',1060,2060);insert into ZB(DH,X,Y,H) values('K1',3000,4000,5),('K1',null,null,null)",
        "001,JS2 -> JS3,,管线记录重复数据|002,JS3,,管线点记录重复数据|003,K1,,4000,3000,5|004,K1,,0,0,0")>
    <InlineData("wfjljc", "往返记录", "往返记录检查", "delete from Line where qdh='JS3'", "001,JS2,JS3,少往返记录")>
    <InlineData("dljljc", "记录对流", "记录对流检查", "update Line set FlowDir='+' where qdh='JS3'", "001,JS2,JS3,往返记录对流|002,JS3,JS2,往返记录对流")>
    <InlineData("psdljc", "排水倒流", "排水倒流检查", "update Line set Type='YS' where qdh in ('JS2','JS3');update Line set endbottom=9.5 where qdh='JS2' and zdh='JS3';update Line set endbottom=null where qdh='JS1'",
        "001,JS2,JS3,排水倒流 9.00->9.50倒流0.50m")>
    <InlineData("gxdjjjc", "管线点间距", "管线点间距检查", "update Line set PipeLength=80.04 where Gxbh in ('JS1JS2','JS2JS1')", "001,JS1,JS2,长度80.0m管线点间距超长")>
    <InlineData("dtzfxsjc", "点特征方向数", "点特征和方向数检查", "update Point set Feature='三通' where DH='JS2';update Point set Feature='井边点' where DH='JS3'",
        "001,JS2,,三通 2个方向，点特征与方向数不符|002,JS3,,井边点 1个方向，点特征与方向数不符")>
    <InlineData("wfjlyzxjc", "往返记录一致性", "往返记录一致性检查", "update Line set PSize='DN200',CabNum=2 where qdh='JS2' and zdh='JS3'",
        "001,JS2,JS3,断面尺寸往返不一致|002,JS2,JS3,电缆根数往返不一致|003,JS3,JS2,断面尺寸往返不一致|004,JS3,JS2,电缆根数往返不一致")>
    <InlineData("tdwdhjc", "同点位点号", "同点位点号检查", "insert into Point(DH,Pxdh,Type,X,Y) values('JS4','JS4','JS',1040,2040),('JS5','JS5','JS',0,0),('JS6','JS6','JS',0,0)",
        "001,JS3,JS4,同点位点号|002,JS4,JS3,同点位点号")>
    <InlineData("sjwzxjc", "数据完整性", "管线完整性检查", "update Point set Address=null where DH='JS2';update Line set Material='' where qdh='JS1'",
        "001,JS2,,没有道路名称|002,JS1,JS2,没有管线材料")>
    <InlineData("sjgfxjc", "数据规范性", "管线规范性检查", "update Point set WellShape='三角形' where DH='JS1';update Line set EmBed='埋地' where qdh='JS1'",
        "001,JS1,JS2,管线埋设方式不规范：埋地|002,JS1,,井盖形状不规范：三角形")>
    <InlineData("sjhlxjc", "数据合理性", "", "update Line set status='废弃' where qdh='JS1';update Point set DataSource='5' where DH='JS2'",
        "001,JS1,JS2,使用状态错误:废弃|002,JS2,,数据来源错误:5")>
    <InlineData("dtzjjjc", "点特征与夹角问题", "点特征夹角检查", "update Point set Feature='拐点' where DH='JS2';update Point set Feature='直线点' where DH='JS3';insert into Line(qdh,zdh,FlowDir,startx,starty,endx,endy) values('JS3','JS4','+',1040,2040,1060,2040);" &
        "insert into Point(DH,Feature,X,Y) values('JS5','直线点',2000,3000),('JS6','直线点',3000,3000);insert into Line(qdh,zdh,FlowDir,startx,starty,endx,endy) values('JS5','K1','+',2000,3000,2000,3020),('K2','JS5','+',2000,2980,2000,3000),('JS6','K3','+',3000,3000,3020,3000),('K4','JS6','+',2980,3000,3000,3000);" &
        "insert into Point(DH,Feature) values('JS7','直线点');insert into Line(qdh,zdh,FlowDir) values('JS7','K5','+'),('K6','JS7','+')",
        "001,JS2,,夹角(3.142弧度/180.00度)，点特征应改为直线点|002,JS3,,夹角(2.356弧度/135.00度)，点特征不应为直线点")>
    Public Sub CheckReportsExactlyItsFaults(cmd As String, errtype As String, logName As String, faults As String, expected As String)
        Dim db = ChkProject()
        Exec(db, faults)
        Run("_" & cmd & " ", "")
        Dim printed = Run("_" & cmd & " ", "")
        Dim rows = expected.Split("|"c)
        Assert.Equal(rows, ChkFindings(errtype))
        Assert.Equal(rows, ChkShown())
        If cmd <> "sjhlxjc" Then Assert.Contains(If(cmd = "dtzjjjc", "[MsgBox] 检查完毕", "管线检查完成!"), printed)
        If logName = "" Then Return
        ' The last block of the log, between its two time lines: one numbered line per finding.
        Dim log = File.ReadAllLines(Path.Combine(datamulu, logName & ".txt"))
        Dim block = log.Skip(Array.LastIndexOf(log, "") + 2).Take(rows.Length + 1).ToArray()
        Assert.Equal(rows.Length, Array.FindIndex(block, Function(l) l.StartsWith("****")))
        For i = 0 To rows.Length - 1
            Assert.StartsWith((i + 1) & " 点号 " & rows(i).Split(","c)(1), block(i))
        Next
        ' Without the data folder the log is not written, and the check still stores its findings.
        datamulu = Path.Combine(datamulu, "missing")
        Assert.DoesNotContain("[Exception]", Run("_" & cmd & " ", ""))
        Assert.Equal(rows, ChkFindings(errtype))
    End Sub

    ' sjgfxjc clears its voltage findings (电压规范性) before a rerun, as it does its other findings.
    <Fact>
    Public Sub SjgfxjcRerunKeepsOneVoltageFinding()
        Dim db = ChkProject()
        Exec(db, "insert into Line(qdh,zdh,ZType,Voltage) values('JS3','JS4','DL','10KV')")
        Run("_sjgfxjc ", "")
        Run("_sjgfxjc ", "")
        Assert.Equal({"001,JS3,JS4, 管线电压不规范：10KV"}, ChkFindings("电压规范性"))
    End Sub

    ' The imports stamp every row with the default survey unit code (LastPRJInfo's T004): sjhlxjc knows it.
    <Fact>
    Public Sub SjhlxjcAcceptsTheDefaultSurveyUnit()
        Dim db = ChkProject()
        Exec(db, "update Line set SUnit='T004';update Point set SUnit='T004'")
        Run("_sjhlxjc ", "")
        Assert.Empty(ChkFindings("数据合理性"))
    End Sub

    ' A point number stored twice in ZB gets a C_TGKZD block and a "<dh>_重号" text where each of its rows lies;
    ' a row with no coordinates is marked at 0,0,0, not at the previous row's place; a row without H at its X and Y.
    <Fact>
    Public Sub SjcfjcMarksEachDuplicateControlPoint()
        Dim db = ChkProject()
        Exec(db, "insert into ZB(DH,X,Y,H) values('K7',3000,4000,5),('K7',null,null,null),('K7',6000,7000,null),('K8',1,2,3)")
        Run("_sjcfjc ")
        Assert.Equal({New Autodesk.AutoCAD.Geometry.Point3d(4000, 3000, 5), New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0), New Autodesk.AutoCAD.Geometry.Point3d(7000, 6000, 0)}, ChkTexts("K7_重号"))
        Assert.Equal({"001,K7,,4000,3000,5", "002,K7,,0,0,0", "003,K7,,7000,6000,0"}, ChkFindings("重复数据"))
        Assert.Empty(ChkTexts("K8_重号"))
    End Sub

    ' gxzhxjc clears err (qcsycwb), runs every check through the command queue and shows all findings in ID order;
    ' a clean project gives none.
    <Fact>
    Public Sub GxzhxjcRunsAllChecksAndShowsAllFindings()
        Dim db = ChkProject()
        Exec(ChkErrorDb, "insert into err(Errtype,IID,QDH) values('往返记录','009','OLD')")
        Dim printed = Run("_gxzhxjc ", "")
        Assert.Equal(0L, Query(ChkErrorDb, "select count(*) from err").Rows(0)(0))
        Assert.Empty(ChkShown())
        Assert.Contains("Command: sjzhxjc", printed)
        Exec(db, "update Point set Feature='三通' where DH='JS2';delete from Line where qdh='JS3'")
        Run("_gxzhxjc ", "")
        Assert.Equal({"001,JS2,JS3,少往返记录", "001,JS2,,三通 2个方向，点特征与方向数不符", "002,JS3,,终止点 0个方向，点特征与方向数不符",
                      "001,JS2,,夹角(3.142弧度/180.00度)，点特征应改为直线点"}, ChkShown())
        Assert.Equal("N", ComprehensiveCheckFlag)
        Assert.Equal("管线综合性检查", ChkControl("ComboBox1").Text)
    End Sub

    ' jcsz: Cancel keeps the limits, OK sets the ones psdljc and gxdjjjc put in their queries.
    <Fact>
    Public Sub JcszSetsTheLimitsOfPsdljcAndGxdjjjc()
        Dim db = ChkProject()
        Exec(db, "update Line set Type='YS',endbottom=9.5,PipeLength=80 where qdh='JS2' and zdh='JS3'")
        Try
            Run("_jcsz ", "PipeSlopeLimitTextBox=0.6", "PipeLengthToleranceTextBox=100", "Cancel")
            Assert.Equal(0.3, PipeSlopeLimit)
            Run("_jcsz ", "PipeSlopeLimitTextBox=0.6", "PipeLengthToleranceTextBox=100", "OK")
            Run("_psdljc _gxdjjjc ")
            Assert.Empty(ChkFindings("排水倒流"))
            Assert.Empty(ChkFindings("管线点间距"))
        Finally
            PipeSlopeLimit = 0.3
            PipeLengthTolerance = 75
        End Try
    End Sub

    ' jcck shows and hides the palette that the checks refresh (Module1.errfrm1); a palette it makes anew
    ' lists what err holds now.
    <Fact>
    Public Sub JcckTogglesThePaletteTheChecksRefresh()
        Dim db = ChkProject()
        Exec(db, "delete from Line where qdh='JS3'")
        Run("_wfjljc ")
        SecondPalette.Visible = False
        SecondPalette = Nothing
        Run("_qcsycwb _jcck ")
        Assert.Empty(ChkShown())
        Assert.True(SecondPalette.Visible)
        Run("_wfjljc ")
        Assert.Equal({"001,JS2,JS3,少往返记录"}, ChkShown())
        Run("_jcck ")
        Assert.False(SecondPalette.Visible)
    End Sub

    ' Errorfrm: choosing a check type lists its findings, a double-click zooms to the point, the button opens the
    ' check's log (Notepad is missing here), the context menu's 删除 deletes the finding from err.
    <Fact>
    Public Sub ErrorfrmListsZoomsOpensTheLogAndDeletes()
        Dim db = ChkProject()
        Exec(db, "delete from Line where qdh='JS3';update Point set Feature='三通' where DH='JS2'")
        Run("_wfjljc _dtzfxsjc ", "")
        Run("@set Errorfrm/ComboBox1=往返记录检查")
        Assert.Equal({"001,JS2,JS3,少往返记录"}, ChkShown())
        Assert.Contains("[MsgBox] File not found.", Run("@click Errorfrm/Button1", ""))
        Assert.Contains("1 点号 JS2 -> JS3 少往返记录", File.ReadAllText(Path.Combine(datamulu, "往返记录检查.txt")))
        Run("@set Errorfrm/ComboBox1=点特征和方向数检查")
        Assert.Contains("ZOOM w 2010,1010 2030,1030", Run("@dblclick Errorfrm/ListBox1=" & ChkShown()(0)))
        Run("@rclick Errorfrm/ListBox1=" & ChkShown()(1))
        Run("@click Errorfrm/删除")
        Assert.Equal({"001,JS2,,三通 2个方向，点特征与方向数不符"}, ChkFindings("点特征方向数"))
        Assert.Equal({"001,JS2,,三通 2个方向，点特征与方向数不符"}, ChkShown())
        ' A finding whose STRERR holds commas (sjcfjc's coordinates) leaves err too.
        Exec(db, "insert into ZB(DH,X,Y,H) values('K1',3000,4000,5),('K1',null,null,null)")
        Run("_sjcfjc ", "")
        Run("@set Errorfrm/ComboBox1=重复数据检查")
        Run("@rclick Errorfrm/ListBox1=" & ChkShown()(0))
        Run("@click Errorfrm/删除")
        Assert.Equal({"002,K1,,0,0,0"}, ChkFindings("重复数据"))
        Assert.Equal({"002,K1,,0,0,0"}, ChkShown())
    End Sub

    ' With no project open the checks and gxzhxjc say so and run nothing.
    <Fact>
    Public Sub ChecksNeedAnOpenProject()
        Start()
        SurveyDbPath = ""
        Dim printed = Run("_gxzhxjc ", "")
        Assert.Contains("[MsgBox] 没有连接数据库!", printed)
        Assert.DoesNotContain("qcsycwb", printed)
        Assert.Contains("[MsgBox] 没有连接数据库!", Run("_tdwdhjc ", ""))
    End Sub
End Class
