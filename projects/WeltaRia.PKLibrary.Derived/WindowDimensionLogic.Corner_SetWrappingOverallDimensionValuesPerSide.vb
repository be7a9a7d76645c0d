' Computes the derived overall dimensions of wrapped window configurations, writes them into the
' wrap's question groups, and sets which bow bay dimensions are visible and locked. For each side
' of a corner wrap, the values come from the bounding box of that side's windows
' (GetWindowlistBounds). Offsets taken from the side's left-most and right-most windows are added,
' once each for frame, rough opening and unit dimension. The increased and screen rough-opening
' questions are derived from other values on the wrap, so the increased value reads the overall
' rough-opening questions as they stand when it runs. Offsets for the whole configuration follow
' either the windows lying furthest out on each side or, for bow bay, combination and some
' brickmould stacks, the largest offset of any windowset. Bow bay filtering runs call-size sync,
' property setup, validation and dimension sync in that order.
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia

Partial Public Class WindowDimensionLogic
    Inherits PKLibrary.NonCS_DimensionLogic

#Region "Local class"

    'Wrapping corner specific
    Private Sub Corner_SetWrappingOverallDimensionValuesPerSide(ByVal SourceWrap As AVSAWrapping, _
                                                                ByVal alWindowsInSide As WindowList, ByVal iSideID As Integer)

        ' Writes six locked questions for one side of a corner wrap: overall frame, rough opening
        ' and unit dimension, each as a width and a height named "Side {id} ...". For example,
        ' iSideID 2 gives "Side 2 Overall Frame Width". Width and height come from the bounding
        ' box of the side's windows, and each dimension type adds its own offsets from
        ' Corner_GetWrappingOverallDimensionOffsets.
        Dim oLockedQuestion As Question = Nothing

        Dim oOffsets As New OffsetSettings()

        Dim sQuestion As String = "Side {0} {1}"
        Dim sqWidth As String
        Dim sqHeight As String

        ' -1 marks a side with no windows. With a null or empty list these stay -1 and offsets are
        ' never computed, yet the questions are still locked and written from -1 plus the
        ' default-constructed OffsetSettings.
        Dim dWidth As Single = -1.0
        Dim dHeight As Single = -1.0

        Dim sStartY As Single
        Dim sStartX As Single
        Dim sEndX As Single
        Dim sEndY As Single

        If Not alWindowsInSide Is Nothing AndAlso alWindowsInSide.Count > 0 Then

            ' Bounds are in the windows' own coordinates; for example, windows spanning StartX 10
            ' to 40 and 40 to 100 give dWidth 90.
            GetWindowlistBounds(alWindowsInSide, sStartX, sStartY, sEndX, sEndY)

            dWidth = sEndX - sStartX
            dHeight = sEndY - sStartY

        End If

        ' The offset lookup dereferences the left-most and right-most windows of the list, so it
        ' runs only when the side produced a positive box, which implies a non-empty list.
        If dWidth > 0 AndAlso dHeight > 0 Then
            oOffsets = Corner_GetWrappingOverallDimensionOffsets(SourceWrap, alWindowsInSide, TipToTipTypes.Frame)
        End If

        sqWidth = String.Format(sQuestion, iSideID, "Overall Frame Width")
        sqHeight = String.Format(sQuestion, iSideID, "Overall Frame Height")

        ' Each question that is found is locked and overwritten, and a question absent from the
        ' wrap's groups is left alone; the same find, lock and assign pattern repeats for all six
        ' questions.
        oLockedQuestion = SourceWrap.QuestionGroups.FindQuestion(sqWidth)
        If Not oLockedQuestion Is Nothing Then
            oLockedQuestion.Locked = True
            oLockedQuestion.CurrentFloatValue = dWidth + oOffsets.WidthOffset
        End If

        oLockedQuestion = SourceWrap.QuestionGroups.FindQuestion(sqHeight)
        If Not oLockedQuestion Is Nothing Then
            oLockedQuestion.Locked = True
            oLockedQuestion.CurrentFloatValue = dHeight + oOffsets.HeightOffset
        End If

        ' oOffsets is replaced before each dimension type is written. When the box is not
        ' positive, it keeps the default instance from its declaration, because the earlier offset
        ' branches did not run either.
        If dWidth > 0 AndAlso dHeight > 0 Then
            oOffsets = Corner_GetWrappingOverallDimensionOffsets(SourceWrap, alWindowsInSide, TipToTipTypes.RoughOpening)
        End If

        sqWidth = String.Format(sQuestion, iSideID, "Overall Rough Opening Width")
        sqHeight = String.Format(sQuestion, iSideID, "Overall Rough Opening Height")

        oLockedQuestion = SourceWrap.QuestionGroups.FindQuestion(sqWidth)
        If Not oLockedQuestion Is Nothing Then
            oLockedQuestion.Locked = True
            oLockedQuestion.CurrentFloatValue = dWidth + oOffsets.WidthOffset
        End If

        oLockedQuestion = SourceWrap.QuestionGroups.FindQuestion(sqHeight)
        If Not oLockedQuestion Is Nothing Then
            oLockedQuestion.Locked = True
            oLockedQuestion.CurrentFloatValue = dHeight + oOffsets.HeightOffset
        End If

        If dWidth > 0 AndAlso dHeight > 0 Then
            oOffsets = Corner_GetWrappingOverallDimensionOffsets(SourceWrap, alWindowsInSide, TipToTipTypes.UnitDimension)
        End If

        sqWidth = String.Format(sQuestion, iSideID, "Overall Unit Dimension Width")
        sqHeight = String.Format(sQuestion, iSideID, "Overall Unit Dimension Height")

        oLockedQuestion = SourceWrap.QuestionGroups.FindQuestion(sqWidth)
        If Not oLockedQuestion Is Nothing Then
            oLockedQuestion.Locked = True
            oLockedQuestion.CurrentFloatValue = dWidth + oOffsets.WidthOffset
        End If

        oLockedQuestion = SourceWrap.QuestionGroups.FindQuestion(sqHeight)
        If Not oLockedQuestion Is Nothing Then
            oLockedQuestion.Locked = True
            oLockedQuestion.CurrentFloatValue = dHeight + oOffsets.HeightOffset
        End If

    End Sub

    'Ticket 5889
    Private Function Corner_GetWrappingOverallDimensionOffsets(ByVal SourceWrap As AVSAWrapping, _
                                                               ByVal alWindowsInSide As WindowList, ByVal DimensionType As TipToTipTypes) As OffsetSettings

        ' Builds combined offsets for one side from its two end windows. Top and bottom become the
        ' larger of the defaults and the two windows' windowset offsets, the left side comes from
        ' the left-most window and the right side from the right-most. An end window that is a
        ' one-corner product has its side replaced by a corner-specific value. Its only caller
        ' here runs it only for a non-empty list, so both end-window lookups return a window.
        Dim oLeftMostCornerWindow As AWindow = Nothing
        Dim oRightMostCornerWindow As AWindow = Nothing

        Dim oLeftMostOffsets As New OffsetSettings()
        Dim oRightMostOffsets As New OffsetSettings()

        Dim oResultOffsets As New OffsetSettings()

        oLeftMostCornerWindow = Corner_FindLeftMostCornerWindow(alWindowsInSide)
        oLeftMostOffsets = GetTipToTipOffsets(oLeftMostCornerWindow.ParentWindowset, DimensionType)
        ' Taking Max against the freshly constructed result keeps whichever is larger, the default
        ' or the left-most window's offset.
        oResultOffsets.TopOffset = Math.Max(oLeftMostOffsets.TopOffset, oResultOffsets.TopOffset)
        oResultOffsets.BottomOffset = Math.Max(oLeftMostOffsets.BottomOffset, oResultOffsets.BottomOffset)
        oResultOffsets.LeftSideOffset = Math.Max(oLeftMostOffsets.LeftSideOffset, oResultOffsets.LeftSideOffset)

        ' For one-corner products, the left window's right-side offset is recomputed. Frame uses
        ' the corner's overall frame offset and unit dimension uses the boxed corner mull width,
        ' while rough opening keeps the tip-to-tip value. The branch below then overwrites the
        ' LeftSideOffset that was set by Max above.
        If oLeftMostCornerWindow.ProductConfiguration = ProductConfigurations.OneCorner Then

            Select Case DimensionType
                Case TipToTipTypes.Frame
                    oLeftMostOffsets.RightSideOffset = CSSharedFunctions.Corner_ReturnOverallFrameOffsetOnCorner(oLeftMostCornerWindow.ParentWindowset)
                Case TipToTipTypes.UnitDimension
                    oLeftMostOffsets.RightSideOffset = CSSharedFunctions.Corner_ReturnBoxedCornerMullWidth(oLeftMostCornerWindow.ParentWindowset)
            End Select

            ' If the corner is on the window's left, the corner-facing value held in
            ' RightSideOffset becomes the side's left offset; otherwise the window's plain left
            ' offset is used.
            If CSSharedFunctions.CC_IsCornerOnLeftSide(oLeftMostCornerWindow) Then
                oResultOffsets.LeftSideOffset = oLeftMostOffsets.RightSideOffset
            Else
                oResultOffsets.LeftSideOffset = oLeftMostOffsets.LeftSideOffset
            End If
        End If


        oRightMostCornerWindow = Corner_FindRightMostCornerWindow(alWindowsInSide)

        oRightMostOffsets = GetTipToTipOffsets(oRightMostCornerWindow.ParentWindowset, DimensionType)
        ' Top and bottom accumulate across both end windows, so after this they hold the largest
        ' of the default, left-most and right-most values; for example, tops of 1.5 and 2 give 2.
        oResultOffsets.TopOffset = Math.Max(oRightMostOffsets.TopOffset, oResultOffsets.TopOffset)
        oResultOffsets.BottomOffset = Math.Max(oRightMostOffsets.BottomOffset, oResultOffsets.BottomOffset)
        oResultOffsets.RightSideOffset = Math.Max(oRightMostOffsets.RightSideOffset, oResultOffsets.RightSideOffset)

        ' The same one-corner substitution as for the left-most window is written into the
        ' right-most window's RightSideOffset. CC_IsCornerOnRightSide then picks either that value
        ' or the window's LeftSideOffset for the result's right side.
        If oRightMostCornerWindow.ProductConfiguration = ProductConfigurations.OneCorner Then

            Select Case DimensionType
                Case TipToTipTypes.Frame
                    oRightMostOffsets.RightSideOffset = CSSharedFunctions.Corner_ReturnOverallFrameOffsetOnCorner(oRightMostCornerWindow.ParentWindowset)
                Case TipToTipTypes.UnitDimension
                    oRightMostOffsets.RightSideOffset = CSSharedFunctions.Corner_ReturnBoxedCornerMullWidth(oRightMostCornerWindow.ParentWindowset)
            End Select

            If CSSharedFunctions.CC_IsCornerOnRightSide(oRightMostCornerWindow) Then
                oResultOffsets.RightSideOffset = oRightMostOffsets.RightSideOffset
            Else
                oResultOffsets.RightSideOffset = oRightMostOffsets.LeftSideOffset
            End If
        End If

        Return oResultOffsets
    End Function

    ''' <summary>
    ''' Returns the window with the smallest StartX, or Nothing for a null or empty list. The strict
    ''' comparison keeps the earliest of equal StartX values; for example, StartX 0, 0 and 5 return
    ''' index 0.
    ''' </summary>
    Private Function Corner_FindLeftMostCornerWindow(ByVal alWindowsInSide As WindowList) As AWindow
        Dim oCurrentWin As AWindow = Nothing
        Dim oLeftMostWin As AWindow = Nothing
        Dim iCount As Integer

        If Not alWindowsInSide Is Nothing Then

            For iCount = 0 To alWindowsInSide.Count - 1

                oCurrentWin = alWindowsInSide(iCount)
                If oLeftMostWin Is Nothing OrElse oCurrentWin.StartX < oLeftMostWin.StartX Then
                    oLeftMostWin = oCurrentWin
                End If
            Next

        End If

        Return oLeftMostWin
    End Function
    ''' <summary>
    ''' Returns the window with the largest StartX, or Nothing for a null or empty list. The scan
    ''' runs from the end with a strict comparison, so among equal StartX values the highest index
    ''' wins. With a single window it returns the same window as the left-most search.
    ''' </summary>
    Private Function Corner_FindRightMostCornerWindow(ByVal alWindowsInSide As WindowList) As AWindow
        Dim oCurrentWin As AWindow = Nothing
        Dim oRightMostWin As AWindow = Nothing
        Dim iCount As Integer

        If Not alWindowsInSide Is Nothing Then

            For iCount = alWindowsInSide.Count - 1 To 0 Step -1

                oCurrentWin = alWindowsInSide(iCount)
                If oRightMostWin Is Nothing OrElse oCurrentWin.StartX > oRightMostWin.StartX Then
                    oRightMostWin = oCurrentWin
                End If
            Next

        End If

        Return oRightMostWin
    End Function
