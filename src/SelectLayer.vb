''' <summary>
''' pointsx 新增: the user picks point or line and the pipe type. The list holds the type codes
''' (GetPipeTypeCode 1-34) of the same class as laycode, the type of the active layer, which is
''' selected first. On 确定, isPoint and LayerType (the chosen code, e.g. "JS") give the choice.
''' </summary>
Public Class SelectLayer
    Public isPoint As Boolean = True
    Public LayerType As String

    Public Sub New(ByVal laycode As String)
        InitializeComponent()
        LayerType = laycode
        For i As Integer = 1 To 34
            Dim code As String = GetPipeTypeCode(i)
            If Getdalei(code) = Getdalei(laycode) Then ComboBox1.Items.Add(code)
        Next
        ComboBox1.SelectedItem = laycode
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        isPoint = RadioButton1.Checked
        LayerType = ComboBox1.Text
    End Sub

End Class
