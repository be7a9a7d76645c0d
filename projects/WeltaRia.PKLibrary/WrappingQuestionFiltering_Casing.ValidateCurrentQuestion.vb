' Validates a question and, for a mull group, picks a dynamic default answer for it. Every
' non-null question first goes through shared answer validation and standard filtering. A default
' is chosen only when both a source wrapping and a mull group are passed and the group holds
' windows. The question's backend name selects a case that scans the group's windows (WIDs) or
' mulls, or copies another answer from the source wrapping's Casing-Jambs-Trim section.
' DynamicDefaulting_IsAnsweredByValid and DynamicDefaulting_IsDynamicDefaultingAllowed gate the
' work, always checked against the group's first window, and the chosen string goes to
' DynamicDefaulting_SetDynamicDefault.
Imports WeltaRia.AWindowFunctions
#Region ":: Imports "
#End Region

Partial Public Class WrappingQuestionFiltering_Casing
    Inherits VSAPKLibrary

#Region " :: API's "
#End Region

#Region " :: Member Declarations "
#End Region

#Region " :: Events "
#End Region

#Region " :: Functions "
#Region " :: Validate "

    ''' <summary>
    ''' A Nothing question makes the call a no-op. Without SourceWrap or oSMG only the shared
    ''' validation and filtering run, so callers that want defaulting must pass both; oQ is not
    ''' reassigned here even though it is passed ByRef.
    ''' </summary>
    Private Sub ValidateCurrentQuestion(ByRef oQ As Question, _
                                   Optional ByVal SourceWrap As WeltaRia.AVSAWrapping = Nothing, _
                                   Optional ByVal oSMG As SubMullGroup = Nothing)
        'Get the answer associated with this question.

        If Not oQ Is Nothing Then
            Dim oAC As Answer = oQ.CurrentAnswer
            ' Shared validation and standard filtering run on every call with a question, before
            ' and independent of the defaulting block, so the answer list and visibility read
            ' later come after these two steps. The second argument is
            ' SharedLibrary.IsNomenclatureBrand evaluated for this instance.
            SharedLibrary.QnAHelpers.ValidateCurrentAnswerShared(oQ, _
                SharedLibrary.IsNomenclatureBrand(Me))
            SharedLibrary.QnAHelpers.ApplyStandardFiltering(oQ)

            ' =================================================================================================
            ' =================================================================================================
            ' DYNAMIC DEFAULTING    
            ' =================================================================================================
            ' =================================================================================================
            If Not SourceWrap Is Nothing Then
                If Not oSMG Is Nothing Then
                    ' Each case below may or may not assign this; the value as it stands after the
                    ' Select is what gets passed to DynamicDefaulting_SetDynamicDefault.
                    Dim defaultValue As String = ""
                    'Move up to win level since we do not want to run 
                    'dynamic defaulting when there are no child windows.
                    If oSMG.WIDs.Count > 0 Then
                        ' The group's first window stands for the whole group in every gate check;
                        ' reading Item(0) relies on the Count > 0 test just above. If this check
                        ' fails, nothing is set at all, not even the initial value.
                        If DynamicDefaulting_IsAnsweredByValid(oQ, oSMG.WIDs.Item(0)) Then
                            ' Only one case runs per call, chosen by exact match on the backend
                            ' name; any name not listed leaves defaultValue at its initial value,
                            ' which is still passed on below.
                            Select Case oQ.BackendName
                                Case "Exterior Casing/Accessories"
                                    ' Each window sets at most one series flag, because the ElseIf
                                    ' chain stops at the first series literal its name contains;
                                    ' the clad flag is tracked separately from every window's Unit
                                    ' / Clad Profile answer.
                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0)) Then
                                        Dim bHeritageMullExists As Boolean
                                        Dim bClassicMullExists As Boolean
                                        Dim bUltraMullExists As Boolean
                                        Dim bLatitudeMullExists As Boolean
                                        Dim bWindquestMullExists As Boolean
                                        Dim bTeutonicMullExists As Boolean
                                        Dim bForgentMullExists As Boolean
                                        Dim bAdvantageMullExists As Boolean
                                        Dim bCladMullExists As Boolean


                                        Dim sCladProfile As String
                                        ' Example: a one-window group whose series matches the
                                        ' first literal in the chain and whose Clad Profile is
                                        ' "No" gives "Standard Brickmould"; with Clad Profile
                                        ' "Yes" the first branch fails, and since that window set
                                        ' no other series flag, no value is assigned.
                                        For Each oWin As Window In oSMG.WIDs

                                            If oWin.SeriesName.ToString.Contains("Heritage") Then
                                                bHeritageMullExists = True
                                            ElseIf oWin.SeriesName.ToString.Contains("Classic") Then
                                                bClassicMullExists = True
                                            ElseIf oWin.SeriesName.ToString.Contains("Ultra") Then
                                                bUltraMullExists = True
                                            ElseIf oWin.SeriesName.ToString.Contains("Latitude") Then
                                                bLatitudeMullExists = True
                                            ElseIf oWin.SeriesName.ToString.Contains("Windquest") Then
                                                bWindquestMullExists = True
                                            ElseIf oWin.SeriesName.ToString.Contains("Teutonic") Then
                                                bTeutonicMullExists = True
                                            ElseIf oWin.SeriesName.ToString.Contains("Forgent") Then
                                                bForgentMullExists = True
                                            ElseIf oWin.SeriesName.ToString.Contains("Advantage") Then
                                                bAdvantageMullExists = True
                                            End If
                                            ' Clad Profile is read per window, so a single clad
                                            ' window anywhere in the group sets the flag and
                                            ' blocks the brickmould default for the whole group.
                                            sCladProfile = GetQuestionCurrentBackEndValue(oWin, "Unit", "Clad Profile")
                                            If sCladProfile = "Yes" Then bCladMullExists = True

                                        Next

                                        ' Precedence here: the series-plus-no-clad rule is tried
                                        ' before the "No Casing" rule, so a group that sets both
                                        ' kinds of series flag without clad gets brickmould.
                                        If bHeritageMullExists = True And bCladMullExists = False Then

                                            defaultValue = "Standard Brickmould"

                                        ElseIf bUltraMullExists Or bLatitudeMullExists Or bWindquestMullExists Or bTeutonicMullExists Or bForgentMullExists = True Then

                                            defaultValue = "No Casing"

                                        End If
                                    End If


                                ' All three jamb depth questions take the same value, the source
                                ' wrapping's current "Jamb Default" answer, read with an extra
                                ' False argument to GetQuestionCurrentBackEndValue.
                                Case "Jamb Depth", "Jamb Depth 2", "Jamb Depth 3"

                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0)) Then

                                        Dim CurrentJambDefault As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Default", False)
                                        defaultValue = CurrentJambDefault

                                    End If


                                Case "Jambs Applied"
                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0)) Then
                                        Dim LatitudeMullExists As Boolean
                                        Dim WindquestMullExists As Boolean
                                        Dim ForgentMullExists As Boolean
                                        ' Both section answers are read from the source wrapping
                                        ' once, before the window scan, and are used only when the
                                        ' third series flag is set.
                                        Dim sStops As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Casing Stops")
                                        Dim sStool As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Stool Prep")

                                        ' The first two series flags use Contains, while the third
                                        ' needs the series name to equal its literal exactly; a
                                        ' name that only contains it does not count.
                                        For Each oWin As Window In oSMG.WIDs

                                            If oWin.SeriesName.ToString.Contains("Latitude") Then
                                                LatitudeMullExists = True
                                            ElseIf oWin.SeriesName.ToString.Contains("Windquest") Then
                                                WindquestMullExists = True
                                            ElseIf oWin.SeriesName = "Forgent Series" Then
                                                ForgentMullExists = True
                                            End If

                                        Next

                                        ' Order of rules: either of the first two series flags
                                        ' forces "No" no matter what the stops or stool answers
                                        ' say. With only the third flag, stops "Yes, Applied"
                                        ' gives "Yes" before stool "Yes" is checked; with neither
                                        ' answer matching, no value is set.
                                        If LatitudeMullExists Or WindquestMullExists Then
                                            defaultValue = "No"
                                        ElseIf ForgentMullExists And sStops = "Yes, Applied" Then
                                            defaultValue = "Yes"
                                        ElseIf ForgentMullExists And sStool = "Yes" Then
                                            defaultValue = "No"
                                        End If

                                    End If

                                ' Unlike most cases, the window scan runs before any gate check;
                                ' the gate is then tried with different third arguments in order,
                                ' and the first that passes picks the branch.
                                Case "Installation Clips"
                                    Dim VinylMullExists As Boolean
                                    Dim CornerMullExists As Boolean
                                    Dim FourFiveHundredMullExists As Boolean
                                    Dim FSCDoorMullExists As Boolean
                                    Dim FSCDoorTransMullExists As Boolean
                                    Dim sInstallMethod As String

                                    For Each oWin As Window In oSMG.WIDs

                                        If CC_IsVinyl(oSMG.WIDs.Item(0)) Then
                                            VinylMullExists = True
                                        End If

                                        If CC_IsCornerSection(oSMG.WIDs.Item(0)) Then
                                            CornerMullExists = True
                                        End If
                                        If CC_Is4500(oSMG.WIDs.Item(0)) Then
                                            FourFiveHundredMullExists = True
                                        End If
                                        If CC_IsFSCSlidingDoor(oWin) Then
                                            FSCDoorMullExists = True
                                        End If
                                        If CC_IsFSCSlidingDoorTransom(oWin) Then
                                            FSCDoorTransMullExists = True
                                        End If
                                    Next

                                    ' The numeric third argument is handed straight to
                                    ' DynamicDefaulting_IsDynamicDefaultingAllowed; whichever of
                                    ' the three calls passes first decides the rule set, and if
                                    ' none passes no value is assigned.
                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0), 1028) Then
                                        defaultValue = "None"
                                    ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0), 125) Then
                                        ' The install method is read from the source wrapping only
                                        ' in this branch, and only matters for the first rule.
                                        sInstallMethod = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Installation Method")

                                        ' Example: with the CC_Is4500 flag set, install method
                                        ' "Installation Clip" and no FSC sliding door or transom,
                                        ' the result is 5 7/8" clips even if the vinyl or corner
                                        ' flags are also set, because this rule is tested first.
                                        If FourFiveHundredMullExists And sInstallMethod = "Installation Clip" And Not FSCDoorMullExists And Not FSCDoorTransMullExists Then
                                            defaultValue = "5 7/8"" Clips"

                                        ElseIf VinylMullExists Or CornerMullExists Then

                                            defaultValue = "None"

                                        Else
                                            ' An answer counts as usable only when it exists on
                                            ' the question, is visible and does not carry the
                                            ' restricted-selection tooltip text; a Nothing tooltip
                                            ' also counts as usable.
                                            If Not oQ.Answers("6 5/16"" Clips") Is Nothing Then
                                                If oQ.Answers("6 5/16"" Clips").Visible Then
                                                    If oQ.Answers("6 5/16"" Clips").InfoLinkToolTipMessage Is Nothing OrElse _
                                                        oQ.Answers("6 5/16"" Clips").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                        defaultValue = "6 5/16"" Clips"
                                                        ' Jumping to exitsec skips the 10 1/16" check, so
                                                        ' the 6 5/16" clips win whenever both are usable; if
                                                        ' neither is usable, no value is assigned.
                                                        GoTo exitsec
                                                    End If
                                                End If
                                            End If
                                            If Not oQ.Answers("10 1/16"" Clips") Is Nothing Then
                                                If oQ.Answers("10 1/16"" Clips").Visible Then
                                                    If oQ.Answers("10 1/16"" Clips").InfoLinkToolTipMessage Is Nothing OrElse _
                                                        oQ.Answers("10 1/16"" Clips").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                        defaultValue = "10 1/16"" Clips"
                                                    End If
                                                End If
                                            End If
exitsec:
                                        End If

                                    ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0), 116) Then
                                        ' Same usability test as above, with a three-step
                                        ' preference: 6 5/16" clips, then 10 1/16" clips, then
                                        ' "Yes, Sent Loose"; each GoTo exitsec2 stops at the first
                                        ' usable answer.
                                        If Not oQ.Answers("6 5/16"" Clips") Is Nothing Then
                                            If oQ.Answers("6 5/16"" Clips").Visible Then
                                                If oQ.Answers("6 5/16"" Clips").InfoLinkToolTipMessage Is Nothing OrElse _
                                                    oQ.Answers("6 5/16"" Clips").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                    defaultValue = "6 5/16"" Clips"
                                                    GoTo exitsec2
                                                End If
                                            End If
                                        End If
                                        If Not oQ.Answers("10 1/16"" Clips") Is Nothing Then
                                            If oQ.Answers("10 1/16"" Clips").Visible Then
                                                If oQ.Answers("10 1/16"" Clips").InfoLinkToolTipMessage Is Nothing OrElse _
                                                    oQ.Answers("10 1/16"" Clips").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                    defaultValue = "10 1/16"" Clips"
                                                    GoTo exitsec2
                                                End If
                                            End If
                                        End If
                                        ' Reached only when neither clip answer is usable; if this
                                        ' answer is also missing, hidden or restricted, no value
                                        ' is assigned.
                                        If Not oQ.Answers("Yes, Sent Loose") Is Nothing Then
                                            If oQ.Answers("Yes, Sent Loose").Visible Then
                                                If oQ.Answers("Yes, Sent Loose").InfoLinkToolTipMessage Is Nothing OrElse _
                                                    oQ.Answers("Yes, Sent Loose").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                    defaultValue = "Yes, Sent Loose"
                                                End If
                                            End If
                                        End If
exitsec2:
                                    End If


                                Case "Sill Nosing Locator"
                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0)) Then
                                        defaultValue = "Yes"
                                    End If
                                ' Flags are gathered before the gate; the model check uses
                                ' Contains, so any Unit / Model answer with "Replacement" anywhere
                                ' in it sets the replacement flag.
                                Case "Prep for Installation"
                                    Dim VinylMullExists As Boolean
                                    Dim ReplacementMullExists As Boolean
                                    Dim ForgentMullExists As Boolean
                                    Dim FourFiveHundredMullExists As Boolean
                                    Dim FSCDoorMullExists As Boolean
                                    Dim FSCDoorTransMullExists As Boolean
                                    Dim sModel As String

                                    For Each oWin As Window In oSMG.WIDs

                                        If CC_IsVinyl(oWin) Then
                                            VinylMullExists = True
                                        End If
                                        If CC_IsForgent(oWin) Then
                                            ForgentMullExists = True
                                        End If
                                        If CC_Is4500(oSMG.WIDs.Item(0)) Then
                                            FourFiveHundredMullExists = True
                                        End If
                                        If CC_IsFSCSlidingDoor(oWin) Then
                                            FSCDoorMullExists = True
                                        End If
                                        If CC_IsFSCSlidingDoorTransom(oWin) Then
                                            FSCDoorTransMullExists = True
                                        End If
                                        sModel = GetQuestionCurrentBackEndValue(oWin, "Unit", "Model")
                                        If sModel.Contains("Replacement") Then ReplacementMullExists = True

                                    Next


                                    ' In both branches a group with no vinyl flag gets no value.
                                    ' This branch lets the Forgent flag or either FSC sliding door
                                    ' flag force "No (with Integral Fin)"; the next branch lets
                                    ' only the Forgent flag do so.
                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0), 1026) Then
                                        If VinylMullExists Then
                                            If ForgentMullExists Or FSCDoorMullExists Or FSCDoorTransMullExists Then
                                                ' Precedence: the integral-fin answer beats the
                                                ' replacement and CC_Is4500 flags, so a vinyl group
                                                ' holding both a replacement model and an FSC door
                                                ' gets "No (with Integral Fin)".
                                                defaultValue = "No (with Integral Fin)"
                                            ElseIf ReplacementMullExists Or FourFiveHundredMullExists Then
                                                defaultValue = "Yes"
                                            Else
                                                defaultValue = "No"
                                            End If
                                        End If
                                    ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0), 1015) Then
                                        If VinylMullExists Then
                                            If ForgentMullExists Then
                                                defaultValue = "No (with Integral Fin)"
                                            ElseIf ReplacementMullExists Or FourFiveHundredMullExists Then
                                                defaultValue = "Yes"
                                            Else
                                                defaultValue = "No"
                                            End If
                                        End If
                                    End If

                                ' The vinyl scan runs first and the model scan only when some
                                ' window is vinyl; a group with no vinyl window gets no value at
                                ' all.
                                Case "Replacement Prep"
                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0), 141) Then
                                        Dim VinylMullExists As Boolean
                                        Dim ReplacementFrameExists As Boolean
                                        Dim ReplacementFrame3Exists As Boolean
                                        Dim WindquestMullExists As Boolean
                                        Dim SlidingDoorMullExists As Boolean
                                        Dim SlidingDoorTransomMullExists As Boolean
                                        Dim sModel As String

                                        For Each oWin As Window In oSMG.WIDs

                                            If CC_IsVinyl(oWin) Then
                                                VinylMullExists = True
                                            End If

                                        Next
                                        If VinylMullExists Then
                                            ' Starts True and is cleared by any window whose model
                                            ' does not contain "3 1/4" or that is neither
                                            ' CC_IsDoubleHungStudio nor CC_IsDoubleHungTransom, so
                                            ' it stays True only when every window meets both
                                            ' tests.
                                            Dim localReplacement3Value As Object
                                            localReplacement3Value = True


                                            For Each oWin As Window In oSMG.WIDs
                                                sModel = GetQuestionCurrentBackEndValue(oWin, "Unit", "Model")
                                                If sModel.Contains("Replacement") Then ReplacementFrameExists = True
                                                ' The exact-match flag needs the full 3 1/4" frame
                                                ' model text, while the flag above accepts any model
                                                ' containing "Replacement".
                                                If sModel = "Replacement : 3 1/4"" Frame" Then ReplacementFrame3Exists = True

                                                If Not (sModel.Contains("3 1/4") And _
                                                       (CC_IsDoubleHungStudio(oWin) Or CC_IsDoubleHungTransom(oWin))) Then
                                                    localReplacement3Value = False
                                                End If

                                                If oWin.SeriesName = "Windquest Series" Then WindquestMullExists = True
                                                If CC_IsSlidingDoor(oWin) Then SlidingDoorMullExists = True
                                                If CC_IsSlidingDoorTransom(oWin) Then SlidingDoorTransomMullExists = True

                                            Next
                                            If ReplacementFrameExists Then
                                                ' With the Windquest flag set, the first answer that
                                                ' exists and is visible wins, in this order; if
                                                ' neither does, no value is assigned.
                                                If WindquestMullExists Then
                                                    If Not oQ.Answers("Remove Fin and Drill with Frame Expander") Is Nothing AndAlso _
                                                        oQ.Answers("Remove Fin and Drill with Frame Expander").Visible Then
                                                        defaultValue = "Remove Fin and Drill with Frame Expander"
                                                    ElseIf Not oQ.Answers("Remove Fin Only") Is Nothing AndAlso _
                                                        oQ.Answers("Remove Fin Only").Visible Then
                                                        defaultValue = "Remove Fin Only"
                                                    End If
                                                Else

                                                    ' Example: two windows, one "Replacement : 3 1/4""
                                                    ' Frame" double-hung studio and one window that
                                                    ' fails the double-hung tests; the exact-frame flag
                                                    ' is True and the all-windows flag is False, giving
                                                    ' "Drill with Frame Expander".
                                                    If ReplacementFrame3Exists And localReplacement3Value = False Then
                                                        defaultValue = "Drill with Frame Expander"
                                                    ElseIf SlidingDoorMullExists Or SlidingDoorTransomMullExists Then
                                                        defaultValue = "Remove Fin and Drill"
                                                    Else
                                                        defaultValue = "Remove Fin and Drill with Frame Expander"
                                                    End If
                                                End If
                                            Else


                                                ' A vinyl group with no replacement model gets the
                                                ' drill-only answer.
                                                defaultValue = "Drill for Installation Only"

                                            End If
                                        End If

                                    End If

                                ' The scan runs before the gate; the first branch (third argument
                                ' 1026) lets the FSC door flags win over the others, and the
                                ' second (third argument 0) skips the CC_Is4500 rule when a door
                                ' flag is set.
                                Case "Installation Prep"

                                    Dim sModel As String
                                    Dim ReplacementMullExists As Boolean
                                    Dim FourFiveHundredMullExists As Boolean
                                    Dim FSCDoorMullExists As Boolean
                                    Dim FSCDoorTransMullExists As Boolean

                                    For Each oWin As Window In oSMG.WIDs

                                        sModel = GetQuestionCurrentBackEndValue(oWin, "Unit", "Model")
                                        If sModel.Contains("Replacement") Then ReplacementMullExists = True
                                        If CC_Is4500(oWin) Then
                                            FourFiveHundredMullExists = True
                                        End If
                                        If CC_IsFSCSlidingDoor(oWin) Then
                                            FSCDoorMullExists = True
                                        End If
                                        If CC_IsFSCSlidingDoorTransom(oWin) Then
                                            FSCDoorTransMullExists = True
                                        End If
                                    Next
                                    ' Precedence in this branch: FSC door flags, then the
                                    ' CC_Is4500 flag, then the replacement flag; a group with none
                                    ' of them gets no value.
                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0), 1026) Then
                                        If FSCDoorMullExists Or FSCDoorTransMullExists Then
                                            defaultValue = "Drill for Installation Only"
                                        ElseIf FourFiveHundredMullExists Then
                                            defaultValue = "Remove Fin and Drill"
                                        ElseIf ReplacementMullExists Then
                                            defaultValue = "Remove Fin and Drill with Sill Frame Expander"
                                        End If
                                    ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0), 0) Then
                                        ' In this branch a group with the CC_Is4500 flag and a
                                        ' door flag does not get the CC_Is4500 answer; it falls
                                        ' through to the replacement check, and gets no value if
                                        ' that fails too.
                                        If FourFiveHundredMullExists And Not FSCDoorMullExists And Not FSCDoorTransMullExists Then
                                            defaultValue = "Remove Fin and Drill"
                                        ElseIf ReplacementMullExists Then
                                            defaultValue = "Remove Fin and Drill with Sill Frame Expander"
                                        End If

                                    End If

                                ' The right side mirrors the left: the source wrapping's left-side
                                ' width answer is read before the gate and copied once defaulting
                                ' is allowed.
                                Case "Flat Casing Width for Right Side"
                                    Dim sFlatCasingWidthLeftSide As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Flat Casing Width for Left Side")

                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0)) Then
                                        ' Nothing earlier in this case assigns defaultValue, so
                                        ' this blank test passes whenever the gate does.
                                        If defaultValue = "" Then
                                            defaultValue = sFlatCasingWidthLeftSide
                                        End If
                                    End If


                                ' Same mirroring as the width case, for thickness: the right-side
                                ' default is the left side's current answer on the source
                                ' wrapping.
                                Case "Flat Casing Thickness for Right Side"
                                    Dim sFlatCasingThicknessLeftSide As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Flat Casing Thickness for Left Side")

                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0)) Then
                                        If defaultValue = "" Then
                                            defaultValue = sFlatCasingThicknessLeftSide
                                        End If
                                    End If

                                ' The sill default is copied from the head's flat casing width on
                                ' the same source wrapping.
                                Case "Flat Casing Width for Sill"
                                    Dim sFlatCasingMbrHeader As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Flat Casing Width for Head")
                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0)) Then
                                        If defaultValue = "" Then
                                            defaultValue = sFlatCasingMbrHeader
                                        End If
                                    End If

                                ' Same rule for thickness: the sill takes the head's current flat
                                ' casing thickness.
                                Case "Flat Casing Thickness for Sill"
                                    Dim sFlatCasingThicknessMbrHeader As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Flat Casing Thickness for Head")
                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0)) Then
                                        If defaultValue = "" Then
                                            defaultValue = sFlatCasingThicknessMbrHeader
                                        End If
                                    End If

                                Case "Sill Nosing"

                                    ' Set only when a window's series name equals the literal
                                    ' exactly; a name that merely contains it does not count.
                                    Dim ThreeFiveUltraMullExists As Boolean

                                    For Each oWin As Window In oSMG.WIDs
                                        If oWin.SeriesName = "Ultra Series" Then
                                            ThreeFiveUltraMullExists = True
                                        End If

                                    Next
                                    Dim sCasing As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
                                    Dim sWidthLeft As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Flat Casing Thickness for Left Side")
                                    Dim sWidthRight As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Flat Casing Thickness for Right Side")
                                    Dim sBackBand As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Back Band")
                                    Dim sFlatThickness As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Flat Casing Thickness")
                                    Dim sNewWidthLeft As Double = 0
                                    Dim sNewWidthRight As Double = 0
                                    Dim sNewFlatThickness As Double = 0
                                    ' Blank answers skip Frac2Num and stay at 0, which can never
                                    ' exceed the 1.0625 limit, so a missing side never triggers
                                    ' the back-band rule.
                                    If sWidthLeft <> "" Then sNewWidthLeft = Frac2Num(sWidthLeft)
                                    If sWidthRight <> "" Then sNewWidthRight = Frac2Num(sWidthRight)
                                    If sFlatThickness <> "" Then sNewFlatThickness = Frac2Num(sFlatThickness)


                                    ' The 179 branch can fall back to "Use Q&A Default Values";
                                    ' the 0 branch only sets the no-nosing answer and otherwise
                                    ' leaves the value unassigned.
                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0), 179) Then
                                        If ThreeFiveUltraMullExists And sCasing = "No Casing" Then
                                            defaultValue = "No Sill Nosing"
                                        ElseIf sWidthLeft = "2""" Or sWidthRight = "2""" Or sFlatThickness = "2""" Or _
                                            (sBackBand = "Yes" And (sNewWidthLeft > 1.0625 Or sNewWidthRight > 1.0625 Or sNewFlatThickness > 1.0625)) Then
                                            defaultValue = "Custom Sill Nosing"
                                        Else
                                            defaultValue = "Use Q&A Default Values"
                                        End If
                                    ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0), 0) Then
                                        If ThreeFiveUltraMullExists And sCasing = "No Casing" Then
                                            defaultValue = "No Sill Nosing"
                                        End If
                                    End If

                                Case "Crating"
                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0)) Then
                                        defaultValue = "No"
                                    End If

                                ' The gate is checked first; when the CC_IsVistaLuxe test passes,
                                ' the value tells the setter to use the Q&A defaults, and
                                ' otherwise no value is assigned.
                                Case "Window to Window Interior Mull Casing"


                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0)) Then
                                        Dim IsVistaLuxe As Boolean

                                        For Each oWin As Window In oSMG.WIDs
                                            'Is the mull Vista Lux
                                            If CC_IsVistaLuxe(oSMG.WIDs.Item(0)) Then IsVistaLuxe = True
                                        Next
                                        If IsVistaLuxe Then
                                            defaultValue = "Use Q&A Default Values"

                                        End If

                                    End If

                                ' Any mull whose selected option's backend name contains "Steel"
                                ' gives "Yes"; mulls with no selected option are skipped, and with
                                ' no match no value is assigned.
                                Case "Increase Rough Opening Over Standard"
                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0), 315) Then
                                        For Each oMull As Mull In oSMG.Mulls
                                            If oMull.SelectedMullOption IsNot Nothing Then
                                                If oMull.SelectedMullOption.BackendName.ToString.Contains("Steel") Then
                                                    defaultValue = "Yes"
                                                End If
                                            End If
                                        Next
                                    End If
                                Case "Door Sill"
                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0), 320) Then
                                        Dim VivanteMullExists As Boolean
                                        ' Only the group's first window is tested, so the result
                                        ' depends on window order within the group.
                                        VivanteMullExists = CC_IsVivante(oSMG.WIDs.Item(0))
                                        If VivanteMullExists Then
                                            defaultValue = "Bronze"
                                        Else
                                            defaultValue = "Use Q&A Default Values"
                                        End If
                                    End If
                                ' Once the gate passes, a value is always assigned, since the
                                ' If/ElseIf on the Boolean covers both outcomes.
                                Case "Door Sill Color"
                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0)) Then
                                        Dim Is4500Mull As Boolean

                                        Dim IsBronzeMull As Boolean
                                        Is4500Mull = CC_Is4500(oSMG.WIDs.Item(0))
                                        IsBronzeMull = False
                                        'Is this mull a Bronze 4500 or does it have a Bronze ext film
                                        For Each oWin As Window In oSMG.WIDs

                                            Dim BaseColor As String = GetQuestionCurrentBackEndValue(oWin, "Species-Finish-Color", "Base Color")
                                            Dim EffFilmSFClr As String = GetQuestionCurrentBackEndValue(oWin, "Species-Finish-Color", "Exterior Film Frame Color")
                                            If BaseColor = "Sahara" Or EffFilmSFClr = "Bronze" Or EffFilmSFClr = "Midnight" Then
                                                IsBronzeMull = True
                                            ElseIf BaseColor = "Cloud" Then
                                                IsBronzeMull = False
                                            End If
                                        Next

                                        If IsBronzeMull Then
                                            defaultValue = "Champagne"
                                        ElseIf Not IsBronzeMull Then
                                            defaultValue = "Brushed Aluminum"
                                        End If
                                    End If
                                Case "Floor Sill on Bottommost Window(s)"
                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0)) Then
                                        defaultValue = "No Floor Sill"
                                    End If

                                Case "Casing Stops"
                                    ' Both branches look for a window with the checked model
                                    ' literal whose parent wrapping's Installation Prep contains
                                    ' "Remove Fin". The 1008 branch then picks per mull type,
                                    ' while the fallback gate always gives "Yes, Applied".
                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0), 1008) Then
                                        Dim GlastraUnit As Boolean
                                        Dim ParentSashType As String
                                        For Each wn As Window In oSMG.WIDs

                                            Dim sModel = GetQuestionCurrentBackEndValue(wn, "Unit", "Model")
                                            ' The Installation Prep answer comes from each
                                            ' window's own parent wrapping, not from SourceWrap.
                                            ParentSashType = GetQuestionCurrentBackEndValue(wn.ParentWrapping, "Casing-Jambs-Trim", "Installation Prep")

                                            If sModel = "Glastra/Wood" And ParentSashType.Contains("Remove Fin") Then
                                                GlastraUnit = True
                                            End If
                                        Next
                                        If GlastraUnit Then

                                            ' Each mull overwrites the value, so the last mull in
                                            ' the collection decides: MullType 2 gives "Yes,
                                            ' Shipped Loose", anything else "Yes, Applied". A
                                            ' group with no mulls keeps the value unassigned.
                                            For Each oMull As Mull In oSMG.Mulls
                                                If oMull.MullType = 2 Then
                                                    defaultValue = "Yes, Shipped Loose"
                                                Else
                                                    defaultValue = "Yes, Applied"
                                                End If
                                            Next
                                        Else
                                            defaultValue = "Use Q&A Default Values"
                                        End If
                                    ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0)) Then
                                        Dim GlastraUnit As Boolean
                                        Dim ParentSashType As String
                                        For Each wn As Window In oSMG.WIDs

                                            Dim sModel = GetQuestionCurrentBackEndValue(wn, "Unit", "Model")
                                            ParentSashType = GetQuestionCurrentBackEndValue(wn.ParentWrapping, "Casing-Jambs-Trim", "Installation Prep")

                                            If sModel = "Glastra/Wood" And ParentSashType.Contains("Remove Fin") Then
                                                GlastraUnit = True
                                            End If
                                        Next
                                        If GlastraUnit Then
                                            defaultValue = "Yes, Applied"
                                        Else
                                            defaultValue = "Use Q&A Default Values"
                                        End If
                                    End If

                                Case "Nailing Fin"
                                    ' Only the 1015 gate and the first window's CC_IsVistaLuxeAL
                                    ' result are checked; otherwise no value is assigned.
                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0), 1015) Then
                                        If CC_IsVistaLuxeAL(oSMG.WIDs.Item(0)) Then
                                            defaultValue = "No"
                                        End If
                                    End If
                                Case "Frame Groove Filler"
                                    Dim IsExterior, ExtType As String
                                    Dim ForgentMullExists As Boolean
                                    IsExterior = ""
                                    ExtType = ""
                                    'Get Prep for Installation
                                    ForgentMullExists = CC_IsForgent1_0(oSMG.WIDs.Item(0))
                                    ' Both answers are overwritten on each pass, so after the loop
                                    ' they hold the values from the last window's parent wrapping.
                                    For Each oWin As Window In oSMG.WIDs
                                        'Find the Exterior question

                                        IsExterior = GetQuestionCurrentBackEndValue(oWin.ParentWrapping, "Casing-Jambs-Trim", "Prep for Installation")
                                        ExtType = GetQuestionCurrentBackEndValue(oWin.ParentWrapping, "Casing-Jambs-Trim", "Installation Prep")

                                    Next

                                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, oSMG.WIDs.Item(0)) Then
                                        ' Example: prep "Yes" with install prep "Drill for
                                        ' Installation Only", or prep "No (with Integral Fin)",
                                        ' gives "Flush" unless the Forgent flag is set. Prep "Yes"
                                        ' with an install prep containing "Remove Fin", or the
                                        ' Forgent flag, gives "Stepped"; anything else falls back
                                        ' to the Q&A defaults.
                                        If Not ForgentMullExists = True And ((IsExterior = "Yes" AndAlso ExtType = "Drill for Installation Only") Or IsExterior = "No (with Integral Fin)") Then
                                            defaultValue = "Flush"

                                        ElseIf (IsExterior = "Yes" AndAlso ExtType.Contains("Remove Fin")) Or ForgentMullExists = True Then
                                            defaultValue = "Stepped"
                                        Else
                                            defaultValue = "Use Q&A Default Values"

                                        End If


                                    End If


                            End Select

                            ' Called for every backend name once the answered-by check passes,
                            ' including names with no case and cases whose gate or rules assigned
                            ' nothing, so the setter may receive the initial value.
                            DynamicDefaulting_SetDynamicDefault(oQ, defaultValue)

                        End If

                    End If

                End If

            End If

        End If

    End Sub

#End Region
#End Region

End Class
