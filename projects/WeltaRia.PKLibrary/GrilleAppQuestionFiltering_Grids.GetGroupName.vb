' Works out a grille group code (such as GT1 to GT17, N-A, NONE or PDL) for a window unit from its
' configuration answers. GetGroupName reads the unit's questions through
' GetQuestionCurrentBackEndValue and a set of CC_ product checks, then scans its sub-units for
' laminated glass. That scan, with the performance answer and the vinyl check, picks one of two
' ElseIf chains that set a first code. Three remap blocks then rewrite that code in a fixed order.
' All working values are locals read from the passed window and its sub-units.
Imports WeltaRia.PKLibrary.SSOAPI3P.Interop.OAPI
Imports WeltaRia.CommonLibrary
Imports WeltaRia.Interface
Imports WeltaRia.PKLibrary.CPQ2MES.Interop.UAPI
Imports WeltaRia.PKLibrary.CPQ202ERP.Interop.OAPI
Imports WeltaRia.PKLibrary.CPQ401ERP.Interop.OAPI
Imports WeltaRia.PKLibrary.Classes

Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits VSAPKLibrary

#Region "Vista"

#Region "Grids Logic"

    ''' <summary>
    ''' Returns the grille group code for the unit. Inside each ElseIf chain the first match wins,
    ''' so moving a branch changes results. The remaps after the chains then rewrite that result in
    ''' order: Traditional laminated exception, then glazing method, then the no-glass override.
    ''' </summary>
    Private Function GetGroupName(ByVal SourceWindow As AWindow) As String
        Dim GroupName As String = ""
        Dim ProductType As String = SourceWindow.ProductType.ToString
        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim GlassOption As String = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass", True)
        Dim GlassPreserve As String = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Preserve / Neat+ Coating", True)
        Dim GlazingMethod As String = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glazing Bead", True)
        Dim Glass1_Thickness As String = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Thickness", True)
        Dim Glass1_LooseortoBeInstalled As String = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Ship Glass Loose", True)
        Dim Glass1_FractionalThickness As String = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Fractional Glass Thickness", True)
        Dim FrameType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Type", True)
        Dim BEModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        ' Tested later with Contains, so any performance answer that includes Impact Missile or
        ' Hurricane Zone counts toward the second chain.
        Dim PerformanceType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)
        Dim SashStyle As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)
        Dim SashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        ' IsMajestaV1 holds the result of CC_IsVivante. Together with IsVistaLuxeAL, it sends a
        ' unit straight to GT17 at the top of the first chain.
        Dim IsMajestaV1 As Boolean = CC_IsVivante(SourceWindow)
        Dim IsVistaLuxeAL As Boolean = CC_IsVistaLuxeAL(SourceWindow)
        Dim IsVinyl As Boolean = CC_IsVinyl(SourceWindow)
        Dim IsLatitude As Boolean = CC_IsLatitude(SourceWindow)
        Dim IsWindquest As Boolean = CC_IsWindquest(SourceWindow)
        Dim IsLiftandSlide As Boolean = CC_IsLiftandSlide(SourceWindow)
        Dim IsMultiSlide As Boolean = CC_IsMultiSlide(SourceWindow)
        Dim IsDirectSet As Boolean = CC_IsDirectSet(SourceWindow)
        Dim IsVLDirectSet As Boolean = CC_IsVistaLuxeDirectSet(SourceWindow)
        Dim IsCasement As Boolean = CC_IsCasement(SourceWindow)
        Dim IsCasementBow As Boolean = CC_IsCasementBow(SourceWindow)
        Dim IsCasementBay As Boolean = CC_IsCasementBay(SourceWindow)
        Dim IsFrenchCasement As Boolean = CC_IsFrenchCasement(SourceWindow)
        Dim IsAwning As Boolean = CC_IsAwning(SourceWindow)
        Dim IsCasementAwningPicture As Boolean = CC_IsCasementAwningPicture(SourceWindow)
        Dim IsCasementAwningTransom As Boolean = CC_IsCasementAwningTransom(SourceWindow)
        Dim IsDoubleSingleHungTransom As Boolean = CC_IsDoubleSingleHungTransom(SourceWindow)
        Dim IsPocketWindow As Boolean = CC_IsPocketWindow(SourceWindow)
        Dim IsSingleHung As Boolean = CC_IsSingleHung(SourceWindow)
        Dim IsSingleHungTransom As Boolean = CC_IsSingleHungTransom(SourceWindow)
        Dim IsSingleHungStudio As Boolean = CC_IsSingleHungStudio(SourceWindow)
        Dim IsSingleSlider As Boolean = CC_IsSingleSlider(SourceWindow)
        Dim IsPictureSlider As Boolean = CC_IsPictureSlider(SourceWindow)
        Dim IsInteriorBifoldDoor As Boolean = CC_IsInteriorBifoldDoor(SourceWindow)
        Dim IsInteriorSwingingDoor As Boolean = CC_IsInteriorSwingingDoor(SourceWindow)
        Dim IsInteriorByPassDoor As Boolean = CC_IsInteriorByPassDoor(SourceWindow)
        Dim IsInteriorPocketDoor As Boolean = CC_IsInteriorPocketDoor(SourceWindow)
        Dim IsMajestaProduct As Boolean = CC_IsMajestaProduct(SourceWindow)
        Dim IsTripleGlazed As Boolean = CC_IsTripleGlazed(SourceWindow)
        Dim IsOldFoundation As Boolean = CC_IsOldFoundation(SourceWindow)
        Dim IsTiltTurn As Boolean = CC_IsTiltTurn(SourceWindow)
        Dim IsCustomUnit As Boolean = CC_IsCustomUnit(SourceWindow)
        Dim IsOtherShape As Boolean = CC_IsOtherShape(SourceWindow)
        Dim IsStandAloneComponentPartsGlass As Boolean = CC_IsStandAloneComponentPartsGlass(SourceWindow)
        Dim Is4500 As Boolean = CC_Is4500(SourceWindow)
        Dim IsAnyForgent As Boolean = CC_IsAnyForgent(SourceWindow)
        Dim IsInternal As Boolean = CC_IsInternal(SourceWindow)
        Dim IsUserOnDevServer As Boolean = CC_IsUserOnDevServer(SourceWindow)

        Dim IsSwingingDoorTransom As Boolean = CC_IsSwingingDoorTransom(SourceWindow)
        Dim IsSlidingDoorTransom As Boolean = CC_IsSlidingDoorTransom(SourceWindow)
        Dim IsSlidingDoor As Boolean = CC_IsSlidingDoor(SourceWindow)


        ' Starts at the Boolean default False. Only the Traditional exception block sets it.
        Dim IsLaminated As Boolean
        Dim Glass1_Exist As Boolean = False
        Dim Glass1_LooseTobeInstalled As Boolean


        Dim GlassTypeLami As String
        Dim SubUnit_ As Window
        ' Glass1_Exist becomes True if any direct sub-unit, or any unit returned by FindSubUnits
        ' for Glass, has a glass type containing Lami. The match is case-sensitive and one hit is
        ' enough.
        If SourceWindow.SubUnits.Count <> 0 Then
            For Each SubUnit_ In SourceWindow.SubUnits
                GlassTypeLami = GetQuestionCurrentBackEndValue(SubUnit_, "Glass", "Glass Type", True)

                If GlassTypeLami.Contains("Lami") Then
                    Glass1_Exist = True
                End If
            Next
        End If


        Dim Glasses As New WindowList
        ' If a glass window is reached both here and through SubUnits, it is tested twice. This
        ' does no harm, because a match only ever sets the flag to True.
        For Each Glass_ As Window In FindSubUnits(SourceWindow, "Glass")
            Glasses.Add(Glass_)
            GlassTypeLami = GetQuestionCurrentBackEndValue(Glass_, "Glass", "Glass Type", True)
            If GlassTypeLami.Contains("Lami") Then
                Glass1_Exist = True
            End If
        Next
        ' The ElseIf below is the exact negation of this test, so one of the two chains always
        ' runs. Both chains end in Else, so GroupName is never left empty. Vinyl units, and
        ' non-vinyl units without impact, hurricane or laminated glass, take this chain.
        If Not (Not IsVinyl And (PerformanceType.Contains("Impact Missile") Or PerformanceType.Contains("Hurricane Zone") Or Glass1_Exist)) Then
            ' Checked first, so these families get GT17 regardless of glass, series or
            ' performance.
            If IsMajestaV1 Or IsVistaLuxeAL Then
                GroupName = "GT17"
            ElseIf IsAnyForgent = True Then
                GroupName = "GT3"
            ElseIf GlassOption = "" And Not IsDirectSet Then
                GroupName = "N-A"
            ElseIf SashMaterial = "Fiberglass" Or (IsTiltTurn And SourceWindow.SeriesName = "Ultra Series") Then
                GroupName = "GT7"
            ElseIf GlassPreserve.Contains("Glass Preserve") And SourceWindow.SeriesName = "Heritage Series" And IsDirectSet Then
                GroupName = "GT7"
            ElseIf SourceWindow.SeriesName = "Heritage Series" And IsDirectSet Then
                GroupName = "GT1"
            ElseIf IsVLDirectSet Then
                GroupName = "GT3"
            ElseIf Not IsVinyl And Not (BEModel = "Viewport" Or IsDirectSet Or BEModel = "Craftsman" Or IsMajestaProduct) And Not GlassOption = "Single Glazed" And Not GlassPreserve.Contains("Glass Preserve") And Not (SourceWindow.SeriesName = "Ultra Series" And (IsCasement Or IsAwning Or IsCasementAwningPicture Or IsCasementAwningTransom Or IsFrenchCasement Or IsCasementBay Or IsCasementBow)) And Not IsInteriorBifoldDoor And Not IsInteriorSwingingDoor And Not IsInteriorByPassDoor And Not IsInteriorPocketDoor And Not IsLiftandSlide And Not IsMultiSlide And Not IsPocketWindow And Not (Glass1_Thickness = "Triple Glazed" And BEModel.Contains("Sterling")) And Not IsCustomUnit And Not IsOtherShape And Not IsStandAloneComponentPartsGlass Then
                GroupName = "GT1"
            ElseIf (GlassOption <> "Single Glazed" And (IsLiftandSlide Or IsMultiSlide)) Or ((IsCustomUnit Or IsOtherShape Or IsStandAloneComponentPartsGlass) And (GlassOption <> "Single Glazed") And Not ((IsCustomUnit Or IsOtherShape Or IsStandAloneComponentPartsGlass) And IsTripleGlazed And Glass1_FractionalThickness = "7/8""")) Then
                GroupName = "GT3"
            ElseIf (IsCustomUnit Or IsOtherShape Or IsStandAloneComponentPartsGlass) And GlassOption = "Single Glazed" Then
                GroupName = "NONE"
            ElseIf Glass1_Thickness = "Triple Glazed" And Not (BEModel.Contains("Sterling") Or IsLatitude Or BEModel.Contains("EP Crank Out") Or BEModel.Contains("XL Crank Out")) And Not ((IsCustomUnit Or IsOtherShape Or IsStandAloneComponentPartsGlass) And IsTripleGlazed And Glass1_FractionalThickness = "7/8""") And Not Is4500 Then
                GroupName = "GT3"
            ElseIf IsMajestaProduct = True Then
                GroupName = "GT12"
            ElseIf SourceWindow.SeriesName = "Ultra Series" And BEModel = "#916" Then
                GroupName = "GT17"
            ElseIf Not IsVinyl And (Not (BEModel = "Viewport" Or (IsDirectSet And Not FrameType.Contains("OGEE") And Not FrameType.Contains("Beveled")) Or BEModel = "Craftsman") Or FrameType.Contains("OGEE") Or FrameType.Contains("Beveled")) And Not GlassOption = "Single Glazed" And (GlassPreserve.Contains("Glass Preserve") Or (SourceWindow.SeriesName = "Ultra Series" And (IsCasement Or IsAwning Or IsCasementAwningPicture Or IsCasementAwningTransom Or IsCasementBay Or IsCasementBow Or IsSwingingDoorTransom Or IsSlidingDoorTransom))) And Not IsInteriorBifoldDoor And Not IsInteriorSwingingDoor And Not IsInteriorByPassDoor And Not IsInteriorPocketDoor Or (IsPocketWindow And Not GlassOption = "Single Glazed") Then
                GroupName = "GT7"
            ElseIf SourceWindow.SeriesName = "Ultra Series" And IsFrenchCasement Then
                GroupName = "GT7"
            ElseIf Not IsVinyl And (Not (BEModel = "Viewport" Or (IsDirectSet And Not FrameType.Contains("OGEE") And Not FrameType.Contains("Beveled")) Or BEModel = "Craftsman") Or FrameType.Contains("OGEE") Or FrameType.Contains("Beveled")) And GlassOption = "Single Glazed" And Not GlassPreserve.Contains("Glass Preserve") And Not (SourceWindow.SeriesName = "Ultra Series" And (IsCasement Or IsAwning Or IsCasementAwningPicture Or IsCasementAwningTransom)) And Not IsInteriorBifoldDoor And Not IsInteriorSwingingDoor And Not IsInteriorByPassDoor And Not IsInteriorPocketDoor And Not IsLiftandSlide And Not IsMultiSlide And Not IsPocketWindow Or ((Glass1_Thickness = "Triple Glazed" And BEModel.Contains("Sterling") And Not SourceWindow.SeriesName = "Ultra Series")) Then
                GroupName = "GT2"
            ElseIf Not IsVinyl And (Not (BEModel = "Viewport" Or (IsDirectSet And Not FrameType.Contains("OGEE") And Not FrameType.Contains("Beveled")) Or BEModel = "Craftsman") Or FrameType.Contains("OGEE") Or FrameType.Contains("Beveled")) And GlassOption = "Single Glazed" And (GlassPreserve.Contains("Glass Preserve") Or (SourceWindow.SeriesName = "Ultra Series" And (IsCasement Or IsAwning Or IsCasementAwningPicture Or IsCasementAwningTransom))) And Not IsInteriorBifoldDoor And Not IsInteriorSwingingDoor And Not IsInteriorByPassDoor And Not IsInteriorPocketDoor And Not IsLiftandSlide And Not IsMultiSlide Or IsPocketWindow Or (Glass1_Thickness = "Triple Glazed" And BEModel.Contains("Sterling") And SourceWindow.SeriesName = "Ultra Series") Then
                GroupName = "GT8"
            ElseIf ((BEModel = "Viewport") Or (IsDirectSet And (SourceWindow.SeriesName <> "Heritage Series"))) And GlassOption = "Single Glazed" Then
                GroupName = "GT5"
            ElseIf IsDirectSet And GlassOption = "Single Glazed" Then
                GroupName = "GT16"
            ElseIf IsVinyl And (SourceWindow.SeriesName = "Latitude Series" And Not (IsOldFoundation Or IsTripleGlazed)) Or ((IsLiftandSlide Or IsMultiSlide) And Not GlassOption = "Single Glazed") Or SourceWindow.SeriesName = "Windquest Series" Then
                GroupName = "GT3"
            ElseIf IsVinyl And Not (IsLatitude And IsTripleGlazed) And Not IsOldFoundation And Not Is4500 And Not IsAnyForgent Then
                GroupName = "GT10"
            ElseIf IsVinyl And (IsLatitude And IsTripleGlazed And (IsSingleHung Or IsSingleHungStudio Or IsSingleHungTransom Or IsSingleSlider Or IsPictureSlider) Or GlassOption = "Single Glazed") Then
                GroupName = "NONE"
            ElseIf IsVinyl And ((IsLatitude Or (IsWindquest And Not IsSlidingDoor)) And IsTripleGlazed) Then
                GroupName = "GT11"

            ElseIf BEModel = "Craftsman" Or FrameType.Contains("OGEE") Then
                GroupName = "GT7"
            ElseIf Not SourceWindow.SeriesName = "Heritage Series" AndAlso Not (IsLiftandSlide) AndAlso Not (IsMultiSlide) AndAlso Not (IsLatitude AndAlso IsTripleGlazed) AndAlso Not ((IsCustomUnit OrElse IsOtherShape OrElse IsStandAloneComponentPartsGlass) AndAlso IsTripleGlazed AndAlso Glass1_FractionalThickness = "7/8""") AndAlso Not (Is4500) Then
                GroupName = "GT4"
            ElseIf Not IsInteriorBifoldDoor AndAlso Not IsInteriorSwingingDoor AndAlso Not IsInteriorByPassDoor AndAlso Not IsInteriorPocketDoor AndAlso Not IsLiftandSlide AndAlso Not IsMultiSlide AndAlso Not (IsLatitude AndAlso IsTripleGlazed) AndAlso Not ((IsCustomUnit OrElse IsOtherShape OrElse IsStandAloneComponentPartsGlass) AndAlso IsTripleGlazed AndAlso Glass1_FractionalThickness = "7/8""") AndAlso Not (Is4500) Then
                ' A unit that failed the GT4 test only because it is Heritage Series lands here,
                ' unless it is one of the interior door types.
                GroupName = "GT9"
            ElseIf IsLiftandSlide Or IsMultiSlide Or ((IsCustomUnit OrElse IsOtherShape OrElse IsStandAloneComponentPartsGlass) AndAlso IsTripleGlazed AndAlso Glass1_FractionalThickness = "7/8""") Then
                ' Lift-and-slide, multi-slide and the 7/8" triple-glazed custom group end with
                ' GT11.
                GroupName = "GT11"
            ElseIf Is4500 Then
                ' 4500 units get GT3 by default. If any sub-unit answers Yes to Ship Glass Loose
                ' and the user is not internal, the result becomes GT10. Glass1_LooseTobeInstalled
                ' starts False because it is never assigned before this point.
                GroupName = "GT3"

                If SourceWindow.SubUnits.Count <> 0 Then
                    Dim SubWindow As Window
                    For Each SubWindow In SourceWindow.SubUnits
                        ' Reuses the variable read for the whole unit at the top, overwriting it
                        ' with each sub-unit's answer. Only the Boolean below carries the result
                        ' out of the loop.
                        Glass1_LooseortoBeInstalled = GetQuestionCurrentBackEndValue(SubWindow, "Glass", "Ship Glass Loose", True)
                        If Glass1_LooseortoBeInstalled = "Yes" Then
                            Glass1_LooseTobeInstalled = True
                        End If
                    Next
                End If
                If Glass1_LooseTobeInstalled = True And IsInternal = False Then
                    GroupName = "GT10"
                End If
            ElseIf SashStyle = "5 Lite" Or SashStyle = "6 Lite" Or SashStyle = "9 Lite Prairie" Or SashStyle = "10 Lite" Or SashStyle = "12 Lite" Or SashStyle = "15 Lite" Or SashStyle = "18 Lite" Or SashStyle = "12L1TH" Or SashStyle = "15L1TH" Then
                GroupName = "N-A"
            Else
                GroupName = "N-A"
            End If
        ElseIf Not IsVinyl And (PerformanceType.Contains("Impact Missile") Or PerformanceType.Contains("Hurricane Zone") Or Glass1_Exist) Then
            ' Impact, hurricane or laminated units get GT8 unless they are lift-and-slide,
            ' multi-slide, or direct set without an OGEE or Beveled frame.
            If Not IsLiftandSlide And Not IsMultiSlide And Not (IsDirectSet And Not (FrameType.Contains("OGEE") Or FrameType.Contains("Beveled"))) Then
                GroupName = "GT8"
            ElseIf IsDirectSet And Not (FrameType.Contains("OGEE") Or FrameType.Contains("Beveled")) Then
                ' Direct-set units with neither frame get GT5 even when they are also
                ' lift-and-slide or multi-slide, because this test comes before the slide
                ' branches.
                GroupName = "GT5"
            ElseIf (IsLiftandSlide Or IsMultiSlide) And Glass1_Exist Then
                ' PDL is only reachable by lift-and-slide or multi-slide units that have laminated
                ' glass.
                GroupName = "PDL"
            ElseIf Not GlassOption = "Single Glazed" Then
                ' What is left are lift-and-slide or multi-slide units without laminated glass,
                ' which came here through impact or hurricane performance. They get GT3 unless
                ' single glazed, which gives GT11. Example: a multi-slide unit with Hurricane Zone
                ' performance and double glazing gets GT3.
                GroupName = "GT3"
            Else
                GroupName = "GT11"
            End If

        End If


        'Exception
        If BEModel = "Traditional" And (ProductType = "DoubleSlider" Or ProductType = "TripleSlider" Or ProductType = "SingleHung" Or ProductType = "DoubleHung") Then

            ' Only direct sub-units are checked here, not windows returned by FindSubUnits.
            If (SourceWindow.SubUnits.Count <> 0) Then
                Dim SubWindow As Window
                For Each SubWindow In SourceWindow.SubUnits
                    GlassTypeLami = GetQuestionCurrentBackEndValue(SubWindow, "Glass", "Glass Type", True)
                    ' An exact comparison, so other glass types containing Lami, which set
                    ' Glass1_Exist, do not trigger the exception.
                    If GlassTypeLami = "1/4"" Laminated" Then
                        IsLaminated = True
                    End If
                Next
            End If
            If IsLaminated Then
                ' Only GT7 and GT1 change. This runs before the glazing remaps, so they see the
                ' new code: a Glass Only unit can go GT1 to GT2 to GT13.
                Select Case GroupName
                    Case "GT7"
                        GroupName = "GT8"
                    Case "GT1"
                        GroupName = "GT2"
                End Select
            End If
        End If

        ' The Glass Only remap is skipped for S4S. The S4S remap below applies whatever the unit
        ' type.
        If UnitType = "Glass Only" And Not GlazingMethod = "Square (S4S)" Then
            ' Each Select Case maps a code at most once. GT1 becomes GT12 here and stays GT12,
            ' because the S4S table sits in the ElseIf and does not also run. Codes not listed,
            ' such as GT3, GT10, GT11, N-A, NONE and PDL, pass through unchanged.
            Select Case GroupName
                Case "GT1"
                    GroupName = "GT12"
                Case "GT2"
                    GroupName = "GT13"
                Case "GT4"
                    GroupName = "GT10"
                Case "GT5"
                    GroupName = "GT6"
                Case "GT7"
                    GroupName = "GT3"
                Case "GT8"
                    GroupName = "GT11"
                Case "GT9"
                    GroupName = "GT14"
            End Select
        ElseIf GlazingMethod = "Square (S4S)" Then
            ' S4S also maps GT12 to GT3. Majesta units assigned GT12 in the first chain are
            ' affected too, not only Glass Only results.
            Select Case GroupName
                Case "GT1"
                    GroupName = "GT3"
                Case "GT12"
                    GroupName = "GT3"
                Case "GT13"
                    GroupName = "GT11"
                Case "GT14"
                    GroupName = "GT10"
                Case "GT2"
                    GroupName = "GT11"
                Case "GT4"
                    GroupName = "GT10"
                Case "GT5"
                    GroupName = "GT6"
                Case "GT7"
                    GroupName = "GT3"
                Case "GT8"
                    GroupName = "GT11"
                Case "GT9"
                    GroupName = "GT10"
            End Select
        End If

        ' Runs last and overrides every earlier result. With no glass, GT1, GT2, GT9, GT12, GT13
        ' and GT14 become GT15, and every other code becomes N-A. This includes an empty
        ' GlassOption on a direct-set unit, which skipped the N-A branch above.
        If GlassOption = "No Glass - Open for Insulated" Or GlassOption = "No Glass - Open for Single Glazed" Or GlassOption = "No Glass - Open for Triple Glazed" Or GlassOption = "No Glass" Or GlassOption = "" Then
            ' Example: a Glass Only unit answering No Glass whose chain gave GT1 is remapped to
            ' GT12 above and then to GT15 here. One that got GT7 becomes GT3 above and then N-A
            ' here.
            Select Case GroupName
                Case "GT1", "GT2", "GT9", "GT12", "GT13", "GT14"
                    GroupName = "GT15"
                Case Else
                    GroupName = "N-A"
            End Select
        End If

        ' Assigning to the function name sets the return value.
        GetGroupName = GroupName
    End Function

#End Region


#End Region

End Class
