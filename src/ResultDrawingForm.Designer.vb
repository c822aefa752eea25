<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ResultDrawingForm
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
        Me.dxmuluTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.gxmuluTextBox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cgtmuluTextBox = New System.Windows.Forms.TextBox()
        Me.ButtonZscgt = New System.Windows.Forms.Button()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "地形图目录"
        Me.dxmuluTextBox.Location = New System.Drawing.Point(110, 12)
        Me.dxmuluTextBox.Size = New System.Drawing.Size(260, 21)
        Me.dxmuluTextBox.Name = "dxmuluTextBox"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "管线图目录"
        Me.gxmuluTextBox.Location = New System.Drawing.Point(110, 39)
        Me.gxmuluTextBox.Size = New System.Drawing.Size(260, 21)
        Me.gxmuluTextBox.Name = "gxmuluTextBox"
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 70)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "成果图输出目录"
        Me.cgtmuluTextBox.Location = New System.Drawing.Point(110, 66)
        Me.cgtmuluTextBox.Size = New System.Drawing.Size(260, 21)
        Me.cgtmuluTextBox.Name = "cgtmuluTextBox"
        Me.ButtonZscgt.Location = New System.Drawing.Point(198, 101)
        Me.ButtonZscgt.Size = New System.Drawing.Size(86, 25)
        Me.ButtonZscgt.Name = "ButtonZscgt"
        Me.ButtonZscgt.Text = "生成成果图"
        Me.ButtonClose.Location = New System.Drawing.Point(290, 101)
        Me.ButtonClose.Size = New System.Drawing.Size(80, 25)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Text = "关闭"
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton = Me.ButtonClose
        Me.ClientSize = New System.Drawing.Size(382, 138)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.dxmuluTextBox, Me.Label2, Me.gxmuluTextBox, Me.Label3, Me.cgtmuluTextBox,
            Me.ButtonZscgt, Me.ButtonClose})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ResultDrawingForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "管线综合成果图"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dxmuluTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents gxmuluTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cgtmuluTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ButtonZscgt As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
End Class
