' Builds one purchased interior divided-lite grille part for a single glass of a window and
' attaches it to the given multilevel bill of materials, together with a long, fixed-order list of
' name/value instructions. The method reads the window's unit, glass and grille answers and works
' out the per-side glass insets from window type, glazing and frame. From those insets it derives
' the grille and OSM sizes. It then turns the grille pattern code and the glass's bar answers into
' a pattern name and lite counts, and measures bar positions from the window's grille pattern.
' Finally it prices the grille from lookup rates and lite counts, and adds finish, description and
' lead-time entries. The part is placed in the BOM before any instruction is attached, so every
' later entry lands on that part in the order the code reaches it.
Imports WeltaRia
Imports TormeVex


Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits VSAPKLibrary
    ''' <summary>
    ''' Takes all sizes and answers from oWindow and oGlass and records its whole result as one new
    ''' part in GrilleBOM. Nothing is returned, so callers see the outcome only through that part
    ''' and its instructions.
    ''' </summary>
    Public Sub AddPurchasedInteriorPDLPartAndInstructions(ByVal oWindow As Window, ByVal oGlass As Glass, ByVal GrilleBOM As MultilevelBom, ByVal WhichSide As String)

        ' Part number and quantity are fixed, so each call adds exactly one part of quantity 1
        ' whatever the glass or pattern. Calling it twice for the same glass adds two parts.
        Const PartNumber As String = "PDL-FrontLine"
        Const qty As Single = 1

        Dim PDLPart As New MultilevelBomPart(PartNumber, qty)
        PDLPart.Description = "PDL purchased from FrontLine"
        PDLPart.SpecialOrder = True
        ' The part is added to the BOM before its instructions exist. Because PDLPart keeps the
        ' same object, every later Instructions.Add still lands on the listed part.
        GrilleBOM.Parts.Add(PDLPart)

        ' This entry is added ahead of every EDI entry, so it is always the part's first
        ' instruction.
        PDLPart.Instructions.Add(New MultilevelBomInstruction("2179W - FrontLine PDL", "PDL"))

        Dim instruction As MultilevelBomInstruction
        instruction = Nothing

        ' gb1 and gb2 are the per-side insets taken off the glass width and height. Each is
        ' subtracted twice, once per edge, for the grille size, and each also sets the zero point
        ' for bar dimensions. They start at 0.53125 and are then overwritten or adjusted by the
        ' casement, hung/slider, door, hinging, direct-set and IsVistaLuxe rules below, in that
        ' order. A later rule therefore either replaces or stacks on an earlier one.
        Dim gb1 As Single = 0.53125
        Dim gb2 As Single = 0.53125
        ' The -999 starting values are never read; each of these is assigned before it is used
        ' further down.
        Dim tmpWidth As Single = -999
        Dim tmpHeight As Single = -999
        Dim vBarWidth As Single = -999
        Dim vBarHeight As Single = -999
        ' Hold the fraction text of the grille width and height; they appear only in the purchase
        ' description.
        Dim strDivWidth$
        Dim strDivHeight$

        Dim strGrillePattern As String
        Dim strBarShape As String 'combination of bar profile and bar size
        Dim strBarSize As String
        Dim strBarProfile As String
        Dim strSash As String
        Dim strFrame As String


        Dim strSolidness As String = ""

        Dim strFrontLaminateFlg As String

        ' The inset and bar-layout rules below test these flags inside If/ElseIf chains, so within
        ' each chain the first matching branch decides, even if a later flag would also match.
        Dim IsDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(oWindow)
        Dim IsSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(oWindow)
        Dim IsDoubleSlider As Boolean = CSSharedFunctions.CC_IsDoubleSlider(oWindow)
        Dim IsSingleSlider As Boolean = CSSharedFunctions.CC_IsSingleSlider(oWindow)
        Dim IsTripleSlider As Boolean = CSSharedFunctions.CC_IsTripleSlider(oWindow)
        Dim IsPictureSlider As Boolean = CSSharedFunctions.CC_IsPictureSlider(oWindow)
        Dim IsDoubleSingleHungTransom As Boolean = CSSharedFunctions.CC_IsDoubleSingleHungTransom(oWindow)
        Dim IsDoubleHungTransom As Boolean = CSSharedFunctions.CC_IsDoubleHungTransom(oWindow)
        Dim IsSingleHungTransom As Boolean = CSSharedFunctions.CC_IsSingleHungTransom(oWindow)
        Dim IsDoubleSingleHungStudio As Boolean = CSSharedFunctions.CC_IsDoubleSingleHungStudio(oWindow)
        Dim IsDoubleHungStudio As Boolean = CSSharedFunctions.CC_IsDoubleHungStudio(oWindow)
        Dim IsSingleHungStudio As Boolean = CSSharedFunctions.CC_IsSingleHungStudio(oWindow)
        Dim IsWindquest As Boolean = CSSharedFunctions.CC_IsWindquest(oWindow)
        Dim IsVistaLuxe As Boolean = CSSharedFunctions.CC_IsVistaLuxe(oWindow)
        Dim IsCasement As Boolean = CSSharedFunctions.CC_IsCasement(oWindow)
        Dim IsAwning As Boolean = CSSharedFunctions.CC_IsAwning(oWindow)
        Dim IsFrenchCasement As Boolean = CSSharedFunctions.CC_IsFrenchCasement(oWindow)
        Dim IsCasementAwningPicture As Boolean = CSSharedFunctions.CC_IsCasementAwningPicture(oWindow)
        Dim IsCasementAwningTransom As Boolean = CSSharedFunctions.CC_IsCasementAwningTransom(oWindow)
        Dim IsCasementBay As Boolean = CSSharedFunctions.CC_IsCasementBay(oWindow)
        Dim IsCasementBow As Boolean = CSSharedFunctions.CC_IsCasementBow(oWindow)
        Dim IsSDAXtreme As Boolean = CSSharedFunctions.CC_IsVistaLuxeCasementAwningDirectSet(oWindow)
        Dim IsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(oWindow)

        ' hasSingGlaz gathers several separate reasons to treat the glass as single glazed. It is
        ' only ever switched on, never back off, and it later decides the OSM size and the endwork
        ' code.
        Dim hasSingGlaz As Boolean = False
        Dim XLattic As Boolean = False
        Dim isGrilleType2PaneReplacement As Boolean = False
        Dim VistaLuxeDirectSetCasement As Boolean = False


        'Grille, OSM and Surround Section----------------------------------------------------------
        Dim strHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        ' Every unit and glass answer is a back-end value compared below by exact string match. A
        ' value spelled differently from these literals fails every test and leaves the defaults
        ' in place.
        strSash = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
        Dim strPanelThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True, "")
        strFrame = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")
        Dim strPanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")
        Dim strUnitModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        Dim strGlassGlass As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True, "")

        Dim strGlassType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True, "")
        Dim strGlassBead As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glazing Bead", True, "")

        ' Bar size and interior bar profile come from the window's grille question set, not from
        ' oGlass, so every glass of the window shares them. They pick the profile table entry, the
        ' price rate column and the description text.
        strBarSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.Grilleapp.Questions("Bar Size"), True, "")
        strBarProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.Grilleapp.Questions("Bar Profile - Interior"), True, "")

        ' ColorFinish drives the "Primed Latex" finish and primed price rules, while the Species
        ' field read next drives species naming, the species multiplier and lead time.
        Dim strSpecies As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Performance Divided Lites", "Interior", True).ColorFinish


        Dim strInteriorSpeciesOnly As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Performance Divided Lites", "Interior", True).Species
        ' Maps the species answer to the name used for EDI Species, the multiplier key, the
        ' description and the lead-time test; for example "Mixed Grain Fir" becomes "Douglas Fir".
        ' A species not listed passes through unchanged, so an answer of "Pine" stays "Pine",
        ' which is the value the multiplier and lead-time rules look for.
        Select Case strInteriorSpeciesOnly
            Case "Vertical Grain Fir", "Mixed Grain Fir", "Fir"
                strInteriorSpeciesOnly = "Douglas Fir"
            Case "Oak"
                strInteriorSpeciesOnly = "Red Oak"
            Case "Mahogany (African)"
                strInteriorSpeciesOnly = "Mahogany"
            Case "Knotty Alder"
                strInteriorSpeciesOnly = "Alder"
            Case "Knotty Pine"
                strInteriorSpeciesOnly = "Pine"
            Case "Walnut"
                strInteriorSpeciesOnly = "Black Walnut"
        End Select

        ' The glass or glass-thickness answer "Single Glazed" counts unless the model is exactly
        ' "Traditional". The next lines add further cases: a model containing the tested names,
        ' the IsSDAXtreme flag, the listed crank-out and push-out models unless triple glazed, and
        ' a panel thickness of exactly 2 1/4" unless triple glazed.
        If (strGlassGlass = "Single Glazed" Or strGlassType = "Single Glazed") And Not strUnitModel = "Traditional" Then hasSingGlaz = True
        If strUnitModel.Contains("Majesta") Then hasSingGlaz = True
        If IsSDAXtreme Then hasSingGlaz = True
        If (strUnitModel.Contains("XL Crank Out") Or strUnitModel.Contains("EP Crank Out") Or strUnitModel.Contains("EP Push Out")) AndAlso strGlassType <> "Triple Glazed" Then hasSingGlaz = True
        If strPanelThickness = "2 1/4""" AndAlso strGlassType <> "Triple Glazed" Then hasSingGlaz = True
        ' Casement-family windows widen both insets to 0.546875. A 30-wide glass then gives a
        ' grille width of 30 - 2 × 0.546875 = 28.90625 instead of 28.9375.
        If IsCasement Or IsAwning Or IsCasementAwningPicture Or IsCasementAwningTransom Or IsCasementBay Or IsCasementBow Then
            gb1 = 0.546875
            gb2 = 0.546875
        End If
        ' Hung and slider windows get the same wider inset only for square interior bars on
        ' single-glazed or square-bead glass. hasSingGlaz is read here before the direct-set rule
        ' can turn it on, so a direct-set frame does not count toward this test.
        If strBarProfile = "Square (S4S)" And (hasSingGlaz Or strGlassBead.Contains("Square")) AndAlso (IsDoubleHung Or IsSingleHung Or IsDoubleHungStudio Or IsDoubleHungTransom Or IsDoubleSingleHungStudio Or IsDoubleSingleHungTransom Or IsSingleHungStudio Or IsSingleHungTransom Or IsSingleSlider Or IsDoubleSlider Or IsTripleSlider) Then
            gb1 = 0.546875
            gb2 = 0.546875
        End If
        ' Exterior doors replace whatever the earlier rules set. gb1 is 0.53125, and gb2 is
        ' 0.546875 for "Wood" sash or 0.515625 for any other sash material.
        If IsExteriorDoor Then
            If strSash = "Wood" Then
                gb1 = 0.53125
                gb2 = 0.546875
            Else
                gb1 = 0.53125
                gb2 = 0.515625
            End If
        End If
        ' Hinging "S" on a casement or awning with IsVistaLuxe set trims 0.03125 from the height
        ' inset only. This trim is lost if the direct-set rule below overwrites gb2.
        If (IsCasement Or IsAwning) And IsVistaLuxe And strHinging = "S" Then
            gb2 = gb2 - 0.03125
        End If
        ' strSurroundProfile stays "N/A" and goes out as EDI Surround Profile. The two
        ' profile-info strings keep "Unknown Profile" for any size/profile pair the table below
        ' does not list.
        Dim strLatch As String = "N/A"
        Dim strSurroundProfile As String = "N/A"
        Dim strBarProfileInfo As String = "Unknown Profile"
        Dim strSurroundProfileInfo As String = "Unknown Profile"

        ' Lookup keyed first by bar size, then by interior profile; nine size/profile pairs have
        ' entries. strSurroundProfileInfo is the value later sent as EDI Bar Profile; for example,
        ' 1 1/8" with "Beveled" gives the WD409 text.
        If strBarSize = "7/8""" Then
            If strBarProfile = "Beveled" Then
                strBarProfileInfo = "Milenix Profile 5850"
                strSurroundProfileInfo = "7/8"" Wood - WD213"
            ElseIf strBarProfile = "Ovolo" Then
                strBarProfileInfo = "Milenix Profile 5854"
                strSurroundProfileInfo = "7/8"" Wood - WD214"
            ElseIf strBarProfile = "Square (S4S)" Then
                strBarProfileInfo = "Milenix Profile 5879"
                strSurroundProfileInfo = "7/8"" Wood - WD215"
            End If
        ElseIf strBarSize = "1 1/8""" Then
            If strBarProfile = "Beveled" Then
                strBarProfileInfo = "Milenix Profile 5852"
                strSurroundProfileInfo = "1-1/8"" Wood - WD409"
            ElseIf strBarProfile = "Ovolo" Then
                strBarProfileInfo = "Milenix Profile 5856"
                strSurroundProfileInfo = "1-1/8"" Wood - WD410"
            ElseIf strBarProfile = "Square (S4S)" Then
                strBarProfileInfo = "Milenix Profile 5880"
                strSurroundProfileInfo = "1-1/8"" Wood - WD411"
            End If
        ElseIf strBarSize = "5/8""" Then
            If strBarProfile = "Beveled" Then
                strBarProfileInfo = "Milenix Profile 5851"
                strSurroundProfileInfo = "5/8"" Wood - WD108"
            ElseIf strBarProfile = "Ovolo" Then
                strBarProfileInfo = "Milenix Profile 5847"
                strSurroundProfileInfo = "5/8"" Wood - WD107"
            ElseIf strBarProfile = "Square (S4S)" Then
                strBarProfileInfo = "Milenix Profile 5878"
                strSurroundProfileInfo = "5/8"" Wood - WD109"
            End If
        End If

        ' A frame type containing "Direct Set" marks the glass as direct set and single glazed.
        ' The unit "Profile" answer is read only when its group and question exist and the
        ' question is visible. Unless that answer is "DHDS" or "BLDS", both insets become 0.59375,
        ' replacing every earlier rule including the door and hinging ones; an empty profile
        ' therefore also takes 0.59375.
        If (strFrame).Contains("Direct Set") Then
            VistaLuxeDirectSetCasement = True
            hasSingGlaz = True
            Dim VistaLuxeWeldableAddOnProfile As String = ""
            If Not oWindow.QuestionGroups("Unit") Is Nothing Then
                If Not oWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing Then
                    If oWindow.QuestionGroups("Unit").Questions("Profile").Visible Then
                        VistaLuxeWeldableAddOnProfile = oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString
                    End If
                End If
            End If
            If Not (VistaLuxeWeldableAddOnProfile = "DHDS" Or VistaLuxeWeldableAddOnProfile = "BLDS") Then
                gb1 = 0.59375
                gb2 = 0.59375
            End If
        End If

        ' This trims 0.015625 from both insets after every other rule, so it stacks on them.
        ' Example: a casement with hinging "S" and no direct set gets gb1 = 0.546875 - 0.015625 =
        ' 0.53125 and gb2 = 0.546875 - 0.03125 - 0.015625 = 0.5. A direct-set frame with another
        ' profile gets 0.59375 - 0.015625 = 0.578125 for both.
        If IsVistaLuxe Then
            gb1 = gb1 - 0.015625
            gb2 = gb2 - 0.015625

        End If

        'EDI Component Type
        instruction = New MultilevelBomInstruction("EDI Component Type", "Complete Assembly")
        PDLPart.Instructions.Add(instruction)

        ' Grille width is the glass width less the inset on both sides; for example, width 30 with
        ' gb1 0.53125 gives 30 - 1.0625 = 28.9375. The numeric value goes out as EDI Grille Width,
        ' while the fraction text in steps of 0.015625 is kept for the description.
        tmpWidth = oGlass.Width - (gb1 * 2)
        strDivWidth = GeneralMath.ConvertDecimalToFraction(tmpWidth, 0.015625)
        instruction = New MultilevelBomInstruction("EDI Grille Width", tmpWidth)
        PDLPart.Instructions.Add(instruction)

        ' Height follows the same rule with gb2; for example, height 20 with gb2 0.5 gives 19.
        tmpHeight = oGlass.Height - (gb2 * 2)
        strDivHeight = GeneralMath.ConvertDecimalToFraction(tmpHeight, 0.015625)
        instruction = New MultilevelBomInstruction("EDI Grille Height", tmpHeight)
        PDLPart.Instructions.Add(instruction)

        ' For single-glazed or square-bead glass the OSM size equals the grille size. Otherwise
        ' 0.5 (4 × 0.125) is added to each dimension, so 28.9375 becomes 29.4375. Direct-set
        ' frames have already set hasSingGlaz, so they take the equal-size branch.
        If hasSingGlaz Or strGlassBead.Contains("Square") Then
            vBarWidth = tmpWidth
            vBarHeight = tmpHeight
        Else
            vBarWidth = tmpWidth + (4 * 0.125)
            vBarHeight = tmpHeight + (4 * 0.125)
        End If

        instruction = New MultilevelBomInstruction("EDI Grille OSM Width", vBarWidth)
        PDLPart.Instructions.Add(instruction)
        instruction = New MultilevelBomInstruction("EDI Grille OSM Height", vBarHeight)
        PDLPart.Instructions.Add(instruction)
        ' The grille type is always "No Surround", which matches the surround profile staying
        ' "N/A".
        instruction = New MultilevelBomInstruction("EDI Grille Type", "No Surround")
        PDLPart.Instructions.Add(instruction)

        ' Pattern defaults: empty bar names, no bar-through answers, and no custom spacing until a
        ' rule below sets "Yes".
        Dim strVertBarStr As String = ""
        Dim strHorzBarStr As String = ""
        Dim strVertBarDirection As String = ""
        Dim strHorzBarDirection As String = ""
        Dim strSpecifyCustom As String = "No"

        ' Lites across and down. They stay 0 for any pattern that no branch below fills in, such
        ' as Renaissance, Gothic, Spider and Special. A zero count also keeps the W/H suffix out
        ' of the purchase description.
        Dim vExpandHorizontallyArr As Single
        Dim vExpandVerticallyArr As Single
        Dim strDivisionType As String = ""

        ' This reads the answer object's text, not its back-end name, and is compared with "Custom
        ' Specify" in the hung and slider bar-through tests. A missing question or answer leaves
        ' it empty, which never matches.
        If Not oGlass.Questions("Grille Division Type") Is Nothing Then
            If Not oGlass.Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                strDivisionType = oGlass.Questions("Grille Division Type").CurrentAnswer.ToString
            End If
        End If

        ' Both counts start at 0. The code chain that follows maps each pattern code, and its 13xx
        ' counterpart, to one pattern name. A code outside the listed ones leaves strVertBarStr
        ' empty, so no pattern branch runs and the Grille Pattern entry is empty.
        vExpandHorizontallyArr = 0
        vExpandVerticallyArr = 0

        'Determine Grille Type
        If oWindow.Grillepattern.GPI = 1 Or oWindow.Grillepattern.GPI = 1301 Then
            'Colonial = 1 or LGE Colonial = 1301
            strVertBarStr = "Colonial"
        ElseIf oWindow.Grillepattern.GPI = 2 Or oWindow.Grillepattern.GPI = 1302 Then
            'Marginal = 2 or LGE Marginal = 1302
            strVertBarStr = "Marginal"
        ElseIf oWindow.Grillepattern.GPI = 3 Or oWindow.Grillepattern.GPI = 1303 Then
            'Double Marginal = 3 or LGE Double Marginal = 1303
            strVertBarStr = "Double Marginal"
        ElseIf oWindow.Grillepattern.GPI = 5 Or oWindow.Grillepattern.GPI = 1305 Then
            'Ladder = 5 or LGE Ladder = 1305
            strVertBarStr = "Ladder"
        ElseIf oWindow.Grillepattern.GPI = 10 Or oWindow.Grillepattern.GPI = 1310 Then
            'Sunburst = 10 or LGE Sunburst = 1310
            strVertBarStr = "Sunburst"
            ' Sunburst becomes Colonial when the window is single- or double-hung and oGlass is
            ' the very object at index 1 of oWindow.glass; this is a reference test, not a value
            ' comparison. Starburst, Renaissance, Gothic and Spider below follow the same rule, so
            ' that glass gets Colonial lite counts and Colonial pricing.
            If IsDoubleHung Or IsSingleHung Then
                If oGlass Is oWindow.glass(1) Then
                    strVertBarStr = "Colonial"
                End If
            End If
        ElseIf oWindow.Grillepattern.GPI = 11 Or oWindow.Grillepattern.GPI = 1311 Then
            'Starburst = 11 or LGE Starburst = 1311 
            strVertBarStr = "Starburst"
            If IsDoubleHung Or IsSingleHung Then
                If oGlass Is oWindow.glass(1) Then
                    strVertBarStr = "Colonial"
                End If
            End If
        ElseIf oWindow.Grillepattern.GPI = 12 Or oWindow.Grillepattern.GPI = 1312 Then
            'Renaissance = 12 or LGE Renaissance = 1312
            strVertBarStr = "Renaissance"
            If IsDoubleHung Or IsSingleHung Then
                If oGlass Is oWindow.glass(1) Then
                    strVertBarStr = "Colonial"
                End If
            End If
        ElseIf oWindow.Grillepattern.GPI = 13 Or oWindow.Grillepattern.GPI = 1313 Then
            'Gothic = 13 or LGE Gothic = 1313
            strVertBarStr = "Gothic"
            If IsDoubleHung Or IsSingleHung Then
                If oGlass Is oWindow.glass(1) Then
                    strVertBarStr = "Colonial"
                End If
            End If
        ElseIf oWindow.Grillepattern.GPI = 15 Or oWindow.Grillepattern.GPI = 1315 Then
            'Gothic Spider = 15 or LGE Gothic Spider = 1315
            strVertBarStr = "Spider"
            If IsDoubleHung Or IsSingleHung Then
                If oGlass Is oWindow.glass(1) Then
                    strVertBarStr = "Colonial"
                End If
            End If
        ElseIf oWindow.Grillepattern.GPI = 20 Then
            'Special = 20 
            strVertBarStr = "Special"
        ElseIf oWindow.Grillepattern.GPI = 25 Or oWindow.Grillepattern.GPI = 1325 Then
            'Diamond = 25 or LGE Diamond = 1325
            strVertBarStr = "Diamond"
        End If
        'End Determine Grille Type

        If strVertBarStr = "Colonial" Then
            ' Colonial keeps "Colonial" for both bar names. The rest of this branch only decides
            ' strSpecifyCustom, turning it to "Yes" according to the window type's spacing,
            ' division and bar-through answers.
            strHorzBarStr = "Colonial"
            ' For studio windows, an "Equal Spacing" back-end value of "FALSE" or a "Custom
            ' Specify" division type on this glass marks custom spacing. The transom branch below
            ' applies the same two tests.
            If IsDoubleSingleHungStudio Or IsDoubleHungStudio Or IsSingleHungStudio Then
                Dim DHTransomEqualSpacing As String = ""
                If Not oGlass.Questions("Equal Spacing") Is Nothing Then
                    If Not oGlass.Questions("Equal Spacing").CurrentAnswer Is Nothing Then
                        DHTransomEqualSpacing = oGlass.Questions("Equal Spacing").CurrentAnswerBackendName
                    End If
                End If
                If DHTransomEqualSpacing = "FALSE" Then
                    strSpecifyCustom = "Yes"
                End If
                If Not oGlass.Questions("Grille Division Type") Is Nothing Then
                    If Not oGlass.Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                        If oGlass.Questions("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                            strSpecifyCustom = "Yes"
                        End If
                    End If
                End If
            ElseIf IsDoubleSingleHungTransom Or IsDoubleHungTransom Or IsSingleHungTransom Then
                Dim DHTransomEqualSpacing As String = ""
                If Not oGlass.Questions("Equal Spacing") Is Nothing Then
                    If Not oGlass.Questions("Equal Spacing").CurrentAnswer Is Nothing Then
                        DHTransomEqualSpacing = oGlass.Questions("Equal Spacing").CurrentAnswerBackendName
                    End If
                End If
                If DHTransomEqualSpacing = "FALSE" Then
                    strSpecifyCustom = "Yes"
                End If
                If Not oGlass.Questions("Grille Division Type") Is Nothing Then
                    If Not oGlass.Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                        If oGlass.Questions("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                            strSpecifyCustom = "Yes"
                        End If
                    End If
                End If
            ElseIf (IsDoubleHung) Or (IsSingleHung) Then
                ' For hung windows, only the glass at index 1 looks across to the glass at index
                ' 0. It does so when "Bring Vertical Bars Through" shows "Yes" and this glass's
                ' own division text is not custom. A custom division on index 0 then marks this
                ' glass custom; otherwise, with IsWindquest set, more than 2 lites wide on this
                ' glass does. strNumberWide defaults to 2, so a missing question never triggers
                ' it.
                If oGlass Is oWindow.glass(1) Then
                    If Not oGlass.Questions("Bring Vertical Bars Through") Is Nothing Then
                        If Not oGlass.Questions("Bring Vertical Bars Through").CurrentAnswer Is Nothing Then
                            strVertBarDirection = oGlass.Questions("Bring Vertical Bars Through").CurrentAnswer.DisplayName
                        End If
                    End If
                    If strVertBarDirection = "Yes" And strDivisionType <> "Custom Specify" Then
                        If Not oWindow.glass(0).Questions("Grille Division Type") Is Nothing Then
                            If Not oWindow.glass(0).Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                                If oWindow.glass(0).Questions("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                                    strSpecifyCustom = "Yes"
                                ElseIf IsWindquest Then
                                    Dim strNumberWide As Single = 2
                                    If Not oGlass.Questions("Number Wide") Is Nothing Then
                                        strNumberWide = oGlass.Questions("Number Wide").CurrentFloatValue
                                        If strNumberWide > 2 Then
                                            strSpecifyCustom = "Yes"
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If
                ' Separately from the bar-through test, this glass's own "Custom Specify" division
                ' marks custom spacing for every hung glass.
                If Not oGlass.Questions("Grille Division Type") Is Nothing Then
                    If Not oGlass.Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                        If oGlass.Questions("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                            strSpecifyCustom = "Yes"
                        End If
                    End If
                End If
            ElseIf (IsDoubleSlider) Or (IsSingleSlider) Then
                ' Sliders mirror the hung rule, using "Bring Horizontal Bars Through" and "Number
                ' High" in place of the vertical question and "Number Wide".
                If oGlass Is oWindow.glass(1) Then
                    If Not oGlass.Questions("Bring Horizontal Bars Through") Is Nothing Then
                        If Not oGlass.Questions("Bring Horizontal Bars Through").CurrentAnswer Is Nothing Then
                            strHorzBarDirection = oGlass.Questions("Bring Horizontal Bars Through").CurrentAnswer.DisplayName
                        End If
                    End If
                    If strHorzBarDirection = "Yes" And strDivisionType <> "Custom Specify" Then

                        If Not oWindow.glass(0).Questions("Grille Division Type") Is Nothing Then
                            If Not oWindow.glass(0).Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                                If oWindow.glass(0).Questions("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                                    strSpecifyCustom = "Yes"
                                ElseIf IsWindquest Then
                                    Dim strNumberHigh As Single = 2
                                    If Not oGlass.Questions("Number High") Is Nothing Then
                                        strNumberHigh = oGlass.Questions("Number High").CurrentFloatValue
                                        If strNumberHigh > 2 Then
                                            strSpecifyCustom = "Yes"
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If
                If Not oGlass.Questions("Grille Division Type") Is Nothing Then
                    If Not oGlass.Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                        If oGlass.Questions("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                            strSpecifyCustom = "Yes"
                        End If
                    End If
                End If
                If Not oGlass.Questions("Grille Division Type") Is Nothing Then
                    If Not oGlass.Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                        If oGlass.Questions("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                            strSpecifyCustom = "Yes"
                        End If
                    End If
                End If
            Else
                ' Every other window type uses only this glass's own equal-spacing and
                ' division-type answers.
                If Not oGlass.Questions("Equal Spacing") Is Nothing Then
                    If Not oGlass.Questions("Equal Spacing").CurrentAnswer Is Nothing Then
                        If oGlass.Questions("Equal Spacing").CurrentAnswerBackendName = "FALSE" Then
                            strSpecifyCustom = "Yes"
                        End If
                    End If
                End If
                If Not oGlass.Questions("Grille Division Type") Is Nothing Then
                    If Not oGlass.Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                        If oGlass.Questions("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                            strSpecifyCustom = "Yes"
                        End If
                    End If
                End If
            End If

        ElseIf strVertBarStr = "Marginal" Then
            ' Marginal grilles use "Prairie" as the horizontal name unless the combination falls
            ' to "PER DWG". The display names of the horizontal and vertical bar answers choose
            ' the variant and counts. Each side carrying a bar adds a lite in that direction: "Top
            ' & Bottom" with "Left & Right" gives 3 by 3, "Top Only" with "Left Only" gives 2 by
            ' 2, and vertical "None" gives 1 wide.
            strHorzBarStr = "Prairie"
            Dim strGrilleHorzBar As String = ""
            Dim strGrilleVertBar As String = ""
            If Not oGlass.Questions("Horizontal Bars") Is Nothing Then
                If Not oGlass.Questions("Horizontal Bars").CurrentAnswer Is Nothing Then
                    strGrilleHorzBar = oGlass.Questions("Horizontal Bars").CurrentAnswer.DisplayName.ToString
                End If
            End If

            If Not oGlass.Questions("Vertical Bars") Is Nothing Then
                If Not oGlass.Questions("Vertical Bars").CurrentAnswer Is Nothing Then
                    strGrilleVertBar = oGlass.Questions("Vertical Bars").CurrentAnswer.DisplayName.ToString
                End If
            End If
            ' Any answer text outside the listed ones, a missing answer (empty text), or no bars
            ' in either direction gives "PER DWG" for both names, with both counts left at 0. "Top
            ' Only" with vertical "None" reuses the name "Top Marginal" but with 1 lite wide
            ' instead of 3.
            If strGrilleHorzBar = "Top & Bottom" Then
                If strGrilleVertBar = "Left & Right" Then
                    strVertBarStr = "Marginal"
                    vExpandHorizontallyArr = 3
                    vExpandVerticallyArr = 3
                ElseIf strGrilleVertBar = "Left Only" Then
                    strVertBarStr = "Left Marginal"
                    vExpandHorizontallyArr = 2
                    vExpandVerticallyArr = 3
                ElseIf strGrilleVertBar = "Right Only" Then
                    strVertBarStr = "Right Marginal"
                    vExpandHorizontallyArr = 2
                    vExpandVerticallyArr = 3
                ElseIf strGrilleVertBar = "None" Then
                    strVertBarStr = "Center Marginal"
                    vExpandHorizontallyArr = 1
                    vExpandVerticallyArr = 3
                Else
                    strVertBarStr = "PER DWG"
                    strHorzBarStr = "PER DWG"
                End If
            ElseIf strGrilleHorzBar = "Top Only" Then
                If strGrilleVertBar = "Left & Right" Then
                    strVertBarStr = "Top Marginal"
                    vExpandHorizontallyArr = 3
                    vExpandVerticallyArr = 2
                ElseIf strGrilleVertBar = "Left Only" Then
                    strVertBarStr = "Top Left Marginal"
                    vExpandHorizontallyArr = 2
                    vExpandVerticallyArr = 2
                ElseIf strGrilleVertBar = "Right Only" Then
                    strVertBarStr = "Top Right Marginal"
                    vExpandHorizontallyArr = 2
                    vExpandVerticallyArr = 2
                ElseIf strGrilleVertBar = "None" Then
                    strVertBarStr = "Top Marginal"
                    vExpandHorizontallyArr = 1
                    vExpandVerticallyArr = 2
                Else
                    strVertBarStr = "PER DWG"
                    strHorzBarStr = "PER DWG"
                End If
            ElseIf strGrilleHorzBar = "Bottom Only" Then
                If strGrilleVertBar = "Left & Right" Then
                    strVertBarStr = "Bottom Marginal"
                    vExpandHorizontallyArr = 3
                    vExpandVerticallyArr = 2
                ElseIf strGrilleVertBar = "Left Only" Then
                    strVertBarStr = "Bottom Left Marginal"
                    vExpandHorizontallyArr = 2
                    vExpandVerticallyArr = 2
                ElseIf strGrilleVertBar = "Right Only" Then
                    strVertBarStr = "Bottom Right Marginal"
                    vExpandHorizontallyArr = 2
                    vExpandVerticallyArr = 2
                ElseIf strGrilleVertBar = "None" Then
                    strVertBarStr = "Bottom Marginal"
                    vExpandHorizontallyArr = 1
                    vExpandVerticallyArr = 2
                Else
                    strVertBarStr = "PER DWG"
                    strHorzBarStr = "PER DWG"
                End If
            ElseIf strGrilleHorzBar = "None" Then
                If strGrilleVertBar = "Left & Right" Then
                    strVertBarStr = "Center Marginal"
                    vExpandHorizontallyArr = 3
                    vExpandVerticallyArr = 1
                ElseIf strGrilleVertBar = "Left Only" Then
                    strVertBarStr = "Left Marginal"
                    vExpandHorizontallyArr = 2
                    vExpandVerticallyArr = 1
                ElseIf strGrilleVertBar = "Right Only" Then
                    strVertBarStr = "Right Marginal"
                    vExpandHorizontallyArr = 2
                    vExpandVerticallyArr = 1
                ElseIf strGrilleVertBar = "None" Then
                    strVertBarStr = "PER DWG"
                    strHorzBarStr = "PER DWG"
                Else
                    strVertBarStr = "PER DWG"
                    strHorzBarStr = "PER DWG"
                End If
            Else
                strVertBarStr = "PER DWG"
                strHorzBarStr = "PER DWG"
            End If


        ElseIf strVertBarStr = "Double Marginal" Then
            ' Double Marginal always sends 5 by 5 lites and the "Prairie" name.
            strHorzBarStr = "Prairie"
            vExpandHorizontallyArr = 5
            vExpandVerticallyArr = 5

        ElseIf strVertBarStr = "Starburst" Then
            ' Each answer is read only when its question and answer exist; otherwise it stays
            ' empty. Any of the following turns both names to "PER DWG": a custom division; a
            ' bar-through display name other than "No", which includes an absent question because
            ' empty is not "No"; a radius-bar count other than "0", empty included; or a lower
            ' rectangle pattern of "Yes".
            strHorzBarStr = "TBD"

            Dim strNumberRadiusBars As String = ""
            Dim strNumberSpokes As String = ""
            Dim strHubType As String = ""
            Dim strLowerRectanglePattern As String = ""
            Dim strDivisionTypeG As String = ""
            If Not oGlass.Questions("Number of Radius Bars") Is Nothing Then
                If Not oGlass.Questions("Number of Radius Bars").CurrentAnswer Is Nothing Then
                    strNumberRadiusBars = oGlass.Questions("Number of Radius Bars").CurrentAnswerBackendName.ToString
                End If
            End If

            If Not oGlass.Questions("Number of Spokes") Is Nothing Then
                If Not oGlass.Questions("Number of Spokes").CurrentAnswer Is Nothing Then
                    strNumberSpokes = oGlass.Questions("Number of Spokes").CurrentAnswerBackendName.ToString
                End If
            End If

            If Not oGlass.Questions("Hub Type") Is Nothing Then
                If Not oGlass.Questions("Hub Type").CurrentAnswer Is Nothing Then
                    strHubType = oGlass.Questions("Hub Type").CurrentAnswerBackendName.ToString
                End If
            End If

            If Not oGlass.Questions("Lower Rectangle Pattern") Is Nothing Then
                If Not oGlass.Questions("Lower Rectangle Pattern").CurrentAnswer Is Nothing Then
                    strLowerRectanglePattern = oGlass.Questions("Lower Rectangle Pattern").CurrentAnswerBackendName.ToString
                End If
            End If

            If Not oGlass.Questions("Grille Division Type") Is Nothing Then
                If Not oGlass.Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                    strDivisionTypeG = oGlass.Questions("Grille Division Type").CurrentAnswerBackendName.ToString
                End If
            End If

            If Not oGlass.Questions("Bring Vertical Bars Through") Is Nothing Then
                If Not oGlass.Questions("Bring Vertical Bars Through").CurrentAnswer Is Nothing Then
                    strVertBarDirection = oGlass.Questions("Bring Vertical Bars Through").CurrentAnswer.DisplayName
                End If
            End If

            If strDivisionTypeG = "Custom Specify" Or strVertBarDirection <> "No" Then
                strVertBarStr = "PER DWG"
                strHorzBarStr = "PER DWG"
            End If
            If strNumberRadiusBars <> "0" Then
                strVertBarStr = "PER DWG"
                strHorzBarStr = "PER DWG"
            End If
            If strLowerRectanglePattern = "Yes" Then
                strVertBarStr = "PER DWG"
                strHorzBarStr = "PER DWG"
            End If

        ElseIf strVertBarStr = "Sunburst" Then
            ' Sunburst applies the Starburst rules plus one more: any hub type other than "Solid
            ' Hub", empty included, also gives "PER DWG". It keeps its own name only when every
            ' answer is present and set to the plain value.
            strHorzBarStr = "TBD"

            Dim strNumberRadiusBars As String = ""
            Dim strNumberSpokes As String = ""
            Dim strHubType As String = ""
            Dim strLowerRectanglePattern As String = ""
            Dim strDivisionTypeG As String = ""
            If Not oGlass.Questions("Number of Radius Bars") Is Nothing Then
                If Not oGlass.Questions("Number of Radius Bars").CurrentAnswer Is Nothing Then
                    strNumberRadiusBars = oGlass.Questions("Number of Radius Bars").CurrentAnswerBackendName.ToString
                End If
            End If

            If Not oGlass.Questions("Number of Spokes") Is Nothing Then
                If Not oGlass.Questions("Number of Spokes").CurrentAnswer Is Nothing Then
                    strNumberSpokes = oGlass.Questions("Number of Spokes").CurrentAnswerBackendName.ToString
                End If
            End If

            If Not oGlass.Questions("Hub Type") Is Nothing Then
                If Not oGlass.Questions("Hub Type").CurrentAnswer Is Nothing Then
                    strHubType = oGlass.Questions("Hub Type").CurrentAnswerBackendName.ToString
                End If
            End If

            If Not oGlass.Questions("Lower Rectangle Pattern") Is Nothing Then
                If Not oGlass.Questions("Lower Rectangle Pattern").CurrentAnswer Is Nothing Then
                    strLowerRectanglePattern = oGlass.Questions("Lower Rectangle Pattern").CurrentAnswerBackendName.ToString
                End If
            End If

            If Not oGlass.Questions("Grille Division Type") Is Nothing Then
                If Not oGlass.Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                    strDivisionTypeG = oGlass.Questions("Grille Division Type").CurrentAnswerBackendName.ToString
                End If
            End If

            If Not oGlass.Questions("Bring Vertical Bars Through") Is Nothing Then
                If Not oGlass.Questions("Bring Vertical Bars Through").CurrentAnswer Is Nothing Then
                    strVertBarDirection = oGlass.Questions("Bring Vertical Bars Through").CurrentAnswer.DisplayName
                End If
            End If

            If strDivisionTypeG = "Custom Specify" Or strVertBarDirection <> "No" Then
                strVertBarStr = "PER DWG"
                strHorzBarStr = "PER DWG"
            End If
            If strNumberRadiusBars <> "0" Then
                strVertBarStr = "PER DWG"
                strHorzBarStr = "PER DWG"
            End If
            If strLowerRectanglePattern = "Yes" Then
                strVertBarStr = "PER DWG"
                strHorzBarStr = "PER DWG"
            End If
            If strHubType <> "Solid Hub" Then
                strVertBarStr = "PER DWG"
                strHorzBarStr = "PER DWG"
            End If

        ElseIf strVertBarStr = "Ladder" Then

            ' Only a ladder count of "Single" is handled; any other count becomes "PER DWG". The
            ' horizontal and vertical bar answers then pick the variant name. Counts come from the
            ' glass's Number Wide and Number High values, except that a side with no bars uses a
            ' fixed 3 or 2.
            Dim strLadderCount As String = ""
            Dim strLadderHorzBar As String = ""
            Dim strLadderVertBar As String = ""


            If Not oGlass.Questions("Ladder Count") Is Nothing Then
                If Not oGlass.Questions("Ladder Count").CurrentAnswer Is Nothing Then
                    strLadderCount = oGlass.Questions("Ladder Count").CurrentAnswer.DisplayName.ToString
                End If
            End If

            If Not oGlass.Questions("Horizontal Bars") Is Nothing Then
                If Not oGlass.Questions("Horizontal Bars").CurrentAnswer Is Nothing Then
                    strLadderHorzBar = oGlass.Questions("Horizontal Bars").CurrentAnswer.DisplayName.ToString
                End If
            End If

            If Not oGlass.Questions("Vertical Bars") Is Nothing Then
                If Not oGlass.Questions("Vertical Bars").CurrentAnswer Is Nothing Then
                    strLadderVertBar = oGlass.Questions("Vertical Bars").CurrentAnswer.DisplayName.ToString
                End If
            End If

            ' "Top Only" or "Bottom Only" with vertical "None" sends Number Wide across and 2
            ' high, and uses the plain "Craftsman" name rather than "Craftsman Prairie".
            ' Horizontal "None" with vertical "Left Only" sends 2 across and Number High down.
            If strLadderCount = "Single" Then
                If strLadderHorzBar = "Top & Bottom" Then
                    If strLadderVertBar = "Left & Right" Then
                        strVertBarStr = "Ladder"
                        vExpandHorizontallyArr = oGlass.Questions("Number Wide").CurrentFloatValue
                        vExpandVerticallyArr = oGlass.Questions("Number High").CurrentFloatValue
                        strHorzBarStr = "Craftsman Prairie"
                    ElseIf strLadderVertBar = "Left Only" Then
                        strVertBarStr = "Left Ladder"
                        vExpandHorizontallyArr = oGlass.Questions("Number Wide").CurrentFloatValue
                        vExpandVerticallyArr = oGlass.Questions("Number High").CurrentFloatValue
                        strHorzBarStr = "Craftsman Prairie"
                    ElseIf strLadderVertBar = "Right Only" Then
                        strVertBarStr = "Right Ladder"
                        vExpandHorizontallyArr = oGlass.Questions("Number Wide").CurrentFloatValue
                        vExpandVerticallyArr = oGlass.Questions("Number High").CurrentFloatValue
                        strHorzBarStr = "Craftsman Prairie"
                    ElseIf strLadderVertBar = "None" Then
                        strVertBarStr = "Center Ladder"
                        vExpandHorizontallyArr = oGlass.Questions("Number Wide").CurrentFloatValue
                        vExpandVerticallyArr = 3
                        strHorzBarStr = "Craftsman Prairie"
                    Else
                        strVertBarStr = "PER DWG"
                        strHorzBarStr = "PER DWG"
                    End If
                ElseIf strLadderHorzBar = "Top Only" Then
                    If strLadderVertBar = "Left & Right" Then
                        strVertBarStr = "Top Ladder"
                        vExpandHorizontallyArr = oGlass.Questions("Number Wide").CurrentFloatValue
                        vExpandVerticallyArr = oGlass.Questions("Number High").CurrentFloatValue
                        strHorzBarStr = "Craftsman Prairie"
                    ElseIf strLadderVertBar = "Left Only" Then
                        strVertBarStr = "Top Left Ladder"
                        vExpandHorizontallyArr = oGlass.Questions("Number Wide").CurrentFloatValue
                        vExpandVerticallyArr = oGlass.Questions("Number High").CurrentFloatValue
                        strHorzBarStr = "Craftsman Prairie"
                    ElseIf strLadderVertBar = "Right Only" Then
                        strVertBarStr = "Top Right Ladder"
                        vExpandHorizontallyArr = oGlass.Questions("Number Wide").CurrentFloatValue
                        vExpandVerticallyArr = oGlass.Questions("Number High").CurrentFloatValue
                        strHorzBarStr = "Craftsman Prairie"
                    ElseIf strLadderVertBar = "None" Then
                        strVertBarStr = "Top Ladder"
                        vExpandHorizontallyArr = oGlass.Questions("Number Wide").CurrentFloatValue
                        vExpandVerticallyArr = 2
                        strHorzBarStr = "Craftsman"
                    Else
                        strVertBarStr = "PER DWG"
                        strHorzBarStr = "PER DWG"
                    End If
                ElseIf strLadderHorzBar = "Bottom Only" Then
                    If strLadderVertBar = "Left & Right" Then
                        strVertBarStr = "Bottom Ladder"
                        vExpandHorizontallyArr = oGlass.Questions("Number Wide").CurrentFloatValue
                        vExpandVerticallyArr = oGlass.Questions("Number High").CurrentFloatValue
                        strHorzBarStr = "Craftsman Prairie"
                    ElseIf strLadderVertBar = "Left Only" Then
                        strVertBarStr = "Bottom Left Ladder"
                        vExpandHorizontallyArr = oGlass.Questions("Number Wide").CurrentFloatValue
                        vExpandVerticallyArr = oGlass.Questions("Number High").CurrentFloatValue
                        strHorzBarStr = "Craftsman Prairie"
                    ElseIf strLadderVertBar = "Right Only" Then
                        strVertBarStr = "Bottom Right Ladder"
                        vExpandHorizontallyArr = oGlass.Questions("Number Wide").CurrentFloatValue
                        vExpandVerticallyArr = oGlass.Questions("Number High").CurrentFloatValue
                        strHorzBarStr = "Craftsman Prairie"
                    ElseIf strLadderVertBar = "None" Then
                        strVertBarStr = "Bottom Ladder"
                        vExpandHorizontallyArr = oGlass.Questions("Number Wide").CurrentFloatValue
                        vExpandVerticallyArr = 2
                        strHorzBarStr = "Craftsman"
                    Else
                        strVertBarStr = "PER DWG"
                        strHorzBarStr = "PER DWG"
                    End If
                ElseIf strLadderHorzBar = "None" Then
                    If strLadderVertBar = "Left & Right" Then
                        strVertBarStr = "Center Ladder"
                        vExpandHorizontallyArr = 3
                        vExpandVerticallyArr = oGlass.Questions("Number High").CurrentFloatValue
                        strHorzBarStr = "Craftsman Prairie"
                    ElseIf strLadderVertBar = "Left Only" Then
                        strVertBarStr = "Left Ladder"
                        vExpandHorizontallyArr = 2
                        vExpandVerticallyArr = oGlass.Questions("Number High").CurrentFloatValue
                        strHorzBarStr = "Craftsman Prairie"
                    ElseIf strLadderVertBar = "Right Only" Then
                        strVertBarStr = "Right Ladder"
                        vExpandHorizontallyArr = 2
                        vExpandVerticallyArr = oGlass.Questions("Number High").CurrentFloatValue
                        strHorzBarStr = "Craftsman Prairie"
                    ElseIf strLadderVertBar = "None" Then
                        strVertBarStr = "PER DWG"
                        strHorzBarStr = "PER DWG"
                    Else
                        strVertBarStr = "PER DWG"
                        strHorzBarStr = "PER DWG"
                    End If
                Else
                    strVertBarStr = "PER DWG"
                    strHorzBarStr = "PER DWG"
                End If
            Else
                strVertBarStr = "PER DWG"
                strHorzBarStr = "PER DWG"
            End If

        ElseIf strVertBarStr = "Diamond" Then
            ' Diamond always becomes "PER DWG" for both names; its price is still picked up later
            ' through the pattern code.
            strVertBarStr = "PER DWG"
            strHorzBarStr = "PER DWG"
        End If

        ' Only a name still equal to "Colonial" here takes its counts from Number Wide and Number
        ' High, each read only when its question exists. This includes hung index-1 glasses
        ' converted from the radial patterns. Every other name keeps the counts set above.
        If strVertBarStr = "Colonial" Then
            If Not oGlass.Questions("Number Wide") Is Nothing Then
                vExpandHorizontallyArr = oGlass.Questions("Number Wide").CurrentFloatValue
            End If

            If Not oGlass.Questions("Number High") Is Nothing Then
                vExpandVerticallyArr = oGlass.Questions("Number High").CurrentFloatValue
            End If
        End If

        'GRILLE PATTERN--------------------------------------------------------------------------------------------
        instruction = New MultilevelBomInstruction("EDI Grille Pattern", strHorzBarStr)
        ' The pattern entry carries the horizontal bar name: "Colonial", "Prairie", "Craftsman
        ' Prairie", "Craftsman", "TBD", "PER DWG", or empty for codes without a branch.
        PDLPart.Instructions.Add(instruction)

        'EDI Lites Wide
        instruction = New MultilevelBomInstruction("EDI Lites Wide", vExpandHorizontallyArr)
        ' Counts go out as Single values; for example, a marginal Top & Bottom / Left & Right
        ' glass sends 3 and 3.
        PDLPart.Instructions.Add(instruction)

        'EDI Lites High
        instruction = New MultilevelBomInstruction("EDI Lites High", vExpandVerticallyArr)
        PDLPart.Instructions.Add(instruction)

        'EDI Bar Profile
        instruction = New MultilevelBomInstruction("EDI Bar Profile", strSurroundProfileInfo)
        ' Sends the surround text picked by bar size and profile; for example, 7/8" with "Ovolo"
        ' gives the WD214 text. An unlisted pair sends "Unknown Profile".
        PDLPart.Instructions.Add(instruction)

        'EDI Surround Profile
        instruction = New MultilevelBomInstruction("EDI Surround Profile", strSurroundProfile)
        ' The surround and fastener entries are fixed "N/A" values, consistent with the "No
        ' Surround" grille type.
        PDLPart.Instructions.Add(instruction)

        'EDI Fastener Quantity
        instruction = New MultilevelBomInstruction("EDI Fastener Quantity", "N/A")
        PDLPart.Instructions.Add(instruction)

        'EDI Fastener
        instruction = New MultilevelBomInstruction("EDI Fastener", "N/A")
        PDLPart.Instructions.Add(instruction)

        'EDI Fastener Part Number
        instruction = New MultilevelBomInstruction("EDI Fastener Part Number", "N/A")
        PDLPart.Instructions.Add(instruction)

        'EDI Finish
        If Not strSpecies = "Primed Latex" Then
            ' The finish is "Primed" only when the interior ColorFinish is exactly "Primed Latex".
            ' Any other value, empty included, gives "Natural".
            instruction = New MultilevelBomInstruction("EDI Finish", "Natural")
            PDLPart.Instructions.Add(instruction)
        Else
            instruction = New MultilevelBomInstruction("EDI Finish", "Primed")
            PDLPart.Instructions.Add(instruction)
        End If

        'EDI Color Quality
        instruction = New MultilevelBomInstruction("EDI Color Quality", "N/A")
        PDLPart.Instructions.Add(instruction)

        'EDI Species
        instruction = New MultilevelBomInstruction("EDI Species", strInteriorSpeciesOnly)
        ' Sends the species name after the mapping near the top, so "Oak" goes out as "Red Oak".
        PDLPart.Instructions.Add(instruction)

        ' The endwork code follows the glazing bead, tested in order. Beveled or ovolo beads get
        ' their own codes only when not single glazed. Square beads, single glazing or a
        ' direct-set frame give EW1, and anything else stays "Unknown". Because order decides, a
        ' bead text containing both "Beveled" and "Square" on double glazing gives EW71.
        Dim barProfile As String = "Unknown"
        If strGlassBead.Contains("Beveled") And Not hasSingGlaz Then
            barProfile = "EW71"
        ElseIf strGlassBead.Contains("Ovolo") And Not hasSingGlaz Then
            barProfile = "EW72"
        ElseIf strGlassBead.Contains("Square") Or hasSingGlaz Or VistaLuxeDirectSetCasement Then
            barProfile = "EW1"
        End If

        'EDI Endwork
        instruction = New MultilevelBomInstruction("EDI Endwork", barProfile)
        PDLPart.Instructions.Add(instruction)
        'End Grille, OSM, and Surround------------------------------------------------------------------------------------------------

        'HORIZONTAL AND VERTICAL DIMENSIONS-------------------------------------------------------------------------------------------------------
        'BAR SIZE AND BarCount
        Dim vertDimCount As Integer = 1
        ' Both dimension lists are padded up to maxInstFlg (20) numbered entries. Each measured
        ' value is an offset from the grille's own edge, which is the glass start plus the same
        ' insets used for the grille size.
        Dim horzDimCount As Integer = 1
        Dim maxInstFlg As Integer = 20
        Dim strThickness As String
        Dim vertBarWidths As New ArrayList
        Dim horzBarWidths As New ArrayList
        Dim GrilleBarsVert As New GrilleBarList
        Dim GrilleBarsHorz As New GrilleBarList
        ' Example: glass StartX 10 with gb1 0.53125 puts the zero point at 10.53125, so a vertical
        ' bar at DrawStartX 20.53125 is reported as 10.
        Dim vertFirstPosition As Single = oGlass.StartX + gb1
        Dim horzFirstPosition As Single = oGlass.StartY + gb2
        Dim vertBarX As Single = 0
        Dim horzBarY As Single = 0
        Dim radiusBarWidth As Single = 0

        ' Walks every bar in the window's grille pattern, not just this glass's. A bar is kept
        ' only when its reference point falls inside this glass's daylight opening, so each glass
        ' of the window gets its own subset.
        For Each GrilleBar As GrilleBar In oWindow.Grillepattern.GrilleBars
            If GrilleBar.GrilleBarType = GrilleBarTypes.Vertical Then
                ' Vertical bars are reordered in place so DrawStartY is not greater than DrawEndY.
                ' The swap assigns back to the bar's own properties rather than to a local value.
                If GrilleBar.DrawStartY > GrilleBar.DrawEndY Then
                    Dim saveDrawStartY As Single = GrilleBar.DrawStartY
                    GrilleBar.DrawStartY = GrilleBar.DrawEndY
                    GrilleBar.DrawEndY = saveDrawStartY
                End If
            End If

            ' On pie windows, a radius bar with any end coordinate at 0 uses its center point
            ' rather than the midpoint of its ends. horzBarY receives an X value and vertBarX a Y
            ' value.
            If oWindow.WindowType = WindowTypes.Pie And GrilleBar.GrilleBarType = GrilleBarTypes.Radius And (GrilleBar.DrawStartX = 0 Or GrilleBar.DrawStartY = 0 Or GrilleBar.DrawEndX = 0 Or GrilleBar.DrawEndY = 0) Then
                horzBarY = GrilleBar.CenterX
                vertBarX = GrilleBar.CenterY
            Else
                ' Otherwise the midpoint of the bar's ends is used; for example, a bar from X 10
                ' to X 30 gives horzBarY 20.
                horzBarY = GrilleBar.DrawStartX + ((GrilleBar.DrawEndX - GrilleBar.DrawStartX) / 2)
                vertBarX = GrilleBar.DrawStartY + ((GrilleBar.DrawEndY - GrilleBar.DrawStartY) / 2)
            End If

            ' radiusBarWidth stays 0, so this reduces to an inclusive test that the point lies
            ' within DOStartX to DOStartX + DOWidth and DOStartY to DOStartY + DOHeight. A point
            ' exactly on an edge counts as inside.
            If ((horzBarY + radiusBarWidth >= oGlass.DOStartX) And (horzBarY - radiusBarWidth <= oGlass.DOStartX + oGlass.DOWidth)) And _
            ((vertBarX + radiusBarWidth >= oGlass.DOStartY) And (vertBarX - radiusBarWidth <= oGlass.DOStartY + oGlass.DOHeight)) Then

                ' Circular bars are set apart; every non-circular bar of any type goes into
                ' GrilleBarsVert despite its name.
                If GrilleBar.GrilleBarType = GrilleBarTypes.Circular Then
                    GrilleBarsHorz.Add(GrilleBar)
                Else
                    GrilleBarsVert.Add(GrilleBar)
                End If

            End If

        Next


        ' Of the kept bars, only horizontal and vertical ones with at least one segment produce a
        ' dimension. Horizontal bars measure DrawStartY from the height zero point, vertical bars
        ' measure DrawStartX from the width zero point, and both are rounded to 0.0001. Radius and
        ' other bar types produce none.
        For Each vertBar As GrilleBar In GrilleBarsVert
            If vertBar.GrilleBarType <> GrilleBarTypes.Circular Then
                If vertBar.GrilleBarSegments.Count > 0 Then
                    If vertBar.GrilleBarType = GrilleBarTypes.Horizontal Then
                        horzBarWidths.Add(GeneralMath.Round(vertBar.DrawStartY - horzFirstPosition, 0.0001))
                    ElseIf vertBar.GrilleBarType = GrilleBarTypes.Vertical Then
                        vertBarWidths.Add(GeneralMath.Round(vertBar.DrawStartX - vertFirstPosition, 0.0001))
                    End If
                End If
            End If
        Next

        ' Ascending sort means Dim 1 is always the bar nearest the start edge, whatever order the
        ' pattern holds its bars in.
        horzBarWidths.Sort()
        vertBarWidths.Sort()

        'EDI Horizontal Bar Dim (n)
        For i As Integer = 0 To horzBarWidths.Count - 1
            ' Entries are numbered from 1 in sorted order; for example, three horizontal bars give
            ' entries 1 to 3.
            instruction = New MultilevelBomInstruction("EDI Horizontal Bar Dim " & horzDimCount, horzBarWidths(i))
            PDLPart.Instructions.Add(instruction)
            horzDimCount += 1
        Next i

        ' Pads with "0" through number 20, so 3 bars yield entries 1 to 20 with 4 to 20 set to
        ' "0". More than 20 bars produce entries past 20 and no padding.
        While horzDimCount <= maxInstFlg
            instruction = New MultilevelBomInstruction("EDI Horizontal Bar Dim " & horzDimCount, "0")
            PDLPart.Instructions.Add(instruction)
            horzDimCount += 1
        End While

        'EDI Vertical Bar Dim (n)
        For i As Integer = 0 To vertBarWidths.Count - 1
            ' Vertical dimensions use the same numbering from 1 and the same padding to 20.
            instruction = New MultilevelBomInstruction("EDI Vertical Bar Dim " & vertDimCount, vertBarWidths.Item(i))
            PDLPart.Instructions.Add(instruction)
            vertDimCount += 1
        Next i

        While vertDimCount <= maxInstFlg
            instruction = New MultilevelBomInstruction("EDI Vertical Bar Dim " & vertDimCount, "0")
            PDLPart.Instructions.Add(instruction)
            vertDimCount += 1
        End While
        'END HORIZONTAL AND VERTICAL DIMENSIONS---------------------------------------------------------------------------------------

        'Price Section
        Dim PriceRounded As Single = 0
        ' Price inputs are per-group lite counts taken from lettered lite questions plus two
        ' diamond counts, each defaulting to 0.
        Dim barQty As Single = 0
        Dim leftA As Single = 0
        Dim rightB As Single = 0
        Dim bothC As Single = 0
        Dim topD As Single = 0
        Dim bottomE As Single = 0
        Dim radiusF As Single = 0
        Dim diamondAngle As Single = 0
        Dim diamondRadius As Single = 0
        Dim diamondPolygon As Single = 0
        If (oGlass IsNot Nothing) Then
            Dim qNumberwideAs As Question = oGlass.Questions("Number of A Lites")
            Dim qNumberwideBs As Question = oGlass.Questions("Number of B Lites")
            Dim qNumberwideCs As Question = oGlass.Questions("Number of C Lites")
            Dim qNumberwideDs As Question = oGlass.Questions("Number of D Lites")
            Dim qNumberwideEs As Question = oGlass.Questions("Number of E Lites")
            Dim qNumberwideFs As Question = oGlass.Questions("Number of F Lites")
            Dim qNumberofDPolygonLites As Question = oGlass.Questions("Number of Diamond Polygon Lites")
            Dim qNumberofDRadiusLites As Question = oGlass.Questions("Number of Diamond Radius Lites")


            ' Each count is taken only when its question exists and its value is not negative;
            ' otherwise it stays 0.
            If qNumberwideAs IsNot Nothing AndAlso qNumberwideAs.CurrentFloatValue >= 0 Then
                leftA = qNumberwideAs.CurrentFloatValue
            End If

            If qNumberwideBs IsNot Nothing AndAlso qNumberwideBs.CurrentFloatValue >= 0 Then
                rightB = qNumberwideBs.CurrentFloatValue
            End If

            If qNumberwideCs IsNot Nothing AndAlso qNumberwideCs.CurrentFloatValue >= 0 Then
                bothC = qNumberwideCs.CurrentFloatValue
            End If
            If qNumberwideDs IsNot Nothing AndAlso qNumberwideDs.CurrentFloatValue >= 0 Then
                topD = qNumberwideDs.CurrentFloatValue
            End If
            If qNumberwideEs IsNot Nothing AndAlso qNumberwideEs.CurrentFloatValue >= 0 Then
                bottomE = qNumberwideEs.CurrentFloatValue
            End If
            If qNumberwideFs IsNot Nothing AndAlso qNumberwideFs.CurrentFloatValue >= 0 Then
                radiusF = qNumberwideFs.CurrentFloatValue
            End If
            If qNumberofDPolygonLites IsNot Nothing AndAlso qNumberofDPolygonLites.CurrentFloatValue >= 0 Then
                diamondAngle = qNumberofDPolygonLites.CurrentFloatValue
            End If
            If qNumberofDRadiusLites IsNot Nothing AndAlso qNumberofDRadiusLites.CurrentFloatValue >= 0 Then
                diamondRadius = qNumberofDRadiusLites.CurrentFloatValue
            End If


        End If

        ' barQty is the sum of all eight counts; for example, A = 4 and D = 2 with the rest absent
        ' gives 6.
        barQty = leftA + rightB + bothC + topD + bottomE + radiusF + diamondAngle + diamondRadius

        ' Each branch multiplies a count by a looked-up rate keyed by pattern, glass shape and bar
        ' size. Colonial uses the rectangle rate on rectangular glass and the shape rate on
        ' anything else.
        If strVertBarStr = "Colonial" Then
            If oGlass.GlassShape = WindowTypes.Rectangle Then
                PriceRounded += (barQty * (CommonConstants.PK_LookupAttribute(oWindow, "443", "COLONIAL-RECTANGLE-PDL-INT", strBarSize, "-")))
            Else
                PriceRounded += (barQty * (CommonConstants.PK_LookupAttribute(oWindow, "443", "COLONIAL-SHAPE-PDL-INT", strBarSize, "-")))
            End If

        ElseIf strVertBarStr.Contains("Marginal") Then
            ' Any name containing "Marginal", including "Double Marginal", is priced only on
            ' rectangular glass; on other shapes this branch adds nothing. The ladder branch below
            ' behaves the same way.
            If oGlass.GlassShape = WindowTypes.Rectangle Then
                PriceRounded += (barQty * (CommonConstants.PK_LookupAttribute(oWindow, "443", "PRAIRIE-RECTANGLE-PDL-INT", strBarSize, "-")))
            End If

        ElseIf strVertBarStr.Contains("Ladder") Then
            'CRAFTSMAN
            If oGlass.GlassShape = WindowTypes.Rectangle Then
                PriceRounded += (barQty * (CommonConstants.PK_LookupAttribute(oWindow, "443", "CRAFTSMAN-RECTANGLE-PDL-INT", strBarSize, "-")))
            End If

        ElseIf strVertBarStr = "Diamond" Or oWindow.Grillepattern.GPI = 25 Or oWindow.Grillepattern.GPI = 1325 Then
            ' Diamond names were already turned into "PER DWG", so this branch is reached through
            ' pattern codes 25 and 1325. It prices every count at the diamond rate.
            PriceRounded += (barQty * (CommonConstants.PK_LookupAttribute(oWindow, "443", "DIAMOND-ANY-PDL-INT", strBarSize, "-")))

        ElseIf strVertBarStr = "Starburst" Then
            ' Starburst splits the count, for example barQty 6 with A = 2 gives 4 × the radius
            ' rate plus 2 × the lower colonial rate. This runs only when the Starburst name
            ' survived the checks above.
            PriceRounded += ((barQty - leftA) * (CommonConstants.PK_LookupAttribute(oWindow, "443", "RADIUS-ANY-PDL-INT", strBarSize, "-")))
            PriceRounded += (leftA * (CommonConstants.PK_LookupAttribute(oWindow, "443", "LOWER-COLONIAL-ANY-PDL-INT", strBarSize, "-")))
        Else
            ' Every other pattern, including any non-Diamond that became "PER DWG", is priced by lite
            ' group. A uses the lower colonial rate; B, C and F use the radius rate; D and E
            ' use the gothic spider rate. Diamond lite counts add nothing here.
            PriceRounded += (leftA * (CommonConstants.PK_LookupAttribute(oWindow, "443", "LOWER-COLONIAL-ANY-PDL-INT", strBarSize, "-")))
            PriceRounded += ((rightB + bothC + radiusF) * (CommonConstants.PK_LookupAttribute(oWindow, "443", "RADIUS-ANY-PDL-INT", strBarSize, "-")))
            PriceRounded += ((topD + bottomE) * (CommonConstants.PK_LookupAttribute(oWindow, "443", "GOTHIC-SPIDER-ANY-PDL-INT", strBarSize, "-")))
        End If

        ' Every species except the mapped name "Pine" multiplies the base price by a looked-up
        ' factor; for example, base 40 with a factor of 1.25 gives 50.
        If strInteriorSpeciesOnly <> "Pine" Then
            PriceRounded = PriceRounded * CommonConstants.PK_LookupAttribute(oWindow, "443", "SPECIES-MULTIPLIER", strInteriorSpeciesOnly, "-")
        End If
        ' Primed adders come after the multiplier, so species does not scale them. A lites use the
        ' primed rectangle rate and the other barQty - A lites use the primed shape rate.
        If strSpecies = "Primed Latex" Then
            PriceRounded += (leftA * (CommonConstants.PK_LookupAttribute(oWindow, "443", "PRIMED-RECTANGLE-PDL-INT", "-", "-")))
            PriceRounded += ((barQty - leftA) * (CommonConstants.PK_LookupAttribute(oWindow, "443", "PRIMED-SHAPE-PDL-INT", "-", "-")))
        End If

        ' Rounds upward to the next 0.01; for example, 50.3412 becomes 50.35.
        PriceRounded = GeneralMath.Round(PriceRounded, 0.01, GeneralMath.RoundDirection.Up)

        ' The same rounded amount is written three times, as EDI Price, Price and Cost, each
        ' formatted with two decimals.
        instruction = New MultilevelBomInstruction("EDI Price", FormatNumber(PriceRounded, 2))
        PDLPart.Instructions.Add(instruction)

        instruction = New MultilevelBomInstruction("Price", FormatNumber(PriceRounded, 2))
        PDLPart.Instructions.Add(instruction)

        instruction = New MultilevelBomInstruction("Cost", FormatNumber(PriceRounded, 2))
        PDLPart.Instructions.Add(instruction)

        'END Price SECTION----------------------------------------------------------------------------------------

        'Color Finish
        Dim strSpacerColorDisplay As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Performance Divided Lites", "Interior", True).ColorFinish
        ' Finish and color come from the same description call as ColorFinish, so these entries
        ' agree with the primed/natural choice above.
        Dim strSpacerFinishFinal As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Performance Divided Lites", "Interior", True).Finish
        Dim strSpacerColorFinal As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Performance Divided Lites", "Interior", True).Color
        instruction = New MultilevelBomInstruction("Grille Color/Finish", strSpacerColorDisplay)
        PDLPart.Instructions.Add(instruction)

        'Grille Finish
        instruction = New MultilevelBomInstruction("Grille Finish", strSpacerFinishFinal)
        PDLPart.Instructions.Add(instruction)
        'Grille Color
        instruction = New MultilevelBomInstruction("Grille Color", strSpacerColorFinal)
        PDLPart.Instructions.Add(instruction)
        ' Joins the final pattern name (after any "PER DWG" change), mapped species, the fraction
        ' width and height, bar size and interior profile. For example, a Colonial glass starts
        ' "Colonial PDL, Red Oak, Width/Height: ".
        Dim strGrillePurchaseDescription As String = strVertBarStr & " PDL, " & strInteriorSpeciesOnly & ", " & "Width/Height: " & strDivWidth & " x " & strDivHeight & ", " & strBarSize & " " & strBarProfile & " Bar"

        ' The count suffix is added only when both counts are nonzero; 3 wide and 2 high appends
        ' ", 3W2H". PER DWG or unlisted patterns with zero counts get no suffix.
        If Not vExpandHorizontallyArr = 0 And Not vExpandVerticallyArr = 0 Then
            strGrillePurchaseDescription = strGrillePurchaseDescription & ", " & vExpandHorizontallyArr & "W" & vExpandVerticallyArr & "H"
        End If

        instruction = New MultilevelBomInstruction("PurchaseDescription", strGrillePurchaseDescription)
        PDLPart.Instructions.Add(instruction)

        'add leadtime to grille part
        Dim strGrillePartLeadTime As Single = 7
        ' Lead time is 7 for "Pine" and 12 for any other mapped species, empty included.
        If Not strInteriorSpeciesOnly = "Pine" Then
            strGrillePartLeadTime = 12
        End If
        instruction = New MultilevelBomInstruction("Purchased Leadtime", strGrillePartLeadTime)
        PDLPart.Instructions.Add(instruction)

        ' The two symmetry entries carry fixed placeholder text and are always the part's last
        ' instructions.
        instruction = New MultilevelBomInstruction("EDI Grille Symmetry Width", "TBD - Future Functionality")
        PDLPart.Instructions.Add(instruction)

        instruction = New MultilevelBomInstruction("EDI Grille Symmetry Height", "TBD - Future Functionality")
        PDLPart.Instructions.Add(instruction)




    End Sub
End Class
