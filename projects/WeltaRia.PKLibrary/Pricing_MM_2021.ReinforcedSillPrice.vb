' Computes add-on prices for sill, lock, installation, hinging, board, sidelite, panel and sash
' options on a window, as part of the Pricing_MM_2021 pricing class. Most methods first climb from
' the given window to its top-most parent through ParentWindow. They then read option answers with
' GetQuestionCurrentBackEndValue from that parent, from its wrapping group or from the window
' itself. Prices come from LookupPricingAttr, keyed by answer strings, a numeric table code and
' the price book id from GetPriceBookID. The methods share no state and can be called in any
' order; most return 0 when their option is not chosen.
Imports WeltaRia.VSAAccessoryPricing
Imports WeltaRia.VSACommon
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary
Imports TormeVex.GeneralMath
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.PKLibrary.DBF
Imports WeltaRia.PKLibrary.XLS

Partial Public Class Pricing_MM_2021 : Inherits VSAPKLibrary

#Region " NEW PRICING METHODS "

#Region " Reinforced Sill "

    ''' <summary>
    ''' Charges a flat reinforced-sill price, keyed by how many panels wide the top-level unit is,
    ''' only when the group's Reinforced Sill answer is "Yes".
    ''' </summary>
    Private Function ReinforcedSillPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim fTotalPrice As Single = 0.0
        Dim iPriceBookId As Integer = GetPriceBookID(oWindow.LibraryObject)

        ' Walks up the parent chain so that group and windowset questions are read from the
        ' outermost unit, not from a nested subunit.
        Dim oTopParentWindow As Window = oWindow
        While Not oTopParentWindow.ParentWindow Is Nothing
            oTopParentWindow = oTopParentWindow.ParentWindow
        End While
        Dim oGroup As AVSAWrapping = oTopParentWindow.ParentWrapping

        Dim sReinforcedSill As String = GetQuestionCurrentBackEndValue(oGroup, "Casing-Jambs-Trim", "Reinforced Sill", True)
        Dim fNumPanels As Single = 0
        ' If there is no windowset, or it lacks the "Number of Panels Wide" question, the panel
        ' count stays 0.
        If Not oTopParentWindow.ParentWindowset Is Nothing Then
            If Not oTopParentWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                fNumPanels = oTopParentWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        Dim sPanels As String = ""
        ' Maps 1, 2 and 3 panels to the lookup words Single, Double and Triple; any other count
        ' leaves no panel word for the lookup.
        If fNumPanels = "1" Then
            sPanels = "Single"
        ElseIf fNumPanels = "2" Then
            sPanels = "Double"
        ElseIf fNumPanels = "3" Then
            sPanels = "Triple"
        End If

        If sReinforcedSill = "Yes" Then
            Dim fPrice As Single = oWindow.LookupPricingAttr(sPanels, "585", "-", "-", iPriceBookId)
            fTotalPrice = fPrice
        End If

        Return fTotalPrice
    End Function

#End Region

