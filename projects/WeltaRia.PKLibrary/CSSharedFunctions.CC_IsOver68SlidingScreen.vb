' Shared Boolean checks that other configuration code calls with a Window, a unit or one of its
' sub-units, to decide screen sizing, user permissions, part sizing and bill-of-materials content.
' Each check returns False for Nothing. Each one decides by reading question answers through
' GetQuestionCurrentBackEndValue, dimension values on sash parts, or the user's SecurityXML text.
' Several first move up to the unit window so that unit-level questions are read even when a
' sub-unit is passed. Most combine other CC_ predicates of this class rather than testing series
' or product type directly.
Imports TormeVex
Imports ZALDETIA.Interface
Imports WeltaRia
Imports System.Convert
Imports System.Web
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Wrap and Trim Calculations"
    ''' <summary>
    ''' Returns True when a sliding screen's height from CustomValue "ReturnScreenOSMH" is above the
    ''' limit for its case. For example, a sliding door that is not a 4500 with a height of 81
    ''' exceeds 80.9375 and returns True.
    ''' </summary>
    Public Shared Function CC_IsOver68SlidingScreen(ByVal oWindow As Window) As Boolean
        'CC_IsOver68SlidingScreen
        If oWindow Is Nothing Then Return False
        Dim bIsOver68SlidingScreen As Boolean = False
        Dim oUnit As Window = oWindow
        ' Climbs to the topmost window so that the screen and component questions below are read
        ' at unit level, whatever level of window was passed in.
        While oUnit.ParentWindow IsNot Nothing
            oUnit = oUnit.ParentWindow
        End While

        Dim sScreenType As String = GetQuestionCurrentBackEndValue(oUnit, "Hardware-Accessories", "Screen", True)
        Dim sGlassReplacementItem As String = GetQuestionCurrentBackEndValue(oUnit, "Component Parts", "Component Product", True)
        ' Only these screen types or component products go on to the height tests; any other
        ' combination falls through and returns False.
        If sScreenType = "Sliding Screen" Or sScreenType = "Double Sliding Screen" Or
           sGlassReplacementItem = "Sliding Door Sliding Screen" Or
           sGlassReplacementItem = "Exterior Door Sliding Screen" Then
            Dim nScreenHeight As Single = CustomValue("ReturnScreenOSMH", oUnit.ParentCommon, oUnit)
            ' A sliding door, or a sliding-door screen bought as a component, uses only the two
            ' door limits, and the 4500 case has the lower limit.
            If CC_IsSlidingDoor(oUnit) Or sGlassReplacementItem = "Sliding Door Sliding Screen" Then
                If CC_Is4500(oUnit) Then
                    If nScreenHeight > 76.25 Then Return True
                Else
                    If nScreenHeight > 80.9375 Then Return True
                End If
            Else
                ' All three panel flags are computed before the sill is known, although the wood
                ' cap branch uses only two of them.
                Dim bIsVistaLuxe As Boolean = CC_IsVistaLuxe(oUnit)
                Dim bIsNewKDoorPanels As Boolean = CC_IsNewKDoorPanels(oUnit)
                Dim bIsCGImyQ As Boolean = CC_IsCGImyQ(oUnit)

                ' The sill answer is read from the unit's ParentWrapping, not from the unit
                ' itself.
                Dim sTrimDoorSill As String = GetQuestionCurrentBackEndValue(oUnit.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
                ' An exterior-door sliding screen takes the aluminum limits whatever sill is
                ' chosen. The panel test comes first. For a new K panel at 79.0, the value is
                ' above 78.875 and the method returns True. At 78.5 it falls through, and 78.5 is
                ' also below the 79.9375 non-VistaLuxe limit, so the result is False.
                If sTrimDoorSill = "Aluminum" Or sGlassReplacementItem = "Exterior Door Sliding Screen" Then
                    If (bIsNewKDoorPanels Or bIsCGImyQ) And nScreenHeight > 78.875 Then
                        Return True
                    ElseIf Not bIsVistaLuxe And nScreenHeight > 79.9375 Then
                        Return True
                    ElseIf bIsVistaLuxe And nScreenHeight > 80.6875 Then
                        Return True
                    End If
                ElseIf sTrimDoorSill = "Adjustable Wood Cap" Then
                    If (bIsNewKDoorPanels Or bIsCGImyQ) And nScreenHeight > 79.25 Then
                        Return True
                    ElseIf nScreenHeight > 80.3125 Then
                        Return True
                    End If
                End If
            End If
        End If
        ' Nothing in the method sets this variable, so it is reached only when no limit was
        ' exceeded and it returns False.
        Return bIsOver68SlidingScreen

    End Function

#End Region

#Region "Wrap and Trim Filtering"
    ''' <summary>
    ''' Uses a plain substring match on the security XML text, so the token counts wherever it
    ''' appears. AndAlso stops at the first missing library object, user or XML and leaves the
    ''' result False.
    ''' </summary>
    Public Shared Function CC_IsShowAdditionalLineItems(ByVal oWindow As Window) As Boolean
        'CC_IsShowAdditionalLineItems
        If oWindow Is Nothing Then Return False
        Dim bIsShowAdditionalLineItems As Boolean = False

        If Not oWindow.LibraryObject Is Nothing AndAlso Not oWindow.LibraryObject.UserObject Is Nothing AndAlso
            oWindow.LibraryObject.UserObject.SecurityXML IsNot Nothing AndAlso oWindow.LibraryObject.UserObject.SecurityXML.Contains("Milenix_ShowAdditionalLineItems") Then
            bIsShowAdditionalLineItems = True
        End If
        Return bIsShowAdditionalLineItems

    End Function
    ''' <summary>
    ''' Follows the same pattern as the check above but looks for the hidden-products permission
    ''' token.
    ''' </summary>
    Public Shared Function CC_IsAuthHiddenProducts(ByVal oWindow As Window) As Boolean
        'CC_IsAuthHiddenProducts
        If oWindow Is Nothing Then Return False
        Dim bIsAuthHiddenProducts As Boolean = False

        If Not oWindow.LibraryObject Is Nothing AndAlso Not oWindow.LibraryObject.UserObject Is Nothing AndAlso
            oWindow.LibraryObject.UserObject.SecurityXML IsNot Nothing AndAlso oWindow.LibraryObject.UserObject.SecurityXML.Contains("Milenix_CanAccessHiddenProducts") Then
            bIsAuthHiddenProducts = True
        End If
        Return bIsAuthHiddenProducts

    End Function

