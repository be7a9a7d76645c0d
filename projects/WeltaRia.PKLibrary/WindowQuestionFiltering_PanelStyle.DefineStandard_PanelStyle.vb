' Applies the standard (not custom) rail, stile and panel layout for the chosen panel style to a
' window or to one of its sub-units. It reads the unit's current back-end answers, such as model,
' series, panel style, sash material, hinging, operation, thickness, grille and sill, and turns
' them into requests through the SetStandardSubUnit_* helpers. Those requests cover head and sill
' rail widths, stile widths, intermediate rail and stile widths, head rail shape and per-row panel
' questions. Control runs in a fixed order: clear defaults, find the top-level window, gather
' answers, relabel or copy a few sub-unit dimensions, stop on an empty panel style, and hand off
' to DefineCustom_PanelStyle when dimensions are unlocked. Otherwise an all-glass, no-stile
' baseline is requested first, and a final Select on the panel style re-issues only the questions
' each style changes.
Imports ZALDETIA.Wizard
Imports ZALDETIA.Factory
Imports TormeVex.ZALDETIAArrayListEnumerators
Imports ZALDETIA.UserControls
Imports System.Drawing

Partial Public Class WindowQuestionFiltering_PanelStyle
    Inherits WeltaRia.VSAPKLibrary

