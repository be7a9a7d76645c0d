' Works out which glazing bead profile code, or the matching bead location label, one glass
' subunit of a configured window or door should use. It reads the unit's question answers through
' GetQuestionCurrentBackEndValue and classifies the unit with the CC_ predicates. From these it
' builds two derived flags: one marking the through-bar bead family and one marking radius-head
' glass. A visible custom bead answer returns at once. Otherwise a fixed-panel table, a
' series-specific table, true-divided-lite tables, pivot-door tables, a sticking-width table and a
' fallback table each fill a profile/location pair, where later assignments in a branch override
' earlier ones. The last step picks which of the two values is returned.
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' oWindow supplies nearly every answer, and oSubUnit supplies the subunit shape, type and
    ''' glass data. strRetrun equal to "PDLCopeType" returns the location label; any other value
    ''' returns the profile code. bIsRadiusHeadBead only matters when the radius-head-glass flag is
    ''' derived, and that flag only affects the impact and secure casing branches.
    ''' </summary>
    Public Shared Function BOM_GetPartProfile_GlazingBead(ByVal oWindow As WeltaRia.AWindow, ByVal oSubUnit As WeltaRia.AWindow, ByVal strRetrun As String, ByVal bIsRadiusHeadBead As Boolean) As String
        ' Starts empty, so any combination that no branch matches returns an empty string to the
        ' caller.
        Dim strBeadProfile As String = ""

        ' Holds the label returned in "PDLCopeType" mode; it is also empty when no branch assigns,
        ' and a few branches set it without setting a profile.
        Dim strBeadLocation As String = ""
        Dim bIsCasement As Boolean
        Dim bIsAwning As Boolean
        Dim bIsFrenchCasement As Boolean
        Dim bIsCasementAwningPicture As Boolean
        Dim bIsCasementAwningTransom As Boolean
        Dim bIsCasementBay As Boolean
        Dim bIsCasementBow As Boolean
        Dim bIsDoubleHung As Boolean
        Dim bIsSingleHung As Boolean
        Dim bIsDoubleSingleHungStudio As Boolean
        Dim bIsDoubleSingleHungTransom As Boolean
        Dim bIsDoubleHungBay As Boolean
        Dim bIsStudioOfDHSHBay As Boolean
        Dim bIsSingleHungBay As Boolean
        Dim bIsSashKit As Boolean
        Dim bIsPocketWindow As Boolean
        Dim bIsDoubleSlider As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsSwingingDoorTransom As Boolean
        Dim bIsMultiSlide As Boolean
        Dim bIsFoldingDoorOrWindow As Boolean
        Dim bIsSlidingDoor As Boolean
        Dim bIsSlidingDoorTransom As Boolean
        Dim bIsSingleSliding As Boolean
        Dim bIsDoubleSliding As Boolean
        Dim bIsVistaLuxe As Boolean
        Dim bIsSlider As Boolean
        Dim bIsTripleGlazed As Boolean
        Dim bIsTripleSlider As Boolean
        Dim bIsQuadSliding As Boolean
        Dim bIsTripleSliding As Boolean
        Dim bIsPivotDoor As Boolean
        Dim bIsRadiusHead As Boolean
        Dim bIsRadiusHeadGlass As Boolean
        Dim bIsDevServer As Boolean
        Dim bIsTestServer As Boolean

        Dim strUnitFrameStyle As String
        Dim strHinging As String
        Dim strPanelThickness As String
        Dim strProfile As String
        ' Holds a number despite its prefix and is compared exactly with 0.625. That value is 5/8,
        ' which Single stores exactly, so the test is true only when GetSRPanelStickingWidth
        ' returns exactly that amount.
        Dim strPanelStickingWidth As Single
        Dim strPanelSticking As String
        Dim strPerformance As String
        Dim strGlasstype As String
        Dim strSashConstruction As String
        Dim strGlassThickness As String
        Dim strModel As String
        Dim strPanelStyle As String
        Dim strGrillApp As String
        Dim strCasingProfile As String
        Dim strSubUnitGlassType As String
        Dim strCustomGlassThickness As String

        Dim bIsDoubleGlazed As Boolean
        Dim bIsSingleGlazed As Boolean
        Dim bIsTripleGlazedOrThinner As Boolean
        Dim bIsLaminated As Boolean
        Dim bIsSRThruBar As Boolean
        Dim bIsFixedTransomUnit As Boolean
        Dim oParentWin As AWindow
        Dim oWinSubUnit As AWindow

        ' This "Glazing Bead" answer from the Glass group, not a casing answer, is the main key of
        ' most tables below (Beveled, Ovolo, Square, impact and secure variants, Custom).
        strCasingProfile = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glazing Bead", True, "")
        strPanelThickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True, "")
        strPanelSticking = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Sticking", True, "")
        strProfile = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Profile", True, "")
        strSashConstruction = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Construction", True, "")
        strModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        strPanelStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")
        ' When the glass answer is "Other", the free-text "Other Glass" answer replaces it. Every
        ' later Contains test for "Single", "Insulated", "Solar" or "Triple" then looks at that
        ' text.
        strGlasstype = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True, "")
        If strGlasstype = "Other" Then
            strGlasstype = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Other Glass", True, "")
        End If
        strPerformance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
        ' Taken from the window, not the subunit, so every subunit of one unit lands on the same
        ' side of the 0.625 test.
        strPanelStickingWidth = GetSRPanelStickingWidth(oWindow)
        ' The back-end grille value is compared with "True Divided Lites" to enter the cut-lite
        ' bead tables for hung and casement units.
        strGrillApp = GetGrilleAppBackEndValue(oWindow.Grilleapp)

        bIsCasement = CC_IsCasement(oWindow)
        bIsAwning = CC_IsAwning(oWindow)
        bIsFrenchCasement = CC_IsFrenchCasement(oWindow)
        bIsCasementAwningPicture = CC_IsCasementAwningPicture(oWindow)
        bIsCasementAwningTransom = CC_IsCasementAwningTransom(oWindow)
        bIsCasementBay = CC_IsCasementBay(oWindow)
        bIsCasementBow = CC_IsCasementBow(oWindow)

        bIsDoubleHung = CC_IsDoubleHung(oWindow)
        bIsSingleHung = CC_IsSingleHung(oWindow)
        bIsDoubleSingleHungStudio = CC_IsDoubleSingleHungStudio(oWindow)
        bIsDoubleSingleHungTransom = CC_IsDoubleSingleHungTransom(oWindow)
        bIsStudioOfDHSHBay = CC_IsStudioOfDHSHBay(oWindow)
        bIsDoubleHungBay = CC_IsDoubleHungBay(oWindow)
        bIsSingleHungBay = CC_IsSingleHungBay(oWindow)
        bIsSashKit = CC_IsSashKit(oWindow)
        bIsPocketWindow = CC_IsPocketWindow(oWindow)
        bIsDoubleSlider = CC_IsDoubleSlider(oWindow)
        bIsTripleSlider = CC_IsTripleSlider(oWindow)
        bIsExteriorDoor = CC_IsExteriorDoor(oWindow)
        bIsSwingingDoorTransom = CC_IsSwingingDoorTransom(oWindow)
        bIsMultiSlide = CC_IsMultiSlide(oWindow)
        bIsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(oWindow)
        bIsSlidingDoor = CC_IsSlidingDoor(oWindow)
        bIsSlidingDoorTransom = CC_IsSlidingDoorTransom(oWindow)
        bIsSingleSliding = CC_IsSingleSliding(oWindow)
        bIsDoubleSliding = CC_IsDoubleSliding(oWindow)
        bIsTripleSliding = CC_IsTripleSliding(oWindow)
        bIsQuadSliding = CC_IsQuadSliding(oWindow)
        ' An exact, case-sensitive match on the series name; the same literal is compared again
        ' later against oWindow.SeriesName without ToString.
        bIsVistaLuxe = (oWindow.SeriesName.ToString() = "VistaLuxe Collection")
        ' Built only from the four sliding predicates. Units for which CC_IsDoubleSlider or
        ' CC_IsTripleSlider is true are not counted here unless a sliding predicate also holds.
        bIsSlider = (bIsSingleSliding Or bIsDoubleSliding Or bIsTripleSliding Or bIsQuadSliding)
        bIsTripleGlazed = CC_IsTripleGlazed(oWindow)
        bIsPivotDoor = CC_IsPivotDoor(oWindow)
        ' Both derived flags start false, and each rule below only raises or clears them, so the
        ' order of the rules decides their final values.
        bIsSRThruBar = False
        bIsRadiusHeadGlass = False
        bIsRadiusHead = CC_IsRadiusHead(oWindow)
        bIsDevServer = CC_IsUserOnDevServer(oWindow)
        bIsTestServer = CC_IsUserOnTestServer(oWindow)
        strUnitFrameStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Style", True, "")
        strGlassThickness = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True, "")
        strHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        ' Captured from the subunit as passed in, before oSubUnit may be swapped for a sibling
        ' glass subunit further down; later transom checks therefore still see the caller's
        ' subunit type.
        bIsFixedTransomUnit = (oSubUnit.SubUnitType = SubUnitTypes.subFixedPanel)
        ' First through-bar rule: sliders, non-impact sliding doors, multi-slides, pivot doors,
        ' folding units and exterior doors outside the named series qualify, but never when the
        ' subunit is a fixed panel.
        If ((bIsSlider = True) Or (bIsSlidingDoor = True And Not strPerformance.Contains("Impact")) Or (bIsMultiSlide = True) Or (bIsPivotDoor = True) Or (bIsFoldingDoorOrWindow = True) Or (bIsExteriorDoor = True And bIsVistaLuxe = False)) And Not (oSubUnit.SubUnitType = SubUnitTypes.subFixedPanel) Then
            bIsSRThruBar = True
        End If


        ' Hung, studio, transom, bay, sash-kit, pocket and slider window types get the through-bar
        ' flag with no subunit-type exclusion, so their fixed panels are flagged too.
        If bIsDoubleHung Or bIsSingleHung Or bIsDoubleSingleHungStudio Or bIsDoubleSingleHungTransom Or bIsDoubleHungBay Or bIsSingleHungBay Or bIsStudioOfDHSHBay Or bIsSashKit Or bIsPocketWindow Or bIsDoubleSlider Or bIsTripleSlider Then
            bIsSRThruBar = True
        End If

        ' Every casement and awning variant outside the named series gets the through-bar flag,
        ' again regardless of subunit type or shape.
        If bIsVistaLuxe = False And (bIsCasement Or bIsAwning Or bIsFrenchCasement Or bIsCasementAwningPicture Or bIsCasementAwningTransom Or bIsCasementBay Or bIsCasementBow) Then
            bIsSRThruBar = True
        End If
        ' Inside the named series, a rectangular subunit has its flag rewritten both ways. It is
        ' cleared for an impact sliding door and set for everything else, so anything decided
        ' above for that series is discarded.
        If bIsVistaLuxe = True And oSubUnit.Shape = WindowTypes.Rectangle Then
            If bIsSlidingDoor = True And strPerformance.Contains("Impact") Then
                bIsSRThruBar = False
            Else
                bIsSRThruBar = True
            End If
        End If
        ' Transom units are also checked against a list of frame profile codes. A profile code
        ' found in either list turns the flag on; any other code leaves the earlier value.
        If bIsSwingingDoorTransom = True Or bIsSlidingDoorTransom = True Then
            Dim sProfile = ""
            ' The Profile answer is read only when the group and question both exist and the
            ' question is visible. Otherwise sProfile stays empty, matches no Case, and the flag
            ' is unchanged.
            If Not oWindow.QuestionGroups("Unit") Is Nothing Then
                If Not oWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing Then
                    If oWindow.QuestionGroups("Unit").Questions("Profile").Visible Then
                        sProfile = oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString()
                    End If
                End If
            End If
            ' Both Case lists set the same value, so membership in either list has the same
            ' effect.
            Select Case sProfile
                Case "UDH134", "DH134", "URDHSS", "134SS-107", "134SS", "UDH134B", "UMDSS", "URMDSS", "MDSS", "USPSS", "URSPSS", "SPSS", "VLSPSS", "VLRSPSS", "UID134", "URID134", "UID214", "URID214", "UMGSS", "MGSS", "UMGSSB", "MGSSB", "UMJSSB", "MJSSB", "UMJSS", "MJSS"
                    bIsSRThruBar = True
                Case "UCSS706", "UCSSPO706", "UCSSEPPO706", "UCSSXL706", "UCSSEP706", "CSS", "CSSPO", "UCSS"
                    bIsSRThruBar = True
            End Select
        End If
        ' A non-rectangular impact subunit always loses the through-bar flag; no later step sets
        ' it again, so this is the flag's final rule.
        If (oSubUnit.Shape <> WindowTypes.Rectangle And strPerformance.Contains("Impact")) Then bIsSRThruBar = False
        ' Radius-head glass is derived only for non-radius-head units or radius-head impact units,
        ' and there it is the inverse of bIsRadiusHeadBead. For example, a plain rectangle with
        ' bIsRadiusHeadBead False gets True, while a non-impact radius head stays False whatever
        ' the argument is.
        If bIsRadiusHead = False Or (bIsRadiusHead = True AndAlso strPerformance.Contains("Impact")) Then
            If bIsRadiusHeadBead = False Then bIsRadiusHeadGlass = True Else bIsRadiusHeadGlass = False
        End If
        ' For a fixed panel in the named series, the glass data is taken from the parent sash
        ' instead. oSubUnit is reassigned, so the fixed-panel test and the "Glass Type" and
        ' thickness reads below use that sibling.
        If bIsVistaLuxe = True And oSubUnit.SubUnitType = SubUnitTypes.subFixedPanel Then
            ' When GetParentWindow returns Nothing, oSubUnit stays the fixed panel. The
            ' fixed-panel branch below then assigns nothing for this series, and empty strings are
            ' returned.
            oParentWin = GetParentWindow(oSubUnit, SubUnitTypes.subSash)
            If Not oParentWin Is Nothing Then
                ' Only the first element of the "Glass" subunit collection is used; Exit For stops
                ' the loop after the swap, and an empty collection leaves oSubUnit unchanged.
                For Each oWinSubUnit In CommonConstants.FindSubUnits(oParentWin, "Glass")
                    oSubUnit = oWinSubUnit
                    Exit For
                Next
            End If
        End If
        ' A Custom glazing bead with a visible, non-empty profile number short-circuits
        ' everything. Its text is returned even in "PDLCopeType" mode, since the location is never
        ' consulted on this path.
        If strCasingProfile = "Custom" AndAlso Not oWindow.QuestionGroups("Glass") Is Nothing Then
            Dim oCustomBead As Question
            oCustomBead = oWindow.QuestionGroups("Glass").Questions("Custom Glazing Bead Profile#")
            If Not oCustomBead Is Nothing Then
                ' A hidden or empty custom number falls through. Custom then reaches the
                ' sticking-width or fallback table, which maps it to 9999 with an "Unknown"
                ' location; other tables leave it empty.
                If oCustomBead.Visible AndAlso oCustomBead.CurrentStringValue.Length > 0 Then
                    strBeadProfile = oCustomBead.CurrentStringValue
                    Return strBeadProfile
                End If
            End If
        End If
        ' Fixed-panel subunits use their own bead table, and the remaining glass-type and series
        ' logic is skipped for them entirely.
        If oSubUnit.SubUnitType = SubUnitTypes.subFixedPanel Then
            ' In the named series a fixed panel that survived the swap above gets no assignment
            ' here, so both results stay empty.
            If oWindow.SeriesName <> "VistaLuxe Collection" Then
                Dim strFPGlazingBead As Object, strNewFPGlazingBead As String
                ' Declared as Object, so the Contains calls below bind at run time to the String
                ' it holds. It starts as the glass group's bead answer.
                strFPGlazingBead = strCasingProfile
                strNewFPGlazingBead = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Fixed Panel Glazing Bead", True, "")
                ' A non-empty "Fixed Panel Glazing Bead" answer overrides the glass group's bead
                ' answer for the fixed panel.
                If strNewFPGlazingBead <> "" Then strFPGlazingBead = strNewFPGlazingBead
                ' Only a sticking width of exactly 0.625 assigns anything; fixed panels with any
                ' other width return empty strings.
                If strPanelStickingWidth = 0.625 Then
                    ' A 2 3/4" panel takes the 755x codes, and every other thickness takes the
                    ' 668x codes. Contains is tested for Ovolo before Square, so text holding both
                    ' words resolves as Ovolo.
                    If strPanelThickness = "2 3/4""" Then
                        If strFPGlazingBead.Contains("Ovolo") Then
                            strBeadProfile = "7550"
                            strBeadLocation = "Panel"
                        ElseIf strFPGlazingBead.Contains("Square") Then
                            strBeadProfile = "7552"
                            strBeadLocation = "Panel"
                        ElseIf strFPGlazingBead <> "" Then
                            strBeadProfile = "7551"
                            strBeadLocation = "Panel"
                        End If
                    Else
                        ' Same precedence as above: Ovolo, then Square, then any other non-empty
                        ' answer, with an empty answer sent on to the sticking-based choice.
                        If strFPGlazingBead.Contains("Ovolo") Then
                            strBeadProfile = "6680"
                            strBeadLocation = "Panel"
                        ElseIf strFPGlazingBead.Contains("Square") Then
                            strBeadProfile = "6682"
                            strBeadLocation = "Panel"
                        ElseIf strFPGlazingBead <> "" Then
                            strBeadProfile = "6681"
                            strBeadLocation = "Panel"
                        Else
                            ' With no bead answer at all, the sticking style decides, and anything
                            ' other than the two named stickings gets the middle code 6681.
                            Select Case strPanelSticking
                                Case "Ovolo Sticking (Type A)"
                                    strBeadProfile = "6680"
                                    strBeadLocation = "Panel"
                                Case "Mission Sticking (Type C)"
                                    strBeadProfile = "6682"
                                    strBeadLocation = "Panel"
                                Case Else
                                    strBeadProfile = "6681"
                                    strBeadLocation = "Panel"
                            End Select
                        End If
                    End If
                End If
            End If
        Else
            ' Read from oSubUnit, which may already be the swapped sibling glass subunit, so
            ' laminate detection follows the glass actually being beaded.
            strSubUnitGlassType = GetQuestionCurrentBackEndValue(oSubUnit, "Glass", "Glass Type", True, "")
            bIsLaminated = False
            ' Only the six listed Lami codes count as laminated; other Lami codes, including those
            ' matched in later tables, leave bIsLaminated false.
            Select Case strSubUnitGlassType
                Case "Lami43", "Lami43-TE", "Lami56", "Lami56-TE", "Lami57", "Lami57-TE"
                    bIsLaminated = True
            End Select
            ' The subunit's free-text thickness is converted to a number with
            ' CommonConstants.Frac2Num and sorted into three bands used throughout the tables.
            strCustomGlassThickness = GetQuestionCurrentBackEndValue(oSubUnit, "Glass", "Custom Glass Type Thickness - need for bead sizing", True, "")
            Dim sgGlassThickness As Single = CommonConstants.Frac2Num(strCustomGlassThickness)
            bIsSingleGlazed = False
            ' The bands are 0 < t < 0.5 single, 0.5 ≤ t ≤ 1 double, and t > 1 (or any laminated
            ' type) the third flag. For example, "3/4" gives 0.75 and sets only the double flag. A
            ' value of zero or below sets none of them.
            If sgGlassThickness > 0 And sgGlassThickness < 0.5 Then bIsSingleGlazed = True
            bIsDoubleGlazed = False
            If sgGlassThickness >= 0.5 And sgGlassThickness <= 1 Then bIsDoubleGlazed = True
            bIsTripleGlazedOrThinner = False
            ' Set for thicknesses above 1 or any laminated type, so a laminated unit can carry
            ' this flag together with the single or double flag.
            If sgGlassThickness > 1 Or bIsLaminated = True Then bIsTripleGlazedOrThinner = True
            ' The named series has its own tables keyed by unit family; its subunits never reach
            ' the true-divided-lite, sticking-width or fallback tables.
            If oWindow.SeriesName = "VistaLuxe Collection" Then
                ' Casements and awnings are keyed by frame style. Styles other than the listed
                ' ones leave both results empty.
                If bIsCasement Or bIsAwning Then
                    ' "Accent" handles only the double-glazed case; other glazing in that style
                    ' assigns nothing.
                    Select Case strUnitFrameStyle
                        Case "Accent"
                            ' In Visual Basic And binds tighter than Or, so only the Solar test is
                            ' gated by the triple-glazed check. A "Double Glazed" answer,
                            ' insulated glass text or the double band alone is enough.
                            If strGlassThickness = "Double Glazed" Or strGlasstype.Contains("Insulated") = True Or bIsDoubleGlazed = True Or strGlasstype.Contains("Solar") = True And bIsTripleGlazed = False Then
                                ' Hinging "S" gets its own bead without a through-bar variant.
                                ' Every other hinging takes the base code, which the through-bar
                                ' flag replaces with 6323.
                                If strHinging = "S" Then
                                    strBeadProfile = "1117"
                                    strBeadLocation = "Square (S4S)"
                                Else
                                    strBeadProfile = "1099"
                                    strBeadLocation = "Square (S4S)"
                                    If bIsSRThruBar = True Then
                                        strBeadProfile = "6323"
                                        strBeadLocation = "Square (S4S)"
                                    End If
                                End If
                            End If
                        ' The three styles are tested laminated first, then triple, then double. A
                        ' laminated unit whose thickness also lands in the double band therefore
                        ' gets the laminated beads.
                        Case "Accent Plus", "Accent 2.0", "Flush"
                            ' Laminated glass gets the same codes as triple glazing (1116 for
                            ' hinging "S", otherwise 1099 or 6323).
                            If bIsLaminated = True Then
                                If strHinging = "S" Then
                                    strBeadProfile = "1116"
                                    strBeadLocation = "Square (S4S)"
                                Else
                                    strBeadProfile = "1099"
                                    strBeadLocation = "Square (S4S)"
                                    If bIsSRThruBar = True Then
                                        strBeadProfile = "6323"
                                        strBeadLocation = "Square (S4S)"
                                    End If
                                End If
                            ElseIf strGlassThickness = "Triple Glazed" Or strGlasstype.Contains("Triple") Or bIsTripleGlazedOrThinner = True Then
                                ' Triple is recognised from the thickness answer, from "Triple" in
                                ' the glass text, or from the derived thick/laminated flag.
                                If strHinging = "S" Then
                                    strBeadProfile = "1116"
                                    strBeadLocation = "Square (S4S)"
                                Else
                                    strBeadProfile = "1099"
                                    strBeadLocation = "Square (S4S)"
                                    If bIsSRThruBar = True Then
                                        strBeadProfile = "6323"
                                        strBeadLocation = "Square (S4S)"
                                    End If
                                End If
                            ElseIf strGlassThickness = "Double Glazed" Or strGlasstype.Contains("Insulated") = True Or strGlasstype.Contains("Solar") = True And bIsTripleGlazed = False Or bIsDoubleGlazed = True Then
                                ' Double glazing takes 1118 for hinging "S", otherwise 1096, which
                                ' becomes 6318 with the through-bar flag. Glass matching none of
                                ' the three tests leaves both results empty.
                                If strHinging = "S" Then
                                    strBeadProfile = "1118"
                                    strBeadLocation = "Square (S4S)"
                                Else
                                    strBeadProfile = "1096"
                                    strBeadLocation = "Square (S4S)"
                                    If bIsSRThruBar = True Then
                                        strBeadProfile = "6318"
                                        strBeadLocation = "Square (S4S)"
                                    End If
                                End If
                            End If
                    End Select
                ElseIf bIsExteriorDoor = True Or bIsSwingingDoorTransom Then
                    ' Exterior doors and swinging-door transoms are checked in order: laminated,
                    ' then double on a 2 1/8" panel, then triple, then a default that matches the
                    ' laminated codes.
                    If bIsLaminated = True Then
                        strBeadProfile = "1097"
                        strBeadLocation = "Square (S4S)"
                        If bIsSRThruBar = True Then
                            strBeadProfile = "6335"
                            strBeadLocation = "Square (S4S)"
                        End If
                    ElseIf (strGlassThickness = "Double Glazed" Or strGlasstype.Contains("Insulated") = True Or strGlasstype.Contains("Solar") = True And bIsTripleGlazed = False Or bIsDoubleGlazed = True) And strPanelThickness = "2 1/8""" Then
                        ' Double glazing gets 1098/6336 only on a 2 1/8" panel; a double-glazed
                        ' door of any other thickness continues to the triple test and usually
                        ' ends at the default.
                        strBeadProfile = "1098"
                        strBeadLocation = "Square (S4S)"
                        If bIsSRThruBar = True Then
                            strBeadProfile = "6336"
                            strBeadLocation = "Square (S4S)"
                        End If
                    ElseIf strGlassThickness = "Triple Glazed" Or strGlasstype.Contains("Triple") Or bIsTripleGlazedOrThinner = True Then
                        ' Triple glazing here reuses the codes the casement tables use for triple
                        ' glass (1099, or 6323 with the through-bar flag).
                        strBeadProfile = "1099"
                        strBeadLocation = "Square (S4S)"
                        If bIsSRThruBar = True Then
                            strBeadProfile = "6323"
                            strBeadLocation = "Square (S4S)"
                        End If
                    Else
                        ' The default covers every remaining door glass, so this family always
                        ' ends with a non-empty profile.
                        strBeadProfile = "1097"
                        strBeadLocation = "Square (S4S)"
                        If bIsSRThruBar = True Then
                            strBeadProfile = "6335"
                            strBeadLocation = "Square (S4S)"
                        End If
                    End If
                ElseIf bIsPivotDoor = True Then
                    ' The location is set before the profile. A glazing bead answer outside the
                    ' three listed values leaves the profile empty but still returns "Square
                    ' (S4S)" in "PDLCopeType" mode.
                    strBeadLocation = "Square (S4S)"
                    ' The triple test decides between the two code sets, and the glazing bead
                    ' answer then picks the code within the chosen set.
                    If strGlassThickness = "Triple Glazed" Or strGlasstype.Contains("Triple") Or bIsTripleGlazedOrThinner = True Then
                        Select Case strCasingProfile
                            Case "Beveled"
                                strBeadProfile = "6331"
                            Case "Ovolo"
                                strBeadProfile = "6324"
                            Case "Square (S4S)"
                                strBeadProfile = "6329"
                        End Select
                    Else
                        Select Case strCasingProfile
                            Case "Beveled"
                                strBeadProfile = "7538"
                            Case "Ovolo"
                                strBeadProfile = "7540"
                            Case "Square (S4S)"
                                strBeadProfile = "7539"
                        End Select
                    End If
                ElseIf bIsMultiSlide = True Or bIsFoldingDoorOrWindow = True Or bIsSlidingDoor = True Or bIsSlidingDoorTransom = True Then
                    ' Double glazing on a 2 1/4" panel takes the 1123 family unless the subunit is
                    ' a fixed transom with a "Raised" panel profile. Such a transom goes to the
                    ' else branch, which on a 2 1/4" panel ends as 6942.
                    If (strGlassThickness = "Double Glazed" Or strGlasstype.Contains("Insulated") = True Or strGlasstype.Contains("Solar") = True And bIsTripleGlazed = False Or bIsDoubleGlazed = True) And strPanelThickness = "2 1/4""" And Not (bIsFixedTransomUnit = True And strProfile.Contains("Raised")) Then
                        strBeadProfile = "1123"
                        strBeadLocation = "Square (S4S)"
                        If bIsSRThruBar = True Then
                            strBeadProfile = "6328"
                            strBeadLocation = "Square (S4S)"
                        End If
                        ' Applied after the through-bar override, so an impact sliding door always
                        ' ends with 1134 here unless the fixed-transom rule below replaces it.
                        If bIsSlidingDoor = True And strPerformance.Contains("Impact") Then
                            strBeadProfile = "1134"
                            strBeadLocation = "Square (S4S)"
                        End If
                        ' The thickness test always holds inside this branch, so any fixed-transom
                        ' subunit ends with 6943. This last assignment wins over both earlier
                        ' overrides.
                        If bIsFixedTransomUnit = True And strPanelThickness = "2 1/4""" Then
                            strBeadProfile = "6943"
                            strBeadLocation = "Square (S4S)"
                        End If
                    Else
                        ' The else branch covers every other glazing and panel thickness: 6670 by
                        ' default, 6327 with the through-bar flag, and 6942 for a 2 1/4" fixed
                        ' transom, applied in that order.
                        strBeadProfile = "6670"
                        strBeadLocation = "Square (S4S)"

                        If bIsSRThruBar = True Then
                            strBeadProfile = "6327"
                            strBeadLocation = "Square (S4S)"
                        End If
                        If bIsFixedTransomUnit = True And strPanelThickness = "2 1/4""" Then
                            strBeadProfile = "6942"
                            strBeadLocation = "Square (S4S)"
                        End If
                    End If
                ElseIf bIsSlider = True Then
                    ' Sliders in the named series assign only when the through-bar flag is set;
                    ' otherwise both results stay empty.
                    If bIsSRThruBar = True Then
                        ' Only the thickness answer and the derived thick/laminated flag count as
                        ' triple here; "Triple" in the glass text is not tested.
                        If strGlassThickness = "Triple Glazed" Or bIsTripleGlazedOrThinner = True Then
                            strBeadProfile = "6323"
                            strBeadLocation = "Square (S4S)"
                        Else
                            strBeadProfile = "6318"
                            strBeadLocation = "Square (S4S)"
                        End If
                    End If
                End If
            Else
                ' Outside the named series, true divided lites on hung, studio, sash-kit, pocket
                ' and slider windows use cut-lite beads chosen by bar size and glazing.
                If strGrillApp = "True Divided Lites" And (bIsDoubleHung = True Or bIsSingleHung = True Or bIsDoubleSingleHungStudio = True Or bIsDoubleSingleHungTransom = True Or bIsDoubleHungBay = True Or bIsSingleHungBay = True Or bIsStudioOfDHSHBay = True Or bIsSashKit = True Or bIsPocketWindow = True Or bIsDoubleSlider = True Or bIsTripleSlider = True) Then
                    Dim sBarSize As String
                    ' The bar size comes from the grille application's "Bar Size" question and is
                    ' compared with exact literals, so any other spelling falls to the general
                    ' case.
                    sBarSize = GetQuestionCurrentBackEndValue(oWindow.Grilleapp.Questions.Item("Bar Size"), True, "")
                    ' Order matters: the named model and studio types are tried first, then
                    ' transoms, then the remaining types. A unit matching several is handled by
                    ' the first group only.
                    If strModel = "Sterling" Or bIsDoubleSingleHungStudio = True Or bIsStudioOfDHSHBay = True Then
                        ' Single glazing is recognised from the glass text or the thin band. In
                        ' every group only Beveled and Ovolo bead answers assign; Square leaves
                        ' both results empty.
                        If (strGlasstype.Contains("Single") = True Or bIsSingleGlazed = True) And sBarSize = "7/8""" Then
                            If strCasingProfile = "Beveled" Then
                                strBeadProfile = "1017"
                                strBeadLocation = "Cutlite"
                            End If
                            If strCasingProfile = "Ovolo" Then
                                strBeadProfile = "1033"
                                strBeadLocation = "Cutlite"
                            End If
                        ElseIf (strGlasstype.Contains("Single") = True Or bIsSingleGlazed = True) And sBarSize = "1 1/8""" Then
                            If strCasingProfile = "Beveled" Then
                                strBeadProfile = "1012"
                                strBeadLocation = "Cutlite"
                            End If
                            If strCasingProfile = "Ovolo" Then
                                strBeadProfile = "1029"
                                strBeadLocation = "Cutlite"
                            End If
                        Else
                            ' Glazing that is not single, or a bar size other than the two listed,
                            ' gets 1346 for Beveled and 1033 for Ovolo.
                            If strCasingProfile = "Beveled" Then
                                strBeadProfile = "1346"
                                strBeadLocation = "Cutlite"
                            End If
                            If strCasingProfile = "Ovolo" Then
                                strBeadProfile = "1033"
                                strBeadLocation = "Cutlite"
                            End If
                        End If
                    ElseIf bIsDoubleSingleHungTransom Then
                        ' Transoms use the same three-way mapping as the first group: 1017/1033
                        ' for 7/8", 1012/1029 for 1 1/8", otherwise 1346/1033.
                        If (strGlasstype.Contains("Single") = True Or bIsSingleGlazed = True) And sBarSize = "7/8""" Then
                            If strCasingProfile = "Beveled" Then
                                strBeadProfile = "1017"
                                strBeadLocation = "Cutlite"
                            End If
                            If strCasingProfile = "Ovolo" Then
                                strBeadProfile = "1033"
                                strBeadLocation = "Cutlite"
                            End If
                        ElseIf (strGlasstype.Contains("Single") = True Or bIsSingleGlazed = True) And sBarSize = "1 1/8""" Then
                            If strCasingProfile = "Beveled" Then
                                strBeadProfile = "1012"
                                strBeadLocation = "Cutlite"
                            End If
                            If strCasingProfile = "Ovolo" Then
                                strBeadProfile = "1029"
                                strBeadLocation = "Cutlite"
                            End If
                        Else
                            If strCasingProfile = "Beveled" Then
                                strBeadProfile = "1346"
                                strBeadLocation = "Cutlite"
                            End If
                            If strCasingProfile = "Ovolo" Then
                                strBeadProfile = "1033"
                                strBeadLocation = "Cutlite"
                            End If
                        End If
                    ElseIf bIsDoubleHung Or bIsSingleHung Or bIsDoubleSingleHungStudio Or bIsDoubleHungBay Or bIsSingleHungBay Or bIsSashKit Or bIsPocketWindow Or bIsDoubleSlider Or bIsTripleSlider Then
                        ' This group differs from the first two only for Beveled: single glazing
                        ' with a 1 1/8" bar gets 1346, and the general case gets 1333.
                        If (strGlasstype.Contains("Single") = True Or bIsSingleGlazed = True) And sBarSize = "7/8""" Then
                            If strCasingProfile = "Beveled" Then
                                strBeadProfile = "1017"
                                strBeadLocation = "Cutlite"
                            End If
                            If strCasingProfile = "Ovolo" Then
                                strBeadProfile = "1033"
                                strBeadLocation = "Cutlite"
                            End If
                        ElseIf (strGlasstype.Contains("Single") = True Or bIsSingleGlazed = True) And sBarSize = "1 1/8""" Then
                            If strCasingProfile = "Beveled" Then
                                strBeadProfile = "1346"
                                strBeadLocation = "Cutlite"
                            End If
                            If strCasingProfile = "Ovolo" Then
                                strBeadProfile = "1033"
                                strBeadLocation = "Cutlite"
                            End If
                        Else
                            If strCasingProfile = "Beveled" Then
                                strBeadProfile = "1333"
                                strBeadLocation = "Cutlite"
                            End If
                            If strCasingProfile = "Ovolo" Then
                                strBeadProfile = "1033"
                                strBeadLocation = "Cutlite"
                            End If
                        End If
                    End If
                ElseIf strGrillApp = "True Divided Lites" And bIsVistaLuxe = False And (bIsCasement Or bIsAwning Or bIsFrenchCasement Or bIsCasementAwningPicture Or bIsCasementAwningTransom Or bIsCasementBay Or bIsCasementBow) And oSubUnit.Shape = WindowTypes.Rectangle Then
                    Dim sBarSize As String
                    ' Casements with true divided lites get cut-lite beads only on rectangular
                    ' subunits outside the named series; shaped casement glass continues to the
                    ' later tables.
                    sBarSize = GetQuestionCurrentBackEndValue(oWindow.Grilleapp.Questions.Item("Bar Size"), True, "")
                    ' Same mapping as the first hung-window group, again assigning only for
                    ' Beveled and Ovolo bead answers.
                    If (strGlasstype.Contains("Single") = True Or bIsSingleGlazed = True) And sBarSize = "7/8""" Then
                        If strCasingProfile = "Beveled" Then
                            strBeadProfile = "1017"
                            strBeadLocation = "Cutlite"
                        End If
                        If strCasingProfile = "Ovolo" Then
                            strBeadProfile = "1033"
                            strBeadLocation = "Cutlite"
                        End If
                    ElseIf (strGlasstype.Contains("Single") = True Or bIsSingleGlazed = True) And sBarSize = "1 1/8""" Then
                        If strCasingProfile = "Beveled" Then
                            strBeadProfile = "1012"
                            strBeadLocation = "Cutlite"
                        End If
                        If strCasingProfile = "Ovolo" Then
                            strBeadProfile = "1029"
                            strBeadLocation = "Cutlite"
                        End If
                    Else
                        If strCasingProfile = "Beveled" Then
                            strBeadProfile = "1346"
                            strBeadLocation = "Cutlite"
                        End If
                        If strCasingProfile = "Ovolo" Then
                            strBeadProfile = "1033"
                            strBeadLocation = "Cutlite"
                        End If

                    End If
                ElseIf bIsPivotDoor = True Then
                    ' As in the named-series pivot table, the location is always "Square (S4S)",
                    ' and a bead answer outside the three cases leaves the profile empty.
                    strBeadLocation = "Square (S4S)"
                    If strGlassThickness = "Triple Glazed" Or strGlasstype.Contains("Triple") Or bIsTripleGlazedOrThinner = True Then
                        ' In the triple set only the Square (S4S) case shares a code with the
                        ' named-series table; the non-triple set matches it for all three cases.
                        Select Case strCasingProfile
                            Case "Beveled"
                                strBeadProfile = "????"
                            Case "Ovolo"
                                strBeadProfile = "????"
                            Case "Square (S4S)"
                                strBeadProfile = "6329"
                        End Select
                    Else
                        Select Case strCasingProfile
                            Case "Beveled"
                                strBeadProfile = "7538"
                            Case "Ovolo"
                                strBeadProfile = "7540"
                            Case "Square (S4S)"
                                strBeadProfile = "7539"
                        End Select
                    End If
                ElseIf strPanelStickingWidth = 0.625 Then
                    ' Main table for a 5/8" sticking, keyed by the bead answer. For example, a
                    ' Beveled bead on a non-2 1/4" panel with non-single glass in a casement
                    ' flagged by the casement rule skips the model-specific tests. It is not a
                    ' slider, so it ends as 6321 with a "Beveled" location.
                    Select Case strCasingProfile
                        Case "Beveled"
                            ' The first model literal with double glazing takes 1077, and the
                            ' through-bar variant switches the location to Square (S4S).
                            If strModel = "Majesta" And (strGlassThickness = "Double Glazed" Or strGlasstype.Contains("Insulated") Or (bIsDoubleGlazed = True)) Then
                                strBeadProfile = "1077"
                                strBeadLocation = "Beveled"
                                If bIsSRThruBar = True Then
                                    strBeadProfile = "6325"
                                    strBeadLocation = "Square (S4S)"
                                End If
                            ElseIf strPanelThickness <> "2 1/4""" And Not strGlasstype.Contains("Single") And bIsSingleGlazed = False Then
                                ' The base is 1006. A model containing either listed substring,
                                ' when not triple, becomes 1057. The through-bar codes below then
                                ' replace both, checked slider-triple first, then slider, then
                                ' that model.
                                strBeadProfile = "1006"
                                strBeadLocation = "Beveled"
                                If (strModel.Contains("XL Crank Out") Or strModel.Contains("EP")) And Not strGlassThickness = "Triple Glazed" And bIsTripleGlazedOrThinner = False Then
                                    strBeadProfile = "1057"
                                    strBeadLocation = "Square (S4S)"
                                End If
                                If bIsSRThruBar = True Then
                                    If bIsSlider = True And (strGlassThickness = "Triple Glazed" Or bIsTripleGlazedOrThinner = True) Then
                                        strBeadProfile = "6321"
                                        strBeadLocation = "Beveled"
                                    ElseIf bIsSlider = True Then
                                        strBeadProfile = "6320"
                                        strBeadLocation = "Beveled"
                                    ElseIf (strModel.Contains("XL Crank Out") Or strModel.Contains("EP")) And Not strGlassThickness = "Triple Glazed" And bIsTripleGlazedOrThinner = False Then
                                        strBeadProfile = "6331"
                                        strBeadLocation = "Beveled"
                                        ' Lami34 and Lami44 are not in the laminated list, so they
                                        ' can reach this model test and take 7580 instead of 6331.
                                        If strSubUnitGlassType = "Lami34" Or strSubUnitGlassType = "Lami44" Then
                                            strBeadProfile = "7580"
                                            strBeadLocation = "Beveled"
                                        End If

                                    Else
                                        strBeadProfile = "6321"
                                        strBeadLocation = "Beveled"
                                    End If
                                End If
                            ElseIf strPanelThickness <> "2 1/4""" And (strGlasstype.Contains("Single") Or bIsSingleGlazed) Then
                                ' Single glazing on a non-2 1/4" panel takes the square 1057 code,
                                ' or the beveled 1008 for the "Traditional" model; the through-bar
                                ' pair is 6331 and 6320 respectively.
                                strBeadProfile = "1057"
                                strBeadLocation = "Square (S4S)"
                                If strModel = "Traditional" Then
                                    strBeadProfile = "1008"
                                    strBeadLocation = "Beveled"
                                End If
                                If bIsSRThruBar = True Then
                                    strBeadProfile = "6331"
                                    strBeadLocation = "Square (S4S)"
                                    If strModel = "Traditional" Then
                                        strBeadProfile = "6320"
                                        strBeadLocation = "Beveled"
                                    End If
                                End If
                            ElseIf strPanelThickness = "2 1/4""" And (strGlassThickness = "Triple Glazed" Or bIsTripleGlazedOrThinner = True) Then
                                ' A 2 1/4" panel with triple or thick/laminated glass reuses the
                                ' non-single codes 1006/6321.
                                strBeadProfile = "1006"
                                strBeadLocation = "Beveled"
                                If bIsSRThruBar = True Then
                                    strBeadProfile = "6321"
                                    strBeadLocation = "Beveled"
                                End If
                            ElseIf strPanelThickness = "2 1/4""" And strSashConstruction = "Floating Panel" Then
                                ' A 2 1/4" panel with floating-panel sash construction that is not
                                ' triple uses 1008, and 6320 with the through-bar flag.
                                strBeadProfile = "1008"
                                strBeadLocation = "Beveled"
                                If bIsSRThruBar = True Then
                                    strBeadProfile = "6320"
                                    strBeadLocation = "Beveled"
                                End If
                            ElseIf bIsSlidingDoor = True Then
                                ' Sliding doors reaching here take 1077, 6325 with the through-bar
                                ' flag, and finally 6973 for impact performance, which overrides
                                ' both.
                                strBeadProfile = "1077"
                                strBeadLocation = "Beveled"
                                If bIsSRThruBar = True Then
                                    strBeadProfile = "6325"
                                    strBeadLocation = "Square (S4S)"
                                End If
                                If strPerformance.Contains("Impact") Then
                                    ' The numeric literal is converted implicitly to the string
                                    ' "6973", the same code the impact casing table uses for
                                    ' sliding doors.
                                    strBeadProfile = 6973
                                    strBeadLocation = "Square (S4S)"
                                End If
                            Else
                                ' The catch-all is 1057. The through-bar code depends on panel
                                ' style: the pet-portal style gets 6345 and every other style
                                ' 6331.
                                strBeadProfile = "1057"
                                strBeadLocation = "Square (S4S)"
                                If bIsSRThruBar = True Then
                                    If strPanelStyle <> "1 Lite Over Pet Portal" Then
                                        strBeadProfile = "6331"
                                        strBeadLocation = "Square (S4S)"
                                    Else
                                        strBeadProfile = "6345"
                                        strBeadLocation = "Square (S4S)"
                                    End If
                                End If
                            End If
                        Case "Ovolo"
                            ' Ovolo mirrors the Beveled table with Ovolo codes, and adds two
                            ' model-specific cases for the "Craftsman" model ahead of the general
                            ' glazing tests.
                            If strModel = "Majesta" And (strGlassThickness = "Double Glazed" Or strGlasstype.Contains("Insulated") Or (bIsDoubleGlazed = True)) Then
                                strBeadProfile = "1078"
                                strBeadLocation = "Ovolo"
                                If bIsSRThruBar = True Then
                                    strBeadProfile = "6326"
                                    strBeadLocation = "Square (S4S)"
                                End If
                            ElseIf strPanelThickness = "2 1/4""" And strModel = "Craftsman" Then
                                ' The 2 1/4" "Craftsman" case has no through-bar variant, so 1905
                                ' stands whatever the flag is.
                                strBeadProfile = "1905"
                                strBeadLocation = "Ovolo"
                            ElseIf strPanelThickness <> "2 1/4""" And strModel = "Craftsman" Then
                                ' On thinner panels the "Craftsman" model gets 1036, or 6324 with
                                ' the through-bar flag, before the glazing tests are reached.
                                strBeadProfile = "1036"
                                strBeadLocation = "Ovolo"
                                If bIsSRThruBar = True Then
                                    strBeadProfile = "6324"
                                    strBeadLocation = "Ovolo"
                                End If
                            ElseIf strPanelThickness <> "2 1/4""" And Not strGlasstype.Contains("Single") And bIsSingleGlazed = False Then
                                ' The non-single Ovolo case follows the same order as Beveled:
                                ' base 1036, 1056 for the substring models, then slider-triple
                                ' 6324, slider 6316, substring models 6332, otherwise 6324.
                                strBeadProfile = "1036"
                                strBeadLocation = "Ovolo"
                                If (strModel.Contains("XL Crank Out") Or strModel.Contains("EP")) And Not strGlassThickness = "Triple Glazed" And bIsTripleGlazedOrThinner = False Then
                                    strBeadProfile = "1056"
                                    strBeadLocation = "Square (S4S)"
                                End If
                                If bIsSRThruBar = True Then
                                    If bIsSlider = True And (strGlassThickness = "Triple Glazed" Or bIsTripleGlazedOrThinner = True) Then
                                        strBeadProfile = "6324"
                                        strBeadLocation = "Ovolo"
                                    ElseIf bIsSlider = True Then
                                        strBeadProfile = "6316"
                                        strBeadLocation = "Ovolo"
                                    ElseIf (strModel.Contains("XL Crank Out") Or strModel.Contains("EP")) And Not strGlassThickness = "Triple Glazed" And bIsTripleGlazedOrThinner = False Then
                                        strBeadProfile = "6332"
                                        strBeadLocation = "Square (S4S)"
                                    Else
                                        strBeadProfile = "6324"
                                        strBeadLocation = "Ovolo"
                                    End If
                                End If
                            ElseIf strPanelThickness <> "2 1/4""" And (strGlasstype.Contains("Single") Or bIsSingleGlazed) Then
                                ' Single glazing takes square 1056, or 1905 Ovolo for
                                ' "Traditional"; the through-bar pair is 6332 and 6316.
                                strBeadProfile = "1056"
                                strBeadLocation = "Square (S4S)"
                                If strModel = "Traditional" Then
                                    strBeadProfile = "1905"
                                    strBeadLocation = "Ovolo"
                                End If
                                If bIsSRThruBar = True Then
                                    strBeadProfile = "6332"
                                    strBeadLocation = "Square (S4S)"
                                    If strModel = "Traditional" Then
                                        strBeadProfile = "6316"
                                        strBeadLocation = "Ovolo"
                                    End If
                                End If
                            ElseIf strPanelThickness = "2 1/4""" And (strGlassThickness = "Triple Glazed" Or bIsTripleGlazedOrThinner = True) Then
                                ' A 2 1/4" panel with triple glass uses 1036/6324. Non-triple 2
                                ' 1/4" panels skip the floating-panel case that Beveled has and
                                ' continue to the sliding-door test.
                                strBeadProfile = "1036"
                                strBeadLocation = "Ovolo"
                                If bIsSRThruBar = True Then
                                    strBeadProfile = "6324"
                                    strBeadLocation = "Ovolo"
                                End If


                            ElseIf bIsSlidingDoor = True Then
                                ' Sliding doors take 1078, 6326 with the through-bar flag, and
                                ' 6974 for impact, which is applied last and wins.
                                strBeadProfile = "1078"
                                strBeadLocation = "Ovolo"
                                If bIsSRThruBar = True Then
                                    strBeadProfile = "6326"
                                    strBeadLocation = "Square (S4S)"
                                End If
                                If strPerformance.Contains("Impact") Then
                                    strBeadProfile = "6974"
                                    strBeadLocation = "Square (S4S)"
                                End If
                            Else
                                ' Every other Ovolo case takes square 1056, or 6332 with the
                                ' through-bar flag.
                                strBeadProfile = "1056"
                                strBeadLocation = "Square (S4S)"
                                If bIsSRThruBar = True Then
                                    strBeadProfile = "6332"
                                    strBeadLocation = "Square (S4S)"
                                End If
                            End If

                        Case "Square", "Square (S4S)"
                            ' "Square" and "Square (S4S)" share one table with the same structure
                            ' as Ovolo, including the two "Craftsman" cases, but with Square codes
                            ' throughout.
                            If strModel = "Majesta" And (strGlassThickness = "Double Glazed" Or strGlasstype.Contains("Insulated") Or (bIsDoubleGlazed = True)) Then
                                strBeadProfile = "1267"
                                strBeadLocation = "Square (S4S)"
                                If bIsSRThruBar = True Then
                                    strBeadProfile = "6329"
                                    strBeadLocation = "Square (S4S)"
                                End If

                            ElseIf strPanelThickness = "2 1/4""" And strModel = "Craftsman" Then
                                ' As with Ovolo, the 2 1/4" "Craftsman" case ignores the
                                ' through-bar flag.
                                strBeadProfile = "1927"
                                strBeadLocation = "Square (S4S)"
                            ElseIf strPanelThickness <> "2 1/4""" And strModel = "Craftsman" Then
                                strBeadProfile = "1062"
                                strBeadLocation = "Square (S4S)"
                                If bIsSRThruBar = True Then
                                    strBeadProfile = "6335"
                                    strBeadLocation = "Square (S4S)"
                                End If
                            ElseIf strPanelThickness <> "2 1/4""" And Not strGlasstype.Contains("Single") And bIsSingleGlazed = False Then
                                ' Non-single glass is ordered as before: base 1076, 1531 for the
                                ' substring models, then through-bar codes 6323, 6322, 6329 or
                                ' 6323.
                                strBeadProfile = "1076"
                                strBeadLocation = "Square (S4S)"
                                If (strModel.Contains("XL Crank Out") Or strModel.Contains("EP")) And Not strGlassThickness = "Triple Glazed" And bIsTripleGlazedOrThinner = False Then
                                    strBeadProfile = "1531"
                                    strBeadLocation = "Square (S4S)"
                                End If
                                If bIsSRThruBar = True Then
                                    If bIsSlider = True And (strGlassThickness = "Triple Glazed" Or bIsTripleGlazedOrThinner = True) Then
                                        strBeadProfile = "6323"
                                        strBeadLocation = "Square (S4S)"
                                    ElseIf bIsSlider = True Then
                                        strBeadProfile = "6322"
                                        strBeadLocation = "Square (S4S)"
                                    ElseIf (strModel.Contains("XL Crank Out") Or strModel.Contains("EP")) And Not strGlassThickness = "Triple Glazed" And bIsTripleGlazedOrThinner = False Then
                                        strBeadProfile = "6329"
                                        strBeadLocation = "Square (S4S)"
                                    Else
                                        strBeadProfile = "6323"
                                        strBeadLocation = "Square (S4S)"
                                    End If
                                End If
                            ElseIf strPanelThickness <> "2 1/4""" And (strGlasstype.Contains("Single") Or bIsSingleGlazed) Then
                                ' Single glazing takes 1079, or 1081 for "Traditional"; the
                                ' through-bar pair is 6329 and 6322.
                                strBeadProfile = "1079"
                                strBeadLocation = "Square (S4S)"
                                If strModel = "Traditional" Then
                                    strBeadProfile = "1081"
                                    strBeadLocation = "Square (S4S)"
                                End If
                                If bIsSRThruBar = True Then
                                    strBeadProfile = "6329"
                                    strBeadLocation = "Square (S4S)"
                                    If strModel = "Traditional" Then
                                        strBeadProfile = "6322"
                                        strBeadLocation = "Square (S4S)"
                                    End If
                                End If
                            ElseIf strPanelThickness = "2 1/4""" And (strGlassThickness = "Triple Glazed" Or bIsTripleGlazedOrThinner = True) Then
                                strBeadProfile = "1076"
                                strBeadLocation = "Square (S4S)"
                                If bIsSRThruBar = True Then
                                    strBeadProfile = "6323"
                                    strBeadLocation = "Square (S4S)"
                                End If
                            ElseIf bIsSlidingDoor = True Then
                                ' Unlike the Beveled and Ovolo tables, Square sliding doors have
                                ' no impact override and end as 1267 or 6329.
                                strBeadProfile = "1267"
                                strBeadLocation = "Square (S4S)"
                                If bIsSRThruBar = True Then
                                    strBeadProfile = "6329"
                                    strBeadLocation = "Square (S4S)"
                                End If

                            Else
                                ' The catch-all for Square is 1531, or 6329 with the through-bar
                                ' flag.
                                strBeadProfile = "1531"
                                strBeadLocation = "Square (S4S)"
                                If bIsSRThruBar = True Then
                                    strBeadProfile = "6329"
                                    strBeadLocation = "Square (S4S)"
                                End If
                            End If
                        Case "Impact - Beveled", "Impact - Ovolo", "Impact - Square (S4S)", "Secure Glazed - Beveled", "Secure Glazed - Ovolo", "Secure Glazed - Square (S4S)"
                            ' Impact and secure bead answers share one table. The Contains tests
                            ' on "Bevel", "Ovolo" and "Square (S4S)" pick the code within each
                            ' family. Each case is chosen first by panel thickness and glazing,
                            ' then by the radius-head-glass flag.
                            If strPanelThickness = "2 1/4""" And (strGlassThickness = "Triple Glazed" Or bIsTripleGlazedOrThinner = True) Then
                                ' Radius-head glass uses 1138/1129/1145 and other glass uses
                                ' 1900/1087/1145, so only the Square (S4S) variant is the same
                                ' either way.
                                If bIsRadiusHeadGlass = True Then
                                    If strCasingProfile.Contains("Bevel") Then
                                        strBeadProfile = "1138"
                                        strBeadLocation = "Beveled"
                                    ElseIf strCasingProfile.Contains("Ovolo") Then
                                        strBeadProfile = "1129"
                                        strBeadLocation = "Ovolo"
                                    ElseIf strCasingProfile.Contains("Square (S4S)") Then
                                        strBeadProfile = "1145"
                                        strBeadLocation = "Square (S4S)"
                                    End If
                                Else
                                    If strCasingProfile.Contains("Bevel") Then
                                        strBeadProfile = "1900"
                                        strBeadLocation = "Beveled"
                                    ElseIf strCasingProfile.Contains("Ovolo") Then
                                        strBeadProfile = "1087"
                                        strBeadLocation = "Ovolo"
                                    ElseIf strCasingProfile.Contains("Square (S4S)") Then
                                        strBeadProfile = "1145"
                                        strBeadLocation = "Square (S4S)"
                                    End If
                                End If
                            ElseIf (strPanelThickness = "2 1/4""" Or strModel = "Majesta" Or strModel = "Match XL Crank Out Profile") And Not strGlasstype.Contains("Single") And bIsSingleGlazed = False Then
                                ' Reached for 2 1/4" panels, the first model literal or the
                                ' matched-profile model, when the glass is not single. The radius
                                ' flag again selects between two code sets.
                                If bIsRadiusHeadGlass = True Then
                                    If strCasingProfile.Contains("Bevel") Then
                                        strBeadProfile = "1128"
                                        strBeadLocation = "Beveled"
                                    ElseIf strCasingProfile.Contains("Ovolo") Then
                                        strBeadProfile = "1152"
                                        strBeadLocation = "Square (S4S)"
                                    ElseIf strCasingProfile.Contains("Square (S4S)") Then
                                        strBeadProfile = "1153"
                                        strBeadLocation = "Square (S4S)"
                                    End If
                                Else
                                    If strCasingProfile.Contains("Bevel") Then
                                        strBeadProfile = "1075"
                                        strBeadLocation = "Beveled"
                                    ElseIf strCasingProfile.Contains("Ovolo") Then
                                        strBeadProfile = "1152"
                                        strBeadLocation = "Square (S4S)"
                                    ElseIf strCasingProfile.Contains("Square (S4S)") Then
                                        strBeadProfile = "1075"
                                        strBeadLocation = "Square (S4S)"
                                    End If
                                End If
                                ' A sliding door replaces whatever the radius choice produced with
                                ' 6973, 6974 or 7530 by bead shape, always with a Square (S4S)
                                ' location.
                                If bIsSlidingDoor = True Then
                                    If strCasingProfile.Contains("Bevel") Then
                                        strBeadProfile = "6973"
                                        strBeadLocation = "Square (S4S)"
                                    ElseIf strCasingProfile.Contains("Ovolo") Then
                                        strBeadProfile = "6974"
                                        strBeadLocation = "Square (S4S)"
                                    ElseIf strCasingProfile.Contains("Square (S4S)") Then
                                        strBeadProfile = "7530"
                                        strBeadLocation = "Square (S4S)"
                                    End If
                                End If
                            ElseIf strPanelThickness = "2 1/4""" Then
                                ' Reached only by single-glazed 2 1/4" subunits. Seven Lami codes
                                ' share 1089, and other glass is chosen by bead shape.
                                Select Case strSubUnitGlassType
                                    Case "Lami7", "Lami8", "Lami10", "Lami11", "Lami12", "Lami17", "Lami19"
                                        strBeadProfile = "1089"
                                        strBeadLocation = "Square (S4S)"
                                        ' Jumps straight to the return step. Nothing runs between
                                        ' here and that label, so the result is the same as
                                        ' leaving the Select normally.
                                        GoTo BreakProfile
                                    Case Else
                                        If strCasingProfile.Contains("Bevel") Then
                                            strBeadProfile = "1074"
                                            strBeadLocation = "Square (S4S)"
                                        ElseIf strCasingProfile.Contains("Ovolo") Then
                                            strBeadProfile = "1154"
                                            strBeadLocation = "Square (S4S)"
                                        ElseIf strCasingProfile.Contains("Square (S4S)") Then
                                            strBeadProfile = "1155"
                                            strBeadLocation = "Square (S4S)"
                                        End If
                                        GoTo BreakProfile
                                End Select
                            ElseIf strPanelThickness <> "2 1/4""" And Not strGlasstype.Contains("Single") And bIsSingleGlazed = False Then
                                ' Non-single glass on a thinner panel reuses the codes of the 2
                                ' 1/4" triple case, including the radius-head split.
                                If bIsRadiusHeadGlass = True Then
                                    If strCasingProfile.Contains("Bevel") Then
                                        strBeadProfile = "1138"
                                        strBeadLocation = "Beveled"
                                    ElseIf strCasingProfile.Contains("Ovolo") Then
                                        strBeadProfile = "1129"
                                        strBeadLocation = "Ovolo"
                                    ElseIf strCasingProfile.Contains("Square (S4S)") Then
                                        strBeadProfile = "1145"
                                        strBeadLocation = "Square (S4S)"
                                    End If
                                Else
                                    If strCasingProfile.Contains("Bevel") Then
                                        strBeadProfile = "1900"
                                        strBeadLocation = "Beveled"
                                    ElseIf strCasingProfile.Contains("Ovolo") Then
                                        strBeadProfile = "1087"
                                        strBeadLocation = "Ovolo"
                                    ElseIf strCasingProfile.Contains("Square (S4S)") Then
                                        strBeadProfile = "1145"
                                        strBeadLocation = "Square (S4S)"
                                    End If
                                End If
                            Else
                                ' The remaining case is single glazing on a thinner panel. Two
                                ' groups of Lami codes and a default each map the three bead
                                ' shapes to their own codes.
                                Select Case strSubUnitGlassType
                                    ' Lami7, Lami8 and Lami19 fall to the second group, and any
                                    ' other glass type, laminated or not, falls to the default
                                    ' group.
                                    Case "Lami12", "Lami11", "Lami17", "Lami10"
                                        If strCasingProfile.Contains("Bevel") Then
                                            strBeadProfile = "1061"
                                            strBeadLocation = "Beveled"
                                        ElseIf strCasingProfile.Contains("Ovolo") Then
                                            strBeadProfile = "1150"
                                            strBeadLocation = "Square (S4S)"
                                        ElseIf strCasingProfile.Contains("Square (S4S)") Then
                                            strBeadProfile = "1151"
                                            strBeadLocation = "Square (S4S)"
                                        End If
                                    Case "Lami7", "Lami8", "Lami19"
                                        If strCasingProfile.Contains("Bevel") Then
                                            strBeadProfile = "1060"
                                            strBeadLocation = "Beveled"
                                        ElseIf strCasingProfile.Contains("Ovolo") Then
                                            strBeadProfile = "1148"
                                            strBeadLocation = "Square (S4S)"
                                        ElseIf strCasingProfile.Contains("Square (S4S)") Then
                                            strBeadProfile = "1149"
                                            strBeadLocation = "Square (S4S)"
                                        End If
                                    Case Else
                                        If strCasingProfile.Contains("Bevel") Then
                                            strBeadProfile = "1055"
                                            strBeadLocation = "Square (S4S)"
                                        ElseIf strCasingProfile.Contains("Ovolo") Then
                                            strBeadProfile = "1146"
                                            strBeadLocation = "Square (S4S)"
                                        ElseIf strCasingProfile.Contains("Square (S4S)") Then
                                            strBeadProfile = "1147"
                                            strBeadLocation = "Square (S4S)"
                                        End If
                                End Select

                            End If
                        Case "Custom"
                            ' A Custom bead whose custom number was hidden or empty ends here with
                            ' a 9999 code and an "Unknown" location.
                            strBeadProfile = "9999"
                            strBeadLocation = "Unknown"
                    End Select
                Else
                    ' Fallback table for sticking widths other than 5/8": non-single glass, then
                    ' the "Craftsman" model, then single glazing each choose a code within the
                    ' bead shape.
                    Select Case strCasingProfile
                        Case "Beveled"
                            ' Beveled differs from the other shapes: any single-glazed unit,
                            ' whatever the model, takes 1012, while "Craftsman" applies only to
                            ' non-single glass.
                            If Not strGlasstype.Contains("Single") And bIsSingleGlazed = False And Not strModel = "Craftsman" Then
                                strBeadProfile = "1064"
                                strBeadLocation = "Beveled"
                            ElseIf Not strGlasstype.Contains("Single") And bIsSingleGlazed = False Then
                                strBeadProfile = "1346"
                                strBeadLocation = "Cutlite"
                            Else
                                strBeadProfile = "1012"
                                strBeadLocation = "Cutlite"
                            End If
                        Case "Ovolo"
                            ' For Ovolo and Square, the "Craftsman" model wins over single
                            ' glazing. A single-glazed "Craftsman" unit gets 1063 or 1819 rather
                            ' than the single-glazed code.
                            If Not strGlasstype.Contains("Single") And bIsSingleGlazed = False And Not strModel = "Craftsman" Then
                                strBeadProfile = "1033"
                                strBeadLocation = "Cutlite"
                            ElseIf strModel <> "Craftsman" Then
                                strBeadProfile = "1029"
                                strBeadLocation = "Cutlite"
                            Else
                                strBeadProfile = "1063"
                                strBeadLocation = "Ovolo"
                            End If
                        Case "Square", "Square (S4S)"
                            ' Square follows the Ovolo pattern with 1533 for non-single glass,
                            ' 1534 for other single-glazed models, and 1819 for "Craftsman".
                            If Not strGlasstype.Contains("Single") And bIsSingleGlazed = False And Not strModel = "Craftsman" Then
                                strBeadProfile = "1533"
                                strBeadLocation = "Square (S4S)"
                            ElseIf strModel <> "Craftsman" Then
                                strBeadProfile = "1534"
                                strBeadLocation = "Square (S4S)"
                            Else
                                strBeadProfile = "1819"
                                strBeadLocation = "Square (S4S)"
                            End If
                        Case "Custom"
                            ' As in the sticking-width table, an unresolved Custom bead yields
                            ' 9999 with an "Unknown" location.
                            strBeadProfile = "9999"
                            strBeadLocation = "Unknown"
                    End Select
                End If
            End If
        End If
' Reached by normal flow and by both jumps from the single-glazed 2 1/4" impact case; only the
' early custom-number return bypasses it.
BreakProfile:
        ' Exact, case-sensitive match; the location may be empty when a branch set only the
        ' profile or nothing at all.
        If strRetrun = "PDLCopeType" Then Return strBeadLocation
        ' Every other strRetrun value returns the profile code, which is empty when no table
        ' matched.
        Return strBeadProfile
    End Function

End Class
