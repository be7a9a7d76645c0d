' Computes the clear length of an interior mull cover by taking the mull's full span and
' subtracting the cover width thickness at each of its two ends. The windows of the first window's
' sub mull group are checked first, and the group's wrapping segments are fetched once. The mull's
' orientation then decides which span is used and which two ends apply. For each end the code
' builds a window list, preferring windows tied to a shared perpendicular mull, then a wrapping
' segment holding both end windows, then just those two windows. It passes that list with an end
' name to GetInteriorMullCoverWidthThickness2.
Imports WeltaRia
Imports System.Math
Imports ZALDETIA.PK1.PKLibrary
Imports ZALDETIA.PK2.PKLibrary
Imports ZALDETIA.PK200.PKLibrary
Imports ZALDETIA.PK1.PKLibrary.WindowGroups

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region "Mull Cover Calculations"

    ''' <summary>
    ''' Returns 0 (Nothing converted to Single) when any group window fails the frame size check,
    ''' when one side of the mull has no windows, or when the orientation is neither Horizontal nor
    ''' Vertical, so a zero result covers all of these cases as well as a true zero length.
    ''' </summary>
    Private Function CalculateInteriorMullCoverLengthFromJambThicknesses(ByVal Common As VSACommon, ByVal oMull As Mull) As Single
        Dim oSMG As MullHelpers.SubMullGroup
        ' Only Common.Windows(0) is used to find the sub mull group, so that group's windows, not
        ' just oMull's neighbours, drive the checks and the segment lookup below.
        oSMG = MullHelpers.GetSMGFromWindow(Common.Windows(0))

        Dim tmpMilenixAdvancedInfo As CSSharedFunctions.MilenixAdvancedWrappingInfo
        Dim CompSegments() As CompSegment
        Dim oSegsWindowLists As List(Of WindowList)
        Dim oSegsWindowListsCW As List(Of WindowList)

        Dim WindowList As WindowList
        Dim WindowListCW As WindowList

        Dim TestWindowTopLeft As AWindow
        Dim TestWindowBottomLeft As AWindow
        Dim TestWindowTopRight As AWindow
        Dim TestWindowBottomRight As AWindow

        Dim TestWindowLeft As AWindow
        Dim TestWindowRight As AWindow
        Dim TestWindowTop As AWindow
        Dim TestWindowBottom As AWindow

        Dim LeftCoverWidthThickness As Single
        Dim RightCoverWidthThickness As Single

        Dim WindowListLeft As WindowList
        Dim WindowListRight As WindowList

        Dim WindowListTop As WindowList
        Dim WindowListBottom As WindowList
        Dim TopWindowList As WindowList
        Dim BottomWindowList As WindowList
        Dim TopCoverWidthThickness As Single
        Dim BottomCoverWidthThickness As Single


        ' Every window in the group must pass this frame size call, which is given zero and empty
        ' arguments. The first failure stops the whole calculation with a 0 result, before any
        ' segment data is fetched.
        For Each oWin As AWindow In oSMG.WIDs
            If Not WoodAddExtensionJambParts_GetXJBAndAdapterSettings_GetWoodCasementFrameSize(oWin, 0, 0, 0, "") Then Return Nothing
        Next

        ' Segment data is indexed in parallel: oSegsWindowLists(i) holds the windows of
        ' CompSegments(i). The fallback searches below rely on this when they match a segment's
        ' Orientation to its window list.
        tmpMilenixAdvancedInfo = CSSharedFunctions.GetMilenixAdvancedWrappingInfo(oSMG.WIDs)
        CompSegments = tmpMilenixAdvancedInfo.oSegs
        oSegsWindowLists = tmpMilenixAdvancedInfo.oSegsWindowLists
        oSegsWindowListsCW = tmpMilenixAdvancedInfo.oSegsWindowListsCW

        ' The orientation decides which dimension is shortened: Width for horizontal mulls,
        ' trimmed at the left and right ends, and Height for vertical mulls, trimmed at the head
        ' and sill.
        Select Case oMull.MullOrientation

            Case MullOrientations.Horizontal
                ' A horizontal mull needs windows both above and below it; otherwise control falls
                ' to the final Return and the result is 0.
                If oMull.TopWindows.Count > 0 And _
                        oMull.BottomWindows.Count > 0 Then

                    TestWindowTopLeft = Nothing
                    TestWindowTopRight = Nothing

                    ' Among the windows above, the one with the smallest StartX becomes the
                    ' top-left and the one with the largest StartX the top-right. Ties keep the
                    ' first window seen because the comparisons are strict, and with a single
                    ' window above, both refer to that same window.
                    For Each AbvTestWindow As AWindow In oMull.TopWindows
                        If TestWindowTopLeft Is Nothing Then
                            TestWindowTopLeft = AbvTestWindow
                        Else
                            If TestWindowTopLeft.StartX > AbvTestWindow.StartX Then
                                TestWindowTopLeft = AbvTestWindow
                            End If
                        End If
                        If TestWindowTopRight Is Nothing Then
                            TestWindowTopRight = AbvTestWindow
                        Else
                            If TestWindowTopRight.StartX < AbvTestWindow.StartX Then
                                TestWindowTopRight = AbvTestWindow
                            End If
                        End If
                    Next

                    ' The same leftmost/rightmost selection is repeated for the windows below,
                    ' giving the two windows that meet each end of the mull.
                    TestWindowBottomLeft = Nothing
                    TestWindowBottomRight = Nothing

                    For Each BelowTestWindow As AWindow In oMull.BottomWindows
                        If TestWindowBottomLeft Is Nothing Then
                            TestWindowBottomLeft = BelowTestWindow
                        Else
                            If TestWindowBottomLeft.StartX > BelowTestWindow.StartX Then
                                TestWindowBottomLeft = BelowTestWindow
                            End If
                        End If
                        If TestWindowBottomRight Is Nothing Then
                            TestWindowBottomRight = BelowTestWindow
                        Else
                            If TestWindowBottomRight.StartX < BelowTestWindow.StartX Then
                                TestWindowBottomRight = BelowTestWindow
                            End If
                        End If
                    Next

                    WindowListLeft = New WindowList
                    'Find connected windows to the left
                    For Each AbvLeftMull As Mull In TestWindowTopLeft.LeftMulls
                        ' A left mull of non-zero MullType that both the top-left and bottom-left
                        ' windows share spans both rows, so its RightWindows are the windows
                        ' bordering that end of this mull. Exit For leaves only the inner loop, so
                        ' if several left mulls are shared, each one's RightWindows are appended.
                        If AbvLeftMull.MullType <> 0 Then
                            For Each BelowLeftMull As Mull In TestWindowBottomLeft.LeftMulls
                                If AbvLeftMull Is BelowLeftMull Then
                                    WindowListLeft.AddRange(AbvLeftMull.RightWindows)
                                    Exit For
                                End If
                            Next
                        End If
                    Next

                    WindowList = New WindowList
                    ' Fallback order for the left end: shared-mull windows, else the window list
                    ' of the first Left-oriented segment containing both end windows, else just
                    ' those two windows. The list passed on is therefore never empty.
                    If WindowListLeft.Count > 0 Then
                        WindowList.AddRange(WindowListLeft)
                    Else
                        If Not CompSegments Is Nothing Then
                            For SegsIndex As Integer = 0 To CompSegments.Length - 1
                                Select Case CompSegments(SegsIndex).Orientation
                                    Case Orientation.Left
                                        If oSegsWindowLists(SegsIndex).Contains(TestWindowTopLeft) And _
                                                oSegsWindowLists(SegsIndex).Contains(TestWindowBottomLeft) Then
                                            WindowList.AddRange(oSegsWindowLists(SegsIndex))
                                            Exit For
                                        End If
                                End Select
                            Next
                        End If
                        If WindowList.Count = 0 Then
                            WindowList.Add(TestWindowTopLeft)
                            WindowList.Add(TestWindowBottomLeft)
                        End If
                    End If

                    'check if all windows are on the same segment, but only those on the outside segment  
                    'find connected windows to the right
                    WindowListRight = New WindowList
                    ' Mirrors the left-end search on the right side: each shared non-zero right
                    ' mull contributes its LeftWindows.
                    For Each AbvRightMull As Mull In TestWindowTopRight.RightMulls
                        If AbvRightMull.MullType <> 0 Then
                            For Each BelowRightMull As Mull In TestWindowBottomRight.RightMulls
                                If AbvRightMull Is BelowRightMull Then
                                    WindowListRight.AddRange(AbvRightMull.LeftWindows)
                                    Exit For
                                End If
                            Next
                        End If
                    Next

                    WindowListCW = New WindowList
                    ' Same three-step fallback as the left end, using Right-oriented segments; the
                    ' result goes into WindowListCW.
                    If WindowListRight.Count > 0 Then
                        WindowListCW.AddRange(WindowListRight)
                    Else
                        If Not CompSegments Is Nothing Then
                            For SegsIndex As Integer = 0 To CompSegments.Length - 1
                                Select Case CompSegments(SegsIndex).Orientation
                                    Case Orientation.Right
                                        If oSegsWindowLists(SegsIndex).Contains(TestWindowTopRight) And _
                                                oSegsWindowLists(SegsIndex).Contains(TestWindowBottomRight) Then
                                            WindowListCW.AddRange(oSegsWindowLists(SegsIndex))
                                            Exit For
                                        End If
                                End Select
                            Next
                        End If
                        If WindowListCW.Count = 0 Then
                            WindowListCW.Add(TestWindowTopRight)
                            WindowListCW.Add(TestWindowBottomRight)
                        End If
                    End If

                    ' The end name tells GetInteriorMullCoverWidthThickness2 which side's cover
                    ' thickness to derive from the window list it is given.
                    LeftCoverWidthThickness = GetInteriorMullCoverWidthThickness2(WindowList, "Left")
                    RightCoverWidthThickness = GetInteriorMullCoverWidthThickness2(WindowListCW, "Right")

                    ' Example: a mull 1000 wide with a left cover thickness of 30 and a right of
                    ' 25 gives a cover length of 1000 - 30 - 25 = 945.
                    Return oMull.Width - LeftCoverWidthThickness - RightCoverWidthThickness
                End If

            Case MullOrientations.Vertical
                ' A vertical mull needs windows on both its left and right sides; otherwise the
                ' result is 0.
                If oMull.LeftWindows.Count > 0 And _
                        oMull.RightWindows.Count > 0 Then

                    TestWindowLeft = Nothing
                    TestWindowRight = Nothing

                    ' From the windows left of the mull, TestWindowLeft keeps the largest StartY
                    ' and TestWindowRight the smallest. The largest-StartY windows are later
                    ' matched through TopMulls and the "Head" end, and the smallest through
                    ' BottomMulls and "Sill", so a larger StartY is handled as nearer the head.
                    For Each SideTestWindow As AWindow In oMull.LeftWindows
                        If TestWindowLeft Is Nothing Then
                            TestWindowLeft = SideTestWindow
                        Else
                            If TestWindowLeft.StartY < SideTestWindow.StartY Then
                                TestWindowLeft = SideTestWindow
                            End If
                        End If
                        If TestWindowRight Is Nothing Then
                            TestWindowRight = SideTestWindow
                        Else
                            If TestWindowRight.StartY > SideTestWindow.StartY Then
                                TestWindowRight = SideTestWindow
                            End If
                        End If
                    Next

                    TestWindowTop = Nothing
                    TestWindowBottom = Nothing
                    ' TestWindowTop and TestWindowBottom take the largest and smallest StartY
                    ' among the windows right of the mull. They pair with TestWindowLeft and
                    ' TestWindowRight respectively.
                    For Each OtherTestWindow As AWindow In oMull.RightWindows

                        If TestWindowTop Is Nothing Then
                            TestWindowTop = OtherTestWindow
                        Else
                            If TestWindowTop.StartY < OtherTestWindow.StartY Then
                                TestWindowTop = OtherTestWindow
                            End If
                        End If
                        If TestWindowBottom Is Nothing Then
                            TestWindowBottom = OtherTestWindow
                        Else
                            If TestWindowBottom.StartY > OtherTestWindow.StartY Then
                                TestWindowBottom = OtherTestWindow
                            End If
                        End If
                    Next

                    WindowListTop = New WindowList
                    For Each TopTestMullTopLeft As Mull In TestWindowLeft.TopMulls
                        ' A non-zero top mull shared by both head-end windows spans across this
                        ' mull, so its BottomWindows border the head end. As before, every shared
                        ' mull found adds its windows.
                        If TopTestMullTopLeft.MullType <> 0 Then
                            'check if all windows are on the same segment, but only those on the outside segment 
                            For Each OtherTestMullTopRight As Mull In TestWindowTop.TopMulls
                                If TopTestMullTopLeft Is OtherTestMullTopRight Then
                                    WindowListTop.AddRange(TopTestMullTopLeft.BottomWindows)
                                    Exit For
                                End If
                            Next
                        End If
                    Next

                    TopWindowList = New WindowList
                    ' Head-end fallback: shared-mull windows, else the list of the first
                    ' Top-oriented segment containing both head-end windows, else those two
                    ' windows alone.
                    If WindowListTop.Count > 0 Then
                        TopWindowList.AddRange(WindowListTop)
                    Else
                        If Not CompSegments Is Nothing Then
                            For SegsIndex As Integer = 0 To CompSegments.Length - 1
                                If CompSegments(SegsIndex).Orientation = Orientation.Top Then
                                    If oSegsWindowLists(SegsIndex).Contains(TestWindowLeft) And _
                                            oSegsWindowLists(SegsIndex).Contains(TestWindowTop) Then
                                        TopWindowList.AddRange(oSegsWindowLists(SegsIndex))
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                        If TopWindowList.Count = 0 Then
                            TopWindowList.Add(TestWindowLeft)
                            TopWindowList.Add(TestWindowTop)
                        End If
                    End If

                    WindowListBottom = New WindowList
                    For Each TopTestMullBottomLeft As Mull In TestWindowRight.BottomMulls
                        ' The sill end checks BottomMulls shared by the two smallest-StartY
                        ' windows and takes each such mull's TopWindows.
                        If TopTestMullBottomLeft.MullType <> 0 Then
                            'check if all windows are on the same segment, but only those on the outside segment   
                            For Each OtherTestMullBottomRight As Mull In TestWindowBottom.BottomMulls
                                If TopTestMullBottomLeft Is OtherTestMullBottomRight Then
                                    WindowListBottom.AddRange(TopTestMullBottomLeft.TopWindows)
                                    Exit For
                                End If
                            Next
                        End If
                    Next

                    BottomWindowList = New WindowList
                    ' Sill-end fallback uses Bottom-oriented segments, then the two sill-end
                    ' windows.
                    If WindowListBottom.Count > 0 Then
                        BottomWindowList.AddRange(WindowListBottom)
                    Else
                        If Not CompSegments Is Nothing Then
                            For SegsIndex As Integer = 0 To CompSegments.Length - 1
                                If CompSegments(SegsIndex).Orientation = Orientation.Bottom Then
                                    If oSegsWindowLists(SegsIndex).Contains(TestWindowRight) _
                                    And oSegsWindowLists(SegsIndex).Contains(TestWindowBottom) Then
                                        BottomWindowList.AddRange(oSegsWindowLists(SegsIndex))
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                        If BottomWindowList.Count = 0 Then
                            BottomWindowList.Add(TestWindowRight)
                            BottomWindowList.Add(TestWindowBottom)
                        End If
                    End If

                    TopCoverWidthThickness = GetInteriorMullCoverWidthThickness2(TopWindowList, "Head")
                    BottomCoverWidthThickness = GetInteriorMullCoverWidthThickness2(BottomWindowList, "Sill")

                    ' The vertical length is the mull Height less the head and sill cover
                    ' thicknesses, e.g. 1200 - 40 - 35 = 1125.
                    Return oMull.Height - TopCoverWidthThickness - BottomCoverWidthThickness
                End If
        End Select

        ' Reached when the orientation is neither Horizontal nor Vertical, or when a side has no
        ' windows; Nothing converts to 0 for a Single.
        Return Nothing

    End Function


#End Region

End Class
