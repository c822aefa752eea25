Public Class StartTests
    <Fact>
    Public Sub InitializeBuildsMenuAndPaletteAndReportsNoLicence()
        Start()
        Dim app = CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, AutoCAD.AcadApplication)
        Dim menu = app.MenuBar.Item(app.MenuBar.Count - 1)
        Assert.Equal("KEY管线成图系统", menu.Name)
        Dim labels As New List(Of String)
        For i = 0 To menu.Count - 1
            If menu.Item(i).SubMenu IsNot Nothing Then labels.Add(menu.Item(i).Label)
        Next
        Assert.Equal({"管线项目", "管线成图", "管线检查", "管线编辑", "管线成果", "管线管理", "管线帮助"}, labels.ToArray())
        Assert.True(MainPalette.Visible)
        Assert.Contains("KEY管线成图系统需要授权加密锁开启", StartOutput)
        Assert.Contains("[MsgBox] KEY管线成图系统需要授权加密锁开启", StartOutput)
    End Sub

    <Fact>
    Public Sub XsgnmbTogglesTheMainPalette()
        Start()
        Dim before = MainPalette.Visible
        Run("_xsgnmb ")
        Assert.NotEqual(before, MainPalette.Visible)
        Run("_xsgnmb ")
        Assert.Equal(before, MainPalette.Visible)
    End Sub
End Class
