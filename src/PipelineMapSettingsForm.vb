''' <summary>
''' Mapping settings (ctsz): what gxct reads to draw the network (scale, layer grouping, point
''' and size labels), and the zone code and label mode that point numbers are built from (hzgx,
''' dkxm, pointsx). The "0"/"1" strings are shown as check boxes.
''' </summary>
Public Class PipelineMapSettingsForm

    Private Sub PipelineMapSettingsForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BlockCountComboBox.Text = BlockCount.ToString
        ' gxct tests these two against "0"; the label flags below against "1".
        xjctbzCheckBox.Checked = xjctbz <> "0"
        ybzsdhCheckBox.Checked = ybzsdh <> "0"
        dhdmgcCheckBox.Checked = dhdmgc = "1"
        dhjsdCheckBox.Checked = dhjsd = "1"
        dndmccCheckBox.Checked = dndmcc = "1"
        dmcczlCheckBox.Checked = dmcczl = "1"
        dmccclCheckBox.Checked = dmcccl = "1"
        ZoneCodeTextBox.Text = ZoneCode
        IsLabelModeCheckBox.Checked = IsLabelMode
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        BlockCount = CInt(BlockCountComboBox.Text)
        xjctbz = If(xjctbzCheckBox.Checked, "1", "0")
        ybzsdh = If(ybzsdhCheckBox.Checked, "1", "0")
        dhdmgc = If(dhdmgcCheckBox.Checked, "1", "0")
        dhjsd = If(dhjsdCheckBox.Checked, "1", "0")
        dndmcc = If(dndmccCheckBox.Checked, "1", "0")
        dmcczl = If(dmcczlCheckBox.Checked, "1", "0")
        dmcccl = If(dmccclCheckBox.Checked, "1", "0")
        ZoneCode = ZoneCodeTextBox.Text
        IsLabelMode = IsLabelModeCheckBox.Checked
    End Sub
End Class