#Region "Standard Procedure"

    ''' <summary>
    ''' SourceWindow may be the top-level unit, whose SubUnitName is empty as the transom check
    ''' relies on, or a sub-unit such as "Glass", "Sill Rail" or "Head Rail".
    ''' ClearPanelDefaultValues runs on every call before any answer is read, including calls that
    ''' later stop at the empty-style check. Unit-wide values come from the top-level ancestor found
    ''' below, while per-unit answers are read from SourceWindow itself.
    ''' </summary>
    Public Sub DefineStandard_PanelStyle(ByVal SourceWindow As AWindow)

        'this is to create the answer list - must be for each For Each loop - needs to be a toplevel window

        ClearPanelDefaultValues()

        ' CurrentWindow starts as SourceWindow and ends as its top-level ancestor. The grille
        ' application, the Modify Intermediate Rails dimension, the sash sub-units, the astragal
        ' answer, the exterior-door and complementary-products tests and the transom test for the
        ' overrides near the top are all read from it, so a sub-unit call sees its ancestor's
        ' settings for these.
        Dim CurrentWindow As Window
        CurrentWindow = SourceWindow


        ' Climbs ParentWindow links until a window with no parent is reached; when SourceWindow
        ' has no parent the body never runs and CurrentWindow stays SourceWindow. DirectCast
        ' throws InvalidCastException if a parent is not a Window, rather than returning Nothing.
        Do While CurrentWindow.ParentWindow Is Nothing = False
            CurrentWindow = DirectCast(CurrentWindow.ParentWindow, Window)
        Loop

        ' Each unit-level read uses the "Unit" group, True as the fourth argument and an empty
        ' final argument. Later code calls .Contains and .StartsWith on several of these values,
        ' and those calls would throw NullReferenceException on Nothing, whereas = comparisons and
        ' Len treat Nothing as an empty string.
        Dim ModelBackEnd As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")

        ' SeriesBackEnd comes from the SeriesName property rather than a question. It is only
        ' compared with "VistaLuxe Collection": in the transom overrides just below and in the
        ' extruded intermediate rail and stile widths.
        Dim SeriesBackEnd As String = SourceWindow.SeriesName.ToString()

        Dim PanelStyleBackEnd As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")

        Dim SashMaterialBackEnd As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")

        Dim SashConstructionBackEnd As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Construction", True, "")

        Dim SashOpBackEnd As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")

        ' HingingTypeBackEnd comes from the "Sidelite Operation" question. Its values "Fixed -
        ' Direct Set", "Venting - Hinge Left" and "Venting - Hinge Right" drive the short
        ' direct-set rail overrides and the suffixes of the Rail and HingeType lookup keys; any
        ' other value adds no suffix.
        Dim HingingTypeBackEnd As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sidelite Operation", True, "")

        ' PanelHingingBackEnd is the leading part of both lookup keys and separates the "SDLT"
        ' rail branches from the others. It is replaced with "TRSM" for VistaLuxe Collection
        ' transoms a few lines down, before either key is built.
        Dim PanelHingingBackEnd As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")

        Dim PanelThicknessBackEnd As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness", True, "")

        Dim PS_IsHalfRound As Boolean = CSSharedFunctions.CC_IsHalfRound(SourceWindow) '2005-Jan-05 (mantis# 968)
        Dim PS_IsQtrRound As Boolean = CSSharedFunctions.CC_IsQuarterRound(SourceWindow)

        ' The grille application is taken from the top-level window. Only the value "Performance
        ' Divided Lites" matters below: together with a 2 1/4" thickness it selects the 4 9/16"
        ' head rail and adds the -PDL suffix to the Rail key.
        Dim GrilleApp_BackEndValue As String = CSSharedFunctions.GetGrilleAppBackEndValue(CurrentWindow.Grilleapp)

        ' AGA_DoorSill is tested with Contains("ADA-compliant") and with = "No Sill" in the sill
        ' rail branches, where those sills move inswing and outswing units onto the shorter rails.
        Dim AGA_DoorSill As String = CSSharedFunctions.CustomString("GetDoorSillFromWindowOrWrap", Nothing, SourceWindow)

        Dim FrameStyleBackEnd As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Clad Profile", True, "")

        Dim PS_IsFoldingDoor As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)

        ' PS_IsVivante and PS_IsVistaLuxe are tested before model and material in the head rail,
        ' sill rail and Rail key chains. When either is True, the model, sash material and
        ' thickness answers play no part in those three choices, and Vivante wins if both are
        ' True.
        Dim PS_IsVistaLuxe As Boolean = CSSharedFunctions.CC_IsVistaLuxe(SourceWindow)

        Dim PS_IsVivante As Boolean = CSSharedFunctions.CC_IsVivante(SourceWindow)

        ' PS_IsCommercialDoor only changes the sill rail in the last, catch-all sill branch, where
        ' it swaps 7 1/8" for 12 3/16" and 7 9/16" for 12 5/8".
        Dim PS_IsCommercialDoor As Boolean = CSSharedFunctions.CC_IsCommercialDoor(SourceWindow)

        ' Unlike the other CC_ checks, which are made on SourceWindow, the complementary-products
        ' test is made on the top-level window. It matters only in the VistaLuxe sill rail branch,
        ' where it selects 4 3/4" between the outswing/ADA case and the 4 13/16" default.
        Dim PS_IsComplementaryProducts As Boolean = CSSharedFunctions.CC_IsComplementaryProducts(CurrentWindow)

        Dim PanelProfileBackEnd As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Profile", True, "")

        ' PanelHorizontalProfileBehavior is the value written to every "Wood Panel Type" question
        ' below. It defaults to "Raised" and becomes "Flat" when the profile answer contains
        ' "Flat" anywhere. String.Contains is ordinal and case-sensitive, so "Flat Panel" gives
        ' "Flat", while "flat" or an empty answer gives "Raised".
        Dim PanelHorizontalProfileBehavior As String = "Raised"

        If PanelProfileBackEnd.Contains("Flat") = True Then
            PanelHorizontalProfileBehavior = "Flat"
        End If

        ' For a VistaLuxe Collection unit that is a swinging door transom, the top-level call
        ' (empty SubUnitName) forces the style to "Full Lite", so the empty-style exit cannot
        ' trigger there. The next override has no SubUnitName test, so every level of such a
        ' transom starts its Rail key with "TRSM". VB's And does not short-circuit, so
        ' CC_IsSwingingDoorTransom is called even when the series differs.
        If SeriesBackEnd = "VistaLuxe Collection" And CSSharedFunctions.CC_IsSwingingDoorTransom(CurrentWindow) = True And SourceWindow.SubUnitName = "" Then
            PanelStyleBackEnd = "Full Lite"
        End If

        If SeriesBackEnd = "VistaLuxe Collection" And CSSharedFunctions.CC_IsSwingingDoorTransom(CurrentWindow) = True Then
            PanelHingingBackEnd = "TRSM"
        End If

        'set these up here to set up potential prehanging
        Dim ModifyIntermediateRailsBackEnd As String = ""
        ' The intermediate rails modifier is read only when the top-level dimension exists, is
        ' visible and has a current answer. In every other case it stays "", which fails all of
        ' the StartsWith tests later used to choose the 8" or 4 5/8" width for intermediate rail
        ' 1.
        Dim ModifyIntSubUnit As Dimension
        ModifyIntSubUnit = CurrentWindow.Dimensions("Modify Intermediate Rails")

        If ModifyIntSubUnit Is Nothing = False Then
            If ModifyIntSubUnit.Visible = True Then
                If ModifyIntSubUnit.CurrentAnswer Is Nothing = False Then
                    ModifyIntermediateRailsBackEnd = ModifyIntSubUnit.CurrentAnswerBackendName
                End If
            End If
        End If

        Dim ModifyIntermediateStilesBackEnd As String = ""
        Dim ModifyIntSubUnitS As Dimension
        ModifyIntSubUnitS = CurrentWindow.Dimensions("Modify Intermediate Stiles")

        If ModifyIntSubUnitS Is Nothing = False Then
            If ModifyIntSubUnitS.Visible = True Then
                If ModifyIntSubUnitS.CurrentAnswer Is Nothing = False Then
                    ModifyIntermediateStilesBackEnd = ModifyIntSubUnitS.CurrentAnswerBackendName
                End If
            End If
        End If

        ' SRStickingWidth is compared with exactly 0.4375 in the sill rail, intermediate rail and
        ' intermediate stile choices. 0.4375 is exactly representable as a Single, so those tests
        ' succeed only when GetSRPanelStickingWidth returns precisely that value; any other value,
        ' however close, takes the wider-rail branches.
        Dim SRStickingWidth As Single = CSSharedFunctions.GetSRPanelStickingWidth(CurrentWindow)

        Dim FrameToPnlOffsets As OffsetSettings
        FrameToPnlOffsets = GetFrameToPanelOffsets(CurrentWindow)

        Dim DoorHeight As Single = CurrentWindow.Height - (FrameToPnlOffsets.TopOffset + FrameToPnlOffsets.BottomOffset)


        ' On the "Glass" sub-unit, its Glass Width is made visible but locked, its common-logic
        ' value is set to Hidden, and the same number is then requested as the "Slab" sub-unit's
        ' Glass Width, so the slab carries the glass's width. A missing Glass Width dimension
        ' skips all of this without error.
        If SourceWindow.SubUnitName = "Glass" Then
            Dim GlassWidthDimension As Dimension
            GlassWidthDimension = SourceWindow.Dimensions("Glass Width")

            Dim GlassWidth As Single

            If GlassWidthDimension Is Nothing = False Then
                GlassWidth = GlassWidthDimension.Value
                GlassWidthDimension.Visible = True
                GlassWidthDimension.Locked = True
                GlassWidthDimension.CommonLogicValue = CommonLogicValues.Hidden
                SetStandardSubUnit_DimensionFloatValue(SourceWindow, "Slab", "Glass Width", GlassWidth, "")

            End If
        End If

        ' The sill and head rail sub-units share a dimension named "Rail Width". Only its display
        ' label changes here, to "Bottom Rail Width" or "Top Rail Width"; the width requests
        ' further down still address it as "Rail Width".
        If SourceWindow.SubUnitName = "Sill Rail" Then
            Dim BottomRailDimension As Dimension

            BottomRailDimension = SourceWindow.Dimensions("Rail Width")
            If BottomRailDimension Is Nothing = False Then
                BottomRailDimension.DisplayName = "Bottom Rail Width"
            End If

        ElseIf SourceWindow.SubUnitName = "Head Rail" Then

            Dim TopRailDimension As Dimension

            TopRailDimension = SourceWindow.Dimensions("Rail Width")
            If TopRailDimension Is Nothing = False Then
                TopRailDimension.DisplayName = "Top Rail Width"

                ' The head rail's own "Head Rail Shape" answer is read from its "General Sash Or
                ' Slab Options" group with False as the fourth argument, unlike the True used for
                ' the unit-level reads above.
                Dim HeadRailShape As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "General Sash Or Slab Options", "Head Rail Shape", False, "")
                If HeadRailShape <> "RectOutArchIn" Then
                    Dim TopRailMaterial As Dimension
                    TopRailMaterial = SourceWindow.Dimensions("Rail Width")
                    If TopRailMaterial Is Nothing = False Then
                        Dim TopRailThickness As Answer
                        For Each TopRailThickness In TopRailMaterial.Answers
                        Next
                    End If
                End If
            End If
        End If

        ' An empty panel style ends the call here. The relabelling and glass-width steps above
        ' have already run, so they apply even when no style is chosen. Len returns 0 for both ""
        ' and Nothing, so a missing answer also exits.
        If (Len(PanelStyleBackEnd) = 0) Then
            Exit Sub
        End If

        'either use standard dimensions or wide open

        Dim UnlockDimensions As Boolean = CSSharedFunctions.CC_IsUnlockDimensions(SourceWindow)

        ' When CC_IsUnlockDimensions is True, DefineCustom_PanelStyle takes over, and none of the
        ' rail, stile, shape or panel requests below are made.
        If UnlockDimensions = True Then
            DefineCustom_PanelStyle(SourceWindow)
        Else


            If UnlockDimensions = False Then

                Dim RailDimension As Dimension

                RailDimension = Nothing

                'do not need to talk about installing into a fixed sash - the pre-hanging will be done at the slab or sash level

                'for sash we want to hide the 4-9/16 for a standard vent sash

                Dim TopLevelSubUnits As Window

                ' For each direct sub-unit whose name contains "Slab", each child whose name
                ' contains "Rail" or "Stile" has the "Standard" answers of its Rail Width or Stile
                ' Width hidden, both now and by default. The "Rail" test comes first, so a name
                ' containing both words uses Rail Width. Only SourceWindow's own sub-units are
                ' scanned, so a call on a leaf with no slab children changes nothing here.
                For Each TopLevelSubUnits In SourceWindow.SubUnits
                    Dim MidLevelSubUnits As Window

                    If TopLevelSubUnits.SubUnitName.Contains("Slab") Then
                        For Each MidLevelSubUnits In TopLevelSubUnits.SubUnits
                            If MidLevelSubUnits.SubUnitName.Contains("Rail") Then
                                RailDimension = MidLevelSubUnits.Dimensions("Rail Width")
                            ElseIf MidLevelSubUnits.SubUnitName.Contains("Stile") Then
                                RailDimension = MidLevelSubUnits.Dimensions("Stile Width")
                            End If

                            If Not RailDimension Is Nothing Then
                                Dim RailAnswer As Answer

                                For Each RailAnswer In RailDimension.Answers

                                    ' Contains matches "Standard" anywhere in the back-end name
                                    ' and is case-sensitive, so every answer whose name includes
                                    ' that word is hidden, not only one whose name is exactly
                                    ' "Standard".
                                    If RailAnswer.BackendName.Contains("Standard") Then

                                        RailAnswer.Visible = False
                                        RailAnswer.DefaultVisible = False

                                    End If

                                Next

                            End If


                        Next
                    End If

                Next


                ' Head rail width is taken from the first matching case, in this order:
                ' PS_IsVivante, PS_IsVistaLuxe, the "Craftsman" model, the wood raised-panel
                ' condition, hinging other than "SDLT", and SDLT. In the VistaLuxe and Craftsman
                ' full-lite or fixed cases, a second "1 1/8"" request follows the first when the
                ' sidelite operation is "Fixed - Direct Set", so it is the last head rail width
                ' requested for direct-set units.
                If PS_IsVivante = True Then
                    SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Head Rail", "Rail Width", "3 1/4""", "")
                ElseIf PS_IsVistaLuxe = True Then
                    SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Head Rail", "Rail Width", "2 3/8""", "")
                    '4411
                    If HingingTypeBackEnd = "Fixed - Direct Set" Then
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Head Rail", "Rail Width", "1 1/8""", "")
                    End If
                ElseIf ModelBackEnd = "Craftsman" Then
                    'don't show the full lite smaller rail for storm (3007mullJunk) or window (3005mullJunk)
                    If PanelStyleBackEnd <> "Full Lite" And PanelThicknessBackEnd = "1 3/4""" And Not SashConstructionBackEnd.Contains("Fixed") Then
                        'show the 4.5" head rail
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Head Rail", "Rail Width", "4 1/2""", "")
                    Else
                        ' 9-11-507
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Head Rail", "Rail Width", "3 7/8""", "")
                        ' 4411
                        If HingingTypeBackEnd = "Fixed - Direct Set" Then
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Head Rail", "Rail Width", "1 1/8""", "")
                        End If
                    End If
                ElseIf SashMaterialBackEnd = "Wood" And PanelStyleBackEnd <> "Full Lite" And Not SashConstructionBackEnd.Contains("Fixed") _
                        And Not (PanelStyleBackEnd = "1 Lite Over 1 Lite" And SashConstructionBackEnd = "") Then
                    ' The wood case is reached only when the style is not Full Lite, the
                    ' construction does not contain "Fixed", and the unit is not "1 Lite Over 1
                    ' Lite" with an empty construction answer. A performance divided lite grille
                    ' or a 2 1/4" thickness then gives 4 9/16", and anything else gives 4 1/8".
                    ' The Rail key repeats this same condition for its -RP and -PDL suffixes.
                    If GrilleApp_BackEndValue = "Performance Divided Lites" Or PanelThicknessBackEnd = "2 1/4""" Then
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Head Rail", "Rail Width", "4 9/16""", "")
                    Else
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Head Rail", "Rail Width", "4 1/8""", "")
                    End If
                ElseIf PanelHingingBackEnd <> "SDLT" Then
                    ' Non-SDLT hinging that reaches here gets 4 17/32" whatever its sidelite
                    ' operation; this branch has no direct-set override.
                    SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Head Rail", "Rail Width", "4 17/32""", "")
                Else 'SDLT hinging only occurs for casement - don't have to worry about it being a fixed sash here.
                    ' SDLT hinging gets 4 17/32", except that a "Fixed - Direct Set" sidelite
                    ' operation requests 1 1/8" instead. Here the two widths are alternatives
                    ' rather than a second request following the first.
                    If HingingTypeBackEnd <> "Fixed - Direct Set" Then
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Head Rail", "Rail Width", "4 17/32""", "") 'add 4411 changed fromm 4.5 to 4 17/3
                    Else
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Head Rail", "Rail Width", "1 1/8""", "") 'add 4411
                    End If
                End If

                '2012-09-17
                If PS_IsVivante = True Then
                    ' Sill rail width follows the same family order as the head rail:
                    ' PS_IsVivante, PS_IsVistaLuxe, the "Craftsman" model, and then everything
                    ' else split by sticking width and hinging. Here the Craftsman case is chosen
                    ' by model alone, and the raised-panel test only picks the width inside it.
                    SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "5 1/4""", "")
                ElseIf PS_IsVistaLuxe = True Then
                    ' In this branch the transom test is made on SourceWindow, while the overrides
                    ' near the top test CurrentWindow; a transom gets a 2 3/8" sill rail with no
                    ' direct-set override. Otherwise, outswing, or inswing on an ADA-compliant or
                    ' "No Sill" sill, gives 4 3/8"; complementary products give 4 3/4"; and the
                    ' rest give 4 13/16". Any of these is followed by a 1 1/8" request for direct
                    ' set.
                    If CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow) = True Then
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "2 3/8""", "")
                    Else
                        '5-25-2012 - 4409
                        If SashOpBackEnd = "Outswing" Or (SashOpBackEnd = "Inswing" And (AGA_DoorSill.Contains("ADA-compliant") Or AGA_DoorSill = "No Sill")) Then
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "4 3/8""", "")
                        ElseIf PS_IsComplementaryProducts = True Then
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "4 3/4""", "")
                        Else
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "4 13/16""", "")
                        End If
                        ' 4411
                        If HingingTypeBackEnd = "Fixed - Direct Set" Then
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "1 1/8""", "")
                        End If
                    End If
                ElseIf ModelBackEnd = "Craftsman" Then
                    'don't show the full lite smaller rail for storm (3007mullJunk) or window (3005mullJunk)
                    If PanelStyleBackEnd <> "Full Lite" And PanelThicknessBackEnd = "1 3/4""" And Not SashConstructionBackEnd.Contains("Fixed") Then
                        '3-12-2010 - As Requested
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "7 1/8""", "")
                    Else
                        ' Craftsman units outside the raised-panel condition request 7 9/16", and
                        ' venting units keep that width. Direct-set units get 1 1/8" for inswing
                        ' or for outswing on an ADA-compliant sill. Other outswing direct-set
                        ' units get 1 55/64" at 2 1/4" thickness and 1 13/16" otherwise. A
                        ' direct-set unit whose operation is neither "Inswing" nor "Outswing"
                        ' keeps 7 9/16".
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "7 9/16""", "")
                        '4411
                        If HingingTypeBackEnd <> "Fixed - Direct Set" Then
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "7 9/16""", "")
                        ElseIf HingingTypeBackEnd = "Fixed - Direct Set" And (SashOpBackEnd = "Inswing" Or (SashOpBackEnd = "Outswing" And AGA_DoorSill.Contains("ADA-compliant"))) Then
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "1 1/8""", "") 'changed from 1 5/8 4411 - Inswings
                        ElseIf HingingTypeBackEnd = "Fixed - Direct Set" And SashOpBackEnd = "Outswing" Then
                            If PanelThicknessBackEnd = "2 1/4""" Then
                                SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "1 55/64""", "") 'changes from 1 3/4" to 1 55/64  4411
                            Else
                                SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "1 13/16""", "")
                            End If
                        End If
                    End If
                Else
                    ' In the catch-all branch a 0.4375 sticking width is tested before hinging and
                    ' gives 7 1/8", or 12 3/16" for commercial doors, with no direct-set
                    ' narrowing. Other sticking widths give 7 9/16" (12 5/8" for commercial doors)
                    ' for non-SDLT hinging and for SDLT venting, and SDLT direct-set units use the
                    ' short-rail rules that follow.
                    If SRStickingWidth = 0.4375 Then
                        If PS_IsCommercialDoor = False Then
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "7 1/8""", "")
                        Else
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "12 3/16""", "")
                        End If

                    ElseIf PanelHingingBackEnd <> "SDLT" Then
                        If PS_IsCommercialDoor = False Then
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "7 9/16""", "")
                        Else
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "12 5/8""", "")
                        End If
                    Else
                        If HingingTypeBackEnd <> "Fixed - Direct Set" Then
                            If PS_IsCommercialDoor = False Then
                                SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "7 9/16""", "")
                            Else
                                SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "12 5/8""", "")
                            End If
                        ElseIf HingingTypeBackEnd = "Fixed - Direct Set" And (SashOpBackEnd = "Inswing" Or (SashOpBackEnd = "Outswing" And (AGA_DoorSill.Contains("ADA-compliant") Or SashMaterialBackEnd = "Extruded"))) Then
                            ' Compared with the Craftsman branch, this 1 1/8" short rail also
                            ' covers outswing units whose sash material is "Extruded", not only
                            ' outswing units on ADA-compliant sills.
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "1 1/8""", "") 'changed from 1 5/8 4411 - Inswings
                        ElseIf HingingTypeBackEnd = "Fixed - Direct Set" And SashOpBackEnd = "Outswing" Then
                            ' For example, an SDLT, direct-set, wood outswing unit on a sill that
                            ' is not ADA-compliant misses the test above. At 2 1/4" thickness it
                            ' gets 1 55/64", and at 1 3/4" it gets 1 13/16".
                            If PanelThicknessBackEnd = "2 1/4""" Then
                                SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "1 55/64""", "") 'changes from 1 3/4" to 1 55/64  4411
                            Else
                                SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Sill Rail", "Rail Width", "1 13/16""", "")
                            End If
                        End If
                    End If
                End If

                ' Rail is the key for the stile-width lookup. It joins the panel hinging value, a
                ' hinging suffix (-DS, -L or -R, or none for any other sidelite operation), "-"
                ' plus the operation, and a family suffix. For example "SDLT", "Venting - Hinge
                ' Left", "Inswing", wood sash, a non-Full Lite style and 2 1/4" thickness give
                ' "SDLT-L-Inswing-RP-PDL". An empty operation still adds the separator, giving for
                ' instance "SDLT-DS-".
                Dim Rail As String
                Rail = PanelHingingBackEnd
                Select Case HingingTypeBackEnd
                    Case "Fixed - Direct Set"
                        Rail = Rail + "-DS"
                    Case "Venting - Hinge Left"
                        Rail = Rail + "-L"
                    Case "Venting - Hinge Right"
                        Rail = Rail + "-R"
                End Select

                Rail = Rail + "-" + SashOpBackEnd

                ' The family suffix follows the head rail chain's order. Vivante units get
                ' -Vivante and VistaLuxe units get -VistaLuxe. Craftsman units get -Craftsman,
                ' plus -RP under the same test that chose the 4 1/2" head rail. Wood units in the
                ' raised-panel case get -RP, plus -PDL under the grille-or-thickness test. Units
                ' matching none of these get no family suffix.
                If PS_IsVivante = True Then
                    Rail = Rail + "-Vivante"
                ElseIf PS_IsVistaLuxe = True Then
                    Rail = Rail + "-VistaLuxe"
                ElseIf ModelBackEnd = "Craftsman" Then
                    Rail = Rail + "-Craftsman"
                    If PanelStyleBackEnd <> "Full Lite" And PanelThicknessBackEnd = "1 3/4""" And Not SashConstructionBackEnd.Contains("Fixed") Then
                        Rail = Rail + "-RP"
                    End If
                ElseIf SashMaterialBackEnd = "Wood" And PanelStyleBackEnd <> "Full Lite" And Not SashConstructionBackEnd.Contains("Fixed") _
                        And Not (PanelStyleBackEnd = "1 Lite Over 1 Lite" And SashConstructionBackEnd = "") Then
                    Rail = Rail + "-RP"
                    If GrilleApp_BackEndValue = "Performance Divided Lites" Or PanelThicknessBackEnd = "2 1/4""" Then
                        Rail = Rail + "-PDL"
                    End If
                End If

                Dim Astragal As String

                ' The astragal answer comes from the top-level window's "Hardware-Accessories"
                ' group. CenterStileAstragal is set only for exterior doors whose answer is one of
                ' the two "No Astragal" gap values. Any other answer, or a unit that is not an
                ' exterior door, leaves it False, and the looked-up stile widths are then
                ' requested unchanged.
                Astragal = CSSharedFunctions.GetQuestionCurrentBackEndValue(CurrentWindow, "Hardware-Accessories", "Astragal", True, "")
                Dim CenterStileAstragal As Boolean
                CenterStileAstragal = False
                If CSSharedFunctions.CC_IsExteriorDoor(CurrentWindow) = True Then
                    Select Case Astragal
                        '0434 Astragal
                        Case "No Astragal - 3/8"" Gap"
                            CenterStileAstragal = True
                        Case "No Astragal - 1/2"" Gap"
                            CenterStileAstragal = True

                    End Select
                End If


                ' ActualLeftStile and ActualRightStile are declared outside the sash loop and keep
                ' the values from the last sash processed, which the arch head rail choice
                ' compares later. With no sash sub-units they stay "" and compare equal, which
                ' selects the symmetrical arch.
                Dim ActualLeftStile As String = ""
                Dim ActualRightStile As String = ""

                Dim SashSubUnit As AWindow
                ' Sash sub-units are taken from the top-level window. The stile widths are
                ' requested on SourceWindow's "Left Stile" and "Right Stile" with the sash name as
                ' the last argument, so each sash receives its own pair.
                For Each SashSubUnit In CurrentWindow.SubUnits.GetByType(SubUnitTypes.Sash)
                    Dim HingeType As String
                    HingeType = PanelHingingBackEnd


                    ' HingeType differs from Rail. It gets only -L or -R, never -DS, and never the
                    ' operation or family suffix; the operation is passed to its lookup as a
                    ' separate argument instead.
                    Select Case HingingTypeBackEnd
                        Case "Venting - Hinge Left"
                            HingeType = HingeType + "-L"
                        Case "Venting - Hinge Right"
                            HingeType = HingeType + "-R"
                    End Select
                    Dim RightAxis As String
                    ' RightAxis comes from lookup "202" on the sash itself, keyed by HingeType,
                    ' sash name and operation, and only the results "L" and "R" allow the stile
                    ' equalisation below. Both stile widths come from lookup "140" on
                    ' SourceWindow, keyed by Rail and the sash name, with "Left Stile" or "Right
                    ' Stile" as the last argument.
                    RightAxis = CommonConstants.PK_LookupAttribute(SashSubUnit, "202", HingeType, SashSubUnit.SubUnitName, SashOpBackEnd)
                    ActualLeftStile = CommonConstants.PK_LookupAttribute(SourceWindow, "140", Rail, SashSubUnit.SubUnitName, "Left Stile")
                    ActualRightStile = CommonConstants.PK_LookupAttribute(SourceWindow, "140", Rail, SashSubUnit.SubUnitName, "Right Stile")


                    'only set up astragal issue for studios in plp 
                    'lookup rig


                    If CenterStileAstragal = True Then
                        ' When a centre-stile gap applies on an L or R sash, unequal stiles are
                        ' made equal by comparing their Frac2Num values. Craftsman takes the wider
                        ' and other models the narrower. For example, left "4 1/2"" and right "5""
                        ' become "5"" for both on a Craftsman unit and "4 1/2"" for both
                        ' otherwise. If the two strings differ but their numbers are equal,
                        ' neither branch runs and both strings are kept.
                        If ActualLeftStile <> ActualRightStile Then
                            If (RightAxis = "L" Or RightAxis = "R") Then
                                If ModelBackEnd = "Craftsman" Then
                                    'craftsman stile sizes

                                    If CommonConstants.Frac2Num(ActualLeftStile) < CommonConstants.Frac2Num(ActualRightStile) Then
                                        ActualLeftStile = ActualRightStile
                                    ElseIf CommonConstants.Frac2Num(ActualRightStile) < CommonConstants.Frac2Num(ActualLeftStile) Then
                                        ActualRightStile = ActualLeftStile
                                    End If
                                Else
                                    'pp stile sizes

                                    If CommonConstants.Frac2Num(ActualLeftStile) > CommonConstants.Frac2Num(ActualRightStile) Then
                                        ActualLeftStile = ActualRightStile
                                    ElseIf CommonConstants.Frac2Num(ActualRightStile) > CommonConstants.Frac2Num(ActualLeftStile) Then
                                        ActualRightStile = ActualLeftStile
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' 8-17-2010 - 6062
                    '7504
                    SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Left Stile", "Stile Width", ActualLeftStile, SashSubUnit.SubUnitName)
                    ' These requests come after the equalisation, so an equalised pair is what
                    ' gets requested. Passing the sash name keeps each sash's stiles separate from
                    ' those of other sashes.
                    SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Right Stile", "Stile Width", ActualRightStile, SashSubUnit.SubUnitName)

                Next

                '7533
                If SashMaterialBackEnd = "Extruded" Then
                    ' Extruded sash in the VistaLuxe Collection series uses 1 3/4" for all three
                    ' intermediate rails. Other extruded sash gets rail 1 at 8" when the style
                    ' contains " 8" Cross Rail" or the rails modifier starts with "8" Cross Rail"
                    ' or "8" & 4 5/8" Cross Rail", and 4 5/8" otherwise. Rails 2 and 3 are always
                    ' 4 5/8".
                    If SeriesBackEnd = "VistaLuxe Collection" Then
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 1", "Intermediate Rail Width", "1 3/4""", "")
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 2", "Intermediate Rail Width", "1 3/4""", "")
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 3", "Intermediate Rail Width", "1 3/4""", "")
                    Else
                        If PanelStyleBackEnd.Contains(" 8"" Cross Rail") Or ModifyIntermediateRailsBackEnd.StartsWith("8"" Cross Rail") Or ModifyIntermediateRailsBackEnd.StartsWith("8"" & 4 5/8"" Cross Rail") Then '1365
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 1", "Intermediate Rail Width", "8""", "")
                        Else
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 1", "Intermediate Rail Width", "4 5/8""", "")
                        End If
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 2", "Intermediate Rail Width", "4 5/8""", "")
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 3", "Intermediate Rail Width", "4 5/8""", "")
                    End If

                Else

                    ' For non-extruded sash only rail 1 depends on model and style. The
                    ' "Craftsman" model is tested first (6 5/8" or 7 1/2"), then "8 Panels" (3
                    ' 5/8" or 4 1/2"), then 4-5/8" cross-rail styles (3 3/4" or 4 5/8"), and
                    ' otherwise 7 1/8" or 8". In each pair the first width is for the 0.4375
                    ' sticking. The style test spells " 4-5/8" Cross Rail" with a hyphen, while
                    ' the modifier test spells "4 5/8" Cross Rail" with a space.
                    If ModelBackEnd = "Craftsman" Then
                        If SRStickingWidth = 0.4375 Then
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 1", "Intermediate Rail Width", "6 5/8""", "")
                        Else
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 1", "Intermediate Rail Width", "7 1/2""", "") ' sirius 1858 (4/21/14)
                        End If
                    ElseIf PanelStyleBackEnd = "8 Panels" Then
                        If SRStickingWidth = 0.4375 Then '1341
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 1", "Intermediate Rail Width", "3 5/8""", "")
                        Else
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 1", "Intermediate Rail Width", "4 1/2""", "") '1341
                        End If

                    ElseIf PanelStyleBackEnd.Contains(" 4-5/8"" Cross Rail") Or ModifyIntermediateRailsBackEnd.StartsWith("4 5/8"" Cross Rail") Then
                        ' 2-27-2006 changed all below in physical dimensions conditional
                        If SRStickingWidth = 0.4375 Then
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 1", "Intermediate Rail Width", "3 3/4""", "")
                        Else
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 1", "Intermediate Rail Width", "4 5/8""", "")
                        End If
                    ElseIf SRStickingWidth = 0.4375 Then
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 1", "Intermediate Rail Width", "7 1/8""", "")
                    Else
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 1", "Intermediate Rail Width", "8""", "")  ' sirius 1858 (4/21/14)
                    End If

                    ' Rails 2 and 3 depend on sticking width alone: 3 5/8" at 0.4375 and 4 1/2"
                    ' otherwise, whatever the style or model.
                    If SRStickingWidth = 0.4375 Then
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 2", "Intermediate Rail Width", "3 5/8""", "")
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 3", "Intermediate Rail Width", "3 5/8""", "")
                    Else
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 2", "Intermediate Rail Width", "4 1/2""", "")
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Rail 3", "Intermediate Rail Width", "4 1/2""", "")
                    End If
                End If

                ' The baseline is requested before the style-specific block: no intermediate
                ' stiles in the opening or in rows 1 to 4, glass in both columns of every row, and
                ' for each row's wood panel the current profile behavior with configuration
                ' "None". The final Select re-issues only the questions its style needs, so a
                ' style without a Case there is left with this all-glass, no-stile baseline.
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 1")
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 1")
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 2")
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 2")
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 3")
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 3")
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 4")
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 4")
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                ' For the "Wood Panel" requests, the last argument names the row ("Row 1" to "Row
                ' 4") that holds the panel, so the same sub-unit name is addressed once per row.
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 1")
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1") 'set all vertical panels to current answer to "None"
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 2")
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 2") 'set all vertical panels to current answer to "None"
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 3", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 3")
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 3") 'set all vertical panels to current answer to "None"
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 4", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 4")
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 4") 'set all vertical panels to current answer to "None"

                ' Intermediate stile widths cover all four stiles. Extruded sash gets 1 3/4" in
                ' the VistaLuxe Collection series and 4 5/8" otherwise. Other materials get 3 3/4"
                ' or 3 5/8" at 0.4375 sticking, and 4 5/8" or 4 1/2" otherwise, taking the larger
                ' value only when the style contains " 4-5/8" Cross Rail". Unlike the rails, the
                ' rails modifier is not consulted here.
                If SashMaterialBackEnd = "Extruded" Then
                    If SeriesBackEnd = "VistaLuxe Collection" Then
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 1", "Intermediate Stile Width", "1 3/4""", "")
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 2", "Intermediate Stile Width", "1 3/4""", "")
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 3", "Intermediate Stile Width", "1 3/4""", "")
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 4", "Intermediate Stile Width", "1 3/4""", "")
                    Else
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 1", "Intermediate Stile Width", "4 5/8""", "")
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 2", "Intermediate Stile Width", "4 5/8""", "")
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 3", "Intermediate Stile Width", "4 5/8""", "")
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 4", "Intermediate Stile Width", "4 5/8""", "")
                    End If
                Else
                    If SRStickingWidth = 0.4375 Then
                        If PanelStyleBackEnd.Contains(" 4-5/8"" Cross Rail") Then
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 1", "Intermediate Stile Width", "3 3/4""", "")
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 2", "Intermediate Stile Width", "3 3/4""", "")
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 3", "Intermediate Stile Width", "3 3/4""", "")
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 4", "Intermediate Stile Width", "3 3/4""", "")
                        Else
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 1", "Intermediate Stile Width", "3 5/8""", "")
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 2", "Intermediate Stile Width", "3 5/8""", "")
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 3", "Intermediate Stile Width", "3 5/8""", "")
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 4", "Intermediate Stile Width", "3 5/8""", "")
                        End If

                    Else

                        If PanelStyleBackEnd.Contains(" 4-5/8"" Cross Rail") Then
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 1", "Intermediate Stile Width", "4 5/8""", "")
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 2", "Intermediate Stile Width", "4 5/8""", "")
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 3", "Intermediate Stile Width", "4 5/8""", "")
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 4", "Intermediate Stile Width", "4 5/8""", "")
                        Else
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 1", "Intermediate Stile Width", "4 1/2""", "")
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 2", "Intermediate Stile Width", "4 1/2""", "")
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 3", "Intermediate Stile Width", "4 1/2""", "")
                            SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 4", "Intermediate Stile Width", "4 1/2""", "")
                        End If
                    End If
                End If

                ' After the stile widths, the opening is reset to a glass panel with no wood
                ' configuration and its intermediate rail count is set to zero. Styles that need
                ' rails set the count again in the final Select.
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "")
                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                ' set up Intermediate Rails to default to a first lite perimeter placement - the 2 others will place at standard locations - if a rail is set to match and is moved, it will pick up the new location

                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "0", "")

                Dim CurrentSubUnits As AWindow
                ' For each sash of the top-level unit, rails 1 to 3 each get a location from the
                ' bottom of the slab and a location. Both values come from the zOffsets functions,
                ' given SourceWindow, CurrentWindow, the sash and the rail name, and are requested
                ' with the sash name as qualifier. All three rails are placed even when the style
                ' later sets fewer intermediate rails.
                For Each CurrentSubUnits In CurrentWindow.SubUnits.GetByType(SubUnitTypes.Sash)

                    SetStandardSubUnit_DimensionFloatValue(SourceWindow, "Intermediate Rail 1", "Intermediate Rail Location from Bottom of Slab", zOffsetsIntermediateRailLocationsFromBottomOfSlab(SourceWindow, CurrentWindow, CurrentSubUnits, "Intermediate Rail 1"), CurrentSubUnits.SubUnitName)
                    SetStandardSubUnit_DimensionFloatValue(SourceWindow, "Intermediate Rail 1", "Intermediate Rail Location", zOffsetsIntermediateRailLocations(SourceWindow, CurrentWindow, CurrentSubUnits, "Intermediate Rail 1"), CurrentSubUnits.SubUnitName)
                    SetStandardSubUnit_DimensionFloatValue(SourceWindow, "Intermediate Rail 2", "Intermediate Rail Location from Bottom of Slab", zOffsetsIntermediateRailLocationsFromBottomOfSlab(SourceWindow, CurrentWindow, CurrentSubUnits, "Intermediate Rail 2"), CurrentSubUnits.SubUnitName)
                    SetStandardSubUnit_DimensionFloatValue(SourceWindow, "Intermediate Rail 2", "Intermediate Rail Location", zOffsetsIntermediateRailLocations(SourceWindow, CurrentWindow, CurrentSubUnits, "Intermediate Rail 2"), CurrentSubUnits.SubUnitName)
                    SetStandardSubUnit_DimensionFloatValue(SourceWindow, "Intermediate Rail 3", "Intermediate Rail Location from Bottom of Slab", zOffsetsIntermediateRailLocationsFromBottomOfSlab(SourceWindow, CurrentWindow, CurrentSubUnits, "Intermediate Rail 3"), CurrentSubUnits.SubUnitName)
                    SetStandardSubUnit_DimensionFloatValue(SourceWindow, "Intermediate Rail 3", "Intermediate Rail Location", zOffsetsIntermediateRailLocations(SourceWindow, CurrentWindow, CurrentSubUnits, "Intermediate Rail 3"), CurrentSubUnits.SubUnitName)

                Next

                ' The listed styles get an arch cut into a rectangular head rail ("RectOutArchIn")
                ' with a computed radius, and all other styles take their head rail shape from the
                ' window shape. S 4082, T 4082, PR 4661, PR 4662 and PR 4982 also appear in the
                ' panel-layout Select further down, so both Selects apply to them.
                Select Case PanelStyleBackEnd

                    Case "S 4082", "T 4082", "PR 4661", "PR 4662", "PR 4982"

                        Dim PanelPosition As Single
                        Dim PanelHeight As Single
                        Dim PanelBottomOffset As Single
                        PanelPosition = 0

                        ' PanelHeight is read from the Width of SourceWindow's first sub-unit, and
                        ' PanelBottomOffset is that value minus a fixed 10.8125.
                        PanelHeight = SourceWindow.SubUnits(0).Width
                        PanelBottomOffset = PanelHeight - 10.8125
                        Dim RadiusValue As Single = 0

                        ' RadiusValue steps up with PanelHeight at the bounds 31.8125, 33.8125,
                        ' 35.8125 and 41.8125, and each bound is exclusive. A height of exactly
                        ' 31.8125 therefore gets 1.816, not 1.797, and any height of 41.8125 or
                        ' more gets 1.875.
                        If PanelHeight < 31.8125 Then
                            RadiusValue = 1.797
                        ElseIf PanelHeight < 33.8125 Then
                            RadiusValue = 1.816
                        ElseIf PanelHeight < 35.8125 Then
                            RadiusValue = 1.832
                        ElseIf PanelHeight < 41.8125 Then
                            RadiusValue = 1.845
                        Else
                            RadiusValue = 1.875
                        End If

                        ' This computes the radius of a circular arc from its chord and rise, (4h²
                        ' + c²) / 8h, with RadiusValue as h and PanelBottomOffset as c. For a
                        ' PanelHeight of 30: c = 19.1875 and h = 1.797, giving (12.917 + 368.160)
                        ' / 14.376 ≈ 26.508, which becomes 27.133 once 5/8 is added. In VB, 5 / 8
                        ' is floating-point division giving 0.625, not integer 0.
                        PanelPosition = (RadiusValue * RadiusValue * 4 + PanelBottomOffset * PanelBottomOffset) / (8 * RadiusValue)
                        '453, Part 2 - The height of the arch should be taller by 5/8 inch (to match Swing installations (swings subtract 5/8'' from the overall height)
                        '6-24-2010 - add the 5/8 after squaring the offset of the rise, not before
                        PanelPosition = PanelPosition + 5 / 8

                        ' The shape answer and the computed radius are both requested on the "Head
                        ' Rail" sub-unit, with the radius as a float dimension value.
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Head Rail", "General Sash Or Slab Options", "Head Rail Shape", "RectOutArchIn", "")
                        SetStandardSubUnit_DimensionFloatValue(SourceWindow, "Head Rail", "Rail Radius", PanelPosition, "")

                    Case Else
                        ' For other styles, an Arch-shaped window gets "AsymmetricalArchOutArchIn"
                        ' when the last sash's left and right stile strings differ, and
                        ' "ArchOutArchIn" when they match. Every shape other than Arch gets
                        ' "StandardHorizontalRect".
                        Select Case SourceWindow.Shape
                            Case WindowTypes.Arch
                                If ActualLeftStile <> ActualRightStile Then
                                    SetStandardSubUnit_QuestionAnswer(SourceWindow, "Head Rail", "General Sash Or Slab Options", "Head Rail Shape", "AsymmetricalArchOutArchIn", "")

                                Else
                                    SetStandardSubUnit_QuestionAnswer(SourceWindow, "Head Rail", "General Sash Or Slab Options", "Head Rail Shape", "ArchOutArchIn", "")
                                End If
                            Case Else
                                SetStandardSubUnit_QuestionAnswer(SourceWindow, "Head Rail", "General Sash Or Slab Options", "Head Rail Shape", "StandardHorizontalRect", "")
                        End Select

                End Select


                'sash question overrides
                Select Case PanelStyleBackEnd
                    ' Full Lite keeps the opening as glass and explicitly sets to zero the
                    ' opening's intermediate rails and the intermediate stiles and rails of rows 1
                    ' to 4, rather than relying on the baseline.
                    Case "Full Lite"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "Intermediate Stiles and Panels", "Panel Type", "Glass", "") ' set opening to be glass and work with that panel type at the panel level

                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "0", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 3", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 4", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")

                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Rails", "0", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Rails", "0", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 3", "General Sash Or Slab Options", "Number of Intermediate Rails", "0", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 4", "General Sash Or Slab Options", "Number of Intermediate Rails", "0", "")
                    ' Full Panel turns grilles off through an empty sub-unit name in the "Grilles"
                    ' group, sets rails and stiles to zero, and makes the whole opening a wood
                    ' panel. Its wood panel questions use "Opening" as the owner instead of a row.
                    Case "Full Panel"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "", "Grilles", "Grille Type", "None", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "0", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Opening")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Opening")
                    ' One intermediate rail splits the opening into rows 1 and 2, both glass with
                    ' no stiles and no wood configuration. The two- and three-rail styles below
                    ' extend this pattern to rows 3 and 4, leaving the stile counts at the
                    ' baseline zero.
                    Case "1 Lite Over 1 Lite"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Configuration", "None", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Configuration", "None", "")


                    Case "1 Lite Over 1 Lite Over 1 Lite"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "2", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Configuration", "None", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Configuration", "None", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 3", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 3", "Intermediate Stiles and Panels", "Panel Configuration", "None", "")
                    Case "1 Lite Over 1 Lite Over 1 Lite Over 1 Lite"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "3", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Configuration", "None", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Configuration", "None", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 3", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 3", "Intermediate Stiles and Panels", "Panel Configuration", "None", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 4", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 4", "Intermediate Stiles and Panels", "Panel Configuration", "None", "")

                    ' All these styles share one layout: one intermediate rail, row 1 a single
                    ' wood panel with the profile behavior, and row 2 glass, neither row with a
                    ' stile. PR 4661 and PR 4982 also received the arched head rail in the earlier
                    ' Select.
                    Case "1 Lite Over 1 Panel", "1 Lite Over Pet Portal", "1 Lite Over 1 Panel - 4-5/8"" Cross Rail at 24""", "1 Lite Over 1 Panel - 4-5/8"" Cross Rail at 30""", "1 Lite Over 1 Panel - 8"" Cross Rail at 40""", "PA 4661", "PAS 4661", "PR 4661", "PA 4982", "PAS 4982", "PR 4982"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                    ' Cross Buck uses one rail. Row 1 is a wood panel with the "Cross Buck"
                    ' configuration, wood sub-panels and a configuration rail face of 4 1/2". Its
                    ' top, bottom, left and right sub-panels get the profile behavior under the
                    ' "Wood Panel" owner. Row 2 stays glass with no stile.
                    Case "1 Lite Over Cross Buck Panels"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "Cross Buck", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Sub Panel Type", "Wood", "")
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Row 1", "Configuration Rail Face", "4 1/2""", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Top Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Wood Panel")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Bottom Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Wood Panel")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Left Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Wood Panel")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Right Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Wood Panel")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                    ' One intermediate stile at its "Standard" location entry splits row 1 into
                    ' two wood columns. Row 2 is glass with no stile.
                    Case "1 Lite Over 2 Panels", "1 Lite Over 2 Panels - 4-5/8"" Cross Rail at 24""", "1 Lite Over 2 Panels - 4-5/8"" Cross Rail at 30""", "1 Lite Over 2 Panels - 8"" Cross Rail at 40""", "PA 4662", "PAS 4662", "PR 4662"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                        '4518
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 1", "Intermediate Stile Location Entry", "Standard", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
                    ' Each row gets one intermediate stile: Intermediate Stile 1 for row 1 and
                    ' Intermediate Stile 2 for row 2, both at "Standard" location. Row 1's columns
                    ' are wood and row 2's are glass, and the column requests come after the row
                    ' requests.
                    Case "2 Lites Over 2 Panels"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 1", "Intermediate Stile Location Entry", "Standard", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 2", "Intermediate Stile Location Entry", "Standard", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")

                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 2")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 2")
                    ' These styles use one rail with grilles off, and rows 1 and 2 are both single
                    ' wood panels with the profile behavior. S 4082 and T 4082 also received the
                    ' "RectOutArchIn" head rail earlier, so they combine an arched head rail with
                    ' this two-panel layout.
                    Case "1 Panel Over 1 Panel", "PL 4082", "R 4082", "S 4082", "T 4082"
                        ' 11-6-2006 removed the  U 4082 - casement storm on top of double hung glass on top of double hung storm

                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "", "Grilles", "Grille Type", "None", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 2")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 2")

                    ' One rail; row 1 is split into two wood columns by a "Standard" intermediate
                    ' stile, and row 2 is a single wood panel with no stile. Row 2's wood panel
                    ' type and configuration are not requested here, so they keep the baseline
                    ' values.
                    Case "1 Panel Over 2 Panels"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "", "Grilles", "Grille Type", "None", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 1", "Intermediate Stile Location Entry", "Standard", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")

                    ' Both rows get one intermediate stile at "Standard" location, all four
                    ' columns are wood, and grilles are turned off.
                    Case "2 Panels Over 2 Panels"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "", "Grilles", "Grille Type", "None", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "1", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 1", "Intermediate Stile Location Entry", "Standard", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1") 'set all vertical panels to current answer to "None"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                        SetStandardSubUnit_DimensionCurrentAnswer(SourceWindow, "Intermediate Stile 2", "Intermediate Stile Location Entry", "Standard", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")

                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 2")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 2")

                    ' Two rails give three rows, each with one intermediate stile and two wood
                    ' columns, and grilles are off. No intermediate stile location entry is
                    ' requested for this style.
                    Case "6 Panels"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "", "Grilles", "Grille Type", "None", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "2", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                        '4416
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1") 'set all vertical panels to current answer to "None"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                        '4416
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 2")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 2") 'set all vertical panels to current answer to "None"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 3", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                        '4416
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 3")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 3") 'set all vertical panels to current answer to "None"

                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 2")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 2")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 3")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 3")

                    ' Three rails give four rows, each with one intermediate stile and two wood
                    ' columns, and grilles are off. Rail 1's width here is the 3 5/8" or 4 1/2"
                    ' chosen earlier for "8 Panels" on non-extruded sash.
                    Case "8 Panels"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "", "Grilles", "Grille Type", "None", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "3", "")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 2")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 2")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 3")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 3")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 4")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Wood", "Row 4")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                        '4416
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 1")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1") 'set all vertical panels to current answer to "None"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                        '4416
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 2")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 2") 'set all vertical panels to current answer to "None"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 3", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                        '4416
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 3")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 3") 'set all vertical panels to current answer to "None"
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Row 4", "General Sash Or Slab Options", "Number of Intermediate Stiles", "1", "")
                        '4416
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", PanelHorizontalProfileBehavior, "Row 4")
                        SetStandardSubUnit_QuestionAnswer(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 4") 'set all vertical panels to current answer to "None"

                End Select


            End If

        End If

    End Sub
    

#End Region


End Class
