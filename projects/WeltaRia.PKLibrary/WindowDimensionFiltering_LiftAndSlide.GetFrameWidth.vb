' Width arithmetic for a lift-and-slide door unit whose panels are its sub-units of type Panel. It
' builds the overall frame width from panel glass widths, stile and connector offsets, corner
' widths and pockets, and it also splits a frame width or finish opening evenly into per-panel
' glass widths. The Set/Reset routines write those results into the window's named dimensions
' ("Glass Width", "Left/Right Pocket Width", "Finish Opening", "Frame Width"). Panel widths are
' then resynced from glass widths, and CSCalculateSlabLocations repositions the panels left to
' right, so widths must be settled before locations. Pocket presence is read from the "Pocket"
' answer of the "Unit" question group, and rewriting "Frame Width" is followed by the
' Before/DimensionChangeLogic/After sequence.
Imports System.Text
Imports WeltaRia
Imports WeltaRia.WindowConnectionLines
Imports WeltaRia.PKLibrary.DoorToolFunctions

Partial Public Class WindowDimensionFiltering_LiftAndSlide
    Inherits VSAPKLibrary

#Region "Get - Frame Width"

    ''' <summary>
    ''' Frame width is built left to right: all panel glass widths plus the left corner, the first
    ''' panel's left stile offset, one combined joint term per adjacent panel pair, the last panel's
    ''' right stile offset and the right corner, less one pocket-to-panel overlap per pocket.
    ''' Example with two panels of glass 1000, corners 50, every side offset 20, overlap 10 and no
    ''' pocket: 2000 + 50 + 20 + (20 + 20 - 10) + 20 + 50 = 2170.
    ''' </summary>
    Private Function GetFrameWidth(ByVal SourceWindow As AWindow) As Single

        '=======================================================================
        'TFS 1465
        'TFS 1492
        Dim series As String = ""
        Dim leftconnector As String = ""
        Dim rightconnector As String = ""
        Dim Code As String = ""

        Dim tempframewidth As Single
        Dim tempframewidthoffset As Single
        Dim tempframewidthrightstile As Single
        Dim count1 As Integer
        Dim pocketcode As String = "33"

        ' The door questions are refreshed before any offsets or corner widths are read.
        Call UpdateDoorQA(SourceWindow)

        tempframewidth = 0
        'added for TFS4173

        Dim panelList As WindowList
        ' Every loop below walks this list in order, so the first and last entries are the outer
        ' panels.
        panelList = SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel)

        'Total Sizes of Sub-Units including Panels, Corner Posts, 
        For Each panel As AWindow In panelList
            tempframewidth += CSGetPanelGlassWidth(panel)
        Next

        ' The True argument is also passed to the right-corner and pocket-count calls, so both
        ' corners are measured the same way.
        tempframewidth += CSGetLeftCornerWidth(SourceWindow, True)
        ' This stays zero when no panel matches the first-panel test or when the offset comes back
        ' empty.
        tempframewidthoffset = 0

        'end addition for TFS4173

        Dim tempOffsets As String = ""

        'Left Corner
        For Each w As AWindow In panelList
            Dim pWindowList As WindowList

            pWindowList = w.ParentWindow.SubUnits.GetByType(SubUnitTypes.Panel)

            ' A panel counts as the leftmost when its ID equals the first panel of its own
            ' parent's panel list.
            If w.ID = pWindowList(0).ID Then
                series = ""
                leftconnector = ""
                Code = ""

                series = CSGetSeries(w)

                Code = "Left Stile"
                Dim panelType As String = GetPanelType(w)
                leftconnector = CSGetPanelLeftConnector(w, panelType).ToString()
                ' The offset is held as text, and an empty result is skipped by the length check
                ' instead of being converted.
                tempOffsets = CSGetPanelLeftSideGlassOffset(w, panelType)
                If Len(tempOffsets) > 0 Then
                    tempframewidthoffset = tempOffsets
                End If
                ' Only one left stile is counted, so the loop stops at the first match.
                Exit For
            End If
        Next
        tempframewidth += tempframewidthoffset

        ' count1 tracks the position in panelList so that the next panel can be fetched for the
        ' joint.
        count1 = -1
        For Each w As AWindow In panelList
            Dim pWindowList As WindowList
            Dim tempframewidthgmitter As Single

            ' This is reset on every pass, so the last panel and any panel with an empty offset
            ' add nothing here.
            tempframewidthgmitter = 0
            tempOffsets = ""
            count1 += 1

            pWindowList = w.ParentWindow.SubUnits.GetByType(SubUnitTypes.Panel)

            ' Every panel except the rightmost contributes one joint term, which gives N-1 joints
            ' for N panels.
            If w.ID <> pWindowList(pWindowList.Count - 1).ID Then
                series = ""
                rightconnector = ""
                Code = ""

                series = CSGetSeries(w)

                Code = "Right Connections"
                Dim panelType As String = GetPanelType(w)
                'Right Connector for the current panel
                rightconnector = CSGetPanelRightConnector(w, panelType).ToString()
                'offset for the right connector of the current panel
                tempOffsets = CSGetPanelRightSideGlassOffset(w, panelType)
                'offset for the left connector of the next panel
                tempOffsets = tempOffsets + CSGetPanelLeftSideGlassOffset(panelList(count1 + 1), GetPanelType(panelList(count1 + 1)))
                'tempOffsets is the combination of the right connector offset of the current panel and the left connector offset of the next panel ignoring any overlap
                'subtract connector overlap between the two panels
                tempOffsets = tempOffsets - CSGetRightConnectorOverlap(w)

                ' The joint value is only used when the combined text is non-empty. Otherwise this
                ' panel adds zero.
                If Len(tempOffsets) > 0 Then
                    tempframewidthgmitter = tempOffsets
                End If
            End If
            tempframewidth += tempframewidthgmitter
        Next

        tempframewidthrightstile = 0
        tempOffsets = ""
        ' The last panel's right-side glass offset is the right stile term.
        For Each w As AWindow In panelList
            Dim pWindowList As WindowList

            pWindowList = w.ParentWindow.SubUnits.GetByType(SubUnitTypes.Panel)

            ' The rightmost panel is found by matching the last ID of its parent's panel list.
            If w.ID = pWindowList(pWindowList.Count - 1).ID Then
                series = ""
                leftconnector = ""
                Code = ""

                series = CSGetSeries(w)

                Code = "Right Stile"
                Dim panelType As String = GetPanelType(w)

                leftconnector = CSGetPanelRightConnector(w, panelType).ToString()

                tempOffsets = CSGetPanelRightSideGlassOffset(w, panelType)

                If Len(tempOffsets) > 0 Then
                    tempframewidthrightstile = tempOffsets
                End If
            End If
        Next
        tempframewidth = tempframewidth + tempframewidthrightstile
        tempframewidth = tempframewidth + CSGetRightCornerWidth(SourceWindow, True)
        ' Pockets overlap the panels, so one overlap is removed per pocket. The overlap is
        ' measured against the window's first sub-unit.
        tempframewidth = tempframewidth - CSGetPocketCount(SourceWindow) * GetPocketToPanelOverlap(SourceWindow, CType(SourceWindow.SubUnits, WindowList)(0))

        ' The result is returned without rounding.
        GetFrameWidth = tempframewidth

    End Function

#End Region


#Region "Set/Reset Slab Dimensions"

    ''' <summary>
    ''' Writes value into the named dimension of every panel. The flag named skip actually means
    ''' "apply": Select Case False matches the first Case expression that is False. When
    ''' SkipStickyWindows is False, every panel is updated. When it is True, only panels whose
    ''' dimension is not sticky are updated. A panel is only touched when the dimension exists and
    ''' differs from value.
    ''' </summary>
    Private Sub SetSlabDimension(ByVal ParentWindow As AWindow, _
                                 ByVal DimensionBackendName As String, _
                                 ByVal value As Single, _
                                 Optional ByVal SkipStickyWindows As Boolean = False)

        ' DimensionChangeLog  see PK2.78.125. IN the old logic WindowDimensionFiltering_LiftAndSlide.SetSlabDimension()
        ' created new sub to handle the slab dimensions
        Dim skip As Boolean
        Dim DimensionList As WindowList = ParentWindow.SubUnits.GetByType(SubUnitTypes.Panel)


        If Not DimensionList Is Nothing AndAlso DimensionList.Count > 0 Then
            For Each window2 As AWindow In DimensionList

                Select Case False
                    Case SkipStickyWindows
                        skip = True
                    Case CSIsDimensionSticky(window2, DimensionBackendName)
                        skip = True
                    Case False
                        skip = False
                End Select

                If skip = True Then
                    Dim DimensionToChange As Dimension = window2.Dimensions.Item(DimensionBackendName)
                    If DimensionToChange IsNot Nothing AndAlso DimensionToChange.Value <> value Then
                        ' The change goes through TrackDimensionChange while _IgnoreUserDimEntry
                        ' is raised, and the flag is lowered again right after. If the call
                        ' throws, the flag is left raised.
                        CommonConstants._IgnoreUserDimEntry = True
                        window2.TrackDimensionChange(DimensionToChange, value)
                        CommonConstants._IgnoreUserDimEntry = False
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Clears the sticky flag for DimensionName on every window in List. A Nothing or empty list
    ''' does nothing.
    ''' </summary>
    Private Sub ResetStickyDimensionProperty(ByVal List As WindowList, _
                                             ByVal DimensionName As String)
        If Not List Is Nothing AndAlso List.Count > 0 Then
            For Each window As AWindow In List
                CSSetStickyDimensionProperty(window, DimensionName, False)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Finish opening is the span from the first panel's StartX to the last panel's right edge,
    ''' less one pocket-to-panel overlap per pocket. For each pocket dimension that exists but is
    ''' hidden, that side's corner width is added. Example with panels from StartX 50 to a right
    ''' edge of 2090, no pockets and both pocket dimensions hidden with corners 50: 2040 + 50 + 50 =
    ''' 2140. With no panels the span part stays 0 and only the corner additions apply.
    ''' </summary>
    Private Function CalcFinishOpeningWidth(ByVal window As AWindow) As Single
        ' DimensionChangeLog  see PK2.78.125 IN the old logic OverallDimChangeLogic()
        ' created new function

        Dim tempDimension As Dimension = Nothing

        Dim DimensionList As WindowList = window.SubUnits.GetByType(SubUnitTypes.Panel)

        If Not DimensionList Is Nothing AndAlso DimensionList.Count > 0 Then

            Dim Index1 As AWindow = DimensionList(0)
            Dim LastIndex As AWindow = DimensionList(DimensionList.Count - 1)

            CalcFinishOpeningWidth = LastIndex.StartX + LastIndex.Width - Index1.StartX _
                - CSGetPocketCount(window) * GetPocketToPanelOverlap(window, CType(window.SubUnits, WindowList)(0))

        End If


        tempDimension = window.Dimensions.Item("Left Pocket Width")
        If Not tempDimension Is Nothing Then
            ' A hidden pocket dimension means that corner is not shown separately, so its width is
            ' folded into the finish opening.
            If tempDimension.Visible = False Then CalcFinishOpeningWidth += CSGetLeftCornerWidth(window, True)
        End If

        tempDimension = window.Dimensions.Item("Right Pocket Width")
        If Not tempDimension Is Nothing Then
            If tempDimension.Visible = False Then CalcFinishOpeningWidth += CSGetRightCornerWidth(window, True)
        End If

    End Function

    ''' <summary>
    ''' True only for the "Both Sides" answer and the two left-side pocket answers.
    ''' </summary>
    Private Function HasLeftPocket(ByVal window As AWindow) As Boolean
        Dim PocketAnswer As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Pocket", True, "")
        If PocketAnswer = "Pocket on Both Sides" Or PocketAnswer = "Pocket on Left - ISV" Or PocketAnswer = "Pocket on Left - OSV" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' True only for the "Both Sides" answer and the two right-side pocket answers.
    ''' </summary>
    Private Function HasRightPocket(ByVal window As AWindow) As Boolean
        Dim PocketAnswer As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Pocket", True, "")
        If PocketAnswer = "Pocket on Both Sides" Or PocketAnswer = "Pocket on Right - ISV" Or PocketAnswer = "Pocket on Right - OSV" Then
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' The steps run in order because each one reads what the previous one wrote. First the glass
    ''' widths are split from the window width, then panel widths are synced from them, then the
    ''' panels are repositioned from those widths. After that, each existing pocket dimension is set
    ''' to its corner width, and finish opening becomes the window width minus both pockets. The
    ''' NewDimension and OldDimension arguments are not read.
    ''' </summary>
    Private Sub CSCalcStandardWidthDimensionFromFrameWidth(ByVal NewDimension As Dimension, _
                                                                ByVal OldDimension As Dimension, _
                                                                ByVal window As AWindow)

        ' DimensionChangeLog  see PK2.78.125 IN the old logic OverallDimChangeLogic()
        ' created new sub

        ' Glass Width

        Call CSSetSlabDimension(window, "Glass Width", CSGetEvenSplitGlassWidthsFromFrameWidth(window), False)
        ' panel widths redistribution based on glass widths values

        Call CSResetPanelWidthsFromGlassWidths(window)

        ' Positions depend on the panel widths that were just resynced, so this must follow the
        ' reset.
        Call CSCalculateSlabLocations(window)

        ' pocket widths
        Dim tempDimension As Dimension = Nothing
        Dim TotalPocketDeduction As Single = 0

        tempDimension = window.Dimensions.Item("Left Pocket Width")
        If Not tempDimension Is Nothing Then
            ' Pocket dimensions are overwritten whether or not they are visible, unlike the reset
            ' routines further down.
            tempDimension.Value = CSGetLeftCornerWidth(window, True)
            TotalPocketDeduction = tempDimension.Value
        End If

        tempDimension = window.Dimensions.Item("Right Pocket Width")
        If Not tempDimension Is Nothing Then
            tempDimension.Value = CSGetRightCornerWidth(window, True)
            TotalPocketDeduction += tempDimension.Value
        End If

        ' finish opening
        tempDimension = window.Dimensions.Item("Finish Opening")
        If Not tempDimension Is Nothing Then
            ' Example: window width 3000 with pockets of 150 and 150 gives a finish opening of
            ' 2700.
            tempDimension.Value = window.Width - TotalPocketDeduction

        End If

    End Sub

    ''' <summary>
    ''' The same order as the frame-width version applies (glass split, panel widths, then
    ''' locations), but the split starts from the finish opening and the pocket and finish
    ''' dimensions are left alone.
    ''' </summary>
    Private Sub CSCalcWidthDimensionsFromFinishOpening(ByVal NewDimension As Dimension, _
                                                                ByVal OldDimension As Dimension, _
                                                                ByVal window As AWindow)

        ' DimensionChangeLog  see PK2.78.125 IN the old logic OverallDimChangeLogic()
        ' created new sub

        ' Glass Width
        CSSetSlabDimension(window, "Glass Width", CSGetEvenSplitGlassWidthsFromFinishOpening(window), False)
        ' panel widths redistribution based on glass widths values
        CSResetPanelWidthsFromGlassWidths(window)

        CSCalculateSlabLocations(window)
    End Sub

    ''' <summary>
    ''' Each panel's width is recomputed from its glass width by SyncGlassWidthToPanelWidth. An
    ''' empty or missing list does nothing.
    ''' </summary>
    Private Sub CSResetPanelWidthsFromGlassWidths(ByVal ParentWindow As AWindow)

        Dim SlabWindowList As WindowList = ParentWindow.SubUnits.GetByType(SubUnitTypes.Panel)


        If Not SlabWindowList Is Nothing AndAlso SlabWindowList.Count > 0 Then
            For Each slab As AWindow In SlabWindowList

                SyncGlassWidthToPanelWidth(slab)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Finish opening is frame width minus both pocket widths, whether or not those dimensions are
    ''' visible. A missing "Frame Width" leaves FrameWidthValue at 0, since Nothing converts to 0
    ''' for a Single, and gives a negative finish opening. Example: frame 3000 with pockets 150 and
    ''' 150 gives 2700.
    ''' </summary>
    Private Sub CSResetFinishOpeningFromFrameWidth(ByVal ParentWindow As AWindow)
        ' DimensionChangeLog  see PK2.78.125 IN the old logic New Sub
        ' created new sub

        ' Finish Opening

        Dim DimensionToModify As Dimension = Nothing
        Dim TotalPocketWidths As Single = 0
        Dim FrameWidthValue As Single = Nothing


        DimensionToModify = ParentWindow.Dimensions.Item("Left Pocket Width")
        If Not DimensionToModify Is Nothing Then _
            TotalPocketWidths = DimensionToModify.Value

        DimensionToModify = ParentWindow.Dimensions.Item("Right Pocket Width")
        If Not DimensionToModify Is Nothing Then _
            TotalPocketWidths += DimensionToModify.Value


        DimensionToModify = ParentWindow.Dimensions.Item("Frame Width")
        If Not DimensionToModify Is Nothing Then FrameWidthValue = DimensionToModify.Value


        DimensionToModify = ParentWindow.Dimensions.Item("Finish Opening")
        If Not DimensionToModify Is Nothing Then DimensionToModify.Value = FrameWidthValue - TotalPocketWidths

    End Sub

    Private Sub CSResetPocketWidthsFromPanelWidths(ByVal ParentWindow As AWindow)
        ' DimensionChangeLog  see PK2.78.125 IN the old logic New Sub
        ' created new sub

        ' Left/ Right Pocket Widths if "Left/Right Pocket Width" Dimension is visible

        Dim DimensionToModify As Dimension = Nothing
        ' Both pockets take the same width, taken from the widest panel.
        Dim pPocketWidth As Single = CSGetPocketWidth(CSGetPanelWithGreatestWidth(ParentWindow))

        DimensionToModify = ParentWindow.Dimensions.Item("Left Pocket Width")
        If Not DimensionToModify Is Nothing Then
            ' Hidden pocket dimensions keep their current value.
            If DimensionToModify.Visible Then DimensionToModify.Value = pPocketWidth
        End If
        DimensionToModify = ParentWindow.Dimensions.Item("Right Pocket Width")
        If Not DimensionToModify Is Nothing Then
            If DimensionToModify.Visible Then DimensionToModify.Value = pPocketWidth
        End If
    End Sub

    ''' <summary>
    ''' Frame width becomes the sum of the visible left pocket, right pocket and finish opening
    ''' values. Hidden ones add nothing. Example: visible pockets of 150 and 150 with a finish of
    ''' 2700 give 3000.
    ''' </summary>
    Private Sub CSResetFrameWidthFromPocketAndFinishOpening(ByVal ParentWindow As AWindow)
        ' DimensionChangeLog  see PK2.78.125 IN the old logic New Sub
        ' created new sub

        ' Left/ Right Pocket Widths if "Left/Right Pocket Width" Dimension is visible           
        Dim DimensionToModify As Dimension = Nothing
        Dim TotalPocketWidths As Single = 0


        DimensionToModify = ParentWindow.Dimensions.Item("Left Pocket Width")
        If Not DimensionToModify Is Nothing Then
            If DimensionToModify.Visible Then TotalPocketWidths += DimensionToModify.Value
        End If

        DimensionToModify = ParentWindow.Dimensions.Item("Right Pocket Width")
        If Not DimensionToModify Is Nothing Then
            If DimensionToModify.Visible Then TotalPocketWidths += DimensionToModify.Value
        End If

        DimensionToModify = ParentWindow.Dimensions.Item("Finish Opening")
        If Not DimensionToModify Is Nothing Then
            If DimensionToModify.Visible Then TotalPocketWidths += DimensionToModify.Value
        End If


        DimensionToModify = ParentWindow.Dimensions.Item("Frame Width")
        If Not DimensionToModify Is Nothing Then
            DimensionToModify.Value = TotalPocketWidths

            ' The frame dimension is passed as both new and old, so the change logic runs on the
            ' value already stored rather than a delta.
            Call BeforeWindowDimensionChangeLogic(DimensionToModify, DimensionToModify, ParentWindow)
            ParentWindow.DimensionChangeLogic(DimensionToModify, DimensionToModify)
            Call AfterWindowDimensionChangeLogic(DimensionToModify, DimensionToModify, ParentWindow)

        End If
    End Sub

#End Region


#Region "number Functions usually for overall dimensions"

    ''' <summary>
    ''' Glass width per slot is (frame width - total connector deductions) / (panels + pockets), so
    ''' each pocket counts as one extra glass-width slot. A FrameWidth of 0 or less falls back to
    ''' the window's own width. Example with two panels, no pocket, corners 50, each side offset 20
    ''' and overlap 10 on a 3000 frame: deductions = 50 + 50 + 40 + 40 - 10 = 170, so glass = 2830 /
    ''' 2 = 1415.
    ''' </summary>
    Private Function CSGetEvenSplitGlassWidthsFromFrameWidth(ByVal SourceWindow As AWindow, Optional ByVal FrameWidth As Single = 0) As Single
        ' DimensionChangeLog  see PK2.78.125 IN the old logic New Function
        ' created new functions

        Dim pGlassWidth As Single   ' of one panel
        Dim pFrameWidth As Single
        Dim pPanelCount As Integer
        Dim pPocketCount As Integer
        Dim pLeftCornerWidth As Single
        Dim pRightCornerWidth As Single
        Dim pTotalPocketDeduct As Single
        Dim pPanelList As WindowList = SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel)
        Dim ScaleFactor As Integer
        Dim LeftDeduct As Single = 0
        Dim RightDeduct As Single = 0
        Dim CenterOverlap As Single = 0
        Dim TotalConnectors As Single

        ' concent frame minus corner minus liner minus the grooves needed
        If FrameWidth > 0 Then
            pFrameWidth = FrameWidth
        Else
            pFrameWidth = SourceWindow.Width
        End If


        pPocketCount = CSPocketCount(SourceWindow)
        ' If both counts are zero, the division below gives Infinity or NaN for Single rather than
        ' throwing.
        pPanelCount = CSPanelCount(SourceWindow) + pPocketCount


        pTotalPocketDeduct = CSGetPocketOffset(SourceWindow) * pPocketCount

        pLeftCornerWidth = CSGetLeftCornerWidth(SourceWindow, False)
        pRightCornerWidth = CSGetRightCornerWidth(SourceWindow, False)


        ' With one pocket, only the left corner width is taken off the pocket deduction, whichever
        ' side that pocket is on.
        Select Case pPocketCount
            Case 1
                pTotalPocketDeduct -= pLeftCornerWidth
            Case 2
                pTotalPocketDeduct -= pLeftCornerWidth + pRightCornerWidth
        End Select


        ' what panels dim we are working with

        If Not pPanelList Is Nothing AndAlso pPanelList.Count > 0 Then
            For i As Integer = 0 To pPanelList.Count - 1
                LeftDeduct += CSGetPanelLeftSideGlassOffset(pPanelList(i))
                RightDeduct += CSGetPanelRightSideGlassOffset(pPanelList(i))
                ' Overlaps are added for each adjacent pair, using the left-hand panel's right
                ' connector, which makes N-1 overlaps for N panels.
                If i > 0 Then
                    CenterOverlap += CSGetRightConnectorOverlap(pPanelList(i - 1))
                Else
                    ' The first panel's side offsets are multiplied by 1, 2 or 3 for zero, one or
                    ' two pockets, so each pocket slot is charged the same stile offsets. Later
                    ' panels add their offsets unscaled.
                    Select Case pPocketCount
                        Case 2
                            ScaleFactor = 3
                        Case 1
                            ScaleFactor = 2
                        Case Else
                            ScaleFactor = 1
                    End Select
                    ' A positive pocket deduction is reduced by the first panel's offsets times
                    ' the pocket count before those offsets are scaled.
                    If pTotalPocketDeduct > 0 Then pTotalPocketDeduct = pTotalPocketDeduct - LeftDeduct * pPocketCount - RightDeduct * pPocketCount

                    LeftDeduct = LeftDeduct * ScaleFactor
                    RightDeduct = RightDeduct * ScaleFactor
                End If
            Next
        End If

        TotalConnectors = pLeftCornerWidth + pRightCornerWidth _
            + LeftDeduct + RightDeduct + pTotalPocketDeduct - CenterOverlap

        ' Example with one pocket, pocket offset 200, corners 50, two panels with side offsets 20
        ' and overlap 10 on a 3000 frame. Slots = 3. The pocket deduction is 200 - 50 = 150, which
        ' is positive, so it becomes 150 - 40 - 40 = 70. First-panel offsets scale to 40 and 40,
        ' and adding the second panel gives 60 and 60. The total is 50 + 50 + 60 + 60 + 70 - 10 =
        ' 280, so glass = 2720 / 3 ≈ 906.67.
        pGlassWidth = (pFrameWidth - TotalConnectors) / pPanelCount

        CSGetEvenSplitGlassWidthsFromFrameWidth = pGlassWidth

    End Function


    ''' <summary>
    ''' Glass width per panel is (finish opening - side offsets of all panels + joint overlaps) /
    ''' panel count. Corner and pocket terms are left out because the finish opening already
    ''' excludes them. Example: finish 2700 with two panels, side offsets 20 and overlap 10 gives
    ''' (2700 - 70) / 2 = 1315.
    ''' </summary>
    Private Function CSGetEvenSplitGlassWidthsFromFinishOpening(ByVal SourceWindow As AWindow) As Single
        ' DimensionChangeLog  see PK2.78.125 IN the old logic New Function
        ' created new functions

        Dim pGlassWidth As Single
        Dim pFinishOpening As Single
        Dim pPanelCount As Integer
        Dim pFinishOpeningDIM As Dimension
        Dim pPanelList As WindowList = SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel)


        pFinishOpeningDIM = SourceWindow.Dimensions.Item("Finish Opening")
        ' A missing "Finish Opening" leaves the value at 0. That result is replaced further down.
        If Not pFinishOpeningDIM Is Nothing Then pFinishOpening = pFinishOpeningDIM.Value



        pPanelCount = CSPanelCount(SourceWindow)

        Dim LeftDeduct As Single = 0
        Dim RightDeduct As Single = 0
        Dim CenterOverlap As Single = 0
        Dim TotalConnectors As Single

        If Not pPanelList Is Nothing AndAlso pPanelList.Count > 0 Then
            For i As Integer = 0 To pPanelList.Count - 1
                LeftDeduct += CSGetPanelLeftSideGlassOffset(pPanelList(i))
                RightDeduct += CSGetPanelRightSideGlassOffset(pPanelList(i))
                If i > 0 Then CenterOverlap += CSGetRightConnectorOverlap(pPanelList(i - 1))
            Next
        End If

        TotalConnectors = LeftDeduct + RightDeduct - CenterOverlap

        pGlassWidth = (pFinishOpening - TotalConnectors) / pPanelCount
        If pFinishOpeningDIM Is Nothing Then
            For Each slab As AWindow In SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel)
                ' With no Finish Opening there is nothing to split, so the last panel's current
                ' glass width is kept.
                pGlassWidth = CSGetPanelGlassWidth(slab)
            Next
        End If

        CSGetEvenSplitGlassWidthsFromFinishOpening = pGlassWidth
    End Function

    ''' <summary>
    ''' Uses the same formula as the even split from frame width, but always from the window's own
    ''' width. Pocket and panel counts come from CSGetPocketCount and the raw panel list rather than
    ''' the CS count helpers.
    ''' </summary>
    Private Function CSGetGlassWidthFromFrameWidth(ByVal SourceWindow As AWindow) As Single
        ' DimensionChangeLog  see PK2.78.125 IN the old logic New Function
        ' created new functions

        Dim pGlassWidth As Single   ' of one panel
        Dim pFrameWidth As Single
        Dim pPanelCount As Integer
        Dim pPocketCount As Integer
        Dim pLeftCornerWidth As Single
        Dim pRightCornerWidth As Single
        Dim pTotalPocketDeduct As Single
        Dim pPanelList As WindowList = SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel)
        Dim ScaleFactor As Integer
        Dim LeftDeduct As Single = 0
        Dim RightDeduct As Single = 0
        Dim CenterOverlap As Single = 0
        Dim TotalConnectors As Single

        ' concent frame minus corner minus liner minus the grooves needed

        pFrameWidth = SourceWindow.Width


        pPocketCount = CSGetPocketCount(SourceWindow)
        pPanelCount = SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel).Count + pPocketCount

        pTotalPocketDeduct = CSGetPocketOffset(SourceWindow) * pPocketCount

        pLeftCornerWidth = CSGetLeftCornerWidth(SourceWindow, False)
        pRightCornerWidth = CSGetRightCornerWidth(SourceWindow, False)


        Select Case pPocketCount
            Case 1
                pTotalPocketDeduct -= pLeftCornerWidth
            Case 2
                pTotalPocketDeduct -= pLeftCornerWidth + pRightCornerWidth
        End Select

        If Not pPanelList Is Nothing AndAlso pPanelList.Count > 0 Then
            For i As Integer = 0 To pPanelList.Count - 1
                LeftDeduct += CSGetPanelLeftSideGlassOffset(pPanelList(i))
                RightDeduct += CSGetPanelRightSideGlassOffset(pPanelList(i))
                If i > 0 Then
                    CenterOverlap += CSGetRightConnectorOverlap(pPanelList(i - 1))
                Else
                    Select Case pPocketCount
                        Case 2
                            ScaleFactor = 3
                        Case 1
                            ScaleFactor = 2
                        Case Else
                            ScaleFactor = 1
                    End Select
                    ' As in the even-split version, a positive pocket deduction loses the first
                    ' panel's offsets once per pocket before they are scaled by 1, 2 or 3.
                    If pTotalPocketDeduct > 0 Then pTotalPocketDeduct = pTotalPocketDeduct - LeftDeduct * pPocketCount - RightDeduct * pPocketCount

                    LeftDeduct = LeftDeduct * ScaleFactor
                    RightDeduct = RightDeduct * ScaleFactor
                End If
            Next
        End If

        TotalConnectors = pLeftCornerWidth + pRightCornerWidth _
            + LeftDeduct + RightDeduct + pTotalPocketDeduct - CenterOverlap

        pGlassWidth = (pFrameWidth - TotalConnectors) / pPanelCount

        CSGetGlassWidthFromFrameWidth = pGlassWidth

    End Function

    ''' <summary>
    ''' Sticky (user-locked) glass widths are kept, and the rest of the finish opening is shared
    ''' among the remaining panels. Example: finish 3000 with three panels, total deducts 200 and
    ''' one sticky panel at 1000 gives (3000 - 200 - 1000) / 2 = 900.
    ''' </summary>
    Private Function CSGetGlassWidthFromFinishOpening(ByVal ParentWindow As AWindow, _
                                                      ByVal SourcePanel As AWindow) As Single

        ' DimensionChangeLog  see PK2.78.125 IN the old logic New Function
        ' created new functions

        Dim GlassWidth As Single
        Dim FinishOpening As Single
        Dim ModCount As Single
        Dim TotalPanelCount As Integer
        Dim TempDimension As Dimension = Nothing
        Dim PanelList As WindowList = ParentWindow.SubUnits.GetByType(SubUnitTypes.Panel)
        Dim sDim As String = "Glass Width"

        ' Without a "Finish Opening" dimension, the opening is taken as 0.
        If Not ParentWindow.Dimensions.Item("Finish Opening") Is Nothing Then _
            FinishOpening = ParentWindow.Dimensions.Item("Finish Opening").Value

        If Not PanelList Is Nothing AndAlso PanelList.Count > 0 Then
            TotalPanelCount = PanelList.Count

            Dim LockedCount As Integer = CSGetStickyDimensionCount(PanelList, sDim)

            Select Case TotalPanelCount ' not in propagating
                Case 1 ' do not do anything for single panels
                Case Else
                    ' do not modify the panel that is user mofied
                    If TotalPanelCount = LockedCount Then
                        For Each window As AWindow In PanelList
                            CSSetStickyDimensionProperty(window, sDim, window Is SourcePanel)
                        Next
                    End If
            End Select

            For Each window As AWindow In PanelList

                If CSIsDimensionSticky(window, sDim) Then
                    TempDimension = window.Dimensions.Item(sDim)

                    If TempDimension IsNot Nothing Then
                        ModCount += TempDimension.Value
                        ' Each locked panel with a glass width leaves the divisor. A single locked
                        ' panel leaves a divisor of 0, and Single division then yields Infinity or
                        ' NaN instead of an error.
                        TotalPanelCount -= 1        ' reduce the total count by the number of sticky windows already with a value
                    End If
                End If
            Next
        End If

        Dim TotalPanelDeduct As Single = CSGetTotalPanelDeducts(ParentWindow) + ModCount  ' total deducts include the offset from finish opening plus the absolute deducts due to overlaps
        GlassWidth = (FinishOpening - TotalPanelDeduct) / TotalPanelCount

        CSGetGlassWidthFromFinishOpening = GlassWidth
    End Function

#End Region

#Region "Dimension Changes"

    ''' <summary>
    ''' The glass width for unlocked panels is computed from the finish opening, with SourcePanel
    ''' taking priority as the locked one, and then written to the panels with True as the last
    ''' argument. SlabList is not used.
    ''' </summary>
    Private Sub SyncFinsihOpeningToGlassWidths(ByVal ParentWindow As AWindow, _
                                               ByVal SourcePanel As AWindow)

        Dim GlassWidth As Single = CSGetGlassWidthFromFinishOpening(ParentWindow, SourcePanel)
        Dim SlabList As WindowList = ParentWindow.SubUnits.GetByType(SubUnitTypes.Panel)


        CSSetSlabDimension(ParentWindow, "Glass Width", GlassWidth, True)

    End Sub


    ''' <summary>
    ''' Panels are placed left to right, so widths must already be final. The first panel starts
    ''' after the left corner width, pulled left by the pocket overlap when there is a left pocket.
    ''' Each later panel starts at the previous panel's right edge minus that panel's right
    ''' connector overlap. Example: window StartX 0, corner 50, no pocket, widths 1000 and overlap
    ''' 10 place the panels at 50 and 1040.
    ''' </summary>
    Private Sub CSCalculateSlabLocations(ByVal SourceWindow As AWindow)
        ' DimensionChangeLog  see PK2.78.125 IN the old logic Sub SlabLocationSet()
        ' created new sub

        If SourceWindow Is Nothing Then Exit Sub
        ' Missing or empty sub-units leave all positions unchanged.
        If SourceWindow.SubUnits Is Nothing Then Exit Sub
        If SourceWindow.SubUnits.Count < 1 Then Exit Sub

        Dim SubUnitList As WindowList = SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel)
        If SubUnitList Is Nothing OrElse SubUnitList.Count < 1 Then Exit Sub
        For i As Integer = 0 To SubUnitList.Count - 1

            Dim ConnectionLine1 As AWindow = SubUnitList.Item(i)
            Dim code As New StringBuilder

            Dim startx As Single
            Dim offset As Single

            If i > 0 Then

                Dim prevPanel As AWindow = SubUnitList.Item(i - 1)
                offset = CSGetRightConnectorOverlap(prevPanel)

                ' This reads the previous panel's StartX as set earlier in this same loop, so the
                ' order of iteration matters.
                ConnectionLine1.StartX = prevPanel.StartX + prevPanel.Width - offset
                ' Later panels take their sill offset from their own parent, while the first panel
                ' uses SourceWindow.
                ConnectionLine1.StartY = CSGetFrameSillPanelOffset(ConnectionLine1.ParentWindow)

            Else
                startx = CSGetLeftCornerWidth(SourceWindow, True)

                If (HasLeftPocket(SourceWindow)) Then
                    startx -= GetPocketToPanelOverlap(SourceWindow, ConnectionLine1)
                End If

                ConnectionLine1.StartX = SourceWindow.StartX + startx
                ConnectionLine1.StartY = CSGetFrameSillPanelOffset(SourceWindow)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Visible pocket dimensions are reset to the corner widths. The finish opening then absorbs
    ''' the change: it becomes the window width minus those pockets. If the finish opening is
    ''' sticky, it is kept, and the frame width is rebuilt from it instead. Hidden pockets add
    ''' nothing to the total.
    ''' </summary>
    Private Sub CSResetPocketWidthsAndFinishOpening(ByVal ParentWindow As AWindow)
        ' DimensionChangeLog  see PK2.78.125 IN the old logic New Sub
        ' created new sub

        ' a door size change due to a panel size difference generates
        ' a finish opening change only, this also applies for propagating
        ' pockets are not affected


        Dim DimensionToModify As Dimension = Nothing
        Dim TotalPocketWidths As Single = 0


        ' Left Pocket
        DimensionToModify = ParentWindow.Dimensions.Item("Left Pocket Width")
        If Not DimensionToModify Is Nothing Then
            If DimensionToModify.Visible Then
                DimensionToModify.Value = CSGetLeftCornerWidth(ParentWindow, True)
                TotalPocketWidths += DimensionToModify.Value
            End If
        End If


        ' Right Pocket
        DimensionToModify = ParentWindow.Dimensions.Item("Right Pocket Width")
        If Not DimensionToModify Is Nothing Then
            If DimensionToModify.Visible Then
                DimensionToModify.Value = CSGetRightCornerWidth(ParentWindow, True)
                TotalPocketWidths += DimensionToModify.Value
            End If
        End If

        ' Finish Opening
        DimensionToModify = ParentWindow.Dimensions.Item("Finish Opening")

        If Not DimensionToModify Is Nothing Then
            If DimensionToModify.Visible Then

                ' the issue here is to not modify the locked dimension when you are manually changing the cut lines

                Dim StickyFinishOpeningException As Boolean = CSIsDimensionSticky(ParentWindow, DimensionToModify.BackendName)

                ' A locked finish opening is never overwritten. Frame width becomes pockets +
                ' finish, and the frame change sequence is run.
                Select Case StickyFinishOpeningException
                    Case False
                        ' Example: window width 3000 with visible pockets of 150 and 150 gives
                        ' 2700.
                        DimensionToModify.Value = ParentWindow.Width - TotalPocketWidths
                    Case True
                        Dim FrameDimensionToModify As Dimension = ParentWindow.Dimensions.Item("Frame Width")
                        If Not FrameDimensionToModify Is Nothing Then
                            FrameDimensionToModify.Value = TotalPocketWidths + DimensionToModify.Value
                            Call BeforeWindowDimensionChangeLogic(FrameDimensionToModify, FrameDimensionToModify, ParentWindow)
                            ParentWindow.DimensionChangeLogic(FrameDimensionToModify, FrameDimensionToModify)
                            Call AfterWindowDimensionChangeLogic(FrameDimensionToModify, FrameDimensionToModify, ParentWindow)
                        End If
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pockets are reset from the corner widths as in the routine above, but the finish opening is
    ''' always kept. Frame width becomes the sum of the visible pockets and finish, and the frame
    ''' change sequence runs with that value as both new and old.
    ''' </summary>
    Private Sub CSResetPocketWidthsAndFrameWidth(ByVal ParentWindow As AWindow)
        ' DimensionChangeLog  see PK2.78.125 IN the old logic OverallDimChangeLogic()
        ' created new sub

        Dim DimensionToModify As Dimension = Nothing
        Dim TotalPocketWidths As Single = 0


        ' Left Pocket
        DimensionToModify = ParentWindow.Dimensions.Item("Left Pocket Width")
        If Not DimensionToModify Is Nothing Then
            If DimensionToModify.Visible Then
                DimensionToModify.Value = CSGetLeftCornerWidth(ParentWindow, True)
                TotalPocketWidths += DimensionToModify.Value
            End If
        End If

        ' Right Pocket
        DimensionToModify = ParentWindow.Dimensions.Item("Right Pocket Width")
        If Not DimensionToModify Is Nothing Then
            If DimensionToModify.Visible Then
                DimensionToModify.Value = CSGetRightCornerWidth(ParentWindow, True)
                TotalPocketWidths += DimensionToModify.Value
            End If
        End If

        ' Finish Opening
        DimensionToModify = ParentWindow.Dimensions.Item("Finish Opening")
        If Not DimensionToModify Is Nothing Then
            If DimensionToModify.Visible Then TotalPocketWidths += DimensionToModify.Value
        End If

        ' Frame Width
        DimensionToModify = ParentWindow.Dimensions.Item("Frame Width")
        If Not DimensionToModify Is Nothing Then
            ' The frame dimension is overwritten even when every part is hidden, in which case it
            ' becomes 0.
            DimensionToModify.Value = TotalPocketWidths
            Call BeforeWindowDimensionChangeLogic(DimensionToModify, DimensionToModify, ParentWindow)
            ParentWindow.DimensionChangeLogic(DimensionToModify, DimensionToModify)
            Call AfterWindowDimensionChangeLogic(DimensionToModify, DimensionToModify, ParentWindow)
        End If
    End Sub

