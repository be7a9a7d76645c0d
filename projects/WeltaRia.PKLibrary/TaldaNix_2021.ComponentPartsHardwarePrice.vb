' Prices one component part of a window in two ways: as hardware or as a frame component. Both
' functions split the text from CustomString("ReturnComponentLookup") on "|" into a component name
' and two size keys. They then look up a per-kit price and scale it. Hardware picks its pricing
' table from product traits and, for vinyl, multiplies by a per-component count and then by the
' kit quantity. Frame components are multiplied by a length factor taken from the rough opening.
' Vinyl results in both functions get a minimum charge of 10, shared across the window group's
' quantity, and frame prices are then rounded.
Imports TormeVex.GeneralMath
Imports WeltaRia
Imports WeltaRia.CloneHelpers
Imports WeltaRia.Data
Imports ZALDETIA.SharedLibrary
Imports SharedLibrary.ContextHelpers
Imports SharedLibrary.Data
Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary
#Region "Component Parts Prices"
    ''' <summary>
    ''' Builds the hardware price in a fixed order: table lookup, optional coating adder, vinyl
    ''' count multiplier, kit quantity, then the vinyl minimum charge. Each step reads the
    ''' sComponent value left by the one before, so renaming the component in an earlier step
    ''' changes which later rules match.
    ''' </summary>
    Private Function ComponentPartsHardwarePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim sComponeentInfo As String
        Dim sProductType As String
        Dim sComponent As Object
        Dim arComponentInfo() As String
        Dim bVinyl, bWindquest, bSlidingDoor As Boolean
        Dim bDH, bDS, bSS, bCAS, bAW, bSH, bPS, bTS, bTWSH, bFOURWSH, bFold As Boolean
        Dim iBasePriceID As Integer
        Dim vSize1, vSize2 As Object
        Dim dblComponentkitquantity As Single
        Dim rPriceReturn As PricingReturnCodes
        Dim dblComponentPricePerKit As Single = 0
        Dim dblMULTIPLIER As Single = 1
        Dim dblBalancePrice As Single = 0
        Dim dblSeriesQuantity As Single
        Dim sPrimarySpec As String

        'grab variables used globally in this function
        sComponent = ""
        ' "-" is the size key passed to the lookups when the lookup string has too few fields to
        ' supply one.
        vSize1 = "-"
        vSize2 = "-"
        sProductType = oWindow.SeriesName
        bVinyl = CC_IsVinyl(oWindow)
        bWindquest = CC_IsWindquest(oWindow)
        bSlidingDoor = CC_IsSlidingDoor(oWindow)
        bDH = CC_IsDoubleHung(oWindow)
        bDS = CC_IsDoubleSlider(oWindow)
        bSS = CC_IsSingleSlider(oWindow)
        bCAS = CC_IsCasementProduct(oWindow)
        bAW = CC_IsAwning(oWindow)
        bSH = CC_IsSingleHung(oWindow)
        bPS = CC_IsPictureSlider(oWindow)
        bTS = CC_IsTripleSlider(oWindow)
        bTWSH = CC_IsTwoWide(oWindow)
        bFOURWSH = CC_IsFourWide(oWindow)
        bFold = CC_IsFoldingDoorOrWindow(oWindow)


        ' The quantity comes from the first window set's parent group and is used only by the
        ' minimum-charge rule at the end. A quantity of 0 matches neither minimum branch, so the
        ' price is returned unadjusted.
        dblSeriesQuantity = oWindow.ParentCommon.WindowSets(0).ParentWindowGroup.Quantity

        iBasePriceID = GetPriceBookID(oWindow.LibraryObject)

        sComponeentInfo = CustomString("ReturnComponentLookup", oCommon, oWindow)

        ' Only the value "Yes" triggers the coating adder below.
        sPrimarySpec = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating", True)

        ' The kit quantity is applied only when it is above 1, so a value of 0, 1 or a fraction
        ' leaves the per-kit price as it is.
        dblComponentkitquantity = oWindow.QuestionGroups.Item("Unit").Questions.Item("Kit Quantity").CurrentFloatValue


        arComponentInfo = Split(sComponeentInfo, "|")

        ' The name is taken only when at least one "|" is present. The size checks below both
        ' require three or more fields, so with exactly two fields both size keys stay "-".
        If UBound(arComponentInfo) > 0 Then
            sComponent = arComponentInfo(0)
        End If
        If UBound(arComponentInfo) > 1 Then
            vSize1 = arComponentInfo(1)
        End If
        If UBound(arComponentInfo) >= 2 Then
            vSize2 = arComponentInfo(2)
        End If

        'handle hardware
        If bVinyl Then ' copied from 14chasyl.bfr

            ' Vinyl parts other than "Tie Bar" are priced by attribute from table "544". A Tie Bar
            ' is priced by window height from dimension table "72", with no width.
            If sComponent <> "Tie Bar" Then
                dblComponentPricePerKit = oWindow.LookupPricingAttr(sComponent, "544", vSize1, vSize2, iBasePriceID)
            Else

                ' The " IP" suffix changes sComponent itself, so the later multiplier rules see
                ' "Tie Bar IP".
                If sProductType = "Windquest Series" Then sComponent = sComponent & " IP"
                dblComponentPricePerKit = DataAccess.LookupPricingDim(sComponent, "72", 0, oWindow.Height, rPriceReturn, iBasePriceID)
            End If
            ' Only "Bypass Handle" gets a coating price. dblBalancePrice stays 0 for other parts,
            ' so the addition below adds nothing for them. The rename to "Bypass Handle Coating"
            ' also carries into the multiplier rules.
            If sPrimarySpec = "Yes" Then
                If sComponent = "Bypass Handle" Then
                    sComponent = "Bypass Handle Coating"
                    dblBalancePrice = oWindow.LookupPricingAttr(sComponent, "544", vSize1, vSize2, iBasePriceID)
                End If


                dblComponentPricePerKit = dblComponentPricePerKit + dblBalancePrice
            End If
        ElseIf Not bVinyl Then

            ' For non-vinyl products the folding test comes before the casement test, so a folding
            ' casement is priced from table "604". Every other non-casement product uses "576".
            If Not bCAS And Not bFold Then
                dblComponentPricePerKit = oWindow.LookupPricingAttr(sComponent, "576", vSize1, vSize2, iBasePriceID)
            ElseIf bFold Then
                dblComponentPricePerKit = oWindow.LookupPricingAttr(sComponent, "604", vSize1, vSize2, iBasePriceID)
            Else
                ' The match is on "TieBar" with no space, so "Tie Bar Guide" does not contain it
                ' and is priced from "588" by this first branch.
                If bCAS And Not sComponent.Contains("TieBar") Then
                    dblComponentPricePerKit = oWindow.LookupPricingAttr(sComponent, "588", vSize1, vSize2, iBasePriceID)
                ElseIf bCAS And sComponent = "Tie Bar Guide" Then
                    dblComponentPricePerKit = oWindow.LookupPricingAttr(sComponent, "588", vSize1, vSize2, iBasePriceID)

                ElseIf bCAS And sComponent.Contains("TieBar") Then
                    ' TieBar parts are priced by height from dimension table "76". For names
                    ' containing "TieBar Ultra" the height is first reduced by 14.5625; for
                    ' example, a 60 high window is looked up at 45.4375.
                    dblComponentPricePerKit = DataAccess.LookupPricingDim(sComponent, "76", 0, oWindow.Height - If(sComponent.contains("TieBar Ultra"), 14.5625, 0), rPriceReturn, iBasePriceID)

                End If
            End If

        End If

        ' Count multipliers apply only to vinyl, so non-vinyl prices keep a multiplier of 1. Only
        ' the first matching product branch runs, tested in this order: casement, double hung,
        ' Windquest single hung, double slider, single slider, single hung, picture or triple
        ' slider, then Latitude sliding door.
        If bVinyl Then
            If bCAS Then
                If sComponent = "Tie Bar Guide" Then
                    ' Guide count steps with height; for example, a 40 high window is below
                    ' 67.9375 but not below 35.9375, so it gets 3.
                    If oWindow.Height < 35.9375 Then
                        dblMULTIPLIER = 2
                    ElseIf oWindow.Height < 67.9375 Then
                        dblMULTIPLIER = 3
                    Else
                        dblMULTIPLIER = 4
                    End If
                ElseIf sComponent = "Keeper" And sProductType = "Latitude Series" Then
                    If oWindow.Height < 35.9375 Then
                        dblMULTIPLIER = 2
                    ElseIf oWindow.Height < 67.9375 Then
                        dblMULTIPLIER = 3
                    Else
                        dblMULTIPLIER = 4
                    End If
                ElseIf sComponent = "Keeper" And sProductType = "Windquest Series" Then
                    ' Windquest keepers use their own thresholds; for example, height 50 falls
                    ' below 63.25 and gets 4.
                    If oWindow.Height < 33.25 Then
                        dblMULTIPLIER = 2
                    ElseIf oWindow.Height < 45.25 Then
                        dblMULTIPLIER = 3
                    ElseIf oWindow.Height < 63.25 Then
                        dblMULTIPLIER = 4
                    Else
                        dblMULTIPLIER = 5
                    End If
                ElseIf sComponent = "Screen Grommet" Or sComponent = "Screen Plunger Kit" Then
                    ' Inside the casement branch, grommets and plunger kits count 4 unless the
                    ' window is also single hung or single slider, which get 2.
                    If Not bSH And Not bSS Then
                        dblMULTIPLIER = 4
                    Else
                        dblMULTIPLIER = 2
                    End If
                ElseIf sComponent = "Snubber" Then
                    dblMULTIPLIER = 2
                ElseIf bAW Then
                    If sComponent = "Hinge Arm" Or sComponent = "Hinge Track" Or sComponent = "Support Plate" Or sComponent = "Locking Handle" Then
                        dblMULTIPLIER = 2
                    End If
                End If
            ElseIf bDH Then
                If sComponent = "Tilt Latch LH" Or sComponent = "Tilt Latch RH" Or sComponent = "Nite Latch" Then
                    dblMULTIPLIER = 2
                ElseIf sComponent = "Pivot Pin" Or sComponent = "Mounting Bracket" Then
                    dblMULTIPLIER = 4
                ElseIf sComponent = "Sash Lock" Or sComponent = "Sash Keeper" Or sComponent = "Lift Handle" Then
                    ' The width threshold is 28.625 for non-Windquest and 29.5 for Windquest. For
                    ' example, a 29 wide sash gets 2 locks if it is not Windquest and 1 if it is.
                    If Not bWindquest Then
                        If oWindow.Width < 28.625 Then
                            dblMULTIPLIER = 1
                        Else
                            dblMULTIPLIER = 2
                        End If
                    ElseIf bWindquest Then
                        If oWindow.Width < 29.5 Then
                            dblMULTIPLIER = 1
                        Else
                            dblMULTIPLIER = 2
                        End If
                    End If
                End If
                'Double Hung Exceptions    
                If bDH And bWindquest Then
                    If sComponent = "Side Locking Shoe" Then
                        dblMULTIPLIER = 4
                    ElseIf sComponent = "Tilt Latch with Receptacle" Or sComponent = "Tilt Latch" Or sComponent = "Tilt Latch Receptacle" Then
                        dblMULTIPLIER = 4
                    ElseIf sComponent.Contains("Coil Support") Then
                        dblMULTIPLIER = 2
                    End If
                End If
            ElseIf bSH And bWindquest Then
                If sComponent = "Side Locking Shoe" Or sComponent = "Nite Latch" Then
                    dblMULTIPLIER = 2
                ElseIf sComponent.Contains("Coil Support") Then
                    dblMULTIPLIER = 2
                ElseIf sComponent = "Tilt Latch with Receptacle" Or sComponent = "Tilt Latch" Or sComponent = "Tilt Latch Receptacle" Then
                    dblMULTIPLIER = 2
                ElseIf sComponent = "Rail Connector" Then
                    dblMULTIPLIER = 2
                ElseIf sComponent.Contains("Coil Support") Then
                    dblMULTIPLIER = 2
                ElseIf sComponent = "Sash Lock" Or sComponent = "Sash Keeper" Or sComponent = "Lift Handle" Then
                    If oWindow.Width < 29.5 Then
                        dblMULTIPLIER = 1
                    Else
                        dblMULTIPLIER = 2
                    End If
                End If
            ElseIf bDS Then
                If sComponent = "Sash Lock" Or sComponent = "Sash Keeper" Then
                    ' Double sliders choose lock and keeper counts by height rather than by width.
                    If oWindow.Height < 29.5 Then
                        dblMULTIPLIER = 1
                    Else
                        dblMULTIPLIER = 2
                    End If
                ElseIf sComponent = "Nite Latch" Then
                    dblMULTIPLIER = 2
                ElseIf sComponent = "Sash Roller" Then
                    dblMULTIPLIER = 4
                End If


            ElseIf bSS Then
                If sComponent = "Sash Roller" Then
                    dblMULTIPLIER = 2
                ElseIf sComponent = "Nite Latch" Then
                    dblMULTIPLIER = 1
                ElseIf sComponent = "Sash Lock" Or sComponent = "Sash Keeper" Then
                    ' A height of 0 skips the threshold test and leaves the multiplier at 1.
                    If oWindow.Height <> 0 Then
                        If oWindow.Height < 29.5 Then
                            dblMULTIPLIER = 1
                        Else
                            dblMULTIPLIER = 2
                        End If
                    End If
                End If
            ElseIf bSH Then
                If sComponent = "Pivot Pin" Or sComponent = "Mounting Bracket" Then
                    dblMULTIPLIER = 2
                ElseIf sComponent = "Sash Lock" Or sComponent = "Sash Keeper" Or sComponent = "Lift Handle" Then
                    If oWindow.Width < 28.625 Then
                        dblMULTIPLIER = 1
                    Else
                        dblMULTIPLIER = 2
                    End If
                ElseIf sComponent = "Nite Latch" Then
                    dblMULTIPLIER = 2
                End If


            ElseIf bPS Or bTS Then
                If sComponent = "Sash Roller" Then
                    dblMULTIPLIER = 4
                ElseIf sComponent = "Sash Block 3""" Then
                    dblMULTIPLIER = 4
                ElseIf sComponent = "Sash Limiter" Then
                    dblMULTIPLIER = 2
                ElseIf sComponent = "Sash Lock" Or sComponent = "Sash Keeper" Then
                    ' Picture and triple sliders double the count used by the other sliders: 2
                    ' below height 29.5, otherwise 4.
                    If oWindow.Height < 29.5 Then
                        dblMULTIPLIER = 2
                    Else
                        dblMULTIPLIER = 4
                    End If
                End If
            ElseIf bSlidingDoor And sProductType = "Latitude Series" Then

                If sComponent = "Panel Rollers" Or sComponent = "Screen Rollers" Then

                    ' Rollers count 2 on two-wide and 4 on four-wide doors. Any other width keeps
                    ' 1.
                    If bTWSH Then
                        dblMULTIPLIER = 2
                    ElseIf bFOURWSH Then
                        dblMULTIPLIER = 4
                    End If
                ElseIf sComponent = "Patio Door Weep Cover" Then
                    dblMULTIPLIER = 4
                End If
            End If

            ' The multiplier also scales any coating adder already added to the price.
            If dblMULTIPLIER > 1 Then
                dblComponentPricePerKit = dblComponentPricePerKit * dblMULTIPLIER
            End If


        End If

        If dblComponentkitquantity > 1 Then
            dblComponentPricePerKit = dblComponentPricePerKit * dblComponentkitquantity
        End If

        ' Vinyl minimum: a single unit under 10 is raised to 10. For a group, the group total is
        ' compared instead; for example, quantity 4 at 2 each totals 8, so each becomes 2.5 and
        ' the total reaches 10.
        If bVinyl Then
            If dblSeriesQuantity = 1 And dblComponentPricePerKit < 10 Then
                dblComponentPricePerKit = 10
            ElseIf dblSeriesQuantity > 1 Then
                If dblComponentPricePerKit * dblSeriesQuantity < 10 Then dblComponentPricePerKit = 10 / dblSeriesQuantity
            End If

        End If

        ' The hardware price is returned without the rounding applied to frame components.
        Return dblComponentPricePerKit
    End Function
    ''' <summary>
    ''' Prices a vinyl frame component as the table "554" price times a length factor (dblHead)
    ''' chosen from the piece selection and component name. Non-vinyl windows are never looked up,
    ''' so they return 0 after rounding.
    ''' </summary>
    Private Function ComponentPartsFrameComponentsPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim bSE, bDS, bTS, bSD, bLAT, bWQ, bOneWide, bTwoWide, bThreeWide, bFourWide As Boolean
        Dim iBasePriceID As Integer
        Dim npfOpeningHeight, npfOpeningWidth As Single
        Dim vSize1, vSize2 As Object
        Dim sblAluStopLH, sblAluStopRH As Single
        Dim sblTotalNewLength As Single
        Dim dblOpeningHeight, dblOpeningWidth As Object
        Dim dblHead, dblLeft, dblSill, dblRight As Single
        Dim dblScreenTrackAdder, dblAxle, dblLegPair, sbltoSill As Single
        Dim dblComponentPricePerKit As Single = 0
        Dim sComponeentInfo As String
        Dim arComponentInfo() As String
        Dim sComponent As Object
        Dim dblSeriesQuantity As Single
        Dim bBP As Boolean
        Dim bVinyl As Boolean
        Dim sPieceSelection As String
        Dim sInteriorColorSelection As String
        Dim sExteriorColorSelection As String
        Dim sProductType As String

        'grab variables used globally in this function
        sComponent = ""
        vSize1 = "-"
        vSize2 = "-"
        sProductType = oWindow.SeriesName
        bVinyl = CC_IsVinyl(oWindow)
        iBasePriceID = GetPriceBookID(oWindow.LibraryObject)

        'get component name and lengths off windows library
        sComponeentInfo = CustomString("ReturnComponentLookup", oCommon, oWindow)
        sPieceSelection = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece", True)
        sInteriorColorSelection = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish", True)
        sExteriorColorSelection = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True)

        bSE = CC_IsSingleSlider(oWindow)
        bDS = CC_IsDoubleSlider(oWindow)
        bTS = CC_IsTripleSlider(oWindow)
        bSD = CC_IsSlidingDoor(oWindow)
        bLAT = CC_IsLatitude(oWindow)
        bWQ = CC_IsWindquest(oWindow)
        bOneWide = CC_IsOneWide(oWindow)
        bTwoWide = CC_IsTwoWide(oWindow)
        bThreeWide = CC_IsThreeWide(oWindow)
        bFourWide = CC_IsFourWide(oWindow)
        bBP = "False"

        arComponentInfo = Split(sComponeentInfo, "|")
        sblTotalNewLength = 0
        sbltoSill = 0
        'lookup base price for piece
        If UBound(arComponentInfo) > 0 Then
            sComponent = arComponentInfo(0)
        End If
        If UBound(arComponentInfo) > 1 Then
            vSize1 = arComponentInfo(1)
        End If
        If UBound(arComponentInfo) >= 2 Then
            vSize2 = arComponentInfo(2)
        End If
        ' As in the hardware price, this group quantity drives only the minimum charge.
        dblSeriesQuantity = oWindow.ParentCommon.WindowSets(0).ParentWindowGroup.Quantity

        ' Both rough opening dimensions are divided by 12 below before being used as length
        ' factors.
        npfOpeningHeight = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, oWindow)
        npfOpeningWidth = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oWindow)


        dblHead = 0
        dblSill = 0
        dblRight = 0
        dblLeft = 0
        dblScreenTrackAdder = 0
        dblOpeningHeight = npfOpeningHeight / 12
        dblOpeningWidth = npfOpeningWidth / 12
        dblAxle = 0
        dblLegPair = 0
        sblAluStopLH = 0
        sblAluStopRH = 0
        Dim sComponentTest As String

        sComponentTest = vSize1
        Dim sBlockingAdhExtPlug As String = ""
        Dim sScrTrkMt As String = ""
        Dim sWindowPlug As String = ""

        Dim sscrewMount As Single = 0
        Dim sbarMount As Single = 0
        Dim nailMount As Single = 0
        Dim cMount As Single = 0


        ' The piece selection picks the length factor. Top, head, sill or bottom use the width and
        ' left or right use the height. Complete sets use two heights for a balance cover, the
        ' full perimeter for a sash stop, and two heights plus a width for a sliding-door screen
        ' track. For example, a 48 by 36 opening gives 4 and 3, so a sash stop set is 14.
        If Not sPieceSelection = "" And bVinyl Then
            If sPieceSelection = "Top" Or sPieceSelection = "Head" Or sPieceSelection = "Sill" _
        Or sPieceSelection = "Bottom" Then
                dblHead = CSng(dblOpeningWidth)
            ElseIf sPieceSelection = "Left" Or sPieceSelection = "Right" Then
                dblHead = CSng(dblOpeningHeight)
            ElseIf sPieceSelection = "Complete Set" And sComponent = "Balance Cover" Then
                dblHead = CSng(dblOpeningHeight * 2)
            ElseIf sPieceSelection = "Complete Set" And sComponent = "Sash Stop" Then
                dblHead = CSng((dblOpeningHeight * 2) + (dblOpeningWidth * 2))
            ElseIf sPieceSelection = "Complete Set" And sComponent = "Screen Track" And bSD Then
                dblHead = CSng((dblOpeningHeight * 2) + dblOpeningWidth)
            End If
        End If

        ' These component rules run after the piece selection and overwrite its factor. Thresholds
        ' and weep covers count as one piece, and a sill track always uses the width.
        If bVinyl Then

            If sComponent.Contains("Threshold") Or sComponent = "Weep Cover" Then
                dblHead = 1
            End If

            If sComponent = "Sill Track" Or (sComponent = "Head Adapter" And sPieceSelection = "") Then
                dblHead = CSng(dblOpeningWidth)
            End If
        End If

        ' A factor of 0, whether no rule matched or the opening dimension is 0, falls back to 1,
        ' so the kit price is used unscaled instead of being zeroed.
        If dblHead = 0 Then
            dblHead = 1
        End If

        'cost per kit 

        If bVinyl Then
            dblComponentPricePerKit = oWindow.LookupPricingAttr(sComponent, "554", vSize1, vSize2, iBasePriceID)
            dblComponentPricePerKit = dblComponentPricePerKit * dblHead
        End If
        'add minimun fmfg charges

        If bVinyl Then
            ' The same vinyl minimum as the hardware price: 10 per single unit, or 10 divided by
            ' the quantity when the group total is under 10.
            If dblSeriesQuantity = 1 And dblComponentPricePerKit < 10 Then
                dblComponentPricePerKit = 10
            ElseIf dblSeriesQuantity > 1 Then
                If dblComponentPricePerKit * dblSeriesQuantity < 10 Then
                    dblComponentPricePerKit = 10 / dblSeriesQuantity
                End If
            End If
        End If
        ' Rounding to the 0.05 step happens after the minimum, so a shared minimum such as 10
        ' divided by 3 is also rounded.
        dblComponentPricePerKit = Round(dblComponentPricePerKit, 0.05, RoundDirection.Nearest)
        Return dblComponentPricePerKit

    End Function
#End Region

End Class
