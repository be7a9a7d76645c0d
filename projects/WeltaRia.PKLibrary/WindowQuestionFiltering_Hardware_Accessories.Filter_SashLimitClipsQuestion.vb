' Decides, for one window configuration, whether each of five hardware-accessory questions is
' shown and which of its answers are offered. Every filter follows the same path: it returns at
' once if its question is Nothing, reads other questions' current back-end answers with
' GetQuestionCurrentBackEndValue and product flags from the CC_Is helpers, switches the question
' and single answers visible or hidden, and ends with ValidateCurrentQuestion. The filters share
' no fields and couple only through answers: SashLimitClips and SashLimiter read the "Window
' Opening Control Device" answer, and FixedSash reads the "Sash Limiter" answer, so each sees
' those answers as they stand when it runs. Mostly the code only sets Visible to True; a question
' is set hidden in just two places, for "No Jambliner" clips and for casement transoms in the WOCD
' filter.
Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary

#Region "   Per Question Filtering - ContainedQuestionGroup: Hardware-Accessories (HW)"

    ''' <summary>
    ''' The question is made visible only for the Traditional model with unit type Complete Unit,
    ''' Mull Kit, Frame Only or Jambliner Only, or Sash Only with sub unit type "All"; visibility is
    ''' never reset here, so in other cases it is left as it was.
    ''' </summary>
    Private Sub Filter_SashLimitClipsQuestion(ByVal SourceWindow As AWindow, ByRef SashLimitClips As Question)

        ' *** Check the question's existence
        If SashLimitClips Is Nothing Then Exit Sub


        Dim ProductModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        Dim ProductUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim SubUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
        Dim Jambliner As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Jambliner", True)
        ' NoSash holds the Window Opening Control Device answer; below, an empty value counts the
        ' same as "No".
        Dim NoSash As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Opening Control Device", True)

        If SashLimitClips IsNot Nothing Then
            If ProductModel = "Traditional" And ((ProductUnitType = "Complete Unit" Or ProductUnitType = "Mull Kit" Or ProductUnitType = "Frame Only" Or ProductUnitType = "Jambliner Only") Or (ProductUnitType = "Sash Only" And SubUnitType = "All")) Then
                SashLimitClips.Visible = True

                ' Any chosen opening-control device, meaning a value that is neither "No" nor
                ' empty, cuts the choices down to "None" alone.
                If (NoSash <> "No") And (NoSash <> "") Then
                    SashLimitClips.HideAllAnswers()
                    SashLimitClips.Answers.SetVisible(True, "None")
                End If
                ' This runs after the question was just shown and can undo that: Traditional Frame
                ' Only with "No Jambliner" ends hidden, while Sash Only with sub type All and "No
                ' Jambliner" stays visible.
                If Jambliner = "No Jambliner" AndAlso ProductUnitType <> "Sash Only" Then
                    SashLimitClips.Visible = False
                End If
            End If
        End If

        ' Reached on every path past the null check, including when no condition matched.
        ValidateCurrentQuestion(SashLimitClips, Nothing)

    End Sub

    ''' <summary>
    ''' Only Forgent double-hung units of type Complete Unit, Mull Kit or Frame Only get this
    ''' question; SashOptions collects "Bottom Only" and "Top and Bottom" in that case and stays
    ''' empty otherwise.
    ''' </summary>
    Private Sub Filter_FixedSashQuestion(ByVal SourceWindow As AWindow, ByRef FixedSash As Question)

        If FixedSash Is Nothing Then Exit Sub

        Dim ProductIsForgent As Boolean
        Dim ProductIsDoubleHung As Boolean
        Dim SashOptions As New List(Of String)
        Dim UnitModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim UnitSubType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
        Dim Screen As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True)
        Dim SashLimiter As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Sash Limiter", True)


        ProductIsForgent = CC_IsForgent(SourceWindow)
        ProductIsDoubleHung = CC_IsDoubleHung(SourceWindow)


        If FixedSash Is Nothing Then
            Exit Sub
        End If
        If ProductIsForgent = True And ProductIsDoubleHung = True And (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Frame Only") Then
            FixedSash.Visible = True

            SashOptions.Add("Bottom Only")
            SashOptions.Add("Top and Bottom")

            ' Half Screen hides every answer and leaves "Top Only" as the only choice, and "Top
            ' and Bottom" is then already hidden, so the Sash Limiter check below changes
            ' something only when the screen is not Half Screen.
            If Screen = "Half Screen" Then
                FixedSash.HideAllAnswers()
                FixedSash.Answers.SetVisible(True, "Top Only")
            End If

            ' With Sash Limiter answered "Yes, Sent Loose", "Top and Bottom" is removed and the
            ' other answers keep their state.
            If SashLimiter = "Yes, Sent Loose" Then
                FixedSash.Answers.SetVisible(False, "Top and Bottom")
            End If
        End If

        ' SashOptions is passed even when it is empty, so this runs on every path, always before
        ' ValidateCurrentQuestion.
        ValidateInternalAnswers(SourceWindow, FixedSash, SashOptions)
        ValidateCurrentQuestion(FixedSash, Nothing)

    End Sub

    Private Sub Filter_NiteLatchQuestion(ByVal Sourcewindow As Window, ByRef NiteLatch As Question)

        If NiteLatch Is Nothing Then Exit Sub

        Dim ProductIsLatitudeDouble As Boolean
        Dim ProductIsWindquest As Boolean
        Dim ProductIsForgent As Boolean
        Dim ProductIsDoubleHung As Boolean
        Dim ProductIsDoubleHungBay As Boolean
        Dim ProductIsSingleHung As Boolean
        Dim ProductIsSingleSlider As Boolean
        Dim ProductIsForgentTriSliding As Boolean
        Dim ProductIsForgentSliding As Boolean
        Dim UnitType As String
        Dim SubUnitType As String

        ' *** Set product flags
        ProductIsLatitudeDouble = CC_IsLatitude(Sourcewindow)
        ProductIsWindquest = CC_IsWindquest(Sourcewindow)
        ProductIsForgent = CC_IsForgent(Sourcewindow)
        ProductIsDoubleHung = CC_IsDoubleHung(Sourcewindow)
        ProductIsDoubleHungBay = CC_IsDoubleHungBay(Sourcewindow)
        ProductIsSingleHung = CC_IsSingleHung(Sourcewindow)
        ProductIsSingleSlider = CC_IsSingleSlider(Sourcewindow)
        ProductIsForgentTriSliding = CC_IsForgentTripleSlidingWindow(Sourcewindow)
        ProductIsForgentSliding = CC_IsForgentSlidingWindow(Sourcewindow)

        UnitType = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Unit Type", True)
        SubUnitType = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Sub Unit Type", True)

        ' The question needs both a product match and a unit-type match. Latitude must be double
        ' hung, single hung or double hung bay; Windquest must be double hung, single hung or
        ' single slider. Frame Only counts only for single hung, and Sash Only only with sub type
        ' All or Top. So Windquest double hung Frame Only fails, while Windquest single hung Frame
        ' Only passes.
        If ((ProductIsLatitudeDouble And (ProductIsDoubleHung Or ProductIsSingleHung Or ProductIsDoubleHungBay)) Or (ProductIsWindquest And (ProductIsDoubleHung Or ProductIsSingleHung Or ProductIsSingleSlider))) And ((UnitType = "Complete Unit") Or (UnitType = "Mull Kit") Or (UnitType = "Frame Only" And ProductIsSingleHung) Or (UnitType = "Sash Only" And (SubUnitType = "All" Or SubUnitType = "Top"))) Then

            NiteLatch.Visible = True


        End If

        ValidateCurrentQuestion(NiteLatch, Nothing)

    End Sub

    ''' <summary>
    ''' The blocks below run in sequence and are not exclusive; a later matching block that rebuilds
    ''' the answers calls HideAllAnswers first, so the last one that matches decides, and the
    ''' transom check at the end can hide the question after any of them.
    ''' </summary>
    Private Sub Filter_WOCDQuestion(ByVal Sourcewindow As Window, ByRef WOCD As Question)
        If WOCD Is Nothing Then Exit Sub

        Dim ProductIsUltra As Boolean
        Dim ProductIsCasementUltra As Boolean
        Dim ProductIsCasementBowUltra As Boolean
        Dim ProductIsCasementBayUltra As Boolean
        Dim ProductIsDoubleHung As Boolean
        Dim ProductIsAwningUltra As Boolean
        Dim ProductIsForgent As Boolean
        Dim ProductIsForgentSliding As Boolean
        Dim ProductIsForgentTriSliding As Boolean
        Dim ProductIsSingleSliding As Boolean
        Dim ProductIsDoubleSliding As Boolean
        Dim ProductIsQuadSliding As Boolean
        Dim ProductIsTripleSliding As Boolean
        Dim UnitModel As String
        Dim UnitType As String
        Dim SubUnitType As String
        Dim Hardware As String
        Dim FrameType As WindowTypes
        Dim BothSashStationary As String
        Dim UserOnDevServer As Boolean = CC_IsUserOnDevServer(Sourcewindow)
        Dim UserOnTestServer As Boolean = CC_IsUserOnTestServer(Sourcewindow)

        ' *** Set product flags
        ProductIsUltra = CC_IsUltra(Sourcewindow)
        ProductIsCasementUltra = CC_IsCasement(Sourcewindow)
        ProductIsDoubleHung = CC_IsDoubleHung(Sourcewindow)
        ProductIsAwningUltra = CC_IsAwning(Sourcewindow)
        ProductIsCasementBowUltra = CC_IsCasementBow(Sourcewindow)
        ProductIsCasementBayUltra = CC_IsCasementBay(Sourcewindow)
        ProductIsSingleSliding = CC_IsSingleSliding(Sourcewindow)
        ProductIsDoubleSliding = CC_IsDoubleSliding(Sourcewindow)
        ProductIsTripleSliding = CC_IsTripleSliding(Sourcewindow)
        ProductIsQuadSliding = CC_IsQuadSliding(Sourcewindow)
        ProductIsForgent = CC_IsForgent(Sourcewindow)
        ProductIsForgentSliding = CC_IsForgentSlidingWindow(Sourcewindow)
        ProductIsForgentTriSliding = CC_IsForgentTripleSlidingWindow(Sourcewindow)

        UnitType = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Unit Type", True)
        UnitModel = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Model", True)
        SubUnitType = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Sub Unit Type", True)
        Hardware = GetQuestionCurrentBackEndValue(Sourcewindow, "Hardware-Accessories", "Window Hardware", True)
        BothSashStationary = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Both Sash Stationary", True)
        FrameType = Sourcewindow.WindowType

        ' This covers casement, casement bay and casement bow, plus Forgent awnings, with Complete
        ' Unit, Mull Kit or Frame Only. All answers are hidden first, and the model decides which
        ' ones come back.
        If (ProductIsCasementUltra Or ProductIsCasementBayUltra Or ProductIsCasementBowUltra Or (ProductIsForgent And ProductIsAwningUltra)) And ((UnitType = "Complete Unit") Or (UnitType = "Mull Kit") Or (UnitType = "Frame Only")) Then
            WOCD.Visible = True
            WOCD.HideAllAnswers()

            ' Push-out models always offer "No". "Yes, Applied" needs height of at most 90 and a
            ' width that is narrower with Euro Hinges (32 to 36 inclusive) than without (24 to
            ' 36). For example, width 30 and height 80 give only "No" with Euro Hinges, but also
            ' "Yes, Applied" without them.
            If ProductIsUltra And (UnitModel = "EP Push Out" Or UnitModel = "Push Out") Then
                WOCD.Answers.SetVisible(True, "No")
                If Hardware.Contains("Euro Hinges") Then
                    If Sourcewindow.Width >= 32 And Sourcewindow.Width <= 36 And Sourcewindow.Height <= 90 Then
                        WOCD.Answers.SetVisible(True, "Yes, Applied")
                    End If
                Else
                    If Sourcewindow.Width >= 24 And Sourcewindow.Width <= 36 And Sourcewindow.Height <= 90 Then
                        WOCD.Answers.SetVisible(True, "Yes, Applied")
                    End If
                End If
            ElseIf ProductIsUltra And (UnitModel = "Crank Out" Or UnitModel = "EP Crank Out") Then
                ' Crank Out and EP Crank Out allow "Yes, Applied" from width 22 to 36 and height
                ' up to 90, and "No" is always offered.
                If Sourcewindow.Width >= 22 And Sourcewindow.Width <= 36 And Sourcewindow.Height <= 90 Then
                    WOCD.Answers.SetVisible(True, "Yes, Applied")
                End If
                WOCD.Answers.SetVisible(True, "No")
            ElseIf ProductIsUltra And UnitModel = "XL Crank Out" Then
                ' XL Crank Out has the widest limits: 24 to 42 wide and up to 96 high.
                If Sourcewindow.Width >= 24 And Sourcewindow.Width <= 42 And Sourcewindow.Height <= 96 Then
                    WOCD.Answers.SetVisible(True, "Yes, Applied")
                End If
                WOCD.Answers.SetVisible(True, "No")
            ElseIf (ProductIsForgent AndAlso ProductIsAwningUltra <> False) Then
                WOCD.Answers.SetVisible(True, "No")
            Else
                WOCD.Answers.SetVisible(True, "Yes, Applied")
                WOCD.Answers.SetVisible(True, "Yes, Sent Loose")
                WOCD.Answers.SetVisible(True, "No")
            End If
        End If

        ' Sterling, XL Sterling and Traditional models land here. If both sash are stationary,
        ' only "No" is offered; otherwise No, Satin Nickel and Prep Only are offered. Sash Only
        ' with sub type Bottom also gets only "No".
        If UnitModel = "Sterling" Or UnitModel = "XL Sterling" Or UnitModel = "Traditional" Then
            If UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or ((UnitType = "Sash Only") And (SubUnitType = "All" Or SubUnitType = "Top")) Then
                If BothSashStationary = "Yes" Then
                    WOCD.Visible = True
                    WOCD.HideAllAnswers()
                    WOCD.Answers.SetVisible(True, "No")
                Else
                    WOCD.Visible = True
                    WOCD.HideAllAnswers()
                    WOCD.Answers.SetVisible(True, "No")
                    WOCD.Answers.SetVisible(True, "Satin Nickel")
                    WOCD.Answers.SetVisible(True, "Prep Only")
                End If
            End If
            If UnitType = "Sash Only" Then
                If (SubUnitType = "Bottom") Then
                    WOCD.Visible = True
                    WOCD.HideAllAnswers()
                    WOCD.Answers.SetVisible(True, "No")
                End If
            End If
            ' The help image is set whenever a "Satin Nickel" answer exists in the collection,
            ' whether or not it is visible.
            If Not WOCD.Answers("Satin Nickel") Is Nothing Then
                WOCD.Answers("Satin Nickel").HelpImage = "QA\Milenix\Images\Hardware\WOCD.gif"
            End If
        End If

        ' Sliding Complete Units and Mull Kits always get "No"; single, triple and quad sliding
        ' also get "Satin Nickel", but double sliding does not. When both blocks apply, this help
        ' image replaces the one set above.
        If (ProductIsSingleSliding Or ProductIsDoubleSliding Or ProductIsTripleSliding Or ProductIsQuadSliding) Then
            If UnitType = "Complete Unit" Or UnitType = "Mull Kit" Then
                WOCD.Visible = True
                WOCD.HideAllAnswers()
                WOCD.Answers.SetVisible(True, "No")
                If ProductIsSingleSliding Or ProductIsTripleSliding Or ProductIsQuadSliding Then
                    WOCD.Answers.SetVisible(True, "Satin Nickel")
                End If
                If Not WOCD.Answers("Satin Nickel") Is Nothing Then
                    WOCD.Answers("Satin Nickel").HelpImage = "QA\Milenix\Images\Hardware\916WOCD.jpg"
                End If
            End If
        End If

        ' Forgent double hung, sliding or triple sliding units with Complete Unit, Mull Kit or
        ' Frame Only offer No, Yes Sent Loose and Yes Applied, which replaces any answer set built
        ' by the earlier blocks.
        If ProductIsForgent And (ProductIsDoubleHung Or ProductIsForgentSliding Or ProductIsForgentTriSliding) Then
            If (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Frame Only") Then
                WOCD.Visible = True
                WOCD.HideAllAnswers()
                WOCD.Answers.SetVisible(True, "No")
                WOCD.Answers.SetVisible(True, "Yes, Sent Loose")
                WOCD.Answers.SetVisible(True, "Yes, Applied")
            End If
        End If

        ' This is checked last, so a casement on a transom frame ends hidden even if an earlier
        ' block made the question visible.
        If FrameType = WindowTypes.Transom Then
            If ProductIsCasementUltra Then
                WOCD.Visible = False
            End If
        End If

        ValidateCurrentQuestion(WOCD, Nothing)

    End Sub


    Private Sub Filter_SashLimiterQuestion(ByVal Sourcewindow As Window, ByRef SashLimiter As Question)

        If SashLimiter Is Nothing Then Exit Sub


        Dim ProductIsLatitudeDouble As Boolean
        Dim ProductIsWindquest As Boolean
        Dim ProductIsForgent As Boolean
        Dim ProductIsCasement As Boolean
        Dim ProductIsAwning As Boolean
        Dim ProductIsDoubleHung As Boolean
        Dim ProductIsSingleHung As Boolean
        Dim ProductIsSingleSlider As Boolean
        Dim ProductIsDoubleSlider As Boolean
        Dim ProductIsDoubleHungBay As Boolean
        Dim ProductIsForgentTriSliding As Boolean
        Dim ProductIsForgentSliding As Boolean
        Dim UnitModel As String
        Dim UnitType As String
        Dim Hinging As String
        Dim NoSash As String
        Dim ProductIsUserOnDevServer As Boolean
        Dim ProductIsUserOnTestServer As Boolean
        Dim ProductIsHeritage As Boolean
        Dim ProductIsUltra As Boolean
        Dim ProductIsClassic As Boolean
        Dim ProductisVistaLuxeAL As Boolean
        Dim ProductIsSingleSliding As Boolean
        Dim ProductIsDoubleSliding As Boolean
        Dim ProductIsTripleSliding As Boolean
        Dim SashOptions As New List(Of String)

        ' *** Set product flags
        ProductIsLatitudeDouble = CC_IsLatitude(Sourcewindow)
        ProductIsWindquest = CC_IsWindquest(Sourcewindow)
        ProductIsForgent = CC_IsForgent(Sourcewindow)
        ProductIsCasement = CC_IsCasement(Sourcewindow)
        ProductIsAwning = CC_IsAwning(Sourcewindow)
        ProductIsDoubleHung = CC_IsDoubleHung(Sourcewindow)
        ProductIsSingleHung = CC_IsSingleHung(Sourcewindow)
        ProductIsSingleSlider = CC_IsSingleSlider(Sourcewindow)
        ProductIsDoubleSlider = CC_IsDoubleSlider(Sourcewindow)
        ProductIsDoubleHungBay = CC_IsDoubleHungBay(Sourcewindow)
        ProductIsForgentTriSliding = CC_IsForgentTripleSlidingWindow(Sourcewindow)
        ProductIsForgentSliding = CC_IsForgentSlidingWindow(Sourcewindow)

        ' *** Set BackEnd variables
        UnitType = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Unit Type", True)
        UnitModel = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Model", True)
        Hinging = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Hinging", True)
        NoSash = GetQuestionCurrentBackEndValue(Sourcewindow, "Hardware-Accessories", "Window Opening Control Device", True)

        ProductIsUserOnDevServer = CC_IsUserOnDevServer(Sourcewindow)
        ProductIsUserOnTestServer = CC_IsUserOnTestServer(Sourcewindow)
        ProductIsHeritage = CC_IsHeritage(Sourcewindow)
        ProductIsUltra = CC_IsUltra(Sourcewindow)
        ProductIsClassic = CC_IsClassic(Sourcewindow)
        ProductisVistaLuxeAL = CC_IsVistaLuxeAL(Sourcewindow)
        ProductIsSingleSliding = CC_IsSingleSliding(Sourcewindow)
        ProductIsDoubleSliding = CC_IsDoubleSliding(Sourcewindow)
        ProductIsTripleSliding = CC_IsTripleSliding(Sourcewindow)


        ' Hinging "S" skips all the visibility work below, but not the answer remap that follows
        ' it.
        If Hinging <> "S" Then         'Does not show if both sash are stationary

            ' In VB, And binds tighter than Or, so this reads as the Latitude case Or (Windquest
            ' unit type And product list). Latitude needs Complete Unit or Mull Kit and a
            ' casement, single or double hung, or single or double slider. Windquest also accepts
            ' Sash Only and Frame Only, but needs double hung, double hung bay, single hung or
            ' single slider.
            If ((ProductIsLatitudeDouble And (UnitType = "Complete Unit" Or UnitType = "Mull Kit") And (ProductIsCasement Or ProductIsSingleHung Or ProductIsDoubleHung Or ProductIsDoubleSlider Or ProductIsSingleSlider)) Or ((ProductIsWindquest) And (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only" Or UnitType = "Frame Only")) And (ProductIsDoubleHung Or ProductIsDoubleHungBay Or ProductIsSingleHung Or ProductIsSingleSlider)) Then
                SashLimiter.Visible = True
                ' Only these four answers are hidden; there is no HideAllAnswers call, so every
                ' other answer keeps its earlier visibility.
                SashLimiter.Answers.SetVisible(False, "Angel Vent Lock")
                SashLimiter.Answers.SetVisible(False, "None")
                SashLimiter.Answers.SetVisible(False, "Yes, Sent Loose")
                SashLimiter.Answers.SetVisible(False, "Yes, Applied")

            ElseIf (ProductIsForgent AndAlso (UnitType = "Complete Unit" OrElse UnitType = "Mull Kit")) Then
                SashLimiter.Visible = True
                SashLimiter.Answers.SetVisible(False, "Angel Vent Lock")
                SashLimiter.Answers.SetVisible(False, "None")
                SashLimiter.Answers.SetVisible(False, "Yes")
                SashLimiter.Answers.SetVisible(False, "Yes, Applied")
            ElseIf ProductisVistaLuxeAL AndAlso (UnitType = "Complete Unit" Or UnitType = "Mull Kit") AndAlso ProductIsCasement <> False Then
                SashLimiter.Visible = True
                SashLimiter.HideAllAnswers()
                SashLimiter.Answers.SetVisible(True, "Yes")
                SashLimiter.Answers.SetVisible(True, "No")
            End If

            ' This and the next If stand apart from the chain above and run after it. A Forgent
            ' casement puts "Yes, Sent Loose" and "No" into SashOptions for
            ' ValidateInternalAnswers. A Forgent awning gets "Yes, Applied" shown again after the
            ' Forgent branch hid it.
            If (ProductIsForgent AndAlso (UnitType = "Complete Unit" OrElse UnitType = "Mull Kit")) AndAlso ProductIsCasement <> False Then
                SashLimiter.Answers.SetVisible(False, "Angel Vent Lock")
                SashLimiter.Answers.SetVisible(False, "None")
                SashLimiter.Answers.SetVisible(False, "Yes, Applied")
                SashOptions.Add("Yes, Sent Loose")
                SashOptions.Add("No")
            End If

            If (ProductIsForgent AndAlso (UnitType = "Complete Unit" OrElse UnitType = "Mull Kit")) AndAlso ProductIsAwning Then
                SashLimiter.Answers.SetVisible(False, "Angel Vent Lock")
                SashLimiter.Answers.SetVisible(False, "None")
                SashLimiter.Answers.SetVisible(True, "Yes, Applied")
            End If

            ' A chosen opening-control device, neither "No" nor empty, overrides everything above
            ' and leaves only "No". It changes answers only and does not make the question
            ' visible.
            If Not (NoSash = "No") AndAlso Not (NoSash = "") Then
                SashLimiter.HideAllAnswers()
                SashLimiter.Answers.SetVisible(True, "No")
            End If

        End If

        ' This runs regardless of Hinging. For Forgent, when ComponentFlags translation is
        ' allowed, a current "Yes" answer is replaced by "Yes, Sent Loose", but only if that
        ' answer exists and is visible. It happens before both validation calls, so they see the
        ' new answer.
        If ProductIsForgent AndAlso QATranslate_IsTranslateAllowed(Sourcewindow, Constants.TranslatedQuestionnames.ComponentFlags) Then
            If SashLimiter.CurrentAnswer IsNot Nothing AndAlso SashLimiter.CurrentAnswerBackendName = "Yes" Then
                If SashLimiter.Answers("Yes, Sent Loose") IsNot Nothing AndAlso SashLimiter.Answers("Yes, Sent Loose").Visible Then SashLimiter.CurrentAnswer = SashLimiter.Answers("Yes, Sent Loose")
            End If
        End If

        ' *** Make internally dependent answers invisible
        ValidateInternalAnswers(Sourcewindow, SashLimiter, SashOptions)

        ValidateCurrentQuestion(SashLimiter, Nothing)

    End Sub

#End Region

End Class
