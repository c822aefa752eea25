<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FreeSheetForm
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
        Me.gxfftxtwjTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.gxfftxtmlTextBox = New System.Windows.Forms.TextBox()
        Me.ButtonGxzyff1 = New System.Windows.Forms.Button()
        Me.ButtonGxzyff2 = New System.Windows.Forms.Button()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "分幅列表文件"
        Me.gxfftxtwjTextBox.Location = New System.Drawing.Point(110, 12)
        Me.gxfftxtwjTextBox.Size = New System.Drawing.Size(260, 21)
        Me.gxfftxtwjTextBox.Name = "gxfftxtwjTextBox"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "分幅图目录"
        Me.gxfftxtmlTextBox.Location = New System.Drawing.Point(110, 39)
        Me.gxfftxtmlTextBox.Size = New System.Drawing.Size(260, 21)
        Me.gxfftxtmlTextBox.Name = "gxfftxtmlTextBox"
        Me.ButtonGxzyff1.Location = New System.Drawing.Point(118, 74)
        Me.ButtonGxzyff1.Size = New System.Drawing.Size(80, 25)
        Me.ButtonGxzyff1.Name = "ButtonGxzyff1"
        Me.ButtonGxzyff1.Text = "分幅"
        Me.ButtonGxzyff2.Location = New System.Drawing.Point(204, 74)
        Me.ButtonGxzyff2.Size = New System.Drawing.Size(80, 25)
        Me.ButtonGxzyff2.Name = "ButtonGxzyff2"
        Me.ButtonGxzyff2.Text = "整饰"
        Me.ButtonClose.Location = New System.Drawing.Point(290, 74)
        Me.ButtonClose.Size = New System.Drawing.Size(80, 25)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Text = "关闭"
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton = Me.ButtonClose
        Me.ClientSize = New System.Drawing.Size(382, 111)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.gxfftxtwjTextBox, Me.Label2, Me.gxfftxtmlTextBox, Me.ButtonGxzyff1,
            Me.ButtonGxzyff2, Me.ButtonClose})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FreeSheetForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "管线自由分幅"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents gxfftxtwjTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents gxfftxtmlTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ButtonGxzyff1 As System.Windows.Forms.Button
    Friend WithEvents ButtonGxzyff2 As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
End Class
