''' <summary>
''' None is last, not zero, so a default value reads as Frame.
''' </summary>
Public Enum AdditionalDetailTypes
    Frame
    Daylight_Opening
    Interlock
    None
End Enum

''' <summary>
''' Dim and Public fields are both public in a structure. Numeric fields start at 0 and the Row and
''' DO flags at False.
''' </summary>
Public Structure GlassBreakDown
    Dim Glazing As String '- mark for next group of glazings
    Dim Type As String '- type of glass selected
    Dim BreatherTube As String '- the value of the breather tube selected
    Dim Tint As String '- type of tint
    Dim Tempered As String '- if tempered (bronze, grey, green, blue)
    Dim Other As String '- other type besides the above listed
    Dim Argon As String '- yes or no
    Dim TintOther As String '- type of tinting other than the above listed
    Dim Obscure As String '- type of obscure
    Dim ObsLoc As String '- where the obscure will be placed
    Dim Strength As String '- strength for glass type
    Dim Makeup As String '- makeup of glass '
    Dim Laminated As String '- if the glass is laminated
    Dim Spacer As String '- type of spacer
    ''' <summary>
    ''' 0 in Row, Unit or DONum can mean unset, since that is the default.
    ''' </summary>
    Dim Row As Int32 '- row number
    Dim Unit As Int32 '- unit number
    Dim UnitNumberOfDO As Int32
    Dim Rowposition As Int32 '- row order
    Dim DONum As Int32 '- daylight opening number
    Dim Decorative As String
    Dim CamingColor As String
    Dim ExtPaneType As String
    Dim ExtPaneTempered As String
    Dim IntPaneType As String
    Dim IntPaneTempered As String
    Dim StandardThickness As String
    Dim InsideLiteThick As String
    Dim OutsideLiteThick As String
    Dim Config As String 'Barring & Vertical or Horizontal Barring
    Dim Desc As String 'description of Glass
    Public DOLocation As String
    Public RowFirstUnit As Boolean
    Public RowLastUnit As Boolean
    Public RowFirstDO As Boolean
    Public RowLastDO As Boolean

End Structure
