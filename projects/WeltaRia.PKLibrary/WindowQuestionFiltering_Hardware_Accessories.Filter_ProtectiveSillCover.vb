' Decides, for one window, whether four door and window hardware questions are shown and, for the
' two flush bolt questions, which of their answers are offered. Each filter reads the current
' backend values of other questions on the window (or on its ParentWrapping), combines them with
' CC_ predicate helpers and PK_LookupAttribute table lookups, and then sets visibility. Each
' filter only ever sets a question's own Visible to True, so when its conditions fail the question
' keeps whatever visibility it already had. Each filter ends by calling ValidateCurrentQuestion.
' The top and bottom flush bolt filters share the same FD/XD classification, and only the top one
' adds size-based answer trimming.
Imports TormeVex
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary

#Region "*** Filtering ***"

#Region "Doors"
    ''' <summary>
    ''' Filters Product Hardware - Door - Threshold - Sill - Protective Sill Cover
    ''' </summary>
    ''' <param name="SourceWindow">Window to be validated</param>
    ''' <param name="ProtectiveSillCover">PK Question</param>
    Private Sub Filter_ProtectiveSillCover(ByVal SourceWindow As AWindow, _
                                                  ByRef ProtectiveSillCover As Question)

        ' A missing question means there is nothing to filter, and returning here also skips the
        ' validation call at the end.
        If ProtectiveSillCover Is Nothing Then Return

        Dim UnitType As String
        Dim SashMaterial As String
        Dim JambDepth As String
        Dim DoorSill As String
        Dim IsAllStat As Boolean
        Dim jambDepthNum As Double
        ' The flag starts as "No" and becomes "Yes" only when every condition below holds; only
        ' "Yes" changes visibility.
        Dim Filterandum As String = "No"

        UnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        SashMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
        ' Jamb depth and door sill come from the parent wrapping's "Casing-Jambs-Trim" group, not
        ' from the window itself, unlike unit type and sash material.
        JambDepth = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
        DoorSill = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
        IsAllStat = CC_IsAllStat(SourceWindow)
        jambDepthNum = 0

        ' An empty jamb depth leaves jambDepthNum at 0, which fails the lower bound below, so the
        ' cover is never shown without a depth.
        If JambDepth <> "" Then
            jambDepthNum = Frac2Num(JambDepth)
        End If

        ' The depth range is half-open, from 4 9/16 (4.5625) inclusive up to 7 exclusive: 6 9/16
        ' passes, but exactly 7 fails. Because And does not short-circuit, every operand is
        ' evaluated.
        If SashMaterial = "Fiberglass" And
        Not IsAllStat And
        (UnitType = "Complete Unit" Or UnitType = "Frame Only" Or UnitType = "Mull Kit") And
        jambDepthNum >= 4 + 9 / 16 And
        jambDepthNum < 7 And
        DoorSill = "Adjustable Wood Cap" Then
            Filterandum = "Yes"
        End If
        ' There is no Else branch, so a failed check leaves the question's visibility unchanged
        ' rather than hiding it.
        If Filterandum = "Yes" Then
            ProtectiveSillCover.Visible = True
        End If
        ' Validation runs whether or not the cover was shown, and it passes Nothing instead of the
        ' window, unlike the flush bolt filters.
        Me.ValidateCurrentQuestion(ProtectiveSillCover, Nothing)
    End Sub
#End Region

#Region "Doors"
    ''' <summary>
    ''' Filters Product Hardware - Door - Beveled Panel Edge 
    ''' </summary>
    ''' <param name="SourceWindow">Window to be validated</param>
    ''' <param name="BeveledPanelEdge">PK Question</param>
    Private Sub Filter_BeveledPanelEdge(ByVal SourceWindow As AWindow, _
                                        ByRef BeveledPanelEdge As Question)

        ' Returns before reading any values when the window has no such question.
        If BeveledPanelEdge Is Nothing Then Return

        Dim UnitType As String
        Dim SubUnitType As String
        Dim SashMaterial As String
        Dim DoorLock As String
        Dim Astragal As String
        Dim Hinging As String
        Dim Operation As String
        Dim HingingCode As String
        Dim IsOneWide As Boolean
        Dim IsTwoWide As Boolean
        Dim IsThreeWide As Boolean
        Dim IsFourWide As Boolean
        Dim IsFoldingDoorOrWindow As Boolean
        Dim IsMultiSlide As Boolean
        Dim IsSlidingDoor As Boolean
        Dim IsCommercialDoor As Boolean
        Dim Filterandum As String = "No"

        UnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        SubUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
        SashMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
        DoorLock = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True, "")
        Astragal = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Astragal", True, "")
        Hinging = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        Operation = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")

        IsOneWide = CC_IsOneWide(SourceWindow)
        IsTwoWide = CC_IsTwoWide(SourceWindow)
        IsThreeWide = CC_IsThreeWide(SourceWindow)
        IsFourWide = CC_IsFourWide(SourceWindow)
        IsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(SourceWindow)
        IsMultiSlide = CC_IsMultiSlide(SourceWindow)
        IsSlidingDoor = CC_IsSlidingDoor(SourceWindow)
        IsCommercialDoor = CC_IsCommercialDoor(SourceWindow)
        ' The hinging code comes from lookup table "287", keyed by hinging, sub unit type and
        ' operation; its result is compared against "Active" here.
        HingingCode = PK_LookupAttribute(SourceWindow, "287", Hinging, SubUnitType, Operation)


        'Wood or extruded door, no lock, not sliding door/folding door/multi slide/commercial door
        'Complete Unit/Mull Kit: 1 wide, or 2-4 wide with astragal; Active hinging; Sash Only: All or 1 wide


        If (SashMaterial = "Wood" Or SashMaterial = "Extruded") And DoorLock.Contains("No Lock") And Not (IsFoldingDoorOrWindow Or IsMultiSlide Or IsSlidingDoor Or IsCommercialDoor) Then
            ' And binds tighter than Or in VB, so a HingingCode of "Active" qualifies on its own
            ' for any unit type. The Sash Only clause reads as UnitType = "Sash Only" And
            ' (SubUnitType = "All" Or IsOneWide). Two- to four-wide units need either a "Yes"
            ' astragal or the standard 3/4" gap option.
            If ((UnitType = "Complete Unit" Or UnitType = "Mull Kit") And
                (IsOneWide Or
                ((IsTwoWide Or IsThreeWide Or IsFourWide) And (Astragal = "Yes" Or Astragal = "No Astragal - Standard Gap Nominal 3/4""")))) Or
                HingingCode = "Active" Or
                UnitType = "Sash Only" And (SubUnitType = "All" Or IsOneWide) Then
                Filterandum = "Yes"
            End If

            ' This runs after the test above and overrides any "Yes". A 1/2" gap astragal always
            ' excludes the beveled edge, even for Active hinging, but only inside the
            ' wood/extruded no-lock branch.
            If Astragal = "No Astragal - 1/2"" Gap" Then Filterandum = "No"
        End If

        If Filterandum = "Yes" Then
            BeveledPanelEdge.Visible = True
        End If

        ' Validation runs on every call that gets past the null check, with Nothing as the window.
        Me.ValidateCurrentQuestion(BeveledPanelEdge, Nothing)
    End Sub
