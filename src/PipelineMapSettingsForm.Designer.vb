<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PipelineMapSettingsForm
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BlockCountComboBox = New System.Windows.Forms.ComboBox()
        Me.xjctbzCheckBox = New System.Windows.Forms.CheckBox()
        Me.ybzsdhCheckBox = New System.Windows.Forms.CheckBox()
        Me.dhdmgcCheckBox = New System.Windows.Forms.CheckBox()
        Me.dhjsdCheckBox = New System.Windows.Forms.CheckBox()
        Me.dndmccCheckBox = New System.Windows.Forms.CheckBox()
        Me.dmcczlCheckBox = New System.Windows.Forms.CheckBox()
        Me.dmccclCheckBox = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ZoneCodeTextBox = New System.Windows.Forms.TextBox()
        Me.IsLabelModeCheckBox = New System.Windows.Forms.CheckBox()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "成图比例尺 1:"
        Me.BlockCountComboBox.Location = New System.Drawing.Point(110, 12)
        Me.BlockCountComboBox.Size = New System.Drawing.Size(160, 21)
        Me.BlockCountComboBox.Name = "BlockCountComboBox"
        Me.BlockCountComboBox.Items.AddRange(New Object() {"500", "1000"})
        Me.xjctbzCheckBox.AutoSize = True
        Me.xjctbzCheckBox.Location = New System.Drawing.Point(12, 39)
        Me.xjctbzCheckBox.Name = "xjctbzCheckBox"
        Me.xjctbzCheckBox.Text = "按管线大类分图层"
        Me.ybzsdhCheckBox.AutoSize = True
        Me.ybzsdhCheckBox.Location = New System.Drawing.Point(12, 66)
        Me.ybzsdhCheckBox.Name = "ybzsdhCheckBox"
        Me.ybzsdhCheckBox.Text = "点号优先标注物探点号"
        Me.dhdmgcCheckBox.AutoSize = True
        Me.dhdmgcCheckBox.Location = New System.Drawing.Point(12, 93)
        Me.dhdmgcCheckBox.Name = "dhdmgcCheckBox"
        Me.dhdmgcCheckBox.Text = "点号后标注地面高程"
        Me.dhjsdCheckBox.AutoSize = True
        Me.dhjsdCheckBox.Location = New System.Drawing.Point(12, 120)
        Me.dhjsdCheckBox.Name = "dhjsdCheckBox"
        Me.dhjsdCheckBox.Text = "点号后标注井深"
        Me.dndmccCheckBox.AutoSize = True
        Me.dndmccCheckBox.Location = New System.Drawing.Point(12, 147)
        Me.dndmccCheckBox.Name = "dndmccCheckBox"
        Me.dndmccCheckBox.Text = "管径前加DN"
        Me.dmcczlCheckBox.AutoSize = True
        Me.dmcczlCheckBox.Location = New System.Drawing.Point(12, 174)
        Me.dmcczlCheckBox.Name = "dmcczlCheckBox"
        Me.dmcczlCheckBox.Text = "管径前标注管线种类"
        Me.dmccclCheckBox.AutoSize = True
        Me.dmccclCheckBox.Location = New System.Drawing.Point(12, 201)
        Me.dmccclCheckBox.Name = "dmccclCheckBox"
        Me.dmccclCheckBox.Text = "管径后标注材质"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 232)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "点号区域代码"
        Me.ZoneCodeTextBox.Location = New System.Drawing.Point(110, 228)
        Me.ZoneCodeTextBox.Size = New System.Drawing.Size(160, 21)
        Me.ZoneCodeTextBox.Name = "ZoneCodeTextBox"
        Me.IsLabelModeCheckBox.AutoSize = True
        Me.IsLabelModeCheckBox.Location = New System.Drawing.Point(12, 255)
        Me.IsLabelModeCheckBox.Name = "IsLabelModeCheckBox"
        Me.IsLabelModeCheckBox.Text = "点号用一位大类代码"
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
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.BlockCountComboBox, Me.xjctbzCheckBox, Me.ybzsdhCheckBox, Me.dhdmgcCheckBox,
            Me.dhjsdCheckBox, Me.dndmccCheckBox, Me.dmcczlCheckBox, Me.dmccclCheckBox, Me.Label2,
            Me.ZoneCodeTextBox, Me.IsLabelModeCheckBox, Me.ButtonOK, Me.ButtonCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PipelineMapSettingsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "管线成图设置"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BlockCountComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents xjctbzCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ybzsdhCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents dhdmgcCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents dhjsdCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents dndmccCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents dmcczlCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents dmccclCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ZoneCodeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents IsLabelModeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