#Region " Door Sill Color "

    ''' <summary>
    ''' Prices the door or floor sill finish per width unit, then lets later cases overwrite earlier
    ''' ones: the floor-sill case replaces the door-sill result, and a Champagne slider replaces
    ''' both with a flat price.
    ''' </summary>
    Private Function DoorSillColorPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fTotalPrice As Single = 0.0
        Dim iPriceBookId As Integer = GetPriceBookID(oWindow.LibraryObject)
        Dim oFirstSmg As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
        Dim oTopParentWindow As Window = oWindow
        While Not oTopParentWindow.ParentWindow Is Nothing
            oTopParentWindow = oTopParentWindow.ParentWindow
        End While
        Dim oGroup As AVSAWrapping = oTopParentWindow.ParentWrapping
        Dim isWindowWithFloorSill As Boolean = False
        ' The Is-checks are all made on the top-level parent, while the width used for pricing is
        ' that of the window passed in.
        If CC_IsWindowWithFloorSill(oTopParentWindow) Then isWindowWithFloorSill = True
        Dim fUIwidth As Single = MathHelpers.Round(oWindow.Width, 1)
        Dim sDoorSill As String = GetQuestionCurrentBackEndValue(oGroup, "Casing-Jambs-Trim", "Door Sill")
        Dim sFloorSill As String = GetQuestionCurrentBackEndValue(oGroup, "Casing-Jambs-Trim", "Floor Sill")
        Dim sDoorSillColor As String = GetQuestionCurrentBackEndValue(oGroup, "Casing-Jambs-Trim", "Door Sill Color")
        Dim sFloorSillColor As String = GetQuestionCurrentBackEndValue(oGroup, "Casing-Jambs-Trim", "Floor Sill Color")
        Dim sOperation As String = GetQuestionCurrentBackEndValue(oTopParentWindow, "Unit", "Operation")
        Dim isFSC_Exterior As Boolean = False
        Dim isFSC_Slider As Boolean = False
        Dim isFSC_Swing As Boolean = False
        Dim isFSC_Pivot As Boolean = False
        Dim isCompleteUnit As Boolean
        Dim isLooseFrame As Boolean
        Dim fSillPrice As Single

        If CC_IsExteriorDoor(oTopParentWindow) Then isFSC_Exterior = True
        If CC_IsCornerSection(oTopParentWindow) Then isFSC_Swing = True
        If CC_IsFSCSlidingDoor(oTopParentWindow) Then isFSC_Slider = True
        If CC_IsPivotDoor(oTopParentWindow) And Not CC_IsVistaLuxeAL(oTopParentWindow) Then isFSC_Pivot = True

        ' A unit that is both a corner section and an exterior door gets no sill color charge;
        ' Nothing converts to 0 for a Single return.
        If isFSC_Swing And isFSC_Exterior Then Return Nothing

        isCompleteUnit = CC_IsCompleteUnit(oTopParentWindow)
        isLooseFrame = CC_IsLooseFrame(oTopParentWindow)
        ' Exterior outswing doors are looked up under "Bumper Sill" instead of the Door Sill
        ' answer, so that answer is ignored for them.
        If isFSC_Exterior And sOperation = "Outswing" Then sDoorSill = "Bumper Sill"
        ' Only clear anodized or mill finish sills on complete units or loose frames of exterior
        ' or non-VistaLuxeAL pivot doors are charged here. For example, a width of 72 gives 72 /
        ' 12 = 6 times the looked-up sill price, which is then rounded.
        If (isFSC_Exterior Or isFSC_Pivot) And (isCompleteUnit Or isLooseFrame) Then
            If sDoorSillColor = "Clear Anodized" Or sDoorSillColor = "Mill Finish" Then
                fSillPrice = oWindow.LookupPricingAttr(sDoorSill, "631", sOperation, "-", iPriceBookId)
                fTotalPrice = MathHelpers.Round(fUIwidth / 12 * fSillPrice, 0.05)
            End If
        End If

        ' A window with a floor sill in Clear Anodized is always priced as an aluminum inswing
        ' sill, whatever the door sill and operation answers were.
        If (isWindowWithFloorSill And sFloorSillColor = "Clear Anodized") Then
            sDoorSill = "Aluminum"
            sOperation = "Inswing"
            fSillPrice = oWindow.LookupPricingAttr(sDoorSill, "631", sOperation, "-", iPriceBookId)
            fTotalPrice = MathHelpers.Round(fUIwidth / 12 * fSillPrice, 0.05)
        End If

        ' Sliders with a Champagne door sill get a flat price from table 631 keyed by the color,
        ' not a width-based one.
        If (isFSC_Slider And sDoorSillColor = "Champagne") Then
            fTotalPrice = oWindow.LookupPricingAttr(sDoorSillColor, "631", "Forgent", "-", iPriceBookId)
        End If

        Return fTotalPrice
    End Function

#End Region

#Region " Door Sill Size on Window "

    ''' <summary>
    ''' Charges a window that carries a floor sill a per-width rate plus a band charge picked by
    ''' width; it applies only to complete units or loose frames.
    ''' </summary>
    Private Function DoorSillOnWindowPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim fTotalPrice As Single = 0.0
        Dim iPriceBookId As Integer = GetPriceBookID(oWindow.LibraryObject)
        Dim sYes As String = "Yes"
        Dim sDoorSill As String
        Dim oTopParentWindow As Window = oWindow
        While Not oTopParentWindow.ParentWindow Is Nothing
            oTopParentWindow = oTopParentWindow.ParentWindow
        End While
        Dim oGroup As AVSAWrapping = oTopParentWindow.ParentWrapping
        Dim fUIwidth As Single = MathHelpers.Round(oWindow.Width, 1)
        Dim isCompleteUnit As Boolean = CC_IsCompleteUnit(oTopParentWindow)
        Dim isLooseFrame As Boolean = CC_IsLooseFrame(oTopParentWindow)
        Dim isWindowWithFloorSill As Boolean = False
        If CC_IsWindowWithFloorSill(oTopParentWindow) Then isWindowWithFloorSill = True
        sDoorSill = ""

        ' The width bands are up to 36, over 36 through 60, and over 60, giving the lookup keys
        ' "36", "60" and "999". A width of 48, for example, falls into the "60" band.
        If fUIwidth <= 36 Then
            sDoorSill = "36"
        ElseIf fUIwidth > 36 And fUIwidth <= 60 Then
            sDoorSill = "60"
        ElseIf fUIwidth > 60 Then
            sDoorSill = "999"
        End If

        If isWindowWithFloorSill And (isCompleteUnit Or isLooseFrame) Then
            ' The total is width times the "Yes" rate from table 8, plus the band entry from the
            ' same table.
            fTotalPrice = fUIwidth * oWindow.LookupPricingAttr(sYes, "8", "-", "-", iPriceBookId)
            fTotalPrice = fTotalPrice + oWindow.LookupPricingAttr(sDoorSill, "8", "-", "-", iPriceBookId)
        End If

        Return fTotalPrice
    End Function

#End Region

#Region " Lock Height 54 Lockrail "

    ''' <summary>
    ''' Prices the 54 lock-height lockrail as one or two single-point charges, or as a multi-point
    ''' charge, depending on the door type, panel count and hardware.
    ''' </summary>
    Private Function LockHeight54Price(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim decPrice As Single = 0.0
        Dim sYes As String = "Yes"
        Dim iPriceBookId As Integer = GetPriceBookID(oWindow.LibraryObject)
        Dim oTopParentWindow As Window = oWindow
        While Not oTopParentWindow.ParentWindow Is Nothing
            oTopParentWindow = oTopParentWindow.ParentWindow
        End While

        Dim fNumPanels As Single = 0
        If Not oTopParentWindow.ParentWindowset Is Nothing Then
            If Not oTopParentWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                fNumPanels = oTopParentWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        Dim sDoorHardware As String = GetQuestionCurrentBackEndValue(oTopParentWindow, "Hardware-Accessories", "Door Hardware")
        Dim sHinging As String = GetQuestionCurrentBackEndValue(oTopParentWindow, "Unit", "Hinging")

        Dim isExteriorDoor = CC_IsExteriorDoor(oTopParentWindow)
        Dim isSlidingDoor = CC_IsSlidingDoor(oTopParentWindow)
        Dim isMSD = CC_IsMultiSlide(oTopParentWindow)
        Dim isFrenchHinged = CC_IsFrenchHinged(oTopParentWindow)
        Dim isPivotDoor As Boolean = False
        If CC_IsPivotDoor(oTopParentWindow) And Not CC_IsVistaLuxeAL(oTopParentWindow) Then isPivotDoor = True

        Dim isCompleteUnit As Boolean = CC_IsCompleteUnit(oTopParentWindow)
        Dim isLooseSash As Boolean = CC_IsLooseSash(oTopParentWindow)
        Dim isSUAll As Boolean = CC_IsSUAll(oTopParentWindow)

        ' Both unit prices are looked up in advance, even though at most one of them is used per
        ' case.
        Dim fOnePoint As Single = oWindow.LookupPricingAttr(sYes, "586", "-", "-", iPriceBookId)
        Dim fMultiPoint As Single = oWindow.LookupPricingAttr(sYes, "587", "-", "-", iPriceBookId)

        ' Only complete units or loose sash are charged. The door-type branches are tested in
        ' order sliding, exterior or pivot, then multi-slide, so a unit matching several types
        ' takes the first branch only.
        If (isCompleteUnit Or isLooseSash) Then
            If isSlidingDoor Then
                ' A sliding door with four panels pays two single-point charges; any other panel
                ' count pays one.
                If fNumPanels <> 4 Then
                    decPrice = fOnePoint
                ElseIf fNumPanels = 4 Then
                    decPrice = fOnePoint * 2
                End If
                ' VB's And binds tighter than Or, so this reads as complete unit Or (loose sash
                ' And SUAll). With three panels and AFA hinging, this case also pays two
                ' single-point charges.
                If fNumPanels = 3 And sHinging = "AFA" And (isCompleteUnit Or isLooseSash And isSUAll) Then
                    decPrice = fOnePoint * 2
                End If
            ElseIf isExteriorDoor Or isPivotDoor Then
                ' The hardware answer is searched for substrings, and Single Point is tested
                ' first. French-hinged doors then add one more single-point charge to whichever
                ' price was chosen, or to 0 if neither substring matched.
                If sDoorHardware.Contains("Single Point") Then
                    decPrice = fOnePoint
                ElseIf sDoorHardware.Contains("Multi-Point") Then
                    decPrice = fMultiPoint
                End If
                If isFrenchHinged Then decPrice = decPrice + fOnePoint
            ElseIf isMSD Then
                ' if MSD with umbrella symbol
                If CC_IsCenterOpen(oTopParentWindow) Then
                    decPrice = fOnePoint * 2
                Else
                    ' if MSD centered, then single price
                    decPrice = fOnePoint
                End If
            End If
        End If
        Return decPrice
    End Function

#End Region

#Region " Pivot Power Transmission Accessory Control (PTAC) "

    ''' <summary>
    ''' Returns the PTAC unit list add-on found on the window through ReturnWindowAddonPrice.
    ''' </summary>
    Private Function PTACUnitAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim decTotalPrice As Single
        Dim sFindKey As String = "PTAC"
        Dim sSubKey As String = "PTAC Unit List Add-on"
        Dim decSubPrice As Single = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sFindKey, sSubKey, False)

        ' A zero add-on returns Nothing, which converts to 0 for a Single, so the result is the
        ' same as returning decSubPrice.
        If decSubPrice = 0 Then Return Nothing

        decTotalPrice = decSubPrice

        Return decTotalPrice
    End Function

