' Filters the frame style question of one unit window. It decides whether the question is shown,
' which of its answers stay visible and which help picture each answer shows, based on product
' flags and the unit's current answers. The code picks a frame style category from FType1 to
' FType4 using the operation and product kind, and a lookup keyed by that category switches
' answers on. Later steps hide answers by vintage, by complementary status and when a sliding door
' is mulled beside the unit. A translation step may then move an answer to its newer equivalent
' before the validation helpers run, and the final value is spread to VistaLuxe windows in the
' same window group and synced across corner units.
Option Strict Off
Option Explicit On
Imports WeltaRia
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.CommonConstants
Partial Public Class WindowQuestionFiltering_Unit
Inherits VSAPKLibrary

    ''' <summary>
    ''' Flters "TU - Frame Style" question in the Unit Group.
    ''' </summary>
    ''' <param name="SourceWindow">Window to be filtered.</param>
    ''' <param name="FrameStyle">"TU - Frame Style" question to be filtered.</param>
    Private Sub FilterFrameStyle(ByVal SourceWindow As AWindow, ByRef FrameStyle As Question)
        Dim OpenType, FrameType, Vintage As String
        Dim IsAwning, IsCasement, IsExteriorDoor, IsBoxedCornerPost, IsSwingingDoorTransom, IsMultiSlide, IsFoldingDoorOrWindow, IsSlidingDoor, IsSlidingDoorTransom, IsSingleSliding, IsDoubleSliding, IsTripleSliding, IsQuadSliding, IsPivotDoor, IsMiteredCorner As Boolean
        Dim IsSingleOrMullKit, IsVistaLuxePartOrMull As Boolean
        Dim IsFieldService As Boolean
        Dim IsVistaLuxeDirectSet As Boolean
        Dim IsComplementary As Boolean
        Dim IsNonComplementaryUsingComplementarySizing As Boolean
        Dim SLF, SingleOpeningID, Operation, SidelightOperation As String
        Dim UnitType As String = ""
        Dim FrameStyleType As String = ""
        ' MullWindow and MyMull are reused as loop variables by all four side scans below.
        Dim MullWindow As AWindow
        Dim MyMull As Mull
        ' Set to True by the mull scan further down as soon as one matching neighbour is found.
        Dim IsSlidingDoorinUnit As Boolean = False

        'verify the question is valid
        If FrameStyle Is Nothing Then Exit Sub

        'Get Answers
        If SourceWindow.ParentWrapping Is Nothing Then Exit Sub

        ' Holds the answer names that the vintage rules keep as candidates, and is passed to
        ' ValidateInternalAnswers at the end. It stays empty when no frame style category is found
        ' or the vintage branch adds nothing.
        Dim AllFrameStyleQAs As New List(Of String)

        ' Each product flag is computed once here, so the category choice, the help picture choice
        ' and the hiding rules below all test the same state of the window.
        IsFieldService = CC_IsFieldService(SourceWindow)
        IsVistaLuxePartOrMull = CC_IsVistaLuxe(SourceWindow)
        IsVistaLuxeDirectSet = CC_IsVistaLuxeDirectSet(SourceWindow)
        IsMiteredCorner = CC_IsMiteredCorner(SourceWindow)
        IsBoxedCornerPost = CC_IsBoxedCornerPost(SourceWindow)
        IsCasement = CC_IsCasement(SourceWindow)
        IsAwning = CC_IsAwning(SourceWindow)
        IsExteriorDoor = CC_IsExteriorDoor(SourceWindow)
        IsSwingingDoorTransom = CC_IsSwingingDoorTransom(SourceWindow)
        IsMultiSlide = CC_IsMultiSlide(SourceWindow)
        IsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(SourceWindow)
        IsSlidingDoor = CC_IsSlidingDoor(SourceWindow)
        IsSlidingDoorTransom = CC_IsSlidingDoorTransom(SourceWindow)
        IsSingleSliding = CC_IsSingleSliding(SourceWindow)
        IsDoubleSliding = CC_IsDoubleSliding(SourceWindow)
        IsTripleSliding = CC_IsTripleSliding(SourceWindow)
        IsQuadSliding = CC_IsQuadSliding(SourceWindow)
        IsPivotDoor = CC_IsPivotDoor(SourceWindow)

        ' Each call reads the backend value of a question in the "Unit" group. The string
        ' comparisons below depend on these exact backend spellings, such as "Sash Set", "Inswing"
        ' and "Complete Unit".
        UnitType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        FrameType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Type", True)
        Vintage = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True)
        Operation = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
        SidelightOperation = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sidelite Operation", True)
        IsComplementary = CC_IsComplementaryProducts(SourceWindow)
        IsNonComplementaryUsingComplementarySizing = CC_IsNonComplementaryUsingComplementarySizing(SourceWindow)

        'Determine Frame Style Type control value
        FrameStyleType = ""

        ' This only ever sets Visible to True; when the condition fails, the question keeps the
        ' visibility it already had. It needs a VistaLuxe part or mull, one of the six listed unit
        ' types, and none of the sliding, folding, multi-slide or pivot flags.
        If IsVistaLuxePartOrMull = True And _
           (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or _
            UnitType = "Frame Only" Or UnitType = "Sash Only" Or _
            UnitType = "Glass Only" Or UnitType = "Component Part Kit") And Not (IsMultiSlide Or IsFoldingDoorOrWindow Or IsSlidingDoor Or IsSlidingDoorTransom Or IsSingleSliding Or IsDoubleSliding Or IsTripleSliding Or IsQuadSliding Or IsPivotDoor) Then
            FrameStyle.Visible = True
        End If

        'frame style type 1
        If IsCasement Or IsAwning Or _
           (IsExteriorDoor Or IsSwingingDoorTransom And FrameType = "Sash Set") And Operation = "Outswing" Or _
           Operation = "Inswing" And SidelightOperation.Contains("Direct Set") Then

            ' VB's And binds tighter than Or, so this category is reached by a casement, an
            ' awning, an outswing exterior door, an outswing sash-set transom, or any inswing unit
            ' whose sidelight operation contains "Direct Set". Because it is tested first, a
            ' casement that is also a VistaLuxe direct set lands here and never reaches FType2.
            FrameStyleType = "FType1"
            'frame style type 2
        ElseIf IsVistaLuxeDirectSet Then

            ' Reached only by a VistaLuxe direct set that matched none of the type 1 cases.
            FrameStyleType = "FType2"
            'frame style type 3
        ElseIf (IsExteriorDoor Or IsSwingingDoorTransom And FrameType = "Sash Set") And Operation = "Inswing" Then

            ' Covers inswing exterior doors and inswing sash-set transoms; an inswing unit with a
            ' direct-set sidelight was already taken by type 1.
            FrameStyleType = "FType3"
            'frame style type 4
        ElseIf IsSwingingDoorTransom And FrameType = "Direct Set" Then

            ' Covers direct-set transoms. A unit matching none of the four leaves FrameStyleType
            ' empty, which skips all answer filtering below.
            FrameStyleType = "FType4"

        End If

        'Set answers visible.
        If (FrameStyle Is Nothing) = False And FrameStyleType <> "" Then

            ' Every answer starts hidden, so the lookup is the only thing that shows an answer at
            ' this stage. An answer becomes visible when PK_LookupAttribute, called with "322",
            ' the category and the answer's backend name, returns the string "True".
            FrameStyle.HideAllAnswers()

            For Each A As Answer In FrameStyle.Answers

                If CommonConstants.PK_LookupAttribute(SourceWindow, "322", FrameStyleType, A.BackendName, "-") = "True" Then
                    A.Visible = True
                End If

                ' The help picture branches are tested in order and the first true one wins, so a
                ' casement or awning always gets the casement pictures. An answer whose name
                ' matches nothing in its branch keeps its existing HelpImage.
                If IsCasement = True Or IsAwning = True Then
                    If A.BackendName = "Accent" Then
                        A.HelpImage = "QA\Milenix\Images\Frame Style\casement - accent.jpg"
                    ElseIf A.BackendName = "Accent Plus" Or A.BackendName = "Accent 2.0" Then
                        A.HelpImage = "QA\Milenix\Images\Frame Style\casement - accent plus.jpg"
                    ElseIf A.BackendName = "Flush" Then
                        A.HelpImage = "QA\Milenix\Images\Frame Style\casement - flush.jpg"
                    End If
                ElseIf IsVistaLuxeDirectSet = True Then
                    If A.BackendName = "Accent Match Casement/Awning" Then
                        A.HelpImage = "QA\Milenix\Images\Frame Style\direct set - accent.jpg"
                    ElseIf A.BackendName = "Accent Plus" Or A.BackendName = "Accent 2.0" Then
                        A.HelpImage = "QA\Milenix\Images\Frame Style\direct set - accent plus.jpg"
                    ElseIf A.BackendName = "Flush" Then
                        A.HelpImage = "QA\Milenix\Images\Frame Style\direct set - flush.jpg"
                    End If
                ElseIf IsExteriorDoor = True And SidelightOperation.Contains("Direct Set") Then
                    If A.BackendName = "Accent" Then
                        A.HelpImage = "QA\Milenix\Images\Frame Style\door direct set - accent.jpg"
                    ElseIf A.BackendName = "Accent Plus" Or A.BackendName = "Accent 2.0" Then
                        A.HelpImage = "QA\Milenix\Images\Frame Style\door direct set - accent plus.jpg"
                    ElseIf A.BackendName = "Flush" Then
                        A.HelpImage = "QA\Milenix\Images\Frame Style\door direct set - flush.jpg"
                    End If
                ElseIf (IsExteriorDoor = True Or IsSwingingDoorTransom = True And FrameType = "Sash Set") And Operation = "Inswing" Then
                    If A.BackendName = "Universal for Accent/Flush" Then
                        A.HelpImage = "QA\Milenix\Images\Frame Style\inswing door - accent.jpg"
                    ElseIf A.BackendName = "Accent Plus" Or A.BackendName = "Accent 2.0" Then
                        A.HelpImage = "QA\Milenix\Images\Frame Style\inswing door - accent plus.jpg"
                    ElseIf A.BackendName = "Flush" Then
                        A.HelpImage = "QA\Milenix\Images\Frame Style\inswing door - flush.jpg"
                    End If
                ElseIf (IsExteriorDoor = True Or IsSwingingDoorTransom = True And FrameType = "Sash Set") And Operation = "Outswing" Then
                    If A.BackendName = "Accent" Then
                        A.HelpImage = "QA\Milenix\Images\Frame Style\outswing door - accent.jpg"
                    ElseIf A.BackendName = "Accent Plus" Or A.BackendName = "Accent 2.0" Then
                        A.HelpImage = "QA\Milenix\Images\Frame Style\outswing door - accent plus.jpg"
                    ElseIf A.BackendName = "Flush" Then
                        A.HelpImage = "QA\Milenix\Images\Frame Style\outswing door - flush.jpg"
                    End If
                ElseIf IsSwingingDoorTransom = True And FrameType = "Direct Set" Then
                    'nothing visible for Accent Plus or Flush (Accent is not visible at all for Transom)
                    If A.BackendName = "Accent Plus" Or A.BackendName = "Accent 2.0" Then
                        A.HelpImage = "QA\Milenix\Images\Frame Style\direct set - accent plus.jpg"
                    ElseIf A.BackendName = "Flush" Then
                        A.HelpImage = "QA\Milenix\Images\Frame Style\direct set - flush.jpg"
                    End If
                End If
            Next A

            'run though all mulled windows
            IsSlidingDoorinUnit = False

            ' Each side is scanned through the windows its mulls hold on that same side. One
            ' sliding door or sliding door transom on any side is enough to set the flag, and
            ' later matches change nothing.
            If SourceWindow.LeftMulls.Count > 0 Then
                For Each MyMull In SourceWindow.LeftMulls
                    For Each MullWindow In MyMull.LeftWindows
                        If (CC_IsSlidingDoor(MullWindow) Or CC_IsSlidingDoorTransom(MullWindow) = True) Then
                            IsSlidingDoorinUnit = True
                        End If
                    Next MullWindow
                Next MyMull
            End If

            If SourceWindow.RightMulls.Count > 0 Then
                For Each MyMull In SourceWindow.RightMulls
                    For Each MullWindow In MyMull.RightWindows
                        If (CC_IsSlidingDoor(MullWindow) Or CC_IsSlidingDoorTransom(MullWindow) = True) Then
                            IsSlidingDoorinUnit = True
                        End If
                    Next MullWindow
                Next MyMull
            End If

            If SourceWindow.TopMulls.Count > 0 Then
                For Each MyMull In SourceWindow.TopMulls
                    For Each MullWindow In MyMull.TopWindows
                        If (CC_IsSlidingDoor(MullWindow) Or CC_IsSlidingDoorTransom(MullWindow) = True) Then
                            IsSlidingDoorinUnit = True
                        End If
                    Next MullWindow
                Next MyMull
            End If

            If SourceWindow.BottomMulls.Count > 0 Then
                For Each MyMull In SourceWindow.BottomMulls
                    For Each MullWindow In MyMull.BottomWindows
                        If (CC_IsSlidingDoor(MullWindow) Or CC_IsSlidingDoorTransom(MullWindow) = True) Then
                            IsSlidingDoorinUnit = True
                        End If
                    Next MullWindow
                Next MyMull
            End If

            ' This removes the two accent answers after the lookup may have shown them. It runs
            ' before the vintage rules, which only hide answers and never show them again.
            If IsSlidingDoorinUnit = True Then
                'Do not display Accent Plus or Accent 2.0
                FrameStyle.Answers.SetVisible(False, "Accent Plus")
                FrameStyle.Answers.SetVisible(False, "Accent 2.0")
            End If

            ' An empty vintage counts as current construction only outside field service. For
            ' example, Vintage "" with field service fails this test and also fails the ElseIf, so
            ' no vintage-based hiding happens; Vintage "" without field service takes this branch.
            If (Vintage = "" And Not IsFieldService) Or _
            Vintage = "Current Construction" Or _
            Vintage = "#618" Or _
            Vintage = "#719" Or _
            Vintage = "#121" Then
                ' For complementary products the whole universal, accent and flush family is
                ' hidden. Otherwise Accent stays a candidate only for complete units and mull kits
                ' and is hidden for part orders.
                If FrameStyleType = "FType1" Then

                    'hide universal, accent, accent plus and flush
                    If IsComplementary Then
                        FrameStyle.Answers.SetVisible(False, "Universal for Accent/Flush")
                        FrameStyle.Answers.SetVisible(False, "Accent")
                        FrameStyle.Answers.SetVisible(False, "Accent Plus")
                        FrameStyle.Answers.SetVisible(False, "Flush")
                    Else
                        FrameStyle.Answers.SetVisible(False, "Accent Plus")

                        If UnitType = "Complete Unit" Or UnitType = "Mull Kit" Then
                            AllFrameStyleQAs.Add("Accent")
                        Else
                            FrameStyle.Answers.SetVisible(False, "Accent")
                        End If
                    End If
                ElseIf FrameStyleType = "FType2" Then

                    ' The VistaLuxe direct set category follows the same pattern: both
                    ' accent-match answers stay candidates only for complete units and mull kits.
                    FrameStyle.Answers.SetVisible(False, "Accent Plus")

                    If UnitType = "Complete Unit" Or UnitType = "Mull Kit" Then
                        AllFrameStyleQAs.Add("Accent Match Casement/Awning")
                        AllFrameStyleQAs.Add("Accent Match Door")
                    Else
                        FrameStyle.Answers.SetVisible(False, "Accent Match Casement/Awning")
                        FrameStyle.Answers.SetVisible(False, "Accent Match Door")
                    End If
                ElseIf FrameStyleType = "FType3" Then

                    'hide universal, accent, accent plus and accent 2.0
                    If IsComplementary Then
                        FrameStyle.Answers.SetVisible(False, "Universal for Accent/Flush")
                        FrameStyle.Answers.SetVisible(False, "Accent")
                        FrameStyle.Answers.SetVisible(False, "Accent Plus")
                        FrameStyle.Answers.SetVisible(False, "Accent 2.0")
                    Else
                        FrameStyle.Answers.SetVisible(False, "Accent Plus")


                        ' Universal stays only for an inswing sash-set transom. An inswing
                        ' exterior door loses it here even if the lookup showed it.
                        If IsSwingingDoorTransom = True And FrameType = "Sash Set" And Operation = "Inswing" Then
                            AllFrameStyleQAs.Add("Universal for Accent/Flush")
                        Else
                            FrameStyle.Answers.SetVisible(False, "Universal for Accent/Flush")
                        End If
                    End If
                ElseIf FrameStyleType = "FType4" Then
                    FrameStyle.Answers.SetVisible(False, "Accent Plus")

                    If UnitType = "Complete Unit" Or UnitType = "Mull Kit" Then
                        AllFrameStyleQAs.Add("Accent Match Door")
                    Else
                        FrameStyle.Answers.SetVisible(False, "Accent Match Door")
                    End If

                End If
            ElseIf Not (Vintage = "" And IsFieldService) Then
                ' Reached only when Vintage is non-empty and not one of the four listed values.
                ' These units lose Accent 2.0, and the FType3 category also loses Flush.
                If FrameStyleType = "FType1" Or FrameStyleType = "FType2" Or FrameStyleType = "FType4" Then
                    FrameStyle.Answers.SetVisible(False, "Accent 2.0")
                ElseIf FrameStyleType = "FType3" Then
                    FrameStyle.Answers.SetVisible(False, "Accent 2.0")
                    FrameStyle.Answers.SetVisible(False, "Flush")
                End If
            End If
        End If

        ' This block runs only when QATranslate_IsTranslateAllowed passes for this window with the
        ' argument 18. It then either remaps the current answer or clears its answered-by marker.
        If QATranslate_IsTranslateAllowed(SourceWindow, 18) Then
            'this is a cc sdg
            If Not IsFieldService And (UnitType = "Complete Unit" Or UnitType = "Mull Kit") And (SourceWindow.ProductConfiguration <> ProductConfigurations.ComplementaryDoorAndAccentMatchDoor OrElse FrameStyle.CurrentAnswer Is Nothing OrElse Not FrameStyle.CurrentAnswerBackendName.Contains("Accent Match")) Then
                ' For example, a current answer of "Accent Plus" becomes "Accent 2.0" only if that
                ' answer exists and is still visible after the filtering above. If a sliding door
                ' in the unit hid it, the answer is left unchanged.
                If FrameStyle.CurrentAnswer IsNot Nothing AndAlso (FrameStyle.CurrentAnswerBackendName = "Accent" Or FrameStyle.CurrentAnswerBackendName = "Accent Plus" Or FrameStyle.CurrentAnswerBackendName = "Accent Match Casement/Awning" Or FrameStyle.CurrentAnswerBackendName = "Accent Match Door") Then
                    If FrameStyle.Answers("Accent 2.0") IsNot Nothing AndAlso FrameStyle.Answers("Accent 2.0").Visible Then
                        FrameStyle.CurrentAnswer = FrameStyle.Answers("Accent 2.0")
                    End If
                ElseIf FrameStyle.CurrentAnswer IsNot Nothing AndAlso FrameStyle.CurrentAnswerBackendName = "Universal for Accent/Flush" Then
                    ' The universal answer is moved to Flush only when Flush is present and
                    ' visible.
                    If FrameStyle.Answers("Flush") IsNot Nothing AndAlso FrameStyle.Answers("Flush").Visible Then
                        FrameStyle.CurrentAnswer = FrameStyle.Answers("Flush")
                    End If
                End If
            Else
                'this is a cc sdu
                If IsFieldService Or (SourceWindow.ProductConfiguration = ProductConfigurations.ComplementaryDoorAndAccentMatchDoor AndAlso FrameStyle.CurrentAnswer IsNot Nothing AndAlso FrameStyle.CurrentAnswerBackendName.Contains("Accent Match")) Then
                    FrameStyle.AnsweredBy = AnsweredBy.NONE
                End If
            End If
        End If

        ' Both validations run after every hide and remap above, so they work on the final visible
        ' answers and current answer. AllFrameStyleQAs carries the names the vintage rules kept.
        ValidateInternalAnswers(SourceWindow, FrameStyle, AllFrameStyleQAs)
        ValidateCurrentQuestion(FrameStyle, SourceWindow)

        Dim WinSetFrameStyle As String = ""
        ' The loop walks every window of every window set in the source window's group, including
        ' the source window itself, in collection order.
        If SourceWindow.ParentWindowset IsNot Nothing Then
            Dim WinGrp As WindowGroup = SourceWindow.ParentWindowset.ParentWindowGroup
            If WinGrp IsNot Nothing Then
                For Each ws As Windowset In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets
                    For Each win As Window In ws.Windows
                        Dim FrameStyleValue As String = CommonConstants.GetQuestionCurrentBackEndValue(win, "Unit", "Frame Style", True)
                        Dim SetValue As String = ""

                        ' The first window found with a non-empty frame style sets the group value
                        ' and is marked CommonLock.WinSplit. Earlier windows with no answer are
                        ' skipped.
                        If WinSetFrameStyle = "" Then
                            'if yet to be set, set
                            If FrameStyleValue <> "" Then
                                WinSetFrameStyle = FrameStyleValue
                                win.QuestionGroups("Unit").Questions("Frame Style").CommonLocked = CommonLock.WinSplit
                            End If
                        Else
                            'if already set, toss all back
                            If WinSetFrameStyle <> "" Then
                                ' Later windows are changed only when they are VistaLuxe and the
                                ' group value is "Accent Plus" or "Accent 2.0". For example, if
                                ' the first answered window holds "Accent 2.0", a later visible
                                ' VistaLuxe window is set to "Accent 2.0", locked and marked
                                ' CommonLock.Winset; if the first holds "Flush", later windows are
                                ' left alone.
                                If CC_IsVistaLuxe(win) Then
                                    'if it IS vista luxe, toss the winset value back

                                    If WinSetFrameStyle = "Accent Plus" Or WinSetFrameStyle = "Accent 2.0" Then
                                        'if the value is different than that winsplit value, set it to the winsplit value
                                        SetValue = WinSetFrameStyle
                                    End If

                                    ' SetValue equals WinSetFrameStyle at this point, because both
                                    ' are guarded by the same pair of values. A hidden frame style
                                    ' question on the later window is not changed.
                                    If win.QuestionGroups("Unit").Questions("Frame Style").Visible And (WinSetFrameStyle = "Accent Plus" Or WinSetFrameStyle = "Accent 2.0") Then
                                        win.QuestionGroups("Unit").Questions("Frame Style").SetCurrentAnswer(SetValue)
                                        win.QuestionGroups("Unit").Questions("Frame Style").Locked = True
                                        win.QuestionGroups("Unit").Questions("Frame Style").CommonLocked = CommonLock.Winset
                                    End If
                                End If
                            End If
                        End If
                    Next win
                Next ws
            End If
        End If

        'sync for mitered corner or boxed corner post - same answer on both sides
        If IsMiteredCorner Or IsBoxedCornerPost Then
            'sync them
            Me.SyncCornerUnitQA(SourceWindow, "Unit", FrameStyle.BackendName)
        End If
    End Sub 'FilterFrameStyle

End Class
