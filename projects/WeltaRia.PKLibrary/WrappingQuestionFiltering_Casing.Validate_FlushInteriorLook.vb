' Decides, for one sub-mull group, whether each casing, jamb and trim question is shown, which of
' its answers stay selectable, and in some cases what it is answered with. Each routine takes the
' question ByRef and returns at once when it is Nothing. It then reads current back-end answers
' from the wrapping's "Casing-Jambs-Trim" group and from each window's "Unit" group, and ends by
' passing the question to ValidateCurrentQuestion. The routines only ever set a question's own
' Visible to True, so a question stays hidden unless it was already shown or a rule here shows it.
' Insulated platform, support brackets and cable support read the current "Head and Seat Board"
' answer, so they reflect whatever that question holds when they run.
Partial Public Class WrappingQuestionFiltering_Casing
    Inherits VSAPKLibrary

#Region "MullHelpers Sub Routines and Functions"

    ''' <summary>
    ''' Shows the question only when the series matches the tested collection, the
    ''' surrounded-inswing check holds and some window is an inswing door. The jamb depth then picks
    ''' which answer to hide, using the 15/16 ladder when a thick-frame flag is set and the 9/16
    ''' ladder otherwise. Example: with no 2 1/4" or 2 1/8" frame anywhere, jamb "4 9/16"" hides Yes
    ''' and "5 9/16"" keeps both. Jamb "4 15/16"" matches nothing in that ladder, so No is hidden.
    ''' </summary>
    Private Sub Validate_FlushInteriorLook(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef FlushInteriorLook As Question)
        If FlushInteriorLook Is Nothing Then Exit Sub

        Dim strInswingOperation As String
        Dim strSideliteOperation As String
        Dim strFrameThickness As String
        Dim strSillOnBottommostWindow As String
        Dim SillHasFloorOptionBit As Boolean
        Dim SillHasFloorOption As Boolean
        Dim strJambDepth As String
        Dim HasInswingDoor As Boolean
        Dim IsVistaLuxeInswingDoorSurrounded As Boolean
        Dim oWIN As AWindow

        strJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth", True, "")
        strSillOnBottommostWindow = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", True, "")
        IsVistaLuxeInswingDoorSurrounded = IsVistaLuxeInswingDoorSurroundedByNonInswings(oSMG)

        SillHasFloorOptionBit = False
        HasInswingDoor = False

        ' Both flags only turn True inside the loop, so a single matching window sets them for the
        ' whole group.
        For Each oWIN In oSMG.WIDs

            strInswingOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWIN, "Unit", "Operation", True, "")
            strSideliteOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWIN, "Unit", "Sidelite Operation", True, "")
            strFrameThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWIN, "Unit", "Frame Thickness", True, "")
            SillHasFloorOption = CC_IsWindowWithFloorSill(oWIN)

            ' A window counts as an inswing door only if its sidelite operation is not direct set;
            ' an empty sidelite answer still passes.
            If strInswingOperation = "Inswing" And Not strSideliteOperation = "Fixed - Direct Set" Then
                HasInswingDoor = True
            End If

            If strFrameThickness = "2 1/4""" Or strFrameThickness = "2 1/8""" Then
                SillHasFloorOptionBit = True
            End If

        Next
        ' The bottommost-window sill answer is tested with Contains, so any back-end text that
        ' includes either thickness sets the flag even when no window frame matched.
        If strSillOnBottommostWindow.Contains("2 1/4""") Or strSillOnBottommostWindow.Contains("2 1/8""") Then
            SillHasFloorOptionBit = True
        End If

        ' Unless all three conditions hold, the question and its answers are left exactly as they
        ' were before the call.
        If strSeries = "VistaLuxe Collection" And IsVistaLuxeInswingDoorSurrounded And HasInswingDoor Then
            FlushInteriorLook.Visible = True
            If SillHasFloorOptionBit = True Then
                If strJambDepth = "4 15/16""" Then
                    If FlushInteriorLook.Answers("Yes") IsNot Nothing Then FlushInteriorLook.Answers("Yes").Visible = False

                ElseIf strJambDepth = "5 15/16""" Or strJambDepth = "6 15/16""" Then
                    'Both Yes and No are visible, do not alter
                Else
                    If FlushInteriorLook.Answers("No") IsNot Nothing Then FlushInteriorLook.Answers("No").Visible = False
                End If

            Else
                If strJambDepth = "4 9/16""" Then
                    If FlushInteriorLook.Answers("Yes") IsNot Nothing Then FlushInteriorLook.Answers("Yes").Visible = False

                ElseIf strJambDepth = "5 9/16""" Or strJambDepth = "6 9/16""" Then
                    'Both Yes and No are visible, do not alter
                Else
                    If FlushInteriorLook.Answers("No") IsNot Nothing Then FlushInteriorLook.Answers("No").Visible = False
                End If
            End If

        End If

        ValidateCurrentQuestion(FlushInteriorLook, Nothing, Nothing)

    End Sub


    ''' <summary>
    ''' Shows the question when the group has at least one window of the tested series that is not a
    ''' complementary product, and any of the three jamb depths is 2 13/16". It then hides answers
    ''' that do not apply to wood-core or complementary units.
    ''' </summary>
    Private Sub Validate_InteriorFramePrep(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef InteriorFramePrep As Question)
        If InteriorFramePrep Is Nothing Then Exit Sub

        Dim strJambDepth As String
        Dim strJambDepth2 As String
        Dim strJambDepth3 As String

        Dim NoFilleronWindows As List(Of String) = New List(Of String)
        Dim HasVistaLuxeCollection As Boolean = False
        Dim IsVistaLuxeWoodCore As Boolean = False
        Dim HasVistaLuxeComplementaryProducts As Boolean = False

        ' Complementary-product windows of the series only set their own flag, so a group made
        ' only of them never shows the question. The wood-core check runs on every window,
        ' whatever its series.
        For Each oWin As AWindow In oSMG.WIDs
            If oWin.SeriesName = "VistaLuxe Collection" Then
                If CC_IsComplementaryProducts(oWin) Then
                    HasVistaLuxeComplementaryProducts = True
                Else
                    HasVistaLuxeCollection = True
                End If

            End If
            If CC_IsVistaLuxeWoodCore(oWin) Then IsVistaLuxeWoodCore = True
        Next


        strJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth", True, "")
        strJambDepth2 = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth 2", True, "")
        strJambDepth3 = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth 3", True, "")

        If HasVistaLuxeCollection And (strJambDepth = "2 13/16""" Or strJambDepth2 = "2 13/16""" Or strJambDepth3 = "2 13/16""") Then
            InteriorFramePrep.Visible = True

            ' The two hide rules stack. A complementary unit loses the drywall-capture answer here
            ' and also loses the standard-leg and wood-adapter answers below.
            If IsVistaLuxeWoodCore Or HasVistaLuxeComplementaryProducts Then
                InteriorFramePrep.Answers.SetVisible(False, "Leave 1 Frame Leg to Capture 1/2"" Drywall")
            End If

            If HasVistaLuxeComplementaryProducts Then
                InteriorFramePrep.Answers.SetVisible(False, "Leave Standard Frame Leg")
                InteriorFramePrep.Answers.SetVisible(False, "Include Wood Adapter for Drywall Return")
            End If
            ' The list is filled only when the question is shown. Otherwise an empty list goes to
            ' ValidateInternalAnswers together with the first window.
            NoFilleronWindows.Add("Leave 1 Frame Leg to Capture 1/2"" Drywall")
        End If

        CSSharedFunctions.ValidateInternalAnswers(oSMG.WIDs(0), InteriorFramePrep, NoFilleronWindows)

        ValidateCurrentQuestion(InteriorFramePrep, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Acts only when the first window is a traction or casement SMG. Vinyl narrows the answers to
    ''' the head-and-seat-board answer, plus Walk Out for internal units. A bay or bow whose jamb
    ''' depth equals its jamb base then replaces that set with Walk Out and No Head Board, No Seat
    ''' Board.
    ''' </summary>
    Private Sub Validate_HeadandSeatBoardQuestion(SourceWrap As AVSAWrapping, oSMG As MullHelpers.SubMullGroup, ByRef HeadandSeatBoard As Question)
        If HeadandSeatBoard Is Nothing Then Exit Sub

        Dim strJambDepth As String
        Dim strJambBase As String
        Dim JambDepth As Double = 0.0
        Dim JambBase As Double = 0.0

        If oSMG.WIDs(0).ProductConfiguration = ProductConfigurations.TractionSMG Or oSMG.WIDs(0).ProductConfiguration = ProductConfigurations.CasementSMG Then

            HeadandSeatBoard.Visible = True

            If CC_IsVinyl(oSMG.WIDs(0)) Then
                HeadandSeatBoard.HideAllAnswers()
                If HeadandSeatBoard.Answers("With Head Board and Seat Board") IsNot Nothing Then HeadandSeatBoard.Answers("With Head Board and Seat Board").Visible = True
                If CC_IsInternal(oSMG.WIDs(0)) Then
                    If HeadandSeatBoard.Answers("Walk Out") IsNot Nothing Then HeadandSeatBoard.Answers("Walk Out").Visible = True

                End If

            End If

            strJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth", True, "")
            strJambBase = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Base", False, "")
            ' Both values default to 0.0 and are parsed only when jamb depth is non-empty. A blank
            ' jamb depth therefore leaves them equal, and bay or bow units get the restricted
            ' pair.
            If strJambDepth <> "" Then JambDepth = Frac2Num(strJambDepth)
            If strJambDepth <> "" Then JambBase = Frac2Num(strJambBase)

            ' Example: a depth of "4 9/16"" and a base of "4 9/16"" parse to the same number, so
            ' only the two listed answers remain. This step hides everything first, so for a vinyl
            ' bay it overrides the vinyl answer set chosen above.
            If (CC_IsCasementBay(oSMG.WIDs(0)) Or CC_IsCasementBow(oSMG.WIDs(0))) And JambDepth = JambBase Then
                HeadandSeatBoard.HideAllAnswers()
                HeadandSeatBoard.Answers.SetVisible(True, "Walk Out")
                HeadandSeatBoard.Answers.SetVisible(True, "No Head Board, No Seat Board")
            End If

        End If

        ValidateCurrentQuestion(HeadandSeatBoard, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Shown only for traction or casement SMG groups whose Head and Seat Board answer is one of
    ''' the two that include a seat board. Any other answer, including an empty one, leaves the
    ''' question as it was.
    ''' </summary>
    Private Sub Validate_InsulatedPlatform(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef InsulatedPlatform As Question)
        If InsulatedPlatform Is Nothing Then Exit Sub

        Dim strHeadandSeatBoard As String

        If oSMG.WIDs(0).ProductConfiguration = ProductConfigurations.TractionSMG Or oSMG.WIDs(0).ProductConfiguration = ProductConfigurations.CasementSMG Then

            strHeadandSeatBoard = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Head and Seat Board", True, "")

            If strHeadandSeatBoard = "With Head Board and Seat Board" Or strHeadandSeatBoard = "No Head Board, With Seat Board" Then

                InsulatedPlatform.Visible = True

            End If

        End If

        ValidateCurrentQuestion(InsulatedPlatform, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Shown when Head and Seat Board has a non-empty answer other than Walk Out, except for vinyl
    ''' casement SMG groups.
    ''' </summary>
    Private Sub Validate_SupportBracketsQuestion(SourceWrap As AVSAWrapping, oSMG As MullHelpers.SubMullGroup, ByRef SupportBrackets As Question)
        If SupportBrackets Is Nothing Then Exit Sub

        Dim strHeadandSeatBoard As String
        Dim UnitWidth As Single

        If oSMG.WIDs(0).ProductConfiguration = ProductConfigurations.TractionSMG Or oSMG.WIDs(0).ProductConfiguration = ProductConfigurations.CasementSMG Then
            strHeadandSeatBoard = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Head and Seat Board", True, "")
            If strHeadandSeatBoard <> "" And strHeadandSeatBoard <> "Walk Out" And Not (CC_IsVinyl(oSMG.WIDs(0)) And oSMG.WIDs(0).ProductConfiguration = ProductConfigurations.CasementSMG) Then
                SupportBrackets.Visible = True

                ' UnitWidth stays 0 when there is no parent windowset or no "Number Wide" layout
                ' question, so the Yes-hiding rule below cannot fire.
                If oSMG.WIDs(0).ParentWindowset IsNot Nothing Then
                    If oSMG.WIDs(0).ParentWindowset.LayoutQuestions("Number Wide") IsNot Nothing Then UnitWidth = CSng(oSMG.WIDs(0).ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue)
                End If

                ' Example: Number Wide 3.0 becomes 3 through CSng, and a casement SMG then loses
                ' Yes. A traction SMG of the same width keeps it.
                If UnitWidth = 3 And oSMG.WIDs(0).ProductConfiguration = ProductConfigurations.CasementSMG Then
                    If SupportBrackets.Answers("Yes") IsNot Nothing Then SupportBrackets.Answers("Yes").Visible = False

                End If

            End If
        End If


        ValidateCurrentQuestion(SupportBrackets, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' For these configurations the question is always shown with Yes. No is added only for vinyl
    ''' casement bows, and any Head and Seat Board answer containing Walk Out leaves No as the only
    ''' answer.
    ''' </summary>
    Private Sub Validate_CableSupportQuestion(SourceWrap As AVSAWrapping, oSMG As MullHelpers.SubMullGroup, ByRef CableSupport As Question)
        If CableSupport Is Nothing Then Exit Sub

        Dim strHeadandSeatBoard As String

        If oSMG.WIDs(0).ProductConfiguration = ProductConfigurations.TractionSMG Or oSMG.WIDs(0).ProductConfiguration = ProductConfigurations.CasementSMG Then
            CableSupport.Visible = True

            CableSupport.HideAllAnswers()

            strHeadandSeatBoard = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Head and Seat Board", True, "")
            If CableSupport.Answers("Yes") IsNot Nothing Then CableSupport.Answers("Yes").Visible = True

            If CC_IsVinyl(oSMG.WIDs(0)) Then
                If CC_IsCasementBow(oSMG.WIDs(0)) Then
                    CableSupport.Answers.SetVisible(True, "No")
                End If
            End If
            ' This runs last, so Walk Out overrides both the Yes and the vinyl-bow No set above.
            If strHeadandSeatBoard.Contains("Walk Out") Then
                CableSupport.HideAllAnswers()
                CableSupport.Answers.SetVisible(True, "No")
            End If

        End If

        ValidateCurrentQuestion(CableSupport, Nothing, Nothing)
    End Sub

    Private Sub Validate_InteriorFrameNosingCoverQuestion(SourceWrap As AVSAWrapping, oSMG As MullHelpers.SubMullGroup, ByRef InteriorFrameNosingCover As Question)
        If InteriorFrameNosingCover Is Nothing Then Exit Sub

        Dim HasLiftandSlide As Boolean = False
        Dim HasComponentSillsOnly As Boolean = False

        ' The flags span the whole group. One component-parts-sill-only window keeps the question
        ' from being shown even when another window is lift-and-slide.
        For i As Integer = 0 To oSMG.WIDs.Count - 1
            If CC_IsLiftandSlide(oSMG.WIDs(i)) Then HasLiftandSlide = True
            If CC_IsComponentPartsSillOnly(oSMG.WIDs(i)) Then HasComponentSillsOnly = True
        Next

        If HasLiftandSlide And Not HasComponentSillsOnly Then
            InteriorFrameNosingCover.Visible = True
        End If

        ValidateCurrentQuestion(InteriorFrameNosingCover, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Pushes a non-zero group-level answer down into each window's per-unit flush extension
    ''' question, then resets the group question to "0". A later pass therefore finds "0" and copies
    ''' nothing. Example: answer "2" gives "2" to every window that has that Unit question, and the
    ''' group question becomes "0".
    ''' </summary>
    Private Sub Validate_NumberOfFlushExtensionsQuestion(SourceWrap As AVSAWrapping, oSMG As MullHelpers.SubMullGroup, ByRef NumberOfFlushExtensions As Question)
        If NumberOfFlushExtensions Is Nothing Then Exit Sub

        Dim HasLiftandSlide As Boolean = False
        Dim HasMultiSlide As Boolean = False
        Dim HasFlushMount As Boolean = False

        For i As Integer = 0 To oSMG.WIDs.Count - 1
            If CC_IsLiftandSlide(oSMG.WIDs(i)) Then HasLiftandSlide = True
            If CC_IsMultiSlide(oSMG.WIDs(i)) Then HasMultiSlide = True
            If CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Sill Type", True, "").Contains("Flush Mount") Then HasFlushMount = True

            ' The answer is read on every pass, but the reset comes only after the loop, so every
            ' window receives the same value. Windows lacking the Unit group or the question are
            ' skipped without error.
            Dim curAns As Answer = NumberOfFlushExtensions.CurrentAnswer
            If (Not curAns Is Nothing) AndAlso (curAns.BackendName <> "0") Then
                Dim TargetQG As QuestionGroup = oSMG.WIDs(i).QuestionGroups("Unit")

                If Not TargetQG Is Nothing Then
                    Dim TargetQ As Question = TargetQG.Questions("Number of Interior Flush Extensions (1/2"" each)")

                    If Not TargetQ Is Nothing Then
                        TargetQ.SetCurrentAnswer(curAns.BackendName)

                    End If
                End If
            End If
        Next

        ' The reset happens unconditionally, including when the question had no current answer.
        NumberOfFlushExtensions.SetCurrentAnswer("0")

        ValidateCurrentQuestion(NumberOfFlushExtensions, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Scans units that pass CC_IsForgent. For those whose Model matches the compared model string
    ''' it sets help images, and when Casing Stops is "None" it flags that the question keeps its
    ''' answers and may be auto-answered. Other scanned units narrow the question to None. When the
    ''' flag is set, up to three steps, each gated by QATranslate_IsTranslateAllowed with a
    ''' different code, choose an answer from the jamb and installation prep answers.
    ''' </summary>
    Private Sub Validate_FrameGrooveFillerQuestion(SourceWrap As AVSAWrapping, oSMG As MullHelpers.SubMullGroup, ByRef FrameGrooveFiller As Question)
        If FrameGrooveFiller Is Nothing Then Exit Sub

        Dim strCasingStop As String
        Dim cInstallationPrep As String
        Dim strInstallationPrep As String
        Dim Forgent As String
        Dim ForgentOne As Boolean
        Dim ForgentTwo As Boolean
        Dim Casement As Boolean
        Dim ForgentDirectSet As Boolean
        Dim SetFrameGrooveFillerNoneVisible As Boolean = False
        Dim i As Integer

        strCasingStop = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Casing Stops", True, "")
        cInstallationPrep = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Prep for Installation", False, "")
        strInstallationPrep = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Installation Prep", False, "")

        ForgentOne = False
        ForgentTwo = False
        Casement = False
        ForgentDirectSet = False

        For i = 0 To oSMG.WIDs.Count - 1
            ' The model flags and the None flag only turn True, so they accumulate across windows.
            ' A later window therefore also sees the flags of earlier windows.
            If CC_IsForgent(oSMG.WIDs(i)) Then

                Forgent = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Model", True, "")

                If Forgent = "Glastra" Then

                    If CC_IsForgent1_0(oSMG.WIDs(i)) Then ForgentOne = True
                    If CC_IsForgent2_0(oSMG.WIDs(i)) Then ForgentTwo = True
                    If CC_IsCasementProduct(oSMG.WIDs(i)) Then Casement = True
                    If CC_IsForgentDirectSet(oSMG.WIDs(i)) Then ForgentDirectSet = True


                    If ForgentTwo Or Casement Or ForgentDirectSet Or ForgentOne Then
                        If strCasingStop = "None" Then SetFrameGrooveFillerNoneVisible = True

                        ' ForgentTwo picks one pair of help images and every other case picks the
                        ' second pair. In that second case ForgentOne also hides Flush.
                        If ForgentTwo Then

                            If FrameGrooveFiller.Answers("Flush") IsNot Nothing Then FrameGrooveFiller.Answers("Flush").HelpImage = "QA\Milenix\Images\Casing\DH2FlushFiller.jpg"
                            If FrameGrooveFiller.Answers("Stepped") IsNot Nothing Then FrameGrooveFiller.Answers("Stepped").HelpImage = "QA\Milenix\Images\Casing\DH2StepFiller.jpg"
                        Else
                            If FrameGrooveFiller.Answers("Flush") IsNot Nothing Then FrameGrooveFiller.Answers("Flush").HelpImage = "QA\Milenix\Images\Casing\CSFlushFiller.jpg"
                            If FrameGrooveFiller.Answers("Stepped") IsNot Nothing Then FrameGrooveFiller.Answers("Stepped").HelpImage = "QA\Milenix\Images\Casing\CSStepFiller.jpg"
                            If ForgentOne Then FrameGrooveFiller.Answers.SetVisible(False, "Flush")
                        End If
                    End If
                End If


                ' Runs for every unit passing CC_IsForgent, including those whose Model did not
                ' match. Once the flag is set, later windows skip this block, but answers hidden
                ' by an earlier pass stay hidden.
                If SetFrameGrooveFillerNoneVisible = False Then

                    FrameGrooveFiller.Visible = True
                    FrameGrooveFiller.HideAllAnswers()
                    FrameGrooveFiller.Answers.SetVisible(True, "None")

                End If
            End If
        Next

        If SetFrameGrooveFillerNoneVisible = True Then FrameGrooveFiller.Visible = True

        If SetFrameGrooveFillerNoneVisible Then
            ' The two answer-setting blocks are exclusive on ForgentOne. Each chooses None when
            ' the jamb questions or their answers are missing, when depth differs from base, or
            ' when depth parses to zero or less.
            If QATranslate_IsTranslateAllowed(oSMG.WIDs(0), 39) And ForgentOne = False Then
                Dim JambQG As QuestionGroup
                Dim JambBaseQ As Question = Nothing
                Dim JambDepthQ As Question = Nothing

                JambQG = SourceWrap.QuestionGroups("Casing-Jambs-Trim")

                If JambQG IsNot Nothing Then
                    JambBaseQ = JambQG.Questions("Jamb Base")
                    JambDepthQ = JambQG.Questions("Jamb Depth")
                End If

                If JambDepthQ Is Nothing OrElse JambDepthQ.CurrentAnswer Is Nothing OrElse JambBaseQ Is Nothing OrElse JambBaseQ.CurrentAnswer Is Nothing Then
                    FrameGrooveFiller.SetCurrentAnswer("None")
                Else
                    If JambDepthQ.CurrentAnswerBackendName <> JambBaseQ.CurrentAnswerBackendName OrElse Frac2Num(JambDepthQ.CurrentAnswerBackendName) <= 0.0 Then
                        FrameGrooveFiller.SetCurrentAnswer("None")
                    Else
                        ' Example: depth and base both "4 9/16"" with Prep for Installation "Yes"
                        ' and Installation Prep "Drill for Installation Only" gives Flush. The
                        ' same with an Installation Prep containing "Remove Fin" gives Stepped.
                        ' "No (with Integral Fin)" gives Flush, and anything else gives None.
                        Dim bNoFrontFin As Boolean = (cInstallationPrep = "Yes" AndAlso strInstallationPrep = "Drill for Installation Only")
                        If bNoFrontFin Or (cInstallationPrep = "No (with Integral Fin)") Then
                            FrameGrooveFiller.SetCurrentAnswer("Flush")
                        ElseIf (cInstallationPrep = "Yes" AndAlso strInstallationPrep.Contains("Remove Fin")) Then
                            FrameGrooveFiller.SetCurrentAnswer("Stepped")
                        Else
                            FrameGrooveFiller.SetCurrentAnswer("None")
                        End If
                    End If
                End If
                ' AnsweredBy is recorded even when None was chosen.
                FrameGrooveFiller.AnsweredBy = AnsweredBy.Milenix
            End If

            If QATranslate_IsTranslateAllowed(oSMG.WIDs(0), 47) And ForgentOne = True Then
                Dim JambQG As QuestionGroup
                Dim JambBaseQ As Question = Nothing
                Dim JambDepthQ As Question = Nothing

                JambQG = SourceWrap.QuestionGroups("Casing-Jambs-Trim")

                If JambQG IsNot Nothing Then
                    JambBaseQ = JambQG.Questions("Jamb Base")
                    JambDepthQ = JambQG.Questions("Jamb Depth")
                End If

                If JambDepthQ Is Nothing OrElse JambDepthQ.CurrentAnswer Is Nothing OrElse JambBaseQ Is Nothing OrElse JambBaseQ.CurrentAnswer Is Nothing Then
                    FrameGrooveFiller.SetCurrentAnswer("None")
                Else
                    ' For ForgentOne units, an equal and positive depth and base always gives
                    ' Stepped, whatever the installation prep answers are.
                    If JambDepthQ.CurrentAnswerBackendName <> JambBaseQ.CurrentAnswerBackendName OrElse Frac2Num(JambDepthQ.CurrentAnswerBackendName) <= 0.0 Then
                        FrameGrooveFiller.SetCurrentAnswer("None")
                    ElseIf JambDepthQ.CurrentAnswerBackendName = JambBaseQ.CurrentAnswerBackendName Then
                        FrameGrooveFiller.SetCurrentAnswer("Stepped")
                    Else
                        FrameGrooveFiller.SetCurrentAnswer("None")
                    End If
                End If
                FrameGrooveFiller.AnsweredBy = AnsweredBy.Milenix
            End If
            'CR2437
            'The underlying Question is Installation Prep
            'The overriding Question is Jamb Depth
            'This condition means whenever Jamb depth is set to Other and Installation Prep contains Remove Fin
            'if Frame Filler is Stepped or Flush and None is visible then set to None, otherwise leave the existing answer.
            If (QATranslate_IsTranslateAllowed(oSMG.WIDs(0), 56)) Then
                Dim JambQG As QuestionGroup
                Dim JambDepthQ As Question = Nothing
                Dim InstallationPrepQ As Question = Nothing

                JambQG = SourceWrap.QuestionGroups("Casing-Jambs-Trim")

                If JambQG IsNot Nothing Then

                    JambDepthQ = JambQG.Questions("Jamb Depth")
                    InstallationPrepQ = JambQG.Questions("Installation Prep")
                End If

                If JambDepthQ IsNot Nothing AndAlso JambDepthQ.CurrentAnswer IsNot Nothing AndAlso _
                    JambDepthQ.CurrentAnswerBackendName = "Other" AndAlso _
                    InstallationPrepQ IsNot Nothing AndAlso InstallationPrepQ.CurrentAnswer IsNot Nothing AndAlso _
                    InstallationPrepQ.CurrentAnswerBackendName.Contains("Remove Fin") AndAlso _
                    FrameGrooveFiller.CurrentAnswer IsNot Nothing AndAlso _
                    (FrameGrooveFiller.CurrentAnswerBackendName = "Stepped" Or FrameGrooveFiller.CurrentAnswerBackendName = "Flush") AndAlso _
                    FrameGrooveFiller.Answers("None") IsNot Nothing AndAlso _
                    FrameGrooveFiller.Answers("None").Visible = True Then

                    ' Assigns the None answer object directly, while the other steps call
                    ' SetCurrentAnswer by back-end name. Because this step runs last, it overrides
                    ' a Stepped or Flush chosen just above.
                    FrameGrooveFiller.CurrentAnswer = FrameGrooveFiller.Answers("None")
                    FrameGrooveFiller.AnsweredBy = AnsweredBy.Milenix

                End If
            End If

        End If

        ' Unlike the other routines here, this one passes the wrapping and the group on to
        ' ValidateCurrentQuestion.
        ValidateCurrentQuestion(FrameGrooveFiller, SourceWrap, oSMG)

    End Sub

#End Region ' MullHelpers Sub Routines and Functions

End Class
