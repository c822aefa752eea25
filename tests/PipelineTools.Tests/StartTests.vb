''' <summary>
''' Checks the add-in's start-up and its main palette. Start loads the add-in only once, so the
''' menu, the visible palette and the licence message all come from that first load, while _xsgnmb
''' must flip the palette each time it runs and show it again after the palette is closed.
''' </summary>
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
    Public Sub XsgnmbTogglesTheMainPaletteThatClosingHides()
        Start()
        Dim before = MainPalette.Visible
        Run("_xsgnmb ")
        Assert.NotEqual(before, MainPalette.Visible)
        Run("_xsgnmb ")
        Assert.Equal(before, MainPalette.Visible)
        ' Closed, the palette is hidden, and _xsgnmb shows it again.
        If Not before Then Run("_xsgnmb ")
        Run("@close PaletteControl")
        Assert.False(MainPalette.Visible)
        Assert.DoesNotContain("[MsgBox]", Run("_xsgnmb "))
        Assert.True(MainPalette.Visible)
    End Sub
End Class
