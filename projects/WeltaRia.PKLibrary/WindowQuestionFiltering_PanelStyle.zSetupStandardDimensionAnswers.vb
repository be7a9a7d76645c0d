' Fills one rail or stile width dimension of a panel subunit with the answers its product allows.
' Modify choices are read from the topmost window, while product flags and questions are read from
' Sourcewindow. From these a rail/stile type is derived in a fixed order; the standard answer is
' then refreshed from the answer named by zGetStandardStileRailWidths, and the custom answer is
' shown. A Select on the member, with an inner Select on the type, then shows and sizes the
' allowed answers, sometimes makes one current, and collects names for ValidateInternalAnswers,
' which is called last. All state lives on oDimension's answers, so HideAllAnswers must run first,
' and the standard display name must be built before the intermediate rail fallback reads it.
Imports ZALDETIA.Components.CostingGrid
Imports ZALDETIA.Components.DesignPad
Imports ZALDETIA.CostingLibrary

Imports ZALDETIA.Components.Output
Imports WeltaRia.VSAControls


Imports ZALDETIA.ProjectExplorer
Imports ZALDETIA.ProjectExplorer.ProjectViews

Imports ZALDETIA.ISearch
Imports ZALDETIA.DataLayer
Imports ZALDETIA.BackEndAccessLayer

Imports ZALDETIA.Services

Partial Public Class WindowQuestionFiltering_PanelStyle
    Inherits WeltaRia.VSAPKLibrary

