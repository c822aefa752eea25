' Part of the AutoCAD stand-in (acad.exe), COM automation API: the AutoCAD type library's enumerations the add-in uses.
Namespace AutoCAD

    Public Enum ACAD_COLOR
        acByBlock = 0
        acByLayer = 256
    End Enum

    Public Enum AcColor
        acByBlock = 0
        acByLayer = 256
    End Enum

    Public Enum ACAD_LWEIGHT
        acLnWtByLayer = -1
        acLnWt013 = 13
    End Enum

    Public Enum AcAlignment
        acAlignmentLeft = 0
        acAlignmentCenter = 1
    End Enum

    Public Enum AcColorMethod
        acColorMethodByLayer = 192
        acColorMethodByRGB = 194
        acColorMethodByACI = 195
    End Enum

    Public Enum AcSelect
        acSelectionSetWindow = 0
        acSelectionSetAll = 5
    End Enum

    Public Enum AcZoomScaleType
        acZoomScaledRelative = 1
    End Enum

End Namespace
