Public Class StartTests
    <Fact>
    Public Sub InitializeInsertsTheMenuShowsThePaletteAndReportsNoLicence()
        Start()
        Dim app = CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, AutoCAD.AcadApplication)
        Assert.Equal(1, app.MenuBar.Count)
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
