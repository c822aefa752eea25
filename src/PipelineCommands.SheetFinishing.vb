' Finishes survey map sheets in a batch. For every distinct sheet code in the point table of the
' survey database, it works out the sheet's 500-unit square from the code and opens that sheet's
' drawing. It then trims and erases everything outside the square, inserts the frame block, and
' writes the neighbour-sheet index, title and edge coordinate labels, then saves and closes the
' drawing. The corner points, the current sheet code and the AutoCAD application and document
' objects are class fields shared with other members, and each sheet overwrites them in turn. The
' second command only shows FreeSheetForm modally.
Imports System
Imports System.Data
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports Acad = AutoCAD

Partial Public Class PipelineCommands

    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    ''' <summary>
    ''' The Session flag runs the command in the application context, which lets one call open, edit
    ''' and close a series of drawings in turn.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("gxffzs", Autodesk.AutoCAD.Runtime.CommandFlags.Session)> _
    Public Sub gxffzs()
        ' With no survey database configured there is nothing to read, so the command ends
        ' quietly.
        If SurveyDbPath = "" Then Exit Sub

        Dim adocln As New Data.OleDb.OleDbConnection
        ' Tries the ACE 12.0 provider first and falls back to Jet 4.0 on failure; if neither
        ' opens, the command quits with no message.
        adocln.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
        Try
            adocln.Open()
        Catch
            adocln.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
            Try
                adocln.Open()
            Catch
                Exit Sub
            End Try
        End Try
        Dim adapter As OleDbDataAdapter
        Dim sql As String
        Dim ds As DataSet
        Dim ii, tbgs As Integer
        Dim strPoint, strps As String
        ' Holds five x,y vertex pairs for a closed lightweight polyline, the fifth repeating the
        ' first.
        Dim CO(9) As Double
        ' pt5 is a reused 3D insertion point and rq the alignment point for centred text.
        Dim tfzb(3), pt5(2), rq(2) As Double
        Dim dsta As New DataSet
        ' Index 0 is the current sheet code and 1 to 8 its neighbours.
        Dim tkmc(8) As String ' 图框名称
        ' One row per distinct code: columns 0 and 1 are lower-left x,y, columns 2 and 3 are
        ' upper-right x,y, and column 4 is the code as a number.
        Dim tfxx(,) As Long
        ' Each distinct code is one sheet to finish, so many points with the same code give a
        ' single pass.
        sql = "select distinct mapcode from point"

        adapter = New OleDbDataAdapter(sql, adocln)
        ds = New DataSet
        adapter.Fill(ds)
        tbgs = ds.Tables(0).Rows.Count
        strPoint = ""
        ' Any exception not caught inside the loop, such as a non-numeric code in CLng or a
        ' drawing that fails to open, leaves through this Try and stops all remaining sheets
        ' without a message.
        Try
            If ds.Tables(0).Rows.Count > 0 Then
                ReDim tfxx(tbgs - 1, 4)
                For ii = 0 To tbgs - 1
                    strPoint = ""
                    strPoint = ds.Tables(0).Rows(ii).Item("mapcode").ToString
                    ' SheetNumber is a shared field overwritten for every sheet, so after the loop
                    ' it holds the last code read.
                    SheetNumber = strPoint
                    ' Empty codes are skipped, leaving their tfxx row at zero.
                    If strPoint <> "" Then
                        ' The first three digits give the x index and the last two the y index,
                        ' each offset and multiplied by the 500-unit sheet size; code 12345 gives
                        ' x = (123+160)*500 = 141500 and y = (45+16)*500 = 30500, with the
                        ' opposite corner at 142000,31000.
                        tfxx(ii, 0) = (CLng(Left(strPoint, 3)) + 160) * 500
                        tfxx(ii, 1) = (CLng(Right(strPoint, 2)) + 16) * 500
                        tfxx(ii, 2) = tfxx(ii, 0) + 500
                        tfxx(ii, 3) = tfxx(ii, 1) + 500
                        ' Assigning the string to a Long drops leading zeros, so "01234" is stored
                        ' as 1234; it is padded back to five characters when the sheet names are
                        ' built.
                        tfxx(ii, 4) = strPoint
                        ' PtCorner01 and PtCorner02 are class fields, so other members see the
                        ' corners of the sheet being processed.
                        PtCorner01(0) = tfxx(ii, 0)
                        PtCorner01(1) = tfxx(ii, 1)
                        PtCorner01(2) = 0
                        PtCorner02(0) = tfxx(ii, 2)
                        PtCorner02(1) = tfxx(ii, 3)
                        PtCorner02(2) = 0
                        ' Vertices run lower-left, upper-left, upper-right, lower-right and back
                        ' to lower-left to close the square.
                        CO(0) = tfxx(ii, 0)
                        CO(1) = tfxx(ii, 1)
                        CO(2) = tfxx(ii, 0)
                        CO(3) = tfxx(ii, 3)
                        CO(4) = tfxx(ii, 2)
                        CO(5) = tfxx(ii, 3)
                        CO(6) = tfxx(ii, 2)
                        CO(7) = tfxx(ii, 1)
                        CO(8) = tfxx(ii, 0)
                        CO(9) = tfxx(ii, 1)
                        acadapp = Application.AcadApplication
                        ' Opens the drawing named after the code from the datamulu folder, then
                        ' zooms out to 0.8 of the current view.
                        acadapp.Documents.Open(datamulu & "\" & strPoint & ".dwg", False, True)
                        acaddoc = acadapp.ActiveDocument
                        acadapp.Application.ZoomScaled((0.8), Acad.AcZoomScaleType.acZoomScaledRelative)
                        Try
                            ' Each setup step has its own empty Catch, so a failure here is
                            ' ignored and later steps still run with whatever layer and text style
                            ' are current.
                            createlayer1("TK", 7)
                        Catch ex As System.Exception
                        End Try
                        Try
                            acaddoc.ActiveLayer = acaddoc.Layers.Item("TK")
                        Catch ex As System.Exception

                        End Try
                        Try
                            acaddoc.ActiveTextStyle = acaddoc.TextStyles.Item("FS")
                        Catch ex As System.Exception

                        End Try
                        Try
                            ' The boundary polyline is drawn first so that the TRIM below can pick
                            ' it as the cutting edge.
                            acaddoc.ModelSpace.AddLightWeightPolyline(CO)
                            ' Sends TRIM, picks the new boundary at its lower-left corner as the
                            ' cutting edge, and ends edge selection with a blank.
                            acaddoc.SendCommand("TRIM ")
                            strps = PtCorner01(0) & "," & PtCorner01(1) & " "
                            acaddoc.SendCommand(strps)
                            acaddoc.SendCommand(" ")
                            ' Four fence segments run 0.02 units outside each side of the square,
                            ' so objects crossing the boundary lose the part the fence touches
                            ' outside it; the two blanks after them end the TRIM command.
                            strps = "F " & PtCorner01(0) - 0.02 & "," & PtCorner01(1) - 0.02 & " " & PtCorner01(0) - 0.02 & "," & PtCorner01(1) + 500.02 & " "
                            acaddoc.SendCommand(strps)
                            strps = "F " & PtCorner01(0) - 0.02 & "," & PtCorner01(1) + 500.02 & " " & PtCorner01(0) + 500.02 & "," & PtCorner01(1) + 500.02 & " "
                            acaddoc.SendCommand(strps)
                            strps = "F " & PtCorner01(0) + 500.02 & "," & PtCorner01(1) + 500.02 & " " & PtCorner01(0) + 500.02 & "," & PtCorner01(1) - 0.02 & " "
                            acaddoc.SendCommand(strps)
                            strps = "F " & PtCorner01(0) + 500.02 & "," & PtCorner01(1) - 0.02 & " " & PtCorner01(0) - 0.02 & "," & PtCorner01(1) - 0.02 & " "
                            acaddoc.SendCommand(strps)
                            acaddoc.SendCommand(" ")
                            acaddoc.SendCommand(" ")
                        Catch ex As System.Exception

                        End Try
                        Try
                            ' Selects everything, switches to Remove mode and takes out objects
                            ' inside or crossing the sheet square by crossing polygon, so ERASE
                            ' deletes only what lies wholly outside; because TRIM ran first,
                            ' crossing objects have already been cut back to the boundary.
                            strps = "ERASE ALL R CP " & PtCorner01(0) & "," & PtCorner01(1) & " " & PtCorner01(0) & "," & PtCorner01(1) + 500.0 & " " & PtCorner01(0) + 500.0 & "," & PtCorner01(1) + 500.0 & " " & PtCorner01(0) + 500.0 & "," & PtCorner01(1) & " "
                            acaddoc.SendCommand(strps)
                            acaddoc.SendCommand(" ")
                            acaddoc.SendCommand(" ")
                        Catch ex As System.Exception

                        End Try
                        acadapp.Update()
                        Try
                            ' Inserts TK1000.dwg from the gxsystem folder under syspath at the
                            ' lower-left corner, at scale 1 with no rotation.
                            acaddoc.ModelSpace.InsertBlock(PtCorner01, syspath & "\gxsystem\TK1000.dwg", 1, 1, 1, 0, Reflection.Missing.Value)
                        Catch ex As System.Exception

                        End Try
                        Try
                            acaddoc.ActiveTextStyle = acaddoc.TextStyles.Item("GXTK")
                        Catch ex As System.Exception

                        End Try
                        Try
                            ' Restores the five-character code, e.g. 1234 becomes "01234", because
                            ' Right keeps the last five characters of "001234".
                            tkmc(0) = Right("00" & CStr(tfxx(ii, 4)), 5)
                            tkmc(0) = Right("00" & CStr(tfxx(ii, 4)), 5)
                            ' The first three digits shift by one for x and the last two for y.
                            ' For 12345, tkmc(1) is "12244", tkmc(5) is "12445" and tkmc(8) is
                            ' "12446". & binds looser than arithmetic, so "00" & 45 - 1 gives
                            ' "0044" before Right trims it. A y part of 00 ends as "-1" after
                            ' Right(…, 2).
                            tkmc(1) = Right("00" & CInt(Left(tkmc(0), 3)) - 1, 3) & Right("00" & CInt(Right(tkmc(0), 2)) - 1, 2)

                            tkmc(2) = Left(tkmc(0), 3) & Right("00" & CInt(Right(tkmc(0), 2)) - 1, 2)
                            tkmc(3) = Right("00" & CInt(Left(tkmc(0), 3)) + 1, 3) & Right("00" & CInt(Right(tkmc(0), 2)) - 1, 2)
                            tkmc(4) = Right("00" & CStr(CInt(Left(tkmc(0), 3)) - 1), 3) & Right(tkmc(0), 2)
                            tkmc(5) = Right("00" & CStr(CInt(Left(tkmc(0), 3)) + 1), 3) & Right(tkmc(0), 2)
                            tkmc(6) = Right("00" & CInt(Left(tkmc(0), 3)) - 1, 3) & Right("00" & CInt(Right(tkmc(0), 2)) + 1, 2)

                            tkmc(7) = Left(tkmc(0), 3) & Right("00" & CInt(Right(tkmc(0), 2)) + 1, 2)
                            tkmc(8) = Right("00" & CInt(Left(tkmc(0), 3)) + 1, 3) & Right("00" & CInt(Right(tkmc(0), 2)) + 1, 2)
                            tfzb(0) = tfxx(ii, 0)
                            tfzb(1) = tfxx(ii, 1)
                            tfzb(2) = tfxx(ii, 2)
                            tfzb(3) = tfxx(ii, 3)
                            ' The eight neighbour codes form a 3×3 grid above the frame, with rows
                            ' 518, 526 and 534 units above the origin and columns 4, 19 and 34
                            ' units right of it. Sheets below go in the lowest row, and the centre
                            ' cell is left empty for the current sheet; text height is 2.
                            pt5(1) = PtCorner01(1) + 515 + 3
                            pt5(0) = PtCorner01(0) + 4
                            acaddoc.ModelSpace.AddText(tkmc(1), pt5, 2)
                            pt5(1) = PtCorner01(1) + 515 + 3
                            pt5(0) = PtCorner01(0) + 15 + 4
                            acaddoc.ModelSpace.AddText(tkmc(2), pt5, 2)
                            pt5(1) = PtCorner01(1) + 515 + 3
                            pt5(0) = PtCorner01(0) + 30 + 4
                            acaddoc.ModelSpace.AddText(tkmc(3), pt5, 2)
                            pt5(1) = PtCorner01(1) + 515 + 8 + 3
                            pt5(0) = PtCorner01(0) + 4
                            acaddoc.ModelSpace.AddText(tkmc(4), pt5, 2)
                            pt5(1) = PtCorner01(1) + 515 + 8 + 3
                            pt5(0) = PtCorner01(0) + 30 + 4
                            acaddoc.ModelSpace.AddText(tkmc(5), pt5, 2)
                            pt5(1) = PtCorner01(1) + 515 + 16 + 3
                            pt5(0) = PtCorner01(0) + 4
                            acaddoc.ModelSpace.AddText(tkmc(6), pt5, 2)
                            pt5(1) = PtCorner01(1) + 515 + 16 + 3
                            pt5(0) = PtCorner01(0) + 15 + 4
                            acaddoc.ModelSpace.AddText(tkmc(7), pt5, 2)
                            pt5(1) = PtCorner01(1) + 515 + 16 + 3
                            pt5(0) = PtCorner01(0) + 30 + 4
                            acaddoc.ModelSpace.AddText(tkmc(8), pt5, 2)
                            pt5(0) = PtCorner01(0) + 250
                            pt5(1) = PtCorner01(1) + 515
                            pt5(2) = 0
                            rq(0) = pt5(0)
                            rq(1) = pt5(1)
                            rq(2) = 0
                            ' Centred title text at x+250 gives y/1000 and x/1000 to one decimal,
                            ' e.g. "30.5-141.5" for origin 141500,30500. "图名" and the sheet code
                            ' are stacked above it at 8-unit steps.
                            Dim ta As Acad.AcadText = acaddoc.ModelSpace.AddText(Format(PtCorner01(1) / 1000, "0.0") & "-" & Format(PtCorner01(0) / 1000, "0.0"), pt5, 4.5)
                            ' The alignment is set before TextAlignmentPoint so that the alignment
                            ' point takes effect on the centred text.
                            ta.Alignment = Acad.AcAlignment.acAlignmentCenter
                            ta.TextAlignmentPoint = rq
                            pt5(0) = PtCorner01(0) + 250
                            pt5(1) = PtCorner01(1) + 515 + 8
                            rq(0) = pt5(0)
                            rq(1) = pt5(1)
                            rq(2) = 0
                            ta = acaddoc.ModelSpace.AddText("图名", pt5, 4.5)
                            ta.Alignment = Acad.AcAlignment.acAlignmentCenter
                            ta.TextAlignmentPoint = rq

                            pt5(0) = PtCorner01(0) + 250
                            pt5(1) = PtCorner01(1) + 515 + 16
                            rq(0) = pt5(0)
                            rq(1) = pt5(1)
                            rq(2) = 0
                            ta = acaddoc.ModelSpace.AddText(tkmc(0), pt5, 4.5)
                            ta.Alignment = Acad.AcAlignment.acAlignmentCenter
                            ta.TextAlignmentPoint = rq
                            ''向左扩展10日mm的数值
                            pt5(0) = PtCorner01(0) - 10.5
                            pt5(1) = PtCorner01(1) + 0.5
                            ta = acaddoc.ModelSpace.AddText(Format(PtCorner01(1) / 1000, "0.0"), pt5, 2.5)
                            pt5(0) = PtCorner01(0) - 11.5
                            pt5(1) = PtCorner01(1) + 100
                            ta = acaddoc.ModelSpace.AddText(CStr((PtCorner01(1) Mod 10000) / 1000 + 0.1), pt5, 2.5)
                            pt5(0) = PtCorner01(0) - 11.5
                            pt5(1) = PtCorner01(1) + 200
                            ta = acaddoc.ModelSpace.AddText(CStr((PtCorner01(1) Mod 10000) / 1000 + 0.2), pt5, 2.5)
                            pt5(0) = PtCorner01(0) - 11.5
                            pt5(1) = PtCorner01(1) + 300
                            ta = acaddoc.ModelSpace.AddText(CStr((PtCorner01(1) Mod 10000) / 1000 + 0.3), pt5, 2.5)
                            pt5(0) = PtCorner01(0) - 11.5
                            pt5(1) = PtCorner01(1) + 400
                            ta = acaddoc.ModelSpace.AddText(CStr((PtCorner01(1) Mod 10000) / 1000 + 0.4), pt5, 2.5)
                            pt5(0) = PtCorner01(0) - 10.5
                            pt5(1) = PtCorner01(1) + 500 + 0.5
                            ta = acaddoc.ModelSpace.AddText(Format((PtCorner01(1) + 500) / 1000, "0.0"), pt5, 2.5)
                            ''向右扩展10日mm的数值
                            pt5(0) = PtCorner01(0) + 500 + 3
                            pt5(1) = PtCorner01(1) + 0.5
                            ta = acaddoc.ModelSpace.AddText(Format(PtCorner01(1) / 1000, "0.0"), pt5, 2.5)
                            pt5(0) = PtCorner01(0) + 500 + 6.5
                            pt5(1) = PtCorner01(1) + 100
                            ta = acaddoc.ModelSpace.AddText(CStr((PtCorner01(1) Mod 10000) / 1000 + 0.1), pt5, 2.5)
                            pt5(0) = PtCorner01(0) + 500 + 6.5
                            pt5(1) = PtCorner01(1) + 200
                            ta = acaddoc.ModelSpace.AddText(CStr((PtCorner01(1) Mod 10000) / 1000 + 0.2), pt5, 2.5)
                            pt5(0) = PtCorner01(0) + 500 + 6.5
                            pt5(1) = PtCorner01(1) + 300
                            ta = acaddoc.ModelSpace.AddText(CStr((PtCorner01(1) Mod 10000) / 1000 + 0.3), pt5, 2.5)
                            pt5(0) = PtCorner01(0) + 500 + 6.5
                            pt5(1) = PtCorner01(1) + 400
                            ta = acaddoc.ModelSpace.AddText(CStr((PtCorner01(1) Mod 10000) / 1000 + 0.4), pt5, 2.5)
                            pt5(0) = PtCorner01(0) + 500 + 3
                            pt5(1) = PtCorner01(1) + 500 + 0.5
                            ta = acaddoc.ModelSpace.AddText(Format((PtCorner01(1) + 500) / 1000, "0.0"), pt5, 2.5)
                            ''向下扩展10日mm的数值
                            pt5(0) = PtCorner01(0) - (Len(CStr(PtCorner01(0))) - 3) * 2 - 0.5
                            pt5(1) = PtCorner01(1) - 10.5
                            ta = acaddoc.ModelSpace.AddText(Format(PtCorner01(0) / 1000, "0.0"), pt5, 2.5)
                            pt5(0) = PtCorner01(0) + 100 - 2
                            pt5(1) = PtCorner01(1) - 11.5
                            ta = acaddoc.ModelSpace.AddText(CStr((PtCorner01(0) Mod 10000) / 1000 + 0.1), pt5, 2.5)
                            pt5(0) = PtCorner01(0) + 200 - 2
                            pt5(1) = PtCorner01(1) - 11.5
                            ta = acaddoc.ModelSpace.AddText(CStr((PtCorner01(0) Mod 10000) / 1000 + 0.2), pt5, 2.5)
                            pt5(0) = PtCorner01(0) + 300 - 2
                            pt5(1) = PtCorner01(1) - 11.5
                            ta = acaddoc.ModelSpace.AddText(CStr((PtCorner01(0) Mod 10000) / 1000 + 0.3), pt5, 2.5)
                            pt5(0) = PtCorner01(0) + 400 - 2
                            pt5(1) = PtCorner01(1) - 11.5
                            ta = acaddoc.ModelSpace.AddText(CStr((PtCorner01(0) Mod 10000) / 1000 + 0.4), pt5, 2.5)
                            pt5(0) = PtCorner01(0) + 500 - (Len(CStr(PtCorner01(0) + 500)) - 3) * 2 - 0.5
                            pt5(1) = PtCorner01(1) - 10.5
                            ta = acaddoc.ModelSpace.AddText(Format((PtCorner01(0) + 500) / 1000, "0.0"), pt5, 2.5)
                            ''向上扩展10日mm的数值
                            pt5(0) = PtCorner01(0) - (Len(CStr(PtCorner01(0))) - 3) * 2 - 0.5
                            pt5(1) = PtCorner01(1) + 500 + 8
                            ta = acaddoc.ModelSpace.AddText(Format(PtCorner01(0) / 1000, "0.0"), pt5, 2.5)
                            pt5(0) = PtCorner01(0) + 100 - 2
                            pt5(1) = PtCorner01(1) + 500 + 9
                            ta = acaddoc.ModelSpace.AddText(CStr((PtCorner01(0) Mod 10000) / 1000 + 0.1), pt5, 2.5)
                            pt5(0) = PtCorner01(0) + 200 - 2
                            pt5(1) = PtCorner01(1) + 500 + 9
                            ta = acaddoc.ModelSpace.AddText(CStr((PtCorner01(0) Mod 10000) / 1000 + 0.2), pt5, 2.5)
                            pt5(0) = PtCorner01(0) + 300 - 2
                            pt5(1) = PtCorner01(1) + 500 + 9
                            ta = acaddoc.ModelSpace.AddText(CStr((PtCorner01(0) Mod 10000) / 1000 + 0.3), pt5, 2.5)
                            pt5(0) = PtCorner01(0) + 400 - 2
                            pt5(1) = PtCorner01(1) + 500 + 9
                            ta = acaddoc.ModelSpace.AddText(CStr((PtCorner01(0) Mod 10000) / 1000 + 0.4), pt5, 2.5)
                            pt5(0) = PtCorner01(0) + 500 - (Len(CStr(PtCorner01(0) + 500)) - 3) * 2 - 0.5
                            pt5(1) = PtCorner01(1) + 500 + 8
                            ta = acaddoc.ModelSpace.AddText(Format((PtCorner01(0) + 500) / 1000, "0.0"), pt5, 2.5)
                        Catch ex As System.Exception

                        End Try

                        ' Close(True) saves the finished drawing; DoEvents then lets pending
                        ' messages be handled before the next sheet opens.
                        acadapp.ZoomExtents()
                        acadapp.Update()
                        acaddoc.Close(True)
                        acadapp.Update()
                        System.Windows.Forms.Application.DoEvents()
                    End If
                Next
            End If
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shows FreeSheetForm as a modal AutoCAD dialog, and any exception from creating or showing it
    ''' is swallowed.
    ''' </summary>
    <CommandMethod("gxzyff")>
    Sub gxzyff()
        Try
            Dim dk As New FreeSheetForm
            Application.ShowModalDialog(dk)
        Catch ex As System.Exception

        End Try

    End Sub
End Class
