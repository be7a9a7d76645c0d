' Filters the "Hardware-Accessories" questions for a window configuration. Each filter first reads
' the current back-end answers of related questions through GetQuestionCurrentBackEndValue and the
' CC_ style tests, then decides whether its question is shown. When the table decides which
' answers to offer, the filter hides every answer and re-shows each one whose PK_LookupAttribute
' result is the string "True", keyed by a table id, a type value, the answer's back-end name and a
' fourth key that defaults to "-". Every filter ends with ValidateCurrentQuestion, so the check
' always runs against the visibility just set.
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary


#Region "-Category 'Hardware-Accessories'-"

    ''' <summary>
    ''' Shows the question only for folding units of the four listed unit types whose Floating
    ''' Panels answer is "Yes" and whose Performance answer is exactly "Standard Performance". The
    ''' filter never sets Visible to False, so in every other case the question keeps whatever
    ''' visibility it already had.
    ''' </summary>
    Private Sub Filter_StileLocksOnWhichPanels(ByVal SourceWindow As AWindow, ByRef StileLocksOnWhichPanels As Question)

        'see also FilterStileLockMarkers

        If StileLocksOnWhichPanels Is Nothing Then Exit Sub

        Dim IsFDW As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim IsUserDevServer As Boolean = CC_IsUserOnDevServer(SourceWindow)

        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim StileLocks As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks", True)
        Dim NumberPanelsWide As Single = 0
        ' The layout question may be absent from the parent windowset, so it is checked before it
        ' is read, and the panel count stays 0 when it is missing.
        If SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
            NumberPanelsWide = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue()
        End If
        Dim FloatingPanels As String = ""
        Dim VistaLuxe As String = ""


        ' "Frame Only" is accepted here, although the colour and handle filters below leave it out
        ' of their lists.
        If IsFDW = True And (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Frame Only" Or UnitType = "Sash Only") Then
            FloatingPanels = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Floating Panels", True)
            VistaLuxe = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)
            If FloatingPanels = "Yes" And VistaLuxe = "Standard Performance" Then StileLocksOnWhichPanels.Visible = True
        End If

        ValidateCurrentQuestion(StileLocksOnWhichPanels)

    End Sub

    ''' <summary>
    ''' Picks the stile lock type and a strike colour key, then shows only the colour answers that
    ''' table "271" allows for that pair. Two routes can set the type: full folding units whose
    ''' Stile Locks answer is neither empty nor a "Prep" option, and component part kits for the
    ''' "Stile Locks Handle" part.
    ''' </summary>
    Private Sub Filter_StileLocksColor(ByVal SourceWindow As AWindow, ByRef StileLocksColor As Question)

        If StileLocksColor Is Nothing Then Exit Sub

        Dim IsFDW As Boolean
        Dim StileLocksType As String = ""
        Dim UnitType As String
        Dim StileLocks As String
        Dim HardwareColorPackage As String
        Dim PartType As String
        ' "-" is the fourth lookup key when no usable hardware colour package applies; it is also
        ' kept when the package is "Specify Colors".
        Dim StrikeColor As String = "-"
        Dim value As String = ""

        IsFDW = CC_IsFoldingDoorOrWindow(SourceWindow)
        UnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        StileLocks = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks", True)
        HardwareColorPackage = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color Package", True)
        PartType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True)

        ' Stile lock answers that contain "Prep" get no colour, and neither does an empty answer.
        ' In either case StileLocksType stays empty and the answer filtering below is skipped.
        If Not StileLocksColor Is Nothing And Not (StileLocks = "" Or StileLocks.Contains("Prep")) And IsFDW = True And (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only") Then
            StileLocksType = StileLocks
            If HardwareColorPackage <> "Specify Colors" And HardwareColorPackage <> "" Then
                StrikeColor = HardwareColorPackage
            End If
        End If
        ' This route does not test for a folding unit or a "Prep" lock, so a component part kit
        ' gets colours for whatever Stile Locks value is current, even an empty one. An empty
        ' value leaves StileLocksType empty, so nothing below it happens.
        If Not StileLocksColor Is Nothing And (UnitType = "Component Part Kit") And PartType = "Stile Locks Handle" Then
            StileLocksType = StileLocks
            If HardwareColorPackage <> "Specify Colors" And HardwareColorPackage <> "" Then
                StrikeColor = HardwareColorPackage
            End If
        End If


        ' With no lock type, the question's visibility and answers are left exactly as they were
        ' found.
        If StileLocksType <> "" Then
            StileLocksColor.Visible = True
            StileLocksColor.HideAllAnswers()

            Dim ans As Answer

            For Each ans In StileLocksColor.Answers
                value = PK_LookupAttribute(SourceWindow, "271", StileLocksType, ans.BackendName, StrikeColor)
                If value = "True" Then ans.Visible = True
            Next

        End If

        ' Runs after the answer pass, so it wins over the Visible = True above. For example, a
        ' "Component Part Kit" with part "Stile Locks Handle" stays visible, but any other part
        ' type outside the three unit types is hidden.
        If Not StileLocksColor Is Nothing And Not (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only") And PartType <> "Stile Locks Handle" Then
            StileLocksColor.Visible = False
        End If

        ValidateCurrentQuestion(StileLocksColor)

    End Sub

    ''' <summary>
    ''' Shows the handle type question for folding units with "Concealed Shoot Bolts". It then
    ''' narrows the answers through table "272", keyed by the chosen Stile Locks Color back-end
    ''' value.
    ''' </summary>
    Private Sub Filter_StileLocksHandleType(ByVal SourceWindow As AWindow, ByRef StileLocksHandleType As Question)

        If StileLocksHandleType Is Nothing Then Exit Sub

        Dim IsFDW As Boolean
        Dim ColorType As String = ""
        Dim UnitType As String
        Dim StileLocks As String
        Dim StileLocksColor As String
        Dim PartType As String

        IsFDW = CC_IsFoldingDoorOrWindow(SourceWindow)
        UnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        StileLocks = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks", True)
        StileLocksColor = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks Color", True)
        PartType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True)

        If Not StileLocksHandleType Is Nothing And StileLocks = "Concealed Shoot Bolts" And IsFDW = True And (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only") Then
            StileLocksHandleType.Visible = True
        End If

        If Not StileLocksHandleType Is Nothing And StileLocks = "Concealed Shoot Bolts" And IsFDW = True And PartType = "Stile Locks Handle" Then
            StileLocksHandleType.Visible = True
        End If

        ' The colour key is taken only for concealed shoot bolts. Any other lock type, or an empty
        ' colour answer, leaves ColorType empty, and the answers are then not touched.
        If StileLocks = "Concealed Shoot Bolts" Then ColorType = StileLocksColor

        Dim ans As Answer
        Dim value As String = ""

        ' The answer filtering depends only on the lock type and the colour, not on unit type. It
        ' can therefore change the answers of a question that is hidden at the end.
        If ColorType <> "" Then
            StileLocksHandleType.HideAllAnswers()

            For Each ans In StileLocksHandleType.Answers
                value = PK_LookupAttribute(SourceWindow, "272", ColorType, ans.BackendName, "-")
                If value = "True" Then ans.Visible = True
            Next
        End If

        ' A "Component Part Kit" is spared from being hidden here, whatever its part type, but it
        ' only becomes visible through the "Stile Locks Handle" check above.
        If Not StileLocksHandleType Is Nothing And UnitType <> "Complete Unit" And UnitType <> "Mull Kit" And UnitType <> "Sash Only" _
            And UnitType <> "Component Part Kit" Then
            StileLocksHandleType.Visible = False
        End If

        ValidateCurrentQuestion(StileLocksHandleType)

    End Sub

    ''' <summary>
    ''' One filter serves both the head and the sill strike colour questions. It tells them apart
    ''' only by whether the question's back-end name contains "Sill", and uses table "273" with a
    ''' colour type and a strike position.
    ''' </summary>
    Private Sub Filter_HeadSillStrikeColor(ByVal SourceWindow As AWindow, ByRef StrikeColor As Question)

        If StrikeColor Is Nothing Then Exit Sub

        Dim ColorType As String = ""
        Dim StrikePosition As String = "-"
        Dim isVistaLuxe As Boolean
        Dim IsFDW As Boolean
        Dim UnitType As String
        Dim StationaryPanels As String
        Dim StileLocksOnPrimaryPanel As String
        Dim HardwareColorPackage As String
        Dim DoorSillColor As String
        Dim numPanelsWide As Single

        isVistaLuxe = CC_IsVistaLuxeAL(SourceWindow)
        IsFDW = CC_IsFoldingDoorOrWindow(SourceWindow)
        UnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        StationaryPanels = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stationary Panels", True)
        StileLocksOnPrimaryPanel = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks on Primary Panel", True)
        HardwareColorPackage = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color Package", True)
        DoorSillColor = ""
        ' The sill colour comes from the parent wrapping. With no wrapping it stays empty, and the
        ' strike position then stays "-".
        If Not SourceWindow.ParentWrapping Is Nothing Then DoorSillColor = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill Color", True)
        numPanelsWide = 0.0
        If SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
            numPanelsWide = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue()
        End If

        ' A single-panel-wide unit qualifies only when stile locks are on the primary panel. For
        ' example, 1 panel wide with "No" leaves ColorType empty and the question untouched, while
        ' 3 panels wide qualifies whatever the primary panel answer is.
        If StationaryPanels <> "Yes" And IsFDW = True And isVistaLuxe = False And ((numPanelsWide <> 1.0) Or ((numPanelsWide = 1.0) And StileLocksOnPrimaryPanel = "Yes")) _
            And (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Frame Only") Then

            ' Frame Only units always use the literal "Frame Only" as the colour type. Other units
            ' use the hardware colour package, or "Specify Colors" when the package is empty.
            If UnitType = "Frame Only" Then
                ColorType = "Frame Only"
            ElseIf HardwareColorPackage <> "" Then
                ColorType = HardwareColorPackage
            Else
                ColorType = "Specify Colors"
            End If

            ' Only sill questions get the door sill colour as their fourth lookup key; head
            ' questions keep "-".
            If StrikeColor.BackendName.Contains("Sill") And DoorSillColor <> "" Then
                StrikePosition = DoorSillColor
            End If

        End If

        Dim ans As Answer
        Dim value As String = ""

        If ColorType <> "" Then
            StrikeColor.Visible = True
            StrikeColor.HideAllAnswers()

            For Each ans In StrikeColor.Answers
                value = PK_LookupAttribute(SourceWindow, "273", ColorType, ans.BackendName, StrikePosition)
                If value = "True" Then ans.Visible = True
            Next
        End If

        ValidateCurrentQuestion(StrikeColor)

    End Sub

    ''' <summary>
    ''' Shows the question for non-VistaLuxe folding units that have single or double manual panels.
    ''' Depending on performance and door hardware, it then hides either the "No" or the "Yes"
    ''' answer.
    ''' </summary>
    Private Sub Filter_StileLocksOnPrimaryPanel(ByVal SourceWindow As AWindow, ByRef StileLocksOnPrimaryPanel As Question)

        If StileLocksOnPrimaryPanel Is Nothing Then Exit Sub

        Dim isVistaLuxe As Boolean = CC_IsVistaLuxeAL(SourceWindow)
        Dim IsFDW As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim IsSingleManual As Boolean = CC_IsSingleManual(SourceWindow)
        Dim HasDoubleManual As Boolean = CC_IsDoubleManual(SourceWindow)
        Dim hasSash As Boolean
        Dim hasRecess As Boolean
        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim SubUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
        Dim DoorHardware As String
        Dim VistaLuxe As String

        DoorHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True)
        VistaLuxe = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)


        If IsFDW = True And isVistaLuxe = False And (IsSingleManual = True Or HasDoubleManual = True) Then
            ' The flags are reset before the call, so they read False unless
            ' GetFoldingDoorWindowSashOnlyInfo_DoorHardware sets them.
            hasSash = False
            hasRecess = False
            GetFoldingDoorWindowSashOnlyInfo_DoorHardware(SourceWindow, hasSash, hasRecess)

            ' A sash-only order for only some panels (Sub Unit Type not "All") that has no sash
            ' keeps the question unchanged.
            If Not (UnitType = "Sash Only" And (SubUnitType <> "All") And hasSash = False) Then
                StileLocksOnPrimaryPanel.Visible = True

                'Applies to Stile Locks on Primary Panel and Stile Locks on Secondary Panel
                If (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only") And (VistaLuxe.StartsWith("High Performance") Or VistaLuxe.Contains("Impact")) Then
                    ' High performance or impact units can only answer "Yes", because "No" is
                    ' hidden. The test looks at the Performance back-end text, not the
                    ' CC_IsVistaLuxeAL result.
                    If Not StileLocksOnPrimaryPanel.Answers("No") Is Nothing Then StileLocksOnPrimaryPanel.Answers("No").Visible = False
                ElseIf (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only") And DoorHardware <> "No Lock - No Prep" Then
                    ' With lock hardware on the door, "Yes" is hidden, leaving "No". The "No Lock
                    ' - No Prep" case keeps both answers.
                    If Not StileLocksOnPrimaryPanel.Answers("Yes") Is Nothing Then StileLocksOnPrimaryPanel.Answers("Yes").Visible = False
                End If

            End If
        End If

        If Not StileLocksOnPrimaryPanel Is Nothing Then
            ' Runs last, so any unit type outside these four hides the question, even after the
            ' branch above showed it.
            If Not ((UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Frame Only" Or UnitType = "Sash Only")) Then
                StileLocksOnPrimaryPanel.Visible = False
            End If
        End If

        ValidateCurrentQuestion(StileLocksOnPrimaryPanel)

    End Sub

    ''' <summary>
    ''' Shows the chain and pulley colour only for double- or single-hung "Old World Classic" units
    ''' of the three listed unit types. Otherwise its visibility is left as found.
    ''' </summary>
    Private Sub Filter_ChainAndPulleyColor(ByVal SourceWindow As AWindow, ByRef ChainAndPulleyColor As Question)

        If ChainAndPulleyColor Is Nothing Then Exit Sub

        Dim Model As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        Dim unitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim IsDoubleHung As Boolean = CC_IsDoubleHung(SourceWindow)
        Dim IsSingleHung As Boolean = CC_IsSingleHung(SourceWindow)

        If Model = "Old World Classic" And (IsDoubleHung Or IsSingleHung) And (unitType = "Complete Unit" Or unitType = "Mull Kit" Or unitType = "Frame Only") Then
            ChainAndPulleyColor.Visible = True
        End If

        ValidateCurrentQuestion(ChainAndPulleyColor)
    End Sub

    ''' <summary>
    ''' Shows the ogee lug question for hung "Old World Classic" or "Sterling" models, then trims
    ''' the answers by sash position and model.
    ''' </summary>
    Private Sub Filter_OgeeLugs(ByVal SourceWindow As AWindow, ByRef OgeeLugs As Question)

        If OgeeLugs Is Nothing Then Exit Sub

        Dim Model As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim subunitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
        Dim IsDoubleHung As Boolean = CC_IsDoubleHung(SourceWindow)
        Dim IsSingleHung As Boolean = CC_IsSingleHung(SourceWindow)

        If (Model = "Old World Classic" Or Model.Contains("Sterling")) And _
            (IsDoubleHung Or IsSingleHung) And _
            (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only") Then
            OgeeLugs.Visible = True
        End If
        If Not OgeeLugs Is Nothing Then
            ' A top-only sash cannot take bottom lugs, and a bottom-only sash cannot take top
            ' lugs, so the combined answer is removed in both cases.
            If UnitType = "Sash Only" And subunitType = "Top" Then
                If Not OgeeLugs.Answers("Bottom Only") Is Nothing Then OgeeLugs.Answers("Bottom Only").Visible = False
                If Not OgeeLugs.Answers("Both Top and Bottom") Is Nothing Then OgeeLugs.Answers("Both Top and Bottom").Visible = False
            ElseIf UnitType = "Sash Only" And subunitType = "Bottom" Then
                If Not OgeeLugs.Answers("Top Only") Is Nothing Then OgeeLugs.Answers("Top Only").Visible = False
                If Not OgeeLugs.Answers("Both Top and Bottom") Is Nothing Then OgeeLugs.Answers("Both Top and Bottom").Visible = False
            End If
            ' For "Sterling" models, this resets the answers to just "Yes" and "No", overriding
            ' the top/bottom trimming above. "Old World Classic" instead loses "Yes" and keeps the
            ' positional answers.
            If Model.Contains("Sterling") Then
                OgeeLugs.HideAllAnswers()
                OgeeLugs.Answers().SetVisible(True, "Yes")
                OgeeLugs.Answers().SetVisible(True, "No")
            ElseIf Model = "Old World Classic" Then
                OgeeLugs.Answers().SetVisible(False, "Yes")
            End If
        End If
        ' Unlike the other filters, this one passes the window to ValidateCurrentQuestion.
        ValidateCurrentQuestion(OgeeLugs, SourceWindow)

    End Sub

    ''' <summary>
    ''' Derives a pull handle configuration code (FD1 to FD4) from the manual-panel layout and the
    ''' door hardware. It then shows the table "262" answers for that code, minus the primary,
    ''' secondary or prep options that the current lock setup rules out.
    ''' </summary>
    Private Sub Filter_PullHandles(ByVal SourceWindow As AWindow, ByRef PullHandles As Question)

        If PullHandles Is Nothing Then Exit Sub

        Dim ColorType As String = ""
        Dim value As String = ""
        Dim isVistaLuxe As Boolean
        Dim IsFDW As Boolean
        Dim IsSingleManual As Boolean
        Dim HasDoubleManual As Boolean
        Dim Component As Boolean
        Dim ComponentNoHardware As Boolean

        Dim hasSash As Boolean
        Dim hasRecess As Boolean

        Dim DoorHardware As String
        Dim StileLocks As String
        Dim StileLocksOnPrimaryPanel As String

        Dim UnitType As String
        Dim StationaryPanels As String
        Dim ManualHardware As String

        isVistaLuxe = CC_IsVistaLuxeAL(SourceWindow)
        IsFDW = CC_IsFoldingDoorOrWindow(SourceWindow)
        IsSingleManual = CC_IsSingleManual(SourceWindow)
        HasDoubleManual = CC_IsDoubleManual(SourceWindow)
        Component = CC_IsComponentParts(SourceWindow)
        ComponentNoHardware = CC_IsComponentPartsHardware(SourceWindow)

        DoorHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True)
        StileLocks = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks", True)
        StileLocksOnPrimaryPanel = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks on Primary Panel", True)

        UnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        ' The variable named StationaryPanels holds the Sub Unit Type answer, not the Stationary
        ' Panels answer.
        StationaryPanels = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
        ManualHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Include Folding Hardware Kit", True)


        hasSash = False
        hasRecess = False
        GetFoldingDoorWindowSashOnlyInfo_DoorHardware(SourceWindow, hasSash, hasRecess)

        If IsFDW = True And isVistaLuxe = False Then
            ' A partial sash-only order takes its code from the sash and recess info. For example,
            ' a single manual with a sash and "No Lock - No Prep" gives FD2, a double manual with
            ' only a recess gives FD3, and anything else leaves the code empty.
            If UnitType = "Sash Only" And (StationaryPanels <> "All") Then
                If (IsSingleManual = True Or HasDoubleManual = True) And hasSash = True Then
                    If (DoorHardware <> "No Lock - No Prep") Then
                        ColorType = "FD1"
                    Else
                        ColorType = "FD2"
                    End If
                ElseIf HasDoubleManual = True And hasRecess = True Then
                    ColorType = "FD3"
                End If
            Else
                ' Full units use the code pairs FD1/FD2 for a single manual and FD3/FD4 for a
                ' double manual, choosing the second code of each pair when the door hardware is
                ' "No Lock - No Prep".
                If IsSingleManual = True Then
                    If DoorHardware <> "No Lock - No Prep" Then
                        ColorType = "FD1"
                    Else
                        ColorType = "FD2"
                    End If
                ElseIf HasDoubleManual = True Then
                    If DoorHardware <> "No Lock - No Prep" Then
                        ColorType = "FD3"
                    Else
                        ColorType = "FD4"
                    End If
                End If
            End If
        End If

        If ColorType <> "" Then
            PullHandles.Visible = True
            PullHandles.HideAllAnswers()

            Dim hardwareNeeded As Boolean = False
            ' Any folding hardware kit answer that does not start with "No" counts as needing
            ' hardware, which removes the "Prep" handle answers below.
            If Not ManualHardware.StartsWith("No") Then hardwareNeeded = True

            Dim NoPrimary As Boolean = False
            Dim NoSecondary As Boolean = False

            Dim ans As Answer

            Dim ManualsUnder4_9 As Boolean = False
            Dim ManualsUnder4_9SecondaryOnly As Boolean = False
            ' Both flags start False and are read after the call, so an unset flag never removes
            ' any answers.
            GetFoldingDoorWindowSashInfo_ManualPanelLockStilesUnder4n9(SourceWindow, ManualsUnder4_9, ManualsUnder4_9SecondaryOnly)

            'LOGIC #1: Remove 'Primary' options if primary locks are 'Concealed Shoot Bolts' AND
            '--- Door Hardware + (1 or 0 Manuals) = 'Root', or
            '--- Door Hardware + 2 Manuals = 'mainHardware'
            'AND Stile Locks on Primary Panel = YES
            'Part of Case 873
            If StileLocks.Contains("Concealed Shoot Bolts") Then
                If (IsSingleManual = True Or HasDoubleManual = True) And ManualsUnder4_9 = True And StileLocksOnPrimaryPanel = "Yes" _
                    Then NoPrimary = True
                If HasDoubleManual = True And ManualsUnder4_9SecondaryOnly = True Then NoSecondary = True
            End If

            ' An answer is shown only if the table allows it and no exclusion flag matches a
            ' substring of its back-end name. For example, with NoPrimary set, any answer whose
            ' name contains "Primary" stays hidden even when the lookup returns "True".
            For Each ans In PullHandles.Answers

                value = PK_LookupAttribute(SourceWindow, "262", ColorType, ans.BackendName, "-")

                '-------------------------------------------
                If value = "True" _
                    And Not (NoPrimary = True And ans.BackendName.Contains("Primary")) _
                    And Not (NoSecondary = True And ans.BackendName.Contains("Secondary")) _
                    And Not (hardwareNeeded = True And ans.BackendName.Contains("Prep")) _
                    Then
                    ans.Visible = True
                End If
                'end 873 filter
                '-------------------------------------------

            Next
        End If

        ' These hides run after the answer pass, so they override the Visible = True set above.
        If Not (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only" Or UnitType = "Component Part Kit") Then
            PullHandles.Visible = False
        End If
        ' A component parts order is hidden unless the component parts hardware check also holds.
        If (Component = True And ComponentNoHardware = False) Then
            PullHandles.Visible = False
        End If
        ValidateCurrentQuestion(PullHandles)

    End Sub


#End Region

End Class
