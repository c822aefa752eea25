''' <summary>
''' xtzc: shows this machine's application number and takes the registration code the maker
''' issues for it. 注册 stores both where CheckRegistryLicense reads them (HKLM RegistryPath
''' value sqh, RegistryPath2 value zch); the check itself runs at the next load, xjxm or dkxm.
''' </summary>
Public Class RegistrationForm

    Public Sub New()
        InitializeComponent()
        TextBox1.Text = New PipelineCommands().ApplicationNumber()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(RegistryPath)
        key.SetValue("sqh", TextBox1.Text)
        key.Close()
        key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(RegistryPath2)
        key.SetValue("zch", TextBox2.Text)
        key.Close()
    End Sub

End Class

Partial Public Class PipelineCommands
    ''' <summary>
    ''' The application number: one digit per character of the CPU and C: disk IDs (its char code
    ''' mod 10), cut or padded with 0 to 16, grouped "dddd-dddd-dddd-dddd" and passed through
    ''' CalculateSerialNumber. Where WMI fails the IDs are the helpers' fixed failure texts.
    ''' </summary>
    Friend Function ApplicationNumber() As String
        Dim d As String = ""
        For Each c As Char In GetCpuID() & GetHardDiskID()
            d &= (AscW(c) Mod 10).ToString
        Next
        d = Left(d & New String("0"c, 16), 16)
        Return CalculateSerialNumber(Mid(d, 1, 4) & "-" & Mid(d, 5, 4) & "-" & Mid(d, 9, 4) & "-" & Mid(d, 13, 4))
    End Function
End Class
