' What the grille rating script reads of a rating rule and no project holds.
Partial Public Class RatingRule

    ''' <summary>The rule's extra field, shown on the unit's rating question; no project gives its column, so it is empty.</summary>
    Public Property ExtrField As String = ""

End Class
