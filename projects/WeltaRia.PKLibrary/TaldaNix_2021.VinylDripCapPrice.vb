' Computes add-on prices for a window line item: a drip cap charge for a mulled group, plus three
' radius charges (frame, panel, and whole unit or sash) for curved-top units. Each function reads
' the window's setup through CC_ predicate helpers, question answers and custom values. It then
' picks a pricing key from the series, shape, width, model and what is being sold, and fetches
' prices from DataAccess in the window's price book. Each function starts its result at 0 and
' returns 0 when no case applies. Option Strict Off lets the late-bound Object values work, and
' lets a Boolean be compared with the string "True".
Option Strict Off
Option Explicit On

Imports WeltaRia.Data
Imports WeltaRia.VSA
Imports TormeVex
Imports System.Math
Imports ZALDETIA.DataAccessInterface.IDataAccess

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary


#Region "Helper Methods"


    ''' <summary>
    ''' Prices drip cap once per sub mull group. The group is found from the first window in
    ''' oCommon, and a price is computed only when that window is also the group's first WID.
    ''' Forgent takes a per-foot price over the group's mull box width when the wrapping shows a
    ''' visible "No" drip cap answer. Latitude groups, and Windquest groups with a mull kit, that
    ''' contain a WindowMull take a per-foot price over the summed drip cap length of every WID. Any
    ''' other case returns 0.
    ''' </summary>
    Private Function VinylDripCapPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim iPricebook As Integer
        Dim iReturnCode As PricingReturnCodes
        Dim dSMGMullBoxWidth As Single
        Dim dPriceEach As Single
        Dim dDripCapLineItemPrice As Single
        Dim oSMG As MullHelpers.SubMullGroup
        Dim dDripCapForgentLineItemPriceLookup As Single
        Dim sBaseColor As String
        Dim sFrameExtColor As String
        Dim sMullProfile As String

        ' Default result; each early Exit Function below returns this 0.
        VinylDripCapPrice = 0

        ' The price book ID comes from the window being priced and keys every lookup in this
        ' function.
        iPricebook = GetPriceBookID(oWindow.LibraryObject)

        'Helper code to get mull types into the subgroup
        oSMG = MullHelpers.GetSMGFromWindow(oCommon.Windows(0))

        'Only price drip cap if first wid in group
        If oSMG.WIDs(0) IsNot oCommon.Windows(0) Then
            ' Windows other than the group's first return 0, so the group charge is added once
            ' even when this runs for every window in the group.
            Exit Function
        End If

        'Initialize
        dPriceEach = 0
        dDripCapLineItemPrice = 0
        dDripCapForgentLineItemPriceLookup = 0

        'Forgent.
        If oWindow.SeriesName = "Forgent Series" Then
            ' Each level of the Casing-Jambs-Trim, Drip Cap, No chain is tested for Nothing before
            ' the next is read, so a wrapping without the group, question or answer yields 0
            ' instead of an error. A price is set only when the No answer is visible.
            If Not oWindow.ParentWrapping Is Nothing Then
                'Only exists when custom shape or exterior arch
                If Not oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim") Is Nothing Then
                    'Required for all invisible wrapping (rough openings)
                    If Not oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Drip Cap") Is Nothing Then
                        'If Q group exists
                        If Not oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Drip Cap").Answers("No") Is Nothing Then
                            'If answer exits
                            If oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Drip Cap").Answers("No").Visible Then
                                'If specified portion of invisible wrapping
                                '1367 Special Case: Drip cap is not covered when a "None" is selected for the trim option
                                dPriceEach = 0
                                sMullProfile = ""
                                ' Mull box width of the whole sub mull group, treated as inches
                                ' and turned into feet below.
                                dSMGMullBoxWidth = CSSharedFunctions.CustomValue("CalculateSMGMullBoxWidth", oCommon, oWindow)
                                sBaseColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Base Color")
                                sFrameExtColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Film Frame Color")
                                ' The pricing key is the base color when the exterior film frame
                                ' color is None; otherwise it is the fixed key Film.
                                If sFrameExtColor = "None" Then sMullProfile = sBaseColor Else sMullProfile = "Film"

                                ' Per-foot price keyed by the profile chosen above, in the
                                ' window's price book.
                                dPriceEach = DataAccess.LookupPricingAttr(sMullProfile, "1755", "-", "-", iPricebook)
                                ' Per-foot price times width in feet; e.g. 3.10 per foot over a
                                ' 50-inch box gives 3.10 * 50 / 12 = 12.9166.
                                dDripCapForgentLineItemPriceLookup = dPriceEach * (dSMGMullBoxWidth / 12)
                                ' Rounded with a 0.05 step toward the nearest value, so 12.9166
                                ' becomes 12.90.
                                dDripCapForgentLineItemPriceLookup = SharedLibrary.MathHelpers.Round(dDripCapForgentLineItemPriceLookup, 0.05, GeneralMath.RoundDirection.Nearest)
                                VinylDripCapPrice = dDripCapForgentLineItemPriceLookup
                            End If
                        End If
                    End If
                End If
            End If

            ' Forgent always leaves here, whether or not a price was set, so it never reaches the
            ' Latitude and Windquest logic.
            Exit Function
        End If


        '***********************************************************

        'Windquest / Latitude

        '***********************************************************

        Dim sNormDripOrEndCap As Object

        Dim dMullLengthTotal As Single
        Dim oMull As Mull
        Dim oMullLocal As Mull
        Dim bContainsMullKit As Boolean
        Dim bContainsNonVinyl As Boolean
        Dim oWID As Window
        Dim bExteriorDoor As Boolean
        Dim bHasTransomOption As Boolean
        Dim oAWindow As AWindow

        ''Windquest and Latitude.

        If oWindow.SeriesName = "Windquest Series" Then  'ask 1569 
            ' Mull kit detection runs for Windquest only, so the flag stays False for every other
            ' series, including Latitude.
            For Each oMullLocal In oSMG.Mulls
                If Not oMullLocal.SelectedMullOption Is Nothing Then
                    If oMullLocal.SelectedMullOption.BackendName = "Mull Kit" Then
                        ' With Option Strict Off the string True converts to the Boolean True; the
                        ' later comparisons with "True" convert the same way.
                        bContainsMullKit = "True"
                    End If
                End If
            Next oMullLocal
        End If

        'Loop through and validate
        For Each oMull In oSMG.Mulls
            ' Set when any mull in the group is a WindowMull; drip cap below is priced only when
            ' at least one is present.
            If oMull.MullType = MullTypes.WindowMull Then
                bContainsNonVinyl = True
            End If
        Next oMull

        bExteriorDoor = False
        bHasTransomOption = False

        ' The door and transom flags cover every WID in the group. One exterior door or
        ' swinging-door transom anywhere in the group switches Latitude to the HP key.
        For Each oWID In oSMG.WIDs
            If CC_IsExteriorDoor(oWID) Then
                bExteriorDoor = True
            End If
            If CC_IsSwingingDoorTransom(oWID) Then
                bHasTransomOption = True
            End If
        Next

        '1445 Removed the check for Extendable: not needed. 
        If (oWindow.SeriesName = "Latitude Series" Or bContainsMullKit = "True") And bContainsNonVinyl Then
            'Do for all WIDs not just the parent, starting at parent
            dMullLengthTotal = 0

            ' Sums the per-unit drip cap length over all WIDs of the group, parent first, as the
            ' length basis for the single group charge.
            For Each oAWindow In oSMG.WIDs

                dMullLengthTotal += CSSharedFunctions.CustomValue("ReturnManawaDripCapLengthPerUnit", oCommon, oAWindow)

            Next oAWindow

            ' A zero total leaves the result at 0.
            If dMullLengthTotal > 0 Then

                '1446 Removed the check for extendable to check only for Length. 
                dDripCapLineItemPrice = 0 'ask 1557
                ' Key choice: Latitude without doors or transoms uses Drip Cap, a Windquest mull
                ' kit uses its own key, and Latitude with a door or transom uses Drip Cap HP. The
                ' mull kit flag is set only for Windquest, so given the outer condition one of
                ' these three branches always matches.
                If oWindow.SeriesName = "Latitude Series" And Not bExteriorDoor And Not bHasTransomOption Then
                    dDripCapLineItemPrice = DataAccess.LookupPricingDim("Drip Cap", "67", 0, 0, iReturnCode, iPricebook)
                ElseIf bContainsMullKit = "True" Then
                    dDripCapLineItemPrice = DataAccess.LookupPricingDim("Windquest0drip", "46", 0, 0, iReturnCode, iPricebook)
                ElseIf oWindow.SeriesName = "Latitude Series" And (bExteriorDoor Or bHasTransomOption) Then
                    dDripCapLineItemPrice = DataAccess.LookupPricingDim("Drip Cap HP", "67", 0, 0, iReturnCode, iPricebook)
                End If

                '1446 Removed the check for extendable to check only for Length. 
                sNormDripOrEndCap = dMullLengthTotal / 12
                ' Length in inches over 12 gives feet. E.g. 36 + 48 = 84 inches is 7 feet, and at
                ' 2.13 per foot the charge is 14.91, which rounds to 14.90. sNormDripOrEndCap is
                ' an Object, so this multiply is late bound.
                dDripCapLineItemPrice = dDripCapLineItemPrice * sNormDripOrEndCap
                dDripCapLineItemPrice = SharedLibrary.MathHelpers.Round(dDripCapLineItemPrice, 0.05, GeneralMath.RoundDirection.Nearest)
                VinylDripCapPrice = dDripCapLineItemPrice
            End If

        End If


    End Function


    ''' <summary>
    ''' Returns an exterior door frame radius add, and only when CC_NeedStdRadiusAdd is true for the
    ''' window. Half-round and quarter-round doors use HC\QTR keys, and eyebrow and quarter-eyebrow
    ''' doors use SEG keys. The key is then chosen by the first of the one- to four-wide tests that
    ''' is true and priced by series ID. Non-doors, other shapes, and units for which no width test
    ''' is true return 0.
    ''' </summary>
    Private Function RadiusFrameAdd(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        'Add Radius Frame
        '1192

        Dim bNeedStdRadius As Boolean
        Dim bIsOneWide As Boolean
        Dim bIsTwoWide As Boolean
        Dim bIsThreeWide As Boolean
        Dim bIsFourWide As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsHalfRound As Boolean
        Dim bIsQuarterRound As Boolean
        Dim bIsEyeBrow As Boolean
        Dim bIsQuarterEyeBrow As Boolean
        Dim dPriceEach As Single
        Dim iPricebook As Integer
        Dim oParentWindow As Window

        RadiusFrameAdd = 0

        oParentWindow = oWindow
        Do While Not oParentWindow.ParentWindow Is Nothing
            oParentWindow = oParentWindow.ParentWindow
        Loop

        ' Price book from the window's library object, used for every lookup here.
        iPricebook = GetPriceBookID(oWindow.LibraryObject)

        '1321 In place fix for 1357.
        bNeedStdRadius = CC_NeedStdRadiusAdd(oWindow)

        ' The width predicates are tested in order from one to four below, so if more than one
        ' were true the narrowest key would win.
        bIsOneWide = CC_IsOneWide(oWindow)
        bIsTwoWide = CC_IsTwoWide(oWindow)
        bIsThreeWide = CC_IsThreeWide(oWindow)
        bIsFourWide = CC_IsFourWide(oWindow)
        bIsExteriorDoor = CC_IsExteriorDoor(oWindow)
        bIsHalfRound = CC_IsHalfRound(oWindow)
        bIsQuarterRound = CC_IsQuarterRound(oWindow)
        bIsEyeBrow = CC_IsEyebrow(oWindow)
        bIsQuarterEyeBrow = CC_IsQuarterEyebrow(oWindow)

        Dim Series_ID As String
        ' Series ID is the third lookup argument, so each width and shape key is priced per
        ' series.
        Series_ID = oWindow.SeriesID

        'Insitu Radius
        If bNeedStdRadius Then
            ' Round shapes are checked before eyebrow shapes, so a window flagged as both gets the
            ' HC\QTR price.
            If bIsExteriorDoor And (bIsHalfRound Or bIsQuarterRound) Then
                If bIsOneWide Then
                    dPriceEach = DataAccess.LookupPricingAttr("Radius - XD Frame - 1Wide - HC\QTR 2017", "0", Series_ID, "", iPricebook)
                    RadiusFrameAdd = dPriceEach
                ElseIf bIsTwoWide Then
                    dPriceEach = dataaccess.LookupPricingAttr("Radius - XD Frame - 2Wide - HC\QTR 2017", "0", Series_ID, "", iPricebook)
                    RadiusFrameAdd = dPriceEach
                ElseIf bIsThreeWide Then
                    dPriceEach = DataAccess.LookupPricingAttr("Radius - XD Frame - 3Wide - HC\QTR 2017", "0", Series_ID, "", iPricebook)
                    RadiusFrameAdd = dPriceEach
                ElseIf bIsFourWide Then
                    dPriceEach = DataAccess.LookupPricingAttr("Radius - XD Frame - 4Wide - HC\QTR 2017", "0", Series_ID, "", iPricebook)
                    RadiusFrameAdd = dPriceEach

                End If
            ElseIf bIsExteriorDoor And (bIsEyeBrow Or bIsQuarterEyeBrow) Then
                If bIsOneWide Then
                    dPriceEach = DataAccess.LookupPricingAttr("Radius - XD Frame - 1Wide - SEG\QSEG 2017", "0", Series_ID, "", iPricebook)
                    RadiusFrameAdd = dPriceEach
                ElseIf bIsTwoWide Then
                    dPriceEach = DataAccess.LookupPricingAttr("Radius - XD Frame - 2Wide - SEG\QSEG 2017", "0", Series_ID, "", iPricebook)
                    RadiusFrameAdd = dPriceEach
                ElseIf bIsThreeWide Then
                    dPriceEach = DataAccess.LookupPricingAttr("Radius - XD Frame - 3Wide - SEG\QSEG 2017", "0", Series_ID, "", iPricebook)
                    RadiusFrameAdd = dPriceEach
                ElseIf bIsFourWide Then
                    dPriceEach = DataAccess.LookupPricingAttr("Radius - XD Frame - 4Wide - SEG\QSEG 2017", "0", Series_ID, "", iPricebook)
                    RadiusFrameAdd = dPriceEach
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns a door panel radius add under the same gate as RadiusFrameAdd: a standard radius add
    ''' is needed and the window is an exterior door. There is no width split. One HC\QTR key covers
    ''' half and quarter rounds and one SEG key covers eyebrows, each looked up by sash material.
    ''' Anything else returns 0.
    ''' </summary>
    Private Function RadiusPanelAdd(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        'Add Radius Panel
        '1192

        Dim bNeedStdRadius As Boolean
        Dim bExteriorDoor As Boolean
        Dim bIsHalfRound As Boolean
        Dim bIsQuarterRound As Boolean
        Dim bIsEyeBrow As Boolean
        Dim bIsQuarterEyeBrow As Boolean

        Dim iPricebook As Integer
        Dim SashMat As String
        Dim oParentWindow As Window

        RadiusPanelAdd = 0
        oParentWindow = oWindow
        Do While Not oParentWindow.ParentWindow Is Nothing
            oParentWindow = oParentWindow.ParentWindow
        Loop

        iPricebook = GetPriceBookID(oWindow.LibraryObject)

        '1321 In place fix for 1357.
        bNeedStdRadius = CC_NeedStdRadiusAdd(oWindow)

        bExteriorDoor = CC_IsExteriorDoor(oWindow)
        bIsHalfRound = CC_IsHalfRound(oWindow)
        bIsQuarterRound = CC_IsQuarterRound(oWindow)
        bIsEyeBrow = CC_IsEyebrow(oWindow)
        bIsQuarterEyeBrow = CC_IsQuarterEyebrow(oWindow)

        SashMat = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False)
        ' The lookups below are keyed by the Sash Material answer of the Unit question group.
        SashMat = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")


        Dim dPriceEach2 As Single
        dPriceEach2 = 0
        If bNeedStdRadius Then
            ' Round shapes are tested before eyebrow shapes, matching the order in RadiusFrameAdd.
            If bExteriorDoor And (bIsHalfRound Or bIsQuarterRound) Then

                    dPriceEach2 = DataAccess.LookupPricingAttr("Radius - XD Panel - HC\QTR Wood\Extr 2017", "0", SashMat, "", iPricebook)
                    RadiusPanelAdd = dPriceEach2

            ElseIf bExteriorDoor And (bIsEyeBrow Or bIsQuarterEyeBrow) Then

                    dPriceEach2 = DataAccess.LookupPricingAttr("Radius - XD Panel - SEG\QSEG 2017", "0", SashMat, "", iPricebook)
                    RadiusPanelAdd = dPriceEach2

            End If
        End If

    End Function

    ''' <summary>
    ''' Computes the radius add for hung, studio, casement and sash-kit products, again only when a
    ''' standard radius add is needed and the unit is not a standard round top. Separate blocks
    ''' price the whole unit in dRadiusUnitAdd and the sash part in dRadiusCSTotal. The result then
    ''' depends on what is sold: a complete unit gets the unit add, a loose frame gets unit minus
    ''' sash, and a loose sash or sash kit gets the sash part. Majesta products are finally scaled
    ''' by a looked-up multiplier.
    ''' </summary>
    Private Function RadiusUnitAdd(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        '1192
        '1432 Added Label Choice for R in Q
        Dim bNeedStdRadius As Boolean
        Dim iPricebook As Integer

        '1127' Radius Needs to be broken out from special codes because of its 9ft Max Footage.
        Dim bIsDoubleHung As Boolean
        Dim bIsSingleHung As Boolean
        Dim bIsDblSnglHung As Boolean
        Dim bIsDoubleSlider As Boolean
        Dim bIsTripleSlider As Boolean
        Dim bIsHalfRound As Boolean
        Dim bIsQuarterRound As Boolean
        Dim bIsEyeBrow As Boolean
        Dim bIsQuarterEyeBrow As Boolean
        Dim bIsGothic As Boolean
        Dim oParentWindow As Window
        Dim bIsSashKit As Boolean
        Dim bisframe As Boolean
        Dim bIsUnitCas As Boolean
        Dim bIsCasementTransom As Boolean
        Dim bIsFrenchCasement As Boolean
        Dim bIsInswingFrenchCasement As Boolean
        Dim bIsInswingCasement As Boolean
        Dim bIsOperable As Boolean
        Dim bIsStandardRoundTop As Boolean
        Dim bIsStandardDrop As Boolean
        Dim bIsMajestaProduct As Boolean
        Dim bIsOWClassic As Boolean
        Dim sUnitCallWidth As String
        Dim oDimension As Dimension
        Dim bisTiltTurn As Boolean
        Dim bCsmtProfileDoorTransom As Boolean
        Dim bIsCompleteUnit As Boolean
        Dim bIsLooseFrame As Boolean
        Dim bIsLooseSash As Boolean
        Dim bIsSUAll As Boolean
        Dim bIsSUBottom As Boolean
        Dim sMajestaModel As String
        Dim sSashMat As String
        Dim sSeries_ID As String
        Dim dAddPriceStat As Single
        Dim dAddPriceVent As Single
        Dim dRadiusUnitAdd As Single
        Dim dRadiusSashKitAdd As Single
        Dim dRadiusSegTransLow As Single
        Dim dRadiusCSTotal As Single
        Dim dAddPriceInswingFrenchCS As Single
        Dim dAddPriceInswingCS As Single
        Dim dAddPriceFrenchCS As Single
        Dim dAddPriceHCCS As Single
        Dim dAddPriceHCCS2 As Single
        Dim dRadiusPriceHCCS As Single
        Dim dRadiusPriceHCCS2 As Single
        Dim dRadiusPriceFrenchHCCS As Single
        Dim dAddPriceGothicCS As Single
        Dim dRadiusPriceFrenchSegCS As Single
        Dim dRadiusPriceSegCSVent As Single
        Dim dRadiusPriceSegCSVent2 As Single
        Dim dRadiusPriceSegCSStat As Single
        Dim dRadiusPriceSegCSStat2 As Single
        Dim dRadiusPriceSegStatNonStd As Single
        Dim dRadiusCSSashKitHC As Single
        Dim dRadiusCSSashKitSeg As Single


        ' Accumulators start at 0, so branches that set only one part of a sum add nothing for the
        ' other part.
        dRadiusSashKitAdd = 0
        dAddPriceHCCS = 0
        dAddPriceHCCS2 = 0
        dRadiusPriceFrenchSegCS = 0

        '1179'
        oParentWindow = oWindow
        ' Walks up the ParentWindow links to the top window. The stationary and venting counts
        ' below are taken from it, so they describe the whole assembly rather than this child.
        Do While Not oParentWindow.ParentWindow Is Nothing
            oParentWindow = oParentWindow.ParentWindow
        Loop

        iPricebook = GetPriceBookID(oWindow.LibraryObject)

        ' Gate for the whole function; when false, none of the blocks run and the result stays 0.
        bNeedStdRadius = CC_NeedStdRadiusAdd(oWindow)
        '1179'

        bIsHalfRound = CC_IsHalfRound(oWindow)
        bIsQuarterRound = CC_IsQuarterRound(oWindow)
        bIsEyeBrow = CC_IsEyebrow(oWindow)
        bIsQuarterEyeBrow = CC_IsQuarterEyebrow(oWindow)
        bIsGothic = CC_IsGothic(oWindow)
        bIsDoubleHung = CC_IsDoubleHung(oWindow)
        bIsSingleHung = CC_IsSingleHung(oWindow)
        bIsDblSnglHung = CC_IsDoubleSingleHungStudio(oWindow)
        bIsDoubleSlider = CC_IsDoubleSlider(oWindow)
        bIsTripleSlider = CC_IsTripleSlider(oWindow)
        bIsSashKit = CC_IsSashKit(oWindow)
        bIsUnitCas = CC_IsCasementProduct(oWindow)
        bIsCasementTransom = CC_IsCasementTransomPicture(oWindow)
        bIsFrenchCasement = CC_IsFrenchCasement(oWindow)
        bIsInswingFrenchCasement = CC_IsInswingFrenchCasement(oWindow)
        bIsInswingCasement = CC_IsInswingCasement(oWindow)
        bIsStandardRoundTop = CC_IsStandardRoundTop(oWindow)
        bIsStandardDrop = CC_IsStandardDrop(oWindow)
        bIsMajestaProduct = CC_IsMajestaProduct(oWindow)
        bIsOWClassic = CC_IsOWClassic(oWindow)
        bisTiltTurn = CC_IsTiltTurn(oWindow)
        bCsmtProfileDoorTransom = CC_CsmtProfileDoorTransom(oWindow)
        bIsCompleteUnit = CC_IsCompleteUnit(oWindow)
        bIsLooseFrame = CC_IsLooseFrame(oWindow)
        bIsLooseSash = CC_IsLooseSash(oWindow)
        bIsSUAll = CC_IsSUAll(oWindow)
        bIsSUBottom = CC_IsSUBottom(oWindow)

        sSeries_ID = oWindow.SeriesID

        'Insitu Radius
        'SETTING VARIABLES 
        '1446 Added lookup for Unit Call Width

        sUnitCallWidth = "Custom"
        ' Call width defaults to Custom when the dimension has no current answer. Every std drop
        ' key below also requires a non-Custom call width, so custom sizes fall back to non-std
        ' drop prices.
        oDimension = oWindow.Dimensions("Call Width")
        If Not oDimension.CurrentAnswer Is Nothing Then
            sUnitCallWidth = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
        End If

        ' The model answer drives the Magnum and Majesta branches by exact string match, except in
        ' the studio sash block, which uses Contains.
        sMajestaModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        ' The Pricing Lookup answer is the key for the material-based lookups below.
        sSashMat = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False)

        bisframe = False
        bIsOperable = False

        ' Loose frame and loose sash are exclusive here; if both predicates were true, the frame
        ' reading wins.
        If bIsLooseFrame Then
            bisframe = True
        ElseIf bIsLooseSash Then
            bIsOperable = True
        End If

        'If unit casement product, set as true for frenchies but force to zero for studio trans (cosmetic studio transom hack)
        If bCsmtProfileDoorTransom Then
            ' Casement profile door transoms are priced as casement transoms. Forcing standard
            ' drop off sends their segment prices to the non-std drop keys.
            bIsUnitCas = True
            bIsCasementTransom = True
            bIsStandardDrop = False
        End If

        'variables reset for safety
        dRadiusUnitAdd = 0
        dRadiusSegTransLow = 0
        dRadiusCSTotal = 0
        dAddPriceStat = 0
        dAddPriceVent = 0


        '****************************************************************************
        '1213
        Dim iNumStat As Object
        Dim iNumVent As Object
        ' The counts come back as Object and are compared and multiplied late bound, which Option
        ' Strict Off allows.
        iNumStat = CSSharedFunctions.CustomValue("ReturnNumberStat", oCommon, oParentWindow)
        iNumVent = CSSharedFunctions.CustomValue("ReturnNumberVenting", oCommon, oParentWindow)


        'RADIUS DOUBLE & SINGLE HUNG
        '4/9 ask 1557
        If bNeedStdRadius And Not bIsStandardRoundTop Then
            ' Unit block: runs for complete units and for loose frames that are not sash kits, and
            ' writes dRadiusUnitAdd.
            If (bIsCompleteUnit Or (bisframe And Not bIsSashKit)) Then
                If (bIsDoubleHung Or bIsSingleHung) Then
                    If bIsHalfRound Or bIsQuarterRound Then
                        ' Standard hung units look up by series ID, while Magnum-profile, Majesta
                        ' and OW Classic units use the Magnum key by sash material. Each branch
                        ' matches only the exact model strings it lists.
                        If Not sMajestaModel = "Magnum" And Not sMajestaModel = "Match Magnum Profile" And Not bIsMajestaProduct And Not bIsOWClassic And Not bIsSashKit Then
                            dRadiusUnitAdd = DataAccess.LookupPricingAttr("Radius - DH\SH HC\QTR 2017", "0", sSeries_ID, "", iPricebook)
                        ElseIf (sMajestaModel = "Magnum" Or sMajestaModel = "Match Magnum Profile" Or bIsMajestaProduct Or bIsOWClassic) And Not bIsSashKit Then  'ref 1025
                            dRadiusPriceHCCS = DataAccess.LookupPricingAttr("Radius - Magnum DH\DHS HC 2017", "0", sSashMat, "", iPricebook)
                            dRadiusUnitAdd = dRadiusPriceHCCS
                        End If
                    ElseIf bIsEyeBrow Or bIsQuarterEyeBrow Then
                        If Not sMajestaModel = "Magnum" And Not sMajestaModel = "Match Magnum Profile" And Not bIsMajestaProduct And Not bIsOWClassic And Not bIsSashKit Then
                            ' Segment pricing uses the std drop key only for a standard drop with
                            ' a named call width; otherwise it uses the non-std drop key.
                            If bIsStandardDrop And Not sUnitCallWidth = "Custom" Then
                                dRadiusSegTransLow = DataAccess.LookupPricingAttr("Radius - DH\SH SEGMENT - std drop 2017", "0", sSeries_ID, "", iPricebook)
                                dRadiusUnitAdd = dRadiusSegTransLow
                            Else
                                dRadiusSegTransLow = DataAccess.LookupPricingAttr("Radius - DH\SH SEGMENT - non-std drop 2017", "0", sSeries_ID, "", iPricebook)
                                dRadiusUnitAdd = dRadiusSegTransLow
                            End If
                        ElseIf (sMajestaModel = "Magnum" Or sMajestaModel = "Majesta" Or sMajestaModel = "Match Magnum Profile" Or bIsMajestaProduct Or bIsOWClassic) And Not bIsSashKit Then
                            dRadiusSegTransLow = DataAccess.LookupPricingAttr("Radius - Magnum DH SEG 2017", "0", sSashMat, "", iPricebook)
                            dRadiusUnitAdd = dRadiusSegTransLow
                        End If
                    End If
                ElseIf bIsDblSnglHung Then
                    ' Studio hung units follow the same round and segment split, using the DHS
                    ' keys.
                    If bIsHalfRound Or bIsQuarterRound Then
                        If Not sMajestaModel = "Match Magnum Profile" And Not sMajestaModel = "Match Majesta Product" And Not bIsOWClassic Then
                            dRadiusSegTransLow = DataAccess.LookupPricingAttr("Radius - DHS HC\QTR 2017", "0", sSeries_ID, "", iPricebook)
                            dRadiusUnitAdd = dRadiusSegTransLow
                        ElseIf sMajestaModel = "Match Magnum Profile" Or sMajestaModel = "Match Majesta Product" Or bIsOWClassic Then
                            dRadiusSegTransLow = DataAccess.LookupPricingAttr("Radius - Magnum DH\DHS HC 2017", "0", sSashMat, "", iPricebook)
                            dRadiusUnitAdd = dRadiusSegTransLow
                        End If
                    ElseIf bIsEyeBrow Or bIsQuarterEyeBrow Then
                        If Not sMajestaModel = "Match Magnum Profile" And Not sMajestaModel = "Match Majesta Profile" And Not bIsOWClassic Then
                            If bIsStandardDrop And Not sUnitCallWidth = "Custom" Then
                                dRadiusSegTransLow = DataAccess.LookupPricingAttr("Radius - DHS SEGMENT - std drop 2017", "0", sSeries_ID, "", iPricebook)
                                dRadiusUnitAdd = dRadiusSegTransLow
                            Else
                                dRadiusSegTransLow = DataAccess.LookupPricingAttr("Radius - DHS SEGMENT - non-std drop 2017", "0", sSeries_ID, "", iPricebook)
                                dRadiusUnitAdd = dRadiusSegTransLow
                            End If
                        ElseIf sMajestaModel = "Match Magnum Profile" Or sMajestaModel = "Match Majesta Profile" Or bIsOWClassic Then
                            dRadiusSegTransLow = DataAccess.LookupPricingAttr("Radius - Magnum DHS SEG 2017", "0", sSashMat, "", iPricebook)
                            dRadiusUnitAdd = dRadiusSegTransLow
                        End If
                    End If
                End If
            End If
            '****************************************************************************
            'SASH KIT
            '4/9 Ask 1557
            If bIsSashKit Or (((bIsOperable And Not bIsSUBottom) Or bisframe) And (bIsDoubleHung Or bIsSingleHung)) Then
                If bIsHalfRound And Not sMajestaModel = "Magnum" And Not sMajestaModel = "Majesta" And Not bIsOWClassic Then
                    dRadiusCSSashKitHC = DataAccess.LookupPricingAttr("Radius - Sash Kit - HC\QTR 2017", "0", sSashMat, "", iPricebook)
                    dRadiusSashKitAdd = dRadiusCSSashKitHC
                ElseIf bIsHalfRound And (sMajestaModel = "Magnum" Or sMajestaModel = "Majesta" Or bIsOWClassic) Then
                    dRadiusCSSashKitHC = DataAccess.LookupPricingAttr("Radius - DHS HC - Magnum SASH 2017", "0", sSeries_ID, "", iPricebook)
                    dRadiusSashKitAdd = dRadiusCSSashKitHC
                ElseIf bIsEyeBrow And Not sMajestaModel = "Magnum" And Not sMajestaModel = "Majesta" And Not bIsOWClassic Then
                    dRadiusCSSashKitSeg = DataAccess.LookupPricingAttr("Radius - Sash Kit - SEG 2017", "0", sSashMat, "", iPricebook)
                    dRadiusSashKitAdd = dRadiusCSSashKitSeg
                ElseIf bIsEyeBrow And (sMajestaModel = "Magnum" Or sMajestaModel = "Majesta" Or bIsOWClassic) Then
                    dRadiusCSSashKitSeg = DataAccess.LookupPricingAttr("Radius - Magnum DH SASH KIT SEG 2017", "0", sSashMat, "", iPricebook)
                    dRadiusSashKitAdd = dRadiusCSSashKitSeg
                End If
                ' The sash price is kept in dRadiusCSTotal so the frame case can subtract it
                ' later.
                dRadiusCSTotal = dRadiusSashKitAdd
            End If
            '****************************************************************************
            'DBL & SNGL HUNG STUDIO SASH
            '4/9 ask 1557
            If (bIsOperable Or bisframe) And bIsDblSnglHung Then
                If bIsEyeBrow And Not sMajestaModel = "Match Magnum Profile" And Not sMajestaModel = "Match Majesta Profile" And Not bIsOWClassic Then
                    If bIsStandardDrop And Not sUnitCallWidth = "Custom" Then
                        dRadiusCSTotal = DataAccess.LookupPricingAttr("Radius - DHS SEGMENT - std SASH 2017", "0", sSeries_ID, "", iPricebook)
                    Else
                        dRadiusCSTotal = DataAccess.LookupPricingAttr("Radius - DHS SEGMENT - non-std SASH 2017", "0", sSeries_ID, "", iPricebook)
                    End If
                ElseIf sMajestaModel.Contains("Magnum") Or sMajestaModel.Contains("Majesta") Or bIsOWClassic Then
                    If bIsEyeBrow Then
                        dRadiusCSTotal = DataAccess.LookupPricingAttr("Radius - DHS SEG - Magnum SASH 2017", "0", sSeries_ID, "", iPricebook)
                    Else
                        dRadiusCSTotal = DataAccess.LookupPricingAttr("Radius - DHS HC - Magnum SASH 2017", "0", sSeries_ID, "", iPricebook)
                    End If
                End If
            End If
            '****************************************************************************
            'CASEMENT & INSWING UNITS
            '4/9 ask 1557
            If bIsCompleteUnit Or bisframe Then
                If bIsInswingCasement Then
                    If bIsHalfRound Or bIsEyeBrow Then
                        dAddPriceInswingCS = DataAccess.LookupPricingAttr("Radius - Inswing CS 2017", "0", sSashMat, "", iPricebook)
                        dRadiusSashKitAdd = dAddPriceInswingCS
                        dRadiusUnitAdd = dRadiusSashKitAdd
                    End If
                ElseIf bIsInswingFrenchCasement Then
                    If bIsHalfRound Or bIsEyeBrow Then
                        dAddPriceInswingFrenchCS = DataAccess.LookupPricingAttr("Radius - Inswing French CS 2017", "0", sSashMat, "", iPricebook)
                        dRadiusSashKitAdd = dAddPriceInswingFrenchCS
                        dRadiusUnitAdd = dRadiusSashKitAdd
                    End If
                ElseIf bIsFrenchCasement Then
                    'ask 1863
                    If bIsHalfRound Then
                        ' For French casements a stationary count takes priority: when any
                        ' stationary sash exists, the vent price is not looked up.
                        If iNumStat > 0 Then
                            dRadiusPriceFrenchHCCS = DataAccess.LookupPricingAttr("Radius - CS Stat - HC\QTR 2017", "0", sSeries_ID, "", iPricebook)
                            dAddPriceHCCS = dRadiusPriceFrenchHCCS
                        ElseIf iNumVent > 0 Then
                            dRadiusPriceHCCS2 = DataAccess.LookupPricingAttr("Radius - CS Vent - HC\QTR 2017", "0", sSeries_ID, "", iPricebook)
                            dAddPriceHCCS2 = dRadiusPriceHCCS2
                        End If
                    ElseIf bIsEyeBrow Then
                        If iNumStat > 0 Then
                            dRadiusPriceSegStatNonStd = DataAccess.LookupPricingAttr("Radius - CS Stat - SEG non-std drop 2017", "0", sSeries_ID, "", iPricebook)
                            dAddPriceHCCS = dRadiusPriceSegStatNonStd
                        ElseIf iNumVent > 0 Then
                            dRadiusPriceSegCSVent2 = DataAccess.LookupPricingAttr("Radius - CS Vent - SEG non-std drop 2017", "0", sSeries_ID, "", iPricebook)
                            dAddPriceHCCS2 = dRadiusPriceSegCSVent2
                        End If
                    End If
                    ' The French CS material add is looked up for every French casement, even when
                    ' neither shape matched. It is summed with whichever stationary or vent add
                    ' was set, e.g. 60 stat + 0 vent + 45 French = 105.
                    dAddPriceFrenchCS = DataAccess.LookupPricingAttr("Radius - French CS 2017", "0", sSashMat, "", iPricebook)
                    dRadiusPriceFrenchSegCS = dAddPriceFrenchCS
                    dRadiusUnitAdd = dAddPriceHCCS + dAddPriceHCCS2 + dRadiusPriceFrenchSegCS
                ElseIf bIsUnitCas And Not bIsFrenchCasement Then
                    If bIsHalfRound Or bIsQuarterRound Then
                        ' A casement transom takes one stationary price; otherwise the stationary
                        ' price is multiplied by the stationary count.
                        If bIsCasementTransom Then
                            dRadiusPriceHCCS = DataAccess.LookupPricingAttr("Radius - CS Stat - HC\QTR 2017", "0", sSeries_ID, "", iPricebook)
                            dAddPriceHCCS = dRadiusPriceHCCS
                        ElseIf iNumStat > 0 Then
                            dRadiusPriceHCCS = DataAccess.LookupPricingAttr("Radius - CS Stat - HC\QTR 2017", "0", sSeries_ID, "", iPricebook)
                            dAddPriceHCCS = dRadiusPriceHCCS * iNumStat
                        End If
                        If iNumVent > 0 Then
                            dRadiusPriceHCCS2 = DataAccess.LookupPricingAttr("Radius - CS Vent - HC\QTR 2017", "0", sSeries_ID, "", iPricebook)
                            ' The vent add scales with the venting count. E.g. a stat price of 40
                            ' with 2 stationaries and a vent price of 55 with 3 vents gives 80 +
                            ' 165 = 245.
                            dAddPriceHCCS2 = dRadiusPriceHCCS2 * iNumVent
                        End If
                    ElseIf bIsGothic Then
                        ' Gothic shapes take one vent-named price, stored in the stationary slot,
                        ' whatever the counts.
                        dAddPriceGothicCS = DataAccess.LookupPricingAttr("Radius - CS Vent - Gothic 2017", "0", sSeries_ID, "", iPricebook)
                        dAddPriceHCCS = dAddPriceGothicCS
                    ElseIf bIsEyeBrow Or bIsQuarterEyeBrow Then
                        If bIsCasementTransom Then
                            If bIsStandardDrop And Not sUnitCallWidth = "Custom" Then
                                dRadiusPriceSegCSStat = DataAccess.LookupPricingAttr("Radius - CS Stat - SEG std drop 2017", "0", sSeries_ID, "", iPricebook)
                                dAddPriceHCCS = dRadiusPriceSegCSStat
                            Else
                                dRadiusPriceSegStatNonStd = DataAccess.LookupPricingAttr("Radius - CS Stat - SEG non-std drop 2017", "0", sSeries_ID, "", iPricebook)
                                dAddPriceHCCS = dRadiusPriceSegStatNonStd
                            End If
                        ElseIf iNumStat > 0 Then
                            If bIsStandardDrop And Not sUnitCallWidth = "Custom" Then
                                dRadiusPriceSegCSStat2 = DataAccess.LookupPricingAttr("Radius - CS Stat - SEG std drop 2017", "0", sSeries_ID, "", iPricebook)
                                dAddPriceHCCS = dRadiusPriceSegCSStat2 * iNumStat
                            Else
                                dRadiusPriceSegStatNonStd = DataAccess.LookupPricingAttr("Radius - CS Stat - SEG non-std drop 2017", "0", sSeries_ID, "", iPricebook)
                                dAddPriceHCCS = dRadiusPriceSegStatNonStd * iNumStat
                            End If
                        End If
                        ' In the segment branch the vent price is taken once, not scaled by the
                        ' venting count.
                        If iNumVent > 0 Then
                            If bIsStandardDrop And Not sUnitCallWidth = "Custom" Then
                                dRadiusPriceSegCSVent = DataAccess.LookupPricingAttr("Radius - CS Vent - SEG std drop 2017", "0", sSeries_ID, "", iPricebook)
                                dAddPriceHCCS2 = dRadiusPriceSegCSVent
                            Else
                                dRadiusPriceSegCSVent2 = DataAccess.LookupPricingAttr("Radius - CS Vent - SEG non-std drop 2017", "0", sSeries_ID, "", iPricebook)
                                dAddPriceHCCS2 = dRadiusPriceSegCSVent2
                            End If
                        End If
                    End If
                    ' Sum of the stationary and vent parts; the Gothic branch sets only the
                    ' stationary part.
                    dRadiusUnitAdd = dAddPriceHCCS2 + dAddPriceHCCS
                End If
            End If

            ' Casement sash block for loose sashes and frames; its result replaces any
            ' dRadiusCSTotal set by earlier blocks.
            If (bIsOperable Or bisframe) And bIsUnitCas Then
                If bIsHalfRound Or bIsQuarterRound Then
                    dRadiusCSSashKitHC = DataAccess.LookupPricingAttr("Radius - CS - HC SASH 2017", "0", sSeries_ID, "", iPricebook)
                    dRadiusCSTotal = dRadiusCSSashKitHC
                Else
                    If bIsStandardDrop And Not sUnitCallWidth = "Custom" Then
                        dRadiusCSSashKitSeg = DataAccess.LookupPricingAttr("Radius - CS - SEG std drop SASH 2017", "0", sSeries_ID, "", iPricebook)
                        dRadiusCSTotal = dRadiusCSSashKitSeg
                    Else
                        dRadiusCSSashKitSeg = DataAccess.LookupPricingAttr("Radius - CS - SEG non-std drop SASH 2017", "0", sSeries_ID, "", iPricebook)
                        dRadiusCSTotal = dRadiusCSSashKitSeg
                    End If
                    ' A French or inswing French segment sash with the SU All flag doubles the
                    ' sash price, e.g. 70 becomes 140.
                    If bIsFrenchCasement Or bIsInswingFrenchCasement Then
                        If bIsSUAll Then
                            dRadiusCSTotal = dRadiusCSTotal * 2
                        End If
                    End If
                End If
            End If
            '****************************************************************************
            'CS PULLING TOGETHER ALL STUFF
            '4/10 ask 1557
            If bIsCompleteUnit = True And Not bIsSashKit = True Then
                ' Final selection. E.g. with a unit add of 300 and a sash part of 120, a complete
                ' unit returns 300, a loose frame 180, and a loose sash or sash kit 120. A
                ' complete unit that is also a sash kit falls through to the sash part.
                dRadiusSashKitAdd = dRadiusUnitAdd
            ElseIf bisframe Then
                dRadiusSashKitAdd = dRadiusUnitAdd - dRadiusCSTotal
            ElseIf bIsOperable Or bIsSashKit Then
                dRadiusSashKitAdd = dRadiusCSTotal
            End If
            '****************************************************************************
            'MAJESTA PRICE MULTIPLIER
            If bIsMajestaProduct Then
                ' Majesta products multiply whichever amount was selected by a factor looked up by
                ' sash material, e.g. 180 * 1.15 = 207.
                dRadiusSashKitAdd = dRadiusSashKitAdd * DataAccess.LookupPricingAttr("Majesta Studio-Transom-Radius Base Price Mult 2017", "0", sSashMat, "", iPricebook)
            End If
            '****************************************************************************
            RadiusUnitAdd = dRadiusSashKitAdd
        End If
    End Function

#End Region


End Class
