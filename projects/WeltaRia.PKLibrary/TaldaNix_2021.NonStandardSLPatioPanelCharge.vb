' Computes non-standard panel surcharges for sliding patio units and for XD slabs, as private
' members of the partial TaldaNix_2021 pricing class. Each function reads yes/no traits through
' the CC_ helper checks and question answers through GetQuestionCurrentBackEndValue. It resolves a
' price book ID from the unit's LibraryObject, then picks pricing tables through DataAccess or
' through the window's own LookupPricingAttr. The patio function scales one dimension or attribute
' lookup by panel count, applies a per-series factor and can replace the result with a separate
' lookup. The two XD functions receive a slab but read most traits from its parent window, found
' with GetParentWindow(oSlab, 0); the longer one adds width, height and both-dimension charges and
' caps the sum with one more lookup. The functions share no state beyond their arguments and each
' returns a Single.
Imports WeltaRia.Data.DataHelpers

Imports WeltaRia

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Returns 0 when no table rule matches, because nStdPanelCharge is a Single that starts at 0
    ''' and stays there; 0 times the series factor is still 0. The value returned is the result
    ''' after series scaling and after the optional replacement lookup at the end.
    ''' </summary>
    Private Function NonStandardSLPatioPanelCharge(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        '**********************************************************************************************
        'Description:
        '  2016 Version
        'MOD: PI-40178 11-8-2019 method was coming up with null pointer exception
        '**********************************************************************************************
        Const sMethodName As String = "NonStandardPanelCharge"
        Dim oCurve As Window
        Dim sCurveMaterial As String
        Dim nPricebookID As Integer
        Dim oErrorCode As Data.PricingReturnCodes
        Dim CurveSize As String
        Dim sSubUnitType As String
        'function variables to hold true/false 
        Dim IsOneWide As Boolean
        Dim IsTwoWide As Boolean
        Dim IsThreeWide As Boolean
        Dim IsFourWide As Boolean
        Dim IsCustomWidthUnit As Boolean
        Dim IsFieldService As Boolean
        Dim IsCompleteUnit As Boolean
        Dim isLooseSash As Boolean
        Dim IsAllGlassSDL As Boolean
        Dim IsGAireAdjustedCutDownCharges As Boolean
        Dim nVantagelevel As Integer
        Dim nBaseWoodUpcharge As Single
        Dim nStdPanelCharge As Single
        Dim nStdPanelNoADCharge As Object
        Dim nPanelCharge As Single = 0
        Dim sSeriesName As String
        Dim sSeriesID As String
        Dim sPanelFinish As String
        Dim sDPType As String
        Dim IsTDL As Boolean


        ' oCurve is assigned the same Window reference as oWindow and is read only by the grille
        ' check further down.
        oCurve = oWindow
        Dim nPanelPrice As Single = 0.0
        nBaseWoodUpcharge = 0.0

        ' Each trait is read once, up front. The If/ElseIf chains below test one, two, three and
        ' four wide in that order, so if more than one flag were true, only the first match in the
        ' chain would choose the table or the divisor.
        IsOneWide = CC_IsOneWide(oWindow)
        IsTwoWide = CC_IsTwoWide(oWindow)
        IsThreeWide = CC_IsThreeWide(oWindow)
        IsFourWide = CC_IsFourWide(oWindow)
        IsCustomWidthUnit = CC_IsCustomWidthUnit(oWindow)
        IsFieldService = CC_IsFieldService(oWindow)
        IsCompleteUnit = CC_IsCompleteUnit(oWindow)
        isLooseSash = CC_IsLooseSash(oWindow)
        ' IsAllGlassSDL comes from CC_IsSUAll. It decides whether a loose sash is divided by the
        ' panel count in the non-TDL path or multiplied by it in the TDL path.
        IsAllGlassSDL = CC_IsSUAll(oWindow)
        ' When this flag is set, the whole computed charge is replaced by the lookup at the end of
        ' the function, whatever the series and TDL branches produced.
        IsGAireAdjustedCutDownCharges = CC_IsGAireAdjustedCutDownCharges(oWindow)

        sSeriesName = oWindow.SeriesName
        ' The series ID is turned into a string because the TDL lookup and the series factor
        ' lookup take it as an attribute key.
        sSeriesID = CStr(oWindow.SeriesID)

        ' The Hinging answer is stored as sCurveMaterial and is only compared with "AFA" to split
        ' the three-wide case. The Sash Material answer becomes sPanelFinish and, together with
        ' the Nominal Size answer, keys the AFA attribute lookup.
        sCurveMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        sPanelFinish = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
        CurveSize = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
        sDPType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True, "")
        ' Field service units take the "For Which Sub Unit" answer and all others take the "Sub
        ' Unit Type" answer. The result is used only as a non-empty test that gates the loose sash
        ' division.
        sSubUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "For Which Sub Unit", True, "")
        Dim subUnitType As String = ""
        If IsFieldService Then
            subUnitType = sSubUnitType
        Else
            subUnitType = sDPType
        End If
        ' One price book ID, taken from the window's LibraryObject, is passed to every lookup in
        ' this function so that all charges come from the same book.
        nPricebookID = GetPriceBookID(oWindow.LibraryObject)

        IsTDL = False
        With oCurve
            ' A GAI value of 20 on the grille application selects the TDL path. Any other value
            ' leaves IsTDL False and the per-series dimension tables are used instead.
            If .Grilleapp.GAI = 20 Then
                IsTDL = "True"
            End If
        End With

        ' Non-TDL path: a matching series name picks a width-by-height dimension table by panel
        ' count. A series name not listed here leaves the charge at 0.
        If Not IsTDL Then


            ' Series names are matched by exact string equality, so a name that differs in case or
            ' spacing falls through every branch.
            If sSeriesName = "Heritage Series" Then
                'Changed 4/2/14
                If IsOneWide Then
                    ' Dimension lookups pass the window's Width and Height with "0" as the second
                    ' key. Any error is written into oErrorCode by reference.
                    nStdPanelCharge = DataAccess.LookupPricingDim("HeritageGPNonStdPanelChargeINS12 2017", "0", oWindow.Width, oWindow.Height, oErrorCode, nPricebookID)
                ElseIf IsTwoWide Then
                    nStdPanelCharge = DataAccess.LookupPricingDim("HeritageGPNonStdPanelChargeINS2 2017", "0", oWindow.Width, oWindow.Height, oErrorCode, nPricebookID)
                ElseIf (IsThreeWide And Not sCurveMaterial = "AFA") Then
                    nStdPanelCharge = DataAccess.LookupPricingDim("HeritageGPNonStdPanelChargeINS3 2017", "0", oWindow.Width, oWindow.Height, oErrorCode, nPricebookID)
                ElseIf (IsThreeWide And sCurveMaterial = "AFA") Then
                    ' AFA three-wide units are priced by panel finish and nominal size instead of
                    ' by dimensions, and the single-panel value is doubled. For example, a
                    ' looked-up 75 becomes 150.
                    nStdPanelCharge = DataAccess.LookupPricingAttr("GA Panel Non-Std Size AFA 2017", "0", sPanelFinish, CurveSize, nPricebookID)
                    nStdPanelCharge = nStdPanelCharge * 2
                ElseIf IsFourWide Then
                    nStdPanelCharge = DataAccess.LookupPricingDim("HeritageGPNonStdPanelChargeINS4 2017", "0", oWindow.Width, oWindow.Height, oErrorCode, nPricebookID)
                End If
            ElseIf sSeriesName = "Ultra Series" Or sSeriesName = "VistaLuxe Collection" Then
                'Changed 4/2/14
                If IsOneWide Then
                    ' This branch covers two series names that share one set of tables, and it
                    ' keeps the same AFA split for three-wide units as the branch above.
                    nStdPanelCharge = DataAccess.LookupPricingDim("UltraGPNonStdPanelChargeINS12 2017", "0", oWindow.Width, oWindow.Height, oErrorCode, nPricebookID)
                ElseIf IsTwoWide Then
                    nStdPanelCharge = DataAccess.LookupPricingDim("UltraGPNonStdPanelChargeINS2 2017", "0", oWindow.Width, oWindow.Height, oErrorCode, nPricebookID)
                ElseIf (IsThreeWide And Not sCurveMaterial = "AFA") Then
                    nStdPanelCharge = DataAccess.LookupPricingDim("UltraGPNonStdPanelChargeINS3 2017", "0", oWindow.Width, oWindow.Height, oErrorCode, nPricebookID)
                ElseIf (IsThreeWide And sCurveMaterial = "AFA") Then
                    nStdPanelCharge = DataAccess.LookupPricingAttr("GA Panel Non-Std Size AFA 2017", "0", sPanelFinish, CurveSize, nPricebookID)
                    nStdPanelCharge = nStdPanelCharge * 2
                ElseIf IsFourWide Then
                    nStdPanelCharge = DataAccess.LookupPricingDim("UltraGPNonStdPanelChargeINS4 2017", "0", oWindow.Width, oWindow.Height, oErrorCode, nPricebookID)
                End If

            ElseIf sSeriesName = "Classic Series" Then
                ' This series has no four-wide table and no AFA split. A four-wide unit here keeps
                ' a charge of 0, and every three-wide unit uses the dimension table.
                If IsOneWide Then
                    nStdPanelCharge = DataAccess.LookupPricingDim("ClassicGPNonStdPanelChargeINS12 2017", "0", oWindow.Width, oWindow.Height, oErrorCode, nPricebookID)
                ElseIf IsTwoWide Then
                    nStdPanelCharge = DataAccess.LookupPricingDim("ClassicGPNonStdPanelChargeINS2 2017", "0", oWindow.Width, oWindow.Height, oErrorCode, nPricebookID)
                ElseIf IsThreeWide Then
                    nStdPanelCharge = DataAccess.LookupPricingDim("ClassicGPNonStdPanelChargeINS3 2017", "0", oWindow.Width, oWindow.Height, oErrorCode, nPricebookID)
                End If

            End If

            ' A loose sash that is not all-glass SDL, with a non-empty sub unit type, is charged
            ' for one panel only. The whole-unit table value is divided by the panel count, so a
            ' three-wide value of 300 becomes 100. One-wide units are never divided.
            If isLooseSash And Not IsAllGlassSDL And Not subUnitType = "" Then
                If IsTwoWide Then
                    ' This division uses the value from whichever series table matched above. If
                    ' no series matched, the division is 0 / 2 and stays 0.
                    nStdPanelCharge = nStdPanelCharge / 2
                ElseIf IsThreeWide Then
                    nStdPanelCharge = nStdPanelCharge / 3
                ElseIf IsFourWide Then
                    nStdPanelCharge = nStdPanelCharge / 4
                End If
            End If
        ElseIf IsTDL Then
            'Insulated OR FAT
            'For TDL for species upcharge , do not add specie upcharge 
            nStdPanelCharge = DataAccess.LookupPricingAttr("Non-std SL Patio panel - TDL 2017", "0", sSeriesID, "", nPricebookID)

            ' The TDL charge comes from a single per-series attribute lookup keyed by series ID.
            ' It is multiplied by the panel count only for complete units or for loose all-glass
            ' SDL sashes. For example, a three-wide complete unit with a looked-up 40 gives 120,
            ' while a one-wide unit or a loose sash that is not all-glass keeps the single value.
            If IsTwoWide And (IsCompleteUnit Or (isLooseSash And IsAllGlassSDL)) Then
                nStdPanelCharge = nStdPanelCharge * 2
            ElseIf IsThreeWide And (IsCompleteUnit Or (isLooseSash And IsAllGlassSDL)) Then
                nStdPanelCharge = nStdPanelCharge * 3
            ElseIf IsFourWide And (IsCompleteUnit Or (isLooseSash And IsAllGlassSDL)) Then
                nStdPanelCharge = nStdPanelCharge * 4
            End If
        End If


        ' The series factor applies after both the TDL and the non-TDL paths, but only for the
        ' three series names tested here. Other series skip both the factor and the rounding.
        If sSeriesName = "Ultra Series" Or sSeriesName = "Heritage Series" Or sSeriesName = "VistaLuxe Collection" Then
            ' This lookup passes an empty table name and key "1799", keyed by series ID, and its
            ' result is used as a multiplier. For example, a charge of 120 with a factor of 1.1
            ' becomes 132 before rounding.
            nStdPanelNoADCharge = DataAccess.LookupPricingAttr("", "1799", sSeriesID, "", nPricebookID)
            ' nStdPanelNoADCharge is declared As Object, so this multiplication is resolved at run
            ' time and the result is converted back to Single on assignment.
            nStdPanelCharge = nStdPanelCharge * nStdPanelNoADCharge
            nStdPanelCharge = SharedLibrary.MathHelpers.Round(nStdPanelCharge, 1, 2) 'Round to 1
        End If

        '' *************************** 11006-20100414
        If IsGAireAdjustedCutDownCharges Then
            ' The three keys start as "-". The width key is filled only for two-, three- or
            ' four-wide units, the hinge key only for custom-width units, and the material key
            ' always stays "-".
            Dim sWide As String = "-"
            Dim sHinge As Object = "-"
            Dim sMat As Object = "-"
            If IsTwoWide Then
                sWide = "2Wide"
            ElseIf IsThreeWide Then
                sWide = "3Wide"
            ElseIf IsFourWide Then
                sWide = "4Wide"
            End If
            If IsCustomWidthUnit Then
                sHinge = "Both"
            End If
            ' This overwrites every earlier result, including the series factor. It uses the
            ' window's own LookupPricingAttr with key "617" rather than DataAccess. For example, a
            ' custom-width two-wide unit looks up ("2Wide", "617", "Both", "-").
            nStdPanelCharge = oWindow.LookupPricingAttr(sWide, "617", CStr(sHinge), CStr(sMat), nPricebookID)
        End If
        '' *************************** 11006-20100414

        nPanelCharge = nStdPanelCharge
        ' The function result is the local charge after every branch above has run. No early exit
        ' exists, so every path reaches this line.
        NonStandardSLPatioPanelCharge = nPanelCharge

    End Function
    '*************************************************
    '*CardinalXD args                                *
    '*************************************************
    Private Function NewNonStandardXDPanelCharge(ByVal ocommon As VSACommon, ByVal oSlab As Window) As Single

        Dim IsCustomWidthUnit As Boolean
        Dim IsCustomHeightUnit As Boolean
        Dim isSubUnitIncludedSash As Boolean
        Dim oUnit As AWindow
        Dim nPriceBookID As Integer
        ' The slab's parent window supplies the price book and the custom size flags. Only the
        ' included-sash check is made on the slab itself.
        oUnit = CSSharedFunctions.GetParentWindow(oSlab, 0)
        nPriceBookID = GetPriceBookID(oUnit.LibraryObject)
        Dim nPanelCharge As Single = 0


        '----------------------------------------------------
        'Start Unit Attributes
        IsCustomWidthUnit = CSSharedFunctions.CC_IsCustomWidthUnit(oUnit)
        IsCustomHeightUnit = CSSharedFunctions.CC_IsCustomHeightUnit(oUnit)
        ' The charge depends on the slab, not the unit, reporting an included sash. A custom-size
        ' unit whose slab has no included sash therefore returns 0.
        isSubUnitIncludedSash = CSSharedFunctions.CC_IsSubUnitIncludedSash(oSlab)

        ' Custom width, custom height or both all lead to the same flat lookup. For example, a
        ' unit that is custom in height only, with an included sash, gets the same value as one
        ' that is custom in both dimensions.
        If (IsCustomWidthUnit Or IsCustomHeightUnit) And isSubUnitIncludedSash Then
            ' The flat amount comes from the parent window's LookupPricingAttr with key
            ' "CustomSize" and table "1806". It is not scaled by size or panel count.
            nPanelCharge = oUnit.LookupPricingAttr("CustomSize", "1806", "-", "-", nPriceBookID)
        End If

        NewNonStandardXDPanelCharge = nPanelCharge
    End Function
    ''' <summary>
    ''' Builds three separate prices: width only, height only, and both dimensions. They come from
    ''' the non-SDLT rules, the SDLT rules or the folding and multi-slide rules, in that order, and
    ''' later rules overwrite earlier ones. The total is then capped. The result is 0 when no rule
    ''' fires.
    ''' </summary>
    Private Function NonStandardXDPanelCharge(ByVal oCommon As VSACommon, ByVal oSlab As Window) As Single
        Const sMethodName As String = "NonStandardPanelCharge"

        Dim oUnit As AWindow
        Dim CurveMaterial As String
        Dim nPricebookID As Integer
        Dim nHeight As Single
        Dim nWidth As Single
        Dim nPanelPrice As Single = 0.0
        Dim nWidthPrice As Single = 0.0
        Dim nHeightPrice As Single = 0.0
        Dim nHeightWidthPrice As Single = 0.0
        Dim nPanelCharge As Single
        Dim CurveSize As String
        Dim CurveHinging As String
        Dim CurveGlass As String
        Dim FloorGlassType As String
        Dim DualGlassType As String
        Dim nglasstype As String
        Dim sSubUnitType As String
        Dim sForWhichSubUnit As String
        Dim SlPctCharge As Single
        Dim SlPctGlassCharge As Single
        'function variables to hold true/false 
        Dim IsOneWide As Boolean
        Dim IsTwoWide As Boolean
        Dim IsThreeWide As Boolean
        Dim IsFourWide As Boolean
        Dim IsCustomWidthUnit As Boolean
        Dim IsCustomHeightUnit As Boolean
        Dim IsVinyl As Boolean
        Dim IsFieldService As Boolean
        Dim IsCompleteUnit As Boolean
        Dim isLooseSash As Boolean
        Dim IsAllGlassSDL As Boolean
        Dim IsCustomStileRailDoor As Boolean
        Dim IsExteriorDoor As Boolean
        Dim IsRemodbyCustomSizeForPricingException As Boolean
        Dim IsVistaLuxe As Boolean
        Dim IsSpecialRaisedPanelDoor As Boolean
        Dim nVantagelevel As Integer
        Dim IsInsulatedGlasUnit As Boolean
        Dim IsFoldingDoorOrWindow As Boolean
        Dim IsFoldingDoor As Boolean
        Dim IsFoldingWindowPricedAsDoor As Boolean
        Dim IsMultislide As Boolean
        Dim PriceMultislideAsOversize As Boolean
        Dim isSubUnitIncludedSash As Boolean
        Dim nBaseWoodUpcharge As Single
        Dim nStdPanelCharge As Single
        Dim sGrilleLiteStyle As String
        Dim sGrilleLayout As String
        Dim nStdPanelNoADCharge As Single
        Dim sSeriesName As String
        Dim sSeriesID As String
        Dim sDPType As String
        Dim IsTDL As Boolean


        ' Every CC_ trait, question answer and the price book come from the parent window. Only
        ' the included-sash check a few steps below is made on the slab.
        oUnit = CSSharedFunctions.GetParentWindow(oSlab, 0)
        nBaseWoodUpcharge = 0.0

        IsOneWide = CC_IsOneWide(oUnit)
        IsTwoWide = CC_IsTwoWide(oUnit)
        IsThreeWide = CC_IsThreeWide(oUnit)
        IsFourWide = CC_IsFourWide(oUnit)
        IsCustomWidthUnit = CC_IsCustomWidthUnit(oUnit)
        IsCustomHeightUnit = CC_IsCustomHeightUnit(oUnit)
        IsVinyl = CC_IsVinyl(oUnit)
        IsFieldService = CC_IsFieldService(oUnit)
        IsCompleteUnit = CC_IsCompleteUnit(oUnit)
        isLooseSash = CC_IsLooseSash(oUnit)
        IsAllGlassSDL = CC_IsSUAll(oUnit)
        IsCustomStileRailDoor = CC_IsCustomStileRailDoor(oUnit)
        IsExteriorDoor = CC_IsExteriorDoor(oUnit)
        IsRemodbyCustomSizeForPricingException = CC_IsRemodbyCustomSizeForPricingException(oUnit)
        IsVistaLuxe = CC_IsVistaLuxe(oUnit)
        IsSpecialRaisedPanelDoor = CC_IsSpecialRaisedPanelDoor(oUnit)
        IsInsulatedGlasUnit = CC_InsulatedGlassUnit(oUnit)
        IsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(oUnit)
        'check if window is a folding door
        IsFoldingDoor = CC_IsFoldingDoor(oUnit)
        'check if standard folding window which is priced as a door
        IsFoldingWindowPricedAsDoor = CC_IsFoldingWindowPricedAsDoor(oUnit)
        IsMultislide = CC_IsMultiSlide(oUnit)
        PriceMultislideAsOversize = CC_PriceMultiSlideAsOversized(oUnit)

        sSeriesName = oUnit.SeriesName
        sSeriesID = CStr(oUnit.SeriesID)

        ' Hinging decides between the non-SDLT and SDLT rule groups. Sash Material is the material
        ' key, and only Wood or Extruded can ever be charged.
        CurveHinging = GetQuestionCurrentBackEndValue(oUnit, "Unit", "Hinging", True, "")
        CurveMaterial = GetQuestionCurrentBackEndValue(oUnit, "Unit", "Sash Material", True, "")
        CurveSize = GetQuestionCurrentBackEndValue(oUnit, "Unit", "Nominal Size", False, "")
        CurveGlass = GetQuestionCurrentBackEndValue(oUnit, "Glass", "Glass", True, "")
        ' When the Glass answer is "Other", the more specific Other Glass answer replaces it. The
        ' single-glazed tables are then keyed by the actual glass chosen.
        If CurveGlass = "Other" Then CurveGlass = GetQuestionCurrentBackEndValue(oUnit, "Glass", "Other Glass", True, "")
        ' The Sidelite Operation answer is compared only with "Fixed-Direct Set", which turns off
        ' the whole SDLT rule group.
        sDPType = GetQuestionCurrentBackEndValue(oUnit, "Unit", "Sidelite Operation", True, "")
        sSubUnitType = GetQuestionCurrentBackEndValue(oUnit, "Unit", "Sub Unit Type", True, "")
        sForWhichSubUnit = GetQuestionCurrentBackEndValue(oUnit, "Unit", "For Which Sub Unit", True, "")

        ' The included-sash flag is the one trait taken from the slab. Every rule in this function
        ' requires it, so a slab without an included sash always ends with a charge of 0.
        isSubUnitIncludedSash = CC_IsSubUnitIncludedSash(oSlab)
        Dim subUnitType As String = ""
        If IsFieldService Then
            subUnitType = sForWhichSubUnit
        Else
            subUnitType = sSubUnitType
        End If

        nPricebookID = GetPriceBookID(oUnit.LibraryObject)

        IsTDL = False
        With oUnit
            If .Grilleapp.GAI = 20 Then
                IsTDL = "True"
            End If
        End With

        ' The handled flags record which price has already been set. Only the SDLT rules read
        ' them, to stop a second rule for the same dimension from replacing a value set earlier in
        ' that branch.
        Dim IsIOHHandled As Boolean = False
        Dim IsBothHandled As Boolean = False
        Dim IsWidthHandled As Boolean = False

        ' All three prices start at 0. Any dimension that no rule prices then adds nothing to the
        ' combined sum.
        nPanelCharge = 0
        nWidthPrice = 0
        nHeightPrice = 0
        nHeightWidthPrice = 0

        'Non Both Option
        If Not CurveHinging = "SDLT" Then

            '#1 XD Panel Height Charge - IOH - Custom Size - Both Panels - Operated Sash
            '#3 XD Panel Height Charge - IOH - Custom Size - One Panels - Operated Sash
            If IsCustomHeightUnit And (Not IsCustomWidthUnit) And (isSubUnitIncludedSash And (CurveMaterial = "Wood" Or CurveMaterial = "Extruded")) _
              And (Not CurveSize = "Oversized") And (IsInsulatedGlasUnit) And IsExteriorDoor _
              And (Not IsCustomStileRailDoor) And (Not IsRemodbyCustomSizeForPricingException) And (Not IsSpecialRaisedPanelDoor) And (Not IsVistaLuxe) Then

                ' Every non-SDLT rule shares the same base tests: Wood or Extruded material, not
                ' Oversized, exterior door, included sash, and none of the exclusion flags. The
                ' rules differ only in which dimensions are custom and whether the glass is
                ' insulated. Those tests split the cases, so at most one rule fires in this
                ' branch.
                nHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Height INS 2017", "0", CurveMaterial, "", nPricebookID)
                IsIOHHandled = True

            End If

            '#2 XD Panel Height Charge - IOH - Custom Size - Both Panels - Operated Sash
            '#4 XD Panel Height Charge - IOH - Custom Size - One Panels - Operated Sash
            'Both op subunit custom width or height unit call lookuptable 11009
            If (IsCustomHeightUnit And IsCustomWidthUnit) And (isSubUnitIncludedSash And (CurveMaterial = "Wood" Or CurveMaterial = "Extruded")) _
            And (Not CurveSize = "Oversized") And (IsInsulatedGlasUnit) And IsExteriorDoor _
            And (Not IsCustomStileRailDoor) And (Not IsRemodbyCustomSizeForPricingException) And (Not IsSpecialRaisedPanelDoor) And (Not IsVistaLuxe) Then

                ' Custom in both dimensions and insulated: the both-dimension table is keyed by
                ' material only, and the glass key is left empty.
                nHeightWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Both INS 2017", "0", CurveMaterial, "", nPricebookID)
                IsBothHandled = True

            End If

            '#5 XD Panel Height Charge - Single Glazed - Custom Size - One Op panels
            'If single glass
            If IsCustomHeightUnit And (Not IsCustomWidthUnit) _
            And (isSubUnitIncludedSash And (CurveMaterial = "Wood" Or CurveMaterial = "Extruded")) _
            And (Not CurveSize = "Oversized") And (Not IsInsulatedGlasUnit) And IsExteriorDoor _
            And (Not IsCustomStileRailDoor) And (Not IsRemodbyCustomSizeForPricingException) And (Not IsSpecialRaisedPanelDoor) And (Not IsVistaLuxe) Then

                ' The single-glazed tables add CurveGlass as the second attribute key. The
                ' insulated tables pass an empty string instead.
                nHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Height SGL 2017", "0", CurveMaterial, CurveGlass, nPricebookID)
                IsIOHHandled = True

            End If

            '#6 XD Panel Height Charge - Single Glazed - Custom Size - Both Panels
            If (IsCustomHeightUnit And IsCustomWidthUnit) And (isSubUnitIncludedSash And (CurveMaterial = "Wood" Or CurveMaterial = "Extruded")) _
                And (Not CurveSize = "Oversized") And (Not IsInsulatedGlasUnit) And IsExteriorDoor _
                And (Not IsCustomStileRailDoor) And (Not IsRemodbyCustomSizeForPricingException) And (Not IsSpecialRaisedPanelDoor) And (Not IsVistaLuxe) Then

                nHeightWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Both SGL 2017", "0", CurveMaterial, CurveGlass, nPricebookID)
                IsBothHandled = True

            End If

            '#7 XD Panel Width Charge - Single Glazed - Custom Size - One Op panel
            If (IsCustomWidthUnit And (Not IsCustomHeightUnit)) And (isSubUnitIncludedSash And (CurveMaterial = "Wood" Or CurveMaterial = "Extruded")) _
            And (Not CurveSize = "Oversized") And (Not IsInsulatedGlasUnit) And IsExteriorDoor _
            And (Not IsCustomStileRailDoor) And (Not IsRemodbyCustomSizeForPricingException) And (Not IsSpecialRaisedPanelDoor) And (Not IsVistaLuxe) Then

                ' Width-only single-glazed pricing is the counterpart of the insulated width rule
                ' just below. The two are exclusive through the insulated flag.
                nWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Width SGL 2017", "0", CurveMaterial, CurveGlass, nPricebookID)
                IsWidthHandled = True

            End If

            '#8 XD Panel Width Charge - Custom Size - One Panels - Operated Sash
            If (IsCustomWidthUnit And (Not IsCustomHeightUnit)) And (isSubUnitIncludedSash And (CurveMaterial = "Wood" Or CurveMaterial = "Extruded")) _
            And (Not CurveSize = "Oversized") And (IsInsulatedGlasUnit) And IsExteriorDoor _
            And (Not IsCustomStileRailDoor) And (Not IsRemodbyCustomSizeForPricingException) And (Not IsSpecialRaisedPanelDoor) And (Not IsVistaLuxe) Then

                nWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Width INS 2017", "0", CurveMaterial, "", nPricebookID)
                IsWidthHandled = True

            End If

        End If

        'SDL Non-Both Option
        If CurveHinging = "SDLT" Then
            ' SDLT units set as "Fixed-Direct Set" skip every SDLT rule. They can still be priced
            ' by the folding and multi-slide rules further down.
            If Not (sDPType = "Fixed-Direct Set") Then
                ' Unlike the non-SDLT rules, the SDLT rules do not test the remodel
                ' pricing-exception flag. A remodel unit can therefore still be charged here.
                If (IsCustomWidthUnit And (Not IsCustomHeightUnit)) And Not IsWidthHandled _
                And (CurveMaterial = "Wood" Or CurveMaterial = "Extruded") _
                And (Not CurveSize = "Oversized") And isSubUnitIncludedSash And (IsInsulatedGlasUnit) And IsExteriorDoor _
                And (Not IsCustomStileRailDoor) And (Not IsSpecialRaisedPanelDoor) And (Not IsVistaLuxe) Then

                    nWidthPrice = DataAccess.LookupPricingAttr("XD Sdlt Panel Non-Std Width INS 2017", "0", CurveMaterial, "", nPricebookID)
                    IsWidthHandled = True

                End If

                If ((IsCustomWidthUnit And (Not IsCustomHeightUnit)) And Not IsWidthHandled _
                    And isSubUnitIncludedSash) And _
                    (CurveMaterial = "Wood" Or CurveMaterial = "Extruded") _
                    And (Not CurveSize = "Oversized") And (Not IsInsulatedGlasUnit) And IsExteriorDoor _
                    And Not IsCustomStileRailDoor And Not IsSpecialRaisedPanelDoor And Not IsVistaLuxe Then

                    nWidthPrice = DataAccess.LookupPricingAttr("XD Sdlt Panel Non-Std Width SGL 2017", "0", CurveMaterial, CurveGlass, nPricebookID)
                    IsWidthHandled = True
                End If

                ' The height-only rules are nested under one outer test. Because the single-glazed
                ' rule sets IsIOHHandled first, the insulated rule after it runs only when the
                ' first did not fire.
                If (IsCustomHeightUnit) And (Not IsCustomWidthUnit) And Not IsIOHHandled Then
                    If (isSubUnitIncludedSash And (CurveMaterial = "Wood" Or CurveMaterial = "Extruded")) And (Not CurveSize = "Oversized") And (Not IsInsulatedGlasUnit) And IsExteriorDoor And (Not IsCustomStileRailDoor) And (Not IsSpecialRaisedPanelDoor) And (Not IsVistaLuxe) Then
                        nHeightPrice = DataAccess.LookupPricingAttr("XD Sdlt Panel Non-Std Height SGL 2017", "0", CurveMaterial, CurveGlass, nPricebookID)
                        IsIOHHandled = True
                    End If
                    If ((IsCustomHeightUnit) And (Not IsCustomWidthUnit) And Not IsIOHHandled) _
                        And (CurveMaterial = "Wood" Or CurveMaterial = "Extruded") _
                        And (Not CurveSize = "Oversized") And isSubUnitIncludedSash And (IsInsulatedGlasUnit) And IsExteriorDoor _
                        And (Not IsCustomStileRailDoor) And (Not IsSpecialRaisedPanelDoor) And (Not IsVistaLuxe) Then

                        nHeightPrice = DataAccess.LookupPricingAttr("XD Sdlt Panel Non-Std Height INS 2017", "0", CurveMaterial, "", nPricebookID)
                        IsIOHHandled = True

                    End If
                End If

                ' Custom in both dimensions, single-glazed, keyed by material and glass. The
                ' insulated counterpart below is reached only if this rule did not set
                ' IsBothHandled.
                If (IsCustomWidthUnit) And (IsCustomHeightUnit) And Not IsBothHandled _
                    And (isSubUnitIncludedSash And (CurveMaterial = "Wood" Or CurveMaterial = "Extruded")) _
                    And (Not CurveSize = "Oversized") And (Not IsInsulatedGlasUnit) And IsExteriorDoor _
                    And (Not IsCustomStileRailDoor) And (Not IsSpecialRaisedPanelDoor) And (Not IsVistaLuxe) Then

                    nHeightWidthPrice = DataAccess.LookupPricingAttr("XD Sdlt Panel Non-Std Both SGL 2017", "0", CurveMaterial, CurveGlass, nPricebookID)
                    IsBothHandled = True
                End If

                If ((IsCustomWidthUnit) And (IsCustomHeightUnit) And Not IsBothHandled) _
                    And (CurveMaterial = "Wood" Or CurveMaterial = "Extruded") _
                    And (Not CurveSize = "Oversized") And isSubUnitIncludedSash And (IsInsulatedGlasUnit) And IsExteriorDoor _
                    And (Not IsCustomStileRailDoor) And (Not IsSpecialRaisedPanelDoor) And (Not IsVistaLuxe) Then

                    ' This last SDLT rule sets the both-dimension price without marking it
                    ' handled. No later rule in this group reads the flag.
                    nHeightWidthPrice = DataAccess.LookupPricingAttr("XD Sdlt Panel Non-Std Both INS 2017", "0", CurveMaterial, "", nPricebookID)
                End If

            End If
        End If


        '*******************************************************************************
        'Folding Doors and Multi-Slides
        '*******************************************************************************
        If (IsFoldingDoorOrWindow Or IsMultislide) Then

            '#9 XD Panel Height Charge - Insulated - Folding Door
            If (IsCustomHeightUnit And Not IsCustomWidthUnit And (IsFoldingDoor Or IsFoldingWindowPricedAsDoor)) _
                And (CurveMaterial = "Wood" Or CurveMaterial = "Extruded") And (IsInsulatedGlasUnit) _
                And isSubUnitIncludedSash And (Not IsSpecialRaisedPanelDoor) Then

                ' The folding and multi-slide rules run after both hinging groups and do not check
                ' the handled flags. A matching rule here replaces any price set above, and later
                ' rules in this block overwrite earlier ones that set the same variable. These
                ' rules test only the special raised panel exclusion, not the exterior door,
                ' oversized, stile rail, remodel or VistaLuxe checks.
                nHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Height INS 2017", "0", CurveMaterial, "", nPricebookID)
                IsIOHHandled = True

            End If

            '#10 XD Panel Height Charge - Insulated - Multi-Slide
            If (IsCustomHeightUnit And Not IsCustomWidthUnit And IsMultislide) _
                And (CurveMaterial = "Wood" Or CurveMaterial = "Extruded") And (IsInsulatedGlasUnit) _
                And isSubUnitIncludedSash And (Not IsSpecialRaisedPanelDoor) And (Not PriceMultislideAsOversize) Then

                ' The multi-slide rules, unlike the folding rules, also require that the unit is
                ' not priced as oversized.
                nHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Height INS 2017", "0", CurveMaterial, "", nPricebookID)
                IsIOHHandled = True

            End If

            '#11 XD Panel Height Charge - Single Glazed - Extruded - Folding Door
            If (IsCustomHeightUnit And Not IsCustomWidthUnit And (IsFoldingDoor Or IsFoldingWindowPricedAsDoor)) _
                And CurveMaterial = "Extruded" And (Not IsInsulatedGlasUnit) _
                And isSubUnitIncludedSash And (Not IsSpecialRaisedPanelDoor) Then

                ' Single-glazed height pricing for folding units is split by material. Extruded is
                ' handled here and Wood by a separate rule further down, and both use the same
                ' table.
                nHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Height SGL 2017", "0", CurveMaterial, CurveGlass, nPricebookID)
                IsIOHHandled = True

            End If

            '#12 XD Panel Height Charge - Single Glazed - Extruded - Multi-Slide
            If (IsCustomHeightUnit And Not IsCustomWidthUnit And IsMultislide And Not PriceMultislideAsOversize) _
                And CurveMaterial = "Extruded" And (Not IsInsulatedGlasUnit) _
                And isSubUnitIncludedSash And (Not IsSpecialRaisedPanelDoor) Then

                nHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Height SGL 2017", "0", CurveMaterial, CurveGlass, nPricebookID)
                IsIOHHandled = True

            End If

            '#13 XD Panel Both Charge - Single Glazed - Folding Door
            If (IsCustomHeightUnit And IsCustomWidthUnit And (IsFoldingDoor Or IsFoldingWindowPricedAsDoor)) _
                And (CurveMaterial = "Extruded" Or CurveMaterial = "Wood") And (Not IsInsulatedGlasUnit) _
                And isSubUnitIncludedSash And (Not IsSpecialRaisedPanelDoor) Then

                nHeightWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Both SGL 2017", "0", CurveMaterial, CurveGlass, nPricebookID)
                IsBothHandled = True

            End If

            '#14 XD Panel Both Charge - Single Glazed - Multi-Slide
            If (IsCustomHeightUnit And IsCustomWidthUnit And IsMultislide And Not PriceMultislideAsOversize) _
                And (CurveMaterial = "Extruded" Or CurveMaterial = "Wood") And (Not IsInsulatedGlasUnit) _
                And isSubUnitIncludedSash And (Not IsSpecialRaisedPanelDoor) Then

                nHeightWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Both SGL 2017", "0", CurveMaterial, CurveGlass, nPricebookID)
                IsBothHandled = True

            End If

            '#15 XD Panel Both Charge - Insulated - Multi-Slide
            If (IsCustomHeightUnit And IsCustomWidthUnit And IsMultislide And Not PriceMultislideAsOversize) _
                And (CurveMaterial = "Extruded" Or CurveMaterial = "Wood") And (IsInsulatedGlasUnit) _
                And isSubUnitIncludedSash And (Not IsSpecialRaisedPanelDoor) Then

                nHeightWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Both INS 2017", "0", CurveMaterial, "", nPricebookID)
                IsBothHandled = True

            End If

            '#16 XD Panel Both Charge - Insulated - Folding Door or Window
            If (IsCustomHeightUnit And IsCustomWidthUnit And (IsFoldingDoor Or IsFoldingDoorOrWindow Or IsFoldingWindowPricedAsDoor)) _
                And (CurveMaterial = "Extruded" Or CurveMaterial = "Wood") And (IsInsulatedGlasUnit) _
                And isSubUnitIncludedSash And (Not IsSpecialRaisedPanelDoor) Then

                ' IsFoldingDoorOrWindow is part of this test, and it is already true for every
                ' folding unit inside this block. Any folding unit that is custom in both
                ' dimensions, insulated and has an included sash therefore matches here.
                nHeightWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Both INS 2017", "0", CurveMaterial, "", nPricebookID)
                IsBothHandled = True

            End If

            '#17 XD Panel Both Charge - Insulated - Folding Door or Multi-Slide
            If (IsCustomHeightUnit And IsCustomWidthUnit And (IsFoldingDoor Or IsMultislide And Not PriceMultislideAsOversize)) _
                And (CurveMaterial = "Extruded" Or CurveMaterial = "Wood") And (IsInsulatedGlasUnit) _
                And isSubUnitIncludedSash And (Not IsSpecialRaisedPanelDoor) Then

                ' And binds tighter than Or in VB, so the unit test reads as folding door Or
                ' (multi-slide And not priced as oversized). A folding door matches whatever the
                ' oversize flag says.
                nHeightWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Both INS 2017", "0", CurveMaterial, "", nPricebookID)
                IsBothHandled = True

            End If

            '#18 XD Panel Width Charge - Single Glazed - Extruded - Folding Door
            If (IsCustomWidthUnit And Not IsCustomHeightUnit And (IsFoldingDoor Or IsFoldingWindowPricedAsDoor)) _
                And CurveMaterial = "Extruded" And (Not IsInsulatedGlasUnit) _
                And isSubUnitIncludedSash And (Not IsSpecialRaisedPanelDoor) Then

                ' Single-glazed width pricing for Extruded folding doors. The Wood case is handled
                ' by a later rule that uses the same table and keys.
                nWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Width SGL 2017", "0", CurveMaterial, CurveGlass, nPricebookID)
                IsWidthHandled = True

            End If

            '#19 XD Panel Width Charge - Single Glazed - Extruded - Multi-Slide
            If (IsCustomWidthUnit And Not IsCustomHeightUnit And (IsMultislide And Not PriceMultislideAsOversize)) _
                And CurveMaterial = "Extruded" And (Not IsInsulatedGlasUnit) _
                And isSubUnitIncludedSash And (Not IsSpecialRaisedPanelDoor) Then

                nWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Width SGL 2017", "0", CurveMaterial, CurveGlass, nPricebookID)
                IsWidthHandled = True

            End If

            '#20 XD Panel Width Charge - Insulated - Folding Door
            If (IsCustomWidthUnit And Not IsCustomHeightUnit And (IsFoldingDoor Or IsFoldingWindowPricedAsDoor)) _
                And (CurveMaterial = "Wood" Or CurveMaterial = "Extruded") And (IsInsulatedGlasUnit) _
                And isSubUnitIncludedSash And (Not IsSpecialRaisedPanelDoor) Then

                nWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Width INS 2017", "0", CurveMaterial, "", nPricebookID)
                IsWidthHandled = True

            End If

            '#21 XD Panel Width Charge - Insulated - Multi-Slide
            If (IsCustomWidthUnit And Not IsCustomHeightUnit And (IsMultislide And Not PriceMultislideAsOversize)) _
                And (CurveMaterial = "Wood" Or CurveMaterial = "Extruded") And (IsInsulatedGlasUnit) _
                And isSubUnitIncludedSash And (Not IsSpecialRaisedPanelDoor) Then

                nWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Width INS 2017", "0", CurveMaterial, "", nPricebookID)
                IsWidthHandled = True

            End If

            '#22 XD Panel Height Charge - Single Glazed - Wood - Folding Door
            If (IsCustomHeightUnit And Not IsCustomWidthUnit And (IsFoldingDoor Or IsFoldingWindowPricedAsDoor)) _
                And CurveMaterial = "Wood" And (Not IsInsulatedGlasUnit) _
                And isSubUnitIncludedSash And (Not IsSpecialRaisedPanelDoor) Then

                nHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Height SGL 2017", "0", CurveMaterial, CurveGlass, nPricebookID)
                IsIOHHandled = True

            End If

            '#23 XD Panel Height Charge - Wood - Multi-Slide
            If (IsCustomHeightUnit And Not IsCustomWidthUnit And (IsMultislide And Not PriceMultislideAsOversize)) _
                And CurveMaterial = "Wood" And (Not IsInsulatedGlasUnit) _
                And isSubUnitIncludedSash And (Not IsSpecialRaisedPanelDoor) Then

                ' This rule uses the same table and keys as the insulated multi-slide height rule,
                ' with an empty glass key, even though it requires a unit that is not insulated.
                nHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Height INS 2017", "0", CurveMaterial, "", nPricebookID)
                IsIOHHandled = True

            End If

            '#24 XD Panel Width Charge - Single Glazed - Wood - Folding Door
            If (IsCustomWidthUnit And Not IsCustomHeightUnit And (IsFoldingDoor Or IsFoldingWindowPricedAsDoor)) _
                And CurveMaterial = "Wood" And (Not IsInsulatedGlasUnit) _
                And isSubUnitIncludedSash And (Not IsSpecialRaisedPanelDoor) Then

                nWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Width SGL 2017", "0", CurveMaterial, CurveGlass, nPricebookID)
                IsWidthHandled = True

            End If

            '#25 XD Panel Width Charge - Single Glazed - Wood - Multi-Slide
            If (IsCustomWidthUnit And Not IsCustomHeightUnit And (IsMultislide And Not PriceMultislideAsOversize)) _
                And CurveMaterial = "Wood" And (Not IsInsulatedGlasUnit) _
                And isSubUnitIncludedSash And (Not IsSpecialRaisedPanelDoor) Then

                nWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Width SGL 2017", "0", CurveMaterial, CurveGlass, nPricebookID)
                IsWidthHandled = True

            End If

        End If
        '**************************************************************
        '** COMBINED CHARGES

        Dim PanelUpcharge As Single = 0
        ' The three prices are added. For example, a width price of 40 and a height price of 60
        ' give 100. In the non-SDLT group only one of them can be set, but a later folding rule
        ' can fill another one.
        PanelUpcharge = nWidthPrice + nHeightPrice + nHeightWidthPrice

        Dim MaxSLUpcharge As String = "SpecialConfiguration"
        Dim panel As Single
        ' The ceiling comes from the unit's own LookupPricingAttr with key "SpecialConfiguration"
        ' and table "175". It is looked up on every call, even when the sum is 0.
        panel = oUnit.LookupPricingAttr(MaxSLUpcharge, "175", "-", "-", nPricebookID)

        ' The sum is capped at the looked-up ceiling. For example, a sum of 100 with a ceiling of
        ' 80 returns 80, and a sum of 50 returns 50. If the ceiling lookup yields 0, any positive
        ' sum becomes 0.
        If PanelUpcharge > panel Then
            PanelUpcharge = panel
            nPanelCharge = PanelUpcharge
        Else
            nPanelCharge = PanelUpcharge
        End If

        '' ends 2014
        NonStandardXDPanelCharge = nPanelCharge
    End Function

End Class
