Imports System.Math
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.CSSingleSashFunctions
Imports WeltaRia.PKLibrary.CSDoubleSashFunctions
Imports WeltaRia.PKLibrary.CSBoxFrameFunctions

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region " Exterior Door Frame Parts "
#Region " Heritage Series 1026 Exterior Door System "

    ''' <summary>
    ''' Returns the hinging lookup for one slab of an exterior door. The slab name defaults to
    ''' "Slab" and changes only when the parent windowset has more than one panel wide.
    ''' </summary>
    Private Function CreateBOMParts_ExteriorDoor_Frame_GetPanelHingingByIndex(ByVal oWindow As AWindow, ByVal iSlabIndex As Integer) As String

        Dim sHingeDir As String = ""
        Dim sHingeType, sOperType As String
        Dim rPanelCount As Single
        Dim oSashList As WindowList
        Dim sMultiSlabName As String = ""

        sHingeType = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        sOperType = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)
        ' Stays 0 when there is no parent windowset or the layout question is not defined, so the
        ' door is treated as a single slab.
        rPanelCount = 0
        If oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.LayoutQuestions.IsDefined("Number of Panels Wide") Then
                rPanelCount = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If
        oSashList = oWindow.SubUnits.GetByType(SubUnitTypes.Panel)

        sMultiSlabName = "Slab"
        If rPanelCount > 1 Then
            ' Here the index is zero-based: a panel sub-unit exists at iSlabIndex, and its own
            ' name is used.
            If oSashList.Count > 0 AndAlso iSlabIndex <= oSashList.Count - 1 Then
                sMultiSlabName = oSashList(iSlabIndex).SubUnitName
            Else
                ' Without a matching panel sub-unit the names are keyed from 1 to 4. For example,
                ' 3 panels and index 2 give "Center Slab", and 2 panels and index 2 give "Right
                ' Slab". Index 0, or any index above 4, keeps "Slab".
                Select Case iSlabIndex
                    Case 1
                        If rPanelCount > 1 Then sMultiSlabName = "Left Slab"
                    Case 2
                        If rPanelCount = 4 Then
                            sMultiSlabName = "Left Center Slab"
                        ElseIf rPanelCount = 3 Then
                            sMultiSlabName = "Center Slab"
                        ElseIf rPanelCount = 2 Then
                            sMultiSlabName = "Right Slab"
                        End If
                    Case 3
                        If rPanelCount = 4 Then
                            sMultiSlabName = "Right Center Slab"
                        ElseIf rPanelCount = 3 Then
                            sMultiSlabName = "Right Slab"
                        End If
                    Case 4
                        If rPanelCount = 4 Then
                            sMultiSlabName = "Right Slab"
                        End If
                End Select
            End If
        End If
        sHingeDir = CommonConstants.PK_LookupAttribute(oWindow, "202", sHingeType, sMultiSlabName, sOperType)

        Return sHingeDir
    End Function
    Private Function CreateBOMParts_ExteriorDoor_Frame_GetPanelWidthByIndex(ByVal oWindow As AWindow, ByVal iSlabIndex As Integer) As Single

        Dim oSashList As WindowList
        Dim rPanelW As Single = 0.0

        oSashList = oWindow.SubUnits.GetByType(SubUnitTypes.Panel)
        ' The panel's own width is used only when a panel sub-unit exists at this zero-based
        ' index.
        If oSashList.Count > 0 AndAlso iSlabIndex <= oSashList.Count - 1 Then
            rPanelW = oSashList(iSlabIndex).Width
        Else
            ' Otherwise the width is calculated for the whole window, whatever the index.
            rPanelW = CustomValue("CalculateSashOSMWidth", CType(oWindow.ParentCommon, VSACommon), CType(oWindow, Window))
        End If

        Return rPanelW
    End Function
    Private Function CreateBOMParts_ExteriorDoor_Frame_GetPanelHeightByIndex(ByVal oWindow As AWindow, ByVal iSlabIndex As Integer) As Single

        Dim oSashList As WindowList
        Dim rPanelH As Single = 0.0

        oSashList = oWindow.SubUnits.GetByType(SubUnitTypes.Panel)
        ' Same rule as the width: a panel at this index, or else the height calculated for the
        ' whole window.
        If oSashList.Count > 0 AndAlso iSlabIndex <= oSashList.Count - 1 Then
            rPanelH = oSashList(iSlabIndex).Height
        Else
            rPanelH = CustomValue("CalculateSashOSMHeight", CType(oWindow.ParentCommon, VSACommon), CType(oWindow, Window))
        End If

        Return rPanelH
    End Function
    ''' <summary>
    ''' Returns False when another door creates this shared head part. On a True return, sLengthAdd
    ''' holds the added length for the head. Any other part, orientation or door type returns True
    ''' and leaves sLengthAdd untouched.
    ''' </summary>
    Private Function CreateBOMParts_ExteriorDoor_Frame_RunExtendPart(ByVal oWindow As AWindow, ByVal strOrientation As String, ByVal strPartType As String, ByRef sLengthAdd As Single) As Boolean

        'the head jamb is shared between aligned inswing doors joined by factory vinyl mulls

        Dim bIsXODoor As Boolean = False
        Dim strHingeConfig As String = ""
        Dim strFrameThickness As String = ""
        Dim oList As WindowList

        'the head is only extended across the doors when the frame depth and hinge config match, otherwise the frame member lengths would not match up
        bIsXODoor = CC_IsExteriorDoor(CType(oWindow, Window))
        strHingeConfig = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)
        strFrameThickness = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True)
        ' jamb && heritage series && inswing
        '     head; cascade the contribution of the mulled window sizes
        If ((strPartType = "Jamb") Or (strPartType = "Extension Jamb")) And (strOrientation = "Head") And (bIsXODoor) And _
        (strHingeConfig = "Inswing") And (oWindow.SeriesName = "Heritage Series") And (oWindow.Shape = WindowTypes.Rectangular) Then
            ' The list keeps left-to-right order. The left walk inserts at the front and the right
            ' walk appends, so the first item is the leftmost door and the last is the rightmost.
            oList = New WindowList
            oList.Add(oWindow)
            Dim iFoundCount As Integer = 0
            Dim oLeftWindow, oRightWindow As AWindow
            ' Repeats until a pass adds nothing, which walks outward one door at a time from the
            ' current end of the list.
            While iFoundCount <> oList.Count
                iFoundCount = oList.Count
                'if more than one window exists; only one window will be found left or right as each offset in the configuration occurs from left to right in the list
                oLeftWindow = oList(0)
                If oLeftWindow.LeftMulls.Count > 0 Then
                    For Each oMull As Mull In oLeftWindow.LeftMulls
                        ' Only a factory vinyl mull with exactly one window on each side can carry
                        ' the head across.
                        If oMull.MullType = MullTypes.FactoryVinyl AndAlso oMull.LeftWindows.Count = 1 AndAlso oMull.RightWindows.Count = 1 Then
                            If oMull.SelectedMullOption Is Nothing OrElse Not oMull.SelectedMullOption.BackendName.Contains("Steel Stiffener") Then
                                ' A neighbour joins only when it is rectangular with exactly the
                                ' same StartY and EndY, is an inswing exterior door with the same
                                ' frame thickness, and is also Heritage Series.
                                For Each oTestWindow As AWindow In oMull.LeftWindows
                                    'all aligned doors may not have the same width or the mull may be factory steel stiffener; bi-part door system
                                    '     both conditions must match to create the contributions to the frame pieces
                                    If oTestWindow.Shape = WindowTypes.Rectangular And oTestWindow.StartY = oLeftWindow.StartY And oTestWindow.EndY = oLeftWindow.EndY Then
                                        If CC_IsExteriorDoor(CType(oTestWindow, Window)) AndAlso CommonConstants.GetQuestionCurrentBackEndValue(oTestWindow, "Unit", "Operation", True) = "Inswing" AndAlso _
                                        CommonConstants.GetQuestionCurrentBackEndValue(oTestWindow, "Unit", "Frame Thickness", True) = strFrameThickness AndAlso _
                                        oTestWindow.SeriesName = "Heritage Series" Then
                                            oList.Insert(0, oTestWindow)
                                        End If
                                    End If
                                Next
                                ' Stops scanning once a door is added, so the next pass starts
                                ' from the new leftmost door.
                                If iFoundCount <> oList.Count Then Exit For
                            End If
                        End If
                    Next
                End If
            End While
            ' Reset so the right walk runs at least once.
            iFoundCount = 0
            While iFoundCount <> oList.Count
                iFoundCount = oList.Count
                'if more than one window exists; only one window will be found left or right as each offset in the configuration occurs from left to right in the list
                oRightWindow = oList(oList.Count - 1)
                If oRightWindow.RightMulls.Count > 0 Then
                    For Each oMull As Mull In oRightWindow.RightMulls
                        If oMull.MullType = MullTypes.FactoryVinyl AndAlso oMull.LeftWindows.Count = 1 AndAlso oMull.RightWindows.Count = 1 Then
                            If oMull.SelectedMullOption Is Nothing OrElse Not oMull.SelectedMullOption.BackendName.Contains("Steel Stiffener") Then
                                For Each oTestWindow As AWindow In oMull.RightWindows
                                    'all aligned doors may not have the same width or the mull may be factory steel stiffener; bi-part door system
                                    '     both conditions must match to create the contributions to the frame pieces
                                    If oTestWindow.Shape = WindowTypes.Rectangular And oTestWindow.StartY = oRightWindow.StartY And oTestWindow.EndY = oRightWindow.EndY Then
                                        If CC_IsExteriorDoor(CType(oTestWindow, Window)) AndAlso CommonConstants.GetQuestionCurrentBackEndValue(oTestWindow, "Unit", "Operation", True) = "Inswing" AndAlso _
                                        CommonConstants.GetQuestionCurrentBackEndValue(oTestWindow, "Unit", "Frame Thickness", True) = strFrameThickness AndAlso _
                                        oTestWindow.SeriesName = "Heritage Series" Then
                                            oList.Add(oTestWindow)
                                        End If
                                    End If
                                Next
                                If iFoundCount <> oList.Count Then Exit For
                            End If
                        End If
                    Next
                End If
            End While
            ' A lone door keeps its own head length and returns True.
            If oList.Count > 1 Then
                If CObj(oWindow) Is CObj(oList(0)) Then
                    Dim oFirstWindow As AWindow = oList(0)
                    Dim oLastWindow As AWindow = oList(oList.Count - 1)
                    ' Adds the span from this door's right edge to the last door's right edge.
                    ' Example: EndX 36 on this door and 108 on the last door adds 72.
                    sLengthAdd = sLengthAdd + (oLastWindow.EndX - oFirstWindow.EndX)
                Else
                    'the part is created by the first aligned door
                    Return False
                End If
            End If
        End If

        Return True

    End Function
    ''' <summary>
    ''' When there is no sub mull group, the list is empty and both mulls are Nothing. The outer
    ''' frame flags are not assigned and keep the caller's values.
    ''' </summary>
    Private Sub GetExteriorDoorAlignedAtSillPartInfo(ByVal oWindow As AWindow, ByRef oWList As WindowList, ByRef oLeftMull As Mull, ByRef oRightMull As Mull, _
            ByRef bLeftValid As Boolean, ByRef bRightValid As Boolean, ByRef bOuterDoorFrameLeft As Boolean, ByRef bOuterDoorFrameRight As Boolean)
        'finds the windows aligned with this door at the sill; only windows joined by factory vinyl mulls are added to the list

        oWList = New WindowList
        oLeftMull = Nothing
        oRightMull = Nothing
        bLeftValid = False
        bRightValid = False
        Dim bTest As Boolean = False

        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
        If Not oSMG Is Nothing Then

            oWList.Add(oWindow)
            Dim iFoundCount As Integer = 0
            Dim oLeftWindow, oRightWindow As AWindow
            Dim oLeftMullGeneric, oRightMullGeneric As Mull
            While iFoundCount <> oWList.Count
                iFoundCount = oWList.Count
                'if more than one window exists; only one window will be found left or right as each offset in the configuration occurs from left to right in the list
                oLeftWindow = oWList(0)
                ' Reset on every pass, so the flag describes the leftmost window reached.
                bOuterDoorFrameLeft = True
                If oLeftWindow.LeftMulls.Count > 0 Then
                    ' A mull is at the sill when its StartY equals or is below the original door's
                    ' StartY. The comparison is always against oWindow, not against the current
                    ' end window.
                    For Each oLeftMullGeneric In oLeftWindow.LeftMulls
                        'line up mulls are always in line of sight at the sill
                        If oLeftMullGeneric.MullType <> MullTypes.None AndAlso (CommonConstants.SinglesAreEqual(oLeftMullGeneric.StartY, oWindow.StartY) Or _
                        (oLeftMullGeneric.StartY < oWindow.StartY)) Then
                            'at the sill
                            If oLeftMull Is Nothing Then oLeftMull = oLeftMullGeneric

                            bTest = False
                            For Each oTestWindow As AWindow In oLeftMullGeneric.LeftWindows
                                If CommonConstants.SinglesAreEqual(oTestWindow.StartY, oWindow.StartY) Then
                                    ' Any mull type with an aligned window marks the side valid.
                                    ' Only a factory vinyl mull adds the window, so the walk stops
                                    ' at any other mull type.
                                    If oLeftMullGeneric.MullType = MullTypes.FactoryVinyl Then
                                        oWList.Insert(0, oTestWindow)
                                    End If
                                    ' Overwritten on each aligned find, so this ends as the
                                    ' outermost mull that had an aligned window.
                                    oLeftMull = oLeftMullGeneric
                                    bLeftValid = True
                                    bOuterDoorFrameLeft = False
                                    bTest = True
                                    Exit For
                                End If
                            Next
                            ' With no aligned window behind this mull, the next mull is tried.
                            If Not bTest Then Continue For
                            'found the left mull
                            Exit For
                        Else
                            ' A mull that is not at the sill, or of type None, clears the outer
                            ' frame flag.
                            bOuterDoorFrameLeft = False
                        End If
                    Next
                End If
            End While
            iFoundCount = 0
            While iFoundCount <> oWList.Count
                iFoundCount = oWList.Count
                'if more than one window exists; only one window will be found left or right as each offset in the configuration occurs from left to right in the list
                oRightWindow = CType(oWList(oWList.Count - 1), AWindow)
                ' Mirrors the left walk. Windows are appended, so the list stays in left-to-right
                ' order.
                bOuterDoorFrameRight = True
                If oRightWindow.RightMulls.Count > 0 Then
                    For Each oRightMullGeneric In oRightWindow.RightMulls
                        'line up mulls are always in line of sight at the sill
                        If oRightMullGeneric.MullType <> MullTypes.None AndAlso (CommonConstants.SinglesAreEqual(oRightMullGeneric.StartY, oWindow.StartY) Or _
                        (oRightMullGeneric.StartY < oWindow.StartY)) Then
                            'at the sill
                            If oRightMull Is Nothing Then oRightMull = oRightMullGeneric

                            bTest = False
                            For Each oTestWindow As AWindow In oRightMullGeneric.RightWindows
                                If CommonConstants.SinglesAreEqual(oTestWindow.StartY, oWindow.StartY) Then
                                    If oRightMullGeneric.MullType = MullTypes.FactoryVinyl Then
                                        oWList.Add(oTestWindow)
                                    End If
                                    oRightMull = oRightMullGeneric
                                    bRightValid = True
                                    bOuterDoorFrameRight = False
                                    bTest = True
                                    Exit For
                                End If
                            Next
                            If Not bTest Then Continue For
                            'found the right mull
                            Exit For
                        Else
                            bOuterDoorFrameRight = False
                        End If
                    Next
                End If
            End While
            'was anything found;
            bTest = False
            ' The list always holds oWindow here, so it is cleared only when none of the collected
            ' windows is an exterior door. The mulls and flags keep their values.
            For Each oTestWindow As AWindow In oWList
                If CC_IsExteriorDoor(CType(oTestWindow, Window)) Then
                    bTest = True
                    Exit For
                End If
            Next
            If Not bTest Then oWList.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Same walk as GetExteriorDoorAlignedAtSillPartInfo, but both factory vinyl and steel mulls
    ''' qualify and every aligned window is added. oLeftMull and oRightMull stay as the first
    ''' qualifying mull beside oWindow, because they are never replaced.
    ''' </summary>
    Public Sub GetExteriorDoorAlignedAtSill_FieldAndFactoryMulled(ByVal oWindow As AWindow, ByRef oWList As WindowList, _
            ByRef oLeftMull As Mull, ByRef oRightMull As Mull, ByRef bLeftValid As Boolean, _
            ByRef bRightValid As Boolean, ByRef bOuterDoorFrameLeft As Boolean, ByRef bOuterDoorFrameRight As Boolean)


        oWList = New WindowList
        oLeftMull = Nothing
        oRightMull = Nothing
        bLeftValid = False
        bRightValid = False

        'finds the windows aligned with this door at the sill across factory vinyl and steel mulls

        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)

        If Not oSMG Is Nothing Then

            oWList.Add(oWindow)
            Dim iFoundCount As Integer = 0
            Dim oLeftWindow, oRightWindow As AWindow
            Dim oLeftMullGeneric, oRightMullGeneric As Mull


            While iFoundCount <> oWList.Count
                iFoundCount = oWList.Count
                'if more than one window exists; only one window will be found left or right as each offset in the configuration occurs from left to right in the list
                oLeftWindow = oWList(0)
                ' Reset on every pass, so the flag describes the leftmost window reached.
                bOuterDoorFrameLeft = True
                If oLeftWindow.LeftMulls.Count > 0 Then
                    For Each oLeftMullGeneric In oLeftWindow.LeftMulls
                        'line up mulls are always in line of sight at the sill
                        If (oLeftMullGeneric.MullType = MullTypes.FactoryVinyl Or oLeftMullGeneric.MullType = MullTypes.Steel) AndAlso _
                        (CommonConstants.SinglesAreEqual(oLeftMullGeneric.StartY, oWindow.StartY) Or (oLeftMullGeneric.StartY < oWindow.StartY)) Then
                            'at the sill
                            If oLeftMull Is Nothing Then oLeftMull = oLeftMullGeneric

                            ' Any window whose StartY matches the door's sill joins the list,
                            ' whichever of the two mull types joins it.
                            For Each oTestWindow As AWindow In oLeftMullGeneric.LeftWindows
                                If CommonConstants.SinglesAreEqual(oTestWindow.StartY, oWindow.StartY) Then
                                    oWList.Insert(0, oTestWindow)
                                    bLeftValid = True
                                    bOuterDoorFrameLeft = False
                                    Exit For
                                End If
                            Next

                            'found the left mull
                            If iFoundCount <> oWList.Count Then Exit For
                        Else
                            bOuterDoorFrameLeft = False
                        End If
                    Next
                End If
            End While

            ' Reset so the right walk runs at least once.
            iFoundCount = 0
            While iFoundCount <> oWList.Count
                iFoundCount = oWList.Count
                'if more than one window exists; only one window will be found left or right as each offset in the configuration occurs from left to right in the list
                oRightWindow = oWList(oWList.Count - 1)
                bOuterDoorFrameRight = True
                If oRightWindow.RightMulls.Count > 0 Then
                    For Each oRightMullGeneric In oRightWindow.RightMulls
                        'line up mulls are always in line of sight at the sill
                        If (oRightMullGeneric.MullType = MullTypes.FactoryVinyl Or oRightMullGeneric.MullType = MullTypes.Steel) AndAlso _
                        (CommonConstants.SinglesAreEqual(oRightMullGeneric.StartY, oWindow.StartY) Or (oRightMullGeneric.StartY < oWindow.StartY)) Then
                            'at the sill
                            If oRightMull Is Nothing Then oRightMull = oRightMullGeneric
                            For Each oTestWindow As AWindow In oRightMullGeneric.RightWindows
                                If CommonConstants.SinglesAreEqual(oTestWindow.StartY, oWindow.StartY) Then
                                    oWList.Add(oTestWindow)
                                    bRightValid = True
                                    bOuterDoorFrameRight = False
                                    Exit For
                                End If
                            Next

                            'found the right mull
                            If iFoundCount <> oWList.Count Then Exit For
                        Else
                            bOuterDoorFrameRight = False
                        End If
                    Next
                End If
            End While

            'was anything found;
            Dim bTest As Boolean = False
            For Each oTestWindow As AWindow In oWList
                If CC_IsExteriorDoor(CType(oTestWindow, Window)) Then
                    bTest = True
                    Exit For
                End If
            Next
            ' The list is cleared only when none of the collected windows is an exterior door. The
            ' mulls and flags keep their values.
            If Not bTest Then oWList.Clear()
        End If

    End Sub
#End Region
#End Region

End Class