#Region "Wrapping Model Specific"
    ''' <summary>
    ''' Writes the locked overall increased rough opening as the overall rough opening plus the
    ''' entered increase; for example, a width of 36 plus an increase of 0.5 gives 36.5. A missing
    ''' rough-opening question, a missing increase question or an unanswered increase each count as
    ''' 0. The sums therefore reflect whatever the overall rough-opening questions hold when this
    ''' runs.
    ''' </summary>
    Private Sub SetWrappingOverallDimensionValues_IncreasedRO(ByVal SourceWrap As VSAWrapping)
        Dim iROWidth As Single = 0
        Dim iROHeight As Single = 0

        Dim iIncreaseWidth As Single = 0
        Dim iIncreaseHeight As Single = 0

        Dim oROWidth As Question
        Dim oROHeight As Question

        Dim oIncreasedROWidth As Question
        Dim oIncreasedROHeight As Question

        Dim oIncreaseWidth As Question
        Dim oIncreaseHeight As Question

        oROWidth = SourceWrap.QuestionGroups.FindQuestion("Overall Rough Opening Width")
        If Not oROWidth Is Nothing Then iROWidth = oROWidth.CurrentFloatValue

        oROHeight = SourceWrap.QuestionGroups.FindQuestion("Overall Rough Opening Height")
        If Not oROHeight Is Nothing Then iROHeight = oROHeight.CurrentFloatValue

        oIncreaseWidth = SourceWrap.QuestionGroups.FindQuestion("Rough Opening Width Increase")
        ' The increase is taken from the selected answer's FloatValue, whereas the rough-opening
        ' values above are read from CurrentFloatValue.
        If Not oIncreaseWidth Is Nothing AndAlso Not oIncreaseWidth.CurrentAnswer Is Nothing Then iIncreaseWidth = oIncreaseWidth.CurrentAnswer.FloatValue

        oIncreaseHeight = SourceWrap.QuestionGroups.FindQuestion("Rough Opening Height Increase")
        If Not oIncreaseHeight Is Nothing AndAlso Not oIncreaseHeight.CurrentAnswer Is Nothing Then iIncreaseHeight = oIncreaseHeight.CurrentAnswer.FloatValue

        oIncreasedROWidth = SourceWrap.QuestionGroups.FindQuestion("Overall Increased Rough Opening Width")
        If Not oIncreasedROWidth Is Nothing Then
            oIncreasedROWidth.Locked = True
            oIncreasedROWidth.CurrentFloatValue = iROWidth + iIncreaseWidth
        End If

        oIncreasedROHeight = SourceWrap.QuestionGroups.FindQuestion("Overall Increased Rough Opening Height")
        If Not oIncreasedROHeight Is Nothing Then
            oIncreasedROHeight.Locked = True
            oIncreasedROHeight.CurrentFloatValue = iROHeight + iIncreaseHeight
        End If

    End Sub
    ''' <summary>
    ''' Writes the locked overall screen rough opening width. When any window is a folding door or
    ''' window, this is the span of all windows widened by each window's folding-door pocket
    ''' offsets, plus 0.5; otherwise it is 0. Nothing is written when the wrap has no such question.
    ''' </summary>
    Private Sub SetWrappingOverallDimensionValues_ScreenRO(ByVal SourceWrap As VSAWrapping)

        'Set the Overall Screen RO Width
        Dim oROScreenWidth As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Screen Rough Opening Width")

        'First check if the unit has FD
        Dim bHasFoldingDoor As Boolean = False
        ' The scan does not stop at the first match; it only sets the flag.
        For Each oWindow As AWindow In SourceWrap.Windows
            If CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow) Then
                bHasFoldingDoor = True
            End If
        Next

        If Not oROScreenWidth Is Nothing Then
            oROScreenWidth.Locked = True
            If bHasFoldingDoor Then 'Has FD
                Dim dMax As Single = 0
                Dim dMin As Single = 0

                ' Pocket offsets are requested for every window, not only the folding ones, and
                ' each widens its own window's extent before the min/max comparison.
                For Each oWindow As AWindow In SourceWrap.Windows
                    Dim iPocketLeft As Single = CSSharedFunctions.CustomValue("ReturnFDLeftPocketOffset", oWindow.ParentCommon, oWindow)
                    Dim iPocketRight As Single = CSSharedFunctions.CustomValue("ReturnFDRightPocketOffset", oWindow.ParentCommon, oWindow)

                    ' The first window in the collection, matched by reference, seeds min and max.
                    ' For example, one window from StartX 0 to EndX 72 with pockets 3 and 4 gives
                    ' min -3 and max 76, for a result of 76 - (-3) + 0.5 = 79.5.
                    If oWindow Is SourceWrap.Windows(0) Then
                        dMin = oWindow.StartX - iPocketLeft
                        dMax = oWindow.EndX + iPocketRight
                    Else
                        If oWindow.StartX - iPocketLeft < dMin Then
                            dMin = oWindow.StartX - iPocketLeft
                        End If

                        If oWindow.EndX + iPocketRight > dMax Then
                            dMax = oWindow.EndX + iPocketRight
                        End If

                    End If
                Next

                ' The 0.5 is added once to the whole span, not once per window.
                oROScreenWidth.CurrentFloatValue = dMax - dMin + 0.5

            Else 'No FD
                oROScreenWidth.CurrentFloatValue = 0
            End If
        End If
    End Sub

