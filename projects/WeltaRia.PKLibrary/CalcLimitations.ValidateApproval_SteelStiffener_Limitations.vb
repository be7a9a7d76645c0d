' Checks the steel-stiffener mulls in the sub mull group of an assembly's first window against a
' set of mulling rules and records each breach through AddWindowLimitation_Soft,
' AddWindowLimitation_Hard or AddWindowLimitation_ManufacturerNote. The function returns True
' exactly when at least one soft limitation was added, because every soft call is paired with
' setting bLimitationsOccurred. It first builds shared state: the stiffener list, the
' factory_mulls set and a knee-wall info dictionary. It then runs its passes in a fixed order. The
' first pass walks the intersection geometry and fills six thru-mull lists that only the
' representative checks near the end read, so it has to run before them. Later passes cover knee
' walls, anchor surfaces, forced mull breaks, corner units, jamb depth and door or hung-unit
' pairings.
Option Strict Off
Option Explicit On

Imports WeltaRia.VSAPKLibrary
Imports WeltaRia
Imports ZALDETIA.Framework.Common
Imports System.Timers
Imports System.Math

'''<summary>Contains custom validation logic for VSA to respond to User input</summary>
Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

#Region "Validation Functions"

    ''' <summary>
    ''' Reports limitations as a side effect and returns only whether a soft one was added. Hard
    ''' limitations and manufacturer notes leave bLimitationsOccurred as it was, so a caller that
    ''' reads False may still have had hard entries or notes added. oCommon is passed ByRef but is
    ''' never reassigned here.
    ''' </summary>
    Private Function ValidateApproval_SteelStiffener_Limitations(ByRef oCommon As AVSACommon) As Boolean

        ' Starts False and is only ever assigned True, with nothing resetting it, so one hit
        ' anywhere decides the result.
        Dim bLimitationsOccurred As Boolean = False

        ' An assembly with no mulls skips every pass and returns False. When mulls exist,
        ' Windows(0) is read without a count check, so at least one window must be present.
        If (oCommon.Mulls.Count > 0) Then
            ' Only the sub mull group found from the first window is examined. Every pass below
            ' iterates this group's mulls or lists derived from them, so mulls of other groups are
            ' not visited.
            Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oCommon.Windows(0))
            If (oSMG Is Nothing = False AndAlso oSMG.Mulls Is Nothing = False AndAlso oSMG.Mulls.Count > 0) Then

                ' eval_mulls holds the steel stiffeners: mulls of a defined type whose selected
                ' option has the backend name "Steel Stiffener". A mull with no selected option is
                ' never included. The comparison is an exact string match.
                Dim eval_mulls As New MullList
                For Each oMullF As Mull In oSMG.Mulls
                    If oMullF.MullType <> MullTypes.Undefined AndAlso oMullF.SelectedMullOption Is Nothing = False Then
                        If oMullF.SelectedMullOption.BackendName = "Steel Stiffener" Then
                            eval_mulls.Add(oMullF)
                        End If
                    End If
                Next

                ' factory_mulls is only ever used for Contains tests. Each rule that depends on
                ' factory mulling asks it about the specific mull, or pair of mulls, in question.
                Dim factory_mulls As MullList = ValidateApproval_GetAllFactoryFieldMulls(oCommon)
                Dim bEvaluateSSMullingIntersections As Boolean
                bEvaluateSSMullingIntersections = True
                ' Every remaining check needs at least one stiffener and at least one entry in
                ' factory_mulls. If either list is empty, control falls through to the final
                ' Return with False.
                If eval_mulls.Count = 0 Or factory_mulls.Count = 0 Then
                    bEvaluateSSMullingIntersections = False
                End If

                If (bEvaluateSSMullingIntersections) Then


                    ' Computed once and shared by the knee-wall, anchor, jamb-depth and door
                    ' passes. When a mull has an entry, the entry's TopWindows, BottomWindows,
                    ' LeftWindows and RightWindows replace the mull's own neighbour lists in those
                    ' passes. Its End1/End2 flags drive the knee-wall messages.
                    Dim dKneeWallMullsAndTheirInfo As Dictionary(Of Mull, CSSharedFunctions.MilenixSteelKneeWallMullInfo) = CSSharedFunctions.GetSteelKneeWallMullInfo(oSMG)


                    ' These six lists are filled only by the intersection pass that follows and
                    ' read only by the representative thru-mull checks near the end. Each list
                    ' holds a given thru stiffener at most once, because every Add is guarded by
                    ' Contains.
                    Dim aThruMull_4way As New MullList
                    Dim aThruMull_3way_via_hTMull_atLeft As New MullList
                    Dim aThruMull_3way_via_hTMull_atRight As New MullList
                    Dim aThruMull_3way_via_vTMull_atTop As New MullList
                    Dim aThruMull_3way_via_vTMull_atBottom_left As New MullList
                    Dim aThruMull_3way_via_vTMull_atBottom_right As New MullList


                    'example on how to interrogate mulls in a sub mull group and call the common function for steeling stiffener policy
                    For Each omull As Mull In oSMG.Mulls
                        ' Undefined mulls are skipped here, as they were when building eval_mulls.
                        ' Each omull is matched against every stiffener of the other orientation,
                        ' and each match searches the stiffeners again for a complement. The work
                        ' therefore grows with the mull count times the square of the stiffener
                        ' count.
                        If omull.MullType <> MullTypes.Undefined Then
                            Select Case omull.MullOrientation
                                ' For a horizontal omull, the code looks for vertical stiffeners
                                ' whose ends land on it. The loop variable hMull holds those
                                ' vertical stiffeners.
                                Case MullOrientations.Horizontal

                                    For Each hMull As Mull In eval_mulls
                                        If hMull.MullOrientation = MullOrientations.Vertical Then
                                            ' First candidate: a vertical stiffener whose EndY
                                            ' equals omull.StartY within the tolerance of
                                            ' SinglesAreEqual. The complement search below wants a
                                            ' second vertical stiffener whose StartY equals
                                            ' omull.EndY, so the pair meets omull from its two Y
                                            ' ends.
                                            If (CommonConstants.SinglesAreEqual(hMull.EndY, omull.StartY) = True) Then
                                                Dim fXOverlap As Single
                                                ' Length of the shared X span: the smaller of the
                                                ' two right edges minus the larger of the two left
                                                ' edges, with Min/Max making either coordinate order
                                                ' work. For hMull 10..12 and omull 0..40 this is 12
                                                ' - 10 = 2, an overlap. For hMull 40..42 it is 40 -
                                                ' 40 = 0, and a negative result means the spans are
                                                ' apart. Only a positive result that SinglesAreEqual
                                                ' does not call zero counts, so meeting at a single
                                                ' edge is rejected.
                                                fXOverlap = Min(Max(hMull.StartX, hMull.EndX), Max(omull.StartX, omull.EndX)) - Max(Min(hMull.StartX, hMull.EndX), Min(omull.StartX, omull.EndX))
                                                If (CommonConstants.SinglesAreEqual(fXOverlap, 0) = False AndAlso fXOverlap > 0) Then
                                                    For Each fMull_complement As Mull In eval_mulls
                                                        ' IsNot keeps a stiffener from pairing with itself.
                                                        ' It is a reference comparison, so two distinct Mull
                                                        ' objects with identical geometry can still pair.
                                                        If fMull_complement.MullOrientation = MullOrientations.Vertical AndAlso hMull IsNot fMull_complement Then
                                                            If (CommonConstants.SinglesAreEqual(fMull_complement.StartY, omull.EndY) = True) Then

                                                                Dim fXOverlap_strict As Single
                                                                ' Same shared-span test as above, applied to the
                                                                ' complement against omull. Both stiffeners must lie
                                                                ' over omull's X range before the pair is treated as
                                                                ' a 4-way intersection.
                                                                fXOverlap_strict = Min(Max(fMull_complement.StartX, fMull_complement.EndX), Max(omull.StartX, omull.EndX)) - Max(Min(fMull_complement.StartX, fMull_complement.EndX), Min(omull.StartX, omull.EndX))
                                                                If (CommonConstants.SinglesAreEqual(fXOverlap_strict, 0) = False AndAlso fXOverlap_strict > 0) Then

                                                                    'we have 4-way Intersection Configuration
                                                                    Dim fLeftWidthAdjust As Single = 0.0
                                                                    ' A current answer whose display name contains "w/
                                                                    ' Fillers" narrows that stiffener by 0.125 on each
                                                                    ' side. The negative adjustment is subtracted from
                                                                    ' StartX and added to EndX, and it counts twice
                                                                    ' against Width below. String.Contains is
                                                                    ' case-sensitive, so only that exact casing triggers
                                                                    ' it.
                                                                    If (hMull.CurrentAnswer Is Nothing = False AndAlso hMull.CurrentAnswer.DisplayName.Contains("w/ Fillers")) Then
                                                                        fLeftWidthAdjust = -0.125
                                                                    End If
                                                                    Dim fRightWidthAdjust As Single = 0.0
                                                                    If (fMull_complement.CurrentAnswer Is Nothing = False AndAlso fMull_complement.CurrentAnswer.DisplayName.Contains("w/ Fillers")) Then
                                                                        fRightWidthAdjust = -0.125
                                                                    End If
                                                                    Dim fWidthOverlap As Single
                                                                    ' Overlap of the two adjusted X spans, built like
                                                                    ' the earlier overlaps. Example: hMull 10..12 with
                                                                    ' fillers becomes 10.125..11.875, and a complement
                                                                    ' at 10..12 without fillers stays 10..12. The
                                                                    ' overlap is min(11.875, 12) - max(10.125, 10) =
                                                                    ' 1.75. Spans that do not overlap at all skip both
                                                                    ' the recording and the warnings below.
                                                                    fWidthOverlap = Min(Max(hMull.StartX - fLeftWidthAdjust, hMull.EndX + fLeftWidthAdjust), Max(fMull_complement.StartX - fRightWidthAdjust, fMull_complement.EndX + fRightWidthAdjust)) - Max(Min(hMull.StartX - fLeftWidthAdjust, hMull.EndX + fLeftWidthAdjust), Min(fMull_complement.StartX - fRightWidthAdjust, fMull_complement.EndX + fRightWidthAdjust))
                                                                    If (CommonConstants.SinglesAreEqual(fWidthOverlap, 0) = False AndAlso fWidthOverlap > 0) Then

                                                                        ' The pair is aligned only when each adjusted width
                                                                        ' equals the overlap, so neither stiffener sticks
                                                                        ' out past the other. Continuing the example with
                                                                        ' both Widths 2: hMull's adjusted width 2 - 0.25 =
                                                                        ' 1.75 matches, but the complement's 2 does not, so
                                                                        ' the Else branch runs.
                                                                        If (CommonConstants.SinglesAreEqual(hMull.Width + fLeftWidthAdjust * 2, fWidthOverlap) And CommonConstants.SinglesAreEqual(fMull_complement.Width + fRightWidthAdjust * 2, fWidthOverlap)) Then

                                                                            ' Alignment is recorded only when omull is itself a
                                                                            ' thru steel stiffener. An aligned pair across a
                                                                            ' non-stiffener or non-thru omull produces no entry
                                                                            ' and no message.
                                                                            If (eval_mulls.Contains(omull) AndAlso omull.MullType = MullTypes.Thru) Then

                                                                                If (aThruMull_4way.Contains(omull) = False) Then
                                                                                    aThruMull_4way.Add(omull)
                                                                                End If

                                                                                ' The two 3-way lists note which side of the
                                                                                ' crossing has a non-thru stiffener: hMull feeds the
                                                                                ' atLeft list and fMull_complement feeds the atRight
                                                                                ' list. The same omull can land in both.
                                                                                If (hMull.MullType = MullTypes.Non_Thru AndAlso aThruMull_3way_via_hTMull_atLeft.Contains(omull) = False) Then
                                                                                    aThruMull_3way_via_hTMull_atLeft.Add(omull)
                                                                                End If

                                                                                If (fMull_complement.MullType = MullTypes.Non_Thru AndAlso aThruMull_3way_via_hTMull_atRight.Contains(omull) = False) Then
                                                                                    aThruMull_3way_via_hTMull_atRight.Add(omull)
                                                                                End If
                                                                            End If
                                                                        Else
                                                                            ' Misaligned pairs are reported only when at least
                                                                            ' one of the two stiffeners is in factory_mulls. In
                                                                            ' the running example the adjusted widths 1.75 and 2
                                                                            ' differ, so the thickness message is chosen. Equal
                                                                            ' adjusted widths that still fail the alignment test
                                                                            ' get the alignment message instead.
                                                                            If factory_mulls.Contains(hMull) Or factory_mulls.Contains(fMull_complement) Then
                                                                                bLimitationsOccurred = True
                                                                                If (CommonConstants.SinglesAreEqual(hMull.Width + fLeftWidthAdjust * 2, fMull_complement.Width + fRightWidthAdjust * 2) = False) Then
                                                                                    AddWindowLimitation_Soft("Mulling Limitation: Mull " + hMull.VisualIndicator + " & Mull " + fMull_complement.VisualIndicator + ": Steel Stiffeners that meet at a 4-way intersection need to be the same thickness.  The availability and price of this assembly with these mull selections will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                                                                                Else
                                                                                    AddWindowLimitation_Soft("Mulling Limitation: Mull " + hMull.VisualIndicator + " & Mull " + fMull_complement.VisualIndicator + ": Steel Stiffeners that meet at a 4-way intersection should be aligned.  The availability and price of this assembly with this placement will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    Next

                                                End If
                                            End If


                                            'T-Two-Way Mull Intersection
                                            '   H1(given placement of N)
                                            '   H2(given placement of N)
                                            If (eval_mulls.Contains(omull) = False AndAlso factory_mulls.Contains(omull) AndAlso (CommonConstants.SinglesAreEqual(hMull.EndY, omull.StartY) Or CommonConstants.SinglesAreEqual(hMull.StartY, omull.EndY))) Then

                                                ' T-intersection case: omull is a factory mull that
                                                ' is not a steel stiffener, and the vertical
                                                ' stiffener meets it at either Y end. If the shared
                                                ' X span is positive, the soft message naming omull
                                                ' is added. The test runs once per touching
                                                ' stiffener, so omull can receive the message more
                                                ' than once.
                                                Dim fXOverlap As Single
                                                fXOverlap = Min(Max(hMull.StartX, hMull.EndX), Max(omull.StartX, omull.EndX)) - Max(Min(hMull.StartX, hMull.EndX), Min(omull.StartX, omull.EndX))
                                                If (CommonConstants.SinglesAreEqual(fXOverlap, 0) = False AndAlso fXOverlap > 0) Then
                                                    bLimitationsOccurred = True
                                                    AddWindowLimitation_Soft("Mulling Limitation: Mull " + omull.VisualIndicator + ": The thru mull of a T-Mull Intersection must be a Steel Stiffener if the non-thru mull is a Steel Stiffener.  The availability and price of this assembly with the selected options will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                                                End If

                                            End If
                                        End If

                                    Next

                                ' Mirror of the horizontal case with X and Y swapped. vMull holds
                                ' horizontal stiffeners whose EndX meets omull.StartX, and the
                                ' complement must start at omull.EndX. Unlike the horizontal case
                                ' there is no filler adjustment, and Height takes the place of
                                ' Width in the alignment test.
                                Case MullOrientations.Vertical

                                    Dim vMull As Mull
                                    For Each vMull In eval_mulls
                                        If vMull.MullOrientation = MullOrientations.Horizontal Then
                                            If (CommonConstants.SinglesAreEqual(vMull.EndX, omull.StartX) = True) Then
                                                Dim fYOverlap As Single
                                                ' Shared Y span of vMull and omull, computed as in
                                                ' the horizontal case. For vMull 20..23 and omull
                                                ' 0..50 it is min(23, 50) - max(20, 0) = 3; zero or
                                                ' a negative value means no shared span.
                                                fYOverlap = Min(Max(vMull.StartY, vMull.EndY), Max(omull.StartY, omull.EndY)) - Max(Min(vMull.StartY, vMull.EndY), Min(omull.StartY, omull.EndY))
                                                If (CommonConstants.SinglesAreEqual(fYOverlap, 0) = False AndAlso fYOverlap > 0) Then
                                                    For Each vMull_complement As Mull In eval_mulls
                                                        If vMull_complement.MullOrientation = MullOrientations.Horizontal AndAlso vMull IsNot vMull_complement Then
                                                            If (CommonConstants.SinglesAreEqual(vMull_complement.StartX, omull.EndX) = True) Then
                                                                Dim fYOverlap_strict As Single
                                                                fYOverlap_strict = Min(Max(vMull_complement.StartY, vMull_complement.EndY), Max(omull.StartY, omull.EndY)) - Max(Min(vMull_complement.StartY, vMull_complement.EndY), Min(omull.StartY, omull.EndY))
                                                                If (CommonConstants.SinglesAreEqual(fYOverlap_strict, 0) = False AndAlso fYOverlap_strict > 0) Then

                                                                    'we have 4-way Intersection Configuration
                                                                    Dim fHeightOverlap As Single
                                                                    ' Compares the two horizontal stiffeners' own Y
                                                                    ' spans directly, and the next If requires both
                                                                    ' Heights to equal this overlap. For example, spans
                                                                    ' 20..23 and 20..23 give 3 and align when both
                                                                    ' Heights are 3. Spans 20..23 and 21..24 give 2 and
                                                                    ' fall to the misalignment messages.
                                                                    fHeightOverlap = Min(Max(vMull.StartY, vMull.EndY), Max(vMull_complement.StartY, vMull_complement.EndY)) - Max(Min(vMull.StartY, vMull.EndY), Min(vMull_complement.StartY, vMull_complement.EndY))
                                                                    If (CommonConstants.SinglesAreEqual(fHeightOverlap, 0) = False AndAlso fHeightOverlap > 0) Then

                                                                        If (CommonConstants.SinglesAreEqual(vMull.Height, fHeightOverlap) And CommonConstants.SinglesAreEqual(vMull_complement.Height, fHeightOverlap)) Then

                                                                            ' Recording mirrors the horizontal case. An aligned
                                                                            ' thru stiffener omull goes to atTop, and each
                                                                            ' non-thru side also adds it to atBottom_left
                                                                            ' (vMull) or atBottom_right (vMull_complement).
                                                                            ' These lists feed the vertical representative check
                                                                            ' near the end.
                                                                            If (eval_mulls.Contains(omull) AndAlso omull.MullType = MullTypes.Thru) Then

                                                                                If (aThruMull_3way_via_vTMull_atTop.Contains(omull) = False) Then
                                                                                    aThruMull_3way_via_vTMull_atTop.Add(omull)
                                                                                End If

                                                                                If (vMull.MullType = MullTypes.Non_Thru AndAlso aThruMull_3way_via_vTMull_atBottom_left.Contains(omull) = False) Then
                                                                                    aThruMull_3way_via_vTMull_atBottom_left.Add(omull)
                                                                                End If

                                                                                If (vMull_complement.MullType = MullTypes.Non_Thru AndAlso aThruMull_3way_via_vTMull_atBottom_right.Contains(omull) = False) Then
                                                                                    aThruMull_3way_via_vTMull_atBottom_right.Add(omull)
                                                                                End If
                                                                            End If
                                                                        Else
                                                                            ' Reported only when one of the two horizontal
                                                                            ' stiffeners is in factory_mulls. Differing Heights
                                                                            ' choose the thickness message; otherwise the
                                                                            ' alignment message is used.
                                                                            If factory_mulls.Contains(vMull) Or factory_mulls.Contains(vMull_complement) Then
                                                                                bLimitationsOccurred = True
                                                                                If (CommonConstants.SinglesAreEqual(vMull.Height, vMull_complement.Height) = False) Then
                                                                                    AddWindowLimitation_Soft("Mulling Limitation: Mull " + vMull.VisualIndicator + " & Mull " + vMull_complement.VisualIndicator + ": Steel Stiffeners that meet at a 4-way intersection need to be the same thickness.  The availability and price of this assembly with these mull selections will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                                                                                Else
                                                                                    AddWindowLimitation_Soft("Mulling Limitation: Mull " + vMull.VisualIndicator + " & Mull " + vMull_complement.VisualIndicator + ": Steel Stiffeners that meet at a 4-way intersection should be aligned.  The availability and price of this assembly with this placement will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If

                                                                End If
                                                            End If
                                                        End If
                                                    Next

                                                End If
                                            End If

                                            'T-Mull Intersection
                                            '   V1(given placement of N)
                                            '   V2(given placement of N)
                                            If (eval_mulls.Contains(omull) = False AndAlso factory_mulls.Contains(omull) AndAlso (CommonConstants.SinglesAreEqual(vMull.EndX, omull.StartX) Or CommonConstants.SinglesAreEqual(vMull.StartX, omull.EndX))) Then

                                                ' T-intersection for a vertical omull: omull is a
                                                ' factory non-stiffener, and a horizontal stiffener
                                                ' meets it at either X end with a positive shared Y
                                                ' span. As in the horizontal case, each touching
                                                ' stiffener can add its own copy of the message.
                                                Dim fYOverlap As Single
                                                fYOverlap = Min(Max(vMull.StartY, vMull.EndY), Max(omull.StartY, omull.EndY)) - Max(Min(vMull.StartY, vMull.EndY), Min(omull.StartY, omull.EndY))
                                                If (CommonConstants.SinglesAreEqual(fYOverlap, 0) = False AndAlso fYOverlap > 0) Then
                                                    bLimitationsOccurred = True
                                                    AddWindowLimitation_Soft("Mulling Limitation: Mull " + omull.VisualIndicator + ": The thru mull of a T-Mull Intersection must be a Steel Stiffener if the non-thru mull is a Steel Stiffener.  The availability and price of this assembly with the selected options will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                                                End If

                                            End If
                                        End If

                                    Next
                            End Select
                        End If
                    Next


                    'Limitation for Steel Stiffeners coming to a fieldmull in the middle of sloped knee walls
                    For Each omull As Mull In eval_mulls
                        ' Knee-wall and anchor checks apply only to stiffeners in factory_mulls.
                        ' The two flags are kept per mull and record which ends have already
                        ' received an anchoring message. The later corner and head checks test
                        ' these flags and skip any end already reported.
                        If (factory_mulls.Contains(omull)) Then

                            Dim bAnchoredAtKneeWallCaseFound_End1 As Boolean = False
                            Dim bAnchoredAtKneeWallCaseFound_End2 As Boolean = False

                            'find kneewalls in the direction of the steelstiffener and insert limitation
                            If (Not (bAnchoredAtKneeWallCaseFound_End1 And bAnchoredAtKneeWallCaseFound_End2) AndAlso dKneeWallMullsAndTheirInfo.ContainsKey(omull)) Then
                                ' Horizontal stiffeners with a knee-wall entry always enter this
                                ' block. Vertical ones enter only when End2 touches a knee wall on
                                ' surface A or B, so a vertical stiffener with a knee wall only at
                                ' End1 gets no message here.
                                If (omull.MullOrientation = MullOrientations.Horizontal OrElse (dKneeWallMullsAndTheirInfo(omull).bKneeWallOnSurfaceA_End2 Or dKneeWallMullsAndTheirInfo(omull).bKneeWallOnSurfaceB_End2)) Then
                                    Dim sEnd As String = ""

                                    ' sEnd names the knee-wall ends. For horizontal mulls End1 is
                                    ' Left and End2 is Right; for vertical ones End2 is Top and
                                    ' End1 is Bottom. A horizontal stiffener with knee walls at
                                    ' both ends yields "Left and Right", and the matching End
                                    ' flags are set.
                                    Select Case omull.MullOrientation
                                        Case MullOrientations.Horizontal
                                            If (dKneeWallMullsAndTheirInfo(omull).bKneeWallOnSurfaceA_End1 Or dKneeWallMullsAndTheirInfo(omull).bKneeWallOnSurfaceB_End1) Then
                                                sEnd = "Left" : bAnchoredAtKneeWallCaseFound_End1 = True
                                            End If
                                            If (dKneeWallMullsAndTheirInfo(omull).bKneeWallOnSurfaceA_End2 Or dKneeWallMullsAndTheirInfo(omull).bKneeWallOnSurfaceB_End2) Then
                                                If (sEnd <> "") Then sEnd &= " and "
                                                sEnd &= "Right" : bAnchoredAtKneeWallCaseFound_End2 = True
                                            End If
                                        Case MullOrientations.Vertical
                                            If (dKneeWallMullsAndTheirInfo(omull).bKneeWallOnSurfaceA_End2 Or dKneeWallMullsAndTheirInfo(omull).bKneeWallOnSurfaceB_End2) Then
                                                sEnd = "Top" : bAnchoredAtKneeWallCaseFound_End2 = True
                                            End If
                                            If (dKneeWallMullsAndTheirInfo(omull).bKneeWallOnSurfaceA_End1 Or dKneeWallMullsAndTheirInfo(omull).bKneeWallOnSurfaceB_End1) Then
                                                If (sEnd <> "") Then sEnd &= " and "
                                                sEnd &= "Bottom" : bAnchoredAtKneeWallCaseFound_End1 = True
                                            End If
                                    End Select

                                    bLimitationsOccurred = True
                                    AddWindowLimitation_Soft("Mulling Limitation: Mull " + omull.VisualIndicator + ": Steel stiffener anchoring at Knee Wall on " + sEnd + ".  The availability and price of this assembly with the selected options will not be guaranteed until reviewed and approved by Milenix.", oCommon)

                                End If
                            End If


                            ' The anchor checks are skipped only when both ends were already
                            ' flagged by the knee-wall step. With one end flagged, only the other
                            ' end is still examined.
                            If (Not (bAnchoredAtKneeWallCaseFound_End1 And bAnchoredAtKneeWallCaseFound_End2)) Then


                                ' The array is the argument list for the library call. Element 0
                                ' is the mull, and elements 1 and 2 start False and are read back
                                ' as the End1 and End2 ends-within flags. If the call leaves them
                                ' unchanged, both stay False and the anchor checks proceed.
                                Dim aMullEndWithin As Object() = {omull, False, False}
                                LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "GetMullInfo_EndsWithinMull", aMullEndWithin)

                                'If endWithin frameThickness is thinner than Anchor then flag anchor.
                                Dim bEndsWithin_End1 As Boolean = CType(aMullEndWithin(1), Boolean)
                                Dim bEndsWithin_End2 As Boolean = CType(aMullEndWithin(2), Boolean)
                                ' When both ends end within, there is nothing to anchor, so
                                ' control jumps to nofurthereval1. That label ends this mull's
                                ' anchor evaluation and lies inside the same If block as this
                                ' GoTo.
                                If (bEndsWithin_End1 = True And bEndsWithin_End2 = True) Then GoTo nofurthereval1

                                ' Threshold compared against the frame side, window height or comp
                                ' segment length at each end. It is 5 by default and 3 for thru
                                ' stiffeners.
                                Dim fAnchorDepth As Single = 5
                                If (omull.MullType = MullTypes.Thru) Then fAnchorDepth = 3

                                Select Case omull.MullOrientation
                                    Case MullOrientations.Horizontal

                                        'Need to consider case where Steel Stiffeners touchs multiple windows
                                        Dim oTopWindowList As New WindowList()
                                        Dim oBottomWindowList As New WindowList()
                                        ' Neighbour windows come from the knee-wall entry when one
                                        ' exists, otherwise from the mull itself. AddRange copies
                                        ' them into new lists, so the source collections are not
                                        ' changed.
                                        If (dKneeWallMullsAndTheirInfo.ContainsKey(omull)) Then
                                            oTopWindowList.AddRange(dKneeWallMullsAndTheirInfo(omull).TopWindows)
                                            oBottomWindowList.AddRange(dKneeWallMullsAndTheirInfo(omull).BottomWindows)
                                        Else
                                            oTopWindowList.AddRange(omull.TopWindows)
                                            oBottomWindowList.AddRange(omull.BottomWindows)
                                        End If
                                        Dim oWindowEndLeft As AWindow = Nothing, oWindowEndRight As AWindow = Nothing
                                        ' The top-side window with the smallest StartX becomes the
                                        ' left end and the one with the largest StartX becomes the
                                        ' right end. Strict comparisons keep the first window seen
                                        ' on ties, and a single window fills both ends. With no
                                        ' top windows both stay Nothing and the end checks below
                                        ' do nothing.
                                        For Each oWindow As AWindow In oTopWindowList
                                            If (oWindowEndLeft Is Nothing) Then
                                                oWindowEndLeft = oWindow
                                            Else
                                                If oWindowEndLeft.StartX > oWindow.StartX Then oWindowEndLeft = oWindow
                                            End If
                                            If (oWindowEndRight Is Nothing) Then
                                                oWindowEndRight = oWindow
                                            Else
                                                If oWindowEndRight.StartX < oWindow.StartX Then oWindowEndRight = oWindow
                                            End If
                                        Next
                                        Dim oBottomWindowEndLeft As AWindow = Nothing, oBottomWindowEndRight As AWindow = Nothing
                                        For Each oWindow As AWindow In oBottomWindowList
                                            If (oBottomWindowEndLeft Is Nothing) Then
                                                oBottomWindowEndLeft = oWindow
                                            Else
                                                If oBottomWindowEndLeft.StartX > oWindow.StartX Then oBottomWindowEndLeft = oWindow
                                            End If
                                            If (oBottomWindowEndRight Is Nothing) Then
                                                oBottomWindowEndRight = oWindow
                                            Else
                                                If oBottomWindowEndRight.StartX < oWindow.StartX Then oBottomWindowEndRight = oWindow
                                            End If
                                        Next

                                        Dim bAnchorLimitationCriteriaMet As Boolean = False

                                        ' The left-end test runs only when the knee-wall step did
                                        ' not flag End1, the end does not end within, and the
                                        ' window passes CC_RunQASizedBasedFiltering.
                                        If (bAnchoredAtKneeWallCaseFound_End1 = False AndAlso bEndsWithin_End1 = False) Then
                                            If (oWindowEndLeft Is Nothing = False) Then
                                                If (CSSharedFunctions.CC_RunQASizedBasedFiltering(CType(oWindowEndLeft, Window))) Then
                                                    Dim fWidth As Single = 0.0F
                                                    Dim oDimension As Dimension = oWindowEndLeft.Dimensions("Frame Short Side")
                                                    ' The measured side is the visible "Frame Short
                                                    ' Side" dimension unless the window faces
                                                    ' DirectionE. Otherwise Height is used, unless the
                                                    ' window faces DirectionW, in which case fWidth
                                                    ' stays 0. A value of 0 is below either anchor
                                                    ' depth.
                                                    If (oDimension Is Nothing = False AndAlso oDimension.Visible AndAlso oWindowEndLeft.Facing <> FacingTypes.DirectionE) Then
                                                        fWidth = oDimension.Value
                                                    Else
                                                        If (oWindowEndLeft.Facing <> FacingTypes.DirectionW) Then
                                                            fWidth = oWindowEndLeft.Height
                                                        End If
                                                    End If
                                                    ' The end is flagged when fWidth is below the anchor
                                                    ' depth and SinglesAreEqual does not call them
                                                    ' equal. For a thru stiffener (depth 3), a frame
                                                    ' side of 2.5 is flagged and 3 or 4 is not. Setting
                                                    ' End1 marks the end as reported.
                                                    If (fWidth < fAnchorDepth And Not CommonConstants.SinglesAreEqual(fWidth, fAnchorDepth)) Then
                                                        bLimitationsOccurred = True
                                                        bAnchorLimitationCriteriaMet = True
                                                        bAnchoredAtKneeWallCaseFound_End1 = True
                                                    End If

                                                End If
                                            End If
                                        End If

                                        If (bAnchoredAtKneeWallCaseFound_End2 = False AndAlso bEndsWithin_End2 = False) Then
                                            If (oWindowEndRight Is Nothing = False) Then
                                                If (CSSharedFunctions.CC_RunQASizedBasedFiltering(CType(oWindowEndRight, Window))) Then
                                                    Dim fWidth As Single = 0.0F
                                                    Dim oDimension As Dimension = oWindowEndRight.Dimensions("Frame Short Side")
                                                    ' The right end mirrors the left with the facings
                                                    ' swapped. The dimension is used unless the window
                                                    ' faces DirectionW, and Height is used unless it
                                                    ' faces DirectionE.
                                                    If (oDimension Is Nothing = False AndAlso oDimension.Visible AndAlso oWindowEndRight.Facing <> FacingTypes.DirectionW) Then
                                                        fWidth = oDimension.Value
                                                    Else
                                                        If (oWindowEndRight.Facing <> FacingTypes.DirectionE) Then
                                                            fWidth = oWindowEndRight.Height
                                                        End If
                                                    End If
                                                    If (fWidth < fAnchorDepth And Not CommonConstants.SinglesAreEqual(fWidth, fAnchorDepth)) Then
                                                        bLimitationsOccurred = True
                                                        bAnchorLimitationCriteriaMet = True
                                                        bAnchoredAtKneeWallCaseFound_End2 = True
                                                    End If

                                                End If
                                            End If
                                        End If
                                        ' Only one corner message is added per stiffener, even
                                        ' when both ends fail.
                                        If (bAnchorLimitationCriteriaMet = True) Then
                                            bLimitationsOccurred = True
                                            AddWindowLimitation_Soft("Mulling Limitation: Mull " + omull.VisualIndicator + ": Steel stiffener anchoring at corner of R.O. without enough flat surface for anchor plate.  The availability and price of this assembly with the selected options will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                                        End If

                                    Case MullOrientations.Vertical

                                        Dim oLeftWindowList As New WindowList()
                                        Dim oRightWindowList As New WindowList()
                                        If (dKneeWallMullsAndTheirInfo.ContainsKey(omull)) Then
                                            oLeftWindowList.AddRange(dKneeWallMullsAndTheirInfo(omull).LeftWindows)
                                            oRightWindowList.AddRange(dKneeWallMullsAndTheirInfo(omull).RightWindows)
                                        Else
                                            oLeftWindowList.AddRange(omull.LeftWindows)
                                            oRightWindowList.AddRange(omull.RightWindows)
                                        End If

                                        ' Among the left-side windows, the one with the largest
                                        ' StartY becomes oWindowEndTop and the one with the
                                        ' smallest becomes oWindowEndBottom. The right-side loop
                                        ' fills oBottomWindowEndTop and oBottomWindowEndBottom the
                                        ' same way. The End2 check below reads only the two EndTop
                                        ' windows.
                                        Dim oWindowEndTop As AWindow = Nothing, oWindowEndBottom As AWindow = Nothing
                                        For Each oWindow As AWindow In oLeftWindowList
                                            If (oWindowEndTop Is Nothing) Then
                                                oWindowEndTop = oWindow
                                            Else
                                                If oWindowEndTop.StartY < oWindow.StartY Then oWindowEndTop = oWindow
                                            End If
                                            If (oWindowEndBottom Is Nothing) Then
                                                oWindowEndBottom = oWindow
                                            Else
                                                If oWindowEndBottom.StartY > oWindow.StartY Then oWindowEndBottom = oWindow
                                            End If
                                        Next
                                        Dim oBottomWindowEndTop As AWindow = Nothing, oBottomWindowEndBottom As AWindow = Nothing
                                        For Each oWindow As AWindow In oRightWindowList
                                            If (oBottomWindowEndTop Is Nothing) Then
                                                oBottomWindowEndTop = oWindow
                                            Else
                                                If oBottomWindowEndTop.StartY < oWindow.StartY Then oBottomWindowEndTop = oWindow
                                            End If
                                            If (oBottomWindowEndBottom Is Nothing) Then
                                                oBottomWindowEndBottom = oWindow
                                            Else
                                                If oBottomWindowEndBottom.StartY > oWindow.StartY Then oBottomWindowEndBottom = oWindow
                                            End If
                                        Next

                                        If (bAnchoredAtKneeWallCaseFound_End1 = False) Then
                                            'should be case where Steelstiffener anchor suffices due to head condition.
                                        End If


                                        ' Only the End2 (top) end of a vertical stiffener is
                                        ' checked, and only when both top windows exist and pass
                                        ' CC_RunQASizedBasedFiltering. The checks run in order:
                                        ' radius head, short head segment, then slope or
                                        ' misalignment. The first one that fires sets End2, and
                                        ' that skips the rest.
                                        If (bAnchoredAtKneeWallCaseFound_End2 = False AndAlso bEndsWithin_End2 = False) Then
                                            'we need to find the orientation closest to the side to base limitation on.
                                            '   otherwise, mulls can be limited with an initial evaluation of one or multiple windows on each side.
                                            If (oWindowEndTop Is Nothing = False AndAlso CSSharedFunctions.CC_RunQASizedBasedFiltering(CType(oWindowEndTop, Window)) AndAlso oBottomWindowEndTop Is Nothing = False AndAlso CSSharedFunctions.CC_RunQASizedBasedFiltering(CType(oBottomWindowEndTop, Window))) Then

                                                ' A radius head on either top window is enough for
                                                ' the radius message.
                                                If (bAnchoredAtKneeWallCaseFound_End2 = False AndAlso
                                                    (CSSharedFunctions.CC_IsRadiusHead(CType(oWindowEndTop, Window)) Or CSSharedFunctions.CC_IsRadiusHead(CType(oBottomWindowEndTop, Window)))) Then
                                                    bLimitationsOccurred = True
                                                    AddWindowLimitation_Soft("Mulling Limitation: Mull " + omull.VisualIndicator + ": Steel stiffener anchoring at radius of R.O. without enough flat surface for anchor plate.  The availability and price of this assembly with the selected options will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                                                    bAnchoredAtKneeWallCaseFound_End2 = True
                                                End If

                                                If (bAnchoredAtKneeWallCaseFound_End2 = False) Then

                                                    Dim oCompSegment_Left As New CompSegment
                                                    Dim oCompSegment_Right As New CompSegment

                                                    ' Comp segments are fetched unless both windows are
                                                    ' ElongatedOctagon. When both are, the two segments
                                                    ' stay freshly created CompSegment objects, and the
                                                    ' Seg test below decides whether any later check
                                                    ' runs.
                                                    If (oWindowEndTop.Shape <> WindowTypes.ElongatedOctagon Or oBottomWindowEndTop.Shape <> WindowTypes.ElongatedOctagon) Then
                                                        ' For the left-side window the rotated segments are
                                                        ' scanned from last to first, keeping the last
                                                        ' LeftSide segment. For the right-side window the
                                                        ' scan runs forward and keeps the first LeftSide
                                                        ' segment. A Nothing array leaves the freshly
                                                        ' created CompSegment in place.
                                                        Dim oArr As CompSegment() = CSSharedFunctions.RotateCompSegments(CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(New Object() {oWindowEndTop}), False, False, True))
                                                        If (oArr Is Nothing = False) Then
                                                            For i As Integer = oArr.Length - 1 To 0 Step -1
                                                                If (oArr(i).Orientation = [Orientation].LeftSide) Then
                                                                    oCompSegment_Left = oArr(i) : Exit For
                                                                End If
                                                            Next
                                                        End If
                                                        oArr = CSSharedFunctions.RotateCompSegments(CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(New Object() {oBottomWindowEndTop}), False, False, True))
                                                        If (oArr Is Nothing = False) Then
                                                            For i As Integer = 0 To oArr.Length - 1
                                                                If (oArr(i).Orientation = [Orientation].LeftSide) Then
                                                                    oCompSegment_Right = oArr(i) : Exit For
                                                                End If
                                                            Next
                                                        End If
                                                    End If

                                                    ' Both segments must be non-Nothing and carry a
                                                    ' non-Nothing Seg. Otherwise no head, slope or
                                                    ' alignment message is produced for this end.
                                                    If (IsNothing(oCompSegment_Left) = False AndAlso IsNothing(oCompSegment_Left.Seg) = False AndAlso _
                                                            IsNothing(oCompSegment_Right) = False AndAlso IsNothing(oCompSegment_Right.Seg) = False) Then

                                                        ' The head message is added when either segment's
                                                        ' CompLength is below the anchor depth and
                                                        ' SinglesAreEqual does not call them equal. With
                                                        ' depth 5, lengths 4.5 and 6 are flagged; lengths 5
                                                        ' and 6 are not.
                                                        If (bAnchoredAtKneeWallCaseFound_End2 = False AndAlso
                                                            ((oCompSegment_Left.CompLength < fAnchorDepth And Not CommonConstants.SinglesAreEqual(oCompSegment_Left.CompLength, fAnchorDepth)) Or (oCompSegment_Right.CompLength < fAnchorDepth And Not CommonConstants.SinglesAreEqual(oCompSegment_Right.CompLength, fAnchorDepth)))) Then
                                                            bLimitationsOccurred = True
                                                            AddWindowLimitation_Soft("Mulling Limitation: Mull " + omull.VisualIndicator + ": Steel stiffener anchoring at head of R.O. without enough flat surface for anchor plate.  The availability and price of this assembly with the selected options will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                                                            bAnchoredAtKneeWallCaseFound_End2 = True
                                                        End If

                                                        If (bAnchoredAtKneeWallCaseFound_End2 = False) Then
                                                            ' When DoLineSegmentsAlign returns True, steepness
                                                            ' is judged from the vertical gap between the right
                                                            ' segment's start and the left segment's end across
                                                            ' the stiffener's Width. When it returns False, the
                                                            ' misaligned-head message is added instead.
                                                            If (CSSharedFunctions.DoLineSegmentsAlign(oCompSegment_Left, oCompSegment_Right)) Then
                                                                Dim sSlopeLimitationString As String = ""
                                                                If (omull.Width > 0) Then
                                                                    ' Angle in degrees = atan(gap / Width) * 180 / pi. A
                                                                    ' gap of 0.05 over Width 0.25 gives atan(0.2), about
                                                                    ' 11.3 degrees, which is above 10 and flagged. The
                                                                    ' same gap over Width 0.5 gives atan(0.1), about 5.7
                                                                    ' degrees, which is above 5 and flagged. No other
                                                                    ' Width value reaches the slope message. The Width >
                                                                    ' 0 test keeps the division defined.
                                                                    Dim fTheNeedyAngle As Single = CSng((Math.Atan(Math.Abs(oCompSegment_Right.StartPoint.Y - oCompSegment_Left.EndPoint.Y) / omull.Width)) * (180 / Math.PI))
                                                                    If (omull.Width = 0.25 And fTheNeedyAngle > 10 And Not CommonConstants.SinglesAreEqual(fTheNeedyAngle, 10)) Then
                                                                        sSlopeLimitationString = "Mulling Limitation: Mull " + omull.VisualIndicator + ": Steel stiffener anchoring at steeply sloped R.O..  The availability and price of this assembly with the selected options will not be guaranteed until reviewed and approved by Milenix."
                                                                    ElseIf (omull.Width = 0.5 And fTheNeedyAngle > 5 And Not CommonConstants.SinglesAreEqual(fTheNeedyAngle, 5)) Then
                                                                        sSlopeLimitationString = "Mulling Limitation: Mull " + omull.VisualIndicator + ": Steel stiffener anchoring at steeply sloped R.O..  The availability and price of this assembly with the selected options will not be guaranteed until reviewed and approved by Milenix."
                                                                    End If
                                                                End If
                                                                ' An empty string means no slope limit was exceeded,
                                                                ' so nothing is added.
                                                                If (sSlopeLimitationString <> "") Then
                                                                    bLimitationsOccurred = True
                                                                    AddWindowLimitation_Soft(sSlopeLimitationString, oCommon)
                                                                    bAnchoredAtKneeWallCaseFound_End2 = True
                                                                End If

                                                            Else
                                                                bLimitationsOccurred = True
                                                                AddWindowLimitation_Soft("Mulling Limitation: Mull " + omull.VisualIndicator + ": Steel mull stiffener anchoring at head of R.O. without enough flat surface for anchor plate.  The availability and price of this assembly with the selected options will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                                                                bAnchoredAtKneeWallCaseFound_End2 = True
                                                            End If
                                                        End If

                                                    End If

                                                End If
                                            End If
                                        End If

                                End Select

' Jump target for mulls whose two ends both end within. It closes this mull's anchor evaluation
' before the enclosing If blocks end.
nofurthereval1:
                            End If
                        End If
                    Next

                    'Limitation for Steel Stiffeners crossing a FieldMull at a Kneewall
                    For Each omull As Mull In eval_mulls
                        ' Applies to factory stiffeners of any type other than Thru that have a
                        ' knee-wall entry. The soft recommendation is always added for them. The
                        ' hard limitation is added as well when the knee wall crosses a field mull
                        ' at End1 or End2.
                        If (dKneeWallMullsAndTheirInfo.ContainsKey(omull) AndAlso factory_mulls.Contains(omull) AndAlso omull.MullType <> MullTypes.Thru) Then
                            bLimitationsOccurred = True
                            AddWindowLimitation_Soft("Mulling Limitation: Mull " + omull.VisualIndicator + ": Milenix recommends that Steel Stiffeners directly touching a Knee Wall should be Field Mulled.  The availability and price of this assembly with the selected options will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                            If (dKneeWallMullsAndTheirInfo(omull).bKneeWallCrossesFieldMullEnd1 Or dKneeWallMullsAndTheirInfo(omull).bKneeWallCrossesFieldMullEnd2) Then
                                AddWindowLimitation_Hard("Steel Mull " + omull.VisualIndicator + " crosses over a Field Mull within the Knee Wall.  Cannot have a Field Mull within a Factory Mulled Assembly.  Please select different mulling options for the Assembly.", oCommon)
                            End If

                        End If
                    Next

                    For Each omull As Mull In eval_mulls
                        ' The Force Mull Break question is looked up by name in
                        ' QuestionsForSelectedOption. The message requires the question and its
                        ' current answer to be visible and the answer's backend name to be exactly
                        ' "Yes".
                        If (factory_mulls.Contains(omull) AndAlso omull.SelectedMullOption Is Nothing = False) Then
                            Dim oMullQuestion As ExtensibleMullQuestion = omull.QuestionsForSelectedOption.Item("Force Mull Break")
                            If (oMullQuestion Is Nothing = False AndAlso oMullQuestion.Visible = True AndAlso oMullQuestion.CurrentAnswer Is Nothing = False AndAlso oMullQuestion.CurrentAnswer.Visible = True AndAlso oMullQuestion.CurrentAnswerBackendName = "Yes") Then
                                bLimitationsOccurred = True
                                AddWindowLimitation_Soft("Mulling Limitation: Mull " + omull.VisualIndicator + ": This Steel Stiffener is set to Force Mull Breaks which prevents spanning across windows and will affect the Steel Stiffener allocations.  The availability and price of this assembly with the selected options will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                            End If
                        End If
                    Next

                    For Each omull As Mull In eval_mulls
                        ' Horizontal factory stiffeners are checked against their top and bottom
                        ' windows combined. The first window that is a corner unit on either side
                        ' triggers one message, and the GoTo to nofurthereval2 skips the remaining
                        ' windows and moves to the next stiffener.
                        If (omull.MullOrientation = MullOrientations.Horizontal AndAlso factory_mulls.Contains(omull)) Then
                            Dim oWindowList As New WindowList()
                            oWindowList.AddRange(omull.TopWindows) : oWindowList.AddRange(omull.BottomWindows)
                            Dim oWin As AWindow
                            For Each oWin In oWindowList
                                If (CSSharedFunctions.CC_IsCornerOnLeftSide(CType(oWin, Window)) Or CSSharedFunctions.CC_IsCornerOnRightSide(CType(oWin, Window))) Then
                                    bLimitationsOccurred = True
                                    AddWindowLimitation_Soft("Mulling Limitation: Mull " + omull.VisualIndicator + ": Milenix does not allow a horizontal steel stiffener on a Corner Unit.  The availability and price of this assembly with a steel stiffener at Mull " + omull.VisualIndicator + " will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                                    GoTo nofurthereval2
                                End If
                            Next
                        End If
nofurthereval2:
                    Next

                    ' Among the horizontal thru stiffeners recorded at aligned 4-way crossings,
                    ' oRepHThruMull gets the smallest StartY and oRepHThruMullTop the largest
                    ' EndY. With a single entry, both are that mull.
                    Dim oRepHThruMull As Mull
                    Dim oRepHThruMullTop As Mull
                    If (aThruMull_4way.Count > 0) Then
                        oRepHThruMull = aThruMull_4way.Item(0)
                        oRepHThruMullTop = aThruMull_4way.Item(0)
                        If (aThruMull_4way.Count > 1) Then
                            For Each omull As Mull In aThruMull_4way
                                If (omull.StartY < oRepHThruMull.StartY) Then
                                    oRepHThruMull = omull
                                End If
                                If (omull.EndY > oRepHThruMullTop.EndY) Then
                                    oRepHThruMullTop = omull
                                End If
                            Next
                        End If
                        ' The recommendation fires when the top-most thru stiffener has a non-thru
                        ' stiffener recorded on its atRight side and is itself in factory_mulls.
                        ' With recorded thru stiffeners ending at EndY 30 and 60, only the one
                        ' ending at 60 is tested.
                        If (aThruMull_3way_via_hTMull_atRight.Contains(oRepHThruMullTop) AndAlso factory_mulls.Contains(oRepHThruMullTop)) Then
                            bLimitationsOccurred = True
                            AddWindowLimitation_Soft("Mulling Limitation: Milenix recommends that when there is a Horizontal Field Steel Stiffener that runs thru a 4-Way Steel Intersection, that the adjoining steel to the top should also be a field mull.  The availability and price of this assembly with the selected options will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                        End If
                    End If

                    Dim oRepVThruMullLeft As Mull
                    Dim oRepVThruMullRight As Mull
                    ' For vertical thru stiffeners at aligned crossings, the leftmost by StartX
                    ' and the rightmost by EndX are chosen. The message needs the leftmost
                    ' recorded in atBottom_left, the rightmost recorded in atBottom_right, and at
                    ' least one of the two in factory_mulls.
                    If (aThruMull_3way_via_vTMull_atTop.Count > 0) Then
                        oRepVThruMullLeft = aThruMull_3way_via_vTMull_atTop.Item(0)
                        oRepVThruMullRight = aThruMull_3way_via_vTMull_atTop.Item(0)
                        If (aThruMull_3way_via_vTMull_atTop.Count > 1) Then
                            For Each omull As Mull In aThruMull_3way_via_vTMull_atTop
                                If (omull.StartX < oRepVThruMullLeft.StartX) Then
                                    oRepVThruMullLeft = omull
                                End If
                                If (omull.EndX > oRepVThruMullRight.EndX) Then
                                    oRepVThruMullRight = omull
                                End If
                            Next
                        End If
                        If ((aThruMull_3way_via_vTMull_atBottom_left.Contains(oRepVThruMullLeft) And aThruMull_3way_via_vTMull_atBottom_right.Contains(oRepVThruMullRight)) AndAlso (factory_mulls.Contains(oRepVThruMullLeft) Or factory_mulls.Contains(oRepVThruMullRight))) Then
                            bLimitationsOccurred = True
                            AddWindowLimitation_Soft("Mulling Limitation: Milenix recommends that when there is a Vertical Field Steel Stiffener that runs thru a 4-Way Steel Intersection, that the adjoining steel on at least one end (Leftmost or Rightmost) should also be a field mull.  The availability and price of this assembly with the selected options will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                        End If
                    End If

                    'In the case of Ultra Inswing Doors and Ultra Casement Product Mulled with Steel Stiffeners.  Do not allow at the selected jamb size.
                    For Each omull As Mull In eval_mulls
                        ' The jamb depth is read from the parent wrapping of the group's first WID
                        ' on every iteration, so every stiffener is judged against the same value.
                        ' WIDs must hold at least one entry.
                        Dim parentwrapping As VSAWrapping = CType(oSMG.WIDs.Item(0).ParentWrapping, VSAWrapping)
                        Dim sCurrentValueJambDepth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(parentwrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
                        ' Frac2Num turns the jamb-depth text into a number. That number is
                        ' compared below against 6.0625 or 6.5625, depending on the door's frame
                        ' thickness.
                        Dim fSelectedJambDepth As Single = CSng(CommonConstants.Frac2Num(sCurrentValueJambDepth))
                        Dim oWindowListUltraCamerf As New WindowList()


                        If (dKneeWallMullsAndTheirInfo.ContainsKey(omull)) Then
                            oWindowListUltraCamerf.AddRange(dKneeWallMullsAndTheirInfo(omull).BottomWindows)
                            oWindowListUltraCamerf.AddRange(dKneeWallMullsAndTheirInfo(omull).TopWindows)
                            oWindowListUltraCamerf.AddRange(dKneeWallMullsAndTheirInfo(omull).LeftWindows)
                            oWindowListUltraCamerf.AddRange(dKneeWallMullsAndTheirInfo(omull).RightWindows)
                        Else
                            oWindowListUltraCamerf.AddRange(omull.BottomWindows)
                            oWindowListUltraCamerf.AddRange(omull.TopWindows)
                            oWindowListUltraCamerf.AddRange(omull.LeftWindows)
                            oWindowListUltraCamerf.AddRange(omull.RightWindows)
                        End If

                        Dim bInwardEntryUltraDoorFound As Boolean = False
                        Dim bUltraCasementProductFound As Boolean = False

                        ' Only windows that pass CC_IsUltra count. An inswing exterior door sets
                        ' the door flag when its frame thickness text is "1 3/4"" with depth above
                        ' 6.0625, or "2 1/4"" with depth above 6.5625. And binds tighter than Or,
                        ' so each thickness is paired with its own limit. A depth of 6.5 trips the
                        ' first pairing but not the second.
                        For Each oAwin As AWindow In oWindowListUltraCamerf
                            If (CSSharedFunctions.CC_IsUltra(CType(oAwin, Window))) Then

                                If (CSSharedFunctions.CC_IsExteriorDoor(CType(oAwin, Window))) Then
                                    Dim sFrameSidesOperationFromUnit As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oAwin, AWindow), "Unit", "Operation", True, "")
                                    Dim sFrameSidesThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oAwin, AWindow), "Unit", "Frame Thickness", True, "")
                                    If (sFrameSidesOperationFromUnit = "Inswing" AndAlso (sFrameSidesThickness = "1 3/4""" And fSelectedJambDepth > 6.0625 Or _
                                            sFrameSidesThickness = "2 1/4""" And fSelectedJambDepth > 6.5625)) Then bInwardEntryUltraDoorFound = True
                                End If

                                ' The casement flag is set by a swinging-door transom whose Model
                                ' contains "Crank Out" or "Push Out", or by any casement product.
                                If (CSSharedFunctions.CC_IsSwingingDoorTransom(CType(oAwin, Window))) Then
                                    Dim sModelTransom As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oAwin, AWindow), "Unit", "Model", True, "")
                                    If (sModelTransom.Contains("Crank Out") Or sModelTransom.Contains("Push Out")) Then bUltraCasementProductFound = True
                                End If

                                If (CSSharedFunctions.CC_IsCasementProduct(CType(oAwin, Window))) Then
                                    bUltraCasementProductFound = True
                                End If


                            End If
                        Next
                        ' Both flags must be found among the same stiffener's neighbours. This
                        ' hard limitation does not set bLimitationsOccurred.
                        If (bInwardEntryUltraDoorFound = True And bUltraCasementProductFound = True) Then
                            AddWindowLimitation_Hard("Mull " + omull.VisualIndicator + ": Steel stiffener not allowed when mixing Ultra Inswing Doors and Ultra Casement Product at the selected Jamb Size.", oCommon)
                        End If
                    Next


                    'In the case of Vistaluxe Non-Free Standing.  Milenix recommends that a limitation is used to inform the User that non-free standing door corners use a Factory Applied Steel Stiffener Mull
                    For Each omull As Mull In eval_mulls
                        ' Runs for factory stiffeners whose type is not Non_Thru. L1 gathers the
                        ' bottom and right neighbours and L2 the top and left ones. The Left and
                        ' Upper counters count L1 members, the Right and Lower counters count L2
                        ' members, and a window present in both lists counts on both sides.
                        If (factory_mulls.Contains(omull) AndAlso omull.MullType <> MullTypes.Non_Thru) Then

                            Dim oFullWindowList As New WindowList
                            Dim oWindowListL1 As New WindowList()
                            Dim oWindowListL2 As New WindowList()
                            If (dKneeWallMullsAndTheirInfo.ContainsKey(omull)) Then
                                oWindowListL1.AddRange(dKneeWallMullsAndTheirInfo(omull).BottomWindows) : oWindowListL1.AddRange(dKneeWallMullsAndTheirInfo(omull).RightWindows)
                                oWindowListL2.AddRange(dKneeWallMullsAndTheirInfo(omull).TopWindows) : oWindowListL2.AddRange(dKneeWallMullsAndTheirInfo(omull).LeftWindows)
                            Else
                                oWindowListL1.AddRange(omull.BottomWindows) : oWindowListL1.AddRange(omull.RightWindows)
                                oWindowListL2.AddRange(omull.TopWindows) : oWindowListL2.AddRange(omull.LeftWindows)
                            End If
                            oFullWindowList.AddRange(oWindowListL1)
                            oFullWindowList.AddRange(oWindowListL2)

                            Dim iNumLeftExtDoors, iNumRightExtDoors, iNumLeftExtDoors_AllStat, iNumRightExtDoors_AllStat, iNumUpperSHTH, iNumLowerSHTH As Integer
                            iNumLeftExtDoors = 0 : iNumRightExtDoors = 0 : iNumLeftExtDoors_AllStat = 0 : iNumRightExtDoors_AllStat = 0 : iNumUpperSHTH = 0 : iNumLowerSHTH = 0

                            For Each oAwin As AWindow In oFullWindowList
                                ' Doors count only when bIsVistaLuxe is True, which excludes
                                ' complementary products. Stationary (CC_IsAllStat) doors go to
                                ' the _AllStat counters and the others to the plain counters. Hung
                                ' units are counted regardless of that product test.
                                Dim bIsVistaLuxe As Boolean = (CSSharedFunctions.CC_IsVistaLuxe(CType(oAwin, Window)) AndAlso CSSharedFunctions.CC_IsComplementaryProducts(CType(oAwin, Window)) = False)
                                Dim bIsExtDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(CType(oAwin, Window))
                                Dim bIsAllStat As Boolean = CSSharedFunctions.CC_IsAllStat(CType(oAwin, Window))
                                Dim bIsDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(CType(oAwin, Window))
                                Dim bIsSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(CType(oAwin, Window))
                                Dim bIsDoubleSingleHungStudio As Boolean = CSSharedFunctions.CC_IsDoubleSingleHungStudio(CType(oAwin, Window))
                                If (bIsExtDoor = True AndAlso bIsVistaLuxe = True) Then
                                    If (bIsAllStat) Then
                                        If (oWindowListL1.Contains(oAwin)) Then iNumLeftExtDoors_AllStat += 1
                                        If (oWindowListL2.Contains(oAwin)) Then iNumRightExtDoors_AllStat += 1
                                    Else
                                        If (oWindowListL1.Contains(oAwin)) Then iNumLeftExtDoors += 1
                                        If (oWindowListL2.Contains(oAwin)) Then iNumRightExtDoors += 1
                                    End If
                                End If
                                If (bIsDoubleHung = True Or bIsSingleHung = True Or bIsDoubleSingleHungStudio = True) Then
                                    If (oWindowListL1.Contains(oAwin)) Then iNumUpperSHTH += 1
                                    If (oWindowListL2.Contains(oAwin)) Then iNumLowerSHTH += 1
                                End If
                            Next
                            ' Counts are gathered for every qualifying stiffener but acted on only
                            ' for vertical ones. Stationary doors on both sides give the soft
                            ' message; otherwise doors of any kind on both sides give a
                            ' manufacturer note. Example: one stationary door in L1 and one
                            ' operating door in L2 fails the first test (L2 has 0 stationary
                            ' doors) and passes the second (1 and 1).
                            If (omull.MullOrientation = MullOrientations.Vertical) Then
                                If (iNumLeftExtDoors_AllStat > 0 And iNumRightExtDoors_AllStat > 0) Then
                                    bLimitationsOccurred = True 'This is really not a limitation, but it is easier to insert these types of notes into the window Report for separation of the legal verbage OUTSIDE of the manufacturing note block.
                                    AddWindowLimitation_Soft("Mulling Limitation: Mull " + omull.VisualIndicator + ": Milenix recommends that Steel Stiffeners between Stationary VistaLuxe Door Units should be Factory Mulled due to risk of damaging door components while removing and reinstalling parts during installation which could compromise performance.  The availability and price of this assembly with the selected options will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                                ElseIf (iNumLeftExtDoors_AllStat + iNumLeftExtDoors > 0 And iNumRightExtDoors_AllStat + iNumRightExtDoors > 0) Then
                                    AddWindowLimitation_ManufacturerNote("Mull " + omull.VisualIndicator + ": Milenix recommends that Steel Stiffeners between VistaLuxe Door Units should be Factory Mulled due to risk of damaging door components while removing and reinstalling parts during installation which could compromise performance.  The availability and price of this assembly with the selected options will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                                End If
                                ' This test is independent of the door tests. At least one hung
                                ' unit in each list adds its own soft message, so a stiffener can
                                ' receive both a door entry and a hung-unit entry.
                                If (iNumUpperSHTH > 0 And iNumLowerSHTH > 0) Then
                                    bLimitationsOccurred = True
                                    AddWindowLimitation_Soft("Mulling Limitation: Mull " + omull.VisualIndicator + ": Milenix recommends that Steel Stiffeners between Double/Single Hung Units should be Factory Mulled due to risk of damaging window components while removing and reinstalling parts during installation which could compromise performance.  The availability and price of this assembly with the selected options will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                                End If
                            End If

                        End If
                    Next

                End If

            End If
        End If

        ' True when any branch above added a soft limitation. Hard limitations and manufacturer
        ' notes show up only through the entries they added.
        Return bLimitationsOccurred
    End Function

#End Region

End Class
