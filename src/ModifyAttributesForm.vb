''' <summary>
''' xgfwsj: the user picks point or line, an attribute by the alias names GetFieldName knows and
''' the new value. On 确定 they go to Module1's isPoint, aliasName and value, which
''' UpdateRegionFieldValues then writes to the rows inside pointlist1.
''' </summary>
Public Class ModifyAttributesForm
    Public pointlist1 As List(Of Double())

    ''' <summary>The aliases of Point columns and of Line columns.</summary>
    Private Shared ReadOnly PointAliases As String() = {"探查方法", "点特征", "附属物", "管偏", "附属物规格", "附属物类型", "灯头数", "灯杆度",
        "井底深", "井盖尺寸", "井盖形状", "井盖材质", "排水井内水深", "排水井内泥深", "管线位置", "所属道路", "权属单位", "埋设日期", "探查日期", "使用状态", "备注"}
    Private Shared ReadOnly LineAliases As String() = {"探查方法", "材质", "管径", "行X列", "电缆数", "总孔数", "已用孔数", "电压", "压力",
        "埋设方式", "套管尺寸", "所属道路", "权属单位", "埋设日期", "探查日期", "使用状态", "备注"}

    Public Sub New()
        InitializeComponent()
        RadioButton1_CheckedChanged(Nothing, Nothing)
    End Sub

    ''' <summary>Lists the aliases of the chosen kind.</summary>
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        ComboBox1.Items.Clear()
        ComboBox1.Items.AddRange(If(RadioButton1.Checked, PointAliases, LineAliases))
        ComboBox1.SelectedIndex = 0
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Module1.isPoint = RadioButton1.Checked
        Module1.aliasName = ComboBox1.Text
        Module1.value = TextBox1.Text
    End Sub

End Class
