' ------------------------------------------------------------------------------------------------

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region "Methods"

    ''' <summary>
    ''' Decides which Frame Thickness answers are visible for SourceWindow, and whether the question
    ''' is visible at all, then settles the current answer and pushes a thickness across the window
    ''' group. It first reads every product flag and backend value it needs. It then runs one
    ''' exclusive If/ElseIf chain that only turns answers on after all were hidden, followed by
    ''' independent override blocks in a fixed order, so a later block can hide what an earlier one
    ''' showed. It returns at once when the question is Nothing.
    ''' </summary>
    Private Sub FilterFrameThickness(ByVal SourceWindow As AWindow, ByRef FrameThickness As Question)

        If FrameThickness Is Nothing Then Return

        ' Product and configuration flags, each assigned once from a CSSharedFunctions predicate
        ' on SourceWindow before any filtering, so every rule below works from the same snapshot.
        Dim AllStatFlag As Boolean
        Dim Compl As Boolean
        Dim ExteriorDoorFlg As Boolean
        Dim FoldingDoorFlg As Boolean
        Dim FSCStyle As Boolean

        Dim FSC_SwingingDoorTransomFlg As Boolean
        Dim FSC_StyleSlidingDoorFlg As Boolean
        Dim HeritageFlg As Boolean
        Dim MultiSashFlag1 As Boolean
        Dim NewKDoorPanelsFlag As Boolean
        Dim PivotDoor As Boolean
        Dim SlidingDoor As Boolean
        Dim SlidingDoorTransom As Boolean
        Dim SwingingDoorTransomFlg As Boolean

        'Task 555 - Changes for Frame Thickness Traditional Only
        Dim TraditionalFlg As Boolean
        Dim UltraFlag As Boolean
        Dim VinylFlag As Boolean
        Dim VivanteFlag As Boolean
        'Task 761 - Changes for Frame Thickness VistaLuxe
        Dim VistaLuxeFlag As Boolean
        Dim VistaLuxeAL As Boolean
        Dim username As Boolean


        ' Get The BackEnd Value
        Dim CurrentFrameThickness As String = String.Empty
        Dim CurrentMaterial As String = String.Empty
        Dim CurrentBackEnd As String = String.Empty
        Dim CurrentFrameStyle As String = String.Empty
        Dim CurrentSidelightOp As String = String.Empty
        Dim CurrentOperation As String = String.Empty
        Dim CurrentSashMaterial As String = String.Empty
        Dim CurrentModel As String = String.Empty

        'Frame Thickness 

        ExteriorDoorFlg = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
        SwingingDoorTransomFlg = CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow)
        FSCStyle = CSSharedFunctions.CC_IsFSCExteriorDoor(SourceWindow)
        FSC_SwingingDoorTransomFlg = CSSharedFunctions.CC_IsFSCSwingingDoorTransom(SourceWindow)
        FoldingDoorFlg = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
        MultiSashFlag1 = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
        SlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
        SlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom(SourceWindow)
        FSC_StyleSlidingDoorFlg = CSSharedFunctions.CC_IsFSCSlidingDoor(SourceWindow)
        AllStatFlag = CSSharedFunctions.CC_IsAllStat(SourceWindow)
        HeritageFlg = CSSharedFunctions.CC_IsHeritage(SourceWindow)
        TraditionalFlg = CSSharedFunctions.CC_IsClassic(SourceWindow)
        UltraFlag = CSSharedFunctions.CC_IsUltra(SourceWindow)
        VistaLuxeFlag = CSSharedFunctions.CC_IsVistaLuxe(SourceWindow)
        NewKDoorPanelsFlag = CSSharedFunctions.CC_IsNewKDoorPanels(SourceWindow)
        VinylFlag = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        VivanteFlag = CSSharedFunctions.CC_IsVivante(SourceWindow)
        PivotDoor = CSSharedFunctions.CC_IsPivotDoor(SourceWindow)
        VistaLuxeAL = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        username = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)

        Compl = CSSharedFunctions.CC_IsComplementaryProducts(SourceWindow)

        ' CurrentFrameThickness is read from the "Panel Thickness" question, not from "Frame
        ' Thickness", so the sliding, transom and door branches select an answer by panel
        ' thickness; "Unit Type" supplies the material and "Frame Type" the backend.
        CurrentFrameThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness", True)
        CurrentMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        CurrentBackEnd = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Type", True)
        CurrentFrameStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Style", True)
        CurrentSidelightOp = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sidelite Operation", True)
        CurrentOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
        CurrentSashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        CurrentModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)


        ' The chain below only turns answers on, so a window that matches no branch ends with
        ' every answer hidden while the question itself may still be visible.
        FrameThickness.Answers.HideAllAnswers()

        'Case 1:
        If (SlidingDoor Or SlidingDoorTransom) And CurrentFrameThickness = "1 3/4""" Then
            ' Only the answer equal to the panel thickness is shown; the Nothing check covers a
            ' collection without that text. For example, a sliding door with a "2 1/4""" panel
            ' fails this test and shows only 2 1/4" at the next branch.
            If FrameThickness.Answers("1 3/4""") IsNot Nothing Then FrameThickness.Answers("1 3/4""").Visible = True
            'Cases 2 and 3:
        ElseIf (SlidingDoor Or SlidingDoorTransom) And CurrentFrameThickness = "2 1/4""" Then
            If FrameThickness.Answers("2 1/4""") IsNot Nothing Then FrameThickness.Answers("2 1/4""").Visible = True
            'Case 4
        ElseIf (SlidingDoor Or SlidingDoorTransom) And Not VinylFlag Then
            ' Sliders and slider transoms with any other panel thickness see every answer unless
            ' vinyl; a vinyl slider falls through to the later branches.
            FrameThickness.Answers.ShowAllAnswers()
        ElseIf VivanteFlag And ExteriorDoorFlg Then
            'Show the New 3"
            FrameThickness.Answers.SetVisible(True, "3""")

            'Case 5
        ElseIf SwingingDoorTransomFlg And CurrentFrameThickness = "1 3/4""" Then
            ' Swinging transoms follow the same panel-matching rule as sliders, but only when the
            ' earlier slider and VivanteFlag door branches did not match.
            If FrameThickness.Answers("1 3/4""") IsNot Nothing Then FrameThickness.Answers("1 3/4""").Visible = True
            'Case 6
        ElseIf SwingingDoorTransomFlg And CurrentFrameThickness = "2 1/4""" Then
            If FrameThickness.Answers("2 1/4""") IsNot Nothing Then FrameThickness.Answers("2 1/4""").Visible = True
            'Case 7
        ElseIf (((ExteriorDoorFlg And (HeritageFlg Or UltraFlag Or VistaLuxeFlag))) Or (VistaLuxeFlag And SwingingDoorTransomFlg And CurrentBackEnd = "Sash Set") Or ((UltraFlag Or HeritageFlg) And SwingingDoorTransomFlg And CurrentModel = "Match Traditional Profile" Or CurrentModel = "Match Inswing Door Profile")) And (CurrentMaterial = "Frame Only") Then
            ' Requires "Frame Only" material and shows everything but 2 3/4", which later blocks
            ' may still change.
            FrameThickness.Answers.ShowAllAnswers()
            'OK show everything except 2 3/4. Enforced rules tell you to go to 2 3/4 when using other models
            FrameThickness.Answers.SetVisible(False, "2 3/4""")
            ' Complementary VistaLuxeFlag doors and transoms lose 2 1/8" here, while
            ' non-complementary ones lose 2 1/4" in split case 2. So after both steps, a
            ' complementary unit keeps 2 1/4" and a non-complementary one keeps 2 1/8".
            If VistaLuxeFlag And (ExteriorDoorFlg Or SwingingDoorTransomFlg) And Compl Then FrameThickness.Answers.SetVisible(False, "2 1/8""")

            'Case 8
        ElseIf (FoldingDoorFlg Or MultiSashFlag1) And (CurrentMaterial = "Screen Only" Or CurrentMaterial = "Frame Only") Then
            ' Folding or multi-slide units sold as screen or frame only get every answer except 2
            ' 3/4".
            FrameThickness.Answers.ShowAllAnswers()
            FrameThickness.Answers.SetVisible(False, "2 3/4""")
            'Cases 9 through 16:
        ElseIf (FoldingDoorFlg Or MultiSashFlag1 Or (((ExteriorDoorFlg And Not (CurrentSidelightOp.Contains("Fixed") And CurrentOperation = "Inswing"))) And (HeritageFlg Or UltraFlag))) And CurrentFrameThickness = "1 3/4""" Then
            ' The door part excludes a sidelite operation containing "Fixed" combined with
            ' "Inswing" operation. Such a door skips this branch and can reach the fixed-sidelite
            ' branch at the end instead. Frame Only doors in these families were already taken by
            ' case 7.
            If FrameThickness.Answers("1 3/4""") IsNot Nothing Then FrameThickness.Answers("1 3/4""").Visible = True
            'Cases 17 through 24:
        ElseIf (FoldingDoorFlg Or MultiSashFlag1 Or ((ExteriorDoorFlg Or SwingingDoorTransomFlg) And (HeritageFlg Or UltraFlag))) And CurrentFrameThickness = "2 1/4""" Then
            ' Shows only the 2 1/4" answer for folding, multi-slide, and Heritage or Ultra doors
            ' and transoms whose panel is 2 1/4".
            If FrameThickness.Answers("2 1/4""") IsNot Nothing Then FrameThickness.Answers("2 1/4""").Visible = True

            'Case 25
        ElseIf ((VistaLuxeFlag) And (ExteriorDoorFlg Or SwingingDoorTransomFlg)) And CurrentFrameThickness = "2 1/8""" And (Not Compl) Then
            ' For VistaLuxeFlag doors and transoms, the panel thickness selects the answer. 2 1/8"
            ' applies only when not complementary, 2 1/4" only when complementary (case 28), and 1
            ' 3/4" in either case.
            If FrameThickness.Answers("2 1/8""") IsNot Nothing Then FrameThickness.Answers("2 1/8""").Visible = True

            'Case 26~27
        ElseIf ((VistaLuxeFlag) And (ExteriorDoorFlg Or SwingingDoorTransomFlg)) And CurrentFrameThickness = "1 3/4""" Then
            If FrameThickness.Answers("1 3/4""") IsNot Nothing Then FrameThickness.Answers("1 3/4""").Visible = True

            'Case 28
        ElseIf ((VistaLuxeFlag) And (ExteriorDoorFlg Or SwingingDoorTransomFlg)) And CurrentFrameThickness = "2 1/4""" And Compl Then
            If FrameThickness.Answers("2 1/4""") IsNot Nothing Then FrameThickness.Answers("2 1/4""").Visible = True

            'Case 29~30
        ElseIf TraditionalFlg And ExteriorDoorFlg Then
            ' Exterior doors with TraditionalFlg get only 1 3/4", whatever the panel thickness.
            If FrameThickness.Answers("1 3/4""") IsNot Nothing Then FrameThickness.Answers("1 3/4""").Visible = True
        ElseIf ((CurrentSidelightOp.Contains("Fixed")) Or (CurrentBackEnd = "Direct Set")) And (ExteriorDoorFlg) And Not VinylFlag Then
            ' The last branch shows every answer for a non-vinyl exterior door with a fixed
            ' sidelite or a "Direct Set" frame type.
            FrameThickness.Answers.ShowAllAnswers()
        End If

        ' For unlocking the frame thickness
        If Not FrameThickness Is Nothing And
           Not (CurrentMaterial = "Complete Unit" Or CurrentMaterial = "Mull Kit" Or CurrentMaterial = "Frame Only" Or FoldingDoorFlg And CurrentMaterial = "Screen Only") Then
            ' The whole question is hidden unless the unit type is Complete Unit, Mull Kit or
            ' Frame Only. Because And binds tighter than Or, "Screen Only" keeps it visible only
            ' for folding units.
            FrameThickness.Visible = False
        End If

        'New K Door Panels
        If CurrentSashMaterial = "Fiberglass" And NewKDoorPanelsFlag Then
            ' A fiberglass sash with NewKDoorPanelsFlag overrides everything above, leaving 1 3/4"
            ' as the only answer switched on.
            FrameThickness.HideAllAnswers()
            FrameThickness.Answers.SetVisible(True, "1 3/4""")
        End If

        'Frame Thickness

        'SPLIT CASE 1
        If UltraFlag And (FSCStyle Or FSC_StyleSlidingDoorFlg) Then FrameThickness.Answers.SetVisible(False, "2 1/4""")
        'SPLIT CASE 2
        If Not (Compl) Then
            ' Runs for every non-complementary window, not only VistaLuxeFlag ones. Non-VistaLuxe
            ' products and VistaLuxe sliders, folding or multi-slide units lose 2 1/8", while
            ' other VistaLuxe products lose 2 1/4".
            If VistaLuxeFlag And Not (MultiSashFlag1 Or FoldingDoorFlg Or SlidingDoor Or SlidingDoorTransom) Then
                FrameThickness.Answers.SetVisible(False, "2 1/4""")
            Else
                FrameThickness.Answers.SetVisible(False, "2 1/8""")
            End If
        End If

        'SPLIT CASE 3
        If Not (Compl) And VistaLuxeFlag And (ExteriorDoorFlg Or SwingingDoorTransomFlg) And CurrentMaterial = "Frame Only" And CurrentOperation = "Outswing" Then
            ' For a non-complementary VistaLuxeFlag outswing frame-only door or transom, the frame
            ' style removes one more size. Tracing a "Flush" door: case 7 shows all but 2 3/4",
            ' split case 2 hides 2 1/4", and this block hides 1 3/4", leaving 2 1/8" among the
            ' standard sizes.
            If CurrentFrameStyle = "Accent" Then
                FrameThickness.Answers.SetVisible(False, "2 1/8""")
            ElseIf CurrentFrameStyle = "Accent Plus" Or CurrentFrameStyle = "Accent 2.0" Or CurrentFrameStyle = "Flush" Then
                FrameThickness.Answers.SetVisible(False, "1 3/4""")
            End If
        End If

        'SPLIT CASE 4
        If CurrentModel = "Viewport" And SlidingDoor Then FrameThickness.Answers.SetVisible(False, "2 1/4""")

        'Split case 5
        If SlidingDoorTransom AndAlso CurrentModel <> "Match Sliding Door Profile" AndAlso Not FrameThickness Is Nothing Then FrameThickness.Visible = False

        ' Split case 6
        If PivotDoor And Not VistaLuxeAL And (CurrentMaterial = "Complete Unit" Or CurrentMaterial = "Frame Only") Then

            ' Pivot doors (not VistaLuxeAL) sold as Complete Unit or Frame Only get 2 3/4" back
            ' even where case 7 or 8 hid it. Because this runs after every hiding block, nothing
            ' below removes it.
            FrameThickness.Answers.SetVisible(True, "2 3/4""")

        End If

        'SPLIT CASE 7 Unlocking the Frame Thickness question


        If Not FrameThickness.CurrentAnswer Is Nothing Then

            'Get the answers
            Dim ans As Answer = FrameThickness.Answers("2 1/8""")
            Dim ans1 As Answer = FrameThickness.Answers("2 1/4""")

            If Not ans Is Nothing AndAlso Not ans1 Is Nothing Then
                ' If filtering hid the selected answer of the 2 1/8"/2 1/4" pair while its partner
                ' stays visible, the selection moves to the partner. No other answers are swapped,
                ' and nothing happens unless both answers exist.
                If FrameThickness.CurrentAnswer Is ans AndAlso _
                   Not ans.Visible AndAlso _
                   ans1.Visible Then

                    FrameThickness.CurrentAnswer = ans1

                ElseIf FrameThickness.CurrentAnswer Is ans1 AndAlso _
                       Not ans1.Visible AndAlso _
                       ans.Visible Then

                    FrameThickness.CurrentAnswer = ans

                End If
            End If

        End If

        ' Called only after every visibility change and the swap, so validation sees the final
        ' answer set; no window is passed, unlike in FilterBasicJambProfile.
        ValidateCurrentQuestion(FrameThickness, Nothing)
        '-------forward frame thickness propogation PD-285 Date 01-07-08
        Dim FrameThickness1 As String = ""
        ' Walks every window of every windowset in the parent group, in collection order. The
        ' first window with a non-empty "Frame Thickness" backend value becomes the source: its
        ' value is kept and its question marked Common_Locked. Every later window with a visible
        ' Frame Thickness question gets that value, Locked and CommonLock_Level_Locked. For
        ' example, with windows A (empty), B ("2 1/4""") and C, A is untouched, B is the source,
        ' and C is set to 2 1/4".
        If Not SourceWindow.ParentWindowset Is Nothing Then
            Dim ParentWindowGroup As WeltaRia.WindowGroup = SourceWindow.ParentWindowset.ParentWindowGroup
            If Not ParentWindowGroup Is Nothing Then
                For Each w As WeltaRia.Windowset In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets
                    For Each ww As WeltaRia.Window In w.Windows
                        Dim backendframethickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(ww, "Unit", "Frame Thickness", True)
                        If FrameThickness1 = "" Then
                            If backendframethickness <> "" Then
                                FrameThickness1 = backendframethickness
                                ww.QuestionGroups("Unit").Questions("Frame Thickness").CommonLocked = CommonLock.Common_Locked
                            End If
                        Else
                            If FrameThickness1 <> "" Then
                                ' The existence and visibility checks keep the value from being
                                ' forced onto windows whose question is missing or hidden by their
                                ' own filtering.
                                If Not ww.QuestionGroups("Unit").Questions("Frame Thickness") Is Nothing Then
                                    If ww.QuestionGroups("Unit").Questions("Frame Thickness").Visible Then
                                        ww.QuestionGroups("Unit").Questions("Frame Thickness").SetCurrentAnswer(FrameThickness1)
                                        ww.QuestionGroups("Unit").Questions("Frame Thickness").Locked = True
                                        ww.QuestionGroups("Unit").Questions("Frame Thickness").CommonLocked = CommonLock.CommonLock_Level_Locked
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Shows the Basic Jamb Profile question only for hung, hung-bay, double or triple slider
    ''' windows whose model is Traditional, Sterling or XL Sterling and whose unit type is Complete
    ''' Unit, Mull Kit or Frame Only. It never sets Visible to False, so any other window keeps
    ''' whatever visibility the question already had. Validation then runs against SourceWindow.
    ''' </summary>
    Private Sub FilterBasicJambProfile(ByVal SourceWindow As AWindow, ByRef BasicJambProfile As Question)

        If BasicJambProfile Is Nothing Then Return

        Dim CurrentModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        Dim CurrentMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)

        Dim DoubleFlg As Boolean
        Dim DoubleBayFlg As Boolean
        Dim SingleFlg As Boolean
        Dim SingleBayFlg As Boolean
        Dim username As Boolean
        Dim DoubleSliderFlg As Boolean
        Dim TripleSliderFlg As Boolean

        DoubleFlg = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
        SingleFlg = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
        DoubleBayFlg = CSSharedFunctions.CC_IsDoubleHungBay(SourceWindow)
        SingleBayFlg = CSSharedFunctions.CC_IsSingleHungBay(SourceWindow)
        username = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        DoubleSliderFlg = CSSharedFunctions.CC_IsDoubleSlider(SourceWindow)
        TripleSliderFlg = CSSharedFunctions.CC_IsTripleSlider(SourceWindow)


        ' All three groups must hold, namely product type, model and unit type; AndAlso skips the
        ' string comparisons once an earlier group fails.
        If (DoubleFlg Or SingleFlg Or DoubleBayFlg Or SingleBayFlg Or DoubleSliderFlg Or TripleSliderFlg) _
            AndAlso (CurrentModel = "Traditional" Or CurrentModel = "Sterling" Or CurrentModel = "XL Sterling") _
            AndAlso (CurrentMaterial = "Complete Unit" Or CurrentMaterial = "Mull Kit" Or CurrentMaterial = "Frame Only") Then
            BasicJambProfile.Visible = True
        End If

        ValidateCurrentQuestion(BasicJambProfile, SourceWindow)

    End Sub

End Class

' ------------------------------------------------------------------------------------------------
