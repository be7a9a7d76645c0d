''' <summary>
''' Holds a start point and an end point for a radius box.
''' </summary>
Public Structure RadiusBox
    Dim StartPoint As Point
    Dim EndPoint As Point
End Structure
