' Stand-in for the ProEssentials chart control's enumerations: only the values that CSG2 names.
Namespace Enums
    Public Enum ShowAxis
        AxisLabels = 1
    End Enum
    Public Enum SGraphPlottingMethod
        Line = 1
    End Enum
    Public Enum ManualScaleControl
        None = 0
        Min = 1
        MinMax = 3
    End Enum
    Public Enum QuickStyle
        MediumShadow = 1
    End Enum
    Public Enum MultiAxisStyle
        GroupAllAxes = 1
    End Enum
    Public Enum LegendStyle
        OneLineInsideAxis = 1
    End Enum
    Public Enum LegendLocation
        Right = 1
    End Enum
    Public Enum FontSize
        Small = 1
    End Enum
    Public Enum MinimumPointSize
        MediumSmall = 1
    End Enum
    Public Enum TextShadows
        NoShadows = 0
    End Enum
    Public Enum LineType
        MediumSolid = 1
    End Enum
    Public Enum PointType
        FilledCircle4 = 1
    End Enum
    Public Enum LineAnnotationType
        Dot = 1
    End Enum
    Public Enum TimeLabelType
        Automatic = 0
    End Enum
    ' CSG2 names no value of this one; an enumeration needs one member.
    Public Enum GraphAnnotationType
        None = 0
    End Enum
End Namespace
