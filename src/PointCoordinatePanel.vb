''' <summary>
''' The "图形取坐标数据" palette (qzb). qd fills X and Y, qkz fills X, Y, Z and the picked text;
''' both refuse to run until 保存 has chosen the file qzbwj.
''' </summary>
Public Class PointCoordinatePanel

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute("_qd ", True, False, True)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute("_qkz ", True, False, True)
    End Sub

    ''' <summary>
    ''' The first click only chooses the file, since qd and qkz cannot run before it; each later
    ''' click appends the boxes to it as one line "X,Y,Z,text".
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        If qzbwj = "" Then
            Dim sfd As New System.Windows.Forms.SaveFileDialog()
            sfd.Filter = "*.txt|*.txt"
            If sfd.ShowDialog() <> System.Windows.Forms.DialogResult.OK OrElse sfd.FileName = "" Then Exit Sub
            qzbwj = sfd.FileName
            Exit Sub
        End If
        System.IO.File.AppendAllText(qzbwj, TextBox1.Text & "," & TextBox2.Text & "," & TextBox3.Text & "," & TextBox4.Text & Environment.NewLine)
    End Sub

End Class
