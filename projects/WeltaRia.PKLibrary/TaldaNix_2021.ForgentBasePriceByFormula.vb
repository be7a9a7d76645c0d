' Prices one Forgent/Glastra window unit, returning either its base price or its impact-zone
' surcharge depending on strReturn. It climbs from the given unit to its top-level window, which
' supplies the price book, the unit-level questions and every pricing lookup. The given unit
' supplies its own dimensions, type flags and performance answer. Rectangles pick a size-tier
' price code and evaluate a quadratic in padded united inches scaled by product factors; shapes
' evaluate a quadratic in width or longest side and add colour, bead, jamb, stop and labour costs.
' Loose-part multipliers, the 999998 sentinel, the glass-floor addition and rounding then run in
' that order before the Select returns one value. Option Strict Off lets untyped question answers
' and CustomValue results be assigned to String and Single variables without explicit conversion.
Option Strict Off
Option Explicit On

Imports System.Math
Imports WeltaRia
Imports WeltaRia.PKLibrary.SharedLibrary
Imports TormeVex.GeneralMath

Partial Public Class TaldaNix_2021 : Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns one of two prices for a Forgent/Glastra unit. "sPrice" gives the base price, either
    ''' from size tiers and a quadratic formula for rectangles or from material, colour and labour
    ''' costs for shapes. "spdImpact" gives the impact-zone surcharge. A zero base price, or a zero
    ''' charge for a zone that carries one, becomes 999998; loose parts return 0.
    ''' </summary>
    Private Function ForgentBasePriceByFormula(ByVal ocommon As VSACommon, ByVal oGlassSU As Window, ByVal strReturn As String) As Single
        ' The pricing blocks below run one after another rather than as a Select, so where the
        ' flags of more than one block hold, the last block to run decides strPriceCode and
        ' Factor.
        Dim IsCasement, IsAwning, IsCasementAwningPicture, IsForgentCasementAwningDirectSet, IsDoubleHung, IsForgentDoubleHungDirectSet, IsExteriorDoor, IsForgent, IsRectangle, IsGeometric, IsAllStat, IsCompleteUnit, IsLooseFrame, IsLooseSash, IsLooseGlass, IsLooseScreen, IsForgentSlidingWindow, IsForgentTripleSlidingWindow, IsDoubleHungStudio, IsOversized As Boolean
        Dim IsSUAll, IsSUTop, IsSUBottom, IsSULeft, IsSURight, IsSUCenter, IsSULeftandRight, IsSlidingDoor, IsSlidingDoorTransom, IsSwingingDoorTransom, IsForgent2_0, IsSegmentWithLegs, IsSegmentNoLegs As Boolean
        Dim IsQuarterEyebrow, IsQuarterEyebrowLegs, IsQuarterEyebrowNoLegs, IsHalfRoundLegs, IsHalfRoundNoLegs, IsQuarterRoundLegs As Boolean
        Dim IsQuarterRoundNoLegs, IsPentoid, IsTrapezoid, IsRightTriangle, IsIsoscelesTriangle, IsClippedCorner, IsDoubleClippedCorner, IsOctagon As Boolean
        Dim IsFullCircleOval As Boolean
        Dim IsSplitJamb, IsSplitJambAndTransom, IsSplitJamb2_0AndTransom, IsTopSashTaller, LastSplit, IsSpecialOversizedDH, IsMinimumSize As Boolean
        Dim ShortSide, LongSide As Single
        Dim PriceBookID As Integer
        Dim ExtrusionLengthRnd1, expDouble1, expDouble2, testExtLengthExp0, testExtLengthNonExp0 As Double
        Dim InitializeArray As WindowList
        Dim oWindow, oLooseUnitHeight As Window
        Dim DSFactor2_0, Factor2_0, Adjustment, AllGlassFactor, DSFactor, Factor, GlazingBeadLength, GlazingBeadCost, JambDepthValue, LaborCost, GrossPerimeter, ColorCost As Single
        Dim NextLargestBSHeight, NextLargestBSWidth As Object
        Dim OtherJambDepthValue, ImpactPrice As Single
        ' BasePrice starts at 0, so any sPrice case that no block prices reaches the sentinel
        ' check still at zero and comes out as 999998.
        Dim BasePrice As Single = 0
        Dim NumPanelWidth, NumberWidthVal, RadiusJambLength, RadiusJambCost, RadiusStopLength, RadiusStopCost, StdHeight, StdWidth, ActualWidth, RO1Height, RO1Width As Single
        Dim StraightJambLength As Single
        Dim StraightJambCost As Single = 0
        Dim strFeature, StarterQst, AssyTypeQst, ForgentHinging, ForgentFrameType, GrillType, BaseColorAnsq, FrameColorExtQuestion, FrameColorIntQuestion, JambDepthans, OtherJambDepthans, SashYes, AutoTransImpactCode, JambDepthCode, strPriceCode, strSeriesName, strSeries As String
        Dim UIcharge1, UIcharge2, UnitedInches As Single
        Dim GrossWidth As Single
        Dim StraightStopLength As Single = 0
        Dim StraightStopCost As Single = 0

        ' Every cost and factor starts at zero. A component no branch sets then adds nothing to
        ' the shape total, and a factor no branch loads multiplies the rectangle price to zero,
        ' which later turns into the 999998 sentinel.
        ColorCost = 0
        LaborCost = 0
        GrossPerimeter = 0
        RadiusJambCost = 0
        RadiusJambLength = 0
        StraightJambLength = 0
        GlazingBeadCost = 0
        GlazingBeadLength = 0
        RadiusStopLength = 0
        RadiusStopCost = 0
        JambDepthValue = 0
        OtherJambDepthValue = 0
        ImpactPrice = 0
        UnitedInches = 0
        UIcharge1 = 0
        UIcharge2 = 0
        GrossWidth = 0
        ActualWidth = 0
        StdWidth = 0
        StdHeight = 0
        Adjustment = 0
        Factor = 0
        Factor2_0 = 0
        AllGlassFactor = 0
        DSFactor = 0
        DSFactor2_0 = 0

        ' oLooseUnitHeight keeps the unit being priced, while oWindow climbs ParentWindow links
        ' until it reaches a window with no parent. A unit that already has no parent is its own
        ' top window.
        oWindow = oGlassSU
        oLooseUnitHeight = oWindow

        Do While Not oWindow.ParentWindow Is Nothing
            oWindow = oWindow.ParentWindow
        Loop

        ' The price book is resolved once from the top window's library object and passed to every
        ' LookupPricingAttr call below, so all tables are read from the same book.
        PriceBookID = GetPriceBookID(oWindow.LibraryObject)

        InitializeArray = New WindowList
        For Each oSubunit As Window In oWindow.SubUnits
            If oSubunit.SubUnitName.Contains("Glass") Then
                InitializeArray.Add(oSubunit)
            End If
        Next

        strSeriesName = oLooseUnitHeight.SeriesName
        strSeries = oLooseUnitHeight.SeriesID

        ' Flags are read from the unit being priced rather than from the top window, so a sub-unit
        ' is classified by its own flags, including the IsSU flags used by the loose-sash
        ' multipliers near the end.
        IsCasement = CC_IsCasement(oLooseUnitHeight)
        IsAwning = CC_IsAwning(oLooseUnitHeight)
        IsCasementAwningPicture = CC_IsCasementAwningPicture(oLooseUnitHeight)
        IsForgentCasementAwningDirectSet = CC_IsForgentCasementAwningDirectSet(oLooseUnitHeight)
        IsDoubleHung = CC_IsDoubleHung(oLooseUnitHeight)
        IsForgentDoubleHungDirectSet = CC_IsForgentDoubleHungDirectSet(oLooseUnitHeight)
        IsExteriorDoor = CC_IsExteriorDoor(oLooseUnitHeight)
        IsForgent = CC_IsForgent(oLooseUnitHeight)
        IsRectangle = CC_IsRectangle(oLooseUnitHeight)
        IsGeometric = CC_IsGeometric(oLooseUnitHeight)
        IsAllStat = CC_IsAllStat(oLooseUnitHeight)
        IsCompleteUnit = CC_IsCompleteUnit(oLooseUnitHeight)
        IsLooseFrame = CC_IsLooseFrame(oLooseUnitHeight)
        IsLooseSash = CC_IsLooseSash(oLooseUnitHeight)
        IsLooseGlass = CC_IsLooseGlass(oLooseUnitHeight)
        IsLooseScreen = CC_IsLooseScreen(oLooseUnitHeight)
        IsForgentSlidingWindow = CC_IsForgentSlidingWindow(oLooseUnitHeight)
        IsForgentTripleSlidingWindow = CC_IsForgentTripleSlidingWindow(oLooseUnitHeight)
        IsDoubleHungStudio = CC_IsDoubleHungStudio(oLooseUnitHeight)
        IsOversized = CC_IsOversized(oLooseUnitHeight)
        IsSUAll = CC_IsSUAll(oLooseUnitHeight)
        IsSUTop = CC_IsSUTop(oLooseUnitHeight)
        IsSUBottom = CC_IsSUBottom(oLooseUnitHeight)
        IsSULeft = CC_IsSULeft(oLooseUnitHeight)
        IsSURight = CC_IsSURight(oLooseUnitHeight)
        IsSUCenter = CC_IsSUCenter(oLooseUnitHeight)
        IsSULeftandRight = CC_IsSULeftandRight(oLooseUnitHeight)
        IsSlidingDoor = CC_IsSlidingDoor(oLooseUnitHeight)
        IsSlidingDoorTransom = CC_IsSlidingDoorTransom(oLooseUnitHeight)
        IsSwingingDoorTransom = CC_IsSwingingDoorTransom(oLooseUnitHeight)
        IsForgent2_0 = CC_IsForgent2_0(oLooseUnitHeight)
        IsSegmentWithLegs = CC_IsSegmentWithLegs(oLooseUnitHeight)
        IsSegmentNoLegs = CC_IsSegmentNoLegs(oLooseUnitHeight)
        IsQuarterEyebrow = CC_IsQuarterEyebrow(oLooseUnitHeight)
        IsQuarterEyebrowLegs = CC_IsQuarterEyebrowLegs(oLooseUnitHeight)
        IsQuarterEyebrowNoLegs = CC_IsQuarterEyebrowNoLegs(oLooseUnitHeight)
        IsHalfRoundLegs = CC_IsHalfRoundLegs(oLooseUnitHeight)
        IsHalfRoundNoLegs = CC_IsHalfRoundNoLegs(oLooseUnitHeight)
        IsQuarterRoundLegs = CC_IsQuarterRoundLegs(oLooseUnitHeight)
        IsQuarterRoundNoLegs = CC_IsQuarterRoundNoLegs(oLooseUnitHeight)
        IsPentoid = CC_IsPentoid(oLooseUnitHeight)
        IsTrapezoid = CC_IsTrapezoid(oLooseUnitHeight)
        IsRightTriangle = CC_IsRightTriangle(oLooseUnitHeight)
        IsIsoscelesTriangle = CC_IsIsoscelesTriangle(oLooseUnitHeight)
        IsClippedCorner = CC_IsClippedCorner(oLooseUnitHeight)
        IsDoubleClippedCorner = CC_IsDoubleClippedCorner(oLooseUnitHeight)
        IsOctagon = CC_IsOctagon(oLooseUnitHeight)
        IsFullCircleOval = CC_IsFullCircleOval(oLooseUnitHeight)

        ' Loose glass exits before any question or pricing lookup and returns 0 for both strReturn
        ' values, skipping the sentinel, the glass-floor addition and rounding.
        If IsLooseGlass Then
            Return 0
        End If

        ' The Performance answer comes from the unit itself and later decides whether an impact
        ' charge applies. Model, Hinging, Frame Type, Screen and the colour answers come from the
        ' top window, so all sub-units of one window share them. The code tests Model only against
        ' "Glastra" and "Glastra/Wood", which select both the price-code family and the shape cost
        ' components.
        StarterQst = CStr(GetQuestionCurrentBackEndValue(oLooseUnitHeight, "Performance", "Performance", True, ""))
        AssyTypeQst = CStr(GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, ""))
        ForgentHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        ForgentFrameType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")
        GrillType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")
        BaseColorAnsq = CStr(GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Base Color", True, ""))
        FrameColorExtQuestion = CStr(GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Film Frame Color", True, ""))
        FrameColorIntQuestion = CStr(GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Film Frame Color", True, ""))

        ' The jamb depth answers live on the unit's parent wrapping, cast to VSAWrapping, and feed
        ' only the depth code used by the wood jamb lookups for shapes.
        JambDepthans = CStr(GetQuestionCurrentBackEndValue(CType(oLooseUnitHeight.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True, ""))
        OtherJambDepthans = CStr(GetQuestionCurrentBackEndValue(CType(oLooseUnitHeight.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Other Jamb Depth", True, ""))

        IsSplitJamb2_0AndTransom = False
        IsSplitJamb = False
        IsSplitJambAndTransom = False
        IsTopSashTaller = False
        LastSplit = False
        SashYes = ""
        ' Sash split flags apply only to double-hung units whose "Sash Split" dimension exists.
        ' The answer is matched by prefix, so "Cottage", "Reverse" and "Custom" each set one flag,
        ' and any other answer leaves all three false.
        If IsDoubleHung Then
            If oLooseUnitHeight.Dimensions("Sash Split") IsNot Nothing Then
                SashYes = oLooseUnitHeight.Dimensions("Sash Split").CurrentAnswer.ToString()
                If SashYes.StartsWith("Cottage") Then
                    IsSplitJamb = True
                ElseIf SashYes.StartsWith("Reverse") Then
                    IsSplitJambAndTransom = True

                ElseIf SashYes.StartsWith("Custom") Then
                    LastSplit = True

                    ' A Custom split compares the heights of the first two sub-units, so it
                    ' expects at least two. IsTopSashTaller is set only when the first is strictly
                    ' taller; equal heights leave it false.
                    If CType(oLooseUnitHeight.SubUnits, WindowList)(0).Height > CType(oLooseUnitHeight.SubUnits, WindowList)(1).Height Then
                        IsTopSashTaller = True
                    End If
                End If

                ' Any of the three split kinds raises IsSplitJamb2_0AndTransom. The minimum-size
                ' test gives such units a height limit of 49 in addition to the plain double-hung
                ' limit of 35, so a split unit 23 wide and 40 high still qualifies.
                If IsSplitJamb = True Or IsSplitJambAndTransom = True Or LastSplit = True Then
                    IsSplitJamb2_0AndTransom = True
                End If
            End If
        End If
        ' The zone code is fetched for both strReturn values but is read only on the spdImpact
        ' path. There it must match one of the five FORGENT-IP codes to carry a charge.
        AutoTransImpactCode = CustomString("ReturnForgentImpactPriceZone", oLooseUnitHeight.ParentCommon, oLooseUnitHeight)

        If Not oLooseUnitHeight.ParentWindowset Is Nothing Then
            If Not oLooseUnitHeight.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing Then
                NumberWidthVal = oLooseUnitHeight.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
            End If

            If Not oLooseUnitHeight.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                NumPanelWidth = oLooseUnitHeight.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue 'Question Number of Panels Wide
            End If
        End If

        NextLargestBSWidth = CSSharedFunctions.CustomValue("GetNextLargestBSWidth", Nothing, oWindow)
        NextLargestBSHeight = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", Nothing, oWindow)

        ' Each dimension is padded by 0.5 before use. A unit 30 wide and 48 high gives
        ' UnitedInches 30.5 + 48.5 = 79 and GrossPerimeter 79 * 2 / 12 ≈ 13.17. StdWidth and
        ' StdHeight keep the raw sizes for the minimum-size limits.
        UnitedInches = oLooseUnitHeight.Width + 0.5 + oLooseUnitHeight.Height + 0.5
        GrossWidth = oLooseUnitHeight.Width + 0.5
        ActualWidth = oLooseUnitHeight.Width + 0.5
        StdWidth = oLooseUnitHeight.Width
        StdHeight = oLooseUnitHeight.Height
        GrossPerimeter = (oLooseUnitHeight.Width + 0.5 + (oLooseUnitHeight.Height + 0.5)) * 2 / 12

        IsSpecialOversizedDH = False
        ' A double-hung unit at most 47.5 wide and taller than 71.5 up to 78 counts as special
        ' oversized. 36 by 76 qualifies, while 36 by 71.5 does not, because the lower height bound
        ' is exclusive.
        If IsDoubleHung And (oLooseUnitHeight.Width <= 47.5 And oLooseUnitHeight.Height > 71.5 And oLooseUnitHeight.Height <= 78) Then
            IsSpecialOversizedDH = True
        End If

        ' Radius jamb and stop lengths cover only the padded width divided by 12; a 36-wide unit
        ' gives 36.5 / 12 ≈ 3.04.
        RadiusJambLength = (oLooseUnitHeight.Width + 0.5) / 12
        RadiusStopLength = (oLooseUnitHeight.Width + 0.5) / 12

        ' Straight jamb length sums the padded width and two padded heights over 12, and geometric
        ' units use the full padded perimeter instead. For 36 by 24 that is (36.5 + 24.5 + 24.5) /
        ' 12 = 7.125, or (36.5 + 24.5) * 2 / 12 ≈ 10.17 when geometric.
        StraightJambLength = (oLooseUnitHeight.Width + 0.5 + (oLooseUnitHeight.Height + 0.5) + (oLooseUnitHeight.Height + 0.5)) / 12
        If IsGeometric Then
            StraightJambLength = (oLooseUnitHeight.Width + 0.5 + (oLooseUnitHeight.Height + 0.5)) * 2 / 12
        End If

        ' Straight stop length follows the same rule as the straight jamb length, including the
        ' geometric switch to the full perimeter.
        StraightStopLength = (oLooseUnitHeight.Width + 0.5 + (oLooseUnitHeight.Height + 0.5) + (oLooseUnitHeight.Height + 0.5)) / 12
        If IsGeometric Then
            StraightStopLength = (oLooseUnitHeight.Width + 0.5 + (oLooseUnitHeight.Height + 0.5)) * 2 / 12
        End If

        ' Empty answers leave their depth at zero, so JambDepthCode falls to "A". When a Forgent
        ' unit answers "Other", the Other Jamb Depth value replaces the main one.
        JambDepthCode = ""
        If JambDepthans <> "" Then
            JambDepthValue = CommonConstants.Frac2Num(JambDepthans)
        End If
        If OtherJambDepthans <> "" Then
            OtherJambDepthValue = CommonConstants.Frac2Num(OtherJambDepthans)
        End If
        If IsForgent AndAlso JambDepthans = "Other" Then
            JambDepthValue = OtherJambDepthValue
        End If

        ' 4.5625 is the split point: a depth of exactly 4.5625 is "A" and anything larger is "B".
        ' The code is passed as the third argument of the wood jamb lookups.
        If JambDepthValue <= 4.5625 Then
            JambDepthCode = "A"
        ElseIf JambDepthValue > 4.5625 Then
            JambDepthCode = "B"
        End If

        ShortSide = 0
        ' VB's And binds tighter than Or, so this reads as any of the four set-type flags, or a
        ' casement or awning with hinging "S". ShortSide is the smaller padded dimension, with a
        ' square using the width, so 30 by 48 gives 30.5.
        If IsForgentCasementAwningDirectSet Or IsForgentDoubleHungDirectSet Or IsCasementAwningPicture Or IsDoubleHungStudio Or (IsCasement Or IsAwning) And ForgentHinging = "S" Then
            If oLooseUnitHeight.Width <= oLooseUnitHeight.Height Then
                ShortSide = oLooseUnitHeight.Width + 0.5
            End If
            If oLooseUnitHeight.Height < oLooseUnitHeight.Width Then
                ShortSide = oLooseUnitHeight.Height + 0.5
            End If
        End If

        LongSide = 0
        ' LongSide is the larger padded dimension, with a square using the width. It is set only
        ' for the seven polygon shapes, which use it in place of GrossWidth in the shape formula;
        ' 40 by 52 gives 52.5.
        If IsOctagon Or IsTrapezoid Or IsRightTriangle Or IsIsoscelesTriangle Or IsPentoid Or IsClippedCorner Or IsDoubleClippedCorner Then
            If oLooseUnitHeight.Width >= oLooseUnitHeight.Height Then
                LongSide = oLooseUnitHeight.Width + 0.5
            End If
            If oLooseUnitHeight.Height > oLooseUnitHeight.Width Then
                LongSide = oLooseUnitHeight.Height + 0.5
            End If
        End If

        ' Rough opening sizes come from CustomValue rules called with ocommon. Their sum times two
        ' over 12 is the glazing bead length, which is used only for all-Glastra shapes.
        RO1Width = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", ocommon, oLooseUnitHeight)
        RO1Height = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", ocommon, oLooseUnitHeight)
        GlazingBeadLength = (RO1Width + RO1Height) * 2 / 12

        ' testExtLengthNonExp0 holds UnitedInches squared, the quadratic term of the rectangle
        ' formula; for 79 that is Pow(79, 2) = 6241.
        ExtrusionLengthRnd1 = UnitedInches
        expDouble1 = 3
        expDouble2 = 2
        testExtLengthExp0 = Pow(ExtrusionLengthRnd1, expDouble1)
        testExtLengthNonExp0 = Pow(ExtrusionLengthRnd1, expDouble2)

        ' These three factors are read before branching because the rectangle path applies them
        ' after the price code is chosen. AllGlassFactor goes to all-Glastra units outside the
        ' double-hung and slider families, DSFactor to casement/awning direct sets, and
        ' DSFactor2_0 to double-hung direct sets.
        AllGlassFactor = oWindow.LookupPricingAttr("ALLGLSFTR", "1673", "-", "-", PriceBookID)
        DSFactor = oWindow.LookupPricingAttr("DSFACTOR", "1673", "-", "-", PriceBookID)
        DSFactor2_0 = oWindow.LookupPricingAttr("2.0DSFACTOR", "1673", "-", "-", PriceBookID)

        ' On the base price path, rectangles and shapes are priced in separate blocks. The
        ' loose-frame and loose-sash multipliers then scale whichever result was produced.
        If strReturn = "sPrice" Then
            If IsRectangle Then
                ' Casements hinged other than "S" are tiered by padded width in steps up to 36,
                ' and anything wider reuses the D tier. A 23.5-wide unit has ActualWidth 24 and
                ' lands in B, since each bound is inclusive. Factor is read even when the model
                ' matches neither family.
                If IsCasement And ForgentHinging <> "S" Then
                    If AssyTypeQst = "Glastra/Wood" Then
                        If ActualWidth <= 18 Then
                            strPriceCode = "CSWDGLSA"
                        ElseIf ActualWidth <= 24 Then
                            strPriceCode = "CSWDGLSB"
                        ElseIf ActualWidth <= 30 Then
                            strPriceCode = "CSWDGLSC"
                        ElseIf ActualWidth <= 36 Then
                            strPriceCode = "CSWDGLSD"
                        ElseIf ActualWidth > 36 Then
                            strPriceCode = "CSWDGLSD"
                        End If
                    ElseIf AssyTypeQst = "Glastra" Then
                        If ActualWidth <= 18 Then
                            strPriceCode = "CSGLSA"
                        ElseIf ActualWidth <= 24 Then
                            strPriceCode = "CSGLSB"
                        ElseIf ActualWidth <= 30 Then
                            strPriceCode = "CSGLSC"
                        ElseIf ActualWidth <= 36 Then
                            strPriceCode = "CSGLSD"
                        ElseIf ActualWidth > 36 Then
                            strPriceCode = "CSGLSD"
                        End If
                    End If
                    Factor = oWindow.LookupPricingAttr("CSFACTOR", "1673", "-", "-", PriceBookID)
                End If

                ' Double-hung units tier by padded width in finer steps, including a narrow band
                ' from 30 to 32, with the G tier covering everything over 42. Both Factor and
                ' Factor2_0 are loaded because IsForgent2_0 later chooses between them.
                If IsDoubleHung AndAlso AssyTypeQst = "Glastra" Then
                    If ActualWidth <= 18 Then
                        strPriceCode = "DHALLGLSA"
                    ElseIf ActualWidth <= 24 Then
                        strPriceCode = "DHALLGLSB"
                    ElseIf ActualWidth <= 30 Then
                        strPriceCode = "DHALLGLSC"
                    ElseIf ActualWidth <= 32 Then
                        strPriceCode = "DHALLGLSD"
                    ElseIf ActualWidth <= 36 Then
                        strPriceCode = "DHALLGLSE"
                    ElseIf ActualWidth <= 42 Then
                        strPriceCode = "DHALLGLSF"
                    ElseIf ActualWidth <= 48 Then
                        strPriceCode = "DHALLGLSG"
                    ElseIf ActualWidth > 48 Then
                        strPriceCode = "DHALLGLSG"
                    End If
                    Factor = oWindow.LookupPricingAttr("DHFACTOR", "1673", "-", "-", PriceBookID)
                    Factor2_0 = oWindow.LookupPricingAttr("2.0DHFACTOR", "1673", "-", "-", PriceBookID)
                End If

                ' This block uses the same tiers as the all-Glastra double-hung block but with the
                ' wood-clad codes. Because both blocks test the model, at most one of them sets
                ' the code.
                If IsDoubleHung AndAlso AssyTypeQst = "Glastra/Wood" Then
                    If ActualWidth <= 18 Then
                        strPriceCode = "DHWDGLSA"
                    ElseIf ActualWidth <= 24 Then
                        strPriceCode = "DHWDGLSB"
                    ElseIf ActualWidth <= 30 Then
                        strPriceCode = "DHWDGLSC"
                    ElseIf ActualWidth <= 32 Then
                        strPriceCode = "DHWDGLSD"
                    ElseIf ActualWidth <= 36 Then
                        strPriceCode = "DHWDGLSE"
                    ElseIf ActualWidth <= 42 Then
                        strPriceCode = "DHWDGLSF"
                    ElseIf ActualWidth <= 48 Then
                        strPriceCode = "DHWDGLSG"
                    ElseIf ActualWidth > 48 Then
                        strPriceCode = "DHWDGLSG"
                    End If
                    Factor = oWindow.LookupPricingAttr("DHFACTOR", "1673", "-", "-", PriceBookID)
                    Factor2_0 = oWindow.LookupPricingAttr("2.0DHFACTOR", "1673", "-", "-", PriceBookID)
                End If

                ' Pictures and "S"-hinged casements are tiered by ShortSide rather than width, so
                ' a unit 60 wide and 20 high (ShortSide 20.5) prices in tier B. Tiers run up to
                ' 72, with H repeated above it. This block handles the wood-clad model and the
                ' next block the all-Glastra one.
                If IsCasementAwningPicture Or IsCasement And ForgentHinging = "S" Then
                    If AssyTypeQst = "Glastra/Wood" Then
                        If ShortSide <= 18 Then
                            strPriceCode = "CAPWDGLSA"
                        ElseIf ShortSide <= 24 Then
                            strPriceCode = "CAPWDGLSB"
                        ElseIf ShortSide <= 30 Then
                            strPriceCode = "CAPWDGLSC"
                        ElseIf ShortSide <= 36 Then
                            strPriceCode = "CAPWDGLSD"
                        ElseIf ShortSide <= 42 Then
                            strPriceCode = "CAPWDGLSE"
                        ElseIf ShortSide <= 48 Then
                            strPriceCode = "CAPWDGLSF"
                        ElseIf ShortSide <= 60 Then
                            strPriceCode = "CAPWDGLSG"
                        ElseIf ShortSide <= 72 Then
                            strPriceCode = "CAPWDGLSH"
                        ElseIf ShortSide > 72 Then
                            strPriceCode = "CAPWDGLSH"
                        End If
                    End If
                    Factor = oWindow.LookupPricingAttr("CAPFACTOR", "1673", "-", "-", PriceBookID)
                End If

                ' This is the all-Glastra counterpart of the previous block, with the same
                ' short-side bounds; CAPFACTOR is read again here whichever model matched.
                If IsCasementAwningPicture Or IsCasement And ForgentHinging = "S" Then
                    If AssyTypeQst = "Glastra" Then
                        If ShortSide <= 18 Then
                            strPriceCode = "CAPGLSA"
                        ElseIf ShortSide <= 24 Then
                            strPriceCode = "CAPGLSB"
                        ElseIf ShortSide <= 30 Then
                            strPriceCode = "CAPGLSC"
                        ElseIf ShortSide <= 36 Then
                            strPriceCode = "CAPGLSD"
                        ElseIf ShortSide <= 42 Then
                            strPriceCode = "CAPGLSE"
                        ElseIf ShortSide <= 48 Then
                            strPriceCode = "CAPGLSF"
                        ElseIf ShortSide <= 60 Then
                            strPriceCode = "CAPGLSG"
                        ElseIf ShortSide <= 72 Then
                            strPriceCode = "CAPGLSH"
                        ElseIf ShortSide > 72 Then
                            strPriceCode = "CAPGLSH"
                        End If
                    End If
                    Factor = oWindow.LookupPricingAttr("CAPFACTOR", "1673", "-", "-", PriceBookID)
                End If

                If IsForgentCasementAwningDirectSet Then
                    If AssyTypeQst = "Glastra/Wood" Then
                        If ShortSide <= 18 Then
                            strPriceCode = "CSDSWDGLSA"
                        ElseIf ShortSide <= 24 Then
                            strPriceCode = "CSDSWDGLSB"
                        ElseIf ShortSide <= 30 Then
                            strPriceCode = "CSDSWDGLSC"
                        ElseIf ShortSide <= 32 Then
                            strPriceCode = "CSDSWDGLSD"
                        ElseIf ShortSide <= 36 Then
                            strPriceCode = "CSDSWDGLSE"
                        ElseIf ShortSide <= 42 Then
                            strPriceCode = "CSDSWDGLSF"
                        ElseIf ShortSide <= 48 Then
                            strPriceCode = "CSDSWDGLSG"
                        ElseIf ShortSide <= 60 Then
                            strPriceCode = "CSDSWDGLSH"
                        ElseIf ShortSide <= 72 Then
                            strPriceCode = "CSDSWDGLSI"
                        ElseIf ShortSide > 72 Then
                            strPriceCode = "CSDSWDGLSI"
                        End If
                    End If
                    Factor = oWindow.LookupPricingAttr("CSMDSFACTOR", "1673", "-", "-", PriceBookID)
                End If

                ' This is the all-Glastra counterpart of the wood-clad direct-set block, with
                ' identical bounds.
                If IsForgentCasementAwningDirectSet Then
                    If AssyTypeQst = "Glastra" Then
                        If ShortSide <= 18 Then
                            strPriceCode = "CSDSGLSA"
                        ElseIf ShortSide <= 24 Then
                            strPriceCode = "CSDSGLSB"
                        ElseIf ShortSide <= 30 Then
                            strPriceCode = "CSDSGLSC"
                        ElseIf ShortSide <= 32 Then
                            strPriceCode = "CSDSGLSD"
                        ElseIf ShortSide <= 36 Then
                            strPriceCode = "CSDSGLSE"
                        ElseIf ShortSide <= 42 Then
                            strPriceCode = "CSDSGLSF"
                        ElseIf ShortSide <= 48 Then
                            strPriceCode = "CSDSGLSG"
                        ElseIf ShortSide <= 60 Then
                            strPriceCode = "CSDSGLSH"
                        ElseIf ShortSide <= 72 Then
                            strPriceCode = "CSDSGLSI"
                        ElseIf ShortSide > 72 Then
                            strPriceCode = "CSDSGLSI"
                        End If
                    End If
                    Factor = oWindow.LookupPricingAttr("CSMDSFACTOR", "1673", "-", "-", PriceBookID)
                End If

                ' Awnings hinged other than "S" tier by padded width up to 48, with F repeated
                ' above it. AWNFACTOR is the multiplier for both models.
                If IsAwning And ForgentHinging <> "S" Then
                    If AssyTypeQst = "Glastra/Wood" Then
                        If ActualWidth <= 18 Then
                            strPriceCode = "AWWDGLSA"
                        ElseIf ActualWidth <= 24 Then
                            strPriceCode = "AWWDGLSB"
                        ElseIf ActualWidth <= 30 Then
                            strPriceCode = "AWWDGLSC"
                        ElseIf ActualWidth <= 36 Then
                            strPriceCode = "AWWDGLSD"
                        ElseIf ActualWidth <= 42 Then
                            strPriceCode = "AWWDGLSE"
                        ElseIf ActualWidth <= 48 Then
                            strPriceCode = "AWWDGLSF"
                        ElseIf ActualWidth > 48 Then
                            strPriceCode = "AWWDGLSF"
                        End If
                    End If
                    Factor = oWindow.LookupPricingAttr("AWNFACTOR", "1673", "-", "-", PriceBookID)
                End If

                If IsAwning And ForgentHinging <> "S" Then
                    If AssyTypeQst = "Glastra" Then
                        If ActualWidth <= 18 Then
                            strPriceCode = "AWGLSA"
                        ElseIf ActualWidth <= 24 Then
                            strPriceCode = "AWGLSB"
                        ElseIf ActualWidth <= 30 Then
                            strPriceCode = "AWGLSC"
                        ElseIf ActualWidth <= 36 Then
                            strPriceCode = "AWGLSD"
                        ElseIf ActualWidth <= 42 Then
                            strPriceCode = "AWGLSE"
                        ElseIf ActualWidth <= 48 Then
                            strPriceCode = "AWGLSF"
                        ElseIf ActualWidth > 48 Then
                            strPriceCode = "AWGLSF"
                        End If
                    End If
                    Factor = oWindow.LookupPricingAttr("AWNFACTOR", "1673", "-", "-", PriceBookID)
                End If

                ' "S"-hinged awnings tier by ShortSide with the same six bounds as the
                ' width-tiered awnings, and ASTFACTOR is read for both models.
                If IsAwning And ForgentHinging = "S" Then
                    If AssyTypeQst = "Glastra/Wood" Then
                        If ShortSide <= 18 Then
                            strPriceCode = "ASTWDGLSA"
                        ElseIf ShortSide <= 24 Then
                            strPriceCode = "ASTWDGLSB"
                        ElseIf ShortSide <= 30 Then
                            strPriceCode = "ASTWDGLSC"
                        ElseIf ShortSide <= 36 Then
                            strPriceCode = "ASTWDGLSD"
                        ElseIf ShortSide <= 42 Then
                            strPriceCode = "ASTWDGLSE"
                        ElseIf ShortSide <= 48 Then
                            strPriceCode = "ASTWDGLSF"
                        ElseIf ShortSide > 48 Then
                            strPriceCode = "ASTWDGLSF"
                        End If
                    End If
                    Factor = oWindow.LookupPricingAttr("ASTFACTOR", "1673", "-", "-", PriceBookID)
                End If

                If IsAwning And ForgentHinging = "S" Then
                    If AssyTypeQst = "Glastra" Then
                        If ShortSide <= 18 Then
                            strPriceCode = "ASTGLSA"
                        ElseIf ShortSide <= 24 Then
                            strPriceCode = "ASTGLSB"
                        ElseIf ShortSide <= 30 Then
                            strPriceCode = "ASTGLSC"
                        ElseIf ShortSide <= 36 Then
                            strPriceCode = "ASTGLSD"
                        ElseIf ShortSide <= 42 Then
                            strPriceCode = "ASTGLSE"
                        ElseIf ShortSide <= 48 Then
                            strPriceCode = "ASTGLSF"
                        ElseIf ShortSide > 48 Then
                            strPriceCode = "ASTGLSF"
                        End If
                    End If
                    Factor = oWindow.LookupPricingAttr("ASTFACTOR", "1673", "-", "-", PriceBookID)
                End If

                ' Studio double-hungs tier by ShortSide with nine tiers up to 72 and load both
                ' DHSTDFACTOR and its 2.0 variant.
                If IsDoubleHungStudio Then
                    If AssyTypeQst = "Glastra/Wood" Then
                        If ShortSide <= 18 Then
                            strPriceCode = "DHSTDWDGLSA"
                        ElseIf ShortSide <= 24 Then
                            strPriceCode = "DHSTDWDGLSB"
                        ElseIf ShortSide <= 30 Then
                            strPriceCode = "DHSTDWDGLSC"
                        ElseIf ShortSide <= 32 Then
                            strPriceCode = "DHSTDWDGLSD"
                        ElseIf ShortSide <= 36 Then
                            strPriceCode = "DHSTDWDGLSE"
                        ElseIf ShortSide <= 42 Then
                            strPriceCode = "DHSTDWDGLSF"
                        ElseIf ShortSide <= 48 Then
                            strPriceCode = "DHSTDWDGLSG"
                        ElseIf ShortSide <= 60 Then
                            strPriceCode = "DHSTDWDGLSH"
                        ElseIf ShortSide <= 72 Then
                            strPriceCode = "DHSTDWDGLSI"
                        ElseIf ShortSide > 72 Then
                            strPriceCode = "DHSTDWDGLSI"
                        End If
                    End If
                    Factor = oWindow.LookupPricingAttr("DHSTDFACTOR", "1673", "-", "-", PriceBookID)
                    Factor2_0 = oWindow.LookupPricingAttr("2.0DHSTDFACTOR", "1673", "-", "-", PriceBookID)
                End If

                If IsDoubleHungStudio Then
                    If AssyTypeQst = "Glastra" Then
                        If ShortSide <= 18 Then
                            strPriceCode = "DHSTGLSA"
                        ElseIf ShortSide <= 24 Then
                            strPriceCode = "DHSTGLSB"
                        ElseIf ShortSide <= 30 Then
                            strPriceCode = "DHSTGLSC"
                        ElseIf ShortSide <= 32 Then
                            strPriceCode = "DHSTGLSD"
                        ElseIf ShortSide <= 36 Then
                            strPriceCode = "DHSTGLSE"
                        ElseIf ShortSide <= 42 Then
                            strPriceCode = "DHSTGLSF"
                        ElseIf ShortSide <= 48 Then
                            strPriceCode = "DHSTGLSG"
                        ElseIf ShortSide <= 60 Then
                            strPriceCode = "DHSTGLSH"
                        ElseIf ShortSide <= 72 Then
                            strPriceCode = "DHSTGLSI"
                        ElseIf ShortSide > 72 Then
                            strPriceCode = "DHSTGLSI"
                        End If
                    End If
                    Factor = oWindow.LookupPricingAttr("DHSTDFACTOR", "1673", "-", "-", PriceBookID)
                    Factor2_0 = oWindow.LookupPricingAttr("2.0DHSTDFACTOR", "1673", "-", "-", PriceBookID)
                End If

                ' Double-hung direct sets reuse the studio factors DHSTDFACTOR and 2.0DHSTDFACTOR.
                ' Their extra DSFactor2_0 multiplier is applied after the formula.
                If IsForgentDoubleHungDirectSet Then
                    If AssyTypeQst = "Glastra/Wood" Then
                        If ShortSide <= 18 Then
                            strPriceCode = "DHDSWDGLSA"
                        ElseIf ShortSide <= 24 Then
                            strPriceCode = "DHDSWDGLSB"
                        ElseIf ShortSide <= 30 Then
                            strPriceCode = "DHDSWDGLSC"
                        ElseIf ShortSide <= 32 Then
                            strPriceCode = "DHDSWDGLSD"
                        ElseIf ShortSide <= 36 Then
                            strPriceCode = "DHDSWDGLSE"
                        ElseIf ShortSide <= 42 Then
                            strPriceCode = "DHDSWDGLSF"
                        ElseIf ShortSide <= 48 Then
                            strPriceCode = "DHDSWDGLSG"
                        ElseIf ShortSide <= 60 Then
                            strPriceCode = "DHDSWDGLSH"
                        ElseIf ShortSide <= 72 Then
                            strPriceCode = "DHDSWDGLSI"
                        ElseIf ShortSide > 72 Then
                            strPriceCode = "DHDSWDGLSI"
                        End If
                    End If
                    Factor = oWindow.LookupPricingAttr("DHSTDFACTOR", "1673", "-", "-", PriceBookID)
                    Factor2_0 = oWindow.LookupPricingAttr("2.0DHSTDFACTOR", "1673", "-", "-", PriceBookID)
                End If

                If IsForgentDoubleHungDirectSet Then
                    If AssyTypeQst = "Glastra" Then
                        If ShortSide <= 18 Then
                            strPriceCode = "DHDSGLSA"
                        ElseIf ShortSide <= 24 Then
                            strPriceCode = "DHDSGLSB"
                        ElseIf ShortSide <= 30 Then
                            strPriceCode = "DHDSGLSC"
                        ElseIf ShortSide <= 32 Then
                            strPriceCode = "DHDSGLSD"
                        ElseIf ShortSide <= 36 Then
                            strPriceCode = "DHDSGLSE"
                        ElseIf ShortSide <= 42 Then
                            strPriceCode = "DHDSGLSF"
                        ElseIf ShortSide <= 48 Then
                            strPriceCode = "DHDSGLSG"
                        ElseIf ShortSide <= 60 Then
                            strPriceCode = "DHDSGLSH"
                        ElseIf ShortSide <= 72 Then
                            strPriceCode = "DHDSGLSI"
                        ElseIf ShortSide > 72 Then
                            strPriceCode = "DHDSGLSI"
                        End If
                    End If
                    Factor = oWindow.LookupPricingAttr("DHSTDFACTOR", "1673", "-", "-", PriceBookID)
                    Factor2_0 = oWindow.LookupPricingAttr("2.0DHSTDFACTOR", "1673", "-", "-", PriceBookID)
                End If

                ' Sliders tier by padded width starting at 36 or less, with F covering everything
                ' over 60. SLFACTOR and 2.0SLFACTOR serve both sliders and triple sliders.
                If IsForgentSlidingWindow AndAlso AssyTypeQst = "Glastra" Then
                    If ActualWidth <= 36 Then
                        strPriceCode = "SLALGLSA"
                    ElseIf ActualWidth <= 42 Then
                        strPriceCode = "SLALGLSB"
                    ElseIf ActualWidth <= 48 Then
                        strPriceCode = "SLALGLSC"
                    ElseIf ActualWidth <= 54 Then
                        strPriceCode = "SLALGLSD"
                    ElseIf ActualWidth <= 60 Then
                        strPriceCode = "SLALGLSE"
                    ElseIf ActualWidth <= 72 Then
                        strPriceCode = "SLALGLSF"
                    ElseIf ActualWidth > 72 Then
                        strPriceCode = "SLALGLSF"
                    End If
                    Factor = oWindow.LookupPricingAttr("SLFACTOR", "1673", "-", "-", PriceBookID)
                    Factor2_0 = oWindow.LookupPricingAttr("2.0SLFACTOR", "1673", "-", "-", PriceBookID)
                End If

                If IsForgentSlidingWindow AndAlso AssyTypeQst = "Glastra/Wood" Then
                    If ActualWidth <= 36 Then
                        strPriceCode = "SLWDGLSA"
                    ElseIf ActualWidth <= 42 Then
                        strPriceCode = "SLWDGLSB"
                    ElseIf ActualWidth <= 48 Then
                        strPriceCode = "SLWDGLSC"
                    ElseIf ActualWidth <= 54 Then
                        strPriceCode = "SLWDGLSD"
                    ElseIf ActualWidth <= 60 Then
                        strPriceCode = "SLWDGLSE"
                    ElseIf ActualWidth <= 72 Then
                        strPriceCode = "SLWDGLSF"
                    ElseIf ActualWidth > 72 Then
                        strPriceCode = "SLWDGLSF"
                    End If
                    Factor = oWindow.LookupPricingAttr("SLFACTOR", "1673", "-", "-", PriceBookID)
                    Factor2_0 = oWindow.LookupPricingAttr("2.0SLFACTOR", "1673", "-", "-", PriceBookID)
                End If

                ' Triple sliders start at 72 or less and, unlike the other families, have a
                ' separate D tier for anything over 96 instead of repeating the last bounded tier.
                If IsForgentTripleSlidingWindow AndAlso AssyTypeQst = "Glastra" Then
                    If ActualWidth <= 72 Then
                        strPriceCode = "TSLALGLSA"
                    ElseIf ActualWidth <= 84 Then
                        strPriceCode = "TSLALGLSB"
                    ElseIf ActualWidth <= 96 Then
                        strPriceCode = "TSLALGLSC"
                    ElseIf ActualWidth > 96 Then
                        strPriceCode = "TSLALGLSD"
                    End If
                    Factor = oWindow.LookupPricingAttr("SLFACTOR", "1673", "-", "-", PriceBookID)
                    Factor2_0 = oWindow.LookupPricingAttr("2.0SLFACTOR", "1673", "-", "-", PriceBookID)
                End If

                If IsForgentTripleSlidingWindow AndAlso AssyTypeQst = "Glastra/Wood" Then
                    If ActualWidth <= 72 Then
                        strPriceCode = "TSLWDGLSA"
                    ElseIf ActualWidth <= 84 Then
                        strPriceCode = "TSLWDGLSB"
                    ElseIf ActualWidth <= 96 Then
                        strPriceCode = "TSLWDGLSC"
                    ElseIf ActualWidth > 96 Then
                        strPriceCode = "TSLWDGLSD"
                    End If
                    Factor = oWindow.LookupPricingAttr("SLFACTOR", "1673", "-", "-", PriceBookID)
                    Factor2_0 = oWindow.LookupPricingAttr("2.0SLFACTOR", "1673", "-", "-", PriceBookID)
                End If

                ' The chosen code keys three rows of the same table: the quadratic coefficient,
                ' the linear coefficient and a constant.
                strFeature = "UIcharge1"
                UIcharge1 = oWindow.LookupPricingAttr(strPriceCode, "1673", strFeature, "-", PriceBookID)
                strFeature = "UIcharge2"
                UIcharge2 = oWindow.LookupPricingAttr(strPriceCode, "1673", strFeature, "-", PriceBookID)
                strFeature = "Adjustment"
                Adjustment = oWindow.LookupPricingAttr(strPriceCode, "1673", strFeature, "-", PriceBookID)

                ' The rectangle price is (UIcharge1 * UI² + UIcharge2 * UI + Adjustment) times the
                ' factor, with Factor2_0 used for 2.0 units. With UI 79, charges 0.01 and 2,
                ' Adjustment 50 and factor 1.2, the result is (62.41 + 158 + 50) * 1.2 ≈ 324.49.
                If IsForgent2_0 Then
                    BasePrice = (UIcharge1 * testExtLengthNonExp0 + UIcharge2 * UnitedInches + Adjustment) * Factor2_0
                Else
                    BasePrice = (UIcharge1 * testExtLengthNonExp0 + UIcharge2 * UnitedInches + Adjustment) * Factor
                End If

                ' The direct-set multipliers are exclusive. A double-hung direct set takes
                ' DSFactor2_0 whether or not it is a 2.0 unit, and a casement/awning direct set
                ' takes DSFactor only when it is not also flagged as a double-hung direct set.
                If IsForgentDoubleHungDirectSet Then
                    BasePrice *= DSFactor2_0
                ElseIf IsForgentCasementAwningDirectSet Then
                    BasePrice *= DSFactor
                End If

                ' The all-glass factor applies only to the "Glastra" model and skips any unit
                ' flagged double-hung or either slider type.
                If Not (IsDoubleHung Or IsForgentSlidingWindow Or IsForgentTripleSlidingWindow) AndAlso AssyTypeQst = "Glastra" Then
                    BasePrice *= AllGlassFactor
                End If

                ' The special double-hung multiplier takes precedence over the general oversize
                ' multiplier, so a unit never gets both. Triple sliders never take the general
                ' multiplier and get the additive charge below instead. IsRectangle is always true
                ' inside this block.
                If IsSpecialOversizedDH And IsRectangle Then
                    BasePrice *= oWindow.LookupPricingAttr("SpecialOversizedDH", "1673", "-", "-", PriceBookID)
                ElseIf IsOversized And IsRectangle And Not IsForgentTripleSlidingWindow Then
                    BasePrice *= oWindow.LookupPricingAttr("Oversized", "1673", "-", "-", PriceBookID)
                End If

                ' And binds before Or here, so a triple slider qualifies when it is wider than 108
                ' or taller than 60. The OversizedTSL value is added to the price rather than
                ' multiplied, and a unit 110 by 40 qualifies on width alone.
                If IsForgentTripleSlidingWindow AndAlso (oLooseUnitHeight.Width > 108 Or oLooseUnitHeight.Height > 60 And IsRectangle) Then
                    BasePrice += oWindow.LookupPricingAttr("OversizedTSL", "1673", "-", "-", PriceBookID)
                End If

                ' Each family has its own limits on the raw, unpadded sizes, and any single match
                ' sets the flag. A double-hung 23 by 35 qualifies, while 23.5 by 35 does not.
                ' Direct sets use the smallest limit, 18 by 18, and sliders allow up to 36 wide.
                IsMinimumSize = False
                If IsCasement And ForgentHinging <> "S" AndAlso StdWidth <= 23 AndAlso StdHeight <= 23 Then
                    IsMinimumSize = True
                End If
                If IsDoubleHung AndAlso StdWidth <= 23 AndAlso StdHeight <= 35 Then
                    IsMinimumSize = True
                End If
                If IsSplitJamb2_0AndTransom AndAlso StdWidth <= 23 AndAlso StdHeight <= 49 Then
                    IsMinimumSize = True
                End If
                If (IsCasementAwningPicture Or IsCasement And ForgentHinging = "S") AndAlso StdWidth <= 23 AndAlso StdHeight <= 23 Then
                    IsMinimumSize = True
                End If
                If IsForgentCasementAwningDirectSet AndAlso StdWidth <= 18 AndAlso StdHeight <= 18 Then
                    IsMinimumSize = True
                End If
                If IsAwning And ForgentHinging <> "S" AndAlso StdWidth <= 23 AndAlso StdHeight <= 23 Then
                    IsMinimumSize = True
                End If
                If IsAwning And ForgentHinging = "S" AndAlso StdWidth <= 23 AndAlso StdHeight <= 23 Then
                    IsMinimumSize = True
                End If
                If IsDoubleHungStudio AndAlso StdWidth <= 23 AndAlso StdHeight <= 25 Then
                    IsMinimumSize = True
                End If
                If IsForgentDoubleHungDirectSet AndAlso StdWidth <= 18 AndAlso StdHeight <= 18 Then
                    IsMinimumSize = True
                End If
                If IsForgentSlidingWindow AndAlso StdWidth <= 36 AndAlso StdHeight <= 23 Then
                    IsMinimumSize = True
                End If

                ' The minimum-size charge is a proportion of the price after every factor and the
                ' triple-slider addition, so with MINSIZEADDR 0.1 a price of 300 becomes 330.
                If IsMinimumSize Then
                    BasePrice += BasePrice * oWindow.LookupPricingAttr("MINSIZEADDR", "1673", "-", "-", PriceBookID)
                End If
            End If

            ' Shapes are priced from table "1676" by component rather than by tier. Only the two
            ' direct-set families get a shape code here. Each shape test overwrites the previous
            ' one, so if several flags held, the last matching test in this list would win.
            If Not IsRectangle Then
                If IsForgentDoubleHungDirectSet Or IsForgentCasementAwningDirectSet Then
                    If IsSegmentNoLegs Then strPriceCode = "SegNoLeg"
                    If IsSegmentWithLegs Then strPriceCode = "SegLeg"
                    If IsQuarterEyebrowLegs Then strPriceCode = "QtrSegLeg"
                    If IsQuarterEyebrowNoLegs Then strPriceCode = "QtrSegNoLeg"
                    If IsHalfRoundNoLegs Then strPriceCode = "HCNoLeg"
                    If IsHalfRoundLegs Then strPriceCode = "HCLeg"
                    If IsQuarterRoundLegs Then strPriceCode = "QCLeg"
                    If IsQuarterRoundNoLegs Then strPriceCode = "QCNoLeg"
                    If IsPentoid Then strPriceCode = "Pent"
                    If IsTrapezoid Then strPriceCode = "Trap"
                    If IsRightTriangle Then strPriceCode = "RTri"
                    If IsIsoscelesTriangle Then strPriceCode = "ITri"
                    If IsClippedCorner Then strPriceCode = "CC"
                    If IsDoubleClippedCorner Then strPriceCode = "DCC"
                    If IsOctagon Then strPriceCode = "Oct"
                    If IsFullCircleOval Then strPriceCode = "FCO"
                End If

                ' ColorCost is a rate, later multiplied by the scrap-adjusted perimeter. It starts
                ' from the base colour and is overridden by the film options, each later match
                ' replacing the earlier one. A Sahara base with Bronze exterior and interior goes
                ' from Sand to SndExtFilm and ends on SndExtIntFilm. Other base colours leave it
                ' at 0.
                If IsForgentCasementAwningDirectSet Then
                    If BaseColorAnsq = "Cloud" Then
                        ColorCost = oWindow.LookupPricingAttr("CsmtWhtGlastra", "1676", "-", "-", PriceBookID)
                    End If
                    If BaseColorAnsq = "Sahara" Then
                        ColorCost = oWindow.LookupPricingAttr("CsmtSndGlastra", "1676", "-", "-", PriceBookID)
                    End If
                    If BaseColorAnsq = "Cloud" And (FrameColorExtQuestion = "Bronze" Or FrameColorExtQuestion = "Midnight") Then
                        ColorCost = oWindow.LookupPricingAttr("CsmtWhtExtFilm", "1676", "-", "-", PriceBookID)
                    End If
                    If BaseColorAnsq = "Sahara" And (FrameColorExtQuestion = "Bronze" Or FrameColorExtQuestion = "Midnight") Then
                        ColorCost = oWindow.LookupPricingAttr("CsmtSndExtFilm", "1676", "-", "-", PriceBookID)
                    End If
                    If BaseColorAnsq = "Sahara" And (FrameColorExtQuestion = "Midnight" And FrameColorIntQuestion = "Midnight" Or FrameColorExtQuestion = "Bronze" And FrameColorIntQuestion = "Bronze") Then
                        ColorCost = oWindow.LookupPricingAttr("CsmtSndExtIntFilm", "1676", "-", "-", PriceBookID)
                    End If
                End If

                ' Double-hung direct sets follow the same override order with the DH rows. A Cloud
                ' base with a Midnight exterior ends on DHWhtExtFilm, because the combined
                ' exterior-and-interior row is checked only for Sahara.
                If IsForgentDoubleHungDirectSet Then
                    If BaseColorAnsq = "Cloud" Then
                        ColorCost = oWindow.LookupPricingAttr("DHWhtGlastra", "1676", "-", "-", PriceBookID)
                    End If
                    If BaseColorAnsq = "Sahara" Then
                        ColorCost = oWindow.LookupPricingAttr("DHSndGlastra", "1676", "-", "-", PriceBookID)
                    End If
                    If BaseColorAnsq = "Cloud" And (FrameColorExtQuestion = "Bronze" Or FrameColorExtQuestion = "Midnight") Then
                        ColorCost = oWindow.LookupPricingAttr("DHWhtExtFilm", "1676", "-", "-", PriceBookID)
                    End If
                    If BaseColorAnsq = "Sahara" And (FrameColorExtQuestion = "Bronze" Or FrameColorExtQuestion = "Midnight") Then
                        ColorCost = oWindow.LookupPricingAttr("DHSndExtFilm", "1676", "-", "-", PriceBookID)
                    End If
                    If BaseColorAnsq = "Sahara" And (FrameColorExtQuestion = "Midnight" And FrameColorIntQuestion = "Midnight" Or FrameColorExtQuestion = "Bronze" And FrameColorIntQuestion = "Bronze") Then
                        ColorCost = oWindow.LookupPricingAttr("DHSndExtIntFilm", "1676", "-", "-", PriceBookID)
                    End If
                End If

                ' GrossPerimeter is scaled in place by the scrap factor, so from here on it holds
                ' the scrap-adjusted perimeter. A perimeter of 13.17 with a scrap factor of 1.1
                ' gives about 14.49, which the colour rate then multiplies.
                GrossPerimeter *= oWindow.LookupPricingAttr("ScrapFactor", "1676", "-", "-", PriceBookID)
                ColorCost = GrossPerimeter * ColorCost

                ' Wood-clad shapes add straight jamb cost for every shape, and radius jamb cost
                ' only for the segment, eyebrow, round and circle/oval shapes. Both costs apply
                ' the scrap factor and pick their row by the "A" or "B" depth code.
                If AssyTypeQst = "Glastra/Wood" Then
                    If IsSegmentWithLegs Or IsSegmentNoLegs Or IsQuarterEyebrowLegs Or IsQuarterEyebrowNoLegs Or IsHalfRoundLegs Or IsHalfRoundNoLegs Or IsQuarterRoundLegs Or IsQuarterRoundNoLegs Or IsFullCircleOval Then
                        RadiusJambCost = RadiusJambLength * oWindow.LookupPricingAttr("ScrapFactor", "1676", "-", "-", PriceBookID) * oWindow.LookupPricingAttr("RadWoodExtJmb", "1676", JambDepthCode, "-", PriceBookID)
                    End If
                    StraightJambCost = StraightJambLength * oWindow.LookupPricingAttr("ScrapFactor", "1676", "-", "-", PriceBookID) * oWindow.LookupPricingAttr("StrgtWoodExtJmb", "1676", JambDepthCode, "-", PriceBookID)
                End If

                ' Glazing bead applies only to all-Glastra shapes. A Sahara base with a Midnight
                ' or Bronze interior film replaces the sand bead with the film bead, while a Cloud
                ' base always takes the white bead.
                If AssyTypeQst = "Glastra" AndAlso BaseColorAnsq = "Cloud" Then
                    GlazingBeadCost = GlazingBeadLength * oWindow.LookupPricingAttr("ScrapFactor", "1676", "-", "-", PriceBookID) * oWindow.LookupPricingAttr("GlzBdWhite", "1676", "-", "-", PriceBookID)
                End If
                If AssyTypeQst = "Glastra" AndAlso BaseColorAnsq = "Sahara" Then
                    GlazingBeadCost = GlazingBeadLength * oWindow.LookupPricingAttr("ScrapFactor", "1676", "-", "-", PriceBookID) * oWindow.LookupPricingAttr("GlzBdSand", "1676", "-", "-", PriceBookID)
                End If
                If AssyTypeQst = "Glastra" AndAlso (BaseColorAnsq = "Sahara" And (FrameColorIntQuestion = "Midnight" Or FrameColorIntQuestion = "Bronze")) Then
                    GlazingBeadCost = GlazingBeadLength * oWindow.LookupPricingAttr("ScrapFactor", "1676", "-", "-", PriceBookID) * oWindow.LookupPricingAttr("GlzBdFilm", "1676", "-", "-", PriceBookID)
                End If

                ' Stops mirror the jambs: straight stops for every wood-clad shape and radius
                ' stops for the same arc shapes, with no depth code in the lookup.
                If AssyTypeQst = "Glastra/Wood" Then
                    If IsSegmentWithLegs Or IsSegmentNoLegs Or IsQuarterEyebrowLegs Or IsQuarterEyebrowNoLegs Or IsHalfRoundLegs Or IsHalfRoundNoLegs Or IsQuarterRoundLegs Or IsQuarterRoundNoLegs Or IsFullCircleOval Then
                        RadiusStopCost = RadiusStopLength * oWindow.LookupPricingAttr("ScrapFactor", "1676", "-", "-", PriceBookID) * oWindow.LookupPricingAttr("RadWoodStop", "1676", "-", "-", PriceBookID)
                    End If
                    StraightStopCost = StraightStopLength * oWindow.LookupPricingAttr("ScrapFactor", "1676", "-", "-", PriceBookID) * oWindow.LookupPricingAttr("StrgtWoodStop", "1676", "-", "-", PriceBookID)
                End If

                ' Labour is a flat amount per model and is not scaled by size.
                If AssyTypeQst = "Glastra/Wood" Then
                    LaborCost = oWindow.LookupPricingAttr("LaborWoodGlastra", "1676", "-", "-", PriceBookID)
                End If
                If AssyTypeQst = "Glastra" Then
                    LaborCost = oWindow.LookupPricingAttr("LaborAllGlastra", "1676", "-", "-", PriceBookID)
                End If

                ' The shape code keys the same three coefficient rows as the rectangle codes, but
                ' in table "1676".
                strFeature = "UIcharge1"
                UIcharge1 = oWindow.LookupPricingAttr(strPriceCode, "1676", strFeature, "-", PriceBookID)
                strFeature = "UIcharge2"
                UIcharge2 = oWindow.LookupPricingAttr(strPriceCode, "1676", strFeature, "-", PriceBookID)
                strFeature = "Adjustment"
                Adjustment = oWindow.LookupPricingAttr(strPriceCode, "1676", strFeature, "-", PriceBookID)

                ' Shapes use a quadratic in padded width with no factor, and the polygon shapes
                ' use LongSide instead. GrossWidth 36.5 with charges 0.02 and 3 and Adjustment 40
                ' gives 26.645 + 109.5 + 40 = 176.145 before the component costs are added.
                BasePrice = UIcharge1 * (GrossWidth * GrossWidth) + UIcharge2 * GrossWidth + Adjustment
                If IsOctagon Or IsTrapezoid Or IsRightTriangle Or IsIsoscelesTriangle Or IsPentoid Or IsClippedCorner Or IsDoubleClippedCorner Then
                    BasePrice = UIcharge1 * (LongSide * LongSide) + UIcharge2 * LongSide + Adjustment
                End If
                BasePrice = BasePrice + ColorCost + GlazingBeadCost + StraightJambCost + RadiusJambCost + StraightStopCost + RadiusStopCost + LaborCost
            End If

            ' The loose-part multipliers scale the rectangle or shape result alike, and a loose
            ' frame takes the FrameOnly row.
            If IsLooseFrame Then
                BasePrice *= oWindow.LookupPricingAttr("FrameOnly", "1673", "-", "-", PriceBookID)
            End If

            ' The loose sash row is chosen by product and by the IsSU flags through the third
            ' argument: "DHSingle" for a top or bottom double-hung sash, "DH" for all, "SLSingle"
            ' and "SL" for sliders, and "SS" for pictures and studios. These are separate Ifs, so
            ' a unit matching two tests is multiplied twice.
            If IsLooseSash Then
                If IsCasement Or IsAwning Then
                    BasePrice *= oWindow.LookupPricingAttr("SashOnly", "1673", "-", "-", PriceBookID)
                End If
                If IsDoubleHung And (IsSUTop Or IsSUBottom) Then
                    BasePrice *= oWindow.LookupPricingAttr("SashOnly", "1673", "DHSingle", "-", PriceBookID)
                End If
                If IsDoubleHung And IsSUAll Then
                    BasePrice *= oWindow.LookupPricingAttr("SashOnly", "1673", "DH", "-", PriceBookID)
                End If
                If (IsForgentSlidingWindow Or IsForgentTripleSlidingWindow) And (IsSULeft Or IsSURight Or IsSUCenter) Then
                    BasePrice *= oWindow.LookupPricingAttr("SashOnly", "1673", "SLSingle", "-", PriceBookID)
                End If
                If (IsForgentSlidingWindow Or IsForgentTripleSlidingWindow) And (IsSUAll Or IsSULeftandRight) Then
                    BasePrice *= oWindow.LookupPricingAttr("SashOnly", "1673", "SL", "-", PriceBookID)
                End If
                If IsCasementAwningPicture Or IsDoubleHungStudio Then
                    BasePrice *= oWindow.LookupPricingAttr("SashOnly", "1673", "SS", "-", PriceBookID)
                End If
            End If
        End If

        ' Zero becomes 999998 for both strReturn values, after the loose-part multipliers, so a
        ' zero from any factor or lookup surfaces as 999998.
        If BasePrice = 0 Then
            BasePrice = 999998
        End If

        ' On the impact path, loose frames, sashes and screens carry no surcharge and return 0 at
        ' once, skipping rounding.
        If strReturn = "spdImpact" Then
            If IsLooseFrame Or IsLooseSash Or IsLooseScreen Then
                Return 0
            End If

            ' BasePrice is replaced by the value of the ReturnForgentBasePriceByFormula rule,
            ' while the value this path returns is ImpactPrice.
            BasePrice = CustomValue("ReturnForgentBasePriceByFormula", ocommon, oLooseUnitHeight)

            ' Only the four Zone 3 and Zone 4 Missile D answers, rated or not, qualify, and doors
            ' and door transoms are excluded. Any other answer leaves ImpactPrice at 0.
            If (StarterQst = "Impact Missile D - Zone 4" Or StarterQst = "Impact Missile D - Zone 4 - Not Rated" Or StarterQst = "Impact Missile D - Zone 3" Or StarterQst = "Impact Missile D - Zone 3 - Not Rated") And Not (IsSlidingDoor Or IsSlidingDoorTransom Or IsExteriorDoor Or IsSwingingDoorTransom) Then
                ' The zone code picks the ImpactAdd row by its number, and shapes read the "Shape"
                ' variant through the third argument. Codes outside these five leave ImpactPrice
                ' at 0 with no sentinel.
                If AutoTransImpactCode = "FORGENT-IP10" Then
                    If IsRectangle Then
                        ImpactPrice = ocommon.LookupPricingAttr("ImpactAdd10", "1697", "-", "-", PriceBookID)
                    Else
                        ImpactPrice = ocommon.LookupPricingAttr("ImpactAdd10", "1697", "Shape", "-", PriceBookID)
                    End If
                End If
                If AutoTransImpactCode = "FORGENT-IP15" Then
                    If IsRectangle Then
                        ImpactPrice = ocommon.LookupPricingAttr("ImpactAdd15", "1697", "-", "-", PriceBookID)
                    Else
                        ImpactPrice = ocommon.LookupPricingAttr("ImpactAdd15", "1697", "Shape", "-", PriceBookID)
                    End If
                End If
                If AutoTransImpactCode = "FORGENT-IP20" Then
                    If IsRectangle Then
                        ImpactPrice = ocommon.LookupPricingAttr("ImpactAdd20", "1697", "-", "-", PriceBookID)
                    Else
                        ImpactPrice = ocommon.LookupPricingAttr("ImpactAdd20", "1697", "Shape", "-", PriceBookID)
                    End If
                End If
                If AutoTransImpactCode = "FORGENT-IP25" Then
                    If IsRectangle Then
                        ImpactPrice = ocommon.LookupPricingAttr("ImpactAdd25", "1697", "-", "-", PriceBookID)
                    Else
                        ImpactPrice = ocommon.LookupPricingAttr("ImpactAdd25", "1697", "Shape", "-", PriceBookID)
                    End If
                End If
                If AutoTransImpactCode = "FORGENT-IP30" Then
                    If IsRectangle Then
                        ImpactPrice = ocommon.LookupPricingAttr("ImpactAdd30", "1697", "-", "-", PriceBookID)
                    Else
                        ImpactPrice = ocommon.LookupPricingAttr("ImpactAdd30", "1697", "Shape", "-", PriceBookID)
                    End If
                End If
                ' A zone code that carries a charge but whose lookup gives no price ends as 999998.
                If ImpactPrice = 0 AndAlso (AutoTransImpactCode = "FORGENT-IP10" Or AutoTransImpactCode = "FORGENT-IP15" Or AutoTransImpactCode = "FORGENT-IP20" Or AutoTransImpactCode = "FORGENT-IP25" Or AutoTransImpactCode = "FORGENT-IP30") Then
                    ImpactPrice = 999998
                End If
            End If
        End If

        ' All-Glastra units that are Forgent casements, awnings or pictures, casement/awning
        ' direct sets, or 2.0 units get GFGRFLR, read through ocommon, added to BasePrice. This
        ' runs after the sentinel check, so a 999998 price is raised too. It runs for both
        ' strReturn values, but only sPrice returns BasePrice.
        If ((IsForgent AndAlso (IsCasement Or IsAwning Or IsCasementAwningPicture)) Or IsForgentCasementAwningDirectSet Or IsForgent2_0) AndAlso AssyTypeQst = "Glastra" Then
            BasePrice += ocommon.LookupPricingAttr("GFGRFLR", "1673", "-", "-", PriceBookID)
        End If

        ' Both results are rounded with MathHelpers.Round in the Nearest direction with argument 1
        ' just before returning, so all the cost arithmetic above runs unrounded.
        BasePrice = MathHelpers.Round(BasePrice, 1, RoundDirection.Nearest)
        ImpactPrice = MathHelpers.Round(ImpactPrice, 1, RoundDirection.Nearest)

        ' Any strReturn other than these two values falls through the Select, and the function
        ' then returns Single's default of 0.
        Select Case strReturn
            Case "sPrice"
                Return BasePrice
            Case "spdImpact"
                Return ImpactPrice
        End Select
    End Function

End Class
