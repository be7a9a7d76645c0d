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
End Class