#End Region 'Wrapping Model Specific

    'Corner Specific
    Private Function GetOverallConfigurationOffsetSettings(ByVal oWrap As VSAWrapping, _
                                                    ByVal t2tTip As TipToTipTypes) As OffsetSettings
        ' Returns offsets for the whole wrap for one tip-to-tip type. Normally each side takes the
        ' offset of the window whose offset-extended edge lies furthest out. Each side instead
        ' takes the largest offset among all windowsets when the wrap has bow bay or combination
        ' windowsets or bow bay windows. The same applies, for unit dimension only, to brickmould
        ' windowsets more than one high that do not grow.
        Dim osReturnSettings As New OffsetSettings()
        Dim osCopySettings As New OffsetSettings()

        ' -99 marks an extreme not yet found, so the first window always sets all four sides.
        Dim dMaxStartX = -99.0
        Dim dMaxEndX = -99.0
        Dim dMaxStartY = -99.0
        Dim dMaxEndY = -99.0

        Dim bUseIndPieceCalcs As Boolean = True 'Flag used to for wraps to decide to use just the smallers pieces

        'Check if any of the windows is a FD, bow bay or a bay window
        If Not t2tTip = TipToTipTypes.RoughOpening Then 'Dont do the check for RO
            'Check to see if use t2t measurement is the Rough opening
            If t2tTip = TipToTipTypes.UnitDimension Then 'UD Measurement
                ' Only unit-dimension requests reach this check: rough opening is excluded by the
                ' outer test, and frame fails the inner one.
                For Each oWindowset As Windowset In oWrap.WindowSets
                    If oWindowset.NumberHigh > 1 AndAlso Not oWindowset.GrowSize Then 'Growing doesnt matter

                        If Not oWindowset.Dimensions("TipToTip Measurement Type") Is Nothing AndAlso _
                           Not oWindowset.Dimensions("TipToTip Measurement Type").CurrentAnswer Is Nothing AndAlso _
                           oWindowset.Dimensions("TipToTip Measurement Type").CurrentAnswer.BackendName = "Brickmould" Then
                            bUseIndPieceCalcs = False
                        End If

                    End If
                Next
            End If
        End If

        ' Exit For stops only this loop; because the flag is already False, the window-level bow
        ' bay check below is skipped as well.
        For Each oWindowset As Windowset In oWrap.WindowSets
            Select Case oWindowset.ProductConfiguration
                Case ProductConfigurations.BowBay, ProductConfigurations.Combination
                    bUseIndPieceCalcs = False
                    Exit For
            End Select
        Next

        If bUseIndPieceCalcs = True Then
            For Each oWin As AWindow In oWrap.Windows
                If CSSharedFunctions.CC_IsBowBay(oWin) = True Then
                    bUseIndPieceCalcs = False
                    Exit For
                End If
            Next
        End If


        If bUseIndPieceCalcs = True Then 'ticket 5888 - this was changed from tip to tip to end to end measurement

            For Each oWin As AWindow In oWrap.Windows
                ' Offsets are looked up for each window, passing its own windowset and the window
                ' itself.
                osCopySettings = GetTipToTipOffsetsWindow(oWin.ParentWindowset, t2tTip, oWin)


                ' The kept offset belongs to the window with the lowest offset-extended start, not
                ' to the largest offset. For example, window A at StartX 0 with left offset 1
                ' reaches -1, while window B at StartX 2 with left offset 4 reaches -2, so B's 4
                ' is returned.
                If oWin.StartX - osCopySettings.LeftSideOffset < dMaxStartX Or dMaxStartX = -99.0 Then
                    dMaxStartX = oWin.StartX - osCopySettings.LeftSideOffset
                    osReturnSettings.LeftSideOffset = osCopySettings.LeftSideOffset
                End If

                If oWin.EndX + osCopySettings.RightSideOffset > dMaxEndX Or dMaxEndX = -99.0 Then
                    dMaxEndX = oWin.EndX + osCopySettings.RightSideOffset
                    osReturnSettings.RightSideOffset = osCopySettings.RightSideOffset
                End If

                ' Y works the same way, with bottom offsets at the low end and top offsets at the
                ' high end.
                If oWin.StartY - osCopySettings.BottomOffset < dMaxStartY Or dMaxStartY = -99.0 Then
                    dMaxStartY = oWin.StartY - osCopySettings.BottomOffset
                    osReturnSettings.BottomOffset = osCopySettings.BottomOffset
                End If

                If oWin.EndY + osCopySettings.TopOffset > dMaxEndY Or dMaxEndY = -99.0 Then
                    dMaxEndY = oWin.EndY + osCopySettings.TopOffset
                    osReturnSettings.TopOffset = osCopySettings.TopOffset
                End If
            Next

        Else
            ' Seeding from the first windowset means this branch needs at least one windowset. The
            ' loop then revisits it and takes the per-side maximum over all of them; for example,
            ' top offsets of 1 and 1.5 give 1.5.
            osReturnSettings = GetTipToTipOffsets(oWrap.WindowSets(0), t2tTip)

            Dim oCurrentWindowset As Windowset
            For i As Integer = 0 To oWrap.WindowSets.Count - 1

                oCurrentWindowset = oWrap.WindowSets(i)

                osCopySettings = GetTipToTipOffsets(oCurrentWindowset, t2tTip)

                If osCopySettings.TopOffset > osReturnSettings.TopOffset Then
                    osReturnSettings.TopOffset = osCopySettings.TopOffset
                End If

                If osCopySettings.LeftSideOffset > osReturnSettings.LeftSideOffset Then
                    osReturnSettings.LeftSideOffset = osCopySettings.LeftSideOffset
                End If

                If osCopySettings.RightSideOffset > osReturnSettings.RightSideOffset Then
                    osReturnSettings.RightSideOffset = osCopySettings.RightSideOffset
                End If

                If osCopySettings.BottomOffset > osReturnSettings.BottomOffset Then
                    osReturnSettings.BottomOffset = osCopySettings.BottomOffset
                End If

            Next
        End If

        Return osReturnSettings
    End Function