#End Region

#Region "Calulated Values (I think)"

    ''' <summary>
    ''' Returns the backend name of the "Door Type" answer in the "Unit" group, or an empty string
    ''' when the group or question is missing.
    ''' </summary>
    Private Function CSGetDoorType(ByVal SourceWindow As AWindow) As String
        ' DimensionChangeLog  see PK2.78.125 IN the old logic New Function
        ' created new functions

        Dim DoorTypeAnswer As String = ""
        Dim CurrentQuestionGroup As QuestionGroup = Nothing

        CurrentQuestionGroup = SourceWindow.QuestionGroups.Item("Unit")
        If Not CurrentQuestionGroup Is Nothing Then

            Dim DoorTypeQuestion As Question = CurrentQuestionGroup.Questions.Item("Door Type")
            If Not DoorTypeQuestion Is Nothing Then
                DoorTypeAnswer = DoorTypeQuestion.CurrentAnswerBackendName
            End If
        End If

        CSGetDoorType = DoorTypeAnswer

    End Function

    ''' <summary>
    ''' Maps the "Pocket" answer to 2 for both sides, 1 for any single left or right answer, and 0
    ''' otherwise. The 0 covers "No Pocket(s)", unknown answers and an empty answer.
    ''' </summary>
    Private Function CSGetPocketCount(ByVal SourceWindow As AWindow) As Integer
        ' DimensionChangeLog  see PK2.78.125 IN the old logic New Function
        ' created new functions

        CSGetPocketCount = 0
        Dim PocketAnswer As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket", True, "")
        Select Case PocketAnswer
            Case "Pocket on Both Sides"
                CSGetPocketCount = 2
            Case "Pocket on Left - ISV", "Pocket on Right - ISV", "Pocket on Left - OSV", "Pocket on Right - OSV"
                CSGetPocketCount = 1
            Case "No Pocket(s)"
                CSGetPocketCount = 0
        End Select
    End Function

