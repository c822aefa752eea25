<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cgsz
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
        Me.zcgbCheckBox = New System.Windows.Forms.CheckBox()
        Me.fcgbCheckBox = New System.Windows.Forms.CheckBox()
        Me.xccgbCheckBox = New System.Windows.Forms.CheckBox()
        Me.xcdlcgbCheckBox = New System.Windows.Forms.CheckBox()
        Me.fswjgCGBCheckBox = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cgbljTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.AreaTextBox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SurveyDateTextBox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TabulatorTextBox = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ProofreaderTextBox = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CheckerTextBox = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.LeaderTextBox = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TitleTextBox = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.CoverLine1TextBox = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.CoverLine2TextBox = New System.Windows.Forms.TextBox()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonOther = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.zcgbCheckBox.AutoSize = True
        Me.zcgbCheckBox.Location = New System.Drawing.Point(12, 12)
        Me.zcgbCheckBox.Name = "zcgbCheckBox"
        Me.zcgbCheckBox.Text = "总成果表"
        Me.fcgbCheckBox.AutoSize = True
        Me.fcgbCheckBox.Location = New System.Drawing.Point(12, 39)
        Me.fcgbCheckBox.Name = "fcgbCheckBox"
        Me.fcgbCheckBox.Text = "分幅成果表"
        Me.xccgbCheckBox.AutoSize = True
        Me.xccgbCheckBox.Location = New System.Drawing.Point(12, 66)
        Me.xccgbCheckBox.Name = "xccgbCheckBox"
        Me.xccgbCheckBox.Text = "县乡成果表格式"
        Me.xcdlcgbCheckBox.AutoSize = True
        Me.xcdlcgbCheckBox.Location = New System.Drawing.Point(12, 93)
        Me.xcdlcgbCheckBox.Name = "xcdlcgbCheckBox"
        Me.xcdlcgbCheckBox.Text = "县乡成果表按管线大类分表"
        Me.fswjgCGBCheckBox.AutoSize = True
        Me.fswjgCGBCheckBox.Location = New System.Drawing.Point(12, 120)
        Me.fswjgCGBCheckBox.Name = "fswjgCGBCheckBox"
        Me.fswjgCGBCheckBox.Text = "分幅竣工成果表(单独执行)"
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 151)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "分幅成果表目录"
        Me.cgbljTextBox.Location = New System.Drawing.Point(110, 147)
        Me.cgbljTextBox.Size = New System.Drawing.Size(260, 21)
        Me.cgbljTextBox.Name = "cgbljTextBox"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 178)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "测区"
        Me.AreaTextBox.Location = New System.Drawing.Point(110, 174)
        Me.AreaTextBox.Size = New System.Drawing.Size(260, 21)
        Me.AreaTextBox.Name = "AreaTextBox"
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 205)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "调查日期"
        Me.SurveyDateTextBox.Location = New System.Drawing.Point(110, 201)
        Me.SurveyDateTextBox.Size = New System.Drawing.Size(260, 21)
        Me.SurveyDateTextBox.Name = "SurveyDateTextBox"
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 232)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "制表"
        Me.TabulatorTextBox.Location = New System.Drawing.Point(110, 228)
        Me.TabulatorTextBox.Size = New System.Drawing.Size(260, 21)
        Me.TabulatorTextBox.Name = "TabulatorTextBox"
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 259)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "校对"
        Me.ProofreaderTextBox.Location = New System.Drawing.Point(110, 255)
        Me.ProofreaderTextBox.Size = New System.Drawing.Size(260, 21)
        Me.ProofreaderTextBox.Name = "ProofreaderTextBox"
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 286)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "检查"
        Me.CheckerTextBox.Location = New System.Drawing.Point(110, 282)
        Me.CheckerTextBox.Size = New System.Drawing.Size(260, 21)
        Me.CheckerTextBox.Name = "CheckerTextBox"
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 313)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "项目负责人"
        Me.LeaderTextBox.Location = New System.Drawing.Point(110, 309)
        Me.LeaderTextBox.Size = New System.Drawing.Size(260, 21)
        Me.LeaderTextBox.Name = "LeaderTextBox"
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 340)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "工程名称"
        Me.TitleTextBox.Location = New System.Drawing.Point(110, 336)
        Me.TitleTextBox.Size = New System.Drawing.Size(260, 21)
        Me.TitleTextBox.Name = "TitleTextBox"
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 367)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "封面第7行"
        Me.CoverLine1TextBox.Location = New System.Drawing.Point(110, 363)
        Me.CoverLine1TextBox.Size = New System.Drawing.Size(260, 21)
        Me.CoverLine1TextBox.Name = "CoverLine1TextBox"
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(12, 394)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "封面第9行"
        Me.CoverLine2TextBox.Location = New System.Drawing.Point(110, 390)
        Me.CoverLine2TextBox.Size = New System.Drawing.Size(260, 21)
        Me.CoverLine2TextBox.Name = "CoverLine2TextBox"
        Me.ButtonOK.Location = New System.Drawing.Point(112, 425)
        Me.ButtonOK.Size = New System.Drawing.Size(80, 25)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Text = "确定"
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOther.Location = New System.Drawing.Point(198, 425)
        Me.ButtonOther.Size = New System.Drawing.Size(86, 25)
        Me.ButtonOther.Name = "ButtonOther"
        Me.ButtonOther.Text = "其他汇总表"
        Me.ButtonCancel.Location = New System.Drawing.Point(290, 425)
        Me.ButtonCancel.Size = New System.Drawing.Size(80, 25)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Text = "取消"
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AcceptButton = Me.ButtonOK
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(382, 462)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.zcgbCheckBox, Me.fcgbCheckBox, Me.xccgbCheckBox, Me.xcdlcgbCheckBox, Me.fswjgCGBCheckBox,
            Me.Label1, Me.cgbljTextBox, Me.Label2, Me.AreaTextBox, Me.Label3, Me.SurveyDateTextBox,
            Me.Label4, Me.TabulatorTextBox, Me.Label5, Me.ProofreaderTextBox, Me.Label6,
            Me.CheckerTextBox, Me.Label7, Me.LeaderTextBox, Me.Label8, Me.TitleTextBox, Me.Label9,
            Me.CoverLine1TextBox, Me.Label10, Me.CoverLine2TextBox, Me.ButtonOK, Me.ButtonOther,
            Me.ButtonCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "cgsz"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "管线成果表设置"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents zcgbCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents fcgbCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents xccgbCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents xcdlcgbCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents fswjgCGBCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cgbljTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents AreaTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents SurveyDateTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TabulatorTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ProofreaderTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CheckerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents LeaderTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TitleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents CoverLine1TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents CoverLine2TextBox As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonOther As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
