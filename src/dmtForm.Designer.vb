<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dmtForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.IsRulerDrawnCheckBox = New System.Windows.Forms.CheckBox()
        Me.IsCrossingEnabledCheckBox = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dm_roadNameTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DmPileNumberTextBox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.DmDrafterTextBox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.DmInkCheckerTextBox = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.DmInspectorTextBox = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.horizontalScaleTextBox = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.verticalScacleTextBox = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.rulerBottomTextBox = New System.Windows.Forms.TextBox()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.IsRulerDrawnCheckBox.AutoSize = True
        Me.IsRulerDrawnCheckBox.Location = New System.Drawing.Point(12, 12)
        Me.IsRulerDrawnCheckBox.Name = "IsRulerDrawnCheckBox"
        Me.IsRulerDrawnCheckBox.Text = "合并一个道路管线"
        Me.IsCrossingEnabledCheckBox.AutoSize = True
        Me.IsCrossingEnabledCheckBox.Location = New System.Drawing.Point(12, 39)
        Me.IsCrossingEnabledCheckBox.Name = "IsCrossingEnabledCheckBox"
        Me.IsCrossingEnabledCheckBox.Text = "横轴从小到大"
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 70)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "所在道路"
        Me.dm_roadNameTextBox.Location = New System.Drawing.Point(110, 66)
        Me.dm_roadNameTextBox.Size = New System.Drawing.Size(160, 21)
        Me.dm_roadNameTextBox.Name = "dm_roadNameTextBox"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 97)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "断面号"
        Me.DmPileNumberTextBox.Location = New System.Drawing.Point(110, 93)
        Me.DmPileNumberTextBox.Size = New System.Drawing.Size(160, 21)
        Me.DmPileNumberTextBox.Name = "DmPileNumberTextBox"
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 124)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "测量员"
        Me.DmDrafterTextBox.Location = New System.Drawing.Point(110, 120)
        Me.DmDrafterTextBox.Size = New System.Drawing.Size(160, 21)
        Me.DmDrafterTextBox.Name = "DmDrafterTextBox"
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 151)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "编图员"
        Me.DmInkCheckerTextBox.Location = New System.Drawing.Point(110, 147)
        Me.DmInkCheckerTextBox.Size = New System.Drawing.Size(160, 21)
        Me.DmInkCheckerTextBox.Name = "DmInkCheckerTextBox"
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 178)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "检查员"
        Me.DmInspectorTextBox.Location = New System.Drawing.Point(110, 174)
        Me.DmInspectorTextBox.Size = New System.Drawing.Size(160, 21)
        Me.DmInspectorTextBox.Name = "DmInspectorTextBox"
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 205)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "水平比例尺 1:"
        Me.horizontalScaleTextBox.Location = New System.Drawing.Point(110, 201)
        Me.horizontalScaleTextBox.Size = New System.Drawing.Size(160, 21)
        Me.horizontalScaleTextBox.Name = "horizontalScaleTextBox"
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 232)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "垂直比例尺 1:"
        Me.verticalScacleTextBox.Location = New System.Drawing.Point(110, 228)
        Me.verticalScacleTextBox.Size = New System.Drawing.Size(160, 21)
        Me.verticalScacleTextBox.Name = "verticalScacleTextBox"
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 259)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "标尺底高(m)"
        Me.rulerBottomTextBox.Location = New System.Drawing.Point(110, 255)
        Me.rulerBottomTextBox.Size = New System.Drawing.Size(160, 21)
        Me.rulerBottomTextBox.Name = "rulerBottomTextBox"
        Me.ButtonOK.Location = New System.Drawing.Point(104, 290)
        Me.ButtonOK.Size = New System.Drawing.Size(80, 25)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Text = "确定"
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonCancel.Location = New System.Drawing.Point(190, 290)
        Me.ButtonCancel.Size = New System.Drawing.Size(80, 25)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Text = "取消"
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AcceptButton = Me.ButtonOK
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(282, 327)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.IsRulerDrawnCheckBox, Me.IsCrossingEnabledCheckBox, Me.Label1, Me.dm_roadNameTextBox,
            Me.Label2, Me.DmPileNumberTextBox, Me.Label3, Me.DmDrafterTextBox, Me.Label4,
            Me.DmInkCheckerTextBox, Me.Label5, Me.DmInspectorTextBox, Me.Label6,
            Me.horizontalScaleTextBox, Me.Label7, Me.verticalScacleTextBox, Me.Label8,
            Me.rulerBottomTextBox, Me.ButtonOK, Me.ButtonCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dmtForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "管线横断面图"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents IsRulerDrawnCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents IsCrossingEnabledCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dm_roadNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents DmPileNumberTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents DmDrafterTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents DmInkCheckerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents DmInspectorTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents horizontalScaleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents verticalScacleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents rulerBottomTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
