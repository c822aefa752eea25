' Provides AutoCAD commands for batch drawing edits: trimming lines at a picked rectangle, hiding
' or showing layers, moving entities to a "dxt" layer, deleting block references by name in the
' open drawing or in every drawing of a folder, and opening a batch-edit form. Some commands drive
' AutoCAD through its COM objects (AcadApplication, SendCommand, ModelSpace enumeration) and
' others through managed transactions. The layer commands pass layer names to the class's
' closelayer, openlayer and createlayer helpers. The class fields acadapp, acaddoc,
' TopoMapCatalog, kwj and dxtlcml are shared state that these commands read or assign.
Imports System
Imports System.Data.OleDb
Imports System.Drawing
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.FileIO
Imports System.Collections.Generic
Imports System.Data.Common
Imports System.IO.File
Imports NPOI.XSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Partial Public Class PipelineCommands
    Implements IExtensionApplication

#Region "自动延伸"
    ''' <summary>
    ''' Asks for two corners, then draws the rectangle one edge at a time. After drawing each edge
    ''' it sends a TRIM command that uses that new edge as the cutting edge and a fence just outside
    ''' it as the objects to trim.
    ''' </summary>
    <CommandMethod("jxqt")>
    Public Sub ExtendBoundaryLines()
        ' Every error jumps to the handler below, which ends the command, so no edge is drawn or
        ' trimmed on empty or wrong coordinates.
        On Error GoTo 111
        Dim s(2) As Double
        Dim u(2) As Double
        Dim acadline(4) As AutoCAD.AcadLine
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        Dim removedCount As Integer
        ' Deletes every existing selection set so that the later Add("SSET") does not collide with
        ' a name already in use; Item(0) is used each time because each deletion shifts the
        ' remaining sets down.
        Dim num As Integer = acaddoc.SelectionSets.Count
        While removedCount < num
            Dim sstemp As AutoCAD.AcadSelectionSet = acaddoc.SelectionSets.Item(0)
            sstemp.Delete()
            removedCount += 1
        End While
        Dim sset As AutoCAD.AcadSelectionSet = acaddoc.SelectionSets.Add("SSET")
        Dim acadgroupcodes(1) As Integer
        Dim acadobj(1) As Object
        acadgroupcodes(0) = 0
        acadobj(0) = "LINE"
        acadgroupcodes(1) = 8
        acadobj(1) = "*"
        acaddoc.Utility.Prompt(vbCr & "请选择两个角点定义要延伸的对象集合...")
        Dim acadpoint1 As Object = acaddoc.Utility.GetPoint(, "请框线范围")
        Dim acadpoint2 As Object = acaddoc.Utility.GetCorner(acadpoint1, "")
        Dim x1, x2, y1, y2, xx As Double
        x1 = acadpoint1(0)
        y1 = acadpoint1(1)
        x2 = acadpoint2(0)
        y2 = acadpoint2(1)
        ' Normalises the corners so that (x1,y1) is lower-left and (x2,y2) is upper-right. For
        ' example, picks (10,3) and (2,8) give x1=2, x2=10, y1=3, y2=8, so the fence offsets below
        ' always point outward.
        If x1 > x2 Then
            xx = x2
            x2 = x1
            x1 = xx
        End If
        If y1 > y2 Then
            xx = y1
            y1 = y2
            y2 = xx
        End If
        s(0) = x1 : s(1) = y1 : s(2) = 0.0#
        u(0) = x1 : u(1) = y2 : u(2) = 0.0#
        ' Left edge, from (x1,y1) up to (x1,y2).
        acadline(1) = acaddoc.ModelSpace.AddLine(s, u)
        acaddoc.SendCommand("Trim ")
        ' Picking at the start point of the edge just drawn selects it as the cutting edge, and
        ' the trailing spaces end the cutting-edge selection.
        acaddoc.SendCommand(s(0) & "," & s(1) & "  ")
        ' Each fence runs 0.1 outside its edge and 0.1 past both ends, so only the parts outside
        ' the rectangle are trimmed; for the left edge with x1=2, y1=5, y2=8 that is
        ' (1.9,4.9) to (1.9,8.1).
        acaddoc.SendCommand("F " & (s(0) - 0.1) & "," & (s(1) - 0.1) & " " & (u(0) - 0.1) & "," & (u(1) + 0.1) & "  ")
        ' The extra space ends the TRIM command before the next edge is drawn.
        acaddoc.SendCommand(" ")
        ' Top edge, from (x1,y2) to (x2,y2); its fence is raised 0.1 above y2.
        u(0) = x2 : u(1) = y2 : u(2) = 0.0#
        s(0) = x1 : s(1) = y2 : s(2) = 0.0#
        acadline(2) = acaddoc.ModelSpace.AddLine(s, u)
        acaddoc.SendCommand("Trim ")
        acaddoc.SendCommand(s(0) & "," & s(1) & "  ")
        acaddoc.SendCommand("F " & (s(0) - 0.1) & "," & (s(1) + 0.1) & " " & (u(0) + 0.1) & "," & (u(1) + 0.1) & "  ")
        acaddoc.SendCommand(" ")
        ' Right edge, from (x2,y2) down to (x2,y1); its fence is shifted 0.1 right of x2.
        s(0) = x2 : s(1) = y2 : s(2) = 0.0#
        u(0) = x2 : u(1) = y1 : u(2) = 0.0#
        acadline(3) = acaddoc.ModelSpace.AddLine(s, u)
        acaddoc.SendCommand("Trim ")
        acaddoc.SendCommand(s(0) & "," & s(1) & "  ")
        acaddoc.SendCommand("F " & (s(0) + 0.1) & "," & (s(1) + 0.1) & " " & (u(0) + 0.1) & "," & (u(1) - 0.1) & "  ")
        acaddoc.SendCommand(" ")
        ' Bottom edge, from (x2,y1) to (x1,y1); its fence is lowered 0.1 below y1.
        u(0) = x1 : u(1) = y1 : u(2) = 0.0#
        s(0) = x2 : s(1) = y1 : s(2) = 0.0#
        acadline(4) = acaddoc.ModelSpace.AddLine(s, u)
        acaddoc.SendCommand("Trim ")
        acaddoc.SendCommand(s(0) & "," & s(1) & "  ")
        acaddoc.SendCommand("F " & (s(0) + 0.1) & "," & (s(1) - 0.1) & " " & (u(0) - 0.1) & "," & (u(1) - 0.1) & "  ")
        acaddoc.SendCommand(" ")
        ' Leaves before the handler so that a run with no error does not fall into it.
        Exit Sub
111:
        ' Both listed codes and any other error end the command; only unlisted codes
        ' are shown to the user first.
        Select Case Err().Number
            Case -2145320928
                Resume 888
            Case -2145320944
                Resume 888
            Case Else
                MsgBox(Err().Number)
                Resume 888
        End Select
888:
    End Sub
#End Region


#Region "关闭当前图层的图层"
    ''' <summary>
    ''' Hides layers rather than moving anything: the layer of each selected entity is passed to
    ''' closelayer. The per-entity transaction only reads the entity, so the drawing's own objects
    ''' are not changed here. A layer shared by several selected entities is passed once per entity.
    ''' </summary>
    <CommandMethod("gbdxtc")>
    Public Sub MoveSelectedToLayer()
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim res As PromptSelectionResult = ed.GetSelection
        Dim ss As SelectionSet = res.Value
        If res.Status = PromptStatus.OK Then
            For Each entId As ObjectId In ss.GetObjectIds
                Dim dt As New DataTable
                Dim dict As New DBDictionary
                Using trans As Transaction = db.TransactionManager.StartTransaction
                    Dim ent As Entity = trans.GetObject(entId, OpenMode.ForRead, True)
                    Dim layer As String = ent.Layer.ToString
                    closelayer(layer)

                    trans.Commit()
                End Using
            Next
        End If
    End Sub

