' Part of the AutoCAD stand-in (acad.exe): stands in for the Autodesk.AutoCAD.DatabaseServices entities
' (lines, circles, points, text, attribute definitions, polylines, block references) with their extents,
' transformation and block explosion.

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum TextHorizontalMode
        TextLeft = 0
        TextCenter = 1
        TextRight = 2
        TextAlign = 3
        TextMid = 4
        TextFit = 5
    End Enum

    Public Enum TextVerticalMode
        TextBase = 0
        TextBottom = 1
        TextVerticalMid = 2
        TextTop = 3
    End Enum

    Public Enum AttachmentPoint
        BaseLeft = 30
        BaseCenter = 31
        BaseRight = 32
    End Enum

    Public Enum Poly2dType
        SimplePoly = 0
    End Enum

    Public Structure Extents3d
        Public ReadOnly Property MinPoint As Point3d
        Public ReadOnly Property MaxPoint As Point3d
        Public Sub New(min As Point3d, max As Point3d)
            MinPoint = min : MaxPoint = max
        End Sub
        Friend Shared Function FromPoints(pts As IEnumerable(Of Point3d)) As Extents3d
            Return New Extents3d(New Point3d(pts.Min(Function(p) p.X), pts.Min(Function(p) p.Y), pts.Min(Function(p) p.Z)),
                                 New Point3d(pts.Max(Function(p) p.X), pts.Max(Function(p) p.Y), pts.Max(Function(p) p.Z)))
        End Function
    End Structure

    Partial Public MustInherit Class Entity
        Inherits DBObject
        Friend LayerName As String
        Public Property Color As Colors.Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByLayer, 256)
        Public Property Linetype As String = "ByLayer"

        Public Property Layer As String
            Get
                Return If(LayerName, "0")
            End Get
            Set(value As String)
                LayerName = value
            End Set
        End Property
        Public Property ColorIndex As Integer
            Get
                Return Color.ColorIndex
            End Get
            Set(value As Integer)
                Color = Colors.Color.FromColorIndex(If(value = 256, Colors.ColorMethod.ByLayer, If(value = 0, Colors.ColorMethod.ByBlock, Colors.ColorMethod.ByAci)), CShort(value))
            End Set
        End Property
        Public ReadOnly Property GeometricExtents As Extents3d
            Get
                Return Extents3d.FromPoints(Points())
            End Get
        End Property
        Public MustOverride Sub TransformBy(m As Matrix3d)
        Friend MustOverride ReadOnly Property DxfName As String
        ' The points whose box is the entity's extents.
        Friend MustOverride Function Points() As IEnumerable(Of Point3d)
        Friend Overrides Sub OnAdded()
            MyBase.OnAdded()
            If LayerName Is Nothing Then LayerName = If(Db.Clayer.IsValid, CType(Db.Clayer.Obj, LayerTableRecord).Name, "0")
        End Sub
    End Class

    Partial Public Class Line
        Inherits Entity
        Public Property StartPoint As Point3d
        Public Property EndPoint As Point3d
        Public Property Thickness As Double
        Public Sub New()
        End Sub
        Public Sub New(pointer1 As Point3d, pointer2 As Point3d)
            StartPoint = pointer1 : EndPoint = pointer2
        End Sub
        Public ReadOnly Property Length As Double
            Get
                Return StartPoint.DistanceTo(EndPoint)
            End Get
        End Property
        Public Overrides Sub TransformBy(m As Matrix3d)
            StartPoint = StartPoint.TransformBy(m) : EndPoint = EndPoint.TransformBy(m)
        End Sub
        Friend Overrides ReadOnly Property DxfName As String = "LINE"
        Friend Overrides Function Points() As IEnumerable(Of Point3d)
            Return {StartPoint, EndPoint}
        End Function
    End Class

    Partial Public Class Circle
        Inherits Entity
        Public Property Center As Point3d
        Public Property Radius As Double
        Public Overrides Sub TransformBy(m As Matrix3d)
            Center = Center.TransformBy(m)
            ' Scales the radius by the x axis alone, so a non-uniform scale silently gives a
            ' circle here. AutoCAD throws eCannotScaleNonUniformly in that case.
            Radius *= m.ApplyVector(New Vector3d(1, 0, 0)).Length
        End Sub
        Friend Overrides ReadOnly Property DxfName As String = "CIRCLE"
        Friend Overrides Function Points() As IEnumerable(Of Point3d)
            Return {Center - New Vector3d(Radius, Radius, 0), Center + New Vector3d(Radius, Radius, 0)}
        End Function
    End Class

    Partial Public Class DBPoint
        Inherits Entity
        Public Property Position As Point3d
        Public Property Thickness As Double
        Public Overrides Sub TransformBy(m As Matrix3d)
            Position = Position.TransformBy(m)
        End Sub
        Friend Overrides ReadOnly Property DxfName As String = "POINT"
        Friend Overrides Function Points() As IEnumerable(Of Point3d)
            Return {Position}
        End Function
    End Class

    Partial Public Class DBText
        Inherits Entity
        Public Property Position As Point3d
        Public Property AlignmentPoint As Point3d
        Public Property TextString As String = ""
        Public Property Height As Double = 2.5
        Public Property Rotation As Double
        Public Property HorizontalMode As TextHorizontalMode
        Public Property VerticalMode As TextVerticalMode
        Public Property TextStyleId As ObjectId

        Public WriteOnly Property Justify As AttachmentPoint
            Set(value As AttachmentPoint)
                HorizontalMode = CType(value - AttachmentPoint.BaseLeft, TextHorizontalMode)
                VerticalMode = TextVerticalMode.TextBase
            End Set
        End Property
        Friend ReadOnly Property StyleName As String
            Get
                Return If(TextStyleId.IsNull, "", CType(TextStyleId.Obj, TextStyleTableRecord).Name)
            End Get
        End Property
        Public Overrides Sub TransformBy(m As Matrix3d)
            Dim x = m.ApplyVector(New Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0))
            Height *= m.ApplyVector(New Vector3d(-Math.Sin(Rotation), Math.Cos(Rotation), 0)).Length
            Rotation = Math.Atan2(x.Y, x.X)
            Position = Position.TransformBy(m) : AlignmentPoint = AlignmentPoint.TransformBy(m)
        End Sub
        Friend Overrides ReadOnly Property DxfName As String = "TEXT"
        ' The text's box: wide characters count one height, others 0.7 of it.
        Friend Overrides Function Points() As IEnumerable(Of Point3d)
            ' AutoCAD measures text extents from the style's font; this stub uses a fixed estimate
            ' instead.
            Dim w = TextString.Sum(Function(ch) If(AscW(ch) > 255, 1.0, 0.7)) * Height
            Dim aligned = HorizontalMode <> TextHorizontalMode.TextLeft OrElse VerticalMode <> TextVerticalMode.TextBase
            Dim p = If(aligned AndAlso HorizontalMode <> TextHorizontalMode.TextAlign AndAlso HorizontalMode <> TextHorizontalMode.TextFit, AlignmentPoint, Position)
            Dim dx = If(HorizontalMode = TextHorizontalMode.TextCenter OrElse HorizontalMode = TextHorizontalMode.TextMid, -w / 2, If(HorizontalMode = TextHorizontalMode.TextRight, -w, 0))
            Dim dy = If(VerticalMode = TextVerticalMode.TextVerticalMid OrElse HorizontalMode = TextHorizontalMode.TextMid, -Height / 2, If(VerticalMode = TextVerticalMode.TextTop, -Height, 0))
            Dim c = Math.Cos(Rotation), s = Math.Sin(Rotation)
            Return {New Point2d(dx, dy), New Point2d(dx + w, dy), New Point2d(dx, dy + Height), New Point2d(dx + w, dy + Height)}.
                Select(Function(q) New Point3d(p.X + q.X * c - q.Y * s, p.Y + q.X * s + q.Y * c, p.Z))
        End Function
        Friend Overrides Sub OnAdded()
            MyBase.OnAdded()
            If TextStyleId.IsNull AndAlso Db.Textstyle.IsValid Then TextStyleId = Db.Textstyle
        End Sub
    End Class

    Partial Public Class AttributeDefinition
        Inherits DBText
        Public Property Tag As String = ""
        Public Property Prompt As String = ""
        Public Property Invisible As Boolean
        Public Property Constant As Boolean
        Public Property Verifiable As Boolean
        Public Property Preset As Boolean
        Friend Overrides ReadOnly Property DxfName As String = "ATTDEF"
    End Class

    Partial Public Class Polyline
        Inherits Entity
        Friend Verts As New List(Of Point2d)
        Public Property Closed As Boolean
        Public Property Elevation As Double

        Public Sub AddVertexAt(index As Integer, pt As Point2d, bulge As Double, startWidth As Double, endWidth As Double)
            ' bulge, startWidth and endWidth are ignored in this stub, unlike AutoCAD, which
            ' stores them for each vertex. Because of this, Length and the extents here treat
            ' every segment as straight.
            Verts.Insert(index, pt)
        End Sub
        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return Verts.Count
            End Get
        End Property
        Public Function GetPoint2dAt(index As Integer) As Point2d
            Return Verts(index)
        End Function
        Public Function GetPoint3dAt(index As Integer) As Point3d
            Return New Point3d(Verts(index).X, Verts(index).Y, Elevation)
        End Function
        Public ReadOnly Property Length As Double
            Get
                Dim pts = Points().ToList()
                If Closed AndAlso pts.Count > 0 Then pts.Add(pts(0))
                Return Enumerable.Range(1, Math.Max(0, pts.Count - 1)).Sum(Function(i) pts(i).DistanceTo(pts(i - 1)))
            End Get
        End Property
        Public Overrides Sub TransformBy(m As Matrix3d)
            Dim pts = Points().Select(Function(p) p.TransformBy(m)).ToList()
            Verts = pts.Select(Function(p) New Point2d(p.X, p.Y)).ToList()
            If pts.Count > 0 Then Elevation = pts(0).Z
        End Sub
        Friend Overrides ReadOnly Property DxfName As String = "LWPOLYLINE"
        Friend Overrides Function Points() As IEnumerable(Of Point3d)
            Return Enumerable.Range(0, Verts.Count).Select(Function(i) GetPoint3dAt(i))
        End Function
        Friend Overrides Function CopyState() As DBObject
            Dim c = CType(MyBase.CopyState(), Polyline)
            c.Verts = New List(Of Point2d)(Verts)
            Return c
        End Function
    End Class

    Partial Public Class Polyline2d
        Inherits Entity
        Friend Verts As New List(Of Point3d)
        Public Property Closed As Boolean
        Public Property Elevation As Double
        Public Sub New()
        End Sub
        Public Sub New(type As Poly2dType, vertices As Point3dCollection, elevation As Double, closed As Boolean, startWidth As Double, endWidth As Double, bulges As DoubleCollection)
            ' The type, the widths and the bulges passed to this constructor are ignored in this
            ' stub.
            Verts.AddRange(vertices)
            Me.Elevation = elevation
            Me.Closed = closed
        End Sub
        Public Overrides Sub TransformBy(m As Matrix3d)
            Verts = Verts.Select(Function(p) p.TransformBy(m)).ToList()
        End Sub
        Friend Overrides ReadOnly Property DxfName As String = "POLYLINE"
        Friend Overrides Function Points() As IEnumerable(Of Point3d)
            Return Verts
        End Function
        Friend Overrides Function CopyState() As DBObject
            Dim c = CType(MyBase.CopyState(), Polyline2d)
            c.Verts = New List(Of Point3d)(Verts)
            Return c
        End Function
    End Class

    Partial Public Class BlockReference
        Inherits Entity
        Public Property Position As Point3d
        Public Property BlockTableRecord As ObjectId
        Public Property ScaleFactors As Scale3d = New Scale3d(1, 1, 1)
        Public Property Rotation As Double
        Public Sub New(position As Point3d, blockTableRecord As ObjectId)
            Me.Position = position
            Me.BlockTableRecord = blockTableRecord
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return If(BlockTableRecord.IsNull, "", CType(BlockTableRecord.Obj, BlockTableRecord).Name)
            End Get
        End Property
        Public ReadOnly Property BlockTransform As Matrix3d
            Get
                Dim s = ScaleFactors, o = If(BlockTableRecord.IsNull, Point3d.Origin, CType(BlockTableRecord.Obj, BlockTableRecord).Origin)
                Return Matrix3d.Displacement(Position - Point3d.Origin) * Matrix3d.Rotation(Rotation, Vector3d.ZAxis, Point3d.Origin) *
                    New Matrix3d({s.X, 0, 0, 0, 0, s.Y, 0, 0, 0, 0, s.Z, 0, 0, 0, 0, 1}) * Matrix3d.Displacement(Point3d.Origin - o)
            End Get
        End Property
        ' Copies of the block's entities placed as this reference shows them; they belong to no database.
        Public Sub Explode(entitySet As DBObjectCollection)
            If BlockTableRecord.IsNull Then Return
            For Each e In CType(BlockTableRecord.Obj, BlockTableRecord).Items
                If e.Erased Then Continue For
                Dim c = CType(e.Clone(), Entity)
                c.TransformBy(BlockTransform)
                entitySet.Add(c)
            Next
        End Sub
        Public Overrides Sub TransformBy(m As Matrix3d)
            Dim x = m.ApplyVector(New Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0))
            Dim y = m.ApplyVector(New Vector3d(-Math.Sin(Rotation), Math.Cos(Rotation), 0))
            ScaleFactors = New Scale3d(ScaleFactors.X * x.Length, ScaleFactors.Y * y.Length, ScaleFactors.Z * m.ApplyVector(Vector3d.ZAxis).Length)
            Rotation = Math.Atan2(x.Y, x.X)
            Position = Position.TransformBy(m)
        End Sub
        Friend Overrides ReadOnly Property DxfName As String = "INSERT"
        Friend Overrides Function Points() As IEnumerable(Of Point3d)
            Dim parts As New DBObjectCollection()
            Explode(parts)
            Dim pts = parts.SelectMany(Function(e) CType(e, Entity).Points()).ToList()
            Return If(pts.Count = 0, {Position}, pts)
        End Function
    End Class

End Namespace