#End Region


#Region "Rectangle methods"
    ''' <summary>
    ''' Builds a general shape from the component segments of all the wrap's windows and
    ''' recalculates its properties from them. If collecting the segments throws or yields Nothing,
    ''' the empty GeneralShapeParametric created here is returned instead, so callers always get an
    ''' instance.
    ''' </summary>
    Private Function GetWrappingADP(ByVal SourceWrap As AVSAWrapping) As AAdvacnedDrawingParametric
        Dim casComponentSegments As CompSegment() = Nothing
        Dim oADP As AAdvacnedDrawingParametric = New GeneralShapeParametric

        Try
            casComponentSegments = CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(SourceWrap.Windows), True, False, True)
        Catch ex As Exception
            ' Exit Try leaves casComponentSegments as Nothing, which the test below treats the
            ' same as an empty result.
            Exit Try
        End Try

        If Not casComponentSegments Is Nothing Then
            oADP = GeneralShapeParametric.GenerateFromSegmentList(casComponentSegments)
            oADP.RecalcuatePropertiesFromComponents()
        End If

        Return oADP
    End Function
    ''' <summary>
    ''' Computes the smallest starts and the largest ends (StartX + Width, StartY + Height) over all
    ''' windows, and returns all zeros for an empty list. The first window seeds the bounds, so
    ''' negative coordinates are handled. For example, windows at (0,0) sized 30x60 and at (30,10)
    ''' sized 40x60 give bounds from 0,0 to 70,70.
    ''' </summary>
    Private Sub GetWindowlistBounds(ByVal oWindowList As WindowList, ByRef sStartX As Single, ByRef sStartY As Single, ByRef sEndX As Single, ByRef sEndY As Single)
        Dim owin As Window

        sStartX = 0
        sStartY = 0
        sEndX = 0
        sEndY = 0

        If oWindowList.Count > 0 Then

            sStartX = oWindowList(0).StartX
            sStartY = oWindowList(0).StartY
            sEndX = oWindowList(0).StartX + oWindowList(0).Width
            sEndY = oWindowList(0).StartY + oWindowList(0).Height

            ' The loop revisits the first window, which leaves the seeded values unchanged.
            For Each owin In oWindowList
                If sStartX > owin.StartX Then sStartX = owin.StartX
                If sStartY > owin.StartY Then sStartY = owin.StartY
                If sEndX < owin.StartX + owin.Width Then sEndX = owin.StartX + owin.Width
                If sEndY < owin.StartY + owin.Height Then sEndY = owin.StartY + owin.Height
            Next
        End If

    End Sub

