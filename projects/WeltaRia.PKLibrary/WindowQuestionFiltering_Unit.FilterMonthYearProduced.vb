' Decides, during initialisation, which unit questions and which of their answers are shown: the
' month and year a unit was produced, its panel sticking and its panel profile. Each routine reads
' the current back-end answers of other questions through GetQuestionCurrentBackEndValue,
' classifies the window with the CC_Is* checks, and asks PK_LookupAttribute whether a row or an
' answer is allowed. The usual pattern is to make the question visible, hide all its answers, then
' re-show only those the lookups allow. Each routine ends by calling ValidateCurrentQuestion on
' the questions it touched, except on its early exits.
Partial Public Class WindowQuestionFiltering_Unit
    Inherits WeltaRia.VSAPKLibrary
    ''' <summary>
    ''' Initialise the Production Date question (month and year).
    ''' </summary>
    ''' <param name="SourceWindow">The source window needed to lookup data and access the window.</param>
    ''' <param name="MonthProduced">The month produced question.</param>
    ''' <param name="YearProduced">The year produced question.</param>
    Private Sub FilterMonthYearProduced(ByVal SourceWindow As WeltaRia.AWindow, ByRef MonthProduced As Question, ByRef YearProduced As Question) 'Production_Dates_Month_Produced, Production_Dates_Year_Produced
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'IMPORTANT NOTE:
        'Many of the sub-procedures in this user control use the 'ManageValidations' method with a 'Cause' value of 'Initialize'.
        'It is very important to keep in mind that any assigned Requires/Excludes/Hides/Shows table values that assert against a question
        'that appears at some point after the source window WILL NOT have those effects applied during 'Initialize'.  The system does
        'evaluate assertions when someone changes an answer and then moves forward during that Question Set.  It doesn't evaluate them
        'during the filtering logic when the application automatically selects an answer or hides/shows/greys-out questions or answers
        'during Initialize.
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If MonthProduced Is Nothing Or YearProduced Is Nothing Then Exit Sub

        ' The guard above means nothing below runs, validation included, unless both questions
        ' exist. These four back-end values are compared as plain strings, so a Model that matches
        ' none of the names below leaves the product category empty.
        Dim strApplication As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Production", True, "")
        Dim strModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        Dim strPanelThickness As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness", True, "")
        Dim strFrameThickness As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Thickness", True, "")

        'Now handle the appropriate filters for these questions.
        Dim bCGIMyQ As Boolean = CC_IsCGImyQ(SourceWindow)

        ' Only the Historical answer of the Production question triggers any filtering; for every
        ' other value both questions keep their visibility and are only validated at the end.
        If strApplication = "Historical" Then
            MonthProduced.Visible = True
            YearProduced.Visible = True

            ' Today's month and year are held as Single so they compare directly with each
            ' answer's FloatValue.
            Dim fCurrentMonth As Single = Date.Today.Month
            Dim fCurrentYear As Single = Date.Today.Year
            ' Year Produced is treated as 9999 unless it has a numeric answer. The range start of
            ' month 0, year 0 and the end of month 99, year 9999 are kept when the lookups below
            ' return an empty string, which leaves the range unbounded.
            Dim fYearProducedBackendValue As Single = 9999.0
            Dim fProductionFirstMonthStart As Single = 0.0
            Dim fProductionFirstYearStart As Single = 0.0
            Dim fProductionLastMonthEnd As Single = 99.0
            Dim fProductionLastYearEnd As Single = 9999.0

            'For the full window series lookups.
            Dim bLatitude As Boolean = CC_IsLatitude(SourceWindow)
            Dim bWindQuest As Boolean = CC_IsWindquest(SourceWindow)
            Dim b4500 As Boolean = CC_Is4500(SourceWindow)
            Dim bForgent As Boolean = CC_IsForgent(SourceWindow)
            Dim bForgent2_0 As Boolean = CC_IsForgent2_0(SourceWindow)
            Dim bHeritage As Boolean = CC_IsHeritage(SourceWindow)
            Dim bClassic As Boolean = CC_IsClassic(SourceWindow)
            Dim bUltra As Boolean = CC_IsUltra(SourceWindow)
            Dim bVistaLuxe As Boolean = CC_IsVistaLuxe(SourceWindow)
            Dim bVistaLuxeAL As Boolean = CC_IsVistaLuxeAL(SourceWindow)
            Dim bVivante As Boolean = CC_IsVivante(SourceWindow)
            Dim bRadiusHeadDSVistaLuxe As Boolean = CC_IsRadiusHead(SourceWindow)

            'The OR'd product categories.
            Dim bCasement As Boolean = CC_IsCasement(SourceWindow)
            Dim bAwning As Boolean = CC_IsAwning(SourceWindow)
            Dim bCasementAwningPicture As Boolean = CC_IsCasementAwningPicture(SourceWindow)
            Dim bCasementAwningTransom As Boolean = CC_IsCasementAwningTransom(SourceWindow)
            Dim bCasementBay As Boolean = CC_IsCasementBay(SourceWindow)
            Dim bCasementBow As Boolean = CC_IsCasementBow(SourceWindow)
            Dim bDoubleHung As Boolean = CC_IsDoubleHung(SourceWindow)
            Dim bSingleHung As Boolean = CC_IsSingleHung(SourceWindow)
            Dim bDoubleSingleHungStudio As Boolean = CC_IsDoubleSingleHungStudio(SourceWindow)
            Dim bDoubleSingleHungTransom As Boolean = CC_IsDoubleSingleHungTransom(SourceWindow)
            Dim bDoubleHungBay As Boolean = CC_IsDoubleHungBay(SourceWindow)
            Dim bSingleHungBay As Boolean = CC_IsSingleHungBay(SourceWindow)
            Dim bPocketWindow As Boolean = CC_IsPocketWindow(SourceWindow)
            Dim bSashKit As Boolean = CC_IsSashKit(SourceWindow)
            Dim bSingleSliding As Boolean = CC_IsSingleSliding(SourceWindow)
            Dim bDoubleSliding As Boolean = CC_IsDoubleSliding(SourceWindow)
            Dim bTripleSliding As Boolean = CC_IsTripleSliding(SourceWindow)
            Dim bQuadSliding As Boolean = CC_IsQuadSliding(SourceWindow)
            Dim bExteriorDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
            Dim bSlidingDoor As Boolean = CC_IsSlidingDoor(SourceWindow)
            Dim bSlidingDoorTransom As Boolean = CC_IsSlidingDoorTransom(SourceWindow)
            Dim bFoldingDoor As Boolean = CC_IsFoldingDoor(SourceWindow)
            Dim bFoldingWindow As Boolean = CC_IsFoldingWindow(SourceWindow)
            Dim bMultiSlide As Boolean = CC_IsMultiSlide(SourceWindow)

            'Cycle through each category and find its range.
            'Default (Latitude, WindQuest, 4500, Forgent, Forgent 2.0, Vivante, VLAL, Radius DS VistaLuxe).
            'Horizontal Casement/Awning- Full Line (Heritage, Classic, and Ultra).
            'Double Hung (Full line).
            'Patio Door (Full Line).
            'Pocket Windows and Sliding Windows (Full Line).
            'VistaLuxe.
            Dim strProductCategory As String = ""
            ' The first matching flag wins, so order matters: Latitude beats every later series,
            ' and Forgent2 must be tested before plain Forgent because it needs both the Forgent
            ' and the Forgent 2.0 flag.
            If bLatitude Then
                strProductCategory = "Latitude"
            ElseIf bWindQuest Then 'Windquest.
                strProductCategory = "Windquest"
            ElseIf b4500 Then '4500.
                strProductCategory = "4500"
            ElseIf bForgent And bForgent2_0 Then 'Forgent2.
                strProductCategory = "Forgent2"
            ElseIf bForgent Then 'Forgent.
                strProductCategory = "Forgent"
            ElseIf bVivante Then 'Vivante
                strProductCategory = "Vivante"
            ElseIf bVistaLuxeAL Then  'VistaLuxeAL
                strProductCategory = "VistaLuxeAL"
            ElseIf bHeritage Or bClassic Or bUltra Then
                If bCasement Or bAwning Or bCasementAwningPicture Or bCasementAwningTransom Or _
                    bCasementBay Or bCasementBow Then
                    If bHeritage Or bClassic Then
                        If strModel = "Crank Out" Or strModel = "Match Crank Out Profile" Then
                            strProductCategory = "H/C CS/AW CO"
                        ElseIf strModel = "Push Out" Or strModel = "Match Push Out Profile" Then
                            strProductCategory = "H/C CS/AW PO"
                        End If
                    ElseIf bUltra Then
                        If strModel = "Crank Out" Or strModel = "Match Crank Out Profile" Then
                            strProductCategory = "Ultra CS/AW CO"
                        ElseIf strModel = "Push Out" Or strModel = "Match Push Out Profile" Then
                            strProductCategory = "Ultra CS/AW PO"
                        ElseIf strModel = "EP Crank Out" Or strModel = "Match EP Crank Out Profile" Then
                            strProductCategory = "Ultra CS/AW EP CO"
                        ElseIf strModel = "XL Crank Out" Or strModel = "Match XL Crank Out Profile" Then 'Ultra CS or AW XL CO.
                            ' XL Crank Out is the only model that separates casement from awning;
                            ' picture, transom, bay and bow units without the casement flag land
                            ' on the awning category.
                            If bCasement Then
                                strProductCategory = "Ultra CS XL CO"
                            Else
                                strProductCategory = "Ultra AW XL CO"
                            End If
                        ElseIf strModel = "EP Push Out" Or strModel = "Match EP Push Out Profile" Then
                            strProductCategory = "Ultra CS/AW EP PO"
                        End If
                    End If
                ElseIf bDoubleHung Or bSingleHung Or bDoubleHungBay Or bSingleHungBay Or bDoubleSingleHungStudio Or bDoubleSingleHungTransom Or bSashKit Then
                    If strModel = "Sterling" Or strModel = "Match Sterling Profile" Then
                        strProductCategory = "Sterling"
                    ElseIf strModel = "Traditional" Or strModel = "Match Traditional Profile" Then
                        If bUltra Then
                            strProductCategory = "Ultra Traditional"
                        Else
                            strProductCategory = "Traditional"
                        End If
                    ElseIf strModel = "Majesta" Or strModel = "Match Majesta Profile" Then
                        strProductCategory = "Majesta"
                    ElseIf (strModel = "XL Sterling" Or strModel = "Match XL Sterling Profile") And bUltra Then
                        strProductCategory = "Ultra XL Sterling"
                    ElseIf strModel = "XL Sterling" Or strModel = "Match XL Sterling Profile" Then
                        strProductCategory = "Heritage XL Sterling"
                    End If
                ElseIf bPocketWindow Then
                    strProductCategory = "Pocket DH"
                ElseIf bSingleSliding Or bDoubleSliding Or bTripleSliding Or bQuadSliding Then 'Pocket Windows and Sliding Windows.
                    strProductCategory = "SlidingWindow"
                ElseIf bSlidingDoor Then 'Patio Door (Full Line).
                    ' Viewport wins over every other test here: a Classic Viewport door is
                    ' "ClassicVP" and any other Viewport door "HeritageVP", whatever its
                    ' thickness.
                    If (bClassic And strModel = "Viewport") Then
                        strProductCategory = "ClassicVP"
                    ElseIf (strModel = "Viewport") Then
                        strProductCategory = "HeritageVP"
                    ElseIf bClassic Then
                        strProductCategory = "C Sliding Door"
                    ElseIf strPanelThickness = "2 1/4""" Or strFrameThickness = "2 1/4""" Then
                        strProductCategory = "H/U 2.25 Sliding Door"
                    Else
                        strProductCategory = "H/U Sliding Door"
                    End If
                ElseIf bExteriorDoor Then
                    If bClassic Then
                        strProductCategory = "C Exterior Door"
                    Else
                        strProductCategory = "H/U Exterior Door"
                    End If
                ElseIf bMultiSlide Then
                    strProductCategory = "MultiSlide"
                ElseIf bFoldingDoor Then 'Folding Door.
                    strProductCategory = "Folding Door"
                ElseIf bFoldingWindow Then 'Folding Window.
                    strProductCategory = "Folding Window"
                End If

            ElseIf bVistaLuxe Then
                ' Multi-slide, folding and sliding types are tested first; only the remaining
                ' VistaLuxe units split on the radius-head flag.
                If bMultiSlide Then
                    strProductCategory = "VistaLuxe MultiSlide"
                ElseIf bFoldingWindow Or bFoldingDoor Then
                    strProductCategory = "VistaLuxe Folding Door/Window"
                ElseIf bSlidingDoor Or bSlidingDoorTransom Then 'Sliding door and Sliding Door Transom
                    strProductCategory = "VistaLuxe Sliding Door/Transom"
                ElseIf Not bRadiusHeadDSVistaLuxe Then  'VistaLuxe
                    strProductCategory = "VistaLuxe"
                Else  'RadiusDSVL
                    strProductCategory = "RadiusDSVistaLuxe"
                End If
            End If

            ' Anything left unclassified, such as a full-line unit with an unlisted model, reads
            ' the DefaultRange row.
            If strProductCategory = "" Then strProductCategory = "DefaultRange"

            ' Table "290" is read by category with the START and END columns. The month comes from
            ' the first two characters and the year from the last four, so a value such as
            ' "06-1998" yields month 6 and year 1998; CSng raises an exception if those characters
            ' are not numeric. An empty result keeps the defaults.
            Dim strProductCategoryStart As String = PK_LookupAttribute(SourceWindow, "290", strProductCategory, "START", "-")
            If strProductCategoryStart <> "" Then
                fProductionFirstMonthStart = CSng(Left(strProductCategoryStart, 2))
                fProductionFirstYearStart = CSng(Right(strProductCategoryStart, 4))
            End If
            Dim strProductCategoryEnd As String = PK_LookupAttribute(SourceWindow, "290", strProductCategory, "END", "-")
            If strProductCategoryEnd <> "" Then
                fProductionLastMonthEnd = CSng(Left(strProductCategoryEnd, 2))
                fProductionLastYearEnd = CSng(Right(strProductCategoryEnd, 4))
            End If

            ' With empty lookups the range runs from 0 to 9999, so every year answer up to the
            ' current year is shown.
            If fCurrentYear >= 1980 And fCurrentYear < 9999 Then
                YearProduced.HideAllAnswers()

                'Show every year that is between the beginning and ending of the specified product category.
                'Also show the current year and 9999 (not yet discontinued).
                For Each ansLoop As Answer In YearProduced.Answers
                    ' VB binds And tighter than Or, so the three range tests form one group and
                    ' the 9999 answer is shown whatever the range.
                    If ansLoop.FloatValue <= fCurrentYear And ansLoop.FloatValue >= fProductionFirstYearStart And ansLoop.FloatValue <= fProductionLastYearEnd Or ansLoop.FloatValue = 9999 Then
                        ansLoop.Visible = True
                    End If
                Next
            End If

            'If the current year is equal to the beginning year, end year, or the current year, then filter the month.
            Dim strYearProducedBackendValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Year Produced", True, "")
            ' A non-numeric answer, including no answer, leaves the year at 9999.
            If IsNumeric(strYearProducedBackendValue) Then fYearProducedBackendValue = CSng(strYearProducedBackendValue)

            ' Months only need filtering in boundary years: the current year, the first year or
            ' the last year of the range. In a year between them the month answers keep their
            ' current visibility.
            If fYearProducedBackendValue = fCurrentYear Or fYearProducedBackendValue = fProductionFirstYearStart Or fYearProducedBackendValue = fProductionLastYearEnd Then
                MonthProduced.HideAllAnswers()

                'Now compare my value to the years.
                'Scale the month to match the years using formula Year * 100 + month.
                Dim fProductionBeginMonthYearScale As Single = fProductionFirstYearStart * 100 + fProductionFirstMonthStart
                Dim fProductionEndMonthYearScale As Single = fProductionLastYearEnd * 100 + fProductionLastMonthEnd

                'If 999999 shows up, then set it to be current month and year.
                If fProductionEndMonthYearScale = 999999 Then
                    ' An end of year 9999 and month 99, as with the defaults, scales to 999999 and
                    ' is clamped to the current month. Trace: with no numeric Year Produced and
                    ' such an end, the year 9999 equals the end year, months scale to 999901 and
                    ' above, all past today, so only the 99 answer stays visible.
                    fProductionEndMonthYearScale = fCurrentYear * 100 + fCurrentMonth
                End If

                For Each ansLoop As Answer In MonthProduced.Answers
                    Dim fMonthYearScale As Single = fYearProducedBackendValue * 100 + ansLoop.FloatValue
                    ' The answer whose FloatValue is 99 is always re-shown alongside the in-range
                    ' months.
                    If (fMonthYearScale >= fProductionBeginMonthYearScale And fMonthYearScale <= fProductionEndMonthYearScale) Or ansLoop.FloatValue = 99 Then
                        ansLoop.Visible = True
                    End If
                Next
            End If

            'For CGIMyQ, set the answers programatically.
            If bCGIMyQ Then
                'Set Year Produced to current year.
                If Not YearProduced Is Nothing Then YearProduced.SetCurrentAnswer(CStr(fCurrentYear))
                'Set month produced to current month.
                If Not MonthProduced Is Nothing Then
                    ' The month is chosen by scanning for the first answer whose FloatValue equals
                    ' today's month and setting it by its DisplayName; if no answer matches, Month
                    ' Produced keeps its answer. The year above is set from the current year as
                    ' text.
                    For Each ansLoop As Answer In MonthProduced.Answers
                        If ansLoop.FloatValue = fCurrentMonth Then
                            MonthProduced.SetCurrentAnswer(ansLoop.DisplayName.ToString())
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

        ' These calls run for every Production value, not only Historical.
        ValidateCurrentQuestion(MonthProduced, Nothing)
        ValidateCurrentQuestion(YearProduced, Nothing)
    End Sub
    ''' <summary>
    ''' Shows Panel Sticking for four unit types under one of three rules: Advantage Series by a
    ''' single table flag, Craftsman and TerraSpan by per-answer lookups keyed on the model, and
    ''' wood Heritage or Ultra exterior, folding or pivot doors by per-answer lookups keyed on
    ''' WoodPanel.
    ''' </summary>
    Private Sub FilterPanelSticking(ByVal SourceWindow As WeltaRia.AWindow, ByVal strSeries As String, ByRef PanelSticking As Question) 'PE_PanelSticking
        If PanelSticking Is Nothing Then Exit Sub
        ' The names collected here are passed to ValidateInternalAnswers at the end; only the
        ' pivot and folding wood branch adds any.
        Dim arrExcludedAnswers As New List(Of String)

        'Do I go to Extruded Panel Profile.
        Dim bVivante As Boolean = CC_IsVivante(SourceWindow)

        Dim bExteriorDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
        Dim bFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim bPivotDoor As Boolean = CC_IsPivotDoor(SourceWindow)

        Dim strModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        Dim strPanelStyle As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")
        Dim strUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")

        ' Other unit types skip every rule and the info link, reaching only the two validation
        ' calls.
        If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only" Or strUnitType = "Parts Only" Then
            ' Here the series argument decides, not the model. Table "91" is read by model and
            ' panel style, and only the exact string "True" makes the question visible; which
            ' answers show is left unchanged.
            If strSeries = "Advantage Series" Then
                Dim strIsPanelStickFlag As String = PK_LookupAttribute(SourceWindow, "91", strModel, strPanelStyle, "-")
                If strIsPanelStickFlag = "True" Then
                    PanelSticking.Visible = True
                End If
            ElseIf strModel = "Craftsman" Or strModel = "TerraSpan" Then
                PanelSticking.Visible = True
                'Check if there is a restriction that is tied to the answers.
                PanelSticking.HideAllAnswers()
                ' Each answer is shown only when table "183", keyed by the model and the answer's
                ' back-end name, returns exactly "True"; any other result, an empty one included,
                ' leaves it hidden.
                For Each ansStick As Answer In PanelSticking.Answers
                    'Show restricted answer if the condition is true
                    Dim strVisibleAndExists As String = PK_LookupAttribute(SourceWindow, "183", strModel, ansStick.BackendName, "-")
                    If strVisibleAndExists = "True" Then
                        ansStick.Visible = True
                    End If
                Next
            ElseIf (bExteriorDoor Or bFoldingDoorOrWindow Or bPivotDoor) And strSashMaterial = "Wood" And _
                        (strModel = "Heritage" Or strModel = "Ultra") Then
                ' Wood doors of these two models read the shared "WoodPanel" row of the same table
                ' rather than a row for each model.
                PanelSticking.Visible = True
                'Check if there is a restriction that is tied to the answers.
                PanelSticking.HideAllAnswers()
                For Each ansStick As Answer In PanelSticking.Answers

                    'Show restricted answer if the condition is true
                    Dim strVisibleAndExists As String = PK_LookupAttribute(SourceWindow, "183", "WoodPanel", ansStick.BackendName, "-")
                    If strVisibleAndExists = "True" Then
                        ansStick.Visible = True
                    End If
                Next

                ' Ovolo and Square Sticking are excluded for pivot and folding units even when the
                ' WoodPanel row allows them.
                If bPivotDoor Or bFoldingDoorOrWindow Then
                    'If Pivot door or FW/FD bi-fold with Wood sash material, hide "Ovolo Sticking" & "Square Sticking"
                    arrExcludedAnswers.Add("Ovolo Sticking")
                    arrExcludedAnswers.Add("Square Sticking")
                End If
            End If
            ' The info link and tooltip are set whenever the unit type qualifies, even if no rule
            ' above made the question visible.
            PanelSticking.InfoLinkURL = CSSharedFunctions.GetInfoLinkURL("StickingInfoLink.pdf")
            PanelSticking.InfoLinkToolTipMessage = "Panel Sticking Information"
        End If
        ' This call receives the final visibility state and the exclusion list, which is empty
        ' unless the pivot or folding branch ran.
        ValidateInternalAnswers(SourceWindow, PanelSticking, arrExcludedAnswers)

        ValidateCurrentQuestion(PanelSticking, Nothing)
    End Sub
    ''' <summary>
    ''' Shows the Panel Profile answers allowed by table "221" and sets info links and help images
    ''' for them, then applies VistaLuxe and custom-style overrides in a fixed order before
    ''' validating.
    ''' </summary>
    Private Sub FilterPanelProfile(ByVal SourceWindow As WeltaRia.AWindow, ByRef PanelProfile As Question)
        If PanelProfile Is Nothing Then Exit Sub

        ' VistaLuxe swinging door transoms hide every answer and return at once, so neither the
        ' overrides below nor ValidateCurrentQuestion run for them.
        If SourceWindow.SeriesName = "VistaLuxe Collection" And CC_IsSwingingDoorTransom(SourceWindow) Then
            PanelProfile.HideAllAnswers()
            Exit Sub
        End If

        'Now handle the filtering.
        Dim strPerformance As String = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True, "")
        Dim strModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        Dim strPanelStyle As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")
        Dim strPanelThickness As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness", True, "")
        Dim strUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
        ' This flag is consulted only below, to decide whether the three Raised answers stay
        ' hidden for VistaLuxe Over 1 Panel styles.
        Dim bIsUserOnDevServer As Boolean = CC_IsUserOnDevServer(SourceWindow)

        ' The filter runs only for these four unit types, and then for Craftsman unless the style
        ' is Full Lite, or for other models unless the style is Full Lite, 1 Lite Over 1 Lite or 1
        ' Lite Over Pet Portal; otherwise the question keeps its visibility.
        If (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only" Or strUnitType = "Parts Only") AndAlso _
            ((strModel = "Craftsman" And Not strPanelStyle = "Full Lite") Or (Not strModel = "Craftsman" And _
            Not strPanelStyle = "Full Lite" And Not strPanelStyle = "1 Lite Over 1 Lite" And Not strPanelStyle = "1 Lite Over Pet Portal")) Then
            PanelProfile.Visible = True

            'Show all the answers that specifically have attributes.
            PanelProfile.HideAllAnswers()
            For Each ansProfile As Answer In PanelProfile.Answers
                ' Craftsman rows of table "221" are keyed by panel thickness, while all other
                ' models share the single "Non-Craftsman" row, so thickness has no effect for
                ' them.
                Dim strPanelThickBE As String = ""
                If strModel = "Craftsman" Then
                    strPanelThickBE = strPanelThickness
                Else
                    strPanelThickBE = "Non-Craftsman"
                End If

                ' Only an exact "True" re-shows the answer.
                Dim strVisibleAndExists As String = PK_LookupAttribute(SourceWindow, "221", strPanelThickBE, ansProfile.BackendName, "-")
                If strVisibleAndExists = "True" Then
                    ansProfile.Visible = True

                    'Update the info link depending on the value displayed.
                    'This info link only updates on the window level and not the category level. 
                    If strModel = "Craftsman" Then
                        ' The link is reassigned for each shown answer but depends only on model,
                        ' sash material and series, so every pass sets the same value; when none
                        ' of the three conditions holds it is left as it was.
                        PanelProfile.InfoLinkURL = CSSharedFunctions.GetInfoLinkURL("CraftsmanPanelProfiles.pdf")
                    ElseIf strSashMaterial = "Extruded" Then
                        PanelProfile.InfoLinkURL = CSSharedFunctions.GetInfoLinkURL("UltraPanelProfiles.pdf")
                    ElseIf SourceWindow.SeriesName = "Heritage Series" Then
                        PanelProfile.InfoLinkURL = CSSharedFunctions.GetInfoLinkURL("HeritagePanelProfiles.pdf")
                    End If

                    'Set raised and flat help images
                    If strSashMaterial = "Extruded" Then
                        ' Contains catches every Raised variant, such as "Raised (Beveled)", while
                        ' Flat must match exactly; other answers keep their existing help image.
                        If ansProfile.BackendName.Contains("Raised") Then
                            ansProfile.HelpImage = "QA\Milenix\Images\General\Extruded Raised Panel.jpg"
                        ElseIf ansProfile.BackendName = "Flat" Then
                            ansProfile.HelpImage = "QA\Milenix\Images\General\Extruded Flat Panel.jpg"
                        End If
                    Else
                        If ansProfile.BackendName.Contains("Raised") Then
                            ansProfile.HelpImage = "QA\Milenix\Images\General\Raised Panel.jpg"
                        ElseIf ansProfile.BackendName = "Flat" Then
                            ansProfile.HelpImage = "QA\Milenix\Images\General\Flat Panel.jpg"
                        End If
                    End If
                End If
            Next
        End If

        ' These overrides run after the main filter and change its result. For VistaLuxe styles
        ' containing "Over 1 Panel" the three Raised answers are hidden, then shown again when
        ' CC_IsUserOnDevServer is true, so they end up hidden in every other case.
        If SourceWindow.SeriesName = "VistaLuxe Collection" And strPanelStyle.Contains("Over 1 Panel") Then
            PanelProfile.Answers.SetVisible(False, "Raised")
            PanelProfile.Answers.SetVisible(False, "Raised (Beveled)")
            PanelProfile.Answers.SetVisible(False, "Raised (Double Hip)")

            If bIsUserOnDevServer Then
                PanelProfile.Answers.SetVisible(True, "Raised")
                PanelProfile.Answers.SetVisible(True, "Raised (Beveled)")
                PanelProfile.Answers.SetVisible(True, "Raised (Double Hip)")
            End If
        End If

        ' For VistaLuxe, a style containing "Over 1 Lite" hides the whole question, whatever
        ' answers were made visible above.
        If SourceWindow.SeriesName = "VistaLuxe Collection" And strPanelStyle.Contains("Over 1 Lite") Then
            PanelProfile.Visible = False
        End If

        ' All Glass is forced visible for the two custom styles, even when the main filter did not
        ' run.
        If strPanelStyle = "Custom Panel Style w/ Glass" Or strPanelStyle = "Configure Panel Style" Then
            PanelProfile.Answers.SetVisible(True, "All Glass")
        End If

        ' Unlike the other routines, this call passes SourceWindow rather than Nothing.
        ValidateCurrentQuestion(PanelProfile, SourceWindow)
    End Sub
End Class
