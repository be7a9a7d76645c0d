' Prices optional extras for a window or door configuration: back priming of casing and frame, a
' rush request, interior door finishing, storm-window insert glass, and custom combination glass
' add-ons. Each function takes a Window, and most climb ParentWindow links to the root windowset.
' They read configurator answers with GetQuestionCurrentBackEndValue from the window or its
' wrapping, test the unit with CC_ predicates, and fetch rates through LookupPricingAttr using the
' price book from GetPriceBookID. Every function returns a Single that stays 0 when no priced
' option applies, so callers can add the results directly.
Imports System.Math
Imports WeltaRia

Partial Public Class Pricing_MM_2021
    Inherits VSAPKLibrary

    '*************************************************************************************************
    'Pricing Modules

    Private Function BackPrimePrice(ByVal oCommon As VSACommon _
    , ByVal oWindow As Window) As Single

        ' Stays 0 unless casing or frame back priming matches one of the two priced options below.
        Dim lBackPrimePrice As Single = 0
        Dim oWindowset As Window
        Dim PriceBookID As Integer
        Dim lExtrusionPart As Single = 0
        Dim oWrapping As AVSAWrapping
        Dim sCasingBackPrime As String
        Dim sFrameBackPrime As String
        'Find root ParentWindowset
        oWindowset = oWindow
        ' Walks up ParentWindow until it is Nothing, so oWindowset ends at the top window, whose
        ' ParentWrapping holds the casing answers; a window with no parent is its own root.
        Do While Not (oWindowset.ParentWindow Is Nothing)
            oWindowset = oWindowset.ParentWindow
        Loop
        'Set the wrapping
        oWrapping = oWindowset.ParentWrapping
        ' The price book comes from the window passed in, not from the root found above.
        PriceBookID = GetPriceBookID(oWindow.LibraryObject)

        ' Both answers are read from the wrapping rather than from the window.
        sCasingBackPrime = GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Back Priming of Casing", True)
        sFrameBackPrime = GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Back Priming of Frame", True)

        ' Primed Latex takes precedence: if casing is Primed Latex and frame is KP2 Primed, only
        ' the Primed Latex rate is returned, and the two parts are priced once, not summed. Any
        ' other answers on both sides return 0.
        If sCasingBackPrime = "Primed Latex" Or sFrameBackPrime = "Primed Latex" Then
            lBackPrimePrice = oWindow.LookupPricingAttr("Primed Latex", "10", "-", "-", PriceBookID)
        ElseIf sCasingBackPrime = "KP2 Primed" Or sFrameBackPrime = "KP2 Primed" Then
            lBackPrimePrice = oWindow.LookupPricingAttr("KP2 Primed", "10", "-", "-", PriceBookID)
        End If

        Return lBackPrimePrice

    End Function

    ''' <summary>
    ''' Returns a flat 999 whenever the Rush Request answer is anything other than No or empty, else
    ''' 0; no price book lookup is involved.
    ''' </summary>
    Private Function RushRequestPrice(ByVal oCommon As VSACommon _
        , ByVal oWindow As Window) As Single

        Dim oWindowset As Window
        Dim lRushRequestPrice As Single = 0
        Dim sRushRequest As String
        'Find root ParentWindowset
        oWindowset = oWindow
        Do While Not (oWindowset.ParentWindow Is Nothing)
            oWindowset = oWindowset.ParentWindow
        Loop
        ' The answer is read from the window itself, not from the root or its wrapping.
        sRushRequest = GetQuestionCurrentBackEndValue(oWindow, "Extrusion Component Parts", "Rush Request", True)

        ' Both "No" and an empty answer count as no rush, so an unanswered question adds nothing.
        If sRushRequest <> "No" And sRushRequest <> "" Then
            lRushRequestPrice = 999
        End If
        Return lRushRequestPrice
    End Function

    ''' <summary>
    ''' Builds a size key sSize2, a height key sHeight and a model key from the answers, then adds a
    ''' sash finishing rate and a frame finishing rate for the interior door type found; a part
    ''' whose finish is Unfinished contributes 0.
    ''' </summary>
    Private Function UnitFinishPrice(ByVal oCommon As VSACommon _
        , ByVal oWindow As Window) As Single

        Dim oWindowset As Window
        Dim oWrapping As AVSAWrapping
        Dim PriceBookID As Integer
        Dim lFinishPrice As Single = 0
        Dim sFrameFinish As String
        Dim sPanelStyle As String
        Dim sNomSize As String
        Dim sSashFinish As String
        Dim sPanelThickness As String
        Dim sInterCasing As String
        Dim sDoorModel As String
        Dim sFrameSpecies As String
        Dim iNumPanelsWide As Single
        Dim bIsUnitNotAvailable As Boolean
        Dim bIsInteriorSwingingDoor As Boolean
        Dim bIsInteriorByPassDoor As Boolean
        Dim bIsInteriorBifoldDoor As Boolean
        Dim bIsInteriorPocketDoor As Boolean
        Dim bIsInteriorCasedOpening As Boolean
        Dim bIsCompleteUnit As Boolean
        Dim bIsLooseSash As Boolean
        Dim bIsLooseFrame As Boolean

        'Find root ParentWindowset
        oWindowset = oWindow
        Do While Not (oWindowset.ParentWindow Is Nothing)
            oWindowset = oWindowset.ParentWindow
        Loop

        'Set the wrapping
        oWrapping = oWindowset.ParentWrapping
        PriceBookID = GetPriceBookID(oWindow.LibraryObject)

        ' Nominal Size is read with False as the last argument, while the other answers here pass
        ' True.
        sPanelStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)
        sNomSize = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)
        sFrameFinish = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Finish", True)
        sSashFinish = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Finish", True)
        sPanelThickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True)
        sInterCasing = GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True)
        sDoorModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        sFrameSpecies = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Frame Species", True)

        ' Each CC_ test runs on the root windowset, while the answers above are read from oWindow
        ' itself.
        bIsUnitNotAvailable = CC_UnitNotAvailableWithGlass(oWindowset)
        bIsInteriorSwingingDoor = CC_IsInteriorSwingingDoor(oWindowset)
        bIsInteriorByPassDoor = CC_IsInteriorByPassDoor(oWindowset)
        bIsInteriorBifoldDoor = CC_IsInteriorBifoldDoor(oWindowset)
        bIsInteriorPocketDoor = CC_IsInteriorPocketDoor(oWindowset)
        bIsInteriorCasedOpening = CC_IsInteriorCasedOpening(oWindowset)
        bIsCompleteUnit = CC_IsCompleteUnit(oWindowset)
        bIsLooseSash = CC_IsLooseSash(oWindowset)
        bIsLooseFrame = CC_IsLooseFrame(oWindowset)

        ' Both the parent windowset and its layout question must exist; otherwise iNumPanelsWide
        ' keeps its default 0, which later forces sSize2 to dbl.
        If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
            iNumPanelsWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If

        Dim sHeight As String = ""
        Dim sSize2 As String = ""
        Dim sModel1 As String = ""
        Dim bMultipanel As Boolean = False
        Dim bDoorWider_4ft As Boolean = False

        ' The first matching height token wins, so "2-8 x 6-8" gives sHeight "68"; a size with
        ' none of the three tokens leaves sHeight empty, and that empty key goes to the lookups.
        If sNomSize.Contains("6-8") Then
            sHeight = "68"
        ElseIf sNomSize.Contains("7-0") Then
            sHeight = "70"
        ElseIf sNomSize.Contains("8-0") Then
            sHeight = "80"
        End If
        ' Each token is a substring match against the whole nominal size, so it can match in
        ' either the width or the height part; for "2-8 x 6-8" the "2-8" token sets the flag.
        If sNomSize.Contains("1-0") Or _
            sNomSize.Contains("1-10") Or _
            sNomSize.Contains("1-2") Or _
            sNomSize.Contains("1-3") Or _
            sNomSize.Contains("1-4") Or _
            sNomSize.Contains("1-6") Or _
            sNomSize.Contains("1-8") Or _
            sNomSize.Contains("2-0") Or _
            sNomSize.Contains("2-10") Or _
            sNomSize.Contains("2-2") Or _
            sNomSize.Contains("2-4") Or _
            sNomSize.Contains("2-6") Or _
            sNomSize.Contains("2-8") Or _
            sNomSize.Contains("3-0") Then bDoorWider_4ft = True

        ' Only a listed token with exactly one panel wide yields sgl: "2-8 x 6-8" with one panel
        ' gives sgl, while the same size with two panels, or with a missing panel count of 0,
        ' gives dbl.
        If bDoorWider_4ft And iNumPanelsWide = 1 Then
            sSize2 = "sgl"
        Else
            sSize2 = "dbl"
        End If

        ' sModel1 is set only for complete units and loose sashes, the same cases in which the
        ' sash lookups below use it.
        If bIsCompleteUnit Or bIsLooseSash Then
            ' The thickness literals use a doubled quote for the inch mark and must match the
            ' stored answers exactly; Flush with any other thickness falls through to the glass
            ' test.
            If sDoorModel = "Flush" And (sPanelThickness = "1 3/8"" Hollow Core" Or sPanelThickness = "1 3/4"" Hollow Core") Then
                sModel1 = "flushhc"
            ElseIf sDoorModel = "Flush" And (sPanelThickness = "1 3/8"" Solid Core" Or sPanelThickness = "1 3/4"" Solid Core") Then
                sModel1 = "flushsc"
            ElseIf bIsUnitNotAvailable Then
                sModel1 = "panel"
            ElseIf Not bIsUnitNotAvailable Then
                sModel1 = "french"
            End If
        End If

        ' Any answer other than "None", including an empty one, sets bMultipanel True; the Boolean
        ' itself is passed as the first key of the frame lookups below.
        If sInterCasing <> "None" Then
            bMultipanel = True
        End If

        ' The branches are tested in this order and only one runs, so a unit flagged as more than
        ' one door type is priced only by the first matching branch.
        If bIsInteriorSwingingDoor Or bIsInteriorPocketDoor Then
            Dim lFrameUnfinishedPrice As Single = 0
            Dim lUnitUnfinishedPrice As Single = 0
            If (bIsCompleteUnit Or bIsLooseSash) And sSashFinish <> "Unfinished" Then
                lUnitUnfinishedPrice = oWindow.LookupPricingAttr(sModel1, "126", sSize2, sHeight, PriceBookID)
            End If
            If (bIsCompleteUnit Or bIsLooseFrame) And sFrameFinish <> "Unfinished" Then
                ' For swinging and pocket doors a Primed frame species skips the frame rate; the
                ' bifold and bypass branches have no such check.
                If sFrameSpecies <> "Primed" Then
                    lFrameUnfinishedPrice = oWindow.LookupPricingAttr(bMultipanel, "127", sSize2, sHeight, PriceBookID)
                End If
            End If
            ' Example: a complete swinging unit with finished sash and frame and a non-Primed
            ' species returns the code 126 sash rate plus the code 127 frame rate for the same
            ' sSize2 and sHeight.
            lFinishPrice = lUnitUnfinishedPrice + lFrameUnfinishedPrice

        ElseIf bIsInteriorBifoldDoor Then
            Dim lFrameUnfinishedPrice As Single = 0
            Dim lUnitUnfinishedPrice As Single = 0

            ' Bifold uses code 129 for the sash and 128 for the frame, while bypass below reuses
            ' 126 for the sash with 128 for the frame.
            If (bIsCompleteUnit Or bIsLooseSash) And sSashFinish <> "Unfinished" Then
                lUnitUnfinishedPrice = oWindow.LookupPricingAttr(sModel1, "129", sSize2, sHeight, PriceBookID)
            End If
            If (bIsCompleteUnit Or bIsLooseFrame) And sFrameFinish <> "Unfinished" Then
                lFrameUnfinishedPrice = oWindow.LookupPricingAttr(bMultipanel, "128", sSize2, sHeight, PriceBookID)
            End If
            lFinishPrice = lUnitUnfinishedPrice + lFrameUnfinishedPrice

        ElseIf bIsInteriorByPassDoor Then
            Dim lFrameUnfinishedPrice As Single = 0
            Dim lUnitUnfinishedPrice As Single = 0

            If (bIsCompleteUnit Or bIsLooseSash) And sSashFinish <> "Unfinished" Then
                lUnitUnfinishedPrice = oWindow.LookupPricingAttr(sModel1, "126", sSize2, sHeight, PriceBookID)
            End If
            If (bIsCompleteUnit Or bIsLooseFrame) And sFrameFinish <> "Unfinished" Then
                lFrameUnfinishedPrice = oWindow.LookupPricingAttr(bMultipanel, "128", sSize2, sHeight, PriceBookID)
            End If
            lFinishPrice = lFrameUnfinishedPrice + lUnitUnfinishedPrice

        ElseIf bIsInteriorCasedOpening Then
            ' A cased opening skips the complete unit, loose sash and loose frame tests and prices
            ' only the frame, using sSize2 and sHeight from the same rules.
            If sFrameFinish <> "Unfinished" Then
                Dim lFrameUnfinishedPrice As Single = oWindow.LookupPricingAttr(bMultipanel, "128", sSize2, sHeight, PriceBookID)
                lFinishPrice = lFrameUnfinishedPrice
            End If
        End If

        Return lFinishPrice

    End Function

    ''' <summary>
    ''' Prices insert glass for storm-window combinations. It decides whether a priced glass insert
    ''' applies, measures the sash sub-units into areas floored at 2, and multiplies each area by
    ''' the code 520 rate for the chosen glass type. The parts are then combined according to the
    ''' window style and which inserts are selected.
    ''' </summary>
    Private Function StormWindowInsertGlassTypePrice(ByVal oCommon As VSACommon _
    , ByVal oWindow As Window) As Single
        Dim oWindowset As Window
        'Find root ParentWindowset
        oWindowset = oWindow
        Do While Not (oWindowset.ParentWindow Is Nothing)
            oWindowset = oWindowset.ParentWindow
        Loop
        Dim lTopUnitPriceArea As Single
        Dim lBottomUnitPriceArea As Single
        Dim lTotalPrice As Single
        Dim lLeftRightTopUnitPrice As Single
        Dim iLeftCenterTopUnitPrice As Single
        Dim lBottomPriceArea As Single
        Dim lLeftRightTopPriceArea As Single
        Dim lCenterTopPriceArea As Single
        Dim lLeftTopWidth As Single
        Dim lLeftTopHeight As Single
        Dim lCenterTopWidth As Single
        Dim lCenterTopHeight As Single
        Dim lLeftPriceArea As Single
        Dim lLeftTopPriceArea As Single
        Dim lCenterPriceArea As Single
        Dim iLeftCenterBottomUnitPrice As Single = 0
        Dim lTopPriceArea As Single = 0

        Dim sStormWindowInsertGlassType As String
        Dim sStormWindowCombination As String
        Dim bIsDoubleHung As Boolean
        Dim bIsSingleHung As Boolean
        Dim bIsDoubleSlider As Boolean
        Dim bIsTripleSlider As Boolean
        Dim bIsCompleteUnit As Boolean
        Dim bIsLooseCombination As Boolean
        Dim bIsSUCompleteCombination As Boolean
        Dim bIsSUAllGlassInserts As Boolean
        Dim bIsSULeftandRightGlassInserts As Boolean
        Dim bIsSUTopGlassInsert As Boolean
        Dim bIsSULeftGlassInsert As Boolean
        Dim bIsSUCenterGlassInsert As Boolean
        Dim bIsSURightGlassInsert As Boolean
        Dim bIsSUBottomGlassInsert As Boolean
        Dim sIsAPreviousGlassInsert As String
        Dim bIsGlassInsert As Boolean
        Dim iPriceBookID As Integer

        'Initial values
        lBottomPriceArea = 0
        lLeftRightTopPriceArea = 0
        lCenterTopPriceArea = 0

        'Clear out the variables. These variables need to be cleared out because of the various class variables defined.
        sIsAPreviousGlassInsert = False

        ' iPriceBookID comes from oWindow, while every CC_ test below runs on the root windowset.
        iPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        bIsDoubleHung = CC_IsDoubleHung(oWindowset)
        bIsSingleHung = CC_IsSingleHung(oWindowset)
        bIsDoubleSlider = CC_IsDoubleSlider(oWindowset)
        bIsTripleSlider = CC_IsTripleSlider(oWindowset)
        bIsCompleteUnit = CC_IsCompleteUnit(oWindowset)
        bIsLooseCombination = CC_IsLooseCombination(oWindowset)
        bIsSUCompleteCombination = CC_IsSUCompleteCombination(oWindowset)
        bIsSUAllGlassInserts = CC_IsSUAllGlassInserts(oWindowset)
        bIsSULeftandRightGlassInserts = CC_IsSULeftandRightGlassInserts(oWindowset)
        bIsSUTopGlassInsert = CC_IsSUTopGlassInsert(oWindowset)
        bIsSULeftGlassInsert = CC_IsSULeftGlassInsert(oWindowset)
        bIsSUCenterGlassInsert = CC_IsSUCenterGlassInsert(oWindowset)
        bIsSURightGlassInsert = CC_IsSURightGlassInsert(oWindowset)
        bIsSUBottomGlassInsert = CC_IsSUBottomGlassInsert(oWindowset)

        sStormWindowInsertGlassType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Storm Window Insert Glass Type", True)
        sStormWindowCombination = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Storm Window Combination", True)
        bIsGlassInsert = False
        ' Any one of the seven SU insert tests is enough to count the unit as having a glass
        ' insert.
        If bIsSUAllGlassInserts Or bIsSULeftandRightGlassInserts Or bIsSUTopGlassInsert Or bIsSULeftGlassInsert Or bIsSUCenterGlassInsert Or bIsSURightGlassInsert Or bIsSUBottomGlassInsert Then
            bIsGlassInsert = True
        End If
        ' Clear glass is never priced; for any other glass type, a priced insert applies when the
        ' combination answer is Yes, the unit is an SU complete combination, or a loose
        ' combination has at least one glass insert.
        If (sStormWindowCombination = "Yes" Or bIsSUCompleteCombination = True Or (bIsLooseCombination = True And bIsGlassInsert = True)) And sStormWindowInsertGlassType <> "Clear" Then
            sIsAPreviousGlassInsert = True
        End If

        'Reset heights and widths
        lLeftTopWidth = 9999999
        ' These 9999999 values hold until sashes are found; a style whose sashes are missing keeps
        ' them, and the area formula below then uses them in place of real dimensions.
        lLeftTopHeight = 9999999
        lCenterTopWidth = 9999999
        lCenterTopHeight = 9999999
        lLeftPriceArea = 9999999
        lLeftTopPriceArea = 9999999
        lCenterPriceArea = 9999999
        lTopUnitPriceArea = 0
        lBottomUnitPriceArea = 0
        lTotalPrice = 0
        lLeftRightTopUnitPrice = 0
        iLeftCenterTopUnitPrice = 0

        If sIsAPreviousGlassInsert Then
            If (bIsDoubleHung Or bIsSingleHung) Then
                ' For hung windows the first sash found sets the top area and the second sets the
                ' bottom area; with one sash, only the top gets real dimensions.
                Dim oSubs As WindowList = oWindowset.SubUnits.GetByType(SubUnitTypes.Sash)
                If oSubs.Count > 0 Then
                    lLeftTopWidth = oSubs(0).Width
                    lLeftTopHeight = oSubs(0).Height
                End If
                If oSubs.Count > 1 Then
                    lCenterTopWidth = oSubs(1).Width
                    lCenterTopHeight = oSubs(1).Height
                End If

                ' Area is width times height over 144, floored at 2: a 36 by 24 sash gives 864 /
                ' 144 = 6, while a 12 by 12 sash gives 1, which is raised to 2.
                lTopUnitPriceArea = lLeftTopWidth * lLeftTopHeight / 144
                If lTopUnitPriceArea < 2 Then lTopUnitPriceArea = 2
                'insert glass price sash bottom
                lBottomUnitPriceArea = lCenterTopWidth * lCenterTopHeight / 144
                If lBottomUnitPriceArea < 2 Then lBottomUnitPriceArea = 2

            ElseIf bIsDoubleSlider Then
                Dim oSubs As WindowList = oWindowset.SubUnits.GetByType(SubUnitTypes.Sash)
                If oSubs.Count > 0 Then
                    lLeftPriceArea = oSubs(0).Width
                    lLeftTopPriceArea = oSubs(0).Height
                End If
                ' A double slider is measured from the first sash only; 30 by 40 gives 1200 / 144
                ' = 8.33.
                lTotalPrice = lLeftPriceArea * lLeftTopPriceArea / 144
                If lTotalPrice < 2 Then lTotalPrice = 2

            ElseIf bIsTripleSlider Then
                Dim oSubs As WindowList = oWindowset.SubUnits.GetByType(SubUnitTypes.Sash)
                If oSubs.Count > 0 Then
                    lLeftPriceArea = oSubs(0).Width
                    lLeftTopPriceArea = oSubs(0).Height
                End If
                If oSubs.Count > 1 Then
                    ' The center width is the second sash width less 0.25, and the second sash
                    ' height replaces the first, so both areas share it: sashes 30 by 48 and 36 by
                    ' 48 give 30 * 48 / 144 = 10 and 35.75 * 48 / 144 = 11.92.
                    lCenterPriceArea = oSubs(1).Width - 0.25
                    lLeftTopPriceArea = oSubs(1).Height
                End If
                lLeftRightTopUnitPrice = lLeftPriceArea * lLeftTopPriceArea / 144
                If lLeftRightTopUnitPrice < 2 Then lLeftRightTopUnitPrice = 2

                iLeftCenterTopUnitPrice = lCenterPriceArea * lLeftTopPriceArea / 144
                If iLeftCenterTopUnitPrice < 2 Then iLeftCenterTopUnitPrice = 2
            End If

            '1/6/ widths heights and insert prices for top sashes
            If bIsDoubleHung Or bIsSingleHung Then
                ' Each part's price is its area times the code 520 rate for the glass type, passed
                ' to MathHelpers.Round with a 0.05 step and the Round_Up direction; top and bottom
                ' are tested separately, so a top-only insert leaves the bottom at 0.
                If bIsSUAllGlassInserts Or bIsSUTopGlassInsert Or bIsSUCompleteCombination Or (sStormWindowCombination = "Yes" And bIsCompleteUnit) Then
                    'insert glass price sash top
                    lTopPriceArea = lTopUnitPriceArea * DataAccess.LookupPricingAttr(sStormWindowInsertGlassType, "520", "-", "-", iPriceBookID)
                    lTopPriceArea = SharedLibrary.MathHelpers.Round(lTopPriceArea, 0.05, CommonLibrary.GeneralMath.RoundDirection.Round_Up)
                End If

                If bIsSUAllGlassInserts Or bIsSUBottomGlassInsert Or bIsSUCompleteCombination Or (sStormWindowCombination = "Yes" And bIsCompleteUnit) Then
                    'insert glass price sash bottom
                    lBottomPriceArea = lBottomUnitPriceArea * DataAccess.LookupPricingAttr(sStormWindowInsertGlassType, "520", "-", "-", iPriceBookID)
                    lBottomPriceArea = SharedLibrary.MathHelpers.Round(lBottomPriceArea, 0.05, CommonLibrary.GeneralMath.RoundDirection.Round_Up)
                End If
                ' The hung result is top plus bottom; for example, areas 6 and 2 at a rate of 3
                ' give 18 + 6 = 24, ignoring the rounding step.
                iLeftCenterBottomUnitPrice = lTopPriceArea + lBottomPriceArea
            ElseIf bIsDoubleSlider Then
                ' The single-sash price is always computed here, then doubled only for all
                ' inserts, a complete combination, or a Yes combination on a complete unit; any
                ' other selection prices one pane.
                lLeftRightTopPriceArea = lTotalPrice * DataAccess.LookupPricingAttr(sStormWindowInsertGlassType, "520", "-", "-", iPriceBookID)
                lLeftRightTopPriceArea = SharedLibrary.MathHelpers.Round(lLeftRightTopPriceArea, 0.05, CommonLibrary.GeneralMath.RoundDirection.Round_Up)
                If bIsSUAllGlassInserts Or bIsSUCompleteCombination Or (sStormWindowCombination = "Yes" And bIsCompleteUnit) Then
                    lLeftRightTopPriceArea = lLeftRightTopPriceArea * 2
                End If
                iLeftCenterBottomUnitPrice = lLeftRightTopPriceArea
            ElseIf bIsTripleSlider Then
                ' Left and right are priced whenever the center insert test is False, and also
                ' when the combination answer is Yes on a complete unit.
                If Not bIsSUCenterGlassInsert Or (sStormWindowCombination = "Yes" And bIsCompleteUnit) Then
                    lLeftRightTopPriceArea = lLeftRightTopUnitPrice * DataAccess.LookupPricingAttr(sStormWindowInsertGlassType, "520", "-", "-", iPriceBookID)
                    lLeftRightTopPriceArea = SharedLibrary.MathHelpers.Round(lLeftRightTopPriceArea, 0.05, CommonLibrary.GeneralMath.RoundDirection.Round_Up)
                End If

                If bIsSUCompleteCombination Or bIsSUAllGlassInserts Or bIsSUCenterGlassInsert Or (sStormWindowCombination = "Yes" And bIsCompleteUnit) Then
                    lCenterTopPriceArea = iLeftCenterTopUnitPrice * DataAccess.LookupPricingAttr(sStormWindowInsertGlassType, "520", "-", "-", iPriceBookID)
                    lCenterTopPriceArea = SharedLibrary.MathHelpers.Round(lCenterTopPriceArea, 0.05, CommonLibrary.GeneralMath.RoundDirection.Round_Up)
                End If

                'Follow unit logic
                If bIsSUAllGlassInserts Or bIsSUCompleteCombination Or (sStormWindowCombination = "Yes" And bIsCompleteUnit) Then
                    ' The first matching selection sets the total: a full set is two side panes
                    ' plus the center, left and right is two side panes, a single left or right
                    ' insert is one side pane, and a center insert alone is the center pane. With
                    ' areas 10 and 11.92 at rate 2, a full set gives 20 * 2 + 23.83 = 63.83,
                    ' ignoring the rounding step.
                    iLeftCenterBottomUnitPrice = lLeftRightTopPriceArea * 2 + lCenterTopPriceArea
                ElseIf bIsSULeftandRightGlassInserts Then
                    iLeftCenterBottomUnitPrice = lLeftRightTopPriceArea * 2
                ElseIf bIsSULeftGlassInsert Or bIsSURightGlassInsert Then
                    iLeftCenterBottomUnitPrice = lLeftRightTopPriceArea
                ElseIf bIsSUCenterGlassInsert Then
                    iLeftCenterBottomUnitPrice = lCenterTopPriceArea
                End If
            End If
        End If

        ' Returns 0 when no priced insert applies or the style is neither hung nor a double or
        ' triple slider.
        Return iLeftCenterBottomUnitPrice

    End Function

    ''' <summary>
    ''' Returns the sum of two add-on amounts read with ReturnWindowAddonPrice from the
    ''' Hardware-Accessories category; for example, 12.50 and 7.50 give 20.
    ''' </summary>
    Private Function CustomStormWindowInsertGlassTypePrice(ByVal oCommon As VSACommon _
    , ByVal oWindow As Window) As Single
        Dim lCustomStormComboSGCommissionPrice As Single
        Dim lCustomStormComboSGShippingSetupPrice As Single
        Dim lCustomStormSGInsertComboPrice As Single
        Dim sProductCategory As String
        Dim sGroupQuestion As String

        sProductCategory = "Hardware-Accessories"
        sGroupQuestion = "Custom Combo Gls Type List Add-on"

        lCustomStormComboSGCommissionPrice = ReturnWindowAddonPrice(oWindow, sProductCategory, sGroupQuestion, False)
        lCustomStormComboSGShippingSetupPrice = ReturnWindowAddonPrice(oWindow, sProductCategory, "Custom Combo Gls Type Shipping/Setup List Add-on", False)


        ' When both amounts are 0 the empty branch leaves the result at its default 0, so the
        ' result is 0 either way.
        If lCustomStormComboSGCommissionPrice = 0 And lCustomStormComboSGShippingSetupPrice = 0 Then
        Else
            lCustomStormSGInsertComboPrice = lCustomStormComboSGCommissionPrice + lCustomStormComboSGShippingSetupPrice
        End If
        Return lCustomStormSGInsertComboPrice

    End Function


End Class
