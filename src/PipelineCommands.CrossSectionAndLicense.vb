' Holds AutoCAD command handlers for drawing a cross-section, showing the about dialog, reporting
' license status and opening a registration dialog, plus the license checks behind them. The
' cross-section command takes three picked points, draws guide lines, gathers intersection data
' and hands it to a CrossSectionDrawer kept in RulerDrawerProperty. CheckLicense decrypts the
' value in OperatorName with the nested MyRSA class and sets the shared IsMainline flag only when
' the plaintext matches SoftwareInfo and SurveyCode. CheckRegistryLicense sets IsCheckPassed by
' comparing a registration code read from the registry with one computed from the stored serial
' number.
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports System.Math
Partial Public Class PipelineCommands
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication
    '横断面命令
    <CommandMethod("hdm")> _
    Public Sub hzdmt()
        ' The command goes on only when the dialog returns OK and both IsRulerDrawn and
        ' IsCrossingEnabled are True; otherwise it ends without a message.
        Dim frm As New PipelineTools.dmtForm
        If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            If IsRulerDrawn = True Then
                If IsCrossingEnabled = True Then
                    Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

                    ' One options object serves all three point prompts, and only its Message is
                    ' changed between them.
                    Dim ptOptions As New PromptPointOptions(vbCrLf & "横断面起点")
                    Dim startPtResult As PromptPointResult = ed.GetPoint(ptOptions)
                    ' Cancel at any of the three prompts ends the command, and any guide line
                    ' already drawn stays in the drawing.
                    If startPtResult.Status = PromptStatus.Cancel Then Return
                    '起始点
                    Dim startPoint As Point3d = startPtResult.Value

                    ptOptions.Message = vbCrLf & "横断面终点"
                    Dim endPtResult As PromptPointResult = ed.GetPoint(ptOptions)
                    If endPtResult.Status = PromptStatus.Cancel Then Return

                    Dim endPoint As Point3d = endPtResult.Value
                    '画线
                    addline(startPoint, endPoint, 0)
                    ptOptions.Message = vbCrLf & "断面插入位置"
                    Dim insertPtResult As PromptPointResult = ed.GetPoint(ptOptions)
                    If insertPtResult.Status = PromptStatus.Cancel Then Return

                    '断面插入位置
                    Dim insertPoint As Point3d = insertPtResult.Value
                    '画线
                    addline(endPoint, insertPoint, 0)
                    '获取现状横断面扣图点
                    Dim clyPointInfoList As List(Of dmtPointInfo) = Nothing
                    Dim jzwPointInfoList As IList(Of Double()) = Nothing

                    ' Each endpoint is passed as Y then X, because Coordinate(1) is Y and
                    ' Coordinate(0) is X.
                    GetIntersection(startPoint.Coordinate(1), startPoint.Coordinate(0), endPoint.Coordinate(1), endPoint.Coordinate(0), clyPointInfoList, jzwPointInfoList)
                    ' The new drawer replaces any earlier one in RulerDrawerProperty and is
                    ' anchored at the insertion point; CInt rounds rulerBottom to the nearest
                    ' integer with ties to even, so 12.5 gives 12 and 13.5 gives 14.
                    RulerDrawerProperty = New CrossSectionDrawer(insertPoint.Coordinate(0), insertPoint.Coordinate(1), CInt(rulerBottom), Module1.dm_roadName, Module1.DmPileNumber, Module1.DmDrafter, Module1.DmInkChecker, Module1.DmInspector, horizontalScale, verticalScacle, jzwPointInfoList, clyPointInfoList, Nothing)
                    RulerDrawerProperty.DrawDMT()
                End If
            End If
        End If
    End Sub
    '关于我命令
    <CommandMethod("aboutme")> _
    Public Sub aboutme()
        Dim frm = New PipelineTools.aboutme
        ' ShowModalDialog blocks AutoCAD input until the about dialog closes.
        Application.ShowModalDialog(frm)

    End Sub
    '系统注册命令
    <CommandMethod("gxzc")> _
    Public Sub gxzc()
        Try
            Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            ' CheckLicense resets and then sets IsMainline, and that flag alone picks which
            ' message is shown.
            Call CheckLicense()
            If Not IsMainline Then
                ed.WriteMessage(Environment.NewLine & "KEY管线成图系统需要授权加密锁开启" & Environment.NewLine)
                ed.WriteMessage("请联系注册：示例科技有限公司" & Environment.NewLine)
                ed.WriteMessage("联系：010-55550100,13800000000,张先生" & Environment.NewLine)
                MsgBox("KEY管线成图系统需要授权加密锁开启" & Environment.NewLine & "请联系注册：示例科技有限公司" & Environment.NewLine & "联系：010-55550100,13800000000,张先生" & Environment.NewLine)

            Else
                ed.WriteMessage(Environment.NewLine & "KEY管线成图系统已经加载并通过检测可以使用！" & Environment.NewLine)
                MsgBox("KEY管线成图系统通过检测可以使用！" & Environment.NewLine & "请联系注册：示例科技有限公司" & Environment.NewLine & "联系：010-55550100,13800000000,张先生" & Environment.NewLine)

            End If

        Catch ex As System.Exception
            ' Any exception from the check or the messages is reported in a message box instead of
            ' reaching AutoCAD.
            MsgBox(ex.Message)
        End Try

    End Sub
    '获取磁盘ID
    Private Function GetHardDiskID() As String

        ' Stays empty when no logical disk has DeviceID exactly "C:", and a WMI failure returns
        ' the fixed failure text instead.
        Dim HDInfo As String = ""

        Try
            Dim ID As System.Management.ManagementClass = New System.Management.ManagementClass("win32_logicaldisk")

            Dim hds As System.Management.ManagementObjectCollection = ID.GetInstances()

            For Each hd As System.Management.ManagementObject In hds

                If hd("DeviceID").ToString() = "C:" Then
                    HDInfo = hd("VolumeSerialNumber").ToString().Trim()

                End If
            Next
        Catch ex As System.Exception
            Return "获取硬盘ID失败"
        End Try


        Return HDInfo
    End Function
    '获取CPU ID
    Private Function GetCpuID() As String
        Dim CPUInfo As String = ""
        Try
            Dim ID As System.Management.ManagementClass = New System.Management.ManagementClass("Win32_Processor")
            Dim hds As System.Management.ManagementObjectCollection = ID.GetInstances()
            For Each info As System.Management.ManagementObject In hds
                ' Each processor overwrites CPUInfo, so on a machine with several processors the
                ' last one listed wins; a missing ProcessorId throws and returns the failure text.
                CPUInfo = info.Properties("ProcessorId").Value.ToString().Trim()
            Next

        Catch ex As System.Exception
            Return "获取CPU ID失败"
        End Try

        Return CPUInfo
    End Function
    Public Function EncryptMD5(ByVal encryptString As String) As String
        Dim md5CSP As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim str As New System.Text.UTF8Encoding
        ' The 16 hash bytes are decoded as UTF-8 text rather than formatted as hex.
        Dim output As Byte() = md5CSP.ComputeHash(str.GetBytes(encryptString))
        Return str.GetString(output)
    End Function
    Private Sub CheckLicense()
        ' Starting from False means every path that does not reach the match below leaves the
        ' license unaccepted.
        IsMainline = False
        SurveyCode = DQJMSCCBM()
        OperatorName = DQJMSNR()
        Dim Miqi As String
        '解密
        Miqi = MyRSA.Decrypt(OperatorName)
        ' A valid plaintext is 43 characters: 26 for the software part, a separator at index 26
        ' that is skipped, and the 16 characters from index 27 onward. A failed decryption gives
        ' "" and stops here.
        If Miqi.Length = 43 Then
            Dim s1, s2 As String
            s1 = Miqi.Substring(0, 26)
            s2 = Miqi.Substring(27)

            ' Both comparisons are made because And does not short-circuit, and both must match
            ' exactly.
            If s1 = SoftwareInfo And s2 = SurveyCode Then

                IsMainline = True
            End If
        End If

    End Sub
    Public Class MyRSA
        Private Shared privateKey As String = "YOUR_RSA_PRIVATE_KEY_XML"


        ''' <summary>
        ''' Takes Base64 ciphertext, decrypts with PKCS#1 v1.5 padding because OAEP is False, and
        ''' reads the result as UTF-16. A Nothing from RSADecrypt makes GetString throw, so every
        ''' failure ends as "".
        ''' </summary>
        Public Shared Function Decrypt(ByVal base64code As String) As String
            Try
                Dim b As New System.Text.UnicodeEncoding

                Dim RSA As New System.Security.Cryptography.RSACryptoServiceProvider

                RSA.FromXmlString(privateKey)
                Dim rescontent As Byte() = Convert.FromBase64String(base64code)
                ' ExportParameters(True) includes the private parts that decryption needs.
                Dim result As Byte() = RSADecrypt(rescontent, RSA.ExportParameters(True), False)
                Decrypt = b.GetString(result)
            Catch

                Decrypt = ""
            End Try
        End Function
        ''' <summary>
        ''' Encrypts the UTF-16 bytes with only the public parameters and returns hyphenated hex
        ''' pairs such as "4F-A2", not Base64, so Decrypt cannot take this output as it is.
        ''' </summary>
        Public Shared Function Encrypt(ByVal toEncryptString As String) As String
            Try
                Dim b As New System.Text.UnicodeEncoding

                Dim rescontent As Byte() = b.GetBytes(toEncryptString)


                Dim RSA As New System.Security.Cryptography.RSACryptoServiceProvider

                RSA.FromXmlString(privateKey)

                Dim result As Byte() = RSAEncrypt(rescontent, RSA.ExportParameters(False), False)

                ' A Nothing result from RSAEncrypt makes ToString throw, so the Catch returns "".
                Encrypt = System.BitConverter.ToString(result)

            Catch

                Encrypt = ""
            End Try
        End Function

        ''' <summary>
        ''' Every call builds its own provider from the given parameters and returns Nothing on any
        ''' exception, leaving the callers to turn that into "".
        ''' </summary>
        Private Shared Function RSAEncrypt(ByVal DataToEncrypt() As Byte, ByVal RSAKeyInfo As System.Security.Cryptography.RSAParameters, ByVal DoOAEPPadding As Boolean) As Byte()
            Try
                Dim RSA As New System.Security.Cryptography.RSACryptoServiceProvider
                RSA.ImportParameters(RSAKeyInfo)
                Return RSA.Encrypt(DataToEncrypt, DoOAEPPadding)
            Catch

                Return Nothing


            End Try
        End Function
        Private Shared Function RSADecrypt(ByVal DataToDecrypt() As Byte, ByVal RSAKeyInfo As System.Security.Cryptography.RSAParameters, ByVal DoOAEPPadding As Boolean) As Byte()
            Try
                Dim RSA As New System.Security.Cryptography.RSACryptoServiceProvider
                RSA.ImportParameters(RSAKeyInfo)
                Return RSA.Decrypt(DataToDecrypt, DoOAEPPadding)
            Catch

                Return Nothing
            End Try
        End Function
    End Class
    <CommandMethod("xtzc")> _
    Public Sub xtzc()
        Try
            ' The registration form is shown modally, and any exception it raises is reported in a
            ' message box.
            Dim frm = New PipelineTools.RegistrationForm
            Application.ShowModalDialog(frm)
        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    Private Sub CheckRegistryLicense()
        IsCheckPassed = False
        Try
            Dim key As Microsoft.Win32.RegistryKey
            ' Both keys are opened under HKEY_LOCAL_MACHINE with write access, and an exception
            ' from either open is caught below.
            key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegistryPath, True)
            If key Is Nothing Then
                IsCheckPassed = False
            Else
                ' A missing "sqh" value makes GetValue return Nothing, so ToString throws and the
                ' second key is never read.
                If key.ValueCount > 0 Then
                    '序列号
                    SerialNumber = key.GetValue("sqh").ToString
                End If
            End If
            Dim key1 As Microsoft.Win32.RegistryKey
            key1 = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegistryPath2, True)
            If key1 Is Nothing Then
                IsCheckPassed = False
            Else
                If key1.ValueCount > 0 Then
                    '注册码
                    MainSerialNumber = key1.GetValue("zch").ToString
                End If
            End If
        Catch ex As System.Exception
            IsCheckPassed = False
        End Try
        Try
            ' Only this comparison decides the final flag, and it overwrites the False values set
            ' above. If the values were not read here, the earlier contents of SerialNumber and
            ' MainSerialNumber are compared. An exception from jisuanzch leaves IsCheckPassed
            ' False.
            If MainSerialNumber = jisuanzch(SerialNumber) Then
                IsCheckPassed = True
            Else
                IsCheckPassed = False
            End If
        Catch ex As System.Exception

        End Try

    End Sub


End Class
