' Tests of the project, licence and help commands (xjxm, dkxm, gxzc, xtzc, xmsz, hbxm, ctsz, aboutme) and the test commands (hello, ABY, ABY1).
Public Class ProjectTests
    ''' <summary>
    ''' The refusal text every licence-gated command here is expected to show; Run's output marks a
    ''' message box by putting "[MsgBox] " before its text.
    ''' </summary>
    Private Const Refusal As String = "KEY管线成图系统需要授权加密锁开启"

    ''' <summary>
    ''' Saves the active drawing to a fresh temporary file and returns its text, so drawing content
    ''' can be searched as text; each call writes a new file, so two snapshots can be compared.
    ''' </summary>
    Private Shared Function Drawing() As String
        Dim f = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".dwg")
        Run("SAVEAS " & f)
        Return File.ReadAllText(f)
    End Function

    <Fact>
    Public Sub XjxmAndDkxmRefuseWithoutLicence()
        ' NewProject's path is the expected SurveyDbPath afterwards, so a refused command must
        ' leave the open project unchanged.
        Dim db = NewProject()
        For Each cmd In {"_xjxm ", "_dkxm "}
            ' The empty answer and the .mdb path would feed a file dialog; the DoesNotContain
            ' check shows the refusal comes before any dialog opens.
            Dim out = Run(cmd, "", "/tmp/never.mdb")
            Assert.Contains("[MsgBox] " & Refusal, out)
            Assert.DoesNotContain("[FileDialog]", out)
            Assert.Equal(db, SurveyDbPath)
        Next
    End Sub

    <Fact>
    Public Sub GxzcReportsTheMissingDongle()
        Dim out = Run("_gxzc ", "")
        Assert.Contains("[MsgBox] " & Refusal, out)
        Assert.False(IsMainline)
    End Sub

    <Fact>
    Public Sub XtzcStoresAWrongCodeAndTheCheckStaysRefused()
        Try
            ' The code is typed into TextBox2 and Button1 is pressed; it is stored as "zch" under
            ' RegistryPath2 even though it does not unlock xjxm.
            Run("_xtzc ", "TextBox2=1234-5678-9012-3456", "Button1")
            Dim key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegistryPath2)
            Assert.Equal("1234-5678-9012-3456", key.GetValue("zch"))
            Assert.Contains("[MsgBox] " & Refusal, Run("_xjxm ", ""))
        Finally
            ' With throwOnMissingSubKey False, a key that was never created raises no error, and
            ' later tests start with no stored registration.
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(RegistryPath, False)
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(RegistryPath2, False)
        End Try
    End Sub

    ' The settings go to the project's ProjectInfo and to LastPRJInfo, which xjxm fills the next project from.
    <Fact>
    Public Sub XmszSavesTheProjectSettings()
        Dim db = NewProject()
        ' xmsz writes LastPRJInfo into the shared reference database, so a copy is kept and put
        ' back with overwrite in Finally.
        Dim reference = Path.Combine(syspath, "gxsystem", "GXSJBZK_SZ.mdb"), kept = Path.Combine(datamulu, "kept.mdb")
        File.Copy(reference, kept)
        ' xmsz changes the ProjectName and sunit globals, so they are saved here and restored
        ' afterwards.
        Dim name = ProjectName, unit = sunit
        Try
            Run("_xmsz ")
            ' An empty StartDateTextBox is stored as NULL, which the checks on both tables
            ' confirm.
            For Each v In {"Prj_NoTextBox=2020A001", "ProjectNameTextBox=南山管线普查", "AreaTextBox=南山区", "JSUnitTextBox=J001", "TCUnitTextBox=T009", "StartDateTextBox="}
                Run("@set xmsz/" & v)
            Next
            Run("@click xmsz/ButtonOK")
            Assert.Equal("2020A001", ProjectCode)
            Dim row = Query(db, "select Prj_No, Area, StartDate from ProjectInfo").Rows(0)
            Assert.Equal("2020A001", row("Prj_No"))
            Assert.Equal("南山区", row("Area"))
            Assert.True(IsDBNull(row("StartDate")))
            Dim last = Query(reference, "select Prj_No, Prj_Name, Area, jsdwDM, dwmcDM, TCUnit, StartDate from LastPRJInfo").Rows(0)
            ' The last two expected values are dwmcDM and TCUnit, which both take TCUnitTextBox's
            ' T009; Take(6) leaves StartDate for its own null check.
            Assert.Equal({"2020A001", "南山管线普查", "南山区", "J001", "T009", "T009"}, last.ItemArray.Take(6).Select(Function(v) v.ToString()).ToArray())
            Assert.True(IsDBNull(last("StartDate")))
            ' With no project open the boxes show LastPRJInfo, not the built-in globals, so OK keeps it.
            SurveyDbPath = ""
            ' A different ProjectCode: if the boxes took it, LastPRJInfo's Prj_No would change
            ' from 2020A001.
            ProjectCode = "2016B00801"
            Run("_xmsz ")
            Run("@click xmsz/ButtonOK")
            Assert.Equal({"2020A001", "南山管线普查", "南山区", "J001", "T009", "T009"}, Query(reference, "select Prj_No, Prj_Name, Area, jsdwDM, dwmcDM, TCUnit from LastPRJInfo").Rows(0).ItemArray.Select(Function(v) v.ToString()).ToArray())
        Finally
            File.Copy(kept, reference, True)
            SurveyDbPath = db
            ProjectName = name
            sunit = unit
        End Try
    End Sub

    <Fact>
    Public Sub HbxmAppendsThePointsAndLinesOfOtherProjects()
        Dim other1 = NewProject(), other2 = NewProject()
        ' other1 gives two points and one line and other2 one point, so the fresh project should
        ' end with 3 points and the JS1 line.
        Query(other1, "insert into Point (Exp_No, DH, Type) values ('JS1', 'JS1', 'JS'), ('JS2', 'JS2', 'JS')")
        Query(other1, "insert into Line (qdh, zdh, Type, FlowDir) values ('JS1', 'JS2', 'JS', '+')")
        Query(other2, "insert into Point (Exp_No, DH, Type) values ('YS1', 'YS1', 'YS')")
        Dim db = NewProject()
        ' Both source projects are given in one answer as quoted paths separated by a space.
        Dim out = Run("_hbxm ", """" & other1 & """ """ & other2 & """", "")
        Assert.Contains("[MsgBox] 导入完毕", out)
        Assert.Equal(3L, Query(db, "select count(*) from Point").Rows(0)(0))
        Assert.Equal("JS1", Query(db, "select qdh from Line").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub HbxmNeedsAnOpenProject()
        SurveyDbPath = ""
        Assert.Contains("[MsgBox] 没有连接数据库!", Run("_hbxm ", ""))
    End Sub

    <Fact>
    Public Sub CtszSetsTheMappingSettings()
        ' A ticked xjctbzCheckBox is stored as the string "1" and the combo text as the integer
        ' 1000; unticking gives "0".
        Run("_ctsz ", "xjctbzCheckBox=True", "BlockCountComboBox=1000", "OK")
        Assert.Equal("1", xjctbz)
        Assert.Equal(1000, BlockCount)
        Run("_ctsz ", "xjctbzCheckBox=False", "BlockCountComboBox=500", "OK")
        Assert.Equal("0", xjctbz)
    End Sub

    <Fact>
    Public Sub AboutmeShowsTheSystemAndItsVersion()
        Dim shown As String = Nothing
        ' The handler reads Label2 from the shown form and sets DialogResult OK, so the modal
        ' dialog closes without a user.
        Host.DialogHandler = Function(f)
                                 shown = f.Controls.Find("Label2", True)(0).Text
                                 f.DialogResult = System.Windows.Forms.DialogResult.OK
                                 Return True
                             End Function
        Try
            Run("_aboutme ")
        Finally
            ' Reset in Finally so other tests do not inherit this handler.
            Host.DialogHandler = Nothing
        End Try
        Assert.Equal("EvlaVo_CAD_V1.0.0.0_2016", shown)
    End Sub

    <Fact>
    Public Sub HelloAndAbyDrawTheirTextsAndBlock()
        Run("_hello ")
        Run("_ABY ")
        Dim dxf = Drawing()
        ' Carriage returns are removed and a line feed is put on each side, so "aaa" must be a
        ' whole line of the saved text, not part of a longer value.
        Assert.Contains(vbLf & "aaa" & vbLf, dxf.Replace(vbCr, ""))
        Assert.Contains("100∅", dxf)
        Assert.Contains(vbLf & "111" & vbLf, dxf.Replace(vbCr, ""))
        Assert.Contains(vbLf & "rmnum" & vbLf, dxf.Replace(vbCr, ""))
        ' A second ABY finds its block and defines no second "rmnum".
        Run("_ABY ")
        ' Equal split counts mean the number of "rmnum" occurrences did not grow with the second
        ' ABY.
        Assert.Equal(Split(dxf, "rmnum").Length, Split(Drawing(), "rmnum").Length)
    End Sub

    <Fact>
    Public Sub Aby1ReportsItsMissingTestDrawing()
        Assert.Contains("[MsgBox] eFileNotFound", Run("_ABY1 ", ""))
    End Sub
End Class
