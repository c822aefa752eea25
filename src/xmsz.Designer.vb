<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class xmsz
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
        Me.ProjectNameTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Prj_NoTextBox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.AreaTextBox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PCoordTextBox = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ECoordTextBox = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.JSUnitTextBox = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.KCUnitTextBox = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.SJUnitTextBox = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.SGUnitTextBox = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TCUnitTextBox = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.StartDateTextBox = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.FinishDateTextBox = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.PrincipalTextBox = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.SurveyorTextBox = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.CheckerTextBox = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.SuperUnitTextBox = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.SupervisorTextBox = New System.Windows.Forms.TextBox()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "项目名称"
        Me.ProjectNameTextBox.Location = New System.Drawing.Point(110, 12)
        Me.ProjectNameTextBox.Size = New System.Drawing.Size(260, 21)
        Me.ProjectNameTextBox.Name = "ProjectNameTextBox"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "项目编号"
        Me.Prj_NoTextBox.Location = New System.Drawing.Point(110, 39)
        Me.Prj_NoTextBox.Size = New System.Drawing.Size(260, 21)
        Me.Prj_NoTextBox.Name = "Prj_NoTextBox"
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 70)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "测区"
        Me.AreaTextBox.Location = New System.Drawing.Point(110, 66)
        Me.AreaTextBox.Size = New System.Drawing.Size(260, 21)
        Me.AreaTextBox.Name = "AreaTextBox"
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 97)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "平面坐标系统"
        Me.PCoordTextBox.Location = New System.Drawing.Point(110, 93)
        Me.PCoordTextBox.Size = New System.Drawing.Size(260, 21)
        Me.PCoordTextBox.Name = "PCoordTextBox"
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 124)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "高程系统"
        Me.ECoordTextBox.Location = New System.Drawing.Point(110, 120)
        Me.ECoordTextBox.Size = New System.Drawing.Size(260, 21)
        Me.ECoordTextBox.Name = "ECoordTextBox"
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 151)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "建设单位"
        Me.JSUnitTextBox.Location = New System.Drawing.Point(110, 147)
        Me.JSUnitTextBox.Size = New System.Drawing.Size(260, 21)
        Me.JSUnitTextBox.Name = "JSUnitTextBox"
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 178)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "勘察单位"
        Me.KCUnitTextBox.Location = New System.Drawing.Point(110, 174)
        Me.KCUnitTextBox.Size = New System.Drawing.Size(260, 21)
        Me.KCUnitTextBox.Name = "KCUnitTextBox"
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 205)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "设计单位"
        Me.SJUnitTextBox.Location = New System.Drawing.Point(110, 201)
        Me.SJUnitTextBox.Size = New System.Drawing.Size(260, 21)
        Me.SJUnitTextBox.Name = "SJUnitTextBox"
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 232)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "施工单位"
        Me.SGUnitTextBox.Location = New System.Drawing.Point(110, 228)
        Me.SGUnitTextBox.Size = New System.Drawing.Size(260, 21)
        Me.SGUnitTextBox.Name = "SGUnitTextBox"
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(12, 259)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "探测单位"
        Me.TCUnitTextBox.Location = New System.Drawing.Point(110, 255)
        Me.TCUnitTextBox.Size = New System.Drawing.Size(260, 21)
        Me.TCUnitTextBox.Name = "TCUnitTextBox"
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(12, 286)
        Me.Label11.Name = "Label11"
        Me.Label11.Text = "开工日期"
        Me.StartDateTextBox.Location = New System.Drawing.Point(110, 282)
        Me.StartDateTextBox.Size = New System.Drawing.Size(260, 21)
        Me.StartDateTextBox.Name = "StartDateTextBox"
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(12, 313)
        Me.Label12.Name = "Label12"
        Me.Label12.Text = "竣工日期"
        Me.FinishDateTextBox.Location = New System.Drawing.Point(110, 309)
        Me.FinishDateTextBox.Size = New System.Drawing.Size(260, 21)
        Me.FinishDateTextBox.Name = "FinishDateTextBox"
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(12, 340)
        Me.Label13.Name = "Label13"
        Me.Label13.Text = "项目负责人"
        Me.PrincipalTextBox.Location = New System.Drawing.Point(110, 336)
        Me.PrincipalTextBox.Size = New System.Drawing.Size(260, 21)
        Me.PrincipalTextBox.Name = "PrincipalTextBox"
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(12, 367)
        Me.Label14.Name = "Label14"
        Me.Label14.Text = "探测员"
        Me.SurveyorTextBox.Location = New System.Drawing.Point(110, 363)
        Me.SurveyorTextBox.Size = New System.Drawing.Size(260, 21)
        Me.SurveyorTextBox.Name = "SurveyorTextBox"
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(12, 394)
        Me.Label15.Name = "Label15"
        Me.Label15.Text = "检查员"
        Me.CheckerTextBox.Location = New System.Drawing.Point(110, 390)
        Me.CheckerTextBox.Size = New System.Drawing.Size(260, 21)
        Me.CheckerTextBox.Name = "CheckerTextBox"
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(12, 421)
        Me.Label16.Name = "Label16"
        Me.Label16.Text = "监理单位"
        Me.SuperUnitTextBox.Location = New System.Drawing.Point(110, 417)
        Me.SuperUnitTextBox.Size = New System.Drawing.Size(260, 21)
        Me.SuperUnitTextBox.Name = "SuperUnitTextBox"
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(12, 448)
        Me.Label17.Name = "Label17"
        Me.Label17.Text = "监理员"
        Me.SupervisorTextBox.Location = New System.Drawing.Point(110, 444)
        Me.SupervisorTextBox.Size = New System.Drawing.Size(260, 21)
        Me.SupervisorTextBox.Name = "SupervisorTextBox"
        Me.ButtonOK.Location = New System.Drawing.Point(204, 479)
        Me.ButtonOK.Size = New System.Drawing.Size(80, 25)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Text = "确定"
        Me.ButtonCancel.Location = New System.Drawing.Point(290, 479)
        Me.ButtonCancel.Size = New System.Drawing.Size(80, 25)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Text = "取消"
        Me.AcceptButton = Me.ButtonOK
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(382, 516)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.ProjectNameTextBox, Me.Label2, Me.Prj_NoTextBox, Me.Label3, Me.AreaTextBox,
            Me.Label4, Me.PCoordTextBox, Me.Label5, Me.ECoordTextBox, Me.Label6, Me.JSUnitTextBox,
            Me.Label7, Me.KCUnitTextBox, Me.Label8, Me.SJUnitTextBox, Me.Label9, Me.SGUnitTextBox,
            Me.Label10, Me.TCUnitTextBox, Me.Label11, Me.StartDateTextBox, Me.Label12,
            Me.FinishDateTextBox, Me.Label13, Me.PrincipalTextBox, Me.Label14, Me.SurveyorTextBox,
            Me.Label15, Me.CheckerTextBox, Me.Label16, Me.SuperUnitTextBox, Me.Label17,
            Me.SupervisorTextBox, Me.ButtonOK, Me.ButtonCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "xmsz"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "项目设置"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ProjectNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Prj_NoTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents AreaTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PCoordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ECoordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents JSUnitTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents KCUnitTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents SJUnitTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents SGUnitTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TCUnitTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents StartDateTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents FinishDateTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents PrincipalTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents SurveyorTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents CheckerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents SuperUnitTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents SupervisorTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