#End Region

#Region "关闭图层"
    ''' <summary>
    ''' Hides every layer that none of the selected entities is on. Each layer in the layer table is
    ''' compared against the layers of all selected entities, so the work grows with layers times
    ''' selected entities.
    ''' </summary>
    <CommandMethod("gbqttc")>
    Public Sub DeleteUnusedLayers()
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim res As PromptSelectionResult = ed.GetSelection
        Dim ss As SelectionSet = res.Value
        If res.Status = PromptStatus.OK Then

            Dim dt As New DataTable
            Dim dict As New DBDictionary
            Using objtrans As Transaction = db.TransactionManager.StartTransaction
                Dim LayerTable As LayerTable = objtrans.GetObject(db.LayerTableId, OpenMode.ForRead)
                For Each layerid As ObjectId In LayerTable
                    Dim record As LayerTableRecord = objtrans.GetObject(layerid, OpenMode.ForRead)
                    Dim ssa As String = record.Name
                    ' Acts as a flag: it becomes "1" as soon as any selected entity is found on
                    ' this layer, which keeps that layer visible.
                    Dim flga As String = "0"
                    For Each entId As ObjectId In ss.GetObjectIds
                        Dim ent As Entity = objtrans.GetObject(entId, OpenMode.ForRead, True)
                        Dim layer As String = ent.Layer
                        If ssa = layer Then
                            flga = "1"
                        End If
                    Next
                    If flga = "0" Then
                        closelayer(ssa)
                    End If
                Next
                objtrans.Commit()
            End Using
        End If
    End Sub

#End Region

#Region "打开所有图层"
    ''' <summary>
    ''' Passes only layers whose IsOff flag is set to openlayer. Layers that are on but frozen or
    ''' locked are not touched by this command.
    ''' </summary>
    <CommandMethod("dksytc")>
    Public Sub TurnOnOffLayers()
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim dt As DataTable
        Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
        dt = New DataTable
        Dim dict As New DBDictionary
        Using trans As Transaction = db.TransactionManager.StartTransaction
            Dim layertable As LayerTable = trans.GetObject(db.LayerTableId, OpenMode.ForRead)
            For Each layerid As ObjectId In layertable
                Dim record As LayerTableRecord = trans.GetObject(layerid, OpenMode.ForRead)
                Dim layer As String = record.Name.ToString
                If record.IsOff = True Then
                    openlayer(layer)
                End If
            Next
            trans.Commit()
        End Using
    End Sub


#End Region

#Region "移动到dxt图层"
    ''' <summary>
    ''' Moves each selected entity onto the "dxt" layer and sets it to take its colour from that
    ''' layer.
    ''' </summary>
    <CommandMethod("gdxtys")>
    Public Sub MoveSelectedToDxtLayer()
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim res As PromptSelectionResult = ed.GetSelection
        Dim ss As SelectionSet = res.Value
        If res.Status = PromptStatus.OK Then
            Try
                ' Creates the target layer with RGB 102,102,102; a failure here is ignored so that
                ' the move still runs, for example when the layer can already be used.
                createlayer("dxt", 102, 102, 102)
            Catch ex As System.Exception

            End Try
            Try
                For Each entId As ObjectId In ss.GetObjectIds
                    Try
                    Dim dt As New DataTable
                    Dim dict As New DBDictionary
                    Using trans As Transaction = db.TransactionManager.StartTransaction
                        Dim ent As Entity = trans.GetObject(entId, OpenMode.ForWrite, True)
                        Dim layer As String = ent.Layer.ToString
                        ent.Layer = "dxt"
                        ' Colour index 256 is ByLayer, so the moved entity shows the colour of the
                        ' "dxt" layer.
                        ent.ColorIndex = 256
                        ' Each entity commits in its own transaction; an entity that fails is
                        ' reported and the loop goes on with the next one.
                        trans.Commit()
                    End Using
                    Catch ex As System.Exception
                        ed.WriteMessage(vbLf & ex.Message)
                    End Try
                Next
            Catch ex As System.Exception

            End Try
        End If
    End Sub

#End Region

#Region "删除所有同名块"
    ''' <summary>
    ''' Deletes from model space every block reference whose name equals that of the picked block
    ''' reference, including the picked one. With On Error Resume Next, any failing step is skipped
    ''' silently and the command carries on.
    ''' </summary>
    <CommandMethod("scksydx")>
    Public Sub DeleteMatchingBlocks()
        On Error Resume Next
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim acaddoc As AutoCAD.AcadDocument
        Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim res As PromptEntityResult = ed.GetEntity("请选择图形")
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        Using ts As Transaction = db.TransactionManager.StartTransaction
            Dim objid As ObjectId = res.ObjectId
            Dim obj As Object = ts.GetObject(objid, OpenMode.ForWrite, True)
            Dim pro_type As String = ""
            ' The block name is taken only when the picked object is a BlockReference; for any
            ' other kind of entity, pro_type keeps its initial value.
            If obj.GetType.Name = "BlockReference" Then
                pro_type = obj.name
            End If

            ' The scan and the deletions go through the COM model space, not through the
            ' transaction opened above.
            Dim AllBlock = acaddoc.ModelSpace.GetEnumerator
            While AllBlock.MoveNext

                Dim AllBlock_name As AutoCAD.AcadObject = AllBlock.Current
                If AllBlock_name.EntityName = "AcDbBlockReference" Then
                    ' Name is read late-bound through CObj because the AcadObject type does not
                    ' expose it.
                    Dim AllBlock_name_s As String = CObj(AllBlock_name).name
                    If AllBlock_name_s = pro_type Then
                        AllBlock_name.Delete()
                    End If

                End If
            End While

            ts.Commit()
        End Using

    End Sub

