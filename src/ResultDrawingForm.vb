''' <summary>
''' Combined result drawings (zscgtck): the folder of topographic base maps, the folder of
''' pipeline sheet drawings of the same names, and the output folder that zscgt reads. The
''' button stores them and queues zscgt.
''' </summary>
Public Class ResultDrawingForm

    Private Sub ResultDrawingForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dxmuluTextBox.Text = dxmulu
        gxmuluTextBox.Text = gxmulu
        cgtmuluTextBox.Text = cgtmulu
    End Sub

    Private Sub ButtonZscgt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonZscgt.Click
        dxmulu = dxmuluTextBox.Text
        gxmulu = gxmuluTextBox.Text
        cgtmulu = cgtmuluTextBox.Text
        Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.SendStringToExecute("_zscgt ", True, False, True)
        Close()
    End Sub
End Class
