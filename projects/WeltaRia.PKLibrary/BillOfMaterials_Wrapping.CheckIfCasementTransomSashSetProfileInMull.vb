' Three private predicates decide how a Mull is treated for wrapping by looking at the units
' attached to its sides. Each one first returns False when CheckIfInswingDoorMull_InteriorCovers
' accepts the mull. Otherwise it walks the left and right windows of a vertical mull, or the top
' and bottom windows of a horizontal one. Unit answers come from GetQuestionCurrentBackEndValue,
' and the two profile checks also read the prefixed profile from
' WoodAddExtensionJambParts_GetUnitProfileWithPrefix. Inside the loops a result flag is only ever
' raised to True, so one matching unit decides the answer and later units cannot undo it.
' CheckIfCasementAwningMull reuses CheckIfCasementTransomDirectSetProfileInMull in its fallback
' and can afterwards clear its own result for horizontal mulls that sit over a door.
Option Strict Off

Imports System.Data.OleDb
Imports System.Linq
Imports System.Collections.Generic
Imports System.Math
Imports ZALDETIA.DataLayer
Imports WeltaRia

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region "Wrapping Code Modules"

    ''' <summary>
    ''' Returns True when some unit beside the mull carries a sash-set profile and neither that unit
    ''' nor the first unit on the opposite side is an exterior or sliding door. Mulls whose
    ''' orientation is neither Vertical nor Horizontal return False, as do mulls rejected by the
    ''' interior-cover test.
    ''' </summary>
    Private Function CheckIfCasementTransomSashSetProfileInMull(ByVal oMull As Mull) As Boolean
        Dim bIsCasementTransomSashSetProfile As Boolean = False

        If CheckIfInswingDoorMull_InteriorCovers(oMull) = False Then

            ' Each side has its own loop variable and strings, and these are overwritten on every
            ' iteration, so nothing carries over from one unit to the next.
            Dim oAWindow As AWindow
            Dim sFrameTypeMBValue, sProfileConfigMBValue As String

            Dim oAWindow2 As AWindow
            Dim sFrameTypeMBValue2, sProfileConfigMBValue2 As String

            Dim oAWindow3 As AWindow
            Dim sFrameTypeMBValue3, sProfileConfigMBValue3 As String

            Dim oAWindow4 As AWindow
            Dim sFrameTypeMBValue4, sProfileConfigMBValue4 As String

            If oMull.MullOrientation = MullOrientations.Vertical Then
                For Each oAWindow In oMull.LeftWindows()
                    ' The profile is searched with Contains, so a code such as 706 matches
                    ' anywhere inside the prefixed value.
                    sProfileConfigMBValue = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oAWindow)

                    sFrameTypeMBValue = GetQuestionCurrentBackEndValue(oAWindow, "Unit", "Frame Type")

                    ' Integer flags hold 1 or 0 so that the bitwise And below is nonzero only when
                    ' both are 1.
                    Dim bExteriorDoor, bSlidingDoor As Integer

                    ' The neighbour compared against is always the first right window, not a
                    ' partner matched to the current unit. The flag is 0 if this unit or that
                    ' neighbour is an exterior door, or if the first right window is Nothing.
                    If CC_IsExteriorDoor(oAWindow) = False AndAlso Not oMull.RightWindows(0) Is Nothing Then
                        If CC_IsExteriorDoor(oMull.RightWindows(0)) = False Then
                            bExteriorDoor = 1
                        Else
                            bExteriorDoor = 0
                        End If
                    Else
                        bExteriorDoor = 0
                    End If

                    ' Same pairing rule for sliding doors: the flag is 1 only when neither this
                    ' unit nor the first right window is a sliding door.
                    If CC_IsSlidingDoor(oAWindow) = False AndAlso Not oMull.RightWindows(0) Is Nothing Then
                        If CC_IsSlidingDoor(oMull.RightWindows(0)) = False Then
                            bSlidingDoor = 1
                        Else
                            bSlidingDoor = 0
                        End If
                    Else
                        bSlidingDoor = 0
                    End If

                    ' And binds tighter than Or, so the text test reads as (706 and frame type
                    ' exactly Sash Set) or SPSS or MDSS. Example: with both flags 1, a profile
                    ' containing 706 and frame type Sash Set gives 1 And 1 = 1, then True. With
                    ' frame type Direct Set the 706 term fails, and only SPSS or MDSS can still
                    ' match. AndAlso skips the string tests whenever either flag is 0.
                    If (bExteriorDoor And bSlidingDoor) <> 0 AndAlso (sProfileConfigMBValue.Contains("706") And sFrameTypeMBValue = "Sash Set" Or sProfileConfigMBValue.Contains("SPSS") Or sProfileConfigMBValue.Contains("MDSS")) Then
                        bIsCasementTransomSashSetProfile = True
                    End If

                Next

                ' Right units are tested against the first left window, mirroring the left-side
                ' loop.
                For Each oAWindow2 In oMull.RightWindows()
                    sProfileConfigMBValue2 = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oAWindow2)
                    sFrameTypeMBValue2 = GetQuestionCurrentBackEndValue(oAWindow2, "Unit", "Frame Type")

                    Dim bExteriorDoor2, bSlidingDoor2 As Integer

                    If CC_IsExteriorDoor(oAWindow2) = False AndAlso oMull.LeftWindows(0) IsNot Nothing Then
                        If CC_IsExteriorDoor(oMull.LeftWindows(0)) = False Then
                            bExteriorDoor2 = 1
                        Else
                            bExteriorDoor2 = 0
                        End If
                    Else
                        bExteriorDoor2 = 0
                    End If

                    If CC_IsSlidingDoor(oAWindow2) = False AndAlso oMull.LeftWindows(0) IsNot Nothing Then
                        If CC_IsSlidingDoor(oMull.LeftWindows(0)) = False Then
                            bSlidingDoor2 = 1
                        Else
                            bSlidingDoor2 = 0
                        End If
                    Else
                        bSlidingDoor2 = 0
                    End If

                    If (bExteriorDoor2 And bSlidingDoor2) <> 0 AndAlso (sProfileConfigMBValue2.Contains("706") And sFrameTypeMBValue2 = "Sash Set" Or sProfileConfigMBValue2.Contains("SPSS") Or sProfileConfigMBValue2.Contains("MDSS")) Then
                        bIsCasementTransomSashSetProfile = True
                    End If

                Next

            ElseIf oMull.MullOrientation = MullOrientations.Horizontal Then

                ' For a horizontal mull, top units are paired with the first bottom window and
                ' bottom units with the first top window; otherwise the rules match the vertical
                ' case.
                For Each oAWindow3 In oMull.TopWindows()
                    sProfileConfigMBValue3 = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oAWindow3)
                    sFrameTypeMBValue3 = GetQuestionCurrentBackEndValue(oAWindow3, "Unit", "Frame Type")

                    Dim bExteriorDoor3, bSlidingDoor3 As Integer

                    If CC_IsExteriorDoor(oAWindow3) = False AndAlso oMull.BottomWindows(0) IsNot Nothing Then
                        If CC_IsExteriorDoor(oMull.BottomWindows(0)) = False Then
                            bExteriorDoor3 = 1
                        Else
                            bExteriorDoor3 = 0
                        End If
                    Else
                        bExteriorDoor3 = 0
                    End If

                    If CC_IsSlidingDoor(oAWindow3) = False AndAlso oMull.BottomWindows(0) IsNot Nothing Then
                        If CC_IsSlidingDoor(oMull.BottomWindows(0)) = False Then
                            bSlidingDoor3 = 1
                        Else
                            bSlidingDoor3 = 0
                        End If
                    Else
                        bSlidingDoor3 = 0
                    End If

                    If (bExteriorDoor3 And bSlidingDoor3) <> 0 AndAlso (sProfileConfigMBValue3.Contains("706") And sFrameTypeMBValue3 = "Sash Set" Or sProfileConfigMBValue3.Contains("SPSS") Or sProfileConfigMBValue3.Contains("MDSS")) Then
                        bIsCasementTransomSashSetProfile = True
                    End If

                Next

                ' Not x Is Nothing in the conditions below means the same as the IsNot Nothing
                ' used in the top loop.
                For Each oAWindow4 In oMull.BottomWindows()
                    sProfileConfigMBValue4 = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oAWindow4)
                    sFrameTypeMBValue4 = GetQuestionCurrentBackEndValue(oAWindow4, "Unit", "Frame Type")

                    Dim bExteriorDoor4, bSlidingDoor4 As Integer

                    If CC_IsExteriorDoor(oAWindow4) = False AndAlso Not oMull.TopWindows(0) Is Nothing Then
                        If CC_IsExteriorDoor(oMull.TopWindows(0)) = False Then
                            bExteriorDoor4 = 1
                        Else
                            bExteriorDoor4 = 0
                        End If
                    Else
                        bExteriorDoor4 = 0
                    End If

                    If CC_IsSlidingDoor(oAWindow4) = False AndAlso Not oMull.TopWindows(0) Is Nothing Then
                        If CC_IsSlidingDoor(oMull.TopWindows(0)) = False Then
                            bSlidingDoor4 = 1
                        Else
                            bSlidingDoor4 = 0
                        End If
                    Else
                        bSlidingDoor4 = 0
                    End If

                    If (bExteriorDoor4 And bSlidingDoor4) <> 0 AndAlso (sProfileConfigMBValue4.Contains("706") And sFrameTypeMBValue4 = "Sash Set" Or sProfileConfigMBValue4.Contains("SPSS") Or sProfileConfigMBValue4.Contains("MDSS")) Then
                        bIsCasementTransomSashSetProfile = True
                    End If

                Next

            End If

        End If

        ' There is no early exit: every unit on both sides is inspected even after a match, and
        ' the flag is never reset to False.
        Return bIsCasementTransomSashSetProfile

    End Function

    ''' <summary>
    ''' Same structure and door pairing as the sash-set check, differing only in the profile test,
    ''' which here looks for direct-set profiles. The result is False when no unit passes, and for
    ''' orientations other than Vertical or Horizontal.
    ''' </summary>
    Private Function CheckIfCasementTransomDirectSetProfileInMull(ByVal oMull As Mull) As Boolean
        Dim bIsCasementTransomDirectSetProfile As Boolean = False

        If CheckIfInswingDoorMull_InteriorCovers(oMull) = False Then

            Dim oAWindow As AWindow
            Dim sFrameTypeMBValue, sProfileConfigMBValue As String

            Dim oAWindow2 As AWindow
            Dim sFrameTypeMBValue2, sProfileConfigMBValue2 As String

            Dim oAWindow3 As AWindow
            Dim sFrameTypeMBValue3, sProfileConfigMBValue3 As String

            Dim oAWindow4 As AWindow
            Dim sFrameTypeMBValue4, sProfileConfigMBValue4 As String

            If oMull.MullOrientation = MullOrientations.Vertical Then
                For Each oAWindow In oMull.LeftWindows()
                    sProfileConfigMBValue = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oAWindow)

                    sFrameTypeMBValue = GetQuestionCurrentBackEndValue(oAWindow, "Unit", "Frame Type")

                    Dim bExteriorDoor, bSlidingDoor As Integer

                    If CC_IsExteriorDoor(oAWindow) = False AndAlso Not oMull.RightWindows(0) Is Nothing Then
                        If CC_IsExteriorDoor(oMull.RightWindows(0)) = False Then
                            bExteriorDoor = 1
                        Else
                            bExteriorDoor = 0
                        End If
                    Else
                        bExteriorDoor = 0
                    End If

                    If CC_IsSlidingDoor(oAWindow) = False AndAlso Not oMull.RightWindows(0) Is Nothing Then
                        If CC_IsSlidingDoor(oMull.RightWindows(0)) = False Then
                            bSlidingDoor = 1
                        Else
                            bSlidingDoor = 0
                        End If
                    Else
                        bSlidingDoor = 0
                    End If

                    ' Frame type uses Contains rather than equality, so any frame type containing
                    ' Direct Set qualifies together with a 706 profile. UCDS, WCDS, UCBDS and UODS
                    ' may appear anywhere in the profile, but CCDS must be the whole string, so a
                    ' profile with extra characters around CCDS does not match.
                    If (bExteriorDoor And bSlidingDoor) <> 0 AndAlso (sProfileConfigMBValue.Contains("706") And sFrameTypeMBValue.Contains("Direct Set") Or sProfileConfigMBValue.Contains("UCDS") Or _
                            sProfileConfigMBValue.Contains("WCDS") Or sProfileConfigMBValue.Contains("UCBDS") Or sProfileConfigMBValue.Contains("UODS") Or sProfileConfigMBValue = "CCDS") Then
                        bIsCasementTransomDirectSetProfile = True
                    End If

                Next

                For Each oAWindow2 In oMull.RightWindows()
                    sProfileConfigMBValue2 = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oAWindow2)
                    sFrameTypeMBValue2 = GetQuestionCurrentBackEndValue(oAWindow2, "Unit", "Frame Type")

                    Dim bExteriorDoor2, bSlidingDoor2 As Integer

                    If CC_IsExteriorDoor(oAWindow2) = False AndAlso oMull.LeftWindows(0) IsNot Nothing Then
                        If CC_IsExteriorDoor(oMull.LeftWindows(0)) = False Then
                            bExteriorDoor2 = 1
                        Else
                            bExteriorDoor2 = 0
                        End If
                    Else
                        bExteriorDoor2 = 0
                    End If

                    If CC_IsSlidingDoor(oAWindow2) = False AndAlso oMull.LeftWindows(0) IsNot Nothing Then
                        If CC_IsSlidingDoor(oMull.LeftWindows(0)) = False Then
                            bSlidingDoor2 = 1
                        Else
                            bSlidingDoor2 = 0
                        End If
                    Else
                        bSlidingDoor2 = 0
                    End If

                    ' Right-side units are checked against the first left window, using the same
                    ' direct-set profile test.
                    If (bExteriorDoor2 And bSlidingDoor2) <> 0 AndAlso (sProfileConfigMBValue2.Contains("706") And sFrameTypeMBValue2.Contains("Direct Set") Or sProfileConfigMBValue2.Contains("UCDS") Or _
                            sProfileConfigMBValue2.Contains("WCDS") Or sProfileConfigMBValue2.Contains("UCBDS") Or sProfileConfigMBValue2.Contains("UODS") Or sProfileConfigMBValue2 = "CCDS") Then
                        bIsCasementTransomDirectSetProfile = True
                    End If

                Next

            ElseIf oMull.MullOrientation = MullOrientations.Horizontal Then

                ' Top units are paired with the first bottom window.
                For Each oAWindow3 In oMull.TopWindows()
                    sProfileConfigMBValue3 = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oAWindow3)
                    sFrameTypeMBValue3 = GetQuestionCurrentBackEndValue(oAWindow3, "Unit", "Frame Type")

                    Dim bExteriorDoor3, bSlidingDoor3 As Integer

                    If CC_IsExteriorDoor(oAWindow3) = False AndAlso oMull.BottomWindows(0) IsNot Nothing Then
                        If CC_IsExteriorDoor(oMull.BottomWindows(0)) = False Then
                            bExteriorDoor3 = 1
                        Else
                            bExteriorDoor3 = 0
                        End If
                    Else
                        bExteriorDoor3 = 0
                    End If

                    If CC_IsSlidingDoor(oAWindow3) = False AndAlso oMull.BottomWindows(0) IsNot Nothing Then
                        If CC_IsSlidingDoor(oMull.BottomWindows(0)) = False Then
                            bSlidingDoor3 = 1
                        Else
                            bSlidingDoor3 = 0
                        End If
                    Else
                        bSlidingDoor3 = 0
                    End If

                    If (bExteriorDoor3 And bSlidingDoor3) <> 0 AndAlso (sProfileConfigMBValue3.Contains("706") And sFrameTypeMBValue3.Contains("Direct Set") Or sProfileConfigMBValue3.Contains("UCDS") Or _
                            sProfileConfigMBValue3.Contains("WCDS") Or sProfileConfigMBValue3.Contains("UCBDS") Or sProfileConfigMBValue3.Contains("UODS") Or sProfileConfigMBValue3 = "CCDS") Then
                        bIsCasementTransomDirectSetProfile = True
                    End If

                Next

                ' Bottom units are paired with the first top window.
                For Each oAWindow4 In oMull.BottomWindows()
                    sProfileConfigMBValue4 = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oAWindow4)
                    sFrameTypeMBValue4 = GetQuestionCurrentBackEndValue(oAWindow4, "Unit", "Frame Type")

                    Dim bExteriorDoor4, bSlidingDoor4 As Integer

                    If CC_IsExteriorDoor(oAWindow4) = False AndAlso Not oMull.TopWindows(0) Is Nothing Then
                        If CC_IsExteriorDoor(oMull.TopWindows(0)) = False Then
                            bExteriorDoor4 = 1
                        Else
                            bExteriorDoor4 = 0
                        End If
                    Else
                        bExteriorDoor4 = 0
                    End If

                    If CC_IsSlidingDoor(oAWindow4) = False AndAlso Not oMull.TopWindows(0) Is Nothing Then
                        If CC_IsSlidingDoor(oMull.TopWindows(0)) = False Then
                            bSlidingDoor4 = 1
                        Else
                            bSlidingDoor4 = 0
                        End If
                    Else
                        bSlidingDoor4 = 0
                    End If

                    If (bExteriorDoor4 And bSlidingDoor4) <> 0 AndAlso (sProfileConfigMBValue4.Contains("706") And sFrameTypeMBValue4.Contains("Direct Set") Or sProfileConfigMBValue4.Contains("UCDS") Or _
                            sProfileConfigMBValue4.Contains("WCDS") Or sProfileConfigMBValue4.Contains("UCBDS") Or sProfileConfigMBValue4.Contains("UODS") Or sProfileConfigMBValue4 = "CCDS") Then
                        bIsCasementTransomDirectSetProfile = True
                    End If

                Next

            End If

        End If

        Return bIsCasementTransomDirectSetProfile

    End Function

    ''' <summary>
    ''' Decides whether the mull touches a casement, awning or casement bay unit, or a unit modelled
    ''' as Match Crank Out Profile or Match Push Out Profile that is not direct set. Unlike the
    ''' profile checks, it ignores door status while scanning the mull's own sides. It may then
    ''' widen the search to a sub-mull group, or narrow the result for horizontal mulls.
    ''' </summary>
    Private Function CheckIfCasementAwningMull(ByVal oMull As Mull) As Boolean

        Dim bCasementAwning As Boolean = False

        ' An interior-cover inswing door mull skips everything, including the fallback and the
        ' door override, and returns False.
        If CheckIfInswingDoorMull_InteriorCovers(oMull) = False Then

            Dim oAWindow As AWindow
            Dim sFrameTypeMBValue As String

            Dim oAWindow2 As AWindow
            Dim sFrameTypeMBValue2 As String

            Dim oAWindow3 As AWindow
            Dim sFrameTypeMBValue3 As String

            Dim oAWindow4 As AWindow
            Dim sFrameTypeMBValue4 As String

            ' Each unit is judged on its own here; no comparison with the opposite side is made.
            If oMull.MullOrientation = MullOrientations.Vertical Then
                For Each oAWindow In oMull.LeftWindows()

                    sFrameTypeMBValue = GetQuestionCurrentBackEndValue(oAWindow, "Unit", "Frame Type")

                    ' The type checks use non-short-circuit Or, so all three run for every unit.
                    ' If they fail, the Model answer is fetched twice and compared with the two
                    ' match-profile names. The frame-type exclusion then rejects, for example, a
                    ' Match Crank Out Profile unit whose frame type contains Direct Set.
                    If CC_IsCasement(oAWindow) Or CC_IsAwning(oAWindow) Or CC_IsCasementBay(oAWindow) Then
                        bCasementAwning = True

                    ElseIf (GetQuestionCurrentBackEndValue(oAWindow, "Unit", "Model") = "Match Crank Out Profile" Or GetQuestionCurrentBackEndValue(oAWindow, "Unit", "Model") = "Match Push Out Profile") And Not sFrameTypeMBValue.Contains("Direct Set") Then
                        bCasementAwning = True

                    End If

                Next

                For Each oAWindow2 In oMull.RightWindows()

                    sFrameTypeMBValue2 = GetQuestionCurrentBackEndValue(oAWindow2, "Unit", "Frame Type")

                    If CC_IsCasement(oAWindow2) Or CC_IsAwning(oAWindow2) Or CC_IsCasementBay(oAWindow2) Then
                        bCasementAwning = True

                    ElseIf (GetQuestionCurrentBackEndValue(oAWindow2, "Unit", "Model") = "Match Crank Out Profile" Or GetQuestionCurrentBackEndValue(oAWindow2, "Unit", "Model") = "Match Push Out Profile") And Not sFrameTypeMBValue2.Contains("Direct Set") Then
                        bCasementAwning = True

                    End If

                Next

            ElseIf oMull.MullOrientation = MullOrientations.Horizontal Then

                ' Horizontal mulls apply the same per-unit test to the top and bottom windows.
                For Each oAWindow3 In oMull.TopWindows()

                    sFrameTypeMBValue3 = GetQuestionCurrentBackEndValue(oAWindow3, "Unit", "Frame Type")

                    If CC_IsCasement(oAWindow3) Or CC_IsAwning(oAWindow3) Or CC_IsCasementBay(oAWindow3) Then
                        bCasementAwning = True

                    ElseIf (GetQuestionCurrentBackEndValue(oAWindow3, "Unit", "Model") = "Match Crank Out Profile" Or GetQuestionCurrentBackEndValue(oAWindow3, "Unit", "Model") = "Match Push Out Profile") And Not sFrameTypeMBValue3.Contains("Direct Set") Then
                        bCasementAwning = True

                    End If

                Next

                For Each oAWindow4 In oMull.BottomWindows()

                    sFrameTypeMBValue4 = GetQuestionCurrentBackEndValue(oAWindow4, "Unit", "Frame Type")

                    If CC_IsCasement(oAWindow4) Or CC_IsAwning(oAWindow4) Or CC_IsCasementBay(oAWindow4) Then
                        bCasementAwning = True

                    ElseIf (GetQuestionCurrentBackEndValue(oAWindow4, "Unit", "Model") = "Match Crank Out Profile" Or GetQuestionCurrentBackEndValue(oAWindow4, "Unit", "Model") = "Match Push Out Profile") And Not sFrameTypeMBValue4.Contains("Direct Set") Then
                        bCasementAwning = True

                    End If

                Next

            End If


            ' Fallback when no side unit matched. Plain And evaluates all four checks even when
            ' bCasementAwning is already True. The fallback proceeds only when the mull is also
            ' not a direct-set transom, not an interior-cover inswing door mull and not an
            ' outswing door mull. This branch runs for any orientation, including ones the loops
            ' above skipped.
            If bCasementAwning = False And CheckIfCasementTransomDirectSetProfileInMull(oMull) = False And CheckIfInswingDoorMull_InteriorCovers(oMull) = False And CheckIfOutswingDoorMull(oMull) = False Then

                ' Windows are gathered in top, bottom, left, right order, so the first entry is
                ' the first top window when one exists, otherwise the first bottom, left or right
                ' window.
                Dim oWindowList As New WindowList
                oWindowList.AddRange(oMull.TopWindows)
                oWindowList.AddRange(oMull.BottomWindows)
                oWindowList.AddRange(oMull.LeftWindows)
                oWindowList.AddRange(oMull.RightWindows)

                ' An empty list or a Nothing first entry leaves the result False.
                If (oWindowList.Count > 0) AndAlso (Not oWindowList(0) Is Nothing) Then
                    ' Only that first window's sub-mull group is used. The per-unit test is
                    ' repeated over every window in the group's WIDs, so a casement elsewhere in
                    ' the group can make the result True.
                    Dim oSMG As SubMullGroup = GetSMGFromWindow(oWindowList(0))

                    Dim oAWindow5 As AWindow
                    Dim sFrameTypeMBValue5 As String

                    For Each oAWindow5 In oSMG.WIDs

                        sFrameTypeMBValue5 = GetQuestionCurrentBackEndValue(oAWindow5, "Unit", "Frame Type")

                        If CC_IsCasement(oAWindow5) Or CC_IsAwning(oAWindow5) Or CC_IsCasementBay(oAWindow5) Then
                            bCasementAwning = True

                        ElseIf (GetQuestionCurrentBackEndValue(oAWindow5, "Unit", "Model") = "Match Crank Out Profile" Or GetQuestionCurrentBackEndValue(oAWindow5, "Unit", "Model") = "Match Push Out Profile") And Not sFrameTypeMBValue5.Contains("Direct Set") Then
                            bCasementAwning = True

                        End If

                    Next

                End If

            ElseIf bCasementAwning = True And oMull.MullOrientation = MullOrientations.Horizontal Then

                ' Door override, reached only when a side unit already made the result True for a
                ' horizontal mull. Any bottom window that is an exterior or sliding door turns the
                ' result back to False, even if the match came from a top unit. Vertical mulls
                ' never get this override.
                Dim oAWindow6 As AWindow

                For Each oAWindow6 In oMull.BottomWindows()
                    If CC_IsExteriorDoor(oAWindow6) Or CC_IsSlidingDoor(oAWindow6) Then
                        bCasementAwning = False
                    End If
                Next

            End If

        End If

        ' True when a side unit or the sub-mull group fallback matched, unless the horizontal door
        ' override cleared it.
        Return bCasementAwning

    End Function

#End Region

End Class
