' Cleans up and filters the service and internal-use questions of a window configuration. Internal
' notes are validated one question at a time, and each glass sub-unit's drawing number has its
' spaces stripped before it is validated. The custom-unit filters reveal description questions or
' hide whole groups, based on the window's custom, other-shape and internal flags. The mull-group
' and replacement-item filters both count the distinct sub-mull groups in the window's parent
' window group in the same way. They then use that count, or the selected group number, to decide
' which answers stay visible before locking the service question.
#Region " Option Statements "

Option Explicit On

#End Region ' Option Statements

Partial Public Class WindowQuestionFiltering_Service
    Inherits VSAPKLibrary

#Region "  Member Declarations  "

#End Region ' Member Declarations

#Region " Methods "

    '------------ FILTERING
    Private Sub ValidateGlassDrawingFreeText(ByVal oDrawingFreeTextQuestion As Question)
        If oDrawingFreeTextQuestion Is Nothing Then Exit Sub   'Question is not visible - do nothing
        ' Only plain spaces are removed, wherever they occur, so "GD 12 A" becomes "GD12A"; tabs
        ' and other characters pass through unchanged.
        Dim outText As String = oDrawingFreeTextQuestion.CurrentStringValue
        ''''''''''''''''''''''''''' STRIPPING ILLEGAL CHARACTERS ''''''''''''''''''''''''''
        outText = Replace(outText, " ", "")
        ''''''''''''''''''''''''''''''' END OF STRIPPING ''''''''''''''''''''''''''''''''''
        If (oDrawingFreeTextQuestion.CurrentStringValue <> outText) Then
            ' The value is written back only when the text differs, so a value that already has no
            ' spaces is never reassigned.
            oDrawingFreeTextQuestion.CurrentStringValue = outText
        End If
    End Sub

    ''' <summary>
    ''' Runs ValidateCurrentQuestion on every note and cost question of the internal group, then on
    ''' the drawing number of each glass sub-unit. oInternalGroup must be set, because its Questions
    ''' lookup is used without a check. SourceWindow is used only to find the glass sub-units.
    ''' </summary>
    Private Sub ValidateInternalNotes(ByVal SourceWindow As AWindow, ByVal oInternalGroup As QuestionGroup)

        'fetch all required questions from Internal Group
        Dim oOrderChangeQuestion As Question = oInternalGroup.Questions("Order Change")
        Dim oOrderChangeTypeQuestion As Question = oInternalGroup.Questions("Order Change Type")
        Dim oOrderChangeDescriptionQuestion As Question = oInternalGroup.Questions("Order Change Description")
        Dim oOrderChangeUserName As Question = oInternalGroup.Questions("Order Change User Name")
        Dim oOrderAlreadyReleasedToProductionQuestion As Question = oInternalGroup.Questions("Order Already Released to Production")
        Dim oSpecialOrderPartsAlreadyPurchasedQuestion As Question = oInternalGroup.Questions("Special Order Parts Already Purchased")
        Dim oOrderChangeAdministrativeCharge As Question = oInternalGroup.Questions("Order Change Administrative Charge")
        Dim oMilenixGlassCost As Question = oInternalGroup.Questions("Milenix Glass Cost")
        Dim oMilenixDrawingsCost As Question = oInternalGroup.Questions("Milenix Drawings Cost")
        Dim oMilenixWoodPartsCost As Question = oInternalGroup.Questions("Milenix Wood Parts Cost")
        Dim oMilenixMetalCost As Question = oInternalGroup.Questions("Milenix Metal Cost")
        Dim oMilenixPrefinishCost As Question = oInternalGroup.Questions("Milenix Prefinish Cost")
        Dim oMilenixPurchasedPartsCost As Question = oInternalGroup.Questions("Milenix Purchased Parts Cost")
        Dim oMilenixOtherCost As Question = oInternalGroup.Questions("Milenix Other Cost")
        Dim oNoteToManufacturingQuestion As Question = oInternalGroup.Questions("Note to Manufacturing")
        Dim oFabbingNotesQuestion As Question = oInternalGroup.Questions("Fabbing Notes")
        Dim oWeldingNotesQuestion As Question = oInternalGroup.Questions("Welding Notes")
        Dim oSubAssemblyNotesQuestion As Question = oInternalGroup.Questions("Sub-Assembly Notes")
        Dim oMullingNotesQuestion As Question = oInternalGroup.Questions("Mulling Notes")
        Dim oGlazingNotesQuestion As Question = oInternalGroup.Questions("Glazing Notes")
        Dim oLiteDivisionNotesQuestion As Question = oInternalGroup.Questions("Lite Division Notes")
        Dim oFinalAssemblyNotesQuestion As Question = oInternalGroup.Questions("Final Assembly Notes")
        Dim oWoodPartsNotesQuestion As Question = oInternalGroup.Questions("Wood Parts Notes")
        Dim oAccessoriesNotesQuestion As Question = oInternalGroup.Questions("Accessories Notes")
        Dim oPaintNotesQuestion As Question = oInternalGroup.Questions("Paint Notes")
        Dim oHardwareNotesQuestion As Question = oInternalGroup.Questions("Hardware Notes")
        Dim oSpecialsNotesQuestion As Question = oInternalGroup.Questions("Specials Notes")
        Dim oShippingNotesQuestion As Question = oInternalGroup.Questions("Shipping Notes")
        Dim oNoteToPurchasingQuestion As Question = oInternalGroup.Questions("Note to Purchasing")
        Dim oPurchasingNotesQuestion As Question = oInternalGroup.Questions("Purchasing Notes")

        ' Each lookup result is passed straight on without a Nothing check here, always with
        ' Nothing as the second argument. The calls run in the same order the questions were
        ' fetched.
        ValidateCurrentQuestion(oOrderChangeQuestion, Nothing)
        ValidateCurrentQuestion(oOrderChangeTypeQuestion, Nothing)
        ValidateCurrentQuestion(oOrderChangeDescriptionQuestion, Nothing)
        ValidateCurrentQuestion(oOrderChangeUserName, Nothing)
        ValidateCurrentQuestion(oOrderAlreadyReleasedToProductionQuestion, Nothing)
        ValidateCurrentQuestion(oSpecialOrderPartsAlreadyPurchasedQuestion, Nothing)
        ValidateCurrentQuestion(oOrderChangeAdministrativeCharge, Nothing)
        ValidateCurrentQuestion(oMilenixGlassCost, Nothing)
        ValidateCurrentQuestion(oMilenixDrawingsCost, Nothing)
        ValidateCurrentQuestion(oMilenixWoodPartsCost, Nothing)
        ValidateCurrentQuestion(oMilenixMetalCost, Nothing)
        ValidateCurrentQuestion(oMilenixPrefinishCost, Nothing)
        ValidateCurrentQuestion(oMilenixPurchasedPartsCost, Nothing)
        ValidateCurrentQuestion(oMilenixOtherCost, Nothing)
        ValidateCurrentQuestion(oNoteToManufacturingQuestion, Nothing)
        ValidateCurrentQuestion(oFabbingNotesQuestion, Nothing)
        ValidateCurrentQuestion(oWeldingNotesQuestion, Nothing)
        ValidateCurrentQuestion(oSubAssemblyNotesQuestion, Nothing)
        ValidateCurrentQuestion(oMullingNotesQuestion, Nothing)
        ValidateCurrentQuestion(oGlazingNotesQuestion, Nothing)
        ValidateCurrentQuestion(oLiteDivisionNotesQuestion, Nothing)
        ValidateCurrentQuestion(oFinalAssemblyNotesQuestion, Nothing)
        ValidateCurrentQuestion(oWoodPartsNotesQuestion, Nothing)
        ValidateCurrentQuestion(oAccessoriesNotesQuestion, Nothing)
        ValidateCurrentQuestion(oPaintNotesQuestion, Nothing)
        ValidateCurrentQuestion(oHardwareNotesQuestion, Nothing)
        ValidateCurrentQuestion(oSpecialsNotesQuestion, Nothing)
        ValidateCurrentQuestion(oShippingNotesQuestion, Nothing)
        ValidateCurrentQuestion(oNoteToPurchasingQuestion, Nothing)
        ValidateCurrentQuestion(oPurchasingNotesQuestion, Nothing)

        '' find all glass windows
        Dim oSubWindow As AWindow
        Dim oInternalGroupGlass As QuestionGroup
        Dim oGlassDrawingNumber As Question
        ' FindSubUnits is asked for the units matching "Glass". A sub-unit with no "Internal Use"
        ' group, or with no "Glass Drawing#" question, is skipped.
        For Each oSubWindow In CommonConstants.FindSubUnits(SourceWindow, "Glass")
            oInternalGroupGlass = oSubWindow.QuestionGroups("Internal Use")
            If Not oInternalGroupGlass Is Nothing Then
                oGlassDrawingNumber = oInternalGroupGlass.Questions("Glass Drawing#")
                If Not oGlassDrawingNumber Is Nothing Then
                    ' Stripping comes before validation, so a value such as "GD 12" is validated
                    ' as "GD12".
                    ValidateGlassDrawingFreeText(oGlassDrawingNumber)
                    ValidateCurrentQuestion(oGlassDrawingNumber, Nothing)
                End If
            End If
        Next oSubWindow
    End Sub

    ''' <summary>
    ''' This method only hides questions, never shows them. The whole group is hidden when the unit
    ''' is neither custom nor other-shaped, or when the Unit group's Panel Style back-end value is
    ''' "Custom Panel Style w/ Glass" on an internal window. Otherwise visibility is left as it was.
    ''' The parameter is never reassigned, so passing it ByRef changes nothing for the caller.
    ''' </summary>
    Private Sub FilterCustomUnit(ByVal SourceWindow As AWindow, ByRef oCustomUnitGroup As QuestionGroup)
        Dim CC_CustomUnit As Boolean
        Dim CC_IsOtherShape As Boolean
        Dim CC_IsVistaLuxeAL As Boolean

        ' This guard comes before the flag lookups, so nothing is computed for a window without
        ' this group.
        If oCustomUnitGroup Is Nothing Then Exit Sub

        CC_CustomUnit = CSSharedFunctions.CC_IsCustomUnit(SourceWindow)
        CC_IsOtherShape = CSSharedFunctions.CC_IsOtherShape(SourceWindow)
        CC_IsVistaLuxeAL = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)

        ' VB's Or does not short-circuit, so the Panel Style lookup and CC_IsInternal run even
        ' when the first test already decides the result. Example: a custom, non-other-shape unit
        ' with panel style "Custom Panel Style w/ Glass" is hidden on an internal window. The same
        ' unit on a non-internal window is not hidden by this method.
        If Not (CC_CustomUnit Or CC_IsOtherShape) Or _
        ((GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "") = "Custom Panel Style w/ Glass") And CSSharedFunctions.CC_IsInternal(SourceWindow)) Or _
        (oCustomUnitGroup Is Nothing) Then
            'hide all
            oCustomUnitGroup.HideAllQuestions()
        End If
    End Sub

    ''' <summary>
    ''' Reveals description questions only for a custom unit and hides the whole group otherwise. It
    ''' never hides single questions, so any question it does not show keeps the visibility it
    ''' already had.
    ''' </summary>
    Private Sub FilterCustomUnitDescriptions(ByVal SourceWindow As AWindow, ByRef oCustomUnitDescriptionsGroup As QuestionGroup)
        Dim CC_CustomUnit, CC_IsOtherShape, CC_IsInternal As Boolean

        If oCustomUnitDescriptionsGroup Is Nothing Then Exit Sub
        CC_CustomUnit = CSSharedFunctions.CC_IsCustomUnit(SourceWindow)
        CC_IsOtherShape = CSSharedFunctions.CC_IsOtherShape(SourceWindow)
        CC_IsInternal = CSSharedFunctions.CC_IsInternal(SourceWindow)

        ' Each question is shown only if the group has it. Display and Unit Description also
        ' require the unit not to be other-shaped, so a custom other-shape unit gets every
        ' description except those two.
        If (CC_CustomUnit) Then
            If oCustomUnitDescriptionsGroup.Questions("Performance Description") IsNot Nothing Then oCustomUnitDescriptionsGroup.Questions("Performance Description").Visible = True
            If oCustomUnitDescriptionsGroup.Questions("Display") IsNot Nothing And Not CC_IsOtherShape Then oCustomUnitDescriptionsGroup.Questions("Display").Visible = True
            If oCustomUnitDescriptionsGroup.Questions("Unit Description") IsNot Nothing And Not CC_IsOtherShape Then oCustomUnitDescriptionsGroup.Questions("Unit Description").Visible = True
            If oCustomUnitDescriptionsGroup.Questions("Dimensions Description") IsNot Nothing Then oCustomUnitDescriptionsGroup.Questions("Dimensions Description").Visible = True
            If oCustomUnitDescriptionsGroup.Questions("Hardware-Accessories Description") IsNot Nothing Then oCustomUnitDescriptionsGroup.Questions("Hardware-Accessories Description").Visible = True
            If oCustomUnitDescriptionsGroup.Questions("Screen-Combo Description") IsNot Nothing Then oCustomUnitDescriptionsGroup.Questions("Screen-Combo Description").Visible = True
            If oCustomUnitDescriptionsGroup.Questions("Species-Finish-Color Description") IsNot Nothing Then oCustomUnitDescriptionsGroup.Questions("Species-Finish-Color Description").Visible = True
            If oCustomUnitDescriptionsGroup.Questions("Casing-Jambs-Trim Description") IsNot Nothing Then oCustomUnitDescriptionsGroup.Questions("Casing-Jambs-Trim Description").Visible = True
            If oCustomUnitDescriptionsGroup.Questions("Miscellaneous Description") IsNot Nothing Then oCustomUnitDescriptionsGroup.Questions("Miscellaneous Description").Visible = True
            If oCustomUnitDescriptionsGroup.Questions("FSC Unit") IsNot Nothing Then oCustomUnitDescriptionsGroup.Questions("FSC Unit").Visible = True
            ' FSC Mixed Credit depends on the FSC Unit answer in the Item Description group. It is
            ' shown only when that back-end value is exactly "Yes", and it is not hidden here for
            ' any other value.
            If oCustomUnitDescriptionsGroup.Questions("FSC Mixed Credit") IsNot Nothing Then
                If GetQuestionCurrentBackEndValue(SourceWindow, "Item Description", "FSC Unit", True, "") = "Yes" Then
                    oCustomUnitDescriptionsGroup.Questions("FSC Mixed Credit").Visible = True
                End If
            End If
        End If

        ' The group was already checked for Nothing above, so in practice this branch runs for
        ' every non-custom unit.
        If (Not CC_CustomUnit) And Not (oCustomUnitDescriptionsGroup Is Nothing) Then
            oCustomUnitDescriptionsGroup.HideAllQuestions()
        End If
    End Sub

    ''' <summary>
    ''' Counts the distinct sub-mull groups in the window's parent window group. For field-service
    ''' or component-parts windows, it then shows only the mull-group answers numbered up to that
    ''' count. The question is left untouched when it is Nothing, when the count is zero, or when
    ''' the window is neither field service nor component parts.
    ''' </summary>
    Public Sub FilterServiceMullGroup(ByVal SourceWindow As AWindow, ByRef ForWhichMullGroup As Question)
        ' Holds the number of distinct sub-mull groups found; each answer's FloatValue is compared
        ' against it.
        Dim lngCount As Single = 0
        ' Collects every window already assigned to a counted sub-mull group, so a later depot
        ' that starts with one of them is not counted twice.
        Dim colWIDs As WindowList


        Dim CC_IsFieldService As Boolean = CSSharedFunctions.CC_IsFieldService(SourceWindow)
        Dim CC_IsComponentParts As Boolean = CSSharedFunctions.CC_IsComponentParts(SourceWindow)

        ' Counting needs a parent and mull window groups. Without either, the count stays 0 and
        ' the method exits below.
        If Not SourceWindow.ParentCommon Is Nothing Then
            If Not SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups Is Nothing Then
                colWIDs = New WindowList
                ' Example: take three depots where the second depot's first window already belongs
                ' to the first depot's sub-mull group. The count is 2, because only the first and
                ' third depots add new windows.
                For Each mullDepot As MullWindowGroups In SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups
                    Dim TempSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(mullDepot.Windows(0))
                    Dim Broken As Boolean = False
                    ' Only the depot's first window is checked, and it is compared by reference
                    ' against the collected windows.
                    For Each ATempSMG As AWindow In colWIDs
                        If ATempSMG Is mullDepot.Windows(0) Then
                            Broken = True
                        End If
                    Next
                    If Not Broken Then
                        lngCount += 1
                        colWIDs.AddRange(TempSMG.WIDs)
                    End If
                Next
            End If
        End If

        If ForWhichMullGroup Is Nothing Or lngCount = 0 Then
            Exit Sub
        End If

        If CC_IsFieldService Or CC_IsComponentParts Then

            ForWhichMullGroup.Visible = True
            ' Hiding all answers first makes the visible set depend only on the current count.
            ' Answers shown on an earlier pass with a larger count are hidden again.
            ForWhichMullGroup.HideAllAnswers()

            For Each oAnswer As Answer In ForWhichMullGroup.Answers

                ' With a count of 2, the answers whose values are 1 and 2 become visible and the
                ' answer with value 3 stays hidden.
                If oAnswer.FloatValue <= lngCount Then
                    oAnswer.Visible = True
                End If

            Next

            ' The service questions are locked only when at least one answer is visible. With none
            ' visible, the question itself is hidden again.
            If ForWhichMullGroup.VisibleAnswerCount() > 0 Then

                LockServiceQuestions(SourceWindow, "Unit", ForWhichMullGroup.BackendName)

            Else
                '#668: and 669 #1125
                ForWhichMullGroup.Visible = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Narrows the Replacement Item answers to those allowed by the windows of the sub-mull group
    ''' selected in For Which Mull Group. It then applies the Parts and Parts Only rules by material
    ''' and screen type, may switch a Jambliner Only answer, and locks the service questions. When
    ''' no mull group is selected, only the field-service reveal runs.
    ''' </summary>
    Private Sub FilterReplacementItem(ByVal SourceWindow As AWindow)
        Dim bCompleteUnit, bFrameOnly, bSashOnly, bScreenOnly, bGlassOnly, bGrilleOnly, bCombinationOnly, bJamblinerOnly, bHeadSillTrackOnly As Boolean
        Dim bAstragalOnly, bStationaryAstragalOnly, bSillOnly, bComponentPartKit, bParts, bMullKit, bPartsOnly, bNoPartsFieldServiceOnly As Boolean
        Dim bVinyl, isDevServer, bOtherShape, bMullGroupFound As Boolean
        Dim bReplacementItemAttach, repCon As Boolean
        Dim replacementItemQuestion As Question

        ' The Unit group is assumed to exist; only a missing question is guarded.
        replacementItemQuestion = SourceWindow.QuestionGroups("Unit").Questions("Replacement Item")

        If replacementItemQuestion Is Nothing Then Exit Sub 'Do not Run if Question Does Not Exist
        ' For field-service windows all answers are shown first, so the hiding below starts from a
        ' full list rather than from the previous pass.
        If CC_IsFieldService(SourceWindow) Then
            replacementItemQuestion.Visible = True
            replacementItemQuestion.ShowAllAnswers()

        End If

        Dim strFWMG As String
        strFWMG = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "For Which Mull Group", True, "")


        ' Every answer flag starts false. A flag becomes true when any window in the selected
        ' group allows that answer, and any flag still false hides its answer below.
        bCompleteUnit = False
        bFrameOnly = False
        bGlassOnly = False
        bGrilleOnly = False
        bCombinationOnly = False
        bSashOnly = False
        bScreenOnly = False
        bJamblinerOnly = False
        bHeadSillTrackOnly = False
        bComponentPartKit = False
        bAstragalOnly = False
        bStationaryAstragalOnly = False
        bSillOnly = False
        bParts = False
        bMullKit = False
        bPartsOnly = False
        bNoPartsFieldServiceOnly = False
        bMullGroupFound = False
        bOtherShape = False
        bReplacementItemAttach = False

        ' The vinyl check reads SourceWindow itself, not the windows of the selected group.
        isDevServer = CC_IsUserOnDevServer(SourceWindow)
        bVinyl = CC_IsVinyl(SourceWindow)
        ' repCon starts true and is cleared by any window of a listed transom, picture, studio,
        ' pocket, tilt-turn or sliding type. It later decides whether Parts is shown for non-vinyl
        ' units.
        repCon = True

        ' strFWMG must hold a whole-number back-end value here, since CInt below converts it for
        ' each depot.
        If strFWMG <> "" Then
            Dim lngCount As Double = 0
            Dim colWIDs As WindowList
            Dim blnBroken As Boolean
            colWIDs = New WindowList
            ' Uses the same distinct sub-mull group count as FilterServiceMullGroup, but compares
            ' the running count with the selected group number after each depot.
            For Each mullDepot As MullWindowGroups In SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups
                Dim TempSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(mullDepot.Windows(0))
                blnBroken = False
                For Each ATempSMG As AWindow In colWIDs
                    If ATempSMG Is mullDepot.Windows(0) Then
                        blnBroken = True
                    End If
                Next
                If Not blnBroken Then
                    lngCount = lngCount + 1
                    colWIDs.AddRange(TempSMG.WIDs)
                End If
                ' Example: with "2" selected, the depot that raises the count to 2 supplies the
                ' windows to check.
                If lngCount = CInt(strFWMG) Then
                    ' bReplacementItemAttach ends true only if the group has windows and every one
                    ' is a double or triple slider; a single other window clears it.
                    If TempSMG.WIDs.Count > 0 Then bReplacementItemAttach = True
                    For Each currentWindow As Window In TempSMG.WIDs
                        'for all windows in the selected mullwindow
                        'check if the replacement item query is valid given the current panel style
                        If Not (CC_IsDoubleSlider(currentWindow) Or CC_IsTripleSlider(currentWindow)) _
                        Then bReplacementItemAttach = False


                        ' Both branches clear repCon, so any window of a type in either list stops
                        ' Parts from being re-shown later.
                        If CC_IsCasementAwningTransom(currentWindow) _
                        Or CC_IsCasementAwningPicture(currentWindow) _
                        Or CC_IsDoubleSingleHungStudio(currentWindow) _
                        Or CC_IsDoubleSingleHungTransom(currentWindow) _
                        Or CC_IsPocketWindow(currentWindow) _
                        Or CC_IsTiltTurn(currentWindow) _
                        Or CC_IsTiltTurnTransom(currentWindow) _
                        Or CC_IsTiltTurnPicture(currentWindow) _
                        Or CC_IsSwingingDoorTransom(currentWindow) _
                        Or CC_IsSlidingDoorTransom(currentWindow) _
                        Then
                            repCon = False
                        ElseIf CC_IsSingleSliding(currentWindow) Or CC_IsDoubleSliding(currentWindow) _
                        Or CC_IsDoubleSlider(currentWindow) Or CC_IsTripleSliding(currentWindow) _
                        Or CC_IsTripleSlider(currentWindow) Or CC_IsQuadSliding(currentWindow) _
                        Or CC_IsVistaLuxeDirectSet(currentWindow) Then
                            repCon = False
                        End If
                        ' Each answer is checked per window and kept if any window allows it. A
                        ' group where only one window allows Glass Only still keeps Glass Only.
                        If Me.FilterReplacementItemAnswers(currentWindow, "Complete Unit") Then bCompleteUnit = True
                        If Me.FilterReplacementItemAnswers(currentWindow, "Frame Only") Then bFrameOnly = True
                        If Me.FilterReplacementItemAnswers(currentWindow, "Sash Only") Then bSashOnly = True
                        If Me.FilterReplacementItemAnswers(currentWindow, "Screen Only") Then bScreenOnly = True
                        If Me.FilterReplacementItemAnswers(currentWindow, "Glass Only") Then bGlassOnly = True
                        If Me.FilterReplacementItemAnswers(currentWindow, "Grille Only") Then bGrilleOnly = True
                        If Me.FilterReplacementItemAnswers(currentWindow, "Combination Only") Then bCombinationOnly = True
                        If Me.FilterReplacementItemAnswers(currentWindow, "Jambliner Only") Then bJamblinerOnly = True
                        If Me.FilterReplacementItemAnswers(currentWindow, "Head / Sill Track Only") Then bHeadSillTrackOnly = True
                        If Me.FilterReplacementItemAnswers(currentWindow, "Astragal Only") Then bAstragalOnly = True
                        If Me.FilterReplacementItemAnswers(currentWindow, "Stationary Astragal Only") Then bStationaryAstragalOnly = True
                        If Me.FilterReplacementItemAnswers(currentWindow, "Sill Only") Then bSillOnly = True
                        If Me.FilterReplacementItemAnswers(currentWindow, "Component Part Kit") Then bComponentPartKit = True
                        If Me.FilterReplacementItemAnswers(currentWindow, "Parts") Then bParts = True
                        If Me.FilterReplacementItemAnswers(currentWindow, "Mull Kit") Then bMullKit = True
                        If Me.FilterReplacementItemAnswers(currentWindow, "Parts Only") Then bPartsOnly = True
                        If Me.FilterReplacementItemAnswers(currentWindow, "No Parts, Field Service Only") Then bNoPartsFieldServiceOnly = True
                        bMullGroupFound = True
                        ' Unit/Subassembly stays visible only when at least one window in the
                        ' group is other-shaped.
                        If CC_IsOtherShape(currentWindow) Then
                            bOtherShape = True
                        End If
                    Next
                End If
                ' Leaves the depot loop once the selected group's windows have been checked.
                If bMullGroupFound Then GoTo anotherBreak
            Next
