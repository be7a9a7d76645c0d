' Maps folding-door hardware choices to part ID strings: stile strike by finish color, and shoot
' bolt by exact length. Each choice returns a fixed part ID, or a fallback value when the input is
' not listed.
Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits VSAPKLibrary


#Region " Item Function Helpers "

    Private Function Hardware_FoldingDoor_GetStileStrikePartID(ByVal strColor As String) As String
        Dim strPartID As String = ""


        ' Only these three color names yield a part ID; any other value returns the empty string.
        Select Case strColor
            Case "Bright Brass"
                strPartID = "5146730"
            Case "Chrome"
                strPartID = "5148030"
            Case "Matte Black"
                strPartID = "5147980"
        End Select

        Return strPartID
    End Function


    Private Function Hardware_FoldingDoor_GetShootBoltPartID(ByVal sLength As [Single]) As String
        Dim strPartID As String = ""

        ' Lengths must match exactly as Single values, so 30.1875 matches but 30.19 falls through
        ' to the made-to-order result.
        Select Case sLength
            Case 30.1875F
                strPartID = "5152970"
            Case 41.6875F
                strPartID = "5153630"
            Case 45.6875F
                strPartID = "5153820"
            Case 57.6875F
                strPartID = "5153870"
            Case 69.6875F
                strPartID = "5153990"
            Case 81.6875F
                strPartID = "5154040"
            Case Else
                strPartID = "MadeToOrderShootBolt"
        End Select

        Return strPartID
    End Function

#End Region

End Class
