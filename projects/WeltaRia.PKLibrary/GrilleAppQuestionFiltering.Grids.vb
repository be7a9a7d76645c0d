' Builds the grille cutting settings for one glass lite of a window by filling a caller-owned
' UnitsGrillesSettings in place. The limitation and lite-count BOM types only switch internal
' grilles on with the main bar thickness. The grille BOM run reads the grille application's GAI
' value and, for the values it handles, decides which of the interior, internal and exterior
' grilles exist. It then sets their coping angles, offsets, bar widths, stem thicknesses and
' bar-crossing direction from the series, the unit style and the question answers. Within each
' branch later assignments override earlier ones, so the order of the tests is part of the rules,
' and every call ends by deriving each side's bar overhang from the main bar thickness and the
' cross stem left in Settings.
Imports WeltaRia
Imports ZALDETIA.DataServices
Imports ZALDETIA.ConfigurationServices
Imports TormeVex
Imports System.Math
Imports WeltaRia.Extensions.Drawings
Imports WeltaRia.LogSource
Imports WeltaRia.PriceClass

Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Fills the caller's Settings in place. Only fields for the matching BOM type and GAI case are
    ''' written; all others keep the values passed in.
    ''' </summary>
    Private Sub GetGrilleAppSettings(ByVal oWindow As Window, ByVal oGlass As Glass, ByRef Settings As UnitsGrillesSettings, ByVal GrilleBOMType As GrilleBOMTypes)

        ' These two BOM types need only the internal grille flag and bar thickness. The per-case
        ' table below runs only for RunGrilleBOMs.
        If GrilleBOMType = GrilleBOMTypes.RunGrilleLimitations OrElse GrilleBOMType = GrilleBOMTypes.GetLiteCountInformation Then
            Settings.InternalGrilles.HasGrilles = True
            ' The main thickness is copied as it stands. The second bar size worked out further
            ' down never reaches InternalGrilles, which is written only here.
            Settings.InternalGrilles.BarThickness = oWindow.Grilleapp.barThickness
        End If

        ' Series names are compared by equality throughout, so a series not named in a table takes
        ' that table's default value.
        Dim SeriesName As String = oWindow.SeriesName.ToString
        ' These frame and unit-style flags are taken once up front and read only inside case 15.
        ' There, sliding door, casement, awning and the hung or slider styles choose between
        ' series offsets, and the vinyl flag picks the branch.
        Dim frameTypeVinylOrComposite As Boolean = CSSharedFunctions.CC_IsVinyl(oWindow)
        Dim frameTypeSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(oWindow)
        Dim frameTypeCasement As Boolean = CSSharedFunctions.CC_IsCasement(oWindow)
        Dim frameTypeAwning As Boolean = CSSharedFunctions.CC_IsAwning(oWindow)
        Dim unitStyleDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(oWindow)
        Dim unitStyleSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(oWindow)
        Dim unitStyleSingleSlider As Boolean = CSSharedFunctions.CC_IsSingleSlider(oWindow)
        ' Assigned only when a subunit matched this glass, and read straight after that
        ' assignment.
        Dim GlazingBeadStyle As String
        ' Every answer below is fetched for each BOM type, but only the RunGrilleBOMs cases read
        ' them. Frame material matters only to the direct-set interior offset in the non-vinyl
        ' branch.
        Dim frameMaterialValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True)
        Dim sashMaterialValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)
        ' The product name comes from a custom string lookup rather than a question. It is tested
        ' both by Contains, for sliding doors, and by exact match, for the lift-and-slide door.
        Dim frameStyleValue As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        ' Holds the glazing bead answer under a sash bar name. It is not fixed: the non-vinyl
        ' branch may overwrite it with the bead style of the matched subunit before the angle
        ' tables read it.
        Dim SashBarProfileValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glazing Bead", True)
        ' The performance answer is used only for the substring test that marks single-glazed
        ' impact glass.
        Dim perfValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
        Dim panelStyleValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)
        ' The model is tested with Contains in the vinyl interior table and by exact match in the
        ' non-vinyl branch.
        Dim modelValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        ' Sash construction, panel thickness and model combine into the two 2 1/4 inch flags of
        ' the non-vinyl branch.
        Dim sashConstructionValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Construction", True)
        Dim panelThicknessValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True)
        Dim architecturalDetailPackageValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Architectural Detail Package", True)
        ' Direct set raises the case-5 interior offset. In the non-vinyl branch it also lets an
        ' empty bead answer take the flat 1/128 interior offset.
        Dim isDirectSet As Boolean = CSSharedFunctions.CC_IsDirectSet(oWindow)
        ' Sticking feeds the model-specific exterior sash angle and the wood square-sticking
        ' exterior rule.
        Dim panelStickingtValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Sticking", True)
        ' Read once here and tested only in the non-vinyl exterior settings. There, Square (S4S)
        ' and Beveled or Ovolo choose between full-thickness and reduced stems.
        Dim barProfileExterior As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.Grilleapp.Questions("Bar Profile - Exterior"), True)
        ' Frame bars always use the main thickness. Sash bars may switch to the second size below.
        Dim frameBarThickness As Single = oWindow.Grilleapp.barThickness
        ' Every wide-check-rail stem below is derived from this value. It is also handed to the
        ' run-through check, and nothing else reads it.
        Dim sashBarThickness As Single = oWindow.Grilleapp.barThickness
        ' Stays empty when no second size is answered. It is only read inside the block below.
        Dim doubleBarThickness As String = ""

        ' Short-circuit order makes Visible and CurrentAnswer read only when the question exists.
        ' A "None" answer leaves the sash thickness equal to the main bar thickness.
        If Not oWindow.Grilleapp Is Nothing AndAlso
            Not oWindow.Grilleapp.Questions("Second Bar Size") Is Nothing AndAlso
            oWindow.Grilleapp.Questions("Second Bar Size").Visible AndAlso
            Not oWindow.Grilleapp.Questions("Second Bar Size").CurrentAnswer Is Nothing AndAlso
            oWindow.Grilleapp.Questions("Second Bar Size").CurrentAnswer.DisplayName <> "None" Then

            ' The size is taken from the answer's display text, so the label itself must read as a
            ' fraction.
            doubleBarThickness = oWindow.Grilleapp.Questions("Second Bar Size").CurrentAnswer.DisplayName
            ' Strips the inch mark so the fraction can be parsed. Example: 1 1/8" becomes 1 1/8.
            If doubleBarThickness.EndsWith("""") Then
                ' Replace drops every inch mark in the text, not only the trailing one.
                doubleBarThickness = doubleBarThickness.Replace("""", "")
            End If
            ' Rounds to the nearest 1/64 inch. Example: 7/8 gives 0.875.
            sashBarThickness = GeneralMath.ConvertFractionToDecimal(doubleBarThickness, 0.015625F, GeneralMath.RoundDirection.Nearest)
        End If

        ' Defaults to empty when the question or its answer is missing. Empty matches none of the
        ' triangular, square or custom interior rules below.
        Dim barProfileInterior As String = ""
        If Not oWindow.Grilleapp.Questions("Bar Profile - Interior") Is Nothing AndAlso Not oWindow.Grilleapp.Questions("Bar Profile - Interior").CurrentAnswer Is Nothing Then
            barProfileInterior = oWindow.Grilleapp.Questions("Bar Profile - Interior").CurrentAnswer.DisplayName
        End If

        ' Computed for every BOM type. It is only read by the RunGrilleBOMs cases.
        Dim VerticalBarsRunThroughHorizontal As Boolean
        'TEST CODE
        VerticalBarsRunThroughHorizontal = CheckIfVerticalBarsRunThroughHorizontal(oWindow, oGlass, frameBarThickness, sashBarThickness)

        ' Everything up to the final overhang lines sits inside this block. Other BOM types leave
        ' each grille side as the caller passed it, apart from the internal flag and thickness set
        ' above and that overhang.
        If GrilleBOMType = GrilleBOMTypes.RunGrilleBOMs Then

            ' Cases 0 and 10 set nothing, so Settings keeps what it held apart from the overhang
            ' computed at the end.
            Select Case oWindow.Grilleapp.GAI

                ' There is no Case Else, so GAI values other than 0, 5, 10, 15 and 20 match no
                ' case and are treated like this one.
                Case 0

                ' Interior-only grilles, with internal and exterior switched off. Every stem
                ' equals the bar thickness and both length allowances are zero, so the final
                ' interior overhang works out to 0 for any bar size.
                Case 5
                    Settings.InteriorGrilles.HasGrilles = True
                    Settings.InternalGrilles.HasGrilles = False
                    Settings.ExteriorGrilles.HasGrilles = False
                    Settings.InteriorGrilles.Bar_Width_4_Length_Calc = 0
                    Settings.InteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = 0
                    ' 27/32 inch. Direct set raises it by 1/32 to 7/8.
                    Settings.InteriorGrilles.Coping_Offset_4_Sides = 0.84375

                    If isDirectSet Then
                        Settings.InteriorGrilles.Coping_Offset_4_Sides = 0.875
                    End If

                    Settings.InteriorGrilles.Glass_Based = True
                    Settings.InteriorGrilles.Radius_Stem_Thickness = oWindow.Grilleapp.barThickness
                    Settings.InteriorGrilles.BarThickness = oWindow.Grilleapp.barThickness
                    Settings.InteriorGrilles.SplitBarAtWideCheckRail = False
                    Settings.InteriorGrilles.Stem_Thickness_T_Intersection = oWindow.Grilleapp.barThickness
                    Settings.InteriorGrilles.Stem_Thickness_X_Intersection = oWindow.Grilleapp.barThickness
                    Settings.InteriorGrilles.Stem_Thickness_X_Intersection_WideCR = oWindow.Grilleapp.barThickness
                    ' Unlike case 15, this case does not consult the run-through result, so its
                    ' parse mode is fixed.
                    Settings.InteriorGrilles.ParseSettings = ParseSettings.ParseNoBars

                Case 10

                ' Interior and exterior grilles. The vinyl-or-composite path and the other path
                ' set the same three flags but draw their numbers from separate tables.
                Case 15

                    ' Both material branches turn interior and exterior grilles on and internal
                    ' grilles off.
                    If frameTypeVinylOrComposite Then
                        Settings.InteriorGrilles.HasGrilles = True
                        Settings.InternalGrilles.HasGrilles = False
                        Settings.ExteriorGrilles.HasGrilles = True

                        ' This series gets its own coping angles, negative offsets and settings
                        ' that are not glass based. All other vinyl series take the glass-based
                        ' Else.
                        If SeriesName = "Forgent Series" Then
                            Settings.InteriorGrilles.CopingAngleBar = 61.1
                            Settings.InteriorGrilles.CopingAngleSash = 61
                            Settings.InteriorGrilles.Glass_Based = False
                            ' The sliding-door test comes before the model test, so a sliding door
                            ' of that model gets -0.167.
                            Dim offsetFourSides As Single = 0

                            ' Sliding doors are found by a substring of the product name, so any
                            ' name containing that text qualifies.
                            If frameStyleValue.Contains("Sliding Door") Then
                                offsetFourSides = -0.167
                            ElseIf modelValue.Contains("Glastra/Wood") Then
                                offsetFourSides = -0.3
                            Else
                                offsetFourSides = -0.176
                            End If

                            Settings.InteriorGrilles.Coping_Offset_4_Sides = offsetFourSides
                            Settings.InteriorGrilles.Bar_Width_4_Length_Calc = 0.297
                            Settings.InteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = 0.297
                            ' 0.594 is twice the 0.297 bar width, so the stem is the bar less one
                            ' bar width per side. Example: bar 0.875 gives stem 0.281, and the
                            ' overhang later works out to 0.297, the same as
                            ' Bar_Width_4_Length_Calc.
                            Settings.InteriorGrilles.Stem_Thickness_X_Intersection = oWindow.Grilleapp.barThickness - 0.594
                            Settings.InteriorGrilles.Radius_Stem_Thickness = oWindow.Grilleapp.barThickness - 0.594
                            Settings.InteriorGrilles.Stem_Thickness_T_Intersection = oWindow.Grilleapp.barThickness - 0.594
                            Settings.InteriorGrilles.Stem_Thickness_X_Intersection_WideCR = oWindow.Grilleapp.barThickness - 0.594
                        Else
                            Settings.InteriorGrilles.Bar_Width_4_Length_Calc = 0.234375
                            Settings.InteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = 0.234375
                            ' Starts at 31/64. Example: in the second series tested, a double-hung
                            ' unit keeps 0.484375 through its own branch, while a sliding door of
                            ' the first series tested gets 0.5390625.
                            Dim offsetFourSides As Single = 0.484375

                            ' Sliding-door tests sit ahead of the plain series tests. Swapping
                            ' them would let the general series branch take sliding doors too.
                            ' Series not named here keep 0.484375.
                            If SeriesName = "Latitude Series" And frameTypeSlidingDoor Then
                                offsetFourSides = 0.5390625
                            ElseIf SeriesName = "Latitude Series" Then
                                offsetFourSides = 0.4375
                            ElseIf frameTypeSlidingDoor And SeriesName = "Windquest Series" Then
                                offsetFourSides = 0.53125
                            ElseIf SeriesName = "Windquest Series" And (unitStyleDoubleHung Or unitStyleSingleHung Or unitStyleSingleSlider) Then
                                offsetFourSides = 0.484375
                            ElseIf SeriesName = "Windquest Series" Then
                                ' Reached only by units of this series that are neither sliding
                                ' doors nor hung or slider styles, such as casements, which then
                                ' get 0.5625.
                                offsetFourSides = 0.5625
                            End If

                            Settings.InteriorGrilles.Coping_Offset_4_Sides = offsetFourSides
                            ' Stem is the bar less 0.453125. Example: bar 0.875 gives 0.421875,
                            ' and the overhang works out to 0.2265625 whatever the bar size.
                            Settings.InteriorGrilles.Stem_Thickness_X_Intersection = oWindow.Grilleapp.barThickness - 0.5 + 0.046875
                            Settings.InteriorGrilles.Glass_Based = True
                            Settings.InteriorGrilles.Radius_Stem_Thickness = oWindow.Grilleapp.barThickness - 0.5 + 0.046875
                            Settings.InteriorGrilles.Stem_Thickness_T_Intersection = oWindow.Grilleapp.barThickness - 0.5 + 0.046875
                            ' Wide check rail stems use the second bar size when one is chosen,
                            ' otherwise the main bar thickness.
                            Settings.InteriorGrilles.Stem_Thickness_X_Intersection_WideCR = sashBarThickness - 0.5 + 0.046875
                        End If

                        ' Horizontal bars run through by default. The check below switches to
                        ' vertical.
                        Settings.InteriorGrilles.ParseSettings = ParseSettings.ExtendHorizontalThruVertical
                        ' Case 15 does not split bars at a wide check rail for either side,
                        ' whatever the unit style.
                        Settings.InteriorGrilles.SplitBarAtWideCheckRail = False
                        ' VB member names ignore case, so BarThickness here and barThickness
                        ' elsewhere name the same member.
                        Settings.InteriorGrilles.BarThickness = oWindow.Grilleapp.BarThickness

                        If VerticalBarsRunThroughHorizontal Then
                            Settings.InteriorGrilles.ParseSettings = ParseSettings.ExtendVerticalThruHorizontal
                        End If

                        ' Exterior sash angle 22 differs from the interior 61, while the bar angle
                        ' is shared.
                        If SeriesName = "Forgent Series" Then
                            Settings.ExteriorGrilles.CopingAngleBar = 61.1
                            Settings.ExteriorGrilles.CopingAngleSash = 22
                            Settings.ExteriorGrilles.Glass_Based = False
                            Dim offsetFourSides As Single = 0

                            ' Unlike the interior table there is no model test here, so every unit
                            ' of the series that is not a sliding door gets -0.149, whatever its
                            ' model.
                            If frameStyleValue.Contains("Sliding Door") Then
                                offsetFourSides = -0.159
                            Else
                                offsetFourSides = -0.149
                            End If

                            Settings.ExteriorGrilles.Coping_Offset_4_Sides = offsetFourSides
                            Settings.ExteriorGrilles.Bar_Width_4_Length_Calc = 0.297
                            Settings.ExteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = 0.297
                            Settings.ExteriorGrilles.Stem_Thickness_X_Intersection = oWindow.Grilleapp.barThickness - 0.594
                            Settings.ExteriorGrilles.Radius_Stem_Thickness = oWindow.Grilleapp.barThickness - 0.594
                            Settings.ExteriorGrilles.Stem_Thickness_T_Intersection = oWindow.Grilleapp.barThickness - 0.594
                            Settings.ExteriorGrilles.Stem_Thickness_X_Intersection_WideCR = oWindow.Grilleapp.barThickness - 0.594
                        Else
                            ' Starts at 27/64. The first series tested gets 0.375 even for sliding
                            ' doors, because it is checked before the sliding-door rule. In the
                            ' second series, a sliding door gets 0.40625, a casement or awning
                            ' 0.484375, and other styles such as double hung 0.49375.
                            Dim offsetFourSides As Single = 0.421875

                            If SeriesName = "Latitude Series" Then
                                offsetFourSides = 0.375
                            ElseIf frameTypeSlidingDoor And SeriesName = "Windquest Series" Then
                                offsetFourSides = 0.40625
                            ElseIf SeriesName = "Windquest Series" And (frameTypeCasement Or frameTypeAwning) Then
                                offsetFourSides = 0.484375
                            ElseIf SeriesName = "Windquest Series" Then
                                offsetFourSides = 0.49375
                            End If

                            Settings.ExteriorGrilles.Coping_Offset_4_Sides = offsetFourSides
                            Settings.ExteriorGrilles.Stem_Thickness_X_Intersection = oWindow.Grilleapp.barThickness - 0.5 + 0.046875
                            Settings.ExteriorGrilles.Bar_Width_4_Length_Calc = 0.234375
                            Settings.ExteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = 0.234375
                            Settings.ExteriorGrilles.Glass_Based = True
                            Settings.ExteriorGrilles.Radius_Stem_Thickness = oWindow.Grilleapp.barThickness - 0.5 + 0.046875
                            Settings.ExteriorGrilles.Stem_Thickness_T_Intersection = oWindow.Grilleapp.barThickness - 0.5 + 0.046875
                            ' Example: a second bar size of 1 1/8 inch gives a wide-check-rail
                            ' stem of 1.125 - 0.453125 = 0.671875, while the other stems still
                            ' follow the main bar.
                            Settings.ExteriorGrilles.Stem_Thickness_X_Intersection_WideCR = sashBarThickness - 0.5 + 0.046875

                            ' Also zeroes the interior angles, which this branch does not set
                            ' earlier.
                            If SeriesName = "Teutonic Series" Then
                                Settings.ExteriorGrilles.CopingAngleBar = 0
                                Settings.ExteriorGrilles.CopingAngleSash = 0
                                Settings.InteriorGrilles.CopingAngleBar = 0
                                Settings.InteriorGrilles.CopingAngleSash = 0
                            End If
                        End If

                        Settings.ExteriorGrilles.BarThickness = oWindow.Grilleapp.BarThickness
                        Settings.ExteriorGrilles.SplitBarAtWideCheckRail = False
                        ' The exterior parse direction uses the same default and the same override
                        ' as the interior, driven by the same run-through result.
                        Settings.ExteriorGrilles.ParseSettings = ParseSettings.ExtendHorizontalThruVertical

                        If VerticalBarsRunThroughHorizontal Then
                            Settings.ExteriorGrilles.ParseSettings = ParseSettings.ExtendVerticalThruHorizontal
                        End If

                    ElseIf frameTypeVinylOrComposite = False Then
                        ' Non-vinyl frames turn on the same sides as vinyl. They build the
                        ' interior settings first, then the coping angles, then the exterior, and
                        ' several later rules override earlier ones.
                        Settings.InteriorGrilles.HasGrilles = True
                        Settings.InternalGrilles.HasGrilles = False
                        Settings.ExteriorGrilles.HasGrilles = True

                        ' The glass answer is read only in this branch. It drives the
                        ' single-glazed impact, triple-glazed and single-glazed bead tests.
                        Dim glassTypeValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True)

                        ' Impact is matched as a substring of the performance answer, while the
                        ' glass must equal Single Glazed exactly.
                        Dim IsSingleGlazedImpact As Boolean = (glassTypeValue = "Single Glazed") And perfValue.Contains("Impact")
                        Dim Unit As AWindow = Nothing
                        Dim GlassType As String = ""
                        ' Matches by reference: the subunit whose first glass is this very oGlass
                        ' object. If none matches, Unit stays Nothing and GlassType stays "". The
                        ' glazing bead lookup below is then skipped, and every
                        ' GlassType.StartsWith test is false. If several match, the last one wins.
                        For Each Subunit As Window In GetSubUnits(oWindow, "Glass")
                            ' Count is checked first and AndAlso stops before Item(0), so a
                            ' subunit with no glass is skipped without indexing an empty list.
                            If Subunit.glass.Count > 0 AndAlso Subunit.glass.Item(0) Is oGlass Then
                                ' The glass type comes from the subunit, not from oWindow, and
                                ' later it is only tested by prefix.
                                GlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(Subunit, "Glass", "Glass Type", True)
                                Unit = Subunit
                            End If
                        Next

                        ' Later assignments override earlier ones. Flush glazed (-0.25) and
                        ' lift-and-slide (1.0) win over the material and bead rules.
                        Dim singleglassfoursides As Single = 0.265625
                        ' Example: this frame material with a Square (S4S) bead ends at 0.5, and
                        ' if the panel is also flush glazed it ends at -0.25.
                        If frameMaterialValue = "OGEE Direct Set" Then
                            singleglassfoursides = 0.640625
                        End If

                        ' And binds tighter than Or, so this holds for a Square (S4S) bead with
                        ' any glass, or for an Impact bead with single-glazed glass.
                        If SashBarProfileValue = "Square (S4S)" Or SashBarProfileValue = "Impact" And glassTypeValue = "Single Glazed" Then
                            singleglassfoursides = 0.5
                        End If

                        If panelStyleValue = "10 (Flush Glazed)" Then
                            singleglassfoursides = -0.25
                        ElseIf frameStyleValue = "Lift and Slide Door" Then
                            singleglassfoursides = 1.0
                        End If

                        ' This offset stands unless the flat-offset rule, the 33/64 rule, the
                        ' custom overlap or the package branch of the last series replaces it
                        ' further down.
                        Settings.InteriorGrilles.Coping_Offset_4_Sides = singleglassfoursides
                        ' Stem is the bar less 0.46875. Example: bar 0.875 gives 0.40625, and the
                        ' overhang works out to 0.234375 whatever the bar size.
                        Settings.InteriorGrilles.Stem_Thickness_X_Intersection = oWindow.Grilleapp.barThickness - 0.5 + 0.03125
                        Settings.InteriorGrilles.Glass_Based = True
                        Settings.InteriorGrilles.Radius_Stem_Thickness = oWindow.Grilleapp.barThickness - 0.5 + 0.03125
                        Settings.InteriorGrilles.barThickness = oWindow.Grilleapp.BarThickness
                        Settings.InteriorGrilles.SplitBarAtWideCheckRail = False
                        Settings.InteriorGrilles.Stem_Thickness_T_Intersection = oWindow.Grilleapp.barThickness - 0.5 + 0.03125
                        Settings.InteriorGrilles.Stem_Thickness_X_Intersection_WideCR = sashBarThickness - 0.5 + 0.03125
                        ' A quarter-inch length allowance, which is 1/64 more than the 0.234375
                        ' overhang the stems above produce.
                        Settings.InteriorGrilles.Bar_Width_4_Length_Calc = 0.25
                        Settings.InteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = 0.25

                        ' Fixed 0.125 stems ignore the bar thickness. Example: bar 0.875 gives an
                        ' overhang of (0.875 - 0.125) / 2 = 0.375, equal to the bar width set
                        ' here. The offset drops to 0, and the result is not glass based.
                        If barProfileInterior = "Triangular" Then
                            Settings.InteriorGrilles.Glass_Based = False
                            Settings.InteriorGrilles.Coping_Offset_4_Sides = 0
                            Settings.InteriorGrilles.Stem_Thickness_X_Intersection = 0.125
                            Settings.InteriorGrilles.Stem_Thickness_X_Intersection = 0.125
                            Settings.InteriorGrilles.Radius_Stem_Thickness = 0.125
                            Settings.InteriorGrilles.Stem_Thickness_T_Intersection = 0.125
                            Settings.InteriorGrilles.Stem_Thickness_X_Intersection_WideCR = 0.125
                            Settings.InteriorGrilles.Bar_Width_4_Length_Calc = 0.375
                            Settings.InteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = 0.375
                        End If

                        If barProfileInterior = "Custom" Then
                            Dim interiorOverlap As Question = oWindow.Grilleapp.Questions("Custom Bar Profile Bar to Bar Overlap - Interior")
                            Dim interiorOverlap2 As Question = oWindow.Grilleapp.Questions("Custom Bar Profile Bar to Bead Overlap - Interior")

                            If Not interiorOverlap Is Nothing AndAlso
                            interiorOverlap.CurrentFloatValue <> 0 AndAlso
                            interiorOverlap.CurrentFloatValue >= 0 Then
                                If Not interiorOverlap2 Is Nothing AndAlso
                                    interiorOverlap2.CurrentFloatValue <> 0 AndAlso
                                    interiorOverlap2.CurrentFloatValue >= 0 Then

                                    Dim BarWidth As Single = interiorOverlap.CurrentFloatValue
                                    Dim InteriorCopingOffset As Single = interiorOverlap2.CurrentFloatValue

                                End If
                            End If
                        End If

                        ' The interior parse direction is settled here, before the angle and
                        ' profile rules, and nothing later in this branch changes it.
                        Settings.InteriorGrilles.ParseSettings = ParseSettings.ExtendHorizontalThruVertical

                        If VerticalBarsRunThroughHorizontal Then
                            Settings.InteriorGrilles.ParseSettings = ParseSettings.ExtendVerticalThruHorizontal
                        End If

                        ' Baseline for all four angles. The profile tables below have no Case
                        ' Else, so an unlisted profile keeps 45.
                        Settings.ExteriorGrilles.CopingAngleBar = 45
                        Settings.ExteriorGrilles.CopingAngleSash = 45
                        Settings.InteriorGrilles.CopingAngleBar = 45
                        Settings.InteriorGrilles.CopingAngleSash = 45

                        ' True only for a 2 1/4 inch panel with an Ovolo sash bar and glass that
                        ' is not triple glazed.
                        Dim TripleGlazedOvalProfile As Boolean = (glassTypeValue <> "Triple Glazed" And SashBarProfileValue = "Ovolo") And panelThicknessValue = "2 1/4"""
                        ' True for 2 1/4 inch floating panels on any model but Craftsman. It
                        ' forces a 90 exterior sash angle and trims the exterior offset at the
                        ' end.
                        Dim Exception21Profile As Boolean = (panelThicknessValue = "2 1/4""" And sashConstructionValue = "Floating Panel") And (modelValue <> "Craftsman")

                        ' Must run before the angle tables below, because it may rewrite
                        ' SashBarProfileValue. A square bead replaces any sash profile except
                        ' Impact and Secure Glazed. A Beveled or Ovolo bead replaces only those
                        ' two.
                        If Not Unit Is Nothing Then
                            ' Runs only when a subunit matched this glass. A bead style other than
                            ' the three listed leaves the sash profile unchanged.
                            GlazingBeadStyle = CSSharedFunctions.BOM_GetPartProfile_GlazingBead(oWindow, Unit, "PDLCopeType", False)

                            Select Case GlazingBeadStyle
                                ' Example: an Ovolo sash bar over a Square (S4S) bead becomes
                                ' Square (S4S), so the table below gives an interior sash angle of
                                ' 90 instead of 45.1.
                                Case "Square (S4S)"
                                    If SashBarProfileValue <> "Impact" And SashBarProfileValue <> "Secure Glazed" Then
                                        SashBarProfileValue = GlazingBeadStyle
                                    End If

                                Case "Beveled", "Ovolo"
                                    If SashBarProfileValue = "Impact" Or SashBarProfileValue = "Secure Glazed" Then
                                        SashBarProfileValue = GlazingBeadStyle
                                    End If
                            End Select
                        End If

                        ' One series skips the profile tables and the material overrides. For that
                        ' series only the Cosmopolitan package changes angles, and it sets all
                        ' four to 90.
                        If SeriesName <> "Vivante Windows and Doors" Then
                            ' Each profile gets its own value, so profiles sharing a nominal cut
                            ' stay distinct numbers (45, 45.1, 45.2; 90, 90.1, 90.2). An empty
                            ' profile counts as square.
                            Select Case SashBarProfileValue
                                Case "Beveled"
                                    Settings.InteriorGrilles.CopingAngleSash = 45

                                Case "Ovolo"
                                    Settings.InteriorGrilles.CopingAngleSash = 45.1

                                Case "Square (S4S)"
                                    Settings.InteriorGrilles.CopingAngleSash = 90

                                Case ""
                                    Settings.InteriorGrilles.CopingAngleSash = 90

                                Case "Impact", "Secure Glazed"
                                    Settings.InteriorGrilles.CopingAngleSash = 90.1

                                Case "Custom"
                                    Settings.InteriorGrilles.CopingAngleSash = 90.2
                            End Select

                            ' Unlike the sash table this one has no empty case, so a missing
                            ' interior profile leaves the bar angle at 45.
                            Select Case barProfileInterior
                                Case "Beveled"
                                    Settings.InteriorGrilles.CopingAngleBar = 45

                                Case "Ovolo"
                                    Settings.InteriorGrilles.CopingAngleBar = 45.1

                                Case "Triangular"
                                    Settings.InteriorGrilles.CopingAngleBar = 45.2

                                Case "Square (S4S)"
                                    Settings.InteriorGrilles.CopingAngleBar = 90

                                Case "Impact", "Secure Glazed"
                                    Settings.InteriorGrilles.CopingAngleBar = 90.1

                                Case "Custom"
                                    Settings.InteriorGrilles.CopingAngleBar = 90.2
                            End Select

                            If Exception21Profile Then
                                Settings.ExteriorGrilles.CopingAngleSash = 90
                            End If

                            ' Single-glazed impact glass and the 2 1/4 inch Ovolo case both put
                            ' the interior sash angle at 90 here, overriding the profile table.
                            If IsSingleGlazedImpact Or
                                    (barProfileInterior = "Square (S4S)" And Not GlassType.StartsWith("Lami27")) And SashBarProfileValue = "Square" Or
                                    TripleGlazedOvalProfile Or
                                    (SashBarProfileValue = "Impact" And glassTypeValue = "Single Glazed") Then
                                Settings.InteriorGrilles.CopingAngleSash = 90
                            End If

                            ' Placed after the 90-degree overrides so that, for this glass prefix
                            ' with any sash bar other than Square (S4S), the interior sash angle
                            ' ends at 45.
                            If GlassType.StartsWith("Lami27") And SashBarProfileValue <> "Square (S4S)" Then
                                Settings.InteriorGrilles.CopingAngleSash = 45
                            End If

                            ' Sash material is tested last in this branch, so it beats the
                            ' profile-based sash angles. Clad replaces the 90 set for the 2 1/4
                            ' inch floating-panel case with 38. Fiberglass forces both sides to
                            ' 90, even after the glass-prefix rule above.
                            If sashMaterialValue = "Clad" Then
                                Settings.ExteriorGrilles.CopingAngleSash = 38
                            ElseIf sashMaterialValue = "Fiberglass" Then
                                Settings.ExteriorGrilles.CopingAngleSash = 90
                                Settings.InteriorGrilles.CopingAngleSash = 90
                            End If
                        ElseIf SeriesName = "Vivante Windows and Doors" Then

                            ' Other packages of this series keep all four angles at the 45
                            ' baseline.
                            If architecturalDetailPackageValue = "Cosmopolitan" Then
                                Settings.ExteriorGrilles.CopingAngleBar = 90
                                Settings.ExteriorGrilles.CopingAngleSash = 90
                                Settings.InteriorGrilles.CopingAngleBar = 90
                                Settings.InteriorGrilles.CopingAngleSash = 90
                            End If
                        End If

                        ' Excludes the triangular profile, so its fixed settings above survive.
                        ' All other matches use a 1/128 offset that is not glass based, replacing
                        ' the offset set earlier in this branch.
                        If CBool(oWindow.SeriesName = "VistaLuxe Collection" Or
                        (barProfileInterior = "Square (S4S)" And SashBarProfileValue = "Square (S4S)") Or
                        (SashBarProfileValue = "" And isDirectSet)) And barProfileInterior <> "Triangular" Then

                            ' Example: a square interior bar with a Square (S4S) sash profile
                            ' outside the collection gives -0.25 when the glass type starts with
                            ' the tested prefix, and 0.0078125 otherwise.
                            Settings.InteriorGrilles.Glass_Based = False
                            singleglassfoursides = 0.0078125

                            If SeriesName <> "VistaLuxe Collection" Then
                                If barProfileInterior = "Square (S4S)" And GlassType.StartsWith("Lami27") Then
                                    singleglassfoursides = -0.25
                                End If
                            End If

                            Settings.InteriorGrilles.Coping_Offset_4_Sides = singleglassfoursides

                            ' Only profiles other than Beveled, Ovolo and Triangular get
                            ' full-thickness stems. They also get zero length allowance at
                            ' crossings, and the full bar width at T joints.
                            If Not (barProfileInterior = "Beveled" Or
                                    barProfileInterior = "Ovolo" Or
                                    barProfileInterior = "Triangular") Then

                                ' With zero allowance at crossings and full-thickness stems, the
                                ' final interior overhang is 0, while T joints still count the
                                ' whole bar thickness.
                                Settings.InteriorGrilles.Bar_Width_4_Length_Calc = 0
                                Settings.InteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = oWindow.Grilleapp.barThickness
                                Settings.InteriorGrilles.Stem_Thickness_X_Intersection = oWindow.Grilleapp.barThickness
                                Settings.InteriorGrilles.Stem_Thickness_T_Intersection = oWindow.Grilleapp.barThickness
                                Settings.InteriorGrilles.Stem_Thickness_X_Intersection_WideCR = sashBarThickness
                                Settings.InteriorGrilles.Radius_Stem_Thickness = oWindow.Grilleapp.barThickness
                            End If
                        Else
                            ' Single-glazed impact and the 2 1/4 inch Ovolo case get a fixed 33/64
                            ' offset.
                            If IsSingleGlazedImpact Or TripleGlazedOvalProfile Then
                                ' Only the offset is replaced here, so the stems and allowances
                                ' set earlier in this branch stay.
                                Settings.InteriorGrilles.Coping_Offset_4_Sides = 0.515625
                            Else
                                If SashBarProfileValue <> "Square" Then
                                    ' In this Else, a Square (S4S) interior bar can only pair with
                                    ' a sash profile other than Square (S4S), because the
                                    ' flat-offset rule took that pair. It gets the same
                                    ' full-thickness stems as that rule but keeps its earlier
                                    ' offset.
                                    If barProfileInterior = "Square (S4S)" Then
                                        Settings.InteriorGrilles.Bar_Width_4_Length_Calc = 0
                                        Settings.InteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = oWindow.Grilleapp.barThickness
                                        Settings.InteriorGrilles.Stem_Thickness_X_Intersection = oWindow.Grilleapp.barThickness
                                        Settings.InteriorGrilles.Stem_Thickness_T_Intersection = oWindow.Grilleapp.barThickness
                                        Settings.InteriorGrilles.Stem_Thickness_X_Intersection_WideCR = sashBarThickness
                                        Settings.InteriorGrilles.Radius_Stem_Thickness = oWindow.Grilleapp.barThickness
                                    End If
                                End If
                            End If
                        End If

                        ' This block comes after every other interior setting, so a positive
                        ' custom overlap wins over the profile tables. Stems shrink by the overlap
                        ' on both sides. Example: bar 0.875 with overlap 0.25 gives stem 0.375.
                        ' The bead overlap is negated, so 0.1 becomes an offset of -0.1.
                        If barProfileInterior = "Custom" Then
                            Dim interiorOverlap As Question = oWindow.Grilleapp.Questions("Custom Bar Profile Bar to Bar Overlap - Interior")
                            Dim interiorOverlap2 As Question = oWindow.Grilleapp.Questions("Custom Bar Profile Bar to Bead Overlap - Interior")
                            Dim BarWidth As Single
                            Dim InteriorCopingOffset As Single

                            If Not interiorOverlap Is Nothing AndAlso
                            interiorOverlap.CurrentFloatValue <> 0 AndAlso
                            interiorOverlap.CurrentFloatValue >= 0 Then
                                If Not interiorOverlap2 Is Nothing AndAlso
                                    interiorOverlap2.CurrentFloatValue <> 0 AndAlso
                                    interiorOverlap2.CurrentFloatValue >= 0 Then

                                    BarWidth = interiorOverlap.CurrentFloatValue
                                    InteriorCopingOffset = interiorOverlap2.CurrentFloatValue

                                    Settings.InteriorGrilles.Glass_Based = False
                                    Settings.InteriorGrilles.Coping_Offset_4_Sides = InteriorCopingOffset * -1
                                    Settings.InteriorGrilles.Bar_Width_4_Length_Calc = BarWidth

                                    Settings.InteriorGrilles.Stem_Thickness_T_Intersection = oWindow.Grilleapp.barThickness - (BarWidth * 2)
                                    Settings.InteriorGrilles.Stem_Thickness_X_Intersection_WideCR = (sashBarThickness - (BarWidth * 2))
                                    Settings.InteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = BarWidth
                                    ' With stems of bar minus two overlaps, the final interior
                                    ' overhang equals the bar-to-bar overlap itself. Example: an
                                    ' overlap of 0.25 gives an overhang of 0.25 for any bar size.
                                    Settings.InteriorGrilles.Stem_Thickness_X_Intersection = oWindow.Grilleapp.barThickness - (BarWidth * 2)
                                    Settings.InteriorGrilles.Radius_Stem_Thickness = oWindow.Grilleapp.barThickness - (BarWidth * 2)
                                End If
                            End If
                        End If

                        ' At most one of these flags can be set, because both compare the same
                        ' exterior answer with different strings.
                        Dim HasBarProfileExteriorOvalCraftsman As Boolean = False
                        Dim HasBarProfileExteriorSquareCraftsman As Boolean = False

                        ' Both flags are read from the exterior bar profile answer.
                        If modelValue = "Craftsman" And Not oWindow.Grilleapp Is Nothing Then
                            If CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.Grilleapp.Questions("Bar Profile - Exterior"), True) = "Square (S4S)" Then
                                HasBarProfileExteriorSquareCraftsman = True
                            End If

                            If CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.Grilleapp.Questions("Bar Profile - Exterior"), True) = "Ovolo" Then
                                HasBarProfileExteriorOvalCraftsman = True
                            End If
                        End If

                        ' This runs after the Clad rule above, so a Clad unit of this model with
                        ' that sticking ends with an exterior sash angle of 90, not 38.
                        If modelValue = "Craftsman" And panelStickingtValue = "Mission Sticking (Type C)" Then
                            Settings.ExteriorGrilles.CopingAngleSash = 90
                        End If

                        ' Later assignments win. The square profile check follows the oval one,
                        ' and flush glazed or lift-and-slide overrides all of them.
                        Dim exteriorSingleGlazeFourSides As Single = 0.265625

                        ' Example: this series gives 0.34375, but a square exterior profile on
                        ' that model then replaces it with 0.375.
                        If SeriesName = "Classic Series" Then
                            exteriorSingleGlazeFourSides = 0.34375
                        End If

                        If HasBarProfileExteriorOvalCraftsman Then
                            exteriorSingleGlazeFourSides = 0
                        End If

                        If HasBarProfileExteriorSquareCraftsman Then
                            exteriorSingleGlazeFourSides = 0.375
                        End If

                        If panelStyleValue = "10 (Flush Glazed)" Then
                            exteriorSingleGlazeFourSides = -0.25
                        ElseIf frameStyleValue = "Lift and Slide Door" Then
                            exteriorSingleGlazeFourSides = 0.765625
                        End If

                        ' Baseline exterior offset. The sticking, series and package branches
                        ' below may overwrite it.
                        Settings.ExteriorGrilles.Coping_Offset_4_Sides = exteriorSingleGlazeFourSides
                        ' The exterior baseline stems match the interior ones, bar less 0.46875,
                        ' so the final exterior overhang is 0.234375 unless a branch below changes
                        ' the cross stem.
                        Settings.ExteriorGrilles.Stem_Thickness_X_Intersection = oWindow.Grilleapp.barThickness - 0.5 + 0.03125
                        Settings.ExteriorGrilles.Radius_Stem_Thickness = oWindow.Grilleapp.barThickness - 0.5 + 0.03125
                        Settings.ExteriorGrilles.Stem_Thickness_T_Intersection = oWindow.Grilleapp.barThickness - 0.5 + 0.03125
                        Settings.ExteriorGrilles.Stem_Thickness_X_Intersection_WideCR = sashBarThickness - 0.5 + 0.03125
                        Settings.ExteriorGrilles.Bar_Width_4_Length_Calc = 0.25
                        Settings.ExteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = 0.25
                        Settings.ExteriorGrilles.Glass_Based = True
                        Settings.ExteriorGrilles.barThickness = oWindow.Grilleapp.barThickness
                        Settings.ExteriorGrilles.SplitBarAtWideCheckRail = False
                        Settings.ExteriorGrilles.ParseSettings = ParseSettings.ExtendHorizontalThruVertical

                        If VerticalBarsRunThroughHorizontal Then
                            Settings.ExteriorGrilles.ParseSettings = ParseSettings.ExtendVerticalThruHorizontal
                        End If

                        ' The profile flags are tested first, so they take precedence over the
                        ' series, sticking and exterior S4S branches.
                        If HasBarProfileExteriorOvalCraftsman Then
                            ' These fixed stems ignore the bar size. Example: a bar of 0.875 with
                            ' a 0.21875 cross stem gives a final exterior overhang of 0.328125.
                            Settings.ExteriorGrilles.Bar_Width_4_Length_Calc = 0.4375
                            Settings.ExteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = 0.875
                            Settings.ExteriorGrilles.Radius_Stem_Thickness = 0.875
                            Settings.ExteriorGrilles.Stem_Thickness_T_Intersection = 0.28125
                            Settings.ExteriorGrilles.Stem_Thickness_X_Intersection_WideCR = 0.28125
                            Settings.ExteriorGrilles.Stem_Thickness_X_Intersection = 0.21875
                        ElseIf HasBarProfileExteriorSquareCraftsman Then
                            ' The cross and T stems exceed the bar by 1/32, so the final exterior
                            ' overhang is -0.015625 for any bar size.
                            Settings.ExteriorGrilles.Bar_Width_4_Length_Calc = 0.03125
                            Settings.ExteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = 0.03125
                            Settings.ExteriorGrilles.Radius_Stem_Thickness = 0.03125
                            Settings.ExteriorGrilles.Stem_Thickness_T_Intersection = oWindow.Grilleapp.barThickness + 0.03125
                            Settings.ExteriorGrilles.Stem_Thickness_X_Intersection_WideCR = sashBarThickness
                            Settings.ExteriorGrilles.Stem_Thickness_X_Intersection = oWindow.Grilleapp.barThickness + 0.03125
                        ElseIf CBool(oWindow.SeriesName = "VistaLuxe Collection" Or
                          (sashMaterialValue = "Wood" And panelStickingtValue = "Square Sticking")) Then
                            ' One collection, or a wood sash with square sticking, gets a flat
                            ' 1/128 offset that is not glass based, with a 90 exterior sash angle.
                            Settings.ExteriorGrilles.Glass_Based = False
                            exteriorSingleGlazeFourSides = 0.0078125
                            Settings.ExteriorGrilles.CopingAngleSash = 90
                            Settings.ExteriorGrilles.Coping_Offset_4_Sides = exteriorSingleGlazeFourSides

                            ' Beveled and Ovolo exterior profiles keep the 0.25 allowance and the
                            ' reduced stems of the baseline. Other profiles get a 90 bar angle and
                            ' full-thickness stems, so their final overhang is 0.
                            If Not (barProfileExterior = "Beveled" Or
                        barProfileExterior = "Ovolo") Then

                                Settings.ExteriorGrilles.CopingAngleBar = 90
                                ' A slightly negative bar width paired with full-thickness stems.
                                Settings.ExteriorGrilles.Bar_Width_4_Length_Calc = -0.003
                                Settings.ExteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = oWindow.Grilleapp.barThickness
                                Settings.ExteriorGrilles.Radius_Stem_Thickness = oWindow.Grilleapp.barThickness
                                Settings.ExteriorGrilles.Stem_Thickness_T_Intersection = oWindow.Grilleapp.barThickness
                                Settings.ExteriorGrilles.Stem_Thickness_X_Intersection_WideCR = sashBarThickness
                                Settings.ExteriorGrilles.Stem_Thickness_X_Intersection = oWindow.Grilleapp.barThickness
                            End If
                        ElseIf barProfileExterior = "Square (S4S)" Then
                            ' The same square settings as in the branch above, reached when
                            ' neither model flag nor the collection or wood rule applies. The
                            ' offset and glass basis stay at the baseline.
                            Settings.ExteriorGrilles.CopingAngleBar = 90
                            Settings.ExteriorGrilles.Bar_Width_4_Length_Calc = -0.003
                            Settings.ExteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = oWindow.Grilleapp.barThickness
                            Settings.ExteriorGrilles.Radius_Stem_Thickness = oWindow.Grilleapp.barThickness
                            Settings.ExteriorGrilles.Stem_Thickness_T_Intersection = oWindow.Grilleapp.barThickness
                            Settings.ExteriorGrilles.Stem_Thickness_X_Intersection_WideCR = sashBarThickness
                            Settings.ExteriorGrilles.Stem_Thickness_X_Intersection = oWindow.Grilleapp.barThickness
                        Else
                            ' For this series the package picks identical interior and exterior
                            ' values, overwriting the interior settings made earlier in this
                            ' branch.
                            If oWindow.SeriesName = "Vivante Windows and Doors" Then
                                If oWindow.SeriesName = "Vivante Windows and Doors" Then
                                    ' Stem is the bar less 0.82, about twice the 0.41 overhang.
                                    ' Example: bar 1.25 gives stem 0.43. Interior and exterior get
                                    ' identical values here.
                                    If architecturalDetailPackageValue = "Traditional" Then
                                        exteriorSingleGlazeFourSides = 0.09
                                        Settings.ExteriorGrilles.Coping_Offset_4_Sides = exteriorSingleGlazeFourSides
                                        Settings.ExteriorGrilles.Bar_Width_4_Length_Calc = -0.4101
                                        Settings.ExteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = -0.4101
                                        Settings.ExteriorGrilles.Radius_Stem_Thickness = oWindow.Grilleapp.barThickness - 0.82
                                        Settings.ExteriorGrilles.Stem_Thickness_T_Intersection = oWindow.Grilleapp.barThickness - 0.82
                                        Settings.ExteriorGrilles.Stem_Thickness_X_Intersection_WideCR = sashBarThickness
                                        Settings.ExteriorGrilles.Stem_Thickness_X_Intersection = oWindow.Grilleapp.barThickness - 0.82

                                        singleglassfoursides = 0.09
                                        Settings.InteriorGrilles.Coping_Offset_4_Sides = singleglassfoursides
                                        Settings.InteriorGrilles.Bar_Width_4_Length_Calc = -0.4101
                                        Settings.InteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = -0.4101
                                        Settings.InteriorGrilles.Radius_Stem_Thickness = oWindow.Grilleapp.barThickness - 0.82
                                        Settings.InteriorGrilles.Stem_Thickness_T_Intersection = oWindow.Grilleapp.barThickness - 0.82
                                        Settings.InteriorGrilles.Stem_Thickness_X_Intersection_WideCR = sashBarThickness
                                        Settings.InteriorGrilles.Stem_Thickness_X_Intersection = oWindow.Grilleapp.barThickness - 0.82
                                    ElseIf architecturalDetailPackageValue = "Cosmopolitan" Then
                                        ' Full-thickness stems and zero allowances give a final
                                        ' overhang of 0 on both sides, with a half-inch offset.
                                        exteriorSingleGlazeFourSides = 0.5
                                        Settings.ExteriorGrilles.Coping_Offset_4_Sides = exteriorSingleGlazeFourSides
                                        Settings.ExteriorGrilles.Bar_Width_4_Length_Calc = 0
                                        Settings.ExteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = 0
                                        Settings.ExteriorGrilles.Radius_Stem_Thickness = oWindow.Grilleapp.barThickness
                                        Settings.ExteriorGrilles.Stem_Thickness_T_Intersection = oWindow.Grilleapp.barThickness
                                        Settings.ExteriorGrilles.Stem_Thickness_X_Intersection_WideCR = sashBarThickness
                                        Settings.ExteriorGrilles.Stem_Thickness_X_Intersection = oWindow.Grilleapp.barThickness

                                        singleglassfoursides = 0.5
                                        Settings.InteriorGrilles.Coping_Offset_4_Sides = singleglassfoursides
                                        Settings.InteriorGrilles.Bar_Width_4_Length_Calc = 0
                                        Settings.InteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = 0
                                        Settings.InteriorGrilles.Radius_Stem_Thickness = oWindow.Grilleapp.barThickness
                                        Settings.InteriorGrilles.Stem_Thickness_T_Intersection = oWindow.Grilleapp.barThickness
                                        Settings.InteriorGrilles.Stem_Thickness_X_Intersection_WideCR = sashBarThickness
                                        Settings.InteriorGrilles.Stem_Thickness_X_Intersection = oWindow.Grilleapp.barThickness
                                    Else
                                        exteriorSingleGlazeFourSides = 0
                                    End If
                                End If
                            End If
                        End If
                        ' Applied after every exterior branch, so it trims whichever offset was
                        ' chosen. Example: the 0.265625 baseline becomes 0.203125.
                        If Exception21Profile Then
                            Settings.ExteriorGrilles.Coping_Offset_4_Sides = Settings.ExteriorGrilles.Coping_Offset_4_Sides - 0.0625
                        End If
                    End If

                ' Fixed half-inch sizes that ignore the chosen bar thickness. The overhang at the
                ' end still uses the chosen thickness. Example: 0.875 gives (0.875 - 0.5) / 2 =
                ' 0.1875.
                Case 20
                    Settings.InteriorGrilles.HasGrilles = True
                    Settings.InternalGrilles.HasGrilles = False
                    Settings.ExteriorGrilles.HasGrilles = False
                    Settings.InteriorGrilles.Bar_Width_4_Length_Calc = 0.5
                    Settings.InteriorGrilles.Bar_Width_4_Length_Calc_at_T_Intersection = 0.5
                    Settings.InteriorGrilles.Coping_Offset_4_Sides = 0.125
                    Settings.InteriorGrilles.Glass_Based = True
                    Settings.InteriorGrilles.Radius_Stem_Thickness = 0.5
                    Settings.InteriorGrilles.BarThickness = 0.5
                    Settings.InteriorGrilles.SplitBarAtWideCheckRail = False
                    Settings.InteriorGrilles.Stem_Thickness_T_Intersection = 0.5
                    Settings.InteriorGrilles.Stem_Thickness_X_Intersection = 0.5
                    Settings.InteriorGrilles.Stem_Thickness_X_Intersection_WideCR = 0.5
                    Settings.InteriorGrilles.ParseSettings = ParseSettings.ParseNoBars
                    Settings.InteriorGrilles.ParseSettings = ParseSettings.ParseBothHorzAndVertBars

            End Select

        End If

        ' Runs for every BOM type and every GAI value, including those that set no stem above, in
        ' which case it reads whatever stem the caller's Settings already held. The result is the
        ' overhang of the bar past its stem on each side. Example: a 0.875 bar with a 0.421875
        ' stem gives (0.875 - 0.421875) / 2 = 0.2265625.
        Settings.InteriorGrilles.BarEdgeToStemOffsetForLength = (oWindow.Grilleapp.barThickness - Settings.InteriorGrilles.Stem_Thickness_X_Intersection) / 2
        ' Example: the first vinyl series' exterior stem of bar less 0.594 gives 0.297 for any
        ' bar, and a full-thickness stem gives 0.
        Settings.ExteriorGrilles.BarEdgeToStemOffsetForLength = (oWindow.Grilleapp.barThickness - Settings.ExteriorGrilles.Stem_Thickness_X_Intersection) / 2

    End Sub

End Class
