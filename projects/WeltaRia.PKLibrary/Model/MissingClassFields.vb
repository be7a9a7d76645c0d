' Fields and constants that pieces of these classes use and none of their pieces declare.

Partial Public Class BillOfMaterials_Frame_Sash
    ''' <summary>The part last added to a panel assembly's frame parts.</summary>
    Private soFrameParts As MultilevelBomPart
End Class

Partial Public Class GrilleAppQuestionFiltering_Grids
    Private Const TwoPI As Double = 2 * Math.PI
End Class

Partial Public Class WindowQuestionFiltering_Unit
    Private Const minusOne As Single = -1
    ''' <summary>The common lock a unit's part number, description and lead time take: on all the unit's windows.</summary>
    Private Const FindAllWindows As CommonLock = CommonLock.All
    ''' <summary>Set when a unit's questions are filtered by hand: its unit filters then stay out. Nothing sets it.</summary>
    Private ManualFiltering As Boolean
End Class
