''' <summary>
''' Check settings (jcsz): the limits that psdljc (drainage backflow, metres of rise from start
''' bottom to end bottom) and gxdjjjc (longest allowed segment, metres) put into their queries.
''' </summary>
Public Class CheckSettingsForm

    Private Sub CheckSettingsForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PipeSlopeLimitTextBox.Text = PipeSlopeLimit.ToString
        PipeLengthToleranceTextBox.Text = PipeLengthTolerance.ToString
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        PipeSlopeLimit = CDbl(PipeSlopeLimitTextBox.Text)
        PipeLengthTolerance = CDbl(PipeLengthToleranceTextBox.Text)
    End Sub
End Class
