<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DatabaseConsolidationForm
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
        Me.sourcePathTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.savePathTextBox = New System.Windows.Forms.TextBox()
        Me.ButtonRktokey = New System.Windows.Forms.Button()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "入库文件(mdb)"
        Me.sourcePathTextBox.Location = New System.Drawing.Point(130, 12)
        Me.sourcePathTextBox.Size = New System.Drawing.Size(260, 21)
        Me.sourcePathTextBox.Name = "sourcePathTextBox"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "转换后数据库(mdb)"
        Me.savePathTextBox.Location = New System.Drawing.Point(130, 39)
        Me.savePathTextBox.Size = New System.Drawing.Size(260, 21)
        Me.savePathTextBox.Name = "savePathTextBox"
        Me.ButtonRktokey.Location = New System.Drawing.Point(224, 74)
        Me.ButtonRktokey.Size = New System.Drawing.Size(80, 25)
        Me.ButtonRktokey.Name = "ButtonRktokey"
        Me.ButtonRktokey.Text = "转换"
        Me.ButtonClose.Location = New System.Drawing.Point(310, 74)
        Me.ButtonClose.Size = New System.Drawing.Size(80, 25)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Text = "关闭"
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton = Me.ButtonClose
        Me.ClientSize = New System.Drawing.Size(402, 111)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.sourcePathTextBox, Me.Label2, Me.savePathTextBox, Me.ButtonRktokey,
            Me.ButtonClose})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DatabaseConsolidationForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "管线数据库转换"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents sourcePathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents savePathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ButtonRktokey As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
End Class
