''' <summary>
''' Result-table settings (cgb): which tables cgb exports and the texts the exports read by
''' position from args (total table) and args1 (per-sheet tables): 0 output (args: the total
''' workbook, replaced by cgb with SummaryExportPath; args1: the per-sheet folder cgblj),
''' 1 project database, 2 survey area, 3 survey date, 4 tabulator, 5 proofreader, 6 checker,
''' 7 project leader, 8 project title of the cover and responsibility sheets, 9 and 10 the cover
''' lines below the sheet range (rows 7 and 9; the sign-off sheet repeats them).
''' </summary>
Public Class cgsz

    Private Function Boxes() As System.Windows.Forms.TextBox()
        Return {AreaTextBox, SurveyDateTextBox, TabulatorTextBox, ProofreaderTextBox, CheckerTextBox,
            LeaderTextBox, TitleTextBox, CoverLine1TextBox, CoverLine2TextBox}
    End Function

    Private Sub cgsz_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        zcgbCheckBox.Checked = zcgb = "1"
        fcgbCheckBox.Checked = fcgb = "1"
        xccgbCheckBox.Checked = xccgb = "1"
        ' cgb tests xcdlcgb against "0" (34 type sheets); anything else gives the 7 group sheets.
        xcdlcgbCheckBox.Checked = xcdlcgb <> "0"
        fswjgCGBCheckBox.Checked = fswjgCGB
        cgbljTextBox.Text = cgblj
        Dim a As Object() = TryCast(args, Object())
        If a IsNot Nothing Then
            For i As Integer = 0 To 8
                Boxes()(i).Text = a(i + 2).ToString
            Next
        End If
    End Sub

    Private Sub Save()
        zcgb = If(zcgbCheckBox.Checked, "1", "0")
        fcgb = If(fcgbCheckBox.Checked, "1", "0")
        xccgb = If(xccgbCheckBox.Checked, "1", "0")
        xcdlcgb = If(xcdlcgbCheckBox.Checked, "1", "0")
        fswjgCGB = fswjgCGBCheckBox.Checked
        cgblj = cgbljTextBox.Text
        Dim a(10), a1(10) As Object
        a(0) = SummaryExportPath
        a1(0) = cgblj
        a(1) = "" & SurveyDbPath
        a1(1) = a(1)
        For i As Integer = 0 To 8
            a(i + 2) = Boxes()(i).Text
            a1(i + 2) = a(i + 2)
        Next
        args = a
        args1 = a1
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Save()
    End Sub

    ''' <summary>
    ''' The "other" summary workbook: cgb exports it when the dialog closes with a result other
    ''' than OK and OtherSummaryFlag is "1".
    ''' </summary>
    Private Sub ButtonOther_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOther.Click
        Save()
        OtherSummaryFlag = "1"
        DialogResult = System.Windows.Forms.DialogResult.Yes
    End Sub
End Class
