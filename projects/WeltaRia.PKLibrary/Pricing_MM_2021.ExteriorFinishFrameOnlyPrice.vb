' Prices the exterior finish of a window or door frame and returns it as a Single. The function
' first walks up to the top-level window, so finish and species choices come from that window,
' while size, sash material and hinging come from the unit passed in. It converts the frame's
' length to feet and multiplies it by a per-foot rate chosen by frame finish color. It then
' applies finish multipliers in a fixed order, each rounding the running total. Finally it adds a
' Heritage Series extrusion charge and a fingerjoint sill charge.
Option Strict Off
Option Explicit On

Imports System.Math
Imports TormeVex
Imports WeltaRia.[Interface]
Imports WeltaRia.PKLibrary.SharedLibrary
Imports WeltaRia

Partial Public Class Pricing_MM_2021
    Inherits VSAPKLibrary
    Private Function ExteriorFinishFrameOnlyPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim oParentWindow As Window
        Dim oQG As QuestionGroup
        Dim oWrapping As AVSAWrapping
        Dim InsitePrice As Single = 0.0
        Dim temp As Single
        Dim SupplyAssembly, SupplyFrameAssembly, SupplyCasingAssembly, SupplySterlingAssembly, SupplyFrameColor, SupplyCasingColor, SupplyColor, ChangeSpecies, ChangeFrameSpecies, FrameSpecies, AccessoriesFinish, CasingAccessoriesColor, InteriorAssembly, YesValue As String
        Dim ExteriorFrameFinishMultiplier, CasingColorMultiplier, SheetColorMultiplier As Single
        Dim Width As Single
        Dim Feet As Single
        Dim Fingerjoints, SillNosing As String
        Dim SillNosingQuestion As [Question]
        Dim bIsDoor As Boolean
        Dim bIsWindow As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsPivotDoor As Boolean
        Dim bIsFoldingWindowOrDoor As Boolean
        Dim bIsSlidingDoor As Boolean
        Dim bIsLiftAndSlideDoor As Boolean
        Dim bIsMultiSlideDoor As Boolean
        Dim bExteriorPriced As Boolean
        Dim dMultiSlideLength As Single
        Dim dHeight As Single
        Dim dLookupPrice As Single
        Dim SMG_Threshold As Single
        Dim bIsBowBay As Boolean
        Dim BowLookupPrice As Single
        Dim Sash_Material, Hinging As String
        Dim iPricebookID As Integer
        Dim dSterlingLookupPrice As Single
        Dim BowBayFingerJointsMultiplier As Single
        Dim ExteriorFingerJointsMultiplier As String

        Dim SterlingLookupPrice As Single = 0.0
        Dim BowBayOverallWidth As Single
        ' Climbs ParentWindow links to the root window; oWindow itself is used when it has no
        ' parent.
        oParentWindow = oWindow
        Do Until oParentWindow.ParentWindow Is Nothing
            oParentWindow = oParentWindow.ParentWindow
        Loop

        ' Every LookupPricingAttr call below passes this price book ID, so rates come from the
        ' unit's own price book; the PK_LookupAttribute checks do not take it.
        iPricebookID = GetPriceBookID(oWindow.LibraryObject)
        Dim panelsWide As Single

        ' Other shapes get no frame finish price; Nothing converted to Single returns 0.
        If CSSharedFunctions.CC_IsOtherShape(oWindow) Then Return Nothing
        SupplyAssembly = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Exterior Finish Type", True, "")
        SupplyFrameAssembly = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Exterior Frame Finish", True, "")
        SupplyCasingAssembly = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Exterior Casing Finish", True, "")
        SupplySterlingAssembly = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Exterior Sterling Frame Extrusion Finish", True, "")
        AccessoriesFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Exterior Frame Color", True, "")
        CasingAccessoriesColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Exterior Casing/Accessories Color", True, "")

        SupplyColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Exterior Color", True, "")

        ChangeSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Change Species", True, "")

        Sash_Material = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
        Hinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")

        ChangeFrameSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Change Frame Species", True, "")
        FrameSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Frame Species", True, "")

        SupplyCasingColor = ""
        InteriorAssembly = ""
        YesValue = "Yes"

        bIsDoor = CSSharedFunctions.CC_IsDoor(oParentWindow)
        bIsWindow = CSSharedFunctions.CC_IsWindow(oParentWindow)
        bIsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oParentWindow)
        bIsPivotDoor = False
        If CSSharedFunctions.CC_IsPivotDoor(oParentWindow) And Not CSSharedFunctions.CC_IsVistaLuxeAL(oParentWindow) Then
            bIsPivotDoor = True
        End If
        bIsFoldingWindowOrDoor = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oParentWindow)
        bIsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oParentWindow)
        bIsLiftAndSlideDoor = CSSharedFunctions.CC_IsLiftandSlide(oParentWindow)

        bExteriorPriced = CSSharedFunctions.CC_ExtPrice(oParentWindow)

        bIsMultiSlideDoor = CSSharedFunctions.CC_IsMultiSlide(oParentWindow)
        ' This length is measured in inches and converted to feet on the next line, so it can be
        ' added straight to Feet for multi-slide doors.
        dMultiSlideLength = CSSharedFunctions.CustomValue("ReturnMultiSlideDoorHeadSideTrackCoverLength", oCommon, oWindow)
        dMultiSlideLength = dMultiSlideLength / 12

        ' panelsWide stays 0 when the unit has no window set or the set lacks this layout
        ' question.
        If oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                panelsWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        Feet = 0.0
        Width = oWindow.Width
        dHeight = oWindow.Height

        ' This overall width replaces the unit's own width only in the multi-slide feet formula.
        SMG_Threshold = CSSharedFunctions.CustomValue("GetSMGOverallUDWidth", oCommon, oParentWindow)
        ' Windows are charged for the full perimeter, for example 36 by 48 gives (36 + 48) * 2 /
        ' 12 = 14 feet. Doors count two sides plus the width, for example 80 high by 36 wide gives
        ' 196 / 12 = 16.33 feet. Units that match none of these branches keep 0 feet.
        If bIsWindow Then
            Feet = ((Width + dHeight) * 2) / 12
        ElseIf bIsMultiSlideDoor Then
            Feet = ((dHeight * 2) + SMG_Threshold) / 12
            If dMultiSlideLength > 0 Then
                Feet = Feet + dMultiSlideLength
            End If
        ElseIf bIsDoor Then
            'Bug 9058 changed width to the outer dimension included on the screen
            Feet = ((dHeight * 2) + Width) / 12
        End If
        ' Feet is rounded to the nearest tenth before any rate is applied, so 16.33 becomes 16.3.
        Feet = MathHelpers.Round(Feet, 0.1, GeneralMath.RoundDirection.Nearest)
        ' When no separate frame finish is chosen, the general exterior finish type is used for
        ' the frame.
        If (SupplyFrameAssembly = "") Then
            SupplyFrameAssembly = SupplyAssembly
        End If
        SupplyFrameColor = SupplyFrameAssembly

        ' Primed Latex combined with a visible species change is priced as Unfinished.
        ' SupplyAssembly changes as well, which also affects the K-Kron2 test in the fingerjoint
        ' condition further down.
        If (ChangeFrameSpecies = "Visible Interior and Exterior" Or ChangeSpecies = "Visible Interior and Exterior" Or (ChangeSpecies = "Specify" And Not FrameSpecies.Contains("Pine"))) And SupplyFrameAssembly = "Primed Latex" Then
            SupplyAssembly = "Unfinished"
            SupplyFrameColor = "Unfinished"
        End If

        If (SupplyFrameAssembly.Contains("70% Fluoropolymer") And PK_LookupAttribute(oWindow, "448", AccessoriesFinish, "-", "-") = "True") Or SupplyFrameAssembly = "Mica 70% Fluoropolymer" Then
        End If

        ' The casing color defaults to the exterior color. Champagne and Auburn frame colors carry
        ' over, and Custom, Light Bronze and Medium Bronze all map to Auburn. This value is used
        ' only for the casing color multiplier lookup.
        SupplyCasingColor = SupplyColor

        If AccessoriesFinish = "Champagne" Then
            SupplyCasingColor = "Champagne"
        ElseIf AccessoriesFinish = "Auburn" Then
            SupplyCasingColor = "Auburn"
        ElseIf AccessoriesFinish.Contains("Custom") Or (AccessoriesFinish = "Light Bronze") Or (AccessoriesFinish = "Medium Bronze") Then
            SupplyCasingColor = "Auburn"
        End If
        If Sash_Material = "Fiberglass" Then

            If (Hinging = "SDLT") Then
                'Introhvert Fiberglass PivotIn Sliding Door
                InteriorAssembly = "SDLT"
            ElseIf panelsWide = "1" Then
                'Introhvert Fiberglass PivotIn Single Door
                InteriorAssembly = "SDOOR"
            ElseIf panelsWide = "2" Then
                'Introhvert Fiberglass PivotIn Double Door
                InteriorAssembly = "DDOOR"
            End If
        End If

        ' Windows use the rate under code 504 and the listed door types use code 466, both keyed
        ' by frame color. The price is Feet times rate, rounded to a whole unit, for example 14 *
        ' 2.5 = 35. A unit that is neither keeps a price of 0.
        If bIsWindow Then
            dLookupPrice = oWindow.LookupPricingAttr(SupplyFrameColor, "504", "-", "-", iPricebookID)
            InsitePrice = MathHelpers.Round((Feet * dLookupPrice), 1, GeneralMath.RoundDirection.Nearest)
        ElseIf bIsSlidingDoor Or bIsLiftAndSlideDoor Or bIsExteriorDoor Or bIsFoldingWindowOrDoor Or bIsMultiSlideDoor Or bIsPivotDoor Then

            dLookupPrice = oWindow.LookupPricingAttr(SupplyFrameColor, "466", "-", "-", iPricebookID)
            InsitePrice = MathHelpers.Round((Feet * dLookupPrice), 1, GeneralMath.RoundDirection.Nearest)
        End If

        'bug 9224 - updating to fix ext price if silencer along with 70% fluropolymer finish is selected.
        If ((SupplyFrameAssembly = "K-Kron2" Or SupplyFrameAssembly.Contains("70% Fluoropolymer")) And PK_LookupAttribute(oWindow, "448", AccessoriesFinish, "-", "-") = "True") Or SupplyFrameAssembly = "Mica 70% Fluoropolymer" Then
            ' This multiplier is keyed by the frame finish as selected, not by the possibly
            ' substituted frame color. Its result is rounded to the nearest 0.05 rather than to
            ' whole units.
            SheetColorMultiplier = oWindow.LookupPricingAttr(SupplyFrameAssembly, "31", "-", "-", iPricebookID)
            InsitePrice = MathHelpers.Round(InsitePrice * SheetColorMultiplier, 0.05, GeneralMath.RoundDirection.Nearest)
        End If
        ' The zero check skips the Anodized multiplier lookup when there is no base price. The
        ' casing color multiplier nests inside it, so it applies only to Anodized frames and
        ' compounds on the already multiplied total.
        If InsitePrice <> 0 And SupplyFrameAssembly = "Anodized" Then
            ExteriorFrameFinishMultiplier = DataAccess.LookupPricingAttr("Exterior Finish Multiplier - Anodized 2017", "0", YesValue, "", iPricebookID)
            temp = MathHelpers.Round(InsitePrice * ExteriorFrameFinishMultiplier, 0.05, GeneralMath.RoundDirection.Nearest)
            InsitePrice = temp

            If (SupplyColor = "Champagne" Or SupplyColor = "Auburn" Or AccessoriesFinish = "Auburn" Or AccessoriesFinish = "Champagne" Or PK_LookupAttribute(oWindow, "448", SupplyColor, "-", "-") = "True" Or PK_LookupAttribute(oWindow, "448", AccessoriesFinish, "-", "-") = "True") Then
                CasingColorMultiplier = oWindow.LookupPricingAttr(SupplyCasingColor, "22", "-", "-", iPricebookID)
                InsitePrice = MathHelpers.Round(InsitePrice * CasingColorMultiplier, 0.05, GeneralMath.RoundDirection.Nearest)
            End If
        End If
        'bug #6421 price all prices for windows series that always have casing in two-tone
        If oWindow.SeriesName = "Heritage Series" And bIsWindow And (SupplySterlingAssembly.Contains("Mica") Or SupplySterlingAssembly = "Anodized") Then
            dSterlingLookupPrice = oWindow.LookupPricingAttr("K-Kron2", "504", "-", "-", iPricebookID)
            SterlingLookupPrice = MathHelpers.Round((Feet * dSterlingLookupPrice), 1, GeneralMath.RoundDirection.Nearest)
            SterlingLookupPrice = MathHelpers.Round(SterlingLookupPrice * 0.4, 1, GeneralMath.RoundDirection.Nearest)
        End If
        ' Sill nosing is read from the root window's wrapping, not from the window's own question
        ' groups.
        oWrapping = oParentWindow.ParentWrapping

        BowBayFingerJointsMultiplier = 0.0
        Fingerjoints = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Fingerjoints", True, "")

        ExteriorFingerJointsMultiplier = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Fingerjoint Sill Nosing", True, "")
        SillNosing = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oWrapping, VSAWrapping), "Casing-Jambs-Trim", "Sill Nosing", True, "")

        bIsBowBay = CSSharedFunctions.CC_IsBowBay(oParentWindow)
        BowBayOverallWidth = CSSharedFunctions.CustomValue("GetOverallBSWidth", oCommon, oParentWindow)

        ' The visibility check uses the unit's own question group, while the fingerjoint answers
        ' above come from the root window.
        oQG = oWindow.QuestionGroups("Species-Finish-Color")
        SillNosingQuestion = oQG.Questions("Fingerjoint Sill Nosing")

        ' Fingerjoints for window that are only priced for K-Kron frame
        ' Apply awning $20 / door sill charge to the 2 stiles instead based on the question selected 
        If bIsWindow And oWindow.SeriesName = "Heritage Series" And
        (SupplyAssembly = "K-Kron2" Or SupplyFrameAssembly = "K-Kron2") And
           (ChangeSpecies = "Leave All Pine" Or ChangeSpecies = "Visible Interior") _
            AndAlso SillNosing <> "No Sill Nosing" _
            AndAlso SillNosing <> "Custom Sill Nosing" AndAlso
            Not SillNosingQuestion.Visible AndAlso
            Fingerjoints = "Standard Fingerjoints" Then
            'Bug 8791 - IF BOW BAY REMOVE A6 PRICING

            If bIsBowBay = False Then
                ' Both branches use the same rate under code 215. Non-bow-bay units multiply it by
                ' their own width in feet, while bow bays use the overall assembly width. For
                ' example, a 36 inch wide unit at rate 20 gives 3 * 20 = 60.
                BowLookupPrice = oWindow.LookupPricingAttr(YesValue, "215", "-", "-", iPricebookID)
                BowBayFingerJointsMultiplier = MathHelpers.Round((Width / 12 * BowLookupPrice), 0.05, GeneralMath.RoundDirection.Nearest)
            ElseIf bIsBowBay = True Then
                BowLookupPrice = oWindow.LookupPricingAttr(YesValue, "215", "-", "-", iPricebookID)
                BowBayFingerJointsMultiplier = MathHelpers.Round((BowBayOverallWidth / 12 * BowLookupPrice), 0.05, GeneralMath.RoundDirection.Nearest)
            End If

        End If

        ' The final price is the multiplied frame price plus the extrusion charge and the
        ' fingerjoint charge; either add-on is 0 when its conditions were not met.
        InsitePrice = InsitePrice + SterlingLookupPrice + BowBayFingerJointsMultiplier
        Return InsitePrice

    End Function

End Class
