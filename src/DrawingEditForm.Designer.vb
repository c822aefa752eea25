<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DrawingEditForm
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
        Me.TopoMapCatalogTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.kwjTextBox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.dxtlcmlTextBox = New System.Windows.Forms.TextBox()
        Me.ButtonPlsck = New System.Windows.Forms.Button()
        Me.ButtonZshtoybh = New System.Windows.Forms.Button()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "图形目录"
        Me.TopoMapCatalogTextBox.Location = New System.Drawing.Point(110, 12)
        Me.TopoMapCatalogTextBox.Size = New System.Drawing.Size(260, 21)
        Me.TopoMapCatalogTextBox.Name = "TopoMapCatalogTextBox"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "块名列表文件"
        Me.kwjTextBox.Location = New System.Drawing.Point(110, 39)
        Me.kwjTextBox.Size = New System.Drawing.Size(260, 21)
        Me.kwjTextBox.Name = "kwjTextBox"
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 70)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "输出目录"
        Me.dxtlcmlTextBox.Location = New System.Drawing.Point(110, 66)
        Me.dxtlcmlTextBox.Size = New System.Drawing.Size(260, 21)
        Me.dxtlcmlTextBox.Name = "dxtlcmlTextBox"
        Me.ButtonPlsck.Location = New System.Drawing.Point(112, 101)
        Me.ButtonPlsck.Size = New System.Drawing.Size(86, 25)
        Me.ButtonPlsck.Name = "ButtonPlsck"
        Me.ButtonPlsck.Text = "批量删除块"
        Me.ButtonZshtoybh.Location = New System.Drawing.Point(204, 101)
        Me.ButtonZshtoybh.Size = New System.Drawing.Size(80, 25)
        Me.ButtonZshtoybh.Name = "ButtonZshtoybh"
        Me.ButtonZshtoybh.Text = "转换点号"
        Me.ButtonClose.Location = New System.Drawing.Point(290, 101)
        Me.ButtonClose.Size = New System.Drawing.Size(80, 25)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Text = "关闭"
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton = Me.ButtonClose
        Me.ClientSize = New System.Drawing.Size(382, 138)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.TopoMapCatalogTextBox, Me.Label2, Me.kwjTextBox, Me.Label3, Me.dxtlcmlTextBox,
            Me.ButtonPlsck, Me.ButtonZshtoybh, Me.ButtonClose})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DrawingEditForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "图形批量编辑处理"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TopoMapCatalogTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents kwjTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents dxtlcmlTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ButtonPlsck As System.Windows.Forms.Button
    Friend WithEvents ButtonZshtoybh As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
End Class
