' Decides, for a configured window, whether it goes through the BOM route and related flags, all
' by reading back-end question answers and product-type checks. CC_RunBOM is the main decision: it
' reads answers from the parent window, picks a product branch, then applies parts-provided and
' field-service overrides. CC_ReverseBangPart repeats the sliding-door and exterior-door vintage
' rules on its own. CC_IsMacpacManufacturedAdditionalLinesRequired calls CC_RunBOM and only looks
' further when it returns False. The remaining functions scan the client's groupings for one
' IntegrationID code each and return True on the first match.
Imports WeltaRia
Imports TormeVex

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns the final bShowAME decision, or False when oWindow is Nothing. Product checks run
    ''' first, then the parts-provided rescue, then the field-service override, so later steps can
    ''' undo earlier ones.
    ''' </summary>
    Public Shared Function CC_RunBOM(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            ' Every question lookup and product check below uses the parent window; oWindow itself
            ' is used again only for the CustomString product-name call in the Screen Only case.
            Dim oParentWindow As AWindow = GetParentWindow(oWindow)
            Dim bShowAME As Boolean = False
            Dim bFieldService As Boolean = CC_IsFieldService(oParentWindow)

            ' The "Unit Type" answer is the default parts-provided value; it is replaced only for
            ' field-service windows.
            Dim sPartsProvidedByCSS As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True)
            Dim sReplacementParts As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True)

            Dim sPartType As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Component Part Type", True)
            Dim sReplacementPartType As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Component Part Type", True)

            Dim sModel As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Model", True)
            Dim sVintage As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Vintage", True)
            Dim sPartsProvidedBy As String = sPartsProvidedByCSS

            ' Field service swaps in the replacement answers, so every later test of
            ' sPartsProvidedBy and sPartType sees them. For example, Replacement Item "Sash Only"
            ' makes the casement branch True whatever the vintage.
            If bFieldService = True Then
                sPartsProvidedBy = sReplacementParts
                sPartType = sReplacementPartType
            End If

            ' Vinyl skips every product-specific rule and stays True, though the later
            ' field-service override can still clear it.
            If CC_IsVinyl(oParentWindow) = True Then
                bShowAME = True
            Else
                ' The default is True before the chain. Every ElseIf branch with an empty body
                ' (folding, multi-slide, stand-alone or other parts, the three named series,
                ' swinging transom, other item) therefore stays True, and only the final Else sets
                ' False for unmatched types.
                bShowAME = True
                ' Only the first matching branch runs, so a window that passes several checks is
                ' judged by the earliest one in this order.
                If CC_IsFoldingDoorOrWindow(oParentWindow) = True Then
                ElseIf CC_IsSlidingDoor(oParentWindow) Or CC_IsSlidingDoorTransom(oParentWindow) Then
                    ' A sliding door transom enters this branch but fails this inner check, so it
                    ' keeps the default True.
                    If CC_IsSlidingDoor(oParentWindow) Then
                        If sModel <> "Viewport" Then
                            ' The listed vintages, blank included, leave the value alone. Any
                            ' other vintage clears it outside the dev server; a vintage of
                            ' "Pre-#407", which is not listed, gives False in production.
                            Select Case sVintage
                                Case "Current Construction", "#407", "#107", "", "#217", "Pre-#217", "#218 Lock Location",
                                     "Pre-#218 Lock Location", "#418", "#918", "Pre-#918", "#1218 Lock Location", "#220", "Pre-#220"
                                Case Else
                                    If CC_IsUserOnDevServer(oParentWindow) = False Then 'Test Case To make production environment work like control room
                                        bShowAME = False
                                    End If
                            End Select
                            ' Classic Series clears the value even when the vintage was in the
                            ' accepted list.
                            If oParentWindow.SeriesName = "Classic Series" Then
                                If CC_IsUserOnDevServer(oParentWindow) = False Then 'Test Case To make production environment work like control room
                                    bShowAME = False
                                End If
                            End If
                        Else
                            ' Viewport sliding doors are cleared outside the dev server no matter
                            ' the vintage or series.
                            If CC_IsUserOnDevServer(oParentWindow) = False Then 'Test Case To make production environment work like control room
                                bShowAME = False
                            End If
                        End If
                    End If
                ElseIf CC_IsMultiSlide(oParentWindow) Then
                ElseIf CC_IsStandAloneComponentParts(oParentWindow) Or CC_IsOtherPart(oParentWindow) Or CC_IsSpecialOrderItem(oParentWindow) Then
                ElseIf oParentWindow.SeriesName = "VistaLuxe Collection" Then
                ElseIf oParentWindow.SeriesName = "VistaLuxe Collection AL" Then
                ElseIf oParentWindow.SeriesName = "Vivante Windows and Doors" Then
                ElseIf CC_IsTestItem(oParentWindow) Then
                    If CC_IsUserOnDevServer(oParentWindow) = False Then 'Test Case To make production environment work like control room
                        bShowAME = False
                    End If
                ElseIf CC_IsExteriorDoor(oParentWindow) Or CC_IsSwingingDoorTransom(oParentWindow) Then
                    ' This clears when the vintage is outside the accepted set, or the series is
                    ' Classic, or the panel style is Pre-714FG. Vintage "#505" is accepted unless
                    ' the sill is "Aluminum": "#505" with a "Wood" sill keeps True, while "#505"
                    ' with "Aluminum" clears.
                    If CC_IsExteriorDoor(oParentWindow) Then
                        Dim sPanelOption As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Which Panel Styles", True)
                        ' The sill answer comes from the parent window's ParentWrapping under a
                        ' different section, not from the unit itself.
                        Dim sJambSill As String = GetQuestionCurrentBackEndValue(oParentWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)

                        If ((sVintage <> "#713") And (sVintage <> "#299") And (sVintage <> "") And (sVintage <> "Current Construction") And
                             Not (sVintage = "#505" And sJambSill <> "Aluminum") And (sVintage <> "#217") And (sVintage <> "Pre-#217")) Or
                             (oParentWindow.SeriesName = "Classic Series") Or (sPanelOption = "Pre-714FG") Then
                            If CC_IsUserOnDevServer(oParentWindow) = False Then 'Test Case To make production environment work like control room
                                bShowAME = False
                            End If
                        End If
                    ElseIf CC_IsSwingingDoorTransom(oParentWindow) Then
                    End If
                ElseIf CC_IsOtherMilenixItem(oParentWindow) Then
                ElseIf CC_IsSingleSliding(oParentWindow) Or CC_IsDoubleSliding(oParentWindow) Or CC_IsTripleSliding(oParentWindow) Or CC_IsQuadSliding(oParentWindow) Then
                    ' Set explicitly; the default is already True here.
                    bShowAME = True
                ElseIf CC_IsPocketWindow(oParentWindow) Then
                    bShowAME = True
                ElseIf CC_IsSashKit(oParentWindow) Then
                    ' Only the "Traditional" model can qualify; "Pre-#904" counts only when parts
                    ' provided is "Jambliner Only".
                    Select Case sModel
                        Case "Traditional"
                            If sVintage = "" Or sVintage = "Current Construction" Or sVintage = "#904" Or (sPartsProvidedBy = "Jambliner Only" And sVintage = "Pre-#904") Then
                                bShowAME = True
                            Else
                                bShowAME = False
                            End If
                        Case Else
                            bShowAME = False
                    End Select
                ElseIf CC_IsDoubleHung(oParentWindow) Or CC_IsSingleHung(oParentWindow) Or CC_IsDoubleSingleHungStudio(oParentWindow) Or CC_IsDoubleSingleHungTransom(oParentWindow) _
                    Or CC_IsDoubleHungBay(oParentWindow) Or CC_IsSingleHungBay(oParentWindow) Or CC_IsDoubleSlider(oParentWindow) Or CC_IsTripleSlider(oParentWindow) Then

                    ' Contains is a substring test, so any model name including "Magnum" or "Old
                    ' World Classic" is refused before any vintage is looked at.
                    If sModel.Contains("Magnum") Or sModel.Contains("Old World Classic") Then
                        bShowAME = False
                    ElseIf sVintage = "" Or sVintage = "Current Construction" Or sVintage = "#904" Or sVintage = "#507" Or sVintage = "#316" Or
                           sVintage = "#1117" Or sVintage = "Pre-#1117" Or (sPartsProvidedBy = "Jambliner Only" And (sVintage = "Pre-#904" Or sVintage = "Pre-#507")) Then
                        bShowAME = True
                    Else
                        bShowAME = False
                    End If
                ElseIf CC_IsCasement(oParentWindow) Or CC_IsAwning(oParentWindow) Or CC_IsFrenchCasement(oParentWindow) Or CC_IsCasementAwningPicture(oParentWindow) Or CC_IsCasementAwningTransom(oParentWindow) _
                    Or CC_IsCasementBay(oParentWindow) Or CC_IsCasementBow(oParentWindow) Then
                    ' "Sash Only" qualifies on its own, whatever the vintage. The "EP #706S" test
                    ' is a substring match, while the other vintages must match exactly.
                    If sVintage = "" Or sVintage = "Current Construction" Or sVintage = "#106S" Or sVintage = "#706S" Or sVintage.Contains("EP #706S") Or sVintage = "XL #706S" Or sVintage = "#418" Or sVintage = "Pre-#418" Or
                        sVintage = "Pre-#907" Or sVintage = "Pre-#1219" Or sVintage = "#1219" Or sVintage = "Pre-#214 Euro Hinge Locations" Or sVintage = "#214 Euro Hinge Locations" Or sPartsProvidedBy = "Sash Only" Then
                        bShowAME = True
                    ElseIf (sPartType = "Stops/Operator Cover" Or sPartType = "Stops") And sVintage = "Lock Box" Then
                        bShowAME = True
                    Else
                        bShowAME = False
                    End If
                ElseIf CC_IsPivotDoor(oParentWindow) AndAlso Not CC_IsVistaLuxeAL(oParentWindow) Then
                    bShowAME = True
                Else
                    bShowAME = False
                End If
            End If

            ' Fallback after the product rules: "Glass Only" or "Grille Only" always turns a False
            ' back to True, and "Screen Only" does so for certain product names.
            If bShowAME = False Then
                Select Case sPartsProvidedBy
                    Case "Glass Only", "Grille Only"
                        bShowAME = True
                    Case "Screen Only"
                        ' The product name comes from CustomString on oWindow itself rather than
                        ' on the parent. A name matching none of these cases leaves the value
                        ' False.
                        Select Case CustomString("ReturnWindowProductName", , oWindow)
                            Case "Inswing Casement", "Inswing French Casement", "Tilt-Turn"
                                bShowAME = True
                            Case "Double Hung"
                                ' These are exact model matches, unlike the Contains tests in the
                                ' hung-window branch. A Double Hung Screen Only window whose model
                                ' merely contains "Magnum" stays False here.
                                If sModel = "Old World Classic" Or sModel = "Magnum" Then
                                    bShowAME = True
                                End If
                        End Select
                End Select
            End If

            'Debug comment out when deploying 
            If CC_IsUserOnDevServer(oParentWindow) Then
                If Not oParentWindow.UserObject Is Nothing Then
                    Dim sUserName As String = oParentWindow.UserObject.UserName.ToString
                    Select Case sUserName
                        Case "testuser1", "testuser1b", "testuser2", "testuser2b", "testuser3", "testuser3b", "testuser4", "testuser4b", "testuser5", "testuser5b", "testuser6", "testuser6b"
                    End Select
                End If
            End If
            ' This runs last, so "No Parts, Field Service Only" forces False even after a Vinyl
            ' result or the Glass/Grille rescue.
            If bFieldService = True Then
                If sReplacementParts = "No Parts, Field Service Only" Then bShowAME = False
            End If

            Return bShowAME
        End If
        Return False
    End Function

    ''' <summary>
    ''' Unlike CC_RunBOM, this reads everything from oWindow itself. It returns False for Nothing
    ''' and for product types other than sliding door, sliding door transom or exterior door.
    ''' </summary>
    Public Shared Function CC_ReverseBangPart(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bReverseBang As Boolean = False
            If CC_IsSlidingDoor(oWindow) Then
                Dim sVintage As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)
                Dim sModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
                ' These are the same fourteen vintages accepted by CC_RunBOM's sliding-door
                ' branch. A sliding door outside them, or a Classic Series or Viewport one, is
                ' flagged here.
                Select Case sVintage
                    Case "#407", "#107", "", "Current Construction", "#217", "Pre-#217", "#218 Lock Location", "Pre-#218 Lock Location",
                         "#418", "#918", "Pre-#918", "#1218 Lock Location", "#220", "Pre-#220"
                    Case Else
                        bReverseBang = True
                End Select
                If oWindow.SeriesName = "Classic Series" Or sModel = "Viewport" Then
                    bReverseBang = True
                End If
            ElseIf CC_IsSlidingDoorTransom(oWindow) Then
                If oWindow.SeriesName = "Classic Series" Then
                    bReverseBang = True
                End If
            ElseIf CC_IsExteriorDoor(oWindow) Then
                Dim sPanelOption As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Panel Styles", True)
                Dim sVintage As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)
                Dim sJambSill As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
                ' The exterior-door vintages here are matched as exact "Pre-" values, and "#505"
                ' counts only with an "Aluminum" sill, the same pairing that clears the
                ' exterior-door branch in CC_RunBOM.
                If (sPanelOption = "Pre-714FG") Or (sVintage = "Pre-#713") Or (sVintage = "Pre-#299") Or (sVintage = "Pre-#505") _
                Or (sVintage = "#505" And sJambSill = "Aluminum") Or (oWindow.SeriesName = "Classic Series") Then
                    bReverseBang = True
                End If
            End If
            Return bReverseBang
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Extra lines are considered only when CC_RunBOM returns False: lift-and-slide, a Magnum sash
    ''' kit, or a model of exactly "Old World Classic". Any other case, or a Nothing window, gives
    ''' False.
    ''' </summary>
    Public Shared Function CC_IsMacpacManufacturedAdditionalLinesRequired(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            If CC_RunBOM(oWindow) = False Then
                If CC_IsLiftandSlide(oWindow) Then Return True
                If CC_IsSashKit(oWindow) And CC_IsMagnumProduct(oWindow) Then Return True
                ' The model is read from oWindow here, whereas CC_RunBOM reads it from the parent
                ' window.
                Dim sModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
                If sModel = "Old World Classic" Then Return True
            End If
        End If
        Return False
    End Function

    Public Shared Function CC_IsProductionTestAccountBOM(ByVal oWindow As Window) As Boolean
        ' Dev and test server users always get False; only production users have their groupings
        ' checked.
        If Not oWindow Is Nothing AndAlso Not (CC_IsUserOnDevServer(oWindow) Or CC_IsUserOnTestServer(oWindow)) Then
            'check if the client should use the test account BOM
            If Not oWindow.clientInfo Is Nothing Then
                If Not oWindow.clientInfo.Groupings Is Nothing Then
                    For Each Grouping As ClientGrouping In oWindow.clientInfo.Groupings
                        ' Any single grouping with IntegrationID "TEST" is enough. A Nothing
                        ' clientInfo or Groupings, or an empty list, gives False.
                        If Grouping.IntegrationID = "TEST" Then
                            Return True
                        End If
                    Next
                End If
            End If
        End If
        Return False
    End Function

    Public Shared Function CC_IsForgent6080DSAuthorized(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            'Check if the client should be able to see 6080DS
            If CC_IsInternal(oWindow) Then
                Return True
            End If
            If Not oWindow.clientInfo Is Nothing Then
                If Not oWindow.clientInfo.Groupings Is Nothing Then
                    For Each Grouping As ClientGrouping In oWindow.clientInfo.Groupings
                        ' Otherwise authorization needs a grouping whose IntegrationID is exactly
                        ' "6080DS"; the comparison is case-sensitive under default string
                        ' comparison.
                        If Grouping.IntegrationID = "6080DS" Then
                            Return True
                        End If
                    Next
                End If
            End If
        End If
        Return False
    End Function

    Public Shared Function CC_IsReducedPriceThermaPlusAuthorized(ByVal oWindow As Window) As Boolean

        ' The same scan as above, for code "RDTP"; the first match returns True, and missing
        ' client info or groupings give False.
        If Not oWindow Is Nothing Then
            If Not oWindow.clientInfo Is Nothing Then
                If Not oWindow.clientInfo.Groupings Is Nothing Then
                    For Each Grouping As ClientGrouping In oWindow.clientInfo.Groupings
                        If Grouping.IntegrationID = "RDTP" Then
                            Return True
                        End If
                    Next
                End If
            End If
        End If
        Return False
    End Function

    Public Shared Function CC_Is14TemperedAuthorized(ByVal oWindow As Window) As Boolean

        ' The same grouping scan, matching IntegrationID "14TE" exactly.
        If Not oWindow Is Nothing Then
            If Not oWindow.clientInfo Is Nothing Then
                If Not oWindow.clientInfo.Groupings Is Nothing Then
                    For Each Grouping As ClientGrouping In oWindow.clientInfo.Groupings
                        If Grouping.IntegrationID = "14TE" Then
                            Return True
                        End If
                    Next
                End If
            End If
        End If
        Return False
    End Function

    Public Shared Function CC_IsWhiteOakThresholdAuthorized(ByVal oWindow As Window) As Boolean

        ' The same grouping scan, matching IntegrationID "WOT" exactly.
        If Not oWindow Is Nothing Then
            If Not oWindow.clientInfo Is Nothing Then
                If Not oWindow.clientInfo.Groupings Is Nothing Then
                    For Each Grouping As ClientGrouping In oWindow.clientInfo.Groupings
                        If Grouping.IntegrationID = "WOT" Then
                            Return True
                        End If
                    Next
                End If
            End If
        End If
        Return False
    End Function

    Public Shared Function CC_IsPoplarExtensionJambAuthorized(ByVal oWindow As Window) As Boolean

        ' The same grouping scan, matching IntegrationID "PXJB" exactly.
        If Not oWindow Is Nothing Then
            If Not oWindow.clientInfo Is Nothing Then
                If Not oWindow.clientInfo.Groupings Is Nothing Then
                    For Each Grouping As ClientGrouping In oWindow.clientInfo.Groupings
                        If Grouping.IntegrationID = "PXJB" Then
                            Return True
                        End If
                    Next
                End If
            End If
        End If
        Return False
    End Function


    Public Shared Function CC_IsCSSashEdgesPrimedAuthorized(ByVal oWindow As Window) As Boolean

        ' The same grouping scan, matching IntegrationID "PCSE" exactly; a Nothing window returns
        ' False.
        If Not oWindow Is Nothing Then
            If Not oWindow.clientInfo Is Nothing Then
                If Not oWindow.clientInfo.Groupings Is Nothing Then
                    For Each Grouping As ClientGrouping In oWindow.clientInfo.Groupings
                        If Grouping.IntegrationID = "PCSE" Then
                            Return True
                        End If
                    Next
                End If
            End If
        End If
        Return False
    End Function

End Class
