' Filters the window hardware question and the Marvel operator accessory questions for one window.
' The hardware filter reads the window's characteristics and current answers, and picks at most
' one default hardware code through a long ElseIf chain. It then hides every answer and reshows
' only those that a PK_LookupAttribute call marks "True" for that code. Later blocks run in a
' fixed order and may override the code or change visibility, so a later block wins over an
' earlier one. Both methods finish with ValidateCurrentQuestion; the hardware filter first passes
' its collected exclusion names to CSSharedFunctions.ValidateInternalAnswers.
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary
    ''' <summary>
    ''' Chooses which hardware answers are visible, and may move or release the current answer.
    ''' WindowHardware is passed ByRef, but the method only changes its members and never reassigns
    ''' it. Returns at once on Nothing, so nothing is hidden or validated in that case.
    ''' </summary>
    Private Sub Filter_WindowHardwareQuestion(ByVal SourceWindow As AWindow, ByRef WindowHardware As Question)

        'Window Hardware Filter - Part 1

        'Exit if we didn't get a valid question
        If WindowHardware Is Nothing Then Exit Sub

        ' Answer backend names collected along the way and handed to
        ' CSSharedFunctions.ValidateInternalAnswers at the end; adding a name here does not by
        ' itself change that answer's visibility.
        Dim al_ExcludedAnswers As New List(Of String)

        Dim blnIsCasement As Boolean
        Dim blnIsCasementBow As Boolean
        Dim blnIsCasementBay As Boolean
        Dim blnIsAwning As Boolean
        Dim blnIsInswingCasement As Boolean
        Dim blnIsInswingFrenchCasement As Boolean
        Dim blnIsImpact As Boolean
        Dim blnIsUltra As Boolean
        Dim blnIsForgent As Boolean
        Dim blnIsVivante As Boolean
        Dim blnIsVistaLuxeAL As Boolean
        Dim blnIsRectangle As Boolean
        Dim blnIsVinyl As Boolean
        Dim blnIsDevServer As Boolean
        Dim blnIsXLCasement As Boolean

        Dim blnIsFrenchCasement As Boolean
        ' Set to True only when the Model answer contains "Push Out", which also matches "EP Push
        ' Out".
        Dim blnIsPushOut As Boolean = False
        ' Starts False and is set only by the glass sub-unit loop below.
        Dim blnIsLamGlass As Boolean

        Dim blnIsComponentParts As Boolean
        Dim blnIsComponentPartsHardware As Boolean
        Dim blnIsSpringScreenConversionKit As Boolean
        Dim blnIsComponentPartsStopOperatorCover As Boolean

        Dim strWindowSeries As String
        Dim strHWAccessory As String
        Dim strStandardQuestionDefault As String
        ' An empty value means no branch chose a code; the lookup loop is then skipped and answer
        ' visibility is left as it was on entry.
        Dim strWindowHardwareDefaultAnswer As String = ""
        Dim strWindowOperation As String
        Dim strGlassType As String
        Dim strQAAnswer As String
        Dim strLookupAttributeReturn As String = ""
        Dim strSubUnitLookupAttributeReturn As String
        ' A "YES"/"NO" flag, set to "YES" only by the easy access check and read once by the
        ' inswing branches.
        Dim strNoExtStopsValidation As Object = "NO"

        Dim windowType As WindowTypes
        Dim winHeight As Single
        Dim SubUnit As AWindow

        '*****************************************************************************
        'GET CHARACTERISTICS
        '*****************************************************************************
        blnIsCasement = CSSharedFunctions.CC_IsCasement(SourceWindow)
        blnIsFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(SourceWindow)
        blnIsCasementBow = CSSharedFunctions.CC_IsCasementBow(SourceWindow)
        blnIsCasementBay = CSSharedFunctions.CC_IsCasementBay(SourceWindow)
        blnIsAwning = CSSharedFunctions.CC_IsAwning(SourceWindow)
        blnIsInswingCasement = CSSharedFunctions.CC_IsInswingCasement(SourceWindow)
        blnIsInswingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(SourceWindow)
        blnIsImpact = CSSharedFunctions.CC_IsImpact(SourceWindow)
        blnIsUltra = CSSharedFunctions.CC_IsUltra(SourceWindow)
        blnIsForgent = CSSharedFunctions.CC_IsForgent(SourceWindow)
        blnIsVivante = CSSharedFunctions.CC_IsVivante(SourceWindow)
        blnIsVistaLuxeAL = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        blnIsRectangle = CSSharedFunctions.CC_IsRectangle(SourceWindow)
        blnIsVinyl = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        blnIsDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        blnIsXLCasement = CSSharedFunctions.CC_IsXLCasement(SourceWindow)
        blnIsLamGlass = False

        blnIsComponentParts = CSSharedFunctions.CC_IsComponentParts(SourceWindow)
        blnIsComponentPartsHardware = CSSharedFunctions.CC_IsComponentPartsHardware(SourceWindow)
        blnIsSpringScreenConversionKit = CSSharedFunctions.CC_IsSpringScreenConversionKit(SourceWindow)
        blnIsComponentPartsStopOperatorCover = CSSharedFunctions.CC_IsComponentPartsStopsOperatorCover(SourceWindow)

        '*****************************************************************************
        'GET ANSWERS TO QUESTIONS
        '*****************************************************************************
        'Get Model answer
        strStandardQuestionDefault = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)

        'Get Unit Type answer
        strHWAccessory = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)

        'Get Series Name
        strWindowSeries = SourceWindow.SeriesName.ToString

        'Get Window Performance answer
        strWindowOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)

        'Get Glass Type answer
        strGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass", True)

        'Get Glass Thickness answer
        strQAAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Thickness", True)

        'Get Sub Unit Glass Type answer
        strSubUnitLookupAttributeReturn = ""
        ' Stops at the first glass sub-unit whose Glass Type answer contains "Lami"
        ' (case-sensitive). Non-glass sub-units are skipped, and a window with no glass sub-units
        ' leaves the flag False.
        For Each SubUnit In SourceWindow.SubUnits
            'Must first check if glass type is laminated
            If SubUnit.SubUnitType = SubUnitTypes.Glass Then
                strSubUnitLookupAttributeReturn = CSSharedFunctions.GetQuestionCurrentBackEndValue(SubUnit, "Glass", "Glass Type", True)
                If strSubUnitLookupAttributeReturn.Contains("Lami") Then
                    blnIsLamGlass = True
                    Exit For
                End If
            End If


        Next

        '*****************************************************************************
        'GET WINDOW PROPERTIES
        '*****************************************************************************
        windowType = SourceWindow.WindowType

        'Get winHeight
        winHeight = SourceWindow.Height
        ' winHeight starts as the window height and is replaced by the "Frame Short Side"
        ' dimension only when that dimension exists, is visible and is above zero. For example,
        ' Height 40 with a visible short side of 30 gives 30. It is used only for the push out
        ' height threshold below.
        If SourceWindow.Dimensions IsNot Nothing Then
            Dim dimFrameMinSide As Dimension = SourceWindow.Dimensions("Frame Short Side")
            If dimFrameMinSide IsNot Nothing Then
                If dimFrameMinSide.Visible AndAlso dimFrameMinSide.Value > 0 Then winHeight = dimFrameMinSide.Value
            End If
        End If

        'Window Hardware Filter - Part 2

        '*****************************************************************************
        'SET FILTERING LOGIC
        '*****************************************************************************
        'First, determine if window is push out
        If strStandardQuestionDefault.Contains("Push Out") Then blnIsPushOut = True


        'Determine if an Easy Access Casement can be ordered with "No" extended stops
        If (blnIsInswingCasement Or blnIsInswingFrenchCasement) And Not blnIsPushOut And SourceWindow.Height < 21.125 And SourceWindow.Width <> -1 And SourceWindow.Height <> -1 Then
            ' Needs an inswing casement or inswing French casement that is not push out and is
            ' under 21.125 high. Width and height of -1 are ruled out explicitly, because a height
            ' of -1 would otherwise pass the under-21.125 test.
            strNoExtStopsValidation = "YES"
        End If

        '2. All other window styles should include the standard answers.
        'Added Ultra window
        If blnIsVistaLuxeAL Then
            ' Branches are tested in order and only the first match assigns a code, so VistaLuxe
            ' AL and then Vivante take priority over every shape and operation test below.
            strWindowHardwareDefaultAnswer = "VLAL1"

        ElseIf blnIsVivante Then  'Vivante
            strWindowHardwareDefaultAnswer = "ARI2"

        ElseIf Not blnIsPushOut And (blnIsImpact Or SourceWindow.Width > 48 Or SourceWindow.Height > 36 Or strWindowOperation = "High Performance" And (SourceWindow.Width > 36 Or SourceWindow.Height > 24)) And blnIsAwning And Not blnIsXLCasement And Not blnIsForgent Then  'Awning
            'Window is Awning or Window is not Impact, PO, or OX and is not High Performance Awning
            strWindowHardwareDefaultAnswer = "COA2"
            'New Logic
        ElseIf blnIsAwning And Not blnIsPushOut And blnIsUltra And Not blnIsXLCasement Then
            ' The size test before this is an awning that is not push out, XL or Forgent, and is
            ' either impact, wider than 48, taller than 36, or "High Performance" with width over
            ' 36 or height over 24. And binds tighter than Or, so only the High Performance
            ' alternative carries the size limits. For example, a 40 x 30 High Performance awning
            ' matches on width 40 > 36 and gets COA2. This branch also gives COA2 to any remaining
            ' Ultra awning.
            strWindowHardwareDefaultAnswer = "COA2"
        ElseIf blnIsAwning And blnIsXLCasement Then
            strWindowHardwareDefaultAnswer = "COA3"
            'End New Logic

        ElseIf (blnIsPushOut And blnIsImpact) Then  'Push Out
            ' Every earlier awning branch needs either not push out or XL, so a non-XL push out
            ' impact awning stops here with PO3 and never reaches the push out awning branch.
            strWindowHardwareDefaultAnswer = "PO3"

            'Inswing Casements and Inswing French Casements
        ElseIf (blnIsInswingCasement Or blnIsInswingFrenchCasement) And strNoExtStopsValidation = "YES" Then
            ' The flag already implies not push out, so easy access inswing units get IC1, and all
            ' other non-push-out inswing units fall through to IC2.
            strWindowHardwareDefaultAnswer = "IC1"
        ElseIf (blnIsInswingCasement Or blnIsInswingFrenchCasement) And Not blnIsPushOut Then
            strWindowHardwareDefaultAnswer = "IC2"


        ElseIf blnIsPushOut And Not blnIsInswingCasement And Not blnIsInswingFrenchCasement And Not blnIsFrenchCasement And Not blnIsAwning Then 'Push Out
            ' Uses winHeight, so a visible frame short side takes precedence over the raw height.
            ' A rectangle with winHeight 30 gets PO4, and one with winHeight 34 or more gets PO1;
            ' non-rectangles get the "-R" forms.
            If winHeight < 34 Then
                If blnIsRectangle Then
                    strWindowHardwareDefaultAnswer = "PO4"
                Else
                    strWindowHardwareDefaultAnswer = "PO4-R"
                End If
            Else
                If blnIsRectangle Then
                    strWindowHardwareDefaultAnswer = "PO1"
                Else
                    strWindowHardwareDefaultAnswer = "PO1-R"
                End If
            End If

        ElseIf blnIsPushOut And blnIsAwning Then 'Push Out Awning
            ' The width threshold is strict: 35.9 wide gives POA4, and exactly 36 gives POA1.
            If SourceWindow.Width < 36 Then
                strWindowHardwareDefaultAnswer = "POA4"
            Else
                strWindowHardwareDefaultAnswer = "POA1"
            End If

        ElseIf blnIsFrenchCasement And (strStandardQuestionDefault = "Push Out" Or strStandardQuestionDefault = "EP Push Out") And blnIsRectangle Then
            ' Model must equal "Push Out" or "EP Push Out" exactly here, unlike the Contains test
            ' that set the push out flag. Non-impact push out French casements land in this branch
            ' or the next one, because the general push out branch excludes them.
            strWindowHardwareDefaultAnswer = "PO2"

            'Window Hardware Filter - Part 3 - The Next Generation
        ElseIf blnIsFrenchCasement And (strStandardQuestionDefault = "Push Out" Or strStandardQuestionDefault = "EP Push Out") And Not blnIsRectangle Then
            strWindowHardwareDefaultAnswer = "PO3"

        ElseIf (blnIsCasement Or blnIsFrenchCasement) And Not blnIsRectangle And windowType <> WindowTypes.Octagon And (strStandardQuestionDefault = "Crank Out" Or strStandardQuestionDefault = "EP Crank Out") Or blnIsCasement And SourceWindow.Width < 16 And SourceWindow.Width <> -1 And Not strHWAccessory = ("Sash Only") Then
            ' And binds tighter than Or, so this matches two separate cases. The first is a
            ' non-rectangular, non-octagon casement or French casement with a Crank Out or EP
            ' Crank Out model. The second is any casement narrower than 16 (width not -1) whose
            ' Unit Type is not "Sash Only". For example, a rectangular 14-wide casement with Unit
            ' Type "Frame Only" gets CO1-R.
            strWindowHardwareDefaultAnswer = "CO1-R"

        ElseIf (blnIsCasement Or blnIsFrenchCasement) And Not blnIsRectangle And (strStandardQuestionDefault = "Crank Out" Or strStandardQuestionDefault = "EP Crank Out") Or blnIsCasement And SourceWindow.Width < 16 And SourceWindow.Width <> -1 And strHWAccessory = ("Sash Only") Then
            ' The first alternative repeats the shape and model test without the octagon check or
            ' any Unit Type check. A non-rectangular octagon crank out casement skipped above can
            ' therefore land here, and only the second alternative requires "Sash Only".
            strWindowHardwareDefaultAnswer = "CO1-R-S"

        ElseIf (blnIsCasement Or blnIsCasementBay Or blnIsCasementBow) And Not blnIsRectangle And strStandardQuestionDefault = "XL Crank Out" And Not strHWAccessory = ("Sash Only") Then
            ' Only non-rectangular XL Crank Out units reach these two branches; the Unit Type
            ' answer picks between COXL and COXL-S.
            strWindowHardwareDefaultAnswer = "COXL"
        ElseIf (blnIsCasement Or blnIsCasementBay Or blnIsCasementBow) And Not blnIsRectangle And strStandardQuestionDefault = "XL Crank Out" And strHWAccessory = ("Sash Only") Then
            strWindowHardwareDefaultAnswer = "COXL-S"

            '**************************
        ElseIf ((blnIsCasement Or blnIsCasementBay Or blnIsCasementBow) And (strStandardQuestionDefault = "Crank Out" Or strStandardQuestionDefault = "EP Crank Out" Or strStandardQuestionDefault = "XL Crank Out") And SourceWindow.Width * SourceWindow.Height / 144 <= 21 And SourceWindow.Width <= 36 Or blnIsFrenchCasement Or strStandardQuestionDefault = "XL Crank Out") And Not strHWAccessory = ("Sash Only") Then
            ' The size test compares square feet against 21 and width against 36. For example, 30
            ' x 60 gives 1800 / 144 = 12.5 and qualifies for CO1, while 36 x 96 gives 24 and falls
            ' through to COE1. The trailing Or terms let any French casement or any XL Crank Out
            ' model match regardless of size.
            strWindowHardwareDefaultAnswer = "CO1"

        ElseIf ((blnIsCasement Or blnIsCasementBay Or blnIsCasementBow) And (strStandardQuestionDefault = "Crank Out" Or strStandardQuestionDefault = "EP Crank Out" Or strStandardQuestionDefault = "XL Crank Out") And SourceWindow.Width * SourceWindow.Height / 144 <= 21 And SourceWindow.Width <= 36 Or blnIsFrenchCasement Or strStandardQuestionDefault = "XL Crank Out") And strHWAccessory = ("Sash Only") Then
            ' Same condition as the CO1 branch except that Unit Type must be "Sash Only".
            strWindowHardwareDefaultAnswer = "CO1-S"

        ElseIf (blnIsCasement Or blnIsCasementBay Or blnIsCasementBow) And (strStandardQuestionDefault = "Crank Out" Or strStandardQuestionDefault = "EP Crank Out" Or strStandardQuestionDefault = "XL Crank Out") And Not strHWAccessory = ("Sash Only") Then
            ' Crank out casement-family units that failed the size test above end up here. The -S
            ' variants throughout this chain are used only when Unit Type is "Sash Only".
            strWindowHardwareDefaultAnswer = "COE1"

        ElseIf (blnIsCasement Or blnIsCasementBay Or blnIsCasementBow) And (strStandardQuestionDefault = "Crank Out" Or strStandardQuestionDefault = "EP Crank Out" Or strStandardQuestionDefault = "XL Crank Out") And strHWAccessory = ("Sash Only") Then
            strWindowHardwareDefaultAnswer = "COE1-S"

        ElseIf blnIsAwning And (strStandardQuestionDefault = "Crank Out" Or strStandardQuestionDefault = "XL Crank Out" Or strStandardQuestionDefault = "EP Crank Out") And Not strHWAccessory = ("Sash Only") Then
            ' Awnings only reach this branch when none of the earlier awning branches matched.
            strWindowHardwareDefaultAnswer = "COA1"
        ElseIf blnIsAwning And (strStandardQuestionDefault = "Crank Out" Or strStandardQuestionDefault = "XL Crank Out" Or strStandardQuestionDefault = "EP Crank Out") And strHWAccessory = ("Sash Only") Then
            strWindowHardwareDefaultAnswer = "COA1-S"


        ElseIf (blnIsCasement Or blnIsAwning) And blnIsForgent Then 'Forgent
            ' Forgent gets its code only if no earlier branch matched, because the chain stops at
            ' the first true condition.
            strWindowHardwareDefaultAnswer = "FRGNT"

        End If

        'VistaLuxe
        If SourceWindow.SeriesName = "VistaLuxe Collection" And strStandardQuestionDefault.Contains("Crank Out") Then
            ' Runs after the chain and replaces whatever code it chose, including VLAL1, whenever
            ' the series is "VistaLuxe Collection" and the model contains "Crank Out".
            If blnIsAwning Then
                strWindowHardwareDefaultAnswer = "CO4A"
            Else
                strWindowHardwareDefaultAnswer = "CO4"
            End If
        End If

        'Heritage OC - 109692, 17172
        If (blnIsCasement Or blnIsAwning) And windowType = WindowTypes.Octagon And Not blnIsVivante Then
            ' Octagon casements and awnings other than Vivante are overridden by operation. A
            ' model that is neither crank out nor push out keeps the code chosen above.
            If strStandardQuestionDefault = "Crank Out" Or strStandardQuestionDefault = "XL Crank Out" Or strStandardQuestionDefault = "EP Crank Out" Then
                strWindowHardwareDefaultAnswer = "CO-OCT"
            ElseIf strStandardQuestionDefault = "Push Out" Or strStandardQuestionDefault = "EP Push Out" Then
                strWindowHardwareDefaultAnswer = "PO-OCT"
            End If
        End If

        'Apply Default Answer
        If strWindowHardwareDefaultAnswer <> "" And WindowHardware IsNot Nothing Then

            'Hide all answers as DB changed so many which canbe visible
            WindowHardware.HideAllAnswers()

            'Loop through answers and show them according to default value returned from database
            For Each QAAnswer As Answer In WindowHardware.Answers

                ' Each answer is looked up by the chosen code and its backend name; only the exact
                ' string "True" shows it. Because HideAllAnswers ran first, the visible set is
                ' exactly the answers the lookup approves for this code.
                strLookupAttributeReturn = CommonConstants.PK_LookupAttribute(SourceWindow, "132", strWindowHardwareDefaultAnswer, QAAnswer.BackendName, "-")

                If strLookupAttributeReturn = "True" Then
                    QAAnswer.Visible = True

                    'Add help images for milenix push outs for multipoint and signal point
                    If strStandardQuestionDefault = "Push Out" Or strStandardQuestionDefault = "EP Push Out" Then
                        ' Help images are set only on answers the lookup just made visible, and
                        ' only when the Model is exactly "Push Out" or "EP Push Out".
                        If QAAnswer.BackendName.Contains("Multi-Point Lock") Then
                            QAAnswer.HelpImage = _
                        "QA\Milenix\Images\Hardware\pocasement-multipointlock.jpg"

                        ElseIf QAAnswer.BackendName.Contains("Single Point Lock") Then
                            QAAnswer.HelpImage = _
                        "QA\Milenix\Images\Hardware\pocasement-singlepointlock.jpg"

                        End If
                    End If

                    'Add helper image for VL Crank Out Standard hardware 
                    If SourceWindow.SeriesName = "VistaLuxe Collection" And strStandardQuestionDefault.Contains("Crank Out") Then
                        ' Tied to the same VistaLuxe crank out condition that forced CO4 or CO4A,
                        ' so it only applies alongside those codes.
                        If QAAnswer.BackendName = "Standard" Then
                            QAAnswer.HelpImage = _
                    "QA\Milenix\Images\Hardware\Folding Handle.jpg"
                        End If
                    End If
                End If
            Next
        End If

        'Crank Out Easy Access
        If (strWindowHardwareDefaultAnswer = "COE1" Or strWindowHardwareDefaultAnswer = "COE1-S") And
            strStandardQuestionDefault <> "XL Crank Out" Then
            ' These two answers are forced visible whatever the lookup returned and are also
            ' passed as exclusions. An XL Crank Out model is skipped even when it received COE1.
            WindowHardware.Answers.SetVisible(True, "Standard")
            al_ExcludedAnswers.Add("Standard")
            WindowHardware.Answers.SetVisible(True, "Standard Ashlar Handle w/ Euro Hinges")
            al_ExcludedAnswers.Add("Standard Ashlar Handle w/ Euro Hinges")
        End If

        'Turn on "single arm w/ butt hinges" for Heritage, Ultra, and Classic Series Crank Out casements.  Turn on if the Accessory is "Frame" or "Sash"
        If (strWindowSeries = "Heritage Series" Or strWindowSeries = "Ultra Series" Or strWindowSeries = "Classic Series") And blnIsCasement = True And (strHWAccessory = "Frame Only" Or strHWAccessory = "Sash Only") And strStandardQuestionDefault = "Crank Out" Then
            ' Only shows the answer; it does not hide any other answer or add an exclusion, and it
            ' needs the Model to be exactly "Crank Out".
            WindowHardware.Answers.SetVisible(True, "Single Arm w/ Butt Hinges")
        End If

        'If glass is lami and window is casement and push out then only show Euro hardware
        If blnIsLamGlass = True And blnIsPushOut Then
            ' With laminated glass on a push out casement-family unit (not Vivante), every answer
            ' still visible whose display name lacks "Euro" is hidden. Hidden answers are left as
            ' they are.
            If blnIsCasement Or blnIsCasementBay Or blnIsCasementBow Or blnIsFrenchCasement Then
                If Not blnIsVivante Then
                    For Each QAAnswer As Answer In WindowHardware.Answers
                        If QAAnswer.Visible = True AndAlso Not QAAnswer.DisplayName.Contains("Euro") Then _
                            QAAnswer.Visible = False
                    Next
                End If
            End If

        End If

        'Turn on Marvel electronic operator if window is larger than 48 inches
        If WindowHardware.Answers("Marvel Electronic Operator") IsNot Nothing Then
            If SourceWindow.Width > 48 Or SourceWindow.Height > 48 Or strWindowSeries = "Classic Series" Then
                ' Nothing is shown or hidden here; the answer is only added to the exclusion list,
                ' and only when it exists and the unit is over 48 in either direction or is
                ' Classic Series.
                al_ExcludedAnswers.Add("Marvel Electronic Operator")
            End If
        End If

        'Turn on Marvel electronic operator if window is larger than 48 inches
        If WindowHardware.Answers("Marvel Electronic Operator w/ Euro Hinges") IsNot Nothing Then
            If SourceWindow.Width > 48 Or SourceWindow.Height > 48 Or strWindowSeries = "Classic Series" Then
                ' Same test as the plain Marvel operator, applied to the Euro hinge variant.
                al_ExcludedAnswers.Add("Marvel Electronic Operator w/ Euro Hinges")
            End If
        End If

        'If VistaLuxe window, then hide Evo answer for casements outside 16 to 36 inches wide or for awnings outside the allowed size
        '***************************************************************************************************
        '*
        '* Part 4 of the next generation of code
        '*
        '**************************************************************************************************
        If strWindowSeries = "VistaLuxe Collection" Then

            'EEXCEPTION POLICY:  VSLP-1255 Allow sales to convert spring controllers to either the EVO/Standard Operator
            If strHWAccessory <> "Evo Operator Conversion Kit" Then
                ' Casements outside 16 to 36 wide lose Evo. For example, 15 or 37 hides it, and 16
                ' or 36 keeps it.
                If blnIsCasement Then
                    If SourceWindow.Width < 16 Or SourceWindow.Width > 36 Then
                        WindowHardware.Answers.SetVisible(False, "Evo")
                    End If
                ElseIf blnIsAwning Then
                    ' And binds tighter than Or, so an awning loses Evo if it is under 20 wide,
                    ' over 60 wide, over 42 high, or both over 48 wide and over 36 high. For
                    ' example, 50 x 40 hides Evo, while 50 x 30 keeps it.
                    If SourceWindow.Width < 20 Or SourceWindow.Width > 60 Or SourceWindow.Height > 42 Or
                        SourceWindow.Width > 48 And SourceWindow.Height > 36 Then
                        WindowHardware.Answers.SetVisible(False, "Evo")
                    End If
                End If
            Else
                'EEXCEPTION POLICY:  VSLP-1255 Allow sales to convert spring controllers to either the EVO/Standard Operator
                WindowHardware.HideAllAnswers()
                ' For the Evo conversion kit, everything chosen so far is discarded and Evo is the
                ' only answer shown.
                WindowHardware.Answers.SetVisible(True, "Evo")

            End If

            ' Added for every VistaLuxe window, whichever of the two paths above ran.
            al_ExcludedAnswers.Add("Standard")
        End If

        'Standard Rectangle Single Arm w/ Euro Hinges is now a default answer
        If strWindowHardwareDefaultAnswer = "CO1" OrElse strWindowHardwareDefaultAnswer = "CO1-S" OrElse
            strWindowHardwareDefaultAnswer = "COE1" OrElse strWindowHardwareDefaultAnswer = "COE1-S" Then
            ' Moves a current "Standard w/ Euro Hinges" answer to "Single Arm w/ Euro Hinges" when
            ' that answer exists. This runs before the XL casement hide below, so the new current
            ' answer can end up hidden.
            If Not WindowHardware.CurrentAnswer Is Nothing Then
                If WindowHardware.CurrentAnswerBackendName = "Standard w/ Euro Hinges" AndAlso
                        Not WindowHardware.Answers("Single Arm w/ Euro Hinges") Is Nothing Then
                    WindowHardware.CurrentAnswer = WindowHardware.Answers("Single Arm w/ Euro Hinges")
                End If
            End If
        End If

        ' XL casement-family units lose both single-arm Euro options, whatever the lookup showed.
        If blnIsXLCasement And (blnIsCasement Or blnIsCasementBay Or blnIsCasementBow) Then
            WindowHardware.Answers.SetVisible(False, "Single Arm w/ Euro Hinges")
            WindowHardware.Answers.SetVisible(False, "Ashlar Handle Single Arm w/ Euro Hinges")
        End If

        'Classic Series does not offer the Ashlar handles
        If strWindowSeries = "Classic Series" Then
            ' Hides all three Ashlar handle answers for Classic Series, which runs after the easy
            ' access block may have forced one of them visible.
            WindowHardware.Answers.SetVisible(False, "Ashlar Handle Single Arm w/ Euro Hinges")
            WindowHardware.Answers.SetVisible(False, "Standard Ashlar Handle")
            WindowHardware.Answers.SetVisible(False, "Standard Ashlar Handle w/ Euro Hinges")
        End If

        'Hide all answers if standard vinyl window and not forgent series
        'Modified filtering to account for Forgent Series Awnings for P43 Upgrade
        If blnIsVinyl And Not blnIsForgent Or strHWAccessory = "Screen Only" And Not blnIsAwning Or _
             strHWAccessory = "Grille Only" Or strHWAccessory = "Combination Only" Or _
             strHWAccessory = "Glass Only" Then
            ' And binds tighter than Or. The conditions are vinyl and not Forgent, Screen Only on
            ' a non-awning, or Unit Type Grille Only, Combination Only or Glass Only. Because this
            ' runs after all the show steps, it overrides them.
            WindowHardware.HideAllAnswers()
        End If

        'Make hidden answers visible here to prevent logic conflicts
        If blnIsComponentParts And Not blnIsComponentPartsHardware _
            And Not blnIsSpringScreenConversionKit And Not blnIsComponentPartsStopOperatorCover Then WindowHardware.HideAllAnswers()

        'Open up the Standard Ashlar Handle w/ Euro Hinges answer for Crank Out Easy Access
        If (strWindowHardwareDefaultAnswer = "COE1" Or strWindowHardwareDefaultAnswer = "COE1-S") And
            strStandardQuestionDefault <> "XL Crank Out" Then
            ' These three blocks pass a fixed number to QATranslate_IsTranslateAllowed. When it
            ' allows it and the current answer matches, they set AnsweredBy to None for that
            ' answer.
            If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 31) Then
                If Not WindowHardware.CurrentAnswer Is Nothing Then
                    If WindowHardware.CurrentAnswerBackendName = "Standard Ashlar Handle w/ Euro Hinges" Then
                        WindowHardware.AnsweredBy = AnsweredBy.None
                    End If
                End If
            End If
        End If

        'Open up the standard answer for VL.  Missing from the ABT
        If strWindowSeries = "VistaLuxe Collection" Then
            ' Releases a current "Standard" answer for VistaLuxe even though "Standard" was added
            ' to the exclusion list above.
            If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 34) Then
                If Not WindowHardware.CurrentAnswer Is Nothing Then
                    If WindowHardware.CurrentAnswerBackendName = "Standard" Then
                        WindowHardware.AnsweredBy = AnsweredBy.None
                    End If
                End If
            End If
        End If

        'Switch tall Forgent awnings to the Standard Ashlar Handle
        If strWindowSeries = "Forgent Series" AndAlso blnIsAwning AndAlso SourceWindow.Height > 36 Then
            If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 58) Then
                If Not WindowHardware.CurrentAnswer Is Nothing Then
                    If WindowHardware.CurrentAnswerBackendName = "Standard Ashlar Handle w/ Euro Hinges" Then
                        If WindowHardware.Answers("Standard Ashlar Handle") IsNot Nothing Then
                            ' Tall Forgent awnings (height over 36) are moved from the Euro hinge
                            ' Ashlar handle to the plain one, but only when that answer exists.
                            WindowHardware.CurrentAnswer = WindowHardware.Answers("Standard Ashlar Handle")
                            WindowHardware.AnsweredBy = AnsweredBy.None
                        End If
                    End If
                End If
            End If
        End If

        ' Runs after every visibility and current answer change, with all exclusions collected
        ' above.
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, WindowHardware, al_ExcludedAnswers)

        ' Validates the current answer last, against the final visibility state.
        ValidateCurrentQuestion(WindowHardware, SourceWindow)

    End Sub

    ''' <summary>
    ''' Sets info links and visibility on the four Marvel accessory questions and then validates
    ''' each one. All four are ByRef, but only their members are changed.
    ''' </summary>
    Private Sub Filter_MarvelOptionalHardwareQuestions(ByVal Sourcewindow As AWindow, _
                                                       ByRef MarvelWallSwitches As Question, ByRef MarvelRFReceivers As Question, _
                                                       ByRef MarvelHandheldRemotes As Question, ByRef MarvelRainSensors As Question)
        'The Accessories Question Group should have complete control of these questions.  We just need to provide links.
        If MarvelWallSwitches Is Nothing Then Exit Sub
        ' If any of the four questions is Nothing the method returns before doing anything, so
        ' none of them is validated.
        If MarvelRFReceivers Is Nothing Then Exit Sub
        If MarvelHandheldRemotes Is Nothing Then Exit Sub
        If MarvelRainSensors Is Nothing Then Exit Sub

        ' strUnitType reads the same "Unit Type" answer that the hardware filter reads into
        ' strHWAccessory, and strHardwareAccessory reads the current Window Hardware answer.
        Dim strUnitType As String
        Dim strHardwareAccessory As String
        Dim blnIsFieldService As Boolean

        'Get Window Type answer
        strUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Unit Type", True)

        'Get Window Hardware answer
        strHardwareAccessory = CSSharedFunctions.GetQuestionCurrentBackEndValue(Sourcewindow, "Hardware-Accessories", "Window Hardware", True)

        'Get Window Order type answer
        blnIsFieldService = CSSharedFunctions.CC_IsFieldService(Sourcewindow)

        '*****************************************************************************
        'GET QUESTION ANSWERS
        '*****************************************************************************


        'Add info links for Marvel Operators when available.  

        'Grab the icon from the QINFO Question Bank.  
        'This could easily be pulled out into its own function.
        If strHardwareAccessory.Contains("Marvel Electronic Operator") AndAlso (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit") AndAlso Not blnIsFieldService Then
            'Reset icons
            MarvelWallSwitches.InfoLinkURL = CSSharedFunctions.GetInfoLinkURL("MarvelOperatorInfoLink.pdf")
            ' All four questions get the same info link, tooltip and icon. They are made visible
            ' only when the hardware answer contains "Marvel Electronic Operator", the Unit Type
            ' is "Complete Unit" or "Mull Kit", and the order is not field service. This method
            ' never sets them hidden, so any other visibility comes from elsewhere.
            MarvelRFReceivers.InfoLinkURL = CSSharedFunctions.GetInfoLinkURL("MarvelOperatorInfoLink.pdf")
            MarvelHandheldRemotes.InfoLinkURL = CSSharedFunctions.GetInfoLinkURL("MarvelOperatorInfoLink.pdf")
            MarvelRainSensors.InfoLinkURL = CSSharedFunctions.GetInfoLinkURL("MarvelOperatorInfoLink.pdf")

            MarvelWallSwitches.InfoLinkToolTipMessage = "Marvel Operator Accessories Information"
            MarvelWallSwitches.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"

            MarvelRFReceivers.InfoLinkToolTipMessage = "Marvel Operator Accessories Information"
            MarvelRFReceivers.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"

            MarvelHandheldRemotes.InfoLinkToolTipMessage = "Marvel Operator Accessories Information"
            MarvelHandheldRemotes.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"

            MarvelRainSensors.InfoLinkToolTipMessage = "Marvel Operator Accessories Information"
            MarvelRainSensors.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"

            MarvelWallSwitches.Visible = True
            MarvelRFReceivers.Visible = True
            MarvelHandheldRemotes.Visible = True
            MarvelRainSensors.Visible = True
        End If

        ' Each question is validated whether or not the Marvel condition held, and Nothing is
        ' passed where the hardware filter passes the window.
        ValidateCurrentQuestion(MarvelWallSwitches, Nothing)
        ValidateCurrentQuestion(MarvelRFReceivers, Nothing)
        ValidateCurrentQuestion(MarvelHandheldRemotes, Nothing)
        ValidateCurrentQuestion(MarvelRainSensors, Nothing)
    End Sub

End Class
