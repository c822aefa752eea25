' Two commands are defined. zscgt batch-processes the drawings listed in one folder. For each, it
' reads a label text from a fixed spot in the same-named drawing in a second folder. It then
' strips and recolours that drawing, pastes the first folder's drawing in at the sheet's grid
' origin, rewrites the label there and saves the result to a third folder. cgb shows a settings
' dialog and, depending on shared flag fields, copies an Excel template to a non-clashing path and
' passes that path or args1 to one of several export routines. Both depend on folder, path and
' flag fields held elsewhere in the class.
Imports System
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Imports System.IO
Imports AutoCAD
Imports System.Drawing
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Core
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
#If nanoCAD Then
Imports nanoCAD
Imports nanoCAD.Windows
Imports HostMgd.EditorInput
Imports HostMgd.ApplicationServices
Imports Teigha
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Teigha.Colors
Imports ButtonStyle = Autodesk.nanoCAD.PaletteSet.ButtonStyle
Imports ButtonState = Autodesk.nanoCAD.PaletteSet.ButtonState
#Else
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Windows
Imports Acap = Autodesk.AutoCAD.ApplicationServices.Application

#End If

Imports System.IO.Stream
Imports System.Data
Imports System.Windows
Imports System.Security.Cryptography
Imports System.Drawing.Color
Imports System.Data.SqlClient
Imports System.Management
Imports NPOI.HSSF.UserModel
Imports NPOI.POIFS.FileSystem
Imports System.Windows.Forms

