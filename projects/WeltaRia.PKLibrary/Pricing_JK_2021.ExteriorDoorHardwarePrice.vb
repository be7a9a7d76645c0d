' Prices the door hardware of a single window or door unit, split into nine components such as
' hinges, flush bolts, multi-point extras, seals and handle. ExteriorDoorHardwarePrice reads the
' unit's condition flags and hardware answers and adjusts the unit height for sill and swing. It
' then fills each component from price book lookups, some scaled by hinge count, sash length, vent
' count or a steel discount. The unit's top-level window supplies shared values, and the caller
' names the one component it wants through strReturn, so several components need several calls
' that each redo all lookups.
Option Explicit On
Imports System.Math
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.PrimusLibrary
Imports System.String
Imports EwgJobTools
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class Pricing_JK_2021
    Inherits WeltaRia.VSAPKLibrary

#Region "Furnished Prices Exterior Door"

    ''' <summary>
    ''' oCommon is used only for the sash height and vent count custom values; all question answers
    ''' come from oWindow, its top-level window or the first wrapping of its common.
    ''' </summary>
    Private Function ExteriorDoorHardwarePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window, ByVal strReturn As String) As Single
        ' Purpose: To generate the Door Hardware Prices
        Dim bIsExteriorDoor As Boolean
        Dim bIsCommercialDoor As Boolean
        Dim bIsFoldingDoorOrWindow As Boolean
        Dim bIsVinyl As Boolean
        Dim bIsCustomWidthUnit As Boolean
        Dim bIsCustomHeightUnit As Boolean
        Dim bIsAllStat As Boolean
        Dim bIsCornerSection As Boolean
        Dim bIsAshleyNortonHandle As Boolean
        Dim bIsFieldService As Boolean
        Dim bIsCompleteUnit As Boolean
        Dim bIsLooseFrame As Boolean
        Dim bIsLooseSash As Boolean
        Dim bIsLooseAstragal As Boolean
        Dim bIsSUAll As Boolean
        Dim bCoverHeightGreaterThanEightFourFlag As Boolean
        Dim bIsFrenchHinged As Boolean

        Dim oParentWindow As Window
        Dim iPriceBook As Integer

        ' Each running sum stays 0 unless its branch below prices it, so a component whose
        ' conditions are not met returns 0.
        Dim dPriceMultiPointExtensionSum As Single
        Dim dPriceMultiPointSpecialHeightSum As Single
        Dim dPriceHingesSum As Single
        Dim dPriceFlushboltsSum As Single
        Dim dPriceAstragalGapSum As Single
        Dim dPriceCenterClosureSealSum As Single
        Dim dPriceAstragalMarginCoverSum As Single
        Dim dPriceDeadlockBoreSum As Single
        Dim dPriceAshleyNortonHandleSum As Single
        Dim dMultiPtExtDoorHeight As Single
        Dim bIsMultiPointLockHardware As Boolean
        dPriceMultiPointExtensionSum = 0
        dPriceMultiPointSpecialHeightSum = 0
        dPriceHingesSum = 0
        dPriceFlushboltsSum = 0
        dPriceAstragalGapSum = 0
        dPriceCenterClosureSealSum = 0
        dPriceAstragalMarginCoverSum = 0
        dPriceDeadlockBoreSum = 0
        dPriceAshleyNortonHandleSum = 0
        ' Get the Unit.
        oParentWindow = oWindow
        ' Walks up the ParentWindow links to the top-level window; that window then feeds the vent
        ' count, panel thickness and steel discount, while the other answers come from oWindow
        ' itself.
        Do Until oParentWindow.ParentWindow Is Nothing
            If Not oParentWindow.ParentWindow Is Nothing Then
                oParentWindow = oParentWindow.ParentWindow
            End If
        Loop

        ' Get price Book.
        iPriceBook = GetPriceBookID(oWindow.LibraryObject)

        ' Get conditions.
        Dim strYes As String = "Yes"
        Dim strNoAshleyNortonHandle As String = "N"
        bIsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oWindow)
        bIsCommercialDoor = CSSharedFunctions.CC_IsCommercialDoor(oWindow)
        bIsFoldingDoorOrWindow = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow)
        bIsVinyl = CSSharedFunctions.CC_IsVinyl(oWindow)
        bIsCustomWidthUnit = CSSharedFunctions.CC_IsCustomWidthUnit(oWindow)
        bIsCustomHeightUnit = CSSharedFunctions.CC_IsCustomHeightUnit(oWindow)
        bIsAllStat = CSSharedFunctions.CC_IsAllStat(oWindow)
        bIsCornerSection = CSSharedFunctions.CC_IsCornerSection(oWindow)
        bIsAshleyNortonHandle = CSSharedFunctions.CC_IsAshleyNorton(oWindow)
        bIsFieldService = CSSharedFunctions.CC_IsFieldService(oWindow)
        bIsCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oWindow)
        bIsLooseFrame = CSSharedFunctions.CC_IsLooseFrame(oWindow)
        bIsLooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow)
        bIsLooseAstragal = CSSharedFunctions.CC_IsLooseAstragal(oWindow)
        bIsSUAll = CSSharedFunctions.CC_IsSUAll(oWindow)

        ' Get Attributes.

        Dim sSillDoorCasing As String
        Dim sDoorHardware As String
        Dim sHingeType As String
        Dim sHingeColor As String
        Dim sTopFlushBolt As String
        Dim sBottomFlushBolt As String
        Dim sFlushBoltColor As String
        Dim sAstragal As String
        Dim sCenterClosureSeal As String
        Dim sPrepForANAwithGap As String
        Dim sAstragalMarginCover As String
        Dim sNumberOfSpringHinges As String
        Dim sDeadlockBore As String
        Dim sOperation As String
        Dim sSashMaterial As String
        Dim sCladProfile As String
        Dim sModel As String
        Dim sHinging As String
        Dim sSUType As String
        Dim sForWhichSU As String
        Dim sPerformance As String
        Dim sExteriorFinish As String
        Dim sHardwareColor As String
        Dim sPanelThickness As String

        ' The sill answer is read from the wrapping of the first window in the common, not from
        ' oWindow, so every unit in that common shares one sill value for the cover height
        ' offsets.
        sSillDoorCasing = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
        sDoorHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True)
        sHingeType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hinge Type", True)
        sHingeColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hinge Color", True)
        sTopFlushBolt = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Top Flush Bolts", True)
        sBottomFlushBolt = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Bottom Flush Bolts", True)
        sFlushBoltColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Flush Bolts Color", True)
        sAstragal = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Astragal", True)
        sCenterClosureSeal = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Center Closure Seal", True)
        sPrepForANAwithGap = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Prep for No Astragal with Gap", True)
        sAstragalMarginCover = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Astragal Margin Cover", True)
        ' Kept as text; the steel spring hinge branch multiplies it directly as the hinge count.
        sNumberOfSpringHinges = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Number of Spring Hinges", True)
        sDeadlockBore = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Deadlock Bore", True)
        sOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)
        sSashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)
        sCladProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile", True)
        sModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        sHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        sSUType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True)
        sForWhichSU = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "For Which Sub Unit", True)
        sPerformance = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
        sExteriorFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Finish", True)
        bIsFrenchHinged = CSSharedFunctions.CC_IsFrenchHinged(oWindow)
        sHardwareColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware Color", True)
        ' Panel thickness comes from the top-level window, so a sub unit is priced in the handle
        ' lookup by its parent's thickness.
        sPanelThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Panel Thickness", True)

        Dim sHingeDoor As String
        sHingeDoor = ""
        ' sHingeDoor decides whether hinge prices are split across vents: field service units use
        ' the For Which Sub Unit answer, others the Sub Unit Type, and an empty result leaves the
        ' price whole.
        If bIsFieldService Then
            sHingeDoor = sForWhichSU
        Else
            sHingeDoor = sSUType
        End If

        ' Exterior Door/Pass and Serv/Single Leaf.
        ' Hinges, Prospect Hinge + Hardware.

        Dim tSashHeight As Object
        ' Sash height is fetched before the stationary exit and drives the loose frame hinge
        ' count, the flush bolt choice and the margin cover length; it is an Object, so its
        ' comparisons are late bound.
        tSashHeight = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", oCommon, oWindow)

        ' An all-stationary unit or stationary hinging ends here, before any lookup runs, and the
        ' function returns 0 whatever strReturn names.
        If bIsAllStat Or sHinging = "S" Then
            Exit Function
        End If

        Dim iNumVents As Object
        ' Vent count of the top-level unit, used as the divisor when a loose sash or astragal
        ' hinge price is shared among sub units.
        iNumVents = CSSharedFunctions.CustomValue("ReturnNumberVenting", oCommon, oParentWindow)

        ' Multi Point Extension Prices
        Dim tCoverHeight As Object
        ' Cover height starts at the unit height and is shifted by sill and swing offsets below;
        ' these adjusted values, not the raw height, are compared with the hinge and multi-point
        ' limits.
        tCoverHeight = (oWindow.Height)

        bIsMultiPointLockHardware = False

        ' Five hardware answers count as multi-point; any other answer skips both multi-point
        ' prices.
        If sDoorHardware = "Multi-Point Lock" Or _
            sDoorHardware = "Multi-Point Lock w/ Dummy Set" Or _
            sDoorHardware = "Multi-Point Lock w/ 2 Point Flush Bolt" Or _
            sDoorHardware = "Multi-Point Prep Apply Guts" Or _
            sDoorHardware = "Custom Handle with Standard Multi-Point" Then
            bIsMultiPointLockHardware = True
        End If

        ' All pricing sits inside this test, so vinyl, folding or non-exterior units return 0 for
        ' every component.
        If bIsExteriorDoor And Not bIsVinyl And Not bIsFoldingDoorOrWindow Then
            'non-vinyl & non-folding
            Select Case sSillDoorCasing
                Case "Adjustable Wood Cap"
                    tCoverHeight = tCoverHeight + 0.21875
                Case "ADA-compliant w/o Thermal Break" 'VN Door Only FIX
                    If sOperation = "Outswing" Then
                        tCoverHeight = tCoverHeight + 0.625
                    End If
                Case "ADA-compliant w/ Thermal Break" 'VN Door Only FIX
                    If sOperation = "Outswing" Then
                        tCoverHeight = tCoverHeight + 0.375
                    ElseIf sOperation = "Inswing" Then
                        tCoverHeight = tCoverHeight + 0.71875
                    End If
                Case "Mahogany - No Edge Glue", "Mahogany - Edge Glue", "Oak - Edge Glue", "Custom Species Wood Sill"
                    If sOperation = "Inswing" Then
                        tCoverHeight = tCoverHeight - 0.53125
                    End If
                Case "Aluminum Low Profile"
                    If sOperation = "Outswing" Then
                        tCoverHeight = tCoverHeight - 0.21875
                    End If
            End Select
            ' Applied after the sill offset, so both adjustments stack for outswing Classic or
            ' clad profile units.
            If sOperation = "Outswing" And (sModel = "Classic" Or sCladProfile = "Yes") Then
                tCoverHeight = tCoverHeight - 0.25
            End If
            If bIsMultiPointLockHardware Then

                ' Limits depend on swing and on whether the sash is fiberglass. A height above the
                ' limit adds the extension price, while a height at or below it on a custom-height
                ' unit adds the special-height price, so at most one of the two is set. A swing
                ' other than Inswing or Outswing gets neither.
                If (((sOperation = "Inswing") And (tCoverHeight > 98.71875) And (sSashMaterial <> "Fiberglass")) Or _
                    ((sOperation = "Outswing") And (tCoverHeight > 98.59375) And (sSashMaterial <> "Fiberglass")) Or _
                    ((sOperation = "Inswing") And (tCoverHeight > 97.96875) And (sSashMaterial = "Fiberglass")) Or _
                    ((sOperation = "Outswing") And (tCoverHeight > 97.78125) And (sSashMaterial = "Fiberglass"))) Then

                    dPriceMultiPointExtensionSum = DataAccess.LookupPricingAttr("Hardware - Multi-Pt Extension Add over 8-0 Ht 2017", "0", strYes, "", iPriceBook)

                End If

                If ((((sOperation = "Inswing") And (tCoverHeight <= 98.71875) And (sSashMaterial <> "Fiberglass")) Or _
                    ((sOperation = "Outswing") And (tCoverHeight <= 98.59375) And (sSashMaterial <> "Fiberglass")) Or _
                    ((sOperation = "Inswing") And (tCoverHeight <= 97.96875) And (sSashMaterial = "Fiberglass")) Or _
                    ((sOperation = "Outswing") And (tCoverHeight <= 97.78125) And (sSashMaterial = "Fiberglass"))) And _
                    bIsCustomHeightUnit) Then

                    dPriceMultiPointSpecialHeightSum = DataAccess.LookupPricingAttr("Hardware - Multi-Pt Special Height 2017", "0", strYes, "", iPriceBook)

                End If
            End If
            ' Units that are not loose frames price hinges by cover height band and sash material;
            ' loose frames count hinges by sash height in the Else branch.
            If Not bIsLooseFrame Then
                ' Exiting here returns 0 for every component, discarding any multi-point prices
                ' already computed above.
                If bIsCornerSection And bIsExteriorDoor Then
                    '20090825 added
                    '20201905, No corner section hardware needed/Hinging exemption list removed.
                    Exit Function
                ElseIf (sOperation = "Inswing") And (tCoverHeight <= 86.71875) And (sSashMaterial <> "Fiberglass") Or _
                        ((sOperation = "Outswing") And (tCoverHeight <= 86.59375) And (sSashMaterial <> "Fiberglass")) Then
                    ' 20170302 BT# 20011, 20114 added logic to base material on Exterior Sash Mat.
                    If Not bIsLooseSash And Not bIsLooseAstragal Then
                        ' Non-fiberglass up to about 86.7 inches: complete units use code 1815,
                        ' keyed by hinge type and color. Since And binds tighter than Or, each
                        ' swing's height and material tests group together in the condition.
                        dPriceHingesSum = DataAccess.LookupPricingAttr("", "1815", sHingeType, sHingeColor, iPriceBook)
                    ElseIf (bIsLooseSash Or bIsLooseAstragal) And Not (sHingeType = "No Hinges or Prep") And Not (sHingeType = "") Then
                        ' 20170623 BT#20346 Changed Hinge Prep cost logic
                        dPriceHingesSum = DataAccess.LookupPricingAttr("Hardware - Swg Door Loose Hinge Prep 6-8-7-0 2017", "0", strYes, "", iPriceBook)
                        ' The prep price is kept only for Hinge Prep Only. Any other color
                        ' replaces it with the hinge price, and the three listed adjustable hinge
                        ' colors replace that again with code 166 for the 6-8 size.
                        If sHingeColor <> "Hinge Prep Only" Then
                            dPriceHingesSum = DataAccess.LookupPricingAttr("", "1815", sHingeType, sHingeColor, iPriceBook)
                            ' 20180323 added BT 22537 logic for sale of Adjustable Hinges
                            If (sHingeType = "Adjustable Hinges") And (sHingeColor = "Gold Painted" Or sHingeColor = "Rustic Umber" Or sHingeColor = "Black Painted") Then
                                dPriceHingesSum = DataAccess.LookupPricingAttr("6-8", "166", "-", "-", iPriceBook)
                            End If
                        End If

                        ' 20170303 BT# 20114 divide by the lead qty.
                        If Not bIsSUAll And sHingeDoor <> "" Then
                            ' Example: a 30.00 hinge price on a unit with 2 vents becomes 15.00
                            ' per sub unit. A loose sash whose hinge type is No Hinges or Prep or
                            ' empty never reaches this and stays 0.
                            dPriceHingesSum = CType(dPriceHingesSum / iNumVents, Single)
                        End If
                    End If
                ElseIf (sOperation = "Inswing") And (tCoverHeight > 86.71875) And (sSashMaterial <> "Fiberglass") Or _
                            ((sOperation = "Outswing") And (tCoverHeight > 86.59375) And (sSashMaterial <> "Fiberglass")) Then
                    'high 86" All Operation - Exterior pass and serv and single leaf
                    ' 20170302 BT# 20011, 20114 added logic to base material on Exterior Sash Mat.
                    If Not bIsLooseSash And Not bIsLooseAstragal Then
                        ' Same steps as the shorter band, but with code 1816, the 8-0 prep price
                        ' and the 8-0 adjustable hinge row.
                        dPriceHingesSum = DataAccess.LookupPricingAttr("", "1816", sHingeType, sHingeColor, iPriceBook)
                    ElseIf (bIsLooseSash Or bIsLooseAstragal) And Not (sHingeType = "No Hinges or Prep") And Not (sHingeType = "") Then
                        ' 20170623 BT#20346 Changed Hinge Prep cost logic
                        dPriceHingesSum = DataAccess.LookupPricingAttr("Hardware - Swg Door Loose Hinge Prep 8-0 2017", "0", strYes, "", iPriceBook)
                        If sHingeColor <> "Hinge Prep Only" Then
                            dPriceHingesSum = DataAccess.LookupPricingAttr("", "1816", sHingeType, sHingeColor, iPriceBook)
                            ' 20180323 added BT 22537 logic for sale of Adjustable Hinges
                            If (sHingeType = "Adjustable Hinges") And (sHingeColor = "Gold Painted" Or sHingeColor = "Rustic Umber" Or sHingeColor = "Black Painted") Then
                                dPriceHingesSum = DataAccess.LookupPricingAttr("8-0", "166", "-", "-", iPriceBook)
                            End If
                        End If

                        ' 20170303 BT# 20114 divide by the lead qty.
                        If Not bIsSUAll And sHingeDoor <> "" Then
                            dPriceHingesSum = CType(dPriceHingesSum / iNumVents, Single)
                        End If
                    End If
                ElseIf ((sOperation = "Inswing") And (tCoverHeight <= 85.96875) Or _
                            ((sOperation = "Outswing") And (tCoverHeight <= 85.78125))) And (sSashMaterial = "Fiberglass") And _
                            Not (sHingeType = "No Hinges or Prep") And Not (sHingeColor = "Custom Hinge Color") Then
                    'high 85"  Fiberglass entry- exterior pass and serv. std. hinge trim included.
                    If bIsCompleteUnit Then
                        ' Fiberglass below about 86 inches: complete units use code 1813, with the
                        ' 4x4 residential solid brass hinge priced at 0. A loose astragal on
                        ' fiberglass takes no hinge price here, and No Hinges or Prep or Custom
                        ' Hinge Color skip both fiberglass bands.
                        dPriceHingesSum = DataAccess.LookupPricingAttr("", "1813", sHingeType, sHingeColor, iPriceBook)
                        If sHingeType = "4"" x 4"" Residential Grade" And sHingeColor = "Solid Brass" Then
                            dPriceHingesSum = CType(0, Single)
                        End If
                    ElseIf bIsLooseSash Then
                        ' 20170623 BT#20346 Changed Hinge Prep cost logic
                        If sHingeColor = "Hinge Prep Only" Then
                            ' A loose fiberglass sash takes only the prep price for Hinge Prep
                            ' Only and the hinge price otherwise, then is split by vent count like
                            ' the other branches.
                            dPriceHingesSum = DataAccess.LookupPricingAttr("Hardware - Swg Door Loose Hinge Prep 6-8-7-0 2017", "0", strYes, "", iPriceBook)
                        Else
                            dPriceHingesSum = DataAccess.LookupPricingAttr("", "1813", sHingeType, sHingeColor, iPriceBook)
                        End If
                        ' 20170303 BT# 20114 divide by the lead qty.
                        If Not bIsSUAll And sHingeDoor <> "" Then
                            dPriceHingesSum = CType(dPriceHingesSum / iNumVents, Single)
                        End If
                    End If
                ElseIf ((sOperation = "Inswing") And (tCoverHeight > 85.96875) Or _
                            ((sOperation = "Outswing") And (tCoverHeight > 85.78125))) And (sSashMaterial = "Fiberglass") And _
                            Not (sHingeType = "No Hinges or Prep") And Not (sHingeColor = "Custom Hinge Color") Then
                    'high 86"  Fiberglass entry- exterior pass and serv. std. hinge trim included.
                    If bIsCompleteUnit Then
                        ' Taller fiberglass uses code 1814 and the 8-0 prep price, with the same
                        ' solid brass exception and vent split.
                        dPriceHingesSum = DataAccess.LookupPricingAttr("", "1814", sHingeType, sHingeColor, iPriceBook)
                        If sHingeType = "4"" x 4"" Residential Grade" And sHingeColor = "Solid Brass" Then
                            dPriceHingesSum = CType(0, Single)
                        End If
                    ElseIf bIsLooseSash Then
                        ' 20170623 BT#20346 Changed Hinge Prep cost logic
                        If sHingeColor = "Hinge Prep Only" Then
                            dPriceHingesSum = DataAccess.LookupPricingAttr("Hardware - Swg Door Loose Hinge Prep 8-0 2017", "0", strYes, "", iPriceBook)
                        Else
                            dPriceHingesSum = DataAccess.LookupPricingAttr("", "1814", sHingeType, sHingeColor, iPriceBook)
                        End If
                        ' 20170303 BT# 20114 divide by the lead qty.
                        If Not bIsSUAll And sHingeDoor <> "" Then
                            dPriceHingesSum = CType(dPriceHingesSum / iNumVents, Single)
                        End If
                    End If
                End If
                ' A steel sash overrides the hinge price from the branches above for spring hinges
                ' and the four listed finishes; other finishes keep the earlier price.
                If sSashMaterial.Contains("Steel") Then
                    ' 20180503 Added discount retrieval.
                    Dim dSteelDisc As Single
                    ' The discount is read from the top-level window; the steel prices below are
                    ' divided by it and rounded up to the next 0.05.
                    dSteelDisc = oParentWindow.LookupPricingAttr("Discount", "635", "-", "-", iPriceBook)
                    ' 20180503 BT22617 If Unit was Steel, NEST new hinges, SAT base then divide by discount.
                    '20200831 BT27706 divide by materials discount
                    If sHingeType = "Spring Hinges" Then
                        dPriceHingesSum = DataAccess.LookupPricingAttr("Steel Spring Hinge", "637", "-", "-", iPriceBook)
                        ' Example: a spring hinge price of 10 with 3 hinges and a discount of 0.7
                        ' gives 42.857, rounded up to 42.90.
                        dPriceHingesSum = CType(MathHelpers.Round(dPriceHingesSum * sNumberOfSpringHinges / dSteelDisc, 0.05, GeneralMath.RoundDirection.Up), Single)
                    ElseIf sHingeColor = "Antique Brass" Or sHingeColor = "Antique Nickel" Or
                            sHingeColor = "Bright Chrome" Or sHingeColor = "Satin Chrome" Then
                        dPriceHingesSum = DataAccess.LookupPricingAttr("Steel Hinge", "637", "-", "-", iPriceBook)
                        dPriceHingesSum = CType(MathHelpers.Round(dPriceHingesSum / dSteelDisc, 0.05, GeneralMath.RoundDirection.Up), Single)
                    End If
                End If
            ElseIf bIsLooseFrame And Not (sHingeType = "No Hinges or Prep") And Not (sHingeType = "") Then
                ' Loose frames count hinges from the sash height; a hinge type of No Hinges or
                ' Prep or empty skips this branch and leaves the hinge price at 0.
                Dim iNumberRegHinges As Single
                Dim iMergeHingeQty As String
                Dim iMergeSpcHingeQty As String
                Dim dSpcHingePrice As Single
                Dim sJambHingeTypeCode As String
                Dim sJambHingeFinishCode As String
                Dim sSpcHingeTypeCode As String
                Dim sSpcHingeFinishCode As String
                Dim iJambHingeQty As Integer
                Dim iSpcHingeQty As Integer
                Dim iTotalHingeQty As Integer

                dSpcHingePrice = 0
                ' Counts are held as strings and turned into integers through Frac2Num; 3 is the
                ' default when performance is empty or the height falls in no listed band.
                iMergeHingeQty = CType(3, String)
                iMergeSpcHingeQty = CType(0, String)
                If sPerformance = "Standard Performance" Then
                    If (tSashHeight <= 84.6875) Then
                        iMergeHingeQty = CType(3, String)
                    ElseIf (tSashHeight > 84.6875 And tSashHeight <= 106.34375) Then
                        iMergeHingeQty = CType(4, String)
                    ElseIf (tSashHeight > 106.34375) Then
                        iMergeHingeQty = CType(5, String)
                    End If
                ElseIf sPerformance <> "Standard Performance" And sPerformance <> "" Then
                    ' BT 18414.

                    If (tSashHeight <= 76.765625) Then
                        ' Non-standard performance uses a lower limit for 3 hinges; a sash between
                        ' 76.765625 and 84.6875 matches no branch and keeps the default 3.
                        iMergeHingeQty = CType(3, String)
                    ElseIf (tSashHeight > 84.6875 And tSashHeight <= 106.34375) Then
                        iMergeHingeQty = CType(4, String)
                    ElseIf (tSashHeight > 106.34375) Then
                        iMergeHingeQty = CType(5, String)
                    End If
                End If
                ' Adjustable hinges swap one jamb hinge for a special hinge while keeping the
                ' total count, so 4 hinges become 3 jamb hinges plus 1 special.
                If sHingeType = "Adjustable Hinges" Then

                    iMergeSpcHingeQty = CType(1, String)

                End If

                iJambHingeQty = 0
                iSpcHingeQty = 0
                iJambHingeQty = CType(CommonConstants.Frac2Num(iMergeHingeQty), Integer)
                iSpcHingeQty = CType(CommonConstants.Frac2Num(iMergeSpcHingeQty), Integer)
                If sHingeType = "Adjustable Hinges" Then iJambHingeQty = iJambHingeQty - 1

                ' Jamb hinges are priced per hinge from code 562 by type and color, special hinges
                ' from code 561 by color; for example 3 × 8.00 + 1 × 20.00 gives 44.00.
                If iJambHingeQty > 0 And (Not sHingeColor = "Hinge Prep Only") Then
                    dPriceHingesSum = DataAccess.LookupPricingAttr(sHingeType, "562", _
                                                                    sHingeColor, "-", iPriceBook)
                    dPriceHingesSum = dPriceHingesSum * iJambHingeQty
                End If

                If iSpcHingeQty > 0 And (Not sHingeColor = "Hinge Prep Only") Then
                    dSpcHingePrice = DataAccess.LookupPricingAttr(sHingeColor, "561", _
                                                                    "-", "-", iPriceBook)
                    dSpcHingePrice = dSpcHingePrice * iSpcHingeQty 'add Additional cost
                End If
                If sHingeColor <> "Hinge Prep Only" Then
                    'BT# 14877
                    dPriceHingesSum = dPriceHingesSum + dSpcHingePrice
                ElseIf sHingeColor = "Hinge Prep Only" Then
                    ' For Hinge Prep Only the per-hinge prices are skipped and the total count
                    ' picks a flat prep price: 3 hinges use the 6-8-7-0 prep, 4 or 5 use the 8-0
                    ' prep.
                    iTotalHingeQty = iJambHingeQty + iSpcHingeQty
                    'BT# 17948
                    If iTotalHingeQty = 3 Then
                        dPriceHingesSum = DataAccess.LookupPricingAttr("Hardware - Swg Door Loose Hinge Prep 6-8-7-0 2017", "0", strYes, "", iPriceBook)

                    ElseIf iTotalHingeQty > 3 Then
                        dPriceHingesSum = DataAccess.LookupPricingAttr("Hardware - Swg Door Loose Hinge Prep 8-0 2017", "0", strYes, "", iPriceBook)
                    End If
                End If
            End If

            ' A top bolt of 6 inches, or of 12 inches on a sash of at least 84, takes the 6-inch
            ' add price, and this assignment starts the flush bolt sum. Example: top and bottom
            ' bolts of 12 inches on a 90-inch sash give one 6-inch price plus one 12-inch price.
            If sTopFlushBolt = "6""" _
                    Or (tSashHeight >= 84 And sTopFlushBolt = "12""") Then
                'high 84" or 6" Flushbolts
                dPriceFlushboltsSum = DataAccess.LookupPricingAttr("Hardware - 6 Inch Flushbolts Add 2017", "0", sFlushBoltColor, "", iPriceBook)

            End If

            ' Bottom bolts add to the sum at the price for their own length, with no height test.
            If sBottomFlushBolt = "6""" Then
                dPriceFlushboltsSum += DataAccess.LookupPricingAttr("Hardware - 6 Inch Flushbolts Add 2017", "0", sFlushBoltColor, "", iPriceBook)
            End If
            If sTopFlushBolt = "12""" And tSashHeight < 84 Then
                'std 12" Flushbolts
                dPriceFlushboltsSum = dPriceFlushboltsSum + DataAccess.LookupPricingAttr("Hardware - 12 Inch Flushbolts Add 2017", "0", sFlushBoltColor, "", iPriceBook)
            End If
            If sBottomFlushBolt = "12""" Then
                dPriceFlushboltsSum += DataAccess.LookupPricingAttr("Hardware - 12 Inch Flushbolts Add 2017", "0", sFlushBoltColor, "", iPriceBook)
            End If

            ' Either the no-astragal gap answer or the gap prep answer adds the code 533 price
            ' once; commercial doors never take it.
            If (sAstragal = "No Astragal - 1/2"" Gap" Or sPrepForANAwithGap = "Prep for 1/2"" Gap") _
                    And Not bIsCommercialDoor Then
                'Coil Astragal
                dPriceAstragalGapSum = DataAccess.LookupPricingAttr(strYes, "533", "-", "-", iPriceBook)
            End If

            ' Only the two pile options are priced, keyed in code 534 by the answer itself.
            If sCenterClosureSeal = "Adjustable Pile" Or sCenterClosureSeal = "Pile in Kerf" Then
                dPriceCenterClosureSealSum = DataAccess.LookupPricingAttr(sCenterClosureSeal, "534", "-", "-", iPriceBook)
            End If

            If bIsLooseSash And sAstragalMarginCover = "Yes" Then

                'Added 2010.04.14 Begin
                'This query does not differentiate among the various
                'fiberglass colors, so we look for
                'the word "Custom" in the exterior finish -- if found,
                'the word "Custom" is passed to LookupPricingAttr
                Dim strPrice As String
                strPrice = ""
                ' Anodized finishes and any finish containing Custom pass through as the key,
                ' unfinished and primed finishes map to Mill, and all others map to Standard
                ' Color. The per-foot price is then scaled by sash height over 12, so a 96-inch
                ' sash at 5.00 per foot costs 40.00.
                If sExteriorFinish = "Anodized" Or sExteriorFinish.Contains("Custom") Then
                    strPrice = sExteriorFinish
                ElseIf sExteriorFinish = "Unfinished" Or sExteriorFinish = "Primed Latex" Or sExteriorFinish = "KP2 Primed" Then
                    strPrice = "Mill"
                Else
                    strPrice = "Standard Color"
                End If
                'Added 2010.04.14 End

                dPriceAstragalMarginCoverSum = CType(tSashHeight / 12 * DataAccess.LookupPricingAttr(strPrice, "569", "-", "-", iPriceBook), Single)
            End If

            ' A steel sash with any deadlock bore answer other than No Deadlock Bore takes the
            ' steel deadlock price, divided by the same top-level discount and rounded up to 0.05.
            If sSashMaterial.Contains("Steel") And sDeadlockBore <> "No Deadlock Bore" Then
                ' 20180503 Added discount retrieval.
                Dim dSteelDisc As Single
                dSteelDisc = oParentWindow.LookupPricingAttr("Discount", "635", "-", "-", iPriceBook)
                ' 20180503 BT22617 If Unit was Steel, NEST new hinges, SAT base then divide by discount.
                '20200831 BT27706 divide by materials discount
                dPriceDeadlockBoreSum = DataAccess.LookupPricingAttr("Steel Deadlock", "637", "-", "-", iPriceBook)
                dPriceDeadlockBoreSum = CType(MathHelpers.Round(dPriceDeadlockBoreSum / dSteelDisc, 0.05, GeneralMath.RoundDirection.Up), Single)
            End If

            If bIsAshleyNortonHandle Then
                'Ashley Norton Handle
                Dim sHardware As String
                ' The material key is Solid Brass when the hardware color contains it and Solid
                ' Bronze otherwise. The type key prefers French Hinged over Dummy hardware and
                ' falls back to "-", and code 1719 is also keyed by the top-level panel thickness.
                If sHardwareColor.Contains("Solid Brass") Then
                    sHardware = "Solid Brass"
                Else
                    sHardware = "Solid Bronze"
                End If
                Dim strHingeType As String
                strHingeType = "-"
                If bIsFrenchHinged Then
                    strHingeType = "French Hinged"
                ElseIf sDoorHardware.Contains("Dummy") Then
                    strHingeType = "Dummy"
                End If
                dPriceAshleyNortonHandleSum = DataAccess.LookupPricingAttr(sHardware, "1719", strHingeType, sPanelThickness, iPriceBook)

            End If

        End If

        ' Only the component named by strReturn leaves the function; an unmatched name falls out
        ' of the Select, and the function returns 0.
        Select Case strReturn
            Case "Multi-Point Extension Price"
                Return dPriceMultiPointExtensionSum
            Case "Multi-Point Special Height Price"
                Return dPriceMultiPointSpecialHeightSum
            Case "Hinges Price"
                Return dPriceHingesSum
            Case "Flushbolts Price"
                Return dPriceFlushboltsSum
            Case "Astragal Gap Price"
                Return dPriceAstragalGapSum
            Case "Center Closure Seal Price"
                Return dPriceCenterClosureSealSum
            Case "Astragal Margin Cover Price"
                Return dPriceAstragalMarginCoverSum
            Case "Deadlock Bore Price"
                Return dPriceDeadlockBoreSum
            Case "Ashley Norton Handle Price"
                Return dPriceAshleyNortonHandleSum

        End Select
    End Function

#End Region

End Class
