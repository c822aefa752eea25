' Part of the AutoCAD stand-in (acad.exe), COM automation API: model space and its entities. Each COM
' object is a view on one object of the document's managed Database; every call opens it in a transaction.
Namespace AutoCAD

    Public Class AcadObject
        Friend ReadOnly Owner As AcadDocument
        Friend ReadOnly Id As Autodesk.AutoCAD.DatabaseServices.ObjectId

        Friend Sub New(owner As AcadDocument, id As Autodesk.AutoCAD.DatabaseServices.ObjectId)
            Me.Owner = owner
            Me.Id = id
        End Sub

        Friend Function Change(Of T)(action As Func(Of Object, T)) As T
            Return Com.Change(Owner.Db, Id, action)
        End Function

        Friend Sub Change(action As Action(Of Object))
            Com.Change(Owner.Db, Id, action)
        End Sub

        Public ReadOnly Property ObjectName As String
            Get
                Return Change(Function(o) Com.ObjectName(o))
            End Get
        End Property

        Public ReadOnly Property EntityName As String
            Get
                Return ObjectName
            End Get
        End Property

        ' The add-in reads and writes TextString through AcadObject; it reaches the text of a text entity.
        Public Property TextString As String
            Get
                Return Change(Function(o) o.TextString)
            End Get
            Set(value As String)
                Change(Sub(o) o.TextString = value)
            End Set
        End Property

        Public Sub Delete()
            Change(Sub(o) o.Erase())
        End Sub

        Public Sub [Erase]()
            Delete()
        End Sub
    End Class

    Public Class AcadEntity
        Inherits AcadObject

        Friend Sub New(owner As AcadDocument, id As Autodesk.AutoCAD.DatabaseServices.ObjectId)
            MyBase.New(owner, id)
        End Sub

        Public Property Layer As String
            Get
                Return Change(Function(o) o.Layer)
            End Get
            Set(value As String)
                Change(Sub(o) o.Layer = value)
            End Set
        End Property

        Public Property Color As ACAD_COLOR
            Get
                Return Change(Function(o) CType(o.ColorIndex, ACAD_COLOR))
            End Get
            Set(value As ACAD_COLOR)
                Change(Sub(o) o.ColorIndex = CInt(value))
            End Set
        End Property

        Public Property TrueColor As AcadAcCmColor
            Get
                Return Change(Function(o) AcadAcCmColor.From(o.Color))
            End Get
            Set(value As AcadAcCmColor)
                Change(Sub(o) o.Color = value.ToColor())
            End Set
        End Property

        Public Property Lineweight As ACAD_LWEIGHT
            Get
                Return Change(Function(o) CType(CInt(o.LineWeight), ACAD_LWEIGHT))
            End Get
            Set(value As ACAD_LWEIGHT)
                Change(Sub(o) o.LineWeight = CType(CInt(value), Autodesk.AutoCAD.DatabaseServices.LineWeight))
            End Set
        End Property

        Public Sub Move(fromPoint As Object, toPoint As Object)
            Dim m = Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(Com.ToPoint(toPoint) - Com.ToPoint(fromPoint))
            Change(Sub(o) o.TransformBy(m))
        End Sub

        ' Nothing to redraw in the stand-in.
        Public Sub Update()
        End Sub
    End Class

    Public Class AcadLine
        Inherits AcadEntity

        Friend Sub New(owner As AcadDocument, id As Autodesk.AutoCAD.DatabaseServices.ObjectId)
            MyBase.New(owner, id)
        End Sub

        Public Property StartPoint As Object
            Get
                Return Change(Function(o) Com.ToArray(o.StartPoint))
            End Get
            Set(value As Object)
                Change(Sub(o) o.StartPoint = Com.ToPoint(value))
            End Set
        End Property

        Public Property EndPoint As Object
            Get
                Return Change(Function(o) Com.ToArray(o.EndPoint))
            End Get
            Set(value As Object)
                Change(Sub(o) o.EndPoint = Com.ToPoint(value))
            End Set
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return Change(Function(o) o.Length)
            End Get
        End Property
    End Class

    Public Class AcadText
        Inherits AcadEntity

        Friend Sub New(owner As AcadDocument, id As Autodesk.AutoCAD.DatabaseServices.ObjectId)
            MyBase.New(owner, id)
        End Sub

        Public Property InsertionPoint As Object
            Get
                Return Change(Function(o) Com.ToArray(o.Position))
            End Get
            Set(value As Object)
                Change(Sub(o) o.Position = Com.ToPoint(value))
            End Set
        End Property

        Public Property TextAlignmentPoint As Object
            Get
                Return Change(Function(o) Com.ToArray(o.AlignmentPoint))
            End Get
            Set(value As Object)
                Change(Sub(o) o.AlignmentPoint = Com.ToPoint(value))
            End Set
        End Property

        Public Property Height As Double
            Get
                Return Change(Function(o) o.Height)
            End Get
            Set(value As Double)
                Change(Sub(o) o.Height = value)
            End Set
        End Property

        Public Property Rotation As Double
            Get
                Return Change(Function(o) o.Rotation)
            End Get
            Set(value As Double)
                Change(Sub(o) o.Rotation = value)
            End Set
        End Property

        ' Left and Center sit on the base line; Center takes its place from TextAlignmentPoint.
        Public Property Alignment As AcAlignment
            Get
                ' Any horizontal mode other than TextCenter reads back as acAlignmentLeft here,
                ' unlike AutoCAD, which reports right, middle, fit and the other alignments as
                ' they are.
                Return Change(Function(o) If(o.HorizontalMode = Autodesk.AutoCAD.DatabaseServices.TextHorizontalMode.TextCenter, AcAlignment.acAlignmentCenter, AcAlignment.acAlignmentLeft))
            End Get
            Set(value As AcAlignment)
                Change(Sub(o)
                           o.HorizontalMode = If(value = AcAlignment.acAlignmentCenter, Autodesk.AutoCAD.DatabaseServices.TextHorizontalMode.TextCenter, Autodesk.AutoCAD.DatabaseServices.TextHorizontalMode.TextLeft)
                           o.VerticalMode = Autodesk.AutoCAD.DatabaseServices.TextVerticalMode.TextBase
                       End Sub)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' AcadCircle has only the AcadEntity members in this stub, while AutoCAD's AcadCircle also
    ''' exposes Center, Radius, Area and more.
    ''' </summary>
    Public Class AcadCircle
        Inherits AcadEntity

        Friend Sub New(owner As AcadDocument, id As Autodesk.AutoCAD.DatabaseServices.ObjectId)
            MyBase.New(owner, id)
        End Sub
    End Class

    ' Lightweight polyline: Coordinates are x, y pairs.
    Public Class AcadLWPolyline
        Inherits AcadEntity

        Friend Sub New(owner As AcadDocument, id As Autodesk.AutoCAD.DatabaseServices.ObjectId)
            MyBase.New(owner, id)
        End Sub

        ''' <summary>
        ''' Coordinates is read-only in this stub, while in AutoCAD it can also be set to replace
        ''' the vertices.
        ''' </summary>
        Public ReadOnly Property Coordinates As Object
            Get
                Return Change(Function(o)
                                  Dim c As New List(Of Double)
                                  For i = 0 To o.NumberOfVertices - 1
                                      Dim p As Autodesk.AutoCAD.Geometry.Point2d = o.GetPoint2dAt(i)
                                      c.Add(p.X) : c.Add(p.Y)
                                  Next
                                  Return c.ToArray()
                              End Function)
            End Get
        End Property

        Public Property Closed As Boolean
            Get
                Return Change(Function(o) o.Closed)
            End Get
            Set(value As Boolean)
                Change(Sub(o) o.Closed = value)
            End Set
        End Property
    End Class

    ' Old-style 2D polyline.
    Public Class AcadPolyline
        Inherits AcadEntity

        ''' <summary>
        ''' Only the AcadEntity members exist here, while AutoCAD's AcadPolyline also exposes
        ''' Coordinates, Closed and more.
        ''' </summary>
        Friend Sub New(owner As AcadDocument, id As Autodesk.AutoCAD.DatabaseServices.ObjectId)
            MyBase.New(owner, id)
        End Sub
    End Class

    ''' <summary>
    ''' Rotation can only be given through InsertBlock here, while AutoCAD's AcadBlockReference also
    ''' exposes it as a property.
    ''' </summary>
    Public Class AcadBlockReference
        Inherits AcadEntity

        Friend Sub New(owner As AcadDocument, id As Autodesk.AutoCAD.DatabaseServices.ObjectId)
            MyBase.New(owner, id)
        End Sub

        Public Property InsertionPoint As Object
            Get
                Return Change(Function(o) Com.ToArray(o.Position))
            End Get
            Set(value As Object)
                Change(Sub(o) o.Position = Com.ToPoint(value))
            End Set
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Change(Function(o) o.Name)
            End Get
        End Property

        Public Property XScaleFactor As Double
            Get
                Return Change(Function(o) o.ScaleFactors.X)
            End Get
            Set(value As Double)
                Change(Sub(o) o.ScaleFactors = New Autodesk.AutoCAD.Geometry.Scale3d(value, o.ScaleFactors.Y, o.ScaleFactors.Z))
            End Set
        End Property

        Public Property YScaleFactor As Double
            Get
                Return Change(Function(o) o.ScaleFactors.Y)
            End Get
            Set(value As Double)
                Change(Sub(o) o.ScaleFactors = New Autodesk.AutoCAD.Geometry.Scale3d(o.ScaleFactors.X, value, o.ScaleFactors.Z))
            End Set
        End Property

        Public Property ZScaleFactor As Double
            Get
                Return Change(Function(o) o.ScaleFactors.Z)
            End Get
            Set(value As Double)
                Change(Sub(o) o.ScaleFactors = New Autodesk.AutoCAD.Geometry.Scale3d(o.ScaleFactors.X, o.ScaleFactors.Y, value))
            End Set
        End Property

        ' Adds copies of the block's entities, placed as the reference places them, to the reference's
        ' space; the reference itself stays, as in AutoCAD.
        Public Function Explode() As Object
            Dim parts As New Autodesk.AutoCAD.DatabaseServices.DBObjectCollection()
            Dim made As New List(Of Object)
            Using tr = Owner.Db.TransactionManager.StartTransaction()
                Dim ref As Autodesk.AutoCAD.DatabaseServices.BlockReference = tr.GetObject(Id, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                Dim space As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = tr.GetObject(ref.OwnerId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                ref.Explode(parts)
                For Each part As Autodesk.AutoCAD.DatabaseServices.Entity In parts
                    made.Add(space.AppendEntity(part))
                    tr.AddNewlyCreatedDBObject(part, True)
                Next
                tr.Commit()
            End Using
            Return made.ConvertAll(Function(i) CObj(Com.Wrap(Owner, i))).ToArray()
        End Function
    End Class

    Public Class AcadAcCmColor
        Public Property ColorMethod As AcColorMethod = AcColorMethod.acColorMethodByLayer
        ''' <summary>
        ''' Setting ColorIndex leaves ColorMethod unchanged here, while AutoCAD switches the method
        ''' to match the index. For example, after SetRGB(255, 0, 0) and then ColorIndex = 3,
        ''' ToColor still gives the RGB color and not index 3.
        ''' </summary>
        Public Property ColorIndex As Integer = 256
        ''' <summary>
        ''' Red, Green and Blue can be set here without changing ColorMethod, so ToColor ignores
        ''' them unless SetRGB was called. In AutoCAD these three are read-only.
        ''' </summary>
        Public Property Red As Integer
        Public Property Green As Integer
        Public Property Blue As Integer

        Public Sub SetRGB(red As Integer, green As Integer, blue As Integer)
            ColorMethod = AcColorMethod.acColorMethodByRGB
            Me.Red = red : Me.Green = green : Me.Blue = blue
        End Sub

        Friend Shared Function From(c As Autodesk.AutoCAD.Colors.Color) As AcadAcCmColor
            Dim r As New AcadAcCmColor With {.ColorMethod = CType(CInt(c.ColorMethod), AcColorMethod), .ColorIndex = c.ColorIndex}
            r.Red = c.Red : r.Green = c.Green : r.Blue = c.Blue
            Return r
        End Function

        Friend Function ToColor() As Autodesk.AutoCAD.Colors.Color
            If ColorMethod = AcColorMethod.acColorMethodByRGB Then Return Autodesk.AutoCAD.Colors.Color.FromRgb(CByte(Red), CByte(Green), CByte(Blue))
            Return Com.AciColor(ColorIndex)
        End Function
    End Class

    ''' <summary>
    ''' Only enumeration and the Add methods are shown here, while AutoCAD's model space collection
    ''' also offers Count, Item and many other Add methods.
    ''' </summary>
    Public Class AcadModelSpace
        Implements IEnumerable

        Private ReadOnly Owner As AcadDocument

        Friend Sub New(owner As AcadDocument)
            Me.Owner = owner
        End Sub

        Private ReadOnly Property SpaceId As Autodesk.AutoCAD.DatabaseServices.ObjectId
            Get
                Using tr = Owner.Db.TransactionManager.StartTransaction()
                    Dim bt As Autodesk.AutoCAD.DatabaseServices.BlockTable = tr.GetObject(Owner.Db.BlockTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                    Return bt(Autodesk.AutoCAD.DatabaseServices.BlockTableRecord.ModelSpace)
                End Using
            End Get
        End Property

        ' The entities at this moment, so the caller may delete while it walks them.
        Friend Function Entities() As List(Of AcadEntity)
            Dim ids As New List(Of Autodesk.AutoCAD.DatabaseServices.ObjectId), space = SpaceId
            Using tr = Owner.Db.TransactionManager.StartTransaction()
                For Each id As Autodesk.AutoCAD.DatabaseServices.ObjectId In CType(tr.GetObject(space, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
                    ids.Add(id)
                Next
                tr.Commit()
            End Using
            Return ids.ConvertAll(Function(id) Com.Wrap(Owner, id))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Entities().GetEnumerator()
        End Function

        ' New entities take the current layer (and text style) when added to the database.
        Private Function Append(ent As Autodesk.AutoCAD.DatabaseServices.Entity) As AcadEntity
            Dim id As Autodesk.AutoCAD.DatabaseServices.ObjectId, spaceKey = SpaceId
            Using tr = Owner.Db.TransactionManager.StartTransaction()
                Dim space As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = tr.GetObject(spaceKey, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                id = space.AppendEntity(ent)
                tr.AddNewlyCreatedDBObject(ent, True)
                tr.Commit()
            End Using
            Return Com.Wrap(Owner, id)
        End Function

        Public Function AddLine(startPoint As Object, endPoint As Object) As AcadLine
            Return Append(New Autodesk.AutoCAD.DatabaseServices.Line(Com.ToPoint(startPoint), Com.ToPoint(endPoint)))
        End Function

        Public Function AddCircle(center As Object, radius As Double) As AcadCircle
            Return Append(New Autodesk.AutoCAD.DatabaseServices.Circle() With {.Center = Com.ToPoint(center), .Radius = radius})
        End Function

        Public Function AddText(textString As String, insertionPoint As Object, height As Double) As AcadText
            Return Append(New Autodesk.AutoCAD.DatabaseServices.DBText() With {
                .TextString = textString, .Position = Com.ToPoint(insertionPoint), .Height = height})
        End Function

        Public Function AddLightWeightPolyline(verticesList As Object) As AcadLWPolyline
            Dim pl As New Autodesk.AutoCAD.DatabaseServices.Polyline()
            For i = 0 To UBound(verticesList) \ 2
                pl.AddVertexAt(i, New Autodesk.AutoCAD.Geometry.Point2d(verticesList(2 * i), verticesList(2 * i + 1)), 0, 0, 0)
            Next
            Return Append(pl)
        End Function

        Public Function AddPolyline(verticesList As Object) As AcadPolyline
            Dim pts As New Autodesk.AutoCAD.Geometry.Point3dCollection()
            For i = 0 To UBound(verticesList) \ 3
                pts.Add(New Autodesk.AutoCAD.Geometry.Point3d(verticesList(3 * i), verticesList(3 * i + 1), verticesList(3 * i + 2)))
            Next
            Return Append(New Autodesk.AutoCAD.DatabaseServices.Polyline2d(Autodesk.AutoCAD.DatabaseServices.Poly2dType.SimplePoly, pts, 0, False, 0, 0, Nothing))
        End Function

        ' Name is a block of the drawing, or a drawing file whose contents become the block named after the file.
        Public Function InsertBlock(insertionPoint As Object, name As String, xScale As Double, yScale As Double, zScale As Double,
                                    rotation As Double, Optional password As Object = Nothing) As AcadBlockReference
            ' The password argument is ignored here, unlike AutoCAD, which uses it to open an
            ' encrypted drawing.
            Dim blockName = name
            If IO.Path.HasExtension(name) OrElse name.Contains("\") OrElse name.Contains("/") Then
                blockName = IO.Path.GetFileNameWithoutExtension(name.Replace("\", "/"))
                Using source As New Autodesk.AutoCAD.DatabaseServices.Database(False, True)
                    source.ReadDwgFile(name, IO.FileShare.Read, True, "")
                    Owner.Db.Insert(blockName, source, True)
                End Using
            End If
            Dim blockId As Autodesk.AutoCAD.DatabaseServices.ObjectId
            Using tr = Owner.Db.TransactionManager.StartTransaction()
                Dim bt As Autodesk.AutoCAD.DatabaseServices.BlockTable = tr.GetObject(Owner.Db.BlockTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                If Not bt.Has(blockName) Then Throw New System.Runtime.InteropServices.COMException("Key not found", -2145386476)
                blockId = bt(blockName)
            End Using
            Return Append(New Autodesk.AutoCAD.DatabaseServices.BlockReference(Com.ToPoint(insertionPoint), blockId) With {
                .ScaleFactors = New Autodesk.AutoCAD.Geometry.Scale3d(xScale, yScale, zScale), .Rotation = rotation})
        End Function
    End Class

End Namespace
