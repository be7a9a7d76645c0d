' Declares, inside the partial BillOfMaterials_Wrapping class, private field-only holders for
' steel mull details, plus two protected enums naming bill-of-materials history actions and
' targets. The holders cover pin locations and counts, tack countersink flags, window offsets and
' connected window lists. They have no methods. Their lists are created empty and their counters
' and flags start at zero or False, so an instance is usable straight after New.
Imports ZALDETIA.DataLayer
Imports ZALDETIA.Interface
Imports WeltaRia.Instruction_Wrapping

Partial Public Class BillOfMaterials_Wrapping
       Inherits VSAPKLibrary

       ''' <summary>
       ''' Locations for 3-way pins are split by surface A and B, while 4-way pins share one list.
       ''' Every list is created with the instance, so callers can add to it without a null check.
       ''' </summary>
       Private Class Milenix_SteelMullDetails_ConnectedSteelInfo
           Public s3WayPinLocations_CSSurfaceA As New List(Of Single)
           Public s3WayPinLocations_CSSurfaceB As New List(Of Single)
           Public s4WayPinLocations As New List(Of Single)
           Public l3Way_CSSurfaceA_Mulls As New MullList
           Public l3Way_CSSurfaceB_Mulls As New MullList
           ''' <summary>
           ''' Pin counters are kept per size. The 4-way set has an extra Unknown bucket that the
           ''' 3-way set lacks.
           ''' </summary>
           Public i3WayPin_QuarterInch As Integer = 0
           Public i3WayPin_HalfInch As Integer = 0
           Public i4WayPin_QuarterInch As Integer = 0
           Public i4WayPin_HalfInch As Integer = 0
           Public i4WayPin_Unknown As Integer = 0
       End Class

       Private Class Milenix_SteelMullDetails_TackCountersinkInfo
           Public bIsTackCountersinkOnSurfaceA As Boolean = False
           Public bOverrideTackCountersinkOnSurfaceA As Boolean = False
           Public bOverrideTackCountersinkOnSurfaceB As Boolean = False
       End Class

       Private Class Milenix_SteelMullDetails_WindowInfo
           ' All offsets are to the 3way pin, from center of the mull pair
           Public SteelOffset As Single = -999
           Public MullHoleOffset As Single = -999
           Public TackHoleOffset As Single = -999
           Public EndSlotOffset As Single = -999
           Public PinHoleOffset As Single = -999
       End Class

       ''' <summary>
       ''' Each WindowList here is a separate New object, so adding a window to one does not add it
       ''' to the others.
       ''' </summary>
       Private Class Milenix_SteelMullDetails_ConnectedWindowInfo
           Public oWList_SurfaceA As New WindowList
           Public oWList_SurfaceB As New WindowList
           Public oWList_All As New WindowList
       End Class

       ''' <summary>
       ''' Only NoAction has an explicit value, so the rest follow in declaration order: SetValue is
       ''' 1, Subtract is 5 and Show is 9. Reordering members changes these numbers.
       ''' </summary>
       Protected Enum tBomHistoryActions
           NoAction = 0
           SetValue
           Multiply
           Divide
           Add
           Subtract
           Suffix
           Prefix
           Hide
           Show
       End Enum

       ''' <summary>
       ''' Numbering works the same way here: Assembly is 1, through to RoutingCode at 6.
       ''' </summary>
       Protected Enum tBomHistoryTargets
           NoTarget = 0
           Assembly
           Instruction
           Part
           PartInstruction
           PartCode
           RoutingCode
       End Enum
   End Class
