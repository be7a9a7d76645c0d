' Decides which hardware-accessory questions are shown for a window or door and which of their
' answers are offered. Each Filter_ routine takes the source window and one or two questions, and
' exits at once if a required question is Nothing. It then reads current backend answers of other
' questions with GetQuestionCurrentBackEndValue, product-family checks (CC_Is...) and
' CustomString/CustomValue results, and from these sets Visible on the question or its answers.
' Apart from the early exits, every routine ends by calling ValidateCurrentQuestion on the
' question it filtered. No state is shared between routines: each reads everything it needs
' itself.
Imports WeltaRia.CommonLibrary
Imports WeltaRia.myWindowEvents

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary
#Region "Private Function  - Hardware - Accessories"
    Private Sub Filter_PanelCollection(ByVal SourceWindow As AWindow, ByRef PanelCollection As Question)
        If PanelCollection Is Nothing Then Exit Sub

        'This question applies only to lift and slide doors that are not center stationary windows.
        If CC_IsLiftandSlide(SourceWindow) And Not CC_IsVistaLuxeAL(SourceWindow) Then
            Dim UnitType As String
            Dim UnitSubType As String
            Dim LiftandSlideHinging As String
            Dim IsCenterStat As Boolean
            Dim uType As String = "Unit"
            Dim uSubType As String = "Unit Type"
            Dim hSub = "Hardware-Accessories"
            Dim IntColumn As String = "Panel Automation"

            ' UnitType comes from the Unit group. UnitSubType below actually holds the Panel
            ' Automation answer from the Hardware-Accessories group.
            UnitType = GetQuestionCurrentBackEndValue(SourceWindow, uType, uSubType, True, "")
            UnitSubType = GetQuestionCurrentBackEndValue(SourceWindow, hSub, IntColumn, True, "")
            LiftandSlideHinging = CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)
            IsCenterStat = CC_IsCenterStat(SourceWindow)

            'Hide Panel Collection if either the Unit Type selected is Frame Only, 
            'Sill Only, or Component Part Kit

            If Not (UnitType = "Frame Only") _
                And Not (UnitType = "Component Part Kit") _
                And Not (UnitType = "Sill Only") Then
                ' The question is first hidden and only re-shown by the hinging checks below, so
                ' for the allowed unit types it ends up hidden unless every inner condition
                ' passes.
                PanelCollection.Visible = False
                'Additionally, hide until they've selected a 3 or 4 panel hinging.
                If LiftandSlideHinging <> "S" And Not IsCenterStat Then
                    ' A hinging result of "S" never reaches this test. Any other
                    ' non-center-stationary hinging string is shown only if it contains the
                    ' substring "LL" or "RR".
                    If (LiftandSlideHinging.Contains("LL") Or LiftandSlideHinging.Contains("RR")) Then
                        PanelCollection.Visible = True
                        PanelCollection.ShowAllAnswers()
                        ' When Panel Automation holds any value other than "No" or empty, the "No"
                        ' answer is hidden after ShowAllAnswers has revealed it.
                        If Not UnitSubType = "No" And Not UnitSubType = "" Then
                            PanelCollection.Answers.SetVisible(False, "No")
                        End If
                    End If
                End If
            End If
        End If

        ' Validation runs for every non-Nothing question, including non-lift-and-slide windows
        ' where the visibility block was skipped.
        ValidateCurrentQuestion(PanelCollection, Nothing)
    End Sub
    Private Sub Filter_HandleLocation(ByVal SourceWindow As AWindow, ByRef HandleLocation As Question)
        'This question does not apply to Advantage

        If HandleLocation Is Nothing Then Exit Sub
        ' The series test is a substring match, so any series name containing "Advantage" hides
        ' the question. This routine never sets Visible to True, so for other series visibility
        ' stays as it was on entry.
        If Not HandleLocation Is Nothing And SourceWindow.SeriesName.ToString.Contains("Advantage") Then
            HandleLocation.Visible = False
        End If

        ValidateCurrentQuestion(HandleLocation, Nothing)
    End Sub
    Private Sub Filter_FingerPullPrimaryPanel(ByVal SourceWindow As AWindow, ByRef FingerPullPrimaryPanel As Question)
        ' Not applicable to Advantage  
        If FingerPullPrimaryPanel Is Nothing Then Exit Sub
        ' Same substring rule as Filter_HandleLocation: the question is only ever hidden, never
        ' shown, by this routine.
        If Not FingerPullPrimaryPanel Is Nothing And SourceWindow.SeriesName.ToString.Contains("Advantage") Then
            FingerPullPrimaryPanel.Visible = False
        End If
        ValidateCurrentQuestion(FingerPullPrimaryPanel, Nothing)
    End Sub
    Private Sub Filter_FingerPullSecondaryPanel(ByVal SourceWindow As AWindow, ByRef FingerPullSecondaryPanel As Question)
        ' Not applicable to Advantage  
        If FingerPullSecondaryPanel Is Nothing Then Exit Sub
        ' As for the primary panel, the question is hidden only for series names containing
        ' "Advantage".
        If Not FingerPullSecondaryPanel Is Nothing And SourceWindow.SeriesName.ToString.Contains("Advantage") Then
            FingerPullSecondaryPanel.Visible = False
        End If
        ValidateCurrentQuestion(FingerPullSecondaryPanel, Nothing)
    End Sub
    Private Sub Filter_EdgePull(ByVal SourceWindow As AWindow, ByRef EdgePull As Question)
        'This question applies only to multislide doors
        If EdgePull Is Nothing Then Exit Sub

        Dim uType As String = "Unit"
        Dim uSubType As String = "Unit Type"
        Dim hSub = "Hardware-Accessories"
        Dim IntColumn As String = "Door Hardware"
        Dim sub_uSubType = "Sub Unit Type"
        Dim HandleType As String
        Dim UnitType As String
        Dim UnitSubType As String
        Dim Sub_UnitSubType As String
        Dim LiftandSlideHinging As String
        Dim PocketLocation As String
        Dim LeftPanels As Integer
        Dim NumbersOnly As Integer

        UnitType = GetQuestionCurrentBackEndValue(SourceWindow, uType, uSubType, True, "")
        ' Sub Unit Type is read up front but used only in the Sash Only branch.
        Sub_UnitSubType = GetQuestionCurrentBackEndValue(SourceWindow, uType, sub_uSubType, True, "")
        ' Advantage is checked before multi-slide, so an Advantage window always ends with the
        ' question hidden. Otherwise the question is only ever made visible, never hidden, by this
        ' routine.
        If SourceWindow.SeriesName.ToString.Contains("Advantage") Then
            EdgePull.Visible = False
        ElseIf CC_IsMultiSlide(SourceWindow) Then
            If UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only" Then
                'Hide Door Hardware if either the Unit Type selected is Frame Only, 
                'Sill Only,
                'or Component Part Kit
                UnitSubType = GetQuestionCurrentBackEndValue(SourceWindow, hSub, IntColumn, True, "")
                HandleType = GetQuestionCurrentBackEndValue(SourceWindow, hSub, "Door Handle Type", True, "")
                LiftandSlideHinging = CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)

                ' HandleType here is the Door Handle Type answer and UnitSubType is the Door
                ' Hardware answer. The hinging must contain an "L" or "R" but not the pair "LR";
                ' hinging strings containing "LR" are handled by Filter_EdgePullPrimaryPanel
                ' instead.
                If Not HandleType.Contains("Lever") And Not UnitSubType.Contains("Single Point") And (LiftandSlideHinging.Contains("L") Or LiftandSlideHinging.Contains("R")) And Not LiftandSlideHinging.Contains("LR") Then
                    PocketLocation = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket", True, "")
                    ' The pocket side must match a hinging letter. A hinging string that contains
                    ' both letters without the "LR" pair satisfies either pocket.
                    If (PocketLocation = "Pocket on Left - OSV" And LiftandSlideHinging.Contains("L")) Or (PocketLocation = "Pocket on Right - OSV" And LiftandSlideHinging.Contains("R")) Then
                        ' Complete units, mull kits and sash orders for "All" sashes show the
                        ' question without any panel-number check.
                        If UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or (UnitType = "Sash Only" And Sub_UnitSubType = "All") Then
                            EdgePull.Visible = True
                        ElseIf UnitType = "Sash Only" And Sub_UnitSubType <> "" Then
                            ' CustomValue's result is stored as an Integer and compared with the
                            ' panel number parsed from Sub Unit Type.
                            LeftPanels = CustomValue("ReturnMultiSlideDoor_NumberOfLeftPanels", SourceWindow.ParentCommon, SourceWindow)
                            NumbersOnly = 0
                            ' Up to two leading digits of Sub Unit Type become the panel number.
                            ' For example, "12x" gives 12, while "3x" fails the two-character test
                            ' and gives 3 from the one-character test. If neither prefix is
                            ' numeric, the number stays 0.
                            If IsNumeric(Left(Sub_UnitSubType, 2)) Then
                                NumbersOnly = CStr(Left(Sub_UnitSubType, 2))
                            ElseIf IsNumeric(Left(Sub_UnitSubType, 1)) Then
                                NumbersOnly = CStr(Left(Sub_UnitSubType, 1))
                            End If
                            ' With left hinging, the ordered sash must be the last left panel;
                            ' with right hinging, it must be the panel after it. For example, with
                            ' LeftPanels = 2, "L" needs sash 2 and "R" needs sash 3.
                            If (LiftandSlideHinging.Contains("L") And NumbersOnly = LeftPanels) Or (LiftandSlideHinging.Contains("R") And NumbersOnly = LeftPanels + 1) Then
                                EdgePull.Visible = True
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ValidateCurrentQuestion(EdgePull, Nothing)
    End Sub
    Private Sub Filter_EdgePullPrimaryPanel(ByVal SourceWindow As AWindow, ByRef EdgePullPrimaryPanel As Question)
        'This question applies only to multislide doors
        If EdgePullPrimaryPanel Is Nothing Then Exit Sub

        Dim uType As String = "Unit"
        Dim uSubType As String = "Unit Type"
        Dim hSub = "Hardware-Accessories"
        Dim IntColumn As String = "Door Hardware"
        Dim sub_uSubType = "Sub Unit Type"
        Dim HandleType As String
        Dim UnitType As String
        Dim UnitSubType As String
        Dim Sub_UnitSubType As String
        Dim LiftandSlideHinging As String
        Dim PocketLocation As String
        Dim PrimaryLocation As String
        Dim LeftPanels As Integer
        Dim NumbersOnly As Integer

        UnitType = GetQuestionCurrentBackEndValue(SourceWindow, uType, uSubType, True, "")
        Sub_UnitSubType = GetQuestionCurrentBackEndValue(SourceWindow, uType, sub_uSubType, True, "")
        ' Advantage wins over multi-slide exactly as in Filter_EdgePull. Otherwise visibility is
        ' only ever turned on.
        If SourceWindow.SeriesName.ToString.Contains("Advantage") Then
            EdgePullPrimaryPanel.Visible = False
        ElseIf CC_IsMultiSlide(SourceWindow) Then
            If UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only" Then
                'Hide Door Hardware if either the Unit Type selected is Frame Only, 
                'Sill Only,
                'or Component Part Kit
                UnitSubType = GetQuestionCurrentBackEndValue(SourceWindow, hSub, IntColumn, True, "")
                HandleType = GetQuestionCurrentBackEndValue(SourceWindow, hSub, "Door Handle Type", True, "")
                LiftandSlideHinging = CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)

                ' This is the counterpart of Filter_EdgePull for hinging containing "LR". It also
                ' excludes Door Handle Types containing "Dallas", and the Door Hardware answer
                ' must not contain "Single Point".
                If Not HandleType.Contains("Lever") And Not HandleType.Contains("Dallas") And Not UnitSubType.Contains("Single Point") And LiftandSlideHinging.Contains("LR") Then
                    PocketLocation = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket", True, "")
                    PrimaryLocation = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Primary Panel", True, "")
                    ' "Pocket on Both Sides" passes whatever the primary panel is. A single pocket
                    ' must be on the same side as the primary panel.
                    If PocketLocation = "Pocket on Both Sides" Or (PocketLocation = "Pocket on Left - OSV" And PrimaryLocation = "Left Panel - OSV") Or (PocketLocation = "Pocket on Right - OSV" And PrimaryLocation = "Right Panel - OSV") Then
                        If UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or (UnitType = "Sash Only" And Sub_UnitSubType = "All") Then
                            EdgePullPrimaryPanel.Visible = True
                        ElseIf UnitType = "Sash Only" And Sub_UnitSubType <> "" Then
                            LeftPanels = CustomValue("ReturnMultiSlideDoor_NumberOfLeftPanels", SourceWindow.ParentCommon, SourceWindow)
                            NumbersOnly = 0
                            If IsNumeric(Left(Sub_UnitSubType, 2)) Then
                                NumbersOnly = CStr(Left(Sub_UnitSubType, 2))
                            ElseIf IsNumeric(Left(Sub_UnitSubType, 1)) Then
                                NumbersOnly = CStr(Left(Sub_UnitSubType, 1))
                            End If
                            ' The primary side replaces the hinging letter used in
                            ' Filter_EdgePull. For example, with LeftPanels = 3, a left primary
                            ' needs sash 3 and a right primary needs sash 4.
                            If (PrimaryLocation = "Left Panel - OSV" And NumbersOnly = LeftPanels) Or (PrimaryLocation = "Right Panel - OSV" And NumbersOnly = LeftPanels + 1) Then
                                EdgePullPrimaryPanel.Visible = True
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ValidateCurrentQuestion(EdgePullPrimaryPanel, Nothing)
    End Sub
    Private Sub Filter_EdgePullSecondaryPanel(ByVal SourceWindow As AWindow, ByRef EdgePullSecondaryPanel As Question)
        ' The question is only hidden for Advantage series names and is never shown here.
        If EdgePullSecondaryPanel Is Nothing Then Exit Sub
        If SourceWindow.SeriesName.ToString.Contains("Advantage") Then
            EdgePullSecondaryPanel.Visible = False
        End If
        ValidateCurrentQuestion(EdgePullSecondaryPanel, Nothing)
    End Sub
    Private Sub Filter_CorrosionResistantRollers(ByVal SourceWindow As AWindow, ByRef CorrosionResistantRollers As Question)
        If CorrosionResistantRollers Is Nothing Then Exit Sub

        ' The three product checks and Unit Type are computed before the Nothing-free path. Only
        ' multi-slide units that are not VistaLuxeAL can reach the visibility logic.
        Dim IsVistaLuxeAL = CC_IsVistaLuxeAL(SourceWindow)
        Dim IsMultiSlide As Boolean = CC_IsMultiSlide(SourceWindow)
        Dim IsCornerSection As Boolean = CC_IsCornerSection(SourceWindow)

        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim LiftandSlideHinging As String

        If Not IsVistaLuxeAL And IsMultiSlide Then
            If UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only" Then
                LiftandSlideHinging = CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)

                ' Any hinging result other than exactly "S" shows the question.
                If LiftandSlideHinging <> "S" Then
                    CorrosionResistantRollers.Visible = True
                    ' Corner sections keep the question visible but lose the "Yes" answer.
                    If IsCornerSection Then
                        CorrosionResistantRollers.Answers.SetVisible(False, "Yes")
                    End If
                End If
            End If
        End If
        ValidateCurrentQuestion(CorrosionResistantRollers, Nothing)
    End Sub
    Private Sub Filter_KeyedAlike(ByVal SourceWindow As AWindow, ByRef KeyedAlike As Question, ByRef KeyedAliketoDifferentSalesOrder As Question)
        ' Both questions are required. If either is Nothing, the routine returns before any
        ' validation, so KeyedAlike is not validated either.
        If KeyedAlike Is Nothing Then Exit Sub
        If KeyedAliketoDifferentSalesOrder Is Nothing Then Exit Sub

        Dim IsClassic, IsExteriorDoor, IsVinyl, IsVistaLuxeAL, IsVivante, IsWindquest, Is4500, IsSlidingDoor, IsLiftandSlide, IsMultiSlide As Boolean
        Dim IsFolding, IsPivot, ShowKeyAlikeAttributes, IsUserOnDevServer As Boolean
        Dim LocksKeyInfo As New List(Of String)
        Dim HandleType, HandleColor, LockType, KeyedAliketo, LockLocation, UnitSubType, DoorLockingType, UnitType, PanelHardware As String
        Dim eAnswer As Answer
        Dim KeyAlike_FilterType As String

        ' Here HandleType holds the Door Hardware answer and DoorLockingType holds the Door Handle
        ' Type answer, the reverse of the names in the edge-pull routines.
        HandleType = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True, "")
        DoorLockingType = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type", True, "")
        HandleColor = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color", True, "")
        LockType = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Key Cylinder", True, "")
        KeyedAliketo = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Keyed Cylinder", True, "")
        UnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        UnitSubType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True, "")
        PanelHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Hardware", True, "")

        IsVinyl = CC_IsVinyl(SourceWindow)
        IsClassic = CC_IsClassic(SourceWindow)
        IsVistaLuxeAL = CC_IsVistaLuxeAL(SourceWindow)
        IsVivante = CC_IsVivante(SourceWindow)
        IsWindquest = CC_IsWindquest(SourceWindow)
        Is4500 = CC_Is4500(SourceWindow)

        IsExteriorDoor = CC_IsExteriorDoor(SourceWindow)
        IsSlidingDoor = CC_IsSlidingDoor(SourceWindow)
        IsLiftandSlide = CC_IsLiftandSlide(SourceWindow)
        IsMultiSlide = CC_IsMultiSlide(SourceWindow)
        IsFolding = CC_IsFoldingDoorOrWindow(SourceWindow)
        IsPivot = CC_IsPivotDoor(SourceWindow)
        IsUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)

        ShowKeyAlikeAttributes = False
        KeyAlike_FilterType = ""
        LockLocation = ""
        'On Exterior or sliding doors, show the attribute if Door Hardware = 3 or 4 point = YES (Not because Door Handle Type = Lever w/ Keyed Cylinder).
        If IsExteriorDoor Or IsFolding Or (IsSlidingDoor And Not IsClassic) Then
            If (HandleType.Contains("Multi") Or HandleType.Contains("Single") _
                    Or HandleType.Contains("Flush w/ Keyed Cylinder") _
                    Or HandleType = "Dual Point Flush Pull Lock w/ Keyed Cylinder" _
                    Or HandleType = "Madison Dual Point Lock w/ Keyed Cylinder") _
                    And Not HandleType.Contains("Prep") _
                    And Not DoorLockingType.Contains("Guts Only") _
                    And Not HandleType.Contains("w/o Keyed Cylinder") _
                    And Not HandleType.Contains("Guts") _
                    And Not UnitType = "Astragal Only" Then ShowKeyAlikeAttributes = True
            ' Windquest and 4500 sliding doors also qualify for any Door Hardware containing "w/
            ' Keyed Cylinder", even when the test above failed, for example for a "Prep" value.
            If (IsWindquest Or Is4500) And IsSlidingDoor Then
                If HandleType.Contains("w/ Keyed Cylinder") Then ShowKeyAlikeAttributes = True
            End If
        ElseIf IsMultiSlide Then
            If ((HandleType = "Multi-Point Lock" And (DoorLockingType = "Lever w/ Keyed Cylinder" Or DoorLockingType = "Dallas w/ Keyed Cylinder")) _
                        Or ((HandleType = "Single Point Lock" Or HandleType = "Dual Point Lock") _
                        And (DoorLockingType = "Flush w/ Keyed Cylinder" Or DoorLockingType = "Madison w/ Keyed Cylinder"))) _
                        And Not UnitType = "Astragal Only" Then
                ShowKeyAlikeAttributes = True
            End If
        ElseIf IsLiftandSlide Then
            ' Lift-and-slide uses the Key Cylinder answer rather than Door Hardware.
            If LockType.Contains("Key") And PanelHardware <> "Fixed Double Handle with Cylinder" Then ShowKeyAlikeAttributes = True
        ElseIf IsPivot And Not IsVistaLuxeAL And HandleType <> "Full Length Lock Pull" And UnitType <> "Frame Only" And UnitType <> "Sash Only" Then
            ShowKeyAlikeAttributes = True
            ' A Door Hardware value containing "No Lock" or "Prep" cancels the show decision made
            ' on the line above.
            If HandleType.Contains("No Lock") Or HandleType.Contains("Prep") Then ShowKeyAlikeAttributes = False
        ElseIf IsPivot And IsVistaLuxeAL Then
            ShowKeyAlikeAttributes = True
        End If

        ' And binds tighter than Or, so this reads as (Vivante and Frame Only) or (sliding door
        ' and Component Part "Mortise Latch").
        If IsVivante And UnitType = "Frame Only" Or IsSlidingDoor And UnitSubType = "Mortise Latch" Then ShowKeyAlikeAttributes = False
        If IsVivante And KeyedAliketo = "No" Then ShowKeyAlikeAttributes = False 'DTS 11072 for Vivante Sliding and folding doors.

        'DTS 29417 - Script Setting is not being captured, therefore while lookup for the value(results in blank) of RP 158 the object reference error happens
        'So we should hide the question if it has a Electronic lock
        If HandleType.Contains("Electronic") Then ShowKeyAlikeAttributes = False

        ' These overrides run after the product branches and can only clear the flag, never set
        ' it.
        If UnitType = "Sill Only" Then
            ShowKeyAlikeAttributes = False
        End If
        'DTS 26808
        If HandleColor = "Lock/Keeper - No Handle" Then
            ShowKeyAlikeAttributes = False
        End If

        ' KeyedAlike is only ever made visible here and is never hidden by this routine.
        If ShowKeyAlikeAttributes Then
            KeyedAlike.Visible = True
        End If

        If KeyedAlike IsNot Nothing Then
            If ShowKeyAlikeAttributes = True Then
                ' The filter type is chosen in order, so VistaLuxeAL takes precedence over the
                ' multi-slide and vinyl cases.
                If IsVistaLuxeAL Then
                    KeyAlike_FilterType = "VLAL1"
                ElseIf IsMultiSlide And HandleType = "Single Point Lock" And DoorLockingType = "Flush w/ Keyed Cylinder" Then
                    KeyAlike_FilterType = "NO"
                ElseIf Not IsVinyl Then
                    KeyAlike_FilterType = "SW1"
                Else
                    KeyAlike_FilterType = "SW2"
                End If
                If KeyAlike_FilterType <> "" And KeyedAlike IsNot Nothing Then
                    ' All answers are hidden first. Each answer is then re-shown only when
                    ' attribute "158", looked up with the filter type and the answer's backend
                    ' name, returns the exact string "True"; any other result leaves it hidden.
                    KeyedAlike.HideAllAnswers()
                    For Each eAnswer In KeyedAlike.Answers
                        LockLocation = CommonConstants.PK_LookupAttribute(SourceWindow, "158", KeyAlike_FilterType, eAnswer.BackendName, "-")
                        If LockLocation = "True" Then
                            eAnswer.Visible = True
                        End If
                    Next
                End If
                ' The list passed to ValidateInternalAnswers gets this single entry only when the
                ' question is shown and the product is not VistaLuxeAL; otherwise it stays empty.
                If Not IsVistaLuxeAL Then LocksKeyInfo.Add("Keyed Alike Within Product Line")
            End If
        End If
        ' Internal answers and the current question are validated on every path, even when
        ' KeyedAlike stays hidden.
        ValidateInternalAnswers(SourceWindow, KeyedAlike, LocksKeyInfo)
        ValidateCurrentQuestion(KeyedAlike, Nothing)
        'DTS 24912 - 'KeyedAliketoDiffSalesOrder.HiddenAnswers must be written to only if value exists
        If IsUserOnDevServer Then
            ' The Keyed Alike value is read only after KeyedAlike has been filtered and validated
            ' above.
            Dim KeyedAlikevalue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Keyed Alike", True, "")
            If KeyedAlikevalue = "Keyed Alike Within Product Line" Or KeyedAlikevalue = "Keyed Alike Across Product Lines" Then
                ' Either keyed-alike answer shows the second question. Any other value, including
                ' empty, leaves its visibility as it was.
                KeyedAliketoDifferentSalesOrder.Visible = True
            End If
            ValidateCurrentQuestion(KeyedAliketoDifferentSalesOrder, Nothing)
        End If
    End Sub
#End Region


End Class
