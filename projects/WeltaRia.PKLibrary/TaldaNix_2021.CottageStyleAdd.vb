' Prices cottage-style double-hung options for a window and returns each amount as a Single
' add-on. Every function reads the price book ID from the window's library object, classification
' flags from the CC_ helpers, question back-end values, and sash sizes or box sizes computed by
' CustomValue. It then chooses a pricing table and an attribute, and looks the price up through
' DataAccess or the window itself. The functions share no state and need no call order. Each one
' re-reads everything it needs from the window it is given.
Imports System.Math
Imports TormeVex
Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary


#Region " Extra Pricing "
    ''' <summary>
    ''' Returns zero for any loose component order, and for a Traditional custom-height unit whose
    ''' top or bottom sash is taller than 42. Otherwise it picks one of three lookups: the non-vinyl
    ''' table, the pocket non-vinyl table, or the vinyl sash-split attribute. A fixed ("Forgent")
    ''' unit overrides all of these.
    ''' </summary>
    Private Function CottageStyleAdd(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        '---(Start) Notes Section

        'If object is not set to an intance then check if [dimension] object is nothing


        'Variable Declarations and Initial Setup
        Dim CustomSizeUnit As Boolean
        Dim CustomHeightUnit As Boolean
        Dim ReturnValue As Single = 0.0
        Dim PriceBookID As Integer
        Dim IsLooseCombination As Boolean
        Dim IsLooseCombinationJambliner As Boolean
        Dim IsLooseGlass As Boolean
        Dim IsLooseGrille As Boolean
        Dim IsLooseScreen As Boolean
        Dim IsFixed As Boolean
        Dim IsPocket As Boolean
        Dim iExtraPrice As Single = 0.0
        Dim IsVinyl As Boolean
        Dim IsTopSweep As Boolean
        Dim IsBottomSweep As Boolean
        Dim CallHeight As String
        Dim Model As String
        Dim Pricelk As String
        Dim SashSplit As Object
        Dim NextLargestBSHeight As Single
        ' The 9999999 sentinels stay in place when a sash subunit is missing. They then count as
        ' over 42 and as unequal to 36 or 24. For example, with only one sash on a Traditional
        ' custom-height unit, BottomSashHeight stays 9999999 and the function returns 0.
        Dim TopSashWidth As Single = 9999999
        Dim TopSashHeight As Single = 9999999
        Dim BottomSashWidth As Single = 9999999
        Dim BottomSashHeight As Single = 9999999
        Dim subunitList As WindowList
        'Get variables
        PriceBookID = Me.GetPriceBookID(oWindow.LibraryObject)
        '---(End)

        '---(Start) Classification Booleans
        'Dimenstion Object Variable
        CustomSizeUnit = CC_IsCustomSizeUnit(oWindow)
        CustomHeightUnit = CC_IsCustomHeightUnit(oWindow)
        IsVinyl = CC_IsVinyl(oWindow)
        IsPocket = CC_IsPocketWindow(oWindow)
        ''Classification Booleans
        IsLooseGlass = CC_IsLooseGlass(oWindow)
        IsLooseScreen = CC_IsLooseScreen(oWindow)
        IsLooseGrille = CC_IsLooseGrille(oWindow)
        IsLooseCombination = CC_IsLooseCombination(oWindow)
        IsLooseCombinationJambliner = CC_IsLooseJambliner(oWindow)
        IsTopSweep = CC_IsSUTop(oWindow)
        IsBottomSweep = CC_IsSUBottom(oWindow)
        IsFixed = CC_IsForgent(oWindow)
        ''Get Variables
        NextLargestBSHeight = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", oCommon, oWindow)
        ''---(End)

        '---End Notes Section

        Model = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        Pricelk = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")
        CallHeight = ""
        ' Call Height may be absent or unanswered. CallHeight then stays empty, which passes the
        ' "not 24/36" test below.
        If Not (oWindow.Dimensions.Item("Call Height") Is Nothing) Then
            If Not (oWindow.Dimensions.Item("Call Height").CurrentAnswer Is Nothing) Then
                CallHeight = oWindow.Dimensions.Item("Call Height").CurrentAnswer.DisplayName
            End If
        End If
        ' Sash Split is read with no Nothing check, so the dimension and its current answer must
        ' exist. SashSplit is an Object, so the later string comparisons and Contains are
        ' late-bound.
        SashSplit = oWindow.Dimensions.Item("Sash Split").CurrentAnswer.ToString
        ' Index 0 of the sash list is taken as the top sash and index 1 as the bottom sash, so the
        ' list order decides which size lands where.
        subunitList = oWindow.SubUnits.GetByType(SubUnitTypes.Sash)
        '---Pricing---
        'Top sash check
        If subunitList.Count > 0 Then
            TopSashWidth = subunitList.Item(0).Width
            TopSashHeight = subunitList.Item(0).Height
        End If
        'Bottom sash check
        If subunitList.Count > 1 Then
            BottomSashWidth = subunitList.Item(1).Width
            BottomSashHeight = subunitList.Item(1).Height
        End If
        ' Any loose screen, glass, grille, combination or jambliner order returns 0 before any
        ' table is read.
        If Not (IsLooseScreen Or IsLooseGlass Or IsLooseCombinationJambliner Or IsLooseGrille Or IsLooseCombination) Then
            If (((BottomSashHeight > 42) Or (TopSashHeight > 42)) And (Model = "Traditional") And (CustomHeightUnit = True)) Then
                Return ReturnValue
            End If
        Else
            Return ReturnValue
        End If
        ' The first branch needs all of these: not vinyl, call height not "24/36", sashes not
        ' exactly 36 bottom with 24 top, and no top-only or bottom-only selection. For example, a
        ' bottom 36 with top 24 fails the size test and falls through to the pocket check. A
        ' non-vinyl pocket window then gets the same table.
        If IsVinyl = False And CallHeight <> "24/36" And (BottomSashHeight <> 36 Or TopSashHeight <> 24) And IsTopSweep = False And IsBottomSweep = False Then
            iExtraPrice = DataAccess.LookupPricingAttr("DH Cottage Style Addon - non vinyl 2017", "0", Pricelk, "", PriceBookID)
        ElseIf IsPocket And Not IsVinyl Then
            'Adding Value to Cottage Style Addon when it is a pocket window
            iExtraPrice = DataAccess.LookupPricingAttr("DH Cottage Style Addon - non vinyl 2017", "0", Pricelk, "", PriceBookID)
        ElseIf IsVinyl = True Then
            Dim PricingAttribute As Object
            PricingAttribute = " "
            ' "Custom" maps to Custom, any split containing "Reverse" maps to Reverse, and
            ' everything else maps to Standard. That attribute keys the window's own lookup.
            If SashSplit = "Custom" Then
                PricingAttribute = "Custom"
            Else
                If SashSplit.Contains("Reverse") Then
                    PricingAttribute = "Reverse"
                Else
                    PricingAttribute = "Standard"
                End If
            End If


            iExtraPrice = oWindow.LookupPricingAttr(PricingAttribute, "188", "-", "-", PriceBookID)

        End If
        ' Runs after the branches, so a fixed unit's price replaces whatever was set above,
        ' including a vinyl price.
        If IsFixed Then
            iExtraPrice = oWindow.LookupPricingAttr("Forgent", "188", "-", "-", PriceBookID)
        End If
        ReturnValue = iExtraPrice

        '------Return-----------
        Return ReturnValue

    End Function

    ''' <summary>
    ''' Charges the top and bottom sashes separately for a non-standard height. Each qualifying sash
    ''' adds half of the non-standard height sash table price for the window's series, and the two
    ''' halves are summed. Vinyl units and oversized sashes add nothing.
    ''' </summary>
    Private Function CottageStyleNonStdSashAdd(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        '-----------------------
        ' Variable Declarations
        '------------------------------------
        ' Variable For Non-Standard Heights
        '------------------------------------
        Dim isCustomSizeUnit As Boolean
        Dim isCustomHeightUnit As Boolean
        Dim ReturnValue As Single = 0.0
        Dim NonStdHeightValue As Single = 0.0
        Dim PriceBookID As Integer
        Dim IsComplete As Boolean
        Dim IsLooseSash As Boolean
        Dim Glass As String
        Dim Model As String
        Dim Pricelk As String
        Dim SashSplit As Object
        Dim IsVinyl As Boolean
        Dim NextLargestBSHeight As Single
        Dim NextLargestTopGSHeight As Single
        Dim NextLargestTopGSWidth As Single
        Dim NextLargestBottomGSHeight As Single
        Dim NextLargestBottomGSWidth As Single
        Dim TopSashHeight As Single
        Dim TopSashWidth As Single
        Dim BottomSashHeight As Single
        Dim BottomSashWidth As Single
        Dim WinID As String = oWindow.SeriesID
        Dim PricingAttr1 As Object = " "
        Dim PricingAttr2 As Object = " "

        Dim IsSUAll As Boolean
        Dim IsSUTop As Boolean
        Dim IsSUBottom As Boolean
        Dim ExtraPriceB As Single = 0.0
        Dim ExtraPriceT As Single = 0.0
        Dim subunitList As WindowList

        Dim IsCottage As Boolean = False
        Dim IsCottageT As Boolean = False

        PriceBookID = Me.GetPriceBookID(oWindow.LibraryObject)
        isCustomSizeUnit = CC_IsCustomSizeUnit(oWindow)
        isCustomHeightUnit = CC_IsCustomHeightUnit(oWindow)
        IsVinyl = CC_IsVinyl(oWindow)
        IsComplete = CC_IsCompleteUnit(oWindow)
        IsLooseSash = CC_IsLooseSash(oWindow)
        IsSUAll = CC_IsSUAll(oWindow)
        IsSUTop = CC_IsSUTop(oWindow)
        IsSUBottom = CC_IsSUBottom(oWindow)

        '-----------------------------------------------
        ' Custom Functions Call that collects size data
        '-----------------------------------------------
        NextLargestBSHeight = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", oCommon, oWindow)
        NextLargestTopGSWidth = CSSharedFunctions.CustomValue("GetNextLargestTopGSWidth", oCommon, oWindow)
        NextLargestTopGSHeight = CSSharedFunctions.CustomValue("GetNextLargestTopGSHeight", oCommon, oWindow)
        NextLargestBottomGSWidth = CSSharedFunctions.CustomValue("GetNextLargestBottomGSWidth", oCommon, oWindow)
        NextLargestBottomGSHeight = CSSharedFunctions.CustomValue("GetNextLargestBottomGSHeight", oCommon, oWindow)
        Model = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        Pricelk = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")
        SashSplit = oWindow.Dimensions.Item("Sash Split").CurrentAnswer.ToString
        Glass = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True, "")

        '-----------------------------------------------------------
        ' Gets the Bare Sash size from the current answer in coding
        '-----------------------------------------------------------
        TopSashWidth = 9999999
        TopSashHeight = 9999999
        BottomSashWidth = 9999999
        BottomSashHeight = 9999999
        subunitList = oWindow.SubUnits.GetByType(SubUnitTypes.Sash)

        If subunitList.Count > 0 Then
            TopSashWidth = subunitList.Item(0).Width
            TopSashHeight = subunitList.Item(0).Height
        End If


        If subunitList.Count > 1 Then
            BottomSashWidth = subunitList.Item(1).Width
            BottomSashHeight = subunitList.Item(1).Height

        End If

        ' A sash wider than 40 or taller than 42 is marked Oversized and skips its half of the
        ' charge.
        If TopSashWidth > 40 Or TopSashHeight > 42 Then PricingAttr1 = "Oversized"
        If BottomSashWidth > 40 Or BottomSashHeight > 42 Then PricingAttr2 = "Oversized"


        '-----------------------------------------------
        ' Non Standard Price Loop
        '-----------------------------------------------
        If (PricingAttr1 <> "Oversized") And ((IsSUTop Or IsSUAll) And IsLooseSash Or IsComplete) Then
            If (Not IsVinyl) Then
                '-------------------------------------------------------------------------------
                'Grab multiplier for needed pricing
                '-------------------------------------------------------------------------------
                If Abs(NextLargestTopGSHeight - TopSashHeight) > 0.015625 Then IsCottage = True
                '-------------------------------------------------------------------------------

                If IsSUTop Then
                    IsCottageT = False
                ElseIf IsSUBottom Then
                    IsCottage = False
                End If

                If IsCottage = True Then
                    '--------------------------------------------------------------------------
                    'Force the nearest add to the cottage to pick up correct mutiplier.
                    '--------------------------------------------------------------------------
                    NonStdHeightValue = SharedLibrary.MathHelpers.Round(TopSashHeight, 0.015625, GeneralMath.RoundDirection.Up)
                    Select Case NonStdHeightValue
                        Case "14", "16", "20", "22", "24", "26", "28", "30", "32", "34", "36", "40", "42"
                            IsCottage = False
                    End Select
                    '--------------------------------------------------------------------------
                End If
                If IsCottage = True Then
                    ' Any glass other than single glazed or the open-for-single-glazed option uses
                    ' the INS table. Both tables are halved, so two charged sashes together add
                    ' one full table price.
                    If Glass <> "Single Glazed" And Not (Glass = "No Glass - Open for Single Glazed") Then
                        ExtraPriceB = DataAccess.LookupPricingAttr("Non-std Height DH Sash INS 2017", "0", WinID, "", PriceBookID)
                        ExtraPriceB = ExtraPriceB / 2
                    Else
                        ExtraPriceB = DataAccess.LookupPricingAttr("Non-std Height DH Sash SGL 2017", "0", WinID, "", PriceBookID)
                        ExtraPriceB = ExtraPriceB / 2
                    End If
                End If
            End If
        End If


        ' Mirrors the top-sash block using the bottom sash sizes and the bottom glass-size height.
        ' It has no selection override like the one in the top block.
        If PricingAttr2 <> "Oversized" And ((IsSUBottom Or IsSUAll) And IsLooseSash Or IsComplete) Then
            If (Not IsVinyl) Then
                '-------------------------------------------------------------------------------
                'Grab multiplier for needed pricing
                '-------------------------------------------------------------------------------
                If Abs(NextLargestBottomGSHeight - BottomSashHeight) > 0.015625 Then IsCottageT = True
                '-------------------------------------------------------------------------------

                If IsCottageT = True Then
                    '--------------------------------------------------------------------------
                    'Force the nearest add to the cottage to pick up correct mutiplier.
                    '--------------------------------------------------------------------------
                    NonStdHeightValue = SharedLibrary.MathHelpers.Round(BottomSashHeight, 0.015625, GeneralMath.RoundDirection.Up)
                    Select Case NonStdHeightValue
                        Case "14", "16", "20", "22", "24", "26", "28", "30", "32", "34", "36", "40", "42"
                            IsCottageT = False
                    End Select
                    '--------------------------------------------------------------------------
                End If
                If IsCottageT = True Then
                    If Glass <> "Single Glazed" And Not (Glass = "No Glass - Open for Single Glazed") Then
                        ExtraPriceT = DataAccess.LookupPricingAttr("Non-std Height DH Sash INS 2017", "0", WinID, "", PriceBookID)
                        ExtraPriceT = ExtraPriceT / 2
                    Else
                        ExtraPriceT = DataAccess.LookupPricingAttr("Non-std Height DH Sash SGL 2017", "0", WinID, "", PriceBookID)
                        ExtraPriceT = ExtraPriceT / 2
                    End If
                End If
            End If
        End If

        '-----------------------------------------------
        ' Return Value
        '-----------------------------------------------
        ReturnValue = ExtraPriceB + ExtraPriceT
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Builds the base price of a cottage unit. Standard sizes use the double-hung formula price,
    ''' plus a Sterling dimension add. Oversized units, or any formula result above 999990, are
    ''' repriced from the oversized base, per-foot and square-foot tables, except for XL Sterling.
    ''' </summary>
    Private Function CottageUnitBasePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        '-----------------------
        ' Variable Declarations
        '-----------------------
        Dim CustomSizeUnit As Boolean
        Dim CustomHeightUnit As Boolean
        Dim ReturnValue As Single = 0.0
        Dim PriceBookID As Integer
        Dim IsVinyl As Boolean
        Dim Model As String
        Dim Glass As String
        Dim BoxSizeSqFt As Single
        Dim BoxSizePerFt As Single
        Dim Pricelk As String

#Region "'--------- Notes Section---------------"

        '---(Start) Variables (Pricing & Returns) 
        '' Pricing and Return Variables
        Dim result As WeltaRia.Data.PricingReturnCodes

        ''---(End)

        '---(Start) Other Variables
        ''String Variables

        Dim WindowStyle As String
        Dim iReturnValue As Single = 0.0
        Dim PriceEng1 As Single
        Dim PriceEng2 As Single
        Dim PriceEng3 As Single
        Dim PriceEngAdd As Single
        Dim Seriesname As String
        Dim WinSeriesID As String
        ''---(End)

#End Region


        PriceBookID = Me.GetPriceBookID(oWindow.LibraryObject)
        CustomSizeUnit = CC_IsCustomSizeUnit(oWindow)
        CustomHeightUnit = CC_IsCustomHeightUnit(oWindow)
        IsVinyl = CC_IsVinyl(oWindow)

        WindowStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
        Glass = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", False, "")
        Pricelk = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")
        Model = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        Seriesname = oWindow.SeriesName
        WinSeriesID = oWindow.SeriesID

        ''------- USED FOR NC SIZING
        BoxSizeSqFt = CSSharedFunctions.CustomValue("CalculateBoxSizeSqFt", oCommon, oWindow)
        BoxSizePerFt = CSSharedFunctions.CustomValue("CalculateBoxSizePerFt", oCommon, oWindow)

        If WindowStyle <> "Oversized" Then
            '' For Traditional DH Base Total
            iReturnValue = CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)

            If Model = "Sterling" Or Model = "EP Sterling" Then
                ' Looks up the Sterling add by the window's overall width and height in a
                ' dimension table, unlike the attribute lookups elsewhere.
                PriceEngAdd = DataAccess.LookupPricingDim("SterlingDHAdd 2017", "0", oWindow.Width, oWindow.Height, result, PriceBookID)
            End If
        End If

        ' A formula result above 999990 also switches to oversized pricing. XL Sterling always
        ' keeps the formula result, even when it is above 999990.
        If (iReturnValue > 999990 Or WindowStyle = "Oversized") And Model <> "XL Sterling" Then
            'Price the Oversized Engineered Products, Pricing Only Changes if glass is worked with 'SGL 2017' Glass
            Dim attributecheck As Object
            attributecheck = " "
            ' Single glazed uses the SGL square-foot table, and every other glass uses the INS
            ' table.
            If Glass = "Single Glazed" Then attributecheck = "SGL" Else attributecheck = "HK"

            PriceEng1 = DataAccess.LookupPricingAttr("DH-SH-SL Oversized Base Charge 2017", "0", WinSeriesID, "", PriceBookID)
            PriceEng2 = DataAccess.LookupPricingAttr("DH-SH-SL-TSL Oversized PF Charge 2017", "0", WinSeriesID, "", PriceBookID)
            ' The per-foot rate is scaled by the box perimeter size, and the square-foot rate by
            ' the box area. For example, a rate of 5 over 12 feet gives 60.
            PriceEng2 = PriceEng2 * BoxSizePerFt
            If attributecheck = "HK" Then PriceEng3 = DataAccess.LookupPricingAttr("DH-SH-SL-TSL Oversized SF Charge INS 2017", "0", Pricelk, "", PriceBookID) : PriceEng3 = PriceEng3 * BoxSizeSqFt

            If attributecheck = "SGL" Then PriceEng3 = DataAccess.LookupPricingAttr("DH-SH-SL-TSL Oversized SF Charge SGL 2017", "0", Pricelk, "", PriceBookID) : PriceEng3 = PriceEng3 * BoxSizeSqFt

            If (Model = "Sterling" Or Model = "EP Sterling") Then

                Dim NC_BoxSizeTopSashG As Single
                Dim NC_BoxSizeTopSashG1 As Object
                NC_BoxSizeTopSashG = CSSharedFunctions.CustomValue("CalculateSquareFootBoxsizeTopSash", oCommon, oWindow)
                NC_BoxSizeTopSashG1 = " "
                ' Sterling top-sash box sizes are banded: up to 13.44 is A, up to 15.33 is B, and
                ' anything larger is C. For example, 14.0 gives B. This value replaces the earlier
                ' Sterling dimension add.
                If NC_BoxSizeTopSashG <= 13.44 Then
                    NC_BoxSizeTopSashG1 = "A"
                ElseIf NC_BoxSizeTopSashG <= 15.33 Then
                    NC_BoxSizeTopSashG1 = "B"
                Else
                    NC_BoxSizeTopSashG1 = "C"
                End If

                PriceEngAdd = oWindow.LookupPricingAttr(NC_BoxSizeTopSashG1, "149", "-", "-", PriceBookID)
            End If
            ' The oversized total replaces the formula price rather than adding to it. PriceEngAdd
            ' is still added afterward.
            iReturnValue = PriceEng1 + PriceEng2 + PriceEng3
        End If

        ReturnValue = iReturnValue + PriceEngAdd

        '''''''------ Return --------------
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Charges the non-standard screen price for non-vinyl custom-size units that are not
    ''' oversized. It applies when the height differs from the next largest bare-sash height, the
    ''' split is reversed, or the width differs. The width case does not count for Traditional or
    ''' Sterling units at 31.5 or 35.5 wide.
    ''' </summary>
    Private Function CottageStyleNonStdScreenAdd(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        '-----------------------
        ' Variable Declarations
        '-----------------------
        Dim isCustomSizeUnit As Boolean
        Dim isCustomHeightUnit As Boolean
        Dim ReturnValue As Single = 0.0
        Dim ExtraPrice As Single = 0.0
        Dim PriceBookID As Integer
        Dim Model As String
        Dim Pricelk As String
        Dim IsVinyl As Boolean
        Dim NextLargestBSHeight As Single
        Dim NextLargestBSWidth As Single

        Dim SeriesID As String
        Dim WindowStyle As String
        Dim SashSplit As Object
        Dim IsSashSplitReverse As Boolean = False

        'Get variables
        PriceBookID = Me.GetPriceBookID(oWindow.LibraryObject)
        isCustomSizeUnit = CC_IsCustomSizeUnit(oWindow)
        isCustomHeightUnit = CC_IsCustomHeightUnit(oWindow)
        IsVinyl = CC_IsVinyl(oWindow)

        '''''Price block constants
        SeriesID = oWindow.SeriesID
        NextLargestBSHeight = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", oCommon, oWindow)
        NextLargestBSWidth = CSSharedFunctions.CustomValue("GetNextLargestBSWidth", oCommon, oWindow)
        Model = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        SashSplit = oWindow.Dimensions.Item("Sash Split").CurrentAnswer.ToString
        WindowStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
        Pricelk = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")
        If Not (oWindow.Dimensions.Item("Sash Split") Is Nothing) Then
            SashSplit = oWindow.Dimensions.Item("Sash Split").CurrentAnswer.ToString
            ' A split starting with "Reverse" counts as reversed. A Custom split also counts when
            ' the first subunit is taller than the second, which requires at least two subunits.
            If SashSplit.StartsWith("Reverse") Then
                IsSashSplitReverse = True
            ElseIf (SashSplit.StartsWith("Custom")) Then
                If oWindow.SubUnits(0).Height > oWindow.SubUnits(1).Height Then
                    IsSashSplitReverse = True
                End If
            End If
        End If

        ' And binds tighter than Or inside the parentheses, so the width exemption applies only to
        ' the width test. AndAlso sits below And, so the size tests run only when the unit is
        ' custom-size, not vinyl and not oversized. For example, a Traditional unit 31.5 wide with
        ' a matching height and a standard split is not charged.
        If isCustomSizeUnit And Not IsVinyl And Not (WindowStyle = "Oversized") AndAlso (NextLargestBSHeight <> oWindow.Height Or IsSashSplitReverse Or NextLargestBSWidth <> oWindow.Width And Not ((Model = "Traditional" Or Model = "Sterling") And (oWindow.Width = 31.5 Or oWindow.Width = 35.5))) Then
            ' When CC_RunNewScreen is true, the add stays zero.
            If CC_RunNewScreen(oWindow) Then
                ExtraPrice = 0.0
            Else
                ExtraPrice = DataAccess.LookupPricingAttr("Non-Std Screen - Window 2017", "0", Pricelk, "", PriceBookID)
            End If
        End If

        ReturnValue = ExtraPrice

        '-----------------------------------------------
        ' Return Value
        '-----------------------------------------------
        Return ReturnValue

    End Function

#End Region

End Class
