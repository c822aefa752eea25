' Adds four commands to the PipelineCommands class. clzgc reads the zb table from the survey
' database and, for each row, draws a point, an elevation label and a C_GCD block on layer CL_GC.
' crdxt and plcrdxt insert topographic sheet drawings from TopoMapFolder, naming each sheet file
' from its grid cell counted from (80000, 8000). plcrdxt also draws and labels the sheet frames on
' layer TK over a picked window. bjcq shows or hides a palette that is built on first use. clzgc,
' crdxt and plcrdxt set the shared acadapp and acaddoc fields to the active document before using
' them.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Internal
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.FileIO


Partial Public Class PipelineCommands
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication


    ''' <summary>
    ''' The steps run in this order: import blocks, open the database, check the row count, set up
    ''' the text style and layer, then one transaction around the row loop. A failure on a single
    ''' row is swallowed, so the remaining rows are still drawn.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("clzgc")> _
    Public Sub clzgc()


        ' An empty path means no database is connected, so the command stops before touching the
        ' drawing.
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!", , "管线")
            Exit Sub
        End If


        Dim cs As Double, wzs As Double
        Dim db As Autodesk.AutoCAD.DatabaseServices.Database = HostApplicationServices.WorkingDatabase()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor


        acadapp = Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        Dim acadModel As AutoCAD.AcadModelSpace = acaddoc.ModelSpace


        Try
            ' Loads block definitions from gxsystem\BLOCK.dwg under syspath; a failed import is
            ' ignored and the command continues.
            importblocksfromdwg(db, syspath & "\gxsystem\BLOCK.dwg")
        Catch ex As Exception
        End Try


        Dim conn As New OleDbConnection
        Dim pds As New DataSet


        ' The ACE 12.0 provider is tried first, then Jet 4.0; if both fail, the command exits
        ' without a message.
        conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
       
        Try
            conn.Open()
        Catch
            conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
            Try
                conn.Open()
            Catch
                Exit Sub
            End Try
        End Try

        Dim sqlstr As String = "select * from zb"
        Dim comm As New OleDbDataAdapter(sqlstr, conn)
        Dim ds As New DataSet
        comm.Fill(ds)
        Dim n1 As Long
        n1 = ds.Tables(0).Rows.Count
        Dim pm2 As New Autodesk.AutoCAD.Runtime.ProgressMeter()
        Try
            ' An empty table ends the command before the meter starts; otherwise the meter counts
            ' one step per row.
            If n1 = 0 Then
                MsgBox("没有测点数据")
                Exit Sub
            Else
                pm2.SetLimit(n1)
                pm2.Start("测量高程点")
            End If


        Catch


        End Try
        System.Windows.Forms.Application.DoEvents()


        ' cs works as a scale denominator: cs / 1000 = 0.5, so the label offset below is 0.5 * 0.5
        ' = 0.25 drawing units. TextThickness becomes the uniform block scale.
        cs = 500
        Dim TextThickness As Double = 0.5
        Dim SuoFang As Double = 0.5
        Dim angle As Double
        wzs = 0


        ' An AutoCAD runtime error with the first font name retries with 仿宋; any other error
        ' leaves the text style unchanged.
        Try
            db.Textstyle = addtextstyle(db, "FS", "仿宋_GB2312")
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            db.Textstyle = addtextstyle(db, "FS", "仿宋")
        Catch ex As Exception


        End Try


        Dim name As String = ""
        Dim lname As String = ""
        ' CL_GC is created with the components 255, 255, 0; a failure here is ignored.
        Dim cRed As Byte = 255
        Dim cgreen As Byte = 255
        Dim cblue As Byte = 0


        Try
            createlayer("CL_GC", cRed, cgreen, cblue)
        Catch ex As Exception


        End Try
     

        ' Makes CL_GC the current layer for the loop below; if the lookup fails, the current layer
        ' is left as it was.
        Using trans As Transaction = db.TransactionManager.StartTransaction
            Try
                Dim lt As LayerTable = trans.GetObject(db.LayerTableId, OpenMode.ForWrite)
                Dim ltr As New LayerTableRecord
                lname = "CL_GC"
                ltr = trans.GetObject(lt.Item(lname), OpenMode.ForWrite)
                db.Clayer = ltr.ObjectId
            Catch ex As Exception


            End Try
            '绘图----------------------------------------------------------------------
            angle = 0
            Dim objid As Long = 0


            If ds.Tables(0).Rows.Count > 0 Then

                Dim Gao As String = ""
                Dim Did As String = ""
                Dim JDID As String = ""
                Dim k As Long = 0
                For k = 0 To n1 - 1
                    Try


                        Dim x As Double = 0
                        Dim y As Double = 0
                        Dim gc As Double = 0
                        ' The Y column becomes the drawing X coordinate, the X column the drawing
                        ' Y, and H becomes Z. A null or non-numeric value throws here and the row
                        ' is skipped by the Catch.
                        y = ds.Tables(0).Rows.Item(k)("Y")
                        x = ds.Tables(0).Rows.Item(k)("X")
                        gc = ds.Tables(0).Rows.Item(k)("H")


                        ' Rows with a zero coordinate jump to label 111, which still advances the
                        ' meter, so the meter reaches n1.
                        If y = 0 Or x = 0 Then GoTo 111
                        Dim Zp As New Point3d(y, x, gc)


                        addpoint(Zp, objid)
                        angle = 0
                        ' The label sits 0.25 right of and 0.25 below the point: a point at
                        ' (500100, 3000200, 12.3) gets its label at (500100.25, 3000199.75)
                        ' reading 12.30.
                        Dim gcPt As New Point3d(y + 0.5 * (cs / 1000), x - 0.5 * (cs / 1000), gc)
                        Gao = Format(gc, "0.00")

                        addtext(gcPt, Gao, SuoFang, angle)
                        Dim blockname As String
                        blockname = ""
                        ' blockname always ends up as C_GCD, inserted at the point itself with
                        ' scale 0.5 on each axis and rotation wzs of 0.
                        If blockname = "" Then blockname = "C_GCD"
                        Dim scalesxyz As New Scale3d(TextThickness, TextThickness, TextThickness)

                        Insertblockref(blockname, Zp, scalesxyz, wzs)

                    Catch ex As Exception


                    End Try
