' Flags mull positions in a VistaLuxe Collection assembly where a full-depth field mull sits next
' to a chain of basic-depth mulls that ends at a factory mull, and collects the field and factory
' mulls that touch the assembly's own windows. The VistaLuxe check finds the sub-mull group from
' the first window in oCommon.Windows and takes casing info for its interior mulls. It then runs a
' recursive walk for each full-depth separating field mull. A soft limitation is added for each
' mull whose walk succeeds. The first function stands alone and only returns a list; it changes no
' state.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel


Imports WeltaRia
Imports ZALDETIA.Interface
Imports ZALDETIA.DataAccess.Interface
Imports ZALDETIA.DataAccess.Interface.ConcreteRecords

Imports ZALDETIA.PK.CommonConstants
Imports ZALDETIA.PK.CommonSharedFunctions


Imports ZALDETIA.PK.UserConstants

Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations


    ''' <summary>
    ''' The result holds every separating field or factory mull in the sub-mull group that has at
    ''' least one window on any side that is the same object as a window in oCommon.Windows. The
    ''' list is empty when no sub-mull group or no mulls are found. Reading oCommon.Windows(0) needs
    ''' at least one window to be present.
    ''' </summary>
    Private Function ValidateApproval_GetAllFactoryFieldMulls(ByRef oCommon As AVSACommon) As MullList

        Dim oFieldAllMulls As New MullList
        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oCommon.Windows(0))
        If oSMG IsNot Nothing AndAlso oSMG.Mulls IsNot Nothing AndAlso oSMG.Mulls.Count > 0 Then

            For Each oMull As Mull In oSMG.Mulls

                ' Mulls of any other type are skipped, even when they touch the assembly's
                ' windows.
                If oMull.MullType = MullTypes.SeparatingFieldMull Or oMull.MullType = MullTypes.FactoryMull Then

                    ' The match uses reference identity (Is), not value equality. Once a match is
                    ' found, the remaining sides are not scanned.
                    Dim bHasFactoryWindow As Boolean = False

                    If oMull.LeftWindows.Count > 0 Then

                        For Each oFieldWindow As AWindow In oMull.LeftWindows

                            For Each oFactoryWindow As AWindow In oCommon.Windows

                                If oFieldWindow Is oFactoryWindow Then

                                    bHasFactoryWindow = True

                                End If
                                If bHasFactoryWindow = True Then Exit For

                            Next
                            If bHasFactoryWindow = True Then Exit For

                        Next

                    End If

                    If bHasFactoryWindow = False AndAlso oMull.RightWindows.Count > 0 Then

                        For Each oFieldWindow As AWindow In oMull.RightWindows

                            For Each oFactoryWindow As AWindow In oCommon.Windows

                                If oFieldWindow Is oFactoryWindow Then

                                    bHasFactoryWindow = True

                                End If
                                If bHasFactoryWindow = True Then Exit For

                            Next
                            If bHasFactoryWindow = True Then Exit For

                        Next

                    End If

                    If bHasFactoryWindow = False AndAlso oMull.TopWindows.Count > 0 Then

                        For Each oFieldWindow As AWindow In oMull.TopWindows

                            For Each oFactoryWindow As AWindow In oCommon.Windows

                                If oFieldWindow Is oFactoryWindow Then

                                    bHasFactoryWindow = True

                                End If
                                If bHasFactoryWindow = True Then Exit For

                            Next
                            If bHasFactoryWindow = True Then Exit For

                        Next

                    End If

                    If bHasFactoryWindow = False AndAlso oMull.BottomWindows.Count > 0 Then

                        For Each oFieldWindow As AWindow In oMull.BottomWindows

                            For Each oFactoryWindow As AWindow In oCommon.Windows

                                If oFieldWindow Is oFactoryWindow Then

                                    bHasFactoryWindow = True

                                End If
                                If bHasFactoryWindow = True Then Exit For
                            Next
                            If bHasFactoryWindow = True Then Exit For

                        Next

                    End If


                    ' Each mull is visited once in the loop, so it can be added at most once.
                    If bHasFactoryWindow Then oFieldAllMulls.Add(oMull)

                End If
            Next

        End If

        Return oFieldAllMulls

    End Function


    ''' <summary>
    ''' Returns True when at least one soft limitation was added for some mull in oCommon.Mulls. It
    ''' returns False when there are no mulls, no sub-mull group, or any window in the group is
    ''' outside the series.
    ''' </summary>
    Private Function ValidateApproval_VistaLuxeFactoryMull(ByRef oCommon As AVSACommon) As Boolean

        Dim bAddApprovalLimit As Boolean = False

        If oCommon.Mulls.Count > 0 Then

            Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oCommon.Windows(0))

            If oSMG IsNot Nothing Then

                Dim bIsVistaLuxeCollection As Boolean = True

                ' A single window that is not VistaLuxe, or is a complementary product, turns off
                ' the whole check. A group with no windows leaves the flag True.
                For Each oWindow As WeltaRia.AWindow In oSMG.WIDs
                    If oWindow.SeriesName <> "VistaLuxe Collection" OrElse
                       CSSharedFunctions.CC_IsComplementaryProducts(oWindow) = True Then

                        bIsVistaLuxeCollection = False
                    End If
                Next

                If bIsVistaLuxeCollection = True Then

                    ' The casing info is keyed by mull. Its text form is matched below: "Full"
                    ' marks the mull being checked, and "Basic" marks the mulls the walk may pass
                    ' through.
                    Dim dMulls As Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo) = CSSharedFunctions.GetInteriorMullCasingInfo(oSMG)

                    For Each oMull As WeltaRia.Mull In oCommon.Mulls

                        Dim bInteriorMullHasAttachedBL As Boolean = False

                        Dim oMullWindows As WeltaRia.WindowList = New WeltaRia.WindowList
                        ' Only the two sides facing across the mull are searched: top and bottom
                        ' for a horizontal mull, left and right for a vertical one. Any other
                        ' orientation leaves the list empty, so no limitation is raised.
                        Select Case oMull.MullOrientation
                            Case WeltaRia.MullOrientations.Horizontal
                                oMullWindows.AddRange(oMull.TopWindows)
                                oMullWindows.AddRange(oMull.BottomWindows)
                            Case WeltaRia.MullOrientations.Vertical
                                oMullWindows.AddRange(oMull.LeftWindows)
                                oMullWindows.AddRange(oMull.RightWindows)
                        End Select

                        ' Only a separating field mull whose casing text contains "Full" is
                        ' searched. A mull missing from the dictionary is skipped, which avoids a
                        ' failed key lookup.
                        If oMull.MullType = MullTypes.SeparatingFieldMull AndAlso
                           dMulls.ContainsKey(oMull) AndAlso dMulls(oMull).ToString.Contains("Full") Then
                            ' One visited list is shared by all windows of this mull. A window
                            ' reached from one side is therefore not searched again from the
                            ' other, and a fresh list per mull lets windows be searched again for
                            ' the next mull.
                            Dim oCheckedWList As New WeltaRia.WindowList
                            For Each oWindow As WeltaRia.AWindow In oMullWindows

                                If ValidateApproval_VistaLuxeFullDepthMull_HasAttachedBasicDepthFieldMull(oWindow, oCheckedWList, oMull, dMulls) = True Then

                                    bInteriorMullHasAttachedBL = True
                                    Exit For
                                End If

                            Next

                        End If

                        If bInteriorMullHasAttachedBL = True Then

                            bAddApprovalLimit = True
                            ' The message names the mull by its VisualIndicator twice. It is added
                            ' once per mull that qualifies.
                            AddWindowLimitation_Soft("Mulling Limitation: Mull " & oMull.VisualIndicator & ": Milenix recommends the use of a Field Mull based on the location of other Field Mulls in the assembly.  The availability and price of this assembly without a Field Mull at Mull " & oMull.VisualIndicator & " will not be guaranteed until reviewed and approved by Milenix.", oCommon)

                        End If

                    Next


                End If

            End If

        End If

        Return bAddApprovalLimit

    End Function


    ''' <summary>
    ''' Depth-first walk from oWindow that returns True when a basic-depth factory mull can be
    ''' reached through basic-depth separating field mulls. The search keeps going in the same
    ''' direction: a left mull leads to that mull's left windows, and so on. Example: full mull M1
    ''' has window A on its left. A's left mull M2 is basic and field, with window C on its left.
    ''' C's left mull M3 is basic and factory. The call for A reaches M2, recurses into C, finds M3
    ''' and returns True.
    ''' </summary>
    Private Function ValidateApproval_VistaLuxeFullDepthMull_HasAttachedBasicDepthFieldMull(ByVal oWindow As AWindow, ByRef oCheckedWList As WindowList, ByVal oMull As Mull, ByVal dMulls As Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo)) As Boolean

        ' The visited list stops cycles and repeated work. A window that was already checked
        ' returns False straight away.
        If oCheckedWList.Contains(oWindow) = False Then

            oCheckedWList.Add(oWindow)

            ' The mull the walk arrived through (oMull) is excluded so the search never turns
            ' back. Mulls that are NotDefined, missing from the dictionary or not "Basic" end that
            ' branch.
            For Each oAttachedMull As Mull In oWindow.LeftMulls
                If Not oAttachedMull Is oMull AndAlso
                   oAttachedMull.MullType <> MullTypes.NotDefined AndAlso
                   dMulls.ContainsKey(oAttachedMull) AndAlso
                   dMulls(oAttachedMull).ToString.StartsWith("Basic") Then

                    If oAttachedMull.MullType = MullTypes.FactoryMull Then
                        Return True
                    ElseIf oAttachedMull.MullType = MullTypes.SeparatingFieldMull Then
                        ' The attached field mull becomes the excluded mull for the next level,
                        ' and its windows on the far side are searched in turn.
                        For Each oWin As AWindow In oAttachedMull.LeftWindows
                            If ValidateApproval_VistaLuxeFullDepthMull_HasAttachedBasicDepthFieldMull(oWin, oCheckedWList, oAttachedMull, dMulls) = True Then
                                Return True
                            End If
                        Next
                    End If
                End If
            Next
            ' Same test as the left side, continuing rightward through each attached mull's
            ' RightWindows.
            For Each oAttachedMull As Mull In oWindow.RightMulls
                If Not oAttachedMull Is oMull AndAlso
                   oAttachedMull.MullType <> MullTypes.NotDefined AndAlso
                   dMulls.ContainsKey(oAttachedMull) AndAlso
                   dMulls(oAttachedMull).ToString.StartsWith("Basic") Then

                    If oAttachedMull.MullType = MullTypes.FactoryMull Then
                        Return True
                    ElseIf oAttachedMull.MullType = MullTypes.SeparatingFieldMull Then
                        For Each oWin As AWindow In oAttachedMull.RightWindows
                            If ValidateApproval_VistaLuxeFullDepthMull_HasAttachedBasicDepthFieldMull(oWin, oCheckedWList, oAttachedMull, dMulls) = True Then
                                Return True
                            End If
                        Next
                    End If
                End If
            Next
            ' Same test for mulls above the window, continuing upward through TopWindows.
            For Each oAttachedMull As Mull In oWindow.TopMulls
                If Not oAttachedMull Is oMull AndAlso
                   oAttachedMull.MullType <> MullTypes.NotDefined AndAlso
                   dMulls.ContainsKey(oAttachedMull) AndAlso
                   dMulls(oAttachedMull).ToString.StartsWith("Basic") Then

                    If oAttachedMull.MullType = MullTypes.FactoryMull Then
                        Return True
                    ElseIf oAttachedMull.MullType = MullTypes.SeparatingFieldMull Then
                        For Each oWin As AWindow In oAttachedMull.TopWindows
                            If ValidateApproval_VistaLuxeFullDepthMull_HasAttachedBasicDepthFieldMull(oWin, oCheckedWList, oAttachedMull, dMulls) = True Then
                                Return True
                            End If
                        Next
                    End If
                End If
            Next
            ' Same test for mulls below the window, continuing downward through BottomWindows.
            For Each oAttachedMull As Mull In oWindow.BottomMulls
                If Not oAttachedMull Is oMull AndAlso
                   oAttachedMull.MullType <> MullTypes.NotDefined AndAlso
                   dMulls.ContainsKey(oAttachedMull) AndAlso
                   dMulls(oAttachedMull).ToString.StartsWith("Basic") Then

                    If oAttachedMull.MullType = MullTypes.FactoryMull Then
                        Return True
                    ElseIf oAttachedMull.MullType = MullTypes.SeparatingFieldMull Then
                        For Each oWin As AWindow In oAttachedMull.BottomWindows
                            If ValidateApproval_VistaLuxeFullDepthMull_HasAttachedBasicDepthFieldMull(oWin, oCheckedWList, oAttachedMull, dMulls) = True Then
                                Return True
                            End If
                        Next
                    End If
                End If
            Next
        End If

        ' Reached when the window was already visited or no side leads to a basic-depth factory
        ' mull.
        Return False

    End Function

End Class
