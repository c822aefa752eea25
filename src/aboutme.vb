''' <summary>
''' The about box (aboutme): the system's name, and in Label2 its version, the SoftwareInfo text of
''' PipelineCommands.vb.
''' </summary>
Public Class aboutme
    Private Sub aboutme_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label2.Text = New PipelineCommands().SoftwareInfo
    End Sub
End Class
