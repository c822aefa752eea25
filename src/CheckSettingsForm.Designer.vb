<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CheckSettingsForm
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
        Me.PipeSlopeLimitTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PipeLengthToleranceTextBox = New System.Windows.Forms.TextBox()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "排水倒流限差(m)"
        Me.PipeSlopeLimitTextBox.Location = New System.Drawing.Point(150, 12)
        Me.PipeSlopeLimitTextBox.Size = New System.Drawing.Size(120, 21)
        Me.PipeSlopeLimitTextBox.Name = "PipeSlopeLimitTextBox"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "管线点间距限值(m)"
        Me.PipeLengthToleranceTextBox.Location = New System.Drawing.Point(150, 39)
        Me.PipeLengthToleranceTextBox.Size = New System.Drawing.Size(120, 21)
        Me.PipeLengthToleranceTextBox.Name = "PipeLengthToleranceTextBox"
        Me.ButtonOK.Location = New System.Drawing.Point(104, 74)
        Me.ButtonOK.Size = New System.Drawing.Size(80, 25)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Text = "确定"
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonCancel.Location = New System.Drawing.Point(190, 74)
        Me.ButtonCancel.Size = New System.Drawing.Size(80, 25)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Text = "取消"
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AcceptButton = Me.ButtonOK
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(282, 111)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.PipeSlopeLimitTextBox, Me.Label2, Me.PipeLengthToleranceTextBox, Me.ButtonOK,
            Me.ButtonCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CheckSettingsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "管线检查设置"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PipeSlopeLimitTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PipeLengthToleranceTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
