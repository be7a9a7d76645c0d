Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports ZALDETIA.BackendEvents
Imports ZALDETIA.CrossReference
Imports ZALDETIA.DataAccess
Imports WeltaRia.Annotations
Imports WeltaRia.CabinetInfo
Imports WeltaRia.Configurations
Imports WeltaRia.CustomGrid
Imports WeltaRia.DocumentManagement
Imports WeltaRia.Paradigm_5_Interface
Imports WeltaRia
Imports WeltaRia.PKLibrary.SharedLibrary
Imports WeltaRiaVisualDistribution.PVD
Imports ZALDETIA.CommonComponentsLibrary
Imports ZALDETIA.Utilities

Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary

#Region "Shared Methods"

#Region "Shared Dimensioning Methods"

    ''' <summary>
    ''' This function returns a Dictionary of Mull keys with a corresponding Info object containing the
    ''' any system width extensions, and landing/vertical width and height extensions for Milenix Steelkneewall Mulls as well as the
    ''' strVisualIndicator to apply to the landing depth/width itemtag for the Dimensions.
    ''' </summary>
    ''' <param name="oSMG">The SubMullGroup to check.</param>
    ''' <returns>A Dictionary of Mull keys with a corresponding MilenixSteelKneeWallMullInfo value containing the
    ''' any system width extensions, and landing/vertical width and height extensions for Milenix Steelkneewall Mulls and 
    ''' the ItemTag Visual Indicator for each Mull that has steelkneewalls.</returns>
    Public Shared Function GetSteelKneeWallMullInfo(ByVal oSMG As MullHelpers.SubMullGroup) As Dictionary(Of Mull, MilenixSteelKneeWallMullInfo)
        Dim pDictionary As New Dictionary(Of Mull, MilenixSteelKneeWallMullInfo)
        ' A missing group, or a group with no mulls, gives an empty dictionary.
        If oSMG Is Nothing OrElse oSMG.Mulls.Count <= 0 Then Return pDictionary
        Dim pVerticalMulls As New MullList 'a list of vertical mulls
        Dim pHorizontalMulls As New MullList 'a list of horizontal mulls
        For Each oMull As Mull In oSMG.Mulls
            ' Only non-blank mulls whose selected option backend name is "Steel Stiffener" are
            ' considered. Mulls with any other orientation are ignored.
            If oMull.MullType = MullTypes.Blank OrElse oMull.SelectedMullOption Is Nothing _
                OrElse oMull.SelectedMullOptionBackendName <> "Steel Stiffener" Then Continue For
            Select Case oMull.MullOrientation
                Case MullOrientations.Horizontal
                    pHorizontalMulls.Add(oMull)
                Case MullOrientations.Vertical
                    pVerticalMulls.Add(oMull)
            End Select
        Next
        'if there are no landing mulls there is nothing to do so exit.
        If Not (pVerticalMulls.Count > 0 Or pHorizontalMulls.Count > 0) Then Return pDictionary


        ' True means a window's segments could not be collected or came back empty. One
        ' failure abandons the whole group, and the empty dictionary is returned.
        Dim bFormedKneeWallComps As Boolean 'set to bTrue if there is an exception in the kneewall collection routine or
        'if for some reason the collection is empty for one of the components
        Dim dictWideKneeWallCompSegs As New Dictionary(Of AWindow, CompSegment())
        'We will use a dictionary to store the wide kneewall comps so that we only have to get the compsegs for each wall once since
        'there could be multiple mulls abutted to it.
        bFormedKneeWallComps = False 'bTrue if there was an issue with forming either or both wide kneewall comps
        ' Segments are collected once per window, because several mulls can abut the same
        ' window.
        For Each oAWindow As AWindow In oSMG.WIDs
            Dim bComSegsCollected As Boolean
            bComSegsCollected = False
            Try
                Dim arrComSegs() As CompSegment
                ' Each window is wrapped in its own single-item list, so the segments belong
                ' to that window alone.
                Dim oWindowList As New WindowList(New AWindow() {oAWindow})
                'get the wide kneewall component segments
                arrComSegs = CalcComLengthHelpers.GetConfigurationsCompSegs(oWindowList, False, True, True)
                'rotate them and verify the collection
                arrComSegs = RotateCompSegments(arrComSegs)
                ' A Nothing or empty segment array counts as a failure, just like an
                ' exception.
                If Not arrComSegs Is Nothing AndAlso arrComSegs.Count > 0 Then
                    ' If a window appears twice in WIDs, the first segments collected for it
                    ' are kept.
                    If dictWideKneeWallCompSegs.ContainsKey(oAWindow) Then
                        Continue For
                    Else
                        dictWideKneeWallCompSegs.Add(oAWindow, arrComSegs)
                    End If
                Else
                    bFormedKneeWallComps = True
                End If

            Catch oEx As Exception
                bFormedKneeWallComps = True
            End Try
            ' The loop stops at the first failure, since nothing more is computed for the
            ' group.
            If bFormedKneeWallComps Then Exit For
        Next
        'only continue if all the kneewall comps were formed
        If Not bFormedKneeWallComps Then

            ' Vertical mulls must be processed before horizontal ones, because the horizontal
            ' pass reads the vertical entries already added to pDictionary to widen them by
            ' their extensions.
            For Each oVertMull As Mull In pVerticalMulls
                'skip this mull if there are no windows abutted to it
                If oVertMull.LeftWindows.Count <= 0 OrElse oVertMull.RightWindows.Count <= 0 Then Continue For
                ' Both landing values start at the mull ends. An end that is never moved keeps
                ' the mull's own coordinate and gives a zero extension.
                Dim sBeginLandingStartY As Single 'stores the lowest info.StartY of abutted walls out of all walls either above or below the mull
                Dim sEndLandingEndY As Single 'stores the highest info.EndY of abutted walls out of all walls either above or below the mull
                'get the min of the mull's start Y and end Y
                sBeginLandingStartY = oVertMull.StartY
                sEndLandingEndY = oVertMull.EndY

                ' Indexing the first and last windows is valid only because mulls with an
                ' empty side were skipped just above.
                Dim oKneeWallInfo As New MilenixSteelKneeWallMullInfo
                oKneeWallInfo.RightWindows.AddRange(oVertMull.RightWindows) 'start with the end info.RightWindows of the mull.
                Dim oTopEndWindow As AWindow = oKneeWallInfo.RightWindows(0) 'store the topmost window  on the right side of the mull
                Dim oBottomEndWindow As AWindow = oKneeWallInfo.RightWindows(oKneeWallInfo.RightWindows.Count - 1) 'store the bottom window
                'on the right side of the mull 
                oKneeWallInfo.LeftWindows.AddRange(oVertMull.LeftWindows) 'start with the end info.LeftWindows of the mull.
                'store the top and bottom window on the left side of the mull
                Dim oTopFirstWindow As AWindow = oKneeWallInfo.LeftWindows(0)
                Dim oBottomFirstWindow As AWindow = oKneeWallInfo.LeftWindows(oKneeWallInfo.LeftWindows.Count - 1)

                'create lists on windows on either side of the mull
                Dim lstWindowsOnRightSide As New WindowList 'stores windows after the end of the mull that line up with its end side
                Dim lstWindowsOnLeftSide As New WindowList 'stores windows before the start of the mull that line up with its end side
                Dim lstWindowsBelowVertMullOnLeftSide As New WindowList 'stores windows before the start of the mull that line up with its start side
                Dim lstWindowsBelowVertMullOnRightSide As New WindowList 'stores windows after the end of the mull that line up with its start side
                ' Both landings start as allowed, and each blocking window or mull clears one
                ' or both flags.
                Dim bMakeBeginLandingAsExpected As Boolean = True 'bTrue if the begin landing of the mull can be extended
                Dim bMakeEndLandingAsExpected As Boolean = True 'bTrue if the end landing of the mull can be extended
                Dim bKneeWallCrossesFieldMullEnd1 As Boolean = False 'bTrue if the kneewall crosses a field mull at the begin landing
                Dim bKneeWallCrossesFieldMullEnd2 As Boolean = False 'bTrue if the kneewall crosses a field mull at the end landing

                ' A window whose X range overlaps the mull blocks the landing on its side. For
                ' example, window X 0 to 30 and mull X 28 to 32 give min(30,32) - max(0,28) =
                ' 2 > 0, which blocks. Window X 0 to 28 gives 0 and is tested against its
                ' segments instead.
                For Each oWindow2 As AWindow In oSMG.WIDs
                    ' Windows already abutting the mull, and windows with no collected
                    ' segments, are not considered.
                    If oKneeWallInfo.LeftWindows.Contains(oWindow2) OrElse oKneeWallInfo.RightWindows.Contains(oWindow2) _
                    OrElse Not dictWideKneeWallCompSegs.ContainsKey(oWindow2) Then Continue For
                    'skip any windows already considered
                    'determine if the windows are aligned horizontally
                    Dim sHorizontalSpan As Single = Math.Min(Math.Max(oWindow2.StartX, oWindow2.EndX), _
                   Math.Max(oVertMull.StartX, oVertMull.EndX)) - Math.Max(Math.Min(oWindow2.StartX, oWindow2.EndX), _
                   Math.Min(oVertMull.StartX, oVertMull.EndX))
                    'check if the horizontal span is zero
                    If Not CommonConstants.SinglesAreEqual(sHorizontalSpan, 0) AndAlso sHorizontalSpan > 0 Then
                        'the windows are horizontally aligned - check if they are above the mull.
                        If CommonConstants.SinglesAreEqual(oWindow2.EndY, oVertMull.StartY) OrElse oWindow2.EndY < oVertMull.StartY Then
                            ' A window entirely at or before the mull's StartY blocks the
                            ' begin landing. One at or after EndY blocks the end landing. One
                            ' that overlaps the mull in Y blocks both.
                            bMakeBeginLandingAsExpected = False
                        ElseIf CommonConstants.SinglesAreEqual(oWindow2.StartY, oVertMull.EndY) OrElse oWindow2.StartY > oVertMull.EndY Then
                            bMakeEndLandingAsExpected = False
                        Else
                            bMakeEndLandingAsExpected = False
                            bMakeBeginLandingAsExpected = False
                        End If
                    Else
                        'not horizontally aligned - check the end landing
                        For Each oRine As CompSegment In dictWideKneeWallCompSegs(oWindow2)
                            ' A window goes into a side list only when its Right segment
                            ' starts at the mull's EndX or its Bottom segment starts at the
                            ' mull's StartX. A window that lies between StartY and EndY clears
                            ' both landings.
                            If oRine.Orientation = Orientation.Right Then
                                'the windows are aligned vertically with the end side of the mull
                                If CommonConstants.SinglesAreEqual(oRine.StartPoint.X, oVertMull.EndX) Then
                                    If CommonConstants.SinglesAreEqual(oWindow2.EndY, oVertMull.StartY) OrElse oWindow2.EndY < oVertMull.StartY Then
                                        lstWindowsOnLeftSide.Add(oWindow2)
                                    ElseIf CommonConstants.SinglesAreEqual(oWindow2.StartY, oVertMull.EndY) OrElse oWindow2.StartY > oVertMull.EndY Then
                                        lstWindowsOnRightSide.Add(oWindow2)
                                    Else
                                        bMakeEndLandingAsExpected = False
                                        bMakeBeginLandingAsExpected = False
                                    End If
                                End If
                            ElseIf oRine.Orientation = Orientation.Bottom Then
                                'the windows are aligned vertically with the start side of the mull
                                If CommonConstants.SinglesAreEqual(oRine.StartPoint.X, oVertMull.StartX) Then
                                    If CommonConstants.SinglesAreEqual(oWindow2.EndY, oVertMull.StartY) OrElse oWindow2.EndY < oVertMull.StartY Then
                                        lstWindowsBelowVertMullOnLeftSide.Add(oWindow2)
                                    ElseIf CommonConstants.SinglesAreEqual(oWindow2.StartY, oVertMull.EndY) OrElse oWindow2.StartY > oVertMull.EndY Then
                                        lstWindowsBelowVertMullOnRightSide.Add(oWindow2)
                                    Else
                                        bMakeEndLandingAsExpected = False
                                        bMakeBeginLandingAsExpected = False
                                    End If
                                End If
                            End If
                            'if we can't extend the landing anyway exit the loop since all the mulls and compsegs will have the same end
                            If Not bMakeEndLandingAsExpected And Not bMakeBeginLandingAsExpected Then Exit For
                        Next
                    End If
                    ' Once both landings are blocked, no other window can change the result.
                    If Not bMakeEndLandingAsExpected And Not bMakeBeginLandingAsExpected Then Exit For
                Next
                'make sure no other mulls block the landings
                If bMakeEndLandingAsExpected Or bMakeBeginLandingAsExpected Then
                    ' Any other non-blank mull can block, whatever its option. A mull entirely
                    ' at or before StartY blocks the begin landing, one at or after EndY
                    ' blocks the end landing, and one that straddles the mull blocks both.
                    For Each otherMull As Mull In oSMG.Mulls
                        If otherMull Is oVertMull OrElse otherMull.MullType = MullTypes.Blank Then Continue For
                        Dim HorizontalSpan As Single = Math.Min(Math.Max(otherMull.StartX, otherMull.EndX), _
                       Math.Max(oVertMull.StartX, oVertMull.EndX)) - Math.Max(Math.Min(otherMull.StartX, otherMull.EndX), _
                       Math.Min(oVertMull.StartX, oVertMull.EndX))
                        ' A crossing mull counts only when its X range overlaps this mull by a
                        ' positive amount. A parallel mull counts even when the ranges only
                        ' touch. For example, mull X 28 to 32 and another parallel mull at X
                        ' 32 to 36 give a span of 0, and that still counts.
                        If otherMull.MullOrientation <> oVertMull.MullOrientation AndAlso Not CommonConstants.SinglesAreEqual(HorizontalSpan, 0) AndAlso HorizontalSpan > 0 Then
                            'do nothing
                        ElseIf otherMull.MullOrientation = oVertMull.MullOrientation AndAlso (CommonConstants.SinglesAreEqual(HorizontalSpan, 0) Or HorizontalSpan > 0) Then
                            'do nothing
                        Else
                            Continue For
                        End If
                        If CommonConstants.SinglesAreEqual(otherMull.EndY, oVertMull.StartY) OrElse otherMull.EndY < oVertMull.StartY Then
                            bMakeBeginLandingAsExpected = False
                        ElseIf CommonConstants.SinglesAreEqual(otherMull.StartY, oVertMull.EndY) OrElse otherMull.StartY > oVertMull.EndY Then
                            bMakeEndLandingAsExpected = False
                        Else
                            bMakeEndLandingAsExpected = False
                            bMakeBeginLandingAsExpected = False
                        End If
                        If Not bMakeEndLandingAsExpected And Not bMakeBeginLandingAsExpected Then Exit For
                    Next
                End If
                If bMakeEndLandingAsExpected Or bMakeBeginLandingAsExpected Then

                    ' This is an insertion sort by ascending StartY. A window with a StartY
                    ' equal to one already placed goes after it, so ties keep their original
                    ' order. The chain check below relies on this order.
                    If lstWindowsBelowVertMullOnLeftSide.Count > 1 Then
                        'sort the windows and put the bottommost windows first
                        Dim lstNew As New WindowList
                        For Each oWindow As AWindow In lstWindowsBelowVertMullOnLeftSide
                            If lstNew.Count = 0 Then
                                lstNew.Add(oWindow)
                            Else
                                For idx As Integer = 0 To lstNew.Count - 1
                                    If oWindow.StartY < lstNew(idx).StartY Then
                                        'the window must be above this one
                                        lstNew.Insert(idx, oWindow)
                                        Exit For
                                    ElseIf idx = lstNew.Count - 1 Then
                                        'reach the end so the window goes at the bottom
                                        lstNew.Add(oWindow)
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                        'now copy the items back into the original list from the new list
                        lstWindowsBelowVertMullOnLeftSide.Clear()
                        lstWindowsBelowVertMullOnLeftSide.AddRange(lstNew)
                    End If

                    ' This is the same ascending StartY sort.
                    If lstWindowsOnLeftSide.Count > 1 Then
                        'sort the windows and put the bottommost windows first
                        Dim lstNew As New WindowList
                        For Each oWindow As AWindow In lstWindowsOnLeftSide
                            If lstNew.Count = 0 Then
                                lstNew.Add(oWindow)
                            Else
                                For idx As Integer = 0 To lstNew.Count - 1
                                    If oWindow.StartY < lstNew(idx).StartY Then
                                        'the window must be above this one
                                        lstNew.Insert(idx, oWindow)
                                        Exit For
                                    ElseIf idx = lstNew.Count - 1 Then
                                        'reach the end so the window goes at the bottom
                                        lstNew.Add(oWindow)
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                        'now copy the items back into the original list from the new list
                        lstWindowsOnLeftSide.Clear()
                        lstWindowsOnLeftSide.AddRange(lstNew)
                    End If

                    ' This is the same ascending StartY sort.
                    If lstWindowsOnRightSide.Count > 1 Then
                        'sort the windows and put the bottommost windows first
                        Dim lstNew As New WindowList
                        For Each oWindow As AWindow In lstWindowsOnRightSide
                            If lstNew.Count = 0 Then
                                lstNew.Add(oWindow)
                            Else
                                For idx As Integer = 0 To lstNew.Count - 1
                                    If oWindow.StartY < lstNew(idx).StartY Then
                                        'the window must be above this one
                                        lstNew.Insert(idx, oWindow)
                                        Exit For
                                    ElseIf idx = lstNew.Count - 1 Then
                                        'reach the end so the window goes at the bottom
                                        lstNew.Add(oWindow)
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                        'now copy the items back into the original list from the new list
                        lstWindowsOnRightSide.Clear()
                        lstWindowsOnRightSide.AddRange(lstNew)
                    End If

                    ' This is the same ascending StartY sort.
                    If lstWindowsBelowVertMullOnRightSide.Count > 1 Then
                        'sort the windows and put the bottommost windows first
                        Dim lstNew As New WindowList
                        For Each oWindow As AWindow In lstWindowsBelowVertMullOnRightSide
                            If lstNew.Count = 0 Then
                                lstNew.Add(oWindow)
                            Else
                                For idx As Integer = 0 To lstNew.Count - 1
                                    If oWindow.StartY < lstNew(idx).StartY Then
                                        'the window must be above this one
                                        lstNew.Insert(idx, oWindow)
                                        Exit For
                                    ElseIf idx = lstNew.Count - 1 Then
                                        'reach the end so the window goes at the bottom
                                        lstNew.Add(oWindow)
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                        'now copy the items back into the original list from the new list
                        lstWindowsBelowVertMullOnRightSide.Clear()
                        lstWindowsBelowVertMullOnRightSide.AddRange(lstNew)
                    End If

                    ' When windows line up on both lists at this end, the begin landing is not
                    ' extended.
                    If lstWindowsOnLeftSide.Count > 0 And lstWindowsBelowVertMullOnLeftSide.Count > 0 Then
                        bMakeBeginLandingAsExpected = False
                    ElseIf (lstWindowsOnLeftSide.Count > 0 Or lstWindowsBelowVertMullOnLeftSide.Count > 0) Then
                        ' Only one of the two lists is non-empty here. Each consecutive pair
                        ' must share the same non-blank mull, found from TopMulls of the
                        ' earlier window and BottomMulls of the next. The last window is
                        ' paired with the top window on the matching side of the mull. Any
                        ' pair without a shared mull stops the begin landing from being
                        ' extended.
                        Dim lstWindows As New WindowList
                        lstWindows.AddRange(lstWindowsOnLeftSide)
                        lstWindows.AddRange(lstWindowsBelowVertMullOnLeftSide)

                        For idx As Integer = 0 To lstWindows.Count - 1
                            'if all the windows have a common field mull continue
                            Dim oRightWindow As Window = Nothing
                            If idx = lstWindows.Count - 1 Then
                                'the last window joins the top window on the matching side of the mull
                                If lstWindowsOnLeftSide.Count > 0 Then
                                    oRightWindow = oTopEndWindow
                                ElseIf lstWindowsBelowVertMullOnLeftSide.Count > 0 Then
                                    oRightWindow = oTopFirstWindow
                                End If
                            Else
                                oRightWindow = lstWindows(idx + 1)
                            End If
                            If oRightWindow Is Nothing Then
                                bMakeBeginLandingAsExpected = False
                                Exit For
                            Else
                                Dim bHasCommonMulls2 As Boolean = False
                                For Each oMull As Mull In lstWindows(idx).TopMulls
                                    For Each oMull2 As Mull In oRightWindow.BottomMulls
                                        If oMull Is oMull2 AndAlso oMull.MullType <> MullTypes.Blank Then
                                            bHasCommonMulls2 = True
                                            ' A shared mull of type Mull marks a field mull
                                            ' crossing. It is only stored in the result if a
                                            ' surface flag is set for this end.
                                            If oMull.MullType = MullTypes.Mull Then
                                                bKneeWallCrossesFieldMullEnd1 = True
                                            End If
                                        End If
                                        If bHasCommonMulls2 Then Exit For
                                    Next
                                    If bHasCommonMulls2 Then Exit For
                                Next
                                If Not bHasCommonMulls2 Then
                                    bMakeBeginLandingAsExpected = False
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    ' When windows line up on both lists at this end, the end landing is not
                    ' extended.
                    If lstWindowsBelowVertMullOnRightSide.Count > 0 And lstWindowsOnRightSide.Count > 0 Then
                        bMakeEndLandingAsExpected = False
                    ElseIf lstWindowsBelowVertMullOnRightSide.Count > 0 Or lstWindowsOnRightSide.Count > 0 Then
                        Dim lstWindows As New WindowList
                        lstWindows.AddRange(lstWindowsOnRightSide)
                        lstWindows.AddRange(lstWindowsBelowVertMullOnRightSide)

                        ' The end side walks the other way. The first window is paired with
                        ' the bottom window on the matching side, and each later window with
                        ' the one before it.
                        For idx As Integer = 0 To lstWindows.Count - 1
                            'if all the windows have a common field mull continue
                            Dim oLeftWindow As Window = Nothing
                            If idx = 0 Then
                                'the first window joins the bottom window on the matching side of the mull
                                If lstWindowsOnRightSide.Count > 0 Then
                                    oLeftWindow = oBottomEndWindow
                                ElseIf lstWindowsBelowVertMullOnRightSide.Count > 0 Then
                                    oLeftWindow = oBottomFirstWindow
                                End If
                            Else
                                oLeftWindow = lstWindows(idx - 1)
                            End If
                            If oLeftWindow Is Nothing Then
                                bMakeEndLandingAsExpected = False
                                Exit For
                            Else
                                Dim bHasCommonMulls2 As Boolean = False 'assume that there is no common thing spanning this gap
                                For Each oMull As Mull In lstWindows(idx).BottomMulls
                                    For Each oMull2 As Mull In oLeftWindow.TopMulls
                                        If oMull Is oMull2 AndAlso oMull.MullType <> MullTypes.Blank Then
                                            bHasCommonMulls2 = True
                                            If oMull.MullType = MullTypes.Mull Then
                                                bKneeWallCrossesFieldMullEnd2 = True
                                            End If
                                        End If
                                        If bHasCommonMulls2 Then Exit For
                                    Next
                                    If bHasCommonMulls2 Then Exit For
                                Next
                                If Not bHasCommonMulls2 Then
                                    bMakeEndLandingAsExpected = False
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    'Extend the mull landings up to the shortest  back wall or kneewall on either side of the mull
                    '-------------------------------------------
                    If bMakeBeginLandingAsExpected Then
                        ' Windows before the mull are prepended, so index 0 becomes the new
                        ' top window. Both the segment lookup below and the label use this
                        ' order.
                        If lstWindowsOnLeftSide.Count > 0 Then
                            oKneeWallInfo.RightWindows.InsertRange(0, lstWindowsOnLeftSide)
                            oTopEndWindow = oKneeWallInfo.RightWindows(0)
                        End If
                        If lstWindowsBelowVertMullOnLeftSide.Count > 0 Then
                            oKneeWallInfo.LeftWindows.InsertRange(0, lstWindowsBelowVertMullOnLeftSide)
                            oTopFirstWindow = oKneeWallInfo.LeftWindows(0)
                        End If
                        'now extend it also to the shortest kneewall comp
                        If dictWideKneeWallCompSegs.ContainsKey(oTopFirstWindow) AndAlso dictWideKneeWallCompSegs.ContainsKey(oTopEndWindow) Then
                            ' Only the first Right segment of oTopEndWindow and the first
                            ' Bottom segment of oTopFirstWindow are compared; the Exit For
                            ' statements below stop after that pair. The begin landing moves
                            ' to the lower of their two Y values. For example, with mull
                            ' StartY 40, Right start Y 25 and Bottom end Y 10,
                            ' sBeginLandingStartY becomes 10 and bKneeWallOnSurfaceA_End1 is
                            ' set, because 25 > 10.
                            For Each oSecondWallRine As CompSegment In dictWideKneeWallCompSegs(oTopEndWindow)
                                If oSecondWallRine.Orientation = Orientation.Right Then
                                    For Each oRine As CompSegment In dictWideKneeWallCompSegs(oTopFirstWindow)
                                        If oRine.Orientation = Orientation.Bottom Then
                                            'skip this one if there is no extension because the windows etc. are all aligned horizontally or because the kneewall
                                            'does not go up past the mull.
                                            If CommonConstants.SinglesAreEqual(oVertMull.StartY, Math.Min(oSecondWallRine.StartPoint.Y, oRine.EndPoint.Y)) Then
                                                Exit For
                                            Else
                                                'set the aw that the lowest compseg will determine the mull's begin landing
                                                sBeginLandingStartY = Math.Min(oSecondWallRine.StartPoint.Y, oRine.EndPoint.Y)
                                                ' When the two segment ends coincide, neither
                                                ' surface flag is set, so the field mull crossing
                                                ' flags are not copied later.
                                                If Not CommonConstants.SinglesAreEqual(oSecondWallRine.StartPoint.Y, oRine.EndPoint.Y) Then
                                                    If oSecondWallRine.StartPoint.Y > oRine.EndPoint.Y Then
                                                        oKneeWallInfo.bKneeWallOnSurfaceA_End1 = True
                                                    Else
                                                        oKneeWallInfo.bKneeWallOnSurfaceB_End1 = True
                                                    End If
                                                End If
                                            End If
                                            Exit For
                                        End If
                                    Next
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    ' Windows after the mull are appended, so the last item becomes the new
                    ' bottom window for the segment lookup.
                    If bMakeEndLandingAsExpected Then
                        If lstWindowsOnRightSide.Count > 0 Then
                            oKneeWallInfo.RightWindows.AddRange(lstWindowsOnRightSide)
                            oBottomEndWindow = oKneeWallInfo.RightWindows(oKneeWallInfo.RightWindows.Count - 1)
                        End If
                        If lstWindowsBelowVertMullOnRightSide.Count > 0 Then
                            oKneeWallInfo.LeftWindows.AddRange(lstWindowsBelowVertMullOnRightSide)
                            oBottomFirstWindow = oKneeWallInfo.LeftWindows(oKneeWallInfo.LeftWindows.Count - 1)
                        End If
                        'now extend it also to the shortest kneewall comp
                        If dictWideKneeWallCompSegs.ContainsKey(oBottomFirstWindow) AndAlso dictWideKneeWallCompSegs.ContainsKey(oBottomEndWindow) Then
                            For Each oSecondWallRine As CompSegment In dictWideKneeWallCompSegs(oBottomEndWindow)
                                If oSecondWallRine.Orientation = Orientation.Right Then
                                    For Each oRine As CompSegment In dictWideKneeWallCompSegs(oBottomFirstWindow)
                                        If oRine.Orientation = Orientation.Bottom Then
                                            'skip this one if there is no extension because the windows etc. are all aligned horizontally or because the kneewall
                                            'does not go up past the mull.
                                            If CommonConstants.SinglesAreEqual(oVertMull.EndY, Math.Max(oSecondWallRine.EndPoint.Y, oRine.StartPoint.Y)) _
                                                Or oVertMull.EndY > Math.Max(oSecondWallRine.EndPoint.Y, oRine.StartPoint.Y) Then
                                                Exit For
                                            Else
                                                'check the slope of the windows
                                                Dim bVerticalSlope As Boolean = False
                                                ' The first Top segment of oBottomEndWindow is
                                                ' compared with the last Top segment of
                                                ' oBottomFirstWindow. If DoLineSegmentsAlign reports
                                                ' them aligned, the end landing Y is left at the
                                                ' mull's EndY and no surface flag is set for this
                                                ' end.
                                                For idx As Integer = 0 To dictWideKneeWallCompSegs(oBottomEndWindow).Length - 1
                                                    If dictWideKneeWallCompSegs(oBottomEndWindow)(idx).Orientation = Orientation.Top Then
                                                        For idx2 As Integer = dictWideKneeWallCompSegs(oBottomFirstWindow).Length - 1 To 0 Step -1
                                                            If dictWideKneeWallCompSegs(oBottomFirstWindow)(idx2).Orientation = Orientation.Top Then
                                                                If DoLineSegmentsAlign(dictWideKneeWallCompSegs(oBottomEndWindow)(idx), dictWideKneeWallCompSegs(oBottomFirstWindow)(idx2)) Then
                                                                    bVerticalSlope = True
                                                                End If
                                                                Exit For
                                                            End If
                                                        Next
                                                        Exit For
                                                    End If
                                                Next
                                                If Not bVerticalSlope Then
                                                    'set the aw that the lowest compseg will determine the mull's end landing
                                                    sEndLandingEndY = Math.Max(oSecondWallRine.EndPoint.Y, oRine.StartPoint.Y)
                                                    If Not CommonConstants.SinglesAreEqual(oSecondWallRine.EndPoint.Y, oRine.StartPoint.Y) Then
                                                        If oSecondWallRine.EndPoint.Y < oRine.StartPoint.Y Then
                                                            oKneeWallInfo.bKneeWallOnSurfaceA_End2 = True
                                                        Else
                                                            oKneeWallInfo.bKneeWallOnSurfaceB_End2 = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            Exit For
                                        End If
                                    Next
                                    Exit For
                                End If
                            Next
                        End If
                    End If


                    'store the sExtendEnd1 and the sExtedEnd2 
                    If (bMakeEndLandingAsExpected Or bMakeBeginLandingAsExpected) AndAlso Not (CommonConstants.SinglesAreEqual(sBeginLandingStartY, oVertMull.StartY) And CommonConstants.SinglesAreEqual(sEndLandingEndY, oVertMull.EndY)) Then
                        ' Extensions are stored only as positive distances past the mull ends.
                        ' For example, mull StartY 40, EndY 100, Height 60, begin Y 10 and end
                        ' Y 120 give sExtendEnd1 30, sExtendEnd2 20 and sNominalLength 110.
                        If Not CommonConstants.SinglesAreEqual(sBeginLandingStartY, oVertMull.StartY) AndAlso sBeginLandingStartY < oVertMull.StartY Then
                            oKneeWallInfo.sExtendEnd1 = oVertMull.StartY - sBeginLandingStartY
                        End If
                        If Not CommonConstants.SinglesAreEqual(sEndLandingEndY, oVertMull.EndY) AndAlso sEndLandingEndY > oVertMull.EndY Then
                            oKneeWallInfo.sExtendEnd2 = sEndLandingEndY - oVertMull.EndY
                        End If
                        oKneeWallInfo.sNominalLength = oVertMull.Height + oKneeWallInfo.sExtendEnd1 + oKneeWallInfo.sExtendEnd2
                        ' The label is the text before the first colon of the mull indicator,
                        ' then ": ", then the left windows joined by ", ", then " to ", then
                        ' the right windows. For example, mull "M1:x" with windows W1 and W2
                        ' on the left and W3 on the right gives "M1: W1, W2 to W3". An
                        ' indicator without a colon is used whole.
                        oKneeWallInfo.strVisualIndicator = Split(oVertMull.VisualIndicator, ":")(0) & ": "
                        'this part is for the windows
                        'I'm not counting horizontal mulls here, but that may become necessary
                        For Each oWin As AWindow In oKneeWallInfo.LeftWindows
                            ' Reference comparison with the first item decides where the
                            ' separators go, so the list order set by the landing steps is the
                            ' label order.
                            If Not oWin Is oKneeWallInfo.LeftWindows(0) Then
                                oKneeWallInfo.strVisualIndicator += ", "
                            End If
                            oKneeWallInfo.strVisualIndicator += oWin.VisualIndicator
                        Next
                        oKneeWallInfo.strVisualIndicator += " to "
                        For Each oWin As AWindow In oKneeWallInfo.RightWindows
                            If Not oWin Is oKneeWallInfo.RightWindows(0) Then
                                oKneeWallInfo.strVisualIndicator += ", "
                            End If
                            oKneeWallInfo.strVisualIndicator += oWin.VisualIndicator
                        Next

                        ' The crossing flags are copied only for an end where a kneewall
                        ' surface side was recorded. Otherwise they keep the default of the
                        ' info object.
                        If oKneeWallInfo.bKneeWallOnSurfaceA_End1 Or oKneeWallInfo.bKneeWallOnSurfaceB_End1 Then
                            oKneeWallInfo.bKneeWallCrossesFieldMullEnd1 = bKneeWallCrossesFieldMullEnd1
                        End If
                        If oKneeWallInfo.bKneeWallOnSurfaceA_End2 Or oKneeWallInfo.bKneeWallOnSurfaceB_End2 Then
                            oKneeWallInfo.bKneeWallCrossesFieldMullEnd2 = bKneeWallCrossesFieldMullEnd2
                        End If

                        'add this mull to the dictionary of information
                        pDictionary.Add(oVertMull, oKneeWallInfo)
                    End If
                End If

            Next
            ' The horizontal pass mirrors the vertical one, with X and Y swapped and the
            ' bottom and top windows in place of the left and right.
            For Each oHorzMull As Mull In pHorizontalMulls
                'skip this mull if there are no windows abutted to it
                If oHorzMull.BottomWindows.Count <= 0 OrElse oHorzMull.TopWindows.Count <= 0 Then Continue For

                'get the min of the mull's start X and end X
                Dim sBeginLandingStartX As Single = oHorzMull.StartX
                Dim sEndLandingEndX As Single = oHorzMull.EndX

                Dim oKneeWallInfo As New MilenixSteelKneeWallMullInfo
                oKneeWallInfo.BottomWindows.AddRange(oHorzMull.BottomWindows) 'start with the end info.BottomWindows of the mull.
                Dim oBottomLeftWindow As AWindow = oKneeWallInfo.BottomWindows(0)
                Dim oBottomRightWindow As AWindow = oKneeWallInfo.BottomWindows(oKneeWallInfo.BottomWindows.Count - 1)
                oKneeWallInfo.TopWindows.AddRange(oHorzMull.TopWindows) 'start with the end info.TopWindows of the mull.
                Dim oTopLeftWindow As AWindow = oKneeWallInfo.TopWindows(0)
                Dim oTopRightWindow As AWindow = oKneeWallInfo.TopWindows(oKneeWallInfo.TopWindows.Count - 1)

                'create lists on windows on either side of the mull
                Dim lstWindowsOnBottomLeftSide As New WindowList 'stores windows before the start of the mull that line up with its start side
                Dim lstWindowsOnTopLeftSide As New WindowList 'stores windows before the start of the mull that line up with its end side
                Dim lstWindowsOnBottomRightSide As New WindowList 'stores windows after the end of the mull that line up with its start side
                Dim lstWindowsOnTopRightSide As New WindowList 'stores windows after the end of the mull that line up with its end side
                Dim bMakeBeginLandingAsExpected As Boolean = True 'bTrue if the begin landing of the mull can be extended
                Dim bMakeEndLandingAsExpected As Boolean = True 'bTrue if the end landing of the mull can be extended
                Dim bKneeWallCrossesFieldMullEnd1 As Boolean = False 'bTrue if the kneewall crosses a field mull at the begin landing
                Dim bKneeWallCrossesFieldMullEnd2 As Boolean = False 'bTrue if the kneewall crosses a field mull at the end landing

                For Each oWindow2 As AWindow In oSMG.WIDs
                    If oKneeWallInfo.BottomWindows.Contains(oWindow2) OrElse oKneeWallInfo.TopWindows.Contains(oWindow2) _
                    OrElse Not dictWideKneeWallCompSegs.ContainsKey(oWindow2) Then Continue For
                    'skip any windows already considered
                    'determine if the windows are aligned vertically
                    Dim sVerticalSpan As Single = Math.Min(Math.Max(oWindow2.StartY, oWindow2.EndY), _
                   Math.Max(oHorzMull.StartY, oHorzMull.EndY)) - Math.Max(Math.Min(oWindow2.StartY, oWindow2.EndY), _
                   Math.Min(oHorzMull.StartY, oHorzMull.EndY))
                    'check if the vertical span is zero
                    If Not CommonConstants.SinglesAreEqual(sVerticalSpan, 0) AndAlso sVerticalSpan > 0 Then
                        'the windows are vertically aligned - check if they are to the left of the mull.
                        If CommonConstants.SinglesAreEqual(oWindow2.EndX, oHorzMull.StartX) OrElse oWindow2.EndX < oHorzMull.StartX Then
                            bMakeBeginLandingAsExpected = False
                        ElseIf CommonConstants.SinglesAreEqual(oWindow2.StartX, oHorzMull.EndX) OrElse oWindow2.StartX > oHorzMull.EndX Then
                            bMakeEndLandingAsExpected = False
                        Else
                            bMakeBeginLandingAsExpected = False
                            bMakeEndLandingAsExpected = False
                        End If
                    Else
                        'not vertically aligned - check the end landing
                        For Each oRine As CompSegment In dictWideKneeWallCompSegs(oWindow2)
                            ' Only a straight Top segment counts here: no radius and the same
                            ' Y at both ends. Its Y must equal the mull's StartY. A Left
                            ' segment counts when its start Y equals the mull's EndY.
                            If oRine.Orientation = Orientation.Top And oRine.ISRadius = 0 And CommonConstants.SinglesAreEqual(oRine.StartPoint.Y, oRine.EndPoint.Y) Then
                                'the windows are aligned horizontally with the start side of the mull
                                If CommonConstants.SinglesAreEqual(oRine.StartPoint.Y, oHorzMull.StartY) Then
                                    If CommonConstants.SinglesAreEqual(oWindow2.EndX, oHorzMull.StartX) OrElse oWindow2.EndX < oHorzMull.StartX Then
                                        lstWindowsOnBottomLeftSide.Add(oWindow2)
                                    ElseIf CommonConstants.SinglesAreEqual(oWindow2.StartX, oHorzMull.EndX) OrElse oWindow2.StartX > oHorzMull.EndX Then
                                        lstWindowsOnBottomRightSide.Add(oWindow2)
                                    Else
                                        bMakeBeginLandingAsExpected = False
                                        bMakeEndLandingAsExpected = False
                                    End If
                                End If
                            ElseIf oRine.Orientation = Orientation.Left AndAlso CommonConstants.SinglesAreEqual(oRine.StartPoint.Y, oHorzMull.EndY) Then 'the windows are aligned horizontally with the end side of the mull
                                If CommonConstants.SinglesAreEqual(oWindow2.EndX, oHorzMull.StartX) OrElse oWindow2.EndX < oHorzMull.StartX Then
                                    lstWindowsOnTopLeftSide.Add(oWindow2)
                                ElseIf CommonConstants.SinglesAreEqual(oWindow2.StartX, oHorzMull.EndX) OrElse oWindow2.StartX > oHorzMull.EndX Then
                                    lstWindowsOnTopRightSide.Add(oWindow2)
                                Else
                                    bMakeBeginLandingAsExpected = False
                                    bMakeEndLandingAsExpected = False
                                End If
                            End If
                            'if we can't extend the landing anyway exit the loop since all the mulls and compsegs will have the same end
                            If Not bMakeBeginLandingAsExpected And Not bMakeEndLandingAsExpected Then Exit For
                        Next
                    End If
                    If Not bMakeBeginLandingAsExpected And Not bMakeEndLandingAsExpected Then Exit For
                Next
                'make sure no other mulls block the landings
                If bMakeBeginLandingAsExpected Or bMakeEndLandingAsExpected Then
                    For Each otherMull As Mull In oSMG.Mulls
                        If otherMull Is oHorzMull OrElse otherMull.MullType = MullTypes.Blank Then Continue For
                        'include the landing extensions of the vertical mulls already found
                        Dim sOtherStartY As Single = otherMull.StartY
                        Dim sOtherEndY As Single = otherMull.EndY
                        ' A vertical mull already in the result is treated as spanning its
                        ' extended landings, so a vertical kneewall that was lengthened can
                        ' block this horizontal mull. For example, a vertical mull at Y 40 to
                        ' 100 with sExtendEnd1 30 and sExtendEnd2 20 is checked as Y 10 to
                        ' 120.
                        If pVerticalMulls.Contains(otherMull) AndAlso pDictionary.ContainsKey(otherMull) Then
                            sOtherStartY -= pDictionary(otherMull).sExtendEnd1
                            sOtherEndY += pDictionary(otherMull).sExtendEnd2
                        End If
                        Dim VerticalSpan As Single = Math.Min(Math.Max(sOtherStartY, sOtherEndY), _
                       Math.Max(oHorzMull.StartY, oHorzMull.EndY)) - Math.Max(Math.Min(sOtherStartY, sOtherEndY), _
                       Math.Min(oHorzMull.StartY, oHorzMull.EndY))
                        ' This is the same blocking rule as for vertical mulls, with X and Y
                        ' swapped.
                        If (otherMull.MullOrientation <> oHorzMull.MullOrientation AndAlso Not CommonConstants.SinglesAreEqual(VerticalSpan, 0) AndAlso VerticalSpan > 0) _
                            Or (otherMull.MullOrientation = oHorzMull.MullOrientation AndAlso (CommonConstants.SinglesAreEqual(VerticalSpan, 0) Or VerticalSpan > 0)) Then
                            If CommonConstants.SinglesAreEqual(otherMull.EndX, oHorzMull.StartX) OrElse otherMull.EndX < oHorzMull.StartX Then
                                bMakeBeginLandingAsExpected = False
                            ElseIf CommonConstants.SinglesAreEqual(otherMull.StartX, oHorzMull.EndX) OrElse otherMull.StartX > oHorzMull.EndX Then
                                bMakeEndLandingAsExpected = False
                            Else
                                bMakeBeginLandingAsExpected = False
                                bMakeEndLandingAsExpected = False
                            End If
                        End If
                        If Not bMakeBeginLandingAsExpected And Not bMakeEndLandingAsExpected Then Exit For
                    Next
                End If
                If bMakeBeginLandingAsExpected Or bMakeEndLandingAsExpected Then

                    ' This is an insertion sort by ascending StartX. Ties keep their original
                    ' order.
                    If lstWindowsOnBottomLeftSide.Count > 1 Then
                        'sort the windows and put the leftmost windows first
                        Dim lstNew As New WindowList
                        For Each oWindow As AWindow In lstWindowsOnBottomLeftSide
                            If lstNew.Count = 0 Then
                                lstNew.Add(oWindow)
                            Else
                                For idx As Integer = 0 To lstNew.Count - 1
                                    If oWindow.StartX < lstNew(idx).StartX Then
                                        'the window must be left of this one
                                        lstNew.Insert(idx, oWindow)
                                        Exit For
                                    ElseIf idx = lstNew.Count - 1 Then
                                        'reach the end so the window goes at the right
                                        lstNew.Add(oWindow)
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                        'now copy the items back into the original list from the new list
                        lstWindowsOnBottomLeftSide.Clear()
                        lstWindowsOnBottomLeftSide.AddRange(lstNew)
                    End If

                    ' This is the same ascending StartX sort.
                    If lstWindowsOnTopLeftSide.Count > 1 Then
                        'sort the windows and put the leftmost windows first
                        Dim lstNew As New WindowList
                        For Each oWindow As AWindow In lstWindowsOnTopLeftSide
                            If lstNew.Count = 0 Then
                                lstNew.Add(oWindow)
                            Else
                                For idx As Integer = 0 To lstNew.Count - 1
                                    If oWindow.StartX < lstNew(idx).StartX Then
                                        'the window must be left of this one
                                        lstNew.Insert(idx, oWindow)
                                        Exit For
                                    ElseIf idx = lstNew.Count - 1 Then
                                        'reach the end so the window goes at the right
                                        lstNew.Add(oWindow)
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                        'now copy the items back into the original list from the new list
                        lstWindowsOnTopLeftSide.Clear()
                        lstWindowsOnTopLeftSide.AddRange(lstNew)
                    End If

                    ' This is the same ascending StartX sort.
                    If lstWindowsOnTopRightSide.Count > 1 Then
                        'sort the windows and put the leftmost windows first
                        Dim lstNew As New WindowList
                        For Each oWindow As AWindow In lstWindowsOnTopRightSide
                            If lstNew.Count = 0 Then
                                lstNew.Add(oWindow)
                            Else
                                For idx As Integer = 0 To lstNew.Count - 1
                                    If oWindow.StartX < lstNew(idx).StartX Then
                                        'the window must be left of this one
                                        lstNew.Insert(idx, oWindow)
                                        Exit For
                                    ElseIf idx = lstNew.Count - 1 Then
                                        'reach the end so the window goes at the right
                                        lstNew.Add(oWindow)
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                        'now copy the items back into the original list from the new list
                        lstWindowsOnTopRightSide.Clear()
                        lstWindowsOnTopRightSide.AddRange(lstNew)
                    End If

                    ' This is the same ascending StartX sort.
                    If lstWindowsOnBottomRightSide.Count > 1 Then
                        'sort the windows and put the leftmost windows first
                        Dim lstNew As New WindowList
                        For Each oWindow As AWindow In lstWindowsOnBottomRightSide
                            If lstNew.Count = 0 Then
                                lstNew.Add(oWindow)
                            Else
                                For idx As Integer = 0 To lstNew.Count - 1
                                    If oWindow.StartX < lstNew(idx).StartX Then
                                        'the window must be left of this one
                                        lstNew.Insert(idx, oWindow)
                                        Exit For
                                    ElseIf idx = lstNew.Count - 1 Then
                                        'reach the end so the window goes at the right
                                        lstNew.Add(oWindow)
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                        'now copy the items back into the original list from the new list
                        lstWindowsOnBottomRightSide.Clear()
                        lstWindowsOnBottomRightSide.AddRange(lstNew)
                    End If

                    ' When windows line up on both left lists, the begin landing is not
                    ' extended.
                    If lstWindowsOnBottomLeftSide.Count > 0 And lstWindowsOnTopLeftSide.Count > 0 Then
                        bMakeBeginLandingAsExpected = False
                    ElseIf lstWindowsOnBottomLeftSide.Count > 0 Or lstWindowsOnTopLeftSide.Count > 0 Then
                        Dim lstWindows As New WindowList
                        lstWindows.AddRange(lstWindowsOnBottomLeftSide)
                        lstWindows.AddRange(lstWindowsOnTopLeftSide)
                        For idx As Integer = 0 To lstWindows.Count - 1
                            'if all the windows have a common field mull continue
                            Dim oTopWindow As Window = Nothing
                            If idx = lstWindows.Count - 1 Then
                                'the last window joins the left window on the matching side of the mull
                                If lstWindowsOnBottomLeftSide.Count > 0 Then
                                    oTopWindow = oBottomLeftWindow
                                ElseIf lstWindowsOnTopLeftSide.Count > 0 Then
                                    oTopWindow = oTopLeftWindow
                                End If
                            Else
                                oTopWindow = lstWindows(idx + 1)
                            End If
                            If oTopWindow Is Nothing Then
                                bMakeBeginLandingAsExpected = False
                                Exit For
                            Else
                                Dim bHasCommonMulls2 As Boolean = False
                                ' This horizontal chain pairs RightMulls of one window with
                                ' LeftMulls of the next. The last window is paired with the
                                ' mull's left window on the matching side.
                                For Each oMull As Mull In lstWindows(idx).RightMulls
                                    For Each oMull2 As Mull In oTopWindow.LeftMulls
                                        If oMull Is oMull2 AndAlso oMull.MullType <> MullTypes.Blank Then
                                            bHasCommonMulls2 = True
                                            If oMull.MullType = MullTypes.Mull Then
                                                bKneeWallCrossesFieldMullEnd1 = True
                                            End If
                                        End If
                                        If bHasCommonMulls2 Then Exit For
                                    Next
                                    If bHasCommonMulls2 Then Exit For
                                Next
                                If Not bHasCommonMulls2 Then
                                    bMakeBeginLandingAsExpected = False
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    'extend the end landing if needed
                    If lstWindowsOnBottomRightSide.Count > 0 And lstWindowsOnTopRightSide.Count > 0 Then
                        bMakeEndLandingAsExpected = False
                    ElseIf lstWindowsOnBottomRightSide.Count > 0 Or lstWindowsOnTopRightSide.Count > 0 Then
                        Dim lstWindows As New WindowList
                        lstWindows.AddRange(lstWindowsOnBottomRightSide)
                        lstWindows.AddRange(lstWindowsOnTopRightSide)
                        ' The first window is paired with the mull's right window on the
                        ' matching side, and each later window with the one before it.
                        For idx As Integer = 0 To lstWindows.Count - 1
                            'if all the windows have a common field mull continue
                            Dim oBottomWindow As Window = Nothing
                            If idx = 0 Then
                                'the first window joins the right window on the matching side of the mull
                                If lstWindowsOnBottomRightSide.Count > 0 Then
                                    oBottomWindow = oBottomRightWindow
                                ElseIf lstWindowsOnTopRightSide.Count > 0 Then
                                    oBottomWindow = oTopRightWindow
                                End If
                            Else
                                oBottomWindow = lstWindows(idx - 1)
                            End If
                            If oBottomWindow Is Nothing Then
                                bMakeEndLandingAsExpected = False
                                Exit For
                            Else
                                Dim bHasCommonMulls2 As Boolean = False 'assume that there is no common thing spanning this gap
                                For Each oMull As Mull In lstWindows(idx).LeftMulls
                                    For Each oMull2 As Mull In oBottomWindow.RightMulls
                                        If oMull Is oMull2 AndAlso oMull.MullType <> MullTypes.Blank Then
                                            bHasCommonMulls2 = True
                                            If oMull.MullType = MullTypes.Mull Then
                                                bKneeWallCrossesFieldMullEnd2 = True
                                            End If
                                        End If
                                        If bHasCommonMulls2 Then Exit For
                                    Next
                                    If bHasCommonMulls2 Then Exit For
                                Next
                                If Not bHasCommonMulls2 Then
                                    bMakeEndLandingAsExpected = False
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    'Extend the mull landings up to any back wall or kneewall comp
                    '-------------------------------------------
                    If bMakeBeginLandingAsExpected Then
                        If lstWindowsOnBottomLeftSide.Count > 0 Then
                            oKneeWallInfo.BottomWindows.InsertRange(0, lstWindowsOnBottomLeftSide)
                            oBottomLeftWindow = oKneeWallInfo.BottomWindows(0)
                        End If
                        If lstWindowsOnTopLeftSide.Count > 0 Then
                            oKneeWallInfo.TopWindows.InsertRange(0, lstWindowsOnTopLeftSide)
                            oTopLeftWindow = oKneeWallInfo.TopWindows(0)
                        End If
                        'now extend it also to the shortest kneewall comp
                        If dictWideKneeWallCompSegs.ContainsKey(oTopLeftWindow) AndAlso dictWideKneeWallCompSegs.ContainsKey(oBottomLeftWindow) Then
                            ' Only the first straight Top segment of oBottomLeftWindow and the
                            ' first Left segment of oTopLeftWindow are compared. The begin
                            ' landing moves to the smaller of their X values. For example,
                            ' with mull StartX 50, Top start X 20 and Left end X 35,
                            ' sBeginLandingStartX becomes 20 and bKneeWallOnSurfaceB_End1 is
                            ' set.
                            For Each oKneeWallRine As CompSegment In dictWideKneeWallCompSegs(oBottomLeftWindow)
                                If oKneeWallRine.Orientation = Orientation.Top AndAlso oKneeWallRine.ISRadius = 0 AndAlso CommonConstants.SinglesAreEqual(oKneeWallRine.StartPoint.Y, oKneeWallRine.EndPoint.Y) Then
                                    For Each oRine As CompSegment In dictWideKneeWallCompSegs(oTopLeftWindow)
                                        If oRine.Orientation = Orientation.Left Then
                                            'skip this one if there is no extension because the windows etc. are all aligned horizontally or because the kneewall
                                            'does not go up past the mull.
                                            If CommonConstants.SinglesAreEqual(oHorzMull.StartX, Math.Min(oKneeWallRine.StartPoint.X, oRine.EndPoint.X)) Then
                                                Exit For
                                            Else
                                                'set the distance that the lowest compseg will determine the mull's begin landing
                                                sBeginLandingStartX = Math.Min(oKneeWallRine.StartPoint.X, oRine.EndPoint.X)
                                                If Not CommonConstants.SinglesAreEqual(oKneeWallRine.StartPoint.X, oRine.EndPoint.X) Then
                                                    If oKneeWallRine.StartPoint.X > oRine.EndPoint.X Then
                                                        oKneeWallInfo.bKneeWallOnSurfaceA_End1 = True
                                                    Else
                                                        oKneeWallInfo.bKneeWallOnSurfaceB_End1 = True
                                                    End If
                                                End If
                                            End If
                                            Exit For
                                        End If
                                    Next
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    If bMakeEndLandingAsExpected Then
                        If lstWindowsOnBottomRightSide.Count > 0 Then
                            oKneeWallInfo.BottomWindows.AddRange(lstWindowsOnBottomRightSide)
                            oBottomRightWindow = oKneeWallInfo.BottomWindows(oKneeWallInfo.BottomWindows.Count - 1)
                        End If
                        If lstWindowsOnTopRightSide.Count > 0 Then
                            oKneeWallInfo.TopWindows.AddRange(lstWindowsOnTopRightSide)
                            oTopRightWindow = oKneeWallInfo.TopWindows(oKneeWallInfo.TopWindows.Count - 1)
                        End If
                        'now extend it also to the shortest kneewall comp
                        If dictWideKneeWallCompSegs.ContainsKey(oTopRightWindow) AndAlso dictWideKneeWallCompSegs.ContainsKey(oBottomRightWindow) Then
                            ' The same straight Top segment filter applies at this end. The
                            ' end landing moves to the larger X of the pair.
                            For Each oKneeWallRine As CompSegment In dictWideKneeWallCompSegs(oBottomRightWindow)
                                If oKneeWallRine.Orientation = Orientation.Top AndAlso oKneeWallRine.ISRadius = 0 AndAlso CommonConstants.SinglesAreEqual(oKneeWallRine.StartPoint.Y, oKneeWallRine.EndPoint.Y) Then
                                    For Each oRine As CompSegment In dictWideKneeWallCompSegs(oTopRightWindow)
                                        If oRine.Orientation = Orientation.Left Then
                                            'skip this one if there is no extension because the windows etc. are all aligned horizontally or because the kneewall
                                            'does not go up past the mull.
                                            If CommonConstants.SinglesAreEqual(oHorzMull.EndX, Math.Max(oKneeWallRine.EndPoint.X, oRine.StartPoint.X)) Then
                                                Exit For
                                            Else
                                                'set the distance that the farthest compseg will determine the mull's end landing
                                                sEndLandingEndX = Math.Max(oKneeWallRine.EndPoint.X, oRine.StartPoint.X)
                                                If Not CommonConstants.SinglesAreEqual(oKneeWallRine.EndPoint.X, oRine.StartPoint.X) Then
                                                    If oKneeWallRine.EndPoint.X < oRine.StartPoint.X Then
                                                        oKneeWallInfo.bKneeWallOnSurfaceA_End2 = True
                                                    Else
                                                        oKneeWallInfo.bKneeWallOnSurfaceB_End2 = True
                                                    End If
                                                End If
                                            End If
                                            Exit For
                                        End If
                                    Next
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    'store the sExtendEnd1 and the sExtendEnd2 landings
                    If (bMakeBeginLandingAsExpected Or bMakeEndLandingAsExpected) AndAlso Not (CommonConstants.SinglesAreEqual(sBeginLandingStartX, oHorzMull.StartX) And CommonConstants.SinglesAreEqual(sEndLandingEndX, oHorzMull.EndX)) Then
                        ' Extensions are stored only as positive distances past StartX and
                        ' EndX. The nominal length adds both to the mull's Width.
                        If Not CommonConstants.SinglesAreEqual(sBeginLandingStartX, oHorzMull.StartX) AndAlso sBeginLandingStartX < oHorzMull.StartX Then
                            oKneeWallInfo.sExtendEnd1 = oHorzMull.StartX - sBeginLandingStartX
                        End If
                        If Not CommonConstants.SinglesAreEqual(sEndLandingEndX, oHorzMull.EndX) AndAlso sEndLandingEndX > oHorzMull.EndX Then
                            oKneeWallInfo.sExtendEnd2 = sEndLandingEndX - oHorzMull.EndX
                        End If
                        oKneeWallInfo.sNominalLength = oHorzMull.Width + oKneeWallInfo.sExtendEnd1 + oKneeWallInfo.sExtendEnd2
                        ' The label follows the same format as for vertical mulls, with bottom
                        ' windows listed before " to " and top windows after it.
                        oKneeWallInfo.strVisualIndicator = Split(oHorzMull.VisualIndicator, ":")(0) & ": "
                        'this part is for the windows
                        For Each oWin As AWindow In oKneeWallInfo.BottomWindows
                            If Not oWin Is oKneeWallInfo.BottomWindows(0) Then
                                oKneeWallInfo.strVisualIndicator += ", "
                            End If
                            oKneeWallInfo.strVisualIndicator += oWin.VisualIndicator
                        Next
                        oKneeWallInfo.strVisualIndicator += " to "
                        For Each oWin As AWindow In oKneeWallInfo.TopWindows
                            If Not oWin Is oKneeWallInfo.TopWindows(0) Then
                                oKneeWallInfo.strVisualIndicator += ", "
                            End If
                            oKneeWallInfo.strVisualIndicator += oWin.VisualIndicator
                        Next

                        If oKneeWallInfo.bKneeWallOnSurfaceA_End1 Or oKneeWallInfo.bKneeWallOnSurfaceB_End1 Then
                            oKneeWallInfo.bKneeWallCrossesFieldMullEnd1 = bKneeWallCrossesFieldMullEnd1
                        End If
                        If oKneeWallInfo.bKneeWallOnSurfaceA_End2 Or oKneeWallInfo.bKneeWallOnSurfaceB_End2 Then
                            oKneeWallInfo.bKneeWallCrossesFieldMullEnd2 = bKneeWallCrossesFieldMullEnd2
                        End If

                        'add this mull to the dictionary of information
                        pDictionary.Add(oHorzMull, oKneeWallInfo)
                    End If
                End If

            Next
        End If

        ' The dictionary only holds mulls that received at least one landing extension.
        Return pDictionary
    End Function

#End Region

#End Region
End Class
