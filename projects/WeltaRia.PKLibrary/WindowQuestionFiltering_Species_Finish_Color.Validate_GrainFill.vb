' Part of a class, these routines set which finish-related questions of a window are visible,
' which answers they offer and what some of them are set to. Each routine reads the current
' back-end values of other questions through CSSharedFunctions.GetQuestionCurrentBackEndValue,
' changes the question objects it was passed, and then hands them to ValidateCurrentQuestion.
' Validate_BaseColor applies several visibility steps in a fixed order, where a later step can
' undo an earlier one. The two interior casing routines also walk every window of every window set
' in the parent window group, copy a color onto each window after the first one visited and lock
' it there. The routines share no fields; they work only on the question objects and windows they
' are given.
Imports WeltaRia.Interface
Imports WeltaRia.PKLibrary.CommonLibrary
Imports WeltaRia.PKLibrary.ClassLibrary
Imports WeltaRia.PKLibrary.WindowClassLibrary
Imports System.Math
Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits WeltaRia.VSAPKLibrary
     




#Region "old Code"

#Region " Grain Fill "

    '---------------------------------------------------------------------------------------------------
    ' DESCRIPTION:
    '   A sub procedure that determines grain fill options for Exterior and Interior.
    '
    ' PARAMETERS:
    '
    '       SourceWindow        –   the window to evaluate and perform logic against
    '       ExteriorGrainFill          -   The exterior grain fill question to set answers and visibility
    '       InteriorGrainFill          -   The interior grain fill question to set answers and visibility
    ' 
    ' ASSUMPTIONS or PRECONDITIONS:
    '   Questions Used: None
    '
    ' RETURNS (POST-CONDITIONS): 
    '   None
    '
    ' CREATION: 
    '   03/13/2013, partial conversion from CCU to Paradigm Plus 5.0.726 - TFS 4911
    '   
    ' ----------------------------------------------------------------------------------------------------

    Private Sub Validate_GrainFill(ByVal SourceWindow As WeltaRia.AWindow, _
                                         ByRef ExteriorGrainFill As WeltaRia.Question, _
                                         ByRef InteriorGrainFill As WeltaRia.Question)

        'Initial Version 03-13-2013
        '   03/26/13  Rewrote logic to determine grain fill options based on finish selections. RCIII-19

        'Exit if either question object is nothing
        If ExteriorGrainFill Is Nothing Or InteriorGrainFill Is Nothing Then Exit Sub

        ' These lists collect the answers each grain fill question may keep and are handed to
        ' ValidateInternalAnswers at the end; when neither finish of a side is Primed or Painted,
        ' that side's list is still empty when it is passed on.
        Dim ExteriorGrainFillAnswerList As New List(Of String)
        Dim InteriorGrainFillAnswerList As New List(Of String)

        'Determine answers for Exterior Grain Fill
        Dim ExteriorFrameFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish", True, "")
        ' Missing answers come back as the empty string, the last argument, so an unanswered
        ' finish simply fails every Primed/Painted test below.
        Dim ExteriorSashFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")

        ' The question is offered only when at least one of frame or sash is Primed or Painted;
        ' this block sets Visible only to True, so it never hides the question itself.
        If ExteriorFrameFinish = "Primed" Or ExteriorFrameFinish = "Painted" Or _
            ExteriorSashFinish = "Primed" Or ExteriorSashFinish = "Painted" Then
            ExteriorGrainFill.Visible = True
            ExteriorGrainFillAnswerList.Add("No")

            ' All three grain fill choices go into the allowed list, whatever the finishes are;
            ' the steps that follow only hide the ones that do not fit. For example, Frame
            ' "Painted" with Sash "Stained" keeps "No" and "Frame Only" visible and hides "Sash
            ' Only" and "Sash and Frame".
            ExteriorGrainFillAnswerList.Add("Frame Only")
            ExteriorGrainFillAnswerList.Add("Sash Only")
            ExteriorGrainFillAnswerList.Add("Sash and Frame")

            'Hide choices based on the various combinations
            If Not (ExteriorFrameFinish = "Primed" Or ExteriorFrameFinish = "Painted") Then
                ' The frame is neither Primed nor Painted here, so by the outer test it must be
                ' the sash that is.
                ExteriorGrainFill.Answers.SetVisible(False, "Frame Only")
            End If

            If Not (ExteriorSashFinish = "Primed" Or ExteriorSashFinish = "Painted") Then
                ExteriorGrainFill.Answers.SetVisible(False, "Sash Only")
            End If

            ' "Sash and Frame" stays visible only when both parts are Primed or Painted; if either
            ' one fails, it is hidden.
            If Not ((ExteriorSashFinish = "Primed" Or ExteriorSashFinish = "Painted") _
                And (ExteriorFrameFinish = "Primed" Or ExteriorFrameFinish = "Painted")) Then
                ExteriorGrainFill.Answers.SetVisible(False, "Sash and Frame")
            End If

        End If

        'Determine answers for Interior Grain Fill
        Dim InteriorFrameFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish", True, "")
        ' Same rules as the exterior block above, applied to the interior frame and sash finishes
        ' and the interior question.
        Dim InteriorSashFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Finish", True, "")

        If InteriorFrameFinish = "Primed" Or InteriorFrameFinish = "Painted" Or _
            InteriorSashFinish = "Primed" Or InteriorSashFinish = "Painted" Then
            ' As on the exterior side, the interior question is only ever made visible here and is
            ' never hidden.
            InteriorGrainFill.Visible = True
            InteriorGrainFillAnswerList.Add("No")

            InteriorGrainFillAnswerList.Add("Frame Only")
            InteriorGrainFillAnswerList.Add("Sash Only")
            InteriorGrainFillAnswerList.Add("Sash and Frame")

            'Hide choices based on the various combinations
            If Not (InteriorFrameFinish = "Primed" Or InteriorFrameFinish = "Painted") Then
                ' With Frame "Stained" and Sash "Primed", the outer test passes through the sash,
                ' this hides "Frame Only", the next test keeps "Sash Only" and the one after hides
                ' "Sash and Frame".
                InteriorGrainFill.Answers.SetVisible(False, "Frame Only")
            End If

            If Not (InteriorSashFinish = "Primed" Or InteriorSashFinish = "Painted") Then
                InteriorGrainFill.Answers.SetVisible(False, "Sash Only")
            End If

            If Not ((InteriorSashFinish = "Primed" Or InteriorSashFinish = "Painted") _
                And (InteriorFrameFinish = "Primed" Or InteriorFrameFinish = "Painted")) Then
                InteriorGrainFill.Answers.SetVisible(False, "Sash and Frame")
            End If

        End If

        'Validate the two questions
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, ExteriorGrainFill, ExteriorGrainFillAnswerList)
        ' Both questions are always checked against their lists, even when a side's block did not
        ' run and its list is empty.
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, InteriorGrainFill, InteriorGrainFillAnswerList)
        ' No window is passed to ValidateCurrentQuestion here, unlike in Validate_BaseColor.
        ValidateCurrentQuestion(ExteriorGrainFill, Nothing)
        ValidateCurrentQuestion(InteriorGrainFill, Nothing)

    End Sub