#End Region

#Region "Bow Bay, Bay & Combination Windows"
    ''' <summary>
    ''' Only bow bay windowsets are processed, in this order: call-size values are synced from the
    ''' new and old dimension, then visibility and locking are set, then the change is validated,
    ''' then dimensions are synced. Null and non-bow-bay windowsets are left untouched.
    ''' </summary>
    Private Function BB_BowBayFiltering(ByVal NewDimension As Dimension, ByVal OldDimension As Dimension, ByVal windowset As AWindowset) As Boolean
        If Not IsNothing(windowset) AndAlso BB_IsBowBay(windowset) Then
            BB_SyncCallSizeValues(NewDimension, OldDimension, windowset)
            BB_SetBBDimensionProperties(windowset)
            BB_DimensionValidation(NewDimension, OldDimension, windowset)
            BB_SyncDimensions(windowset)
        Else
            ' do nothing if the windowset is not a bowbay
        End If
    End Function
    Private Function BB_GetDimensionalEntryType(ByVal windowset As AWindowset) As Dimension

        ' Assigning to the function name returns the entry-type dimension, which is Nothing when
        ' the windowset does not define it.
        BB_GetDimensionalEntryType = windowset.Dimensions("Dimensional Entry Type")

    End Function
    ''' <summary>
    ''' Returns the backend name of the selected entry type, or an empty string when the dimension
    ''' exists but has no answer. When the windowset lacks the dimension, a default is returned:
    ''' individual widths with angle for windowsets that grow, and overall with flanker width and
    ''' angle otherwise.
    ''' </summary>
    Private Function BB_GetDimensionalEntryTypeAnswer(ByVal windowset As AWindowset) As String
        Dim dDimensionalEntryType As Dimension

        dDimensionalEntryType = BB_GetDimensionalEntryType(windowset)
        If Not IsNothing(dDimensionalEntryType) Then
            If Not IsNothing(dDimensionalEntryType.CurrentAnswer) Then
                Return dDimensionalEntryType.CurrentAnswer.BackendName
            End If
        Else
            If windowset.GrowSize = True Then
                'Show Indiviual, Angle
                Return "Individual Width, Angle"
            Else
                'Default to Overall Width, Flanker Width, Angle
                Return "Overall Width, Flanker Width, Angle"
            End If
        End If

        Return ""
    End Function
    ''' <summary>
    ''' Sets the visibility and locking of a bow bay windowset's dimensions in stages, where later
    ''' stages override earlier ones. Entry-type answers are filtered first, and the selected answer
    ''' then decides which inputs are editable. A rough-opening tip-to-tip type then locks the
    ''' overall frame dimensions, and call-size windows switch inputs off. Finally, call sizes hide
    ''' the entry-type and width inputs that were made visible earlier, and windows are locked one
    ''' by one.
    ''' </summary>
    Private Function BB_SetBBDimensionProperties(ByVal windowset As AWindowset) As Boolean
        If Not IsNothing(windowset) AndAlso BB_IsBowBay(windowset) Then

            Dim dDimensionalEntryType As Dimension

            Dim sDimensionalEntryTypeAnswer As String

            Dim bShowAngle As Boolean
            Dim bShowCenter As Boolean
            Dim bShowFlanker As Boolean
            Dim bShowOverall As Boolean
            Dim bShowIndividual As Boolean
            Dim bShowProjection As Boolean
            Dim bUseCustomAngle As Boolean

            'Get the dimension for the dimensional entry type
            dDimensionalEntryType = BB_GetDimensionalEntryType(windowset)
            'Get the answer to the dimensional entry type
            sDimensionalEntryTypeAnswer = BB_GetDimensionalEntryTypeAnswer(windowset)

            Dim bHasCallSizes As Boolean = False

            If Not IsNothing(dDimensionalEntryType) Then
                dDimensionalEntryType.Visible = True
                'Set all the answers available based on the number of high for the windowset
                For Each dimA As Answer In dDimensionalEntryType.Answers
                    ' Availability from BB_IsDimensionalEntryAnswerAvailable is the starting
                    ' point; the cases below can only hide an answer further, never show it.
                    dimA.Visible = BB_IsDimensionalEntryAnswerAvailable(windowset, dimA.BackendName)
                    'Set each dimensions information properties
                    Select Case dimA.BackendName
                        Case "Overall Width, Projection, Angle"
                        Case "Individual, Overall Width"
                        ' Overall-based entry types are hidden for growing windowsets. When the
                        ' angle dimension exists, the two entry types that select a custom angle
                        ' below are also hidden unless it offers a visible Custom answer.
                        Case "Overall Width, Flanker Width, Angle", "Overall Width, Center Width, Angle", _
                             "Overall, Flanker Width, Projection", "Flanker, Center, Overall Width", "Overall Width, Angle"
                            If windowset.GrowSize = True Then
                                dimA.Visible = False
                            End If
                            Select Case dimA.BackendName
                                Case "Flanker, Center, Overall Width", "Overall, Flanker Width, Projection"
                                    Dim dAngle As Dimension = windowset.Dimensions("Angle Of Deflection")
                                    If Not IsNothing(dAngle) Then
                                        If Not dAngle.Answers("Custom") Is Nothing Then
                                            If dAngle.Answers("Custom").Visible = False Then
                                                dimA.Visible = False
                                            End If
                                        Else
                                            dimA.Visible = False
                                        End If
                                    End If
                                Case Else

                            End Select

                        ' Individual and flanker/center entry types are offered only for
                        ' windowsets that grow.
                        Case "Flanker and Center Width, Angle", "Individual Width, Angle"
                            'Show Angle
                            If windowset.GrowSize = False Then
                                dimA.Visible = False
                            End If
                    End Select
                Next
            End If

            'Depending on the dimensional entry type answer
            'Lock the dimensions on the bay window
            Select Case sDimensionalEntryTypeAnswer
                ' Each flag set here makes the matching dimension editable further down, while
                ' flags left False lock it; entry types that set bUseCustomAngle also switch the
                ' angle answer to Custom.
                Case "Individual Width, Angle"
                    bShowIndividual = True
                    bShowAngle = True
                Case "Individual, Overall Width"
                    bShowIndividual = True
                    bShowOverall = True
                    bUseCustomAngle = True
                Case "Overall Width, Angle"
                    bShowOverall = True
                    bShowAngle = True
                Case "Flanker and Center Width, Angle"
                    bShowAngle = True
                    bShowFlanker = True
                    bShowCenter = True
                Case "Flanker, Center, Overall Width" 'This doesn't show all the dimension, because the dimension show when its available
                    bShowOverall = True
                    bShowFlanker = True
                    bShowCenter = True
                    bUseCustomAngle = True
                Case "Overall Width, Flanker Width, Angle"
                    bShowOverall = True
                    bShowAngle = True
                    bShowFlanker = True
                Case "Overall Width, Projection, Angle"
                    bShowOverall = True
                    bShowAngle = True
                    bShowProjection = True
                Case "Overall Width, Center Width, Angle"
                    bShowOverall = True
                    bShowAngle = True
                    bShowCenter = True
                Case "Overall, Flanker Width, Projection" 'Angle = 90
                    bShowFlanker = True
                    bShowOverall = True
                    bShowProjection = True
                    bUseCustomAngle = True
            End Select

            Dim dDimensional As Dimension
            'Sets the locking state of the overall dimension according to the t2t value
            For Each dDimensional In windowset.Dimensions
                Select Case dDimensional.BackendName
                    ' This runs after the entry-type flags, so a rough-opening tip-to-tip type
                    ' overrides any entry type: it locks this dimension and keeps Overall Frame
                    ' Width locked below.
                    Case "Overall Frame Height", "Overall Frame Width"
                        If Not windowset.Dimensions("TipToTip Measurement Type") Is Nothing AndAlso _
                        Not windowset.Dimensions("TipToTip Measurement Type").CurrentAnswer Is Nothing AndAlso _
                        windowset.Dimensions("TipToTip Measurement Type").CurrentAnswer.BackendName = "Rough Opening" Then
                            dDimensional.Locked = True
                            bShowOverall = False
                        End If

                End Select
            Next

            'Special case for call sizes
            If windowset.GrowSize = True Then
                'Set flanker, center, individual dimension
                Dim oTempWindow As AWindow
                ' A window using call-size dimensions turns off center width for top positions,
                ' flanker width for left or right positions, and individual width for any
                ' position; a single such window is enough to set bHasCallSizes.
                For Each oTempWindow In windowset.Windows
                    If BB_UsingCallSizeDims(oTempWindow) = True Then

                        'Added for hiding the combination fraction dimensions
                        bHasCallSizes = True

                        Select Case (oTempWindow.WindowLocation)
                            Case StandardWindowLocations.Top, StandardWindowLocations.TopLeft, StandardWindowLocations.TopRight
                                bShowCenter = False
                            Case StandardWindowLocations.Left, StandardWindowLocations.Right
                                bShowFlanker = False
                        End Select
                        bShowIndividual = False
                    End If
                Next
            End If

            'Lock/unlock dimension accordingly
            dDimensional = windowset.Dimensions("Individual Frame Width")
            ' Each of these dimensions is made visible and is locked unless its flag was set, so a
            ' flag left False always yields a read-only dimension.
            If Not IsNothing(dDimensional) Then
                dDimensional.Visible = True
                dDimensional.Locked = Not bShowIndividual
            End If

            dDimensional = windowset.Dimensions("Flanker Frame Width")
            If Not IsNothing(dDimensional) Then
                dDimensional.Visible = True
                dDimensional.Locked = Not bShowFlanker
            End If

            dDimensional = windowset.Dimensions("Center Frame Width")
            If Not IsNothing(dDimensional) Then
                dDimensional.Visible = True
                dDimensional.Locked = Not bShowCenter
            End If

            dDimensional = windowset.Dimensions("Overall Frame Width")
            If Not IsNothing(dDimensional) Then
                dDimensional.Visible = True
                dDimensional.Locked = Not bShowOverall
            End If

            dDimensional = windowset.Dimensions("Projection")
            If Not IsNothing(dDimensional) Then
                dDimensional.Visible = True
                dDimensional.Locked = Not bShowProjection

            End If

            dDimensional = windowset.Dimensions("Angle Of Deflection")
            If Not IsNothing(dDimensional) Then
                dDimensional.Visible = True
                dDimensional.Locked = Not bShowAngle

                ' Custom is selected only if the angle dimension offers it; otherwise the current
                ' answer stays as it is.
                If bUseCustomAngle = True AndAlso Not dDimensional.Answers("Custom") Is Nothing Then
                    dDimensional.CurrentAnswer = dDimensional.Answers("Custom")
                End If
            End If

            ' Visibility of the custom angle is left to BB_ApplyCustomAngleVisibility; only its
            ' lock follows bShowAngle.
            dDimensional = windowset.Dimensions("Custom Angle of Deflection")
            If Not IsNothing(dDimensional) Then
                BB_ApplyCustomAngleVisibility(windowset)
                dDimensional.Locked = Not bShowAngle
            End If

            ' The overall opening height and width are hidden for every bow bay windowset,
            ' whatever the entry type.
            dDimensional = windowset.Dimensions("Overall Opening Height")
            If Not (dDimensional Is Nothing) Then
                dDimensional.Visible = False
            End If

            dDimensional = windowset.Dimensions("Overall Opening Width")
            If Not (dDimensional Is Nothing) Then
                dDimensional.Visible = False
            End If

            ' This must stay after the visibility block above. It hides the entry type and the
            ' center, flanker and individual widths that were just made visible, and it locks the
            ' overall frame height.
            If bHasCallSizes = True Then

                'fix for ticket 427
                Dim [dim] As Dimension = windowset.Dimensions("Overall Frame Height")

                If Not [dim] Is Nothing Then
                    [dim].Locked = True
                End If

                'This dimension force a reset for the entire windowset when its changed (Report 67, RH5676)
                [dim] = windowset.Dimensions("Dimensional Entry Type")
                If Not [dim] Is Nothing Then
                    [dim].Visible = False
                End If

                [dim] = windowset.Dimensions("Center Frame Width")
                If Not [dim] Is Nothing Then
                    [dim].Visible = False
                End If

                [dim] = windowset.Dimensions("Flanker Frame Width")
                If Not [dim] Is Nothing Then
                    [dim].Visible = False
                End If

                [dim] = windowset.Dimensions("Individual Frame Width")
                If Not [dim] Is Nothing Then
                    [dim].Visible = False
                End If

            End If

            'ticket 4330 we need to try and lock the windows
            Dim oWindow As AWindow
            For Each oWindow In windowset.Windows
                BB_WindowDimensionLocking(oWindow, windowset)
            Next

        End If
    End Function
#End Region

End Class
