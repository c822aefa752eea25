' Part of the AutoCAD stand-in (acad.exe): stands in for Autodesk.AutoCAD.Colors (entity and layer colours).
Namespace Autodesk.AutoCAD.Colors

    Public Enum ColorMethod
        ByLayer = 192
        ByBlock = 193
        ByColor = 194
        ByAci = 195
        None = 200
    End Enum

    Public Class Color
        Public ReadOnly Property ColorMethod As ColorMethod
        Public ReadOnly Property ColorIndex As Short
        Public ReadOnly Property Red As Byte
        Public ReadOnly Property Green As Byte
        Public ReadOnly Property Blue As Byte
        Private Sub New(method As ColorMethod, index As Short, r As Byte, g As Byte, b As Byte)
            ColorMethod = method : ColorIndex = index : Red = r : Green = g : Blue = b
        End Sub
        Public Shared Function FromRgb(red As Byte, green As Byte, blue As Byte) As Color
            Return New Color(ColorMethod.ByColor, 0, red, green, blue)
        End Function
        ''' <summary>
        ''' Red, Green and Blue stay 0 here, unlike AutoCAD, where an index colour reports its
        ''' palette RGB.
        ''' </summary>
        Public Shared Function FromColorIndex(method As ColorMethod, index As Short) As Color
            Return New Color(method, index, 0, 0, 0)
        End Function
    End Class

End Namespace
