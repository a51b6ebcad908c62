' Stand-in for the Solid Edge host: the constants the tools use. Plain values, numbers chosen here.

Namespace SolidEdgeConstants_VALRETIA

    Public Enum UnitTypeConstants
        igUnitDistance = 1
    End Enum

    ''' <summary>Codes of UnitOfMeasure.Units for distances.</summary>
    Public Enum DistanceUnitConstants
        igUnitMeter = 1
        igUnitMillimeter = 17
        igUnitInch = 18
    End Enum

    Public Enum DimSurfTextureSymTypeConstants
        igBasic = 0
        igMachining = 1
        igNoMachining = 2
    End Enum

    ''' <summary>Same numbers as ToolGlobalPreferences.PaperSize.</summary>
    Public Enum PaperSizeConstants
        IsoA5Tall = 26
        IsoA5Wide = 27
        IsoA4Tall = 28
        IsoA4Wide = 29
        IsoA3Tall = 30
        IsoA3Wide = 31
        IsoA2Tall = 32
        IsoA2Wide = 33
        IsoA1Tall = 34
        IsoA1Wide = 35
        IsoA0Tall = 36
        IsoA0Wide = 37
        IsoB5Tall = 38
        IsoB5Wide = 39
        IsoB4Tall = 40
        IsoB4Wide = 41
        IsoC5Tall = 42
        IsoC5Wide = 43
        IsoDLTall = 44
        IsoDLWide = 45
        IsoQuatroTall = 46
        IsoQuatroWide = 47
    End Enum

End Namespace

Namespace SolidEdgeFramework_VALRETIA

    Public Enum ApplicationGlobalConstants
        igClassesFile = 1
    End Enum

End Namespace

Namespace SolidEdgeDraft_VALRETIA

    Public Enum SheetSectionTypeConstants
        igWorkingSection = 0
        igBackgroundSection = 1
    End Enum

    Public Enum ModelLinkTypeConstants
        igPartModel = 0
        igAssemblyModel = 1
    End Enum

End Namespace

Namespace SolidEdgeFrameworkSupport_VALRETIA

    Public Enum TextPlacementTypeConstants
        seTextPlacementTopLeft = 0
        seTextPlacementCenter = 1
        seTextPlacementBaseline = 2
    End Enum

    Public Enum TextHorizontalAlignmentConstants
        seTextHorizontalAlignmentLeft = 0
        seTextHorizontalAlignmentCenter = 1
        seTextHorizontalAlignmentRight = 2
        seTextHorizontalAlignmentIndent = 3
        seTextHorizontalAlignmentJustify = 16
    End Enum

    Public Enum TextBorderTypeConstants
        seTextBorderTypeNone = 0
        seTextBorderTypeRectangle = 1
    End Enum

End Namespace
