' Decides whether a mull has a neighbouring mull, reached through one of the windows it borders,
' that already has a given interior casing info. A horizontal mull is checked through the windows
' above and below it, using each window's left and right mulls. A vertical mull is checked through
' the windows to its left and right, using each window's top and bottom mulls. The caller supplies
' a dictionary that maps mulls to their casing info. A mull that is not a key in it never counts
' as a match.
Imports System.Data.SqlClient
Imports System.Math
Imports Microsoft.VisualBasic.FileIO
Imports DataAccessInterface
Imports System.Collections.Generic
Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary

#Region "Managing Drawing Views and Panels Functions"
    ''' <summary>
    ''' Returns True when at least one candidate mull found through a window touching oMull is a key
    ''' in dMulls and its value equals oInfo under the = operator.
    ''' </summary>
    Private Shared Function GetInteriorMullCasingInfo_FoundMatchingAdjacent(ByVal oMull As Mull, ByVal dMulls As Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo), ByVal oInfo As CommonConstants.MilenixInteriorMullCasingInfo) As Boolean
        ' The result starts as False. So a mull with an orientation other than Horizontal or
        ' Vertical, or with no bordering windows, returns False. Once the result is True, no later
        ' check resets it.
        Dim bResult As Boolean = False

        Select Case oMull.MullOrientation
            Case MullOrientations.Horizontal
                ' Windows above and below are scanned the same way, and an empty side adds no
                ' candidates. Example: a horizontal mull has one top window whose left mull M maps
                ' to oInfo. The result is then True even if nothing below it matches.
                If oMull.TopWindows.Count > 0 Then
                    For Each oWindow As AWindow In oMull.TopWindows
                        If oWindow.LeftMulls.Count > 0 Then
                            For Each oLeftMull As Mull In oWindow.LeftMulls
                                ' ContainsKey is tested first, so Item is read only for keys that
                                ' exist. Item would throw KeyNotFoundException for a missing key.
                                If dMulls.ContainsKey(oLeftMull) AndAlso dMulls.Item(oLeftMull) = oInfo Then
                                    bResult = True
                                End If
                            Next
                        End If
                        If oWindow.RightMulls.Count > 0 Then
                            For Each oRightMull As Mull In oWindow.RightMulls
                                If dMulls.ContainsKey(oRightMull) AndAlso dMulls.Item(oRightMull) = oInfo Then
                                    bResult = True
                                End If
                            Next
                        End If
                    Next
                End If
                If oMull.BottomWindows.Count > 0 Then
                    For Each oWindow As AWindow In oMull.BottomWindows
                        If oWindow.LeftMulls.Count > 0 Then
                            For Each oLeftMull As Mull In oWindow.LeftMulls
                                If dMulls.ContainsKey(oLeftMull) AndAlso dMulls.Item(oLeftMull) = oInfo Then
                                    bResult = True
                                End If
                            Next
                        End If
                        If oWindow.RightMulls.Count > 0 Then
                            For Each oRightMull As Mull In oWindow.RightMulls
                                If dMulls.ContainsKey(oRightMull) AndAlso dMulls.Item(oRightMull) = oInfo Then
                                    bResult = True
                                End If
                            Next
                        End If
                    Next
                End If
            ' Vertical mulls mirror the horizontal case: windows on the left and right supply
            ' their top and bottom mulls as candidates.
            Case MullOrientations.Vertical
                If oMull.LeftWindows.Count > 0 Then
                    For Each oWindow As AWindow In oMull.LeftWindows
                        If oWindow.TopMulls.Count > 0 Then
                            For Each oTopMull As Mull In oWindow.TopMulls
                                If dMulls.ContainsKey(oTopMull) AndAlso dMulls.Item(oTopMull) = oInfo Then
                                    bResult = True
                                End If
                            Next
                        End If
                        If oWindow.BottomMulls.Count > 0 Then
                            For Each oBottomMull As Mull In oWindow.BottomMulls
                                If dMulls.ContainsKey(oBottomMull) AndAlso dMulls.Item(oBottomMull) = oInfo Then
                                    bResult = True
                                End If
                            Next
                        End If
                    Next
                End If
                If oMull.RightWindows.Count > 0 Then
                    For Each oWindow As AWindow In oMull.RightWindows
                        If oWindow.TopMulls.Count > 0 Then
                            For Each oTopMull As Mull In oWindow.TopMulls
                                If dMulls.ContainsKey(oTopMull) AndAlso dMulls.Item(oTopMull) = oInfo Then
                                    bResult = True
                                End If
                            Next
                        End If
                        If oWindow.BottomMulls.Count > 0 Then
                            For Each oBottomMull As Mull In oWindow.BottomMulls
                                If dMulls.ContainsKey(oBottomMull) AndAlso dMulls.Item(oBottomMull) = oInfo Then
                                    bResult = True
                                End If
                            Next
                        End If
                    Next
                End If
        End Select

        ' The loops have no early exit, so every candidate is examined before returning. The
        ' outcome depends only on whether any match was seen.
        Return bResult
    End Function

#End Region

End Class