#End Region

    ''' <summary>
    ''' The series display name is cached in PropertyBag under "Series-" plus the SeriesID. Only on
    ''' a cache miss is the Templates table queried for the row with Type 1 and that ID, and the
    ''' first row's DisplayName is then stored for later calls. A failed query returns an empty
    ''' string and caches nothing.
    ''' </summary>
    Private Function GetSeries(ByVal windowset As AWindowset) As String

        'Updating function to implement PropertyBag
        Dim bRetrieveFromDB As Boolean = True
        Dim DRComps As System.Data.DataSet = Nothing
        Dim connection As String = ""
        Dim seriesValue As String = ""

        DRComps = New System.Data.DataSet()

        bRetrieveFromDB = True
        Dim strPropertyKey As String = "Series-" & windowset.SeriesID.ToString()
        ' The database file is found under DataAccess.WorkingPath.
        connection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + DataAccess.WorkingPath + "\paradigmplus.mdb;Jet OLEDB:Database Password=<database-password>;"
        Dim strSQL As String = "SELECT DisplayName FROM Templates WHERE Type = 1 AND ID = " + windowset.SeriesID.ToString()

        'Retrieve value from Property Bag
        Dim objFoundItem As Object = FindProperty(PropertyBag, strPropertyKey)
        If Not objFoundItem Is Nothing Then
            Try
                seriesValue = CStr(objFoundItem)
                ' If the cached value cannot be converted, the exception is swallowed and the
                ' value is read from the database instead.
                bRetrieveFromDB = False
            Catch ex As Exception
            End Try
        End If

        If bRetrieveFromDB Then
            'Retrieve New value from DB
            If ExeOLEDBQuery(strSQL, connection, DRComps) Then
                ' Only the first row of the first table is read.
                seriesValue = DRComps.Tables(0).Rows(0).Item("DisplayName").ToString
                'Add to property bag for future use.
                AddToPropertyBag(PropertyBag, strPropertyKey, seriesValue)
            End If
        End If

        Return seriesValue

    End Function

End Class