#End Region

#Region " Validate Base Color "

    '---------------------------------------------------------------------------------------------------
    ' DESCRIPTION:
    '           Function that validates and bases Base Color based on Milenix and Milenix exterior material selection.
    '
    ' PARAMETERS:
    '       SourceWindow        –   the window to perform class works against
    '       BaseColor  -  the target question.
    ' 
    ' ASSUMPTIONS or PRECONDITIONS:
    '   Questions Used: Glazing Bead: Finish
    '
    ' RETURNS (POST-CONDITIONS): 
    '   None
    '
    ' CREATION: 
    '   08/06/13 - Added code (TFS 17700, 21815)
    '   ----------------------------------------------------------------------------------------------------

    Private Sub Validate_BaseColor(ByVal SourceWindow As WeltaRia.AWindow, _
                                         ByRef BaseColor As WeltaRia.Question, _
                                         ByRef ExteriorColor As WeltaRia.Question)
        '06-07-13 Added check for fixed milenix/milenix vision picture SubDivision.
        If BaseColor Is Nothing Then Exit Sub

        ' All product checks are read once from the source window before any visibility step, so
        ' every step below sees the same values.
        Dim IsForgent As Boolean = CSSharedFunctions.CC_IsForgent(SourceWindow)
        Dim IsSlidingDoor As Boolean = CSSharedFunctions.CC_IsFSCSlidingDoor(SourceWindow)
        Dim IsSlidingDoorTransom As Boolean = CSSharedFunctions.CC_IsFSCSlidingDoorTransom(SourceWindow)
        Dim IsMilenix As Boolean = CSSharedFunctions.CC_Is4500(SourceWindow)
        Dim IsMilenixFixed As Boolean = CSSharedFunctions.CC_Is4500Fixed(SourceWindow)
        Dim IsTiltTurn As Boolean = CSSharedFunctions.CC_IsTiltTurn(SourceWindow)
        Dim Is_ComponentPartsExtensionJambs As Boolean = CSSharedFunctions.CC_IsComponentPartsExtensionJambs(SourceWindow)
        Dim IsUserOnDevServer As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        '/----- custom logic start - 06/04/2015----------
        Dim IsIntCasing As Boolean = CSSharedFunctions.CC_IsComponentPartsIntCasing(SourceWindow) ' custom logic TFS 34855
        Dim IsGlazingBead As Boolean = CSSharedFunctions.CC_IsComponentPartsGlazingBead(SourceWindow) ' custom logic TFS 37786
        '/----- custom logic end - 06/04/2015----------

        Dim GlazingBeadFinish As String
        ' "Unit Type" and "Model" come from the Unit group; only Unit_UnitType drives the screen-
        ' and glass-only rules, while UnitType holds the model text that is searched for
        ' "Glastra/Wood".
        Dim Unit_UnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim UnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "") '8-5-13 TFS 17700, 21815
        Dim ScreenReceiverKit As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen Receiver Kit", True, "")

        ' This is the first visibility step. Screen Only or Glass Only units, extension jamb parts
        ' and interior casing parts hide Base Color; otherwise its visibility is left as it was.
        If Unit_UnitType = "Screen Only" Or Unit_UnitType = "Glass Only" Or Is_ComponentPartsExtensionJambs Or IsIntCasing Then
            '10/7/13 (TFS 25566)
            BaseColor.Visible = False
        End If
        GlazingBeadFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glazing Bead", True, "")
        ' Runs after the hide above, so a Milenix or fixed Milenix glass-only unit with an
        ' included glazing bead shows Base Color again.
        If (IsMilenixFixed Or IsMilenix) AndAlso Unit_UnitType = "Glass Only" AndAlso GlazingBeadFinish = "Included" Then
            BaseColor.Visible = True
        End If
        'START: 8-5-13 (TFS 17700, 21815)
        If IsForgent AndAlso UnitType.Contains("Glastra/Wood") AndAlso IsGlazingBead Then
            ' This step comes after the glass-only re-show above, so a Forgent unit whose model
            ' contains "Glastra/Wood" and that is a glazing bead part ends up hidden even if an
            ' earlier step showed it.
            BaseColor.Visible = False
        End If
        'STOP: 8-5-13 (TFS 17700, 21815)

        If IsMilenix Then
            '3/20/14 - Also need TiltTurn tracks...
            If (Unit_UnitType = "Screen Only") And IsTiltTurn And (ScreenReceiverKit = "Yes") Then
                ' Last visibility step, so a Milenix screen-only tilt-turn unit with a receiver
                ' kit shows Base Color even if an earlier step hid it.
                BaseColor.Visible = True
            End If
        End If

        ' Automatic color setting runs only when this translation check passes for the window;
        ' otherwise Base Color keeps whatever answer it had.
        If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 2) Then
            Dim CasAppsDispUnit As String
            ' Display Unit is read from the parent wrapping window rather than from the source
            ' window itself.
            CasAppsDispUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Display Unit", True, "") '4/9/14 - Translation Attempt
            ' Applies only to Milenix units that are neither sliding doors nor sliding door
            ' transoms, and only when Display Unit is exactly "No".
            If IsMilenix And Not (IsSlidingDoor Or IsSlidingDoorTransom) And CasAppsDispUnit = "No" Then
                ' The exterior color is looked up again by group and question name from the
                ' window, and the chain of checks below stops quietly if the group, the question
                ' or its current answer is missing.
                Dim SF As QuestionGroup = SourceWindow.QuestionGroups("Species-Finish-Color")
                If Not SF Is Nothing Then
                    Dim Q As Question = SF.Questions("Exterior Color")
                    If Not Q Is Nothing Then
                        If Not Q.CurrentAnswer Is Nothing Then
                            ' Exterior Color "Sand" or "Beige" sets Base Color to "Sahara", and
                            ' "White" sets it to "Cloud"; any other exterior color leaves Base
                            ' Color unchanged.
                            If Q.CurrentAnswerBackendName = "Sand" _
                            Or Q.CurrentAnswerBackendName = "Beige" Then 'RCIII-9844 RC: Base color should be Sahara...
                                ' The answer is assigned only if the target exists among Base
                                ' Color's answers, so an answer list without it leaves the current
                                ' value alone.
                                If Not BaseColor.Answers("Sahara") Is Nothing Then
                                    BaseColor.CurrentAnswer = BaseColor.Answers("Sahara")
                                    ' Marks the value as chosen by the system and not by the user.
                                    BaseColor.AnsweredBy = AnsweredBy.System
                                End If
                            ElseIf Q.CurrentAnswerBackendName = "White" Then
                                If Not BaseColor.Answers("Cloud") Is Nothing Then
                                    BaseColor.CurrentAnswer = BaseColor.Answers("Cloud")
                                    BaseColor.AnsweredBy = AnsweredBy.System
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Unlike the other routines in this file, this one passes the source window to
        ' ValidateCurrentQuestion.
        ValidateCurrentQuestion(BaseColor, SourceWindow)

    End Sub

