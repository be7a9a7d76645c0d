' Adds one special-order part for exterior divided-lite bar material to the given grille BOM. It
' fills that part with named instructions for size, pattern, lite counts, bar positions, finish,
' price and a purchase description. The single method reads unit-type flags and question answers
' from the window, the glass and the grille application, then derives its values in stages: finish
' codes, blade offsets, grille and outer sizes, a pattern name with lite counts, sorted bar
' positions, and a priced total. The order matters because the final offsets feed both the sizes
' and the bar origin, and the pattern name decides the lite counts, the pricing rule and the
' purchase text.
Imports WeltaRia

Imports ZALDETIA.DataLayer
Imports ZALDETIA.Services
Imports ZALDETIA.BuildingBlocksInterface
Imports ZALDETIA.BuildingBlocks
Imports TormeVex


Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Several branches compare oGlass by reference with oWindow.glass(1) to tell which glass of
    ''' the window is being processed, so oGlass has to be the window's own glass object for those
    ''' branches to fire.
    ''' </summary>
    Public Sub AddPurchasedExteriorPDLPartAndInstructions(ByVal oWindow As WeltaRia.Window, ByVal oGlass As WeltaRia.Glass, ByVal GrilleBOM As TormeVex.MultilevelBom, ByVal WhichSide As String)

        ' One variable is reused for every instruction; each step assigns a newly constructed
        ' instruction before adding it, so the instructions end up on the part in the order the
        ' code below adds them.
        Dim BInstruction As TormeVex.MultilevelBomInstruction

        '------- Begin Parts & Instructions -------
        'Add a part to represent the PDL bar material
        Dim PartPDL As New TormeVex.MultilevelBomPart("PDL-FrontLine", 1)
        PartPDL.Description = "PDL purchased from FrontLine"
        PartPDL.SpecialOrder = True
        ' The part joins the BOM before it has any instructions; every instruction below is
        ' appended to this same part object.
        GrilleBOM.Parts.Add(PartPDL)

        'Add sash instructions to part
        PartPDL.Instructions.Add(New TormeVex.MultilevelBomInstruction("2179W - FrontLine PDL", "PDL"))

        '----------------- Instructions -----------------
        BInstruction = Nothing

        Dim GrilleBarList As WeltaRia.GrilleBarList

        ' Both offsets default to 0.53125 (17/32) per side and are overwritten by the unit-type
        ' blocks below. The interior value is subtracted twice from the width and added to the X
        ' origin, and the exterior value from the height and the Y origin, so in practice they act
        ' as the horizontal and vertical offsets.
        Dim CasementBladeOffsetInterior As Single = 0.53125
        Dim CasementBladeOffsetExterior As Single = 0.53125
        ' -999 marks sizes not yet computed; all four are assigned before any instruction reads
        ' them.
        Dim GrilleWidth As Single = -999
        Dim GrilleHeight As Single = -999
        Dim GrilleOSMWidth As Single = -999
        Dim GrilleOSMHeight As Single = -999

        ' Top-left origin of the grille inside the glass; every bar dimension is measured from
        ' here, so it must be set only after the offsets are final.
        Dim DrawStartXTopLeft As Single
        Dim DrawStartYTopLeft As Single

        ' Lite counts are Single because they come from CurrentFloatValue; all of them are reset
        ' to 0 just before the counting block.
        Dim CountColonial As Single
        Dim CountA As Single
        Dim CountB As Single
        Dim CountC As Single
        Dim CountD As Single
        Dim CountE As Single
        Dim CountF As Single
        Dim CountDiamondPolygon As Single
        Dim CountDiamondRadius As Single
        Dim CountTotalTotal As Single
        Dim TotalProfiles As Single

        ' Fractional text forms of the grille size are used only in the purchase description; the
        ' numeric size instructions carry the full Single values.
        Dim GrilleWidthTruncated As String = ""
        Dim GrilleHeightTruncated As String = ""

        Dim DAILogMessage As String = ""
        Dim TestStr As String = ""

        Dim PDL As Boolean = False
        Dim DiamondPlacement As Boolean = False
        Dim PaintAccentBool As Boolean = False
        Dim IsVentPicture As Boolean = False

        ' Each flag is evaluated once and then combined by later branches. Nothing here makes them
        ' mutually exclusive, so when more than one is true the branch order decides which offset
        ' or rule applies.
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
        Dim IsVistaLuxe As Boolean = CSSharedFunctions.CC_IsVistaLuxe(oWindow)
        Dim IsWindquest As Boolean = CSSharedFunctions.CC_IsWindquest(oWindow)
        Dim IsCasement As Boolean = CSSharedFunctions.CC_IsCasement(oWindow)
        Dim IsAwning As Boolean = CSSharedFunctions.CC_IsAwning(oWindow)
        Dim IsFrenchCasement As Boolean = CSSharedFunctions.CC_IsFrenchCasement(oWindow)
        Dim IsCasementAwningPicture As Boolean = CSSharedFunctions.CC_IsCasementAwningPicture(oWindow)
        Dim IsCasementAwningTransom As Boolean = CSSharedFunctions.CC_IsCasementAwningTransom(oWindow)
        Dim IsCasementBay As Boolean = CSSharedFunctions.CC_IsCasementBay(oWindow)
        Dim IsCasementBow As Boolean = CSSharedFunctions.CC_IsCasementBow(oWindow)
        Dim IsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(oWindow)

        ' Back-end values of unit and glass questions. MullType actually comes from the "Sash
        ' Material" question and is compared with "Wood", "Extruded" and "Clad" below.
        Dim MullType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)
        Dim PanelThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True)
        Dim FrameType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True)
        Dim PanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)
        Dim UnitModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        Dim GlassType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True)
        Dim GlassThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True)
        Dim GlazingBead As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glazing Bead", True)

        ' Bar size and exterior bar profile come from the grille application's own question
        ' collection, not from the window's question groups. Together they pick the bar material
        ' text and the pricing lookup column.
        Dim BarSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.Grilleapp.Questions.Item("Bar Size"), True)
        Dim BarProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.Grilleapp.Questions.Item("Bar Profile - Exterior"), True)

        ' The color/finish description is upper-cased so the comparisons below match regardless of
        ' case. Only exact matches of the listed descriptions set a finish and a color quality.
        Dim sSpeciesFinishColorDescriptionType As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Performance Divided Lites", "Exterior", True).ColorFinish.ToUpper
        ' These placeholders stay in the Finish and Color Quality instructions and in the purchase
        ' description whenever the description matches none of the cases. The primer case sets an
        ' empty color quality.
        Dim Finish As String = "Unknown FrontLine Finish"
        Dim ColorQuality As String = "Unknown FrontLine Color Quality"
        '--------------------------------------------------------------------------------------------
        '--------------------------------------------------------------------------------------------
        'Finshes & Color Qualites
        '--------------------------------------------------------------------------------------------
        '--------------------------------------------------------------------------------------------
        If sSpeciesFinishColorDescriptionType = "EPOXY PRIMER" Then
            Finish = "436 Primer White"
            ColorQuality = ""
        ElseIf sSpeciesFinishColorDescriptionType = "ULTRA PURE WHITE 70% FLUOROPOLYMER" Then
            Finish = "437 White"
            ColorQuality = "2605 Kynar"
        ElseIf sSpeciesFinishColorDescriptionType = "TRUFFLE 70% FLUOROPOLYMER" Then
            Finish = "458 Truffle"
            ColorQuality = "2605 Kynar"
        ElseIf sSpeciesFinishColorDescriptionType = "COAL BLACK 70% FLUOROPOLYMER" Then
            Finish = "207 Coal Black"
            ColorQuality = "2605 Kynar"
        ElseIf sSpeciesFinishColorDescriptionType = "ABALONE 70% FLUOROPOLYMER" Then
            Finish = "426 Abalone"
            ColorQuality = "2605 Kynar"
        ElseIf sSpeciesFinishColorDescriptionType = "ONYX 70% FLUOROPOLYMER" Then
            Finish = "478 Onyx"
            ColorQuality = "2605 Kynar"
        ElseIf sSpeciesFinishColorDescriptionType = "MIDNIGHT 70% FLUOROPOLYMER" Then
            Finish = "455 Midnight"
            ColorQuality = "2605 Kynar"
        ElseIf sSpeciesFinishColorDescriptionType = "RUSTIC 70% FLUOROPOLYMER" Then
            Finish = "172 Rustic"
            ColorQuality = "2605 Kynar"
        ElseIf sSpeciesFinishColorDescriptionType = "CLOUD 70% FLUOROPOLYMER" Then
            Finish = "479 Cloud"
            ColorQuality = "2605 Kynar"
        End If


        ' Casement-family units without the IsVistaLuxe flag get offsets by operation. Crank-out
        ' models use 0.5390625 (69/128), except wood French casements, which use 0.5078125
        ' (65/128). All other models use 0.515625 (33/64).
        If (IsCasement Or IsAwning Or IsCasementAwningPicture Or IsCasementAwningTransom Or IsCasementBay Or IsCasementBow Or IsFrenchCasement) And Not IsVistaLuxe Then
            If UnitModel.Contains("Crank Out") Then
                If IsFrenchCasement And (MullType = "Wood") Then
                    CasementBladeOffsetInterior = 0.5078125
                    CasementBladeOffsetExterior = 0.5078125
                Else
                    CasementBladeOffsetInterior = 0.5390625
                    CasementBladeOffsetExterior = 0.5390625
                End If
            Else
                CasementBladeOffsetInterior = 0.515625
                CasementBladeOffsetExterior = 0.515625
            End If
        End If

        ' This runs after the block above, so IsVistaLuxe casements and awnings take 0.546875
        ' (35/64). Other IsVistaLuxe casement-family units keep the 0.53125 default, because the
        ' first block skips them.
        If (IsCasement Or IsAwning) And IsVistaLuxe Then
            CasementBladeOffsetInterior = 0.546875
            CasementBladeOffsetExterior = 0.546875
        End If

        ' Exterior doors override everything set above and are the case with different horizontal
        ' and vertical offsets. Wood uses 0.546875 across and 0.53125 down; other materials use
        ' 0.53125 and 0.5. Example: a 30 x 60 wood door glass gives 30 - 1.09375 = 28.90625 wide
        ' and 60 - 1.0625 = 58.9375 high.
        If IsExteriorDoor Then
            If MullType = "Wood" Then
                CasementBladeOffsetInterior = 0.546875
                CasementBladeOffsetExterior = 0.53125
            Else
                CasementBladeOffsetInterior = 0.53125
                CasementBladeOffsetExterior = 0.5
            End If
        End If

        'Find the raw material element for the PDL
        Dim LookupMaterial As String = "N/A"
        Dim PurchaseDescriptionMaterial As String = "N/A"
        Dim BarProfilePDLExt As String = "Unknown Profile"
        Dim BarProfilePDLPurchaseDescriptionMaterial As String = "Unknown Profile"

        ' Maps bar size and exterior profile to a profile name and a purchase material text. Any
        ' size or profile not listed leaves "Unknown Profile", which then appears in the Bar
        ' Profile instruction and in the purchase description. The inch mark in each literal is
        ' written as a doubled quote.
        If BarSize = "7/8""" Then
            If BarProfile = "Square (S4S)" Then
                BarProfilePDLExt = "Milenix Profile B8809"
                BarProfilePDLPurchaseDescriptionMaterial = "7/8"" Aluminum - AL215"
            ElseIf BarProfile = "Beveled" Then
                BarProfilePDLExt = "Milenix Profile B8803"
                BarProfilePDLPurchaseDescriptionMaterial = "7/8"" Aluminum - AL212"
            End If
        ElseIf BarSize = "1 1/8""" Then
            If BarProfile = "Square (S4S)" Then
                BarProfilePDLExt = "Milenix Profile B8810"
                BarProfilePDLPurchaseDescriptionMaterial = "1-1/8"" Aluminum - AL???"
            ElseIf BarProfile = "Beveled" Then
                BarProfilePDLExt = "Milenix Profile B8804"
                BarProfilePDLPurchaseDescriptionMaterial = "1-1/8"" Aluminum - AL405"
            End If
        ElseIf BarSize = "5/8""" Then
            If BarProfile = "Square (S4S)" Then
                BarProfilePDLExt = "Milenix Profile B8819"
                BarProfilePDLPurchaseDescriptionMaterial = "5/8"" Aluminum - AL109"
            ElseIf BarProfile = "Beveled" Then
                BarProfilePDLExt = "Milenix Profile B8807"
                BarProfilePDLPurchaseDescriptionMaterial = "5/8"" Aluminum - AL???"
            End If
        End If

        ' ----------------- Part Layouts - ExtendToEachOther -----------------

        'If we have a Direct Set Profile, add the extra offset
        If FrameType.Contains("Direct Set") Then
            PDL = True
            Dim TempProfileType As String = ""
            ' The Profile answer is read only when the Unit group and the question exist and the
            ' question is visible. Otherwise TempProfileType stays empty, which counts as neither
            ' DHDS nor BLDS, so the larger offset applies.
            If Not oWindow.QuestionGroups.Item("Unit") Is Nothing Then
                If Not oWindow.QuestionGroups.Item("Unit").Questions.Item("Profile") Is Nothing Then
                    If oWindow.QuestionGroups.Item("Unit").Questions.Item("Profile").Visible = True Then
                        TempProfileType = oWindow.QuestionGroups.Item("Unit").Questions.Item("Profile").CurrentStringValue.ToString
                    End If
                End If
            End If
            ' Direct Set frames are the last offset rule and override every earlier one, exterior
            ' doors included. They use 0.59375 (19/32) on both axes unless the profile is DHDS or
            ' BLDS, in which case the offsets set above stand.
            If Not (TempProfileType = "DHDS" Or TempProfileType = "BLDS") Then 'If the profile is NOT fin fix, add the extra offset
                CasementBladeOffsetInterior = 0.59375
                CasementBladeOffsetExterior = 0.59375

            End If
        End If


        '------- Add Instructions -------
        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Component Type", "Complete Assembly")
        ' Marks the part as a complete assembly; the size, pattern and price instructions that
        ' follow all describe that one assembly.
        PartPDL.Instructions.Add(BInstruction)



        ' Width is the glass width less the horizontal offset on both sides. Example: 24 wide with
        ' the 0.53125 default gives 24 - 1.0625 = 22.9375.
        GrilleWidth = oGlass.Width - (CasementBladeOffsetInterior * 2)

        ' Extruded crank-out French casements get 1/16 added to the width only. Because it is
        ' added before the fraction conversion and the OSM step, it carries into the width text,
        ' the Grille Width and the OSM Width.
        If IsFrenchCasement And UnitModel.Contains("Crank Out") And MullType = "Extruded" Then
            GrilleWidth += 0.0625
        End If

        ' The width is converted to fractional text on a 1/64 (0.015625) step; the numeric width
        ' instruction just below still sends the unconverted Single value.
        GrilleWidthTruncated = TormeVex.GeneralMath.ConvertDecimalToFraction(GrilleWidth, 0.015625)

        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Grille Width", GrilleWidth)
        PartPDL.Instructions.Add(BInstruction)

        ' Height uses the vertical offset at top and bottom. Example: 36 high with 0.5390625 gives
        ' 36 - 1.078125 = 34.921875.
        GrilleHeight = oGlass.Height - (CasementBladeOffsetExterior * 2)

        GrilleHeightTruncated = TormeVex.GeneralMath.ConvertDecimalToFraction(GrilleHeight, 0.015625)

        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Grille Height", GrilleHeight)
        PartPDL.Instructions.Add(BInstruction)

        ' For IsVistaLuxe units the OSM size equals the grille size. All others add 0.5 to each
        ' dimension, so 22.9375 x 34.921875 becomes 23.4375 x 35.421875.
        If IsVistaLuxe Then
            GrilleOSMWidth = GrilleWidth
            GrilleOSMHeight = GrilleHeight
        Else
            GrilleOSMWidth = GrilleWidth + 0.5
            GrilleOSMHeight = GrilleHeight + 0.5
        End If


        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Grille OSM Width", GrilleOSMWidth)
        PartPDL.Instructions.Add(BInstruction)

        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Grille OSM Height", GrilleOSMHeight)
        PartPDL.Instructions.Add(BInstruction)


        ' The grille type is always sent as no surround; the Surround Profile instruction later
        ' sends PurchaseDescriptionMaterial, which keeps its "N/A" starting value.
        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Grille Type", "No Surround")
        PartPDL.Instructions.Add(BInstruction)

        Dim GPIDesc As String = ""
        Dim BarProfilePDLDesc As String = ""

        Dim TempBringHorizontalBarsThrough As String = ""

        Dim TempBringVerticalBarsThrough As String = ""

        ' Starts at "No" and is switched to "Yes" only inside the Colonial branch, when spacing is
        ' unequal or the division is custom. No branch sets it back to "No".
        Dim GrilleDivisionCustomSpecifyOverride As String = "No"

        Dim GrilleDivisionType As String = ""

        ' Holds the answer's ToString text, read once here. The hung and slider branches use it to
        ' skip the bars-through check when this glass is already custom; the other division checks
        ' compare CurrentAnswerBackendName instead.
        If Not oGlass.Questions.Item("Grille Division Type") Is Nothing Then
            If Not oGlass.Questions.Item("Grille Division Type").CurrentAnswer Is Nothing Then
                GrilleDivisionType = oGlass.Questions.Item("Grille Division Type").CurrentAnswer.ToString
            End If
        End If

        ' Lite counts default to 0. Patterns that never set them send 0 in the Lites Wide and
        ' Lites High instructions and drop the width-by-height suffix from the purchase
        ' description.
        Dim NumberWide As Single = 0
        Dim NumberHigh As Single = 0

        ' Each pattern is recognized by either of two GPI codes, except Special, which has one. A
        ' code not listed leaves GPIDesc empty, so that glass falls through every refinement
        ' branch and is priced by the last pricing branch.
        If (oWindow.Grillepattern.GPI = 1) Or (oWindow.Grillepattern.GPI = 1301) Then
            'Colonial
            GPIDesc = "Colonial"
        ElseIf (oWindow.Grillepattern.GPI = 2) Or (oWindow.Grillepattern.GPI = 1302) Then
            'Marginal
            GPIDesc = "Marginal"
        ElseIf (oWindow.Grillepattern.GPI = 3) Or (oWindow.Grillepattern.GPI = 1303) Then
            'Double Marginal
            GPIDesc = "Double Marginal"
        ElseIf (oWindow.Grillepattern.GPI = 5) Or (oWindow.Grillepattern.GPI = 1305) Then
            'Ladder
            GPIDesc = "Ladder"
        ElseIf (oWindow.Grillepattern.GPI = 10) Or (oWindow.Grillepattern.GPI = 1310) Then
            'Sunburst
            GPIDesc = "Sunburst"
            ' On hung units, a radial pattern on oWindow.glass(1) is changed to Colonial. That
            ' glass then takes the Colonial branch below, reads its own Number Wide and Number
            ' High, and is priced at the Colonial rate. The same rule repeats for each radial
            ' pattern below.
            If IsDoubleHung Or IsSingleHung Then
                'Double Hung and Single Hung Do not offer the Radius PDL Pattern Type for the Inside Glass
                If oGlass Is oWindow.glass(1) Then
                    'This is the interior glass - Normal and Vertex
                    GPIDesc = "Colonial"
                End If
            End If
        ElseIf (oWindow.Grillepattern.GPI = 11) Or (oWindow.Grillepattern.GPI = 1311) Then
            'Starburst
            GPIDesc = "Starburst"
            If IsDoubleHung Or IsSingleHung Then
                'Double Hung and Single Hung Do not offer the Radius PDL Pattern Type for the Inside Glass
                If oGlass Is oWindow.glass(1) Then
                    'This is the interior glass - Normal and Vertex
                    GPIDesc = "Colonial"
                End If
            End If
        ElseIf (oWindow.Grillepattern.GPI = 12) Or (oWindow.Grillepattern.GPI = 1312) Then
            'Radius
            GPIDesc = "Renaissance"
            If IsDoubleHung Or IsSingleHung Then
                'Double Hung and Single Hung Do not offer the Radius PDL Pattern Type for the Inside Glass
                If oGlass Is oWindow.glass(1) Then
                    'This is the interior glass - Normal and Vertex
                    GPIDesc = "Colonial"
                End If
            End If
        ElseIf (oWindow.Grillepattern.GPI = 13) Or (oWindow.Grillepattern.GPI = 1313) Then
            'Gothic
            GPIDesc = "Gothic"
            If IsDoubleHung Or IsSingleHung Then
                'Double Hung and Single Hung Do not offer the Radius PDL Pattern Type for the Inside Glass
                If oGlass Is oWindow.glass(1) Then
                    'This is the interior glass - Normal and Vertex
                    GPIDesc = "Colonial"
                End If
            End If
        ElseIf (oWindow.Grillepattern.GPI = 15) Or (oWindow.Grillepattern.GPI = 1315) Then
            'Spider
            GPIDesc = "Spider"
            If IsDoubleHung Or IsSingleHung Then
                'Double Hung and Single Hung Do not offer the Radius PDL Pattern Type for the Inside Glass
                If oGlass Is oWindow.glass(1) Then
                    'This is the interior glass - Normal and Vertex
                    GPIDesc = "Colonial"
                End If
            End If
        ElseIf oWindow.Grillepattern.GPI = 20 Then
            'Special Grid Pattern
            GPIDesc = "Special"
        ElseIf (oWindow.Grillepattern.GPI = 25) Or (oWindow.Grillepattern.GPI = 1325) Then
            'Diamond Pattern
            GPIDesc = "Diamond"
        End If

        ' This second pass turns GPIDesc into the final pattern name and sets the bar-pattern text
        ' and lite counts. Renaissance, Gothic, Spider, Special and an empty GPIDesc match no
        ' branch here, so BarProfilePDLDesc stays empty and the counts stay 0.
        If GPIDesc = "Colonial" Then
            'Colonial
            'What division type to we have?(colonial, ornamental, snap in)
            BarProfilePDLDesc = "Colonial"
            ' For studio and transom hung units, either an Equal Spacing backend answer of "FALSE"
            ' or a Custom Specify division sets the override. Both checks run, and either one is
            ' enough.
            If IsDoubleSingleHungStudio Or IsDoubleHungStudio Or IsSingleHungStudio Then
                'If equal spacing, it is a Colonial, if not, it is the equivalent of custom specify
                If Not (oGlass.Questions.Item("Equal Spacing") Is Nothing) Then
                    If Not (oGlass.Questions.Item("Equal Spacing").CurrentAnswer Is Nothing) Then
                        If oGlass.Questions.Item("Equal Spacing").CurrentAnswerBackendName = "FALSE" Then
                            GrilleDivisionCustomSpecifyOverride = "Yes"
                        End If
                    End If
                End If

                'If Division type is Custom Specify, set attribute value to Yes
                'ignore the equal spacing response if custom is present
                If Not oGlass.Questions.Item("Grille Division Type") Is Nothing Then
                    If Not oGlass.Questions.Item("Grille Division Type").CurrentAnswer Is Nothing Then
                        If oGlass.Questions.Item("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                            GrilleDivisionCustomSpecifyOverride = "Yes"
                        End If
                    End If
                End If
            ElseIf IsDoubleSingleHungTransom Or IsDoubleHungTransom Or IsSingleHungTransom Then
                'If equal spacing, it is a Colonial, if not, it is the equivalent of custom specify
                If Not (oGlass.Questions.Item("Equal Spacing") Is Nothing) Then
                    If Not (oGlass.Questions.Item("Equal Spacing").CurrentAnswer Is Nothing) Then
                        If oGlass.Questions.Item("Equal Spacing").CurrentAnswerBackendName = "FALSE" Then
                            GrilleDivisionCustomSpecifyOverride = "Yes"
                        End If
                    End If
                End If

                'If Division type is Custom Specify, set attribute value to Yes
                'ignore the equal spacing response if custom is present
                If Not oGlass.Questions.Item("Grille Division Type") Is Nothing Then
                    If Not oGlass.Questions.Item("Grille Division Type").CurrentAnswer Is Nothing Then
                        If oGlass.Questions.Item("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                            GrilleDivisionCustomSpecifyOverride = "Yes"
                        End If
                    End If
                End If
            ElseIf IsDoubleHung Or IsSingleHung Then
                ' Only oWindow.glass(1) can inherit custom status from the other glass. When
                ' vertical bars are brought through and this glass is not itself custom, a Custom
                ' Specify division on oWindow.glass(0) sets the override. For IsWindquest units,
                ' more than two lites wide also sets it: Number Wide 3 gives "Yes", 2 does not.
                If oGlass Is oWindow.glass(1) Then
                    'This is the interior glass - Normal and Vertex
                    If Not oGlass.Questions.Item("Bring Vertical Bars Through") Is Nothing Then
                        If Not oGlass.Questions.Item("Bring Vertical Bars Through").CurrentAnswer Is Nothing Then
                            TempBringVerticalBarsThrough = oGlass.Questions.Item("Bring Vertical Bars Through").CurrentAnswer.DisplayName
                        End If
                    End If

                    If TempBringVerticalBarsThrough = "Yes" And Not GrilleDivisionType = "Custom Specify" Then
                        If Not oGlass.Questions.Item("Grille Division Type") Is Nothing Then
                            If Not oGlass.Questions.Item("Grille Division Type").CurrentAnswer Is Nothing Then
                                If oWindow.glass(0).Questions.Item("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                                    GrilleDivisionCustomSpecifyOverride = "Yes"
                                ElseIf IsWindquest AndAlso Not oGlass.Questions.Item("Number Wide") Is Nothing Then
                                    Dim NumWide As Single = oGlass.Questions.Item("Number Wide").CurrentFloatValue()
                                    If NumWide > 2 Then
                                        GrilleDivisionCustomSpecifyOverride = "Yes"
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If

                ' Apart from the glass(1) logic, this glass's own Custom Specify division sets the
                ' override whenever the question exists and is answered.
                If Not oGlass.Questions.Item("Grille Division Type") Is Nothing Then
                    If Not oGlass.Questions.Item("Grille Division Type").CurrentAnswer Is Nothing Then
                        'If Division type is Custom Specify, set attribute value to Yes
                        If oGlass.Questions.Item("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                            GrilleDivisionCustomSpecifyOverride = "Yes"
                        End If
                    End If
                End If

            ElseIf IsDoubleSlider Or IsSingleSlider Then
                ' Sliders follow the hung logic on the other axis. For oWindow.glass(1),
                ' horizontal bars brought through combined with a Custom Specify division on
                ' oWindow.glass(0) set the override. For IsWindquest units, more than two lites
                ' high also sets it.
                If oGlass Is oWindow.glass(1) Then
                    'This is the interior glass
                    If Not oGlass.Questions.Item("Bring Horizontal Bars Through") Is Nothing Then
                        If Not oGlass.Questions.Item("Bring Horizontal Bars Through").CurrentAnswer Is Nothing Then
                            TempBringHorizontalBarsThrough = oGlass.Questions.Item("Bring Horizontal Bars Through").CurrentAnswer.DisplayName
                        End If
                    End If

                    If TempBringHorizontalBarsThrough = "Yes" And Not GrilleDivisionType = "Custom Specify" Then 'If Division type is Custom Specify, set attribute value to Yes
                        If Not oWindow.glass(0).Questions.Item("Grille Division Type") Is Nothing Then
                            If Not oWindow.glass(0).Questions.Item("Grille Division Type").CurrentAnswer Is Nothing Then
                                If oWindow.glass(0).Questions.Item("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                                    GrilleDivisionCustomSpecifyOverride = "Yes"
                                ElseIf IsWindquest AndAlso Not oGlass.Questions.Item("Number High") Is Nothing Then
                                    Dim NumHigh As Single = oGlass.Questions.Item("Number High").CurrentFloatValue()
                                    If NumHigh > 2 Then
                                        GrilleDivisionCustomSpecifyOverride = "Yes"
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                If Not oGlass.Questions.Item("Grille Division Type") Is Nothing Then
                    If Not oGlass.Questions.Item("Grille Division Type").CurrentAnswer Is Nothing Then
                        If oGlass.Questions.Item("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                            GrilleDivisionCustomSpecifyOverride = "Yes"
                        End If
                    End If
                End If
                If Not oGlass.Questions.Item("Grille Division Type") Is Nothing Then
                    If Not oGlass.Questions.Item("Grille Division Type").CurrentAnswer Is Nothing Then
                        'If Division type is Custom Specify, set attribute value to Yes
                        If oGlass.Questions.Item("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                            GrilleDivisionCustomSpecifyOverride = "Yes"
                        End If
                    End If
                End If

            Else
                'If equal spacing, it is a Colonial, if not, it is the equivalent of custom specify
                If Not oGlass.Questions.Item("Equal Spacing") Is Nothing Then
                    ' Any other unit type uses the plain rule: unequal spacing or a Custom Specify
                    ' division sets the override.
                    If Not oGlass.Questions.Item("Equal Spacing").CurrentAnswer Is Nothing Then
                        If oGlass.Questions.Item("Equal Spacing").CurrentAnswerBackendName = "FALSE" Then
                            GrilleDivisionCustomSpecifyOverride = "Yes"
                        End If
                    End If
                End If
                If Not oGlass.Questions.Item("Grille Division Type") Is Nothing Then
                    If Not oGlass.Questions.Item("Grille Division Type").CurrentAnswer Is Nothing Then
                        If oGlass.Questions.Item("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                            GrilleDivisionCustomSpecifyOverride = "Yes"
                        End If
                    End If
                End If
            End If

        ElseIf GPIDesc = "Marginal" Then
            'Marginal
            BarProfilePDLDesc = "Prairie"

            ' Marginal patterns are named from the display names of the chosen horizontal and
            ' vertical margin bars. The lite counts are fixed for each combination rather than
            ' read from questions. Example: "Top & Bottom" with "Left Only" gives "Left Marginal",
            ' 2 wide by 3 high.
            Dim GrilleTopBarsOneFourth As String = ""
            Dim GrilleSideBarsOneFourth As String = ""

            'Use level one Horiz and Vert. Bar questions since separate from Ornamental

            If Not oGlass.Questions.Item("Horizontal Bars") Is Nothing Then
                If Not oGlass.Questions.Item("Horizontal Bars").CurrentAnswer Is Nothing Then
                    GrilleTopBarsOneFourth = oGlass.Questions.Item("Horizontal Bars").CurrentAnswer.DisplayName.ToString
                End If
            End If

            If Not oGlass.Questions.Item("Vertical Bars") Is Nothing Then
                If Not oGlass.Questions.Item("Vertical Bars").CurrentAnswer Is Nothing Then
                    GrilleSideBarsOneFourth = oGlass.Questions.Item("Vertical Bars").CurrentAnswer.DisplayName.ToString
                End If
            End If

            If GrilleTopBarsOneFourth = "Top & Bottom" Then
                If GrilleSideBarsOneFourth = "Left & Right" Then
                    GPIDesc = "Marginal"
                    NumberWide = 3
                    NumberHigh = 3
                ElseIf GrilleSideBarsOneFourth = "Left Only" Then
                    GPIDesc = "Left Marginal"
                    NumberWide = 2
                    NumberHigh = 3
                ElseIf GrilleSideBarsOneFourth = "Right Only" Then
                    GPIDesc = "Right Marginal"
                    NumberWide = 2
                    NumberHigh = 3
                ElseIf GrilleSideBarsOneFourth = "None" Then
                    GPIDesc = "Center Marginal"
                    NumberWide = 1
                    NumberHigh = 3
                Else
                    ' An unlisted side-bar answer, including a missing one, turns both the pattern
                    ' name and the bar text into "PER DWG" and leaves the lite counts at 0.
                    GPIDesc = "PER DWG"
                    BarProfilePDLDesc = "PER DWG"
                End If
            ElseIf GrilleTopBarsOneFourth = "Top Only" Then
                If GrilleSideBarsOneFourth = "Left & Right" Then
                    GPIDesc = "Top Marginal"
                    NumberWide = 3
                    NumberHigh = 2
                ElseIf GrilleSideBarsOneFourth = "Left Only" Then
                    GPIDesc = "Top Left Marginal"
                    NumberWide = 2
                    NumberHigh = 2
                ElseIf GrilleSideBarsOneFourth = "Right Only" Then
                    GPIDesc = "Top Right Marginal"
                    NumberWide = 2
                    NumberHigh = 2
                ElseIf GrilleSideBarsOneFourth = "None" Then
                    GPIDesc = "Top Marginal"
                    NumberWide = 1
                    NumberHigh = 2
                Else
                    GPIDesc = "PER DWG"
                    BarProfilePDLDesc = "PER DWG"
                End If
            ElseIf GrilleTopBarsOneFourth = "Bottom Only" Then
                If GrilleSideBarsOneFourth = "Left & Right" Then
                    GPIDesc = "Bottom Marginal"
                    NumberWide = 3
                    NumberHigh = 2
                ElseIf GrilleSideBarsOneFourth = "Left Only" Then
                    GPIDesc = "Bottom Left Marginal"
                    NumberWide = 2
                    NumberHigh = 2
                ElseIf GrilleSideBarsOneFourth = "Right Only" Then
                    GPIDesc = "Bottom Right Marginal"
                    NumberWide = 2
                    NumberHigh = 2
                ElseIf GrilleSideBarsOneFourth = "None" Then
                    GPIDesc = "Bottom Marginal"
                    NumberWide = 1
                    NumberHigh = 2
                Else
                    GPIDesc = "PER DWG"
                    BarProfilePDLDesc = "PER DWG"
                End If
            ElseIf GrilleTopBarsOneFourth = "None" Then
                If GrilleSideBarsOneFourth = "Left & Right" Then
                    GPIDesc = "Center Marginal"
                    NumberWide = 3
                    NumberHigh = 1
                ElseIf GrilleSideBarsOneFourth = "Left Only" Then
                    GPIDesc = "Left Marginal"
                    NumberWide = 2
                    NumberHigh = 1
                ElseIf GrilleSideBarsOneFourth = "Right Only" Then
                    GPIDesc = "Right Marginal"
                    NumberWide = 2
                    NumberHigh = 1
                ElseIf GrilleSideBarsOneFourth = "None" Then
                    ' Having no margin bars on either axis is treated the same as an unknown
                    ' answer: "PER DWG" with counts of 0.
                    GPIDesc = "PER DWG"
                    BarProfilePDLDesc = "PER DWG"
                Else
                    GPIDesc = "PER DWG"
                    BarProfilePDLDesc = "PER DWG"
                End If
            Else
                GPIDesc = "PER DWG"
                BarProfilePDLDesc = "PER DWG"

            End If

        ElseIf GPIDesc = "Double Marginal" Then
            'Double Marginal
            BarProfilePDLDesc = "Prairie"
            ' Double marginal always sends a 5 by 5 lite layout with the Prairie bar text.
            NumberWide = 5
            NumberHigh = 5

        ElseIf GPIDesc = "Starburst" Then
            'There are multiple different sunburst pattern types
            BarProfilePDLDesc = "TBD"

            ' Starburst options are read by backend name. An absent or unanswered question leaves
            ' its text empty, and the tests below treat that empty text as a non-standard choice.
            Dim NumberOfRadiusBars As String = ""
            Dim NumberOfSpokes As String = ""
            Dim HubType As String = ""
            Dim LowerRecPattern As String = ""
            Dim GrilleBarSegment As String = ""

            If Not oGlass.Questions.Item("Number of Radius Bars") Is Nothing Then
                If Not oGlass.Questions.Item("Number of Radius Bars").CurrentAnswer Is Nothing Then
                    NumberOfRadiusBars = oGlass.Questions.Item("Number of Radius Bars").CurrentAnswerBackendName.ToString
                End If
            End If
            If Not oGlass.Questions.Item("Number of Spokes") Is Nothing Then
                If Not oGlass.Questions.Item("Number of Spokes").CurrentAnswer Is Nothing Then
                    NumberOfSpokes = oGlass.Questions.Item("Number of Spokes").CurrentAnswerBackendName.ToString
                End If
            End If
            If Not oGlass.Questions.Item("Hub Type") Is Nothing Then
                If Not oGlass.Questions.Item("Hub Type").CurrentAnswer Is Nothing Then
                    HubType = oGlass.Questions.Item("Hub Type").CurrentAnswerBackendName.ToString
                End If
            End If
            If Not oGlass.Questions.Item("Lower Rectangle Pattern") Is Nothing Then
                If Not oGlass.Questions.Item("Lower Rectangle Pattern").CurrentAnswer Is Nothing Then
                    LowerRecPattern = oGlass.Questions.Item("Lower Rectangle Pattern").CurrentAnswerBackendName.ToString
                End If
            End If
            If Not oGlass.Questions.Item("Grille Division Type") Is Nothing Then
                If Not oGlass.Questions.Item("Grille Division Type").CurrentAnswer Is Nothing Then
                    GrilleBarSegment = oGlass.Questions.Item("Grille Division Type").CurrentAnswerBackendName.ToString
                End If
            End If
            If Not oGlass.Questions.Item("Bring Vertical Bars Through") Is Nothing Then
                If Not oGlass.Questions.Item("Bring Vertical Bars Through").CurrentAnswer Is Nothing Then
                    TempBringVerticalBarsThrough = oGlass.Questions.Item("Bring Vertical Bars Through").CurrentAnswer.DisplayName
                End If
            End If
            ' Any one of these sends the pattern to "PER DWG": a Custom Specify division, a
            ' bars-through answer other than exactly "No" (empty counts), radius bars other than
            ' "0" (empty counts), or a lower rectangle. Only a plain case keeps Starburst, with
            ' bar text "TBD".
            If GrilleBarSegment = "Custom Specify" Or TempBringVerticalBarsThrough <> "No" Then
                GPIDesc = "PER DWG"
                BarProfilePDLDesc = "PER DWG"
            End If

            If Not NumberOfRadiusBars = "0" Then
                GPIDesc = "PER DWG"
                BarProfilePDLDesc = "PER DWG"
            End If

            If LowerRecPattern = "Yes" Then
                GPIDesc = "PER DWG"
                BarProfilePDLDesc = "PER DWG"
            End If

        ElseIf GPIDesc = "Sunburst" Then
            'There are multiple different sunburst pattern types
            BarProfilePDLDesc = "TBD"

            Dim NumberOfRadiusBars As String = ""
            Dim NumberOfSpokes As String = ""
            Dim HubType As String = ""
            Dim LowerRecPattern As String = ""

            Dim GrilleBarSegment As String = ""

            If Not oGlass.Questions.Item("Number of Radius Bars") Is Nothing Then
                If Not oGlass.Questions.Item("Number of Radius Bars").CurrentAnswer Is Nothing Then
                    NumberOfRadiusBars = oGlass.Questions.Item("Number of Radius Bars").CurrentAnswerBackendName.ToString
                End If
            End If
            If Not oGlass.Questions.Item("Number of Spokes") Is Nothing Then
                If Not oGlass.Questions.Item("Number of Spokes").CurrentAnswer Is Nothing Then
                    NumberOfSpokes = oGlass.Questions.Item("Number of Spokes").CurrentAnswerBackendName.ToString
                End If
            End If
            If Not oGlass.Questions.Item("Hub Type") Is Nothing Then
                If Not oGlass.Questions.Item("Hub Type").CurrentAnswer Is Nothing Then
                    HubType = oGlass.Questions.Item("Hub Type").CurrentAnswerBackendName.ToString
                End If
            End If
            If Not oGlass.Questions.Item("Lower Rectangle Pattern") Is Nothing Then
                If Not oGlass.Questions.Item("Lower Rectangle Pattern").CurrentAnswer Is Nothing Then
                    LowerRecPattern = oGlass.Questions.Item("Lower Rectangle Pattern").CurrentAnswerBackendName.ToString
                End If
            End If
            If Not oGlass.Questions.Item("Grille Division Type") Is Nothing Then
                If Not oGlass.Questions.Item("Grille Division Type").CurrentAnswer Is Nothing Then
                    GrilleBarSegment = oGlass.Questions.Item("Grille Division Type").CurrentAnswerBackendName.ToString
                End If
            End If
            If Not oGlass.Questions.Item("Bring Vertical Bars Through") Is Nothing Then
                If Not oGlass.Questions.Item("Bring Vertical Bars Through").CurrentAnswer Is Nothing Then
                    TempBringVerticalBarsThrough = oGlass.Questions.Item("Bring Vertical Bars Through").CurrentAnswer.DisplayName
                End If
            End If

            If GrilleBarSegment = "Custom Specify" Or TempBringVerticalBarsThrough <> "No" Then
                GPIDesc = "PER DWG"
                BarProfilePDLDesc = "PER DWG"
            End If

            If Not NumberOfRadiusBars = "0" Then
                GPIDesc = "PER DWG"
                BarProfilePDLDesc = "PER DWG"
            End If

            If LowerRecPattern = "Yes" Then
                GPIDesc = "PER DWG"
                BarProfilePDLDesc = "PER DWG"
            End If
            ' Sunburst applies the same tests as Starburst plus one more: any hub other than
            ' "Solid Hub", including no answer, sends it to "PER DWG".
            If Not HubType = "Solid Hub" Then
                GPIDesc = "PER DWG"
                BarProfilePDLDesc = "PER DWG"
            End If

        ElseIf GPIDesc = "Ladder" Then
            'Ladder
            Dim LadderCount As String = ""
            ' Only a "Single" ladder count is handled; any other count, or a missing answer,
            ' becomes "PER DWG". The counts mostly come from this glass's Number Wide and Number
            ' High, with a fixed count on an axis that lacks bars at both ends.
            Dim LadderTopBarsOneFourth As String = ""
            Dim LadderSideBarsOneFourth As String = ""

            If Not oGlass.Questions.Item("Ladder Count") Is Nothing Then
                If Not oGlass.Questions.Item("Ladder Count").CurrentAnswer Is Nothing Then
                    LadderCount = oGlass.Questions.Item("Ladder Count").CurrentAnswer.DisplayName.ToString
                End If
            End If
            If Not oGlass.Questions.Item("Horizontal Bars") Is Nothing Then
                If Not oGlass.Questions.Item("Horizontal Bars").CurrentAnswer Is Nothing Then
                    LadderTopBarsOneFourth = oGlass.Questions.Item("Horizontal Bars").CurrentAnswer.DisplayName.ToString
                End If
            End If
            If Not oGlass.Questions.Item("Vertical Bars") Is Nothing Then
                If Not oGlass.Questions.Item("Vertical Bars").CurrentAnswer Is Nothing Then
                    LadderSideBarsOneFourth = oGlass.Questions.Item("Vertical Bars").CurrentAnswer.DisplayName.ToString
                End If
            End If

            If LadderCount = "Single" Then
                If LadderTopBarsOneFourth = "Top & Bottom" Then
                    If LadderSideBarsOneFourth = "Left & Right" Then
                        GPIDesc = "Ladder"
                        ' These reads have no Nothing check, so Number Wide and Number High must
                        ' exist on this glass whenever a Single ladder reaches these branches.
                        NumberWide = oGlass.Questions.Item("Number Wide").CurrentFloatValue
                        NumberHigh = oGlass.Questions.Item("Number High").CurrentFloatValue
                        BarProfilePDLDesc = "Craftsman Prairie"
                    ElseIf LadderSideBarsOneFourth = "Left Only" Then
                        GPIDesc = "Left Ladder"
                        NumberWide = oGlass.Questions.Item("Number Wide").CurrentFloatValue
                        NumberHigh = oGlass.Questions.Item("Number High").CurrentFloatValue
                        BarProfilePDLDesc = "Craftsman Prairie"
                    ElseIf LadderSideBarsOneFourth = "Right Only" Then
                        GPIDesc = "Right Ladder"
                        NumberWide = oGlass.Questions.Item("Number Wide").CurrentFloatValue
                        NumberHigh = oGlass.Questions.Item("Number High").CurrentFloatValue
                        BarProfilePDLDesc = "Craftsman Prairie"
                    ElseIf LadderSideBarsOneFourth = "None" Then
                        ' With top and bottom bars but no side bars, the height is fixed at 3
                        ' lites. With only a top or only a bottom bar and no sides, the height is
                        ' fixed at 2 and the bar text becomes plain "Craftsman" instead of
                        ' "Craftsman Prairie".
                        GPIDesc = "Center Ladder"
                        NumberWide = oGlass.Questions.Item("Number Wide").CurrentFloatValue
                        NumberHigh = 3
                        BarProfilePDLDesc = "Craftsman Prairie"

                    Else
                        GPIDesc = "PER DWG"
                        BarProfilePDLDesc = "PER DWG"
                    End If
                ElseIf LadderTopBarsOneFourth = "Top Only" Then
                    If LadderSideBarsOneFourth = "Left & Right" Then
                        GPIDesc = "Top Ladder"
                        NumberWide = oGlass.Questions.Item("Number Wide").CurrentFloatValue
                        NumberHigh = oGlass.Questions.Item("Number High").CurrentFloatValue
                        BarProfilePDLDesc = "Craftsman Prairie"
                    ElseIf LadderSideBarsOneFourth = "Left Only" Then
                        GPIDesc = "Top Left Ladder"
                        NumberWide = oGlass.Questions.Item("Number Wide").CurrentFloatValue
                        NumberHigh = oGlass.Questions.Item("Number High").CurrentFloatValue
                        BarProfilePDLDesc = "Craftsman Prairie"
                    ElseIf LadderSideBarsOneFourth = "Right Only" Then
                        GPIDesc = "Top Right Ladder"
                        NumberWide = oGlass.Questions.Item("Number Wide").CurrentFloatValue
                        NumberHigh = oGlass.Questions.Item("Number High").CurrentFloatValue
                        BarProfilePDLDesc = "Craftsman Prairie"
                    ElseIf LadderSideBarsOneFourth = "None" Then
                        GPIDesc = "Top Ladder"
                        NumberWide = oGlass.Questions.Item("Number Wide").CurrentFloatValue
                        NumberHigh = 2
                        BarProfilePDLDesc = "Craftsman"

                    Else
                        GPIDesc = "PER DWG"
                        BarProfilePDLDesc = "PER DWG"
                    End If
                ElseIf LadderTopBarsOneFourth = "Bottom Only" Then
                    If LadderSideBarsOneFourth = "Left & Right" Then
                        GPIDesc = "Bottom Ladder"
                        NumberWide = oGlass.Questions.Item("Number Wide").CurrentFloatValue
                        NumberHigh = oGlass.Questions.Item("Number High").CurrentFloatValue
                        BarProfilePDLDesc = "Craftsman Prairie"
                    ElseIf LadderSideBarsOneFourth = "Left Only" Then
                        GPIDesc = "Bottom Left Ladder"
                        NumberWide = oGlass.Questions.Item("Number Wide").CurrentFloatValue
                        NumberHigh = oGlass.Questions.Item("Number High").CurrentFloatValue
                        BarProfilePDLDesc = "Craftsman Prairie"
                    ElseIf LadderSideBarsOneFourth = "Right Only" Then
                        GPIDesc = "Bottom Right Ladder"
                        NumberWide = oGlass.Questions.Item("Number Wide").CurrentFloatValue
                        NumberHigh = oGlass.Questions.Item("Number High").CurrentFloatValue
                        BarProfilePDLDesc = "Craftsman Prairie"
                    ElseIf LadderSideBarsOneFourth = "None" Then
                        GPIDesc = "Bottom Ladder"
                        NumberWide = oGlass.Questions.Item("Number Wide").CurrentFloatValue
                        NumberHigh = 2
                        BarProfilePDLDesc = "Craftsman"
                    Else
                        GPIDesc = "PER DWG"
                        BarProfilePDLDesc = "PER DWG"
                    End If
                ElseIf LadderTopBarsOneFourth = "None" Then
                    ' With neither top nor bottom bars, the width is fixed instead: 3 lites for
                    ' bars on both sides, 2 for one side. The height comes from Number High.
                    If LadderSideBarsOneFourth = "Left & Right" Then
                        GPIDesc = "Center Ladder"
                        NumberWide = 3
                        NumberHigh = oGlass.Questions.Item("Number High").CurrentFloatValue
                        BarProfilePDLDesc = "Craftsman Prairie"
                    ElseIf LadderSideBarsOneFourth = "Left Only" Then
                        GPIDesc = "Left Ladder"
                        NumberWide = 2
                        NumberHigh = oGlass.Questions.Item("Number High").CurrentFloatValue
                        BarProfilePDLDesc = "Craftsman Prairie"
                    ElseIf LadderSideBarsOneFourth = "Right Only" Then
                        GPIDesc = "Right Ladder"
                        NumberWide = 2
                        NumberHigh = oGlass.Questions.Item("Number High").CurrentFloatValue
                        BarProfilePDLDesc = "Craftsman Prairie"
                    ElseIf LadderSideBarsOneFourth = "None" Then
                        GPIDesc = "PER DWG"
                        BarProfilePDLDesc = "PER DWG"
                    Else
                        GPIDesc = "PER DWG"
                        BarProfilePDLDesc = "PER DWG"
                    End If
                Else
                    GPIDesc = "PER DWG"
                    BarProfilePDLDesc = "PER DWG"
                End If
            Else
                GPIDesc = "PER DWG"
                BarProfilePDLDesc = "PER DWG"
            End If
        ElseIf GPIDesc = "Diamond" Then
            ' Diamond patterns are always sent as "PER DWG". Pricing later recognizes them by the
            ' GPI code, because GPIDesc no longer says Diamond.
            GPIDesc = "PER DWG"
            BarProfilePDLDesc = "PER DWG"
        End If


        ' Colonial counts are read only after the refinement pass, so a radial pattern changed to
        ' Colonial on a hung unit's glass(1) also gets its counts here. A missing question leaves
        ' that count at 0.
        If GPIDesc = "Colonial" Then
            If Not oGlass.Questions.Item("Number Wide") Is Nothing Then
                NumberWide = oGlass.Questions.Item("Number Wide").CurrentFloatValue
            End If
            If Not oGlass.Questions.Item("Number High") Is Nothing Then
                NumberHigh = oGlass.Questions.Item("Number High").CurrentFloatValue
            End If
        End If


        'Only EDI PDL BOM's for the PDL - Prairie
        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Grille Pattern", BarProfilePDLDesc)
        ' Sends the bar-pattern text, not GPIDesc. Colonial sends "Colonial", marginal variants
        ' "Prairie", ladders "Craftsman" or "Craftsman Prairie", plain radial patterns "TBD", and
        ' the remaining cases "PER DWG" or an empty string.
        PartPDL.Instructions.Add(BInstruction)


        '---------- Part Layouts ----------
        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Lites Wide", NumberWide)
        ' The counts go out as Single values; 0 means the pattern did not set them.
        PartPDL.Instructions.Add(BInstruction)

        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Lites High", NumberHigh)
        PartPDL.Instructions.Add(BInstruction)


        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Bar Profile", BarProfilePDLPurchaseDescriptionMaterial)
        PartPDL.Instructions.Add(BInstruction)

        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Surround Profile", PurchaseDescriptionMaterial)
        PartPDL.Instructions.Add(BInstruction)

        ' The fastener fields and, further down, the species are the same fixed "N/A" for every
        ' grille this method builds.
        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Fastener Quantity", "N/A")
        PartPDL.Instructions.Add(BInstruction)

        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Fastener", "N/A")
        PartPDL.Instructions.Add(BInstruction)

        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Fastener Part Number", "N/A")
        PartPDL.Instructions.Add(BInstruction)

        ' Finish and color quality come from the mapping near the top, so an unmatched color
        ' description sends the "Unknown" placeholder texts here.
        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Finish", Finish)
        PartPDL.Instructions.Add(BInstruction)

        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Color Quality", ColorQuality)
        PartPDL.Instructions.Add(BInstruction)

        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Species", "N/A")
        PartPDL.Instructions.Add(BInstruction)

        Dim EndWork As String = "Unknown"

        ' IsVistaLuxe is tested first, so it takes precedence over a Clad sash material. Every
        ' other material, wood and extruded included, gets EW83.
        If IsVistaLuxe Then
            EndWork = "EW1"
        ElseIf MullType = "Clad" Then
            EndWork = "EW80"
        Else
            EndWork = "EW83"
        End If

        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Endwork", EndWork)
        PartPDL.Instructions.Add(BInstruction)

        '---------- Lotsa Instructions ----------
        Dim CountVertical As Integer = 1 'Temp vertial on the left
        ' Bar-dimension instructions are numbered from 1 on each axis and padded with "0" up to
        ' CountMax. An axis with 20 bars or fewer therefore always has exactly 20 slots; with
        ' more, numbering continues past 20 and no padding is added.
        Dim CountHorizontal As Integer = 1 'Temp horizonal on the top
        Dim CountMax As Integer = 20 'Max number of instructions we need for vertical and horizonals
        ' Untyped ArrayLists hold the rounded offsets so that Sort can put them in ascending order
        ' before they are numbered.
        Dim Verticals As New Collections.ArrayList
        Dim VerticalCount As Integer
        Dim Horizontals As New Collections.ArrayList
        Dim HorizontalCount As Integer

        'From the grille pattern, build the parts that make up the pdl
        'We need two lists to avoid overwriting values when segments shifted
        GrilleBarList = New WeltaRia.GrilleBarList
        ' Bars of Diamond type are collected here instead of in GrilleBarList, which keeps them
        ' out of the bar-dimension lists.
        Dim GrilleBarListDiamonds As New WeltaRia.GrilleBarList

        'Endpoints for the side bar segmentations
        DrawStartXTopLeft = oGlass.StartX + CasementBladeOffsetInterior
        ' The origin is the glass's top-left corner moved inward by the final offsets, so bar
        ' dimensions are measured from the grille's edge rather than the glass edge.
        DrawStartYTopLeft = oGlass.StartY + CasementBladeOffsetExterior

        Dim DrawStartXCurrent As Single = 0
        Dim DrawStartYCurrent As Single = 0
        ' With this distance at 0, the containment test below is an exact, edge-inclusive test on
        ' the bar's reference point.
        Dim AcceptableDistance As Single = 0

        'This function call gets the lower level bars
        For Each TempGrilleBar As WeltaRia.GrilleBar In oWindow.Grillepattern.GrilleBars
            ' Vertical bars are normalized so DrawStartY is never greater than DrawEndY. The
            ' midpoint computed below is the same in either order.
            If TempGrilleBar.GrilleBarType = WeltaRia.GrilleBarTypes.Vertical Then
                If TempGrilleBar.DrawStartY > TempGrilleBar.DrawEndY Then
                    Dim TempEndY As Single = TempGrilleBar.DrawStartY
                    TempGrilleBar.DrawStartY = TempGrilleBar.DrawEndY
                    TempGrilleBar.DrawEndY = TempEndY
                End If
            End If
            ' For Diamond windows, a polygon bar with any zero endpoint coordinate is located by
            ' its center point instead of the midpoint of its endpoints.
            If oWindow.WindowType = WeltaRia.WindowTypes.Diamond And TempGrilleBar.GrilleBarType = WeltaRia.GrilleBarTypes.Polygon And (TempGrilleBar.DrawStartX = 0 Or TempGrilleBar.DrawStartY = 0 Or TempGrilleBar.DrawEndX = 0 Or TempGrilleBar.DrawEndY = 0) Then
                DrawStartXCurrent = TempGrilleBar.CenterX
                DrawStartYCurrent = TempGrilleBar.CenterY
            Else
                ' Example: a horizontal bar from (2, 10) to (26, 10) has its reference point at
                ' (14, 10).
                DrawStartXCurrent = TempGrilleBar.DrawStartX + ((TempGrilleBar.DrawEndX - TempGrilleBar.DrawStartX) / 2)
                DrawStartYCurrent = TempGrilleBar.DrawStartY + ((TempGrilleBar.DrawEndY - TempGrilleBar.DrawStartY) / 2)
            End If
            ' Only bars whose reference point lies inside this glass's DO rectangle, edges
            ' included, are kept, so bars centered over another glass of the window are left out.
            ' Example: DOStartX 1.5 with DOWidth 22 accepts X from 1.5 through 23.5.
            If DrawStartXCurrent + AcceptableDistance >= oGlass.DOStartX _
            And DrawStartXCurrent - AcceptableDistance <= oGlass.DOStartX + oGlass.DOWidth _
            And DrawStartYCurrent + AcceptableDistance >= oGlass.DOStartY _
            And DrawStartYCurrent - AcceptableDistance <= oGlass.DOStartY + oGlass.DOHeight Then
                If TempGrilleBar.GrilleBarType = WeltaRia.GrilleBarTypes.Diamond Then
                    GrilleBarListDiamonds.Add(TempGrilleBar)
                Else
                    GrilleBarList.Add(TempGrilleBar)
                End If
            End If
        Next

        'Only loop through the bars needed for the tooling plate not complete set
        'Any bar needed for tooling plate should start or end at this level
        'Get the blades and remove them from the list of potential bars, then run the horizontal and vertical methods on
        'the remaining bars to get the tooling plate bars

        For Each TempGrilleBar As WeltaRia.GrilleBar In GrilleBarList


            'Vertex diamonds into seperate diamond object with sill... exclude them from the other calculations from the grille for the tooling plate
            If TempGrilleBar.GrilleBarType <> WeltaRia.GrilleBarTypes.Diamond Then
                ' Bars with no segments are skipped, and only horizontal and vertical bars are
                ' recorded. Each one records only its start coordinate on its own axis, relative
                ' to the grille origin and rounded to 0.0001. Example: DrawStartY 10 with origin
                ' 2.53125 (StartY 2 plus 0.53125) records 7.46875.
                If TempGrilleBar.GrilleBarSegments.Count > 0 Then
                    If TempGrilleBar.GrilleBarType = WeltaRia.GrilleBarTypes.Horizontal Then
                        Horizontals.Add(TormeVex.GeneralMath.Round(TempGrilleBar.DrawStartY - DrawStartYTopLeft, 0.0001))
                    ElseIf TempGrilleBar.GrilleBarType = WeltaRia.GrilleBarTypes.Vertical Then
                        Verticals.Add(TormeVex.GeneralMath.Round(TempGrilleBar.DrawStartX - DrawStartXTopLeft, 0.0001))
                    End If
                End If
            End If
        Next

        'Sort both sets of bars
        Horizontals.Sort()
        ' After sorting, slot 1 on each axis is the bar closest to the grille origin. Bars at the
        ' same position each keep their own slot.
        Verticals.Sort()

        For HorizontalCount = 0 To Horizontals.Count - 1
            BInstruction = New TormeVex.MultilevelBomInstruction("EDI Horizontal Bar Dim " & CStr(CountHorizontal), Horizontals(HorizontalCount))
            PartPDL.Instructions.Add(BInstruction)
            'For the purchased PDL, each horizontal or vertical bar store the dimension of the bar

            CountHorizontal += 1
        Next
        ' Pads the remaining horizontal slots with "0". The counter carries on from the bar loop,
        ' so the slot numbers stay continuous.
        While CountHorizontal <= CountMax
            BInstruction = New TormeVex.MultilevelBomInstruction("EDI Horizontal Bar Dim " & CStr(CountHorizontal), "0")
            PartPDL.Instructions.Add(BInstruction)

            CountHorizontal += 1
        End While

        For VerticalCount = 0 To Verticals.Count - 1
            BInstruction = New TormeVex.MultilevelBomInstruction("EDI Vertical Bar Dim " & CStr(CountVertical), Verticals(VerticalCount))
            PartPDL.Instructions.Add(BInstruction)

            CountVertical += 1
        Next
        ' Vertical padding works the same way as horizontal, up to slot 20.
        While CountVertical <= CountMax
            BInstruction = New TormeVex.MultilevelBomInstruction("EDI Vertical Bar Dim " & CStr(CountVertical), "0")
            PartPDL.Instructions.Add(BInstruction)

            CountVertical += 1
        End While

        '--------------------------------------------------------------------------------------------
        'Get count of all lites - with diamonds three pts = 1 diamond(for pdl material qty)
        '--------------------------------------------------------------------------------------------
        TotalProfiles = 0
        ' Every counter is reset here, so the price reflects only the answers read in the block
        ' below.
        CountTotalTotal = 0
        CountA = 0
        CountB = 0
        CountC = 0
        CountD = 0
        CountE = 0
        CountF = 0
        CountDiamondPolygon = 0
        CountColonial = 0
        CountDiamondRadius = 0
        ' A lite-count question counts only if it exists and its value is not negative; a missing
        ' question or a negative value leaves that count at 0.
        If Not oGlass Is Nothing Then
            Dim NumOfALite As WeltaRia.Question = oGlass.Questions.Item("Number of A Lites")
            Dim NumOfBLite As WeltaRia.Question = oGlass.Questions.Item("Number of B Lites")
            Dim NumOfCLite As WeltaRia.Question = oGlass.Questions.Item("Number of C Lites")
            Dim NumOfDLite As WeltaRia.Question = oGlass.Questions.Item("Number of D Lites")
            Dim NumOfELite As WeltaRia.Question = oGlass.Questions.Item("Number of E Lites")
            Dim NumOfFLite As WeltaRia.Question = oGlass.Questions.Item("Number of F Lites")
            Dim NumOfDiamondPolygonLite As WeltaRia.Question = oGlass.Questions.Item("Number of Diamond Polygon Lites")
            Dim NumOfDiamondRadiusLite As WeltaRia.Question = oGlass.Questions.Item("Number of Diamond Radius Lites")
            'Counts for Prairie
            If Not NumOfALite Is Nothing AndAlso NumOfALite.CurrentFloatValue >= 0 Then
                CountA = NumOfALite.CurrentFloatValue()
            End If
            If Not NumOfBLite Is Nothing AndAlso NumOfBLite.CurrentFloatValue >= 0 Then
                CountB = NumOfBLite.CurrentFloatValue()
            End If
            If Not NumOfCLite Is Nothing AndAlso NumOfCLite.CurrentFloatValue >= 0 Then
                CountC = NumOfCLite.CurrentFloatValue()
            End If
            If Not NumOfDLite Is Nothing AndAlso NumOfDLite.CurrentFloatValue >= 0 Then
                CountD = NumOfDLite.CurrentFloatValue()
            End If
            If Not NumOfELite Is Nothing AndAlso NumOfELite.CurrentFloatValue >= 0 Then
                CountE = NumOfELite.CurrentFloatValue()
            End If
            If Not NumOfFLite Is Nothing AndAlso NumOfFLite.CurrentFloatValue >= 0 Then
                CountF = NumOfFLite.CurrentFloatValue()
            End If
            'Counts for Diamonds
            If Not NumOfDiamondPolygonLite Is Nothing AndAlso NumOfDiamondPolygonLite.CurrentFloatValue >= 0 Then
                CountDiamondPolygon = NumOfDiamondPolygonLite.CurrentFloatValue()
            End If
            If Not NumOfDiamondRadiusLite Is Nothing AndAlso NumOfDiamondRadiusLite.CurrentFloatValue >= 0 Then
                CountDiamondRadius = NumOfDiamondRadiusLite.CurrentFloatValue()
            End If
        End If

        'Total count of all lite types (including radius)
        CountTotalTotal = CountA + CountB + CountC + CountD + CountE + CountF + CountDiamondPolygon + CountDiamondRadius
        ' Pricing multiplies lite counts by a per-lite rate from the lookup, chosen by pattern and
        ' glass shape, with BarSize as the column. Marginal and ladder variants are matched with
        ' Contains, so "Top Left Marginal" qualifies, but they add a price only for rectangular
        ' glass. Example: 6 Colonial lites in rectangular glass at a rate of 4.25 give 25.5.
        If GPIDesc = "Colonial" Then
            If oGlass.GlassShape = WeltaRia.WindowTypes.Rectangle Then
                TotalProfiles += CountTotalTotal * CommonConstants.PK_LookupAttribute(oWindow, "443", "COLONIAL-RECTANGLE-PDL-EXT", BarSize, "-")
            Else
                TotalProfiles += CountTotalTotal * CommonConstants.PK_LookupAttribute(oWindow, "443", "COLONIAL-SHAPE-PDL-EXT", BarSize, "-")
            End If
        ElseIf GPIDesc.Contains("Marginal") Then
            'Marginal / Prairie
            If oGlass.GlassShape = WeltaRia.WindowTypes.Rectangle Then
                TotalProfiles += CountTotalTotal * CommonConstants.PK_LookupAttribute(oWindow, "443", "PRAIRIE-RECTANGLE-PDL-EXT", BarSize, "-")
            End If
        ElseIf GPIDesc.Contains("Ladder") Then
            If oGlass.GlassShape = WeltaRia.WindowTypes.Rectangle Then
                TotalProfiles += CountTotalTotal * CommonConstants.PK_LookupAttribute(oWindow, "443", "CRAFTSMAN-RECTANGLE-PDL-EXT", BarSize, "-")
            End If
        ElseIf (oWindow.Grillepattern.GPI = 25) Or (oWindow.Grillepattern.GPI = 1325) Then
            ' Diamond is matched on the raw GPI code because its GPIDesc was replaced by "PER
            ' DWG". Every lite, diamond counts included, is priced at one shared rate.
            TotalProfiles += CountTotalTotal * CommonConstants.PK_LookupAttribute(oWindow, "443", "DIAMOND-ANY-PDL-EXT", BarSize, "-")

        ElseIf GPIDesc = "Starburst" Then
            ' Starburst prices A lites at the lower-colonial rate and every other lite at the
            ' radius rate. Example: 2 A lites out of 8 in total give 6 at the radius rate plus 2
            ' at the lower rate.
            TotalProfiles += (CountTotalTotal - CountA) * CommonConstants.PK_LookupAttribute(oWindow, "443", "RADIUS-ANY-PDL-EXT", BarSize, "-")
            TotalProfiles += CountA * CommonConstants.PK_LookupAttribute(oWindow, "443", "LOWER-COLONIAL-ANY-PDL-EXT", BarSize, "-")
        Else
            'Sunburst
            TotalProfiles += CountA * CommonConstants.PK_LookupAttribute(oWindow, "443", "LOWER-COLONIAL-ANY-PDL-EXT", BarSize, "-")
            ' Together with the A-lite line above, this final branch takes everything not matched
            ' earlier. That includes Sunburst, Renaissance, Gothic, Spider, Special, an empty
            ' description and non-diamond "PER DWG" results. B, C and F lites use the radius rate,
            ' D and E the Gothic/Spider rate, and diamond counts are not priced here.
            TotalProfiles += (CountB + CountC + CountF) * CommonConstants.PK_LookupAttribute(oWindow, "443", "RADIUS-ANY-PDL-EXT", BarSize, "-")
            TotalProfiles += (CountD + CountE) * CommonConstants.PK_LookupAttribute(oWindow, "443", "GOTHIC-SPIDER-ANY-PDL-EXT", BarSize, "-")
        End If

        'Push the round decimal values through before sending to the pricing formula
        TotalProfiles = TormeVex.GeneralMath.Round(TotalProfiles, 0.01, TormeVex.GeneralMath.RoundDirection.Up)
        ' The total is first rounded up to the next 0.01 (25.503 becomes 25.51) and then formatted
        ' with two decimals. The same text is sent as EDI Price, Price and Cost.
        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Price", FormatNumber(TotalProfiles, 2))
        PartPDL.Instructions.Add(BInstruction)

        BInstruction = New TormeVex.MultilevelBomInstruction("Price", FormatNumber(TotalProfiles, 2))

        PartPDL.Instructions.Add(BInstruction)

        BInstruction = New TormeVex.MultilevelBomInstruction("Cost", FormatNumber(TotalProfiles, 2))
        PartPDL.Instructions.Add(BInstruction)

        'Add a instructions to the part that determine the color, finish, etc
        Dim Color As Object
        Dim ColorFinish As Object
        Dim FinishType As Object

        ' Color/finish, finish type and color come from three separate calls with the same
        ' arguments as the earlier read. They are sent as returned, neither upper-cased nor
        ' mapped.
        ColorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Performance Divided Lites", "Exterior", True).ColorFinish
        FinishType = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Performance Divided Lites", "Exterior", True).Finish
        Color = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Performance Divided Lites", "Exterior", True).Color


        BInstruction = New TormeVex.MultilevelBomInstruction("Grille Color/Finish", ColorFinish)
        PartPDL.Instructions.Add(BInstruction)


        BInstruction = New TormeVex.MultilevelBomInstruction("Grille Finish", FinishType)
        PartPDL.Instructions.Add(BInstruction)

        BInstruction = New TormeVex.MultilevelBomInstruction("Grille Color", Color)
        PartPDL.Instructions.Add(BInstruction)


        ' Example result: "Colonial PDL, Width/Height: <width text> x <height text>, <material>
        ' Bar, <finish>, 3W2H" for 3 wide by 2 high. The count suffix is added only when both
        ' counts are nonzero, so "PER DWG" and radial patterns leave it off.
        Dim GPI As String = GPIDesc & " PDL, Width/Height: " & GrilleWidthTruncated & " x " & GrilleHeightTruncated & ", " & BarProfilePDLPurchaseDescriptionMaterial & " Bar, " & Finish
        If (Not NumberWide = 0) And (Not NumberHigh = 0) Then
            GPI = GPI & ", " & NumberWide & "W" & NumberHigh & "H"
        End If

        BInstruction = New TormeVex.MultilevelBomInstruction("PurchaseDescription", GPI)
        PartPDL.Instructions.Add(BInstruction)

        Dim Leadtime As Single = 7 'days

        ' The lead time is 7 days for every grille, whatever its pattern or size.
        BInstruction = New TormeVex.MultilevelBomInstruction("Purchased Leadtime", Leadtime)
        PartPDL.Instructions.Add(BInstruction)

        ' The symmetry width and height are sent as fixed text; nothing computed above feeds into
        ' them.
        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Grille Symmetry Width", "TBD - Future Functionality")
        PartPDL.Instructions.Add(BInstruction)

        BInstruction = New TormeVex.MultilevelBomInstruction("EDI Grille Symmetry Height", "TBD - Future Functionality")
        PartPDL.Instructions.Add(BInstruction)

    End Sub


End Class
