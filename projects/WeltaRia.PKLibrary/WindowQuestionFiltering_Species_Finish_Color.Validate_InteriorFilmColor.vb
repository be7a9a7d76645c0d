' Sets the visibility of colour-related questions on a window and narrows which of their answers
' may be chosen, using the current back-end answers of other questions and the CC_ predicates.
' Every routine exits at once when its question is Nothing, changes question and answer
' visibility, and then calls ValidateCurrentQuestion as its last step so that call sees the final
' state. Three of the routines also build a list of answer names and pass it to
' ValidateInternalAnswers just before that step. Within a routine, later visibility changes
' override earlier ones, so the order of the blocks decides the result. The interior film routine
' can also pick answers itself, marked as RuleEngine, when QATranslate_IsTranslateAllowed passes.
Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VsaPkLibrary

#Region "Question Validation Subs"

    ''' <summary>
    ''' Shows or hides the interior film frame and sash colour questions, can auto-answer them from
    ''' the interior finish and colour, and limits which colours each may offer. Visible is changed
    ''' only in the cases below, so a question that matches none of them keeps the visibility it
    ''' arrived with.
    ''' </summary>
    Private Sub Validate_InteriorFilmColor(ByVal SourceWindow As AWindow, ByRef InteriorFilmFrameColor As Question, ByRef InteriorFilmSashColor As Question)

        ' Both questions are needed; if either one is missing, neither question is touched.
        If InteriorFilmFrameColor Is Nothing Then Exit Sub
        If InteriorFilmSashColor Is Nothing Then Exit Sub

        Dim Is4500, Is4500Fixed, IsForgent, IsForgentDirectSet, IsExteriorDoor, IsFSCSlidingDoor, IsFSCSlidingDoorTransom, IsSlidingDoorTransom, IsSlidingDoor, IsTiltSlideDoor, IsTiltTurn As Boolean
        Dim IsDoubleHung, IsDoubleHungStudio, IsForgentDoubleHungDirectSet, IsForgentSlidingWindow, IsForgentTripleSlidingWindow, IsComponentPartsGlazingBead, IsComponentPartsPDLKit As Boolean
        Dim UnitType, Model As String
        Dim CurrentFrameFilmColor As String
        Dim CurrentSashFilmColor As String
        Dim CurrentBaseColor As String
        Dim NumberPanelsWide As Single
        Dim CurrentFilmColor As String

        Dim FrameValidationTable As New List(Of String)
        Dim SashValidationTable As New List(Of String)
        Dim IsUserOnDevServer As Boolean

        ' Each CC_ predicate runs once here, so every branch below tests the same stored value.
        Is4500 = CC_Is4500(SourceWindow)
        Is4500Fixed = CC_Is4500Fixed(SourceWindow)
        IsForgent = CC_IsForgent(SourceWindow)
        IsFSCSlidingDoor = CC_IsFSCSlidingDoor(SourceWindow)
        IsFSCSlidingDoorTransom = CC_IsFSCSlidingDoorTransom(SourceWindow)

        IsSlidingDoorTransom = CC_IsSlidingDoorTransom(SourceWindow)
        IsSlidingDoor = CC_IsSlidingDoor(SourceWindow)
        IsTiltSlideDoor = CC_IsTiltSlideDoor(SourceWindow)
        IsTiltTurn = CC_IsTiltTurn(SourceWindow)
        IsExteriorDoor = CC_IsExteriorDoor(SourceWindow)
        IsUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)

        IsForgentDirectSet = CC_IsForgentDirectSet(SourceWindow)
        IsDoubleHung = CC_IsDoubleHung(SourceWindow)
        IsDoubleHungStudio = CC_IsDoubleHungStudio(SourceWindow)
        IsForgentDoubleHungDirectSet = CC_IsForgentDoubleHungDirectSet(SourceWindow)
        IsForgentSlidingWindow = CC_IsForgentSlidingWindow(SourceWindow)
        IsForgentTripleSlidingWindow = CC_IsForgentTripleSlidingWindow(SourceWindow)
        IsComponentPartsGlazingBead = CC_IsComponentPartsGlazingBead(SourceWindow)
        IsComponentPartsPDLKit = CC_IsComponentPartsPDLKit(SourceWindow)

        ' The unit type and model strings are matched exactly against literals such as "Sash
        ' Only", "Complete Unit" and "Glastra".
        UnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Model = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        CurrentFrameFilmColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Film Frame Color", True)
        CurrentSashFilmColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Film Sash Color", True)
        CurrentBaseColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Base Color", True)

        ' NumberPanelsWide stays 0 when there is no parent windowset or no "Number of Panels Wide"
        ' layout question, so a standalone window never passes the single-panel test below. The
        ' guard expects Item to return Nothing for a missing key.
        If SourceWindow.ParentWindowset IsNot Nothing Then
            If SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") IsNot Nothing Then
                NumberPanelsWide = SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        ' Can only turn Is4500Fixed on, never off. For example, a 4500 sliding door one panel wide
        ' is treated as fixed, while the same door two panels wide keeps the value from
        ' CC_Is4500Fixed.
        If Is4500 AndAlso (IsSlidingDoorTransom OrElse (IsSlidingDoor AndAlso NumberPanelsWide = 1)) Then
            Is4500Fixed = True
        End If

        '*************
        '*Frame Only
        '*************
        If UnitType = "Sash Only" Then
            ' A sash-only unit has no frame film question shown; nothing in this routine makes it
            ' visible again except the Glastra block.
            InteriorFilmFrameColor.Visible = False
        End If

        ' Hides the sash question for any fixed 4500 unit, and for frame-only tilt-slide,
        ' tilt-turn, exterior door and sliding door units.
        If Is4500Fixed OrElse ((IsTiltSlideDoor OrElse IsTiltTurn OrElse IsExteriorDoor OrElse IsSlidingDoor) AndAlso UnitType = "Frame Only") Then
            InteriorFilmSashColor.Visible = False
        End If

        '***********************
        '*Glass Or Screen Only
        '***********************
        If UnitType = "Glass Only" Or UnitType = "Screen Only" OrElse IsFSCSlidingDoor OrElse IsFSCSlidingDoorTransom OrElse IsForgent Then
            ' Glass-only, screen-only, FSC sliding door or transom, and every Forgent window start
            ' with both film questions hidden; the Glastra block further down may show them again.
            InteriorFilmFrameColor.Visible = False
            InteriorFilmSashColor.Visible = False
            Dim GlazingBeadAnswer As String = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glazing Bead", True)
            ' Exception: a glass-only 4500 unit, fixed or not, whose glazing bead answer is
            ' "Included" keeps the frame question visible.
            If ((Is4500Fixed Or Is4500) AndAlso UnitType = "Glass Only") And GlazingBeadAnswer = "Included" Then
                InteriorFilmFrameColor.Visible = True
            End If
        End If

        '*******************
        '*Populate List (table) for Filtering
        '*******************
        FrameValidationTable.Add("1st Custom Color")
        ' Both tables receive the same three names ("1st Custom Color", "Silver", "Moondance") and
        ' are read only by ValidateInternalAnswers at the end.
        FrameValidationTable.Add("Silver")
        FrameValidationTable.Add("Moondance")
        SashValidationTable.Add("1st Custom Color")
        SashValidationTable.Add("Silver")
        SashValidationTable.Add("Moondance")

        ' Auto-answering happens only when this check passes. The finish is tested before the
        ' colour, so a laminate finish wins. For example, finish "No Interior Laminate" with
        ' colour "Silver" gives "None". An answer is assigned only if it exists in Answers, and
        ' "1st Custom Color" must also be visible.
        If QATranslate_IsTranslateAllowed(SourceWindow, 2) Then
            Dim TestInteriorFinish, TestInteriorColor As String

            TestInteriorFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Finish", False)
            TestInteriorColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color", False)

            If TestInteriorFinish = "Interior Laminate - Special Colors" Then
                ' "Interior Laminate - Special Colors" maps to "1st Custom Color", but only when
                ' that answer exists and is currently visible; otherwise the current answer is
                ' left unchanged.
                If InteriorFilmFrameColor.Answers.Item("1st Custom Color") IsNot Nothing AndAlso InteriorFilmFrameColor.Answers.Item("1st Custom Color").Visible Then
                    InteriorFilmFrameColor.CurrentAnswer = InteriorFilmFrameColor.Answers.Item("1st Custom Color")
                    InteriorFilmFrameColor.AnsweredBy = AnsweredBy.RuleEngine
                End If
            ElseIf TestInteriorFinish = "No Interior Laminate" Then
                ' For "None", "Silver", "Bronze" and "Midnight", the answer only has to exist, not
                ' be visible.
                If InteriorFilmFrameColor.Answers.Item("None") IsNot Nothing Then
                    InteriorFilmFrameColor.CurrentAnswer = InteriorFilmFrameColor.Answers.Item("None")
                    InteriorFilmFrameColor.AnsweredBy = AnsweredBy.RuleEngine
                End If
            ElseIf TestInteriorColor = "Silver" Then
                If InteriorFilmFrameColor.Answers.Item("Silver") IsNot Nothing Then
                    InteriorFilmFrameColor.CurrentAnswer = InteriorFilmFrameColor.Answers.Item("Silver")
                    InteriorFilmFrameColor.AnsweredBy = AnsweredBy.RuleEngine
                End If
            ElseIf TestInteriorColor = "Bronze" Then
                If InteriorFilmFrameColor.Answers.Item("Bronze") IsNot Nothing Then
                    InteriorFilmFrameColor.CurrentAnswer = InteriorFilmFrameColor.Answers.Item("Bronze")
                    InteriorFilmFrameColor.AnsweredBy = AnsweredBy.RuleEngine
                End If
            ElseIf TestInteriorColor = "Midnight" Then
                If InteriorFilmFrameColor.Answers.Item("Midnight") IsNot Nothing Then
                    InteriorFilmFrameColor.CurrentAnswer = InteriorFilmFrameColor.Answers.Item("Midnight")
                    InteriorFilmFrameColor.AnsweredBy = AnsweredBy.RuleEngine
                End If
            ElseIf TestInteriorColor = "1st Custom Color" Then
                If InteriorFilmFrameColor.Answers.Item("1st Custom Color") IsNot Nothing AndAlso InteriorFilmFrameColor.Answers.Item("1st Custom Color").Visible Then
                    InteriorFilmFrameColor.CurrentAnswer = InteriorFilmFrameColor.Answers.Item("1st Custom Color")
                    InteriorFilmFrameColor.AnsweredBy = AnsweredBy.RuleEngine
                End If
            End If

            ' The same cascade repeated for the sash question, so frame and sash receive matching
            ' auto-answers.
            If TestInteriorFinish = "Interior Laminate - Special Colors" Then
                If InteriorFilmSashColor.Answers.Item("1st Custom Color") IsNot Nothing AndAlso InteriorFilmSashColor.Answers.Item("1st Custom Color").Visible Then
                    InteriorFilmSashColor.CurrentAnswer = InteriorFilmSashColor.Answers.Item("1st Custom Color")
                    InteriorFilmSashColor.AnsweredBy = AnsweredBy.RuleEngine
                End If
            ElseIf TestInteriorFinish = "No Interior Laminate" Then
                If InteriorFilmSashColor.Answers.Item("None") IsNot Nothing Then
                    InteriorFilmSashColor.CurrentAnswer = InteriorFilmSashColor.Answers.Item("None")
                    InteriorFilmSashColor.AnsweredBy = AnsweredBy.RuleEngine
                End If
            ElseIf TestInteriorColor = "Silver" Then
                If InteriorFilmSashColor.Answers.Item("Silver") IsNot Nothing Then
                    InteriorFilmSashColor.CurrentAnswer = InteriorFilmSashColor.Answers.Item("Silver")
                    InteriorFilmSashColor.AnsweredBy = AnsweredBy.RuleEngine
                End If
            ElseIf TestInteriorColor = "Bronze" Then
                If InteriorFilmSashColor.Answers.Item("Bronze") IsNot Nothing Then
                    InteriorFilmSashColor.CurrentAnswer = InteriorFilmSashColor.Answers.Item("Bronze")
                    InteriorFilmSashColor.AnsweredBy = AnsweredBy.RuleEngine
                End If
            ElseIf TestInteriorColor = "Midnight" Then
                If InteriorFilmSashColor.Answers.Item("Midnight") IsNot Nothing Then
                    InteriorFilmSashColor.CurrentAnswer = InteriorFilmSashColor.Answers.Item("Midnight")
                    InteriorFilmSashColor.AnsweredBy = AnsweredBy.RuleEngine
                End If
            ElseIf TestInteriorColor = "1st Custom Color" Then
                If InteriorFilmSashColor.Answers.Item("1st Custom Color") IsNot Nothing AndAlso InteriorFilmSashColor.Answers.Item("1st Custom Color").Visible Then
                    InteriorFilmSashColor.CurrentAnswer = InteriorFilmSashColor.Answers.Item("1st Custom Color")
                    InteriorFilmSashColor.AnsweredBy = AnsweredBy.RuleEngine
                End If
            End If
        End If


        '*****************
        '*Glastra
        '*****************
        If (IsForgent AndAlso Model = "Glastra") OrElse IsFSCSlidingDoor OrElse IsFSCSlidingDoorTransom Then

            ' The branches run in order and only the first match applies. A Forgent direct-set or
            ' fixed 4500 Complete Unit or Mull Kit shows only the frame question, because this
            ' branch comes before the plain Complete Unit/Mull Kit branch that shows both.
            If ((IsForgentDirectSet OrElse Is4500Fixed) AndAlso (UnitType = "Complete Unit" Or UnitType = "Mull Kit")) OrElse UnitType = "Glass Only" Or UnitType = "Frame Only" Then
                InteriorFilmFrameColor.Visible = True
            ElseIf UnitType = "Sash Only" Then
                InteriorFilmSashColor.Visible = True
            ElseIf UnitType = "Complete Unit" Or UnitType = "Mull Kit" Then
                InteriorFilmFrameColor.Visible = True
                InteriorFilmSashColor.Visible = True
            ElseIf IsComponentPartsGlazingBead AndAlso CurrentBaseColor = "Sahara" AndAlso Not IsForgentDirectSet Then
                InteriorFilmSashColor.Visible = True
            ElseIf IsComponentPartsGlazingBead AndAlso CurrentBaseColor = "Sahara" AndAlso IsForgentDirectSet Then
                InteriorFilmFrameColor.Visible = True
            ElseIf UnitType = "Component Part Kit" AndAlso IsForgentDirectSet And Not IsComponentPartsGlazingBead Then
                InteriorFilmFrameColor.Visible = True
            ElseIf UnitType = "Component Part Kit" AndAlso IsComponentPartsPDLKit Then
                InteriorFilmFrameColor.Visible = True
                InteriorFilmSashColor.Visible = True
            ElseIf UnitType = "Component Part Kit" AndAlso IsComponentPartsGlazingBead Then
                InteriorFilmSashColor.Visible = True
            End If

            If IsFSCSlidingDoor OrElse IsFSCSlidingDoorTransom Then
                ' FSC doors get a fixed answer set. Everything is hidden first, then "Midnight",
                ' "None" and "Bronze" are shown, and "Silver" and "Moondance" only on a "Cloud"
                ' base colour.
                InteriorFilmFrameColor.HideAllAnswers()
                InteriorFilmSashColor.HideAllAnswers()
                InteriorFilmFrameColor.Answers.SetVisible(True, "Midnight")
                InteriorFilmSashColor.Answers.SetVisible(True, "Midnight")
                InteriorFilmFrameColor.Answers.SetVisible(True, "None")
                InteriorFilmSashColor.Answers.SetVisible(True, "None")
                InteriorFilmFrameColor.Answers.SetVisible(True, "Bronze")
                InteriorFilmSashColor.Answers.SetVisible(True, "Bronze")
                If CurrentBaseColor = "Cloud" Then
                    InteriorFilmFrameColor.Answers.SetVisible(True, "Silver")
                    InteriorFilmSashColor.Answers.SetVisible(True, "Silver")
                    InteriorFilmFrameColor.Answers.SetVisible(True, "Moondance")
                    InteriorFilmSashColor.Answers.SetVisible(True, "Moondance")
                End If
            End If


            ' Runs after the FSC block, so it removes "Silver" and "Moondance" from both questions
            ' even if they were just shown there. It applies to double-hung, Forgent sliding or
            ' triple sliding windows and any "Sahara" base.
            If IsDoubleHung OrElse IsDoubleHungStudio OrElse IsForgentDoubleHungDirectSet OrElse IsForgentSlidingWindow OrElse IsForgentTripleSlidingWindow OrElse CurrentBaseColor = "Sahara" Then
                InteriorFilmFrameColor.Answers.SetVisible(False, "Silver")
                InteriorFilmSashColor.Answers.SetVisible(False, "Silver")
                InteriorFilmFrameColor.Answers.SetVisible(False, "Moondance")
                InteriorFilmSashColor.Answers.SetVisible(False, "Moondance")
            End If

            ' Only "None", "Midnight" and "Bronze" on the frame film question filter the sash
            ' answers, and only for Complete Unit or Mull Kit. Any other frame colour leaves the
            ' sash answers as they are.
            CurrentFilmColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Film Frame Color", True)
            If UnitType = "Complete Unit" OrElse UnitType = "Mull Kit" Then

                If CurrentFilmColor = "None" Then
                    ValidateFinishAnswersFromTable(SourceWindow, "None", InteriorFilmSashColor)
                ElseIf CurrentFilmColor = "Midnight" Then
                    ValidateFinishAnswersFromTable(SourceWindow, "Midnight", InteriorFilmSashColor)
                ElseIf CurrentFilmColor = "Bronze" Then
                    ValidateFinishAnswersFromTable(SourceWindow, "Bronze", InteriorFilmSashColor)
                End If

            End If

        End If


        '*********************
        '*Silver & Moondance
        '*Secondary Filters
        '*********************
        If Is4500 AndAlso Not (IsFSCSlidingDoor OrElse IsFSCSlidingDoorTransom) Then
            ' Every 4500 unit that is not an FSC door loses "Silver" and "Moondance" on both
            ' questions. Because this comes after the Glastra block, nothing earlier in the
            ' routine can bring them back.
            InteriorFilmFrameColor.Answers.SetVisible(False, "Silver")
            InteriorFilmSashColor.Answers.SetVisible(False, "Silver")
            InteriorFilmFrameColor.Answers.SetVisible(False, "Moondance")
            InteriorFilmSashColor.Answers.SetVisible(False, "Moondance")
        End If

        '*******************
        '*Internal Filters
        '*******************
        ValidateInternalAnswers(SourceWindow, InteriorFilmFrameColor, FrameValidationTable)
        ' The frame and sash tables are applied separately, each to its own question.
        ValidateInternalAnswers(SourceWindow, InteriorFilmSashColor, SashValidationTable)

        ' Runs last so it acts on the final visibility and answer choices of both questions.
        ValidateCurrentQuestion(InteriorFilmFrameColor, SourceWindow)
        ValidateCurrentQuestion(InteriorFilmSashColor, SourceWindow)

    End Sub

    ''' <summary>
    ''' Can only make the display colour scheme question visible; it never hides it.
    ''' </summary>
    Private Sub Validate_DisplayUnitColorSchemeQuestion(ByVal SourceWindow As AWindow, ByRef DisplayUnitColorScheme As Question)

        If DisplayUnitColorScheme Is Nothing Then Exit Sub

        Dim DisplayUnit As String
        Dim IsPhase2, IsVinyl, IsSashKit As Boolean

        DisplayUnit = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Display Unit", True)
        IsVinyl = CC_IsVinyl(SourceWindow)
        IsPhase2 = CC_IsPhase2(SourceWindow)
        IsSashKit = CC_IsSashKit(SourceWindow)

        ' Shown only for a real display unit, meaning anything other than "", "No" or "Tabletop
        ' Display", on a Phase 2 unit that is neither vinyl nor a sash kit. For example, "Tabletop
        ' Display" leaves the visibility unchanged.
        If DisplayUnit <> "" And DisplayUnit <> "No" And DisplayUnit <> "Tabletop Display" AndAlso Not IsVinyl AndAlso Not IsSashKit AndAlso IsPhase2 Then
            DisplayUnitColorScheme.Visible = True
        End If

        ' Unlike the other routines, this one passes Nothing as the window to
        ' ValidateCurrentQuestion.
        ValidateCurrentQuestion(DisplayUnitColorScheme, Nothing)

    End Sub

    ''' <summary>
    ''' Decides whether the jambliner cover question appears and whether it offers White Vinyl or
    ''' only Wood Wrapped, based on the interior finishes and colours.
    ''' </summary>
    Private Sub Validate_JamblinerCoverQuestion(ByVal SourceWindow As AWindow, ByRef JamblinerCover As Question)

        If JamblinerCover Is Nothing Then Exit Sub

        Dim CheckInteriorFinish, CheckInteriorFrameFinish, CheckColor, CheckFrameColor, CheckModel, CheckUnitType As String
        Dim FilterList As New List(Of String)

        CheckInteriorFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Finish", True)
        CheckInteriorFrameFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish", True)
        CheckColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color", True)
        CheckFrameColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Color", True)
        CheckModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        CheckUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)

        ' Three gates must all pass: a hung, hung-bay or pocket window shape; a Sterling or XL
        ' Sterling model, where a pocket window passes this gate whatever its model; and a
        ' Complete Unit, Mull Kit or Frame Only unit type. Outside the gate the visibility is
        ' untouched and the filter list stays empty.
        If (CC_IsDoubleHung(SourceWindow) Or CC_IsSingleHung(SourceWindow) Or CC_IsDoubleHungBay(SourceWindow) Or CC_IsSingleHungBay(SourceWindow) Or CC_IsPocketWindow(SourceWindow)) AndAlso (CheckModel = "Sterling" Or CheckModel = "XL Sterling" Or CC_IsPocketWindow(SourceWindow)) AndAlso (CheckUnitType = "Complete Unit" Or CheckUnitType = "Mull Kit" Or CheckUnitType = "Frame Only") Then
            ' A primed finish on either the interior finish or the interior frame finish shows the
            ' question without changing its answers.
            If CheckInteriorFinish = "Primed Latex" Or CheckInteriorFinish = "KP2 Primed" Or CheckInteriorFinish = "Primed" Or CheckInteriorFrameFinish = "Primed Latex" Or CheckInteriorFrameFinish = "KP2 Primed" Or CheckInteriorFrameFinish = "Primed" Then
                JamblinerCover.Visible = True
            ElseIf (CheckInteriorFrameFinish = "Colored Prefinish" AndAlso (CheckColor = "Bright White" OrElse CheckFrameColor = "Bright White")) OrElse (CheckInteriorFrameFinish = "K-Kron2" AndAlso (CheckColor = "White" OrElse CheckFrameColor = "White")) Then
                JamblinerCover.Visible = True
                JamblinerCover.Answers.SetVisible(True, "White Vinyl")
                FilterList.Add("Wood Wrapped")
            Else
                ' Any other finish inside the gate leaves "Wood Wrapped" as the only visible
                ' answer.
                JamblinerCover.Visible = True
                JamblinerCover.HideAllAnswers()
                JamblinerCover.Answers.SetVisible(True, "Wood Wrapped")
            End If
        End If

        ' FilterList holds "Wood Wrapped" only after the colour-prefinish branch; in every other
        ' case it is empty.
        ValidateInternalAnswers(SourceWindow, JamblinerCover, FilterList)

        ValidateCurrentQuestion(JamblinerCover, SourceWindow)

    End Sub

    ''' <summary>
    ''' Shows the vinyls colour question for Majesta hung units and puts "White" in the filter list.
    ''' </summary>
    Private Sub Validate_VinylsColorQuestion(ByVal SourceWindow As AWindow, ByRef VinylsColor As Question)

        If VinylsColor Is Nothing Then Exit Sub

        Dim CheckModel, CheckUnitType As String
        Dim IsDoubleHung, IsSingleHung, IsInternal As Boolean
        Dim FilterList As New List(Of String)

        CheckModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        CheckUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        IsDoubleHung = CC_IsDoubleHung(SourceWindow)
        IsSingleHung = CC_IsSingleHung(SourceWindow)
        IsInternal = CC_IsInternal(SourceWindow)

        ' For example, a Majesta single-hung "Sash Only" unit qualifies, while a Majesta "Glass
        ' Only" unit does not and keeps its incoming visibility.
        If CheckModel = "Majesta" And (IsDoubleHung OrElse IsSingleHung) AndAlso (CheckUnitType = "Complete Unit" Or CheckUnitType = "Mull Kit" Or CheckUnitType = "Frame Only" Or CheckUnitType = "Sash Only" Or CheckUnitType = "Jambliner Only") Then
            VinylsColor.Visible = True
            FilterList.Add("White")
        End If


        ' When the condition above fails, FilterList is empty.
        ValidateInternalAnswers(SourceWindow, VinylsColor, FilterList)

        ValidateCurrentQuestion(VinylsColor, Nothing)

    End Sub

#End Region

End Class