anotherBreak:
            ' Answers are only hidden here, never shown, and a missing answer is skipped. If the
            ' selected number exceeds the group count, no group is found and every listed answer
            ' is hidden.
            If Not bCompleteUnit And replacementItemQuestion.Answers("Complete Unit") Is Nothing = False Then : replacementItemQuestion.Answers("Complete Unit").Visible = False : End If
            If Not bFrameOnly And replacementItemQuestion.Answers("Frame Only") Is Nothing = False Then : replacementItemQuestion.Answers("Frame Only").Visible = False : End If
            If Not bSashOnly And replacementItemQuestion.Answers("Sash Only") Is Nothing = False Then : replacementItemQuestion.Answers("Sash Only").Visible = False : End If
            If Not bScreenOnly And replacementItemQuestion.Answers("Screen Only") Is Nothing = False Then : replacementItemQuestion.Answers("Screen Only").Visible = False : End If
            If Not bGlassOnly And replacementItemQuestion.Answers("Glass Only") Is Nothing = False Then : replacementItemQuestion.Answers("Glass Only").Visible = False : End If
            If Not bGrilleOnly And replacementItemQuestion.Answers("Grille Only") Is Nothing = False Then : replacementItemQuestion.Answers("Grille Only").Visible = False : End If
            If Not bCombinationOnly And replacementItemQuestion.Answers("Combination Only") Is Nothing = False Then : replacementItemQuestion.Answers("Combination Only").Visible = False : End If
            If Not bJamblinerOnly And replacementItemQuestion.Answers("Jambliner Only") Is Nothing = False Then : replacementItemQuestion.Answers("Jambliner Only").Visible = False : End If
            If Not bHeadSillTrackOnly And replacementItemQuestion.Answers("Head / Sill Track Only") Is Nothing = False Then : replacementItemQuestion.Answers("Head / Sill Track Only").Visible = False : End If
            If Not bAstragalOnly And replacementItemQuestion.Answers("Astragal Only") Is Nothing = False Then : replacementItemQuestion.Answers("Astragal Only").Visible = False : End If
            If Not bStationaryAstragalOnly And replacementItemQuestion.Answers("Stationary Astragal Only") Is Nothing = False Then : replacementItemQuestion.Answers("Stationary Astragal Only").Visible = False : End If
            If Not bSillOnly And replacementItemQuestion.Answers("Sill Only") Is Nothing = False Then : replacementItemQuestion.Answers("Sill Only").Visible = False : End If
            If Not bComponentPartKit And replacementItemQuestion.Answers("Component Part Kit") Is Nothing = False Then : replacementItemQuestion.Answers("Component Part Kit").Visible = False : End If
            If Not bPartsOnly And replacementItemQuestion.Answers("Parts Only") Is Nothing = False Then : replacementItemQuestion.Answers("Parts Only").Visible = False : End If
            If Not bNoPartsFieldServiceOnly And replacementItemQuestion.Answers("No Parts, Field Service Only") Is Nothing = False Then : replacementItemQuestion.Answers("No Parts, Field Service Only").Visible = False : End If
            If Not bParts And replacementItemQuestion.Answers("Parts") Is Nothing = False Then : replacementItemQuestion.Answers("Parts").Visible = False : End If
            If Not bMullKit And replacementItemQuestion.Answers("Mull Kit") Is Nothing = False Then : replacementItemQuestion.Answers("Mull Kit").Visible = False : End If
            If Not bOtherShape And replacementItemQuestion.Answers("Unit/Subassembly") Is Nothing = False Then : replacementItemQuestion.Answers("Unit/Subassembly").Visible = False : End If

            ' These rules run after the flag-based hiding and override it for Parts and Parts
            ' Only. A non-vinyl unit that is not a stand-alone component parts screen shows Parts
            ' exactly when repCon is still true, even if no window allowed Parts.
            If Not bVinyl Then
                If CC_IsStandAloneComponentPartsScreen(SourceWindow) = False Then
                    If Not replacementItemQuestion.Answers("Parts Only") Is Nothing Then : replacementItemQuestion.Answers("Parts Only").Visible = False : End If
                    If repCon Then
                        If Not replacementItemQuestion.Answers("Parts") Is Nothing Then : replacementItemQuestion.Answers("Parts").Visible = True : End If
                    Else
                        If Not replacementItemQuestion.Answers("Parts") Is Nothing Then : replacementItemQuestion.Answers("Parts").Visible = False : End If
                    End If
                Else
                    ' A stand-alone component parts screen loses both Parts answers.
                    If Not replacementItemQuestion.Answers("Parts Only") Is Nothing Then : replacementItemQuestion.Answers("Parts Only").Visible = False : End If
                    If Not replacementItemQuestion.Answers("Parts") Is Nothing Then : replacementItemQuestion.Answers("Parts").Visible = False : End If
                End If
            ElseIf bVinyl Then
                ' Vinyl units never get Parts; Parts Only keeps whatever the flag-based pass
                ' decided.
                If Not replacementItemQuestion.Answers("Parts") Is Nothing Then : replacementItemQuestion.Answers("Parts").Visible = False : End If
            Else
                If Not replacementItemQuestion.Answers("Parts") Is Nothing Then : replacementItemQuestion.Answers("Parts").Visible = False : End If
            End If


            ' Jambliner Only is replaced by Head / Sill Track Only only when every window of the
            ' selected group is a double or triple slider. Any other current answer is left as it
            ' is.
            If replacementItemQuestion.CurrentAnswer Is Nothing = False Then
                If replacementItemQuestion.CurrentAnswer.BackendName = "Jambliner Only" Then
                    If bReplacementItemAttach Then replacementItemQuestion.CurrentAnswer = replacementItemQuestion.Answers("Head / Sill Track Only")
                End If
            End If

            ' Locking runs last, after visibility and the current answer are settled, and only
            ' when a mull group was selected.
            LockServiceQuestions(SourceWindow, "Unit", replacementItemQuestion.BackendName)
        End If

    End Sub

#End Region ' Methods

End Class
