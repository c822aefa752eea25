''' <summary>
''' The "管线编辑" palette (bjcq): one button per drawing-editing command that no menu entry
''' sends, sending "_name " as the menu does.
''' </summary>
Public Class biantufrm
    ''' <summary>(label, macro) per button.</summary>
    Private Shared ReadOnly Entries As String(,) = {
        {"逐点绘制管线", "_hzgx "}, {"输入属性绘管线", "_hzgx1 "}, {"绘制附属物", "_hzlg "}, {"增加管线图层", "_zjgxtc "},
        {"扯旗标注", "_cqnd "}, {"局部放大图", "_fdt "}, {"自动延伸", "_jxqt "}, {"关闭所选图层", "_gbdxtc "},
        {"关闭其它图层", "_gbqttc "}, {"打开所有图层", "_dksytc "}, {"移到dxt图层", "_gdxtys "}, {"删除所有同名块", "_scksydx "},
        {"处理逻辑关系", "_clljgx "}, {"导出范围数据", "_QFWSJ "}, {"修改范围数据", "_xgfwsj "}}

    Public Sub New()
        InitializeComponent()
        For i As Integer = 0 To Entries.GetLength(0) - 1
            Dim b As New System.Windows.Forms.Button()
            b.Name = Entries(i, 0)
            b.Text = Entries(i, 0)
            b.Tag = Entries(i, 1)
            b.Width = 110
            AddHandler b.Click, AddressOf Entry_Click
            FlowLayoutPanel1.Controls.Add(b)
        Next
    End Sub

    Private Sub Entry_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(CStr(CType(sender, System.Windows.Forms.Control).Tag), True, False, True)
    End Sub

End Class
