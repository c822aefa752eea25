''' <summary>
''' Database conversion (sjkzh): the storage file (per-type Point/Line tables) that rktokey
''' reads and the project database it writes. The button stores them and queues rktokey.
''' </summary>
Public Class DatabaseConsolidationForm

    Private Sub DatabaseConsolidationForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        sourcePathTextBox.Text = sourcePath
        savePathTextBox.Text = savePath
    End Sub

    Private Sub ButtonRktokey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonRktokey.Click
        sourcePath = sourcePathTextBox.Text
        savePath = savePathTextBox.Text
        Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.SendStringToExecute("_rktokey ", True, False, True)
        Close()
    End Sub
End Class
