' The offsets of OffsetSettings taken together, as the brand's WindowDimensionLogic reads them.
Partial Public Class OffsetSettings

    ''' <summary>What the offsets add to a width: the left and right side offsets together.</summary>
    Public ReadOnly Property WidthOffset() As Double
        Get
            Return LeftSideOffset + RightSideOffset
        End Get
    End Property

    ''' <summary>What the offsets add to a height: the top and bottom offsets together.</summary>
    Public ReadOnly Property HeightOffset() As Double
        Get
            Return TopOffset + BottomOffset
        End Get
    End Property

End Class