#End Region

#Region " Validate Interior Casing Color "


    '---------------------------------------------------------------------------------------------------
    ' DESCRIPTION:
    '      Function to validate the various Interior Casing/Accessories Color.
    ' 
    ' PARAMETERS:
    '      (I) SourceWindow            Window to be Filtered
    '      (I) InteriorCasingColor     Interior Casing Color base question
    '      (I) FirstCustomInteriorMilenixColorCode through FifthCustomInteriorMilenixColorCode questions as ByRef.
    '
    ' ASSUMPTIONS or PRECONDITIONS:
    '      None
    '
    ' RETURNS (POST-CONDITIONS): 
    '      None
    ' 
    ' CREATION: 
    '   01/20/2011
    '
    ' ----------------------------------------------------------------------------------------------------

    Private Sub Validate_InteriorCasingColor2(ByVal SourceWindow As WeltaRia.AWindow, _
                                                    ByRef InteriorCasingColor2 As WeltaRia.Question, _
                                                    ByRef FirstCustomInteriorMilenixColorCode As WeltaRia.Question, _
                                                    ByRef SecondCustomInteriorMilenixColorCode As WeltaRia.Question, _
                                                    ByRef ThirdCustomInteriorMilenixColorCode As WeltaRia.Question, _
                                                    ByRef FourthCustomInteriorMilenixColorCode As WeltaRia.Question, _
                                                    ByRef FifthCustomInteriorMilenixColorCode As WeltaRia.Question)

        ' All six questions must be present; if any is Nothing, the routine returns before
        ' anything is changed and before ValidateCurrentQuestion runs.
        If InteriorCasingColor2 Is Nothing Then Exit Sub
        If FirstCustomInteriorMilenixColorCode Is Nothing Then Exit Sub
        If SecondCustomInteriorMilenixColorCode Is Nothing Then Exit Sub
        If ThirdCustomInteriorMilenixColorCode Is Nothing Then Exit Sub
        If FourthCustomInteriorMilenixColorCode Is Nothing Then Exit Sub
        If FifthCustomInteriorMilenixColorCode Is Nothing Then Exit Sub

        ' Interior Finish supplies the color copied across the window group, while the frame
        ' finish, sash finish and Match All Interior Colors decide whether the question is shown.
        Dim Int_Finish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Finish", True, "")
        Dim Int_FrameFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish", True, "")
        Dim Int_SashFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Finish", True, "")
        Dim Int_MatchAll As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Match All Interior Colors", True, "")
        ' The casing style is read from the parent wrapping window, in its Casing-Jambs-Trim
        ' group.
        Dim IntCasingOrAccessoriesStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True, "")
        Dim Interior_Casing_Color As String

        ' Nothing below runs unless the interior frame finish is one of these three stain or
        ' prefinish values; otherwise only the final validation call is made.
        If Int_FrameFinish = "Stain with Double Coat Sealer" Or _
            Int_FrameFinish = "Stain with Clear Top Coat" Or _
            Int_FrameFinish = "Colored Prefinish" Then
            ' The question is shown when colors are not matched, or when frame and sash finishes
            ' differ. For example, Match All "Yes" with frame and sash both "Colored Prefinish"
            ' skips this block.
            If Int_MatchAll = "No" Or Not Int_FrameFinish = Int_SashFinish Then
                ' A casing style of "None" or an empty style keeps the question hidden, even when
                ' the match test passed.
                If Not (IntCasingOrAccessoriesStyle = "None") AndAlso Not (IntCasingOrAccessoriesStyle = "") Then
                    InteriorCasingColor2.Visible = True
                    ' The answer choices are filtered against a table keyed by the interior frame
                    ' finish.
                    ValidateColorAnswersFromTable(SourceWindow, Int_FrameFinish, InteriorCasingColor2)
                End If
            End If
            ' The empty string marks that no window has been visited yet; the loop treats the
            ' first window it reaches differently from the rest.
            Interior_Casing_Color = ""

            If Not SourceWindow.ParentWindowset Is Nothing Then
                ' Both a parent window set and a parent window group are needed before the group's
                ' windows can be walked.
                Dim wg As WindowGroup = SourceWindow.ParentWindowset.ParentWindowGroup

                If Not wg Is Nothing Then
                    For Each WS As Windowset In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets
                        For Each Win As Window In WS.Windows
                            ' The first window visited does not receive a value; it only loads
                            ' Int_Finish, which comes from the source window, not from the visited
                            ' window. If Int_Finish is empty, the value stays empty and no window
                            ' is ever updated.
                            If Interior_Casing_Color = "" Then
                                Interior_Casing_Color = Int_Finish
                            ElseIf Not Interior_Casing_Color = "" Then
                                ' Every window after the first gets the source window's interior
                                ' finish as its Interior Casing Color and is locked, so users
                                ' cannot change it there.
                                Win.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Interior Casing Color").SetCurrentAnswer(Interior_Casing_Color)
                                Win.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Interior Casing Color").Locked = True
                            End If
                        Next
                    Next
                End If

            End If
        End If

        ValidateCurrentQuestion(InteriorCasingColor2, Nothing)

    End Sub

    ''' <summary>
    ''' Shows the casing color question for stained interior casings, then spreads the first
    ''' window's casing color, and any custom color text, to the other windows of the group and
    ''' locks them.
    ''' </summary>
    Private Sub Validate_InteriorCasingColor(ByVal SourceWindow As WeltaRia.AWindow, _
                                                   ByRef InteriorCasingColor As WeltaRia.Question, _
                                                   ByRef CustomInteriorCasingColor As WeltaRia.Question, _
                                                   ByRef FirstCustomInteriorMilenixColorCode As WeltaRia.Question, _
                                                   ByRefSecondCustomInteriorMilenixColorCode As WeltaRia.Question, _
                                                   ByRef ThirdCustomInteriorMilenixColorCode As WeltaRia.Question, _
                                                   ByRef FourthCustomInteriorMilenixColorCode As WeltaRia.Question, _
                                                   ByRef FifthCustomInteriorMilenixColorCode As WeltaRia.Question)


        'Exit if necessary
        If InteriorCasingColor Is Nothing Or _
            CustomInteriorCasingColor Is Nothing Then Exit Sub

        ' Interior_CasingandAccessoriesColor is read again for each window visited, while the two
        ' values above it keep what was taken from the first window that had a color.
        Dim InteriorCasingAccessoriesFinish As String
        Dim Interior_Casing_Color As String
        Dim Custom_Interior_Casing_Color As String
        Dim Interior_CasingandAccessoriesColor As String

        InteriorCasingAccessoriesFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Casing/Accessories Finish", True, "")

        ' Only "Stained" shows the question and filters its answers from the table; for any other
        ' finish, neither question's visibility or answers are changed before validation.
        If InteriorCasingAccessoriesFinish = "Stained" Then
            InteriorCasingColor.Visible = True
            ValidateColorAnswersFromTable(SourceWindow, InteriorCasingAccessoriesFinish, InteriorCasingColor)

            ' Both values start empty so that the loop can tell whether a source window has been
            ' found yet.
            Interior_Casing_Color = ""
            Custom_Interior_Casing_Color = ""

            If Not SourceWindow.ParentWindowset Is Nothing Then
                Dim wg As WindowGroup = SourceWindow.ParentWindowset.ParentWindowGroup

                If Not wg Is Nothing Then
                    For Each WS As Windowset In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets
                        For Each Win As Window In WS.Windows
                            ' Each window's own color is read before the branch, so a window whose
                            ' color is empty leaves Interior_Casing_Color empty and the next
                            ' window becomes the source instead.
                            Interior_CasingandAccessoriesColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(Win, "Species-Finish-Color", "Interior Casing/Accessories Color", True, "")
                            If Interior_Casing_Color = "" Then
                                ' The value copied to the rest of the group is the first window's
                                ' Interior Casing/Accessories Color, so every later window gets
                                ' that color as its answer.
                                Interior_Casing_Color = Interior_CasingandAccessoriesColor
                                ' Only the first window's own color is checked for "Custom", and
                                ' the custom text is taken from that same window.
                                If Interior_CasingandAccessoriesColor.Contains("Custom") Then
                                    CustomInteriorCasingColor.Visible = True
                                    ' Custom text is read from the source window's Custom Interior
                                    ' Casing/Accessories Color question.
                                    Custom_Interior_Casing_Color = Win.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Custom Interior Casing/Accessories Color").CurrentStringValue.ToString
                                End If
                            ElseIf Not Interior_Casing_Color = "" Then
                                ' For example, with three windows whose colors are "Oak", "" and
                                ' "Pine", the first sets "Oak", and the second and third are both
                                ' set to "Oak" and locked.
                                Win.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Interior Casing/Accessories Color").SetCurrentAnswer(Interior_Casing_Color)
                                Win.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Interior Casing/Accessories Color").Locked = True
                                ' Custom text is copied only when the first window's color
                                ' contained "Custom" and its custom text is not empty.
                                If Not Custom_Interior_Casing_Color = "" Then
                                    Win.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Custom Interior Casing/Accessories Color").CurrentStringValue = Custom_Interior_Casing_Color
                                    Win.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Custom Interior Casing/Accessories Color").Locked = True
                                End If

                            End If
                        Next
                    Next
                End If
            End If

        End If

        ' Both questions are validated whether or not the finish was "Stained", and even when the
        ' window walk never ran.
        ValidateCurrentQuestion(InteriorCasingColor, Nothing)
        ValidateCurrentQuestion(CustomInteriorCasingColor, Nothing)

    End Sub

#End Region

#End Region

End Class
