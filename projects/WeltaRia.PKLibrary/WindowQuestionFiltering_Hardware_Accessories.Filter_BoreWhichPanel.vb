' Decides which boring and strike-preparation questions in the hardware and accessories section
' are shown for a window. Each filter reads the current back-end answers of other questions, such
' as door hardware, boring, unit type and sash material, and combines them with CC_ helper
' predicates on the window. It then sets the target question's Visible flag and the visibility of
' individual answers. Every filter exits at once when its question is Nothing, and otherwise
' finishes with ValidateCurrentQuestion after visibility is settled. The results therefore depend
' on the answers to "Boring", "Edge Bore" and "Door Hardware" already being set on the window when
' a filter runs.
Option Strict Off
Option Explicit On

Imports WeltaRia.ClassLibrary
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.CommonConstants

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
	Inherits VSAPKLibrary


#Region "Hardware and Accessories"

    ''' <summary>
    ''' Shows the bore-which-panel question only for two-wide interior swinging doors that are
    ''' complete units or mull kits and have a real boring choice. The filter never hides the
    ''' question, so it otherwise keeps whatever Visible state it already had.
    ''' </summary>
    Private Sub Filter_BoreWhichPanel(ByVal SourceWindow As AWindow, ByRef BoreWhichPanel As Question)


        ' A missing question means there is nothing to filter, so the method exits without
        ' validating anything.
        If BoreWhichPanel Is Nothing Then Exit Sub

        Dim IsInteriorSwingingDoor As Boolean
        Dim IsTwoWide As Boolean
        Dim LockType As String
        Dim UnitType As String
        Dim SubUnitType As String
        Dim BoreWhichPanelVisibility As String

        ' LockType here holds the "Boring" answer, not "Door Hardware" as in the other filters, so
        ' "None" and an empty string both mean no bore was chosen.
        LockType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Boring")
        UnitType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        SubUnitType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type")
        IsInteriorSwingingDoor = CC_IsInteriorSwingingDoor(SourceWindow)
        IsTwoWide = CC_IsTwoWide(SourceWindow)
        ' Uses a "Yes"/"No" string flag, so visibility is applied in one place after all rules
        ' have been evaluated.
        BoreWhichPanelVisibility = "No"


        If Not BoreWhichPanel Is Nothing And IsInteriorSwingingDoor And IsTwoWide Then

            ' For example, UnitType "Mull Kit" with any boring other than "None" or empty sets the
            ' flag to "Yes". A "Sash Only" unit never changes the flag, whatever its sub unit
            ' type.
            If (UnitType = "Complete Unit" Or UnitType = "Mull Kit") And Not LockType = "None" And Not LockType = "" Then
                BoreWhichPanelVisibility = "Yes"

            ElseIf UnitType = "Sash Only" And SubUnitType = "All" And Not LockType = "None" And Not LockType = "" Then

            End If
        End If

        If Not BoreWhichPanel Is Nothing And BoreWhichPanelVisibility = "Yes" Then
            BoreWhichPanel.Visible = True

        End If

        ' Validation runs after visibility is final, so it sees the question as the user will.
        ValidateCurrentQuestion(BoreWhichPanel)
    End Sub

    ''' <summary>
    ''' Controls the deadlock bore question and prunes its answers by sash material, unit type,
    ''' boring choice and door size. Within this method, only answers are hidden; the question's own
    ''' Visible flag is only ever set to True.
    ''' </summary>
    Private Sub Filter_DeadlockBore(ByVal SourceWindow As AWindow, ByRef DeadlockBore As Question)

        If DeadlockBore Is Nothing Then Exit Sub

        Dim IsAllStat As Boolean
        Dim IsFulllite As Boolean
        Dim IsHinged As Boolean
        Dim IsHalflite As Boolean
        Dim IsNewKDoorPanels As Boolean
        Dim IsOneWide As Boolean
        Dim IsInteriorDoor As Boolean
        Dim IsInteriorSwingingDoor As Boolean
        Dim IsInteriorPocketDoor As Boolean
        Dim IsStatSash As Boolean
        Dim AnyBore As Boolean
        Dim Deadlock As Boolean
        Dim LockType As String
        Dim Hinging As String
        Dim UnitType As String
        Dim SashMaterial As String
        Dim ModelName As String
        Dim NominalSize As String
        Dim GlassSize As String
        Dim Width As Dimension
        Dim Height As Dimension
        Dim WidthValue As String
        Dim HeightValue As String

        LockType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware")
        Dim Boring As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Boring")
        Hinging = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")
        UnitType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        SashMaterial = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")
        ModelName = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        NominalSize = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Nominal Size", False)
        GlassSize = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Size")

        IsNewKDoorPanels = CC_IsNewKDoorPanels(SourceWindow)

        IsAllStat = CC_IsAllStat(SourceWindow)
        IsStatSash = CC_IsStatSash(SourceWindow)
        IsOneWide = CC_IsOneWide(SourceWindow)
        AnyBore = CC_Anybore(SourceWindow)
        IsHinged = CC_IsFrenchHinged(SourceWindow)
        IsFulllite = CC_Fulllite(SourceWindow)
        IsHalflite = CC_Halflite(SourceWindow)
        IsInteriorDoor = CC_IsInteriorDoor(SourceWindow)
        IsInteriorSwingingDoor = CC_IsInteriorSwingingDoor(SourceWindow)
        IsInteriorPocketDoor = CC_IsInteriorPocketDoor(SourceWindow)
        ' Width and height come from the window's "Call" dimensions. Their display names are
        ' compared later as text such as "2-8", not as numbers.
        Width = SourceWindow.Dimensions("Call Width")
        Height = SourceWindow.Dimensions("Call Height")
        WidthValue = ""
        HeightValue = ""
        ' If either dimension is unanswered, both values stay empty, so the width test in the
        ' new-panel rule below cannot match.
        If Not Width.CurrentAnswer Is Nothing AndAlso Not Height.CurrentAnswer Is Nothing Then
            WidthValue = SourceWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
            HeightValue = SourceWindow.Dimensions("Call Height").CurrentAnswer.DisplayName
        End If

        'Set visibility rules and Turnstyle 6/9/14
        If Not DeadlockBore Is Nothing And (SashMaterial = "Fiberglass" Or SashMaterial.Contains("Steel")) And LockType = "No Lock - Display Bore Options" And (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only" Or UnitType = "Astragal Only" Or (UnitType = "Frame Only" And SashMaterial = "Fiberglass")) And Not IsAllStat And Not IsStatSash Then
            ' Shown only for fiberglass or steel sash with "No Lock - Display Bore Options", on a
            ' unit type that takes a bore, and never for all-stat or stat sash units. "Frame Only"
            ' qualifies only when the sash is fiberglass.
            DeadlockBore.Visible = True
        End If

        'Turnstyle 6/9/14
        If UnitType = "Frame Only" And SashMaterial = "Fiberglass" Then
            ' A fiberglass frame-only unit has all of its answers hidden first, so that the Yes/No
            ' blocks below can re-enable just those two.
            DeadlockBore.HideAllAnswers()
        End If

        'Turnstyle 6/9/14
        If Not DeadlockBore.Answers("No") Is Nothing Then
            ' The outcome is that "No" is visible only for fiberglass frame-only units and hidden
            ' for every other combination.
            If Not (UnitType = "Frame Only" And SashMaterial = "Fiberglass") Then
                DeadlockBore.Answers("No").Visible = False
            Else
                DeadlockBore.Answers("No").Visible = True
            End If
        End If

        'Turnstyle 6/9/14
        If Not DeadlockBore.Answers("Yes") Is Nothing Then
            ' This mirrors the "No" rule, so fiberglass frame-only units end up offering exactly
            ' "Yes" and "No".
            If Not (UnitType = "Frame Only" And SashMaterial = "Fiberglass") Then
                DeadlockBore.Answers("Yes").Visible = False
            Else
                DeadlockBore.Answers("Yes").Visible = True
            End If
        End If

        ' Deadlock becomes True when the standard 2-1/8" deadlock bore answer does not apply to
        ' this door, and that answer is then hidden.
        Deadlock = False
        ' The doubled quotes are VB escapes, so this compares against the literal text 2-1/8" Face
        ' with 2-3/4" Backset.
        If Boring = "2-1/8"" Face with 2-3/4"" Backset" Then
            ' The first branch catches every door that is neither interior nor fiberglass or
            ' steel. Only interior doors and fiberglass or steel doors reach the later, narrower
            ' branches.
            If Not (IsInteriorDoor Or SashMaterial = "Fiberglass" Or SashMaterial.Contains("Steel")) Then
                Deadlock = True

                'Some interior swinging door models 
            ElseIf SourceWindow.Width <= 17.625 And ModelName <> "Flush" And IsInteriorSwingingDoor And (IsOneWide) Then
                ' For example, a one-wide interior swinging door 17 inches wide with model "Panel"
                ' sets Deadlock. At 18 inches it falls through to the French-hinged and
                ' both-active width limits below.
                Deadlock = True

            ElseIf SourceWindow.Width <= 34 And ModelName <> "Flush" And IsInteriorSwingingDoor And IsHinged Then
                Deadlock = True

            ElseIf SourceWindow.Width <= 33.625 And ModelName <> "Flush" And Hinging = "Both Active" And IsInteriorSwingingDoor Then
                Deadlock = True

            ElseIf IsInteriorPocketDoor Then
                Deadlock = True

                'Exterior Lite Windows
            ElseIf (NominalSize.Contains("2-6") Or NominalSize.Contains("5-0")) And (SashMaterial = "Fiberglass") And Not AnyBore Then
                ' NominalSize is matched with Contains, so "2-6" matches that text anywhere within
                ' the nominal size string.
                Deadlock = True

            ElseIf (NominalSize.Contains("2-6") Or NominalSize.Contains("5-0") Or NominalSize.Contains("2-8") Or NominalSize.Contains("5-4")) And (SashMaterial = "Fiberglass") And IsFulllite Then
                Deadlock = True

            ElseIf (NominalSize.Contains("2-6") Or NominalSize.Contains("5-0") Or NominalSize.Contains("2-8") Or NominalSize.Contains("5-4")) And (SashMaterial = "Fiberglass") And IsHalflite Then
                Deadlock = True

            ElseIf IsNewKDoorPanels And SashMaterial = "Fiberglass" And (WidthValue = "2-8" Or WidthValue = "2-10") And GlassSize.Contains("x 36""") Then
                Deadlock = True
            End If

            If Deadlock Then
                ' The answer is hidden only if it exists on this question, so a missing answer is
                ' skipped rather than raising an error.
                If Not DeadlockBore.Answers("2-1/8"" Deadlock Bore") Is Nothing Then DeadlockBore.Answers("2-1/8"" Deadlock Bore").Visible = False
            End If
        End If

        ' Steel sash loses the custom deadlock bore answer whatever boring was chosen and whatever
        ' the Deadlock flag is.
        If (SashMaterial.Contains("Steel")) Then
            'Do not display Custom Deadlock Bore
            If Not DeadlockBore.Answers("Custom Deadlock Bore") Is Nothing Then DeadlockBore.Answers("Custom Deadlock Bore").Visible = False
        End If

        ValidateCurrentQuestion(DeadlockBore)
    End Sub

    ''' <summary>
    ''' Shows the edge bore question for fiberglass or steel sash with "No Lock - Display Bore
    ''' Options" on bore-capable unit types, excluding all-stat and stat sash units.
    ''' </summary>
    Private Sub Filter_EdgeBore(ByVal SourceWindow As AWindow, ByRef EdgeBore As Question)

        If EdgeBore Is Nothing Then Exit Sub

        Dim IsAllStat As Boolean
        Dim IsStatSash As Boolean
        Dim UnitType As String
        Dim SashMaterial As String
        Dim LockType As String

        LockType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware")
        UnitType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        SashMaterial = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")
        IsAllStat = CC_IsAllStat(SourceWindow)
        IsStatSash = CC_IsStatSash(SourceWindow)

        If Not EdgeBore Is Nothing And (SashMaterial = "Fiberglass" Or SashMaterial.Contains("Steel")) And LockType = "No Lock - Display Bore Options" And (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only" Or UnitType = "Astragal Only") And Not IsAllStat And Not IsStatSash Then
            EdgeBore.Visible = True

            ' When CC_IsCGImyQ holds, the answer is forced to "None" and recorded as set by the
            ' calculation pass rather than by the user.
            If CC_IsCGImyQ(SourceWindow) Then
                EdgeBore.SetCurrentAnswer("None")
                EdgeBore.AnsweredBy = AnsweredBy.CalculationPass
            End If

        End If

        If SashMaterial.Contains("Steel") Then
            ' Steel sash hides the "None" answer, which leaves only real edge bore choices
            ' offered.
            EdgeBore.Answers.SetVisible(False, "None")
        End If

        ValidateCurrentQuestion(EdgeBore)
    End Sub

    'Turnstyle 6 11/5/13 Add 1" Edge Bore size for fiberglass sash 
    Private Sub Filter_EdgeBoreSize(ByVal SourceWindow As AWindow, ByRef EdgeBoreSize As Question)

        ' Shows the edge bore size question once an edge bore type compatible with the door
        ' hardware has been picked, and limits fiberglass and steel sash to the 1" size.
        If EdgeBoreSize Is Nothing Then Exit Sub

        Dim IsAllStat As Boolean
        Dim IsStatSash As Boolean
        Dim LockType As String
        Dim EdgeBore As String
        Dim UnitType As String
        Dim SashMaterial As String

        LockType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware")
        EdgeBore = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Edge Bore")
        UnitType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        SashMaterial = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")
        IsAllStat = CC_IsAllStat(SourceWindow)
        IsStatSash = CC_IsStatSash(SourceWindow)

        If Not EdgeBoreSize Is Nothing And (SashMaterial = "Fiberglass" Or SashMaterial.Contains("Steel")) And Not IsAllStat And Not IsStatSash And (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only" Or UnitType = "Astragal Only") Then
            ' Because And binds tighter than Or, this reads as (Mortise Bore with Display Bore
            ' Options or Bore Options w/ 2 Point Flush Bolt) Or (Drive Bore with Display Bore
            ' Options or Multi-Point Lock w/ 2 Point Flush Bolt). For example, Drive Bore with
            ' Bore Options w/ 2 Point Flush Bolt stays hidden.
            If EdgeBore = "Mortise Bore" And (LockType = "No Lock - Display Bore Options" Or LockType = "No Lock - Bore Options w/ 2 Point Flush Bolt") Or EdgeBore = "Drive Bore" And (LockType = "No Lock - Display Bore Options" Or LockType = "Multi-Point Lock w/ 2 Point Flush Bolt") Then
                EdgeBoreSize.Visible = True
            End If
        End If

        If SashMaterial = "Fiberglass" Or SashMaterial.Contains("Steel") Then
            ' All answers are hidden and then the one size is re-shown, so fiberglass and steel
            ' sash can only offer "1" Edge Bore", even when the question itself is hidden.
            EdgeBoreSize.HideAllAnswers()
            EdgeBoreSize.Answers.SetVisible(True, "1"" Edge Bore")
        End If

        ValidateCurrentQuestion(EdgeBoreSize)
    End Sub

    ''' <summary>
    ''' Decides whether the mortise question is shown. It first turns the question on, then applies
    ''' two later rules that can turn it back off, so the order of the three blocks matters.
    ''' </summary>
    Private Sub Filter_MortiseQuestion(ByVal SourceWindow As AWindow, ByRef Mortise As Question)


        If Mortise Is Nothing Then Exit Sub

        Dim AllStat As Boolean
        Dim IsInteriorDoor As Boolean
        Dim IsInteriorSwingingDoor As Boolean
        Dim LockType As String
        Dim Boring As String
        Dim Hinging As String
        Dim UnitType As String
        Dim SashMaterial As String
        Dim Operation As String
        Dim StratType As String
        Dim SubUnitType As String

        LockType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware")
        Boring = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Boring")
        UnitType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        SashMaterial = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")
        Hinging = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")
        Operation = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation")
        SubUnitType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type")
        IsInteriorDoor = CC_IsInteriorDoor(SourceWindow)
        IsInteriorSwingingDoor = CC_IsInteriorSwingingDoor(SourceWindow)
        AllStat = CC_IsAllStat(SourceWindow)
        ' StratType comes from an attribute lookup keyed by hinging, sub unit type and operation.
        ' It is only compared with "Inactive" here and with "Active" in the strike prep filter.
        StratType = CommonConstants.PK_LookupAttribute(SourceWindow, "287", Hinging, SubUnitType, Operation)


        'Set visibility rules and Turnstyle 6/9/14
        If (LockType = "No Lock - Display Bore Options" Or LockType = "No Lock - Bore Options w/ 2 Point Flush Bolt") And Not Boring = "" And Not Boring = "None" And Not SashMaterial = "Fiberglass" And Not SashMaterial.Contains("Steel") Or IsInteriorSwingingDoor And Not AllStat And (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only") Then
            ' The condition above is either a no-lock bore option with a real boring choice on a
            ' sash that is neither fiberglass nor steel, or an interior swinging door that is not
            ' all-stat on a complete unit, mull kit or sash only.
            Mortise.Visible = True
        End If

        'Turnstyle
        If Boring = "Custom Bore" Or UnitType = "Sash Only" And StratType = "Inactive" Then
            ' This reads as Custom Bore, or (Sash Only And Inactive), because And binds first. A
            ' custom bore therefore hides the question on any unit type.
            Mortise.Visible = False
        End If

        'Turnstyle 16 only display for Complete Unit, Mull Kit and Sash Only
        If Mortise.Visible = True Then
            ' Needed because the first visibility clause has no unit type test. For example, a
            ' wood "Frame Only" unit with Display Bore Options and a boring choice is turned on
            ' above and hidden again here.
            If Not (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only") Then
                Mortise.Visible = False
            End If
        End If

        ' Validates against the final visibility after all three rules have been applied.
        ValidateCurrentQuestion(Mortise)
    End Sub

    ''' <summary>
    ''' Decides whether the strike prep question is shown, and whether the dead lock strike prep and
    ''' center-to-center distance questions are shown alongside it, by accumulating a Yes/No flag
    ''' through a sequence of rules.
    ''' </summary>
    Private Sub Filter_StrikePrep(ByVal SourceWindow As AWindow, ByRef StrikePrep As Question, ByRef DeadLockStrikePrep As Question, ByRef CenterToCenterDistance As Question)

        ' All three questions must exist. If any one is Nothing, none of them is filtered or
        ' validated.
        If StrikePrep Is Nothing Then Exit Sub
        If DeadLockStrikePrep Is Nothing Then Exit Sub
        If CenterToCenterDistance Is Nothing Then Exit Sub

        Dim IsInteriorSwingingDoor As Boolean
        Dim IsInteriorPocketDoor As Boolean
        Dim AllStat As Boolean
        Dim IsOneWide As Boolean
        Dim IsFrenchHinged As Boolean
        Dim IsUserOnDevServer As Boolean
        Dim LockType As String
        Dim Boring As String
        Dim Deadlock As String
        Dim Hinging As String
        Dim Operation As String
        Dim UnitType As String
        Dim SubUnitType As String
        Dim SashMaterial As String
        Dim StratType As String
        Dim StrikePrepVisibility As String

        LockType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware")
        Boring = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Boring")
        Deadlock = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Dead Lock Bore")
        UnitType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        SubUnitType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type")
        Hinging = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")
        Operation = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation")
        SashMaterial = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")
        IsInteriorSwingingDoor = CC_IsInteriorSwingingDoor(SourceWindow)
        IsInteriorPocketDoor = CC_IsInteriorPocketDoor(SourceWindow)
        AllStat = CC_IsAllStat(SourceWindow)
        IsOneWide = CC_IsOneWide(SourceWindow)
        IsFrenchHinged = CC_IsFrenchHinged(SourceWindow)
        IsUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)
        StratType = CommonConstants.PK_LookupAttribute(SourceWindow, "287", Hinging, SubUnitType, Operation)
        ' Each rule below can only raise the flag to "Yes", except the final exclusion rule, which
        ' lowers it.
        StrikePrepVisibility = "No"

        'Set visibility rules

        'Incorporate Edge and Drive Bore question answers before prep is available
        If (LockType = "No Lock - Display Bore Options" Or LockType = "No Lock - Bore Options w/ 2 Point Flush Bolt") And Not Boring = "" And Not Boring = "None" Then StrikePrepVisibility = "Yes"
        'If 1 Panel Active
        If (UnitType = "Complete Unit" Or UnitType = "Mull Kit") And IsInteriorSwingingDoor And Not AllStat Then StrikePrepVisibility = "Yes"
        'Add Pocket Doors
        If IsInteriorPocketDoor Then StrikePrepVisibility = "Yes"
        'Add Sash Only French Hinged
        If UnitType = "Sash Only" And SubUnitType = "All" And IsInteriorSwingingDoor And Not AllStat Then StrikePrepVisibility = "Yes"
        'Add Frame Only French Hinged
        If (UnitType = "Frame Only" Or UnitType = "Astragal Only") And IsInteriorSwingingDoor And Not AllStat Then StrikePrepVisibility = "Yes"

        'Strikeprep is not applicable for Sash Only One Wides or Frame Only Turnstyle 22 11/25/13
        If UnitType = "Frame Only" And LockType = "No Lock - Display Bore Options" Then
            If Not IsFrenchHinged Then
                ' A "Frame Only" unit with Display Bore Options qualifies when it is not French
                ' hinged, even if it is not an interior swinging door.
                StrikePrepVisibility = "Yes"
            End If
        End If
        ' This runs last, so it overrides every earlier "Yes". It reads as Custom Bore Or (Sash
        ' Only And (one-wide Or Active)). For example, a one-wide Sash Only unit with sub unit
        ' type "All" is set to "Yes" above and back to "No" here.
        If Boring = "Custom Bore" Or (UnitType = "Sash Only") And (IsOneWide Or StratType = "Active") Then StrikePrepVisibility = "No"


        If Not StrikePrep Is Nothing And StrikePrepVisibility = "Yes" Then
            StrikePrep.Visible = True
        End If

        ' The dead lock strike prep and center-to-center distance are shown together, only when
        ' strike prep itself qualifies and the boring includes "Bore 2 Holes" or the unit is a
        ' frame-only unit with Display Bore Options.
        If Not DeadLockStrikePrep Is Nothing And (Boring.Contains("Bore 2 Holes") Or (UnitType = "Frame Only" And LockType = "No Lock - Display Bore Options")) And StrikePrepVisibility = "Yes" Then

            DeadLockStrikePrep.Visible = True
            CenterToCenterDistance.Visible = True
        End If

        ' All three questions are validated after their visibility is final, including those left
        ' hidden.
        ValidateCurrentQuestion(StrikePrep)
        ValidateCurrentQuestion(DeadLockStrikePrep)
        ValidateCurrentQuestion(CenterToCenterDistance)
    End Sub

#End Region


End Class
