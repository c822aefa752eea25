' Part of the AutoCAD stand-in (acad.exe): stands in for Autodesk.AutoCAD.Geometry (points, vectors,
' scale factors and the affine matrices that move, turn and scale entities).
Namespace Autodesk.AutoCAD.Geometry

    Public Structure Point3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
        Public Sub New(xyz As Double())
            Me.New(xyz(0), xyz(1), If(xyz.Length > 2, xyz(2), 0))
        End Sub
        Public Shared ReadOnly Property Origin As Point3d
            Get
                Return New Point3d(0, 0, 0)
            End Get
        End Property
        Default Public ReadOnly Property Item(i As Integer) As Double
            Get
                Return If(i = 0, X, If(i = 1, Y, Z))
            End Get
        End Property
        Public ReadOnly Property Coordinate(i As Integer) As Double
            Get
                Return Item(i)
            End Get
        End Property
        Public Function DistanceTo(p As Point3d) As Double
            Return Math.Sqrt((p.X - X) ^ 2 + (p.Y - Y) ^ 2 + (p.Z - Z) ^ 2)
        End Function
        Public Function TransformBy(m As Matrix3d) As Point3d
            Return m.Apply(X, Y, Z, 1)
        End Function
        Public Shared Operator +(p As Point3d, v As Vector3d) As Point3d
            Return New Point3d(p.X + v.X, p.Y + v.Y, p.Z + v.Z)
        End Operator
        Public Shared Operator -(p As Point3d, v As Vector3d) As Point3d
            Return New Point3d(p.X - v.X, p.Y - v.Y, p.Z - v.Z)
        End Operator
        Public Shared Operator -(p As Point3d, q As Point3d) As Vector3d
            Return New Vector3d(p.X - q.X, p.Y - q.Y, p.Z - q.Z)
        End Operator
        Public Overrides Function ToString() As String
            Return "(" & X & "," & Y & "," & Z & ")"
        End Function
    End Structure

    Public Structure Point2d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public Sub New(x As Double, y As Double)
            Me.X = x : Me.Y = y
        End Sub
        Public ReadOnly Property Coordinate(i As Integer) As Double
            Get
                Return If(i = 0, X, Y)
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return "(" & X & "," & Y & ")"
        End Function
    End Structure

    Public Structure Vector3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
        Public Shared ReadOnly Property ZAxis As Vector3d
            Get
                Return New Vector3d(0, 0, 1)
            End Get
        End Property
        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(X * X + Y * Y + Z * Z)
            End Get
        End Property
    End Structure

    Public Structure Scale3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
        Public Sub New(factor As Double)
            Me.New(factor, factor, factor)
        End Sub
    End Structure

    ' A 4x4 matrix, row-major; only affine matrices are made.
    Public Structure Matrix3d
        Private m As Double()
        Public Sub New(data As Double())
            m = CType(data.Clone(), Double())
        End Sub
        Private ReadOnly Property D As Double()
            Get
                Return If(m, {1.0, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1})
            End Get
        End Property
        Public Shared Function Displacement(v As Vector3d) As Matrix3d
            Return New Matrix3d({1.0, 0, 0, v.X, 0, 1, 0, v.Y, 0, 0, 1, v.Z, 0, 0, 0, 1})
        End Function
        ''' <summary>
        ''' Only the sign of axis.Z is used here, so the turn is always about a line parallel to the
        ''' Z axis through center (a negative Z flips the angle), unlike AutoCAD, whose
        ''' Matrix3d.Rotation turns about any given axis direction.
        ''' </summary>
        Public Shared Function Rotation(angle As Double, axis As Vector3d, center As Point3d) As Matrix3d
            Dim a = If(axis.Z < 0, -angle, angle), c = Math.Cos(a), s = Math.Sin(a)
            Return Displacement(center - Point3d.Origin) * New Matrix3d({c, -s, 0, 0, s, c, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1}) * Displacement(Point3d.Origin - center)
        End Function
        Public Shared Operator *(a As Matrix3d, b As Matrix3d) As Matrix3d
            Dim r(15) As Double, x = a.D, y = b.D
            For i = 0 To 3
                For j = 0 To 3
                    For k = 0 To 3
                        r(i * 4 + j) += x(i * 4 + k) * y(k * 4 + j)
                    Next
                Next
            Next
            Return New Matrix3d(r)
        End Operator
        Friend Function Apply(x As Double, y As Double, z As Double, w As Double) As Point3d
            Dim a = D
            Return New Point3d(a(0) * x + a(1) * y + a(2) * z + a(3) * w, a(4) * x + a(5) * y + a(6) * z + a(7) * w, a(8) * x + a(9) * y + a(10) * z + a(11) * w)
        End Function
        Friend Function ApplyVector(v As Vector3d) As Vector3d
            Return Apply(v.X, v.Y, v.Z, 0) - Point3d.Origin
        End Function
    End Structure

    Public Class Point3dCollection
        Inherits List(Of Point3d)
    End Class

    Public Class DoubleCollection
        Inherits List(Of Double)
    End Class

End Namespace
