' Classification predicates that answer yes or no for a single Window, each called on its own with
' no shared state. Most look for a specific IntegrationID among the window's client groupings,
' sometimes limited to certain series. Others combine series names, other CC_ classification calls
' and answers read with GetQuestionCurrentBackEndValue. The mull checks look at mull types, either
' across every window of the parent project or on the given window only. "Return Nothing" in these
' Boolean functions yields False, and a Nothing window gives False in every function here.
Imports WeltaRia

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Additional Common Classification Functions"

#Region "Phase I"

    ''' <summary>
    ''' True only for Ultra Series or VistaLuxe Collection windows whose client has an "STGR"
    ''' grouping. AndAlso means a Nothing window never reaches the SeriesName check.
    ''' </summary>
    Public Shared Function CC_IsSteelGrayAuthorized(ByVal oWindow As Window) As Boolean
        ' Ultra and Vista Luxe Only
        If oWindow IsNot Nothing AndAlso (oWindow.SeriesName = "Ultra Series" Or oWindow.SeriesName = "VistaLuxe Collection") Then
            ' Both clientInfo and its Groupings must exist. If either is Nothing, the loop is
            ' skipped and the result is False.
            If oWindow.clientInfo IsNot Nothing AndAlso oWindow.clientInfo.Groupings IsNot Nothing Then
                For Each oGrouping As CommonLibrary.ClientGrouping In oWindow.clientInfo.Groupings
                    ' The first matching grouping ends the search, so duplicate groupings make no
                    ' difference.
                    If oGrouping.IntegrationID = "STGR" Then
                        Return True
                    End If
                Next
            End If
        End If
        ' Nothing converted to Boolean is False. This is the answer when the series does not
        ' qualify or no grouping matches.
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks for an "LPS" grouping on the window's client, with no series restriction.
    ''' </summary>
    Public Shared Function CC_IsLowProfileSillAuthorized(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            If oWindow.clientInfo IsNot Nothing AndAlso oWindow.clientInfo.Groupings IsNot Nothing Then
                For Each oGrouping As CommonLibrary.ClientGrouping In oWindow.clientInfo.Groupings
                    If oGrouping.IntegrationID = "LPS" Then
                        Return True
                    End If
                Next
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same grouping scan as the other authorizations, keyed on "CDWT".
    ''' </summary>
    Public Shared Function CC_IsCloudWhiteAuthorized(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            If oWindow.clientInfo IsNot Nothing AndAlso oWindow.clientInfo.Groupings IsNot Nothing Then
                For Each oGrouping As CommonLibrary.ClientGrouping In oWindow.clientInfo.Groupings
                    If oGrouping.IntegrationID = "CDWT" Then
                        Return True
                    End If
                Next
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Either of two groupings grants the authorization. A client with only "FPLUS" still returns
    ''' True.
    ''' </summary>
    Public Shared Function CC_IsForgentColorsAuthorized(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            If oWindow.clientInfo IsNot Nothing AndAlso oWindow.clientInfo.Groupings IsNot Nothing Then
                For Each oGrouping As CommonLibrary.ClientGrouping In oWindow.clientInfo.Groupings
                    ' Both comparisons are evaluated because Or does not short-circuit. Either
                    ' match returns True at once.
                    If oGrouping.IntegrationID = "FORGENT" Or oGrouping.IntegrationID = "FPLUS" Then
                        Return True
                    End If
                Next
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' No grouping or series check is made: any non-Nothing window returns True, and Nothing
    ''' returns False.
    ''' </summary>
    Public Shared Function CC_IsForgentInteriorFinishAuthorized(ByVal oWindow As Window) As Boolean
        ' For All Units
        If oWindow IsNot Nothing Then
            Return True
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Grouping scan keyed on "CSBZ"; False when the client or its groupings are missing.
    ''' </summary>
    Public Shared Function CC_IsChestnutBronzeAuthorized(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            If oWindow.clientInfo IsNot Nothing AndAlso oWindow.clientInfo.Groupings IsNot Nothing Then
                For Each oGrouping As CommonLibrary.ClientGrouping In oWindow.clientInfo.Groupings
                    If oGrouping.IntegrationID = "CSBZ" Then
                        Return True
                    End If
                Next
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Grouping scan keyed on "SPST"; False when the client or its groupings are missing.
    ''' </summary>
    Public Shared Function CC_IsSpecialStainAuthorized(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            If oWindow.clientInfo IsNot Nothing AndAlso oWindow.clientInfo.Groupings IsNot Nothing Then
                For Each oGrouping As CommonLibrary.ClientGrouping In oWindow.clientInfo.Groupings
                    If oGrouping.IntegrationID = "SPST" Then
                        Return True
                    End If
                Next
            End If
        End If
        Return Nothing
    End Function
#End Region

#Region "Phase II"

    ''' <summary>
    ''' True when the client carries an "MDP" grouping.
    ''' </summary>
    Public Shared Function CC_IsMetricDP(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            If oWindow.clientInfo IsNot Nothing AndAlso oWindow.clientInfo.Groupings IsNot Nothing Then
                For Each oGrouping As CommonLibrary.ClientGrouping In oWindow.clientInfo.Groupings
                    If oGrouping.IntegrationID = "MDP" Then
                        Return True
                    End If
                Next
            End If
        End If
        Return Nothing
    End Function

    Public Shared Function CC_IsNoChargeMillPDLSpacersAuthorized(ByVal oWindow As Window) As Boolean
        'Do not impact the Millgard options associated with AdderChargeCode
        'Modify any Millgard Costs for spacers such that if No Charge Millgard Spacers are chosen,
        '	the price of the options is will be changed to $0
        'Remove any invisible Millgard Grids from BOMs. Invisible Millgard Grids should still charge
        '	for spacers.
        If oWindow IsNot Nothing Then
            ' This function only reports whether the "MFIS" grouping is present. Callers use the
            ' result to decide the spacer pricing and grid handling described above.
            If oWindow.clientInfo IsNot Nothing AndAlso oWindow.clientInfo.Groupings IsNot Nothing Then
                For Each oGrouping As CommonLibrary.ClientGrouping In oWindow.clientInfo.Groupings
                    If oGrouping.IntegrationID = "MFIS" Then
                        Return True
                    End If
                Next
            End If
        End If
        Return Nothing
    End Function

    Public Shared Function CC_IsRemodRaisedDoorNoUpChargeAuthorized(ByVal oWindow As Window) As Boolean
        ''1.	The Raised panel INTERIOR  should be REMOD in all 11 door series.
        ''2.	Remod Panel INTERIOR/EXTERIOR options should be added to the database.
        If oWindow IsNot Nothing Then
            'added specifically for work order 44953, applies only to users on the dev server
            If CC_IsUserOnDevServer(oWindow) = True Then
                ' The grouping is examined only after CC_IsUserOnDevServer has returned True. A
                ' client with "DRNUP" on any other server gets False.
                If oWindow.clientInfo IsNot Nothing AndAlso oWindow.clientInfo.Groupings IsNot Nothing Then
                    For Each oGrouping As CommonLibrary.ClientGrouping In oWindow.clientInfo.Groupings

                        If oGrouping.IntegrationID = "DRNUP" Then
                            Return True
                        End If
                    Next
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' A window counts only when it is in the "Windquest Series" and CC_IsSlidingDoor is True.
    ''' </summary>
    Public Shared Function CC_IsRoyalPlastSlidingDoor(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim bResult As Boolean = False
            ' And does not short-circuit, so CC_IsSlidingDoor is called even when the series does
            ' not match.
            If oWindow.SeriesName = "Windquest Series" And CC_IsSlidingDoor(oWindow) = True Then
                bResult = True
            End If
            Return bResult
        End If
    End Function

    ''' <summary>
    ''' The series test uses Contains, so any series name that includes "Teutonic" qualifies when
    ''' the unit is also a sliding door.
    ''' </summary>
    Public Shared Function CC_IsRehauSlidingPatio(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim strModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
            Dim bResult As Boolean = False
            If oWindow.SeriesName.Contains("Teutonic") And CC_IsSlidingDoor(oWindow) = True Then
                bResult = True
            End If
            Return bResult
        End If
    End Function

    Public Shared Function CC_IsMilenixProductRunningBOM(ByVal oWindow As Window) As Boolean
        ''The proposed solution is to add a new classification which we will call Milenix-Product for both the Running BOM (Unit Summary) and Additional BOM (Order Additions).

        ''The Milenix-Product classification will look for all ZALDETIA Milenix products and no Adders, Legacy or Vendor units since their pricing tables and question list come from the vendor themselves.

        ''The Unit Summary and the Order Additions should have a unique layout to set apart the Milenix-Product items and then the remaining Adder and Legacy items below it.

        ''In the Unit Summary we will have less criteria to look for since we have limited information on the products.

        ''Milenix-Product = Anything that is not a Cyclone or Legacy Item, Vendor unit or Remod unit or a Special Order item

        ''In other words, each one of these will appear by themselves on the Unit Summary.

        If oWindow IsNot Nothing Then
            ' Every later test runs against the parent window, not the sub-unit that was passed
            ' in.
            Dim ofWindow As AWindow = Nothing
            ' Nothing assigned to a Boolean is False.
            Dim bfieldservice As Boolean = Nothing

            ' GetParentWindow with SubUnitTypes.None returns the window whose answers and
            ' classifications drive the whole cascade below.
            ofWindow = GetParentWindow(oWindow, SubUnitTypes.None)
            bfieldservice = CC_IsFieldService(ofWindow)

            Dim strUnitType As String = GetQuestionCurrentBackEndValue(ofWindow, "Unit", "Unit Type")

            Dim strReplacementItem As String = GetQuestionCurrentBackEndValue(ofWindow, "Unit", "Replacement Item")

            Dim strModel As String = GetQuestionCurrentBackEndValue(ofWindow, "Unit", "Model")

            Dim strVintage As String = GetQuestionCurrentBackEndValue(ofWindow, "Unit", "Vintage")

            ' The unit-type answer used in the vintage rules comes from "Unit Type" by default.
            ' For field-service units it is replaced by the "Replacement Item" answer.
            Dim strMarsUnitType As String = strUnitType

            If bfieldservice = True Then
                strMarsUnitType = strReplacementItem
            End If

            Dim bresult As Boolean = False

            ' The branches are tried in order and only the first matching one sets the result.
            ' Part, Milenix-item and special-order classifications are decided before any
            ' product-family rule.
            If CC_IsStandAloneComponentParts(ofWindow) = True _
                Or CC_IsOtherPart(ofWindow) = True _
                Or CC_IsOtherMilenixItem(ofWindow) = True _
                Or CC_IsSpecialOrderItem(ofWindow) = True Then
                bresult = True
            ElseIf CC_IsFoldingDoorOrWindow(ofWindow) = True _
                Or CC_IsMultiSlide(ofWindow) = True _
                Or CC_IsVistaLuxe(ofWindow) = True _
                Or CC_IsNewKDoorPanels(ofWindow) = True _
                Or CC_IsVivante(ofWindow) = True Or CC_IsCGImyQ(ofWindow) = True Then
                ' These product families count as Milenix products whatever their vintage or
                ' material.
                bresult = True
            ElseIf CC_IsSwingingDoorTransom(ofWindow) = True Then
                ' Swinging-door transoms qualify unless the series is exactly "Classic Series" or
                ' its name contains "Vivante".
                If ofWindow.SeriesName <> "Classic Series" And ofWindow.SeriesName.Contains("Vivante") = False Then
                    bresult = True
                End If
            ElseIf CC_IsVinyl(ofWindow) = False Then
                If CC_IsSlidingDoor(ofWindow) = True Then
                    ' Classic Series sliding doors and the "Viewport" model skip the vintage test
                    ' and stay False.
                    If ofWindow.SeriesName <> "Classic Series" And strModel <> "Viewport" Then
                        If CC_IsSlidingDoor(ofWindow) = True Then
                            Select Case strVintage
                                ' The empty string is in the list, so a sliding door with no
                                ' vintage answer counts. For example, vintage "#418" gives True,
                                ' while any vintage not listed leaves the result False.
                                Case "#407", "#107", "", "Current Construction", "#217", "Pre-#217", "#218 Lock Location", "Pre-#218 Lock Location", "#418", "#918", "Pre-#918", "#1218 Location Location", "#220", "Pre-#220"
                                    bresult = True
                            End Select
                        Else
                            bresult = True
                        End If
                    End If
                ElseIf CC_IsSlidingDoorTransom(ofWindow) = True Then
                    bresult = True
                ElseIf CC_IsSingleSliding(ofWindow) = True _
                    Or CC_IsDoubleSliding(ofWindow) = True _
                    Or CC_IsTripleSliding(ofWindow) = True _
                    Or CC_IsQuadSliding(ofWindow) = True Then
                    bresult = True
                ElseIf CC_IsPocketWindow(ofWindow) = True Then
                    bresult = True
                ElseIf CC_IsSashKit(ofWindow) = True Then
                    If strModel = "Traditional" Then
                        ' And binds tighter than Or. "Pre-#904" therefore qualifies only when the
                        ' unit type is "Jambliner Only", while "", "Current Construction" and
                        ' "#904" qualify for any unit type. Only the "Traditional" model is
                        ' considered.
                        If strVintage = "" Or strVintage = "Current Construction" Or strVintage = "#904" Or strMarsUnitType = "Jambliner Only" And strVintage = "Pre-#904" Then
                            bresult = True
                        Else
                            bresult = False
                        End If
                    Else
                        bresult = False
                    End If
                ElseIf CC_IsDoubleHung(ofWindow) = True _
                    Or CC_IsSingleHung(ofWindow) = True _
                    Or CC_IsDoubleSingleHungStudio(ofWindow) = True _
                    Or CC_IsDoubleSingleHungTransom(ofWindow) = True _
                    Or CC_IsDoubleHungBay(ofWindow) = True _
                    Or CC_IsSingleHungBay(ofWindow) = True Or CC_IsDoubleSlider(ofWindow) = True Or CC_IsTripleSlider(ofWindow) = True Then
                    ' A model name containing "Magnum" or "Old World Classic" gives False before
                    ' any vintage is examined.
                    If strModel.Contains("Magnum") = True Or strModel.Contains("Old World Classic") = True Then
                        'vinyl, therefore is not a milenix product -
                        bresult = False
                    ElseIf strVintage = "" Or strVintage = "Current Construction" Or strVintage = "#904" Or strVintage = "#507" Or strVintage = "#316" Or strVintage = "#1117" Or strVintage = "Pre-#1117" Or strMarsUnitType = "Jambliner Only" And (strVintage = "Pre-#904" Or strVintage = "Pre-#507") Then
                        bresult = True
                    Else
                        'vinyl, therefore not a milenix product
                        bresult = False
                    End If
                ElseIf CC_IsExteriorDoor(ofWindow) = True And ofWindow.SeriesName <> "Classic Series" And ofWindow.SeriesName.Contains("Vivante") = False Then
                    '"Return what door style choice was made for the Unit object UserControl"
                    Dim strWhichPanelStyles As String = GetQuestionCurrentBackEndValue(ofWindow, "Unit", "Which Panel Styles")
                    ' The "Pre-714FG" branch assigns nothing, so for that panel style the result
                    ' stays False.
                    If strWhichPanelStyles = "Pre-714FG" Then
                        'milenix product
                    Else
                        '"Change BOM for a door with a sill type that is other than a Door Sill"
                        Dim strDoorSill As String = GetQuestionCurrentBackEndValue(ofWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill")
                        ' Because And binds tighter than Or, the door-sill condition applies only
                        ' to "#505". A "#505" door with an "Aluminum" sill stays False, while
                        ' "#299", "#713", "#217", "Pre-#217", "" and "Current Construction"
                        ' qualify for any sill. The sill answer is read from the parent wrapping's
                        ' "Casing-Jambs-Trim" section.
                        If strVintage = "#299" Or strVintage = "#713" Or strVintage = "" Or strVintage = "Current Construction" Or strVintage = "#505" And strDoorSill <> "Aluminum" Or strVintage = "#217" Or strVintage = "Pre-#217" Then
                            bresult = True
                        End If
                    End If
                ElseIf CC_IsCasement(ofWindow) = True _
                    Or CC_IsAwning(ofWindow) = True _
                    Or CC_IsFrenchCasement(ofWindow) = True _
                    Or CC_IsCasementAwningPicture(ofWindow) = True _
                    Or CC_IsCasementAwningTransom(ofWindow) = True _
                    Or CC_IsCasementBay(ofWindow) = True _
                    Or CC_IsCasementBow(ofWindow) = True Then
                    ' "EP #706S" is matched with Contains, so any vintage text containing it
                    ' counts. A "Sash Only" unit type qualifies whatever its vintage. For
                    ' field-service units that unit type is the Replacement Item answer.
                    If strVintage = "" Or strVintage = "Current Construction" Or strVintage = "#106S" Or strVintage = "#706S" Or strVintage.Contains("EP #706S") Or strVintage = "XL #706S" Or strVintage = "#418" Or strVintage = "Pre-#418" Or strVintage = "Pre-#907" Or strVintage = "Pre-#1219" Or strVintage = "#1219" Or strVintage = "Pre-#214 Euro Hinge Locations" Or strVintage = "#214 Euro Hinge Locations" Or strMarsUnitType = "Sash Only" Then
                        '"Not Vinyl and therefore milenix product"
                        bresult = True
                    Else
                        'Vinyl, therefore not a milenix product
                        bresult = False
                    End If
                Else
                    'this will be a vendor unit (Andersen, Marvin, Weather Shield and Velux are vendor units, Anything else not the above is also vendor units
                End If
            End If

            ' The result stays False for any product type not matched by the branches above.
            Return bresult
        End If
    End Function

    ''' <summary>
    ''' Returns False for every window, including Nothing.
    ''' </summary>
    Public Shared Function CC_IsMilenixProductDualEntry(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim bResult As Boolean = False
            Return bResult
        End If
    End Function

    ''' <summary>
    ''' An external vendor unit must be vinyl and also be a FenTech unit, or be in Latitude Series
    ''' with product type Integra, or be in Windquest Series with product type Director.
    ''' </summary>
    Public Shared Function CC_IsExternalVendorUnit(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then

            Dim bResult As Boolean = False

            ' vinyl units
            Dim bIsVinyl As Boolean = CC_IsVinyl(oWindow)

            ' fengtech units
            Dim bIsFengtech As Boolean = CC_IsFenTechUnit(oWindow)

            ' latitude int
            Dim bIsLatitudeInT As Object = oWindow.SeriesName = "Latitude Series" And oWindow.ProductType = ProductTypes.Integra

            ' windquest dp
            Dim bIsWindquestDp As Boolean = oWindow.SeriesName = "Windquest Series" And oWindow.ProductType = ProductTypes.Director

            ' All four classifications are computed before this test. A non-vinyl unit returns
            ' False even if it matches one of the other three.
            If bIsVinyl And (bIsFengtech Or bIsLatitudeInT Or bIsWindquestDp) Then
                bResult = True
            End If

            Return bResult
        End If
    End Function

    Public Shared Function CC_IsVinylDirectSet(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim bResult As Boolean = False
            ' The unit must be vinyl or a Forgent direct set, and must not be Forgent itself.
            If (CC_IsVinyl(oWindow) = True Or CC_IsForgentDirectSet(oWindow) = True) And CC_IsForgent(oWindow) = False Then
                ' The product name comes from the "ReturnWindowProductName" custom string and is
                ' tested by substring below.
                Dim strProdName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
                ' And binds tighter than Or, so the "Slider" exclusion applies only to "Picture".
                ' "Transom Slider" gives True, "Picture" gives True, and "Picture Slider" gives
                ' False unless the name also contains Transom, Studio or Fixed.
                If strProdName.Contains("Transom") Or strProdName.Contains("Studio") Or strProdName.Contains("Fixed") Or strProdName.Contains("Picture") And strProdName.Contains("Slider") = False Then
                    bResult = True
                ElseIf GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging") = "S" And (strProdName = "Casement" Or strProdName = "Awning") Then
                    bResult = True
                End If
            End If
            Return bResult
        End If
    End Function

    ''' <summary>
    ''' The scan covers every window in the parent project, not just the one passed in. A project
    ''' with no windows gives False.
    ''' </summary>
    Public Shared Function CC_IsFieldMull(ByVal oWindow As Window) As Boolean
        'Returns true if any window in the project is field mulled
        If oWindow IsNot Nothing Then
            Dim bResult As Boolean = False
            Dim oCommon As VSACommon = oWindow.ParentCommon

            ' Only the first mull on each side of a window is checked. A field mull in a later
            ' position on a side is not seen.
            For i As Integer = 0 To oCommon.Windows.Count - 1
                'get only one mull, since one would suffice here
                If oCommon.Windows(i).TopMulls.Count > 0 Then
                    If oCommon.Windows(i).TopMulls(0).MullType = MullTypes.Field Then
                        bResult = True
                    End If
                End If

                If oCommon.Windows(i).BottomMulls.Count > 0 Then
                    If oCommon.Windows(i).BottomMulls(0).MullType = MullTypes.Field Then
                        bResult = True
                    End If
                End If

                If oCommon.Windows(i).LeftMulls.Count > 0 Then
                    If oCommon.Windows(i).LeftMulls(0).MullType = MullTypes.Field Then
                        bResult = True
                    End If
                End If

                If oCommon.Windows(i).RightMulls.Count > 0 Then
                    If oCommon.Windows(i).RightMulls(0).MullType = MullTypes.Field Then
                        bResult = True
                    End If
                End If

                ' The loop ends at the first window that has a field mull, since one is enough to
                ' decide the answer.
                If bResult = True Then
                    Exit For
                End If
            Next
            Return bResult
        End If
    End Function

    ''' <summary>
    ''' Mirrors CC_IsFieldMull but looks for MullTypes.Factory. The answer describes the whole
    ''' project, so every window of one project gets the same result.
    ''' </summary>
    Public Shared Function CC_IsFactoryMull(ByVal oWindow As Window) As Boolean
        'Returns true if any window in the project is factory mulled
        If oWindow IsNot Nothing Then
            Dim bResult As Boolean = False
            Dim oCommon As VSACommon = oWindow.ParentCommon

            For i As Integer = 0 To oCommon.Windows.Count - 1
                'get only one mull, since one would suffice here
                If oCommon.Windows(i).TopMulls.Count > 0 Then
                    If oCommon.Windows(i).TopMulls(0).MullType = MullTypes.Factory Then
                        bResult = True
                    End If
                End If

                If oCommon.Windows(i).BottomMulls.Count > 0 Then
                    If oCommon.Windows(i).BottomMulls(0).MullType = MullTypes.Factory Then
                        bResult = True
                    End If
                End If

                If oCommon.Windows(i).LeftMulls.Count > 0 Then
                    If oCommon.Windows(i).LeftMulls(0).MullType = MullTypes.Factory Then
                        bResult = True
                    End If
                End If

                If oCommon.Windows(i).RightMulls.Count > 0 Then
                    If oCommon.Windows(i).RightMulls(0).MullType = MullTypes.Factory Then
                        bResult = True
                    End If
                End If

                ' The loop stops at the first window whose first mull on any side is a factory
                ' mull.
                If bResult = True Then
                    Exit For
                End If
            Next
            Return bResult
        End If
    End Function

    Public Shared Function CC_IsConnectedToNonVisualMull(ByVal oWindow As Window) As Boolean
        'CC Field indicates whether a unit is in a Combination or in an Assembly

        If oWindow IsNot Nothing Then

            ' Unlike the project-wide checks, this checks every mull on every side of this window
            ' only. A side whose collection is Nothing is skipped.
            If oWindow.LeftMulls IsNot Nothing Then
                For Each oMull As Mull In oWindow.LeftMulls
                    ' Any mull type other than Visual counts, so both field and factory mulls
                    ' return True.
                    If oMull.MullType <> MullTypes.Visual Then
                        Return True
                    End If
                Next
            End If

            If oWindow.RightMulls IsNot Nothing Then
                For Each oMull As Mull In oWindow.RightMulls
                    If oMull.MullType <> MullTypes.Visual Then
                        Return True
                    End If
                Next
            End If

            If oWindow.TopMulls IsNot Nothing Then
                For Each oMull As Mull In oWindow.TopMulls
                    If oMull.MullType <> MullTypes.Visual Then
                        Return True
                    End If
                Next
            End If

            If oWindow.BottomMulls IsNot Nothing Then
                For Each oMull As Mull In oWindow.BottomMulls
                    If oMull.MullType <> MullTypes.Visual Then
                        Return True
                    End If
                Next
            End If
            ' Reached when the window has no mulls, or only visual ones.
            Return False
        End If
    End Function

    ''' <summary>
    ''' The result is False for every window, vinyl or not, and for Nothing.
    ''' </summary>
    Public Shared Function CC_IsScreenCoatedInManawa(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim bResult As Boolean = False
            If CC_IsVinyl(oWindow) = True Then

            End If

            Return bResult
        End If
    End Function

#End Region

#Region "Phase III"


#End Region

#End Region

End Class