Partial Public Class PipelineCommands
    Implements IExtensionApplication



    <CommandMethod("zscgt", CommandFlags.Session)>
    Public Sub zscgt()
        ' Errors are suppressed, so a failing step is skipped and processing carries on; only the
        ' document open is checked explicitly.
        On Error Resume Next
        Dim mydoc, doc As AcadDocument
        Dim mytk(1) As Integer, mytkdata(1) As Object
        Dim i As Integer
        Dim f As String
        Dim mystyle As AcadTextStyle
        Dim p1(2), p2(2), p3(2), p4(2), p5(2), p6(2) As Double
        Dim ssety As AcadSelectionSet
        Dim txta2 As String
        Dim txtx As AcadText
        Dim polydata(3) As Long
        ' Names are listed from gxmulu but each drawing is opened from dxmulu; an empty listing
        ' ends the command at once.
        f = Dir(gxmulu & "\*.dwg")
        If f = "" Then Exit Sub
        acadapp = Acap.AcadApplication
        While f <> ""
            Err.Clear()
            ' Err is cleared first so the check after Open reflects only this open; on failure the
            ' file is skipped through label 1000.
            acadapp.Documents.Open(dxmulu & "\" & f, False)
            If Err.Number <> 0 Then GoTo 1000
            mydoc = acadapp.ActiveDocument
            mydoc.SetVariable("CECOLOR", "ByLayer")
            mystyle = mydoc.TextStyles.Add("FS")
            mystyle.SetFont("仿宋_GB2312", False, False, 134, 2)
            mydoc.ActiveTextStyle = mystyle


            ' Existing selection sets are deleted, last index first, so that adding "TK1" and
            ' "TK2" below cannot fail on a name already in use.
            i = mydoc.SelectionSets.Count
            While i > 0
                mydoc.SelectionSets.Item(i - 1).Delete()
                i = i - 1
            End While


            '删除原有文本

            mytk(0) = 0 : mytkdata(0) = "Text"
            mytk(1) = 8 : mytkdata(1) = "NET"

            ' The file name encodes the sheet's grid origin: the first three characters plus 160
            ' and characters four and five plus 16, each times 500. For "01234.dwg" this gives
            ' (86000, 25000), and the sheet spans 500 units each way.
            p1(0) = (CLng(Left(f, 3)) + 160) * 500
            p1(1) = (CLng(Mid(f, 4, 2)) + 16) * 500

            '放大
            p2(0) = p1(0) + 500
            p2(1) = p1(1) + 500

            ' Window selection only catches what is on screen, so the view is fitted to the sheet
            ' and then zoomed out to 0.7 to bring the label area above it into view.
            mydoc.Application.ZoomWindow(p1, p2)
            mydoc.Application.ZoomScaled(0.7, AcZoomScaleType.acZoomScaledRelative)

            ' The label window runs from origin +180 to +310 in x and +520 to +535 in y, e.g.
            ' (86180, 25520) to (86310, 25535) for the example above.
            p3(0) = (CLng(Left(f, 3)) + 160) * 500 + 310
            p3(1) = (CLng(Mid(f, 4, 2)) + 16) * 500 + 520
            p4(0) = p3(0) - 130
            p4(1) = p3(1) + 15

            ssety = mydoc.SelectionSets.Add("TK1")
            ssety.Select(AcSelect.acSelectionSetWindow, p3, p4)

            '选择方向的时候注意   4111
            txta2 = ""
            i = 0
            ' Items are walked from last to first, and every text not starting with a digit
            ' overwrites txta2, so the matching text with the lowest index is the one kept.
            While i < ssety.Count
                i = i + 1
                If ssety.Item(ssety.Count - i).ObjectName = "AcDbText" Then
                    txtx = ssety.Item(ssety.Count - i)
                    If Not IsNumeric(Left(txtx.TextString, 1)) Then
                        txta2 = txtx.TextString
                    End If
                End If
            End While

            ssety.Clear()

            mydoc.Layers.Add("DX")
            mydoc.Layers.Item("DX").color = 252
            mydoc.Layers.Item("DX").Lineweight = ACAD_LWEIGHT.acLnWt013

            ' Everything on layer TK or NET (either case) is erased. Everything else moves to
            ' layer DX and takes its colour 252 and 0.13 lineweight from that layer.
            ssety.Select(AcSelect.acSelectionSetAll)
            i = 0
            Dim laystr As String = ssety.Item(ssety.Count - 1).Layer
            While i < ssety.Count
                i = i + 1
                laystr = ssety.Item(ssety.Count - i).Layer
                If laystr = "TK" Or laystr = "tk" Or laystr = "NET" Or laystr = "net" Then
                    ssety.Item(ssety.Count - i).Delete()
                Else
                    ssety.Item(ssety.Count - i).Layer = "DX"
                    ssety.Item(ssety.Count - i).Lineweight = ACAD_LWEIGHT.acLnWtByLayer
                    ssety.Item(ssety.Count - i).color = ACAD_COLOR.acByLayer
                End If
            End While
            mydoc.SetVariable("CECOLOR", AcColor.acByLayer)
            mydoc.PurgeAll()


            ' The same-named drawing from gxmulu is opened read-only and all of it is copied with
            ' the grid origin as base point. It is pasted at original coordinates into the working
            ' drawing, and the source is closed unsaved.
            doc = acadapp.Documents.Open(gxmulu & "\" & f, True)
            doc.SendCommand("ai_selall copybase " & (CLng(Left(f, 3)) + 160) * 500 & "," & (CLng(Mid(f, 4, 2)) + 16) * 500 & " ")
            mydoc.SendCommand("pasteorig ")
            doc.Close(False)


            '归位
            mytk(0) = 0 : mytkdata(0) = "Text"
            mytk(1) = 8 : mytkdata(1) = "TK"

            ssety = mydoc.SelectionSets.Add("TK2")


            ' Any text not starting with a digit inside origin +180..+330 in x and +520..+530 in y
            ' gets the label saved earlier; this step is skipped when no label was found.
            p5(0) = (CLng(Left(f, 3)) + 160) * 500 + 180 '拾取门牌
            p5(1) = (CLng(Mid(f, 4, 2)) + 16) * 500 + 520
            p6(0) = p5(0) + 150
            p6(1) = p5(1) + 10
            If IsDBNull(txta2) Or txta2 = "" Then
            Else
                ssety.Clear()
                ssety.Select(AcSelect.acSelectionSetWindow, p5, p6)
                i = 0
                While i <> ssety.Count
                    i = i + 1
                    If ssety.Item(ssety.Count - i).ObjectName = "AcDbText" Then
                        txtx = ssety.Item(ssety.Count - i)
                        If Not IsNumeric(Left(txtx.TextString, 1)) Then
                            txtx.TextString = txta2
                        End If
                    End If
                End While
            End If
            ' Cleared so a label from this drawing cannot carry over to the next one.
            txta2 = ""

            mydoc.SetVariable("CECOLOR", "ByLayer")
            mydoc.ActiveLayer = mydoc.Layers.Item("0")
            mydoc.ActiveLinetype = mydoc.Linetypes.Item(1)
            mydoc.ActiveTextStyle = mydoc.TextStyles.Item(0)
            mydoc.ActiveLayer.color = AcColor.acByLayer
            mydoc.PurgeAll()
            ' After purging, the view is zoomed to extents, an empty layer BD is added, and the
            ' result is saved under the same name into cgtmulu.
            mydoc.SendCommand("Z E ")
            mydoc.Layers.Add("BD")
            mydoc.SaveAs(cgtmulu & "\" & f)
            mydoc.Close()

1000:
            ' Dir() with no arguments continues the listing started before the loop.
            f = Dir()
        End While
    End Sub


    <CommandMethod("cgb")>
    Public Sub cgb()
        Dim path As String

        ' Export work below runs only when the dialog returns OK; any other result only handles a
        ' pending OtherSummaryFlag request and returns.
        Dim cgs As New cgsz
        If cgs.ShowDialog() = DialogResult.OK Then

        Else

            If OtherSummaryFlag = "1" Then
                ' An unused name is found by stripping the last four characters and appending "_1"
                ' until no file exists: "a.xls" becomes "a_1.xls", then "a_1_1.xls". The path must
                ' be at least four characters long.
                While File.Exists(SummaryExportPath)
                    Dim tishi As String = SummaryExportPath.Substring(0, SummaryExportPath.Length - 4)
                    SummaryExportPath = tishi & "_1" & ".xls"
                End While
                args(0) = SummaryExportPath
                ' Template cgbPath3 is copied to the new path and filled by ExportSummaryWorkbook
                ' through args(0); the flag is then cleared so the request runs once.
                File.Copy(cgbPath3, SummaryExportPath, True)
                ExportSummaryWorkbook(args)
                OtherSummaryFlag = "0"
            End If
            Exit Sub
        End If
        ' When fswjgCGB is set, only ExportSheetWorkbooks runs and every flag below is ignored.
        If fswjgCGB = True Then
            path = cgblj
            ExportSheetWorkbooks(args1)
            Exit Sub
        End If

        ' xccgb picks the template and export pair. "0" uses cgbPath with ExportTotalResultTable
        ' and ExportFrameSheets. "1" uses cgbPath2 with ExportTotalResultTable2 and
        ' ExportSheetTables when xcdlcgb is "0", otherwise cgbPath1 with ExportTotalTable and
        ' ExportSurveyTables. Any other value exports nothing.
        If xccgb = "0" Then
            ' zcgb "1" requests the summary workbook at the new path and fcgb "1" the per-sheet
            ' output through args1; with both, the summary is written first.
            If zcgb = "1" And fcgb = "1" Then
                While File.Exists(SummaryExportPath)
                    Dim tishi As String = SummaryExportPath.Substring(0, SummaryExportPath.Length - 4)
                    SummaryExportPath = tishi & "_1" & ".xls"
                End While
                args(0) = SummaryExportPath
                File.Copy(cgbPath, SummaryExportPath, True)
                ExportTotalResultTable(args)
                ExportFrameSheets(args1)

            ElseIf zcgb = "1" Then
                While File.Exists(SummaryExportPath)
                    Dim tishi As String = SummaryExportPath.Substring(0, SummaryExportPath.Length - 4)
                    SummaryExportPath = tishi & "_1" & ".xls"
                End While
                args(0) = SummaryExportPath
                File.Copy(cgbPath, SummaryExportPath, True)
                ExportTotalResultTable(args)

            ElseIf fcgb = "1" Then
                path = cgblj
                ExportFrameSheets(args1)
            End If

        ElseIf xccgb = "1" Then
            If xcdlcgb = "0" Then
                If zcgb = "1" And fcgb = "1" Then
                    While File.Exists(SummaryExportPath)
                        Dim tishi As String = SummaryExportPath.Substring(0, SummaryExportPath.Length - 4)
                        SummaryExportPath = tishi & "_1" & ".xls"
                    End While
                    args(0) = SummaryExportPath
                    File.Copy(cgbPath2, SummaryExportPath, True)
                    ExportTotalResultTable2(args)
                    ExportSheetTables(args1)

                ElseIf zcgb = "1" Then
                    While File.Exists(SummaryExportPath)
                        Dim tishi As String = SummaryExportPath.Substring(0, SummaryExportPath.Length - 4)
                        SummaryExportPath = tishi & "_1" & ".xls"
                    End While
                    args(0) = SummaryExportPath
                    File.Copy(cgbPath2, SummaryExportPath, True)
                    ExportTotalResultTable2(args)

                ElseIf fcgb = "1" Then
                    path = cgblj
                    ExportSheetTables(args1)
                End If

            Else '是否为县乡兼容 
                If zcgb = "1" And fcgb = "1" Then
                    While File.Exists(SummaryExportPath)
                        Dim tishi As String = SummaryExportPath.Substring(0, SummaryExportPath.Length - 4)
                        SummaryExportPath = tishi & "_1" & ".xls"
                    End While
                    args(0) = SummaryExportPath
                    File.Copy(cgbPath1, SummaryExportPath, True)
                    ExportTotalTable(args)
                    ExportSurveyTables(args1)

                ElseIf zcgb = "1" Then
                    While File.Exists(SummaryExportPath)
                        Dim tishi As String = SummaryExportPath.Substring(0, SummaryExportPath.Length - 4)
                        SummaryExportPath = tishi & "_1" & ".xls"
                    End While
                    args(0) = SummaryExportPath
                    File.Copy(cgbPath1, SummaryExportPath, True)
                    ExportTotalTable(args)

                ElseIf fcgb = "1" Then
                    path = cgblj
                    ExportSurveyTables(args1)
                End If
            End If


        End If
    End Sub

End Class
