''' <summary>
''' Cross-section settings (hzdmt): the two switches the command requires before it draws, the
''' title texts (road, section number, surveyor, draughtsman, checker), the horizontal and
''' vertical scales and the elevation at the foot of the ruler.
''' </summary>
Public Class dmtForm

    Private Sub dmtForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        IsRulerDrawnCheckBox.Checked = IsRulerDrawn
        IsCrossingEnabledCheckBox.Checked = IsCrossingEnabled
        dm_roadNameTextBox.Text = dm_roadName
        DmPileNumberTextBox.Text = DmPileNumber
        DmDrafterTextBox.Text = DmDrafter
        DmInkCheckerTextBox.Text = DmInkChecker
        DmInspectorTextBox.Text = DmInspector
        horizontalScaleTextBox.Text = horizontalScale.ToString
        verticalScacleTextBox.Text = verticalScacle.ToString
        rulerBottomTextBox.Text = rulerBottom.ToString
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        IsRulerDrawn = IsRulerDrawnCheckBox.Checked
        IsCrossingEnabled = IsCrossingEnabledCheckBox.Checked
        dm_roadName = dm_roadNameTextBox.Text
        DmPileNumber = DmPileNumberTextBox.Text
        DmDrafter = DmDrafterTextBox.Text
        DmInkChecker = DmInkCheckerTextBox.Text
        DmInspector = DmInspectorTextBox.Text
        horizontalScale = CDbl(horizontalScaleTextBox.Text)
        verticalScacle = CDbl(verticalScacleTextBox.Text)
        rulerBottom = CDbl(rulerBottomTextBox.Text)
    End Sub
End Class
