''' <summary>
''' Choices for filling a mull crossing; NotSpecified is 0, the default.
''' </summary>
Public Enum MullIntersectionActions
    NotSpecified
    FillWithVertical
    FillWithHorizontal
    FillWithShortest
    FillWithLongest
    FillWithThroughMull
    None
    Pic_6f
End Enum
