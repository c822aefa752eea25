' Builds an enlarged detail of a rectangular area through the AutoCAD COM interface and
' command-line strings. The picked area is outlined and copied to a placement point. The copy is
' scaled about that point and trimmed to its enlarged outline. Text and block references near the
' copy then get a fixed height and unit scale.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Partial Public Class PipelineCommands
    Implements IExtensionApplication
    <CommandMethod("fdt", CommandFlags.Session)>
    Public Sub fdt()
        ' Any error jumps to label 100, which ends the command on -2147352567 and otherwise
        ' resumes after the failing statement.
        On Error GoTo 100

        Dim Dist As Double
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument

        '框选要放大的数据
        Dim P1 = acaddoc.Utility.GetPoint(, "输入第一点:")
        Dim P2 = acaddoc.Utility.GetCorner(P1, "输入第二点:")
        ' Swapping makes P1 the lower-left and P2 the upper-right corner whichever way the user
        ' dragged; later offsets rely on this.
        If P1(0) > P2(0) Then
            Dist = P2(0)
            P2(0) = P1(0)
            P1(0) = Dist
        End If
        If P1(1) > P2(1) Then
            Dist = P2(1)
            P2(1) = P1(1)
            P1(1) = Dist
        End If
        ' Five vertex pairs run from P1 round the window and back to P1, giving a closed outline
        ' that is copied with the content.
        Dim P3(9) As Double
        P3(0) = P1(0)
        P3(1) = P1(1)
        P3(2) = P1(0)
        P3(3) = P2(1)
        P3(4) = P2(0)
        P3(5) = P2(1)
        P3(6) = P2(0)
        P3(7) = P1(1)
        P3(8) = P1(0)
        P3(9) = P1(1)
        acaddoc.ModelSpace.AddLightWeightPolyline(P3)


        '放置的点
        Dim P4 = acaddoc.Utility.GetPoint(P1, "放置点:")
        '放大的倍数
        Dim Scale As Single
        Scale = InputBox("输入放大比例", "放大比例", 2)
        ' A zero scale ends the command before copying; only the outline has been drawn by then.
        If Scale = 0 Then Exit Sub

        Dim StrCmd As String

        Dim P5(2) As Double
        ' Upper-right corner of the copy at original size: P1=(0,0), P2=(10,5), P4=(100,0) gives
        ' (110,5).
        P5(0) = P4(0) - P1(0) + P2(0)
        P5(1) = P4(1) - P1(1) + P2(1)

        ' Each trailing space acts as Enter; the crossing window grows by 0.01 per side so objects
        ' lying on the outline are caught.
        acaddoc.SendCommand("copybase ") '指定基点复制
        acaddoc.SendCommand(P1(0) & "," & P1(1) & " ")
        acaddoc.SendCommand("C ") '交叉窗选对象
        acaddoc.SendCommand(P1(0) - 0.01 & "," & P1(1) - 0.01 & " ")
        acaddoc.SendCommand(P2(0) + 0.01 & "," & P2(1) + 0.01 & " ")
        acaddoc.SendCommand(" ") '结束选择
        acaddoc.SendCommand("pasteclip " & P4(0) & "," & P4(1) & " ") '在指定点粘贴

        acaddoc.SendCommand("Scale ") '缩放图形
        acaddoc.SendCommand("C ")
        acaddoc.SendCommand(P4(0) & "," & P4(1) & " ")
        acaddoc.SendCommand(P5(0) & "," & P5(1) & " ") '交叉选择的第二角点
        acaddoc.SendCommand(" ")  '结束选择
        acaddoc.SendCommand(P4(0) & "," & P4(1) & " " & Scale & " ")  '基点和比例
        ' Upper-right corner of the enlarged copy; with scale 2 the example gives (120,10).
        P5(0) = (P4(0) - ((P1(0) - P2(0))) * Scale)
        P5(1) = (P4(1) - ((P1(1) - P2(1))) * Scale)

        '进行修剪操作

        acaddoc.SendCommand("Trim ")
        ' The object picked at P4, the copied outline's corner, is the cutting edge; four fences
        ' 0.1 outside it trim what sticks out on each side.
        acaddoc.SendCommand(P4(0) & "," & P4(1) & " " & " ")  '选定的点
        StrCmd = "F " & P4(0) - 0.1 & "," & P4(1) - 0.1 & " " & P4(0) - 0.1 & "," & (P5(1) + 0.1) & "  "
        acaddoc.SendCommand(StrCmd)
        StrCmd = "F " & P4(0) - 0.1 & "," & (P5(1) + 0.1) & " " & (P5(0) + 0.1) & "," & (P5(1) + 0.1) & "  "
        acaddoc.SendCommand(StrCmd)
        StrCmd = "F " & (P5(0) + 0.1) & "," & (P5(1) + 0.1) & " " & (P5(0) + 0.1) & "," & (P4(1) - 0.1) & "  "
        acaddoc.SendCommand(StrCmd)
        StrCmd = "F " & (P5(0) + 0.1) & "," & (P4(1) - 0.1) & " " & (P4(0) - 0.1) & "," & (P4(1) - 0.1) & "  "
        acaddoc.SendCommand(StrCmd)
        acaddoc.SendCommand(" ") '结束选择

        ' Widening by 14 per side lets later selections catch objects near the outline; the
        ' example becomes (86,-14) to (134,24).
        P4(0) = P4(0) - 14
        P4(1) = P4(1) - 14

        P5(0) = P5(0) + 14
        P5(1) = P5(1) + 14

        Dim i As Integer
        ' Emptying the collection lets the named set be added on every run.
        For i = acaddoc.SelectionSets.Count - 1 To 0 Step -1
            acaddoc.SelectionSets.Item(i).Delete()
        Next i
        Dim ss As AutoCAD.AcadSelectionSet
        ss = acaddoc.SelectionSets.Add("FDT")
        Dim colAddFilterType() As Integer = New Integer(1) {}
        Dim colAddFilterValue() As Object = New Object(1) {}

        ' Group code 0 filters by entity type and 8 by layer name, so this matches Text on layers
        ' ending in T.
        colAddFilterType(0) = 0
        colAddFilterValue(0) = "Text"  '选择的对象类型
        colAddFilterType(1) = 8
        colAddFilterValue(1) = "*T"   '选择的文本层
        ss.Select(AutoCAD.AcSelect.acSelectionSetWindow, P1, P2, colAddFilterType, colAddFilterValue)
        ss.Clear()

        ss.Select(AutoCAD.AcSelect.acSelectionSetWindow, P4, P5, colAddFilterType, colAddFilterValue)
        ss.Highlight(True)
        Dim text1 As AutoCAD.AcadText
        For i = 0 To ss.Count - 1
            text1 = ss.Item(i)
            text1.Height = 2
        Next
        ss.Highlight(False)
        ss.Clear()

        ' Any entity type on layers ending in L; block references among them return to unit scale
        ' on all three axes.
        colAddFilterType(0) = 0
        colAddFilterValue(0) = "*"  '选择的对象类型
        colAddFilterType(1) = 8
        colAddFilterValue(1) = "*L"   '选择的图层
        ss.Select(AutoCAD.AcSelect.acSelectionSetWindow, P4, P5, colAddFilterType, colAddFilterValue)
        ss.Highlight(True)
        Dim BlockRef As AutoCAD.AcadBlockReference
        For i = 0 To ss.Count - 1
            If ss.Item(i).ObjectName = "AcDbBlockReference" Then
                BlockRef = ss.Item(i)
                BlockRef.XScaleFactor = 1
                BlockRef.YScaleFactor = 1
                BlockRef.ZScaleFactor = 1
            End If
        Next
        ss.Highlight(False)
        ss.Clear()

        Exit Sub
100:
        Select Case Err.Number
            Case -2147352567
                Exit Sub
        End Select
        Resume Next
    End Sub

End Class
