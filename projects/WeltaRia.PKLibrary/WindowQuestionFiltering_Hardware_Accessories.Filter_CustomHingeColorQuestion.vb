' Filters the hardware-accessory questions of a window by turning their visibility and locks on or
' off and adjusting answers, based on backend values read from the same window. Each routine takes
' the window plus the Question objects it governs, and exits early if a required question is
' absent. It then reads the current backend answers through CSSharedFunctions and sets Visible,
' Locked and answers to match. Most paths end by calling ValidateCurrentQuestion on every question
' they touched, so a caller can rely on the questions being checked after each filter pass. The
' screen routine builds a screen-type code step by step, and the order of those steps decides
' which answers stay visible.
Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary

#Region "Hardware-Accessories"
    ''' <summary>
    ''' Shows the custom hinge color questions when the hinge color answer is "Custom Hinge Color".
    ''' Internal users see and edit the approval, while external users only see a locked, read-only
    ''' view of an existing approval. Visible is only ever set to True here, so this routine never
    ''' hides any of these questions.
    ''' </summary>
    Private Sub Filter_CustomHingeColorQuestion(ByVal SourceWindow As AWindow, ByRef CustomHingeColor As Question, ByRef CustomHingeColorApproval As Question, ByRef CustomHingeColorApprovedBy As Question, ByRef CustomHingeColorApprovedByNotes As Question, ByRef CustomHingeColorVendor As Question, ByRef CustomHingeColorVendorPartNumber As Question, ByRef CustomHingeColorVendorQuote As Question, ByRef CustomHingeColorListAddon As Question, ByRef CustomHingeColorShipListAddon As Question, ByRef CustomHingeColorLeadTime As Question)
        'Filter Custom Hinge Color Question in Hardware-Accessories
        If CustomHingeColor Is Nothing Then Exit Sub
        If CustomHingeColorApproval Is Nothing Then Exit Sub
        If CustomHingeColorApprovedBy Is Nothing Then Exit Sub
        If CustomHingeColorApprovedByNotes Is Nothing Then Exit Sub
        If CustomHingeColorVendor Is Nothing Then Exit Sub
        If CustomHingeColorVendorPartNumber Is Nothing Then Exit Sub
        If CustomHingeColorVendorQuote Is Nothing Then Exit Sub
        If CustomHingeColorListAddon Is Nothing Then Exit Sub
        If CustomHingeColorShipListAddon Is Nothing Then Exit Sub
        If CustomHingeColorLeadTime Is Nothing Then Exit Sub

        Dim sHingeColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hinge Color", True)

        If sHingeColor = "Custom Hinge Color" Then
            CustomHingeColor.Visible = True
            CustomHingeColorVendor.Visible = True
            CustomHingeColorVendorPartNumber.Visible = True

            ' Internal users get the approval question and the pricing and vendor details.
            ' External users go to the Else branch, which can only reveal the approved-by pair in
            ' a locked state.
            If CSSharedFunctions.CC_IsInternal(SourceWindow) Then
                CustomHingeColorApproval.Visible = True
                Dim sCustomHingeColorApproval As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Hinge Color Approval", True)
                Dim sCustomHingeColorApprovedBy As String
                If (CustomHingeColorApprovedBy IsNot Nothing) Then
                    sCustomHingeColorApprovedBy = CustomHingeColorApprovedBy.CurrentStringValue
                    If sCustomHingeColorApproval = "Yes" Then
                        CustomHingeColorApprovedBy.Visible = True
                        CustomHingeColorApprovedBy.Locked = True
                        CustomHingeColorApprovedBy.CommonLocked = CommonLock.Locked
                        ' The stamp is written only when the field is empty, so later filter
                        ' passes keep the original approver and time instead of overwriting them.
                        If sCustomHingeColorApprovedBy = "" Then
                            CustomHingeColorApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        End If

                        ' Notes stay editable for internal users only; the external branch below
                        ' shows the same question locked.
                        CustomHingeColorApprovedByNotes.Visible = True
                        CustomHingeColorApprovedByNotes.Locked = False
                        CustomHingeColorApprovedByNotes.CommonLocked = CommonLock.Unlocked

                        'Mimic lock values for vendor, listaddon, shiplistaddon, and leadtime since they are all locked to external users
                        CustomHingeColorVendorQuote.Visible = True
                        CustomHingeColorListAddon.Visible = True
                        CustomHingeColorShipListAddon.Visible = True
                        CustomHingeColorLeadTime.Visible = True
                    ElseIf sCustomHingeColorApproval = "No" Then
                        ' A "No" answer clears the stamp, so approving again later writes a fresh
                        ' one. Any other approval value leaves the stamp as it is.
                        CustomHingeColorApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' The approval is read with False as the last argument here, unlike the internal
                ' branch, which passes True.
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Hinge Color Approval", False) = "Yes" Then
                    CustomHingeColorApprovedBy.Visible = True
                    CustomHingeColorApprovedBy.Locked = True
                    CustomHingeColorApprovedBy.CommonLocked = CommonLock.Locked

                    CustomHingeColorApprovedByNotes.Visible = True
                    CustomHingeColorApprovedByNotes.Locked = True
                    CustomHingeColorApprovedByNotes.CommonLocked = CommonLock.Locked
                End If
            End If
        End If

        ' Validation runs whether or not the hinge color is custom, so questions left hidden are
        ' still checked on every pass.
        ValidateCurrentQuestion(CustomHingeColor)
        ValidateCurrentQuestion(CustomHingeColorApproval)
        ValidateCurrentQuestion(CustomHingeColorApprovedBy)
        ValidateCurrentQuestion(CustomHingeColorApprovedByNotes)
        ValidateCurrentQuestion(CustomHingeColorVendor)
        ValidateCurrentQuestion(CustomHingeColorVendorPartNumber)
        ValidateCurrentQuestion(CustomHingeColorVendorQuote)
        ValidateCurrentQuestion(CustomHingeColorListAddon)
        ValidateCurrentQuestion(CustomHingeColorShipListAddon)
        ValidateCurrentQuestion(CustomHingeColorLeadTime)
    End Sub

    ''' <summary>
    ''' Shows the spring-hinge count question only for new K door panels with a steel sash and
    ''' spring hinges. For two call heights it also hides the answer "3".
    ''' </summary>
    Private Sub Filter_NumberOfSpringHingesQuestion(ByVal SourceWindow As AWindow, ByRef NumberOfSpringHinges As Question)

        If NumberOfSpringHinges Is Nothing Then Exit Sub

        Dim bNewKDoorPanels As Boolean
        Dim oCallWidth As Dimension = SourceWindow.Dimensions("Call Width")
        Dim oCallHeight As Dimension = SourceWindow.Dimensions("Call Height")
        Dim sCallHeight As String = ""
        ' The call height text is read only when both call dimensions have an answer. Otherwise
        ' sCallHeight stays "" and the answer "3" is never hidden.
        If oCallWidth.CurrentAnswer IsNot Nothing AndAlso oCallHeight.CurrentAnswer IsNot Nothing Then
            sCallHeight = SourceWindow.Dimensions("Call Height").CurrentAnswer.DisplayName
        End If

        Dim sSashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        Dim sHingeType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hinge Type", True)

        bNewKDoorPanels = CSSharedFunctions.CC_IsNewKDoorPanels(SourceWindow)

        ' All three conditions must hold to reveal the question. The method never sets Visible to
        ' False, so a question that failed these tests keeps the visibility it already had.
        If bNewKDoorPanels And sSashMaterial.Contains("Steel") And sHingeType = "Spring Hinges" Then
            NumberOfSpringHinges.Visible = True
        End If

        ' For example, a call height answer whose DisplayName is "6-8" hides answer "3" even when
        ' the question itself is not visible.
        If sCallHeight = "6-8" Or sCallHeight = "7-0" Then
            NumberOfSpringHinges.Answers.SetVisible(False, "3")
        End If

        ValidateCurrentQuestion(NumberOfSpringHinges)
    End Sub


    ''' <summary>
    ''' Works out a screen-type code from the window's shape, series, model, casing and unit type.
    ''' It then shows only the screen answers that lookup attribute 136 allows for that code,
    ''' removes retractable screens outside size limits, and remaps or hides answers for certain
    ''' unit types. Screen.Visible is only ever set to False here, never to True.
    ''' </summary>
    Private Sub Filter_DHScreen(ByVal SourceWindow As AWindow, ByRef Screen As Question)
        'Filter Screen Question in Hardware-Accessories

        If Screen Is Nothing Then Exit Sub

        ' Start - Pop Screen and other related conditions

        Dim bStatic, bCasement, bQtr_Round, bTrapezoid As Boolean, bHalf_Round, bGothic_Atop As Boolean
        Dim bArch_Circle, bArch_Ellipse_V, bArch_Ellipse_H, bJalouste_V As Boolean, bJalouste_H, bQ_Circle, bQ_Ellipse As Boolean
        Dim bSections_With_Sash, b1_Lt_Cottage, bDouble_Hung, bTriple_Slider, bPop_Screen As Boolean, sPopUp_Prep As String
        Dim bQuad_Slider, bArch_Gothic, bGothic_Ogee, bEyebrow, bPicture, bPicture_Slider, bDouble_Slider As Boolean
        Dim bDouble_Hung_Bay, bSingle_Hung_Bay, bAll_Stationary, bScreen_Rectangle As Boolean
        Dim bSingle_Slider, bSingle_Sliding, bDouble_Sliding, bTriple_Sliding, bQuad_Sliding, bSingle_Hung As Boolean
        Dim bForgentSlidingWindow As Boolean = False
        Dim bForgentTripleSlidingWindow As Boolean = False
        Dim bSterlingScreens As Boolean = False
        Dim bMajestaScreens As Boolean = False
        Dim bNoCasing As Boolean = False
        Dim bPocketWindow As Boolean = False
        Dim bProvidingAllInfo As Boolean = False
        Dim bForceSterlingOnly As Boolean = False
        Dim bForceMajestaOnly As Boolean = False
        Dim bDoubleScreen As Boolean = False
        Dim bFixedScreen As Boolean = False
        Dim bVisible As Boolean = False
        Dim sPopUp_Screen_Type As String = ""

        Dim sTopRail As String
        Dim sScreenCasing As String = ""
        Dim sWindowType As String = ""
        Dim sMandullType As String = ""
        Dim sModel As String = ""
        Dim sVintage As String = ""
        Dim sHinging As String = ""
        Dim sReturnList As String
        Dim sString As String = ""

        'Pocket Windows

        bPocketWindow = CSSharedFunctions.CC_IsPocketWindow(SourceWindow)

        'Call Screens for windows with vertically intersecting muntins
        bDouble_Hung = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
        ' Each CC_Is flag is evaluated separately. Several can be True at once, and the ordered
        ' ElseIf chain below decides which one wins.
        bDouble_Slider = CSSharedFunctions.CC_IsDoubleSlider(SourceWindow)
        bTriple_Slider = CSSharedFunctions.CC_IsTripleSlider(SourceWindow)
        bSingle_Slider = CSSharedFunctions.CC_IsSingleSlider(SourceWindow)
        bSingle_Sliding = CSSharedFunctions.CC_IsSingleSliding(SourceWindow)
        bDouble_Sliding = CSSharedFunctions.CC_IsDoubleSliding(SourceWindow)
        bTriple_Sliding = CSSharedFunctions.CC_IsTripleSliding(SourceWindow)
        bQuad_Sliding = CSSharedFunctions.CC_IsQuadSliding(SourceWindow)
        bSingle_Hung = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
        bPicture_Slider = CSSharedFunctions.CC_IsPictureSlider(SourceWindow)
        bDouble_Hung_Bay = CSSharedFunctions.CC_IsDoubleHungBay(SourceWindow)
        bSingle_Hung_Bay = CSSharedFunctions.CC_IsSingleHungBay(SourceWindow)

        'Call Screen for Static
        bAll_Stationary = CSSharedFunctions.CC_IsAllStat(SourceWindow)
        bScreen_Rectangle = CSSharedFunctions.CC_IsRectangle(SourceWindow)
        bForgentSlidingWindow = CSSharedFunctions.CC_IsForgentSlidingWindow(SourceWindow)
        bForgentTripleSlidingWindow = CSSharedFunctions.CC_IsForgentTripleSlidingWindow(SourceWindow)

        'Pops
        sHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)

        ' Hiding for sash kits does not end the method, so answer filtering and validation still
        ' run on the hidden question.
        If CSSharedFunctions.CC_IsSashKit(SourceWindow) Then
            Screen.Visible = False
        End If

        'Show screen question if any of the above conditions are met
        If Not (bDouble_Hung Or bDouble_Slider Or bTriple_Slider Or bSingle_Hung Or bSingle_Slider Or bPicture_Slider Or bForgentSlidingWindow Or bForgentTripleSlidingWindow Or
                bDouble_Hung_Bay Or bSingle_Hung_Bay Or bPocketWindow Or bSingle_Sliding Or bDouble_Sliding Or bTriple_Sliding Or bQuad_Sliding) Or bAll_Stationary Then

            ' Leaves without validating when the window is none of the listed sliding, hung or
            ' pocket shapes. It also leaves when every sash is stationary, because that test sits
            ' outside the Not and overrides the shape flags.
            Exit Sub

        End If

        sModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        ' Casing is read from the parent wrapping, not from the window, so it reflects the
        ' assembly-level exterior casing answer.
        sScreenCasing = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWindow.ParentWrapping, VSAWrapping),
                                                        "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        sWindowType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        sMandullType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
        sVintage = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True)

        ' A fixed-screen series sends most shapes toward the SC2 and SC3 branches and later the
        ' "-KVW" suffix, because the SC1, SC1-HC and SC12 branches all require bFixedScreen to be
        ' False.
        If SourceWindow.SeriesName.ToString.Contains("Windquest") Or SourceWindow.SeriesName.ToString.Contains("Latitude") Or SourceWindow.SeriesName.ToString.Contains("Forgent") Then
            bFixedScreen = True
        End If

        ' Only the first matching series name sets a flag. A series reaching the "Latitude" test
        ' here is one that contained none of the three earlier names.
        If SourceWindow.SeriesName.ToString.Contains("Heritage") Then
            bSterlingScreens = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Classic") Then
            bMajestaScreens = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Ultra") Then
            bForceSterlingOnly = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Latitude") Then
            bForceMajestaOnly = True
        End If

        ' Only the two bay window types listed set bDoubleScreen, which steers the chain toward
        ' SC1-HC, SC2 or SC3.
        Select Case SourceWindow.WindowType
            Case WindowTypes.UF_And_LF_DH_Bay_Right,
                WindowTypes.UF_And_LF_DH_Bay_Left
                bDoubleScreen = True
        End Select

        'Determine Screen Type based on Frame
        If bDouble_Sliding Then
            ' The first matching branch wins. Sliding types are tested before any series or model
            ' rule, so double sliding always starts as SC10 and the other sliding types as SC12.
            sPopUp_Screen_Type = "SC10"
        ElseIf bSingle_Sliding Or bTriple_Sliding Or bQuad_Sliding Then
            sPopUp_Screen_Type = "SC12"

        ElseIf bFixedScreen = False _
            And bMajestaScreens = False _
            And bDoubleScreen = False _
            And bForceMajestaOnly = False _
            And Not (bSterlingScreens And sScreenCasing = "No Casing") _
            And bPocketWindow = False _
            And sModel <> "Sterling" _
            And sModel <> "XL Sterling" _
            And Not (bForceSterlingOnly And sModel = "Magnum" And bDouble_Hung) _
            And sModel <> "Majesta" Then

            ' This is the general case. It excludes every model, series and casing combination
            ' that a later branch handles, including "Majesta", which is routed to the next
            ' branch.
            sPopUp_Screen_Type = "SC1"

        ElseIf sModel = "Majesta" Then
            ' Only the "Pre-#316" vintage gets the "-MJ" variant; every other vintage of this
            ' model uses plain SC1.
            If sVintage = "Pre-#316" Then
                sPopUp_Screen_Type = "SC1-MJ"
            Else
                sPopUp_Screen_Type = "SC1"
            End If
        ElseIf (bMajestaScreens And Not bTriple_Slider) _
                Or bPocketWindow _
                Or (bForceSterlingOnly And sModel = "Magnum" And bDouble_Hung) Then

            ' Also catches a Magnum double hung in the series that sets bForceSterlingOnly, which
            ' the SC1 branch explicitly excluded.
            sPopUp_Screen_Type = "SC10"

        ElseIf bFixedScreen = False _
                And bTriple_Slider = False _
                And bDoubleScreen = True _
                And Not (bSterlingScreens And sScreenCasing = "No Casing") Then

            sPopUp_Screen_Type = "SC1-HC"

        ElseIf bFixedScreen = False _
                And bMajestaScreens = False _
                And bDoubleScreen = False _
                And bForceMajestaOnly = False _
                And Not (bSterlingScreens And sScreenCasing = "No Casing") _
                And bPocketWindow = False _
                And (sModel = "Sterling" Or sModel = "XL Sterling") Then

            ' The Sterling models land here only when the series is not a no-casing
            ' Sterling-screen case; that case falls through to SC13.
            sPopUp_Screen_Type = "SC12"

        ElseIf bFixedScreen = False _
                And bMajestaScreens = False _
                And bDoubleScreen = False _
                And bForceMajestaOnly = False _
                And bSterlingScreens And sScreenCasing = "No Casing" _
                And bPocketWindow = False _
                And (sModel = "Sterling" Or sModel = "XL Sterling") Then

            sPopUp_Screen_Type = "SC13"

        ElseIf (bSingle_Hung Or bSingle_Hung_Bay Or bSingle_Slider) _
               Or (bTriple_Slider = False _
                    And bDoubleScreen = True _
                    And bSterlingScreens = True _
                    And sScreenCasing = "No Casing") Then

            ' Single hung, single hung bay and single slider reach SC2 only if no earlier branch
            ' matched, for example when bFixedScreen blocked SC1.
            sPopUp_Screen_Type = "SC2"

        ElseIf bDouble_Hung Or bDouble_Hung_Bay Or bFixedScreen = True _
               Or (bTriple_Slider = False _
                And bDoubleScreen = True _
                And bSterlingScreens = False _
                And sScreenCasing = "No Casing") Then

            ' For example, a fixed-screen series double hung fails every earlier branch because
            ' bFixedScreen is True, lands on SC3, and becomes SC3-KVW just below.
            sPopUp_Screen_Type = "SC3"

        ElseIf bTriple_Slider And bFixedScreen = False _
                And Not (bSterlingScreens = True And sScreenCasing = "No Casing") Then

            sPopUp_Screen_Type = "SC10"

        ElseIf bTriple_Slider = True And bSterlingScreens = True And sScreenCasing = "No Casing" Then

            sPopUp_Screen_Type = "SC9"

        ElseIf bPicture_Slider Or bTriple_Slider Then

            ' Last fallback. If nothing matches, the code stays "", and the suffix steps and the
            ' answer lookup are skipped.
            sPopUp_Screen_Type = "SC10-KVW"

        End If

        ' Only SC2 and SC3 gain "-KVW" here. Other codes chosen for fixed-screen windows keep
        ' their plain form.
        If sPopUp_Screen_Type = "SC2" And bFixedScreen = True Then
            sPopUp_Screen_Type = "SC2-KVW"
        ElseIf sPopUp_Screen_Type = "SC3" And bFixedScreen = True Then
            sPopUp_Screen_Type = "SC3-KVW"
        End If

        ' This series check replaces whatever code the chain produced, including the sliding SC10
        ' and SC12 codes.
        If SourceWindow.SeriesName.ToString.Contains("Forgent") And bForgentTripleSlidingWindow Then
            sPopUp_Screen_Type = "SC19-KVW"
        ElseIf SourceWindow.SeriesName.ToString.Contains("Forgent") Then
            sPopUp_Screen_Type = "SC10-KVW"
        End If

        'Determine Screen Type based on Unit Type
        If sPopUp_Screen_Type <> "" Then
            If sWindowType = "Screen Only" Then
                ' For example, SC12 on a "Screen Only" unit becomes "SC12-LS", which is the only
                ' code the anchor step below acts on.
                sPopUp_Screen_Type = sPopUp_Screen_Type & "-LS"
            ElseIf sWindowType = "Sash Only" Or sWindowType = "Glass Only" _
                    Or sWindowType = "Grille Only" Or sWindowType = "Combination Only" Then
                sPopUp_Screen_Type = sPopUp_Screen_Type & "-NS"
            ElseIf sWindowType = "Frame Only" Then
                sPopUp_Screen_Type = sPopUp_Screen_Type & "-FRM"
            End If
        End If

        'Determine Screen Type based on Anchor (Mull Kit - SC12-LS)
        If sPopUp_Screen_Type = "SC12-LS" And bTriple_Sliding And sWindowType = "Screen Only" And sMandullType <> "Center" Then
            sPopUp_Screen_Type = sPopUp_Screen_Type & "-A"
        ElseIf sPopUp_Screen_Type = "SC12-LS" And (bTriple_Sliding Or bQuad_Sliding) _
               And sWindowType = "Screen Only" And sMandullType = "Center" Then

            sPopUp_Screen_Type = sPopUp_Screen_Type & "-B"
        ElseIf sPopUp_Screen_Type = "SC12-LS" And bQuad_Sliding _
               And sWindowType = "Screen Only" _
               And (sMandullType = "Left & Right" Or sMandullType = "Left" Or sMandullType = "Right") Then

            sPopUp_Screen_Type = sPopUp_Screen_Type & "-C"
        End If

        ' Set proper pop screen part numbers on each screen answer
        If sPopUp_Screen_Type <> "" And Screen IsNot Nothing Then
            ' All answers are hidden first, then each answer is re-shown only when the lookup for
            ' this code and the answer's backend name returns exactly "True". Any other result,
            ' including "", leaves it hidden.
            Screen.HideAllAnswers()
            For Each oAnswer As Answer In Screen.Answers
                sPopUp_Prep = CommonConstants.PK_LookupAttribute(SourceWindow, "136", sPopUp_Screen_Type, oAnswer.BackendName, "-")

                If sPopUp_Prep = "True" Then
                    oAnswer.Visible = True
                    If oAnswer.BackendName = "Retractable Screen" Then
                        oAnswer.HelpImage = "QA\Milenix\Images\Screens\SterlingRetractableScreen.jpg"
                    End If
                End If
            Next
        End If

        ' These size checks can only hide "Retractable Screen" after the lookup above. They never
        ' reveal it.
        Dim bAllow_KPopRetractableScreen As Boolean = True
        'KPop Retractable Screen Conditions
        If (sPopUp_Screen_Type = "SC12" Or sPopUp_Screen_Type = "SC13") And Not (bTriple_Sliding Or bQuad_Sliding Or bSingle_Sliding Or bDouble_Sliding) Then
            ' A dimension of -1 skips that check, so an unknown size never blocks the answer. The
            ' allowed range is width 20 to 66 and height 32.4375 to 92.4375.
            If SourceWindow.Width < 20 And SourceWindow.Width <> -1 Then
                bAllow_KPopRetractableScreen = False
            ElseIf SourceWindow.Width > 66 And SourceWindow.Width <> -1 Then
                bAllow_KPopRetractableScreen = False
            ElseIf SourceWindow.Height < 32.4375 And SourceWindow.Height <> -1 Then
                bAllow_KPopRetractableScreen = False
            ElseIf SourceWindow.Height > (99.4375 - 7) And SourceWindow.Height <> -1 Then
                bAllow_KPopRetractableScreen = False
            End If
            If CSSharedFunctions.CC_IsDoubleHungBay(SourceWindow) Or CSSharedFunctions.CC_IsSingleHungBay(SourceWindow) Then
                bAllow_KPopRetractableScreen = False
            End If
            ' Non-rectangular windows always lose the retractable option in this branch, whatever
            ' their size.
            If SourceWindow.Rectangle = False Then
                bAllow_KPopRetractableScreen = False
            End If
            ' The answer may not exist for this question, so it is looked up before it is hidden.
            If Not (Screen.Answers("Retractable Screen") Is Nothing) Then
                If bAllow_KPopRetractableScreen = False Then
                    Screen.Answers("Retractable Screen").Visible = False
                End If
            End If
        ElseIf sPopUp_Screen_Type = "SC12" And (bTriple_Sliding Or bQuad_Sliding Or bSingle_Sliding Or bDouble_Sliding) Then
            ' -999 marks a size that was not computed. Double sliding sets no width, so only its
            ' height is checked.
            Dim iHeight As Single = -999
            Dim iWidth As Single = -999
            If SourceWindow.Height <> -1 Then
                ' For example, a height of 80 gives 76.25, which lies inside the allowed 15 to
                ' 98.25 range.
                iHeight = SourceWindow.Height - (3.75)
            End If
            If SourceWindow.Width <> -1 Then
                If bSingle_Sliding Then
                    ' For example, a width of 30 gives 12.75. That is under 15, so the retractable
                    ' answer is hidden.
                    iWidth = (SourceWindow.Width / 2) - (2.25)
                ElseIf bTriple_Sliding Then
                    iWidth = (SourceWindow.Width / 4) - (2.375)
                ElseIf bQuad_Sliding Then
                    ' Quad sliding with "SAAS" hinging splits the width in two instead of four. A
                    ' width of 72 gives 32.28125, against 15.625 for the quarter split.
                    If sHinging = "SAAS" Then
                        iWidth = (SourceWindow.Width / 2) - (3.71875)
                    Else
                        iWidth = (SourceWindow.Width / 4) - (2.375)
                    End If
                End If
            End If
            If (iHeight > -999 AndAlso (iHeight < 15 Or iHeight > 102 - (3.75))) Then bAllow_KPopRetractableScreen = False
            ' The width limit works out to 15 through 94.125, and the height limit to 15 through
            ' 98.25.
            If (iWidth > -999 AndAlso (iWidth < 15 Or iWidth > 98 - (3.875))) Then bAllow_KPopRetractableScreen = False
            If Not (Screen.Answers("Retractable Screen") Is Nothing) Then
                If bAllow_KPopRetractableScreen = False Then
                    Screen.Answers("Retractable Screen").Visible = False
                End If
            End If
        End If

        'Screen Answer Set Visibility Filtering
        If (bSterlingScreens Or bMajestaScreens) And bDouble_Slider Then
            If Not Screen.CurrentAnswer Is Nothing AndAlso Screen.CurrentAnswerBackendName = "Half Screen" Then
                If Not Screen.Answers("Full Screen") Is Nothing Then
                    Screen.CurrentAnswer = Screen.Answers("Full Screen")
                End If
            End If
            If Not Screen.CurrentAnswer Is Nothing AndAlso Screen.CurrentAnswerBackendName = "Half Screen Prep Only" Then
                If Not Screen.Answers("Full Screen Prep Only") Is Nothing Then
                    Screen.CurrentAnswer = Screen.Answers("Full Screen Prep Only")
                End If
            End If
            If Not Screen.Answers("Half Screen") Is Nothing Then
                Screen.Answers("Half Screen").Visible = False
            End If
            If Not Screen.Answers("Half Screen Prep Only") Is Nothing Then
                Screen.Answers("Half Screen Prep Only").Visible = False
            End If
        End If

        If Screen IsNot Nothing Then
            ' The screen is kept only for screen-only, complete-unit and mull-kit units, and for
            ' frame-only units outside fixed-screen series.
            If Not (sWindowType = "Screen Only" Or sWindowType = "Complete Unit" Or sWindowType = "Mull Kit" Or (sWindowType = "Frame Only" And bFixedScreen = False)) Then
                Screen.Visible = False
            End If
            If bFixedScreen And sWindowType = "Component Part Kit" Then
                Screen.Visible = False
            End If
        End If

        ' On frame-only units, a full-product answer is swapped for its prep-only counterpart. The
        ' swap happens only when that counterpart exists and is still visible after the filtering
        ' above, and the result is marked as answered by the system.
        If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 11) Then
            If sWindowType = "Frame Only" AndAlso Screen.CurrentAnswer IsNot Nothing _
                    AndAlso Not (Screen.CurrentAnswerBackendName = "Half Screen Prep Only" _
                    Or Screen.CurrentAnswerBackendName = "Full Screen Prep Only" _
                    Or Screen.CurrentAnswerBackendName = "No Screen - No Prep" _
                    Or Screen.CurrentAnswerBackendName = "Retractable Screen Prep") Then
                If Screen.CurrentAnswerBackendName = "Retractable Screen" Then
                    If Not Screen.Answers("No Screen - No Prep") Is Nothing AndAlso Screen.Answers("No Screen - No Prep").Visible Then
                        Screen.CurrentAnswer = Screen.Answers("No Screen - No Prep")
                        Screen.AnsweredBy = AnsweredBy.VSASystem
                    End If
                ElseIf Screen.CurrentAnswerBackendName = "Full Screen" Then
                    If Not Screen.Answers("Full Screen Prep Only") Is Nothing AndAlso Screen.Answers("Full Screen Prep Only").Visible Then
                        Screen.CurrentAnswer = Screen.Answers("Full Screen Prep Only")
                        Screen.AnsweredBy = AnsweredBy.VSASystem
                    End If
                ElseIf Screen.CurrentAnswerBackendName = "Half Screen" Then
                    ' A half screen is converted only for the Majesta-screen series on
                    ' double-screen bay windows. Elsewhere the half screen answer stays.
                    If (bMajestaScreens = True And bDoubleScreen = True) Then
                        If Not Screen.Answers("Half Screen Prep Only") Is Nothing AndAlso Screen.Answers("Half Screen Prep Only").Visible Then
                            Screen.CurrentAnswer = Screen.Answers("Half Screen Prep Only")
                            Screen.AnsweredBy = AnsweredBy.VSASystem
                        End If
                    End If
                End If
            End If

            ' This check sits inside the translate-11 block, so it runs only when both
            ' translations are allowed. It marks the existing full screen answer as
            ' system-answered without changing the answer.
            If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 21) Then
                If (bQuad_Sliding) Then
                    If sHinging = "SAAS" Then
                        If Screen.CurrentAnswer IsNot Nothing _
                            AndAlso Screen.CurrentAnswerBackendName = "Full Screen" Then
                            Screen.AnsweredBy = AnsweredBy.VSASystem
                        End If
                    End If
                End If
            End If
        End If

        ' Unlike the other filters, validation here passes the window as well. It runs after every
        ' visibility and answer change above, so it checks the final state.
        ValidateCurrentQuestion(Screen, SourceWindow)
    End Sub

#End Region

End Class
