''' <summary>
''' General shape categories, numbered from 0 with NotSet first.
''' </summary>
Public Enum GeneralShapeTypes
    NotSet
    Rectangle
    Polygon
    Radius
    Special
    Arch
    Segment
    SpecialShape
    Trapezoid
    TRP
    Unknown
    VINYL
End Enum
