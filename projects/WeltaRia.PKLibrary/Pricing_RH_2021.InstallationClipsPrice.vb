' Prices installation clips, interior door casing, high-performance modification kits and
' high-performance glass for a window, and provides helpers that group mulled windows and measure
' their combined extent. Each price function gets a price book ID from the window's library
' object, reads back-end answers with GetQuestionCurrentBackEndValue, turns them into lookup keys
' for numbered pricing tables, and returns 0 when the option is not chosen. Several functions
' climb ParentWindow to the root window because wrapping-level questions hang off that root's
' ParentWrapping. CreateCasingWindowList relies on ShouldWindowBePartofList, which in turn relies
' on VerifyCommonMull to find windows joined by a shared standard mull.
Imports TormeVex
Imports WeltaRia.Data
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class Pricing_RH_2021
    Inherits VSAPKLibrary

#Region "Installation Parts"
    ''' <summary>
    ''' Returns the clip price for one window group, or 0 when clips are not chosen. Three paths set
    ''' the price: area or linear lookups for most series, a flat Forgent lookup for Forgent and
    ''' Teutonic, and a quantity-times-multiplier formula for the rest.
    ''' </summary>
    Private Function InstallationClipsPrice(oCommon As VSACommon, oWindow As Window) As Single
        Dim oPricingReturnCode As PricingReturnCodes
        Dim fltTotalPrice As Single = 0.0
        Dim iPriceBookID As Integer
        Dim oWLParent As Window
        Dim oWrappingParent As AVSAWrapping
        Dim oQGC As QuestionGroup
        Dim bIsVivante As Boolean
        Dim bIsCompleteUnit As Boolean
        Dim bIsLooseFrame As Boolean
        Dim bIsFrenchCasement As Boolean
        Dim bIsCasement As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsVivanteDirectSet As Boolean
        Dim bIsForgent As Boolean
        Dim bIsSlidingDoor As Boolean
        Dim bIsFSCSlidingDoor As Boolean

        'Get the window's wrapping's parent
        oWLParent = oWindow
        ' Climbs to the top-level window, since only that window carries the ParentWrapping whose
        ' question groups hold the overall dimensions and clip answers.
        Do While Not oWLParent.ParentWindow Is Nothing
            oWLParent = oWLParent.ParentWindow
        Loop
        oWrappingParent = oWLParent.ParentWrapping
        oQGC = oWrappingParent.QuestionGroups("Overall Dimensions")
        bIsVivante = CC_IsVivante(oWindow)
        bIsCompleteUnit = CC_IsCompleteUnit(oWindow)
        bIsLooseFrame = CC_IsLooseFrame(oWindow)
        bIsFrenchCasement = CC_IsFrenchCasement(oWindow)
        bIsCasement = CC_IsCasement(oWindow)
        bIsExteriorDoor = CC_IsExteriorDoor(oWindow)
        bIsVivanteDirectSet = CC_IsVivanteDirectSet(oWindow)
        bIsForgent = CC_IsForgent(oWindow)
        bIsSlidingDoor = CC_IsSlidingDoor(oWindow)
        bIsFSCSlidingDoor = CC_IsFSCSlidingDoor(oWindow)

        ' The Unit/Model answer is only used to spot the "Complementary Forgent - Glastra" sliding
        ' door model in the branch tests below.
        Dim strClipsQuestion As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        Dim strMainSeries As String = oWindow.SeriesName
        Dim strInstallationClips As String = GetQuestionCurrentBackEndValue(oWrappingParent, "Casing-Jambs-Trim", "Installation Clips")
        Dim strLClipInstallation = GetQuestionCurrentBackEndValue(oWrappingParent, "Casing-Jambs-Trim", "Installation L-Clips")

        'If no installation clip is specified and it's not a vivante, then exit
        If (strInstallationClips = "" Or strInstallationClips = "None") And (Not bIsVivante) Then
            Return fltTotalPrice
        End If
        ' Vivante complete units and loose frames use the L-Clip question instead, so a blank or
        ' "No" answer there also means no charge.
        If (strLClipInstallation = "" Or strLClipInstallation = "No") And (bIsVivante And (bIsCompleteUnit Or bIsLooseFrame)) Then
            Return fltTotalPrice
        End If

        Dim oSMG As SubMullGroup = GetSMGFromWindow(oWindow)

        ' The whole sub-mull group is priced once, on its first window; every other member returns
        ' 0 so the charge is not repeated.
        If Not oSMG Is Nothing AndAlso oSMG.WIDs.Count > 0 Then
            If oWindow IsNot oSMG.WIDs(0) Then
                Return 0.0
            End If
        Else
            'return a massive number that slaps the user silly
            Return 999998.0
        End If

        ' The price book ID is looked up here, after the early exits, because only the pricing
        ' paths below need it.
        iPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        'calculation is skipped if window is set direct clip or is casement or when the window is slider and not teutonic
        If Not (bIsVivante Or bIsForgent Or strMainSeries = "Teutonic Series" Or (bIsFSCSlidingDoor And strClipsQuestion = "Complementary Forgent - Glastra")) Then

            Dim bInsulated As Boolean
            Dim vCasingCorners As Object
            Dim sHasMulls As Boolean
            Dim strDoorPerformance As String

            bInsulated = CC_IsVinyl(oWLParent)
            vCasingCorners = CC_IsCornerSection(oWLParent)
            sHasMulls = oCommon.WindowSets.Count > 1

            ' Combined casing width and height of the mulled group, used for the area lookup and
            ' as the rough opening fallback.
            Dim CasingWidth As Single = CSSharedFunctions.CustomValue("CalculateSMGMullBoxWidth", oCommon, oWLParent)
            Dim CasingHeight As Single = CSSharedFunctions.CustomValue("CalculateSMGMullBoxHeight", oCommon, oWLParent)

            ' An exterior door with casing corners jumps to SkipRestOfCode and leaves the function
            ' without a Return, so the result is the Single default of 0.
            If bIsExteriorDoor And vCasingCorners Then
                'set to break exclusion engine
                GoTo SkipRestOfCode
            Else
                Dim fltRoughOpeningWidth As Single = 0.0
                Dim fltRoughOpeningHeight As Single = 0.0

                If Not oQGC Is Nothing Then
                    If Not oQGC.Questions("Overall Rough Opening Width") Is Nothing Then
                        fltRoughOpeningWidth = oQGC.Questions("Overall Rough Opening Width").CurrentFloatValue
                    End If
                    If Not oQGC.Questions("Overall Rough Opening Height") Is Nothing Then
                        fltRoughOpeningHeight = oQGC.Questions("Overall Rough Opening Height").CurrentFloatValue
                    End If
                End If

                ' A missing or zero rough opening falls back to the casing size plus half an inch,
                ' e.g. a 35.5 casing width gives a 36 rough opening width.
                If fltRoughOpeningWidth = 0.0 Then
                    fltRoughOpeningWidth = CasingWidth + 0.5
                End If
                If fltRoughOpeningHeight = 0.0 Then
                    fltRoughOpeningHeight = CasingHeight + 0.5
                End If

                'check if any of the sets have Energy Performance DP+
                Dim blnUltraPro As Boolean = False

                ' Checks every window in the group: one window with an "Energy Performance" answer
                ' is enough to price energy clips for the whole opening.
                For Each oWin As Window In oSMG.WIDs
                    strDoorPerformance = GetQuestionCurrentBackEndValue(oWin, "Performance", "Performance")
                    If strDoorPerformance.Contains("Energy Performance") Then
                        'Since one window has Energy Performance DP+ then we add energy clips price to all window size
                        blnUltraPro = True
                    Else
                        'Do nothing
                    End If
                Next oWin

                ' Non-insulated frames are priced by area in square feet from table "3", keyed by
                ' the clip answer. For example, a 36 by 48 casing gives 1728 / 144 = 12 square
                ' feet.
                If (bInsulated = False) Then
                    'check for pricing dimensions for PVC Non-Insulated frames
                    Dim fltPVCWinSize As Single
                    fltPVCWinSize = CasingWidth * CasingHeight / 144.0
                    fltTotalPrice = oCommon.LookupPricingDim(strInstallationClips, "3", fltPVCWinSize, 0.0, oPricingReturnCode, iPriceBookID)


                ElseIf (bInsulated = True) And (blnUltraPro) And (Not (bIsForgent Or strMainSeries = "Teutonic Series" Or (bIsFSCSlidingDoor And strClipsQuestion = "Complementary Forgent - Glastra"))) Then
                    '4 1/8 fin to slide on has a length of 8" for a product size of 24x24 (running 4" and length 8")
                    Dim fltLFQty As Single = 0.0

                    ' Insulated frames are priced only when blnUltraPro is set, as a count of
                    ' 8-inch pieces on both sides of each dimension. For a 24 by 24 rough opening,
                    ' width gives 24 / 8 = 3 times 2 = 6 and height adds another 6, so 12 pieces
                    ' are multiplied by the table "4" "Yes" unit price. Insulated frames without
                    ' Energy Performance keep a price of 0.
                    fltLFQty = MathHelpers.Round(fltRoughOpeningWidth / 8.0, 1) * 2.0

                    'MAIN ADD FOR FIRST UNIT - run up and down on width min 16"
                    fltLFQty = fltLFQty + MathHelpers.Round(fltRoughOpeningHeight / 8.0, 1) * 2

                    fltTotalPrice = fltLFQty * oCommon.LookupPricingDim("Yes", "4", 0.0, 0.0, oPricingReturnCode, iPriceBookID)

                End If
            End If
            'Allow Forgent to have h option since the may not all come with insulated frames
        ElseIf bIsForgent Or strMainSeries = "Teutonic Series" Then

            ' Forgent and Teutonic get one flat table "4" "Forgent" price whenever a clip option
            ' is set, with no dependence on size.
            If strInstallationClips <> "None" Then
                fltTotalPrice = oCommon.LookupPricingDim("Forgent", "4", 0.0, 0.0, oPricingReturnCode, iPriceBookID)
            End If
        Else
            Dim fltMultiplier As Single
            Dim fltAddedPrice As Single
            Dim fltPartQTY As Single

            ' This branch covers Vivante units and the Complementary Forgent - Glastra sliding
            ' door. The price is the part price times a quantity from the
            ' VivanteInstallationClipQty custom value times a cost multiplier; for example 2.5 × 8
            ' × 1.2 = 24, then passed through MathHelpers.Round.
            fltMultiplier = oWLParent.LookupPricingAttr("Installation Clips Cost Multiplier", "1667", "-", "-", iPriceBookID)
            fltAddedPrice = oWLParent.LookupPricingAttr("Yes", "1669", "-", "-", iPriceBookID)
            fltPartQTY = CSSharedFunctions.CustomValue("VivanteInstallationClipQty", oCommon, oWLParent)
            fltTotalPrice = fltAddedPrice * fltPartQTY * fltMultiplier
            fltTotalPrice = MathHelpers.Round(fltTotalPrice, 1)

        End If
        Return fltTotalPrice

SkipRestOfCode:

    End Function
#End Region


#Region "Interior Casing Parts"
    ''' <summary>
    ''' Returns the interior casing price for a door, taken from table "145" for 30-wide units or
    ''' "146" for all others. The table is keyed by nominal height, casing species and casing
    ''' choice.
    ''' </summary>
    Private Function InteriorDoorCasingPrice(oCommon As VSACommon, oWindow As Window) As Single
        Dim iPriceBookID As Integer
        Dim bIs30Width As Boolean
        Dim oWLParent As Window
        Dim oWrappingParent As AVSAWrapping
        Dim oQGC As QuestionGroup
        Dim fltTotalPrice As Single = 0.0

        'Get the Subunit's pricing book id
        iPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        'get the window's parent to see if we have device system
        oWLParent = oWindow
        Do While Not oWLParent.ParentWindow Is Nothing
            oWLParent = oWLParent.ParentWindow
        Loop
        oWrappingParent = oWLParent.ParentWrapping

        oQGC = oWrappingParent.QuestionGroups("Casing-Jambs-Trim")

        ' With no visible Casing-Jambs-Trim questions on the wrapping, the casing option cannot be
        ' set, so the price is 0.
        If oQGC Is Nothing OrElse Not oQGC.HasVisibleQuestions() Then
            Return fltTotalPrice
        End If
        Dim strInteriorCasing As String = GetQuestionCurrentBackEndValue(oWrappingParent, "Casing-Jambs-Trim", "Interior Casing/Accessories")
        Dim strInteriorCasingSpeciesFinishColor As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Casing/Accessories Species")
        Dim strDoorHeight As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)
        'param: returns 6-8, 7-0 or 8-0                                    
        Dim strPriceParam As String
        bIs30Width = CC_Is30Width(oWindow)

        strPriceParam = ""
        ' The nominal size is matched in the order 6-8, 7-0, 8-0. A size matching none of them
        ' leaves an empty height key, which is still passed to the lookup.
        If strDoorHeight.Contains("6-8") Then
            strPriceParam = "6-8"
        ElseIf strDoorHeight.Contains("7-0") Then
            strPriceParam = "7-0"
        ElseIf strDoorHeight.Contains("8-0") Then
            strPriceParam = "8-0"
        End If

        ' Only a real casing choice is priced; "None" and an empty answer both give 0.
        If Not strInteriorCasing = "None" And Not strInteriorCasing = "" Then
            If bIs30Width Then
                fltTotalPrice = oCommon.LookupPricingAttr(strPriceParam, "145", strInteriorCasingSpeciesFinishColor, strInteriorCasing, iPriceBookID)
            Else
                fltTotalPrice = oCommon.LookupPricingAttr(strPriceParam, "146", strInteriorCasingSpeciesFinishColor, strInteriorCasing, iPriceBookID)
            End If
        End If

        Return fltTotalPrice

    End Function