#Region "Dimension Filters"

    ''' <summary>
    ''' Sets up the answers of one frame-member width dimension of oSubunit: head rail, sill
    ''' rail, left or right stile, or a numbered intermediate rail or stile. Every answer is
    ''' hidden first. The answers allowed for the panel's rail/stile type are then shown, each
    ''' given its glazing size in FloatValue. The standard answer takes the width of the answer
    ''' named by zGetStandardStileRailWidths. ValidateInternalAnswers runs last with the
    ''' collected names.
    ''' </summary>
    Private Sub zSetupStandardDimensionAnswers(ByVal Sourcewindow As WeltaRia.AWindow, ByVal oSubunit As WeltaRia.AWindow,
                                               ByVal oDimension As WeltaRia.Dimension)

        ' Every answer starts hidden, and nothing below ever sets Visible to False. An answer
        ' therefore stays hidden unless some branch for this member and rail/stile type turns
        ' it on.
        oDimension.Answers.HideAllAnswers()


        ' Each flag is filled once below and then only read. A few checks bypass the flags and
        ' call their helper inline: the later pivot, exterior-door and one VistaLuxe test.
        Dim bStandardFoldingWindow, bStandardFoldingDoor As Boolean
        Dim bStandardCommercialDoor, bStandardSlidingDoor, bStandardMultiSlide As Boolean
        Dim bStandardPivotDoor, bCG As Boolean
        Dim bStandardComplenentaryProducts As Boolean
        Dim bVivante As Boolean


        ' Starting from Sourcewindow makes a top-level window its own root. The loop stops at the
        ' first window whose ParentWindow is Nothing.
        Dim oWindow As WeltaRia.Window = Sourcewindow
        ' Walks up to the topmost window. The "Modify ..." dimensions are read from that root;
        ' the product flags and questions below are read from Sourcewindow itself.
        Do Until oWindow.ParentWindow Is Nothing
            oWindow = oWindow.ParentWindow
        Loop

        ' oParentUnit starts as the subunit's direct parent. For an intermediate member under an
        ' opening it moves one level up, and its SubUnitName is later passed to the attribute
        ' lookup.
        Dim oParentUnit As AWindow = oSubunit.ParentWindow
        Dim slCurrentUnitType As String = ""

        ' Without a parent, slCurrentUnitType stays empty and oParentUnit stays Nothing.
        If oParentUnit IsNot Nothing Then
            slCurrentUnitType = oParentUnit.SubUnitName
            ' VB And evaluates both sides, so SubUnitName.Contains runs even when the parent is
            ' not an opening. Example: Intermediate Rail 1 under a parent named Opening climbs to
            ' the opening's parent. A Left Stile under an opening stays with the opening.
            If slCurrentUnitType = "Opening" And oSubunit.SubUnitName.Contains("Intermediate") Then
                oParentUnit = oParentUnit.ParentWindow
                ' If the opening itself has no parent, oParentUnit becomes Nothing while
                ' slCurrentUnitType keeps the value Opening.
                If oParentUnit IsNot Nothing Then
                    slCurrentUnitType = oParentUnit.SubUnitName
                End If
            End If
        End If

        ' Empty when the dimension is missing or unanswered. In the sliding door cases, "Wide
        ' Stiles" hides the regular widths and "Regular Stiles" hides the wide ones. Any other
        ' value, including empty, shows both, plus the widest bottom rails.
        Dim slIronAngle As String = ""
        ' Looked up on the root window by name. The code treats a Nothing result as a dimension
        ' this product does not have, and slIronAngle then stays empty.
        Dim oIronAngleDimension As Dimension = oWindow.Dimensions("Modify Stiles and Rails")
        If oIronAngleDimension IsNot Nothing Then
            ' The backend name is read only when an answer is set, so an unanswered dimension
            ' leaves slIronAngle empty.
            If oIronAngleDimension.CurrentAnswer IsNot Nothing Then
                slIronAngle = oIronAngleDimension.CurrentAnswerBackendName
            End If
        End If

        ' Both strings stay empty unless their modify dimension exists, is visible and is
        ' answered. The intermediate rail and stile cases treat empty the same as the answer No.
        Dim slIronAngleIntermediateRail As String = ""
        Dim slIronAngleIntermediateStile As String = ""

        Dim oIronAngleIntermediateRailDimension As Dimension = oWindow.Dimensions("Modify Intermediate Rails")
        If oIronAngleIntermediateRailDimension IsNot Nothing Then
            ' These choices are read only while their dimension is visible. A hidden dimension
            ' counts as empty, which sends intermediate rails to the fallback widths and
            ' leaves intermediate stiles with only the standard and custom answers.
            If oIronAngleIntermediateRailDimension.Visible Then
                If oIronAngleIntermediateRailDimension.CurrentAnswer IsNot Nothing Then
                    slIronAngleIntermediateRail = oIronAngleIntermediateRailDimension.CurrentAnswerBackendName
                End If
            End If
        End If

        ' Read the same way as the intermediate rail choice. The stile case later tests it for the
        ' prefixes 3" Vertical Mullion, 4 1/2" Vertical Mullion and 4 5/8" Vertical Mullion, and
        ' for the plain value Yes.
        Dim oIronAngleIntermediateStileDimension As Dimension = oWindow.Dimensions("Modify Intermediate Stiles")
        If oIronAngleIntermediateStileDimension IsNot Nothing Then
            If oIronAngleIntermediateStileDimension.Visible Then
                If oIronAngleIntermediateStileDimension.CurrentAnswer IsNot Nothing Then
                    slIronAngleIntermediateStile = oIronAngleIntermediateStileDimension.CurrentAnswerBackendName
                End If
            End If
        End If


        '*****START GLOBAL VARIABLE DEFINITIONS************

        bStandardFoldingWindow = CC_IsFoldingWindow(Sourcewindow)

        ' Every flag is read from Sourcewindow, not from the root, so the classification describes
        ' Sourcewindow even when oWindow is a higher window.
        bStandardFoldingDoor = CC_IsFoldingDoor(Sourcewindow)
        bStandardSlidingDoor = CC_IsSlidingDoor(Sourcewindow)
        bStandardMultiSlide = CC_IsMultiSlide(Sourcewindow)
        ' bStandardCommercialDoor has four effects. It hides the 3" top rail of wood and extruded
        ' hinged panels and sidelites, and the 3" stile of wood and extruded hinged panels. It
        ' also hides the custom bottom rail and skips every type-specific sill rail width.
        bStandardCommercialDoor = CC_IsCommercialDoor(Sourcewindow)
        ' bStandardPivotDoor feeds only the rail/stile classification. Later pivot checks call
        ' CC_IsPivotDoor again directly.
        bStandardPivotDoor = CC_IsPivotDoor(Sourcewindow)
        ' bStandardVistaLuxe switches most members to the VistaLuxe widths (5", 10" and the 1
        ' 3/4 intermediate 3"). bStandardVistaLuxeAL only affects the pivot classification
        ' below.
        Dim bStandardVistaLuxe As Boolean = CC_IsVistaLuxe(Sourcewindow)
        Dim bStandardVistaLuxeAL As Boolean = CC_IsVistaLuxeAL(Sourcewindow)
        ' Used in the pivot classification and for the 10 3/8 VistaLuxe bottom rail.
        bStandardComplenentaryProducts = CC_IsComplementaryProducts(Sourcewindow)
        ' bVivante is tested in the shared wood hinged and sidelite case of the head and sill
        ' rails and in the wood hinged case of each stile. The separate wood sidelite stile cases
        ' do not test it.
        bVivante = CC_IsVivante(Sourcewindow)

        ' Only decides whether the 6" extruded answer is made the current answer.
        bCG = CC_IsCGImyQ(Sourcewindow)

        Dim slDimensionBN As String
        ' sRailStileGlazingWidth is the width copied into the standard answer.
        ' sRailStileGlazingOffset selects between the two value sets used by most wood widths and
        ' all non-VistaLuxe intermediate widths.
        Dim sRailStileGlazingWidth, sRailStileGlazingOffset As Single
        ' Holds the name of the answer whose width and display name the standard answer copies. It
        ' comes from zGetStandardStileRailWidths and is used only as a key into
        ' oDimension.Answers.
        Dim sModifyTiltLockRailAnswerName As String
        Dim slRailStileType, sPanelStyle, sHandeling, sPerformance, sOperation, sPanelStyleRemainder, sPanelThickness, sSashOutsideMaterial, sSashInsideMaterial, slSliderOperation, sActualControlRailValue, sPanelStyleRemainderSashControlRail As String

        ' The dimension's backend name is used only as the last argument to
        ' zGetStandardStileRailWidths.
        slDimensionBN = oDimension.BackendName

        ' The branches compare this value with 0.625 exactly. 0.625 is 5/8 and is exactly
        ' representable in a Single, so the test holds only when the offset is exactly 5/8.
        ' Every other value, including zero, selects the alternative widths.
        sRailStileGlazingOffset = GetStile_And_RailGlazingBeadDetailOffset(Sourcewindow)


        '*****END GLOBAL VARIABLE DEFINITIONS**************

        sPanelStyle = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Hinging", True, "")
        ' Model is compared only with Craftsman, in the classification.
        sHandeling = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Model", True, "")
        ' Panel Style decides three things: the wood floating-panel test, the Configure Panel
        ' Style naming mode, and the 6 Panels / 8 Panels rule for intermediate rails.
        sPanelStyleRemainder = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Panel Style", True, "")
        ' Panel Thickness is compared only with 2 1/4". That comparison appears in the
        ' impact-rating combination and in the sliding door bottom rail tests.
        sPanelThickness = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Panel Thickness", True, "")
        ' Sash Material drives most of the classification, and only Extruded and Wood are
        ' recognised. It is tested again inside the sliding door widths and the intermediate rail
        ' and stile rules.
        sSashOutsideMaterial = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Sash Material", True, "")
        ' Sash Construction enters only the floating-panel test, through a Contains Fixed check
        ' and an empty check.
        sSashInsideMaterial = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Sash Construction", True, "")
        ' Performance is the only value read from a group other than Unit. Several branches accept
        ' Standard Performance or any value containing Not Rated, so any other rating gets the
        ' reduced set of widths.
        sPerformance = GetQuestionCurrentBackEndValue(Sourcewindow, "Performance", "Performance", True, "")
        ' Operation is compared with Inswing and Outswing. Any other value, including empty, takes
        ' the remaining path; for the VistaLuxe 10" bottom rail that means 10.375 or 10.4375.
        sOperation = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Operation", True, "")
        ' slSliderOperation is used only to append a hinge side to the model string passed to the
        ' attribute lookup.
        slSliderOperation = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Sidelite Operation", True, "")

        Dim slFullSashModel As String = sPanelStyle

        ' Example: Hinging S with Venting - Hinge Right gives S-R. Any other Sidelite Operation
        ' value, including empty, leaves the bare Hinging value.
        If slSliderOperation = "Venting - Hinge Left" Then
            slFullSashModel &= "-L"
        ElseIf slSliderOperation = "Venting - Hinge Right" Then
            slFullSashModel &= "-R"
        End If

        ' The lookup gets the suffixed model, the adjusted parent unit's name and the Operation
        ' answer. It reads oParentUnit.SubUnitName, so the call expects a parent to remain after
        ' the Opening adjustment.
        sPanelStyleRemainderSashControlRail = CommonConstants.PK_LookupAttribute(Sourcewindow, "202", slFullSashModel, oParentUnit.SubUnitName, sOperation)

        ' Only used for the 10" bottom rail, where an ADA-compliant or "No Sill" sill style
        ' changes the inswing value.
        Dim slDoorSillStyle As String = CustomString("GetDoorSillFromWindowOrWrap", Nothing, Sourcewindow)

        slRailStileType = ""

        ' The first matching test wins, so the order matters. Multi slide is tested before
        ' sliding door, Craftsman sidelites before other Craftsman panels, and pivot doors
        ' before sidelites. The wood floating panel test runs before the wood sidelite test,
        ' so a wood SDLT panel that meets the floating-panel conditions is treated as a
        ' floating panel. A sash material other than Extruded or Wood on a non-sliding,
        ' non-Craftsman unit leaves the type empty. An empty type matches no case below, so
        ' only the standard and custom answers can show.
        If bStandardMultiSlide Then
            slRailStileType = "Multi Slide"
        ElseIf bStandardSlidingDoor Then
            slRailStileType = "Sliding Door"
        ElseIf sHandeling = "Craftsman" And sPanelStyle = "SDLT" Then
            slRailStileType = "Craftsman Sidelite"
        ElseIf sHandeling = "Craftsman" Then
            slRailStileType = "Craftsman Hinged Panel"
        ElseIf sSashOutsideMaterial = "Extruded" AndAlso bStandardPivotDoor And Not bStandardVistaLuxeAL And Not (bStandardVistaLuxe AndAlso bStandardComplenentaryProducts) Then
            slRailStileType = "Ultra Pivot Door"
        ElseIf sSashOutsideMaterial = "Wood" AndAlso bStandardPivotDoor And Not bStandardVistaLuxeAL And Not (bStandardVistaLuxe AndAlso bStandardComplenentaryProducts) Then
            slRailStileType = "Wood Pivot Door"
        ElseIf sSashOutsideMaterial = "Extruded" AndAlso bStandardPivotDoor And Not bStandardVistaLuxeAL And (bStandardVistaLuxe AndAlso bStandardComplenentaryProducts) Then
            slRailStileType = "VL Comp Pivot Door"
        ElseIf sSashOutsideMaterial = "Extruded" And sPanelStyle = "SDLT" Then
            slRailStileType = "Extruded Sidelite"
        ElseIf sSashOutsideMaterial = "Extruded" And Not bStandardFoldingWindow Then
            slRailStileType = "Extruded Hinged Panel"
        ElseIf sSashOutsideMaterial = "Extruded" Then
            slRailStileType = "Extruded Folding Window"
        ElseIf sSashOutsideMaterial = "Wood" And Not sPanelStyleRemainder = "Full Lite" And Not sSashInsideMaterial.Contains("Fixed") And Not (sPanelStyleRemainder = "1 Lite Over 1 Lite" And sSashInsideMaterial = "") Then
            slRailStileType = "Wood Floating Panel"
        ElseIf sSashOutsideMaterial = "Wood" And sPanelStyle = "SDLT" Then
            slRailStileType = "Wood Sidelite"
        ElseIf sSashOutsideMaterial = "Wood" And Not bStandardFoldingWindow Then
            slRailStileType = "Wood Hinged Panel"
        ElseIf sSashOutsideMaterial = "Wood" Then
            slRailStileType = "Wood Folding Window"
        End If



        ' Subunit names not listed below leave this empty. The standard and custom names then
        ' become "Standard " and "Custom " with nothing after them.
        sActualControlRailValue = ""


        '************************************************************************
        Select Case oSubunit.SubUnitName
            Case "Head Rail"

                ' Head Rail and Sill Rail answers are named Top Rail and Bottom Rail.
                sActualControlRailValue = "Top Rail"

            ' Sill Rail maps to Bottom Rail, the same value the commercial-door test uses to hide
            ' the custom bottom rail.
            Case "Sill Rail"
                sActualControlRailValue = "Bottom Rail"


            ' Stiles keep their own names, so their answers are named Standard Left Stile, Custom
            ' Left Stile and so on.
            Case "Left Stile"
                sActualControlRailValue = "Left Stile"


            Case "Right Stile"
                sActualControlRailValue = "Right Stile"

            ' Only rails 1 to 3 and stiles 1 to 4 are mapped. A higher number still reaches the
            ' intermediate case below through its prefix, but its standard and custom names are
            ' built from an empty value.
            Case "Intermediate Rail 1"
                sActualControlRailValue = "Intermediate Rail 1"
            Case "Intermediate Rail 2"
                sActualControlRailValue = "Intermediate Rail 2"
            Case "Intermediate Rail 3"
                sActualControlRailValue = "Intermediate Rail 3"


            Case "Intermediate Stile 1"
                sActualControlRailValue = "Intermediate Stile 1"
            Case "Intermediate Stile 2"
                sActualControlRailValue = "Intermediate Stile 2"
            Case "Intermediate Stile 3"
                sActualControlRailValue = "Intermediate Stile 3"
            Case "Intermediate Stile 4"
                sActualControlRailValue = "Intermediate Stile 4"
        End Select
        '************************************************************************
        If sPanelStyleRemainder = "Configure Panel Style" Then
            If sActualControlRailValue.StartsWith("Intermediate Rail") Then
                sActualControlRailValue = "Intermediate Rail"
            ElseIf sActualControlRailValue.StartsWith("Intermediate Stile") Then
                sActualControlRailValue = "Intermediate Stile"
            End If
        End If

        '*****************************************

        sModifyTiltLockRailAnswerName = zGetStandardStileRailWidths(oWindow, oSubunit.ParentWindow, oSubunit, slDimensionBN)

        ' The zero is only a starting value. It could reach an answer only through the
        ' standard-answer block below, which also requires the referenced answer, so it is never
        ' written.
        sRailStileGlazingWidth = 0.0

        ' Every indexed lookup in this method is compared with Nothing before its properties are
        ' used. A name the dimension lacks is simply skipped.
        If Not oDimension.Answers(sModifyTiltLockRailAnswerName) Is Nothing Then
            ' This value is read before the type-specific branches below rewrite answer
            ' values. It is therefore the value the referenced answer held when this method
            ' was entered.
            sRailStileGlazingWidth = oDimension.Answers(sModifyTiltLockRailAnswerName).FloatValue
            If bStandardMultiSlide Or bStandardSlidingDoor Then
                ' Sliding and multi-slide units snap the copied width to the nearest 1/64; for
                ' example 2.21 becomes 141/64 = 2.203125. Other unit types keep the value
                ' unrounded.
                sRailStileGlazingWidth = SharedLibrary.MathHelpers.Round(sRailStileGlazingWidth, 1 / 64, TormeVex.GeneralMath.RoundDirection.Nearest)
            End If
        End If

        ' For a head rail this is "Standard Top Rail". For an intermediate member it keeps the
        ' number unless in Configure Panel Style mode.
        Dim sStandardTopRail As String = "Standard " & sActualControlRailValue

        ' When the dimension has no standard answer for this member, nothing changes here. It
        ' stays hidden because HideAllAnswers ran first and no later branch shows it.
        If Not oDimension.Answers(sStandardTopRail) Is Nothing Then
            If Not oDimension.Answers(sModifyTiltLockRailAnswerName) Is Nothing Then
                ' The standard answer is shown only when the referenced answer exists. Otherwise
                ' it stays hidden with whatever display name and width it already had.
                oDimension.Answers(sStandardTopRail).Visible = True
                ' The name is built as the standard name followed by the referenced answer's
                ' display name in brackets, for example "Standard Intermediate Rail 1 (8")".
                ' The intermediate rail fallback below searches this text for "(4 1/2")", "(4
                ' 5/8")" and "(8")". Changing this format changes which alternative width is
                ' offered there.
                oDimension.Answers(sStandardTopRail).DisplayName = sStandardTopRail & " (" & oDimension.Answers(sModifyTiltLockRailAnswerName).DisplayName & ")"
                ' If a branch below rewrites the same referenced answer, the standard answer and
                ' that answer can end this call with different widths.
                oDimension.Answers(sStandardTopRail).FloatValue = sRailStileGlazingWidth
            End If

        End If
        ' Commercial doors never show a custom bottom rail. Every other member shows its
        ' custom answer whenever it exists, including on pivot doors, whose custom answers are
        ' also added to the list below.
        If Not (bStandardCommercialDoor And sActualControlRailValue = "Bottom Rail") Then
            ' An unmapped subunit name makes this the word Custom with a trailing space, which is
            ' then looked up like any other name.
            Dim sCustomTopRail As String = "Custom " & sActualControlRailValue
            If Not (oDimension.Answers(sCustomTopRail) Is Nothing) Then

                If Not (oDimension.Answers(sCustomTopRail) Is Nothing) Then
                    oDimension.Answers(sCustomTopRail).Visible = True

                End If
            End If
        End If

        '****************************************************

        Dim sSelectedControlRailAnswer As String = oSubunit.SubUnitName

        ' The case key always drops the number, so one case handles all numbered intermediate
        ' rails or stiles. The answer names used inside still depend on the panel style.
        If sSelectedControlRailAnswer.StartsWith("Intermediate Rail") Then
            sSelectedControlRailAnswer = "Intermediate Rail"
        ElseIf sSelectedControlRailAnswer.StartsWith("Intermediate Stile") Then
            sSelectedControlRailAnswer = "Intermediate Stile"
        End If

        ' Names added here go to ValidateInternalAnswers at the end. Only one member case runs
        ' per call, and each case adds distinct names, so the list never holds duplicates. It
        ' stays empty for most unit types.
        Dim slRemoveAnswerList As New List(Of String)

        ' Keys come from the raw subunit name, so the head and sill cases match Head Rail and Sill
        ' Rail while their answers are named Top Rail and Bottom Rail. A subunit name that matches
        ' no case leaves only the standard and custom answers set above.
        Select Case sSelectedControlRailAnswer
            Case "Head Rail"

                Select Case slRailStileType

                    ' Wood hinged panels and wood sidelites share this case. The sidelite-only 2
                    ' 5/8" answer is gated inside by the type name.
                    Case "Wood Hinged Panel", "Wood Sidelite"
                        ' Vivante wood panels get no type-specific widths on outer members;
                        ' only the standard and custom answers can show.
                        If bVivante = False Then

                            If slRailStileType = "Wood Sidelite" Then

                                ' Example at a 0.625 offset: a wood sidelite head rail shows 2
                                ' 5/8" at 2.0, 3" at 2.375, 5 1/2" at 4.84375, 6" at 5.375 and 7
                                ' 9/16" at 6.9375. A wood hinged panel shows the same list without
                                ' the 2 5/8".
                                If Not oDimension.Answers("Top Rail Answer 2 5/8""") Is Nothing Then
                                    oDimension.Answers("Top Rail Answer 2 5/8""").DisplayName = "2 5/8"""
                                    oDimension.Answers("Top Rail Answer 2 5/8""").Visible = True
                                    ' At a 0.625 glazing offset, most wood values are the
                                    ' nominal width less 5/8 (3 − 5/8 = 2.375, 6 − 5/8 =
                                    ' 5.375, 2 5/8 − 5/8 = 2.0). Any other offset gives values
                                    ' 3/16 larger (2.5625, 5.5625, 2.1875).
                                    If sRailStileGlazingOffset = 0.625 Then
                                        oDimension.Answers("Top Rail Answer 2 5/8""").FloatValue = 2.0
                                    Else
                                        oDimension.Answers("Top Rail Answer 2 5/8""").FloatValue = 2 + 3 / 16
                                    End If
                                End If

                            End If

                            If Not oDimension.Answers("Top Rail Answer 3""") Is Nothing Then
                                oDimension.Answers("Top Rail Answer 3""").DisplayName = "3"""
                                ' For commercial doors the 3" answer is still named and sized
                                ' but never made visible.
                                If Not bStandardCommercialDoor Then
                                    oDimension.Answers("Top Rail Answer 3""").Visible = True
                                End If

                                ' Both 3" values are exact binary fractions: 2.375 is 2 3/8 and
                                ' 2.5625 is 2 9/16. The same pair is used for the wood
                                ' folding-door 3" bottom rail and for the folding-door 3" stiles.
                                If sRailStileGlazingOffset = 0.625 Then
                                    oDimension.Answers("Top Rail Answer 3""").FloatValue = 2.375
                                Else
                                    oDimension.Answers("Top Rail Answer 3""").FloatValue = 2.5625
                                End If
                            End If

                            If Not oDimension.Answers("Top Rail Answer 5 1/2""") Is Nothing Then
                                oDimension.Answers("Top Rail Answer 5 1/2""").DisplayName = "5 1/2"""
                                oDimension.Answers("Top Rail Answer 5 1/2""").Visible = True
                                If sRailStileGlazingOffset = 0.625 Then
                                    ' 5 − 1/4 + 3/32 = 4.84375, which is the 5 1/2" nominal
                                    ' less 21/32 rather than 5/8. The other offset gives 5
                                    ' 1/32 = 5.03125, again 3/16 more.
                                    oDimension.Answers("Top Rail Answer 5 1/2""").FloatValue = 5 - 1 / 4 + 3 / 32
                                Else
                                    oDimension.Answers("Top Rail Answer 5 1/2""").FloatValue = 5 + 1 / 32
                                End If

                            End If

                            If Not oDimension.Answers("Top Rail Answer 6""") Is Nothing Then
                                oDimension.Answers("Top Rail Answer 6""").DisplayName = "6"""
                                oDimension.Answers("Top Rail Answer 6""").Visible = True
                                If sRailStileGlazingOffset = 0.625 Then
                                    oDimension.Answers("Top Rail Answer 6""").FloatValue = 6 - 5 / 8
                                Else
                                    oDimension.Answers("Top Rail Answer 6""").FloatValue = 5 + 9 / 16
                                End If
                            End If

                            If Not oDimension.Answers("Top Rail Answer 7 9/16""") Is Nothing Then
                                oDimension.Answers("Top Rail Answer 7 9/16""").DisplayName = "7 9/16"""
                                oDimension.Answers("Top Rail Answer 7 9/16""").Visible = True
                                If sRailStileGlazingOffset = 0.625 Then
                                    ' 7 − 1/16 = 6.9375 is the 7 9/16" nominal less 5/8. The
                                    ' other offset gives 7 + 2/16 = 7.125.
                                    oDimension.Answers("Top Rail Answer 7 9/16""").FloatValue = 7 - 1 / 16
                                Else
                                    oDimension.Answers("Top Rail Answer 7 9/16""").FloatValue = 7 + 2 / 16
                                End If
                            End If
                        End If

                    ' Extruded hinged panels and sidelites share this case. Without VistaLuxe, 6"
                    ' and 7 9/16" always show. With VistaLuxe, only the 5" rail can show, and only
                    ' on a non-pivot unit.
                    Case "Extruded Hinged Panel", "Extruded Sidelite"

                        If Not bStandardVistaLuxe Then

                            ' The 2 5/8" and 3" extruded top rails are offered only for
                            ' Standard Performance or a rating containing "Not Rated". The 6"
                            ' and 7 9/16" rails are offered for every rating.
                            If slRailStileType = "Extruded Sidelite" AndAlso (sPerformance = "Standard Performance" Or sPerformance.Contains("Not Rated")) Then
                                ' Example: an extruded sidelite rated Standard Performance shows 2
                                ' 5/8" at 2.0, 3" at 2.203125, 6" and 7 9/16". An extruded hinged
                                ' panel with any other rating shows only 6" at 5.375 and 7 9/16"
                                ' at 6.9375.
                                If Not oDimension.Answers("Top Rail Answer 2 5/8""") Is Nothing Then
                                    oDimension.Answers("Top Rail Answer 2 5/8""").DisplayName = "2 5/8"""
                                    oDimension.Answers("Top Rail Answer 2 5/8""").Visible = True

                                    ' Extruded 2 5/8" is a flat 2.0 here and on extruded folding
                                    ' windows. That matches the wood value at a 0.625 offset.
                                    oDimension.Answers("Top Rail Answer 2 5/8""").FloatValue = 2.0
                                End If

                            End If

                            If (sPerformance = "Standard Performance" Or sPerformance.Contains("Not Rated")) Then
                                If Not oDimension.Answers("Top Rail Answer 3""") Is Nothing Then
                                    oDimension.Answers("Top Rail Answer 3""").DisplayName = "3"""
                                    If Not bStandardCommercialDoor Then
                                        oDimension.Answers("Top Rail Answer 3""").Visible = True
                                    End If
                                    ' 2 + 13/64 = 2.203125. Extruded widths do not depend on
                                    ' the glazing offset.
                                    oDimension.Answers("Top Rail Answer 3""").FloatValue = 2 + 13 / 64
                                End If

                            End If

                            If Not oDimension.Answers("Top Rail Answer 6""") Is Nothing Then
                                oDimension.Answers("Top Rail Answer 6""").DisplayName = "6"""
                                oDimension.Answers("Top Rail Answer 6""").Visible = True
                                ' 6 − 5/8 = 5.375. This is the same value the wood 6" takes at
                                ' a 0.625 offset.
                                oDimension.Answers("Top Rail Answer 6""").FloatValue = (6 - 5 / 8)
                            End If

                            If Not oDimension.Answers("Top Rail Answer 7 9/16""") Is Nothing Then
                                oDimension.Answers("Top Rail Answer 7 9/16""").DisplayName = "7 9/16"""
                                oDimension.Answers("Top Rail Answer 7 9/16""").Visible = True
                                ' 6.9375 equals the wood value at a 0.625 offset. Extruded panels
                                ' have no 7.125 alternative.
                                oDimension.Answers("Top Rail Answer 7 9/16""").FloatValue = (7 - 1 / 16)
                            End If

                            ' For units where bCG is True, the 6" answer becomes the current
                            ' answer, marked as an inferred default, once the options are set
                            ' up.
                            If bCG Then
                                ' Runs after the 6" answer is sized, so the current answer carries
                                ' 5.375. Whatever answer was current before is replaced whenever
                                ' bCG is True.
                                oDimension.SetCurrentAnswerAndAnsweredBy(oDimension.Answers("Top Rail Answer 6"""), AnsweredBy.InferredDefault)
                            End If
                        Else

                            ' Pivot doors get no 5" top rail here. Extruded units flagged as
                            ' pivot doors by bStandardPivotDoor reach this case only when
                            ' bStandardVistaLuxeAL is True.
                            If Not CC_IsPivotDoor(Sourcewindow) Then
                                ' Non-pivot VistaLuxe hinged panels and sidelites get only this 5"
                                ' top rail. The 3", 6" and 7 9/16" answers stay hidden.
                                If Not oDimension.Answers("Top Rail Answer 5""") Is Nothing Then
                                    oDimension.Answers("Top Rail Answer 5""").DisplayName = "5"""
                                    oDimension.Answers("Top Rail Answer 5""").Visible = True
                                    ' The VistaLuxe 5" width is 4 3/8 = 4.375, the nominal
                                    ' less 5/8.
                                    oDimension.Answers("Top Rail Answer 5""").FloatValue = (4 + 3 / 8)
                                End If
                            End If
                        End If

                    ' Ultra and wood pivot doors share values: 4 9/16" at 3.90625 and 7 9/16" at
                    ' 6.9375, whatever the material.
                    Case "Ultra Pivot Door", "Wood Pivot Door"



                        ' Pivot door widths ignore the glazing offset. Each shown answer is
                        ' also listed for ValidateInternalAnswers.
                        If Not oDimension.Answers("Top Rail Answer 4 9/16""") Is Nothing Then

                            oDimension.Answers("Top Rail Answer 4 9/16""").DisplayName = "4 9/16"""
                            oDimension.Answers("Top Rail Answer 4 9/16""").Visible = True
                            ' 3 + 29/32 = 3.90625, the 4 9/16" nominal less 21/32.
                            oDimension.Answers("Top Rail Answer 4 9/16""").FloatValue = (3 + 29 / 32)

                            ' Each name goes on the list only after its answer is found, so
                            ' ValidateInternalAnswers receives only names that exist on
                            ' oDimension.
                            slRemoveAnswerList.Add("Top Rail Answer 4 9/16""")
                        End If

                        If Not oDimension.Answers("Top Rail Answer 7 9/16""") Is Nothing Then

                            oDimension.Answers("Top Rail Answer 7 9/16""").DisplayName = "7 9/16"""
                            oDimension.Answers("Top Rail Answer 7 9/16""").Visible = True
                            oDimension.Answers("Top Rail Answer 7 9/16""").FloatValue = (7 - 1 / 16)
                            slRemoveAnswerList.Add("Top Rail Answer 7 9/16""")
                        End If

                        ' The custom top rail stays visible from above but is listed as well.
                        If Not oDimension.Answers("Custom Top Rail") Is Nothing Then
                            slRemoveAnswerList.Add("Custom Top Rail")
                        End If

                    ' No top-rail widths are offered for Craftsman panels or wood floating
                    ' panels; only the standard and custom answers can show.
                    Case "Craftsman Hinged Panel"



                    Case "Craftsman Sidelite"


                    ' Wood floating panels show only standard and custom answers on the outer
                    ' members. Their only named case that sets widths is the intermediate rail
                    ' fallback.
                    Case "Wood Floating Panel"


                    ' Extruded folding windows use fixed values with no glazing-offset test. The 4
                    ' 9/16" is 3.90625 whatever the performance rating.
                    Case "Extruded Folding Window"


                        ' Non-VistaLuxe extruded folding windows offer 2 5/8" only for
                        ' Standard Performance or "Not Rated", and that answer is listed. 4
                        ' 9/16", 6" and 7 9/16" are always offered.
                        If Not bStandardVistaLuxe Then


                            If sPerformance = "Standard Performance" Or sPerformance.Contains("Not Rated") Then
                                If Not oDimension.Answers("Top Rail Answer 2 5/8""") Is Nothing Then
                                    oDimension.Answers("Top Rail Answer 2 5/8""").DisplayName = "2 5/8"""
                                    oDimension.Answers("Top Rail Answer 2 5/8""").Visible = True
                                    oDimension.Answers("Top Rail Answer 2 5/8""").FloatValue = 2.0
                                    ' Only the 2 5/8" answer is listed for this type. The 4 9/16",
                                    ' 6" and 7 9/16" answers are shown but not passed to
                                    ' ValidateInternalAnswers.
                                    slRemoveAnswerList.Add("Top Rail Answer 2 5/8""")
                                End If
                            End If

                            If Not oDimension.Answers("Top Rail Answer 4 9/16""") Is Nothing Then
                                oDimension.Answers("Top Rail Answer 4 9/16""").DisplayName = "4 9/16"""
                                oDimension.Answers("Top Rail Answer 4 9/16""").Visible = True
                                oDimension.Answers("Top Rail Answer 4 9/16""").FloatValue = ((3 + 29 / 32))
                            End If


                            If Not oDimension.Answers("Top Rail Answer 6""") Is Nothing Then
                                oDimension.Answers("Top Rail Answer 6""").DisplayName = "6"""
                                oDimension.Answers("Top Rail Answer 6""").Visible = True
                                oDimension.Answers("Top Rail Answer 6""").FloatValue = (6 - 5 / 8)
                            End If

                            If Not oDimension.Answers("Top Rail Answer 7 9/16""") Is Nothing Then
                                oDimension.Answers("Top Rail Answer 7 9/16""").DisplayName = "7 9/16"""
                                oDimension.Answers("Top Rail Answer 7 9/16""").Visible = True
                                oDimension.Answers("Top Rail Answer 7 9/16""").FloatValue = (7 - 1 / 16)
                            End If
                        Else

                            ' VistaLuxe folding windows get only the 5" top rail, at 4 3/8.
                            If Not oDimension.Answers("Top Rail Answer 5""") Is Nothing Then
                                oDimension.Answers("Top Rail Answer 5""").DisplayName = "5"""
                                oDimension.Answers("Top Rail Answer 5""").Visible = True
                                oDimension.Answers("Top Rail Answer 5""").FloatValue = (4 + 3 / 8)
                            End If

                        End If
                    ' Wood folding windows follow the glazing offset rule; only the 2 5/8"
                    ' answer is listed.
                    Case "Wood Folding Window"


                        ' Example at an offset other than 0.625: a wood folding window head rail
                        ' shows 2 5/8" at 2.1875, 4 9/16" at 4.09375, 5 1/2" at 5.03125, 6" at
                        ' 5.5625 and 7 9/16" at 7.125.
                        If Not oDimension.Answers("Top Rail Answer 2 5/8""") Is Nothing Then
                            oDimension.Answers("Top Rail Answer 2 5/8""").DisplayName = "2 5/8"""
                            oDimension.Answers("Top Rail Answer 2 5/8""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Top Rail Answer 2 5/8""").FloatValue = 2.0
                            Else
                                oDimension.Answers("Top Rail Answer 2 5/8""").FloatValue = 2 + 3 / 16
                            End If
                            ' Listed after its width is set. The other four widths of this type
                            ' are shown without being listed.
                            slRemoveAnswerList.Add("Top Rail Answer 2 5/8""")

                        End If


                        If Not oDimension.Answers("Top Rail Answer 4 9/16""") Is Nothing Then
                            oDimension.Answers("Top Rail Answer 4 9/16""").DisplayName = "4 9/16"""
                            oDimension.Answers("Top Rail Answer 4 9/16""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Top Rail Answer 4 9/16""").FloatValue = (3 + 29 / 32)
                            Else
                                ' 4 + 3/32 = 4.09375, 3/16 more than the 0.625 value 3.90625.
                                oDimension.Answers("Top Rail Answer 4 9/16""").FloatValue = (4 + 3 / 32)
                            End If

                        End If

                        If Not oDimension.Answers("Top Rail Answer 5 1/2""") Is Nothing Then
                            oDimension.Answers("Top Rail Answer 5 1/2""").DisplayName = "5 1/2"""
                            oDimension.Answers("Top Rail Answer 5 1/2""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Top Rail Answer 5 1/2""").FloatValue = 5 - 1 / 4 + 3 / 32
                            Else
                                oDimension.Answers("Top Rail Answer 5 1/2""").FloatValue = 5 + 1 / 32
                            End If

                        End If

                        If Not oDimension.Answers("Top Rail Answer 6""") Is Nothing Then
                            oDimension.Answers("Top Rail Answer 6""").DisplayName = "6"""
                            oDimension.Answers("Top Rail Answer 6""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Top Rail Answer 6""").FloatValue = 6 - 5 / 8
                            Else
                                oDimension.Answers("Top Rail Answer 6""").FloatValue = 5 + 9 / 16
                            End If

                        End If
                        If Not oDimension.Answers("Top Rail Answer 7 9/16""") Is Nothing Then
                            oDimension.Answers("Top Rail Answer 7 9/16""").DisplayName = "7 9/16"""
                            oDimension.Answers("Top Rail Answer 7 9/16""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Top Rail Answer 7 9/16""").FloatValue = 7 - 1 / 16
                            Else
                                oDimension.Answers("Top Rail Answer 7 9/16""").FloatValue = 7 + 2 / 16
                            End If

                        End If


                    ' Multi slide top rail widths are fixed, with no glazing-offset test: 3" at
                    ' 2.203125 and 6" at 5.375, or the VistaLuxe 5" at 4.375.
                    Case "Multi Slide"


                        ' Multi slides offer 3" and 6" on the top rail, or only 5" when
                        ' VistaLuxe.
                        If Not bStandardVistaLuxe Then


                            If Not oDimension.Answers("Top Rail Answer 3""") Is Nothing Then
                                oDimension.Answers("Top Rail Answer 3""").DisplayName = "3"""
                                oDimension.Answers("Top Rail Answer 3""").Visible = True
                                oDimension.Answers("Top Rail Answer 3""").FloatValue = 2 + 13 / 64

                            End If

                            If Not oDimension.Answers("Top Rail Answer 6""") Is Nothing Then
                                oDimension.Answers("Top Rail Answer 6""").DisplayName = "6"""
                                oDimension.Answers("Top Rail Answer 6""").Visible = True
                                oDimension.Answers("Top Rail Answer 6""").FloatValue = (6 - 5 / 8)
                            End If
                        Else

                            If Not oDimension.Answers("Top Rail Answer 5""") Is Nothing Then
                                oDimension.Answers("Top Rail Answer 5""").DisplayName = "5"""
                                oDimension.Answers("Top Rail Answer 5""").Visible = True
                                oDimension.Answers("Top Rail Answer 5""").FloatValue = (4 + 3 / 8)
                            End If

                        End If

                    ' On sliding doors the display names carry Regular or Wide labels, so the list
                    ' shows which stile choice each width belongs to.
                    Case "Sliding Door"

                        ' Sliding door top rail: the regular 3" is hidden only by "Wide
                        ' Stiles".
                        If Not slIronAngle = "Wide Stiles" Then
                            If Not oDimension.Answers("Top Rail Answer 3""") Is Nothing Then

                                oDimension.Answers("Top Rail Answer 3""").DisplayName = "Regular (3"")"
                                oDimension.Answers("Top Rail Answer 3""").Visible = True
                                If Not bStandardVistaLuxe Then

                                    ' Non-VistaLuxe uses 2 13/64 = 2.203125; VistaLuxe uses 2
                                    ' 3/8 = 2.375.
                                    oDimension.Answers("Top Rail Answer 3""").FloatValue = (2 + 13 / 64)
                                Else
                                    oDimension.Answers("Top Rail Answer 3""").FloatValue = (2 + 3 / 8)
                                End If

                            End If
                        End If


                        ' The wide 4 5/8" top rail is hidden by "Regular Stiles" and by
                        ' VistaLuxe, which uses the 5" answer below instead.
                        If Not bStandardVistaLuxe And Not slIronAngle = "Regular Stiles" Then
                            ' The wide top rail is the only sliding door top rail width that
                            ' depends on sash material.
                            If Not oDimension.Answers("Top Rail Answer 4 5/8""") Is Nothing Then

                                oDimension.Answers("Top Rail Answer 4 5/8""").DisplayName = "Wide (4 5/8"")"
                                oDimension.Answers("Top Rail Answer 4 5/8""").Visible = True
                                If sSashOutsideMaterial = "Extruded" Then
                                    ' Extruded gets 4 1/32 = 4.03125; wood gets a flat 4.
                                    oDimension.Answers("Top Rail Answer 4 5/8""").FloatValue = (4 + 1 / 32)
                                Else
                                    oDimension.Answers("Top Rail Answer 4 5/8""").FloatValue = 4
                                End If

                            End If
                        End If


                        ' Example: a VistaLuxe sliding door with no stile choice shows Regular
                        ' (3") at 2.375 and Wide (5") at 4.375. Regular Stiles leaves only the 3",
                        ' and Wide Stiles leaves only the 5".
                        If bStandardVistaLuxe And Not slIronAngle = "Regular Stiles" Then
                            If Not oDimension.Answers("Top Rail Answer 5""") Is Nothing Then

                                oDimension.Answers("Top Rail Answer 5""").DisplayName = "Wide (5"")"
                                oDimension.Answers("Top Rail Answer 5""").Visible = True
                                ' The VistaLuxe wide top rail is 4 3/8 = 4.375.
                                oDimension.Answers("Top Rail Answer 5""").FloatValue = (4 + 3 / 8)

                            End If
                        End If

                End Select

            Case "Sill Rail"

                ' Commercial doors get no type-specific bottom rail widths, and the custom
                ' bottom rail was left hidden above. Only the standard answer can show.
                If bStandardCommercialDoor Then Exit Select

                Select Case slRailStileType

                    ' As on the head rail, wood hinged panels and sidelites share a case that
                    ' bVivante skips. The bottom rail set differs, though: it has 4 9/16" and 12
                    ' 5/8" instead of 5 1/2" and 7 9/16", and its own 3" rule.
                    Case "Wood Hinged Panel", "Wood Sidelite"
                        If bVivante = False Then
                            If slRailStileType = "Wood Sidelite" Then

                                If Not oDimension.Answers("Bottom Rail Answer 2 5/8""") Is Nothing Then

                                    oDimension.Answers("Bottom Rail Answer 2 5/8""").DisplayName = "2 5/8"""
                                    oDimension.Answers("Bottom Rail Answer 2 5/8""").Visible = True
                                    If sRailStileGlazingOffset = 0.625 Then
                                        oDimension.Answers("Bottom Rail Answer 2 5/8""").FloatValue = 2.0
                                    Else
                                        oDimension.Answers("Bottom Rail Answer 2 5/8""").FloatValue = 2 + 3 / 16
                                    End If

                                End If
                            End If

                            ' The 3" bottom rail appears only for wood sidelites and folding
                            ' doors. Sidelites use 2 11/32 or 2 17/32. Folding doors use the
                            ' top-rail values 2.375 or 2.5625 and are listed.
                            If slRailStileType = "Wood Sidelite" Or bStandardFoldingDoor Then


                                ' Example at a 0.625 offset: a wood sidelite gets 2.34375 and is
                                ' not listed, while a wood hinged folding door gets 2.375 and is
                                ' listed. A wood hinged panel that is not a folding door never
                                ' shows this answer.
                                If Not oDimension.Answers("Bottom Rail Answer 3""") Is Nothing Then

                                    oDimension.Answers("Bottom Rail Answer 3""").DisplayName = "3"""
                                    oDimension.Answers("Bottom Rail Answer 3""").Visible = True
                                    If Not bStandardFoldingDoor Then

                                        If sRailStileGlazingOffset = 0.625 Then
                                            ' 2 + 11/32 = 2.34375, the 3" nominal less 21/32.
                                            ' The other offset gives 2 17/32 = 2.53125.
                                            oDimension.Answers("Bottom Rail Answer 3""").FloatValue = 2 + 11 / 32
                                        Else
                                            oDimension.Answers("Bottom Rail Answer 3""").FloatValue = 2 + 17 / 32
                                        End If
                                    Else
                                        If sRailStileGlazingOffset = 0.625 Then
                                            oDimension.Answers("Bottom Rail Answer 3""").FloatValue = 2.375
                                        Else
                                            oDimension.Answers("Bottom Rail Answer 3""").FloatValue = 2.5625
                                        End If

                                        slRemoveAnswerList.Add("Bottom Rail Answer 3""")
                                    End If
                                End If
                            End If

                            ' The 4 9/16", 6" and 12 5/8" bottom rails show for both wood types.
                            ' At a 0.625 offset they are 3.90625, 5.375 and 12.0.
                            If Not oDimension.Answers("Bottom Rail Answer 4 9/16""") Is Nothing Then

                                oDimension.Answers("Bottom Rail Answer 4 9/16""").DisplayName = "4 9/16"""
                                oDimension.Answers("Bottom Rail Answer 4 9/16""").Visible = True
                                If sRailStileGlazingOffset = 0.625 Then
                                    oDimension.Answers("Bottom Rail Answer 4 9/16""").FloatValue = (3 + 29 / 32)
                                Else
                                    oDimension.Answers("Bottom Rail Answer 4 9/16""").FloatValue = (4 + 3 / 32)
                                End If

                            End If

                            If Not oDimension.Answers("Bottom Rail Answer 6""") Is Nothing Then
                                oDimension.Answers("Bottom Rail Answer 6""").DisplayName = "6"""
                                oDimension.Answers("Bottom Rail Answer 6""").Visible = True
                                If sRailStileGlazingOffset = 0.625 Then
                                    oDimension.Answers("Bottom Rail Answer 6""").FloatValue = 6 - 5 / 8
                                Else
                                    oDimension.Answers("Bottom Rail Answer 6""").FloatValue = 5 + 9 / 16
                                End If
                            End If
                            If Not oDimension.Answers("Bottom Rail Answer 12 5/8""") Is Nothing Then

                                oDimension.Answers("Bottom Rail Answer 12 5/8""").DisplayName = "12 5/8"""
                                oDimension.Answers("Bottom Rail Answer 12 5/8""").Visible = True
                                If sRailStileGlazingOffset = 0.625 Then
                                    ' 12 5/8 less 5/8 gives 12.0. The other offset gives 12
                                    ' 3/16 = 12.1875.
                                    oDimension.Answers("Bottom Rail Answer 12 5/8""").FloatValue = 12.0
                                Else
                                    oDimension.Answers("Bottom Rail Answer 12 5/8""").FloatValue = 12 + 3 / 16
                                End If
                            End If
                        End If

                    Case "Extruded Hinged Panel", "Extruded Sidelite"

                        If Not bStandardVistaLuxe Then

                            ' Same performance rule as the extruded head rail. The 2 5/8" bottom
                            ' rail is for sidelites only and is not listed.
                            If slRailStileType = "Extruded Sidelite" AndAlso (sPerformance = "Standard Performance" Or sPerformance.Contains("Not Rated")) Then
                                If Not oDimension.Answers("Bottom Rail Answer 2 5/8""") Is Nothing Then

                                    oDimension.Answers("Bottom Rail Answer 2 5/8""").DisplayName = "2 5/8"""
                                    oDimension.Answers("Bottom Rail Answer 2 5/8""").Visible = True
                                    oDimension.Answers("Bottom Rail Answer 2 5/8""").FloatValue = 2.0

                                End If

                            End If

                            ' The extruded 3" bottom rail appears only for sidelites and
                            ' folding doors with Standard Performance or "Not Rated". Only the
                            ' folding-door copy is listed.
                            If slRailStileType = "Extruded Sidelite" Or bStandardFoldingDoor Then
                                If (sPerformance = "Standard Performance" Or sPerformance.Contains("Not Rated")) Then

                                    If Not oDimension.Answers("Bottom Rail Answer 3""") Is Nothing Then

                                        oDimension.Answers("Bottom Rail Answer 3""").DisplayName = "3"""
                                        oDimension.Answers("Bottom Rail Answer 3""").Visible = True
                                        ' Extruded 3" is 2.203125 for both sidelites and folding
                                        ' doors, unlike wood, where the two differ.
                                        oDimension.Answers("Bottom Rail Answer 3""").FloatValue = 2 + 13 / 64
                                        If bStandardFoldingDoor Then
                                            ' Listing depends only on bStandardFoldingDoor, so an
                                            ' extruded sidelite that is also a folding door gets
                                            ' its 3" listed.
                                            slRemoveAnswerList.Add("Bottom Rail Answer 3""")
                                        End If
                                    End If

                                End If
                            End If

                            ' This hides the 4 9/16" and 6" bottom rails only for the exact
                            ' combination of Impact Missile D - Zone 3, outswing and a 2 1/4"
                            ' panel. The 12 5/8" rail below does not depend on it.
                            If Not (sPerformance = "Impact Missile D - Zone 3" And sOperation = "Outswing" And sPanelThickness = "2 1/4""") Then
                                If Not oDimension.Answers("Bottom Rail Answer 4 9/16""") Is Nothing Then

                                    oDimension.Answers("Bottom Rail Answer 4 9/16""").DisplayName = "4 9/16"""
                                    oDimension.Answers("Bottom Rail Answer 4 9/16""").Visible = True
                                    ' Example: Impact Missile D - Zone 3 with Outswing and 2 1/4"
                                    ' hides both rails. Changing any one of the three, such as
                                    ' Inswing, shows them at 3.90625 and 5.375.
                                    oDimension.Answers("Bottom Rail Answer 4 9/16""").FloatValue = (3 + 29 / 32)
                                End If

                                If Not oDimension.Answers("Bottom Rail Answer 6""") Is Nothing Then

                                    oDimension.Answers("Bottom Rail Answer 6""").DisplayName = "6"""
                                    oDimension.Answers("Bottom Rail Answer 6""").Visible = True
                                    oDimension.Answers("Bottom Rail Answer 6""").FloatValue = (6 - 5 / 8)
                                End If
                            End If

                            ' Pivot doors that reach this case get no 12 5/8" bottom rail.
                            If Not CC_IsPivotDoor(Sourcewindow) Then
                                If Not oDimension.Answers("Bottom Rail Answer 12 5/8""") Is Nothing Then

                                    oDimension.Answers("Bottom Rail Answer 12 5/8""").DisplayName = "12 5/8"""
                                    oDimension.Answers("Bottom Rail Answer 12 5/8""").Visible = True
                                    ' Extruded 12 5/8" is a flat 12.0, with no glazing-offset
                                    ' alternative.
                                    oDimension.Answers("Bottom Rail Answer 12 5/8""").FloatValue = 12.0
                                End If
                            End If

                            ' Uses the same three-part exclusion as the 4 9/16" and 6" rails, so
                            ' the 6" is made current only when it was just shown. Example: Impact
                            ' Missile D - Zone 3 with Outswing and 2 1/4" sets no default.
                            If bCG And Not (sPerformance = "Impact Missile D - Zone 3" And sOperation = "Outswing" And sPanelThickness = "2 1/4""") Then
                                oDimension.SetCurrentAnswerAndAnsweredBy(oDimension.Answers("Bottom Rail Answer 6"""), AnsweredBy.InferredDefault)
                            End If
                        Else

                            ' VistaLuxe exterior and folding doors get only the 10" bottom
                            ' rail. Other VistaLuxe panels get 5" (4 3/8) unless they are
                            ' pivot doors.
                            If CC_IsExteriorDoor(Sourcewindow) Or bStandardFoldingDoor Then

                                If Not oDimension.Answers("Bottom Rail Answer 10""") Is Nothing Then

                                    oDimension.Answers("Bottom Rail Answer 10""").DisplayName = "10"""
                                    oDimension.Answers("Bottom Rail Answer 10""").Visible = True
                                    ' And binds tighter than Or. Outswing always gives 10.0.
                                    ' Inswing gives 10.0 only with an ADA-compliant or "No
                                    ' Sill" sill style. Everything else, including inswing on
                                    ' other sills, gets 10 3/8 = 10.375 for complementary
                                    ' products or 10 7/16 = 10.4375 otherwise.
                                    If sOperation = "Outswing" Or sOperation = "Inswing" And (slDoorSillStyle.Contains("ADA-compliant") Or slDoorSillStyle = "No Sill") Then
                                        oDimension.Answers("Bottom Rail Answer 10""").FloatValue = 10.0
                                    Else
                                        If bStandardComplenentaryProducts Then
                                            oDimension.Answers("Bottom Rail Answer 10""").FloatValue = 10 + 3 / 8
                                        Else
                                            oDimension.Answers("Bottom Rail Answer 10""").FloatValue = 10 + 7 / 16
                                        End If
                                    End If

                                End If
                            Else
                                ' A VistaLuxe panel that is neither an exterior nor a folding door
                                ' and is a pivot door gets no type-specific bottom rail here.
                                If Not CC_IsPivotDoor(Sourcewindow) Then
                                    If Not oDimension.Answers("Bottom Rail Answer 5""") Is Nothing Then
                                        oDimension.Answers("Bottom Rail Answer 5""").DisplayName = "5"""
                                        oDimension.Answers("Bottom Rail Answer 5""").Visible = True
                                        oDimension.Answers("Bottom Rail Answer 5""").FloatValue = (4 + 3 / 8)
                                    End If
                                End If
                            End If
                        End If

                    ' Pivot bottom rails offer 6" and 12 5/8", both listed along with the
                    ' custom bottom rail.
                    Case "Ultra Pivot Door", "Wood Pivot Door"

                        ' Pivot bottom rail widths are fixed whatever the material or offset: 6"
                        ' at 5.375 and 12 5/8" at 12.
                        If Not oDimension.Answers("Bottom Rail Answer 6""") Is Nothing Then

                            oDimension.Answers("Bottom Rail Answer 6""").DisplayName = "6"""
                            oDimension.Answers("Bottom Rail Answer 6""").Visible = True
                            oDimension.Answers("Bottom Rail Answer 6""").FloatValue = (6 - 5 / 8)
                            slRemoveAnswerList.Add("Bottom Rail Answer 6""")
                        End If

                        If Not oDimension.Answers("Bottom Rail Answer 12 5/8""") Is Nothing Then

                            oDimension.Answers("Bottom Rail Answer 12 5/8""").DisplayName = "12 5/8"""
                            oDimension.Answers("Bottom Rail Answer 12 5/8""").Visible = True
                            oDimension.Answers("Bottom Rail Answer 12 5/8""").FloatValue = 12
                            slRemoveAnswerList.Add("Bottom Rail Answer 12 5/8""")
                        End If

                        If Not oDimension.Answers("Custom Bottom Rail") Is Nothing Then
                            slRemoveAnswerList.Add("Custom Bottom Rail")
                        End If

                    ' VistaLuxe complementary pivot doors have a case only for the bottom
                    ' rail. Their top rail and stiles show only the standard and custom
                    ' answers.
                    Case "VL Comp Pivot Door"

                        ' This type always has bStandardComplenentaryProducts set. Outswing gives
                        ' 10.0 whatever the sill, and Inswing with No Sill gives 10.0. Inswing
                        ' with another sill gives 10.4375, not the 10.375 other complementary
                        ' VistaLuxe doors get.
                        If Not oDimension.Answers("Bottom Rail Answer 10""") Is Nothing Then

                            oDimension.Answers("Bottom Rail Answer 10""").DisplayName = "10"""
                            oDimension.Answers("Bottom Rail Answer 10""").Visible = True
                            ' Same operator grouping as the VistaLuxe bottom rail above, but
                            ' there is no complementary-products value. Any case other than
                            ' 10.0 is always 10 7/16 = 10.4375.
                            If sOperation = "Outswing" Or sOperation = "Inswing" And (slDoorSillStyle.Contains("ADA-compliant") Or slDoorSillStyle = "No Sill") Then
                                oDimension.Answers("Bottom Rail Answer 10""").FloatValue = 10.0
                            Else
                                oDimension.Answers("Bottom Rail Answer 10""").FloatValue = 10 + 7 / 16
                            End If
                            slRemoveAnswerList.Add("Bottom Rail Answer 10""")
                        End If

                    Case "Craftsman Hinged Panel"



                    Case "Craftsman Sidelite"


                    Case "Wood Floating Panel"


                    ' Non-VistaLuxe extruded folding windows offer 2 5/8" only for Standard
                    ' Performance or "Not Rated", and that answer is listed. VistaLuxe gets 5"
                    ' and a 10" at 10.0.
                    Case "Extruded Folding Window"


                        ' Without VistaLuxe, extruded folding window bottom rails add 4 9/16", 6",
                        ' 7 9/16" and 12 5/8" at fixed values. The VistaLuxe 10" is 10.0 whatever
                        ' the operation or sill.
                        If Not bStandardVistaLuxe Then


                            If sPerformance = "Standard Performance" Or sPerformance.Contains("Not Rated") Then
                                If Not oDimension.Answers("Bottom Rail Answer 2 5/8""") Is Nothing Then
                                    oDimension.Answers("Bottom Rail Answer 2 5/8""").DisplayName = "2 5/8"""
                                    oDimension.Answers("Bottom Rail Answer 2 5/8""").Visible = True
                                    oDimension.Answers("Bottom Rail Answer 2 5/8""").FloatValue = 2.0
                                    slRemoveAnswerList.Add("Bottom Rail Answer 2 5/8""")
                                End If
                            End If

                            If Not oDimension.Answers("Bottom Rail Answer 4 9/16""") Is Nothing Then
                                oDimension.Answers("Bottom Rail Answer 4 9/16""").DisplayName = "4 9/16"""
                                oDimension.Answers("Bottom Rail Answer 4 9/16""").Visible = True
                                oDimension.Answers("Bottom Rail Answer 4 9/16""").FloatValue = ((3 + 29 / 32))
                            End If

                            If Not oDimension.Answers("Bottom Rail Answer 6""") Is Nothing Then
                                oDimension.Answers("Bottom Rail Answer 6""").DisplayName = "6"""
                                oDimension.Answers("Bottom Rail Answer 6""").Visible = True
                                oDimension.Answers("Bottom Rail Answer 6""").FloatValue = (6 - 5 / 8)
                            End If


                            If Not oDimension.Answers("Bottom Rail Answer 7 9/16""") Is Nothing Then
                                oDimension.Answers("Bottom Rail Answer 7 9/16""").DisplayName = "7 9/16"""
                                oDimension.Answers("Bottom Rail Answer 7 9/16""").Visible = True
                                oDimension.Answers("Bottom Rail Answer 7 9/16""").FloatValue = (7 - 1 / 16)
                            End If

                            If Not oDimension.Answers("Bottom Rail Answer 12 5/8""") Is Nothing Then
                                oDimension.Answers("Bottom Rail Answer 12 5/8""").DisplayName = "12 5/8"""
                                oDimension.Answers("Bottom Rail Answer 12 5/8""").Visible = True
                                oDimension.Answers("Bottom Rail Answer 12 5/8""").FloatValue = 12.0
                            End If
                        Else

                            If Not oDimension.Answers("Bottom Rail Answer 5""") Is Nothing Then
                                oDimension.Answers("Bottom Rail Answer 5""").DisplayName = "5"""
                                oDimension.Answers("Bottom Rail Answer 5""").Visible = True
                                oDimension.Answers("Bottom Rail Answer 5""").FloatValue = (4 + 3 / 8)
                            End If

                            If Not oDimension.Answers("Bottom Rail Answer 10""") Is Nothing Then
                                oDimension.Answers("Bottom Rail Answer 10""").DisplayName = "10"""
                                oDimension.Answers("Bottom Rail Answer 10""").Visible = True
                                oDimension.Answers("Bottom Rail Answer 10""").FloatValue = 10.0
                            End If

                        End If

                    ' Wood folding window bottom rails follow the glazing offset rule; only 2
                    ' 5/8" is listed.
                    Case "Wood Folding Window"


                        ' Wood folding window bottom rails at a 0.625 offset are 2.0, 3.90625,
                        ' 5.375, 6.9375 and 12.0. At any other offset each is 3/16 larger.
                        If Not oDimension.Answers("Bottom Rail Answer 2 5/8""") Is Nothing Then
                            oDimension.Answers("Bottom Rail Answer 2 5/8""").DisplayName = "2 5/8"""
                            oDimension.Answers("Bottom Rail Answer 2 5/8""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Bottom Rail Answer 2 5/8""").FloatValue = 2.0
                            Else
                                oDimension.Answers("Bottom Rail Answer 2 5/8""").FloatValue = 2 + 3 / 16
                            End If
                            ' Listed like the 2 5/8" answers on the head rail and stiles of wood
                            ' folding windows. The other four bottom rail widths are not listed.
                            slRemoveAnswerList.Add("Bottom Rail Answer 2 5/8""")
                        End If


                        If Not oDimension.Answers("Bottom Rail Answer 4 9/16""") Is Nothing Then
                            oDimension.Answers("Bottom Rail Answer 4 9/16""").DisplayName = "4 9/16"""
                            oDimension.Answers("Bottom Rail Answer 4 9/16""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Bottom Rail Answer 4 9/16""").FloatValue = (3 + 29 / 32)
                            Else
                                oDimension.Answers("Bottom Rail Answer 4 9/16""").FloatValue = (4 + 3 / 32)
                            End If

                        End If

                        If Not oDimension.Answers("Bottom Rail Answer 6""") Is Nothing Then
                            oDimension.Answers("Bottom Rail Answer 6""").DisplayName = "6"""
                            oDimension.Answers("Bottom Rail Answer 6""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Bottom Rail Answer 6""").FloatValue = (6 - 5 / 8)
                            Else
                                oDimension.Answers("Bottom Rail Answer 6""").FloatValue = 5 + 9 / 16
                            End If

                        End If

                        If Not oDimension.Answers("Bottom Rail Answer 7 9/16""") Is Nothing Then
                            oDimension.Answers("Bottom Rail Answer 7 9/16""").DisplayName = "7 9/16"""
                            oDimension.Answers("Bottom Rail Answer 7 9/16""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Bottom Rail Answer 7 9/16""").FloatValue = 7 - 1 / 16
                            Else
                                oDimension.Answers("Bottom Rail Answer 7 9/16""").FloatValue = 7 + 2 / 16
                            End If

                        End If

                        If Not oDimension.Answers("Bottom Rail Answer 12 5/8""") Is Nothing Then
                            oDimension.Answers("Bottom Rail Answer 12 5/8""").DisplayName = "12 5/8"""
                            oDimension.Answers("Bottom Rail Answer 12 5/8""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Bottom Rail Answer 12 5/8""").FloatValue = 12.0
                            Else
                                oDimension.Answers("Bottom Rail Answer 12 5/8""").FloatValue = (12 + 3 / 16)
                            End If
                        End If

                    ' Multi slides offer 4 9/16", 6" and 12 5/8" on the bottom rail, or only
                    ' 10" at 10.0 when VistaLuxe.
                    Case "Multi Slide"


                        If Not bStandardVistaLuxe Then


                            ' Multi slide bottom rail widths are fixed and do not depend on
                            ' material, offset or performance.
                            If Not oDimension.Answers("Bottom Rail Answer 4 9/16""") Is Nothing Then

                                oDimension.Answers("Bottom Rail Answer 4 9/16""").DisplayName = "4 9/16"""
                                oDimension.Answers("Bottom Rail Answer 4 9/16""").Visible = True
                                oDimension.Answers("Bottom Rail Answer 4 9/16""").FloatValue = (3 + 29 / 32)
                            End If

                            If Not oDimension.Answers("Bottom Rail Answer 6""") Is Nothing Then
                                oDimension.Answers("Bottom Rail Answer 6""").DisplayName = "6"""
                                oDimension.Answers("Bottom Rail Answer 6""").Visible = True
                                oDimension.Answers("Bottom Rail Answer 6""").FloatValue = (6 - 5 / 8)
                            End If

                            If Not oDimension.Answers("Bottom Rail Answer 12 5/8""") Is Nothing Then
                                oDimension.Answers("Bottom Rail Answer 12 5/8""").DisplayName = "12 5/8"""
                                oDimension.Answers("Bottom Rail Answer 12 5/8""").Visible = True
                                oDimension.Answers("Bottom Rail Answer 12 5/8""").FloatValue = 12.0
                            End If
                        Else

                            If Not oDimension.Answers("Bottom Rail Answer 10""") Is Nothing Then
                                oDimension.Answers("Bottom Rail Answer 10""").DisplayName = "10"""
                                oDimension.Answers("Bottom Rail Answer 10""").Visible = True
                                ' VistaLuxe multi slides take 10.0 without testing Operation or
                                ' sill style, unlike the VistaLuxe exterior-door 10".
                                oDimension.Answers("Bottom Rail Answer 10""").FloatValue = 10.0
                            End If

                        End If

                    ' Example, non-VistaLuxe panel other than 2 1/4": no stile choice shows
                    ' Regular (3"), 4 5/8", Wide (7 9/16") and 12 5/8". Regular Stiles shows only
                    ' Regular (3"), and Wide Stiles only Wide (7 9/16"). A 2 1/4" panel never
                    ' shows the 3" and uses Regular (4 5/8") instead.
                    Case "Sliding Door"

                        ' The 3" bottom rail is offered only for non-VistaLuxe panels other
                        ' than 2 1/4" without "Wide Stiles".
                        If Not bStandardVistaLuxe And Not sPanelThickness = "2 1/4""" And Not slIronAngle = "Wide Stiles" Then
                            If Not oDimension.Answers("Bottom Rail Answer 3""") Is Nothing Then
                                If sPanelThickness = "2 1/4""" Then
                                    oDimension.Answers("Bottom Rail Answer 3""").DisplayName = "3"""
                                Else
                                    oDimension.Answers("Bottom Rail Answer 3""").DisplayName = "Regular (3"")"
                                End If
                                oDimension.Answers("Bottom Rail Answer 3""").Visible = True
                                ' 2.203125 for both materials. Only the 4 5/8" below splits on
                                ' material.
                                oDimension.Answers("Bottom Rail Answer 3""").FloatValue = (2 + 13 / 64)
                            End If
                        End If

                        ' Grouped, this reads: not VistaLuxe, and either a panel other than 2
                        ' 1/4" with neither "Regular Stiles" nor "Wide Stiles" chosen, or a 2
                        ' 1/4" panel without "Wide Stiles". For 2 1/4" panels this answer
                        ' takes the place of the 3" rail and is labelled Regular.
                        If Not bStandardVistaLuxe And (Not sPanelThickness = "2 1/4""" And (Not slIronAngle = "Regular Stiles" And Not slIronAngle = "Wide Stiles") Or sPanelThickness = "2 1/4""" And Not slIronAngle = "Wide Stiles") Then


                            If Not oDimension.Answers("Bottom Rail Answer 4 5/8""") Is Nothing Then
                                If sPanelThickness = "2 1/4""" Then
                                    oDimension.Answers("Bottom Rail Answer 4 5/8""").DisplayName = "Regular (4 5/8"")"
                                Else
                                    oDimension.Answers("Bottom Rail Answer 4 5/8""").DisplayName = "4 5/8"""
                                End If
                                oDimension.Answers("Bottom Rail Answer 4 5/8""").Visible = True

                                If sSashOutsideMaterial = "Extruded" Then
                                    ' Extruded gets 3 29/32 = 3.90625; wood gets a flat 4.
                                    oDimension.Answers("Bottom Rail Answer 4 5/8""").FloatValue = (3 + 29 / 32)
                                Else
                                    oDimension.Answers("Bottom Rail Answer 4 5/8""").FloatValue = (4)
                                End If
                            End If

                        End If


                        ' VistaLuxe sliding doors always get the 5" bottom rail at 4 3/8,
                        ' labelled for both regular and wide stiles.
                        If bStandardVistaLuxe Then

                            If Not oDimension.Answers("Bottom Rail Answer 5""") Is Nothing Then
                                oDimension.Answers("Bottom Rail Answer 5""").DisplayName = "Regular/Wide (5"")"
                                oDimension.Answers("Bottom Rail Answer 5""").Visible = True
                                oDimension.Answers("Bottom Rail Answer 5""").FloatValue = (4 + 3 / 8)
                            End If
                        End If

                        ' The wide 7 9/16" bottom rail (6.9375) is hidden by "Regular Stiles"
                        ' and by VistaLuxe.
                        If Not bStandardVistaLuxe And Not slIronAngle = "Regular Stiles" Then

                            If Not bStandardVistaLuxe Then

                                If Not oDimension.Answers("Bottom Rail Answer 7 9/16""") Is Nothing Then
                                    oDimension.Answers("Bottom Rail Answer 7 9/16""").DisplayName = "Wide (7 9/16"")"
                                    oDimension.Answers("Bottom Rail Answer 7 9/16""").Visible = True
                                    oDimension.Answers("Bottom Rail Answer 7 9/16""").FloatValue = (7 - 1 / 16)
                                End If
                            End If
                        End If
                        ' The VistaLuxe 10" bottom rail and the non-VistaLuxe 12 5/8" below
                        ' appear only when neither stile choice is made.
                        If bStandardVistaLuxe Then

                            If Not slIronAngle = "Regular Stiles" And Not slIronAngle = "Wide Stiles" Then
                                If Not oDimension.Answers("Bottom Rail Answer 10""") Is Nothing Then
                                    oDimension.Answers("Bottom Rail Answer 10""").DisplayName = "10"""
                                    oDimension.Answers("Bottom Rail Answer 10""").Visible = True
                                    oDimension.Answers("Bottom Rail Answer 10""").FloatValue = 10.0
                                End If
                            End If
                        End If
                        If Not bStandardVistaLuxe And Not slIronAngle = "Regular Stiles" And Not slIronAngle = "Wide Stiles" Then
                            If Not oDimension.Answers("Bottom Rail Answer 12 5/8""") Is Nothing Then

                                oDimension.Answers("Bottom Rail Answer 12 5/8""").DisplayName = "12 5/8"""
                                oDimension.Answers("Bottom Rail Answer 12 5/8""").Visible = True
                                oDimension.Answers("Bottom Rail Answer 12 5/8""").FloatValue = 12.0

                            End If


                        End If

                End Select



            Case "Left Stile"

                ' The lock-stile offset is added to the stile widths of wood hinged, extruded
                ' hinged, pivot and VistaLuxe extruded sidelite panels. Folding-door 3"
                ' stiles, non-VistaLuxe extruded sidelites, wood sidelites, folding windows,
                ' multi slides and sliding doors use the bare value.
                Dim slStileRailOffset As Single = GetSRLockStileOffset(oSubunit)


                Select Case slRailStileType

                    ' Example at a 0.625 offset with a lock-stile offset of 0.25: 3" gives 2.625,
                    ' 5 1/2" gives 5.09375, 6" gives 5.625 and 7 9/16" gives 7.1875. On a folding
                    ' door the 3" stays at 2.375.
                    Case "Wood Hinged Panel"
                        If bVivante = False Then
                            If Not oDimension.Answers("Left Stile Answer 3""") Is Nothing Then

                                oDimension.Answers("Left Stile Answer 3""").DisplayName = "3"""
                                ' Commercial doors keep this 3" stile hidden but still give it a
                                ' value, including the lock-stile offset.
                                If Not bStandardCommercialDoor Then
                                    oDimension.Answers("Left Stile Answer 3""").Visible = True
                                End If
                                ' Folding doors use the bare 3" value without the lock-stile
                                ' offset.
                                If Not bStandardFoldingDoor Then

                                    If sRailStileGlazingOffset = 0.625 Then
                                        oDimension.Answers("Left Stile Answer 3""").FloatValue = 2.375 + slStileRailOffset
                                    Else
                                        oDimension.Answers("Left Stile Answer 3""").FloatValue = 2.5625 + slStileRailOffset
                                    End If
                                Else
                                    If sRailStileGlazingOffset = 0.625 Then
                                        oDimension.Answers("Left Stile Answer 3""").FloatValue = 2.375
                                    Else
                                        oDimension.Answers("Left Stile Answer 3""").FloatValue = 2.5625
                                    End If
                                End If
                            End If

                            If slRailStileType = "Wood Sidelite" Then
                                If Not oDimension.Answers("Left Stile Answer 4 9/16""") Is Nothing Then
                                    oDimension.Answers("Left Stile Answer 4 9/16""").DisplayName = "4 9/16"""
                                    oDimension.Answers("Left Stile Answer 4 9/16""").Visible = True
                                    If sRailStileGlazingOffset = 0.625 Then
                                        oDimension.Answers("Left Stile Answer 4 9/16""").FloatValue = (3 + 29 / 32) + slStileRailOffset
                                    Else
                                        oDimension.Answers("Left Stile Answer 4 9/16""").FloatValue = (4 + 3 / 32) + slStileRailOffset
                                    End If
                                End If
                            End If


                            If Not oDimension.Answers("Left Stile Answer 5 1/2""") Is Nothing Then
                                oDimension.Answers("Left Stile Answer 5 1/2""").DisplayName = "5 1/2"""
                                oDimension.Answers("Left Stile Answer 5 1/2""").Visible = True
                                If sRailStileGlazingOffset = 0.625 Then
                                    oDimension.Answers("Left Stile Answer 5 1/2""").FloatValue = (5 - 1 / 4 + 3 / 32) + slStileRailOffset
                                Else
                                    oDimension.Answers("Left Stile Answer 5 1/2""").FloatValue = (5 + 1 / 32) + slStileRailOffset
                                End If

                            End If

                            If Not oDimension.Answers("Left Stile Answer 6""") Is Nothing Then
                                oDimension.Answers("Left Stile Answer 6""").DisplayName = "6"""
                                oDimension.Answers("Left Stile Answer 6""").Visible = True
                                If sRailStileGlazingOffset = 0.625 Then
                                    oDimension.Answers("Left Stile Answer 6""").FloatValue = (6 - 5 / 8) + slStileRailOffset
                                Else
                                    oDimension.Answers("Left Stile Answer 6""").FloatValue = (5 + 9 / 16) + slStileRailOffset
                                End If
                            End If

                            If Not oDimension.Answers("Left Stile Answer 7 9/16""") Is Nothing Then
                                oDimension.Answers("Left Stile Answer 7 9/16""").DisplayName = "7 9/16"""
                                oDimension.Answers("Left Stile Answer 7 9/16""").Visible = True
                                If sRailStileGlazingOffset = 0.625 Then
                                    oDimension.Answers("Left Stile Answer 7 9/16""").FloatValue = (7 - 1 / 16) + slStileRailOffset
                                Else
                                    oDimension.Answers("Left Stile Answer 7 9/16""").FloatValue = (7 + 2 / 16) + slStileRailOffset
                                End If

                            End If
                        End If

                    ' The extruded hinged 6" and 7 9/16" stiles always include the lock-stile
                    ' offset. The VistaLuxe 5" adds it to 4 3/8.
                    Case "Extruded Hinged Panel"


                        If Not bStandardVistaLuxe Then


                            ' And binds tighter than Or. The 3" stile is offered for Standard
                            ' Performance, for any rating containing "Not Rated", and for the
                            ' single combination of Impact Missile D - Zone 3, outswing and a
                            ' 2 1/4" panel. That same combination is the one that hides the 4
                            ' 9/16" and 6" extruded bottom rails.
                            If sPerformance = "Standard Performance" Or sPerformance.Contains("Not Rated") Or sPerformance = "Impact Missile D - Zone 3" And sOperation = "Outswing" And sPanelThickness = "2 1/4""" Then
                                ' Extruded pivot doors reach this case only when
                                ' bStandardVistaLuxeAL is set. They skip the 3" stile but still
                                ' get the 6" and 7 9/16".
                                If Not CC_IsPivotDoor(Sourcewindow) Then
                                    If Not oDimension.Answers("Left Stile Answer 3""") Is Nothing Then
                                        oDimension.Answers("Left Stile Answer 3""").DisplayName = "3"""
                                        If Not bStandardCommercialDoor Then
                                            oDimension.Answers("Left Stile Answer 3""").Visible = True
                                        End If


                                        ' Base value is 2 13/64 = 2.203125. An "S" panel style
                                        ' that swings in gets 2 5/16 = 2.3125 and ignores the
                                        ' lock-stile offset. Otherwise any positive offset
                                        ' adds a flat 5/32, whatever its size, giving 2 23/64
                                        ' = 2.359375.
                                        oDimension.Answers("Left Stile Answer 3""").FloatValue = (2 + 13 / 64)
                                        ' Example: Hinging S with Outswing and a lock-stile offset
                                        ' of 0.25 gives 2.359375. Any other Hinging value with
                                        ' Inswing and a zero offset keeps 2.203125.
                                        If sPanelStyle = "S" And sOperation = "Inswing" Then
                                            oDimension.Answers("Left Stile Answer 3""").FloatValue = (2 + 5 / 16)
                                        ElseIf slStileRailOffset > 0 Then
                                            oDimension.Answers("Left Stile Answer 3""").FloatValue += 5 / 32
                                        End If
                                    End If
                                End If

                            End If

                            If Not oDimension.Answers("Left Stile Answer 6""") Is Nothing Then
                                oDimension.Answers("Left Stile Answer 6""").DisplayName = "6"""
                                oDimension.Answers("Left Stile Answer 6""").Visible = True
                                ' Example: a lock-stile offset of 0.25 gives 6" at 5.625 and 7
                                ' 9/16" at 7.1875. A zero offset leaves 5.375 and 6.9375.
                                oDimension.Answers("Left Stile Answer 6""").FloatValue = (6 - 5 / 8) + slStileRailOffset
                            End If

                            If Not oDimension.Answers("Left Stile Answer 7 9/16""") Is Nothing Then
                                oDimension.Answers("Left Stile Answer 7 9/16""").DisplayName = "7 9/16"""
                                oDimension.Answers("Left Stile Answer 7 9/16""").Visible = True
                                oDimension.Answers("Left Stile Answer 7 9/16""").FloatValue = (7 - 1 / 16) + slStileRailOffset
                            End If
                            If bCG Then
                                ' The 6" stile is made current whenever bCG is True, whatever the
                                ' performance tests decided for the 3".
                                oDimension.SetCurrentAnswerAndAnsweredBy(oDimension.Answers("Left Stile Answer 6"""), AnsweredBy.InferredDefault)
                            End If
                        Else

                            If Not oDimension.Answers("Left Stile Answer 5""") Is Nothing Then
                                oDimension.Answers("Left Stile Answer 5""").DisplayName = "5"""
                                oDimension.Answers("Left Stile Answer 5""").Visible = True
                                ' VistaLuxe extruded hinged stiles add the lock-stile offset to
                                ' 4.375. VistaLuxe folding windows and multi slides keep the bare
                                ' 4.375.
                                oDimension.Answers("Left Stile Answer 5""").FloatValue = (4 + 3 / 8) + slStileRailOffset
                            End If
                        End If

                    ' Pivot stiles add the lock-stile offset to 3 29/32 and 6 15/16. Both
                    ' answers and the custom left stile are listed.
                    Case "Ultra Pivot Door", "Wood Pivot Door"



                        ' Example with a lock-stile offset of 0.25: 4 9/16" gives 4.15625 and 7
                        ' 9/16" gives 7.1875.
                        If Not oDimension.Answers("Left Stile Answer 4 9/16""") Is Nothing Then
                            oDimension.Answers("Left Stile Answer 4 9/16""").DisplayName = "4 9/16"""
                            oDimension.Answers("Left Stile Answer 4 9/16""").Visible = True
                            oDimension.Answers("Left Stile Answer 4 9/16""").FloatValue = (3 + 29 / 32) + slStileRailOffset
                            slRemoveAnswerList.Add("Left Stile Answer 4 9/16""")
                        End If


                        If Not oDimension.Answers("Left Stile Answer 7 9/16""") Is Nothing Then
                            oDimension.Answers("Left Stile Answer 7 9/16""").DisplayName = "7 9/16"""
                            oDimension.Answers("Left Stile Answer 7 9/16""").Visible = True
                            oDimension.Answers("Left Stile Answer 7 9/16""").FloatValue = (7 - 1 / 16) + slStileRailOffset
                            slRemoveAnswerList.Add("Left Stile Answer 7 9/16""")
                        End If

                        If Not oDimension.Answers("Custom Left Stile") Is Nothing Then
                            slRemoveAnswerList.Add("Custom Left Stile")
                        End If

                    ' Inswing raises both stile widths. The 3" goes from 2 13/64 to 2 5/16
                    ' (+7/64), and the 4 9/16" goes from 3 29/32 to 3 31/32 (+1/16). The
                    ' lock-stile offset is added only in the VistaLuxe branch.
                    Case "Extruded Sidelite"


                        ' Non-VistaLuxe extruded sidelite stiles depend only on Operation.
                        ' Outswing or an empty Operation keeps 2.203125 and 3.90625.
                        If Not bStandardVistaLuxe Then

                            If Not oDimension.Answers("Left Stile Answer 3""") Is Nothing Then

                                oDimension.Answers("Left Stile Answer 3""").DisplayName = "3"""
                                oDimension.Answers("Left Stile Answer 3""").Visible = True
                                oDimension.Answers("Left Stile Answer 3""").FloatValue = (2 + 13 / 64)
                                If sOperation = "Inswing" Then

                                    oDimension.Answers("Left Stile Answer 3""").FloatValue = (2 + 5 / 16)
                                End If

                            End If

                            If Not oDimension.Answers("Left Stile Answer 4 9/16""") Is Nothing Then

                                oDimension.Answers("Left Stile Answer 4 9/16""").DisplayName = "4 9/16"""
                                oDimension.Answers("Left Stile Answer 4 9/16""").Visible = True
                                oDimension.Answers("Left Stile Answer 4 9/16""").FloatValue = (3 + 29 / 32)
                                If sOperation = "Inswing" Then

                                    oDimension.Answers("Left Stile Answer 4 9/16""").FloatValue = (3 + 31 / 32)
                                End If

                            End If
                        Else

                            If Not oDimension.Answers("Left Stile Answer 5""") Is Nothing Then
                                oDimension.Answers("Left Stile Answer 5""").DisplayName = "5"""
                                oDimension.Answers("Left Stile Answer 5""").Visible = True
                                oDimension.Answers("Left Stile Answer 5""").FloatValue = (4 + 3 / 8) + slStileRailOffset
                            End If

                        End If

                    ' Wood sidelite stiles use 2 11/32 or 2 17/32 for 3" and 3 29/32 or 4 3/32
                    ' for 4 9/16". No lock-stile offset is added.
                    Case "Wood Sidelite"

                        ' This case has no bVivante test, so Vivante wood sidelites still get
                        ' these widths on both stiles.
                        If Not oDimension.Answers("Left Stile Answer 3""") Is Nothing Then
                            oDimension.Answers("Left Stile Answer 3""").DisplayName = "3"""
                            oDimension.Answers("Left Stile Answer 3""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Left Stile Answer 3""").FloatValue = (2 + 11 / 32)
                            Else
                                oDimension.Answers("Left Stile Answer 3""").FloatValue = (2 + 17 / 32)
                            End If
                        End If

                        If Not oDimension.Answers("Left Stile Answer 4 9/16""") Is Nothing Then
                            oDimension.Answers("Left Stile Answer 4 9/16""").DisplayName = "4 9/16"""
                            oDimension.Answers("Left Stile Answer 4 9/16""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Left Stile Answer 4 9/16""").FloatValue = (3 + 29 / 32)
                            Else
                                oDimension.Answers("Left Stile Answer 4 9/16""").FloatValue = (4 + 3 / 32)
                            End If

                        End If


                    ' No stile widths are offered for Craftsman panels or wood floating
                    ' panels.
                    Case "Craftsman Hinged Panel"



                    Case "Craftsman Sidelite"

                    Case "Wood Floating Panel"


                    ' Extruded folding window stiles follow the same rules as their top rail.
                    ' Only 2 5/8" is listed, and no lock-stile offset is added.
                    Case "Extruded Folding Window"


                        If Not bStandardVistaLuxe Then


                            ' Example with Standard Performance: extruded folding window stiles
                            ' show 2 5/8" at 2.0, 4 9/16" at 3.90625, 6" at 5.375 and 7 9/16" at
                            ' 6.9375. Any other rating drops the 2 5/8".
                            If sPerformance = "Standard Performance" Or sPerformance.Contains("Not Rated") Then
                                If Not oDimension.Answers("Left Stile Answer 2 5/8""") Is Nothing Then
                                    oDimension.Answers("Left Stile Answer 2 5/8""").DisplayName = "2 5/8"""
                                    oDimension.Answers("Left Stile Answer 2 5/8""").Visible = True
                                    oDimension.Answers("Left Stile Answer 2 5/8""").FloatValue = 2.0
                                    slRemoveAnswerList.Add("Left Stile Answer 2 5/8""")
                                End If
                            End If


                            If Not oDimension.Answers("Left Stile Answer 4 9/16""") Is Nothing Then
                                oDimension.Answers("Left Stile Answer 4 9/16""").DisplayName = "4 9/16"""
                                oDimension.Answers("Left Stile Answer 4 9/16""").Visible = True
                                oDimension.Answers("Left Stile Answer 4 9/16""").FloatValue = (3 + 29 / 32)
                            End If


                            If Not oDimension.Answers("Left Stile Answer 6""") Is Nothing Then
                                oDimension.Answers("Left Stile Answer 6""").DisplayName = "6"""
                                oDimension.Answers("Left Stile Answer 6""").Visible = True
                                oDimension.Answers("Left Stile Answer 6""").FloatValue = 6 - 5 / 8
                            End If

                            If Not oDimension.Answers("Left Stile Answer 7 9/16""") Is Nothing Then
                                oDimension.Answers("Left Stile Answer 7 9/16""").DisplayName = "7 9/16"""
                                oDimension.Answers("Left Stile Answer 7 9/16""").Visible = True
                                oDimension.Answers("Left Stile Answer 7 9/16""").FloatValue = (7 - 1 / 16)
                            End If
                        Else

                            If Not oDimension.Answers("Left Stile Answer 5""") Is Nothing Then
                                oDimension.Answers("Left Stile Answer 5""").DisplayName = "5"""
                                oDimension.Answers("Left Stile Answer 5""").Visible = True
                                oDimension.Answers("Left Stile Answer 5""").FloatValue = (4 + 3 / 8)
                            End If

                        End If

                    ' Wood folding window stiles follow the glazing offset rule; only 2 5/8"
                    ' is listed.
                    Case "Wood Folding Window"


                        ' Same five widths and offset pairs as the wood folding window head rail.
                        ' The lock-stile offset is not added.
                        If Not oDimension.Answers("Left Stile Answer 2 5/8""") Is Nothing Then
                            oDimension.Answers("Left Stile Answer 2 5/8""").DisplayName = "2 5/8"""
                            oDimension.Answers("Left Stile Answer 2 5/8""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Left Stile Answer 2 5/8""").FloatValue = 2.0
                            Else
                                oDimension.Answers("Left Stile Answer 2 5/8""").FloatValue = 2 + 3 / 16
                            End If
                            ' As for the other wood folding window members, only this 2 5/8"
                            ' answer is listed.
                            slRemoveAnswerList.Add("Left Stile Answer 2 5/8""")
                        End If


                        If Not oDimension.Answers("Left Stile Answer 4 9/16""") Is Nothing Then
                            oDimension.Answers("Left Stile Answer 4 9/16""").DisplayName = "4 9/16"""
                            oDimension.Answers("Left Stile Answer 4 9/16""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Left Stile Answer 4 9/16""").FloatValue = (3 + 29 / 32)
                            Else
                                oDimension.Answers("Left Stile Answer 4 9/16""").FloatValue = (4 + 3 / 32)
                            End If
                        End If

                        If Not oDimension.Answers("Left Stile Answer 5 1/2""") Is Nothing Then
                            oDimension.Answers("Left Stile Answer 5 1/2""").DisplayName = "5 1/2"""
                            oDimension.Answers("Left Stile Answer 5 1/2""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Left Stile Answer 5 1/2""").FloatValue = (5 - 1 / 4 + 3 / 32)
                            Else
                                oDimension.Answers("Left Stile Answer 5 1/2""").FloatValue = (5 + 1 / 32)
                            End If
                        End If

                        If Not oDimension.Answers("Left Stile Answer 6""") Is Nothing Then
                            oDimension.Answers("Left Stile Answer 6""").DisplayName = "6"""
                            oDimension.Answers("Left Stile Answer 6""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Left Stile Answer 6""").FloatValue = 6 - 5 / 8
                            Else
                                oDimension.Answers("Left Stile Answer 6""").FloatValue = 5 + 9 / 16
                            End If
                        End If
                        If Not oDimension.Answers("Left Stile Answer 7 9/16""") Is Nothing Then
                            oDimension.Answers("Left Stile Answer 7 9/16""").DisplayName = "7 9/16"""
                            oDimension.Answers("Left Stile Answer 7 9/16""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Left Stile Answer 7 9/16""").FloatValue = (7 - 1 / 16)
                            Else
                                oDimension.Answers("Left Stile Answer 7 9/16""").FloatValue = 7 + 2 / 16
                            End If
                        End If

                    ' Multi slide stiles offer 3" and 6", or 5" when VistaLuxe, with no
                    ' offset.
                    Case "Multi Slide"

                        ' Fixed values: 3" at 2.203125 and 6" at 5.375, or 5" at 4.375 with
                        ' VistaLuxe.
                        If Not bStandardVistaLuxe Then

                            If Not oDimension.Answers("Left Stile Answer 3""") Is Nothing Then

                                oDimension.Answers("Left Stile Answer 3""").DisplayName = "3"""
                                oDimension.Answers("Left Stile Answer 3""").Visible = True
                                oDimension.Answers("Left Stile Answer 3""").FloatValue = (2 + 13 / 64)

                            End If


                            If Not oDimension.Answers("Left Stile Answer 6""") Is Nothing Then
                                oDimension.Answers("Left Stile Answer 6""").DisplayName = "6"""
                                oDimension.Answers("Left Stile Answer 6""").Visible = True
                                oDimension.Answers("Left Stile Answer 6""").FloatValue = (6 - 5 / 8)
                            End If
                        Else

                            If Not oDimension.Answers("Left Stile Answer 5""") Is Nothing Then
                                oDimension.Answers("Left Stile Answer 5""").DisplayName = "5"""
                                oDimension.Answers("Left Stile Answer 5""").Visible = True
                                oDimension.Answers("Left Stile Answer 5""").FloatValue = (4 + 3 / 8)
                            End If

                        End If

                    ' Sliding door stiles use their own values rather than the rail values of
                    ' the same nominal size. The 3" is 2.5 for VistaLuxe, 2 3/8 for extruded
                    ' and 2 23/64 = 2.359375 otherwise. The wide stile is a flat 4.0, or 4.5
                    ' for VistaLuxe.
                    Case "Sliding Door"

                        ' Example: a non-VistaLuxe wood sliding door with no stile choice shows
                        ' Regular (3") at 2.359375 and Wide (4 5/8") at 4.0. An extruded one shows
                        ' 2.375 and 4.0.
                        If Not slIronAngle = "Wide Stiles" Then
                            If Not oDimension.Answers("Left Stile Answer 3""") Is Nothing Then

                                oDimension.Answers("Left Stile Answer 3""").DisplayName = "Regular (3"")"
                                oDimension.Answers("Left Stile Answer 3""").Visible = True
                                If bStandardVistaLuxe Then

                                    ' 2.5 is the VistaLuxe value whatever the material. Extruded
                                    ' and wood values differ only outside VistaLuxe.
                                    oDimension.Answers("Left Stile Answer 3""").FloatValue = 2.5
                                ElseIf sSashOutsideMaterial = "Extruded" Then
                                    oDimension.Answers("Left Stile Answer 3""").FloatValue = (2 + 3 / 8)
                                Else
                                    oDimension.Answers("Left Stile Answer 3""").FloatValue = (2 + 23 / 64)
                                End If

                            End If
                        End If

                        If Not bStandardVistaLuxe And Not slIronAngle = "Regular Stiles" Then
                            If Not oDimension.Answers("Left Stile Answer 4 5/8""") Is Nothing Then

                                oDimension.Answers("Left Stile Answer 4 5/8""").DisplayName = "Wide (4 5/8"")"
                                oDimension.Answers("Left Stile Answer 4 5/8""").Visible = True
                                ' The wide stile is a flat 4.0 for both materials, and sliding
                                ' doors add no lock-stile offset.
                                oDimension.Answers("Left Stile Answer 4 5/8""").FloatValue = 4.0

                            End If
                        End If


                        If bStandardVistaLuxe And Not slIronAngle = "Regular Stiles" Then

                            If Not oDimension.Answers("Left Stile Answer 5""") Is Nothing Then
                                oDimension.Answers("Left Stile Answer 5""").DisplayName = "Wide (5"")"
                                oDimension.Answers("Left Stile Answer 5""").Visible = True
                                oDimension.Answers("Left Stile Answer 5""").FloatValue = 4.5
                            End If

                        End If

                End Select

            Case "Right Stile"


                ' The offset is read from this subunit, so left and right stiles of the same
                ' panel can get different values.
                Dim slStileRailOffset As Single = GetSRLockStileOffset(oSubunit)


                Select Case slRailStileType

                    ' Same values and offset rules as the left stile.
                    Case "Wood Hinged Panel"
                        If bVivante = False Then
                            If Not oDimension.Answers("Right Stile Answer 3""") Is Nothing Then

                                oDimension.Answers("Right Stile Answer 3""").DisplayName = "3"""
                                If Not bStandardCommercialDoor Then
                                    oDimension.Answers("Right Stile Answer 3""").Visible = True
                                End If
                                ' Folding doors drop the offset here as on the left stile. With a
                                ' zero offset both branches give the same 3" value.
                                If Not bStandardFoldingDoor Then
                                    If sRailStileGlazingOffset = 0.625 Then
                                        oDimension.Answers("Right Stile Answer 3""").FloatValue = 2.375 + slStileRailOffset
                                    Else
                                        oDimension.Answers("Right Stile Answer 3""").FloatValue = 2.5625 + slStileRailOffset
                                    End If
                                Else

                                    If sRailStileGlazingOffset = 0.625 Then
                                        oDimension.Answers("Right Stile Answer 3""").FloatValue = 2.375
                                    Else
                                        oDimension.Answers("Right Stile Answer 3""").FloatValue = 2.5625
                                    End If
                                End If

                            End If

                            If slRailStileType = "Wood Sidelite" Then
                                If Not oDimension.Answers("Right Stile Answer 4 9/16""") Is Nothing Then

                                    oDimension.Answers("Right Stile Answer 4 9/16""").DisplayName = "4 9/16"""
                                    oDimension.Answers("Right Stile Answer 4 9/16""").Visible = True
                                    If sRailStileGlazingOffset = 0.625 Then
                                        oDimension.Answers("Right Stile Answer 4 9/16""").FloatValue = 3 + 29 / 32
                                    Else
                                        oDimension.Answers("Right Stile Answer 4 9/16""").FloatValue = 4 + 3 / 32
                                    End If
                                End If
                            End If


                            If Not oDimension.Answers("Right Stile Answer 5 1/2""") Is Nothing Then
                                oDimension.Answers("Right Stile Answer 5 1/2""").DisplayName = "5 1/2"""
                                oDimension.Answers("Right Stile Answer 5 1/2""").Visible = True
                                If sRailStileGlazingOffset = 0.625 Then
                                    oDimension.Answers("Right Stile Answer 5 1/2""").FloatValue = (5 - 1 / 4 + 3 / 32) + slStileRailOffset
                                Else
                                    oDimension.Answers("Right Stile Answer 5 1/2""").FloatValue = (5 + 1 / 32) + slStileRailOffset
                                End If

                            End If

                            If Not oDimension.Answers("Right Stile Answer 6""") Is Nothing Then
                                oDimension.Answers("Right Stile Answer 6""").DisplayName = "6"""
                                oDimension.Answers("Right Stile Answer 6""").Visible = True
                                If sRailStileGlazingOffset = 0.625 Then
                                    oDimension.Answers("Right Stile Answer 6""").FloatValue = (6 - 5 / 8) + slStileRailOffset
                                Else
                                    oDimension.Answers("Right Stile Answer 6""").FloatValue = (5 + 9 / 16) + slStileRailOffset
                                End If
                            End If

                            If Not oDimension.Answers("Right Stile Answer 7 9/16""") Is Nothing Then
                                oDimension.Answers("Right Stile Answer 7 9/16""").DisplayName = "7 9/16"""
                                oDimension.Answers("Right Stile Answer 7 9/16""").Visible = True
                                If sRailStileGlazingOffset = 0.625 Then
                                    oDimension.Answers("Right Stile Answer 7 9/16""").FloatValue = (7 - 1 / 16) + slStileRailOffset
                                Else
                                    oDimension.Answers("Right Stile Answer 7 9/16""").FloatValue = (7 + 2 / 16) + slStileRailOffset
                                End If

                            End If
                        End If

                    ' Same as the left stile, including the flat 5/32 added to the 3" for a
                    ' positive offset.
                    Case "Extruded Hinged Panel"


                        If Not bStandardVistaLuxe Then

                            If sPerformance = "Standard Performance" Or sPerformance.Contains("Not Rated") Or sPerformance = "Impact Missile D - Zone 3" And sOperation = "Outswing" And sPanelThickness = "2 1/4""" Then
                                ' As on the left stile, extruded pivot doors classed as hinged
                                ' panels through bStandardVistaLuxeAL skip the 3" right stile.
                                If Not CC_IsPivotDoor(Sourcewindow) Then
                                    If Not oDimension.Answers("Right Stile Answer 3""") Is Nothing Then

                                        oDimension.Answers("Right Stile Answer 3""").DisplayName = "3"""
                                        If Not bStandardCommercialDoor Then
                                            oDimension.Answers("Right Stile Answer 3""").Visible = True
                                        End If
                                        oDimension.Answers("Right Stile Answer 3""").FloatValue = (2 + 13 / 64)
                                        If sPanelStyle = "S" And sOperation = "Inswing" Then
                                            oDimension.Answers("Right Stile Answer 3""").FloatValue = (2 + 5 / 16)
                                        ElseIf slStileRailOffset > 0 Then
                                            oDimension.Answers("Right Stile Answer 3""").FloatValue += 5 / 32
                                        End If
                                    End If
                                End If

                            End If

                            If Not oDimension.Answers("Right Stile Answer 6""") Is Nothing Then
                                oDimension.Answers("Right Stile Answer 6""").DisplayName = "6"""
                                oDimension.Answers("Right Stile Answer 6""").Visible = True
                                oDimension.Answers("Right Stile Answer 6""").FloatValue = (6 - 5 / 8) + slStileRailOffset
                            End If

                            If Not oDimension.Answers("Right Stile Answer 7 9/16""") Is Nothing Then
                                oDimension.Answers("Right Stile Answer 7 9/16""").DisplayName = "7 9/16"""
                                oDimension.Answers("Right Stile Answer 7 9/16""").Visible = True
                                oDimension.Answers("Right Stile Answer 7 9/16""").FloatValue = (7 - 1 / 16) + slStileRailOffset
                            End If
                            If bCG Then
                                oDimension.SetCurrentAnswerAndAnsweredBy(oDimension.Answers("Right Stile Answer 6"""), AnsweredBy.InferredDefault)
                            End If
                        Else

                            If Not oDimension.Answers("Right Stile Answer 5""") Is Nothing Then
                                oDimension.Answers("Right Stile Answer 5""").DisplayName = "5"""
                                oDimension.Answers("Right Stile Answer 5""").Visible = True
                                oDimension.Answers("Right Stile Answer 5""").FloatValue = (4 + 3 / 8) + slStileRailOffset
                            End If

                        End If


                    ' Same as the left pivot stile; both answers and the custom right stile
                    ' are listed.
                    Case "Ultra Pivot Door", "Wood Pivot Door"

                        ' With a zero lock-stile offset the right pivot stiles are 3.90625 and
                        ' 6.9375, matching the left stiles at the same offset.
                        If Not oDimension.Answers("Right Stile Answer 4 9/16""") Is Nothing Then
                            oDimension.Answers("Right Stile Answer 4 9/16""").DisplayName = "4 9/16"""
                            oDimension.Answers("Right Stile Answer 4 9/16""").Visible = True
                            oDimension.Answers("Right Stile Answer 4 9/16""").FloatValue = (3 + 29 / 32) + slStileRailOffset
                            slRemoveAnswerList.Add("Right Stile Answer 4 9/16""")
                        End If


                        If Not oDimension.Answers("Right Stile Answer 7 9/16""") Is Nothing Then
                            oDimension.Answers("Right Stile Answer 7 9/16""").DisplayName = "7 9/16"""
                            oDimension.Answers("Right Stile Answer 7 9/16""").Visible = True
                            oDimension.Answers("Right Stile Answer 7 9/16""").FloatValue = (7 - 1 / 16) + slStileRailOffset
                            slRemoveAnswerList.Add("Right Stile Answer 7 9/16""")
                        End If

                        If Not oDimension.Answers("Custom Right Stile") Is Nothing Then
                            slRemoveAnswerList.Add("Custom Right Stile")
                        End If

                    ' Same inswing increases as the left extruded sidelite stile.
                    Case "Extruded Sidelite"


                        ' Calls CC_IsVistaLuxe again instead of reading bStandardVistaLuxe; both
                        ' are evaluated on Sourcewindow.
                        If Not CC_IsVistaLuxe(Sourcewindow) Then

                            If Not oDimension.Answers("Right Stile Answer 3""") Is Nothing Then

                                oDimension.Answers("Right Stile Answer 3""").DisplayName = "3"""
                                oDimension.Answers("Right Stile Answer 3""").Visible = True
                                oDimension.Answers("Right Stile Answer 3""").FloatValue = (2 + 13 / 64)
                                If sOperation = "Inswing" Then

                                    oDimension.Answers("Right Stile Answer 3""").FloatValue = (2 + 5 / 16)
                                End If

                            End If

                            If Not oDimension.Answers("Right Stile Answer 4 9/16""") Is Nothing Then

                                oDimension.Answers("Right Stile Answer 4 9/16""").DisplayName = "4 9/16"""
                                oDimension.Answers("Right Stile Answer 4 9/16""").Visible = True
                                oDimension.Answers("Right Stile Answer 4 9/16""").FloatValue = (3 + 29 / 32)
                                If sOperation = "Inswing" Then

                                    oDimension.Answers("Right Stile Answer 4 9/16""").FloatValue = (3 + 31 / 32)
                                End If

                            End If
                        Else

                            If Not oDimension.Answers("Right Stile Answer 5""") Is Nothing Then
                                oDimension.Answers("Right Stile Answer 5""").DisplayName = "5"""
                                oDimension.Answers("Right Stile Answer 5""").Visible = True
                                oDimension.Answers("Right Stile Answer 5""").FloatValue = (4 + 3 / 8) + slStileRailOffset
                            End If

                        End If

                    ' Same values as the left wood sidelite stile.
                    Case "Wood Sidelite"

                        If Not oDimension.Answers("Right Stile Answer 3""") Is Nothing Then
                            oDimension.Answers("Right Stile Answer 3""").DisplayName = "3"""
                            oDimension.Answers("Right Stile Answer 3""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Right Stile Answer 3""").FloatValue = (2 + 11 / 32)
                            Else
                                oDimension.Answers("Right Stile Answer 3""").FloatValue = (2 + 17 / 32)
                            End If
                        End If


                        If Not oDimension.Answers("Right Stile Answer 4 9/16""") Is Nothing Then
                            oDimension.Answers("Right Stile Answer 4 9/16""").DisplayName = "4 9/16"""
                            oDimension.Answers("Right Stile Answer 4 9/16""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Right Stile Answer 4 9/16""").FloatValue = (3 + 29 / 32)
                            Else
                                oDimension.Answers("Right Stile Answer 4 9/16""").FloatValue = (4 + 3 / 32)
                            End If

                        End If


                    Case "Craftsman Sidelite"

                    Case "Craftsman Hinged Panel"

                    Case "Wood Floating Panel"


                    ' Same rules as the left extruded folding window stile.
                    Case "Extruded Folding Window"


                        If Not bStandardVistaLuxe Then


                            If sPerformance = "Standard Performance" Or sPerformance.Contains("Not Rated") Then
                                If Not oDimension.Answers("Right Stile Answer 2 5/8""") Is Nothing Then
                                    oDimension.Answers("Right Stile Answer 2 5/8""").DisplayName = "2 5/8"""
                                    oDimension.Answers("Right Stile Answer 2 5/8""").Visible = True
                                    oDimension.Answers("Right Stile Answer 2 5/8""").FloatValue = 2.0
                                    slRemoveAnswerList.Add("Right Stile Answer 2 5/8""")
                                End If
                            End If

                            If Not oDimension.Answers("Right Stile Answer 4 9/16""") Is Nothing Then
                                oDimension.Answers("Right Stile Answer 4 9/16""").DisplayName = "4 9/16"""
                                oDimension.Answers("Right Stile Answer 4 9/16""").Visible = True
                                oDimension.Answers("Right Stile Answer 4 9/16""").FloatValue = (3 + 29 / 32)
                            End If

                            If Not oDimension.Answers("Right Stile Answer 6""") Is Nothing Then
                                oDimension.Answers("Right Stile Answer 6""").DisplayName = "6"""
                                oDimension.Answers("Right Stile Answer 6""").Visible = True
                                oDimension.Answers("Right Stile Answer 6""").FloatValue = 6 - 5 / 8
                            End If

                            If Not oDimension.Answers("Right Stile Answer 7 9/16""") Is Nothing Then
                                oDimension.Answers("Right Stile Answer 7 9/16""").DisplayName = "7 9/16"""
                                oDimension.Answers("Right Stile Answer 7 9/16""").Visible = True
                                oDimension.Answers("Right Stile Answer 7 9/16""").FloatValue = (7 - 1 / 16)
                            End If
                        Else

                            If Not oDimension.Answers("Right Stile Answer 5""") Is Nothing Then
                                oDimension.Answers("Right Stile Answer 5""").DisplayName = "5"""
                                oDimension.Answers("Right Stile Answer 5""").Visible = True
                                oDimension.Answers("Right Stile Answer 5""").FloatValue = (4 + 3 / 8)
                            End If

                        End If

                    Case "Wood Folding Window"


                        If Not oDimension.Answers("Right Stile Answer 2 5/8""") Is Nothing Then
                            oDimension.Answers("Right Stile Answer 2 5/8""").DisplayName = "2 5/8"""
                            oDimension.Answers("Right Stile Answer 2 5/8""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Right Stile Answer 2 5/8""").FloatValue = 2.0
                            Else
                                oDimension.Answers("Right Stile Answer 2 5/8""").FloatValue = 2 + 3 / 16
                            End If
                            slRemoveAnswerList.Add("Right Stile Answer 2 5/8""")
                        End If


                        If Not oDimension.Answers("Right Stile Answer 4 9/16""") Is Nothing Then
                            oDimension.Answers("Right Stile Answer 4 9/16""").DisplayName = "4 9/16"""
                            oDimension.Answers("Right Stile Answer 4 9/16""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Right Stile Answer 4 9/16""").FloatValue = (3 + 29 / 32)
                            Else
                                oDimension.Answers("Right Stile Answer 4 9/16""").FloatValue = (4 + 3 / 32)
                            End If
                        End If

                        If Not oDimension.Answers("Right Stile Answer 5 1/2""") Is Nothing Then
                            oDimension.Answers("Right Stile Answer 5 1/2""").DisplayName = "5 1/2"""
                            oDimension.Answers("Right Stile Answer 5 1/2""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Right Stile Answer 5 1/2""").FloatValue = (5 - 1 / 4 + 3 / 32)
                            Else
                                oDimension.Answers("Right Stile Answer 5 1/2""").FloatValue = (5 + 1 / 32)
                            End If
                        End If

                        If Not oDimension.Answers("Right Stile Answer 6""") Is Nothing Then
                            oDimension.Answers("Right Stile Answer 6""").DisplayName = "6"""
                            oDimension.Answers("Right Stile Answer 6""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Right Stile Answer 6""").FloatValue = 6 - 5 / 8
                            Else
                                oDimension.Answers("Right Stile Answer 6""").FloatValue = 5 + 9 / 16
                            End If
                        End If
                        If Not oDimension.Answers("Right Stile Answer 7 9/16""") Is Nothing Then
                            oDimension.Answers("Right Stile Answer 7 9/16""").DisplayName = "7 9/16"""
                            oDimension.Answers("Right Stile Answer 7 9/16""").Visible = True
                            If sRailStileGlazingOffset = 0.625 Then
                                oDimension.Answers("Right Stile Answer 7 9/16""").FloatValue = (7 - 1 / 16)
                            Else
                                oDimension.Answers("Right Stile Answer 7 9/16""").FloatValue = 7 + 2 / 16
                            End If
                        End If

                    Case "Multi Slide"


                        If Not bStandardVistaLuxe Then


                            If Not oDimension.Answers("Right Stile Answer 3""") Is Nothing Then

                                oDimension.Answers("Right Stile Answer 3""").DisplayName = "3"""
                                oDimension.Answers("Right Stile Answer 3""").Visible = True
                                oDimension.Answers("Right Stile Answer 3""").FloatValue = 2 + 13 / 64

                            End If


                            If Not oDimension.Answers("Right Stile Answer 6""") Is Nothing Then
                                oDimension.Answers("Right Stile Answer 6""").DisplayName = "6"""
                                oDimension.Answers("Right Stile Answer 6""").Visible = True
                                oDimension.Answers("Right Stile Answer 6""").FloatValue = (6 - 5 / 8)
                            End If
                        Else

                            If Not oDimension.Answers("Right Stile Answer 5""") Is Nothing Then
                                oDimension.Answers("Right Stile Answer 5""").DisplayName = "5"""
                                oDimension.Answers("Right Stile Answer 5""").Visible = True
                                oDimension.Answers("Right Stile Answer 5""").FloatValue = (4 + 3 / 8)
                            End If
                        End If


                    ' Same values as the left sliding door stile.
                    Case "Sliding Door"

                        ' Example: a VistaLuxe sliding door with Regular Stiles shows only Regular
                        ' (3") at 2.5. With Wide Stiles it shows only Wide (5") at 4.5, and with
                        ' no choice it shows both.
                        If Not slIronAngle = "Wide Stiles" Then
                            If Not oDimension.Answers("Right Stile Answer 3""") Is Nothing Then

                                oDimension.Answers("Right Stile Answer 3""").DisplayName = "Regular (3"")"
                                oDimension.Answers("Right Stile Answer 3""").Visible = True

                                If bStandardVistaLuxe Then

                                    oDimension.Answers("Right Stile Answer 3""").FloatValue = 2.5
                                ElseIf sSashOutsideMaterial = "Extruded" Then
                                    oDimension.Answers("Right Stile Answer 3""").FloatValue = (2 + 3 / 8)
                                Else
                                    oDimension.Answers("Right Stile Answer 3""").FloatValue = (2 + 23 / 64)
                                End If


                            End If
                        End If

                        If Not bStandardVistaLuxe And Not slIronAngle = "Regular Stiles" Then
                            If Not oDimension.Answers("Right Stile Answer 4 5/8""") Is Nothing Then

                                oDimension.Answers("Right Stile Answer 4 5/8""").DisplayName = "Wide (4 5/8"")"
                                oDimension.Answers("Right Stile Answer 4 5/8""").Visible = True
                                oDimension.Answers("Right Stile Answer 4 5/8""").FloatValue = 4.0

                            End If
                        End If


                        If bStandardVistaLuxe And Not slIronAngle = "Regular Stiles" Then

                            If Not oDimension.Answers("Right Stile Answer 5""") Is Nothing Then
                                oDimension.Answers("Right Stile Answer 5""").DisplayName = "Wide (5"")"
                                oDimension.Answers("Right Stile Answer 5""").Visible = True
                                oDimension.Answers("Right Stile Answer 5""").FloatValue = 4.5
                            End If

                        End If

                End Select

            Case "Intermediate Rail"

                ' In Configure Panel Style mode, every numbered intermediate rail uses the
                ' unnumbered answer names, for example "Intermediate Rail Answer 8"".
                ' Otherwise the number is kept, as in "Intermediate Rail 2 Answer 8"". The
                ' rail-number tests below still use the real subunit name.
                Dim slActualSelectedControlAnswerValue As String = oSubunit.SubUnitName

                If sPanelStyleRemainder = "Configure Panel Style" Then
                    slActualSelectedControlAnswerValue = "Intermediate Rail"
                End If

                ' An empty value and "No" both go to the fallback below. The value is empty
                ' when the modify dimension is missing, hidden or unanswered. The fallback
                ' offers a width based on the current standard width instead.
                If Not (slIronAngleIntermediateRail = "" Or slIronAngleIntermediateRail = "No") Then

                    ' VistaLuxe intermediate rails offer only the 3" width, at a fixed 1 3/4
                    ' regardless of glazing offset. It appears only for a "3" Cross Rail"
                    ' prefix or "Yes"; other cross rail choices show nothing here.
                    If bStandardVistaLuxe Then

                        ' Example: any value starting with 3" Cross Rail shows the 3" at 1.75. A 4
                        ' 1/2" Cross Rail choice on a VistaLuxe unit shows nothing beyond the
                        ' standard and custom answers.
                        If slIronAngleIntermediateRail.StartsWith("3"" Cross Rail") Or slIronAngleIntermediateRail = "Yes" Then

                            If Not oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 3""") Is Nothing Then

                                ' VistaLuxe ignores the glazing offset for this answer. 1.75 is
                                ' also the non-VistaLuxe value at a 0.625 offset.
                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 3""").DisplayName = "3"""
                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 3""").Visible = True
                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 3""").FloatValue = (1 + 3 / 4)
                            End If
                        End If
                    Else
                        ' And binds tighter than Or here. The test passes for any "4 1/2"
                        ' Cross Rail" choice, for an "8" & 4 1/2" Cross Rail" choice only on
                        ' Intermediate Rail 2, or for "Yes" on a wood sash with 6 or 8 panels.
                        ' For "Yes", this test and the 4 5/8 test below are exact opposites on
                        ' the wood 6/8 panel condition, so exactly one of the two widths
                        ' appears.
                        If slIronAngleIntermediateRail.StartsWith("4 1/2"" Cross Rail") Or slIronAngleIntermediateRail.StartsWith("8"" & 4 1/2"" Cross Rail") And oSubunit.SubUnitName = "Intermediate Rail 2" Or (sSashOutsideMaterial = "Wood" And (sPanelStyleRemainder = "6 Panels" Or sPanelStyleRemainder = "8 Panels")) And slIronAngleIntermediateRail = "Yes" Then

                            ' Example: 8" & 4 1/2" Cross Rail shows 4 1/2" on Intermediate Rail 2
                            ' and 8" on Intermediate Rail 1. On Intermediate Rail 3 it shows
                            ' neither width and no 3".
                            If Not oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""") Is Nothing Then

                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""").Visible = True
                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""").DisplayName = "4 1/2"""
                                ' At a 0.625 offset, intermediate widths are the nominal width
                                ' less 1 1/4, twice the 5/8 used for outer members (4 1/2
                                ' gives 3.25, 8 gives 6.75). Other offsets give values 3/8
                                ' larger (3.625, 7.125).
                                If sRailStileGlazingOffset = 0.625 Then
                                    oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""").FloatValue = 3.25
                                Else
                                    oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""").FloatValue = 3.625
                                End If
                            End If
                        End If

                        ' Same grouping as the 4 1/2 test. It passes for a "4 5/8" Cross Rail"
                        ' prefix, for the combined 8"/4 5/8" choice only on Intermediate Rail
                        ' 2, or for "Yes" on anything other than a wood sash with 6 or 8
                        ' panels.
                        If slIronAngleIntermediateRail.StartsWith("4 5/8"" Cross Rail") Or slIronAngleIntermediateRail.StartsWith("8"" & 4 5/8"" Cross Rail") And oSubunit.SubUnitName = "Intermediate Rail 2" Or Not (sSashOutsideMaterial = "Wood" And (sPanelStyleRemainder = "6 Panels" Or sPanelStyleRemainder = "8 Panels")) And slIronAngleIntermediateRail = "Yes" Then

                            ' For Yes on an extruded sash, or on wood with a Panel Style other
                            ' than 6 or 8 Panels, 4 5/8" shows instead of 4 1/2". Its value is
                            ' 3.375 at a 0.625 offset and 3.75 otherwise.
                            If Not oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 5/8""") Is Nothing Then

                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 5/8""").Visible = True
                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 5/8""").DisplayName = "4 5/8"""
                                If sRailStileGlazingOffset = 0.625 Then
                                    oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 5/8""").FloatValue = 3.375
                                Else
                                    oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 5/8""").FloatValue = 3.75
                                End If
                            End If
                        End If

                        ' The combined choices offer 8" only on Intermediate Rail 1, paired
                        ' with the smaller width offered on rail 2 above. Values starting "8"
                        ' & ..." do not start with "8" Cross Rail", so the first test never
                        ' catches them. "Yes" always offers 8".
                        If slIronAngleIntermediateRail.StartsWith("8"" Cross Rail") Or (slIronAngleIntermediateRail.StartsWith("8"" & 4 1/2"" Cross Rail") Or slIronAngleIntermediateRail.StartsWith("8"" & 4 5/8"" Cross Rail")) And oSubunit.SubUnitName = "Intermediate Rail 1" Or slIronAngleIntermediateRail = "Yes" Then

                            If Not oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 8""") Is Nothing Then

                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 8""").Visible = True
                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 8""").DisplayName = "8"""
                                If sRailStileGlazingOffset = 0.625 Then
                                    oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 8""").FloatValue = 6.75
                                Else
                                    oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 8""").FloatValue = 7.125
                                End If

                            End If
                        End If


                        ' "Yes" offers 3" as well. A "Yes" answer therefore shows 3", 8" and
                        ' one of 4 1/2" or 4 5/8".
                        If slIronAngleIntermediateRail.StartsWith("3"" Cross Rail") Or slIronAngleIntermediateRail = "Yes" Then

                            If Not oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 3""") Is Nothing Then

                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 3""").DisplayName = "3"""
                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 3""").Visible = True
                                If sRailStileGlazingOffset = 0.625 Then
                                    oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 3""").FloatValue = 1.75
                                Else
                                    oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 3""").FloatValue = 2.125
                                End If
                            End If

                        End If


                    End If

                Else

                    Select Case slRailStileType
                        ' The fallback covers only these types, and only when not VistaLuxe.
                        ' Folding windows, sliding doors and pivot doors get no intermediate
                        ' rail widths from it.
                        Case "Wood Hinged Panel", "Extruded Hinged Panel", "Wood Sidelite", "Extruded Sidelite", "Multi Slide", "Wood Floating Panel"

                            ' VistaLuxe units of these six types get nothing extra from the
                            ' fallback. For them the VistaLuxe 3" appears only through the modify
                            ' dimension branch above.
                            If Not bStandardVistaLuxe Then

                                ' The three flags are exclusive. The ElseIf chain below sets at
                                ' most one, checking 4 1/2" before 4 5/8" before 8".
                                Dim bSelectFourAndHalfInchesAsDefault, bSelectFourAndFiveEighthsAsDefault, bSelectEightInchesAsDefault As Boolean

                                bSelectFourAndHalfInchesAsDefault = False
                                bSelectFourAndFiveEighthsAsDefault = False
                                bSelectEightInchesAsDefault = False

                                ' This reads the display name given to the standard answer
                                ' above. If the referenced answer was missing, the name was
                                ' not rebuilt in this call, and the older display name is what
                                ' gets searched.
                                If Not oDimension.Answers(sStandardTopRail) Is Nothing Then
                                    ' Example at a 0.625 offset: a standard named Standard
                                    ' Intermediate Rail 1 (8") on an extruded hinged panel offers
                                    ' 4 5/8" at 3.375. One naming (4 1/2") offers 8" at 6.75.
                                    If oDimension.Answers(sStandardTopRail).DisplayName.Contains("(4 1/2"")") Then
                                        bSelectFourAndHalfInchesAsDefault = True
                                    ElseIf oDimension.Answers(sStandardTopRail).DisplayName.Contains("(4 5/8"")") Then
                                        bSelectFourAndFiveEighthsAsDefault = True
                                    ElseIf oDimension.Answers(sStandardTopRail).DisplayName.Contains("(8"")") Then
                                        bSelectEightInchesAsDefault = True
                                    End If
                                End If


                                ' The fallback offers the other size from whichever nominal
                                ' width the standard answer shows. An 8" standard adds 4 1/2"
                                ' (wood sash with 6 or 8 panels) or 4 5/8" (everything else);
                                ' a 4 1/2" or 4 5/8" standard adds 8". These flags only choose
                                ' what becomes visible; no answer is made current here. When
                                ' the standard name holds none of the three sizes, only the
                                ' standard and custom answers stay visible.
                                If bSelectEightInchesAsDefault Then
                                    ' Same wood 6 Panels / 8 Panels rule as the Yes choice above,
                                    ' so the fallback and the modify dimension pick the same
                                    ' alternative for a given unit.
                                    If sSashOutsideMaterial = "Wood" And (sPanelStyleRemainder = "6 Panels" Or sPanelStyleRemainder = "8 Panels") Then
                                        If Not oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""") Is Nothing Then

                                            oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""").Visible = True
                                            oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""").DisplayName = "4 1/2"""
                                            If sRailStileGlazingOffset = 0.625 Then
                                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""").FloatValue = 3.25
                                            Else
                                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""").FloatValue = 3.625
                                            End If
                                        End If
                                    Else
                                        If Not oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 5/8""") Is Nothing Then

                                            oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 5/8""").Visible = True
                                            oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 5/8""").DisplayName = "4 5/8"""
                                            If sRailStileGlazingOffset = 0.625 Then
                                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 5/8""").FloatValue = 3.375
                                            Else
                                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 5/8""").FloatValue = 3.75
                                            End If
                                        End If
                                    End If
                                Else
                                    ' A standard naming 4 1/2" or 4 5/8" offers only 8" here, at
                                    ' 6.75 or 7.125. The fallback never offers the 3".
                                    If bSelectFourAndFiveEighthsAsDefault Or bSelectFourAndHalfInchesAsDefault Then
                                        If Not oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 8""") Is Nothing Then

                                            oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 8""").Visible = True
                                            oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 8""").DisplayName = "8"""
                                            If sRailStileGlazingOffset = 0.625 Then
                                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 8""").FloatValue = 6.75
                                            Else
                                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 8""").FloatValue = 7.125
                                            End If
                                        End If
                                    End If
                                End If

                            End If

                        ' Craftsman panels always get 4 1/2" here, whatever the standard
                        ' width.
                        Case "Craftsman Sidelite", "Craftsman Hinged Panel"


                            ' Example: a Craftsman panel at an offset other than 0.625 shows 4
                            ' 1/2" at 3.625, even when the standard answer is itself 4 1/2".
                            If Not oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""") Is Nothing Then

                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""").Visible = True
                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""").DisplayName = "4 1/2"""
                                If sRailStileGlazingOffset = 0.625 Then
                                    oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""").FloatValue = 3.25
                                Else
                                    oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""").FloatValue = 3.625
                                End If

                            End If

                    End Select

                End If

            Case "Intermediate Stile"

                ' Same naming rule as for intermediate rails: numbered answer names unless in
                ' Configure Panel Style mode.
                Dim slActualSelectedControlAnswerValue As String = oSubunit.SubUnitName

                If sPanelStyleRemainder = "Configure Panel Style" Then

                    slActualSelectedControlAnswerValue = "Intermediate Stile"
                End If

                ' Stiles have no fallback. An empty or "No" modify-intermediate-stiles answer
                ' leaves only the standard and custom answers.
                If Not (slIronAngleIntermediateStile = "" Or slIronAngleIntermediateStile = "No") Then

                    If bStandardVistaLuxe Then

                        ' As for rails, VistaLuxe intermediate stiles get only the 3" answer,
                        ' at 1 3/4.
                        If slIronAngleIntermediateStile.StartsWith("3"" Vertical Mullion") Or slIronAngleIntermediateStile = "Yes" Then

                            If Not oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 3""") Is Nothing Then

                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 3""").DisplayName = "3"""
                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 3""").Visible = True
                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 3""").FloatValue = (1 + 3 / 4)
                            End If
                        End If
                    Else
                        ' For "Yes", this test offers 4 1/2" only for wood sashes, and the
                        ' test below offers 4 5/8" only for extruded ones. With any other
                        ' material, "Yes" shows only the 3" answer.
                        If slIronAngleIntermediateStile.StartsWith("4 1/2"" Vertical Mullion") Or sSashOutsideMaterial = "Wood" And slIronAngleIntermediateStile = "Yes" Then

                            ' And binds tighter than Or, so the test reads: a 4 1/2" Vertical
                            ' Mullion prefix, or Wood with Yes. Unlike rails, the panel count
                            ' plays no part.
                            If Not oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""") Is Nothing Then

                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""").Visible = True
                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""").DisplayName = "4 1/2"""
                                If sRailStileGlazingOffset = 0.625 Then
                                    oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""").FloatValue = 3.25
                                Else
                                    oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 1/2""").FloatValue = 3.625
                                End If
                            End If
                        End If

                        ' Example: Yes on an extruded sash shows 4 5/8" (3.375 or 3.75) plus the
                        ' 3". Yes on wood shows 4 1/2" plus the 3".
                        If slIronAngleIntermediateStile.StartsWith("4 5/8"" Vertical Mullion") Or sSashOutsideMaterial = "Extruded" And slIronAngleIntermediateStile = "Yes" Then

                            If Not oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 5/8""") Is Nothing Then

                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 5/8""").Visible = True
                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 5/8""").DisplayName = "4 5/8"""
                                If sRailStileGlazingOffset = 0.625 Then
                                    oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 5/8""").FloatValue = 3.375
                                Else
                                    oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 4 5/8""").FloatValue = 3.75
                                End If
                            End If
                        End If

                        ' Stile widths use the intermediate rail values, so the 3" is 1.75 or
                        ' 2.125. Stiles have no combined choices, and no 8" stile answer is ever
                        ' shown.
                        If slIronAngleIntermediateStile.StartsWith("3"" Vertical Mullion") Or slIronAngleIntermediateStile = "Yes" Then

                            If Not oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 3""") Is Nothing Then

                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 3""").DisplayName = "3"""
                                oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 3""").Visible = True
                                If sRailStileGlazingOffset = 0.625 Then
                                    oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 3""").FloatValue = 1.75
                                Else
                                    oDimension.Answers(slActualSelectedControlAnswerValue & " Answer 3""").FloatValue = 2.125
                                End If

                            End If


                        End If

                    End If
                End If

        End Select


        ' This runs last, after every answer has its final visibility and value for this call.
        ' It receives the root window rather than Sourcewindow.
        ValidateInternalAnswers(oWindow, oDimension, slRemoveAnswerList, False)
    End Sub

#End Region

End Class