#End Region

#Region "Windows"
    ''' <summary>
    ''' Filters Product Hardware - Window or Door - Flush Bolt Type - Top 
    ''' </summary>
    ''' <param name="SourceWindow">Window to be validated</param>
    ''' <param name="TopFlushBolts">PK Question</param>
    Private Sub Filter_TopFlushBolts(ByVal SourceWindow As AWindow, _
                                     ByRef TopFlushBolts As Question)

        If TopFlushBolts Is Nothing Then Return

        Dim IsFoldingDoorOrWindow As Boolean
        Dim IsMultiSlide As Boolean
        Dim IsSlidingDoor As Boolean
        Dim IsExteriorDoor As Boolean
        Dim IsCommercialDoor As Boolean
        Dim IsFrenchHinged As Boolean
        Dim IsVistaLuxe As Boolean

        ' An empty string means the unit is not eligible for flush bolts. "FD" marks the folding
        ' path and "XD" the French-hinged path. The same value is the key into lookup table "369"
        ' below.
        Dim FDFilterandum As String = ""
        Dim UnitType As String
        Dim SubUnitType As String
        Dim SashMaterial As String
        Dim DoorLock As String
        Dim Astragal As String
        Dim StileLocks As String
        Dim StileLocksColor As String
        Dim CenterClosure As String
        Dim Hinging As String
        Dim SubUnitHingedCode As String
        Dim Operation As String
        Dim LegalAnswer As String = ""
        Dim Temp As Answer
        Dim calculatedHeight As Single

        Dim hingedVentUnits As WindowList

        UnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        SubUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
        Operation = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
        DoorLock = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True, "")
        Astragal = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Astragal", True, "")
        StileLocks = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks", True, "")
        StileLocksColor = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks Color", True, "")
        CenterClosure = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Center Closure Seal", True, "")
        Hinging = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        SashMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")

        IsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(SourceWindow)
        IsMultiSlide = CC_IsMultiSlide(SourceWindow)
        IsSlidingDoor = CC_IsSlidingDoor(SourceWindow)
        IsExteriorDoor = CC_IsExteriorDoor(SourceWindow)
        IsCommercialDoor = CC_IsCommercialDoor(SourceWindow)
        IsFrenchHinged = CC_IsFrenchHinged(SourceWindow)
        IsVistaLuxe = CC_IsVistaLuxe(SourceWindow)

        ' calculatedHeight is used only for the 6" answer limit in the non-FD size filtering.
        calculatedHeight = CustomValue("CalculateSashOSMHeight", SourceWindow.ParentCommon, SourceWindow)

        ' This uses the same table "287" hinging lookup as the beveled edge filter; here it is
        ' compared against "Inactive".
        SubUnitHingedCode = PK_LookupAttribute(SourceWindow, "287", Hinging, SubUnitType, Operation)

        ' Only French-hinged or folding units that are neither multi-slide nor sliding are
        ' classified. A folding unit takes the FD path even if it is also French-hinged.
        If (IsFrenchHinged Or IsFoldingDoorOrWindow) And Not (IsMultiSlide Or IsSlidingDoor) Then

            ' French Door or Folding Door = true
            If IsFoldingDoorOrWindow Then

                ' A folding unit needs a stile lock value containing "Flush Bolts" and one of the
                ' three listed unit types.
                If StileLocks.Contains("Flush Bolts") And (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only") Then
                    FDFilterandum = "FD"
                End If
            Else
                ' With And binding tighter than Or, Complete Unit and Mull Kit qualify for any sub
                ' unit type, while Sash Only qualifies here only with SubUnitType "All". Other
                ' Sash Only units fall through to the ElseIf below.
                If UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only" And SubUnitType = "All" Then
                    ' The no-lock options count only when an astragal is present, the listed
                    ' single-point options count on their own, and a commercial door qualifies
                    ' regardless of lock.
                    If (((DoorLock = "No Lock - No Prep" Or DoorLock = "No Lock - Display Bore Options") And (Not Astragal.Contains("No Astragal"))) Or DoorLock = "Single Point Lock" _
                   Or DoorLock = "Single Point Lock w/ Dummy Set" Or DoorLock = "Single Point Prep" Or DoorLock = "No Lock - Custom Prep" Or IsCommercialDoor) Then
                        FDFilterandum = "XD"
                    End If
                ElseIf UnitType = "Sash Only" Then
                    ' For a single sash, only an inactive leaf with an astragal and one of the
                    ' three listed lock values qualifies, or any commercial door.
                    If (SubUnitHingedCode = "Inactive" And Not (Astragal.Contains("No Astragal")) And (DoorLock = "Single Point Prep Apply Guts" Or DoorLock = "No Lock - No Prep" Or DoorLock = "No Lock - Display Bore Options")) Or IsCommercialDoor Then
                        FDFilterandum = "XD"
                    End If
                ElseIf UnitType = "Astragal Only" Then
                    ' An astragal-only order qualifies for French-hinged units with a single-point
                    ' prep or either of the two no-lock options.
                    If IsFrenchHinged And (DoorLock = "Single Point Prep" Or DoorLock = "No Lock - Display Bore Options" Or DoorLock = "No Lock - No Prep") Then
                        FDFilterandum = "XD"
                    End If
                End If
            End If

        End If

        ' Hide all Answers and show only the legal ones
        If (Not FDFilterandum = "") And TopFlushBolts IsNot Nothing Then
            ' The question is shown and all its answers are hidden first, so only the answers the
            ' table approves below end up visible.
            TopFlushBolts.Visible = True
            TopFlushBolts.HideAllAnswers()

            ' Filter Legal Answers
            For Each Temp In TopFlushBolts.Answers
                ' Table "369" is keyed by the FD/XD class, the answer's backend name and "Top".
                ' Only the exact string "True" re-enables an answer.
                LegalAnswer = PK_LookupAttribute(SourceWindow, "369", FDFilterandum, Temp.BackendName, "Top")
                If LegalAnswer = "True" Then
                    Temp.Visible = True
                End If
            Next Temp

            ' Size-based pruning runs only when CC_RunQASizedBasedFiltering allows it, and it only
            ' ever hides answers that the table step made visible.
            If CC_RunQASizedBasedFiltering(SourceWindow) Then

                If FDFilterandum = "FD" Then
                    ' Only the first hinged vent sub unit's height is used; with none, the
                    ' distance checks are skipped and only the color rule applies.
                    hingedVentUnits = SourceWindow.SubUnits.GetByType(SubUnitTypes.HingedVent)

                    If hingedVentUnits.Count > 0 Then
                        Dim availableDistance As Single = 0
                        ' Example: a height of 80 is at least 71 1/16, so the available distance
                        ' is 80 − 39 7/32 = 40.78125, which passes all three thresholds. A height
                        ' of 60 gives 60 − (30 − 4.5 + 3 23/32) = 30.78125, which hides only the
                        ' 39 3/8" answer.
                        If (hingedVentUnits(0).Height >= 71 + 1 / 16) Then
                            availableDistance = hingedVentUnits(0).Height - (39 + 7 / 32)
                        Else
                            availableDistance = hingedVentUnits(0).Height - (hingedVentUnits(0).Height / 2 - 4.5 + (3 + 23 / 32))
                        End If
                        ' The first matching case wins. Heights up to 82 use the distance checks.
                        ' Heights above 82 and below 96 hide 7 31/64". Heights of 96 and above
                        ' hide both 7 31/64" and 17 23/32", since the last two cases do the same
                        ' thing.
                        Select Case hingedVentUnits(0).Height
                            Case Is <= 82
                                If availableDistance < 17 + 23 / 32 Then
                                    TopFlushBolts.Answers.SetVisible(False, "17 23/32""")

                                End If
                                If availableDistance < 23 + 5 / 8 Then
                                    TopFlushBolts.Answers.SetVisible(False, "23 5/8""")

                                End If
                                If availableDistance < 39 + 3 / 8 Then
                                    TopFlushBolts.Answers.SetVisible(False, "39 3/8""")
                                End If
                            Case Is < 96
                                TopFlushBolts.Answers.SetVisible(False, "7 31/64""")

                            Case Is < 102
                                TopFlushBolts.Answers.SetVisible(False, "7 31/64""")
                                TopFlushBolts.Answers.SetVisible(False, "17 23/32""")

                            Case Else
                                TopFlushBolts.Answers.SetVisible(False, "7 31/64""")
                                TopFlushBolts.Answers.SetVisible(False, "17 23/32""")

                        End Select

                    End If


                    ' Bright Brass and Chrome finishes remove the 39 3/8" answer on the FD path,
                    ' whatever the height, even when no hinged vent exists.
                    If StileLocksColor = "Bright Brass" Or StileLocksColor = "Chrome" Then
                        TopFlushBolts.Answers.SetVisible(False, "39 3/8""")
                    End If
                ElseIf TopFlushBolts.Answers("6""") IsNot Nothing Then
                    ' Limit 84" - Sash cant be greater than the Call size - 1" - 1/16"
                    If SashMaterial <> "Fiberglass" Then

                        ' On the XD path, a non-fiberglass sash hides 6" at a calculated height of
                        ' 84 or more, while fiberglass hides it from 82 15/16 (82.9375). A height
                        ' of 83 therefore hides it for fiberglass but not for wood.
                        If calculatedHeight >= 84 Then
                            TopFlushBolts.Answers.Item("6""").Visible = False
                        End If
                    ElseIf SashMaterial = "Fiberglass" AndAlso calculatedHeight >= 82 + 15 / 16 Then
                        TopFlushBolts.Answers.Item("6""").Visible = False
                    End If
                End If

            End If

            'We have experienced that when the door hardware is adjustable pile or pile in kerf, the center closure is self mated and that doesn't work with three position lock.
            If (IsVistaLuxe And IsExteriorDoor) Or (IsCommercialDoor And (CenterClosure = "Adjustable Pile" Or CenterClosure = "Pile in Kerf")) Then
                ' This runs after the table and size filtering and replaces their result, leaving
                ' "None" as the only visible answer.
                TopFlushBolts.HideAllAnswers()
                TopFlushBolts.Answers.SetVisible(True, "None")
            End If

        End If


        ' Validation runs even when the question stayed hidden, and it receives the window, unlike
        ' the beveled edge and sill cover filters.
        Me.ValidateCurrentQuestion(TopFlushBolts, SourceWindow)

    End Sub

    ''' <summary>
    ''' Filters Product Hardware - Window or Door - Flush Bolt Type - Bottom
    ''' </summary>
    ''' <param name="SourceWindow">Window to be validated</param>
    ''' <param name="BottomFlushBolts">PK Question</param>
    Private Sub Filter_BottomFlushBolts(ByVal SourceWindow As AWindow, _
                               ByRef BottomFlushBolts As Question)

        ' Returns before any lookups when the window has no bottom flush bolt question.
        If BottomFlushBolts Is Nothing Then Return

        Dim IsFoldingDoorOrWindow As Boolean
        Dim IsMultiSlide As Boolean
        Dim IsSlidingDoor As Boolean
        Dim IsCommercialDoor As Boolean
        Dim IsExteriorDoor As Boolean
        Dim IsFrenchHinged As Boolean
        Dim IsVistaLuxe As Boolean
        Dim FDFilterandum As String = ""
        Dim UnitType As String
        Dim SubUnitType As String
        Dim DoorLock As String
        Dim Astragal As String
        Dim StileLocks As String
        Dim CenterClosure As String
        Dim SubUnitHingedCode As String
        Dim Operation As String
        Dim Hinging As String
        Dim LegalAnswer As String = ""
        Dim Temp As Answer

        UnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        SubUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
        Operation = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
        DoorLock = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True, "")
        Astragal = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Astragal", True, "")
        StileLocks = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks", True, "")
        CenterClosure = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Center Closure Seal", True, "")
        Hinging = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")


        IsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(SourceWindow)
        IsMultiSlide = CC_IsMultiSlide(SourceWindow)
        IsSlidingDoor = CC_IsSlidingDoor(SourceWindow)
        IsCommercialDoor = CC_IsCommercialDoor(SourceWindow)
        IsExteriorDoor = CC_IsExteriorDoor(SourceWindow)
        IsFrenchHinged = CC_IsFrenchHinged(SourceWindow)
        IsVistaLuxe = CC_IsVistaLuxe(SourceWindow)


        ' This classification mirrors the top filter line for line. Changing one without the other
        ' would let the top and bottom answer sets come from different FD/XD classes.
        SubUnitHingedCode = PK_LookupAttribute(SourceWindow, "287", Hinging, SubUnitType, Operation)


        ' Same gate as the top filter: French-hinged or folding units, excluding multi-slide and
        ' sliding.
        If (IsFrenchHinged Or IsFoldingDoorOrWindow) And Not (IsMultiSlide Or IsSlidingDoor) Then

            If IsFoldingDoorOrWindow Then

                If StileLocks.Contains("Flush Bolts") And (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only") Then
                    FDFilterandum = "FD"
                End If

            Else
                ' The same Or/And precedence applies: Sash Only qualifies here only with
                ' SubUnitType "All", and other sash-only units go to the ElseIf.
                If UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only" And SubUnitType = "All" Then
                    If (((DoorLock = "No Lock - No Prep" Or DoorLock = "No Lock - Display Bore Options") And (Not Astragal.Contains("No Astragal"))) Or DoorLock = "Single Point Lock" _
                   Or DoorLock = "Single Point Lock w/ Dummy Set" Or DoorLock = "Single Point Prep" Or DoorLock = "No Lock - Custom Prep" Or IsCommercialDoor) Then
                        FDFilterandum = "XD"
                    End If
                ElseIf UnitType = "Sash Only" Then
                    If (SubUnitHingedCode = "Inactive" And Not Astragal.Contains("No Astragal") And (DoorLock = "Single Point Prep Apply Guts" Or DoorLock = "No Lock - No Prep" Or DoorLock = "No Lock - Display Bore Options")) Or IsCommercialDoor Then
                        FDFilterandum = "XD"
                    End If
                ElseIf UnitType = "Astragal Only" Then
                    If IsFrenchHinged And (DoorLock = "Single Point Prep" Or DoorLock = "No Lock - Display Bore Options" Or DoorLock = "No Lock - No Prep") Then
                        FDFilterandum = "XD"
                    End If
                End If
            End If

        End If

        ' Not has lower precedence than = in VB, so this reads Not (FDFilterandum = ""). The null
        ' test repeats the early return and always passes here.
        If Not FDFilterandum = "" And Not BottomFlushBolts Is Nothing Then

            BottomFlushBolts.Visible = True

            ' B - Hide all Answers
            BottomFlushBolts.HideAllAnswers()

            ' B - Filter Legal Answers
            For Each Temp In BottomFlushBolts.Answers
                ' The lookup uses the "Bottom" key in table "369". Unlike the top filter, no
                ' height or color pruning follows.
                LegalAnswer = PK_LookupAttribute(SourceWindow, "369", FDFilterandum, Temp.BackendName, "Bottom")
                If LegalAnswer = "True" Then
                    Temp.Visible = True
                End If
            Next Temp

            ' Uses the same override as the top question, so both end up showing only "None" under
            ' the same conditions.
            If (IsVistaLuxe And IsExteriorDoor) Or (IsCommercialDoor And (CenterClosure = "Adjustable Pile" Or CenterClosure = "Pile in Kerf")) Then
                BottomFlushBolts.HideAllAnswers()
                BottomFlushBolts.Answers.SetVisible(True, "None")
            End If

        End If

        ' Validation runs with the window on every call that passed the null check.
        Me.ValidateCurrentQuestion(BottomFlushBolts, SourceWindow)

    End Sub

#End Region


#End Region

End Class
