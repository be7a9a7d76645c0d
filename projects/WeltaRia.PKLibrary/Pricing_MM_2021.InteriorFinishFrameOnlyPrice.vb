' Computes an interior finish charge for a window or door unit from finish, color and unit
' answers, the unit's size and rates returned by LookupPricingAttr for the unit's price book. The
' one function first climbs to the top-level parent window. Species-Finish-Color answers are read
' from that parent, while Unit answers are read from the window passed in. A size-based price is
' computed only for four named series. A separate Forgent section can then replace that price or
' add frame and extension jamb charges to it.
Imports WeltaRia.PKLibrary.PW_SharedFunctions
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.Interface
Imports TormeVex
Imports System.Math
Imports TormeVex.NumberSystemTypes
Imports WeltaRia.PKLibrary.Constants
Imports WeltaRia.PKLibrary.SharedLibrary
Partial Public Class Pricing_MM_2021
    Inherits WeltaRia.VSAPKLibrary

#Region " Private Methods "

    ''' <summary>
    ''' Returns 0 for other shapes, for series and unit types that no branch matches, and when every
    ''' applicable lookup gives zero.
    ''' </summary>
    Private Function InteriorFinishFrameOnlyPrice(ByVal oCommon As VSACommon, ByVal oWindow As WeltaRia.Window) As Single

        Dim sInteriorFrameFinishAndSill As String, sInteriorColorAndFrame As String
        Dim sSashMaterial As String, sHinging As String, sModel As String

        Dim bold As Boolean
        Dim sInteriorFinish As String
        Dim bIsHinged As Boolean
        Dim bApplicableSeries As Boolean
        Dim nPriceBook As Integer
        Dim bIsPivotDoor As Boolean
        Dim fSashHeight As Single
        Dim fWidth As Single
        Dim fTotalPrice As Single
        Dim sLightOption, sFrenchLite As String
        Dim nSeriesExtGroup As Integer
        Dim sInteriorLineup As String
        Dim sInteriorStainsLineup As String
        Dim bIsStain As Boolean
        Dim sFinishCoat As String
        Dim fSashWidthForStain As Single
        Dim nPricePerSqInch As Single
        Dim sTrimCoil As String
        Dim fCoilLength As Single
        Dim nLength As Single
        Dim nGlassPrice As Single
        Dim nFrameGroup As Integer
        Dim sUpgrade As String = ""
        Dim fGlassLoc As Single
        Dim nPrice As Single = 0
        Dim bIsWindowDoorComboSeries As Boolean

        Dim oParentWindow As WeltaRia.Window
        Dim bIsPanel As Boolean
        Dim bIsDoor As Boolean
        Dim bIsWindow As Boolean
        Dim bIsForgent As Boolean
        Dim bIsExtDoor As Boolean
        Dim bIsFolding As Boolean
        Dim bisPartialWindow As Boolean
        Dim bisSlidingDoor As Boolean
        Dim width As Single
        Dim height As Single
        Dim num_Wide As Single
        Dim bisLiftSlide As Boolean
        Dim bIsMultislide As Boolean
        Dim fBufferedOrPremiumUDWidth As Single
        Dim sFrameRepair As String
        Dim bKolor As Boolean
        Dim fSquareInches As Single
        Dim fPricePerInch As Single
        Dim dTotalPrice As Double
        Dim sKolorPinkPlace As String

        Dim bNeedLiftAndSlideStop As Boolean = False
        Dim sStops As String = ""
        Dim fUnitStopsPrice As Single = 0
        Dim nStopsWidth As Single
        Dim fInteriorFrameTotal As Single = 0
        Dim sFTStatus As String = ""
        Dim bScreenDoor As Boolean
        Dim bSlidingScreenDoor As Boolean
        Dim sInteriorFinishPrice As String = ""
        Dim bSlidingGatedDoor As Boolean
        Dim fPanelWidth As Single
        Dim nBackerRodPerimeter As Single
        Dim nBackerRodPerimeterPrice As Single
        Dim nSashHeightOrTransomHeight As Single
        Dim bWoodGlastra As Boolean
        Dim sSlDrSashMaterial As String = ""
        Dim nSashWidthSingleDoor As Single
        Dim nSashHeightSingleDoor As Single
        Dim bAreSashOnDoor As Boolean
        Dim nExtrasPrice As Single
        Dim nSlDrSashSpacer As Single
        Dim nSashHeightSlDrDoor As Single
        Dim nSashWidthSlDrDoor As Single
        Dim nSashHeight As Single
        Dim nSizeVariable As Single
        Dim pricingID As Integer
        Dim bIsGroupSeries As Boolean
        Dim b2015SeriesUpdate As Boolean = False
        Dim bFoldingDoor As Boolean
        Dim bIsSliding As Boolean

        'Find the top-level parent window
        oParentWindow = oWindow
        ' Walks ParentWindow links until it reaches a window with no parent, so nested units share
        ' the top-level unit's finish answers and type checks.
        While Not oParentWindow.ParentWindow Is Nothing
            oParentWindow = oParentWindow.ParentWindow
        End While

        ' This default is what other shapes return, because the Else block below is the only place
        ' that assigns the result again.
        InteriorFinishFrameOnlyPrice = 0

        '1. Special Window Shapes
        '-----------------------
        nPriceBook = GetPriceBookID(oWindow.LibraryObject)

        'Other shapes return a price of zero
        If CC_IsOtherShape(oWindow) Then
        Else
            bIsGroupSeries = False
            bIsDoor = CC_IsDoor(oParentWindow)
            bIsWindow = CC_IsWindow(oParentWindow)
            bIsForgent = CC_IsForgent(oParentWindow)
            bIsExtDoor = CC_IsExteriorDoor(oParentWindow)
            bIsPivotDoor = False
            ' A unit that CC_IsVistaLuxeAL reports is never treated as a pivot door, even when
            ' CC_IsPivotDoor is true.
            If CC_IsPivotDoor(oParentWindow) And Not CC_IsVistaLuxeAL(oParentWindow) Then
                bIsPivotDoor = True
            End If
            bIsFolding = CC_IsFoldingDoorOrWindow(oParentWindow)
            bIsSlidingDoor = CC_IsSlidingDoor(oParentWindow)
            bisLiftSlide = CC_IsLiftandSlide(oParentWindow)
            bisMultiSlide = CC_IsMultiSlide(oParentWindow)

            Dim sInteriorColor As String

            Dim sInteriorOutton = GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Interior Finish")
            Dim sInteriorFrameFinish = GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Interior Frame Finish")
            sInteriorColor = GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Interior Color")
            Dim sInteriorFrameColor As String = GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Interior Frame Color")
            sSashMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")
            sHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
            sModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
            Dim sExteriorFrameFinish As String = GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Exterior Frame Finish")
            Dim sExtensionJambFinish As String = GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Extension Jamb Finish")

            sSlDrSashMaterial = ""
            nSashHeight = 0

            num_Wide = 0 '&& Initialize to zero to get rid of a false warning
            ' An empty Interior Finish answer falls back to the Interior Frame Finish answer. The
            ' window and sliding door lookups below key on sInteriorOutton, so they still get a
            ' finish name.
            If sInteriorOutton = "" Then sInteriorOutton = sInteriorFrameFinish
            ' num_Wide stays 0 when there is no parent windowset or no "Number of Panels Wide"
            ' question. A sliding door with 0 panels then takes the num_Wide <= 2 formula below.
            If Not oWindow.ParentWindowset Is Nothing Then If Not oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing Then num_Wide = oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            width = oWindow.Width
            height = oWindow.Height
            ' This width is used only by the multislide length formula.
            fBufferedOrPremiumUDWidth = CSSharedFunctions.CustomValue("GetSMGOverallUDWidth", oCommon, oParentWindow)

            '2015 SERIES UPDATE
            If oWindow.SeriesName = "Heritage Series" Or oWindow.SeriesName = "Ultra Series" Or oWindow.SeriesName = "Classic Series" Or oWindow.SeriesName = "VistaLuxe Collection" Then
                ' Only these four series names set the flag that enables the size-based pricing
                ' block. Other series can still get a price through the Forgent section alone.
                bIsGroupSeries = True
            End If

            'DETERMINE SASH HEIGHT
            fSashHeight = 0
            ' This is the width plus height with half a unit added to each. For example, 36 by 60
            ' gives 97. It feeds only the Forgent rate multiplications, not the nSashHeight
            ' formulas.
            fSashHeight = oWindow.Width + 0.5 + oWindow.Height + 0.5

            'SET SQUARE INCHES FOR STAIN FINISHES
            'ONLY SASH HAS STAIN FINISHES
            bIsStain = False
            sFinishCoat = ""
            ' A stain color on either the interior or the interior frame marks the unit as
            ' stained. That choice only selects the "SPECIAL" or "DOUBLE" key for the sealer
            ' multiplier lookup.
            Select Case sInteriorColor
                Case "Brown Cherry", "Gunstock", "Fumed Oak", "Dark Walnut", "San Miguel", "Regency Mahogany", "Brown Mahogany"
                    bIsStain = True
            End Select
            Select Case sInteriorFrameColor
                Case "Brown Cherry", "Gunstock", "Fumed Oak", "Dark Walnut", "San Miguel", "Regency Mahogany", "Brown Mahogany"
                    bIsStain = True
            End Select

            If bIsStain = True Then
                sFinishCoat = "SPECIAL"
            Else
                sFinishCoat = "DOUBLE"
            End If

            If sSashMaterial = "Fiberglass" Then
                If sHinging = "SDLT" Then
                    sSlDrSashMaterial = "SDLT"
                ElseIf num_Wide = "1" Then
                    sSlDrSashMaterial = "SDOOR"
                ElseIf num_Wide = "2" Then
                    sSlDrSashMaterial = "DDOOR"
                End If
            End If

            ' Branch order matters: a unit flagged both as a window and as a sliding door uses the
            ' window formula. Example for a window of 36 by 60: (36+60)*2/12 = 16.
            If bIsWindow = True Then
                nSashHeight = ((width + height) * 2) / 12
            ElseIf bisMultiSlide Then
                nSashHeight = (height * 2 + fBufferedOrPremiumUDWidth) / 12
            Else
                If bIsDoor Or (bIsSlidingDoor And num_Wide <= 2) Then
                    nSashHeight = ((height * 2) + width) / 12
                ElseIf bIsSlidingDoor And num_Wide = 4 Then
                    ' Example for a four-panel slider of 144 by 80: (108+160+36+160)/12 = 38.67,
                    ' which rounds up to 38.7.
                    nSashHeight = (((width / 4) * 3) + (height * 2) + ((width / 4) + (height * 2))) / 12
                ElseIf bIsSlidingDoor And num_Wide = 3 Then
                    ' Example for a three-panel slider of 108 by 80: (72+160+36+160)/12 = 35.67,
                    ' which rounds up to 35.7.
                    nSashHeight = (((width / 3) * 2) + (height * 2) + ((width / 3) + (height * 2))) / 12
                End If
            End If
            ' Any sliding door panel count other than 0 to 4, and any unit that matches no branch,
            ' leaves 0 here. Every size-based price is therefore 0 for such units.
            nSashHeight = MathHelpers.Round(nSashHeight, 0.1, GeneralMath.RoundDirection.Up)

            'SET SQUARE INCHES FOR INTERIOR FINISHES


            sKolorPinkPlace = "-"
            ' The third lookup key becomes "white" only for a Colored Prefinish paired with one of
            ' the two white colors. Otherwise it stays "-".
            If (sInteriorOutton = "Colored Prefinish" Or sInteriorFrameFinish = "Colored Prefinish") AndAlso (sInteriorColor = "Bright White" Or sInteriorFrameColor = "Bright White" Or sInteriorColor = "Ultra Pure White" Or sInteriorFrameColor = "Ultra Pure White") Then sKolorPinkPlace = "white"


            ' An Unfinished answer on either the interior or the frame skips size-based pricing
            ' entirely, leaving nPrice at 0 unless the Forgent section sets it.
            If bIsGroupSeries = True And Not (sInteriorOutton = "Unfinished" Or sInteriorFrameFinish = "Unfinished") Then
                If bIsWindow = True Then
                    nPricePerSqInch = oWindow.LookupPricingAttr(sInteriorOutton, "506", sKolorPinkPlace, "-", nPriceBook)
                    nPrice = MathHelpers.Round(nSashHeight * nPricePerSqInch)
                    ' Double Coat Clear windows are charged half of the rounded price, and the
                    ' halved value is not rounded again.
                    If sInteriorOutton = "Double Coat Clear" Then
                        nPrice = nPrice / 2
                    End If
                ElseIf bIsSlidingDoor Then
                    nPricePerSqInch = oWindow.LookupPricingAttr(sInteriorOutton, "473", sKolorPinkPlace, "-", nPriceBook)
                    nPrice = MathHelpers.Round(nSashHeight * nPricePerSqInch)
                ElseIf bIsExtDoor Or bIsFolding Or bisMultiSlide Or bIsPivotDoor Then
                    ' These door types key the rate on the frame finish rather than the interior
                    ' finish used for windows and sliding doors.
                    nPricePerSqInch = oWindow.LookupPricingAttr(sInteriorFrameFinish, "473", sKolorPinkPlace, "-", nPriceBook)
                    nPrice = MathHelpers.Round(nSashHeight * nPricePerSqInch)


                    ' The KP2 half price applies only to exterior doors within 78.875 by 98.71875.
                    ' It cannot combine with the fiberglass halving below, because the two require
                    ' different interior frame finishes.
                    If bIsExtDoor And (sExteriorFrameFinish = "KP2 Primed" Or sExteriorFrameFinish = "K-Kron2") And sInteriorFrameFinish = "KP2 Primed" And (width <= 78.875 And height <= 98.71875) Then
                        nPrice = MathHelpers.Round(nPrice / 2)
                    End If
                    If sSashMaterial = "Fiberglass" And sInteriorFrameFinish = "K-Kron2" Then
                        nPrice = nPrice / 2
                    End If
                End If

                ' The sealer multiplier runs after whichever branch set nPrice, so with no
                ' matching branch it multiplies 0. The product is rounded with a step of 0.05.
                If sInteriorOutton = "Stain with Double Coat Sealer" Or sInteriorFrameFinish = "Stain with Double Coat Sealer" Then
                    nExtrasPrice = oWindow.LookupPricingAttr(sFinishCoat, "37", "-", "-", nPriceBook)
                    nPrice = MathHelpers.Round(nPrice * nExtrasPrice, 0.05)
                End If
            End If

            ' The Forgent section runs whether or not the series block ran, and it can overwrite
            ' nPrice. When none of its frame finish conditions hold, nPrice keeps the series
            ' value.
            If bIsForgent = True Then
                'Added code to deal with prefinished part
                fInteriorFrameTotal = 0
                If sModel = "Glastra/Wood" And sInteriorFrameFinish = "Primed Latex" Then
                    ' A flat lookup, not scaled by size. The finish list below excludes "Primed
                    ' Latex", so this flat price is never overwritten there.
                    nPrice = oWindow.LookupPricingAttr("WoodGlastra", "1680", "Frame Only", "-", nPriceBook)

                End If
                If sInteriorFrameFinish = "Double Coat Clear" Or sInteriorFrameFinish = "Stain with Double Coat Sealer" Or sInteriorFrameFinish = "Interior Paint" Then
                    nPricePerSqInch = oWindow.LookupPricingAttr(sInteriorFrameFinish, "1680", "Frame Only", "-", nPriceBook)
                    ' A Forgent frame finish is priced on fSashHeight rather than nSashHeight. For
                    ' example, 97 times the looked-up rate, rounded with a step of 0.05.
                    nPrice = MathHelpers.Round(fSashHeight * nPricePerSqInch, 0.05)

                End If
                If (sModel = "Glastra" Or sModel = "Glastra/Wood") And sExtensionJambFinish = "Primed" Then
                    ' A flat extension jamb charge for Primed jambs. The finish list below
                    ' excludes "Primed", so the two jamb charges never both apply.
                    fInteriorFrameTotal = oWindow.LookupPricingAttr("Glastra", "1680", "-", "-", nPriceBook)
                End If
                If sExtensionJambFinish = "Double Coat Clear" Or sExtensionJambFinish = "Stain with Double Coat Sealer" Or sExtensionJambFinish = "Interior Paint" Then
                    fPricePerInch = oWindow.LookupPricingAttr(sExtensionJambFinish, "1680", "Frame Only", "-", nPriceBook)
                    fInteriorFrameTotal = MathHelpers.Round(fSashHeight * fPricePerInch, 0.05)
                End If
                ' The jamb charge is added on top of whatever frame price nPrice holds at this
                ' point, including the series price when no frame finish condition matched.
                nPrice = nPrice + fInteriorFrameTotal
            End If

            ' Returns the accumulated price. It is 0 when neither the series block nor the Forgent
            ' section assigned anything.
            InteriorFinishFrameOnlyPrice = nPrice
            Exit Function
        End If
    End Function

#End Region


End Class
