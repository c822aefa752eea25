' Implements AutoCAD commands that move survey data between drawings, a point database, text files
' and a docked coordinate form. zshtoybh opens each drawing in a catalog folder and rewrites
' matching text labels with the DH value from the point table, saving the result to another
' folder. dctxzxzb and dctxwz dump model-space lines and texts to files and open them in Notepad.
' qzb shows the palette that hosts CoordinateFormInstance, which qd and qkz fill; both refuse to
' run while qzbwj is empty. zjgxtc prepares paired layers and imports blocks.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Runtime.InteropServices
Imports AutoCAD

Partial Public Class PipelineCommands
    Implements IExtensionApplication

    <CommandMethod("zshtoybh")> _
    Public Sub zshtoybh()
        On Error Resume Next
        Dim acadapp As AutoCAD.AcadApplication
        Dim dwmp As AcadDocument
        Dim pic As AcadObject
        Dim count As Long
        Dim file As String
        Dim cnn As New System.Data.OleDb.OleDbConnection
        Dim myData As New System.Data.DataSet
        Dim Adp As System.Data.OleDb.OleDbDataAdapter
        Dim sqlstr As String
        ' Dir returns the first matching name, or an empty string when the folder holds no
        ' drawings; the parameterless Dir() at the loop end continues this same listing.
        file = Dir(TopoMapCatalog & "\*.dwg", FileAttribute.Normal)
        If file = "" Then
            MsgBox("请选择图形目录")
            Exit Sub
        End If
        cnn = New System.Data.OleDb.OleDbConnection
        myData = New System.Data.DataSet
        cnn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath

        acadapp = CType(Application.AcadApplication, AutoCAD.AcadApplication)
        Do While Not file = ""
            dwmp = acadapp.Documents.Open(TopoMapCatalog & "\" & file, False)
            count = 0
            For Each pic In dwmp.ModelSpace

                If pic.EntityName = "AcDbText" Then
                    Dim sName As String = pic.TextString
                    Dim object_num As Integer
                    Dim dxhead As String
                    ' InStr matches a code anywhere in the text, but the parse below reads only
                    ' the first two characters as the code and everything after them as the
                    ' number.
                    If InStr(sName, "JS") Or InStr(sName, "ZS") Or InStr(sName, "OS") Or InStr(sName, "HS") Or InStr(sName, "YS") Or InStr(sName, "WS") Or InStr(sName, "AS") Or InStr(sName, "GD") Or InStr(sName, "SD") Or InStr(sName, "FD") Or InStr(sName, "LD") Or InStr(sName, "ZX") Or InStr(sName, "QD") Or InStr(sName, "MQ") Or InStr(sName, "YQ") Or InStr(sName, "TQ") Or InStr(sName, "DX") Or InStr(sName, "YD") Or InStr(sName, "LT") Or InStr(sName, "TV") Or InStr(sName, "GB") Or InStr(sName, "EX") Or InStr(sName, "JX") Or InStr(sName, "JT") Or InStr(sName, "KX") Or InStr(sName, "SZ") Or InStr(sName, "QT") Or InStr(sName, "SY") Or InStr(sName, "RL") Or InStr(sName, "DQ") Or InStr(sName, "FS") Or InStr(sName, "QG") Or InStr(sName, "ZH") Or InStr(sName, "BM") Then
                        dxhead = Left(sName, 1)
                        object_num = Asc(dxhead)
                        Dim aname As String
                        aname = ""
                        Dim section_num As Long
                        ' Anything that is not purely numeric after two characters is skipped: for
                        ' "JS12" the tail "12" passes, while "AJS1" yields "S1" and is skipped.
                        If Not IsNumeric(Microsoft.VisualBasic.Right(sName, Len(sName) - 2)) Then Continue For
                        Err.Clear()
                        section_num = CLng(Microsoft.VisualBasic.Right(sName, Len(sName) - 2))
                        ' Under On Error Resume Next, a failed CLng such as an overflow leaves Err
                        ' set, so numok stops a bad number from being used in the update.
                        Dim numok As Boolean = (Err.Number = 0)
                        ' The number is padded to six digits after the open project's code, so
                        ' "JS12" becomes "JS2016B00801000012" in project 2016B00801.
                        aname = Microsoft.VisualBasic.Left(sName, 2) & ProjectCode & section_num.ToString("000000")
                        Dim pointsql As String
                        ' Only the first matching row is used; with no row, or a null DH, the text
                        ' is left unchanged.
                        sqlstr = "select DH,Exp_No from point where Exp_No=?"
                        Adp = New System.Data.OleDb.OleDbDataAdapter(sqlstr, cnn)
                        Adp.SelectCommand.Parameters.AddWithValue("?", aname)
                        myData = New System.Data.DataSet
                        Dim dhc As Integer
                        Adp.Fill(myData)
                        dhc = myData.Tables(0).Rows.Count()
                        If dhc > 0 AndAlso numok AndAlso Not IsDBNull(myData.Tables(0).Rows(0).Item("DH")) Then
                            pointsql = myData.Tables(0).Rows(0).Item("DH")
                            ' A DH whose second-to-last character is an underscore loses its last
                            ' two characters, so "W12_3" becomes "W12".
                            If pointsql.Substring(pointsql.Length - 2, 1) = "_" Then
                                pointsql = pointsql.Substring(0, pointsql.Length - 2)
                            End If
                            With pic
                                If InStr(.TextString, sName) Then
                                    ' The label and the DH value go to ReplaceStr, and its result
                                    ' becomes the new text.
                                    .TextString = ReplaceStr(.TextString, sName, pointsql, False)
                                End If
                            End With
                        End If
                    End If
                End If

                count = count + 1
            Next
            ' The drawing is written under its own name into the dxtlcml folder rather than over
            ' the catalog copy, then closed before the next file is opened.
            dwmp.SaveAs(dxtlcml & "\" & file)
            dwmp.Close()
            file = Dir()
        Loop
        cnn.Close()
        MsgBox("完成")
    End Sub

    <CommandMethod("dctxzxzb")> _
    Public Sub dctxzxzb()
        On Error Resume Next
        ' Deleting first and then opening in append mode means the file holds only this run,
        ' framed by two timestamp lines.
        System.IO.File.Delete(syspath & "\gxsystem\图上直线坐标.txt")
        FileOpen(1, syspath & "\gxsystem\图上直线坐标.txt", Microsoft.VisualBasic.OpenMode.Append)
        PrintLine(1, "****************************" & DateTime.Now.ToString & "****************************")
        acadapp = CType(Application.AcadApplication, AutoCAD.AcadApplication)
        Dim acaddoc As AcadDocument = acadapp.ActiveDocument

        Dim o1, o2 As Object
        o1 = Nothing
        o2 = Nothing
        Dim n As Long

        ' Every line in model space is written as index, start X, start Y, end X, end Y, with Z
        ' dropped, e.g. "1,起点,10,20,终点,30,40".
        For Each SelectedEntity In acaddoc.ModelSpace

            If SelectedEntity.EntityName = "AcDbLine" Then
                o1 = SelectedEntity.StartPoint
                o2 = SelectedEntity.EndPoint
                n = n + 1
                PrintLine(1, n & "," & "起点," & o1(0) & "," & o1(1) & "," & "终点," & o2(0) & "," & o2(1))
            End If

        Next
        PrintLine(1, "****************************" & DateTime.Now.ToString & "****************************")
        ' The file must be closed before Notepad opens it, so the buffered lines are on disk.
        FileClose(1)
        Shell("notepad.exe " & syspath & "\gxsystem\图上直线坐标.txt", 1)

    End Sub

    <CommandMethod("dctxwz")> _
    Public Sub dctxwz()
        On Error Resume Next
        Dim acaddoc As AcadDocument
        Dim n As Long
        Dim ip As Object
        Dim word As String
        Dim filestr As String
        filestr = syspath & "\gxsystem\图上文字坐标.txt"
        System.IO.File.Delete(filestr)
        FileOpen(1, filestr, Microsoft.VisualBasic.OpenMode.Append)
        PrintLine(1, "***************" & DateTime.Now.ToString & "***************")
        acadapp = CType(Application.AcadApplication, AutoCAD.AcadApplication)
        acaddoc = acadapp.ActiveDocument
        ip = Nothing
        For Each SelectedEntity In acaddoc.ModelSpace
            If SelectedEntity.EntityName = "AcDbText" Then
                word = SelectedEntity.TextString
                ip = SelectedEntity.insertionPoint
                n = n + 1
                ' Unlike the line export, this output includes Z and rounds each coordinate to
                ' three decimals, so 12.34567 is written as 12.346.
                PrintLine(1, n & "," & word & "," & Format(ip(0), "0.000") & "," & Format(ip(1), "0.000") & "," & Format(ip(2), "0.000"))
            End If
        Next
        PrintLine(1, "***************" & DateTime.Now.ToString & "***************")
        FileClose(1)
        Shell("notepad.exe " & filestr, 1)

    End Sub

    <CommandMethod("qzb")> _
    Public Sub qzb()
        Try
            ' The palette is created once and kept in FifthPalette; later calls only flip its
            ' visibility.
            If Not (FifthPalette Is Nothing) Then
                If (Not (FifthPalette.Visible)) Then
                    FifthPalette.Visible = True
                Else
                    FifthPalette.Visible = False
                End If
            Else
                FifthPalette = New Autodesk.AutoCAD.Windows.PaletteSet("图形取坐标数据")
                FifthPalette.Add("", CoordinateFormInstance)
                FifthPalette.Visible = True
                FifthPalette.Size = New System.Drawing.Size(205, 600)
                FifthPalette.Dock = Autodesk.AutoCAD.Windows.DockSides.Left
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    <CommandMethod("qd")> _
    Public Sub qd()
        On Error Resume Next
        If qzbwj = "" Then
            MsgBox("请点'保存'选择文件!")
            Exit Sub
        End If
        acadapp = CType(Application.AcadApplication, AutoCAD.AcadApplication)
        acaddoc = acadapp.ActiveDocument
        Dim p1 As Object
        Dim x, y As Double
        p1 = acaddoc.Utility.GetPoint(, "取位置：")
        ' Format yields a string that is converted back to Double, so the stored value is rounded
        ' to three decimals.
        x = Format(p1(0), "0.000")
        y = Format(p1(1), "0.000")
        CoordinateFormInstance.TextBox1.Text = x
        CoordinateFormInstance.TextBox2.Text = y
        ' A circle of radius 1 is drawn at the picked point as a visible marker of what was
        ' captured.
        acaddoc.ModelSpace.AddCircle(p1, 1)
    End Sub

    <CommandMethod("qkz")> _
    Public Sub qkz()
        On Error Resume Next
        If qzbwj = "" Then
            MsgBox("请点'保存'选择文件!")
            Exit Sub
        End If
        Dim obj, apspt As Object
        Dim aldm, entty, txt As String
        obj = Nothing
        apspt = Nothing
        entty = ""
        aldm = ""
        txt = ""
        acadapp = CType(Application.AcadApplication, AutoCAD.AcadApplication)
        acaddoc = acadapp.ActiveDocument
        Dim filtertype(1) As Integer
        Dim condition(1) As Object
        filtertype(0) = 0
        condition(0) = "LINE '对象类型"
        filtertype(1) = 8
        condition(1) = "*    '图层名"

        ' GetEntity fills obj with the picked entity and apspt with the pick point.
        acaddoc.Utility.GetEntity(obj, apspt, "选择对象")
        entty = obj.EntityName
        ' Only block references and shapes have their insertion point copied into the first three
        ' boxes; other entities leave those boxes untouched.
        If entty = "AcDbBlockReference" Or entty = "AcDbShape" Then
            apspt = obj.insertionPoint
            CoordinateFormInstance.TextBox1.Text = Format(apspt(0), "0.000")
            CoordinateFormInstance.TextBox2.Text = Format(apspt(1), "0.000")
            CoordinateFormInstance.TextBox3.Text = Format(apspt(2), "0.000")
        End If


        ' txt stays empty for anything that is not text, so TextBox4 is cleared on each pick of a
        ' non-text entity.
        If obj.ObjectName = "AcDbText" Then

            aldm = obj.EntityName
            txt = obj.TextString

        End If
        CoordinateFormInstance.TextBox4.Text = txt

    End Sub

    <CommandMethod("zjgxtc")> _
    Public Sub zjgxtc()
        On Error Resume Next
        ' Layers are passed to createlayer1 in L/T pairs, each pair with the same color index.
        createlayer1("JL", 5)
        createlayer1("JT", 5)

        createlayer1("WL", 4)
        createlayer1("WT", 4)

        createlayer1("YL", 40)
        createlayer1("YT", 40)

        createlayer1("LL", 1)
        createlayer1("LT", 1)

        createlayer1("DL", 3)
        createlayer1("DT", 3)

        createlayer1("RL", 6)
        createlayer1("RT", 6)

        createlayer1("GL", 7)
        createlayer1("GT", 7)

        Dim activeDb As Database = HostApplicationServices.WorkingDatabase
        ' Blocks from BLOCK.dwg under syspath go into the working database.
        importblocksfromdwg(activeDb, syspath & "\gxsystem\BLOCK.dwg")
        acadapp = CType(Application.AcadApplication, AutoCAD.AcadApplication)
        acaddoc = acadapp.ActiveDocument
        ' JL becomes the active layer once the setup finishes.
        acaddoc.ActiveLayer = acaddoc.Layers.Item("JL")
        acaddoc = Nothing
        acadapp = Nothing


    End Sub

End Class
