' Part of the AutoCAD stand-in (acad.exe), COM automation API: what the COM objects share: opening a
' managed object, Variant points, the COM view of each entity type, window and filter tests, purging.
Namespace AutoCAD

    Friend Module Com

        Friend Function Change(Of T)(db As Autodesk.AutoCAD.DatabaseServices.Database, id As Autodesk.AutoCAD.DatabaseServices.ObjectId, action As Func(Of Object, T)) As T
            Using tr = db.TransactionManager.StartTransaction()
                Dim r = action(tr.GetObject(id, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite))
                tr.Commit()
                Return r
            End Using
        End Function

        Friend Sub Change(db As Autodesk.AutoCAD.DatabaseServices.Database, id As Autodesk.AutoCAD.DatabaseServices.ObjectId, action As Action(Of Object))
            Change(db, id, Function(o)
                               action(o)
                               Return True
                           End Function)
        End Sub

        ' COM points are Variant arrays of three doubles.
        Friend Function ToArray(p As Autodesk.AutoCAD.Geometry.Point3d) As Double()
            Return {p.X, p.Y, p.Z}
        End Function

        Friend Function ToPoint(v As Object) As Autodesk.AutoCAD.Geometry.Point3d
            Return New Autodesk.AutoCAD.Geometry.Point3d(CDbl(v(0)), CDbl(v(1)), If(UBound(v) >= 2, CDbl(v(2)), 0))
        End Function

        ' AutoCAD's class name of a managed entity.
        Private ReadOnly Names As New Dictionary(Of String, String) From {
            {"Line", "AcDbLine"}, {"DBText", "AcDbText"}, {"MText", "AcDbMText"}, {"Circle", "AcDbCircle"},
            {"Polyline", "AcDbPolyline"}, {"Polyline2d", "AcDb2dPolyline"}, {"BlockReference", "AcDbBlockReference"},
            {"DBPoint", "AcDbPoint"}, {"AttributeDefinition", "AcDbAttributeDefinition"}}

        Friend Function ObjectName(o As Object) As String
            Return If(Names.ContainsKey(o.GetType().Name), Names(o.GetType().Name), "AcDb" & o.GetType().Name)
        End Function

        Friend Function Wrap(owner As AcadDocument, id As Autodesk.AutoCAD.DatabaseServices.ObjectId) As AcadEntity
            Select Case Change(owner.Db, id, Function(o) o.GetType().Name)
                Case "Line" : Return New AcadLine(owner, id)
                Case "DBText" : Return New AcadText(owner, id)
                Case "Circle" : Return New AcadCircle(owner, id)
                Case "Polyline" : Return New AcadLWPolyline(owner, id)
                Case "Polyline2d" : Return New AcadPolyline(owner, id)
                Case "BlockReference" : Return New AcadBlockReference(owner, id)
                ' Types without a case here, such as MText, come back as a plain AcadEntity,
                ' unlike AutoCAD, which returns the matching class such as AcadMText.
                Case Else : Return New AcadEntity(owner, id)
            End Select
        End Function

        Friend Function AciColor(index As Integer) As Autodesk.AutoCAD.Colors.Color
            Dim method = If(index = 256, Autodesk.AutoCAD.Colors.ColorMethod.ByLayer, If(index = 0, Autodesk.AutoCAD.Colors.ColorMethod.ByBlock, Autodesk.AutoCAD.Colors.ColorMethod.ByAci))
            Return Autodesk.AutoCAD.Colors.Color.FromColorIndex(method, CShort(index))
        End Function

        ' The points that bound an entity (its extents box), for window tests and picks.
        Friend Function Points(o As Object) As List(Of Autodesk.AutoCAD.Geometry.Point3d)
            Return CType(o, Autodesk.AutoCAD.DatabaseServices.Entity).Points().ToList()
        End Function

        Friend Function Inside(o As Object, corner1 As Object, corner2 As Object) As Boolean
            Dim a = ToPoint(corner1), b = ToPoint(corner2)
            Return Points(o).TrueForAll(Function(p) p.X >= Math.Min(a.X, b.X) AndAlso p.X <= Math.Max(a.X, b.X) AndAlso
                                                   p.Y >= Math.Min(a.Y, b.Y) AndAlso p.Y <= Math.Max(a.Y, b.Y))
        End Function

        ' Filter codes 0 (entity type) and 8 (layer); a value is a comma list of wildcards, case ignored.
        Friend Function Passes(o As Object, codes As Object, values As Object) As Boolean
            If codes Is Nothing OrElse values Is Nothing Then Return True
            For i = 0 To UBound(codes)
                Dim subject As String
                Select Case CInt(codes(i))
                    Case 0 : subject = CType(o, Autodesk.AutoCAD.DatabaseServices.Entity).DxfName
                    Case 8 : subject = o.Layer
                    ' Group codes other than 0 and 8 are skipped here, so they filter nothing,
                    ' unlike AutoCAD, which applies them.
                    Case Else : Continue For
                End Select
                If Not Array.Exists(CStr(values(i)).Split(","c), Function(w) subject.ToUpperInvariant() Like w.Trim().ToUpperInvariant()) Then Return False
            Next
            Return True
        End Function

        ' PurgeAll: erases layers (other than 0, Defpoints and the current one) that no entity is on, and
        ' block definitions that no reference uses.
        Friend Sub Purge(doc As AcadDocument)
            ' Only layers and block definitions are purged here, while AutoCAD's PurgeAll also
            ' removes unused linetypes, text styles, dimension styles and other named objects.
            Dim db = doc.Db
            Using tr = db.TransactionManager.StartTransaction()
                Dim usedLayers As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"0", "Defpoints"}
                Dim usedBlocks As New HashSet(Of Autodesk.AutoCAD.DatabaseServices.ObjectId)
                Dim current As Object = tr.GetObject(db.Clayer, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                usedLayers.Add(current.Name)
                Dim bt As Autodesk.AutoCAD.DatabaseServices.BlockTable = tr.GetObject(db.BlockTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                For Each bid As Autodesk.AutoCAD.DatabaseServices.ObjectId In bt
                    For Each eid As Autodesk.AutoCAD.DatabaseServices.ObjectId In CType(tr.GetObject(bid, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
                        Dim e As Object = tr.GetObject(eid, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                        usedLayers.Add(e.Layer)
                        If TypeOf e Is Autodesk.AutoCAD.DatabaseServices.BlockReference Then usedBlocks.Add(e.BlockTableRecord)
                    Next
                Next
                For Each bid As Autodesk.AutoCAD.DatabaseServices.ObjectId In bt
                    Dim b As Object = tr.GetObject(bid, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                    If Not b.IsLayout AndAlso Not usedBlocks.Contains(bid) Then
                        b.UpgradeOpen()
                        b.Erase()
                    End If
                Next
                For Each lid As Autodesk.AutoCAD.DatabaseServices.ObjectId In CType(tr.GetObject(db.LayerTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.SymbolTable)
                    Dim l As Object = tr.GetObject(lid, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                    If Not usedLayers.Contains(l.Name) Then
                        l.UpgradeOpen()
                        l.Erase()
                    End If
                Next
                tr.Commit()
            End Using
        End Sub

    End Module

End Namespace