#End Region


#Region "Helpers"
    ''' <summary>
    ''' Collects oW and the windows after it in oWS.Windows order that join the list through a
    ''' standard mull. Windows before oW are never looked at, and if oW is not in the set the list
    ''' stays empty. A window is added only if it shares a mull with one already collected, so a
    ''' chain joins only in the order the set lists it.
    ''' </summary>
    Private Function CreateCasingWindowList(oWS As Windowset, oW As Window) As WindowList
        Dim oNewWL As New WindowList
        Dim oTempW As Window
        Dim bStartAdding As Object
        Dim bFoundEndMull As Object

        bStartAdding = False
        bFoundEndMull = False

        For Each oTempW In oWS.Windows
            If oTempW Is oW Then
                bStartAdding = True
            End If
            If bStartAdding = True Then
                ' The starting window goes in unconditionally so that later windows have something
                ' to join against.
                If oNewWL.Count = 0 Then
                    'Add the window
                    oNewWL.Add(oTempW)
                Else
                    'Check if we should add the window or not
                    If ShouldWindowBePartofList(oNewWL, oTempW) Then
                        oNewWL.Add(oTempW)
                    End If
                End If
            End If
        Next
        Return oNewWL

    End Function
    ''' <summary>
    ''' Returns True as soon as oW shares a standard mull with any listed window on any of the four
    ''' facing sides. The empty Then branches fall through to Return True, and only the Else branch
    ''' skips to the next listed window.
    ''' </summary>
    Private Function ShouldWindowBePartofList(oWList As WindowList, oW As Window) As Boolean
        Dim oTempW As Window
        For Each oTempW In oWList
            'Check to see if the existing window has a common mull
            If VerifyCommonMull(oTempW.LeftMulls, oW.RightMulls, "Standard Mull") Then
            ElseIf VerifyCommonMull(oTempW.RightMulls, oW.LeftMulls, "Standard Mull") Then
            ElseIf VerifyCommonMull(oTempW.TopMulls, oW.BottomMulls, "Standard Mull") Then
            ElseIf VerifyCommonMull(oTempW.BottomMulls, oW.TopMulls, "Standard Mull") Then
            Else
                Continue For
            End If
            Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Two lists share a mull only when the very same Mull object appears in both and its selected
    ''' option has the given back-end name. A mull with no selected option is skipped, and when no
    ''' match is found the function falls off the end and returns the Boolean default False.
    ''' </summary>
    Private Function VerifyCommonMull(oMullList1 As MullList, oMullList2 As MullList, strMullOption As String) As Boolean
        Dim tmpMull As Mull
        Dim tmpMull2 As Mull

        For Each tmpMull In oMullList1
            For Each tmpMull2 In oMullList2
                If tmpMull Is tmpMull2 AndAlso Not tmpMull.SelectedMullOption Is Nothing AndAlso tmpMull.SelectedMullOption.BackendName = strMullOption Then
                    Return True
                End If
            Next tmpMull2
        Next tmpMull

    End Function
    ''' <summary>
    ''' Returns through sWidth and sHeight the bounding box of all windows in the list. For windows
    ''' at (0,0) 30×40 and (30,0) 30×40, the width is 60 − 0 = 60 and the height is 40.
    ''' </summary>
    Private Sub GetTotalWindowListWidthHeight(oWList As WindowList, ByRef sWidth As Single, ByRef sHeight As Single)
        Dim oW As Window
        Dim sMinX As Single
        Dim sMaxX As Single
        Dim sMinY As Single
        Dim sMaxY As Single

        ' The ±9999 starting values assume coordinates inside that range. An empty list leaves
        ' them unchanged, giving −9999 − 9999 = −19998 for both outputs.
        sMinX = 9999
        sMaxX = -9999
        sMinY = 9999
        sMaxY = -9999

        For Each oW In oWList
            If sMinX > oW.StartX Then
                sMinX = oW.StartX
            End If
            If sMinY > oW.StartY Then
                sMinY = oW.StartY
            End If
            If sMaxX < oW.StartX + oW.Width Then
                sMaxX = oW.StartX + oW.Width
            End If
            If sMaxY < oW.StartY + oW.Height Then
                sMaxY = oW.StartY + oW.Height
            End If
        Next
        sWidth = sMaxX - sMinX
        sHeight = sMaxY - sMinY
    End Sub


    ''' <summary>
    ''' Prices the HP modification kit from table "189" using three keys built here: a window-type
    ''' code, a finish code and a sub-type code. Only units whose frame or sash is included, and
    ''' that are not folding, are priced. Any other unit returns 0.
    ''' </summary>
    Private Function HPModPrice(oCommon As VSACommon, ByVal oWindow As Window) As Single

        'Get the price book
        Dim PriceBook As Integer = GetPriceBookID(oWindow.LibraryObject)

        Dim fltTotalPrice As Single = 0
        Dim strWin As String = ""
        Dim strFin As String = "Milenix"
        Dim strSub As String = "-"
        If (CC_IsSubUnitIncludedFrame(oWindow) Or CC_IsSubUnitIncludedSash(oWindow)) And Not CC_IsFoldingDoorOrWindow(oWindow) Then
            Dim bIsCasement As Boolean = CC_IsCasement(oWindow)
            Dim bIsAwning As Boolean
            bIsAwning = CC_IsAwning(oWindow)
            Dim bIsFrenchCasement As Boolean = CC_IsFrenchCasement(oWindow)
            Dim bIsCasementAwningPicture As Boolean
            bIsCasementAwningPicture = CC_IsCasementAwningPicture(oWindow)
            Dim bIsCasementAwningTransom As Boolean
            bIsCasementAwningTransom = CC_IsCasementAwningTransom(oWindow)
            Dim bIsDoubleHung As Boolean
            bIsDoubleHung = CC_IsDoubleHung(oWindow)
            Dim bIsSingleHung As Boolean
            bIsSingleHung = CC_IsSingleHung(oWindow)
            Dim bIsSingleSliding As Boolean
            bIsSingleSliding = CC_IsSingleSliding(oWindow)
            Dim bIsDoubleSliding As Boolean
            bIsDoubleSliding = CC_IsDoubleSliding(oWindow)
            Dim bIsTripleSliding As Boolean
            bIsTripleSliding = CC_IsTripleSliding(oWindow)
            Dim bIsQuadSliding As Boolean
            bIsQuadSliding = CC_IsQuadSliding(oWindow)
            Dim bIsDoubleSingleHungStudio As Boolean
            bIsDoubleSingleHungStudio = CC_IsDoubleSingleHungStudio(oWindow)
            Dim bIsDoubleHungStudio As Boolean
            bIsDoubleHungStudio = CC_IsDoubleHungStudio(oWindow)
            Dim bIsSingleHungStudio As Boolean
            bIsSingleHungStudio = CC_IsSingleHungStudio(oWindow)
            Dim bIsDoubleSingleHungTransom As Boolean
            bIsDoubleSingleHungTransom = CC_IsDoubleSingleHungTransom(oWindow)
            Dim bIsExteriorDoor As Boolean = CC_IsExteriorDoor(oWindow)
            Dim bIsSwingingDoorTransom As Boolean
            bIsSwingingDoorTransom = CC_IsSwingingDoorTransom(oWindow)
            Dim bIsSlidingDoor As Boolean
            bIsSlidingDoor = CC_IsSlidingDoor(oWindow)
            Dim bIsSlidingDoorTransom As Boolean
            bIsSlidingDoorTransom = CC_IsSlidingDoorTransom(oWindow)
            Dim bIsVistaLuxe As Boolean
            bIsVistaLuxe = CC_IsVistaLuxe(oWindow)
            Dim strHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
            Dim strMod As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
            Dim strOperatorType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation")
            Dim strPanelThickness As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness")
            Dim strPerformance As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")
            Dim bIsVinyl As Boolean
            bIsVinyl = CC_IsVinyl(oWindow)
            'check for HP series
            If bIsVinyl Then
                ' Vinyl units switch the finish key from "Milenix" to "KVW". For example, a vinyl
                ' single hung looks up ("SH", "KVW", "-").
                strFin = "KVW"
            End If

            ' And binds tighter than Or, so this branch takes S-hinged casements or awnings, plus
            ' every casement-awning picture or transom whatever its hinging.
            If (bIsCasement Or bIsAwning) And strHinging = "S" Or (bIsCasementAwningPicture Or bIsCasementAwningTransom) Then
                strWin = "S"
                If strMod.Contains("Push Out") Then
                    strSub = "Push Out"
                Else

                    If oWindow.SeriesName = "Ultra Series" Then
                        strSub = "Ultra"
                    End If
                End If
            ElseIf (bIsCasement And ((strHinging = "L" Or strHinging = "R"))) Or bIsFrenchCasement Then
                strWin = "VC"
                If strMod.Contains("Push Out") Then
                    strSub = "Push Out"
                Else

                    If oWindow.SeriesName = "Ultra Series" Then
                        strSub = "Ultra"
                    End If
                End If

            ElseIf bIsAwning And strHinging = "V" Then
                strWin = "VA"
                If strMod.Contains("Push Out") Then
                    strSub = "Push Out"
                Else
                    If oWindow.SeriesName = "Ultra Series" Then
                        strSub = "Ultra"
                    End If
                End If

            ElseIf bIsSingleHung And bIsVinyl Then
                ' Vinyl single hungs are tested before the general hung branch, so they get "SH"
                ' rather than "DH".
                strWin = "SH"

            ElseIf bIsDoubleHung Or bIsSingleHung Then
                strWin = "DH"
                If strMod.Contains("Sterling") Then
                    strSub = "Sterling"
                ElseIf strMod.Contains("Magnum") Then
                    strSub = "Magnum"
                ElseIf strMod.Contains("Majesta") Then
                    strSub = "Majesta"
                ElseIf strMod.Contains("Old World") Then
                    strSub = "Old World"
                End If
            ElseIf bIsSingleSliding Or bIsDoubleSliding Or bIsTripleSliding Or bIsQuadSliding Then
                ' Every sliding window, whether single, double, triple or quad, uses the same "SL"
                ' / "916" key pair.
                strWin = "SL"
                strSub = "916"
            ElseIf bIsDoubleSingleHungTransom Then
                strWin = "DHT"
            ElseIf bIsDoubleHungStudio Or bIsSingleHungStudio Or bIsDoubleSingleHungStudio Then
                strWin = "DHS"
                If strMod.Contains("Sterling") Then
                    strSub = "Sterling"
                ElseIf strMod.Contains("Magnum") Then
                    strSub = "Magnum"
                ElseIf strMod.Contains("Majesta") Then
                    strSub = "Majesta"
                End If
            ElseIf (strMod = "Garden-Aire") Or ((strMod = "Complementary Forgent - Wood") Or bIsVistaLuxe) And bIsSlidingDoor Then
                If strPerformance = "High Performance" Then
                    strWin = "GA-HP"
                ElseIf strPerformance.Contains("Modified Performance") Then
                    strWin = "GA-MP"
                ElseIf strPerformance = "High Performance - Not Rated" Then
                    strWin = "GA-HPNR"
                End If
            ElseIf bIsExteriorDoor And ((strOperatorType = "Outswing") Or (strOperatorType = "Inswing")) Then
                strWin = "XM"
                If strHinging = "S" Or strHinging = "SDLT" Then
                    strSub = "S"
                ElseIf strPanelThickness = "2 1/4""" Then
                    strSub = "2 1/4"""
                End If

            ElseIf (bIsSwingingDoorTransom And ((strOperatorType.Contains("Outswing") Or strOperatorType.Contains("Inswing")))) Or bIsSlidingDoorTransom Then

                strWin = "XMT"

            End If
            ' If no branch matched, strWin is still empty and the lookup runs with that empty key.
            fltTotalPrice = oCommon.LookupPricingAttr(strWin, "189", strFin, strSub, PriceBook)
        End If
        Return fltTotalPrice
    End Function
    ''' <summary>
    ''' Prices HP glass from table "253" by the square footage of this window's glass. The unit type
    ''' and the glass answer come from the top-level window, but the size and the tempered answer
    ''' come from oWindow itself.
    ''' </summary>
    Private Function HPGlassPrice(oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fltGlassPrice As Single = 0
        Dim HPGlassSpec As String
        Dim HPWinGlass As String
        Dim GlassSize As Single
        Dim PriceBook As Integer

        Dim oTempW As Window
        oTempW = oWindow
        Do While Not oTempW.ParentWindow Is Nothing
            oTempW = oTempW.ParentWindow
        Loop


        'Get the Subunit's pricing book id
        PriceBook = GetPriceBookID(oWindow.LibraryObject)
        Dim bIsSubUnitIncludedGlass As Object = CC_IsSubUnitIncludedGlass(oWindow)
        HPWinGlass = GetQuestionCurrentBackEndValue(oTempW, "Glass", "Glass")
        ' Any "No Glass" answer on the top-level window overrides the included-glass check, so the
        ' price is 0.
        If HPWinGlass.Contains("No Glass") Then
            bIsSubUnitIncludedGlass = False
        End If
        If bIsSubUnitIncludedGlass Then
            Dim bIsCasement As Boolean = CC_IsCasement(oTempW)
            Dim bIsFrenchCasement As Boolean = CC_IsFrenchCasement(oTempW)
            Dim bIsAwning As Boolean
            bIsAwning = CC_IsAwning(oTempW)
            Dim bIsCasementAwningPicture As Boolean
            bIsCasementAwningPicture = CC_IsCasementAwningPicture(oTempW)
            Dim bIsCasementAwningTransom As Boolean
            bIsCasementAwningTransom = CC_IsCasementAwningTransom(oTempW)
            Dim bsVinyl As Boolean = CC_IsVinyl(oTempW)
            Dim strTempGlass As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Tempered")
            'Find the glass spec needed to order
            GlassSize = oWindow.Width * oWindow.Height / 144
            HPGlassSpec = ""
            If bIsCasement Or bIsFrenchCasement Or bIsAwning Or bIsCasementAwningTransom Or bIsCasementAwningPicture And Not bsVinyl Then
                ' Single glazing qualifies below 15 square feet when untempered or below 33 when
                ' tempered. Other glazing qualifies below 33 square feet. Larger glass gets no
                ' spec, so its price stays 0.
                If (HPWinGlass = "Single Glazed") And ((GlassSize < 15 And strTempGlass.Contains("No")) Or (GlassSize < 33 And strTempGlass.Contains("Yes"))) Then
                    HPGlassSpec = "SGL"
                ElseIf Not (HPWinGlass = "Single Glazed") And GlassSize < 33 Then
                    HPGlassSpec = "INS"
                End If

                If HPGlassSpec <> "" Then
                    ' Per-square-foot price times size, passed to MathHelpers.Round with 0.05.
                    fltGlassPrice = MathHelpers.Round((GlassSize * oCommon.LookupPricingAttr(HPGlassSpec, "253", "-", "-", PriceBook)), 0.05)
                End If
            End If

        End If
        Return fltGlassPrice
    End Function
#End Region

End Class
