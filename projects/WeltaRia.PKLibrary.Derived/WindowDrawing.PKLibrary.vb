' The quadrants WindowDrawing's casing drawing (DrawCasingForWindows) numbers a segment's ends by, which the given code lacks.
Partial Public Class WindowDrawing

    Public Const QUADRANT_I As Integer = 1
    Public Const QUADRANT_II As Integer = 2
    Public Const QUADRANT_III As Integer = 3
    Public Const QUADRANT_IV As Integer = 4

End Class
