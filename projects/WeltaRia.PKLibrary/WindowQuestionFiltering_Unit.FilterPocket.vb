' Filters a window's questions by hiding or showing whole questions and single answers, based on
' product checks from CSSharedFunctions, the panel count and the back-end values of other
' questions. Each Filter method returns at once when its question is Nothing. Otherwise it applies
' its rules and then passes the question to ValidateCurrentQuestion, so validation sees the final
' visibility. FilterCladPro also works across the window group: it copies one window's Clad
' Profile answer onto the other windows and locks it, and it asks AnyClassic whether to hide the
' No answer.
Imports WeltaRia
Imports TormeVex

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Apart from the corner-section case, which re-shows No Pocket(s), this method only hides
    ''' answers and never shows them again. Rules stack, so one answer can be hidden by several
    ''' branches. Example: a Multi Slide, VistaLuxe unit with 3 panels and Unit Type "Screen Only"
    ''' loses both ISV answers, Both Sides (odd count), both OSV answers (the 3-panel rule) and Both
    ''' Sides again (Screen Only), so No Pocket(s) stays.
    ''' </summary>
    Private Sub FilterPocket(ByVal SourceWindow As Window, ByVal sQNumberPanels As Integer, ByRef oPocket As Question)
        If oPocket Is Nothing Then Return
        Dim bIsVistaLuxe As Boolean = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        If CSSharedFunctions.CC_IsLiftandSlide(SourceWindow) Then
            ' Lift and Slide never offers the outside (OSV) pocket answers, and a single panel
            ' cannot have a pocket on both sides.
            oPocket.Answers.SetVisible(False, "Pocket on Left - OSV")
            oPocket.Answers.SetVisible(False, "Pocket on Right - OSV")
            If sQNumberPanels = 1 Then oPocket.Answers.SetVisible(False, "Pocket on Both Sides")
            If bIsVistaLuxe Then
                Select Case sQNumberPanels
                    Case 2, 3
                        oPocket.Answers.SetVisible(False, "Pocket on Both Sides")
                    ' With five VistaLuxe panels, only the OSV answers hidden above and the ISV
                    ' answers kept from this branch differ, so the inside and both-sides answers
                    ' go and No Pocket(s) remains.
                    Case 5
                        oPocket.Answers.SetVisible(False, "Pocket on Both Sides")
                        oPocket.Answers.SetVisible(False, "Pocket on Left - ISV")
                        oPocket.Answers.SetVisible(False, "Pocket on Right - ISV")
                End Select
            End If
        ElseIf CSSharedFunctions.CC_IsMultiSlide(SourceWindow) Then
            Dim strUnitTypeBEV As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
            ' Multi Slide is the reverse of Lift and Slide: the inside (ISV) answers are always
            ' hidden here.
            oPocket.Answers.SetVisible(False, "Pocket on Left - ISV")
            oPocket.Answers.SetVisible(False, "Pocket on Right - ISV")
            Select Case sQNumberPanels
                ' An odd panel count cannot split evenly into pockets on both sides, so Both Sides
                ' is hidden for 1, 3, 5, 7 and 9 panels.
                Case 1, 3, 5, 7, 9
                    oPocket.Answers.SetVisible(False, "Pocket on Both Sides")
            End Select
            If bIsVistaLuxe Then
                If sQNumberPanels = 1 Then
                    ' A single VistaLuxe Multi Slide panel must take a pocket, so No Pocket(s) is
                    ' removed.
                    oPocket.Answers.SetVisible(False, "No Pocket(s)")
                ElseIf sQNumberPanels = 3 Or sQNumberPanels = 4 Then
                    oPocket.Answers.SetVisible(False, "Pocket on Left - OSV")
                    oPocket.Answers.SetVisible(False, "Pocket on Right - OSV")
                ElseIf sQNumberPanels = 6 Then
                    oPocket.Answers.SetVisible(False, "Pocket on Left - OSV")
                    oPocket.Answers.SetVisible(False, "Pocket on Right - OSV")
                    oPocket.Answers.SetVisible(False, "Pocket on Both Sides")
                End If
            End If
            If strUnitTypeBEV = "Screen Only" Then
                oPocket.Answers.SetVisible(False, "Pocket on Left - OSV")
                oPocket.Answers.SetVisible(False, "Pocket on Right - OSV")
                oPocket.Answers.SetVisible(False, "Pocket on Both Sides")
            End If
            ' An Astragal Only order with 2 panels is left with the ISV answers already hidden, so
            ' only Both Sides or any other answers remain.
            If strUnitTypeBEV = "Astragal Only" AndAlso sQNumberPanels = 2 Then
                oPocket.Answers.SetVisible(False, "No Pocket(s)")
                oPocket.Answers.SetVisible(False, "Pocket on Left - OSV")
                oPocket.Answers.SetVisible(False, "Pocket on Right - OSV")
            End If
            'AVA-1285
            If CSSharedFunctions.CC_IsCornerSection(SourceWindow) Then
                oPocket.HideAllAnswers()
                If oPocket.Answers.Item("No Pocket(s)") IsNot Nothing Then oPocket.Answers.Item("No Pocket(s)").Visible = True
            End If
        ElseIf oPocket Is Nothing = False Then
            ' A window that is neither Lift and Slide nor Multi Slide gets no pocket question at
            ' all.
            oPocket.Visible = False
        End If

        ' Runs after every visibility change so the current answer is checked against the final
        ' set.
        ValidateCurrentQuestion(oPocket, Nothing)
    End Sub

    Private Sub FilterBaseFrameSill(ByVal SourceWindow As AWindow, ByRef BaseFrameSill As Question)
        If BaseFrameSill Is Nothing Then Return
        Dim bIsVistaLuxeAL As Boolean
        Dim bIsMultiSL As Boolean
        Dim strUnitTypeBEV As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        bIsVistaLuxeAL = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        bIsMultiSL = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
        ' The question is only made visible here and is never hidden, so outside these units it
        ' keeps whatever visibility it already had.
        If bIsMultiSL And (strUnitTypeBEV = "Complete Unit" Or strUnitTypeBEV = "Mull Kit" Or strUnitTypeBEV = "Frame Only") And Not (bIsVistaLuxeAL) Then
            BaseFrameSill.Visible = True
            BaseFrameSill.Answers.SetVisible(False, "Bronze w/o Thermal Break")
        End If
        ValidateCurrentQuestion(BaseFrameSill, Nothing)
    End Sub

    Private Sub FilterSillType(ByVal SourceWindow As AWindow, ByVal sQNumberPanels As Integer, ByRef SillType As Question)
        If SillType Is Nothing Then Return
        ' Only Lift and Slide windows change this question; for other windows only the validation
        ' at the end runs.
        If CSSharedFunctions.CC_IsLiftandSlide(SourceWindow) Then
            Dim bIsVistaLuxeAL As Boolean = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
            SillType.Visible = True

            If bIsVistaLuxeAL = False Then
                SillType.InfoLinkURL = CSSharedFunctions.GetInfoLinkURL("TerraSpanOpeningPrepGuide.pdf")
                SillType.InfoLinkToolTipMessage = "TerraSpan Opening Prep Guide"
                SillType.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"

                Dim strPerformance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True, "")
                Dim strPocket As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket", True, "")
                ' NumberLeft and NumberRight come back as Single and are compared below against
                ' the Integer panel count.
                Dim NumberLeft As Single = CSSharedFunctions.CustomValue("ReturnNumberLeft", SourceWindow.ParentCommon, SourceWindow)
                Dim NumberRight As Single = CSSharedFunctions.CustomValue("ReturnNumberRight", SourceWindow.ParentCommon, SourceWindow)

                ' Impact or hurricane performance leaves the answer set as it is.
                If Not (strPerformance.Contains("Impact") Or strPerformance.Contains("Hurricane Zone")) Then
                    ' Example: 5 panels, Pocket "Pocket on Left - OSV", NumberLeft 2, NumberRight
                    ' 3: all tests pass, so both Flush Mount sills are hidden. If NumberLeft were
                    ' 5, the Else branch would show every answer instead.
                    If (sQNumberPanels = 3 Or sQNumberPanels = 5 Or sQNumberPanels = 7 Or sQNumberPanels = 9) And Not (strPocket = "No Pocket(s)") And Not sQNumberPanels = NumberLeft And Not sQNumberPanels = NumberRight Then
                        SillType.Answers.SetVisible(False, "Flush Mount Non-Weep Sill")
                        SillType.Answers.SetVisible(False, "Flush Mount Weep Sill")
                    Else
                        SillType.Answers.ShowAllAnswers()
                    End If
                    ' These three hide after the branch above, so even ShowAllAnswers cannot leave
                    ' them visible on a non-VistaLuxe unit.
                    SillType.Answers.SetVisible(False, "Standard")
                    SillType.Answers.SetVisible(False, "Flat Threshold")
                    SillType.Answers.SetVisible(False, "Zero Threshold")
                End If
            Else
                ' VistaLuxe is the opposite case: only Standard, Flat Threshold and Zero Threshold
                ' remain.
                SillType.HideAllAnswers()
                SillType.Answers.SetVisible(True, "Standard")
                SillType.Answers.SetVisible(True, "Flat Threshold")
                SillType.Answers.SetVisible(True, "Zero Threshold")
            End If
        End If
        ValidateCurrentQuestion(SillType, Nothing)
    End Sub

    Private Sub FilterNumberOfInteriorFlushExtensions(ByVal SourceWindow As AWindow, ByRef NumberOfInteriorFlushExtensions As Question)
        If NumberOfInteriorFlushExtensions Is Nothing Then Return
        Dim bIsVistaLuxeAL As Boolean = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        Dim bIsLiftSL As Boolean = CSSharedFunctions.CC_IsLiftandSlide(SourceWindow)
        Dim bIsMultiSL As Boolean = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
        Dim strUnitTypeBEV As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim strSillType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sill Type", True, "")

        ' In VB, Not binds before And and And before Or, so this reads as (not VistaLuxe and
        ' Complete Unit or Mull Kit) or (Frame Only and Lift and Slide and a Flush Mount sill) or
        ' any Multi Slide.
        If (Not bIsVistaLuxeAL) And (strUnitTypeBEV = "Complete Unit" Or strUnitTypeBEV = "Mull Kit") Or strUnitTypeBEV = "Frame Only" And bIsLiftSL And strSillType.Contains("Flush Mount") Or bIsMultiSL Then
            NumberOfInteriorFlushExtensions.Visible = True
            If bIsMultiSL Then
                Dim maxNum As Integer = 3
                For Each oAnswer As Answer In NumberOfInteriorFlushExtensions.Answers
                    ' OrElse stops CInt from running on non-numeric back-end names. Example: with
                    ' maxNum 3, an answer "2" stays, "4" is hidden, and any non-numeric name is
                    ' hidden.
                    If Not IsNumeric(oAnswer.BackendName) OrElse CInt(oAnswer.BackendName) > maxNum Then
                        oAnswer.Visible = False
                    End If
                Next
            End If
        End If
        ValidateCurrentQuestion(NumberOfInteriorFlushExtensions, Nothing)
    End Sub


    Private Sub FilterCladPro(ByVal SourceWindow As AWindow, ByVal strSeries As String, ByRef CladPro As Question)
        If CladPro Is Nothing Then Return
        Dim strUnitModelBEV As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        Dim strUnitTypeBEV As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim bIsTiltTurn As Boolean = CSSharedFunctions.CC_IsTiltTurn(SourceWindow)
        Dim bIsExtDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)

        ' Every test must pass: Heritage Series, not a sash kit or tilt-turn, none of the listed
        ' model words, one of the seven unit types, and an exterior door.
        If strSeries = "Heritage Series" And Not CSSharedFunctions.CC_IsSashKit(SourceWindow) AndAlso Not strUnitModelBEV.Contains("Sterling") And Not strUnitModelBEV.Contains("Magnum") And Not bIsTiltTurn AndAlso Not strUnitModelBEV.Contains("Old World Classic") AndAlso Not strUnitModelBEV.Contains("Majesta") AndAlso Not strUnitModelBEV.Contains("Push Out") AndAlso Not strUnitModelBEV.Contains("Viewport") AndAlso (strUnitTypeBEV = "Complete Unit" Or strUnitTypeBEV = "Mull Kit" Or strUnitTypeBEV = "Frame Only" Or strUnitTypeBEV = "Astragal Only" Or strUnitTypeBEV = "Sill Only" Or strUnitTypeBEV = "Parts Only" Or strUnitTypeBEV = "Glass Only") And bIsExtDoor Then
            CladPro.Visible = True
            If AnyClassic(SourceWindow) Then
                ' When any window in the common set or window group is Classic Series, No cannot
                ' be chosen.
                If CladPro.Answers.Item("No") IsNot Nothing Then CladPro.Answers.Item("No").Visible = False
            Else
                Dim strCladProBEV As String = ""
                If SourceWindow.ParentWindowset IsNot Nothing Then
                    Dim oWG As WindowGroup = SourceWindow.ParentWindowset.ParentWindowGroup
                    If oWG IsNot Nothing Then
                        Dim oWindowSet As Windowset
                        Dim oWindow As Window
                        ' The scan covers every window of every set in the group, including the
                        ' source window. strCladProBEV holds across sets, so the first non-empty
                        ' Clad Profile found anywhere becomes the reference for all later windows.
                        For Each oWindowSet In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets
                            For Each oWindow In oWindowSet.Windows
                                Dim strCladPro_CurrentAnswerBEV As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile", True, "")
                                ' Windows with an empty value keep the reference empty, so the
                                ' search moves on until a window has a profile. The reference
                                ' window itself is not locked.
                                If strCladProBEV = "" Then
                                    strCladProBEV = strCladPro_CurrentAnswerBEV
                                ElseIf strCladProBEV <> "" Then
                                    ' A window is only changed when it has the Unit group, the
                                    ' Clad Profile question and an answer whose back-end name
                                    ' matches the reference.
                                    If oWindow.QuestionGroups("Unit") IsNot Nothing AndAlso oWindow.QuestionGroups("Unit").Questions("Clad Profile") IsNot Nothing AndAlso oWindow.QuestionGroups("Unit").Questions("Clad Profile").Answers.Item(strCladProBEV) IsNot Nothing Then
                                        oWindow.QuestionGroups("Unit").Questions("Clad Profile").SetCurrentAnswer(strCladProBEV)
                                        oWindow.QuestionGroups("Unit").Questions("Clad Profile").Locked = True
                                        ' Continue For moves on to the next window in the set, so
                                        ' every window after the reference is set and locked.
                                        Continue For
                                    Else
                                        ' A window whose Clad Profile question or matching answer
                                        ' is missing is skipped and the scan of its set goes on.
                                        Continue For
                                    End If
                                End If
                            Next

                        Next
                    End If
                End If
            End If
        End If
        ValidateCurrentQuestion(CladPro, Nothing)
    End Sub

    Private Sub FilterInvertedUnit(ByVal SourceWindow As AWindow, ByRef InvertedUnit As Question)
        If InvertedUnit Is Nothing Then Return
        Dim bIsPhaseII As Boolean = CSSharedFunctions.CC_IsPhase2(SourceWindow)
        Dim bIsTransom As Boolean = CSSharedFunctions.CC_IsTransom(SourceWindow)
        ' VB's Or does not short-circuit, so ParentWindowset.Name is read even when the window is
        ' a transom.
        If (SourceWindow.Shape = WindowTypes.Square _
                    Or SourceWindow.Shape = WindowTypes.Rectangle _
                        Or SourceWindow.Shape = WindowTypes.Ellipse1 _
                            Or SourceWindow.Shape = WindowTypes.Rectangle_Flip _
                                Or SourceWindow.Shape = WindowTypes.Oval_Flip) _
                                    And _
                                    (bIsTransom _
                                        Or SourceWindow.ParentWindowset.Name.Contains("Picture") _
                                        Or SourceWindow.ParentWindowset.Name.Contains("Studio")) _
            And bIsPhaseII Then
            ' Only shown here; a window failing any part of the test keeps its earlier visibility.
            InvertedUnit.Visible = True
        End If
        ValidateCurrentQuestion(InvertedUnit, Nothing)
    End Sub

    ''' <summary>
    ''' Returns True if any window in the parent common collection, or in any set of the window
    ''' group, has SeriesName exactly "Classic Series". Both collections are scanned in full, with
    ''' no early exit.
    ''' </summary>
    Private Function AnyClassic(ByVal SourceWindow As AWindow) As Boolean
        Dim bIsClassic As Boolean = False
        If SourceWindow.ParentCommon IsNot Nothing Then
            Dim oWindow As Window
            For Each oWindow In SourceWindow.ParentCommon.Windows
                If oWindow.SeriesName = "Classic Series" Then
                    bIsClassic = True
                End If
            Next oWindow
        End If

        If SourceWindow.ParentWindowset IsNot Nothing Then
            Dim oWG As WindowGroup = SourceWindow.ParentWindowset.ParentWindowGroup
            If oWG IsNot Nothing Then
                Dim oWindowSet As Windowset
                Dim oWindow As Window
                For Each oWindowSet In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets
                    For Each oWindow In oWindowSet.Windows
                        If oWindow.SeriesName = "Classic Series" Then
                            bIsClassic = True
                        End If
                    Next
                Next
            End If
        End If
        Return bIsClassic
    End Function

    Private Sub FilterProduction(ByVal SourceWindow As AWindow, ByRef Production As Question)
        If Production Is Nothing Then Return
        Dim strUnitTypeBEV As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim bIsDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
        Dim bIsDoubleHungStudio As Boolean = CSSharedFunctions.CC_IsDoubleHungStudio(SourceWindow)
        Dim bIsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        Dim bIsLatitude As Boolean = CSSharedFunctions.CC_IsLatitude(SourceWindow)
        Dim bIsFieldService As Boolean = CSSharedFunctions.CC_IsFieldService(SourceWindow)
        Dim bIsSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
        ' Field service never offers Current, whatever the material or unit type.
        If bIsFieldService Then
            Production.Answers.SetVisible(False, "Current")
        ElseIf Not bIsVinyl Then
            ' For non-vinyl windows, the answers are only filtered when UserObject is set.
            If UserObject IsNot Nothing Then
                If strUnitTypeBEV = "Complete Unit" Or strUnitTypeBEV = "Mull Kit" Or strUnitTypeBEV = "Spring Screen Conversion Kit" Then
                    Production.Answers.SetVisible(False, "Historical")
                Else
                    Production.Answers.SetVisible(False, "Current")
                End If
            End If
        ElseIf Not (bIsDoubleHungStudio And strUnitTypeBEV = "Sash Only") Then
            ' Precedence groups this as Complete Unit or Mull Kit or Component Part Kit or (Frame
            ' Only and double or single hung and Latitude). Example: a vinyl Latitude single hung
            ' Frame Only hides Historical.
            If strUnitTypeBEV = "Complete Unit" Or strUnitTypeBEV = "Mull Kit" Or strUnitTypeBEV = "Component Part Kit" Or strUnitTypeBEV = "Frame Only" And (bIsDoubleHung Or bIsSingleHung) And bIsLatitude Then
                Production.Answers.SetVisible(False, "Historical")
            ElseIf Not strUnitTypeBEV = "Complete Unit" And Not strUnitTypeBEV = "Mull Kit" Then
                Production.Answers.SetVisible(False, "Current")
            End If
        End If
        ValidateCurrentQuestion(Production, Nothing)
    End Sub


End Class
