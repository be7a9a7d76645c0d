''' <summary>
''' NotSet is zero, so an unassigned field reads as NotSet.
''' </summary>
Public Enum GeneralShapeTypes
    NotSet
    Rectangle
    Polygon
    Radius
    Special
End Enum
