' Prices radius and geometric-shape component parts for a window, and the list add-ons charged on
' them. ComponentPartsRadiusPrice reads the window's "Which Piece" answer, the parent wrapping's
' casing answers and the window's shape flags. It then merges the shape flags of every member of
' the window's mulled group and picks a pattern fabrication category. From that it looks up a
' single price for the whole group and doubles it when a back band is chosen. Each Woodpart add-on
' function fetches one named add-on from the "Component Parts" group and scales a positive amount
' by that group's Quantity answer.
Imports WeltaRia.CommonMullFunctions
Imports System.Math
Imports WeltaRia.CommonSashFunctions
Imports WeltaRia.VSAExtensions
Imports WeltaRia.AWrapping_Vinyl
Imports WeltaRia.VSAWrappingExtensions

Partial Public Class TaldaNix_2021 : Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns the group-wide radius component price, 0 for group members other than the first in
    ''' the casing or extension jamb case, or 999998.0 when that case finds no group. Pricing
    ''' happens only when NoHeadRegFin ends up True. The category passed to LookupPricingAttr comes
    ''' from the shape flags, so the group merge must finish before the flag tests and the lookup.
    ''' </summary>
    Private Function ComponentPartsRadiusPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim SinglePart As Boolean
        Dim PriceSinglePart As Boolean
        Dim PriceSinglePartFound As Boolean
        Dim NewColonialMullSinglePart As Boolean
        Dim NewColonialMullSinglePartFound As Boolean
        Dim NewColonial As Boolean
        Dim RanchNoFinCasing As Boolean
        Dim CustomColonial As Boolean
        Dim CustomColonialNoPocket As Boolean
        Dim Heritance As Boolean
        Dim Journeyman As Boolean
        Dim JournNoPocket As Boolean
        Dim JMFinCasing As Boolean
        Dim Dealer As Boolean
        Dim ExtStdCasing As Boolean
        Dim StopsOperatorCover As Boolean
        Dim Stops As Boolean
        Dim ExtensionJamb As Boolean
        Dim Oval As Boolean
        Dim FullCircleOval As Boolean
        Dim HalfRound As Boolean
        Dim QuarterRound As Boolean
        Dim Eyebrow As Boolean
        Dim QuarterEyebrow As Boolean
        Dim Gothic As Boolean
        Dim Ellipse As Boolean
        Dim SegmentNoLegs As Boolean
        Dim RadiusHead As Boolean
        Dim StandardRoundTop As Boolean
        Dim SpecialRadius As Boolean
        Dim RadiusSet As Boolean
        Dim ComponentPartsRadiusQuestionBE
        Dim CompPartsRadiusDetail
        Dim ComponentPartsNeeded1 As String
        Dim ComponentPartsNeeded2 As String
        Dim ComponentPartsNeeded3 As String
        Dim ComponentPartsNeeded4 As String
        Dim CustomRadiusFinishedWidthFraction1 As String
        Dim CustomRadiusFinishedWidthFraction2 As String
        Dim CustomRadiusFinishedWidthFraction3 As String
        Dim CustomRadiusFinishedWidthFraction4 As String
        Dim CustomRadiusThicknessFraction1 As String
        Dim CustomRadiusThicknessFraction2 As String
        Dim CustomRadiusThicknessFraction3 As String
        Dim CustomRadiusThicknessFraction4 As String
        Dim CustomRadUnit As String
        Dim CustomRadLength As String
        Dim poWindow As Window
        Dim RadFound As Boolean
        Dim SMG As MullHelpers.SubMullGroup
        Dim CompPartsRadSMGSector As SMGSector
        Dim WID As Window
        Dim CompPartsRadiusLookup As String
        Dim ParentDetail As String
        Dim PriceBookID As Integer
        Dim WidthFraction As Single
        Dim HeightFraction As Single
        Dim ThicknessFraction As Single
        Dim QtrFound As Boolean
        Dim DLFound As Boolean
        Dim LegFound As Boolean
        Dim IsD
        Dim DThicknessFraction1 As Single
        Dim DThicknessFraction2 As Single
        Dim DThicknessFraction3 As Single
        Dim DThicknessFraction4 As Single
        Dim PVThicknessFraction1 As Single
        Dim PVThicknessFraction2 As Single
        Dim PVThicknessFraction3 As Single
        Dim PVThicknessFraction4 As Single
        Dim DWidthFraction As Single
        Dim DHeightFraction As Single
        Dim RWidthFraction As Single
        Dim OqtyString As String
        Dim oQty As Single
        Dim RHeightFraction As Single
        Dim LegIQty As Single
        Dim LegOQty As Single
        Dim GetPrice As Single
        Dim GetPQty As Single
        Dim GetPLQty As Single
        Dim FamilyYN As String
        Dim ThicknessFraction1 As Single
        Dim ThicknessFraction2 As Single
        Dim ThicknessFraction3 As Single
        Dim ThicknessFraction4 As Single
        Dim PThicknessFraction1 As Single
        Dim PThicknessFraction2 As Single
        Dim PThicknessFraction3 As Single
        Dim PThicknessFraction4 As Single
        Dim Transom As Boolean
        Dim TopOfRadius As Boolean
        Dim CasingLookup As String
        Dim BE As String
        Dim ExtCasingType As String
        Dim IntCasingType As String
        Dim ExtType As String
        Dim IntType As String
        Dim BackBevel As String
        Dim BackBevelYN As String
        Dim BackBand As String
        Dim BackBandYN As String
        Dim ExtBack As Single
        Dim ExtParting As Single
        Dim ExtReturn As Single
        Dim IntBack As Single
        Dim IntReturn As Single
        Dim ParentWrapping As AVSAWrapping
        Dim NoHeadRegFin As Boolean
        Dim PillowCasing As Boolean
        Dim JMCSN As Boolean
        Dim JMCHS As Boolean
        Dim FinCasing As Boolean
        Dim ExtensionJambNoTrim As Boolean
        Dim TimberlineFlat As Boolean
        Dim TimberlineCustom As Boolean
        Dim RanchFin As Boolean
        Dim JourneymanSeries As Boolean
        Dim ColonialSeries As Boolean
        Dim CustomColonialSeries As Boolean
        Dim ExtStopCover As Boolean
        Dim ExtStop As Boolean
        Dim SMGContainsMullFlag As Boolean
        Dim SingleCasing As Boolean
        Dim poColumn As WeltaRia.PriceTableColumn
        Dim poGrid As WeltaRia.PriceTableGrid
        Dim ParentComponentPartSMGDetail
        Dim SinglePartComponentPartsRadiusPrice As Single
        Dim ControlNumber As Single
        Dim LegIQty2 As Single
        Dim LegOQty2 As Single
        Dim LegIQty3 As Single
        Dim LegOQty3 As Single
        Dim ColonialMullMFHeadFin As Single
        Dim ColonialMullMFLegFin As Single
        Dim TT1List As String
        Dim SeriesName As String
        Dim IsVinyl As Boolean
        Dim ComponentPartsRadius As Single = 0

        ' Every LookupPricingAttr call below is scoped to this price book.
        PriceBookID = GetPriceBookID(oWindow.LibraryObject)
        ' The "-" placeholder seeds ComponentPartsNeeded1, which is then replaced by the custom
        ' string call further down.
        ComponentPartsRadiusQuestionBE = "-"

        CompPartsRadiusDetail = "-"

        SeriesName = oWindow.SeriesName
        IsVinyl = CSSharedFunctions.CC_IsVinyl(oWindow)
        poWindow = oWindow
        ParentWrapping = poWindow.ParentWrapping

        ' The lookup string holds "|"-separated fields, and its first field becomes
        ' ParentComponentPartSMGDetail.
        CompPartsRadiusLookup = CSSharedFunctions.CustomString("ReturnComponentLookup", oCommon, oWindow)
        ' BE, the back-end value of "Which Piece", decides together with the shape flags whether
        ' NoHeadRegFin is set.
        BE = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece", True, "")

        ' These answers come from the parent wrapping, not the window itself. IntType feeds the
        ' StandardRoundTop test, and BackBandYN decides whether the price is doubled.
        ExtType = CSSharedFunctions.GetQuestionCurrentBackEndValue(ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
        IntType = CSSharedFunctions.GetQuestionCurrentBackEndValue(ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True, "")
        BackBevelYN = CSSharedFunctions.GetQuestionCurrentBackEndValue(ParentWrapping, "Casing-Jambs-Trim", "Back Bevel", True, "")
        BackBandYN = CSSharedFunctions.GetQuestionCurrentBackEndValue(ParentWrapping, "Casing-Jambs-Trim", "Back Band", True, "")

        BackBevel = ""
        BackBand = ""
        ExtCasingType = ""
        IntCasingType = ""


        ' ExtStdCasing and ExtensionJamb gate the first-window rule below. ExtStdCasing also
        ' outranks SingleCasing when the lookup branch is chosen.
        ExtStdCasing = CSSharedFunctions.CC_IsComponentPartsExtCasing(oWindow)
        SingleCasing = CSSharedFunctions.CC_IsComponentPartsIntCasing(oWindow)
        StopsOperatorCover = CSSharedFunctions.CC_IsComponentPartsStopsOperatorCover(oWindow)
        Stops = CSSharedFunctions.CC_IsComponentPartsStops(oWindow)
        ExtensionJamb = CSSharedFunctions.CC_IsComponentPartsExtensionJambs(oWindow)
        SMGContainsMullFlag = CSSharedFunctions.CC_SMGContainsMullflag(oWindow)
        Oval = False
        FullCircleOval = False
        HalfRound = False
        QuarterRound = False
        Eyebrow = False
        QuarterEyebrow = False
        Gothic = False
        Ellipse = False
        SegmentNoLegs = False
        RadiusHead = False
        StandardRoundTop = False
        SpecialRadius = False

        ' SMG is the window's mulled group. It is used by the first-window check and by the shape
        ' merge loop.
        SMG = MullHelpers.GetSMGFromWindow(oWindow)

        ' The defaults just set are replaced by this window's own shape tests. The group loop may
        ' then turn further flags on, but never off.
        Oval = CSSharedFunctions.CC_IsOval(oWindow)
        FullCircleOval = CSSharedFunctions.CC_IsFullCircleOval(oWindow)
        HalfRound = CSSharedFunctions.CC_IsHalfRound(oWindow)
        QuarterRound = CSSharedFunctions.CC_IsQuarterRound(oWindow)
        Eyebrow = CSSharedFunctions.CC_IsEyebrow(oWindow)
        QuarterEyebrow = CSSharedFunctions.CC_IsQuarterEyebrow(oWindow)
        Gothic = CSSharedFunctions.CC_IsGothic(oWindow)
        Ellipse = CSSharedFunctions.CC_IsEllipse(oWindow)
        SegmentNoLegs = CSSharedFunctions.CC_IsSegmentNoLegs(oWindow)
        RadiusHead = CSSharedFunctions.CC_IsRadiusHead(oWindow)
        StandardRoundTop = CSSharedFunctions.CC_IsStandardRoundTop(oWindow)
        SpecialRadius = CSSharedFunctions.CC_IsSpecialRadius(oWindow)

        Dim ColorValues As String() = Split(CompPartsRadiusLookup, "|")


        Dim WvalW As Single = 0
        Dim HvalH As Single = 0

        ParentComponentPartSMGDetail = ""

        ' UBound above 0 means at least two fields, so "A|B" gives "A", while a lookup without "|"
        ' leaves the detail as "".
        If UBound(ColorValues) > 0 Then
            ParentComponentPartSMGDetail = ColorValues(0)
        End If

        Dim ParentROHeight As Single = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, oWindow)
        Dim ParentROWidth As Single = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oWindow)

        Dim RWidthFraction1 As Single = 0
        Dim RHeightFraction1 As Single = 0
        Dim RThicknessFraction1 As Single = 0

        Dim RWidthFraction2 As Single = 0
        Dim RHeightFraction2 As Single = 0

        ' The rough opening sizes are divided by 12, so a 60 rough opening height gives 5.
        Dim RFHeightFraction As Single = ParentROHeight / 12
        Dim RFWidthFraction As Single = ParentROWidth / 12

        Dim PFWidthFraction1 As Single = 0
        Dim PFHeightFraction1 As Single = 0
        Dim PFThicknessFraction1 As Single = 0
        Dim PFThicknessFraction As Single = 0

        SinglePartComponentPartsRadiusPrice = 0

        ComponentPartsNeeded1 = ComponentPartsRadiusQuestionBE
        ComponentPartsNeeded2 = ""
        ComponentPartsNeeded3 = ""
        ComponentPartsNeeded4 = ""
        LegIQty = 0
        LegOQty = 0
        LegIQty2 = 0
        LegOQty2 = 0


        ' Exterior casing and extension jamb parts are priced once per group for non-vinyl
        ' windows. Only the first window in SMG.WIDs goes on, and every other member returns 0.
        If (ExtStdCasing Or ExtensionJamb) And Not IsVinyl Then
            If Not SMG Is Nothing AndAlso CType(SMG.WIDs, ArrayList).Count > 0 Then
                ' The test uses Is, so it matches only when the first entry is this same Window
                ' object, not merely an equal one.
                If oWindow Is SMG.WIDs(CInt(0)) Then 'first window in the list.
                Else
                    Return 0.0
                End If
            Else
                ' A missing group, or a group with no windows, ends pricing here with this fixed
                ' value.
                Return 999998.0
            End If
        End If


        ' Parts 1 to 4 are fetched in order through separate custom string calls.
        ParentDetail = "Part1"
        ComponentPartsNeeded1 = CSSharedFunctions.CustomString("ReturnComponentPartsNeeded1", oCommon, oWindow)
        ParentDetail = "Part2"
        ComponentPartsNeeded2 = CSSharedFunctions.CustomString("ReturnComponentPartsNeeded2", oCommon, oWindow)
        ParentDetail = "Part3"
        ComponentPartsNeeded3 = CSSharedFunctions.CustomString("ReturnComponentPartsNeeded3", oCommon, oWindow)
        ParentDetail = "Part4"
        ComponentPartsNeeded4 = CSSharedFunctions.CustomString("ReturnComponentPartsNeeded4", oCommon, oWindow)

        Dim patternFabCategory As String = ""

        ' This window's own flags are ranked OV, then FC, then GT, then EH. Every other shape,
        ' including half and quarter rounds, falls back to HC.
        patternFabCategory = "HC"
        If Oval Then
            patternFabCategory = "OV"
        ElseIf FullCircleOval Then
            patternFabCategory = "FC"
        ElseIf Gothic Then
            patternFabCategory = "GT"
        ElseIf Ellipse Then
            patternFabCategory = "EH"
        Else
            patternFabCategory = "HC"
        End If


        Dim tstSMGSoftVal As String = ""
        ' A matching member of the group overwrites patternFabCategory only when no member of
        ' higher precedence has set it in this loop. The shape flags are only ever set to
        ' True here, so any single member can switch one on for the whole group.
        If SMGContainsMullFlag Then
            ' Group precedence is OV, EH, GT, FC, HC, QTR, then SEG, tracked through
            ' tstSMGSoftVal. For example, a QuarterCircleBottomLeft member followed by an oval
            ' member gives "QTR" and then "OV". With the order reversed the result stays "OV",
            ' because the QTR branch is blocked.
            For Each WID In SMG.WIDs
                If WID.Shape = WindowTypes.oval Then
                    patternFabCategory = "OV"
                    Oval = True
                    tstSMGSoftVal = "OV"
                ElseIf (WID.Shape = WindowTypes.QuarterHalfElliptical Or WID.Shape = WindowTypes.QuarterHalfEllipticalOpposite Or WID.Shape = WindowTypes.QuarterHalfRadius Or WID.Shape = WindowTypes.QuarterHalfRadiusOpposite) And tstSMGSoftVal <> "OV" Then
                    patternFabCategory = "EH"
                    Ellipse = True
                    tstSMGSoftVal = "EH"
                ElseIf (WID.Shape = WindowTypes.OverRake Or WID.Shape = WindowTypes.OverRakeOpp) And (tstSMGSoftVal <> "OV" And tstSMGSoftVal <> "EH") Then
                    patternFabCategory = "GT"
                    Gothic = True
                    tstSMGSoftVal = "GT"
                ElseIf WID.Shape = WindowTypes.FullCircleOval And (tstSMGSoftVal <> "OV" And tstSMGSoftVal <> "EH" And tstSMGSoftVal <> "GT") Then
                    patternFabCategory = "FC"
                    FullCircleOval = True
                    tstSMGSoftVal = "FC"
                ElseIf (WID.Shape = WindowTypes.circle Or WID.Shape = WindowTypes.HalfCircleBottom) And (tstSMGSoftVal <> "OV" And tstSMGSoftVal <> "EH" And tstSMGSoftVal <> "GT" And tstSMGSoftVal <> "FC") Then
                    patternFabCategory = "HC"
                    HalfRound = True
                    tstSMGSoftVal = "HC"
                ElseIf (WID.Shape = WindowTypes.QuarterCircleBottomLeft Or WID.Shape = WindowTypes.QuarterCircleBottomRight) And (tstSMGSoftVal <> "OV" And tstSMGSoftVal <> "EH" And tstSMGSoftVal <> "GT" And tstSMGSoftVal <> "FC" And tstSMGSoftVal <> "HC") Then
                    patternFabCategory = "QTR"
                    QuarterRound = True
                    tstSMGSoftVal = "QTR"
                ElseIf (WID.Shape = WindowTypes.PentagonEqualLeft Or WID.Shape = WindowTypes.PentagonEqualRight Or WID.Shape = WindowTypes.HalfHexagonBottom Or WID.Shape = WindowTypes.HalfOctagonBottom) And (tstSMGSoftVal <> "OV" And tstSMGSoftVal <> "EH" And tstSMGSoftVal <> "GT" And tstSMGSoftVal <> "FC" And tstSMGSoftVal <> "HC" And tstSMGSoftVal <> "QTR") Then
                    ' This branch leaves tstSMGSoftVal unchanged. A later member matching any
                    ' higher branch still overrides SEG, and a later segment shape re-sets it.
                    patternFabCategory = "SEG"
                    SegmentNoLegs = True
                End If
                ' These two tests run for every member, whatever its shape branch, so one
                ' special-radius or radius-head member marks the whole group.
                If CSSharedFunctions.CC_IsSpecialRadius(WID) Then
                    SpecialRadius = True
                End If
                If CSSharedFunctions.CC_IsRadiusHead(WID) Then
                    RadiusHead = True
                End If
            Next
        End If
        '*** Flag If A Regular Fin Window Is Found ***
        NoHeadRegFin = False
        ' For a non-standard-round-top radius head or special radius, the flag is set only when
        ' the piece is the complete set, the radius piece only, or any piece whose name contains
        ' "Head".
        If Not StandardRoundTop And (RadiusHead Or SpecialRadius) Then

            If (BE = "Complete Set" Or BE = "Radius Piece Only" Or BE.Contains("Head")) Then
                NoHeadRegFin = True
            End If
        End If
        ' A standard round top without interior casing uses the same piece test as above.
        If StandardRoundTop And Not SingleCasing Then
            If (BE = "Complete Set" Or BE = "Radius Piece Only" Or BE.Contains("Head")) Then
                NoHeadRegFin = True
            End If
        End If
        ' A standard round top full circle oval with interior casing is flagged whatever piece is
        ' chosen.
        If StandardRoundTop And FullCircleOval And SingleCasing Then
            NoHeadRegFin = True
        End If

        ' A standard round top whose interior casing type names none of Colonial, Ranch or Custom
        ' is flagged regardless of BE. For example, IntType "Flat" sets it.
        If StandardRoundTop And Not (IntType.Contains("Colonial") Or IntType.Contains("Ranch") Or IntType.Contains("Custom")) Then
            NoHeadRegFin = True
        End If


        Dim ParentMullControlNumber As Single
        Dim MullGroupTotalInWidth As Single
        Dim MullGroupTotalOutWidth As Single
        Dim MulledGroupINMullPart As Single
        Dim tstMullGroupNumToStay As Integer

        ' When NoHeadRegFin is False this block is skipped, and control reaches End Function
        ' without a Return. The function then yields Single's default of 0.
        If NoHeadRegFin Then

            ' patternFabCategory always holds a code at this point, because every path above
            ' assigns one.
            If patternFabCategory <> "" And NoHeadRegFin = True Then
                ' The order of the branches sets precedence: exterior casing first, then interior
                ' casing, then extension jamb or stops. An exterior casing window never reaches
                ' the SingleCasing lookup.
                If ExtStdCasing Then
                    If SeriesName = "Heritage Series" Then
                        ' Heritage Series prices by shape category in attribute column "12".
                        SinglePartComponentPartsRadiusPrice = oCommon.LookupPricingAttr(patternFabCategory, "12", "-", "-", PriceBookID)

                    ElseIf SeriesName = "Ultra Series" Then
                        ' Ultra Series ignores the shape category and looks up "Yes" in column
                        ' "13". Any other series name leaves the price at 0.
                        SinglePartComponentPartsRadiusPrice = oCommon.LookupPricingAttr("Yes", "13", "-", "-", PriceBookID)


                    End If
                ElseIf SingleCasing Then
                    SinglePartComponentPartsRadiusPrice = oCommon.LookupPricingAttr(patternFabCategory, "12", "-", "-", PriceBookID)


                ElseIf ExtensionJamb Or StopsOperatorCover Or Stops Then
                    ' Extension jambs, stops and operator covers share the same category lookup as
                    ' interior casing.
                    SinglePartComponentPartsRadiusPrice = oCommon.LookupPricingAttr(patternFabCategory, "12", "-", "-", PriceBookID)

                End If

            End If
            ' Only a positive price is doubled for a back band, so 40 becomes 80 while 0 stays 0.
            If BackBandYN = "Yes" And SinglePartComponentPartsRadiusPrice > 0 Then
                SinglePartComponentPartsRadiusPrice *= 2
            End If

            '*** Always Price This One For Entire Group ***
            ComponentPartsRadius = SinglePartComponentPartsRadiusPrice
            ' This single amount covers the whole mulled group, not one window.
            Return ComponentPartsRadius

        End If

    End Function
    ''' <summary>
    ''' Returns the radius or geometric list add-on for the Component Parts group, multiplied by
    ''' quantity when positive. A zero add-on takes the empty branch and the function returns
    ''' Single's default of 0.
    ''' </summary>
    Private Function WoodpartRadiusListAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim ParentComponentPartSMGDetail As String
        Dim tempComponentPartsRadius As Single

        ParentComponentPartSMGDetail = "Component Parts"

        ' The add-on is looked up by its exact name within the "Component Parts" detail.
        tempComponentPartsRadius = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, ParentComponentPartSMGDetail, "WoodPart Radius/Geo List Add-on", False)

        If tempComponentPartsRadius = 0 Then

        Else
            ' Only a positive add-on is scaled, so 12.5 with quantity 3 gives 37.5, while a
            ' negative amount is returned unscaled.
            If tempComponentPartsRadius > 0 Then
                ' The quantity is read from the window's own "Component Parts" question group.
                Dim qty As Single = oWindow.QuestionGroups("Component Parts").Questions("Quantity").CurrentFloatValue
                tempComponentPartsRadius = tempComponentPartsRadius * qty
            End If
            Return tempComponentPartsRadius
        End If
    End Function
    ''' <summary>
    ''' Works like WoodpartRadiusListAddon, but for the custom species list add-on: zero falls
    ''' through to 0, and a positive amount is multiplied by the Component Parts quantity.
    ''' </summary>
    Private Function WoodpartCustomSpeciesAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim ParentComponentPartSMGDetail As String

        ParentComponentPartSMGDetail = "Component Parts"

        Dim tempComponentParts As Single = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, ParentComponentPartSMGDetail, "Custom WoodPart Species List Add-on", False)


        If tempComponentParts = 0 Then

        Else
            ' A quantity of 0 turns a positive add-on into 0, while a negative add-on passes
            ' through unchanged.
            If tempComponentParts > 0 Then
                Dim qty As Single = oWindow.QuestionGroups("Component Parts").Questions("Quantity").CurrentFloatValue
                tempComponentParts = tempComponentParts * qty
            End If
            Return tempComponentParts
        End If
    End Function
    ''' <summary>
    ''' Works like the species add-on, but for the custom profile list add-on, so 8 with quantity 2
    ''' returns 16.
    ''' </summary>
    Private Function WoodpartCustomProfileAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim ParentComponentPartSMGDetail As String

        ParentComponentPartSMGDetail = "Component Parts"

        Dim tempComponentParts As Single = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, ParentComponentPartSMGDetail, "Custom WoodPart Profile List Add-on", False)

        ' The empty branch means a zero add-on reaches End Function and returns Single's default
        ' of 0.
        If tempComponentParts = 0 Then

        Else
            If tempComponentParts > 0 Then
                Dim qty As Single = oWindow.QuestionGroups("Component Parts").Questions("Quantity").CurrentFloatValue
                tempComponentParts = tempComponentParts * qty
            End If
            Return tempComponentParts
        End If
    End Function


End Class
