' Computes add-on prices and one measurement for a window in this pricing class: a multi-slide
' door track cover length, single-item add-on price lookups, and a sum of internal Milenix cost
' items. Most methods pass a fixed group name and item name to CSSharedFunctions and return its
' price unchanged. PartPrice and MilenixOrderChangeCosts scale some of those prices, by a quantity
' answer or by a looked-up multiplier. MSTrackCoverLength reads panel counts, the track count and
' track subunit positions from the window, and returns either a head-and-side total or a sill
' total depending on strReturn. A gated test routine runs rounding samples for a few QA accounts
' and returns 0.
Imports System.Math
Imports WeltaRia.PKLibrary.SharedModule
Imports TormeVex

Partial Public Class Pricing_RH_2021 : Inherits WeltaRia.VSAPKLibrary

#Region "Add-on Pricing"
  
#Region "Multi-Slide Door Addons"
    ''' <summary>
    ''' Returns 0 unless the window is a multi-slide, and also when strReturn is neither "HeadSide"
    ''' nor "Sill". Track 1 never adds anything. Each later track adds a head cover length, a sill
    ''' length counted twice, and a depth term for each side that has no panel on that track.
    ''' </summary>
    Private Function MSTrackCoverLength(ByVal oCommon As VSACommon, ByVal oWindow As Window, ByVal strReturn As String) As Single
        Dim returnValue As Single = 0

        If CSSharedFunctions.CC_IsMultiSlide(oWindow) Then
            Dim numLeftPanels As Integer
            Dim numRightPanels As Integer

            ' These totals build up across all tracks; "HeadSide" returns length plus depth, and
            ' "Sill" returns the sill total alone.
            Dim totalLengthIncrease As Single = 0
            Dim totalDepthIncrease As Single = 0
            Dim totalSillIncrease As Single = 0

            Dim trackCutList = New WindowList
            trackCutList = oWindow.SubUnits.GetByType(SubUnitTypes.Track)
            Dim trackcovercount As Integer
            If oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                trackcovercount = CInt(oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue)
            End If
            ' For each track, these counts decide whether each side's cover end comes from a track
            ' subunit or stays at the inset from the window edge.
            numLeftPanels = CSSharedFunctions.CustomValue("ReturnMultiSlideDoor_NumberOfLeftPanels", oWindow.ParentCommon, oWindow)
            numRightPanels = CSSharedFunctions.CustomValue("ReturnMultiSlideDoor_NumberOfRightPanels", oWindow.ParentCommon, oWindow)
            Dim numberOfTracks As Integer = 0
            Dim tempTracknum = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Total Number of Tracks")
            ' A non-numeric answer leaves the count at 0, so the loop does not run and both totals
            ' stay 0.
            If IsNumeric(tempTracknum) Then numberOfTracks = tempTracknum

            For intTrack As Integer = 1 To numberOfTracks
                If intTrack > 1 Then
                    Dim numTrackCoverLengthHeadRightPanels As Single
                    Dim numTrackCoverLengthHeadLeftPanels As Single
                    Dim numTrackCoverLengthSillRightPanels As Single
                    Dim numTrackCoverLengthSillLeftPanels As Single
                    ' These defaults hold when a side has no panel on this track: head ends sit
                    ' 1.59375 in from StartX and EndX, sill ends 0.96875 in. With StartX 0 and
                    ' EndX 100, the head spans 1.59375 to 98.40625 (96.8125) and the sill spans
                    ' 0.96875 to 99.03125 (98.0625).
                    numTrackCoverLengthHeadLeftPanels = oWindow.StartX + 1.59375
                    numTrackCoverLengthHeadRightPanels = oWindow.EndX - 1.59375
                    numTrackCoverLengthSillLeftPanels = oWindow.StartX + 0.96875
                    numTrackCoverLengthSillRightPanels = oWindow.EndX - 0.96875
                    Dim numTracksThisPanel As Integer

                    ' The left-side subunit index is numLeftPanels minus intTrack, so with 3 left
                    ' panels track 2 reads item 1 and track 3 reads item 0. The cover starts
                    ' 0.03125 past that subunit's EndX.
                    If numLeftPanels >= intTrack Then
                        numTracksThisPanel = numLeftPanels - intTrack
                        numTrackCoverLengthHeadLeftPanels = trackCutList.Item(numTracksThisPanel).EndX + 0.03125
                        numTrackCoverLengthSillLeftPanels = trackCutList.Item(numTracksThisPanel).EndX + 0.03125
                    Else
                        ' A side with no panel adds Height minus 2.671875 (0.78125 + 1.890625).
                        ' With Height 80, each such side adds 77.328125, so a track with neither
                        ' side panelled adds 154.65625.
                        totalDepthIncrease += ((oWindow.Height) - 0.78125 - 1.890625)
                    End If
                    If numRightPanels >= intTrack Then
                        ' The right-side index is numLeftPanels + intTrack - 1, which places
                        ' right-side subunits after the left ones in the list; with 3 left panels,
                        ' track 2 reads item 4. The cover ends 0.03125 before that subunit's
                        ' StartX.
                        numTracksThisPanel = numLeftPanels + intTrack - 1.0
                        numTrackCoverLengthHeadRightPanels = trackCutList.Item(numTracksThisPanel).StartX - 0.03125
                        numTrackCoverLengthSillRightPanels = trackCutList.Item(numTracksThisPanel).StartX - 0.03125
                    Else
                        totalDepthIncrease += ((oWindow.Height) - 0.78125 - 1.890625)
                    End If
                    ' The head width goes through CalcToDec before it is added. The sill width is
                    ' converted the same way and then doubled.
                    totalLengthIncrease += CalcToDec(numTrackCoverLengthHeadRightPanels - numTrackCoverLengthHeadLeftPanels)
                    totalSillIncrease += CalcToDec(numTrackCoverLengthSillRightPanels - numTrackCoverLengthSillLeftPanels) * 2.0
                End If
            Next
            ' The match is on these exact strings; any other value returns 0 even after the loop
            ' has run.
            If strReturn = "HeadSide" Then
                returnValue = totalLengthIncrease + totalDepthIncrease
            ElseIf strReturn = "Sill" Then
                returnValue = totalSillIncrease
            End If
        End If

        Return returnValue
    End Function
#End Region


    ''' <summary>
    ''' Passes True as the last argument, as CustomUnitPrice, ItemPrice, PartPrice and
    ''' MullGroupNotesAddon do; the Internal Use and casing lookups below pass False.
    ''' </summary>
    Private Function UnitNotesAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Return CSSharedFunctions.ReturnWindowAddonPrice(oWindow, "Unit", "Unit Notes Add-on", True)
    End Function

    Private Function CustomUnitPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Return CSSharedFunctions.ReturnWindowAddonPrice(oWindow, "Custom Unit", "Custom Unit Price", True)
    End Function

    Private Function ItemPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Return CSSharedFunctions.ReturnWindowAddonPrice(oWindow, "Item", "Item Price", True)
    End Function

    Private Function PartPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim partCost As Single = 0.0F
        Dim partCostTotal As Single = 0.0F
        ' Both flags are read up front, but isByPartNumber matters only when the part is a Milenix
        ' part.
        Dim isMilenixPart As Boolean = CSSharedFunctions.CC_IsOtherMilenixPart(oWindow)
        Dim isByPartNumber As Boolean = CSSharedFunctions.CC_IsByPartNumber(oWindow)
        ' Parts that are not Milenix parts, and Milenix parts priced by part number, use the
        ' add-on price as it stands.
        If Not isMilenixPart Then
            Return CSSharedFunctions.ReturnWindowAddonPrice(oWindow, "Part", "Part Price", True)
        Else
            If isByPartNumber Then Return CSSharedFunctions.ReturnWindowAddonPrice(oWindow, "Part", "Part Price", True)
            ' Only Milenix parts not priced by part number are multiplied by the Part Quantity
            ' answer, so a quantity of 0 prices the part at 0.
            Return CSSharedFunctions.ReturnWindowAddonPrice(oWindow, "Part", "Part Price", True) * oWindow.QuestionGroups("Part").Questions("Quantity").CurrentFloatValue


        End If
    End Function

    ''' <summary>
    ''' Reads through ReturnWrappingAddonPrice rather than ReturnWindowAddonPrice, using the
    ''' "Miscellaneous" group.
    ''' </summary>
    Private Function MullGroupNotesAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Return CSSharedFunctions.ReturnWrappingAddonPrice(oWindow, "Miscellaneous", "Mull Group Notes Add-on", True)
    End Function

    ''' <summary>
    ''' Uses the same "Internal Use" group as MilenixOrderChangeCosts, but returns only the single
    ''' administrative charge item.
    ''' </summary>
    Private Function OrderChangeCharge(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim category As String = "Internal Use"
        Dim item As String = "Order Change Administrative Charge"
        Return CSSharedFunctions.ReturnWindowAddonPrice(oWindow, category, item, False)
    End Function

    ''' <summary>
    ''' Sums every Milenix internal cost item for the unit into one value.
    ''' </summary>
    Private Function MilenixOrderChangeCosts(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim returnValue As Single = 0

        Dim category As String = "Internal Use"
        ' The price book id from the window's library object keys the multiplier lookup below.
        Dim pricebookid As Integer = GetPriceBookID(oWindow.LibraryObject)
        ' This multiplier is applied only to the glass and purchased parts costs; the other
        ' Milenix costs are added without it.
        Dim sellingMultiplier As Single = oWindow.LookupPricingAttr("Yes", "622", "-", "-", pricebookid)




        Dim milenixCostGlass As String = "Milenix Glass Cost"
        Dim milenixCostDrawings As String = "Milenix Drawings Cost"
        Dim milenixCostWoodParts As String = "Milenix Wood Parts Cost"
        Dim milenixCostMetal As String = "Milenix Metal Cost"
        Dim milenixCostPrefinish As String = "Milenix Prefinish Cost"
        Dim milenixCostPurchasedParts As String = "Milenix Purchased Parts Cost"
        Dim milenixCostOther As String = "Milenix Other Cost"

        ' Example: glass 100, purchased parts 50, each of the other five items 10, and a
        ' multiplier of 1.5 give 150 + 75 + 50 = 275. A multiplier of 0 drops the glass and
        ' purchased parts costs entirely.
        returnValue += CSSharedFunctions.ReturnWindowAddonPrice(oWindow, category, milenixCostGlass, False) * sellingMultiplier
        returnValue += CSSharedFunctions.ReturnWindowAddonPrice(oWindow, category, milenixCostDrawings, False)
        returnValue += CSSharedFunctions.ReturnWindowAddonPrice(oWindow, category, milenixCostWoodParts, False)
        returnValue += CSSharedFunctions.ReturnWindowAddonPrice(oWindow, category, milenixCostMetal, False)
        returnValue += CSSharedFunctions.ReturnWindowAddonPrice(oWindow, category, milenixCostPrefinish, False)
        returnValue += CSSharedFunctions.ReturnWindowAddonPrice(oWindow, category, milenixCostPurchasedParts, False) * sellingMultiplier
        returnValue += CSSharedFunctions.ReturnWindowAddonPrice(oWindow, category, milenixCostOther, False)
        Return returnValue
    End Function

    ''' <summary>
    ''' The three casing add-ons share the "Casing-Jambs-Trim" group and the False flag; they differ
    ''' only in the item name.
    ''' </summary>
    Private Function CustomExteriorCasingAccessoryAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Return CSSharedFunctions.ReturnWrappingAddonPrice(oWindow, "Casing-Jambs-Trim", "Custom Exterior Casing/Accessories Add-on", False)
    End Function

    Private Function CustomSillNosingAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Return CSSharedFunctions.ReturnWrappingAddonPrice(oWindow, "Casing-Jambs-Trim", "Custom Sill Nosing Add-on", False)
    End Function

    Private Function CustomInteriorAccessoryAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Return CSSharedFunctions.ReturnWrappingAddonPrice(oWindow, "Casing-Jambs-Trim", "Custom Interior Casing/Accessories Add-on", False)
    End Function
#End Region

    Private Function TestingOnlyRob(ByVal oCommon As VSACommon, ByVal oWindow As Window)
        Dim allowTesting As Boolean = False
        ' The samples run only for a user authorized for internal options whose UserName is one of
        ' the four QA accounts listed. Their results stay in local variables.
        If UserObject IsNot Nothing AndAlso CSSharedFunctions.IsUserAuthorized_InternalOptions(UserObject) Then
            If UserObject.UserName = "qauser" OrElse _
                UserObject.UserName = "qauser2" OrElse _
                UserObject.UserName = "qauserint" OrElse _
                UserObject.UserName = "qauserService" Then allowTesting = True
        End If
        If allowTesting Then

            'Sample 1 - Round(100.05, .05, 2)
            Dim sampleaRounded1 As Single = 100.05
            ' In the sample labels, the third argument maps 0 to None, 1 to Down and 2 to Up. A
            ' Single set to 100.05 actually holds about 100.05000305, and that is the value Round
            ' receives.
            Dim sampleaResult1 As Single = SharedLibrary.MathHelpers.Round(sampleaRounded1, 0.05, GeneralMath.RoundDirection.Up)

            'Sample 2 - Round(100.05 as Double, .05, 2)
            Dim sampleaRounded2 As Double = 100.05
            Dim sampleaResult2 As Double = SharedLibrary.MathHelpers.Round(sampleaRounded2, 0.05, GeneralMath.RoundDirection.Up)

            'Sample 3 - Single to Double
            Dim sampleaRounded3 As Single = 100.05
            ' Widening Single to Double keeps the stored Single value, so this is about
            ' 100.05000305 rather than 100.05.
            Dim sampleaDouble3 As Double = sampleaRounded3

            'Sample 4 - Single to Double
            Dim sampleaRounded4 As Single = 100.05
            Dim sampleaDouble4 As Double = sampleaRounded3

            'Sample 5 - Round(14166653, .05, 2)
            Dim sampleaResult5 As Single = SharedLibrary.MathHelpers.Round(14166653.0, 0.05, GeneralMath.RoundDirection.Up)

            'Sample 6 - Round(31.3125, .001, 0)
            Dim sampleaRounded6 As Single = 31.3125
            ' 31.3125 is 31 + 5/16, so the Single holds it exactly before rounding to 0.001.
            Dim sampleaResult6 As Single = GeneralMath.Round(sampleaRounded6, 0.001F, GeneralMath.RoundDirection.None)

            'Sample 7 - Round(100.05, .05, 2)
            Dim sampleaResult7 As Single = SharedLibrary.MathHelpers.Round(100.05, 0.05, GeneralMath.RoundDirection.Up)

            'Sample 8 - Round(100.05 as Double, .05, 2)
            Dim sampleaRounded8 As Double = 100.05
            Dim sampleaResult8 As Single = SharedLibrary.MathHelpers.Round(sampleaRounded8, 0.05, GeneralMath.RoundDirection.Up)

            'Sample 9 - Double to Single
            Dim sampleaRounded9 As Double = 100.05
            ' Narrowing the Double to Single rounds it to the nearest Single, which again is about
            ' 100.05000305.
            Dim sampleaResult9 As Single = sampleaRounded9

            'Sample 10 - Round(100.05, .05, 0) and Round(100.05, .05, 2)
            Dim sampleaRounded10 As Single = 100.05
            Dim sampleaResult10a As Single = GeneralMath.Round(sampleaRounded10, 0.05F, GeneralMath.RoundDirection.None)
            Dim sampleaResult10b As Single = GeneralMath.Round(sampleaRounded10, 0.05F, GeneralMath.RoundDirection.Up)

            'Sample 11 - Round(14166653, .05, 2)
            Dim sampleaResult11 As Single = GeneralMath.Round(14166653.0F, 0.05F, GeneralMath.RoundDirection.Up)

            'Sample 12 - Round(98.59, .015625, 0)
            Dim sampleaRounded12 As Single = 98.59
            ' The step 0.015625 is 1/64, which is exact in binary; the 0.05 steps in the other
            ' samples are not.
            Dim sampleaResult12 As Single = SharedLibrary.MathHelpers.Round(sampleaRounded12, 0.015625, GeneralMath.RoundDirection.None)

            'Sample 13 - Round(98.59, 0.05, 2)
            Dim sampleaRounded13 As Single = 98.59
            Dim sampleaResult13 As Single = SharedLibrary.MathHelpers.Round(sampleaRounded13, 0.05, GeneralMath.RoundDirection.Up)

            'Sample 14 - round(12.345, .05, 2)
            Dim sampleaRounded14 As Single = 12.345
            Dim sampleaResult14 As Single = SharedLibrary.MathHelpers.Round(sampleaRounded14, 0.05, GeneralMath.RoundDirection.Up)

            'Sample 15 - round(12.345, .05, 0)
            Dim sampleaRounded15 As Single = 12.345
            Dim sampleaResult15 As Single = SharedLibrary.MathHelpers.Round(sampleaRounded15, 0.05, GeneralMath.RoundDirection.None)

            'Sample 16 - round(12.345,.05, 1)
            Dim sampleaRounded16 As Single = 12.345
            Dim sampleaResult16 As Single = SharedLibrary.MathHelpers.Round(sampleaRounded16, 0.05, GeneralMath.RoundDirection.Down)

            'Sample 17 - round(1.06, .05, 2)
            Dim sampleaRounded17 As Single = 1.06
            Dim sampleaResult17 As Single = SharedLibrary.MathHelpers.Round(sampleaRounded17, 0.05, GeneralMath.RoundDirection.Up)

            'Sample 18 - Round(1.066, .05, 2)
            Dim sampleaRounded18 As Single = 1.066
            Dim sampleaResult18 As Single = SharedLibrary.MathHelpers.Round(sampleaRounded18, 0.05, GeneralMath.RoundDirection.Up)

            'Sample 19 - Round(1.044, .05, 2)
            Dim sampleaRounded19 As Single = 1.044
            Dim sampleaResult19 As Single = SharedLibrary.MathHelpers.Round(sampleaRounded19, 0.05, GeneralMath.RoundDirection.Up)

            'Sample 20 - Round(126.45461, 0.00005, 2)
            Dim sampleaRounded20 As Single = 126.45461
            ' Near 126 the spacing between Single values is 2^-17, about 0.0000076, so one 0.00005
            ' step covers only about 6.6 representable values. sampleaFinal20 holds 126.45465 and
            ' sampleaString20 holds the result's text, for side-by-side inspection.
            Dim sampleaResult20 As Single = SharedLibrary.MathHelpers.Round(sampleaRounded20, 0.00005, GeneralMath.RoundDirection.Up)
            Dim sampleaFinal20 As Single = 126.45465
            Dim sampleaString20 As String = CStr(sampleaResult20)


        End If
        ' Returns 0 whether or not the samples ran.
        Return 0
    End Function
End Class
