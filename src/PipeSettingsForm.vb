''' <summary>
''' Legend settings (hzlg): the text written beside each drawn segment and the scale whose
''' thousandth sizes the symbols and that text.
''' </summary>
Public Class PipeSettingsForm

    Private Sub PipeSettingsForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LegendHeightTextBox.Text = LegendHeight
        LegendBlockCountComboBox.Text = LegendBlockCount.ToString
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        LegendHeight = LegendHeightTextBox.Text
        LegendBlockCount = CInt(LegendBlockCountComboBox.Text)
    End Sub
End Class
