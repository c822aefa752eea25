''' <summary>
''' Batch drawing edit (txplclck): the folder of drawings, the text file of block names (one per
''' line) that plsck deletes, and the folder both plsck and zshtoybh save the edited drawings
''' into. Each button stores the fields and queues its command.
''' </summary>
Public Class DrawingEditForm

    Private Sub DrawingEditForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TopoMapCatalogTextBox.Text = TopoMapCatalog
        kwjTextBox.Text = kwj
        dxtlcmlTextBox.Text = dxtlcml
    End Sub

    Private Sub Run(ByVal command As String)
        TopoMapCatalog = TopoMapCatalogTextBox.Text
        kwj = kwjTextBox.Text
        dxtlcml = dxtlcmlTextBox.Text
        Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(command, True, False, True)
        Close()
    End Sub

    Private Sub ButtonPlsck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonPlsck.Click
        Run("_plsck ")
    End Sub

    Private Sub ButtonZshtoybh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonZshtoybh.Click
        Run("_zshtoybh ")
    End Sub
End Class
