''' <summary>
''' Groups the data for one component segment: its segment references, orientation, joinery and cut
''' angles, end points, length, inner and outer radii, arc angles, overall size and radius box.
''' Fields declared with Dim in a structure are public.
''' </summary>
Public Structure CompSegment
    Dim SegList As SegmentList
    Dim Seg As ISegment
    Dim Orientation As Orientation
    Dim LineSeg As LineSegment
    Dim RadSeg As RadiusSegment
    Dim JoineryStartAngle As Double
    Dim JoineryEndAngle As Double
    Dim StartCutAngle As Double
    Dim EndCutAngle As Double
    Dim StartPoint As Point
    Dim EndPoint As Point
    Dim CompLength As Double
    Dim OSRadius As Single
    Dim ISRadius As Single
    Dim RadiusStartAngle As Double
    Dim RadiusEndAngle As Double
    Dim RadiusSweepAngle As Double
    Dim OAWidth As Single
    Dim OAHeight As Single
    Dim RadiusBox As RadiusBox
End Structure

''' <summary>
''' Values are numbered from 0 in listed order, so an Orientation field that is never assigned reads
''' as None.
''' </summary>
Public Enum Orientation
    None
    Sill
    LeftSide
    Head
    RightSide
    LeftStepHead
    RightStepHead
    OctagonHead
    Bottom
    BottomSide
    CurvePC
    Custom
    D
    Diagonal
    Down
    Horizontal
    Horz
    L
    Left
    Left_Jamb
    LeftDoubleSashHead
    LeftHead
    LeftJamb
    Leg
    LinePC
    NotSet
    NotSpecified
    R
    Radius
    Right
    Right_Jamb
    RightDoubleSashHead
    RightHead
    RightJamb
    RightLeg
    Side2
    Top
    TopSide
    U
    Undefined
    Up
    Vertical
    Angled45
    Angled90
    Angled135
End Enum
