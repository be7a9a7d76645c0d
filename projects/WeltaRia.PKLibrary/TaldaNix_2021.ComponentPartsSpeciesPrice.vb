' Prices the species upcharge for a component-parts item on a window, reading its configuration
' answers from the window, from its wrapping and from the wrapping of the first window in the
' common. The single function classifies the part through the CC_Is flags and takes a base lineal
' price, part lengths and part strings from named custom values. It then applies per-species
' factors or per-foot upcharges from pricing-attribute and pricing-dimension tables keyed by the
' chosen species. Exterior casing and extension jambs are priced only through the first window of
' their sub-mull group. Exterior casing totals combine casing, sill nosing and back band amounts,
' and stand-alone wood parts with a casing price are finally multiplied by their quantity.
Imports ZALDETIA.ComponentParts
Imports ZALDETIA.DataLayer
Imports WeltaRia.Data
Imports TormeVex.GeneralMath
Imports ZALDETIA.SharedLibrary

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

#Region "  Pricing Functions"

#Region "    ComponentPartsSpeciesPrice"
    ''' <summary>
    ''' Returns the upcharge as a Single. It returns 0 early for a "Custom" species, for a zero
    ''' species factor, and for any window of a sub-mull group other than its first when exterior
    ''' casing or extension jambs are priced. It returns 999998 when such a part has no sub-mull
    ''' group. Otherwise it returns whichever total the matching branch below left in
    ''' dTotalComponentPartsPrice.
    ''' </summary>
    Private Function ComponentPartsSpeciesPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim strSpecTypeFrame As String
        Dim strWhichPiece As String
        Dim strBaseCasingType As String
        Dim strSpecTypeYesNo As String
        Dim strCompSpecies As String
        Dim strSpecTypeInteriorCasingAccessories As String
        Dim strSpecTypeExtensionJamb As String
        Dim strSpecTypeGlazingBead As String
        Dim strSpecTypeVisibleInterior As String
        Dim strSpecTypeSash As String
        Dim strSpecTypeSpecies As String
        Dim strSpecTypeStop As String
        Dim strSpecTypeComponentParts As String
        Dim strSpecTypeCladProfile As String
        Dim strCompPartsSpecies As String
        Dim strBrickMouldWidth As String
        Dim strComponentPartsSillNosing As String
        Dim strCompPartsExtWidth1 As String
        Dim strCompPartsExtWidth2 As String
        Dim strFlatCasingWidth As String
        Dim strFlatCasingThickness As String
        Dim strJambBase As String
        Dim strJambDepthBase As String
        Dim strCompCasingWidth As String
        Dim strPartSill As String
        Dim strProfileThickness As String
        Dim strBackBandThickness As String
        Dim strCompWidth As String
        Dim strPartWidth As String
        Dim strPartWidth2 As String
        Dim strPartsNeeded1 As String
        Dim strPartsNeeded2 As String
        Dim strPartsNeeded3 As String
        Dim strPartsNeeded4 As String
        Dim strJambBaseType As String

        Dim dSmgBoxSizePerFt As Single
        Dim dSmgBoxSizeBSPerFt As Single
        Dim dFlatCasingThickness As Single

        Dim dSMGROWidth As Single
        Dim dSMGROHeight As Single

        Dim bIsCasement As Boolean
        Dim bIsHeritage As Boolean
        Dim bIsSlidinDoor As Boolean
        Dim bIsFoldingDoor As Boolean
        Dim bIsFoldingWindow As Boolean
        Dim bIsFoldingDoorOrWindow As Boolean
        Dim bIsCompPartsStopsOperatorCover As Boolean
        Dim bIsCompPartsStops As Boolean
        Dim bIsCompPartsSashComponents As Boolean
        Dim bIsCompPartsFrameComponents As Boolean
        Dim bIsCompPartsIntCasing As Boolean
        Dim bIsCompPartsExtCasing As Boolean
        Dim bIsCompPartsExtensionJambs As Boolean
        Dim bisCompPartsGlazingBead As Boolean
        Dim bISStandAloneCompPartsWoodParts As Boolean
        ' Kept as an Object rather than a Boolean; it is only read as a condition combined with Or
        ' when choosing the casement extension jamb table.
        Dim objVistaLuxeDirectSet As Object
        Dim bIsRadiusHead As Boolean
        Dim bIsStandardRoundTop As Boolean
        Dim bFullCircleORoval As Boolean

        Dim iPriceBookID As Integer

        Dim oThisWindow As Window
        Dim oWrapping As AVSAWrapping
        Dim ePricingReturnCode As PricingReturnCodes

        Dim objCompPartsLenObject As Object
        Dim dSingleLinealPrice As Single
        ' Despite the prefix this holds a Single multiplier from table "580". The upcharge it
        ' produces is lineal price times factor minus lineal price, so a factor of 1.25 adds a
        ' quarter of the base price.
        Dim iSpeciesUpcharge As Single
        Dim iSlideDoorSpeciesPrice As Single
        Dim iExtJambSpeciesUpcharge As Single
        Dim iFoldingSpeciesUpcharge As Single
        Dim dFlatCasingWidth As Single
        Dim dTotalExtendedCasingPrice As Single
        ' Running exterior casing price: length times the per-foot upcharge, then the pattern
        ' multiplier, then the thickness extra, then rounding.
        Dim dCasingPrice_9 As Single
        ' Holds the extra amount charged for thick casing profiles, not a count of pieces.
        Dim dCasingQty_9 As Single
        Dim dComponentPartsPrice As Single
        Dim dCasingSpecies3Price As Single
        Dim dLenPerFoot1 As Single
        Dim dLenPerFoot2 As Single
        Dim dLenPerFoot2UD As Single
        Dim dLenPerFoot3 As Single
        Dim dCompPartsInvWidthPrinted As Single
        Dim dSillNosingPrice As Single
        Dim dTotalBackBandPrice As Single
        Dim dBackBandPriceFt As Single
        Dim dProfileThickness As Single
        Dim dProfileThicknessDim As Single
        Dim dBackBandWidth As Single
        Dim dJambBaseWidth As Single
        Dim dTotalComponentPartsPrice As Single
        Dim dOverallWidth4 As Single
        Dim dPriceLong As Single
        Dim dQuantity As Single
        ' Starts True and is cleared only when an exterior casing per-foot upcharge above zero is
        ' found. The stand-alone quantity multiplication at the end depends on it.
        Dim bIsExtCasingVar As Boolean
        Dim bHasPatternSpeciesUpcharge As Boolean


        'Initialize to fail
        ComponentPartsSpeciesPrice = 0
        ' Every path that exits before a total is assigned therefore returns 0.
        dTotalComponentPartsPrice = 0
        dSingleLinealPrice = 0
        iSpeciesUpcharge = 0
        dProfileThickness = 0

        'Cache single-use object references for performance
        iPriceBookID = GetPriceBookID(oWindow.LibraryObject)
        oThisWindow = oWindow
        oWrapping = oThisWindow.ParentWrapping

        'Initialize variables
        '----------------------------------
        dComponentPartsPrice = 0
        dPriceLong = 0
        dLenPerFoot1 = 0
        dLenPerFoot2 = 0
        dLenPerFoot2UD = 0
        dLenPerFoot3 = 0
        strPartsNeeded1 = ""
        strPartsNeeded2 = ""
        strPartsNeeded3 = ""
        strPartsNeeded4 = ""
        dCasingPrice_9 = 0
        dSillNosingPrice = 0
        dTotalBackBandPrice = 0
        dTotalExtendedCasingPrice = 0
        strCompPartsExtWidth1 = ""
        strJambBaseType = ""
        strPartWidth = "-"
        strPartWidth2 = "-"


        ' The selected piece decides the pattern upcharge and whether folding extension jambs use
        ' the complete-set material price.
        strWhichPiece = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece")
        strBaseCasingType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part")

        ' A fixed "Yes" key for the tables "27", "28" and "609", which are keyed by a yes/no value
        ' rather than by species.
        strSpecTypeYesNo = "Yes"
        ' Reads the same "Frame Species" answer as strSpecTypeFrame below; this copy is the
        ' species used for exterior casing parts.
        strCompSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Frame Species")
        strSpecTypeInteriorCasingAccessories = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Casing/Accessories Species")
        strSpecTypeExtensionJamb = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Extension Jamb Species")
        strSpecTypeGlazingBead = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Glazing Bead Species")
        strSpecTypeVisibleInterior = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Visible Interior Species")
        strSpecTypeFrame = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Frame Species")
        strSpecTypeSash = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Sash Species")
        strSpecTypeSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Species")
        strSpecTypeStop = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Stop Species")


        ' These answers come from the wrapping, not the window, so every window in the same
        ' wrapping reads the same casing, sill nosing and back band choices.
        strBrickMouldWidth = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
        strComponentPartsSillNosing = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Sill Nosing")
        ' Holds the "Back Band" answer; later code adds a back band price only when it equals
        ' "Yes".
        strCompPartsExtWidth2 = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Back Band")

        strFlatCasingWidth = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Flat Casing Width")
        strCompPartsSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Species")
        strFlatCasingThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Flat Casing Thickness")

        dFlatCasingThickness = 0
        ' An empty answer leaves the thickness at 0, which keeps it out of the thickness test on
        ' the casing price.
        If strFlatCasingThickness <> "" Then
            dFlatCasingThickness = CSng(CommonConstants.Frac2Num(strFlatCasingThickness))
        End If

        bIsCasement = CSSharedFunctions.CC_IsCasementProduct(oWindow)
        bIsHeritage = CSSharedFunctions.CC_IsHeritage(oWindow)
        bIsSlidinDoor = CSSharedFunctions.CC_IsSlidingDoor(oWindow)
        bIsFoldingDoor = CSSharedFunctions.CC_IsFoldingDoor(oWindow)
        bIsFoldingWindow = CSSharedFunctions.CC_IsFoldingWindow(oWindow)
        bIsFoldingDoorOrWindow = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow)
        bIsCompPartsStopsOperatorCover = CSSharedFunctions.CC_IsComponentPartsStopsOperatorCover(oWindow)
        bIsCompPartsStops = CSSharedFunctions.CC_IsComponentPartsStops(oWindow)
        bIsCompPartsSashComponents = CSSharedFunctions.CC_IsComponentPartsSashComponents(oWindow)
        bIsCompPartsFrameComponents = CSSharedFunctions.CC_IsComponentPartsFrameComponents(oWindow)
        bIsCompPartsIntCasing = CSSharedFunctions.CC_IsComponentPartsIntCasing(oWindow)
        bIsCompPartsExtCasing = CSSharedFunctions.CC_IsComponentPartsExtCasing(oWindow)
        bIsCompPartsExtensionJambs = CSSharedFunctions.CC_IsComponentPartsExtensionJambs(oWindow)
        bisCompPartsGlazingBead = CSSharedFunctions.CC_IsComponentPartsGlazingBead(oWindow)
        bISStandAloneCompPartsWoodParts = CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(oWindow)
        objVistaLuxeDirectSet = CSSharedFunctions.CC_IsVistaLuxeDirectSet(oWindow)
        bIsRadiusHead = CSSharedFunctions.CC_IsRadiusHead(oWindow)
        bIsStandardRoundTop = CSSharedFunctions.CC_IsStandardRoundTop(oWindow)
        bFullCircleORoval = CSSharedFunctions.CC_IsFullCircleOval(oWindow)

        bIsExtCasingVar = True
        strSpecTypeComponentParts = ""


        ' Jamb and clad profile answers come from the first window's wrapping in the common, so
        ' every window priced here uses the same jamb base and depth.
        strJambBase = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False)
        strJambDepthBase = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth")
        strSpecTypeCladProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Clad Profile")

        strCompCasingWidth = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Profile")
        strPartSill = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Part Category")

        'Get the box sizes and rough opening of the unit
        dSmgBoxSizePerFt = CSSharedFunctions.CustomValue("CalculateNextLargestBoxSizePerFt3Sides", oCommon, oWindow)
        dSmgBoxSizeBSPerFt = CSSharedFunctions.CustomValue("CalculateNextLargestOverallBSPerFt", oCommon, oWindow)
        dSMGROWidth = CSSharedFunctions.CustomValue("GetSMGOverallROWidth", oCommon, oWindow)
        dSMGROHeight = CSSharedFunctions.CustomValue("GetSMGOverallROHeight", oCommon, oWindow)
        Dim dSmgROboxSizePerFt As Single = CSSharedFunctions.CustomValue("CalculateSMGOverallRoughOpeningPerFt3Sides", oCommon, oWindow)
        Dim dSmgROboxSizePerFt4Sides As Single = CSSharedFunctions.CustomValue("CalculateSMGOverallRoughOpeningPerFt4Sides", oCommon, oWindow)


        'initializations-----------
        dOverallWidth4 = 0
        dCasingQty_9 = 0
        ' Read from the window's "Component Parts" group. The thickness band derived from it keys
        ' the thickness dimension lookup for casing.
        dProfileThicknessDim = oWindow.QuestionGroups("Component Parts").Questions("Profile Thickness").CurrentFloatValue
        ' A special width flat casing with no profile thickness takes the flat casing thickness.
        If dProfileThicknessDim <= 0 And strBrickMouldWidth = "Special Width Flat Casing" Then dProfileThicknessDim = dFlatCasingThickness

        strProfileThickness = ""

        ' Bands the thickness into a key: up to 1.25 gives "A", up to 1.75 gives "B", and up to 2
        ' gives "C". For example, 1.5 gives "B". Zero or negative values also give "A", and
        ' anything over 2 leaves the key empty.
        If dProfileThicknessDim <= 1.25 Then
            strProfileThickness = "A"
        ElseIf dProfileThicknessDim <= 1.75 Then
            strProfileThickness = "B"
        ElseIf dProfileThicknessDim <= 2 Then
            strProfileThickness = "C"
        End If

        ' Despite its name, this value is parsed from the "Jamb Depth" answer. It selects the
        ' extension jamb width band further down.
        dBackBandWidth = 0.0
        If strJambDepthBase <> "" Then
            dBackBandWidth = CSng(CommonConstants.Frac2Num(strJambDepthBase))
        End If
        dJambBaseWidth = 0.0
        If strJambBase <> "" Then
            dJambBaseWidth = CSng(CommonConstants.Frac2Num(strJambBase))
        End If

        ' A heritage sliding door without a clad profile gets an extra quarter inch on its jamb
        ' base width; for example, 4.5 becomes 4.75.
        If bIsSlidinDoor And (Not strSpecTypeCladProfile = "Yes") And bIsHeritage Then
            dJambBaseWidth = dJambBaseWidth + 0.25
        End If

        ' Exterior casing and extension jambs are charged once per sub-mull group, so only the
        ' group's first window carries the price.
        If bIsCompPartsExtCasing Or bIsCompPartsExtensionJambs Then

            Dim oSMG As MullHelpers.SubMullGroup
            oSMG = MullHelpers.GetSMGFromWindow(oWindow)

            ' If the window belongs to an SMG
            ' only its first window is priced
            If Not oSMG Is Nothing AndAlso oSMG.WIDs.Count > 0 Then

                ' The comparison is by reference, so it matches only when this exact Window object
                ' is the group's first entry.
                If oWindow IsNot oSMG.WIDs(0) Then
                    Return 0
                End If
            Else
                ' A window with no group, or a group with no windows, returns 999998 instead of a
                ' price.
                Return 999998 'PK.ModuleBailOut
            End If
        End If

        ' The flags are tested in this order and the first match wins. It fixes both the species
        ' answer used and the custom value that supplies the base lineal price. If no flag
        ' matches, the species stays empty and the lineal price stays 0.
        If bIsCompPartsFrameComponents Then
            strSpecTypeComponentParts = strSpecTypeFrame

            'get Frame Component pricing
            dSingleLinealPrice = CSSharedFunctions.CustomValue("ReturnComponentPartsNonVinylPrice", oCommon, oWindow)

        ElseIf bIsCompPartsSashComponents Then
            strSpecTypeComponentParts = strSpecTypeSpecies

            'get Sash Component pricing
            dSingleLinealPrice = CSSharedFunctions.CustomValue("ReturnComponentPartsSashComponentsPrice", oCommon, oWindow)

        ElseIf bisCompPartsGlazingBead Then
            strSpecTypeComponentParts = strSpecTypeGlazingBead

            'get glazing bead pricing
            dSingleLinealPrice = CSSharedFunctions.CustomValue("ReturnComponentPartsGlazingBeadNonVinylPrice", oCommon, oWindow)

        ElseIf bIsCompPartsExtCasing Then
            strSpecTypeComponentParts = strCompSpecies

            'get ext casing pricing
            dSingleLinealPrice = CSSharedFunctions.CustomValue("ReturnComponentPartsNonVinylPrice", oCommon, oWindow)

        ElseIf bIsCompPartsIntCasing Then
            strSpecTypeComponentParts = strSpecTypeInteriorCasingAccessories

            'get int casing pricing
            dSingleLinealPrice = CSSharedFunctions.CustomValue("ReturnComponentPartsNonVinylPrice", oCommon, oWindow)

        ElseIf bIsCompPartsExtensionJambs Then
            strSpecTypeComponentParts = strSpecTypeExtensionJamb

            'get extension jamb pricing
            dSingleLinealPrice = CSSharedFunctions.CustomValue("ReturnComponentPartsXJMBPrice", oCommon, oWindow)

        ElseIf bIsCompPartsStopsOperatorCover Or bIsCompPartsStops Then
            strSpecTypeComponentParts = strSpecTypeStop

            'get stops pricing
            dSingleLinealPrice = CSSharedFunctions.CustomValue("ReturnComponentPartsNonVinylPrice", oCommon, oWindow)

        ElseIf bISStandAloneCompPartsWoodParts Then
            strSpecTypeComponentParts = strCompPartsSpecies

            ' An oak stand-alone interior casing is treated as pine. Pine is skipped by the
            ' species factor lookup, so this part then gets no species upcharge.
            If strPartSill = "Interior Casing" And strSpecTypeComponentParts = "Oak" Then
                strSpecTypeComponentParts = "Pine"
            End If
            dSingleLinealPrice = CSSharedFunctions.CustomValue("ReturnComponentPartsWoodPartPrice", oCommon, oWindow)
        End If

        ' Custom species are not priced here; the function returns 0.
        If strSpecTypeComponentParts.Contains("Custom") Then
            Exit Function
        End If

        ' Configured parts take four separate lengths from custom values. Length1 feeds casing,
        ' back band and extension jambs, and Length2UD feeds sill nosing.
        If Not bISStandAloneCompPartsWoodParts Then
            strCompPartsExtWidth1 = "Length1"
            dLenPerFoot1 = CSSharedFunctions.CustomValue("ReturnComponentPartLength1", oCommon, oWindow)
            strCompPartsExtWidth1 = "Length2"
            dLenPerFoot2 = CSSharedFunctions.CustomValue("ReturnComponentPartLength2", oCommon, oWindow)
            strCompPartsExtWidth1 = "Length2UD"
            dLenPerFoot2UD = CSSharedFunctions.CustomValue("ReturnComponentPartLength2UD", oCommon, oWindow)
            strCompPartsExtWidth1 = "Length3"
            dLenPerFoot3 = CSSharedFunctions.CustomValue("ReturnComponentPartLength3", oCommon, oWindow)
        Else
            ' Stand-alone parts state their length in inches, so it is divided by 12 to get feet;
            ' for example, 30 inches gives 2.5 feet.
            objCompPartsLenObject = oWindow.QuestionGroups("Component Parts").Questions("Component Part Length").CurrentFloatValue
            dLenPerFoot1 = CSng(objCompPartsLenObject / 12)

        End If

        ' A non-empty Part1 string enables the casing price and a non-empty Part2 string enables
        ' the sill nosing price. Stand-alone parts use the selected component profile as Part1.
        If Not bISStandAloneCompPartsWoodParts Then
            strCompPartsExtWidth1 = "Part1"
            strPartsNeeded1 = CSSharedFunctions.CustomString("ReturnComponentPartsNeeded1", oCommon, oWindow)
            strCompPartsExtWidth1 = "Part2"
            strPartsNeeded2 = CSSharedFunctions.CustomString("ReturnComponentPartsNeeded2", oCommon, oWindow)
            strCompPartsExtWidth1 = "Part3"
            strPartsNeeded3 = CSSharedFunctions.CustomString("ReturnComponentPartsNeeded3", oCommon, oWindow)
            strCompPartsExtWidth1 = "Part4"
            strPartsNeeded4 = CSSharedFunctions.CustomString("ReturnComponentPartsNeeded4", oCommon, oWindow)

        Else
            strPartsNeeded1 = strCompCasingWidth
        End If

        bHasPatternSpeciesUpcharge = False

        ' A radius head that is not a standard round top gets the pattern upcharge when the piece
        ' is a complete set, the radius piece only, or any piece whose name contains "Head".
        If (Not bIsStandardRoundTop) And (bIsRadiusHead) Then
            If strWhichPiece = "Complete Set" Or strWhichPiece = "Radius Piece Only" Or strWhichPiece.Contains("Head") Then
                bHasPatternSpeciesUpcharge = True
            End If
        End If
        ' Standard round tops follow the same piece rule, except for interior casing.
        If bIsStandardRoundTop And Not bIsCompPartsIntCasing Then
            If strWhichPiece = "Complete Set" Or strWhichPiece = "Radius Piece Only" Or strWhichPiece.Contains("Head") Then
                bHasPatternSpeciesUpcharge = True
            End If
        End If

        ' Interior casing for a standard round top that is a full circle or oval always takes the
        ' pattern upcharge, whatever the piece.
        If bIsStandardRoundTop And bFullCircleORoval And bIsCompPartsIntCasing Then
            bHasPatternSpeciesUpcharge = True
        End If

        ' Every part except exterior casing and extension jambs is priced by a species factor. For
        ' example, a lineal price of 40 with a factor of 1.25 gives 50, minus 40, so 10 is
        ' returned after rounding.
        If Not bIsCompPartsExtCasing And Not bIsCompPartsExtensionJambs Then

            ' Pine, Mixed Grain Fir, an empty species and oak interior casing skip the lookup. The
            ' factor then stays 0, and the next line makes the function return 0.
            If (Not strSpecTypeComponentParts = "Pine") And (Not strSpecTypeComponentParts = "") And (Not strSpecTypeComponentParts = "Mixed Grain Fir") And Not (bIsCompPartsIntCasing And strSpecTypeComponentParts = "Oak") Then
                'Species
                iSpeciesUpcharge = oWindow.LookupPricingAttr(strSpecTypeComponentParts, "580", strPartWidth, strPartWidth2, iPriceBookID)
            End If
            ' Any zero factor, looked up or not, ends pricing with a result of 0.
            If iSpeciesUpcharge = 0 Then Exit Function
            If iSpeciesUpcharge > 0 Then
                dTotalComponentPartsPrice = dSingleLinealPrice * iSpeciesUpcharge
            End If

            dCompPartsInvWidthPrinted = dTotalComponentPartsPrice - dSingleLinealPrice
            ' The base price is subtracted only when the total exceeds it. A factor of 0.9 on 40
            ' therefore leaves 36 rather than a negative amount.
            If Not dTotalComponentPartsPrice = 0 And dTotalComponentPartsPrice > dSingleLinealPrice Then
                dTotalComponentPartsPrice = dTotalComponentPartsPrice - dSingleLinealPrice
            End If
            ' Rounded by MathHelpers.Round with a 0.05 step, but only when a base price exists.
            If dSingleLinealPrice > 0 Then
                dTotalComponentPartsPrice = CSng(MathHelpers.Round(dTotalComponentPartsPrice, 0.05))
            End If
        End If

        ' Extension jambs in a non-default species are priced per foot from a table keyed by a
        ' width band. The band is the smallest listed width that holds the jamb depth.
        If bIsCompPartsExtensionJambs And Not (strSpecTypeComponentParts = "Pine") And Not (strSpecTypeComponentParts = "") And Not (strSpecTypeComponentParts = "Mixed Grain Fir") Then
            strCompWidth = ""
            ' Non-folding products use 5.1875, 7.5625, 10 and 12; folding products use 7 instead
            ' of 7.5625. A depth of 6.5625 gives "7.5625" for a non-folding product and "7" for a
            ' folding one. A depth over 12 leaves the key empty.
            If Not bIsFoldingDoorOrWindow Then
                If dBackBandWidth <= 5.1875 Then
                    strCompWidth = "5.1875"
                ElseIf dBackBandWidth <= 7.5625 Then
                    strCompWidth = "7.5625"
                ElseIf dBackBandWidth <= 10 Then
                    strCompWidth = "10"
                ElseIf dBackBandWidth <= 12 Then
                    strCompWidth = "12"
                End If
            ElseIf bIsFoldingDoorOrWindow Then
                If dBackBandWidth <= 5.1875 Then
                    strCompWidth = "5.1875"
                ElseIf dBackBandWidth <= 7 Then
                    strCompWidth = "7"
                ElseIf dBackBandWidth <= 10 Then
                    strCompWidth = "10"
                ElseIf dBackBandWidth <= 12 Then
                    strCompWidth = "12"
                End If
            End If

            ' Sliding doors read table "179". The per-foot price times Length1 is rounded with a
            ' 0.1 step.
            If bIsSlidinDoor Then
                iSlideDoorSpeciesPrice = oWindow.LookupPricingAttr(strSpecTypeComponentParts, "179", strCompWidth, "-", iPriceBookID)
                dTotalComponentPartsPrice = CSng(MathHelpers.Round(dLenPerFoot1 * iSlideDoorSpeciesPrice, 0.1))
            End If

            ' Casement or VistaLuxe direct set products read table "152". The three product checks
            ' are separate Ifs, so when more than one matches, the last assignment wins.
            If bIsCasement Or objVistaLuxeDirectSet Then

                iExtJambSpeciesUpcharge = oWindow.LookupPricingAttr(strSpecTypeComponentParts, "152", strCompWidth, "-", iPriceBookID)
                dTotalComponentPartsPrice = CSng(MathHelpers.Round(dLenPerFoot1 * iExtJambSpeciesUpcharge, 0.1))
            End If


            'XJMB Folding doors / windows using breakage method
            If bIsFoldingDoorOrWindow Then

                ' A complete folding set takes its material price straight from a custom value
                ' with no rounding here; single folding pieces are priced per foot from table
                ' "177".
                If strWhichPiece = "Complete Set" Then
                    dTotalComponentPartsPrice = CSSharedFunctions.CustomValue("ReturnXjmbMaterialPrice", oCommon, oWindow)
                Else
                    iFoldingSpeciesUpcharge = oWindow.LookupPricingAttr(strSpecTypeComponentParts, "177", strCompWidth, "-", iPriceBookID)
                    dTotalComponentPartsPrice = CSng(MathHelpers.Round(dLenPerFoot1 * iFoldingSpeciesUpcharge, 0.1))
                End If
            End If

        End If

        '05/26/09 PARA 1377
        If bIsCompPartsExtCasing Or (strPartSill = "Exterior Casing" And Not (strCompCasingWidth.Contains("SILL NOSING") Or strCompCasingWidth.Contains("SILL NSG"))) Then

            ' Pine, Mixed Grain Fir and an empty species skip all pricing in this block, so the
            ' casing total stays 0.
            If Not (strSpecTypeComponentParts = "Pine") And (Not strSpecTypeComponentParts = "") And (Not strSpecTypeComponentParts = "Mixed Grain Fir") Then
                If Not (strPartsNeeded1 = "") Then
                    If bIsCompPartsExtCasing Then

                        ' The brick mould answer picks the table. The four named widths use table
                        ' "191" keyed by the width text, special width flat casing has its own
                        ' rules, and every other value uses table "190" with no width keys.
                        If strBrickMouldWidth <> "3 1/2"" Brickmould" And strBrickMouldWidth <> "3 1/2"" Flat Casing" And strBrickMouldWidth <> "4"" Flat Casing" And strBrickMouldWidth <> "5 1/2"" Flat Casing" And strBrickMouldWidth <> "Special Width Flat Casing" Then
                            strPartWidth = "-"
                            strPartWidth2 = "-"
                            'ComponentPartSpeciesUpcharge
                            dComponentPartsPrice = oWindow.LookupPricingAttr(strSpecTypeComponentParts, "190", strPartWidth, strPartWidth2, iPriceBookID)

                        ElseIf strBrickMouldWidth = "3 1/2"" Brickmould" Or strBrickMouldWidth = "3 1/2"" Flat Casing" Or strBrickMouldWidth = "4"" Flat Casing" Or strBrickMouldWidth = "5 1/2"" Flat Casing" Then
                            strPartWidth = strBrickMouldWidth
                            strPartWidth2 = "-"
                            'ComponentPartSpeciesUpcharge
                            dComponentPartsPrice = oWindow.LookupPricingAttr(strSpecTypeComponentParts, "191", strPartWidth, strPartWidth2, iPriceBookID)
                        ElseIf strBrickMouldWidth = "Special Width Flat Casing" Then
                            dFlatCasingWidth = 0.0
                            If strFlatCasingWidth <> "" Then
                                dFlatCasingWidth = CSng(CommonConstants.Frac2Num(strFlatCasingWidth))
                            End If

                            ' Pine special width flat casing gets no per-foot price here, so its
                            ' casing price stays 0.
                            If Not (strSpecTypeComponentParts = "Oak") And Not (strSpecTypeComponentParts = "Pine") Then
                                'ComponentPartSpeciesUpcharge
                                dComponentPartsPrice = DataAccess.LookupPricingDim(strSpecTypeYesNo, "27", dFlatCasingWidth, 0, ePricingReturnCode, iPriceBookID)
                                dComponentPartsPrice = oWindow.LookupPricingAttr(strSpecTypeComponentParts, "192", "-", "-", iPriceBookID)
                            ElseIf strSpecTypeComponentParts = "Oak" Then
                                ' Oak special width flat casing is priced from dimension table
                                ' "28", keyed by the flat casing width in inches.
                                dComponentPartsPrice = DataAccess.LookupPricingDim(strSpecTypeYesNo, "28", dFlatCasingWidth, 0, ePricingReturnCode, iPriceBookID)
                            End If
                        End If

                    ElseIf strPartSill = "Exterior Casing" And Not (strCompCasingWidth.Contains("SILL NOSING") Or strCompCasingWidth.Contains("SILL NSG")) Then
                        ' Stand-alone profiles map codes to widths: 2825, 2831 and 2832 give 3
                        ' 1/2" Brickmould, 2826 gives 4" Flat Casing, and 2821 gives 5 1/2" Flat
                        ' Casing. These use table "191"; any other profile uses table "190". The
                        ' codes are tested in that order.
                        If Not strCompCasingWidth.Contains("2825") And Not strCompCasingWidth.Contains("2826") And Not strCompCasingWidth.Contains("2831") And Not strCompCasingWidth.Contains("2832") And Not strCompCasingWidth.Contains("2821") Then
                            strPartWidth = "-"
                            strPartWidth2 = "-"
                            'ComponentPartSpeciesUpcharge
                            dComponentPartsPrice = oWindow.LookupPricingAttr(strSpecTypeComponentParts, "190", strPartWidth, strPartWidth2, iPriceBookID)
                        Else
                            If strCompCasingWidth.Contains("2825") Or strCompCasingWidth.Contains("2831") Or strCompCasingWidth.Contains("2832") Then
                                strPartWidth = "3 1/2"" Brickmould"
                            ElseIf strCompCasingWidth.Contains("2826") Then
                                strPartWidth = "4"" Flat Casing"
                            ElseIf strCompCasingWidth.Contains("2821") Then
                                strPartWidth = "5 1/2"" Flat Casing"
                            End If
                            strPartWidth2 = "-"
                            'ComponentPartSpeciesUpcharge
                            dComponentPartsPrice = oWindow.LookupPricingAttr(strSpecTypeComponentParts, "191", strPartWidth, strPartWidth2, iPriceBookID)
                        End If
                    End If

                    ' The casing price is Length1 times the per-foot upcharge; for example, 3 feet
                    ' at 10 gives 30.
                    If dComponentPartsPrice > 0 Then
                        dCasingPrice_9 = (dLenPerFoot1 * dComponentPartsPrice)
                        bIsExtCasingVar = False
                        ' Profile 2824 or special width flat casing thicker than 1.0625 adds the
                        ' excess of a thickness factor from dimension table "2". The factor is
                        ' keyed by the thickness band; a price of 30 with a factor of 1.2 adds 6.
                        If strCompCasingWidth.Contains("2824") Or strBrickMouldWidth = "Special Width Flat Casing" Then
                            If (dProfileThicknessDim > 1.0625) Or (dFlatCasingThickness > 1.0625) Then
                                dCasingQty_9 = dCasingPrice_9 * oCommon.LookupPricingDim(strProfileThickness, "2", dProfileThicknessDim, 0, ePricingReturnCode, iPriceBookID) - dCasingPrice_9
                            End If
                        End If
                    End If

                    ' The pattern multiplier from table "609" is applied before the thickness
                    ' extra is added, so the extra itself is not multiplied.
                    If bHasPatternSpeciesUpcharge Then
                        dPriceLong = oWindow.LookupPricingAttr(strSpecTypeYesNo, "609", "-", "-", iPriceBookID)
                        dCasingPrice_9 = dCasingPrice_9 * dPriceLong
                    End If

                    If dCasingQty_9 > 0 Then
                        dCasingPrice_9 = dCasingPrice_9 + dCasingQty_9
                    End If
                    ' Rounded with a 0.05 step only when positive.
                    If dCasingPrice_9 > 0 Then
                        dCasingPrice_9 = CSng(MathHelpers.Round(dCasingPrice_9, 0.05))
                    End If
                End If

                If Not (strPartsNeeded2 = "") Then
                    dComponentPartsPrice = 0
                    If bISStandAloneCompPartsWoodParts Then
                        If strCompCasingWidth.Contains("2857") Then
                            strComponentPartsSillNosing = "Standard Sill Nosing"
                        ElseIf strCompCasingWidth.Contains("2858") Then
                            strComponentPartsSillNosing = "2"" Projected Sill Nosing"
                        ElseIf strCompCasingWidth.Contains("2860") Then
                            strComponentPartsSillNosing = "2"" x 2"" Sill Nosing"
                        End If
                    End If

                    'ComponentPartSpeciesUpcharge
                    If (strComponentPartsSillNosing = "Standard Sill Nosing") Then
                        strPartWidth = "-"
                        strPartWidth2 = "-"
                        dComponentPartsPrice = oWindow.LookupPricingAttr(strSpecTypeComponentParts, "190", strPartWidth, strPartWidth2, iPriceBookID)

                    ElseIf (strComponentPartsSillNosing = "2"" Projected Sill Nosing") Or (strComponentPartsSillNosing = "2"" x 2"" Sill Nosing") Then
                        strPartWidth = "-"
                        strPartWidth2 = "-"
                        'ComponentPartSpeciesUpcharge
                        dComponentPartsPrice = oWindow.LookupPricingAttr(strSpecTypeComponentParts, "194", "-", "-", iPriceBookID)
                    End If

                    ' Configured parts take the sill nosing length from Length2UD; stand-alone
                    ' parts use their single length.
                    If Not bISStandAloneCompPartsWoodParts Then
                        If dComponentPartsPrice <> 0.0 Then
                            dSillNosingPrice = dLenPerFoot2UD * dComponentPartsPrice
                        End If
                    Else
                        If dComponentPartsPrice <> 0.0 Then
                            dSillNosingPrice = dLenPerFoot1 * dComponentPartsPrice
                        End If
                    End If

                    If dSillNosingPrice > 0 Then
                        dSillNosingPrice = CSng(MathHelpers.Round(dSillNosingPrice, 0.05))
                    End If
                End If

                ' The back band base price is Length1 times the per-foot price from table "57"
                ' under key "B". The species factor then adds its excess: 3 feet at 4 gives 12,
                ' and a factor of 1.5 makes 18, so 6 is added.
                If strCompPartsExtWidth2 = "Yes" Then
                    ' The back band base replaces dSingleLinealPrice only for species that get the
                    ' lookup. Otherwise the earlier lineal price and factor are used for the back
                    ' band.
                    If Not (strSpecTypeComponentParts = "Pine") And Not (strSpecTypeComponentParts = "") And Not (strSpecTypeComponentParts = "Mixed Grain Fir") And Not (bIsCompPartsIntCasing And strSpecTypeComponentParts = "Oak") Then
                        strBackBandThickness = "B"
                        dBackBandPriceFt = oWindow.LookupPricingAttr(strBackBandThickness, "57", "-", "-", iPriceBookID)
                        dSingleLinealPrice = dLenPerFoot1 * dBackBandPriceFt
                        strPartWidth = "-"
                        'ComponentPartSpeciesUpcharge
                        iSpeciesUpcharge = oWindow.LookupPricingAttr(strSpecTypeComponentParts, "580", strPartWidth, strPartWidth2, iPriceBookID)
                        ' A zero factor here returns 0 for the whole function, dropping any casing
                        ' and sill nosing amounts already computed.
                        If iSpeciesUpcharge = 0 Then Exit Function
                    End If

                    If iSpeciesUpcharge > 0 Then
                        dTotalBackBandPrice = dSingleLinealPrice * iSpeciesUpcharge
                    End If
                    If dTotalBackBandPrice <> 0 Then
                        ' The base is subtracted whenever the total is non-zero, even when the
                        ' factor is below 1.
                        dTotalBackBandPrice = dTotalBackBandPrice - dSingleLinealPrice
                    End If
                    If dTotalBackBandPrice > 0 Then
                        dTotalBackBandPrice = CSng(MathHelpers.Round(dTotalBackBandPrice, 0.05))
                    End If

                End If
            End If

            ' The casing price alone is the result unless a sill nosing, back band or extended
            ' casing amount is positive, in which case all four are summed.
            dTotalComponentPartsPrice = dCasingPrice_9

            If (dSillNosingPrice > 0) Or (dTotalBackBandPrice > 0) Or (dTotalExtendedCasingPrice > 0) Then
                dTotalComponentPartsPrice = dCasingPrice_9 + dSillNosingPrice + dTotalBackBandPrice + dTotalExtendedCasingPrice
            End If
        End If

        ' Only stand-alone parts with an exterior casing per-foot price above zero are multiplied
        ' by the quantity answer; for example, 12.50 for 4 pieces gives 50.
        If bISStandAloneCompPartsWoodParts Then
            If Not bIsExtCasingVar Then
                If dTotalComponentPartsPrice > 0 Then
                    dQuantity = oWindow.QuestionGroups("Component Parts").Questions("Quantity").CurrentFloatValue

                    dTotalComponentPartsPrice = dTotalComponentPartsPrice * dQuantity
                End If
            End If
        End If

        ' The quantity-multiplied total is returned without further rounding.
        Return dTotalComponentPartsPrice


    End Function

#End Region

#End Region

End Class
