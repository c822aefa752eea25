''' <summary>
''' Editing settings (bjsz): the folder of 1:1000 topographic sheets that crdxt and plcrdxt
''' insert, whether hzzbthwg labels its grid with running numbers (tfhsx "1") instead of
''' coordinates, and the text file gxtkzbdt appends frame extents to.
''' </summary>
Public Class SettingsForm

    Private Sub SettingsForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TopoMapFolderTextBox.Text = TopoMapFolder
        tfhsxCheckBox.Checked = tfhsx = "1"
        txtwjTextBox.Text = txtwj
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        TopoMapFolder = TopoMapFolderTextBox.Text
        tfhsx = If(tfhsxCheckBox.Checked, "1", "0")
        txtwj = txtwjTextBox.Text
    End Sub
End Class