#End Region

#Region " Installation Method "

    ''' <summary>
    ''' Charges the table 593 "Yes" price only when the group's Installation Method is "Through
    ''' Frame"; every other answer costs 0.
    ''' </summary>
    Private Function InstallationMethodPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim fTotalPrice As Single = 0.0
        Dim sYes As String = "Yes"
        Dim iPriceBookId As Integer = GetPriceBookID(oWindow.LibraryObject)
        Dim sInstallation As String
        Dim oTopParentWindow As Window = oWindow
        While Not oTopParentWindow.ParentWindow Is Nothing
            oTopParentWindow = oTopParentWindow.ParentWindow
        End While
        Dim oGroup As AVSAWrapping = oTopParentWindow.ParentWrapping

        sInstallation = GetQuestionCurrentBackEndValue(oGroup, "Casing-Jambs-Trim", "Installation Method")
        Dim fPrice As Single = oWindow.LookupPricingAttr(sYes, "593", "-", "-", iPriceBookId)

        If sInstallation = "Through Frame" Then
            fTotalPrice = fPrice
        End If

        Return fTotalPrice
    End Function

#End Region

#Region " 12 Bottom Rail on All Products "

    ''' <summary>
    ''' Charges the table 639 price when the top-level unit's 12-inch bottom rail answer is "Yes".
    ''' </summary>
    Private Function BottomRail12Price(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim fPrice As Single
        Dim fTotalPrice As Single = 0.0
        Dim sYes As String = "Yes"
        Dim iPriceBookId As Integer = GetPriceBookID(oWindow.LibraryObject)
        Dim sBottomRail As String
        Dim oTopParentWindow As Window = oWindow
        While Not oTopParentWindow.ParentWindow Is Nothing
            oTopParentWindow = oTopParentWindow.ParentWindow
        End While


        ' The doubled quote inside the string is VB's escape for a literal inch mark in the
        ' question name.
        sBottomRail = GetQuestionCurrentBackEndValue(oTopParentWindow, "Unit", "12"" Bottom Rail")
        fPrice = oWindow.LookupPricingAttr(sYes, "639", "-", "-", iPriceBookId)

        If sBottomRail = "Yes" Then
            fTotalPrice = fPrice
        End If

        Return fTotalPrice
    End Function

#End Region

#Region " Tilt Turn Hinging "

    ''' <summary>
    ''' Charges the table 640 tilt-turn price when the top-level unit's hinging is SMTNL or SMTNR;
    ''' other hinging codes cost 0.
    ''' </summary>
    Private Function TiltTurnHingingPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim fPrice As Single
        Dim fTotalPrice As Single = 0.0
        Dim sYes As String = "Yes"
        Dim iPriceBookId As Integer = GetPriceBookID(oWindow.LibraryObject)
        Dim sHinging As String
        Dim oTopParentWindow As Window = oWindow
        While Not oTopParentWindow.ParentWindow Is Nothing
            oTopParentWindow = oTopParentWindow.ParentWindow
        End While

        sHinging = GetQuestionCurrentBackEndValue(oTopParentWindow, "Unit", "Hinging")

        fPrice = oWindow.LookupPricingAttr(sYes, "640", "-", "-", iPriceBookId)

        If sHinging = "SMTNL" Or sHinging = "SMTNR" Then
            fTotalPrice = fPrice
        End If

        Return fTotalPrice
    End Function

#End Region

#Region " Head Seat Board Finish on All Products "

    ''' <summary>
    ''' Prices head and seat boards for bow or bay units only, by width, using a rate that depends
    ''' on the interior frame finish.
    ''' </summary>
    Private Function HeadSeatBoardFinishPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim fTotalPrice As Single = 0.0
        Dim iPriceBookId As Integer = GetPriceBookID(oWindow.LibraryObject)
        Dim oGroup As AVSAWrapping
        Dim oTopParentWindow As Window = oWindow
        While Not oTopParentWindow.ParentWindow Is Nothing
            oTopParentWindow = oTopParentWindow.ParentWindow
        End While
        Dim isBowBay As Boolean

        oGroup = oTopParentWindow.ParentWrapping
        Dim sHeadSeat As String = GetQuestionCurrentBackEndValue(oGroup, "Casing-Jambs-Trim", "Head and Seat Board")
        Dim sInteriorFrameFinish As String = GetQuestionCurrentBackEndValue(oTopParentWindow, "Species-Finish-Color", "Interior Frame Finish")
        isBowBay = CC_IsBowBay(oTopParentWindow)

        ' The overall bow/bay width comes from the GetOverallBSWidth custom value and is divided
        ' by 12 before pricing.
        Dim fTotalBowStackWidth As Single = CSSharedFunctions.CustomValue("GetOverallBSWidth", oCommon, oTopParentWindow)
        Dim fTotalStackWidth As Single = fTotalBowStackWidth / 12

        Dim fSinglePrice As Single = oWindow.LookupPricingAttr(sInteriorFrameFinish, "579", "Wide", "-", iPriceBookId)

        ' Both boards cost twice the rounded single-board price, and one board costs it once. For
        ' example, an overall width of 120 gives 10; at a rate of 4.5 that is 45, or 90 with both
        ' boards. Any other answer, or a unit that is not a bow/bay, costs 0.
        If isBowBay Then
            If sHeadSeat = "With Head Board and Seat Board" Then
                fTotalPrice = MathHelpers.Round(fSinglePrice * fTotalStackWidth, 1) * 2
            ElseIf sHeadSeat = "With Head Board, No Seat Board" Or sHeadSeat = "No Head Board, With Seat Board" Then
                fTotalPrice = MathHelpers.Round(fSinglePrice * fTotalStackWidth, 1)
            End If
        End If

        Return fTotalPrice
    End Function

#End Region

#Region " Direct Set Sidelite PA "

    ''' <summary>
    ''' Builds a base price for a direct-set sidelite by adding up geometric charges for each glass
    ''' subunit of the top-level unit.
    ''' </summary>
    Private Function DirectSetSidelitePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim iPriceBook As Integer = GetPriceBookID(oWindow.LibraryObject)

        Dim oSLWindow As Window = oWindow
        While Not oSLWindow.ParentWindow Is Nothing
            oSLWindow = oSLWindow.ParentWindow
        End While

        Dim fWidth As Single = oSLWindow.Width
        Dim fHeight As Single = oSLWindow.Height
        ' Perimeter of the top-level unit divided by 12. For example, 36 by 80 gives (116 * 2) /
        ' 12 ≈ 19.33; this same figure feeds the tape-and-roll charge of every priced subunit.
        Dim fLnFTofTapeAndRoll As Single = (((fWidth + fHeight) * 2) / 12)

        Dim fTotalBasePrice As Single = 0.0

        ' Only subunits that CC_IsSubUnitIncludedGlass accepts are priced, so that a piece of
        ' glass is not counted both as a sash and as its parent.
        Dim oSubunits As List(Of AWindow) = FindSubUnits(oSLWindow, "Glass")

        For Each oSubunit As AWindow In oSubunits

            ' replace sash subunits with their parents, to prevent duplicate pricing
            If CSSharedFunctions.CC_IsSubUnitIncludedGlass(oSubunit) Then
                ' Subunit area divided by 144; for example, 24 by 60 gives 10.
                Dim fSFT As Single = (oSubunit.Width * oSubunit.Height) / 144
                Dim isSuper = oSLWindow.SeriesName
                Dim sInsulate As String = GetQuestionCurrentBackEndValue(oSLWindow, "Glass", "Glass")
                Dim isTampered As String = GetQuestionCurrentBackEndValue(oSubunit, "Glass", "Tempered")
                Dim dThickness = GetQuestionCurrentBackEndValue(oSLWindow, "Unit", "Frame Thickness")

                Dim defaultOBGS As String = "Yes"
                Dim sCTTable As String = "Sash Set"

                Dim sType As String = CInt(oWindow.Shape)

                Dim sSeriesID As String = oSLWindow.SeriesID
                Dim sGeneralShapeTypeID As GeneralShapeTypes = "1"

                Dim sFire As String = "N"
                ' A Tempered answer that contains "Fire Glass" switches the glass lookup to the
                ' fire column.
                If isTampered.Contains("Fire Glass") Then sFire = "Y"

                Dim sDefaultTEField As String = "TE"
                Dim sMF As String = ""
                Dim sGBC As String = ""
                ' Single Glazed selects the SGL tables; any other glass answer is priced as
                ' insulated (HK).
                If sInsulate = "Single Glazed" Then
                    sMF = "SGL"
                    sGBC = "SGL"
                Else
                    sMF = "HK"
                    sGBC = "HK"
                End If

                ' The geometric base charge is keyed by series id and shape type joined with "||".
                Dim sLookupValueGBC As String = sSeriesID & "||" & sGeneralShapeTypeID
                Dim iLookupFieldGBC As Object = sGeneralShapeTypeID

                Dim fPFdefault As Single = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sLookupValueGBC, sCTTable, iPriceBook)
                Dim fPFtapeAndRoll As Single = fLnFTofTapeAndRoll * DataAccess.LookupPricingAttr("Geometric PF Non-Vinyl 2017", "0", sSeriesID, sCTTable, iPriceBook)

                Dim fPFmultiFoam As Single = 0.0
                If sMF = "HK" Then
                    fPFmultiFoam = fSFT * DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl INS 2017", "0", sGeneralShapeTypeID, "", iPriceBook)
                ElseIf sMF = "SGL" Then
                    fPFmultiFoam = fSFT * DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl SGL 2017", "0", sGeneralShapeTypeID, "", iPriceBook)
                End If

                ' The per-area glass charge from table 290 is looked up on the subunit itself, not
                ' on the top-level unit.
                Dim fPFdefaultTE As Single = fSFT * oSubunit.LookupPricingAttr(sGBC, "290", sDefaultTEField, sFire, iPriceBook)

                Dim fXDMultiplier As Single
                ' A frame thickness of 2 1/4 inches scales the base, tape-and-roll and per-area
                ' insulating charges by the XD multiplier. The table 290 glass charge is never
                ' scaled.
                If dThickness = "2 1/4""" Then
                    fXDMultiplier = DataAccess.LookupPricingAttr("XDFrameThicknessMultiplier 2017", "0", defaultOBGS, "", iPriceBook)
                    fPFdefault = fPFdefault * fXDMultiplier
                    fPFtapeAndRoll = fPFtapeAndRoll * fXDMultiplier
                    fPFmultiFoam = fPFmultiFoam * fXDMultiplier
                End If

                ' Each subunit's four charges are summed and rounded before being added, so
                ' rounding happens per subunit rather than once on the total.
                fTotalBasePrice = fTotalBasePrice + MathHelpers.Round((fPFdefault + fPFtapeAndRoll + fPFmultiFoam + fPFdefaultTE), 1)

            End If

        Next
        Return fTotalBasePrice

    End Function

#End Region

#Region " Sidelite Venting "

    ''' <summary>
    ''' Prices a venting sidelite by operation, door hardware and supply mode; the operation and
    ''' hardware are read from the window passed in, not from the top-level parent.
    ''' </summary>
    Private Function VentingSidelitePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim fTotalPrice As Single = 0.0
        Dim iPriceBookId As Integer = GetPriceBookID(oWindow.LibraryObject)
        Dim oSLWindow As Window = oWindow
        While Not oSLWindow.ParentWindow Is Nothing
            oSLWindow = oSLWindow.ParentWindow
        End While
        Dim sOperation As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation")
        Dim sDoorHardware As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware")
        Dim isSidelite As Boolean = CC_IsVentingSidelite(oSLWindow)
        Dim isCompleteUnit As Boolean = CC_IsCompleteUnit(oSLWindow)
        Dim isLooseFrame As Boolean = CC_IsLooseFrame(oSLWindow)
        Dim isLooseSash As Boolean = CC_IsLooseSash(oSLWindow)
        Dim isLooseScreen As Boolean = CC_IsLooseScreen(oSLWindow)
        Dim sSashOperation As String = "  "

        ' The supply mode is chosen in the order complete unit, frame only, sash only, screen
        ' only, so the first true check wins.
        If isCompleteUnit Then
            sSashOperation = "Complete Unit"
        ElseIf isLooseFrame Then
            sSashOperation = "Frame Only"
        ElseIf isLooseSash Then
            sSashOperation = "Sash Only"
        ElseIf isLooseScreen Then
            sSashOperation = "Screen Only"
        End If

        ' Screen-only orders and units that are not venting sidelites cost 0, even though a
        ' screen-only mode label is set above.
        If isSidelite And (isCompleteUnit Or isLooseFrame Or isLooseSash) Then
            fTotalPrice = oWindow.LookupPricingAttr(sOperation, "643", sDoorHardware, sSashOperation, iPriceBookId)
        End If

        Return fTotalPrice
    End Function

#End Region

#Region " Panel Groove "

    ''' <summary>
    ''' Charges the table 36 price keyed by the Panel Groove answer, except for listed Craftsman
    ''' panel styles, which get no groove charge.
    ''' </summary>
    Private Function PanelGroovePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim fTotalPrice As Single = 0.0
        Dim iPriceBookId As Integer = GetPriceBookID(oWindow.LibraryObject)
        Dim oTopParentWindow As Window = oWindow
        While Not oTopParentWindow.ParentWindow Is Nothing
            oTopParentWindow = oTopParentWindow.ParentWindow
        End While

        Dim sPanelGroove As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Groove")
        Dim sModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        Dim sPanelStyle As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style")

        ' The exemption needs both the Craftsman model and one of the eight named panel styles. A
        ' Craftsman with any other style, or any other model, is charged.
        If Not ((sModel = "Craftsman") And (sPanelStyle = "PA 4661" Or sPanelStyle = "PA 4982" Or sPanelStyle = "PL 4082" Or sPanelStyle = "PR 4661" Or sPanelStyle = "PR 4982" Or sPanelStyle = "S 4082" Or sPanelStyle = "PAS 4661" Or sPanelStyle = "PAS 4982")) Then
            fTotalPrice = oWindow.LookupPricingAttr(sPanelGroove, "36", "-", "-", iPriceBookId)
        End If

        Return fTotalPrice
    End Function

#End Region

#Region " Construction Panel "

    ''' <summary>
    ''' Charges the construction panel price, keyed by the Include Construction Door Panel answer,
    ''' once per panel wide.
    ''' </summary>
    Private Function ConstructionPanelPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim fTotalPrice As Single = 0.0
        Dim iPriceBookId As Integer = GetPriceBookID(oWindow.LibraryObject)
        Dim oTopParentWindow As Window = oWindow
        While Not oTopParentWindow.ParentWindow Is Nothing
            oTopParentWindow = oTopParentWindow.ParentWindow
        End While
        Dim fNumPanels As Single = 0
        If Not oTopParentWindow.ParentWindowset Is Nothing Then
            If Not oTopParentWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                fNumPanels = oTopParentWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        Dim sConstructionPanel As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Include Construction Door Panel")
        Dim sModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")

        Dim fPrice As Single = oWindow.LookupPricingAttr(sConstructionPanel, "30", "-", "-", iPriceBookId)
        ' With no windowset or panel-count question the count is 0, so the total is 0 whatever the
        ' answer; 3 panels at 25 give 75.
        fTotalPrice = fPrice * fNumPanels

        Return fTotalPrice
    End Function

#End Region

#Region " Sash Construction on All Products "

    ''' <summary>
    ''' Charges a floating-panel sash construction price once per wood panel subunit, and nothing
    ''' for loose glass or loose grille orders.
    ''' </summary>
    Private Function SashConstructionPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim fTotalPrice As Single = 0.0
        Dim iPriceBookId As Integer = GetPriceBookID(oWindow.LibraryObject)
        Dim sYes As String = "Yes"
        Dim oTopParentWindow As Window = oWindow
        While Not oTopParentWindow.ParentWindow Is Nothing
            oTopParentWindow = oTopParentWindow.ParentWindow
        End While

        Dim sSashConstruction As String = GetQuestionCurrentBackEndValue(oTopParentWindow, "Unit", "Sash Construction")
        Dim sModel As String = GetQuestionCurrentBackEndValue(oTopParentWindow, "Unit", "Model")

        Dim isLooseGlass As Boolean = CC_IsLooseGlass(oTopParentWindow)
        Dim isLooseGrille As Boolean = CC_IsLooseGrille(oTopParentWindow)

        ' Loose glass or grille orders return early, before the subunit search and price lookup.
        If isLooseGlass Or isLooseGrille Then
            Return 0
        End If

        ' Counts the Wood Panel subunits of the top-level unit. If there are none, a Floating
        ' Panel answer still yields 0.
        Dim nWoodPanels As Integer = (FindSubUnits(oTopParentWindow, "Wood Panel")).Count

        If sSashConstruction = "Floating Panel" Then
            fTotalPrice = oWindow.LookupPricingAttr(sYes, "33", "-", "-", iPriceBookId) * nWoodPanels
        End If

        Return fTotalPrice
    End Function

#End Region

#End Region

End Class
