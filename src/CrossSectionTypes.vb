' The cross-section ("dmt") helpers of CrossSectionDrawer: one pipe crossing of the section line,
' the orders used to sort the crossings along it, and the drawing events' delegate types.
Public Class dmtPointInfo
    Public x As Double
    Public y As Double
    Public h As Double
    Public topHigh As Double
    Public bottomHigh As Double
    Public pSize As String
    Public zilei As String
End Class

' GetIntersection keeps a crossing's DB Y in x and its DB X in y, and picks the order by the section's DB X:
' the X orders compare y, the Y orders x.
Public Class PointXCompare
    Implements System.Collections.Generic.IComparer(Of dmtPointInfo)

    Public Function Compare(a As dmtPointInfo, b As dmtPointInfo) As Integer Implements System.Collections.Generic.IComparer(Of dmtPointInfo).Compare
        Return a.y.CompareTo(b.y)
    End Function
End Class

Public Class PointXCompareDesc
    Implements System.Collections.Generic.IComparer(Of dmtPointInfo)

    Public Function Compare(a As dmtPointInfo, b As dmtPointInfo) As Integer Implements System.Collections.Generic.IComparer(Of dmtPointInfo).Compare
        Return b.y.CompareTo(a.y)
    End Function
End Class

Public Class PointYCompare
    Implements System.Collections.Generic.IComparer(Of dmtPointInfo)

    Public Function Compare(a As dmtPointInfo, b As dmtPointInfo) As Integer Implements System.Collections.Generic.IComparer(Of dmtPointInfo).Compare
        Return a.x.CompareTo(b.x)
    End Function
End Class

Public Class PointYCompareDesc
    Implements System.Collections.Generic.IComparer(Of dmtPointInfo)

    Public Function Compare(a As dmtPointInfo, b As dmtPointInfo) As Integer Implements System.Collections.Generic.IComparer(Of dmtPointInfo).Compare
        Return b.x.CompareTo(a.x)
    End Function
End Class

Public Delegate Sub DrawRectangleHandle(top As Double, bottom As Double, left As Double, right As Double, wide As Double, r As Integer, g As Integer, b As Integer)
Public Delegate Sub DrawCircleHandle(CenterX As Double, CenterY As Double, radius As Double, wide As Double, r As Integer, g As Integer, b As Integer)
Public Delegate Sub DrawLineHandle(sx As Double, sy As Double, ex As Double, ey As Double, wide As Double, r As Integer, g As Integer, b As Integer)
Public Delegate Sub DrawTextHandle(text As String, x As Double, y As Double, x1 As Double, y1 As Double, size As Double, font As Object, rotation As Double, r As Integer, g As Integer, b As Integer)
Public Delegate Sub DrawRulerBlockHandle(x As Double, y As Double, high As Double, wide As Double)
