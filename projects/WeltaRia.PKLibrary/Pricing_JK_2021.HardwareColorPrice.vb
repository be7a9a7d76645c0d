' Computes the add-on price for a non-standard hardware or handle color on a window or door unit,
' looking every amount up in the price book of the unit's library object. The single private
' function first reads the unit's configuration answers and product-type flags. It then applies a
' sequence of pricing rules. For hung sashes, top and bottom lock prices are summed and multiplied
' by a lock count, while the later casement, series, inswing, tilt-turn and 4500-door rules
' replace the running price instead of adding to it. Because each later matching rule overwrites
' the earlier result, the order of the rule blocks decides which price wins when a unit matches
' several. Option Strict Off lets the product type held as Object be compared with strings by late
' binding.
Option Strict Off
Option Explicit On

Partial Public Class Pricing_JK_2021
	Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Returns the color add for oWindow, or zero when no rule yields a nonzero price; oCommon is
    ''' only passed on to the lock-count custom value.
    ''' </summary>
    Private Function HardwareColorPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single

        Dim bIsSashKit As Boolean
        Dim bIsDoubleHung As Boolean
        Dim bIsSingleHung As Boolean
        Dim bIsPocketWindow As Boolean
        Dim bIsFrenchCasement As Boolean
        Dim bIsAwning As Boolean
        Dim bIsVentCSAWGroup As Boolean
        Dim bIsVentCSGroup As Boolean
        Dim bIsInswingCasement As Boolean
        Dim bIsInswingFrenchCasement As Boolean
        Dim bIsTiltTurn As Boolean
        Dim bIsAllStat As Boolean
        Dim bIs4500 As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsTiltSlideDoor As Boolean
        Dim bIsTripleSliding As Boolean
        Dim bIsQuadSliding As Boolean
        Dim bIsCompleteUnit As Boolean
        Dim bIsLooseSash As Boolean
        Dim bIsLooseScreen As Boolean
        Dim bIsComponentParts As Boolean
        Dim bIsSuAll As Boolean
        Dim bIsSuTop As Boolean
        Dim bIsSuBottom As Boolean
        Dim bIsSuLeft As Boolean
        Dim bIsSURight As Boolean
        Dim bIsSuLeftandRight As Boolean
        Dim bIsSuLeftCenter As Boolean
        Dim bIsSURightCenter As Boolean
        Dim iLocksQty As Integer

        Dim sHardwareColor As String
        Dim sHandleColor As String
        Dim sDoorHardware As String
        Dim sWindowHardware As String
        Dim oParentWindow As WeltaRia.Window
        Dim sCheckRailLocks As String
        Dim sAwningHardware As String


        Dim dPrice As Single = 0.0F
        Dim dTopPrice As Single = 0.0F
        Dim dBottomPrice As Single = 0.0F


        oParentWindow = oWindow
        Do While oParentWindow.ParentWindow IsNot Nothing
            oParentWindow = oParentWindow.ParentWindow
        Loop
        ' Every table lookup below is made against this price book, so units from different
        ' library objects are priced from their own books.
        Dim PartPriceBook As Integer = GetPriceBookID(oWindow.LibraryObject)

        ' Used as the first lookup key, together with "6", for the #916 lock price in both the top
        ' and the bottom block.
        Dim sSashLocks As String = "Yes"
        Dim sSeriesName As String = oWindow.SeriesName.ToString
        ' Kept as Object; the comparisons with "FrenchCasement" and "Awning" further down are
        ' resolved at run time under Option Strict Off.
        Dim sProductType As Object = oWindow.ProductType.ToString()
        ' The Model answer selects the lock and crank families (Sterling, Traditional, Royal,
        ' Magnum, #916, Crank Out) that the rules below test by exact string equality.
        Dim sSashHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        Dim sHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        sHardwareColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware Color", True, "")
        sHandleColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Handle Color", True, "")
        sDoorHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True, "")
        sWindowHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", True, "")
        sAwningHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Awning Multi-Point Hardware", True, "")
        sCheckRailLocks = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Amount of Check Rail Locks", True, "")
        Dim sUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")

        bIsSashKit = CSSharedFunctions.CC_IsSashKit(oWindow)
        bIsDoubleHung = CSSharedFunctions.CC_IsDoubleHung(oWindow)
        bIsSingleHung = CSSharedFunctions.CC_IsSingleHung(oWindow)
        bIsPocketWindow = CSSharedFunctions.CC_IsPocketWindow(oWindow)
        bIsFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(oWindow)
        bIsAwning = CSSharedFunctions.CC_IsAwning(oWindow)
        bIsVentCSAWGroup = CSSharedFunctions.CC_IsVentCSAWGroup(oWindow)
        bIsVentCSGroup = CSSharedFunctions.CC_IsVentCSGroup(oWindow)
        bIsInswingCasement = CSSharedFunctions.CC_IsInswingCasement(oWindow)
        bIsInswingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(oWindow)
        bIsTiltTurn = CSSharedFunctions.CC_IsTiltTurn(oWindow)
        bIsAllStat = CSSharedFunctions.CC_IsAllStat(oWindow)
        bIs4500 = CSSharedFunctions.CC_Is4500(oWindow)
        bIsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oWindow)
        bIsTiltSlideDoor = CSSharedFunctions.CC_IsTiltSlideDoor(oWindow)
        bIsTripleSliding = CSSharedFunctions.CC_IsTripleSliding(oWindow)
        bIsQuadSliding = CSSharedFunctions.CC_IsQuadSliding(oWindow)
        bIsCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oWindow)
        bIsLooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow)
        bIsLooseScreen = CSSharedFunctions.CC_IsLooseScreen(oWindow)
        bIsComponentParts = CSSharedFunctions.CC_IsComponentParts(oWindow)
        bIsSuAll = CSSharedFunctions.CC_IsSUAll(oWindow)
        bIsSuTop = CSSharedFunctions.CC_IsSUTop(oWindow)
        bIsSuBottom = CSSharedFunctions.CC_IsSUBottom(oWindow)
        bIsSuLeft = CSSharedFunctions.CC_IsSULeft(oWindow)
        bIsSURight = CSSharedFunctions.CC_IsSURight(oWindow)
        bIsSuLeftandRight = CSSharedFunctions.CC_IsSULeftandRight(oWindow)
        bIsSuLeftCenter = CSSharedFunctions.CC_IsSULeftCenter(oWindow)
        bIsSURightCenter = CSSharedFunctions.CC_IsSURightCenter(oWindow)

        ' Multiplies the summed top and bottom lock prices; the Traditional/Royal branches can
        ' reset it to 1.
        iLocksQty = CInt(CSSharedFunctions.CustomValue("ReturnNumberOfLocks", oCommon, oWindow))

        ' Everything up to the matching End If is skipped for a custom hardware color, a loose
        ' screen or an AllStat unit; the tilt-turn and 4500 rules after it still run.
        If Not sHardwareColor = "Custom Hardware Color" And Not bIsLooseScreen And Not bIsAllStat Then

            ' And binds tighter than Or, so a complete unit always enters, while a loose sash
            ' enters only when one of the five listed SU flags is set.
            If bIsCompleteUnit Or bIsLooseSash And (bIsSuAll Or bIsSuTop Or bIsSuLeft Or bIsSuLeftandRight Or bIsSuLeftCenter) Then

                If sSashHardware = "Sterling" Or sSashHardware = "EP Sterling" Or sSashHardware = "XL Sterling" Then

                    dTopPrice = DataAccess.LookupPricingAttr("Hardware - DH Sterling Top Lock Color Add 2017", "0", sHardwareColor, "", PartPriceBook)

                ElseIf sSashHardware = "Traditional" Or sSashHardware = "Royal" Or bIsPocketWindow Or sSashHardware = "Magnum" And (bIsDoubleHung Or bIsSingleHung Or bIsSashKit) Then

                    ' This branch is reached for Traditional, Royal or a pocket window on any unit
                    ' type, but for Magnum only on double hung, single hung or sash kits, since
                    ' And binds before Or in the ElseIf. Clay (Rustic), White and Beige get no top
                    ' lock add here.
                    If Not (sHardwareColor = "Clay (Rustic)" Or sHardwareColor = "White" Or sHardwareColor = "Beige") Then
                        dTopPrice = DataAccess.LookupPricingAttr("Hardware - DH-SL TRD-ROY Top Lock Color 2017", "0", sHardwareColor, "", PartPriceBook)
                    End If

                    ' The three standard colors are priced only on a unit narrower than 37.5 whose
                    ' Check Rail Locks answer is "2", and then as a single lock. For example,
                    ' width 36, answer "2" and White give one top lock price times 1. Setting
                    ' iLocksQty here also applies to the bottom lock in the multiplication below.
                    If oWindow.Width < 37.5 And sCheckRailLocks = "2" And (sHardwareColor = "Clay (Rustic)" Or sHardwareColor = "White" Or sHardwareColor = "Beige") Then
                        iLocksQty = 1
                        dTopPrice = DataAccess.LookupPricingAttr("Hardware - DH-SL TRD-ROY Top Lock Color 2017", "0", sHardwareColor, "", PartPriceBook)
                    End If

                ElseIf sSashHardware = "#916" Then

                    ' Only these four colors get a #916 lock add; any other color leaves the top
                    ' price at zero.
                    If sHardwareColor = "Antique Brass" Or sHardwareColor = "Bright Brass" Or sHardwareColor = "Rustic Umber" Or sHardwareColor = "Satin Nickel" Then
                        dTopPrice = DataAccess.LookupPricingAttr(sSashLocks, "6", "-", "-", PartPriceBook)
                    End If

                End If

            End If

            ' Same precedence as the top block, with the SU flags for the bottom position; a
            ' complete unit again always enters.
            If bIsCompleteUnit Or bIsLooseSash And (bIsSuAll Or bIsSuBottom Or bIsSURight Or bIsSuLeftandRight Or bIsSURightCenter) Then

                If sSashHardware = "Sterling" Or sSashHardware = "EP Sterling" Or sSashHardware = "XL Sterling" Then

                    dBottomPrice = DataAccess.LookupPricingAttr("Hardware - DH Sterling Bottom Lock Color Add 2017", "0", sHardwareColor, "", PartPriceBook)

                ElseIf sSashHardware = "Traditional" Or sSashHardware = "Royal" Or bIsPocketWindow Or sSashHardware = "Magnum" And (bIsDoubleHung Or bIsSingleHung Or bIsSashKit) Then

                    If Not (sHardwareColor = "Clay (Rustic)" Or sHardwareColor = "White" Or sHardwareColor = "Beige") Then
                        dBottomPrice = DataAccess.LookupPricingAttr("Hardware - DH-SL TRD-ROY Bottom Lock Color 2017", "0", sHardwareColor, "", PartPriceBook)
                    End If

                    ' Mirrors the top-lock rule and sets iLocksQty to 1 as well, so the lock count
                    ' does not depend on which of the two blocks matched.
                    If oWindow.Width < 37.5 And sCheckRailLocks = "2" And (sHardwareColor = "Clay (Rustic)" Or sHardwareColor = "White" Or sHardwareColor = "Beige") Then
                        iLocksQty = 1
                        dBottomPrice = DataAccess.LookupPricingAttr("Hardware - DH-SL TRD-ROY Bottom Lock Color 2017", "0", sHardwareColor, "", PartPriceBook)
                    End If

                ElseIf sSashHardware = "#916" Then

                    If sHardwareColor = "Antique Brass" Or sHardwareColor = "Bright Brass" Or sHardwareColor = "Rustic Umber" Or sHardwareColor = "Satin Nickel" Then
                        dBottomPrice = DataAccess.LookupPricingAttr(sSashLocks, "6", "-", "-", PartPriceBook)
                    End If

                End If

            End If

            ' Top and bottom are summed before the lock count: top 5, bottom 3 and a count of 2
            ' give (5 + 3) * 2 = 16. If both are zero, dPrice stays 0 whatever the count.
            If dTopPrice > 0 Or dBottomPrice > 0 Then
                dPrice = (dTopPrice + dBottomPrice) * iLocksQty
            End If

            ' Triple and quad sliders with a complete unit or the SU all flag double the lock
            ' result, so 16 becomes 32; a zero price stays zero.
            If (bIsTripleSliding Or bIsQuadSliding) And (bIsCompleteUnit Or bIsSuAll) Then
                dPrice = dPrice * 2
            End If

            ' From here on each matching rule assigns dPrice outright, discarding the lock-based
            ' price and any earlier rule's result, so the last matching rule in the sequence sets
            ' the price.
            If bIsFrenchCasement And (sSashHardware = "Crank Out" Or sSashHardware = "EP Crank Out") Then
                dPrice = (DataAccess.LookupPricingAttr("Hardware - French Casement Color 2017", "0", sHardwareColor, "", PartPriceBook))
            End If

            ' Covers Heritage or Classic crank-out units in the vent CS-AW group, excluding French
            ' casements. An awning qualifies only with the Multi-Point Lock answer; other product
            ' types need no such answer.
            If (((sSeriesName = "Heritage Series" Or sSeriesName = "Classic Series") And sSashHardware = "Crank Out" And bIsVentCSAWGroup) And sProductType <> "FrenchCasement") And
            (sProductType <> "Awning" Or (sProductType = "Awning" And sAwningHardware = "Multi-Point Lock")) Then
                dPrice = (DataAccess.LookupPricingAttr("Hardware - CS-AW (106) Casement Color 2017", "0", sHardwareColor, "", PartPriceBook))
            End If

            If (sSeriesName = "Ultra Series" And sProductType <> "FrenchCasement" And (sSashHardware = "Crank Out" Or sSashHardware = "EP Crank Out" Or sSashHardware = "XL Crank Out") And
            bIsVentCSAWGroup) Then
                ' Ultra Series accepts three crank-out variants and uses the 706 casement table
                ' rather than the 106 one.
                dPrice = (DataAccess.LookupPricingAttr("Hardware - CS-AW (706) Casement Color 2017", "0", sHardwareColor, "", PartPriceBook))
            End If

            ' VistaLuxe with Standard - Encore hardware reuses the 706 table but skips Beige,
            ' Rustic and White, which leaves any earlier price in place for those colors.
            If sSeriesName = "VistaLuxe Collection" And sWindowHardware = "Standard - Encore" And Not (sHardwareColor = "Beige" Or sHardwareColor = "Rustic" Or sHardwareColor = "White") Then
                dPrice = (DataAccess.LookupPricingAttr("Hardware - CS-AW (706) Casement Color 2017", "0", sHardwareColor, "", PartPriceBook))
            End If

            If sSeriesName = "VistaLuxe Collection" And sWindowHardware = "Evo" And Not sUnitType = "Evo Operator Conversion Kit" Then
                ' Here the color itself is the first key and a fixed code the second, the same key
                ' layout as the #916 lock lookup.
                dPrice = (DataAccess.LookupPricingAttr(sHardwareColor, "1693", "-", "-", PartPriceBook))
            End If

            ' Exact equality keeps this rule apart from the Standard - Encore answer, and only
            ' Satin Nickel is priced.
            If sSeriesName = "VistaLuxe Collection" And sWindowHardware = "Standard" And sHardwareColor = "Satin Nickel" Then
                dPrice = (DataAccess.LookupPricingAttr(sHardwareColor, "1694", "-", "-", PartPriceBook))
            End If

            ' Contains is a case-sensitive substring test, so any Window Hardware answer
            ' containing Ashlar matches in every series and overrides the VistaLuxe rules above.
            If sWindowHardware.Contains("Ashlar") Then
                dPrice = (DataAccess.LookupPricingAttr(sHardwareColor, "1702", "-", "-", PartPriceBook))
            End If

            ' The inswing rules need a complete unit; an inswing French casement is charged twice
            ' the handle price, so 12 becomes 24.
            If (bIsInswingCasement Or bIsInswingFrenchCasement) And bIsCompleteUnit Then
                dPrice = DataAccess.LookupPricingAttr("Hardware - Inswing Casement Handle Color 2017", "0", sHardwareColor, "", PartPriceBook)
                If bIsInswingFrenchCasement Then
                    dPrice = dPrice * 2
                End If
            End If

            If (sSeriesName = "Latitude Series" Or sSeriesName = "Windquest Series") And bIsVentCSGroup Then
                dPrice = DataAccess.LookupPricingAttr("Hardware - Vinyl CS Hardware Color 2014", "0", sHardwareColor, "", PartPriceBook)
            End If

            ' Units in both groups keep the CS price from the rule above; only CS-AW units outside
            ' the CS group take the AW price.
            If (sSeriesName = "Latitude Series" Or sSeriesName = "Windquest Series") And bIsVentCSAWGroup And Not bIsVentCSGroup Then
                dPrice = (DataAccess.LookupPricingAttr("Hardware - Vinyl AW Hardware Color 2014", "0", sHardwareColor, "", PartPriceBook))
            End If

        End If

        ' This rule sits outside the main block, so a tilt-turn unit is priced from the handle
        ' color even when the hardware color is custom or the unit is a loose screen. It excludes
        ' a handle color containing Custom, 4500 units and AllStat units, and its result replaces
        ' every price set above.
        If bIsTiltTurn And Not bIs4500 And Not sHandleColor.Contains("Custom") And (bIsCompleteUnit Or bIsLooseSash) And Not bIsAllStat Then
            dPrice = DataAccess.LookupPricingAttr("Hardware - T-T Handle Color 2017", "0", sHandleColor, "", PartPriceBook)
        End If

        ' 4500 exterior doors are priced only for Med Bronze and Silver.
        If bIs4500 And bIsExteriorDoor And (sHardwareColor = "Med Bronze" Or sHardwareColor = "Silver") Then
            dPrice = (DataAccess.LookupPricingAttr("Hardware - 4500 Swing Door Hardware Color 2014", "0", sHardwareColor, "", PartPriceBook))
        End If

        If bIs4500 And bIsTiltSlideDoor And sDoorHardware = "Int Thumb Latch/Ext Keyed Cylinder Handle" Then
            ' This lookup keys on the door hardware answer first and the color second, whereas the
            ' other named-table lookups pass the color with an empty fourth key.
            dPrice = (DataAccess.LookupPricingAttr("Hardware - 4500 Tilt Slide Hardware Color 2014", "0", sDoorHardware, sHardwareColor, PartPriceBook))
        End If

        ' A zero price skips this Return and the function falls off its end, where Visual Basic
        ' returns the Single default of 0, so callers get 0 either way.
        If Not dPrice = 0 Then
            Return dPrice
        End If

    End Function

End Class
