' Controls which answers are shown for a grille's bar size, second bar size and internal spacer
' questions. Each filter reads the current grille type from GetGrilleAppBackEndValue, plus answers
' and product flags from the owning window, and reduces them to one key string. When a key is
' chosen, the filter hides every answer and then shows only those for which PK_LookupAttribute
' returns "True" under that key. Later rules can override the result. Each filter ends by calling
' ValidateInternalAnswers and ValidateCurrentQuestion, so both run after every visibility change.
Imports WeltaRia.VSAPKLibrary

Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits VSAPKLibrary

#Region " Filtering Rules "

    ''' <summary>
    ''' Chooses a lookup key from the grille type ("Wood Removable", "Grids In Airspace",
    ''' "Performance Divided Lites" or "True Divided Lites") and the product flags, then uses table
    ''' "173" to decide which Bar Size answers are visible. For Performance Divided Lites it can
    ''' also fill the Second Bar Size question. Any other grille type leaves return_string empty, so
    ''' the lookup is skipped and only the later Custom, help-image, AnsweredBy and validation steps
    ''' run.
    ''' </summary>
    Private Sub FilterBarSize(ByVal SourceGA As AGrilleApp)
        ' Both questions are fetched by display name. Only Bar Size is checked for Nothing below;
        ' Second Bar Size is used later only in the Performance Divided Lites path and the final
        ' validation calls.
        Dim q_BarSize As Question = SourceGA.Questions("Bar Size")
        Dim q_SecondBarSize As Question = SourceGA.Questions("Second Bar Size")
        Dim return_string As String
        ' VisibleAnswers feeds the Bar Size validation at the end. The two Interior lists feed the
        ' Second Bar Size validation. Only the Craftsman branches and the flat-bar rule add to
        ' them.
        Dim VisibleAnswers As New System.Collections.Generic.List(Of String)
        Dim VisibleAnswersInterior As New System.Collections.Generic.List(Of String)
        Dim VisibleAnswersInteriorColor As New System.Collections.Generic.List(Of String)
        Dim UnitType As String
        Dim GlassThickness As String
        Dim Unit As String
        Dim SashMaterial As String
        Dim is4500 As Boolean
        Dim isUltra As Boolean
        Dim isForgent As Boolean
        Dim isVistaLuxe As Boolean
        Dim IsCompleteUnit As Boolean
        Dim isInternal As Boolean
        Dim isVinyl As Boolean
        Dim isWindquest As Boolean
        Dim isFSCExteriorDoor As Boolean
        Dim isFSCSwingingDoorTransom As Boolean
        Dim isFSCSlidingDoor As Boolean
        Dim isFSCSlidingDoorTransom As Boolean
        Dim isVistaLuxeAL As Boolean
        Dim isVivante As Boolean
        Dim isSlidingDoor As Boolean
        Dim isTripleGlazed As Boolean
        Dim isSlidingDoorTransom As Boolean
        Dim isUserOnDevServer As Boolean
        Dim IsInteriorBarProfile As String

        'Exit the function if this question is not visible
        If q_BarSize Is Nothing Then
            Exit Sub
        End If

        'Initialize variables and variable values
        return_string = ""

        ' These are back-end values of other questions on the window, read by group and question
        ' name. UnitType is compared as text against values such as "Traditional" and "Craftsman",
        ' and Unit is compared only against "2 1/4"".
        UnitType = GetQuestionCurrentBackEndValue(SourceGA.window, "Unit", "Model")
        GlassThickness = GetQuestionCurrentBackEndValue(SourceGA.window, "Glass", "Glass")
        Unit = GetQuestionCurrentBackEndValue(SourceGA.window, "Unit", "Panel Thickness")
        SashMaterial = GetQuestionCurrentBackEndValue(SourceGA.window, "Unit", "Sash Material")
        ' Every flag is computed once up front, so the branches below only test booleans and never
        ' call back into the window.
        isVinyl = CC_IsVinyl(SourceGA.window)
        isWindquest = CC_IsWindquest(SourceGA.window)
        is4500 = CC_Is4500(SourceGA.window)
        isUltra = CC_IsUltra(SourceGA.window)
        isForgent = CC_IsForgent(SourceGA.window)
        isVistaLuxe = CC_IsVistaLuxe(SourceGA.window)
        isVistaLuxeAL = CC_IsVistaLuxeAL(SourceGA.window)
        isVivante = CC_IsVivante(SourceGA.window)
        isInternal = CC_IsInternal(SourceGA.window)
        isSlidingDoor = CC_IsSlidingDoor(SourceGA.window)
        isTripleGlazed = CC_IsTripleGlazed(SourceGA.window)
        isFSCExteriorDoor = CC_IsFSCExteriorDoor(SourceGA.window)
        isFSCSwingingDoorTransom = CC_IsFSCSwingingDoorTransom(SourceGA.window)
        isFSCSlidingDoor = CC_IsFSCSlidingDoor(SourceGA.window)
        isFSCSlidingDoorTransom = CC_IsFSCSlidingDoorTransom(SourceGA.window)
        isUserOnDevServer = CC_IsUserOnDevServer(SourceGA.window)
        isSlidingDoorTransom = CC_IsSlidingDoorTransom(SourceGA.window)
        IsCompleteUnit = CC_IsCompleteUnit(SourceGA.window)

        'Filter the question
        If GetGrilleAppBackEndValue(SourceGA) = "Wood Removable" Then

            'Changed per SIR 40035
            return_string = "ALL053"

        ElseIf GetGrilleAppBackEndValue(SourceGA) = "Grids In Airspace" Then
            'SIR 25100 new rule
            If UnitType <> "Traditional" And isVinyl = False And isFSCExteriorDoor = False And isFSCSwingingDoorTransom = False And isFSCSlidingDoor = False And isFSCSlidingDoorTransom = False Then
                ' The branches are tested in order, so a unit matching several conditions gets the
                ' first key. For example, a vinyl unit that is not flagged by isForgent or by any
                ' FSC flag falls through to ALL051.
                return_string = "ALL050" 'allow all gia bar sizes as visible
            ElseIf isVinyl = False And isFSCExteriorDoor = False And isFSCSwingingDoorTransom = False And isFSCSlidingDoor = False And isFSCSlidingDoorTransom = False Then
                return_string = "ALL057"
            ElseIf isForgent Or isFSCExteriorDoor Or isFSCSwingingDoorTransom Or isFSCSlidingDoor Or isFSCSlidingDoorTransom Then
                return_string = "ALL070"
            Else
                return_string = "ALL051"
            End If

            '12/18/2018 : SIR 39139
            If isVistaLuxe Then
                ' This second chain overwrites whatever the first chain chose. For example, a
                ' vinyl unit flagged by isWindquest and isTripleGlazed first gets ALL051, then
                ' ALL060 here. A unit matching none of these three conditions keeps its first key.
                return_string = "ALL060"
            ElseIf isWindquest And isTripleGlazed Then
                return_string = "ALL060"
            ElseIf (isForgent And isTripleGlazed) Then
                return_string = "ALL073"
            End If

        ElseIf (GetGrilleAppBackEndValue(SourceGA) = "Performance Divided Lites") Then
            If isVistaLuxeAL Then
                ' Order matters: isVistaLuxeAL, then isUltra with any FSC flag, then a
                ' "Fiberglass" sash all win before UnitType is even looked at. The final Else is
                ' reached only when UnitType is "Craftsman" and isWindquest is false.
                return_string = "1316"
            ElseIf isUltra And (isFSCExteriorDoor Or isFSCSwingingDoorTransom Or isFSCSlidingDoor Or isFSCSlidingDoorTransom) Then
                'Changed per SIR 40035
                return_string = "ALL053"
            ElseIf SashMaterial = "Fiberglass" Then
                If CC_KDoorMilenixGlassPDL(SourceGA.window) Then
                    return_string = "ALL061"
                Else
                    return_string = "ALL058"
                End If
            ElseIf (UnitType <> "Craftsman" And Not isWindquest) Then
                ' isVivante is tested first, and the three following conditions cover every
                ' combination of isVinyl and isVistaLuxe. So this branch always sets a key.
                If (isVivante) Then
                    return_string = "ALL064"
                ElseIf ((Not isVinyl And Not isVistaLuxe)) Then
                    'Return ALL058 for all products that are not craftsmen woodgrains that have different rules
                    'For the circumstances below, this will return the void value
                    'For the remaining products not included below, this will make sure that grids all show as visible.
                    return_string = "ALL058"
                ElseIf isVinyl Then
                    ' The isForgent tests come before the is4500 tests, so a unit flagged by both
                    ' gets ALL072 or ALL071 from the isForgent rules. A vinyl unit with neither
                    ' flag gets ALL052 immediately.
                    If Not is4500 And Not isForgent Then 'Changed to ALL052 per SIR 36057
                        return_string = "ALL052"
                    ElseIf isForgent And UnitType.Contains("Glastra/Wood") Then
                        return_string = "ALL072"
                    ElseIf isForgent Then
                        return_string = "ALL071"
                    ElseIf is4500 And (isFSCSlidingDoor Or isFSCSlidingDoorTransom) Then
                        return_string = "ALL072"
                    ElseIf is4500 And (isSlidingDoor Or isSlidingDoorTransom) Then
                        return_string = "ALL071"
                    ElseIf isInternal Then
                        'Return ALL062 if the product is Internal
                        return_string = "ALL062"
                    Else
                        'Need to return something to the filtering to invoke it
                        return_string = "138"
                    End If
                ElseIf isVistaLuxe Then
                    'Changed per SIR 36057
                    'Also changed per SIR 40035
                    return_string = "ALL058"
                End If
            ElseIf isWindquest Then
                'Windquest has a property to exclude low profile bars.  The CC below will answer whether to show low profile
                'or all bars.  This is called primarily from the OneClick geometry, to use the backend values as a test
                'because making a geometry call there is challenging.
                IsInteriorBarProfile = GetQuestionCurrentBackEndValue(SourceGA.Questions("Interior Bar Profile"))

                ' The Interior Bar Profile answer is read directly from this grille's own
                ' questions rather than from the window.
                If IsInteriorBarProfile = "Low Profile" Then
                    return_string = "ALL053"
                Else :
                    return_string = "ALL055"
                End If

            Else
                'Windquest test cases pass without any gia filter necessary for this workstream.
                'Return the manual bar size list needed for a web service that was not written yet.
                return_string = "ALL058"
                ' These names are added alongside the ALL058 key and go only to
                ' ValidateInternalAnswers at the end. The table lookup still decides which Bar
                ' Size answers are visible.
                VisibleAnswers.Add("5/8""")
                VisibleAnswers.Add("7/8""")
                VisibleAnswers.Add("1 3/8""")
                VisibleAnswers.Add("1 3/4""")
                VisibleAnswers.Add("2 1/4""")
                VisibleAnswers.Add("4 1/2""")
                VisibleAnswers.Add("Custom") 'When adding the custom answer, it is done to avoid trapping as a radio button
            End If
        ElseIf (GetGrilleAppBackEndValue(SourceGA) = "True Divided Lites") Then
            'Changed per SIR 40359
            If (Not (GlassThickness = "Single Glazed" Or GlassThickness = "No Glass - Open for Single Glazed") Or _
                (CC_IsExteriorDoor(SourceGA.window) Or CC_IsSwingingDoorTransom(SourceGA.window) Or CC_IsSlidingDoor(SourceGA.window))) And
                UnitType <> "Traditional" Then
                ' A non-Traditional unit gets ALL054 when it is not single glazed or when it is an
                ' exterior door, swinging door transom or sliding door, and otherwise gets ALL055.
                ' A Traditional unit gets "118" unless it is single glazed, in which case it gets
                ' ALL053.
                return_string = "ALL054"
            ElseIf UnitType <> "Traditional" Then
                return_string = "ALL055"
            ElseIf Not (GlassThickness = "Single Glazed" Or GlassThickness = "No Glass - Open for Single Glazed") And UnitType = "Traditional" Then
                return_string = "118"
            ElseIf UnitType = "Traditional" Then
                return_string = "ALL053"
            End If

            ' This runs after the chain above and overrides any key it chose, including "118",
            ' when the panel thickness answer is "2 1/4"".
            If Unit = "2 1/4""" Then
                return_string = "ALL059"
            End If

        End If

        'Initialize the set of visible answers based on the current set of visible answers for the current window
        If return_string <> "" Then
            ' Every answer is hidden first, so an answer that was visible earlier stays hidden
            ' unless table "173" returns "True" for the chosen key and that answer's back-end
            ' name. bs_count records how many answers were revealed.
            q_BarSize.HideAllAnswers()
            Dim bs_count = 0
            Dim answer_value As Answer
            Dim CurrentVisibleAnswer As String
            For Each answer_value In q_BarSize.Answers
                CurrentVisibleAnswer = PK_LookupAttribute(SourceGA.window, "173", return_string, answer_value.BackendName, "-")
                If CurrentVisibleAnswer = "True" Then
                    answer_value.Visible = True
                    bs_count += 1
                End If
            Next

            ' A second bar size is offered only for Performance Divided Lites, only when the
            ' window has a grille pattern whose GPI is one of the listed values, and only when at
            ' least two bar sizes survived the lookup.
            If GetGrilleAppBackEndValue(SourceGA) = "Performance Divided Lites" Then
                If Not SourceGA.window.Grillepattern Is Nothing Then
                    If SourceGA.window.Grillepattern.GPI = 1 Or SourceGA.window.Grillepattern.GPI = 1301 Or _
                    SourceGA.window.Grillepattern.GPI = 5 Or SourceGA.window.Grillepattern.GPI = 1305 Or _
                    SourceGA.window.Grillepattern.GPI = 20 Or SourceGA.window.Grillepattern.GPI = 0 Then
                        If bs_count > 1 Then
                            Dim SecondBarSizeBS As String
                            Dim SecondBarSizeValue As String
                            Dim return_string_inner As String

                            q_SecondBarSize.Visible = True
                            q_SecondBarSize.HideAllAnswers()
                            ' This reads the answer currently chosen for Bar Size. It is used both
                            ' to adjust the lookup key and to keep that same size out of the
                            ' second list.
                            SecondBarSizeBS = GetQuestionCurrentBackEndValue(SourceGA.Questions("Bar Size"), True)
                            SecondBarSizeValue = return_string
                            For Each answer_value In q_SecondBarSize.Answers
                                ' The key does not depend on the answer being looped over, so
                                ' every iteration computes the same value. For a unit flagged by
                                ' is4500 whose first bar size is "1 3/8"", the lookup key becomes
                                ' "None". Otherwise an ALL062 key is swapped for ALL052.
                                If is4500 Then
                                    If SecondBarSizeBS = "1 3/8""" Then
                                        SecondBarSizeValue = "None"
                                    Else
                                        If return_string = "ALL062" Then
                                            SecondBarSizeValue = "ALL052"
                                        End If
                                    End If
                                End If
                                'Added additional Set of Data for Craftsman as List2 - SIR 63590
                                If UnitType = "Craftsman" Then
                                    'None and 5/8 replacement per SIR 19410
                                    VisibleAnswersInterior.Add("None")
                                    VisibleAnswersInteriorColor.Add("None")

                                    VisibleAnswersInterior.Add("5/8""")
                                    VisibleAnswersInterior.Add("7/8""")
                                    VisibleAnswersInterior.Add("1 1/8""")
                                    VisibleAnswersInterior.Add("1 3/8""")
                                    VisibleAnswersInterior.Add("1 3/4""")
                                    VisibleAnswersInterior.Add("2 1/4""")
                                    VisibleAnswersInterior.Add("4 1/2""")
                                    VisibleAnswersInterior.Add("Custom") 'When adding the custom answer, it is done to avoid trapping as a radio button
                                End If

                                ' The key is the possibly adjusted SecondBarSizeValue, not
                                ' return_string, so the second list can differ from the first even
                                ' under the same table.
                                return_string_inner = PK_LookupAttribute(SourceGA.window, "173", SecondBarSizeValue, answer_value.BackendName, "-")
                                ' And binds tighter than Or, so this reads ((lookup True or name
                                ' "None") and name differs from the first bar size) or name
                                ' "Custom". For example, if the first bar size is "7/8"", the
                                ' "7/8"" answer stays hidden even when the table allows it, "None"
                                ' is shown, and "Custom" is always shown.
                                If (return_string_inner = "True" Or answer_value.BackendName = "None") And answer_value.BackendName <> SecondBarSizeBS Or answer_value.BackendName = "Custom" Then
                                    answer_value.Visible = True
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        End If

        'SIR 19593
        'The default bar size always needs to be larger than the existing bar size.  This doesn't make sense for the default
        If q_BarSize.Visible AndAlso GetGrilleAppBackEndValue(SourceGA) = "True Divided Lites" AndAlso Not q_BarSize.Answers("Custom") Is Nothing Then
            ' This applies only when Bar Size is visible and a "Custom" answer exists. It hides
            ' Custom even if the table lookup made it visible.
            q_BarSize.Answers("Custom").Visible = False
        End If

        'SIR 27200 12/3/2013
        If GetGrilleAppBackEndValue(SourceGA) = "Grids In Airspace" And IsCompleteUnit Then
            ' The three flat-bar names go into VisibleAnswers only when CC_IsAuth58FlatBar returns
            ' false. They are passed on to ValidateInternalAnswers.
            If Not CC_IsAuth58FlatBar(SourceGA.window) Then
                VisibleAnswers.Add("5/8"" Flat")
                VisibleAnswers.Add("5/8"" Flat Bi-Color")
                VisibleAnswers.Add("5/8"" Flat Wood Grain")
            End If
            ' Each help image is set only if that flat answer exists on the question. A complete
            ' unit gets the flat-bar image, and any other unit gets the service variant below.
            If Not q_BarSize.Answers("5/8"" Flat") Is Nothing Then
                q_BarSize.Answers("5/8"" Flat").HelpImage = "QA\Milenix\Images\Grids\FlatBar.gif"
            End If
            If Not q_BarSize.Answers("5/8"" Flat Bi-Color") Is Nothing Then
                q_BarSize.Answers("5/8"" Flat Bi-Color").HelpImage = "QA\Milenix\Images\Grids\FlatBar.gif"
            End If
            If Not q_BarSize.Answers("5/8"" Flat Wood Grain") Is Nothing Then
                q_BarSize.Answers("5/8"" Flat Wood Grain").HelpImage = "QA\Milenix\Images\Grids\FlatBar.gif"
            End If
        ElseIf GetGrilleAppBackEndValue(SourceGA) = "Grids In Airspace" And Not IsCompleteUnit Then
            ' This is the same three-answer check as above, but it assigns the service image path
            ' used for units that are not complete units.
            If Not q_BarSize.Answers("5/8"" Flat") Is Nothing Then
                q_BarSize.Answers("5/8"" Flat").HelpImage = "QA\Milenix\Images\Grids\FlatBarService.gif"
            End If
            If Not q_BarSize.Answers("5/8"" Flat Bi-Color") Is Nothing Then
                q_BarSize.Answers("5/8"" Flat Bi-Color").HelpImage = "QA\Milenix\Images\Grids\FlatBarService.gif"
            End If
            If Not q_BarSize.Answers("5/8"" Flat Wood Grain") Is Nothing Then
                q_BarSize.Answers("5/8"" Flat Wood Grain").HelpImage = "QA\Milenix\Images\Grids\FlatBarService.gif"
            End If
        End If

        'SIR 31246 - Resetting the answered by back to NULL if translated through rules so as to avoid PDL/TDL selection in WindowQt
        If QATranslate_IsTranslateAllowed(SourceGA.window, QATranslate_ProductRadioButtonbyDefaultOption.GrillType) Then
            ' Only a current answer whose back-end name contains "Flat" is reset. A missing
            ' answer, or one without "Flat", keeps its AnsweredBy value.
            If Not q_BarSize.CurrentAnswer Is Nothing Then
                If q_BarSize.CurrentAnswerBackendName.Contains("Flat") Then
                    q_BarSize.AnsweredBy = AnsweredBy.NULL
                End If
            End If
        End If

        'Validate the current question to see if it is still relevant
        ValidateCurrentQuestion(q_BarSize, SourceGA.window)


        ' The Bar Size list and the two Second Bar Size lists are passed separately. The Second
        ' Bar Size call takes both the interior list and the interior color list.
        ValidateInternalAnswers(SourceGA.window, q_BarSize, VisibleAnswers)
        ValidateInternalAnswers(SourceGA.window, q_SecondBarSize, VisibleAnswersInterior, VisibleAnswersInteriorColor)

        'Remove restriction per SIR 58292
        ValidateCurrentQuestion(q_SecondBarSize, Nothing)

    End Sub

    ''' <summary>
    ''' Chooses a key from table "100" for the Internal Spacers answers. This applies only to
    ''' Performance Divided Lites grilles that are not single glazed, and it reads the Bar Size
    ''' answer that FilterBarSize may already have changed. All other grilles have every spacer
    ''' answer hidden. After the lookup, a Bronze answer is swapped for Black and the question is
    ''' validated.
    ''' </summary>
    Private Sub FilterInternalSpacers(ByVal SourceGA As AGrilleApp)
        Dim q_InternalSpacers As Question = SourceGA.Questions("Internal Spacers")
        Dim return_string As String
        Dim VisibleAnswers As New System.Collections.Generic.List(Of String)
        Dim UnitType As String
        Dim UnitBackendValue As String
        Dim UnitTypeBR As String
        Dim PanelStyle As String
        Dim BarSizeBR As String
        Dim GlassTypeBR As String
        Dim GlassBR As String
        Dim PerformanceBR As String
        Dim GlassTDL As String
        Dim isVinyl As Boolean
        Dim isLatitude As Boolean
        Dim isVistaLuxe As Boolean
        Dim isExteriorDoor As Boolean
        Dim isSwingingDoorTransom As Boolean
        Dim isInternal As Boolean
        Dim is138Thick As Boolean
        Dim isTripleGlazed As Boolean
        Dim is118ThickDBL As Boolean
        Dim isComponentPartsPDLKit As Boolean
        Dim isCustomUnit As Boolean
        Dim isOtherShape As Boolean
        Dim isStandAloneComponentPartsGlass As Boolean
        Dim PDLTest As Boolean
        Dim isForgent As Boolean

        'Exit the procedure if this question is not visible
        If q_InternalSpacers Is Nothing Then
            Exit Sub
        End If

        'Initialize variables and variable values
        return_string = ""

        UnitType = GetQuestionCurrentBackEndValue(SourceGA.window, "Unit", "Model")
        PanelStyle = GetQuestionCurrentBackEndValue(SourceGA.window, "Unit", "Panel Style")
        PerformanceBR = GetQuestionCurrentBackEndValue(SourceGA.window, "Performance", "Performance")
        GlassTypeBR = GetQuestionCurrentBackEndValue(SourceGA.window, "Glass", "Glass")
        GlassTDL = GetQuestionCurrentBackEndValue(SourceGA.window, "Glass", "Fractional Glass Thickness")
        UnitTypeBR = GetQuestionCurrentBackEndValue(SourceGA.window, "Unit", "Unit Type")
        ' The product type is compared as the enum's name text, for example "DoubleHung", when
        ' deciding whether to scan the subunits below.
        UnitBackendValue = SourceGA.window.ProductType.ToString
        PDLTest = (GetGrilleAppBackEndValue(SourceGA) = "Performance Divided Lites")


        ' With no Bar Size question or no answer, BarSizeBR is empty. Contains("5/8") is then
        ' false, so the "not 5/8" branches below can still match.
        If Not SourceGA.Questions("Bar Size") Is Nothing AndAlso Not SourceGA.Questions("Bar Size").CurrentAnswer Is Nothing Then
            BarSizeBR = SourceGA.Questions("Bar Size").CurrentAnswerBackendName
        Else
            BarSizeBR = ""
        End If

        isVinyl = CC_IsVinyl(SourceGA.window)
        isLatitude = CC_IsLatitude(SourceGA.window)
        isVistaLuxe = CC_IsVistaLuxe(SourceGA.window)
        isForgent = CC_IsForgent(SourceGA.window)
        isExteriorDoor = CC_IsExteriorDoor(SourceGA.window)
        isSwingingDoorTransom = CC_IsSwingingDoorTransom(SourceGA.window)
        isInternal = CC_IsInternal(SourceGA.window)
        isComponentPartsPDLKit = CC_IsComponentPartsPDLKit(SourceGA.window)
        isCustomUnit = CC_IsCustomUnit(SourceGA.window)
        isOtherShape = CC_IsOtherShape(SourceGA.window)
        isStandAloneComponentPartsGlass = CC_IsStandAloneComponentPartsGlass(
            SourceGA.window)
        is138Thick = CC_Is138Thick(SourceGA.window)
        isTripleGlazed = CC_IsTripleGlazed(SourceGA.window)
        is118ThickDBL = CC_Is118ThickDBL(SourceGA.window)

        ' Forcing is138Thick here means a triple-glazed unit flagged by isVistaLuxe, or a vinyl
        ' unit whose performance answer contains "Energy Performance", skips the first "N" branch
        ' below.
        If isTripleGlazed And (isVistaLuxe Or (isVinyl And PerformanceBR.Contains("Energy Performance"))) Then
            is138Thick = True
        End If
        Dim sdl_s As Boolean
        Dim currentWnd As Window

        sdl_s = False

        ' Only Traditional sliders and hung units are scanned. If any subunit's glass type is
        ' "1/4"" Laminated", sdl_s becomes true and the spacer key becomes "N".
        If UnitType = "Traditional" And (UnitBackendValue = "DoubleSlider" Or UnitBackendValue = "TripleSlider" Or UnitBackendValue = "SingleHung" Or UnitBackendValue = "DoubleHung") Then

            If SourceGA.window.SubUnits.Count <> 0 Then
                For Each currentWnd In SourceGA.window.SubUnits
                    GlassBR = GetQuestionCurrentBackEndValue(currentWnd, "Glass", "Glass Type")
                    If GlassBR = "1/4"" Laminated" Then
                        sdl_s = True
                    End If
                Next
            End If
        End If

        'Filter the question
        If Not GlassTypeBR = "Single Glazed" And PDLTest Then
            ' Reached only for Performance Divided Lites grilles that are not single glazed. When
            ' no branch below matches, return_string stays empty and the lookup block is skipped.
            If sdl_s = False And Not (isTripleGlazed And (UnitType.Contains("Sterling") Or isLatitude)) Then

                ' Worked cases for a unit without the triple-glazed or panel-style exclusions: a
                ' "7/8"" bar on a unit that is not "Glass Only" and not a vinyl door gives PDL1, a
                ' "5/8"" bar on the same unit gives PDL2, a "Glass Only" unit with a "7/8"" bar
                ' gives PDL3, and with a "5/8"" bar it gives PDL4.
                If isTripleGlazed And Not is138Thick And Not isForgent Then
                    return_string = "N"

                ElseIf PanelStyle = "3-15" Or PanelStyle = "3C-15" Or is118ThickDBL Then
                    return_string = "N"

                ElseIf Not BarSizeBR.Contains("5/8") And UnitTypeBR <> "Glass Only" And Not isStandAloneComponentPartsGlass And Not (isVinyl And (isExteriorDoor Or isSwingingDoorTransom)) Then
                    return_string = "PDL1"
                ElseIf UnitTypeBR <> "Glass Only" And Not isStandAloneComponentPartsGlass And Not (isLatitude And isTripleGlazed) Then
                    return_string = "PDL2"
                ElseIf Not BarSizeBR.Contains("5/8") And Not (isVinyl And (isExteriorDoor Or isSwingingDoorTransom)) And Not (isLatitude And isTripleGlazed) Then

                    return_string = "PDL3"
                ElseIf Not (isLatitude And isTripleGlazed) Then

                    return_string = "PDL4"

                End If
            Else
                return_string = "N"

            End If
        Else
            ' Non-PDL or single-glazed grilles get every answer hidden. With return_string still
            ' empty, no answer is made visible again before validation.
            q_InternalSpacers.HideAllAnswers()

        End If

        'Initialize the set of visible answers based on the current set of visible answers for the current window
        If return_string <> "" Then
            q_InternalSpacers.HideAllAnswers()
            Dim answer_value As Answer
            Dim CurrentVisibleAnswer As String
            For Each answer_value In q_InternalSpacers.Answers
                ' This mirrors the bar size lookup but uses table "100": only answers for which
                ' the table returns "True" under the chosen key become visible again.
                CurrentVisibleAnswer = PK_LookupAttribute(SourceGA.window, "100", return_string, answer_value.BackendName, "-")
                If CurrentVisibleAnswer = "True" Then
                    answer_value.Visible = True
                End If
            Next
            ' "None" is added to the list given to ValidateInternalAnswers. It is not made visible
            ' here.
            If isVinyl = True Then
                VisibleAnswers.Add("None")
            End If


            Dim innerWindow As Window
            Dim glazingBr As String

            ' A single subunit with spandrel obscure glass is enough to override the table result.
            ' All answers are hidden again and only "None" is shown.
            For Each innerWindow In SourceGA.window.SubUnits
                glazingBr = GetQuestionCurrentBackEndValue(innerWindow, "Glass", "Obscure / Opaque Glass")

                If glazingBr.Contains("Spandrel") Then
                    q_InternalSpacers.HideAllAnswers()

                    q_InternalSpacers.Answers.SetVisible(True, "None")
                End If
            Next

        End If

        'SIR 30659 - Substitute the current answer with Black
        'if the imported value is Bronze since bronze doesn't exist in grilleapp for internal spacers
        If Not q_InternalSpacers.CurrentAnswer Is Nothing Then
            ' The swap happens only if a "Black" answer exists. Otherwise the Bronze answer is
            ' left in place for the validation calls below to handle.
            If q_InternalSpacers.CurrentAnswerBackendName = "Bronze" Then
                If Not q_InternalSpacers.Answers("Black") Is Nothing Then
                    q_InternalSpacers.CurrentAnswer = q_InternalSpacers.Answers("Black")
                End If
            End If
        End If

        'Validate the answers to see if the previously entered answer is no longer relevant or if there is only one answer left
        ValidateInternalAnswers(SourceGA.window, q_InternalSpacers, VisibleAnswers)

        'Validate the current question to see if it is still relevant
        ValidateCurrentQuestion(q_InternalSpacers, SourceGA.window)

    End Sub
#End Region

End Class
