<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsForm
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
        Me.TopoMapFolderTextBox = New System.Windows.Forms.TextBox()
        Me.tfhsxCheckBox = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtwjTextBox = New System.Windows.Forms.TextBox()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "地形图目录"
        Me.TopoMapFolderTextBox.Location = New System.Drawing.Point(130, 12)
        Me.TopoMapFolderTextBox.Size = New System.Drawing.Size(260, 21)
        Me.TopoMapFolderTextBox.Name = "TopoMapFolderTextBox"
        Me.tfhsxCheckBox.AutoSize = True
        Me.tfhsxCheckBox.Location = New System.Drawing.Point(12, 39)
        Me.tfhsxCheckBox.Name = "tfhsxCheckBox"
        Me.tfhsxCheckBox.Text = "坐标网格图号用顺序号"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 70)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "图框坐标输出文件"
        Me.txtwjTextBox.Location = New System.Drawing.Point(130, 66)
        Me.txtwjTextBox.Size = New System.Drawing.Size(260, 21)
        Me.txtwjTextBox.Name = "txtwjTextBox"
        Me.ButtonOK.Location = New System.Drawing.Point(224, 101)
        Me.ButtonOK.Size = New System.Drawing.Size(80, 25)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Text = "确定"
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonCancel.Location = New System.Drawing.Point(310, 101)
        Me.ButtonCancel.Size = New System.Drawing.Size(80, 25)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Text = "取消"
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AcceptButton = Me.ButtonOK
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(402, 138)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.TopoMapFolderTextBox, Me.tfhsxCheckBox, Me.Label2, Me.txtwjTextBox,
            Me.ButtonOK, Me.ButtonCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SettingsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "管线编辑设置"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TopoMapFolderTextBox As System.Windows.Forms.TextBox
    Friend WithEvents tfhsxCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtwjTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