#End Region

#Region "Part Positioning Filtering"
    ''' <summary>
    ''' Returning Nothing from a Boolean function yields False. The check runs only when the "Modify
    ''' Stiles and Rails" dimension exists and is visible. For example, a right stile of 3.25 makes
    ''' it True, while a value of -1 is skipped.
    ''' </summary>
    Public Shared Function CC_IsUnder338Stile(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return Nothing
        Dim bIs338Stile As Boolean = False
        Dim oDim As Dimension = oWindow.Dimensions("Modify Stiles and Rails")
        If Not oDim Is Nothing AndAlso oDim.Visible Then
            ' Loops over every sash without exiting early, and once the flag is set to True no
            ' later part clears it.
            For Each oSash As Window In oWindow.SubUnits.GetByType(SubUnitTypes.Sash)
                For Each oPart As Window In oSash.SubUnits
                    Select Case oPart.SubUnitName
                        Case "Left Stile", "Right Stile"
                            If Not oPart.Dimensions("Overall Stile Width") Is Nothing AndAlso (oPart.Dimensions("Overall Stile Width").Value < 3.375 And Not oPart.Dimensions("Overall Stile Width").Value = -1) Then bIs338Stile = True
                    End Select
                Next
            Next
        End If
        Return bIs338Stile

    End Function
    ''' <summary>
    ''' Applies the same stile scan as CC_IsUnder338Stile with a limit of 5, but without the visible
    ''' "Modify Stiles and Rails" gate. For example, a stile of 4.5 returns True.
    ''' </summary>
    Public Shared Function CC_IsUnder5Stile(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return Nothing
        Dim bIs5Stile As Boolean = False
        For Each oSash As Window In oWindow.SubUnits.GetByType(SubUnitTypes.Sash)
            For Each oPart As Window In oSash.SubUnits
                Select Case oPart.SubUnitName
                    Case "Left Stile", "Right Stile"
                        If Not oPart.Dimensions("Overall Stile Width") Is Nothing AndAlso (oPart.Dimensions("Overall Stile Width").Value < 5 And Not oPart.Dimensions("Overall Stile Width").Value = -1) Then
                            bIs5Stile = True
                        End If
                End Select
            Next
        Next
        Return bIs5Stile

    End Function

#End Region

#Region "Overall Sizes"
    ''' <summary>
    ''' True for Latitude or Windquest double hungs, double sliders and triple sliders, or for
    ''' casements and awnings whose unit model is "Glastra". All type flags are evaluated before the
    ''' test.
    ''' </summary>
    Public Shared Function CC_IsScreenWithLip(ByVal oWindow As Window) As Boolean
        'CC_IsScreenWithLip
        If oWindow Is Nothing Then Return False
        Dim bIsScreenWithLip As Boolean = False

        Dim sUnitModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)

        Dim bIsLatitude As Boolean = CC_IsLatitude(oWindow)
        Dim bIsWindquest As Boolean = CC_IsWindquest(oWindow)
        Dim bIsCasement As Boolean = CC_IsCasement(oWindow)
        Dim bIsAwning As Boolean = CC_IsAwning(oWindow)
        Dim bIsDoubleHung As Boolean = CC_IsDoubleHung(oWindow)
        Dim bIsDoubleSlider As Boolean = CC_IsDoubleSlider(oWindow)
        Dim bIsTripleSlider As Boolean = CC_IsTripleSlider(oWindow)

        If ((bIsLatitude Or bIsWindquest) And (bIsDoubleHung Or bIsDoubleSlider Or bIsTripleSlider)) Or
            ((bIsCasement Or bIsAwning) And sUnitModel = "Glastra") Then
            bIsScreenWithLip = True
        End If
        Return bIsScreenWithLip

    End Function

