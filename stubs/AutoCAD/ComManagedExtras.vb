' Part of the AutoCAD stand-in (acad.exe), COM automation API: managed members that only the COM objects
' reach (lineweights of layers and entities, the current line type).
Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum LineWeight
        ByLayer = -1
        ByBlock = -2
        ByLineWeightDefault = -3
        LineWeight013 = 13
    End Enum

    Partial Public Class Entity
        Public Property LineWeight As LineWeight = LineWeight.ByLayer
    End Class

    Partial Public Class LayerTableRecord
        Public Property LineWeight As LineWeight = LineWeight.ByLineWeightDefault
    End Class

    Partial Public Class Database
        Public Property Celtype As ObjectId
    End Class

End Namespace
