Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.ClassLibrary

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns the extra charge for radiusing a radius-in-square-out unit. Segment and half-round
    ''' units are priced by width band when there is no blind stop, and by sash piece or sash kit
    ''' table when there is one.
    ''' </summary>
    Private Function RadiusInSquareOutUnitAdd(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        'Begin Unit Level Calulations
        Dim blnIsCSMain, blnIsDHMain, blnIsDHSub, blnIsTransom, blnIsFilledTransom, blnIsGWH, blnIsRadiusInSO As Boolean
        Dim blnIsSegInSO, blnIsHRC As Boolean
        Dim blnIsLooseFrame, blnIsLooseSash As Boolean
        Dim blnIsFrameOnly, blnIsSashKit As Boolean
        Dim blnIsStandFrame, blnIsUnitKit As Boolean
        Dim blnIsPicture As Boolean
        Dim blnIsSriSg As Boolean
        Dim blnIsSUBottom As Boolean
        Dim blnIsOWClassic As Boolean
        Dim strPricingBook As String
        Dim lngPricingBookID As Integer
        Dim Response As Integer
        Dim Width As Single
        Dim strFrameType As String
        Dim strSeries As String
        Dim strUnitType As String
        Dim strSubUnitType As String
        Dim strSashType As String
        Dim strModelName As String
        Dim strAddRadiusBlindStop As String
        Dim strWidthRange As String
        Dim oWin As Window
        Dim sglCost As Single = 0
        Dim sglAddRadiusInSqOut As Single = 0
        Dim sglAddRadiusInSqOutLS As Single = 0
        Dim sglPriceLookup As Single = 0
        Dim strRadiusInSqOutSeries As String
        Dim sglAddRadiusInSqOutParts As Single = 0
        Dim blnIsLimitedWarranty As Boolean
        Dim sglAddRadiusBlindStop As Single = 0

        RadiusInSquareOutUnitAdd = 0

        oWin = oWindow

        Do Until oWin.ParentWindow Is Nothing
            oWin = oWin.ParentWindow
        Loop

        ' Response holds the price book ID and is passed as the last argument of every lookup
        ' below.
        Response = GetPriceBookID(oWindow.LibraryObject)

        'Calls private function GetPriceBookID to get the current Pricing ID
        strRadiusInSqOutSeries = "Yes"

        blnIsCSMain = CSSharedFunctions.CC_IsCasement(oWindow)

        blnIsDHMain = CSSharedFunctions.CC_IsDoubleHung(oWindow)

        blnIsRadiusInSO = CSSharedFunctions.CC_IsRadiusInSquareOut(oWindow)

        blnIsSegInSO = CSSharedFunctions.CC_IsSegmentInSquareOut(oWindow)
        blnIsHRC = CSSharedFunctions.CC_IsHalfInSquareOut(oWindow)

        blnIsLooseFrame = CSSharedFunctions.CC_IsLooseFrame(oWindow)

        blnIsLooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow)

        blnIsSUBottom = CSSharedFunctions.CC_IsSUBottom(oWindow)

        blnIsOWClassic = CSSharedFunctions.CC_IsOWClassic(oWindow)

        strUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")

        strSubUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True, "")

        strModelName = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")

        'Calls Sharedfunction to get Add Radius Blind Stop flag from the Unit
        strAddRadiusBlindStop = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Radius Blind Stop/Casing", True, "")

        strSeries = oWindow.SeriesName

        strWidthRange = ""


        Width = oWindow.Width

        'Set boolean switches to default to False
        blnIsFrameOnly = False
        blnIsSashKit = False

        ' A loose frame takes precedence over a loose sash, so at most one of FrameOnly and
        ' SashKit is set.
        If blnIsLooseFrame = True Then
            blnIsFrameOnly = True
        ElseIf blnIsLooseSash = True Then
            blnIsSashKit = True
        End If

        ' Only radius-in-square-out units that are not loose frames get this charge, and a bottom
        ' sash-only unit is excluded. Anything else returns 0.
        If (blnIsRadiusInSO = True And blnIsLooseFrame = False) And Not (strUnitType = "Sash Only" And strSubUnitType = "Bottom") Then

            ' A blank Radius Blind Stop/Casing answer is priced the same as "No".
            If strAddRadiusBlindStop = "No" Or strAddRadiusBlindStop = "" Then

                ' A segment unit whose SUBottom flag is set skips this branch and can still be
                ' priced through the half-round test below.
                If blnIsSegInSO = True And blnIsSUBottom = False Then

                    ' Segment widths are banded as follows. Up to 48 is WidthRange1, above 48 up
                    ' to 72 is WidthRange2, above 72 up to 108 is WidthRange3, and above 108 is
                    ' WidthRange4. A width of exactly 48 falls in WidthRange1.
                    If Width <= 48 Then
                        strWidthRange = "WidthRange1"
                    ElseIf Width > 48 And Width <= 72 Then
                        strWidthRange = "WidthRange2"
                    ElseIf Width > 72 And Width <= 108 Then
                        strWidthRange = "WidthRange3"
                    ElseIf Width > 108 Then
                        strWidthRange = "WidthRange4"
                    End If

                    If strWidthRange = "WidthRange1" Or strWidthRange = "WidthRange2" Or _
                       strWidthRange = "WidthRange3" Then
                        sglPriceLookup = oWindow.LookupPricingAttr(strWidthRange, "1688", strSeries, "-", Response)
                        sglAddRadiusInSqOutParts = sglPriceLookup
                    ElseIf strWidthRange = "WidthRange4" Then
                        sglPriceLookup = oWindow.LookupPricingAttr(strWidthRange, "1688", strSeries, "-", Response)
                        ' Widest segments are priced per linear foot instead of flat. For example,
                        ' a width of 120 gives (120 / 12) * price = 10 * price.
                        sglAddRadiusInSqOutParts = (Width / 12) * sglPriceLookup
                    End If

                ElseIf blnIsHRC = True Then

                    If Width <= 48 Then
                        strWidthRange = "WidthRange1"
                    ElseIf Width > 48 Then
                        strWidthRange = "WidthRange2"
                    End If

                    If strWidthRange = "WidthRange1" Then
                        sglPriceLookup = oWindow.LookupPricingAttr(strWidthRange, "1690", strSeries, "-", Response)
                        sglAddRadiusInSqOutParts = sglPriceLookup
                    ElseIf strWidthRange = "WidthRange2" Then
                        sglPriceLookup = oWindow.LookupPricingAttr(strWidthRange, "1690", strSeries, "-", Response)
                        ' Half-round units wider than 48 are priced per linear foot. For example,
                        ' a width of 60 gives 5 * price. Up to 48 the looked-up price is used as
                        ' is.
                        sglAddRadiusInSqOutParts = (Width / 12) * sglPriceLookup
                    End If
                End If
                '08/22/13 additional charge for radiusing in segment when Add Radius Blind Stop/Casing = Yes on the unit attribute.
            ElseIf strAddRadiusBlindStop = "Yes" Then
                '08/22/13 adding lookup to pricing data
                If strUnitType = "Complete Unit" Then

                    ' If the unit is neither segment nor half-round, strSashPiece stays empty and
                    ' the 1689 lookup runs with an empty key.
                    Dim strSashPiece As String = ""

                    If blnIsSegInSO = True Then
                        strSashPiece = "SEG"
                    ElseIf blnIsHRC = True Then
                        strSashPiece = "HC"

                    End If

                    sglAddRadiusInSqOutParts = oWindow.LookupPricingAttr(strSeries, "1689", strSashPiece, "-", Response)

                    ' Sterling models pay the 1691 charge in addition to the 1689 charge.
                    If strModelName = "Sterling" Then
                        sglAddRadiusInSqOutParts = sglAddRadiusInSqOutParts + oWindow.LookupPricingAttr(strRadiusInSqOutSeries, "1691", "-", "-", Response)
                    End If
                ElseIf blnIsSashKit = True And blnIsSUBottom = False Then
                    'Updated for Enhancement #4355. Changed the lookup data and price for sash kits. 
                    If blnIsHRC = True And Not strModelName = "Magnum" And Not strModelName = "Majesta" And Not blnIsOWClassic = True Then
                        Dim sglPriceLookupSK As Single
                        sglPriceLookupSK = DataAccess.LookupPricingAttr("Radius - Sash Kit - HC\QTR 2017", "0", strRadiusInSqOutSeries, "", Response)
                        sglAddRadiusInSqOutParts = sglPriceLookupSK
                    ElseIf blnIsHRC = True And (strModelName = "Magnum" Or strModelName = "Majesta" Or blnIsOWClassic = True) Then
                        Dim sglPriceLookupSK As Single
                        sglPriceLookupSK = DataAccess.LookupPricingAttr("Radius - DHS HC - Magnum SASH 2017", "0", strSeries, "", Response)
                        sglAddRadiusInSqOutParts = sglPriceLookupSK
                    ElseIf blnIsSegInSO = True And Not strModelName = "Magnum" And Not strModelName = "Majesta" And Not blnIsOWClassic = True Then
                        Dim sglPriceLookupSK As Single
                        sglPriceLookupSK = DataAccess.LookupPricingAttr("Radius - Sash Kit - SEG 2017", "0", strRadiusInSqOutSeries, "", Response)
                        sglAddRadiusInSqOutParts = sglPriceLookupSK
                    ElseIf blnIsSegInSO = True And (strModelName = "Magnum" Or strModelName = "Majesta" Or blnIsOWClassic = True) Then
                        Dim sglPriceLookupSK As Single
                        sglPriceLookupSK = DataAccess.LookupPricingAttr("Radius - Magnum DH SASH KIT SEG 2017", "0", strRadiusInSqOutSeries, "", Response)
                        sglAddRadiusInSqOutParts = sglPriceLookupSK
                    End If
                End If
            End If
        End If
        ' This is 0 when no branch above matched.
        Return sglAddRadiusInSqOutParts
    End Function

    ''' <summary>
    ''' Returns the base shape charge for an Ultra tilt-turn unit. Radius heads use the radius table
    ''' and all other shapes use the geometric table. Other shapes and rectangles return 0.
    ''' </summary>
    Private Function UltraTiltTurnShapePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim blnIsOtherShape As Boolean
        Dim blnIsTT As Boolean
        Dim blnIsTiltTurn As Boolean
        Dim blnIsOneLite As Boolean
        Dim blnIsSepTT As Boolean
        Dim blnIsTTWarranty As Boolean
        Dim sglTTNoPieces As Single
        Dim sglTTNoPrice As Single
        Dim blnIsTTSashDivFixed As Boolean
        Dim blnIsTTVerHorSashDiv As Boolean
        Dim blnIsTTHorSashDiv As Boolean
        Dim sglHrzDiv As Single
        Dim blnIsTTWarrantyExt As Boolean
        Dim blnIsTTWarrantyExtWarranty As Boolean
        Dim sglTTPrice As Single
        Dim sglTTExtraCharge As Single
        Dim sglTTExtraChargeEA As Single
        Dim sglTTExtraChargeInsh As Single
        Dim sglTTExtraChgWarranty As Single
        Dim sglTTExtraChargeInshWarranty As Single
        Dim sglTTExtChrgEAWarranty As Single
        Dim blnIsTTWarrantyColors As Boolean
        Dim sglTTPriceColors As Single
        Dim lngPricingBookID As Integer
        Dim blnIsTiltTurnPicture As Boolean
        Dim blnIsTTWarrantyPicture As Boolean
        Dim sglPricePic As Single
        Dim blnIsRadiusHead As Boolean
        Dim blnIsStandardRoundTop As Boolean
        Dim blnIsSpecialRadius As Boolean
        Dim blnIsSpecialGeoStat As Boolean
        Dim blnIsSpecialGeoVent As Boolean
        Dim blnIsSpecialGeo As Boolean
        Dim blnIsQuarterRound As Boolean
        Dim blnIsHalfRound As Boolean
        Dim blnIsEllipse As Boolean
        Dim blnIsOval As Boolean
        Dim blnIsFullCircleOval As Boolean
        Dim blnIsGothic As Boolean
        Dim blnIsRectangle As Boolean
        Dim intUnitWidth As Object
        Dim intUnitHeight As Object
        Dim strNominalSize As String
        Dim strPriceLook As String
        Dim strSeries As String
        Dim strProductGroupCode As String
        Dim strFrameType As String
        Dim strUnitType As String
        Dim varResponse As Object
        Dim strResponse As String
        Dim strRadiusShapes As String
        Dim strModelName As String
        Dim strFrameColor As String
        Dim strGlassType As String
        Dim strSashPricing As String
        Dim oWin As Window
        Dim sglPrice As Single = 0
        Dim sglPricePicture As Single = 0
        Dim sglPriceSpecialRadius As Single = 0
        Dim sglPriceGeoStat As Single = 0
        Dim sglPriceGeoVent As Single = 0
        Dim sglPriceGeo As Single = 0
        Dim sglPriceRadius As Single = 0
        Dim sglPriceRadiusStandard As Single = 0
        Dim sglPriceHalfRound As Single = 0
        Dim sglPriceEllipse As Single = 0
        Dim sglPriceQuarterRound As Single = 0
        Dim sglPriceOval As Single = 0
        Dim sglPriceFullOval As Single = 0
        Dim sglPriceGothic As Single = 0
        Dim sglSpecialGeoTotal As Single = 0
        Dim sglTTTotalPrice As Single = 0
        Dim sglTTExtraChgTotal As Single = 0
        Dim sglTTWarPricePic As Single = 0
        Dim sglWarrantyEXCharge As Single = 0
        Dim sglTTPriceWarranty As Single = 0
        Dim sglTTPriceWarrantyColors As Single = 0
        Dim sglTTNoPriceWar As Single = 0
        Dim sglTotalTTPrice As Single = 0

        Dim parentWindowset As Windowset

        oWin = oWindow

        ' Other shapes leave the return value at its Single default of 0.
        If CSSharedFunctions.CC_IsOtherShape(oWin) = True Then
        Else
            Dim ttPrice As Single
            Dim tmpPrice As Single
            Dim checkPrice As Boolean

            lngPricingBookID = GetPriceBookID(oWindow.LibraryObject)

            blnIsTiltTurnPicture = CSSharedFunctions.CC_IsTiltTurnPicture(oWin)

            blnIsRadiusHead = CSSharedFunctions.CC_IsRadiusHead(oWindow)

            blnIsStandardRoundTop = CSSharedFunctions.CC_IsStandardRoundTop(oWindow)

            blnIsSpecialRadius = CSSharedFunctions.CC_IsSpecialRadius(oWindow)

            blnIsSpecialGeoStat = CSSharedFunctions.CC_IsSpecialGeoStat(oWindow)

            blnIsSpecialGeoVent = CSSharedFunctions.CC_IsSpecialGeoVent(oWindow)
            blnIsSpecialGeo = CSSharedFunctions.CC_IsSpecialGeo(oWindow)

            blnIsQuarterRound = CSSharedFunctions.CC_IsQuarterRound(oWindow)
            blnIsHalfRound = CSSharedFunctions.CC_IsHalfRound(oWindow)
            blnIsEllipse = CSSharedFunctions.CC_IsEllipse(oWindow)
            blnIsOval = CSSharedFunctions.CC_IsOval(oWindow)
            blnIsFullCircleOval = CSSharedFunctions.CC_IsFullCircleOval(oWindow)
            'End Unit Level Calulations

            blnIsGothic = CSSharedFunctions.CC_IsGothic(oWindow)

            blnIsRectangle = CSSharedFunctions.CC_IsRectangle(oWindow)

            'Gets the nominal size data from the unit.  
            'This returns a string var, Ex.''39.25 x 59.25''
            strNominalSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")

            'Gets attribute data from the unit for "Price Lookup".  It is used for the Lookup in Radius conditional
            strPriceLook = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")


            'Gets the Main/Sub Frame Type from the unit.
            strFrameType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")

            ' The product group and series are fixed here rather than read from the window, so
            ' every unit priced through this function uses the Ultra keys.
            strProductGroupCode = "27"

            strSeries = "Ultra Series"

            ' A blank frame type is priced as "Sash Set", and that value becomes the geometric
            ' lookup key.
            If strFrameType = "" Then
                strFrameType = "Sash Set"
            End If

            '//If the shape is Rectangle, that means the Shape key is SASH SET COMPLETE UNIT.
            '//The price for an LSAT is part of the complete unit.
            If blnIsRectangle = True Then
                Exit Function
            End If

            ' The search key has the form "27||" followed by the window's ShapeID.
            Dim searchName As Object = strProductGroupCode & "||" & oWindow.ShapeID


            'Here set radius or geometric charge base on radius or gotheric shape
            '
            If blnIsRadiusHead = True Then

                'Call radius option sheet to obtain the base charge for Radius
                sglPriceRadius = DataAccess.LookupPricingAttr("RadiusBaseCharge 2017", "0", strProductGroupCode, oWindow.Shape, lngPricingBookID)
                ' Only Direct Set frames scale the radius base charge. For example, a base of 200
                ' with a multiplier of 1.1 gives 220, which is then rounded with direction
                ' Nearest.
                If strFrameType = "Direct Set" Then
                    ' This variable has no declared type, so the multiplication below is late
                    ' bound and the result is converted back to Single on assignment.
                    Dim sglPriceRadiusDirectSetMult
                    sglPriceRadiusDirectSetMult = DataAccess.LookupPricingAttr("Ultra Radius Direct Set Multiplier 2017", "0", strFrameType, "", lngPricingBookID)

                    sglPriceRadius = sglPriceRadius * sglPriceRadiusDirectSetMult
                    sglPriceRadius = SharedLibrary.MathHelpers.Round(sglPriceRadius, 1, GeneralMath.RoundDirection.Nearest)
                End If
            Else
                sglPriceRadius = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", searchName, strFrameType, lngPricingBookID)
            End If

            ' The shape price is only the base charge. None of the other flags read above change
            ' it.
            UltraTiltTurnShapePrice = sglPriceRadius
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Returns the special square-foot glass charge for Latitude and Windquest series units. It
    ''' uses coating, performance and rough-opening square-foot band. Other series return 0.
    ''' </summary>
    Private Function SpecialSqFtChargeKVW(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim blnIsPic As Boolean
        Dim blnIsRadiusHead As Boolean
        Dim blnIsSpecialGeo As Boolean
        Dim strPricingBook As String
        Dim lngPricingBookID As Integer
        Dim strPerformance As String
        Dim strGlass As String
        Dim oWin As Window
        Dim sglCalculateRoughOpeningSQF As Single
        Dim strSeries As String
        Dim strProductLineCode As String
        Dim strDivisionCode As String
        Dim strProductGroupCode As String

        Dim sglPriceLookupSpecialSqFt As Single = 0

        SpecialSqFtChargeKVW = 0

        oWin = oWindow

        Do Until oWin.ParentWindow Is Nothing
            oWin = oWin.ParentWindow
        Loop

        lngPricingBookID = GetPriceBookID(oWindow.LibraryObject)
        'Gets Performance from the unit
        strPerformance = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
        'Gets Glass for Sash from the unit
        strGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True, "")
        'Calls shared function to see if unit is Picture
        blnIsPic = CSSharedFunctions.CC_IsRectangle(oWindow)
        blnIsRadiusHead = CSSharedFunctions.CC_IsRadiusHead(oWindow)
        blnIsSpecialGeo = CSSharedFunctions.CC_IsSpecialGeo(oWindow)
        strSeries = oWindow.SeriesName
        sglCalculateRoughOpeningSQF = CSSharedFunctions.CustomValue("CalculateRoughOpeningSQFT", oCommon, oWindow)

        '//OCT 2010 Per Issue 3800 the program must lookup the rough opening at the time of price calc instead of 
        '//The staging area lookup because someone can change parts data without re-staging the window to incorrect info maybe.
        '//SO last step in the price calc the program must know exactly what the rough opening for the unit will be
        '//SO the lookup of rough opening is now just like the other standard calc items that dont need anything but lookup keys
        '//For the Price calc.
        Dim strCoating As Object = " "
        Dim strPDV As Object = " "
        Dim strColorGroup As Object = " "
        Dim strCoating2 As String
        Dim strGlassCatLookup As String

        If strSeries = "Latitude Series" Or _
            strSeries = "Windquest Series" Then

            ' Any glass other than Insulated or Single Glazed is priced with the "HK" coating.
            If strGlass = "Insulated" Or _
                strGlass = "Single Glazed" Then
                strCoating = "INS"
            Else
                strCoating = "HK"
            End If

        End If


        If strSeries = "Windquest Series" Then


            ' This is a case-sensitive substring match on the performance text. Every other
            ' performance is priced as "NI\EP".
            If strPerformance.Contains("Impact Missile D") Or _
               strPerformance.Contains("Hurricane Zone") Then
                strPDV = "IPD"
            Else
                strPDV = "NI\EP"
            End If

            strCoating2 = strCoating
            strGlassCatLookup = strPDV


        End If

        If strSeries = "Latitude Series" Then


            '//All Geos and Rect units go by the opening size now.
            '//Multis charge by opening size for the sash size..

            If sglCalculateRoughOpeningSQF <= 11 Then
                strColorGroup = "11"
            ElseIf sglCalculateRoughOpeningSQF <= 17 Then
                strColorGroup = "17"
            ElseIf sglCalculateRoughOpeningSQF <= 27 Then
                strColorGroup = "27"
            Else
                strColorGroup = "999"
            End If

        ElseIf strSeries = "Windquest Series" Then

            ' Windquest has only two bands. Up to 19 sq ft uses "19", and anything above uses
            ' "999".
            If sglCalculateRoughOpeningSQF <= 19 Then
                strColorGroup = "19"
            Else
                strColorGroup = "999"
            End If

        End If

        If ((strCoating <> " ") And (strColorGroup <> "  ")) Then

            If strSeries = "Latitude Series" Then
                ' Picture is tested first, then radius head, then special geo. A unit that is none
                ' of these gets 0. The table IDs carry a trailing space and must be kept exactly
                ' as written.
                If blnIsPic Then
                    sglPriceLookupSpecialSqFt = oWindow.LookupPricingAttr(strCoating, "87 ", strColorGroup, "-", lngPricingBookID)

                ElseIf blnIsRadiusHead Then
                    sglPriceLookupSpecialSqFt = oWindow.LookupPricingAttr(strCoating, "89 ", strColorGroup, "-", lngPricingBookID)

                ElseIf blnIsSpecialGeo Then
                    sglPriceLookupSpecialSqFt = oWindow.LookupPricingAttr(strCoating, "91 ", strColorGroup, "-", lngPricingBookID)

                End If

            ElseIf strSeries = "Windquest Series" Then
                If blnIsPic Then
                    ' Windquest lookups add the performance key and move the size band to the
                    ' fourth key, where Latitude uses "-".
                    sglPriceLookupSpecialSqFt = oWindow.LookupPricingAttr(strCoating, "88 ", strPDV, strColorGroup, lngPricingBookID)

                ElseIf blnIsRadiusHead Then
                    sglPriceLookupSpecialSqFt = oWindow.LookupPricingAttr(strCoating, "90 ", strPDV, strColorGroup, lngPricingBookID)

                ElseIf blnIsSpecialGeo Then
                    sglPriceLookupSpecialSqFt = oWindow.LookupPricingAttr(strCoating, "92 ", strPDV, strColorGroup, lngPricingBookID)

                End If

            End If

        End If

        SpecialSqFtChargeKVW = sglPriceLookupSpecialSqFt

    End Function

    ''' <summary>
    ''' Returns the charge for casement vent hardware beyond what two support lineals cover. It
    ''' applies to multiwides, bays and oversized casements priced as pictures.
    ''' </summary>
    Private Function ExtraVentHrdwAdd(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim blnIsPricedAsPic As Boolean
        Dim blnIsCSMain As Boolean
        Dim blnIsCSBay As Boolean
        Dim strPriceLookup As String
        Dim strHinging As String
        Dim intStatPieces As Object
        Dim varVentPieces As Object
        Dim blnIsFirstOfMultiWideCS As Object
        Dim strPricingBook As String
        Dim lngPricingBookID As Integer
        Dim Response As Integer
        Dim strSeries As String
        Dim strColorGroup As String
        Dim sglPriceLookupVent As Single
        Dim sglExtraPrice As Single
        Dim sglExtraVents As Single
        Dim strAngle As String
        Dim varExtraPiecesVenting90Degree As Object
        Dim sglPriceLookup90Vent As Single
        Dim sglExtraPrice90Deg As Single
        Dim sglExtraVents90Deg As Single
        Dim oWin As Window
        Dim sglUnitVentHrdw As Single = 0
        Dim sglPriceLookupVentMulti As Single = 0
        Dim sglExtraPriceMulti As Single = 0
        Dim sglTotalVentHardware As Single = 0
        Dim sglUnitVentHrdw90 As Single = 0
        Dim sglPriceLookupVent90 As Single = 0
        Dim sglExtraPrice90 As Single = 0

        ExtraVentHrdwAdd = 0

        sglTotalVentHardware = 0

        oWin = oWindow

        Response = GetPriceBookID(oWindow.LibraryObject)
        'Calls private function GetPriceBookID to get the current Pricing ID


        If CSSharedFunctions.CC_IsOversizedCsPricedAsPicture(oWindow) = True Then
            blnIsPricedAsPic = True
        End If
        blnIsCSMain = CSSharedFunctions.CC_IsCasement(oWindow)
        blnIsCSBay = CSSharedFunctions.CC_IsCasementBay(oWindow)
        blnIsFirstOfMultiWideCS = CSSharedFunctions.CC_IsFirstOfMultiWideCS(oWindow)
        'End Unit Level Calulations


        'Gets the Price Lookup data from the unit
        strPriceLookup = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")

        'Gets the Hinging from the Unit
        strHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", False, "")


        'Calls custom function, PCCustomFunction# to get the number of pieces in the multiwide 
        'group.  First parameter obtains the number of stationary pieces (intStationary), and second parameter obtains
        'the number of vent pieces (intVent)
        intStatPieces = CSSharedFunctions.CustomValue("ReturnNumberStatCSMultiWide", oCommon, oWin)
        varVentPieces = CSSharedFunctions.CustomValue("ReturnNumberVentingCSMultiWide", oCommon, oWin)

        ' Only the first unit of a casement multiwide that is neither a bay nor priced as a
        ' picture gets the group charge here. Other units of a non-bay multiwide fall to the Else
        ' branch, find nothing that applies and return 0, so the group is charged once.
        If blnIsCSBay = False And blnIsPricedAsPic = False And blnIsFirstOfMultiWideCS = True Then

            'If no extra hardware is needed return zero no lookup required. Updated for Enhancement #4355. Updated the lookup 
            'for multiwides to factor in the stationary units
            If varVentPieces + intStatPieces >= 2 And varVentPieces > 2 Then
                sglPriceLookupVentMulti = DataAccess.LookupPricingAttr("CSHardwareCharge Vent-Stat Non-Vinyl 2017", "0", strPriceLookup, "", Response)
                sglExtraPriceMulti = sglPriceLookupVentMulti
                'Subtract 2 support lineals
                sglExtraPriceMulti = sglExtraPriceMulti * (varVentPieces - 2)

                sglUnitVentHrdw = sglExtraPriceMulti
                sglTotalVentHardware = sglUnitVentHrdw

                ExtraVentHrdwAdd = sglTotalVentHardware
            End If
        Else
            If blnIsPricedAsPic = True Then
                ' An oversized casement priced as a picture with "V" hinging pays one flat vent
                ' charge and skips the bay logic. With other hinging it continues to the bay test.
                If strHinging = "V" Then
                    sglPriceLookupVent = DataAccess.LookupPricingAttr("CSHardwareCharge Vent-Stat Non-Vinyl 2017", "0", strPriceLookup, "", Response)
                    sglUnitVentHrdw = sglPriceLookupVent
                    Return sglUnitVentHrdw

                End If
            End If
            If blnIsCSBay = True Then
                ' The angle is read from the parent windowset and compared as text, so only an
                ' answer of exactly "90" takes the 90 degree path.
                strAngle = oWindow.ParentWindowset.Dimensions("Angle Of Deflection").CurrentAnswer.ToString
                If strAngle = "90" Then
                    If blnIsFirstOfMultiWideCS = True Then
                        'Updated for Enhancement #4355. Updated the lookup 
                        'for multiwides to factor in the stationary units
                        varExtraPiecesVenting90Degree = CSSharedFunctions.CustomValue("ReturnNumberVenting90DegreeBay", oCommon, oWin)
                        ' 90 degree bays take their vent count from
                        ' ReturnNumberVenting90DegreeBay, and only the first unit carries the
                        ' charge. For example, 3 vents gives 1 * the looked-up price.
                        If varExtraPiecesVenting90Degree + intStatPieces >= 2 And varExtraPiecesVenting90Degree > 2 Then
                            sglPriceLookupVent90 = DataAccess.LookupPricingAttr("CSHardwareCharge Vent-Stat Non-Vinyl 2017", "0", strPriceLookup, "", Response)
                            sglExtraPrice90Deg = sglPriceLookupVent90
                            'Subtract 2 support lineals
                            sglExtraPrice90Deg = sglExtraPrice90Deg * (varExtraPiecesVenting90Degree - 2)

                            sglUnitVentHrdw90 = sglExtraPrice90Deg
                            ExtraVentHrdwAdd = sglUnitVentHrdw90
                        End If

                    End If
                Else
                    'If no extra hardware is needed return zero no lookup required
                    'Updated for Enhancement #4355. Updated the lookup 
                    'for bays to factor in the stationary units
                    If blnIsFirstOfMultiWideCS = True And varVentPieces + intStatPieces >= 2 And varVentPieces > 2 Then
                        sglPriceLookupVent = DataAccess.LookupPricingAttr("CSHardwareCharge Vent-Stat Non-Vinyl 2017", "0", strPriceLookup, "", Response)
                        sglExtraPrice = sglPriceLookupVent
                        'Subtract 2 support lineals
                        sglExtraPrice = sglExtraPrice * (varVentPieces - 2)
                    End If

                    ExtraVentHrdwAdd = sglExtraPrice
                    Exit Function
                End If

            End If

        End If
    End Function


    ''' <summary>
    ''' Returns the stationary hardware amount for casement, awning, bow, bay, vinyl and tilt-turn
    ''' units. The table and the piece count depend on unit type and hinging.
    ''' </summary>
    Private Function ExtraStatHrdwDeduct(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim lngNumberSPs As Integer
        Dim lngNumberSPsMulti As Integer
        Dim blnIsCSMain As Boolean
        Dim blnIsMultiWideCasement As Boolean
        Dim blnIsAwning As Boolean
        Dim strCSSeries As String
        Dim blnIsInswingCasement As Boolean
        Dim blnIsFrenchCasement As Boolean
        Dim blnIsInswingFrenchCasement As Boolean
        Dim blnIsTiltTurn As Boolean
        Dim blnIsCSBow As Boolean
        Dim blnIsCSBay As Boolean
        Dim blnIs1WideMultiHung As Boolean
        Dim blnIsVinyl As Boolean
        Dim blnIs4500 As Boolean
        Dim blnIsFirstOfMultiWide As Object
        Dim blnIsStandardSizeBay As Object
        Dim blnIsStandardSizeBow As Object
        Dim blnIsPricedAsPic As Boolean
        Dim blnIsSashInswingCS As Boolean
        Dim blnIsSpecialRadius As Boolean
        Dim strPriceLookup As String
        Dim strHinging As String
        Dim strNominalSize As String
        Dim varVentPieces As Object
        Dim strPricingBook As String
        Dim lngPricingBookID As Integer
        Dim Response As Integer
        Dim strSeries As String
        Dim sglPriceLookupStatExtra As Single
        Dim sglPriceLookupSExtra As Single
        Dim sglExtraPriceMulti As Single
        Dim sglExtraPrice As Single
        Dim sglCost As Single
        Dim oWin As Window
        Dim varVentPiecesDeduct As Object
        Dim sglPriceLookupSExtraInswingCS As Single = 0
        Dim sglPriceLookupSExtraInswingFrenchCS As Single = 0
        Dim sglPriceLookupSExtraFrenchCS As Single = 0
        Dim sglLookupVinyl As Single = 0
        Dim sglLookupVinyl4500 As Single = 0
        Dim sglLookupVinyl90Degree As Single = 0
        Dim sglLookupWood90Degree As Single = 0
        Dim sglUnitStatHardwareDeduct As Single = 0
        Dim sglUnitStatHardware As Single = 0
        Dim sglTotalStatHardware As Single = 0

        ExtraStatHrdwDeduct = 0


        sglCost = 0

        sglTotalStatHardware = 0
        sglUnitStatHardware = 0

        oWin = oWindow

        Response = GetPriceBookID(oWindow.LibraryObject)
        'Calls private function GetPriceBookID to get the current Pricing ID


        'Call shared function to determine if unit is Casement
        blnIsCSMain = CSSharedFunctions.CC_IsCasement(oWindow)


        'Calls shared function to determine if unit is Awning
        blnIsAwning = CSSharedFunctions.CC_IsAwning(oWindow)

        'This is to keep Stat hdwe from deducting on casement multiwides.
        blnIsMultiWideCasement = CSSharedFunctions.CC_MultiWideCasementPricing(oWindow)


        'Added to avoid extra hdwe on casement cornerpost
        blnIsInswingCasement = CSSharedFunctions.CC_IsInswingCasement(oWindow)

        ' Inswing French is tested ahead of plain French in the Else chain below, so a unit
        ' flagged as both is priced as inswing French.
        blnIsFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(oWindow)

        blnIsInswingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(oWindow)

        'Calls function to determine if the unit is TiltTurn
        blnIsTiltTurn = CSSharedFunctions.CC_IsTiltTurn(oWindow)

        'Calls shared function to determine if the unit Is a Casement Bow
        blnIsCSBow = CSSharedFunctions.CC_IsCasementBow(oWindow)

        'Calls shared function to determine if the unit is a Casement Bay
        blnIsCSBay = CSSharedFunctions.CC_IsCasementBay(oWindow)

        'Calls shared function to determine if the unit is a 1Wide Multihung
        blnIs1WideMultiHung = CSSharedFunctions.CC_IsOneWide(oWindow)

        'Calls shared function to determine if unit Is Vinyl
        blnIsVinyl = CSSharedFunctions.CC_IsVinyl(oWindow)

        'Calls shared function to determine if unit Is Vinyl 4500
        blnIs4500 = CSSharedFunctions.CC_Is4500(oWindow)

        'Calls shared function to determine if unit is the first unit of a casement multiwide. 
        blnIsFirstOfMultiWide = CSSharedFunctions.CC_IsFirstOfMultiWideCS(oWindow)

        'Calls shared function to determine if the unit is a Standard Size Bay
        blnIsStandardSizeBay = CSSharedFunctions.CC_IsStandardSizeBay(oWindow)

        'Calls shared function to determine if the unit is a Standard Size Bow
        blnIsStandardSizeBow = CSSharedFunctions.CC_IsStandardSizeBow(oWindow)

        'Calls shared function to determine if unit is Picture
        blnIsPricedAsPic = CSSharedFunctions.CC_IsOversizedCsPricedAsPicture(oWindow)

        'Calls shared function to determine if the unit is a Swingout with Picture
        blnIsSashInswingCS = CSSharedFunctions.CC_IsStatInswgCSpricedAsPict(oWindow)

        'Calls shared function to check if the special radius checkbox is checked on the Unit
        blnIsSpecialRadius = CSSharedFunctions.CC_IsSpecialRadius(oWindow)
        'End Unit Level Calulations


        'Gets Price Lookup Data from the Unit
        strPriceLookup = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")


        'Gets Hinging Data from the Unit
        strHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", False, "")


        'Gets Nominal Size Data from the Unit
        strNominalSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")


        'Enhancement #3739 4/9/1012 - no extra stat hdwe is removed for xl casements
        If blnIsSpecialRadius = True Or CSSharedFunctions.CC_IsXLCasement(oWindow) Then
            sglExtraPrice = 0
            Exit Function
        End If

        'Calls custom function, PC272 to get the number of vents in the casement multiwide
        'termination group.  Data returned is numeric so varVentPieces is an object.

        varVentPieces = CSSharedFunctions.CustomValue("ReturnNumberVentingCSMultiWide", oCommon, oWin)

        'Calls custom function, PC272 to get the number of vents in the casement bay 
        'termination group.  Data returned is numeric so varVentPieces is an object.

        If blnIsCSBay = True And blnIsStandardSizeBay = True Then
            ' A standard-size casement bay replaces the multiwide vent count with the 90 degree
            ' bay count before any test uses it.
            varVentPieces = CSSharedFunctions.CustomValue("ReturnNumberVenting90DegreeBay", oCommon, oWin)
        End If

        '//JAN.14.2011.. Remove all extra hardware on vinyl products.
        If ((blnIsCSMain = True) And (blnIsMultiWideCasement = False)) Or _
            (blnIsAwning = True And blnIsPricedAsPic = False) Or _
            (blnIsVinyl = True And blnIs4500 = False) Or _
            (blnIs1WideMultiHung = True And blnIsInswingCasement = False And blnIsInswingFrenchCasement = False And _
            blnIsTiltTurn = False And blnIsPricedAsPic = False) Or _
            (blnIsCSBay = True And blnIsStandardSizeBay <> True And blnIsPricedAsPic = False) Or _
            (blnIsCSBow = True And blnIsStandardSizeBow <> True) Then

            If strHinging = "S" Then

                If blnIsVinyl = False Then
                    sglPriceLookupSExtra = DataAccess.LookupPricingAttr("CSHardwareCharge Vent-Stat Non-Vinyl 2017", "0", strPriceLookup, "", Response)
                    sglUnitStatHardware = sglPriceLookupSExtra
                Else
                    sglLookupVinyl = DataAccess.LookupPricingAttr("CSHardwareCharge Vent-Stat Vinyl", "0", strPriceLookup, "", Response)
                    sglUnitStatHardware = sglLookupVinyl

                End If
            End If
            'We are now removing extra hardware that was being charged for swingout transoms/corner posts.  The current discount was adding extra hardward.
            'The extra hardware for swingout should only be added when we are charging for a swingout with sash and not 
            'just for the unit at zero va '8/2012
        Else
            ' The first matching test in this chain wins. Inswing is tested before inswing French,
            ' then French, then casement multiwide, bow, bay and 4500 tilt-turn. A unit flagged as
            ' more than one of these is priced only by the earliest test.
            If blnIsInswingCasement = True Then
                ' Inswing stationary hardware is charged only for "S" hinging and a nominal size
                ' other than "Oversized". A stationary inswing priced as a picture is also
                ' excluded.
                If strHinging = "S" And strNominalSize <> "Oversized" And blnIsSashInswingCS <> True Then
                    sglPriceLookupSExtraInswingCS = DataAccess.LookupPricingAttr("InswingCS Stat Hrdw 2017", "0", strPriceLookup, "", Response)
                    sglUnitStatHardware = sglPriceLookupSExtraInswingCS
                End If
            Else
                If blnIsInswingFrenchCasement = True Then
                    ' French and inswing French units use "SS" hinging, not "S", for the
                    ' stationary side.
                    If strHinging = "SS" Then
                        sglPriceLookupSExtraInswingFrenchCS = DataAccess.LookupPricingAttr("InswingFrenchCS Stat Hrdw 2017", "0", strPriceLookup, "", Response)
                        sglUnitStatHardware = sglPriceLookupSExtraInswingFrenchCS
                    End If
                Else
                    If blnIsFrenchCasement = True Then
                        If strHinging = "SS" Then
                            sglPriceLookupSExtraFrenchCS = DataAccess.LookupPricingAttr("FrenchCS Stat Hrdw 2017", "0", strPriceLookup, "", Response)
                            sglUnitStatHardware = sglPriceLookupSExtraFrenchCS
                        End If
                    Else
                        ' This branch is reached for a casement only when
                        ' CC_MultiWideCasementPricing is True. Non-multiwide casements were
                        ' already taken by the first condition.
                        If blnIsCSMain = True And blnIsFirstOfMultiWide = True Then
                            'Updated for Enhancement #4355. Updated the lookup 
                            'for multiwides to factor in the stationary units
                            If varVentPieces < 2 Then
                                'Subtract 2 support lineals
                                sglLookupVinyl90Degree = DataAccess.LookupPricingAttr("CSHardwareCharge Vent-Stat Non-Vinyl 2017", "0", strPriceLookup, "", Response)
                                sglUnitStatHardware = sglLookupVinyl90Degree * (2 - (varVentPieces))
                            End If
                        Else
                            If blnIsCSBow = True And blnIsStandardSizeBow = True And blnIsFirstOfMultiWide = True Then
                                If varVentPieces < 2 Then
                                    'Subtract 2 support lineals
                                    sglLookupWood90Degree = DataAccess.LookupPricingAttr("CSHardwareCharge Vent-Stat Non-Vinyl 2017", "0", strPriceLookup, "", Response)
                                    sglUnitStatHardware = sglLookupWood90Degree * (2 - (varVentPieces))
                                End If
                            Else
                                If blnIsCSBay = True And blnIsStandardSizeBay = True And blnIsFirstOfMultiWide = True Then
                                    ' Within a standard-size bay only the left flank unit takes
                                    ' the charge, so the bay is priced once. The match is on the
                                    ' exact text "LeftFlank".
                                    If oWin.WindowLocation.ToString = "LeftFlank" Then
                                        'Subtract 2 support lineals
                                        If varVentPieces < 2 Then
                                            Dim sglPriceLookupWoodCasementBay As Single
                                            sglPriceLookupWoodCasementBay = DataAccess.LookupPricingAttr("CSHardwareCharge Vent-Stat Non-Vinyl 2017", "0", strPriceLookup, "", Response)
                                            sglUnitStatHardware = sglPriceLookupWoodCasementBay * (2 - (varVentPieces))
                                        End If
                                    End If
                                Else
                                    If blnIs4500 = True And blnIsTiltTurn = True Then
                                        If strHinging = "S" Then
                                            'Deduct extra stat from vinyl cost
                                            sglPriceLookupStatExtra = DataAccess.LookupPricingAttr("TTHardwareCharge Vent-Stat 4500", "0", strPriceLookup, "", Response)
                                            sglUnitStatHardware = sglPriceLookupStatExtra
                                        End If

                                    End If
                                End If
                            End If
                        End If

                    End If
                End If
            End If
        End If

        ' At most one branch above sets sglUnitStatHardware, so the result is either a single
        ' looked-up amount or 0.
        sglTotalStatHardware = sglUnitStatHardware + sglUnitStatHardwareDeduct
        ExtraStatHrdwDeduct = sglTotalStatHardware
    End Function

End Class
