''' <summary>
''' Free sheets (gxzyff): the sheet list file (one "number,x1,y1,x2,y2" line per sheet) and the
''' folder of sheet drawings that gxzyff1 writes and gxzyff2 finishes. Each button stores the
''' fields and queues its command.
''' </summary>
Public Class FreeSheetForm

    Private Sub FreeSheetForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        gxfftxtwjTextBox.Text = gxfftxtwj
        gxfftxtmlTextBox.Text = gxfftxtml
    End Sub

    Private Sub Run(ByVal command As String)
        gxfftxtwj = gxfftxtwjTextBox.Text
        gxfftxtml = gxfftxtmlTextBox.Text
        Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(command, True, False, True)
        Close()
    End Sub

    Private Sub ButtonGxzyff1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonGxzyff1.Click
        Run("_gxzyff1 ")
    End Sub

    Private Sub ButtonGxzyff2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonGxzyff2.Click
        Run("_gxzyff2 ")
    End Sub
End Class
