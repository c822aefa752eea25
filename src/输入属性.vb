''' <summary>
''' hzgx1: the attributes of the pipe about to be drawn on the active layer's type. 确定 stores
''' them in the globals that hzgx offers as its "材质-管径[-总孔/已用孔-电缆根数]" default and then
''' starts hzgx. The counts apply to the DL and TX classes only, as in hzgx.
''' </summary>
Public Class 输入属性
    Private dalei As String

    Public Sub New(ByVal strtypename As String)
        InitializeComponent()
        dalei = Getdalei(strtypename)
        Me.Text = "输入属性 " & strtypename
        TextBox1.Text = Material
        TextBox2.Text = PSize
        TextBox3.Text = PointCount.ToString
        TextBox4.Text = UsedPointCount.ToString
        TextBox5.Text = CategoryCount.ToString
        Dim counts As Boolean = (dalei = "DL" OrElse dalei = "TX")
        TextBox3.Enabled = counts
        TextBox4.Enabled = counts
        TextBox5.Enabled = counts
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' A material code is turned into its name as hzgx does with what is typed there.
        Material = GetMaterial(TextBox1.Text, dalei)
        PSize = TextBox2.Text
        If TextBox3.Enabled Then
            PointCount = CLng(Val(TextBox3.Text))
            UsedPointCount = CLng(Val(TextBox4.Text))
            CategoryCount = CLng(Val(TextBox5.Text))
        End If
        Me.Close()
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute("_hzgx ", True, False, True)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

End Class
