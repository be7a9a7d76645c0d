''' <summary>A pane's jambs: the rectangle pattern's layout declares two (horizontal, vertical) and sets none.</summary>
Public Class Jambs
End Class
