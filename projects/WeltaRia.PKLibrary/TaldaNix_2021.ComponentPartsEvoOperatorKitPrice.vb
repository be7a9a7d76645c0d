' Prices the EVO operator kit (item 1696) for a window as the sum of up to three pricing-attribute
' lookups, all from one price book. It reads the interior finish, hardware color and species
' answers from the window's questions. The base kit price is always looked up. The pre-finish and
' species charges are added only for particular answers, and the total is rounded up.
#Region "Imports"

Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.Interface
Imports PK1000.PK
Imports PK200.PK
Imports PK3.PK
Imports System.Math
Imports ZALDETIA.DataAccessInterface
Imports System.Data.SqlClient


#End Region

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary


#Region "Getting Costs"

#Region "Component Parts"

    Private Function ComponentPartsEvoOperatorKitPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        'EVO OPERATOR KIT FOR WOOD CASEMENT - 1696

        Dim EVOOpKit_Arch_width As String = "-"
        ' Both dimension strings stay "-" and are passed unchanged to every lookup below.
        Dim EVOOpKit_Arch_height As String = "-"

        Dim sEvoOpKitCode As String = ""
        Dim dEvoOpKitUnit As Single = 0.0
        Dim dCost As Single = 0.0
        Dim sSeriesName As String
        Dim sSpeciesFinishColor As String
        Dim sHardwareColor As String
        Dim bVynlHrdwareFlag As Boolean
        Dim nPriceBookID As Integer
        Dim sSpecies As String
        Dim dSpeciesCost As Single = 0.0
        Dim dPreFinCost As Single = 0.0
        Dim ProductTypeDesc As String
        Dim dQty As Single

        sSeriesName = oWindow.SeriesName
        bVynlHrdwareFlag = CC_IsVinyl(oWindow)

        nPriceBookID = GetPriceBookID(oWindow.LibraryObject)
        sSpeciesFinishColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Frame Finish", True, "")
        sHardwareColor = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware Color", True, "")

        sSpecies = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Species", True, "")
        dQty = oWindow.ParentCommon.WindowSets.Item(0).ParentWindowGroup.Quantity

        ProductTypeDesc = sHardwareColor
        ' The hardware color answer itself serves as the product type description for the base kit
        ' price.
        dEvoOpKitUnit = oWindow.LookupPricingAttr(ProductTypeDesc, "1696", EVOOpKit_Arch_width, EVOOpKit_Arch_height, nPriceBookID)

        ' An empty finish answer is treated like "Unfinished", so no pre-finish charge applies.
        If sSpeciesFinishColor <> "Unfinished" And sSpeciesFinishColor <> "" Then
            ProductTypeDesc = "Pre-Finish"
            dPreFinCost = oWindow.LookupPricingAttr(ProductTypeDesc, "1696", EVOOpKit_Arch_width, EVOOpKit_Arch_height, nPriceBookID)
        End If

        ' Pine or an empty species adds nothing.
        If sSpecies <> "Pine" And sSpecies <> "" Then
            ProductTypeDesc = "Species"
            dSpeciesCost = oWindow.LookupPricingAttr(ProductTypeDesc, "1696", EVOOpKit_Arch_width, EVOOpKit_Arch_height, nPriceBookID)
        End If

        ' For example, a base of 40 plus a pre-finish charge of 5 with Pine species totals 45.
        dCost = dEvoOpKitUnit + dPreFinCost + dSpeciesCost
        dCost = SharedLibrary.MathHelpers.Round(dCost, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
        Return dCost
    End Function

#End Region

#End Region

End Class