111:                pm2.MeterProgress()
            
                Next
            End If
            ' There is one commit after all rows; rows that threw were skipped, so everything
            ' drawn before and after them is kept.
            trans.Commit()
        End Using
        Try
            ds.Clear()
            comm.Dispose()
            conn.Close()
        Catch ex As Exception


        End Try


        Try
            pm2.Stop()
        Catch ex As Exception

        End Try


        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        ' ZOOM E is queued to run after the command ends, so the view shows the full drawing
        ' extents.
        doc.SendStringToExecute("ZOOM E ", True, False, True)
        MsgBox("测点展高程完成!")
    End Sub


    ''' <summary>
    ''' The first call builds ThirdPalette with one biantufrm control, docked left at 120 by 600;
    ''' later calls only flip its visibility. Errors are shown in a message box.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("bjcq")> _
    Public Sub bjcq()
        Try
            If Not ThirdPalette Is Nothing Then
                If Not ThirdPalette.Visible Then
                    ThirdPalette.Visible = True
                Else
                    ThirdPalette.Visible = False
                End If
                Exit Sub
            End If
            ThirdPalette = New PaletteSet("管线编辑")
            ThirdPalette.Add("", New biantufrm())
            ThirdPalette.Visible = True
            ThirdPalette.Size = New System.Drawing.Size(120, 600)
            ThirdPalette.Dock = DockSides.Left
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' On Error Resume Next skips every failing line, so a failed pick or insert produces no
    ''' message.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("crdxt")> _
    Public Sub crdxt()
        On Error Resume Next
       
        Dim db As Autodesk.AutoCAD.DatabaseServices.Database = HostApplicationServices.WorkingDatabase()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        acadapp = Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        Dim acadBR As AutoCAD.AcadBlockReference
        Dim blocks(2) As Double
        Dim objec3 As Object
        Dim pathdxt As String = TopoMapFolder
        Dim objec As Object = acaddoc.Utility.GetPoint(, "点插入分幅图位置")
        blocks(0) = objec(0)
        blocks(1) = objec(1)
        Dim Ppath As String
        ' The name joins the 500-unit column from x 80000 (three digits) with the 500-unit row
        ' from y 8000 (two digits). A pick at (81250, 9300) gives 2 and 2, so the file is
        ' 00202.dwg.
        Ppath = Format(Int((blocks(0) - 80000) / 500), "000") & Format(Int((blocks(1) - 8000) / 500), "00")
        ' Insertion is at the origin with unit scale and no rotation, not at the picked point; the
        ' pick only chooses the file.
        blocks(0) = 0
        blocks(1) = 0
        pathdxt = pathdxt & "\" & Ppath & ".dwg"
        ' Exploding copies the sheet's entities into model space, and the reference is then
        ' deleted, leaving loose geometry instead of a block reference.
        acadBR = acaddoc.ModelSpace.InsertBlock(blocks, pathdxt, 1, 1, 1, 0)
        objec3 = acadBR.Explode()
        acadBR.Delete()
    End Sub


    ''' <summary>
    ''' Each cell's frame, label and insert is tried on its own, so one failure does not stop the
    ''' other cells.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("plcrdxt")> _
    Public Sub plcrdxt()


        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        acadapp = Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        Dim acadBR As AutoCAD.AcadBlockReference
        Dim i As Integer, j As Integer, c As Integer, r As Integer
        Dim x1 As Long, y1 As Long, x2 As Long, y2 As Long
        Dim basepoint(2) As Double
        Dim xyp1(2) As Double
        Dim xyp2(2) As Double
        Dim objec3 As Object
        Dim objec As Object
        Dim objec2 As Object
        Dim xyDxt(2) As Double
        Dim pathdxt As String
        Dim FHR As Long
        Dim ptsArray(7) As Double
        Dim x As Integer
        Dim y As Integer
        Dim swa As String = ""


        objec = Nothing
        objec2 = Nothing


        ' FHR keeps 1000 if the integer prompt below throws.
        FHR = 1000
        Try
            acaddoc.Layers.Add("TK")
            acaddoc.ActiveLayer = acaddoc.Layers.Item("TK")
            acaddoc.ActiveTextStyle = acaddoc.TextStyles.Item("standard")
        Catch ex As Exception


        End Try
        Dim myException As Exception
        Dim xround As Long
        Dim yround As Long
        Try
            FHR = acaddoc.Utility.GetInteger("请输入地形图比例尺(1:1000/1:2000/1:5000/1:10000) 1:")
            myException = New Autodesk.AutoCAD.Runtime.Exception()
        Catch ex As Exception
        End Try
        ' xround and yround give the sheet size in 500-unit steps: 1:1000 gives 500 by 500, 1:2000
        ' gives 1000 by 1000, 1:5000 gives 3000 by 2000, and 1:10000 gives 6000 by 4000. Any other
        ' value ends the command.
        If FHR = 1000 Then
            xround = 1
            yround = 1
        ElseIf FHR = 2000 Then
            xround = 2
            yround = 2
        ElseIf FHR = 5000 Then
            xround = 6
            yround = 4
        ElseIf FHR = 10000 Then
            xround = 12
            yround = 8
        Else
            MsgBox("请输入正规比例尺")
            Exit Sub
        End If


        objec = Nothing
        objec2 = Nothing
        Try
            objec = acaddoc.Utility.GetPoint(, "输入第一个点： ")
            objec2 = acaddoc.Utility.GetCorner(objec, "输入第二个点：")


        Catch ex As Exception
            Exit Sub

        End Try
        System.Windows.Forms.Application.DoEvents()


        ' Assigning the picked Doubles to Long rounds them to whole units. The swaps then make
        ' (x1, y1) the lower-left and (x2, y2) the upper-right corner, whatever order the points
        ' were picked in.
        Try
            x1 = (objec(0))
            y1 = (objec(1))
            x2 = (objec2(0))
            y2 = (objec2(1))
            Dim swap As Long
            If x1 > x2 Then


                swap = x2
                x2 = x1
                x1 = swap
            End If
            If y1 > y2 Then


                swap = y1
                y1 = y2
                y2 = swap
            End If
            ' Snaps the lower-left corner down to the sheet grid; at 1:1000, an x of 80730 becomes
            ' 80500.
            x1 = x1 - (x1 Mod (xround * 500))
            y1 = y1 - (y1 Mod (yround * 500))
            ' Mod is already zero here, so these lines shift x1 left by 1000 or 4000. This puts
            ' column edges in line with 80000, since 80000 mod 3000 and 80000 mod 6000 are both
            ' 2000. At 1:5000, x1 = 83700 snaps to 81000 and then becomes 80000.
            If FHR = 5000 Then
                x1 = (x1 - (x1 Mod (xround * 500))) - 1000
            End If
            If FHR = 10000 Then
                x1 = (x1 - (x1 Mod (xround * 500))) - 4000
            End If
            ' Whole sheets from the snapped corner, plus one, so the far corner's sheet is
            ' included: at 1:1000, x1 = 80000 and x2 = 81300 give 1300 \ 500 + 1 = 3 columns.
            c = ((x2 - x1) \ (xround * 500)) + 1
            r = ((y2 - y1) \ (yround * 500)) + 1
        Catch ex As Exception


        End Try
        basepoint(0) = x1
        basepoint(1) = y1
        xyp1(0) = x2
        xyp1(1) = y2
      

        Try
            For i = 1 To r
                For j = 1 To c
                    Try
                        ' Lower-left corner of cell (i, j): columns step in x and rows in y.
                        xyDxt(0) = x1 + (j - 1) * (xround * 500)
                        xyDxt(1) = y1 + (i - 1) * (yround * 500)


                        ' The label anchor is 100 units in x and 200 in y per 500-unit step; the
                        ' text height below is 60 per x step.
                        xyp2(0) = xyDxt(0) + 100 * xround
                        xyp2(1) = xyDxt(1) + 200 * yround
                        ' The vertices trace the frame lower-left, upper-left, upper-right,
                        ' lower-right; Closed adds the side back to the start.
                        ptsArray(0) = xyDxt(0)
                        ptsArray(1) = xyDxt(1)
                        ptsArray(2) = xyDxt(0)
                        ptsArray(3) = xyDxt(1) + 500 * yround
                        ptsArray(4) = xyDxt(0) + 500 * xround
                        ptsArray(5) = xyDxt(1) + 500 * yround
                        ptsArray(6) = xyDxt(0) + 500 * xround
                        ptsArray(7) = xyDxt(1)
                    Catch ex As Exception
                    End Try


                    Try
                        Dim acadPoly As Object = acaddoc.ModelSpace.AddLightWeightPolyline(ptsArray)
                        acadPoly.Closed = 1
                    Catch ex As Exception
                    End Try
              


                    Try
                        ' Cell indices count from (80000, 8000) at this scale; at 1:5000, a cell
                        ' at (83000, 10000) gives x = 1 and y = 1.
                        x = Int((xyDxt(0) - 80000) / (xround * 500))


                        y = Int((xyDxt(1) - 8000) / (yround * 500))


                        ' 1:1000 names use a three-digit column and a two-digit row. The other
                        ' scales put 2, 3 or 4 before a two-digit column and row, so the 1:5000
                        ' cell above is 30101.
                        If FHR = 1000 Then
                            swa = Format(x, "000") & Format(y, "00")
                        ElseIf FHR = 2000 Then
                            swa = "2" & Format(x, "00") & Format(y, "00")
                        ElseIf FHR = 5000 Then
                            swa = "3" & Format(x, "00") & Format(y, "00")
                        ElseIf FHR = 10000 Then
                            swa = "4" & Format(x, "00") & Format(y, "00")
                        End If


                    Catch ex As Exception

                    End Try
                    Try
                        acaddoc.ModelSpace.AddText(swa, xyp2, 60 * xround)
                    Catch ex As Exception

                    End Try

                    pathdxt = TopoMapFolder
                    ' As in crdxt, the sheet is inserted at the origin with unit scale, then
                    ' exploded, and the reference is deleted.
                    basepoint(0) = 0
                    basepoint(1) = 0
                    pathdxt = pathdxt & "\" & swa & ".dwg"
                    ' A sheet file that fails to insert, such as one missing from the folder, is
                    ' skipped, and the further sheets are still processed.
                    Try
                        acadBR = acaddoc.ModelSpace.InsertBlock(basepoint, pathdxt, 1, 1, 1, 0)
                        objec3 = acadBR.Explode()
                        acadBR.Delete()
                    Catch ex As Exception
                    End Try
               
                Next
            Next
        Catch ex As Exception

        End Try
        Try
            ' Layer 0 is made active again after all cells, so later drawing does not land on TK.
            acaddoc.ActiveLayer = acaddoc.Layers.Item("0")


            Try


            Catch ex As Exception

            End Try
            ed.WriteMessage("插入地形图完成!")
        Catch ex As Exception
        End Try
888:
    End Sub
   

End Class
