' Private Boolean checks for BillOfMaterials_Wrapping that decide whether the windows joined by a
' mull, or by the sub-mull group around the first window in Common, match particular product
' setups. Each check reads window answers through
' CSSharedFunctions.GetQuestionCurrentBackEndValue, CustomString or the WoodAddExtensionJambParts
' helpers. Orientation picks the sides to inspect: left and right for a horizontal mull, top and
' bottom for a vertical one. Most checks return True at the first match, while a few set a flag
' and keep scanning. The checks share no state and can be called in any order.
Imports WeltaRia
Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Searches the sub-mull group of the first window in Common, not just one mull. Only vertical
    ''' mulls count, and only the windows above each. It returns True at the first window whose
    ''' Hinging back-end value is non-empty and not "S", and whose product name lacks "Picture". For
    ''' example, Hinging "L" on a casement product returns True, while "S" or an empty answer is
    ''' skipped. If no vertical mull qualifies, the result is False.
    ''' </summary>
    Private Function CheckIfActiveCasementAwningMulledAbove(ByVal Common As VSACommon) As Boolean
        Dim bReturn As Boolean = False
        ' Common.Windows must hold at least one window, because the group is located from index 0.
        Dim smg As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))

        For Each oMull As Mull In smg.Mulls
            If oMull.MullOrientation = MullOrientations.Vertical Then
                For Each oWindow As AWindow In oMull.TopWindows
                    Dim CasType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
                    Dim ProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
                    ' Contains is case-sensitive, so a product name with "picture" in lower case
                    ' still passes this test.
                    If CasType.Length > 0 And CasType <> "S" And Not ProductName.Contains("Picture") Then
                        Return True
                    End If
                Next
            End If
        Next
        Return bReturn
    End Function

    ''' <summary>
    ''' Returns True only when both sides of the mull hold a qualifying window. A window qualifies
    ''' when its SeriesName is exactly "Heritage Series" and its Clad Profile back-end value is
    ''' "Yes". Each side adds at most 1, so iCasements stays between 0 and 2. For example, a
    ''' horizontal mull with left Heritage/Yes and right Heritage/No gives 1, so the result is
    ''' False.
    ''' </summary>
    Private Function CheckIfCladProfileCasementMull(ByVal oMull As Mull) As Boolean
        Dim bReturn As Boolean = False
        Dim iCasements As Integer = 0
        ' The mull must first pass at least one of the three casement checks. Because Or is used,
        ' all three are always evaluated. A mull that passes none leaves iCasements at 0.
        If CheckIfCasementAwningMull(oMull) Or CheckIfCasementTransomDirectSetProfileInMull(oMull) Or CheckIfCasementTransomSashSetProfileInMull(oMull) Then
            If oMull.MullOrientation = MullOrientations.Horizontal Then
                For Each oWindow As AWindow In oMull.LeftWindows
                    Dim ladProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile")
                    If oWindow.SeriesName = "Heritage Series" And ladProfile = "Yes" Then
                        iCasements = iCasements + 1
                        ' Leaving the loop on the first hit keeps several qualifying windows on
                        ' one side from adding up to 2 by themselves.
                        Exit For
                    End If
                Next

                For Each oWindow As AWindow In oMull.RightWindows
                    Dim ladProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile")
                    If oWindow.SeriesName = "Heritage Series" And ladProfile = "Yes" Then
                        iCasements = iCasements + 1
                        Exit For
                    End If
                Next
            ElseIf oMull.MullOrientation = MullOrientations.Vertical Then
                For Each oWindow As AWindow In oMull.TopWindows
                    Dim ladProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile")
                    If oWindow.SeriesName = "Heritage Series" And ladProfile = "Yes" Then
                        iCasements = iCasements + 1
                        Exit For
                    End If
                Next
                For Each oWindow As AWindow In oMull.BottomWindows
                    Dim ladProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile")
                    If oWindow.SeriesName = "Heritage Series" And ladProfile = "Yes" Then
                        iCasements = iCasements + 1
                        Exit For
                    End If
                Next
            End If
        End If
        ' Two means one qualifying window on each side of the mull.
        If iCasements >= 2 Then bReturn = True

        Return bReturn
    End Function

    ''' <summary>
    ''' Pools the windows from all four sides, whatever the orientation, only to find a starting
    ''' window. It then scans every window in that window's sub-mull group. So the answer describes
    ''' the whole group: any window with a Model back-end value containing "Push Out" gives True. A
    ''' mull with no windows gives False.
    ''' </summary>
    Private Function CheckIfPushOutMull(ByVal oMull As Mull) As Boolean
        Dim units As New WindowList
        Dim bReturn As Boolean = False
        'sets mull windows into winlist
        units.AddRange(oMull.TopWindows)
        units.AddRange(oMull.BottomWindows)
        units.AddRange(oMull.LeftWindows)
        units.AddRange(oMull.RightWindows)
        If units.Count > 0 Then
            ' Guards against an empty first slot before the group is looked up. Only units(0) is
            ' checked, so a null there gives False even if other entries exist.
            If Not units(0) Is Nothing Then
                Dim smg As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(units(0))
                For Each oWindow As AWindow In smg.WIDs
                    Dim BackEndValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
                    Dim Head As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model").Contains("Push Out")
                    If BackEndValue.Contains("Push Out") Then
                        Return True
                    End If
                Next
            End If
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' Returns True when any window on the sides matching the orientation is recognised by one of
    ''' the six CC_Is hung helpers. Failing that, it also returns True when the window has a visible
    ''' Profile question whose current value contains "DH" or "134". For example, a visible Profile
    ''' of "134 Frame" returns True, but the same value on a hidden question is ignored.
    ''' Orientations other than horizontal or vertical give False.
    ''' </summary>
    Private Function CheckIfDoubleHungMull(ByVal oMull As Mull) As Boolean
        Dim bReturn As Boolean = False
        If oMull.MullOrientation = MullOrientations.Horizontal Then
            For Each oWindow As AWindow In oMull.LeftWindows
                Dim lProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
                If CSSharedFunctions.CC_IsDoubleHung(oWindow) Or CSSharedFunctions.CC_IsSingleHung(oWindow) Or CSSharedFunctions.CC_IsDoubleHungStudio(oWindow) _
                    Or CSSharedFunctions.CC_IsSingleHungStudio(oWindow) Or CSSharedFunctions.CC_IsDoubleSingleHungStudio(oWindow) Or CSSharedFunctions.CC_IsDoubleHungBay(oWindow) Then
                    Return True
                Else
                    ' The Profile question may be absent, so it is tested for Nothing before
                    ' Visible or CurrentStringValue is read.
                    If Not oWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing Then
                        If oWindow.QuestionGroups("Unit").Questions("Profile").Visible Then
                            Dim sProfile As String = oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString()
                            If sProfile.Contains("DH") Or sProfile.Contains("134") Then
                                Return True
                            End If
                        End If
                    End If
                End If
            Next
            For Each oWindow As AWindow In oMull.RightWindows
                Dim lProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
                If CSSharedFunctions.CC_IsDoubleHung(oWindow) Or CSSharedFunctions.CC_IsSingleHung(oWindow) Or CSSharedFunctions.CC_IsDoubleHungStudio(oWindow) _
                    Or CSSharedFunctions.CC_IsSingleHungStudio(oWindow) Or CSSharedFunctions.CC_IsDoubleSingleHungStudio(oWindow) Or CSSharedFunctions.CC_IsDoubleHungBay(oWindow) Then
                    Return True
                Else
                    If Not oWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing Then
                        If oWindow.QuestionGroups("Unit").Questions("Profile").Visible Then
                            Dim sProfile As String = oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString()
                            If sProfile.Contains("DH") Or sProfile.Contains("134") Then
                                Return True
                            End If
                        End If
                    End If
                End If
            Next
        ElseIf oMull.MullOrientation = MullOrientations.Vertical Then
            For Each oWindow As AWindow In oMull.TopWindows
                Dim lProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
                If CSSharedFunctions.CC_IsDoubleHung(oWindow) Or CSSharedFunctions.CC_IsSingleHung(oWindow) Or CSSharedFunctions.CC_IsDoubleHungStudio(oWindow) _
                    Or CSSharedFunctions.CC_IsSingleHungStudio(oWindow) Or CSSharedFunctions.CC_IsDoubleSingleHungStudio(oWindow) Or CSSharedFunctions.CC_IsDoubleHungBay(oWindow) Then
                    Return True
                Else
                    If Not oWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing Then
                        If oWindow.QuestionGroups("Unit").Questions("Profile").Visible Then
                            Dim sProfile As String = oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString()
                            If sProfile.Contains("DH") Or sProfile.Contains("134") Then
                                Return True
                            End If
                        End If
                    End If
                End If
            Next
            ' Only the bottom side checks that a Unit question group exists before the hung tests.
            ' A bottom window without one is skipped rather than examined.
            For Each oWindow As AWindow In oMull.BottomWindows
                Dim lProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
                If Not oWindow.QuestionGroups("Unit") Is Nothing Then
                    If CSSharedFunctions.CC_IsDoubleHung(oWindow) Or CSSharedFunctions.CC_IsSingleHung(oWindow) Or CSSharedFunctions.CC_IsDoubleHungStudio(oWindow) _
                        Or CSSharedFunctions.CC_IsSingleHungStudio(oWindow) Or CSSharedFunctions.CC_IsDoubleSingleHungStudio(oWindow) Or CSSharedFunctions.CC_IsDoubleHungBay(oWindow) Then
                        Return True
                    Else
                        If Not oWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing Then
                            If oWindow.QuestionGroups("Unit").Questions("Profile").Visible Then
                                Dim sProfile As String = oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString()
                                If sProfile.Contains("DH") Or sProfile.Contains("134") Then
                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' Unlike the early-return checks, this sets a flag and scans every window on both relevant
    ''' sides. It reports True if any product name equals "Pocket Window" exactly, with no substring
    ''' match. Orientations other than horizontal or vertical give False.
    ''' </summary>
    Private Function CheckIfPocketDoubleHungMull(ByVal oMull As Mull) As Boolean
        Dim bReturn As Boolean = False
        If oMull.MullOrientation = MullOrientations.Horizontal Then
            For Each oWindow As AWindow In oMull.LeftWindows
                Dim ProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
                If ProductName = "Pocket Window" Then
                    bReturn = True
                End If
            Next
            For Each oWindow As AWindow In oMull.RightWindows
                Dim ProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
                If ProductName = "Pocket Window" Then
                    bReturn = True
                End If
            Next
        ElseIf oMull.MullOrientation = MullOrientations.Vertical Then
            For Each oWindow As AWindow In oMull.TopWindows
                Dim ProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
                If ProductName = "Pocket Window" Then
                    bReturn = True
                End If
            Next
            For Each oWindow As AWindow In oMull.BottomWindows
                Dim ProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
                If ProductName = "Pocket Window" Then
                    bReturn = True
                End If
            Next
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' Needs a matching profile on both sides: some left and some right window for a horizontal
    ''' mull, or some bottom and some top window for a vertical one. The profile comes from
    ''' WoodAddExtensionJambParts_GetUnitProfileWithPrefix and must equal "UDHDS" or "URDHSS"
    ''' exactly. For example, left "UDHDS" with right "URDHSS" gives True, while a left match with
    ''' no right match gives False.
    ''' </summary>
    Private Function CheckIfDoubleHungTransomDirectSetProfileInMull(ByVal oMull As Mull) As Boolean
        Dim bReturn As Boolean = False
        If oMull.MullOrientation = MullOrientations.Horizontal Then
            For Each oWindow As AWindow In oMull.LeftWindows
                Dim sFrameType As String = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oWindow)
                If sFrameType = "UDHDS" Or sFrameType = "URDHSS" Then
                    For Each oRightWindow As AWindow In oMull.RightWindows
                        Dim sFrameTypeRight As String = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oRightWindow)
                        If sFrameTypeRight = "UDHDS" Or sFrameTypeRight = "URDHSS" Then
                            bReturn = True
                        End If
                    Next
                End If
            Next
        ElseIf oMull.MullOrientation = MullOrientations.Vertical Then
            ' Bottom windows are checked first, and the top side is searched only for a qualifying
            ' bottom window.
            For Each oWindow As AWindow In oMull.BottomWindows
                Dim sFrameType As String = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oWindow)
                If sFrameType = "UDHDS" Or sFrameType = "URDHSS" Then
                    For Each oTopWindow As AWindow In oMull.TopWindows
                        Dim sFrameTypeTop As String = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oTopWindow)
                        If sFrameTypeTop = "UDHDS" Or sFrameTypeTop = "URDHSS" Then
                            bReturn = True
                        End If
                    Next
                End If
            Next
        End If

        Return bReturn
    End Function

    ''' <summary>
    ''' Returns True when a window whose Model contains "EP Push Out" sits on the left side
    ''' (horizontal) or bottom side (vertical). The window on the opposite side must have a Frame
    ''' Type back-end value containing " Direct Set". Only that opposite window's Frame Type decides
    ''' the match, not its model.
    ''' </summary>
    Private Function CheckIfEPPushHasDirectSetProfileTransomInMull(ByVal oMull As Mull) As Boolean
        Dim bReturn As Boolean = False
        Dim sUnitCat As String = ""
        Dim sLoc1Profile As String = ""
        Dim sLoc2Profile As String = ""
        If oMull.MullOrientation = MullOrientations.Horizontal Then
            For Each oWindow As AWindow In oMull.LeftWindows
                sUnitCat = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
                sLoc1Profile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type")
                If sUnitCat.Contains("EP Push Out") Then
                    For Each oRightWindow As AWindow In oMull.RightWindows
                        sUnitCat = CSSharedFunctions.GetQuestionCurrentBackEndValue(oRightWindow, "Unit", "Model")
                        sLoc2Profile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oRightWindow, "Unit", "Frame Type")
                        ' The match includes the leading space, so a Frame Type that begins with
                        ' "Direct Set" does not count.
                        If sLoc2Profile.Contains(" Direct Set") Then
                            Return True
                        End If
                    Next
                End If
            Next
        ElseIf oMull.MullOrientation = MullOrientations.Vertical Then
            For Each oWindow As AWindow In oMull.BottomWindows
                sUnitCat = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
                sLoc1Profile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Profile")
                If sUnitCat.Contains("EP Push Out") Then
                    For Each oTopWindow As AWindow In oMull.TopWindows
                        sUnitCat = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Model")
                        sLoc2Profile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Frame Type")
                        If sLoc2Profile.Contains(" Direct Set") Then
                            Return True
                        End If
                    Next
                End If
            Next
        End If

        Return bReturn
    End Function

    ''' <summary>
    ''' Only vertical mulls are examined, so a horizontal mull always gives False. True needs a
    ''' bottom window and a top window whose Model values both contain "EP Push Out".
    ''' </summary>
    Private Function CheckIfEPPushHasEPPushOutTransomInMull(ByVal oMull As Mull) As Boolean
        Dim bReturn As Boolean = False
        Dim sUnitCat As String = ""
        If oMull.MullOrientation = MullOrientations.Vertical Then
            For Each oWindow As AWindow In oMull.BottomWindows
                sUnitCat = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
                If sUnitCat.Contains("EP Push Out") Then
                    For Each oTopWindow As AWindow In oMull.TopWindows
                        sUnitCat = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Model")
                        If sUnitCat.Contains("EP Push Out") Then
                            Return True
                        End If
                    Next
                End If
            Next
        End If

        Return bReturn
    End Function

    ''' <summary>
    ''' Compares every window in the sub-mull group of the first window in Common against every
    ''' other window, including itself. It uses the basic jamb depth returned by
    ''' WoodAddExtensionJambParts_GetBasicJambDepth with True. Any difference returns False at once,
    ''' while an empty group leaves the result True. For n windows this makes n×n depth lookups.
    ''' </summary>
    Private Function CheckIfAllUnitsSameJambBaseInSMG(ByVal Common As VSACommon) As Boolean
        Dim bReturn As Boolean = True
        Dim smg As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        For Each oWindow As AWindow In smg.WIDs
            Dim jambDepth As Single = WoodAddExtensionJambParts_GetBasicJambDepth(oWindow, True)
            For Each oWindowcompare As AWindow In smg.WIDs
                Dim jambDepthCompare As Single = WoodAddExtensionJambParts_GetBasicJambDepth(oWindowcompare, True)
                ' This is an exact Single comparison, so depths that differ only by rounding still
                ' count as different.
                If jambDepth <> jambDepthCompare Then
                    Return False
                End If
            Next
        Next

        Return bReturn
    End Function


End Class
