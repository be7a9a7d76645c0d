' What the TaldaNix_2021 pieces name and no project holds.
Partial Public Class TaldaNix_2021

    ''' <summary>The label a sub-unit is known by: its sub-unit name.</summary>
    Private Function GetSUSignificantLabel(ByVal SubUnit As AWindow) As String
        Return SubUnit.SubUnitName
    End Function

End Class

Partial Public Class MullHelpers

    ''' <summary>A sector of a sub mull group; the radius component parts pricing declares one and sets nothing on it.</summary>
    Public Class SMGSector
    End Class

End Class

Namespace Global.WeltaRia

    ''' <summary>A column of a price table; the radius component parts pricing declares one and sets nothing on it.</summary>
    Public Class PriceTableColumn
    End Class

    ''' <summary>A price table's grid; the radius component parts pricing declares one and sets nothing on it.</summary>
    Public Class PriceTableGrid
    End Class

End Namespace