#End Region

#Region "BOM"
    ''' <summary>
    ''' Runs only when "Modify Stiles and Rails" is visible and its visible answer is "Yes". It
    ''' flags the unit when any head rail, sill rail or stile is narrower than its standard size.
    ''' </summary>
    Public Shared Function CC_IsStileRailLess(ByVal oWindow As Window) As Boolean
        'CC_IsStileRailLess
        If oWindow Is Nothing Then Return False
        Dim bIsStileRailLess As Boolean = False

        Dim oDim As Dimension = oWindow.Dimensions("Modify Stiles and Rails")
        If Not oDim Is Nothing AndAlso oDim.Visible AndAlso Not oDim.CurrentAnswer Is Nothing AndAlso
            oDim.CurrentAnswer.ToString = "Yes" AndAlso oDim.CurrentAnswer.Visible Then
            Dim vbars() As Object = {oWindow}
            Dim fStile_And_RailGlazingBeadDetailOffset As Single = 0
            ' Gets the foam glazing bead offset from library class 1009 by passing the window in
            ' an object array. A result of exactly 0.625 selects the 0.65625 offset, and any other
            ' result selects 0.46875.
            Dim fstile_and_railglazingbeaddetailoffset_foam As Single = CSng(oWindow.LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "GetStile_And_RailGlazingBeadDetailOffset", vbars))
            If fstile_and_railglazingbeaddetailoffset_foam = 0.625 Then
                fStile_And_RailGlazingBeadDetailOffset = 0.65625
            Else
                fStile_And_RailGlazingBeadDetailOffset = 0.46875
            End If

            For Each oSash As Window In oWindow.SubUnits.GetByType(SubUnitTypes.Sash)
                For Each oPart As Window In oSash.SubUnits
                    Select Case oPart.SubUnitName
                        Case "Head Rail"
                            ' The standard width is the first visible answer whose display name
                            ' contains "Standard", plus the offset, rounded to 1/64, minus 1/16.
                            ' For example, 2.5 plus 0.46875 gives 2.96875 and then 2.90625, so an
                            ' overall width of 2.875 sets the flag. Without such an answer the
                            ' limit stays at 999, and any overall width below that sets the flag.
                            Dim dRailStandard As Single = 999
                            If Not oPart.Dimensions("Rail Width") Is Nothing Then
                                For Each oAnswer As Answer In oPart.Dimensions("Rail Width").Answers
                                    If oAnswer.DisplayName.Contains("Standard") And oAnswer.Visible Then
                                        dRailStandard = GeneralMath.Round(oAnswer.FloatValue + fStile_And_RailGlazingBeadDetailOffset, 0.015625) - 0.0625
                                        Exit For
                                    End If
                                Next
                                If Not oPart.Dimensions("Overall Rail Width") Is Nothing AndAlso GeneralMath.Round(oPart.Dimensions("Overall Rail Width").Value, 0.015625) < dRailStandard Then bIsStileRailLess = True
                            End If

                        ' The sill rail uses the same rule as the head rail.
                        Case "Sill Rail"
                            Dim dRailStandard As Single = 999
                            If Not oPart.Dimensions("Rail Width") Is Nothing Then
                                For Each oAnswer As Answer In oPart.Dimensions("Rail Width").Answers
                                    If oAnswer.DisplayName.Contains("Standard") And oAnswer.Visible Then
                                        dRailStandard = GeneralMath.Round(oAnswer.FloatValue + fStile_And_RailGlazingBeadDetailOffset, 0.015625) - 0.0625
                                        Exit For
                                    End If
                                Next
                                If Not oPart.Dimensions("Overall Rail Width") Is Nothing AndAlso GeneralMath.Round(oPart.Dimensions("Overall Rail Width").Value, 0.015625) < dRailStandard Then bIsStileRailLess = True
                            End If

                        ' Stiles follow the same rule but use the "Stile Width" and "Overall Stile
                        ' Width" dimensions.
                        Case "Left Stile", "Right Stile"
                            Dim dStileStandard As Single = 999
                            If Not oPart.Dimensions("Stile Width") Is Nothing Then
                                For Each oAnswer As Answer In oPart.Dimensions("Stile Width").Answers
                                    If oAnswer.DisplayName.Contains("Standard") And oAnswer.Visible Then
                                        dStileStandard = GeneralMath.Round(oAnswer.FloatValue + fStile_And_RailGlazingBeadDetailOffset, 0.015625) - 0.0625
                                        Exit For
                                    End If
                                Next
                                If Not oPart.Dimensions("Overall Stile Width") Is Nothing AndAlso GeneralMath.Round(oPart.Dimensions("Overall Stile Width").Value, 0.015625) < dStileStandard Then bIsStileRailLess = True
                            End If

                    End Select
                Next
            Next
        End If
        Return bIsStileRailLess

    End Function
    ''' <summary>
    ''' Looks up the enclosing window-type unit. Removal happens only for a field-service unit whose
    ''' replacement item is exactly "No Parts, Field Service Only".
    ''' </summary>
    Public Shared Function CC_RemoveUnitAssemblyFromBOM(ByVal oWindow As Window) As Boolean
        'CC_RemoveUnitAssemblyFromBOM
        If oWindow Is Nothing Then Return False
        Dim bRemove As Boolean = False

        Dim oUnit As AWindow = GetParentWindow(oWindow, SubUnitTypes.Window)
        Dim bIsFieldService As Boolean = CC_IsFieldService(oUnit)

        Dim sUnitType As String = GetQuestionCurrentBackEndValue(oUnit, "Unit", "Unit Type", True)
        Dim sUnitReplacementItem As String = GetQuestionCurrentBackEndValue(oUnit, "Unit", "Replacement Item", True)

        If bIsFieldService And sUnitReplacementItem = "No Parts, Field Service Only" Then
            bRemove = True
        End If

        Return bRemove

    End Function
    ''' <summary>
    ''' Each test below can only set the flag and none clears it, so their order does not change the
    ''' result and any single match removes the glass.
    ''' </summary>
    Public Shared Function CC_RemoveGlassAssemblyFromBOM(ByVal oWindow As Window) As Boolean
        'CC_RemoveGlassAssemblyFromBOM
        If oWindow Is Nothing Then Return False
        Dim bRemoveGlass As Boolean = False

        Dim oUnit As AWindow = GetParentWindow(oWindow, SubUnitTypes.Window)
        Dim sGlassOption As String = GetQuestionCurrentBackEndValue(oUnit, "Glass", "Glass", True)

        Dim sSashMaterial As String = GetQuestionCurrentBackEndValue(oUnit, "Unit", "Sash Material", True)


        If oUnit.SeriesName = "Latitude Series" And oUnit.ProductType = ProductTypes.Screen Then
            bRemoveGlass = True
        End If
        Select Case sGlassOption
            ' Matches only these four exact no-glass answers.
            Case "No Glass - Open for Insulated", "No Glass - Open for Single Glazed", "No Glass", "No Glass - Open for Triple Glazed"
                bRemoveGlass = True
        End Select
        ' A Latitude FenTech unit drops its glass unless it is a single hung.
        If oUnit.SeriesName = "Latitude Series" And CC_IsFenTechUnit(oUnit) And Not CC_IsSingleHung(oUnit) Then bRemoveGlass = True
        If CC_IsOtherMilenixItem(oUnit) Or CC_IsOtherMilenixPart(oUnit) Or CC_IsLinealBulkParts(oUnit) Or CC_IsTestItem(oUnit) Or CC_IsPartsOnly(oUnit) Then bRemoveGlass = True

        ' Any sash material text starting with "Steel" removes the glass. Fiberglass does so only
        ' on an exterior door.
        If sSashMaterial.StartsWith("Steel") Then bRemoveGlass = True
        If sSashMaterial = "Fiberglass" And CC_IsExteriorDoor(oUnit) Then bRemoveGlass = True


        If CC_IsStandAloneComponentPartsWoodPart(oUnit) Then bRemoveGlass = True
        ' A stand-alone component part keeps its glass only when it is itself the glass component.
        If CC_IsStandAloneComponentParts(oUnit) And CC_IsStandAloneComponentPartsGlass(oUnit) = False Then bRemoveGlass = True

        If CC_IsOtherShape(oUnit) Then bRemoveGlass = True

        Return bRemoveGlass

    End Function

#End Region


End Class
