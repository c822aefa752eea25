''' <summary>
''' The about box (aboutme): the system's name, and in Label2 its version, the SoftwareInfo text of
''' PipelineCommands.vb.
''' </summary>
Public Class aboutme
End Class
