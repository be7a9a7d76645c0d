' Filters and fills the casing jamb questions for one sub-mull group. Each validator returns at
' once when its question is Nothing. Otherwise it scans the group's windows for product flags and
' reads casing answers from the wrap. It then sets the question's visibility, answers or locked
' value, and ends with ValidateCurrentQuestion. The finished jamb depth validator reads the values
' the base unit depth and jamb buildup validators leave behind, so those two must run first for
' the sum to be current.
Imports System.Collections.Generic
Imports TormeVex
Imports WeltaRia

Partial Public Class WrappingQuestionFiltering_Casing
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Picks an option key from the "Other" jamb depth, the Forgent flags, the installation prep,
    ''' the frame groove filler and the casing stops. It then shows only the answers the lookup
    ''' table enables for that key.
    ''' </summary>
    Private Sub Validate_OtherJambDepth(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef OtherJambDepth As Question)
        If OtherJambDepth Is Nothing Then Exit Sub

        Dim bIsEstrella As Boolean = False
        Dim bIsForgent2_0 As Boolean = False
        Dim sJambOptions, l_SubJambResult, l_SubJambDepth As String
        l_SubJambResult = "" : l_SubJambDepth = ""

        'A. JAMB DEPTH
        Dim strJambDepth As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth", True, "") 'TQ 1265
        Dim l_CasingStops As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Casing Stops", True, "")
        Dim l_Prep As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Prep for Installation", True, "") 'TQ 4740
        Dim l_InstallationPrep As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Installation Prep", True, "")

        Dim l_FrameGrooveFiller As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Frame Groove Filler", True, "")

        'only show the Other answer if a forgent/forgent 2.0 is selected
        For I As Int32 = 0 To oSMG.WIDs.Count - 1
            ' Both flags are sticky: one matching window anywhere in the group sets them, and
            ' nothing resets them.
            If CC_IsForgent(oSMG.WIDs.Item(I)) = True Then
                bIsEstrella = True
            End If
            If CC_IsForgent2_0(oSMG.WIDs.Item(I)) = True Then
                bIsForgent2_0 = True
            End If

            'Get unit model
            Dim l_Model As String = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(I), "Unit", "Model", True, "")
        Next

        'Add Force to Other option if Forgent is included
        If strJambDepth = "Other" And bIsEstrella = True Then
            ' The branches go from most to least specific, so their order matters. Forgent 2.0
            ' with a "Remove Fin" prep and filler "None" gives OTHER4, even though OTHER3's
            ' condition also holds.
            If bIsForgent2_0 = True And l_InstallationPrep.Contains("Remove Fin") And l_FrameGrooveFiller = "None" Then
                l_SubJambDepth = "OTHER4"
            ElseIf bIsForgent2_0 = True And l_InstallationPrep.Contains("Remove Fin") Then
                l_SubJambDepth = "OTHER3"
            ElseIf bIsForgent2_0 = True Then
                l_SubJambDepth = "OTHER2"
            ElseIf l_InstallationPrep.Contains("Remove Fin") Then
                l_SubJambDepth = "OTHER1"
            ElseIf l_CasingStops = "None" Then
                l_SubJambDepth = "OTHER"
            End If
        End If

        ' An empty key means no branch matched. The question's visibility and answers are then
        ' left as they came in, but it is still validated below.
        If l_SubJambDepth <> "" Then
            'Jamb Depth
            OtherJambDepth.Visible = True
            OtherJambDepth.HideAllAnswers()

            For Each A As ParadigmPlus.Answer In OtherJambDepth.Answers
                ' The lookup runs against the group's first window, so the group needs at least
                ' one window. An answer is shown only when the result is exactly the string
                ' "True".
                Dim sResult As String = CommonConstants.PK_LookupAttribute(oSMG.WIDs.Item(0), "325", l_SubJambDepth, A.BackendName, "-")
                If sResult = "True" Then
                    A.Visible = True
                    'TQ-2045 - Field width limit set to 6.5625
                    'Component - TQ-1997 - Temp disable the answer 6 9/16"
                    If oSMG.WIDs.Item(0).Shape = ParadigmPlus.WindowTypes.oWdwComponent Then
                        ' The test is strictly greater. A 6.5625 answer stays visible on a
                        ' component window, while a 6.625 answer is hidden even if the table
                        ' enabled it.
                        If A.FloatValue > 6.5625 Then
                            A.Visible = False
                        End If
                    End If
                End If
            Next
        End If

        ValidateCurrentQuestion(OtherJambDepth, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Works out a read-only depth only when a multi-slide unit is in the group. The depth is the
    ''' track factor times the largest track count, plus 1.4375, plus 1.375 for a one-track pocket
    ''' unit.
    ''' </summary>
    Private Sub Validate_BaseUnitDepth(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef BaseUnitDepth As Question)

        'NOTE: If this question is visible, it is LOCKED and is NOT adjustable.

        If BaseUnitDepth Is Nothing Then Exit Sub

        Dim bIsMultiSlideIncluded As Boolean = False
        Dim bIsStandardMultiSlideIncluded As Boolean = False

        Dim iMaxTrackQty As Integer = 0
        Dim sIsPocketIncluded As String
        Dim bIsPocketIncluded As Boolean = False

        Dim BaseUnitDepthFrac As String

        Dim BaseUnitDepthNum As Single
        Dim TrackFactor As Single

        Dim I As Int32

        For I = 0 To oSMG.WIDs.Count - 1

            If CC_IsMultiSlide(oSMG.WIDs.Item(I)) = True Then
                bIsMultiSlideIncluded = True
            End If

            ' This flag is set by any window with a 2 1/4" frame, not only by multi-slide windows.
            If GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(I), "Unit", "Frame Thickness", True, "") = "2 1/4""" Then
                bIsStandardMultiSlideIncluded = True
            End If

            Dim NumberTrackQty As String = ""

            NumberTrackQty = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(I), "Unit", "Total Number of Tracks", False, "")

            If NumberTrackQty <> "" Then

                ' Empty and non-numeric track counts are skipped, and the largest count across all
                ' windows wins. If none is numeric, the count stays 0 and the depth is just
                ' 1.4375.
                If IsNumeric(NumberTrackQty) Then

                    If CInt(NumberTrackQty) > iMaxTrackQty Then

                        iMaxTrackQty = CInt(NumberTrackQty)

                    End If

                End If

            End If

            sIsPocketIncluded = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(I), "Unit", "Pocket", True, "")

            ' An empty answer and "No Pocket(s)" both count as no pocket.
            If sIsPocketIncluded <> "" AndAlso sIsPocketIncluded <> "No Pocket(s)" Then

                bIsPocketIncluded = True

            End If

        Next

        If bIsMultiSlideIncluded = True Then

            Dim ThickFrameFactor As Single

            ThickFrameFactor = 2.5

            'If frame thickness is standard MultiSlide depth then bump slightly. MultiSlide depth = 2.5", else 3".

            If bIsStandardMultiSlideIncluded = True Then

                ThickFrameFactor = 3.0

            End If

            TrackFactor = ThickFrameFactor

            ' Example: a 2 1/4" frame with 3 tracks gives 3.0 * 3 + 1.4375 = 10.4375. A 2.5 factor
            ' with 2 tracks gives 6.4375.
            BaseUnitDepthNum = (TrackFactor * iMaxTrackQty) + 1.4375

            'If base unit had a pocket track add additional 1 3/8 inch

            If iMaxTrackQty = 1 And bIsPocketIncluded = True Then

                BaseUnitDepthNum = BaseUnitDepthNum + 1.375

            End If

            BaseUnitDepthFrac = CommonConstants.Num2Frac(BaseUnitDepthNum) & """"

            BaseUnitDepth.Visible = True

            BaseUnitDepth.CurrentStringValue = BaseUnitDepthFrac
            BaseUnitDepth.CurrentFloatValue = BaseUnitDepthNum

        Else

            ' -1 marks "no value". The finished jamb depth validator ignores values that are not
            ' positive, so this adds nothing there. Visibility is not changed in this branch.
            BaseUnitDepth.CurrentStringValue = ""
            BaseUnitDepth.CurrentFloatValue = -1

        End If

        ' Locked in both branches, so the user can never edit the computed value.
        BaseUnitDepth.Locked = True

        ValidateCurrentQuestion(BaseUnitDepth, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Chooses an option key, then shows the answers the lookup table enables for it. Ultra with
    ''' tilt-turn takes precedence over multi-slide. With neither, no key is set and the answers
    ''' stay as they came in.
    ''' </summary>
    Private Sub Validate_JambBuildup(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef oCasingGroup As QuestionGroup, ByRef JambBuildup As Question)

        If JambBuildup Is Nothing Then Exit Sub

        Dim IsUltraInline As Boolean = False
        Dim IsTiltTurnIncluded As Boolean = False
        Dim bIsMultiSlideIncluded As Boolean = False

        For I As Int32 = 0 To oSMG.WIDs.Count - 1

            If CC_IsUltra(oSMG.WIDs.Item(I)) = True Then

                IsUltraInline = True

            End If

            If CC_IsTiltTurn(oSMG.WIDs.Item(I)) = True Then

                IsTiltTurnIncluded = True

            End If

            If CC_IsMultiSlide(oSMG.WIDs.Item(I)) = True Then

                bIsMultiSlideIncluded = True

            End If

        Next

        Dim sJambOptions As String = ""
        Dim JambDepth As String
        Dim JambDepthNum As Double

        JambDepth = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth", True, "")
        ' Bands for Ultra with tilt-turn: 4.5625 gives TT2, 5.0 gives TT3, 6.5625 gives TT4, 6.625
        ' gives TT5, and 4.0 gives TT1.
        JambDepthNum = CommonConstants.Frac2Num(JambDepth)


        If IsUltraInline = True And IsTiltTurnIncluded = True Then

            If JambDepthNum = 4.5625 Then

                sJambOptions = "TT2"

            ElseIf JambDepthNum > 4.5625 AndAlso JambDepthNum <> 6.5625 AndAlso Not JambDepthNum > 6.5625 Then

                sJambOptions = "TT3"

            ElseIf JambDepthNum = 6.5625 Then

                sJambOptions = "TT4"

            ElseIf JambDepthNum > 6.5625 Then

                sJambOptions = "TT5"

            Else

                sJambOptions = "TT1"

            End If

        ElseIf bIsMultiSlideIncluded = True Then

            sJambOptions = "MS1"

        End If

        If sJambOptions <> "" Then
            JambBuildup.Visible = True

            JambBuildup.HideAllAnswers()

            For Each A As ParadigmPlus.Answer In JambBuildup.Answers

                ' Like the other jamb lookups, this one keys on the group's first window, and only
                ' an exact "True" result shows an answer.
                Dim sResult As String = CommonConstants.PK_LookupAttribute(oSMG.WIDs.Item(0), "321", sJambOptions, A.BackendName, "-")

                If sResult = "True" Then
                    A.Visible = True
                End If
            Next

        End If

        'TQ-1879
        If IsUltraInline = True And IsTiltTurnIncluded = True And JambDepthNum = 6.625 Then
            ' At exactly 6.625 (the TT5 band), this named answer is hidden after the lookup,
            ' overriding the table. The Nothing check keeps this safe when the answer is absent
            ' from the collection.
            If JambBuildup.Answers("6 9/16"" Metal w/ Wood to the Interior") IsNot Nothing Then
                JambBuildup.Answers("6 9/16"" Metal w/ Wood to the Interior").Visible = False
            End If
        End If

        ValidateCurrentQuestion(JambBuildup, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Sums the base unit depth and the current jamb buildup answer into a locked value, but only
    ''' when a multi-slide unit is present. Example: 10.4375 + 2.0 = 12.4375.
    ''' </summary>
    Private Sub Validate_FinishedJambDepth(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef BaseUnitDepth As Question, ByRef JambBuildup As Question, ByRef FinishedJambDepth As Question)

        'NOTE: If this question is visible, it is LOCKED and is NOT adjustable.

        If FinishedJambDepth Is Nothing Then Exit Sub

        Dim bIsMultiSlideIncluded As Boolean = False
        Dim I As Int32

        'If there is a MultiSlide included then include the additional space needed for the base unit depth

        For I = 0 To oSMG.WIDs.Count - 1

            If CC_IsMultiSlide(oSMG.WIDs.Item(I)) = True Then

                bIsMultiSlideIncluded = True

            End If

        Next

        If bIsMultiSlideIncluded = True Then

            Dim BaseUnitDepth_Num As Single = 0

            If BaseUnitDepth IsNot Nothing AndAlso BaseUnitDepth.Visible = True Then

                ' A value that is not positive, such as the -1 sentinel, contributes 0.
                If BaseUnitDepth.CurrentFloatValue > 0 Then

                    BaseUnitDepth_Num = BaseUnitDepth.CurrentFloatValue

                End If

            End If

            Dim JambBuildup_Num As Single = 0

            ' A current answer that was hidden, for example by the buildup lookup, is left out of
            ' the sum even though it is still selected.
            If JambBuildup IsNot Nothing AndAlso JambBuildup.Visible = True AndAlso JambBuildup.CurrentAnswer IsNot Nothing AndAlso JambBuildup.CurrentAnswer.Visible = True Then

                If JambBuildup.CurrentAnswer.FloatValue > 0 Then

                    JambBuildup_Num = JambBuildup.CurrentAnswer.FloatValue

                End If

            End If

            Dim FinishedJambDepthNum As Single = BaseUnitDepth_Num + JambBuildup_Num

            Dim FinishedJambDepthFrac As String = CommonConstants.Num2Frac(FinishedJambDepthNum) & """"

            FinishedJambDepth.Visible = True

            FinishedJambDepth.CurrentStringValue = FinishedJambDepthFrac
            FinishedJambDepth.CurrentFloatValue = FinishedJambDepthNum

        Else

            ' Uses the same -1 "no value" convention as the base unit depth. The field is locked
            ' below either way.
            FinishedJambDepth.CurrentStringValue = ""
            FinishedJambDepth.CurrentFloatValue = -1

        End If

        FinishedJambDepth.Locked = True

        ValidateCurrentQuestion(FinishedJambDepth, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Collects candidate units, then shows the question when two candidates are joined by a real
    ''' top or right mull whose interior casing info does not start with "Full". The question is
    ''' only ever made visible here, never hidden.
    ''' </summary>
    Private Sub Validate_JambAllUnitsIndividuallyToFullJambDepth(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef JambAllUnitsIndividuallyToFullJambDepth As Question)

        'Get a MullDic - Mull and Fabrication Logic.

        If JambAllUnitsIndividuallyToFullJambDepth Is Nothing Then Exit Sub

        ' Despite the "s" prefix, this is a Boolean. Once set it stays True for the rest of the
        ' scan.
        Dim sInteriorMullFinishedDepth As Boolean = False

        Dim bVLCollection As Boolean = False

        Dim mulDic As Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo) = Nothing
        Dim unitsTotallyIsolated As New WindowList

        For Each win As Window In oSMG.WIDs
            ' One non-complementary VistaLuxe Collection window skips candidate collection
            ' entirely. The list then stays empty and the question is not shown by this method.
            If win.SeriesName = "VistaLuxe Collection" AndAlso CC_IsComplementaryProducts(win) = False Then
                bVLCollection = True
            End If
        Next

        If bVLCollection = False Then
            For Each w As Window In oSMG.WIDs
                Dim complementary As Boolean = CC_IsComplementaryProducts(w)
                If w.SeriesName = "Heritage Series" Or w.SeriesName = "Ultra Series" Or (w.SeriesName = "VistaLuxe Collection" And complementary = True) Then
                    Dim bIsExteriorDoor As Boolean = CC_IsExteriorDoor(w)
                    Dim bIsDoubleHung As Boolean = CC_IsDoubleHung(w)
                    Dim bIsSingleHung As Boolean = CC_IsSingleHung(w)
                    Dim bIsSwingingDoorTransom As Boolean = CC_IsSwingingDoorTransom(w)
                    Dim bIsTurnedOrRotated As Boolean = w.ProductConfiguration = ProductConfigurations.oCfgRotated90Degrees Or w.ProductConfiguration = ProductConfigurations.oCfgTurned90Degrees
                    Dim bIsSashKit As Boolean = CC_IsSashKit(w)
                    Dim bIsPocketWindow As Boolean = CC_IsPocketWindow(w)
                    Dim sUnitType As String = GetQuestionCurrentBackEndValue(w, "Unit", "Unit Type", True, "")
                    Dim sOp As String = GetQuestionCurrentBackEndValue(w, "Unit", "Operation", True, "")
                    Dim sSashMaterial As String = GetQuestionCurrentBackEndValue(w, "Unit", "Sash Material", True, "")
                    Dim sModel As String = GetQuestionCurrentBackEndValue(w, "Unit", "Model", True, "")
                    Dim sScreen As String = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Screen", True, "")
                    Dim sRetractable As String = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Retractable Screen with Recessed Head Location", True, "")

                    If sUnitType = "Complete Unit" Or sUnitType = "Mull Kit" Or sUnitType = "Frame Only" Then
                        ' VB's And binds tighter than Or, so each And group is its own exclusion.
                        ' For example, a single-hung unit is excluded only if its screen starts
                        ' with "Retractable Screen".
                        If Not (bIsExteriorDoor And (sOp = "Inswing" Or sSashMaterial.Contains("Steel")) _
                                Or bIsSwingingDoorTransom And sOp = "Inswing" And sModel = "Match Inswing Door Profile" _
                                Or bIsTurnedOrRotated _
                                Or bIsSashKit _
                                Or bIsPocketWindow _
                                Or (bIsDoubleHung Or bIsSingleHung) And sScreen.StartsWith("Retractable Screen") _
                                Or sRetractable = "Yes") Then
                            unitsTotallyIsolated.Add(w)
                        End If
                    End If
                End If
            Next
        End If

        ' Built even when there are no candidates. The loops below simply do nothing in that case.
        mulDic = GetInteriorMullCasingInfo(oSMG, False)

        'If found units which meet the above criteria
        For Each unit As AWindow In unitsTotallyIsolated
            'Get unit mulls
            For Each mull As Mull In unit.TopMulls
                ' A mull with no dictionary entry counts as not full. ContainsKey is checked
                ' before indexing, which avoids a missing-key exception.
                If mull.MullType <> MullTypes.oNone AndAlso (Not mulDic.ContainsKey(mull) OrElse Not mulDic(mull).ToString.StartsWith("Full")) Then
                    For Each mullUnit As AWindow In mull.TopWindows
                        ' Only mulls whose neighbour is also a candidate count. A candidate joined
                        ' to an excluded unit does not set the flag.
                        If unitsTotallyIsolated.Contains(mullUnit) Then sInteriorMullFinishedDepth = True
                    Next
                End If
            Next

            For Each mull As Mull In unit.RightMulls
                If mull.MullType <> MullTypes.oNone AndAlso (Not mulDic.ContainsKey(mull) OrElse Not mulDic(mull).ToString.StartsWith("Full")) Then
                    For Each mullUnit As AWindow In mull.RightWindows
                        If unitsTotallyIsolated.Contains(mullUnit) Then sInteriorMullFinishedDepth = True
                    Next
                End If
            Next
        Next

        ' This is the only place the question becomes visible. Otherwise it keeps whatever
        ' visibility it had before validation.
        If sInteriorMullFinishedDepth Then

            'Mull Group JAMB UNIT INDIVIDUALLY

            JambAllUnitsIndividuallyToFullJambDepth.Visible = True

        End If

        ValidateCurrentQuestion(JambAllUnitsIndividuallyToFullJambDepth, Nothing, Nothing)

    End Sub

End Class 'WrappingQuestionFiltering_Casing

'****************************************
'* END OF CLASS
