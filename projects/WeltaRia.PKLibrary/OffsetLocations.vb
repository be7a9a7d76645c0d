''' <summary>
''' Names offset positions: five base edges repeated for each region, followed by glass spacing and
''' interlock entries, all numbered from 0.
''' </summary>
Public Enum OffsetLocations
    Side
    LSide
    RSide
    Head
    Sill

    ''' <summary>
    ''' Each block lists the five base names in the same order, so LowerHead is 5 + 3 = 8 and
    ''' FixedSill is 39.
    ''' </summary>
    LowerSide
    LowerLSide
    LowerRSide
    LowerHead
    LowerSill

    UpperSide
    UpperLSide
    UpperRSide
    UpperHead
    UpperSill

    LeftSide
    LeftLSide
    LeftRSide
    LeftHead
    LeftSill

    CenterSide
    CenterLSide
    CenterRSide
    CenterHead
    CenterSill

    RightSide
    RightLSide
    RightRSide
    RightHead
    RightSill

    OperatingSide
    OperatingLSide
    OperatingRSide
    OperatingHead
    OperatingSill

    FixedSide
    FixedLSide
    FixedRSide
    FixedHead
    FixedSill

    ''' <summary>
    ''' The eight five-name blocks end at 39, so DistanceBetweenGlass is 40.
    ''' </summary>
    DistanceBetweenGlass
    DistanceBetweenLeftGlass
    DistanceBetweenRightGlass

    FixedInterlock
    OperatingInterlock
    LeftInterlock
    RightInterlock
    CenterLeftInterlock
    CenterRightInterlock
    OperatingAstrigal
    LeftCenterLeftInterlock
    LeftCenterRightInterlock
    LeftCenterHead
    LeftCenterSill
    RightCenterLeftInterlock
    RightCenterRightInterlock
    RightCenterHead
    RightCenterSill

End Enum
