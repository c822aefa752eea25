' Edits pipeline points and pipeline lines of a survey project through PropertyGrid1, and keeps an
' Access database (opened through OleDb) and the active AutoCAD drawing in step. The new-object
' button puts a fresh or copied point or line object into the grid and sets add, and GetZB can
' fill its coordinates from a pick in the drawing. The save button then either inserts the record
' and draws a block or line with its label, or updates the record and moves the entity held in
' SelectedEntity. The delete button removes the record and erases that entity, and the locate
' button zooms around the selected object. add, SelectedEntity, SerialNumberTable and acaddoc are
' shared by these handlers, so save and delete act on whatever entity an earlier step left in
' SelectedEntity. Throughout, a record's X坐标 is drawn on the drawing's Y axis and its Y坐标 on the
' drawing's X axis.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

''' <summary>
''' Panel form whose handlers share the add flag and rowIndex. add decides whether a save runs
''' Insert or Update on the grid object, and it stops the delete handler from acting on an object
''' that was never saved. rowIndex holds the last right-clicked row of DataGridView1.
''' </summary>
Public Class pointsx

    Private Sub Panel2_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub

    ''' <summary>
    ''' Starts a drawing command rather than selecting anything itself; any result of that command
    ''' reaches this form through state outside this handler.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        Dim acaddoc As Document = Application.DocumentManager.MdiActiveDocument
        ' SendStringToExecute queues the text on the command line and runs it after this handler
        ' returns. The trailing space acts as Enter. The flags activate the document, do not wrap
        ' up an inactive document, and echo the command.
        acaddoc.SendStringToExecute("_sxcx ", True, False, True)       '选择管线点
    End Sub

    ''' <summary>
    ''' Save handler. In add mode it inserts the grid object into the database and draws it.
    ''' Otherwise it updates the record and moves the existing entity in SelectedEntity to the
    ''' edited coordinates. The concrete type of the grid object picks the branch, and an object of
    ''' any other type is not saved or drawn.
    ''' </summary>
    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        ' The survey database is opened with the ACE provider first and with the older Jet
        ' provider second, so both provider installs can open the same .mdb path. If neither
        ' opens, the handler exits without a message and nothing is saved.
        Dim sjkconn As New System.Data.OleDb.OleDbConnection
        sjkconn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
        Try
            sjkconn.Open()
        Catch
            sjkconn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
            Try
                sjkconn.Open()
            Catch
                Exit Sub
            End Try
        End Try

        ' A second connection to the system standard database under Module1.syspath is passed to
        ' Insert, Update and GetManholeCode next to the survey connection. It has the same
        ' two-provider fallback and the same silent exit.
        Dim SysconConn As New System.Data.OleDb.OleDbConnection
        SysconConn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Module1.syspath & "/gxsystem/GXSJBZK_SZ.mdb"
        Try
            SysconConn.Open()
        Catch
            SysconConn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Module1.syspath & "/gxsystem/GXSJBZK_SZ.mdb"
            Try
                SysconConn.Open()
            Catch
                Exit Sub
            End Try
        End Try

        ' The COM document is fetched here because the drawing steps below use COM members
        ' (Layers, ActiveLayer, HandleToObject, ModelSpace.AddText).
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        Dim blkname, dalei As String
        ' add is true only after the new-object handler has prepared an unsaved object, so this
        ' branch creates a record and new entities.
        If add = True Then
            ' The grid object is the same instance the user edited, so its property values are
            ' written straight to the database.
            Dim selectobj As Object = PropertyGrid1.SelectedObject
            If TypeOf selectobj Is GXPoint.GSPoint Then          '钢塑管
                Dim 管线点 As GXPoint.GSPoint = selectobj
                管线点.Insert(sjkconn, SysconConn, Module1.ProjectName, Module1.ProjectCode)
                ' The check runs after Insert. The number on the point is compared with the number
                ' the counter would produce, ZoneCode & category & counter. If the user typed a
                ' different number, the counter goes back by one so the skipped value can be
                ' handed out again. Example: for category JS with a counter of 16 the expected
                ' number ends in JS16; if the user entered one ending in JS99, the counter returns
                ' to 15.
                If 管线点.管点预编点号 <> Module1.ZoneCode & 管线点.管线点类别 & SerialNumberTable(管线点.管线点类别).ToString Then
                    SerialNumberTable(管线点.管线点类别) -= 1
                End If
                dalei = 管线点.管线点类别
                ' Getdalei maps the point's category to its main class. GetManholeCode then picks
                ' the block name from that class, the attachment (附属物), the point feature (点特征)
                ' and the system database.
                blkname = Getdalei(dalei)
                Dim fhm As String = Module1.GetManholeCode(blkname, dalei, 管线点.附属物, 管线点.点特征, SysconConn)
                ' The symbol goes on the layer from GetLayerName_L and its label on the layer from
                ' GetLayerName_T. The active layer is switched before each add because new COM
                ' entities take the current layer.
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_L(dalei))
                ' The block is inserted at (Y坐标, X坐标) with scale 0.5 and rotation 0. Its handle is
                ' turned back into a COM object and kept in SelectedEntity, so later update and
                ' delete calls can use late-bound members such as insertionPoint and erase.
                SelectedEntity = acaddoc.HandleToObject(insertblockref(fhm, New Point3d(管线点.Y坐标, 管线点.X坐标, 0), New Scale3d(0.5, 0.5, 0.5), 0).Handle.ToString())
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_T(dalei))
                ' The point number label sits 0.25 up and 0.25 right of the symbol's insertion
                ' point. Example: a point with X坐标 = 200 and Y坐标 = 100 gets its block at drawing
                ' (100, 200) and its label at (100.25, 200.25).
                addtext(New Point3d(管线点.Y坐标 + 0.25, 管线点.X坐标 + 0.25, 0), 管线点.管点预编点号, 1, 0)
            ElseIf TypeOf selectobj Is GXPoint.PSPoint Then             '污水管
                Dim 管线点 As GXPoint.PSPoint = selectobj
                管线点.Insert(sjkconn, SysconConn, Module1.ProjectName, Module1.ProjectCode)
                If 管线点.管点预编点号 <> Module1.ZoneCode & 管线点.管线点类别 & SerialNumberTable(管线点.管线点类别).ToString Then
                    SerialNumberTable(管线点.管线点类别) -= 1
                End If
                dalei = 管线点.管线点类别
                blkname = Getdalei(dalei)
                Dim fhm As String = Module1.GetManholeCode(blkname, dalei, 管线点.附属物, 管线点.点特征, SysconConn)
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_L(dalei))
                SelectedEntity = acaddoc.HandleToObject(insertblockref(fhm, New Point3d(管线点.Y坐标, 管线点.X坐标, 0), New Scale3d(0.5, 0.5, 0.5), 0).Handle.ToString())
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_T(dalei))
                addtext(New Point3d(管线点.Y坐标 + 0.25, 管线点.X坐标 + 0.25, 0), 管线点.管点预编点号, 1, 0)
            ElseIf TypeOf selectobj Is GXPoint.DLPoint Then
                Dim 管线点 As GXPoint.DLPoint = selectobj
                管线点.Insert(sjkconn, SysconConn, Module1.ProjectName, Module1.ProjectCode)
                If 管线点.管点预编点号 <> Module1.ZoneCode & 管线点.管线点类别 & SerialNumberTable(管线点.管线点类别).ToString Then
                    SerialNumberTable(管线点.管线点类别) -= 1
                End If
                dalei = 管线点.管线点类别
                blkname = Getdalei(dalei)
                Dim fhm As String = Module1.GetManholeCode(blkname, dalei, 管线点.附属物, 管线点.点特征, SysconConn)
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_L(dalei))
                SelectedEntity = acaddoc.HandleToObject(insertblockref(fhm, New Point3d(管线点.Y坐标, 管线点.X坐标, 0), New Scale3d(0.5, 0.5, 0.5), 0).Handle.ToString())
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_T(dalei))
                addtext(New Point3d(管线点.Y坐标 + 0.25, 管线点.X坐标 + 0.25, 0), 管线点.管点预编点号, 1, 0)
            ElseIf TypeOf selectobj Is GXPoint.TXPoint Then
                Dim 管线点 As GXPoint.TXPoint = selectobj
                管线点.Insert(sjkconn, SysconConn, Module1.ProjectName, Module1.ProjectCode)
                If 管线点.管点预编点号 <> Module1.ZoneCode & 管线点.管线点类别 & SerialNumberTable(管线点.管线点类别).ToString Then
                    SerialNumberTable(管线点.管线点类别) -= 1
                End If
                dalei = 管线点.管线点类别
                blkname = Getdalei(dalei)
                Dim fhm As String = Module1.GetManholeCode(blkname, dalei, 管线点.附属物, 管线点.点特征, SysconConn)
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_L(dalei))
                SelectedEntity = acaddoc.HandleToObject(insertblockref(fhm, New Point3d(管线点.Y坐标, 管线点.X坐标, 0), New Scale3d(0.5, 0.5, 0.5), 0).Handle.ToString())
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_T(dalei))
                addtext(New Point3d(管线点.Y坐标 + 0.25, 管线点.X坐标 + 0.25, 0), 管线点.管点预编点号, 1, 0)
            ElseIf TypeOf selectobj Is GXPoint.RQPoint Then
                Dim 管线点 As GXPoint.RQPoint = selectobj
                管线点.Insert(sjkconn, SysconConn, Module1.ProjectName, Module1.ProjectCode)
                If 管线点.管点预编点号 <> Module1.ZoneCode & 管线点.管线点类别 & SerialNumberTable(管线点.管线点类别).ToString Then
                    SerialNumberTable(管线点.管线点类别) -= 1
                End If
                dalei = 管线点.管线点类别
                blkname = Getdalei(dalei)
                Dim fhm As String = Module1.GetManholeCode(blkname, dalei, 管线点.附属物, 管线点.点特征, SysconConn)
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_L(dalei))
                SelectedEntity = acaddoc.HandleToObject(insertblockref(fhm, New Point3d(管线点.Y坐标, 管线点.X坐标, 0), New Scale3d(0.5, 0.5, 0.5), 0).Handle.ToString())
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_T(dalei))
                addtext(New Point3d(管线点.Y坐标 + 0.25, 管线点.X坐标 + 0.25, 0), 管线点.管点预编点号, 1, 0)
            ElseIf TypeOf selectobj Is GXPoint.GYPoint Then
                Dim 管线点 As GXPoint.GYPoint = selectobj
                管线点.Insert(sjkconn, SysconConn, Module1.ProjectName, Module1.ProjectCode)
                If 管线点.管点预编点号 <> Module1.ZoneCode & 管线点.管线点类别 & SerialNumberTable(管线点.管线点类别).ToString Then
                    SerialNumberTable(管线点.管线点类别) -= 1
                End If
                dalei = 管线点.管线点类别
                blkname = Getdalei(dalei)
                Dim fhm As String = Module1.GetManholeCode(blkname, dalei, 管线点.附属物, 管线点.点特征, SysconConn)
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_L(dalei))
                SelectedEntity = acaddoc.HandleToObject(insertblockref(fhm, New Point3d(管线点.Y坐标, 管线点.X坐标, 0), New Scale3d(0.5, 0.5, 0.5), 0).Handle.ToString())
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_T(dalei))
                addtext(New Point3d(管线点.Y坐标 + 0.25, 管线点.X坐标 + 0.25, 0), 管线点.管点预编点号, 1, 0)
            ElseIf TypeOf selectobj Is GXPoint.QTPoint Then
                Dim 管线点 As GXPoint.QTPoint = selectobj
                管线点.Insert(sjkconn, SysconConn, Module1.ProjectName, Module1.ProjectCode)
                If 管线点.管点预编点号 <> Module1.ZoneCode & 管线点.管线点类别 & SerialNumberTable(管线点.管线点类别).ToString Then
                    SerialNumberTable(管线点.管线点类别) -= 1
                End If
                dalei = 管线点.管线点类别
                blkname = Getdalei(dalei)
                Dim fhm As String = Module1.GetManholeCode(blkname, dalei, 管线点.附属物, 管线点.点特征, SysconConn)
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_L(dalei))
                SelectedEntity = acaddoc.HandleToObject(insertblockref(fhm, New Point3d(管线点.Y坐标, 管线点.X坐标, 0), New Scale3d(0.5, 0.5, 0.5), 0).Handle.ToString())
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_T(dalei))
                addtext(New Point3d(管线点.Y坐标 + 0.25, 管线点.X坐标 + 0.25, 0), 管线点.管点预编点号, 1, 0)
            ElseIf TypeOf selectobj Is GXLine.GSLine Then
                Dim 管线 As GXLine.GSLine = selectobj
                管线.Insert(sjkconn, SysconConn, Module1.ProjectName, Module1.ProjectCode)
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_L(管线.管线类别))
                ' Both ends are built as (Y, X) so the line lies in the same swapped axes as the
                ' point symbols.
                Dim qdpoint As New Point3d(管线.起点Y, 管线.起点X, 0), zdpoint As New Point3d(管线.终点Y, 管线.终点X, 0)
                ' The line entity made by addline becomes SelectedEntity, so an update in the same
                ' session can read its StartPoint and EndPoint.
                SelectedEntity = acaddoc.HandleToObject(Module1.addline(qdpoint, zdpoint, 0).Handle.ToString())
                ' jd is the rotation for the label and linejd is the direction from start to end;
                ' they differ by PI when the start lies to the right of the end in the drawing.
                ' pspos is a three-element array, the form AddText takes as its insertion point.
                Dim jd As Double, pspos(2) As Double, linejd As Double, linex As Double, liney As Double
                ' Equal Y values mean the ends share a drawing x, so the line is vertical on
                ' screen and Atan cannot be used because its divisor would be zero. A start above
                ' the end (larger X) gives 3*PI/2; a start below gives PI/2.
                If 管线.起点X > 管线.终点X And 管线.起点Y = 管线.终点Y Then
                    jd = Trim(Str(3 * PI / 2))
                    linejd = Trim(Str(3 * PI / 2))
                End If
                If 管线.起点X < 管线.终点X And 管线.起点Y = 管线.终点Y Then
                    jd = Trim(Str(PI / 2))
                    linejd = Trim(Str(PI / 2))
                End If
                ' When the start lies to the right in the drawing, Atan of dy/dx gives an angle in
                ' (-PI/2, PI/2), which keeps the label upright, while linejd adds PI to point from
                ' start to end. Example: start X=4, Y=3 and end X=0, Y=0 give jd = Atan(4/3) ≈
                ' 0.927 and linejd ≈ 4.069.
                If 管线.起点Y > 管线.终点Y Then
                    jd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                    linejd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y)) + PI
                End If
                ' With the start to the left, the same Atan already points from start to end, so
                ' jd and linejd match. When both ends are equal, none of the four cases applies
                ' and jd stays 0.
                If 管线.起点Y < 管线.终点Y Then
                    jd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                    linejd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                End If
                ' The label is moved 0.3 off the midpoint, across the line. Because Atan returns
                ' values inside (-PI/2, PI/2), this case is reached only by the vertical 3*PI/2
                ' case, where the label moves 0.3 toward smaller drawing x.
                If jd > PI / 2 And jd <= 3 * PI / 2 Then
                    liney = (管线.起点Y + 管线.终点Y) / 2 + 0.3 * Math.Sin(jd)
                    linex = (管线.起点X + 管线.终点X) / 2 - 0.3 * Math.Cos(jd)
                End If
                ' For every other jd the offset is along (-Sin(jd), Cos(jd)), to the left of
                ' direction jd. Example: start X=0, Y=0 and end X=3, Y=4 give jd = Atan(0.75) ≈
                ' 0.644 and a midpoint at drawing (2, 1.5), so the label goes to about (1.82,
                ' 1.74).
                If jd <= PI / 2 Or jd > 3 * PI / 2 Then
                    liney = (管线.起点Y + 管线.终点Y) / 2 - 0.3 * Math.Sin(jd)
                    linex = (管线.起点X + 管线.终点X) / 2 + 0.3 * Math.Cos(jd)
                End If
                ' The label goes on the T layer, while the line was drawn on the L layer of the
                ' same category.
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_T(管线.管线类别))
                ' pspos is filled in drawing order: liney, built from the Y fields, is the drawing
                ' x, and linex is the drawing y.
                pspos(0) = liney
                pspos(1) = linex
                ' AcadText AddText takes the string, the insertion point and the height in that
                ' order. So the line's size is the text placed and 1 is its height.
                Dim text As AutoCAD.AcadText = acaddoc.ModelSpace.AddText(管线.管径或断面尺寸, pspos, 1)
                ' AcadText.Rotation is in radians, so jd is used as computed. Vertical lines give
                ' labels at PI/2 or 3*PI/2.
                text.Rotation = jd
            ElseIf TypeOf selectobj Is GXLine.PSLine Then
                Dim 管线 As GXLine.PSLine = selectobj
                管线.Insert(sjkconn, SysconConn, Module1.ProjectName, Module1.ProjectCode)
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_L(管线.管线类别))
                Dim qdpoint As New Point3d(管线.起点Y, 管线.起点X, 0), zdpoint As New Point3d(管线.终点Y, 管线.终点X, 0)
                SelectedEntity = acaddoc.HandleToObject(Module1.addline(qdpoint, zdpoint, 0).Handle.ToString())
                Dim jd As Double, pspos(2) As Double, linejd As Double, linex As Double, liney As Double
                If 管线.起点X > 管线.终点X And 管线.起点Y = 管线.终点Y Then
                    jd = Trim(Str(3 * PI / 2))
                    linejd = Trim(Str(3 * PI / 2))
                End If
                If 管线.起点X < 管线.终点X And 管线.起点Y = 管线.终点Y Then
                    jd = Trim(Str(PI / 2))
                    linejd = Trim(Str(PI / 2))
                End If
                If 管线.起点Y > 管线.终点Y Then
                    jd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                    linejd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y)) + PI
                End If
                If 管线.起点Y < 管线.终点Y Then
                    jd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                    linejd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                End If
                If jd > PI / 2 And jd <= 3 * PI / 2 Then
                    liney = (管线.起点Y + 管线.终点Y) / 2 + 0.3 * Math.Sin(jd)
                    linex = (管线.起点X + 管线.终点X) / 2 - 0.3 * Math.Cos(jd)
                End If
                If jd <= PI / 2 Or jd > 3 * PI / 2 Then
                    liney = (管线.起点Y + 管线.终点Y) / 2 - 0.3 * Math.Sin(jd)
                    linex = (管线.起点X + 管线.终点X) / 2 + 0.3 * Math.Cos(jd)
                End If
                ' The block is scaled 0.5 and rotated by linejd, the start-to-end direction, not
                ' by the label angle. The active layer is still the L layer at this point, so the
                ' block shares the line's layer.
                insertblockref("PS_LX", New Point3d((管线.起点Y + 管线.终点Y) / 2, (管线.起点X + 管线.终点X) / 2, 0), New Scale3d(0.5, 0.5, 0.5), linejd)
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_T(管线.管线类别))
                pspos(0) = liney
                pspos(1) = linex
                Dim text As AutoCAD.AcadText = acaddoc.ModelSpace.AddText(管线.管径或断面尺寸, pspos, 1)
                text.Rotation = jd
            ElseIf TypeOf selectobj Is GXLine.DLLine Then
                Dim 管线 As GXLine.DLLine = selectobj
                管线.Insert(sjkconn, SysconConn, Module1.ProjectName, Module1.ProjectCode)
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_L(管线.管线类别))
                Dim qdpoint As New Point3d(管线.起点Y, 管线.起点X, 0), zdpoint As New Point3d(管线.终点Y, 管线.终点X, 0)
                SelectedEntity = acaddoc.HandleToObject(Module1.addline(qdpoint, zdpoint, 0).Handle.ToString())
                Dim jd As Double, pspos(2) As Double, linejd As Double, linex As Double, liney As Double
                If 管线.起点X > 管线.终点X And 管线.起点Y = 管线.终点Y Then
                    jd = Trim(Str(3 * PI / 2))
                    linejd = Trim(Str(3 * PI / 2))
                End If
                If 管线.起点X < 管线.终点X And 管线.起点Y = 管线.终点Y Then
                    jd = Trim(Str(PI / 2))
                    linejd = Trim(Str(PI / 2))
                End If
                If 管线.起点Y > 管线.终点Y Then
                    jd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                    linejd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y)) + PI
                End If
                If 管线.起点Y < 管线.终点Y Then
                    jd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                    linejd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                End If
                If jd > PI / 2 And jd <= 3 * PI / 2 Then
                    liney = (管线.起点Y + 管线.终点Y) / 2 + 0.3 * Math.Sin(jd)
                    linex = (管线.起点X + 管线.终点X) / 2 - 0.3 * Math.Cos(jd)
                End If
                If jd <= PI / 2 Or jd > 3 * PI / 2 Then
                    liney = (管线.起点Y + 管线.终点Y) / 2 - 0.3 * Math.Sin(jd)
                    linex = (管线.起点X + 管线.终点X) / 2 + 0.3 * Math.Cos(jd)
                End If
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_T(管线.管线类别))
                pspos(0) = liney
                pspos(1) = linex
                Dim text As AutoCAD.AcadText = acaddoc.ModelSpace.AddText(管线.管径或断面尺寸, pspos, 1)
                text.Rotation = jd
            ElseIf TypeOf selectobj Is GXLine.TXLine Then
                Dim 管线 As GXLine.TXLine = selectobj
                管线.Insert(sjkconn, SysconConn, Module1.ProjectName, Module1.ProjectCode)
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_L(管线.管线类别))
                Dim qdpoint As New Point3d(管线.起点Y, 管线.起点X, 0), zdpoint As New Point3d(管线.终点Y, 管线.终点X, 0)
                SelectedEntity = acaddoc.HandleToObject(Module1.addline(qdpoint, zdpoint, 0).Handle.ToString())
                Dim jd As Double, pspos(2) As Double, linejd As Double, linex As Double, liney As Double
                If 管线.起点X > 管线.终点X And 管线.起点Y = 管线.终点Y Then
                    jd = Trim(Str(3 * PI / 2))
                    linejd = Trim(Str(3 * PI / 2))
                End If
                If 管线.起点X < 管线.终点X And 管线.起点Y = 管线.终点Y Then
                    jd = Trim(Str(PI / 2))
                    linejd = Trim(Str(PI / 2))
                End If
                If 管线.起点Y > 管线.终点Y Then
                    jd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                    linejd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y)) + PI
                End If
                If 管线.起点Y < 管线.终点Y Then
                    jd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                    linejd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                End If
                If jd > PI / 2 And jd <= 3 * PI / 2 Then
                    liney = (管线.起点Y + 管线.终点Y) / 2 + 0.3 * Math.Sin(jd)
                    linex = (管线.起点X + 管线.终点X) / 2 - 0.3 * Math.Cos(jd)
                End If
                If jd <= PI / 2 Or jd > 3 * PI / 2 Then
                    liney = (管线.起点Y + 管线.终点Y) / 2 - 0.3 * Math.Sin(jd)
                    linex = (管线.起点X + 管线.终点X) / 2 + 0.3 * Math.Cos(jd)
                End If
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_T(管线.管线类别))
                pspos(0) = liney
                pspos(1) = linex
                Dim text As AutoCAD.AcadText = acaddoc.ModelSpace.AddText(管线.管径或断面尺寸, pspos, 1)
                text.Rotation = jd
            ElseIf TypeOf selectobj Is GXLine.RQLine Then
                Dim 管线 As GXLine.RQLine = selectobj
                管线.Insert(sjkconn, SysconConn, Module1.ProjectName, Module1.ProjectCode)
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_L(管线.管线类别))
                Dim qdpoint As New Point3d(管线.起点Y, 管线.起点X, 0), zdpoint As New Point3d(管线.终点Y, 管线.终点X, 0)
                SelectedEntity = acaddoc.HandleToObject(Module1.addline(qdpoint, zdpoint, 0).Handle.ToString())
                Dim jd As Double, pspos(2) As Double, linejd As Double, linex As Double, liney As Double
                If 管线.起点X > 管线.终点X And 管线.起点Y = 管线.终点Y Then
                    jd = Trim(Str(3 * PI / 2))
                    linejd = Trim(Str(3 * PI / 2))
                End If
                If 管线.起点X < 管线.终点X And 管线.起点Y = 管线.终点Y Then
                    jd = Trim(Str(PI / 2))
                    linejd = Trim(Str(PI / 2))
                End If
                If 管线.起点Y > 管线.终点Y Then
                    jd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                    linejd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y)) + PI
                End If
                If 管线.起点Y < 管线.终点Y Then
                    jd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                    linejd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                End If
                If jd > PI / 2 And jd <= 3 * PI / 2 Then
                    liney = (管线.起点Y + 管线.终点Y) / 2 + 0.3 * Math.Sin(jd)
                    linex = (管线.起点X + 管线.终点X) / 2 - 0.3 * Math.Cos(jd)
                End If
                If jd <= PI / 2 Or jd > 3 * PI / 2 Then
                    liney = (管线.起点Y + 管线.终点Y) / 2 - 0.3 * Math.Sin(jd)
                    linex = (管线.起点X + 管线.终点X) / 2 + 0.3 * Math.Cos(jd)
                End If
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_T(管线.管线类别))
                pspos(0) = liney
                pspos(1) = linex
                Dim text As AutoCAD.AcadText = acaddoc.ModelSpace.AddText(管线.管径或断面尺寸, pspos, 1)
                text.Rotation = jd
            ElseIf TypeOf selectobj Is GXLine.GYLine Then
                Dim 管线 As GXLine.GYLine = selectobj
                管线.Insert(sjkconn, SysconConn, Module1.ProjectName, Module1.ProjectCode)
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_L(管线.管线类别))
                Dim qdpoint As New Point3d(管线.起点Y, 管线.起点X, 0), zdpoint As New Point3d(管线.终点Y, 管线.终点X, 0)
                SelectedEntity = acaddoc.HandleToObject(Module1.addline(qdpoint, zdpoint, 0).Handle.ToString())
                Dim jd As Double, pspos(2) As Double, linejd As Double, linex As Double, liney As Double
                If 管线.起点X > 管线.终点X And 管线.起点Y = 管线.终点Y Then
                    jd = Trim(Str(3 * PI / 2))
                    linejd = Trim(Str(3 * PI / 2))
                End If
                If 管线.起点X < 管线.终点X And 管线.起点Y = 管线.终点Y Then
                    jd = Trim(Str(PI / 2))
                    linejd = Trim(Str(PI / 2))
                End If
                If 管线.起点Y > 管线.终点Y Then
                    jd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                    linejd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y)) + PI
                End If
                If 管线.起点Y < 管线.终点Y Then
                    jd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                    linejd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                End If
                If jd > PI / 2 And jd <= 3 * PI / 2 Then
                    liney = (管线.起点Y + 管线.终点Y) / 2 + 0.3 * Math.Sin(jd)
                    linex = (管线.起点X + 管线.终点X) / 2 - 0.3 * Math.Cos(jd)
                End If
                If jd <= PI / 2 Or jd > 3 * PI / 2 Then
                    liney = (管线.起点Y + 管线.终点Y) / 2 - 0.3 * Math.Sin(jd)
                    linex = (管线.起点X + 管线.终点X) / 2 + 0.3 * Math.Cos(jd)
                End If
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_T(管线.管线类别))
                pspos(0) = liney
                pspos(1) = linex
                Dim text As AutoCAD.AcadText = acaddoc.ModelSpace.AddText(管线.管径或断面尺寸, pspos, 1)
                text.Rotation = jd
            ElseIf TypeOf selectobj Is GXLine.QTLine Then
                Dim 管线 As GXLine.QTLine = selectobj
                管线.Insert(sjkconn, SysconConn, Module1.ProjectName, Module1.ProjectCode)
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_L(管线.管线类别))
                Dim qdpoint As New Point3d(管线.起点Y, 管线.起点X, 0), zdpoint As New Point3d(管线.终点Y, 管线.终点X, 0)
                SelectedEntity = acaddoc.HandleToObject(Module1.addline(qdpoint, zdpoint, 0).Handle.ToString())
                Dim jd As Double, pspos(2) As Double, linejd As Double, linex As Double, liney As Double
                If 管线.起点X > 管线.终点X And 管线.起点Y = 管线.终点Y Then
                    jd = Trim(Str(3 * PI / 2))
                    linejd = Trim(Str(3 * PI / 2))
                End If
                If 管线.起点X < 管线.终点X And 管线.起点Y = 管线.终点Y Then
                    jd = Trim(Str(PI / 2))
                    linejd = Trim(Str(PI / 2))
                End If
                If 管线.起点Y > 管线.终点Y Then
                    jd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                    linejd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y)) + PI
                End If
                If 管线.起点Y < 管线.终点Y Then
                    jd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                    linejd = Math.Atan((管线.起点X - 管线.终点X) / (管线.起点Y - 管线.终点Y))
                End If
                If jd > PI / 2 And jd <= 3 * PI / 2 Then
                    liney = (管线.起点Y + 管线.终点Y) / 2 + 0.3 * Math.Sin(jd)
                    linex = (管线.起点X + 管线.终点X) / 2 - 0.3 * Math.Cos(jd)
                End If
                If jd <= PI / 2 Or jd > 3 * PI / 2 Then
                    liney = (管线.起点Y + 管线.终点Y) / 2 - 0.3 * Math.Sin(jd)
                    linex = (管线.起点X + 管线.终点X) / 2 + 0.3 * Math.Cos(jd)
                End If
                acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_T(管线.管线类别))
                pspos(0) = liney
                pspos(1) = linex
                Dim text As AutoCAD.AcadText = acaddoc.ModelSpace.AddText(管线.管径或断面尺寸, pspos, 1)
                text.Rotation = jd
            End If
            ' Leaving add mode makes the next save of this object an Update, and it allows the
            ' delete button to act on it.
            add = False     '新增改为假
        Else
            ' Update path. It assumes SelectedEntity is the drawing entity that belongs to the
            ' grid object, a block reference for points or a line for lines.
            Dim selectobj As Object = PropertyGrid1.SelectedObject
            If TypeOf selectobj Is GXPoint.GSPoint Then          '钢塑管
                Dim 管线点 As GXPoint.GSPoint = selectobj
                管线点.Update(sjkconn, SysconConn)
                ' insertionPoint is read through late binding and comes back as an array value,
                ' not a live reference. Changing its items does not move the block until the array
                ' is assigned back.
                Dim insertionPoint As Object = SelectedEntity.insertionPoint
                ' pointb keeps the old position in X坐标, Y坐标 order, taken from drawing index 1 and
                ' index 0, so it can be compared with the record fields.
                Dim pointb(1) As Double
                pointb(0) = insertionPoint(1)
                pointb(1) = insertionPoint(0)
                ' The block is touched only when a coordinate has changed, so saving unchanged
                ' properties writes the record but leaves the drawing alone.
                If 管线点.X坐标 <> pointb(0) Or 管线点.Y坐标 <> pointb(1) Then
                    insertionPoint(1) = 管线点.X坐标
                    insertionPoint(0) = 管线点.Y坐标
                    ' The edited array is written back through the property, and update() redraws
                    ' the block at its new place.
                    SelectedEntity.insertionPoint = insertionPoint
                    SelectedEntity.update()
                    ' ChangeLine receives the old position, the new insertion point and the point
                    ' category.
                    ChangeLine(pointb, insertionPoint, 管线点.管线点类别)
                End If
            ElseIf TypeOf selectobj Is GXPoint.PSPoint Then             '污水管
                Dim 管线点 As GXPoint.PSPoint = selectobj
                管线点.Update(sjkconn, SysconConn)
                Dim insertionPoint As Object = SelectedEntity.insertionPoint
                Dim pointb(1) As Double
                pointb(0) = insertionPoint(1)
                pointb(1) = insertionPoint(0)
                If 管线点.X坐标 <> pointb(0) Or 管线点.Y坐标 <> pointb(1) Then
                    insertionPoint(1) = 管线点.X坐标
                    insertionPoint(0) = 管线点.Y坐标
                    SelectedEntity.insertionPoint = insertionPoint
                    SelectedEntity.update()
                    ChangeLine(pointb, insertionPoint, 管线点.管线点类别)
                End If
            ElseIf TypeOf selectobj Is GXPoint.DLPoint Then
                Dim 管线点 As GXPoint.DLPoint = selectobj
                管线点.Update(sjkconn, SysconConn)
                Dim insertionPoint As Object = SelectedEntity.insertionPoint
                Dim pointb(1) As Double
                pointb(0) = insertionPoint(1)
                pointb(1) = insertionPoint(0)
                If 管线点.X坐标 <> pointb(0) Or 管线点.Y坐标 <> pointb(1) Then
                    insertionPoint(1) = 管线点.X坐标
                    insertionPoint(0) = 管线点.Y坐标
                    SelectedEntity.insertionPoint = insertionPoint
                    SelectedEntity.update()
                    ChangeLine(pointb, insertionPoint, 管线点.管线点类别)
                End If
            ElseIf TypeOf selectobj Is GXPoint.TXPoint Then
                Dim 管线点 As GXPoint.TXPoint = selectobj
                管线点.Update(sjkconn, SysconConn)
                Dim insertionPoint As Object = SelectedEntity.insertionPoint
                Dim pointb(1) As Double
                pointb(0) = insertionPoint(1)
                pointb(1) = insertionPoint(0)
                If 管线点.X坐标 <> pointb(0) Or 管线点.Y坐标 <> pointb(1) Then
                    insertionPoint(1) = 管线点.X坐标
                    insertionPoint(0) = 管线点.Y坐标
                    SelectedEntity.insertionPoint = insertionPoint
                    SelectedEntity.update()
                    ChangeLine(pointb, insertionPoint, 管线点.管线点类别)
                End If
            ElseIf TypeOf selectobj Is GXPoint.RQPoint Then
                Dim 管线点 As GXPoint.RQPoint = selectobj
                管线点.Update(sjkconn, SysconConn)
                Dim insertionPoint As Object = SelectedEntity.insertionPoint
                Dim pointb(1) As Double
                pointb(0) = insertionPoint(1)
                pointb(1) = insertionPoint(0)
                If 管线点.X坐标 <> pointb(0) Or 管线点.Y坐标 <> pointb(1) Then
                    insertionPoint(1) = 管线点.X坐标
                    insertionPoint(0) = 管线点.Y坐标
                    SelectedEntity.insertionPoint = insertionPoint
                    SelectedEntity.update()
                    ChangeLine(pointb, insertionPoint, 管线点.管线点类别)
                End If
            ElseIf TypeOf selectobj Is GXPoint.GYPoint Then
                Dim 管线点 As GXPoint.GYPoint = selectobj
                管线点.Update(sjkconn, SysconConn)
                Dim insertionPoint As Object = SelectedEntity.insertionPoint
                Dim pointb(1) As Double
                pointb(0) = insertionPoint(1)
                pointb(1) = insertionPoint(0)
                If 管线点.X坐标 <> pointb(0) Or 管线点.Y坐标 <> pointb(1) Then
                    insertionPoint(1) = 管线点.X坐标
                    insertionPoint(0) = 管线点.Y坐标
                    SelectedEntity.insertionPoint = insertionPoint
                    SelectedEntity.update()
                    ChangeLine(pointb, insertionPoint, 管线点.管线点类别)
                End If
            ElseIf TypeOf selectobj Is GXPoint.QTPoint Then
                Dim 管线点 As GXPoint.QTPoint = selectobj
                管线点.Update(sjkconn, SysconConn)
                Dim insertionPoint As Object = SelectedEntity.insertionPoint
                Dim pointb(1) As Double
                pointb(0) = insertionPoint(1)
                pointb(1) = insertionPoint(0)
                If 管线点.X坐标 <> pointb(0) Or 管线点.Y坐标 <> pointb(1) Then
                    insertionPoint(1) = 管线点.X坐标
                    insertionPoint(0) = 管线点.Y坐标
                    SelectedEntity.insertionPoint = insertionPoint
                    SelectedEntity.update()
                    ChangeLine(pointb, insertionPoint, 管线点.管线点类别)
                End If
            ElseIf TypeOf selectobj Is GXLine.GSLine Then
                Dim 管线 As GXLine.GSLine = selectobj
                管线.Update(sjkconn, SysconConn)
                ' As with insertionPoint, both ends come back as array copies that must be
                ' assigned back before the line moves.
                Dim l1sp As Object = SelectedEntity.StartPoint, l1ep As Object = SelectedEntity.EndPoint
                ' pointb and pointc keep the old start and end in X, Y order, read from drawing
                ' index 1 and index 0.
                Dim pointb(1) As Double, pointc(1) As Double
                pointb(0) = l1sp(1)                '起点X
                pointb(1) = l1sp(0)                '起点Y
                pointc(0) = l1ep(1)
                pointc(1) = l1ep(0)
                ' Any one of the four coordinates differing rewrites both ends, then update()
                ' redraws the line.
                If l1sp(0) <> 管线.起点Y Or l1sp(1) <> 管线.起点X Or l1ep(0) <> 管线.终点Y Or l1ep(1) <> 管线.终点X Then
                    l1sp(0) = 管线.起点Y
                    l1sp(1) = 管线.起点X
                    l1ep(0) = 管线.终点Y
                    l1ep(1) = 管线.终点X
                    SelectedEntity.StartPoint = l1sp
                    SelectedEntity.EndPoint = l1ep
                    SelectedEntity.update()
                End If
            ElseIf TypeOf selectobj Is GXLine.PSLine Then
                Dim 管线 As GXLine.PSLine = selectobj
                管线.Update(sjkconn, SysconConn)
                Dim l1sp As Object = SelectedEntity.StartPoint, l1ep As Object = SelectedEntity.EndPoint        '点不能用引用,变量可以
                Dim pointb(1) As Double, pointc(1) As Double
                pointb(0) = l1sp(1)                '起点X
                pointb(1) = l1sp(0)                '起点Y
                pointc(0) = l1ep(1)
                pointc(1) = l1ep(0)
                If l1sp(0) <> 管线.起点Y Or l1sp(1) <> 管线.起点X Or l1ep(0) <> 管线.终点Y Or l1ep(1) <> 管线.终点X Then
                    l1sp(0) = 管线.起点Y
                    l1sp(1) = 管线.起点X
                    l1ep(0) = 管线.终点Y
                    l1ep(1) = 管线.终点X
                    SelectedEntity.StartPoint = l1sp
                    SelectedEntity.EndPoint = l1ep
                    SelectedEntity.update()
                End If
            ElseIf TypeOf selectobj Is GXLine.DLLine Then
                Dim 管线 As GXLine.DLLine = selectobj
                管线.Update(sjkconn, SysconConn)
                Dim l1sp As Object = SelectedEntity.StartPoint, l1ep As Object = SelectedEntity.EndPoint        '点不能用引用,变量可以
                Dim pointb(1) As Double, pointc(1) As Double
                pointb(0) = l1sp(1)                '起点X
                pointb(1) = l1sp(0)                '起点Y
                pointc(0) = l1ep(1)
                pointc(1) = l1ep(0)
                If l1sp(0) <> 管线.起点Y Or l1sp(1) <> 管线.起点X Or l1ep(0) <> 管线.终点Y Or l1ep(1) <> 管线.终点X Then
                    l1sp(0) = 管线.起点Y
                    l1sp(1) = 管线.起点X
                    l1ep(0) = 管线.终点Y
                    l1ep(1) = 管线.终点X
                    SelectedEntity.StartPoint = l1sp
                    SelectedEntity.EndPoint = l1ep
                    SelectedEntity.update()
                End If
            ElseIf TypeOf selectobj Is GXLine.TXLine Then
                Dim 管线 As GXLine.TXLine = selectobj
                管线.Update(sjkconn, SysconConn)
                Dim l1sp As Object = SelectedEntity.StartPoint, l1ep As Object = SelectedEntity.EndPoint        '点不能用引用,变量可以
                Dim pointb(1) As Double, pointc(1) As Double
                pointb(0) = l1sp(1)
                pointb(1) = l1sp(0)
                pointc(0) = l1ep(1)
                pointc(1) = l1ep(0)
                If l1sp(0) <> 管线.起点Y Or l1sp(1) <> 管线.起点X Or l1ep(0) <> 管线.终点Y Or l1ep(1) <> 管线.终点X Then
                    l1sp(0) = 管线.起点Y
                    l1sp(1) = 管线.起点X
                    l1ep(0) = 管线.终点Y
                    l1ep(1) = 管线.终点X
                    SelectedEntity.StartPoint = l1sp
                    SelectedEntity.EndPoint = l1ep
                    SelectedEntity.update()
                End If
            ElseIf TypeOf selectobj Is GXLine.RQLine Then
                Dim 管线 As GXLine.RQLine = selectobj
                管线.Update(sjkconn, SysconConn)
                Dim l1sp As Object = SelectedEntity.StartPoint, l1ep As Object = SelectedEntity.EndPoint        '点不能用引用,变量可以
                Dim pointb(1) As Double, pointc(1) As Double
                pointb(0) = l1sp(1)
                pointb(1) = l1sp(0)
                pointc(0) = l1ep(1)
                pointc(1) = l1ep(0)
                If l1sp(0) <> 管线.起点Y Or l1sp(1) <> 管线.起点X Or l1ep(0) <> 管线.终点Y Or l1ep(1) <> 管线.终点X Then
                    l1sp(0) = 管线.起点Y
                    l1sp(1) = 管线.起点X
                    l1ep(0) = 管线.终点Y
                    l1ep(1) = 管线.终点X
                    SelectedEntity.StartPoint = l1sp
                    SelectedEntity.EndPoint = l1ep
                    SelectedEntity.update()
                End If
            ElseIf TypeOf selectobj Is GXLine.GYLine Then
                Dim 管线 As GXLine.GYLine = selectobj
                管线.Update(sjkconn, SysconConn)
                Dim l1sp As Object = SelectedEntity.StartPoint, l1ep As Object = SelectedEntity.EndPoint        '点不能用引用,变量可以
                Dim pointb(1) As Double, pointc(1) As Double
                pointb(0) = l1sp(1)
                pointb(1) = l1sp(0)
                pointc(0) = l1ep(1)
                pointc(1) = l1ep(0)
                If l1sp(0) <> 管线.起点Y Or l1sp(1) <> 管线.起点X Or l1ep(0) <> 管线.终点Y Or l1ep(1) <> 管线.终点X Then
                    l1sp(0) = 管线.起点Y
                    l1sp(1) = 管线.起点X
                    l1ep(0) = 管线.终点Y
                    l1ep(1) = 管线.终点X
                    SelectedEntity.StartPoint = l1sp
                    SelectedEntity.EndPoint = l1ep
                    SelectedEntity.update()
                End If
            ElseIf TypeOf selectobj Is GXLine.QTLine Then
                ' For this line type alone, the ends that moved are also passed to ChangeLine
                ' after the line is rewritten.
                Dim 管线 As GXLine.QTLine = selectobj
                管线.Update(sjkconn, SysconConn)
                Dim l1sp As Object = SelectedEntity.StartPoint, l1ep As Object = SelectedEntity.EndPoint        '点不能用引用,变量可以
                Dim pointb(1) As Double, pointc(1) As Double
                pointb(0) = l1sp(1)
                pointb(1) = l1sp(0)
                pointc(0) = l1ep(1)
                pointc(1) = l1ep(0)
                If l1sp(0) <> 管线.起点Y Or l1sp(1) <> 管线.起点X Or l1ep(0) <> 管线.终点Y Or l1ep(1) <> 管线.终点X Then
                    l1sp(0) = 管线.起点Y
                    l1sp(1) = 管线.起点X
                    l1ep(0) = 管线.终点Y
                    l1ep(1) = 管线.终点X
                    SelectedEntity.StartPoint = l1sp
                    SelectedEntity.EndPoint = l1ep
                    SelectedEntity.update()
                End If
                ' Before the call the start is rebuilt from the record fields and then handed to
                ' ChangeLine with pointb and the line category.
                If l1sp(0) <> pointb(0) Or l1sp(1) <> pointb(1) Then
                    l1sp(1) = 管线.起点X
                    l1sp(0) = 管线.起点Y
                    ChangeLine(pointb, l1sp, 管线.管线类别)
                End If
                If l1ep(0) <> pointc(0) Or l1ep(1) <> pointc(0) Then
                    l1ep(1) = 管线.终点X
                    l1ep(0) = 管线.终点Y
                    ChangeLine(pointc, l1ep, 管线.管线类别)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shared helper. It asks for a point in the drawing and writes it, rounded to 3 decimals, into
    ''' the coordinate properties of the object in the given grid. clickStatus names the property
    ''' being edited and so picks which pair of fields is filled.
    ''' </summary>
    Public Shared Sub GetZB(ByVal clickStatus As String, ByVal PropertyGrid1 As System.Windows.Forms.PropertyGrid)
        Dim pEditor As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim pPtOptions As New PromptPointOptions("" & vbCrLf & "取坐标")
        ' GetPoint blocks until the user picks, types a point or cancels at the prompt.
        Dim pPtRes As PromptPointResult = pEditor.GetPoint(pPtOptions)
        '根据点击状态Select Case clickStatus给赋于相应的控件文本
        If pPtRes.Status = PromptStatus.Cancel Then
            ' A cancelled pick leaves the object and the grid unchanged.
            Exit Sub
        Else
            Dim pt As Point3d = pPtRes.Value
            ' The picked drawing y becomes X坐标 and the drawing x becomes Y坐标. Example: a pick at
            ' (500.12345, 300.98765) sets X坐标 = 300.988 and Y坐标 = 500.123.
            Dim Y As Double = pt.Coordinate(1)
            Dim X As Double = pt.Coordinate(0)
            ' Picking for either coordinate name fills both values from the one point; the start
            ' and the end of a line work the same way.
            If clickStatus = "X坐标" Or clickStatus = "Y坐标" Then
                ' Only point types are filled here. If the grid holds a line or nothing, no branch
                ' matches and the pick is dropped.
                Dim selectobj As Object = PropertyGrid1.SelectedObject
                If TypeOf selectobj Is GXPoint.GSPoint Then          '钢塑管
                    Dim 管线点 As GXPoint.GSPoint = selectobj
                    管线点.X坐标 = Math.Round(Y, 3)
                    管线点.Y坐标 = Math.Round(X, 3)
                ElseIf TypeOf selectobj Is GXPoint.PSPoint Then             '污水管
                    Dim 管线点 As GXPoint.PSPoint = selectobj
                    管线点.X坐标 = Math.Round(Y, 3)
                    管线点.Y坐标 = Math.Round(X, 3)
                ElseIf TypeOf selectobj Is GXPoint.DLPoint Then
                    Dim 管线点 As GXPoint.DLPoint = selectobj
                    管线点.X坐标 = Math.Round(Y, 3)
                    管线点.Y坐标 = Math.Round(X, 3)
                ElseIf TypeOf selectobj Is GXPoint.TXPoint Then
                    Dim 管线点 As GXPoint.TXPoint = selectobj
                    管线点.X坐标 = Math.Round(Y, 3)
                    管线点.Y坐标 = Math.Round(X, 3)
                ElseIf TypeOf selectobj Is GXPoint.RQPoint Then
                    Dim 管线点 As GXPoint.RQPoint = selectobj
                    管线点.X坐标 = Math.Round(Y, 3)
                    管线点.Y坐标 = Math.Round(X, 3)
                ElseIf TypeOf selectobj Is GXPoint.GYPoint Then
                    Dim 管线点 As GXPoint.GYPoint = selectobj
                    管线点.X坐标 = Math.Round(Y, 3)
                    管线点.Y坐标 = Math.Round(X, 3)
                ElseIf TypeOf selectobj Is GXPoint.QTPoint Then
                    Dim 管线点 As GXPoint.QTPoint = selectobj
                    管线点.X坐标 = Math.Round(Y, 3)
                    管线点.Y坐标 = Math.Round(X, 3)
                End If
            ElseIf clickStatus = "起点X" Or clickStatus = "起点Y" Then
                ' The start fields of a line object are filled here; a point object in the grid
                ' matches no branch.
                Dim selectobj As Object = PropertyGrid1.SelectedObject
                If TypeOf selectobj Is GXLine.GSLine Then
                    Dim 管线 As GXLine.GSLine = selectobj
                    管线.起点X = Math.Round(Y, 3)
                    管线.起点Y = Math.Round(X, 3)
                ElseIf TypeOf selectobj Is GXLine.PSLine Then
                    Dim 管线 As GXLine.PSLine = selectobj
                    管线.起点X = Math.Round(Y, 3)
                    管线.起点Y = Math.Round(X, 3)
                ElseIf TypeOf selectobj Is GXLine.DLLine Then
                    Dim 管线 As GXLine.DLLine = selectobj
                    管线.起点X = Math.Round(Y, 3)
                    管线.起点Y = Math.Round(X, 3)
                ElseIf TypeOf selectobj Is GXLine.TXLine Then
                    Dim 管线 As GXLine.TXLine = selectobj
                    管线.起点X = Math.Round(Y, 3)
                    管线.起点Y = Math.Round(X, 3)
                ElseIf TypeOf selectobj Is GXLine.RQLine Then
                    Dim 管线 As GXLine.RQLine = selectobj
                    管线.起点X = Math.Round(Y, 3)
                    管线.起点Y = Math.Round(X, 3)
                ElseIf TypeOf selectobj Is GXLine.GYLine Then
                    Dim 管线 As GXLine.GYLine = selectobj
                    管线.起点X = Math.Round(Y, 3)
                    管线.起点Y = Math.Round(X, 3)
                ElseIf TypeOf selectobj Is GXLine.QTLine Then
                    Dim 管线 As GXLine.QTLine = selectobj
                    管线.起点X = Math.Round(Y, 3)
                    管线.起点Y = Math.Round(X, 3)
                End If
            ElseIf clickStatus = "终点X" Or clickStatus = "终点Y" Then
                ' Same as the start branch, for the end fields.
                Dim selectobj As Object = PropertyGrid1.SelectedObject
                If TypeOf selectobj Is GXLine.GSLine Then
                    Dim 管线 As GXLine.GSLine = selectobj
                    管线.终点X = Math.Round(Y, 3)
                    管线.终点Y = Math.Round(X, 3)
                ElseIf TypeOf selectobj Is GXLine.PSLine Then
                    Dim 管线 As GXLine.PSLine = selectobj
                    管线.终点X = Math.Round(Y, 3)
                    管线.终点Y = Math.Round(X, 3)
                ElseIf TypeOf selectobj Is GXLine.DLLine Then
                    Dim 管线 As GXLine.DLLine = selectobj
                    管线.终点X = Math.Round(Y, 3)
                    管线.终点Y = Math.Round(X, 3)
                ElseIf TypeOf selectobj Is GXLine.TXLine Then
                    Dim 管线 As GXLine.TXLine = selectobj
                    管线.终点X = Math.Round(Y, 3)
                    管线.终点Y = Math.Round(X, 3)
                ElseIf TypeOf selectobj Is GXLine.RQLine Then
                    Dim 管线 As GXLine.RQLine = selectobj
                    管线.终点X = Math.Round(Y, 3)
                    管线.终点Y = Math.Round(X, 3)
                ElseIf TypeOf selectobj Is GXLine.GYLine Then
                    Dim 管线 As GXLine.GYLine = selectobj
                    管线.终点X = Math.Round(Y, 3)
                    管线.终点Y = Math.Round(X, 3)
                ElseIf TypeOf selectobj Is GXLine.QTLine Then
                    Dim 管线 As GXLine.QTLine = selectobj
                    管线.终点X = Math.Round(Y, 3)
                    管线.终点Y = Math.Round(X, 3)
                End If
            ElseIf clickStatus = "管线起始点地面高程" Then
            ElseIf clickStatus = "管线终点地面高程" Then
            ElseIf clickStatus = "地面高程" Then
            End If
            ' clickStatus is passed ByVal, so clearing it here changes only the local copy; the
            ' caller's variable keeps its value.
            clickStatus = ""
            ' The object was changed directly rather than through the grid, so Refresh is needed
            ' for the grid to show the new values.
            PropertyGrid1.Refresh()
        End If

    End Sub
    ''' <summary>
    ''' New-object handler. In copy mode it turns the object already in the grid into an unsaved
    ''' copy. Otherwise it asks for a point or line category and puts a fresh object into the grid.
    ''' In both cases add becomes true, so the next save inserts the object.
    ''' </summary>
    Private Sub ToolStripDropDownButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripDropDownButton1.Click
        ' zilei starts as JS and is replaced either by the copied object's category or by the
        ' dialog's choice before it is used.
        Dim showlayer As Boolean = True, isPoint As Boolean, ilay As SelectLayer, laycode As String, zilei As String = "JS"
        ' Copy mode depends on the check state of the two menu items, which their click handlers
        ' keep mutually exclusive.
        If 复制当前ToolStripMenuItem.Checked = True Then
            Dim selectobj As Object = PropertyGrid1.SelectedObject
            ' With nothing selected, copy mode falls through to the same layer-and-dialog path as
            ' the other mode.
            If selectobj IsNot Nothing Then
                If TypeOf selectobj Is GXPoint.GSPoint Then          '钢塑管
                    Dim 管线点 As GXPoint.GSPoint = selectobj
                    管线点.DataRow = Nothing
                    ' The copy gets the next serial number for its category: the counter goes up
                    ' by one and the number becomes ZoneCode & category & counter. Example: a
                    ' counter of 15 for category JS becomes 16, giving a number that ends in JS16.
                    ' Its coordinates move by 1 in X and Y, so the copy does not lie on top of the
                    ' original.
                    zilei = 管线点.管线点类别
                    SerialNumberTable(zilei) += 1
                    管线点.管点预编点号 = ZoneCode & zilei & SerialNumberTable(zilei).ToString
                    管线点.X坐标 += 1
                    管线点.Y坐标 += 1
                ElseIf TypeOf selectobj Is GXPoint.PSPoint Then             '污水管
                    Dim 管线点 As GXPoint.PSPoint = selectobj
                    管线点._dataRow = Nothing
                    zilei = 管线点.管线点类别
                    SerialNumberTable(zilei) += 1
                    管线点.管点预编点号 = ZoneCode & zilei & SerialNumberTable(zilei).ToString
                    管线点.X坐标 += 1
                    管线点.Y坐标 += 1
                ElseIf TypeOf selectobj Is GXPoint.DLPoint Then
                    Dim 管线点 As GXPoint.DLPoint = selectobj
                    管线点.dr = Nothing
                    zilei = 管线点.管线点类别
                    SerialNumberTable(zilei) += 1
                    管线点.管点预编点号 = ZoneCode & zilei & SerialNumberTable(zilei).ToString
                    管线点.X坐标 += 1
                    管线点.Y坐标 += 1
                ElseIf TypeOf selectobj Is GXPoint.TXPoint Then
                    Dim 管线点 As GXPoint.TXPoint = selectobj
                    管线点.CurrentRow = Nothing
                    zilei = 管线点.管线点类别
                    SerialNumberTable(zilei) += 1
                    管线点.管点预编点号 = ZoneCode & zilei & SerialNumberTable(zilei).ToString
                    管线点.X坐标 += 1
                    管线点.Y坐标 += 1
                ElseIf TypeOf selectobj Is GXPoint.RQPoint Then
                    Dim 管线点 As GXPoint.RQPoint = selectobj
                    管线点.CurrentRow = Nothing
                    zilei = 管线点.管线点类别
                    SerialNumberTable(zilei) += 1
                    管线点.管点预编点号 = ZoneCode & zilei & SerialNumberTable(zilei).ToString
                    管线点.X坐标 += 1
                    管线点.Y坐标 += 1
                ElseIf TypeOf selectobj Is GXPoint.GYPoint Then
                    Dim 管线点 As GXPoint.GYPoint = selectobj
                    zilei = 管线点.管线点类别
                    SerialNumberTable(zilei) += 1
                    管线点.管点预编点号 = ZoneCode & zilei & SerialNumberTable(zilei).ToString
                    管线点.X坐标 += 1
                    管线点.Y坐标 += 1
                ElseIf TypeOf selectobj Is GXPoint.QTPoint Then
                    Dim 管线点 As GXPoint.QTPoint = selectobj
                    管线点._dataRow = Nothing
                    zilei = 管线点.管线点类别
                    SerialNumberTable(zilei) += 1
                    管线点.管点预编点号 = ZoneCode & zilei & SerialNumberTable(zilei).ToString
                    管线点.X坐标 += 1
                    管线点.Y坐标 += 1
                ElseIf TypeOf selectobj Is GXLine.GSLine Then
                    ' A copied line clears its data-row field and both end point numbers, while
                    ' its coordinates and other properties stay as they were.
                    Dim 管线 As GXLine.GSLine = selectobj
                    管线.DataRecord = Nothing
                    管线.起点预编点号 = ""
                    管线.终点预编点号 = ""
                ElseIf TypeOf selectobj Is GXLine.PSLine Then
                    Dim 管线 As GXLine.PSLine = selectobj
                    管线.DataRow = Nothing
                    管线.起点预编点号 = ""
                    管线.终点预编点号 = ""
                ElseIf TypeOf selectobj Is GXLine.DLLine Then
                    Dim 管线 As GXLine.DLLine = selectobj
                    管线.LineRow = Nothing
                    管线.起点预编点号 = ""
                    管线.终点预编点号 = ""
                ElseIf TypeOf selectobj Is GXLine.TXLine Then
                    Dim 管线 As GXLine.TXLine = selectobj
                    管线.LineRow = Nothing
                    管线.起点预编点号 = ""
                    管线.终点预编点号 = ""
                ElseIf TypeOf selectobj Is GXLine.RQLine Then
                    Dim 管线 As GXLine.RQLine = selectobj
                    管线.ProjectRow = Nothing
                    管线.起点预编点号 = ""
                    管线.终点预编点号 = ""
                ElseIf TypeOf selectobj Is GXLine.GYLine Then
                    Dim 管线 As GXLine.GYLine = selectobj
                    管线.Row = Nothing
                    管线.起点预编点号 = ""
                    管线.终点预编点号 = ""
                ElseIf TypeOf selectobj Is GXLine.QTLine Then
                    Dim 管线 As GXLine.QTLine = selectobj
                    管线.Row = Nothing
                    管线.起点预编点号 = ""
                    管线.终点预编点号 = ""
                End If
                ' The copied object stays in the grid as the same instance, so the user edits it
                ' and the save handler inserts it as a new record.
                add = True
                Exit Sub
            End If
        End If
        ' The non-copy path takes the category from the current drawing layer.
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        Dim layname As String = acaddoc.ActiveLayer.Name           '获取当前图层
        ' Only the fourteen layer names listed here are accepted. Any other current layer shows a
        ' message and ends the handler before any object is made.
        If layname <> "JL" And layname <> "JT" And layname <> "YL" And layname <> "YT" And layname <> "WL" And _
        layname <> "WT" And layname <> "LL" And layname <> "LT" And layname <> "DL" And layname <> "DT" And _
        layname <> "RL" And layname <> "RT" And layname <> "GL" And layname <> "GT" Then
            MsgBox("请选择管线图层!")
            Exit Sub
        End If
        ' GetTypeName turns the layer name into the code that SelectLayer opens with.
        laycode = GetTypeName(layname)
        isPoint = True
        ilay = New SelectLayer(laycode)
        ' The dialog reports whether a point or a line is wanted and its category. Closing it
        ' without OK leaves the grid and add unchanged.
        If ilay.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            isPoint = ilay.isPoint
            zilei = ilay.LayerType
            ' The main class from Getdalei chooses the concrete class; a class not named in the
            ' list falls to the QT types.
            Dim dalei As String = Getdalei(zilei)          '获取管线点大类表示
            If isPoint = True Then                          '以下为生成新分属性
                If dalei = "GS" Then     '钢塑管
                    ' Each new object is built with the survey database path and then given the
                    ' chosen category, which later picks its layers and block on save.
                    Dim newPoint As New GXPoint.GSPoint(Module1.SurveyDbPath)
                    newPoint.管线点类别 = zilei
                    PropertyGrid1.SelectedObject = newPoint
                ElseIf dalei = "PS" Then            '排水
                    Dim newPoint As New GXPoint.PSPoint(Module1.SurveyDbPath)
                    newPoint.管线点类别 = zilei
                    PropertyGrid1.SelectedObject = newPoint
                ElseIf dalei = "DL" Then
                    Dim newPoint As New GXPoint.DLPoint(Module1.SurveyDbPath)
                    newPoint.管线点类别 = zilei
                    PropertyGrid1.SelectedObject = newPoint
                ElseIf dalei = "TX" Then
                    Dim newPoint As New GXPoint.TXPoint(Module1.SurveyDbPath)
                    newPoint.管线点类别 = zilei
                    PropertyGrid1.SelectedObject = newPoint
                ElseIf dalei = "RQ" Then
                    Dim newPoint As New GXPoint.RQPoint(Module1.SurveyDbPath)
                    newPoint.管线点类别 = zilei
                    PropertyGrid1.SelectedObject = newPoint
                ElseIf dalei = "GY" Then
                    Dim newPoint As New GXPoint.GYPoint(Module1.SurveyDbPath)
                    newPoint.管线点类别 = zilei
                    PropertyGrid1.SelectedObject = newPoint
                Else
                    Dim newPoint As New GXPoint.QTPoint(Module1.SurveyDbPath)
                    newPoint.管线点类别 = zilei
                    PropertyGrid1.SelectedObject = newPoint
                End If
                ' The grid now holds an unsaved point, so the next save goes down the Insert path.
                add = True
            Else                                              '以下生成新管线属性
                ' Same choice of class by main class for lines; the category goes into 管线类别.
                If dalei = "GS" Then
                    Dim newLine As New GXLine.GSLine(Module1.SurveyDbPath)
                    newLine.管线类别 = zilei
                    PropertyGrid1.SelectedObject = newLine
                ElseIf dalei = "PS" Then
                    Dim newLine As New GXLine.PSLine(Module1.SurveyDbPath)
                    newLine.管线类别 = zilei
                    PropertyGrid1.SelectedObject = newLine
                ElseIf dalei = "DL" Then
                    Dim newLine As New GXLine.DLLine(Module1.SurveyDbPath)
                    newLine.管线类别 = zilei
                    PropertyGrid1.SelectedObject = newLine
                ElseIf dalei = "TX" Then
                    Dim newLine As New GXLine.TXLine(Module1.SurveyDbPath)
                    newLine.管线类别 = zilei
                    PropertyGrid1.SelectedObject = newLine
                ElseIf dalei = "RQ" Then
                    Dim newLine As New GXLine.RQLine(Module1.SurveyDbPath)
                    newLine.管线类别 = zilei
                    PropertyGrid1.SelectedObject = newLine
                ElseIf dalei = "GY" Then
                    Dim newLine As New GXLine.GYLine(Module1.SurveyDbPath)
                    newLine.管线类别 = zilei
                    PropertyGrid1.SelectedObject = newLine
                Else
                    Dim newLine As New GXLine.QTLine(Module1.SurveyDbPath)
                    newLine.管线类别 = zilei
                    PropertyGrid1.SelectedObject = newLine
                End If
                ' The grid now holds an unsaved line, so the next save inserts it.
                add = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Delete handler. It removes the record of the grid object from the survey database and then
    ''' erases SelectedEntity from the drawing.
    ''' </summary>
    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        ' Nothing happens if the survey database file is missing. It opens with the same
        ' ACE-then-Jet fallback as the save handler and exits without a message if both fail.
        If IO.File.Exists(Module1.SurveyDbPath) Then
            Dim sjkconn As New System.Data.OleDb.OleDbConnection
            sjkconn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
            Try
                sjkconn.Open()
            Catch
                sjkconn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
                Try
                    sjkconn.Open()
                Catch
                    Exit Sub
                End Try
            End Try
            Dim selectobj As Object = PropertyGrid1.SelectedObject      '删除命令
            ' An object still in add mode has no record and no entity yet, so the delete is
            ' skipped for it.
            If selectobj IsNot Nothing AndAlso add = False Then
                If TypeOf selectobj Is GXPoint.GSPoint Then          '钢塑管
                    Dim 管线点 As GXPoint.GSPoint = selectobj
                    管线点.deletePoint(sjkconn)
                    ' The record is removed first and the entity second. The entity erased is
                    ' whatever SelectedEntity holds, not one looked up from the record.
                    SelectedEntity.erase()
                ElseIf TypeOf selectobj Is GXPoint.PSPoint Then             '污水管
                    Dim 管线点 As GXPoint.PSPoint = selectobj
                    管线点.deletePoint(sjkconn)
                    SelectedEntity.erase()
                ElseIf TypeOf selectobj Is GXPoint.DLPoint Then
                    Dim 管线点 As GXPoint.DLPoint = selectobj
                    管线点.deletePoint(sjkconn)
                    SelectedEntity.erase()
                ElseIf TypeOf selectobj Is GXPoint.TXPoint Then
                    Dim 管线点 As GXPoint.TXPoint = selectobj
                    管线点.deletePoint(sjkconn)
                    SelectedEntity.erase()
                ElseIf TypeOf selectobj Is GXPoint.RQPoint Then
                    Dim 管线点 As GXPoint.RQPoint = selectobj
                    管线点.deletePoint(sjkconn)
                    SelectedEntity.erase()
                ElseIf TypeOf selectobj Is GXPoint.GYPoint Then
                    Dim 管线点 As GXPoint.GYPoint = selectobj
                    管线点.deletePoint(sjkconn)
                    SelectedEntity.erase()
                ElseIf TypeOf selectobj Is GXPoint.QTPoint Then
                    Dim 管线点 As GXPoint.QTPoint = selectobj
                    管线点.deletePoint(sjkconn)
                    SelectedEntity.erase()
                ElseIf TypeOf selectobj Is GXLine.GSLine Then
                    Dim 管线 As GXLine.GSLine = selectobj
                    管线.DeleteLine(sjkconn)
                    SelectedEntity.erase()
                ElseIf TypeOf selectobj Is GXLine.PSLine Then
                    Dim 管线 As GXLine.PSLine = selectobj
                    管线.DeleteLine(sjkconn)
                    SelectedEntity.erase()
                ElseIf TypeOf selectobj Is GXLine.DLLine Then
                    Dim 管线 As GXLine.DLLine = selectobj
                    管线.DeleteLine(sjkconn)
                    SelectedEntity.erase()
                ElseIf TypeOf selectobj Is GXLine.TXLine Then
                    Dim 管线 As GXLine.TXLine = selectobj
                    管线.DeleteLine(sjkconn)
                    SelectedEntity.erase()
                ElseIf TypeOf selectobj Is GXLine.RQLine Then
                    Dim 管线 As GXLine.RQLine = selectobj
                    管线.DeleteLine(sjkconn)
                    SelectedEntity.erase()
                ElseIf TypeOf selectobj Is GXLine.GYLine Then
                    Dim 管线 As GXLine.GYLine = selectobj
                    管线.DeleteLine(sjkconn)
                    SelectedEntity.erase()
                ElseIf TypeOf selectobj Is GXLine.QTLine Then
                    Dim 管线 As GXLine.QTLine = selectobj
                    管线.DeleteLine(sjkconn)
                    SelectedEntity.erase()
                End If
            End If
            ' Errors from Close are ignored so that a failed close cannot interrupt the end of the
            ' handler.
            Try
                sjkconn.Close()
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Only the grid selection is cleared. add keeps its value, and a later save with no selection
    ''' matches no branch.
    ''' </summary>
    Private Sub ToolStripButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton4.Click
        PropertyGrid1.SelectedObject = Nothing
    End Sub

    ''' <summary>
    ''' Locate handler. It builds a window around the selected object and sends a zoom-window
    ''' command to the drawing.
    ''' </summary>
    Private Sub ToolStripButton5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton5.Click      '定位
        Dim selectobj As Object = PropertyGrid1.SelectedObject
        If selectobj IsNot Nothing Then
            ' Both corners are built in drawing order: index 0 comes from the Y field and index 1
            ' from the X field.
            Dim pointbb(2) As Double, pointss(2) As Double
            If TypeOf selectobj Is GXPoint.GSPoint Then
                Dim selectedPoint As GXPoint.GSPoint = selectobj
                ' For a point the window is a 20 by 20 square centred on it. Example: X坐标 = 200,
                ' Y坐标 = 100 give corners (110, 210) and (90, 190).
                pointbb(0) = selectedPoint.Y坐标 + 10
                pointbb(1) = selectedPoint.X坐标 + 10
                pointss(0) = selectedPoint.Y坐标 - 10
                pointss(1) = selectedPoint.X坐标 - 10
            ElseIf TypeOf selectobj Is GXPoint.PSPoint Then
                Dim selectedPoint As GXPoint.PSPoint = selectobj
                pointbb(0) = selectedPoint.Y坐标 + 10
                pointbb(1) = selectedPoint.X坐标 + 10
                pointss(0) = selectedPoint.Y坐标 - 10
                pointss(1) = selectedPoint.X坐标 - 10
            ElseIf TypeOf selectobj Is GXPoint.DLPoint Then
                Dim selectedPoint As GXPoint.DLPoint = selectobj
                pointbb(0) = selectedPoint.Y坐标 + 10
                pointbb(1) = selectedPoint.X坐标 + 10
                pointss(0) = selectedPoint.Y坐标 - 10
                pointss(1) = selectedPoint.X坐标 - 10
            ElseIf TypeOf selectobj Is GXPoint.TXPoint Then
                Dim selectedPoint As GXPoint.TXPoint = selectobj
                pointbb(0) = selectedPoint.Y坐标 + 10
                pointbb(1) = selectedPoint.X坐标 + 10
                pointss(0) = selectedPoint.Y坐标 - 10
                pointss(1) = selectedPoint.X坐标 - 10
            ElseIf TypeOf selectobj Is GXPoint.RQPoint Then
                Dim selectedPoint As GXPoint.RQPoint = selectobj
                pointbb(0) = selectedPoint.Y坐标 + 10
                pointbb(1) = selectedPoint.X坐标 + 10
                pointss(0) = selectedPoint.Y坐标 - 10
                pointss(1) = selectedPoint.X坐标 - 10
            ElseIf TypeOf selectobj Is GXPoint.GYPoint Then
                Dim selectedPoint As GXPoint.GYPoint = selectobj
                pointbb(0) = selectedPoint.Y坐标 + 10
                pointbb(1) = selectedPoint.X坐标 + 10
                pointss(0) = selectedPoint.Y坐标 - 10
                pointss(1) = selectedPoint.X坐标 - 10
            ElseIf TypeOf selectobj Is GXPoint.QTPoint Then
                Dim selectedPoint As GXPoint.QTPoint = selectobj
                pointbb(0) = selectedPoint.Y坐标 + 10
                pointbb(1) = selectedPoint.X坐标 + 10
                pointss(0) = selectedPoint.Y坐标 - 10
                pointss(1) = selectedPoint.X坐标 - 10
            ElseIf TypeOf selectobj Is GXLine.GSLine Then
                Dim selectedLine As GXLine.GSLine = selectobj
                ' For a line one corner is the start moved +10 in both axes and the other is the
                ' end moved -10, so the window covers the line with a margin when the start lies
                ' up and right of the end.
                pointbb(0) = selectedLine.起点Y + 10
                pointbb(1) = selectedLine.起点X + 10
                pointss(0) = selectedLine.终点Y - 10
                pointss(1) = selectedLine.终点X - 10
            ElseIf TypeOf selectobj Is GXLine.PSLine Then
                Dim selectedLine As GXLine.PSLine = selectobj
                pointbb(0) = selectedLine.起点Y + 10
                pointbb(1) = selectedLine.起点X + 10
                pointss(0) = selectedLine.终点Y - 10
                pointss(1) = selectedLine.终点X - 10
            ElseIf TypeOf selectobj Is GXLine.DLLine Then
                Dim selectedLine As GXLine.DLLine = selectobj
                pointbb(0) = selectedLine.起点Y + 10
                pointbb(1) = selectedLine.起点X + 10
                pointss(0) = selectedLine.终点Y - 10
                pointss(1) = selectedLine.终点X - 10
            ElseIf TypeOf selectobj Is GXLine.TXLine Then
                Dim selectedLine As GXLine.TXLine = selectobj
                pointbb(0) = selectedLine.起点Y + 10
                pointbb(1) = selectedLine.起点X + 10
                pointss(0) = selectedLine.终点Y - 10
                pointss(1) = selectedLine.终点X - 10
            ElseIf TypeOf selectobj Is GXLine.RQLine Then
                Dim selectedLine As GXLine.RQLine = selectobj
                pointbb(0) = selectedLine.起点Y + 10
                pointbb(1) = selectedLine.起点X + 10
                pointss(0) = selectedLine.终点Y - 10
                pointss(1) = selectedLine.终点X - 10
            ElseIf TypeOf selectobj Is GXLine.GYLine Then
                Dim selectedLine As GXLine.GYLine = selectobj
                pointbb(0) = selectedLine.起点Y + 10
                pointbb(1) = selectedLine.起点X + 10
                pointss(0) = selectedLine.终点Y - 10
                pointss(1) = selectedLine.终点X - 10
            ElseIf TypeOf selectobj Is GXLine.QTLine Then
                Dim selectedLine As GXLine.QTLine = selectobj
                pointbb(0) = selectedLine.起点Y + 10
                pointbb(1) = selectedLine.起点X + 10
                pointss(0) = selectedLine.终点Y - 10
                pointss(1) = selectedLine.终点X - 10
            End If
            ' The corners are sent as "x,y" text to the ZOOM command with the W option. The
            ' trailing space ends the last point entry.
            acaddoc.SendCommand("zoom w " & pointbb(0) & "," & pointbb(1) & " " & pointss(0) & "," & pointss(1) & " ")
        End If
    End Sub

    Sub New()

        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。

    End Sub

    ''' <summary>
    ''' True from the moment the new-object handler prepares an object until the save handler
    ''' inserts it.
    ''' </summary>
    Public add As Boolean = False

    ''' <summary>
    ''' Selects copy mode for the new-object button and unchecks the other choice.
    ''' </summary>
    Private Sub 复制当前ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 复制当前ToolStripMenuItem.Click
        复制当前ToolStripMenuItem.Checked = True
        无任何属性ToolStripMenuItem.Checked = False
    End Sub

    ''' <summary>
    ''' Selects the non-copy mode, in which the new-object button builds a fresh object from the
    ''' current layer.
    ''' </summary>
    Private Sub 无任何属性ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 无任何属性ToolStripMenuItem.Click
        复制当前ToolStripMenuItem.Checked = False
        无任何属性ToolStripMenuItem.Checked = True
    End Sub

    ''' <summary>
    ''' Fills DataGridView1 with the lines that start at point number dh. Column 0 holds the point
    ''' number and column 1 the line's zdh. When ps is true, lines are split by the value of their
    ''' flowdir column.
    ''' </summary>
    Public Sub cxljgx(ByVal dh As String, ByVal DataGridView1 As DataGridView, ByVal ps As Boolean)
        ' This method tries Jet first and ACE second, the reverse of the button handlers. It shows
        ' a message and leaves the grid as it was if neither opens.
        Dim connStr As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
        Dim conn As New OleDb.OleDbConnection
        conn.ConnectionString = connStr
        Try
            conn.Open()
        Catch
            connStr = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
            conn.ConnectionString = connStr
            Try
                conn.Open()
            Catch
                MsgBox("打开项目失败")
                Exit Sub
            End Try
        End Try
        ' The grid is cleared only after the connection opens, so a failed open keeps the previous
        ' rows.
        DataGridView1.Rows.Clear()
        ' With ps true, rows with flowdir '+' come first, each with dh in column 0. Rows with
        ' flowdir '-' follow with an empty column 0.
        If ps = True Then
            Dim sel As String = "select * from line where qdh = ? and flowdir = '+'" '查询完全与参数匹配的管线
            Dim strReader As New OleDbDataAdapter(sel, conn) '构造适配器
            ' OleDb binds ? markers by position, so the parameter name is only a label. A Nothing
            ' dh is sent as an empty string.
            strReader.SelectCommand.Parameters.AddWithValue("@qdh", If(dh, ""))
            Dim dataSet1 As New System.Data.DataTable
            strReader.Fill(dataSet1)
            For i As Integer = 0 To dataSet1.Rows.Count - 1
                Dim zdh As String = dataSet1.Rows(i).Item("zdh")
                Dim row As String() = New String() {dh, zdh}
                DataGridView1.Rows.Add(row)
            Next
            ' If no '+' line starts at dh, one row with dh and an empty second column is still
            ' added, so the point shows in the grid.
            If dataSet1.Rows.Count = 0 Then
                Dim row As String() = New String() {dh, ""}
                DataGridView1.Rows.Add(row)
            End If
            '测试通过无法显示数字
            sel = "select * from line where qdh = ? and flowdir = '-'" '查询完全与参数匹配的管线
            strReader = New OleDbDataAdapter(sel, conn) '构造适配器
            strReader.SelectCommand.Parameters.AddWithValue("@qdh", If(dh, ""))
            dataSet1 = New System.Data.DataTable
            strReader.Fill(dataSet1)
            For j As Integer = 0 To dataSet1.Rows.Count - 1
                ' The '-' rows also read the zdh column; only the first column is left empty to
                ' set them apart from the '+' rows.
                Dim qdh As String = dataSet1.Rows(j).Item("zdh")
                Dim row As String() = New String() {"", qdh}
                DataGridView1.Rows.Add(row)
            Next
        Else
            ' With ps false, every line starting at dh is listed whatever its flowdir. dh appears
            ' only in the first row, and no row is added when nothing matches.
            Dim sel As String = "select * from line where qdh = ?" '查询完全与参数匹配的管线
            Dim strReader As New OleDbDataAdapter(sel, conn) '构造适配器
            strReader.SelectCommand.Parameters.AddWithValue("@qdh", If(dh, ""))
            Dim dataSet1 As New System.Data.DataTable
            strReader.Fill(dataSet1)
            For i As Integer = 0 To dataSet1.Rows.Count - 1
                Dim zdh As String = dataSet1.Rows(i).Item("zdh")
                If i = 0 Then
                    Dim row As String() = New String() {dh, zdh}
                    DataGridView1.Rows.Add(row)
                Else
                    Dim row As String() = New String() {"", zdh}
                    DataGridView1.Rows.Add(row)
                End If
            Next
        End If
        ' Close errors are ignored.
        Try
            conn.Close()
        Catch
        End Try
    End Sub    '查询沿当前点的流向管线

    ''' <summary>
    ''' Looks up lines whose zdh equals dh and checks each line's qdh against column 2 of
    ''' DataGridView1, keeping an unmatched one in startdh.
    ''' </summary>
    Private Sub AddFX(ByVal dh As String)
        Dim connStr As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
        Dim conn As New OleDb.OleDbConnection
        conn.ConnectionString = connStr
        Try
            conn.Open()
        Catch
            connStr = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
            conn.ConnectionString = connStr
            Try
                conn.Open()
            Catch
                MsgBox("打开项目失败")
                Exit Sub
            End Try
        End Try
        Dim startdh As String = ""
        ' The query matches lines ending at dh, the reverse of the qdh query in cxljgx.
        Dim sel As String = "select * from Line where zdh = ?"
        Dim strReader As New OleDbDataAdapter(sel, conn) '构造适配器
        strReader.SelectCommand.Parameters.AddWithValue("@zdh", If(dh, ""))
        Dim dataSet As New System.Data.DataTable
        strReader.Fill(dataSet)
        '遍历数据集
        For i As Integer = 0 To dataSet.Rows.Count - 1
            ' The local zdh here holds the line's qdh value, the far end of a line that ends at
            ' dh.
            Dim zdh As String = dataSet.Rows(i).Item("qdh")
            Dim panduan As Boolean = False
            ' panduan becomes true when the grid already holds this number, and only numbers that
            ' stay unmatched are stored in startdh.
            For j As Integer = 0 To DataGridView1.Rows.Count - 1
                Dim qdh As String = DataGridView1.Rows(i).Cells(2).Value
                If qdh = zdh Then
                    panduan = True
                    Exit For
                End If
            Next
            If panduan = False Then
                startdh = zdh
            End If
        Next
        Try
            conn.Close()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Only a right click on a row header is handled. It records the row index in rowIndex and
    ''' opens ContextMenuStrip1.
    ''' </summary>
    Private Sub DataGridView1_RowHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.RowHeaderMouseClick
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            rowIndex = e.RowIndex
            ContextMenuStrip1.Show(e.Location)
        End If
    End Sub
    ''' <summary>
    ''' Set only by the right-click handler above; it is -1 for a click on the column header row.
    ''' </summary>
    Public rowIndex As Integer
    ''' <summary>
    ''' Opens the 连接关系 form for the point number in the first cell of the grid's first row.
    ''' </summary>
    Private Sub 编辑ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 编辑ToolStripMenuItem.Click           '修改连接关系
        ' The number is read from row 0, column 0, which cxljgx fills with dh whenever it adds at
        ' least one row.
        Dim qdh As String = DataGridView1.Rows(0).Cells(0).Value
        Dim fmlxgx As New 连接关系
        fmlxgx.StartNodeCode = qdh
        ' Show opens the form without blocking, so this panel stays usable while it is open.
        fmlxgx.Show()
    End Sub
End Class