#End Region

#Region "显示批量处理窗体"
    ''' <summary>
    ''' Shows the batch-edit form modally, so the command returns only after the form is closed.
    ''' </summary>
    <CommandMethod("txplclck")>
    Public Sub ShowLayerDialog()
        Dim ccc As New DrawingEditForm
        ccc.ShowDialog()
    End Sub

#End Region

#Region "批量删除块"
    '删除路径中的蓝图图号
    <CommandMethod("plsck")>
    Public Sub DeleteBlocksFromDrawings()
        ' Handles each .dwg file in TopoMapCatalog in turn. The command opens the drawing, deletes
        ' the model-space block references whose names are listed one per line in the file kwj,
        ' saves the result under the same file name in dxtlcml, and closes it. Under On Error
        ' Resume Next, a failure skips only that statement.
        On Error Resume Next
        Dim acadapp As AutoCAD.AcadApplication
        Dim acaddoc As AutoCAD.AcadDocument
        Dim modelSpaceObject As AutoCAD.AcadObject
        Dim Sstmp3 As String
        Dim blockName As String
        Sstmp3 = Dir(TopoMapCatalog + "\*.dwg")
        ' Only a message is shown; the loop below then does not run because Sstmp3 is empty, and
        ' the completion message is still shown.
        If Sstmp3 = "" Then
            MsgBox("请选择图形目录")
        End If
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        While Sstmp3 <> ""
            ' The second argument opens the drawing read-only, which is why the result is written
            ' with SaveAs to another folder.
            acaddoc = acadapp.Documents.Open(TopoMapCatalog + "\" + Sstmp3, True)
            '打开图形
            FileOpen(1, kwj, Microsoft.VisualBasic.OpenMode.Input)
            ' The kwj file is opened again for every drawing, and each name in it triggers a full
            ' scan of model space, so the cost is names times entities.
            While Not (EOF(1))
                blockName = LineInput(1)
                Dim entityEnumerator As System.Collections.IEnumerator = acaddoc.ModelSpace.GetEnumerator
                While entityEnumerator.MoveNext
                    modelSpaceObject = entityEnumerator.Current
                    If modelSpaceObject.EntityName = "AcDbBlockReference" Then
                        If CObj(modelSpaceObject).name = blockName Then
                            modelSpaceObject.Delete()
                        End If
                    End If
                End While
            End While
            FileClose(1)
            acaddoc.SaveAs(dxtlcml + "\" + Sstmp3) '定义另存为内容、路径及文件名
            acaddoc.Close()
            ' Dir() with no argument returns the next .dwg file from the earlier pattern, and an
            ' empty result ends the loop.
            Sstmp3 = Dir()
        End While
        MsgBox("删除完成")
    End Sub

#End Region

End Class
