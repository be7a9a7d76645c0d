' Works out per-panel DLO offsets, the sliding arrow direction for a panel, and the follow-on
' updates when a door or slab dimension changes. Offsets start from fixed defaults chosen by
' product name, and only Lift and Slide Door can have them overridden by back-end attribute
' lookups. The arrow direction comes from the unit hinging string for sliding doors, or from each
' panel's own sash operation answer otherwise. Door-level and slab-level change handlers switch on
' the changed dimension's BackendName and call helpers in a set order: finish opening, pocket
' widths, then frame width, or panel, glass and frame heights. The lock-state routine turns the
' Call Width, Call Height and pocket answers into lock flags and pushes them down through the
' sub-units.
Imports ZALDETIA.CADLibrary
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia.BaseUnitConstants
Imports WeltaRia.Constants
Imports WeltaRia.PKLibrary.SharedExceptionListConstants
Imports WeltaRia.PKLibrary.SharedFunctions
Imports ZALDETIA.CADLibrary.DrawingSupportFunctions
Imports ZALDETIA.CADLibrary.ElevationBuilder

Partial Public Class WindowDimensionFiltering_LiftAndSlide
    Inherits VSAPKLibrary

#Region "Side Panel Offset Functions"

    ''' <summary>
    ''' Return offsets  for Call Height verse Glass Height and Slab height for Lift And Slide and slider window
    ''' </summary>
    ''' <param name="oPanel"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetPanelDLOOffset(ByVal oPanel As AWindow) As OffsetSettings
        ' All four offsets stay at the Double default of 0 unless the product name matches a
        ' branch below, so any other product gets an OffsetSettings of all zeros.
        Dim dLeftOffset As Double
        Dim dRightOffset As Double
        Dim dHeadOffset As Double
        Dim dSillOffset As Double
        ' Ndx is the first argument of all four LookupAttribute calls below; the inline note says
        ' the table changes per release, so this index must be kept in step with that table.
        Dim Ndx As Integer = 7 'PKAttributeTable(this table changes per release)

        'get panel series
        Dim sSeries As String = oPanel.SeriesID.ToString
        ' The branches compare this name as exact string literals, so any other spelling falls
        ' through to the zero offsets. Only the Lift and Slide Door branch reads the back end; the
        ' other branches are fixed values.
        Dim ProductName As String = CustomString("ReturnWindowProductName", Nothing, oPanel)

        ' Each side starts at 1.0 and is replaced only by a usable back-end value. For example,
        ' "0.75" gives 0.75, while Nothing, "" or "abc" keeps 1.0.
        If ProductName = "Lift and Slide Door" Then

            '<--------------Set default values------------>
            dLeftOffset = 1.0#
            dRightOffset = 1.0#
            dHeadOffset = 1.0#
            dSillOffset = 1.0#
            '<---------------End Default values------------->

            ' '----get top and bottom offset value from back end-----
            Dim sLeftOffset As String = oPanel.LookupAttribute(Ndx, sSeries, _
                                            CSGetPanelLeftConnector(oPanel).ToString, _
                                            "DLOLeftSideOffset")
            ' The checks run in this order: the Nothing test comes before Length so a missing
            ' attribute cannot throw, and IsNumeric comes before CSng so a non-numeric string is
            ' never converted.
            If Not sLeftOffset Is Nothing Then
                If sLeftOffset.Length > 0 Then
                    If IsNumeric(sLeftOffset) = True Then
                        dLeftOffset = CSng(sLeftOffset)
                    End If
                End If
            End If

            ' The right side mirrors the left, but its lookup key uses the panel's right
            ' connector, so the two sides can get different offsets on the same series.
            Dim sRightOffset As String = oPanel.LookupAttribute(Ndx, sSeries, _
                                            CSGetPanelRightConnector(oPanel).ToString, _
                                            "DLORightSideOffset")
            If Not sRightOffset Is Nothing Then
                If sRightOffset.Length > 0 Then
                    If IsNumeric(sRightOffset) = True Then
                        dRightOffset = CSng(sRightOffset)
                    End If
                End If
            End If

            ' Head and sill lookups pass "NA" where the sides pass a connector, so these two
            ' values depend only on the series and the attribute name.
            Dim sHeadOffset As String = oPanel.LookupAttribute(Ndx, sSeries, _
                                           "NA", _
                                           "DLOHeadOffset")
            If Not sHeadOffset Is Nothing Then
                If sHeadOffset.Length > 0 Then
                    If IsNumeric(sHeadOffset) = True Then
                        dHeadOffset = CSng(sHeadOffset)
                    End If
                End If
            End If
            Dim sSillOffset As String = oPanel.LookupAttribute(Ndx, sSeries, _
                                           "NA", _
                                           "DLOSillOffset")
            If Not sSillOffset Is Nothing Then
                If sSillOffset.Length > 0 Then
                    If IsNumeric(sSillOffset) = True Then
                        dSillOffset = CSng(sSillOffset)
                    End If
                End If
            End If
        ElseIf ProductName = "Multi Slide Door" Then

            '<--------------Set default values------------>
            dLeftOffset = 0.5#
            ' Multi Slide Door and, in the next branch, Folding Door and Folding Window use a
            ' fixed 0.5 on every side with no back-end override.
            dRightOffset = 0.5#
            dHeadOffset = 0.5#
            dSillOffset = 0.5#
            '<---------------End Default values------------->

        ElseIf ProductName = "Folding Door" Or ProductName = "Folding Window" Then

            '<--------------Set default values------------>
            dLeftOffset = 0.5#
            dRightOffset = 0.5#
            dHeadOffset = 0.5#
            dSillOffset = 0.5#
            '<---------------End Default values------------->

        End If

        ' Arguments go in the order left, right, head, sill, and whichever branch ran decides all
        ' four.
        Dim oOffsetSetting As OffsetSettings = _
                New OffsetSettings(dLeftOffset, dRightOffset, dHeadOffset, dSillOffset)

        Return oOffsetSetting
    End Function

#End Region ' Offset Setting Calculations

#Region "Measurement Points"
    ''' <summary>
    ''' 'find where arrow should display
    ''' </summary>
    ''' <param name="Panel"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetArrowDirection(ByVal Panel As AWindow) As SlidingOperationAdorner.SlidingDirections
        Dim QuestionHingeString As String
        Dim QuestionPanelString As String

        Dim SourceWindow As AWindow
        ' Starts at the enum's zero value and is returned unchanged when no branch assigns a
        ' direction. That happens for a panel not found among the sliding panels, a slab name
        ' outside Panel 1 to Panel 10, or an "A" hinge with no "F" neighbour.
        Dim ArrowDirection As SlidingOperationAdorner.SlidingDirections = 0

        'get source window
        SourceWindow = GetParentWindow(Panel)

        ' Sliding doors take the direction from one unit-level hinging string, where character i
        ' describes the i-th sliding panel. Other windows read a separate sash operation question
        ' for each panel.
        If CC_IsSlidingDoor(SourceWindow) Then ' lift and slide door
            ' get all sub-panels
            Dim vPanels As WindowList = SourceWindow.SubUnits.GetByType(SubUnitTypes.SlidingPanel)

            ' get level 2 hinging string (for basic window name to be good, might be different)
            QuestionHingeString = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")

            'reset window counter
            Dim i As Integer = 0

            ' for each panel on face A
            Dim oSlider As AWindow
            Dim strHinge, strLeft, strRight As String
            ' i is 1-based to match Mid$ indexing, so the order of vPanels must match the order of
            ' characters in the hinging string. Panels are matched by reference with Is, so Panel
            ' must be the same object held in SubUnits.
            For Each oSlider In vPanels
                'count
                i += 1

                If oSlider Is Panel Then
                    'this is the desired panel
                    'get hinge at this position
                    strHinge = Mid$(QuestionHingeString, i, 1)

                    'look left
                    strLeft = "" 'left
                    ' The first panel has no left neighbour and the last has no right neighbour,
                    ' so those neighbours stay "" and cannot match "F".
                    If i > 1 Then
                        strLeft = Mid$(QuestionHingeString, i - 1, 1)
                    End If

                    'look right
                    strRight = "" 'right
                    If i < vPanels.Count Then
                        strRight = Mid$(QuestionHingeString, i + 1, 1)
                    End If

                    ' Worked cases: with hinging "FA", panel 2 is "A" with left "F", giving
                    ' toright. With "AF", panel 1 is "A" with right "F", giving toleft. With "FAF"
                    ' the left test wins and gives toright. A middle panel of "AAA" assigns
                    ' nothing. Any hinge other than "A" gives nodirection.
                    If strHinge = "A" Then
                        If strLeft = "F" Then
                            'away from frame
                            ArrowDirection = SlidingOperationAdorner.SlidingDirections.toright ''left
                        ElseIf strRight = "F" Then
                            'away from frame
                            ArrowDirection = SlidingOperationAdorner.SlidingDirections.toleft 'right
                        End If
                    Else
                        'no direction
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.nodirection
                    End If

                    'exit loop
                    Exit For
                End If
            Next

        Else 'lift and stack window
            Dim HingeStr As String
            Dim strName As String = Panel.SubUnitName
            ' "Slab N" is renamed to "Panel N" so both naming forms reach the same Case; any name
            ' other than Panel 1 to Panel 10 leaves the zero value.
            strName = Replace(strName, "Slab", "Panel")
            Select Case strName
                Case "Panel 1"
                    ' Each case reads the matching ordinal "Nth Sash Operation" question from the
                    ' parent window. "L" maps to toright, "R" to toleft, and anything else,
                    ' including "", maps to nodirection.
                    HingeStr = GetQuestionCurrentBackEndValue(Panel.ParentWindow, "Unit", "1st Sash Operation", False, "")

                    If HingeStr = "L" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toright ''left
                    ElseIf HingeStr = "R" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toleft ''right
                    ElseIf HingeStr = "A" Then
                        ' Only panels 1 to 4 treat "A" specially: panels 1 and 3 map it to toleft,
                        ' and panels 2 and 4 map it to toright.
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toleft 'right
                    Else
                        'no direction
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.nodirection
                    End If
                Case "Panel 2"
                    HingeStr = GetQuestionCurrentBackEndValue(Panel.ParentWindow, "Unit", "2nd Sash Operation", False, "")

                    If HingeStr = "L" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toright ''left
                    ElseIf HingeStr = "R" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toleft ''right
                    ElseIf HingeStr = "A" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toright ''left
                    Else
                        'no direction
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.nodirection
                    End If
                Case "Panel 3"
                    HingeStr = GetQuestionCurrentBackEndValue(Panel.ParentWindow, "Unit", "3rd Sash Operation", False, "")

                    If HingeStr = "L" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toright ''left
                    ElseIf HingeStr = "R" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toleft ''right
                    ElseIf HingeStr = "A" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toleft 'right
                    Else
                        'no direction
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.nodirection
                    End If
                Case "Panel 4"
                    HingeStr = GetQuestionCurrentBackEndValue(Panel.ParentWindow, "Unit", "4th Sash Operation", False, "")

                    If HingeStr = "L" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toright ''left
                    ElseIf HingeStr = "R" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toleft ''right
                    ElseIf HingeStr = "A" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toright ''left
                    Else
                        'no direction
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.nodirection
                    End If
                Case "Panel 5"
                    ' Panels 5 to 10 have no "A" case, so an "A" answer on them falls to
                    ' nodirection.
                    HingeStr = GetQuestionCurrentBackEndValue(Panel.ParentWindow, "Unit", "5th Sash Operation", False, "")

                    If HingeStr = "L" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toright ''left
                    ElseIf HingeStr = "R" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toleft ''right
                    Else
                        'no direction
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.nodirection
                    End If
                Case "Panel 6"
                    HingeStr = GetQuestionCurrentBackEndValue(Panel.ParentWindow, "Unit", "6th Sash Operation", False, "")

                    If HingeStr = "L" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toright ''left
                    ElseIf HingeStr = "R" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toleft ''right
                    Else
                        'no direction
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.nodirection
                    End If
                Case "Panel 7"
                    HingeStr = GetQuestionCurrentBackEndValue(Panel.ParentWindow, "Unit", "7th Sash Operation", False, "")

                    If HingeStr = "L" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toright ''left
                    ElseIf HingeStr = "R" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toleft ''right
                    Else
                        'no direction
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.nodirection
                    End If
                Case "Panel 8"
                    HingeStr = GetQuestionCurrentBackEndValue(Panel.ParentWindow, "Unit", "8th Sash Operation", False, "")

                    If HingeStr = "L" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toright ''left
                    ElseIf HingeStr = "R" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toleft ''right
                    Else
                        'no direction
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.nodirection
                    End If
                Case "Panel 9"
                    HingeStr = GetQuestionCurrentBackEndValue(Panel.ParentWindow, "Unit", "9th Sash Operation", False, "")

                    If HingeStr = "L" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toright ''left
                    ElseIf HingeStr = "R" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toleft ''right
                    Else
                        'no direction
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.nodirection
                    End If
                Case "Panel 10"
                    HingeStr = GetQuestionCurrentBackEndValue(Panel.ParentWindow, "Unit", "10th Sash Operation", False, "")

                    If HingeStr = "L" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toright ''left
                    ElseIf HingeStr = "R" Then
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.toleft ''right
                    Else
                        'no direction
                        ArrowDirection = SlidingOperationAdorner.SlidingDirections.nodirection
                    End If
            End Select
        End If ' lift and stack window

        'return answer
        Return ArrowDirection
    End Function
#End Region ' Measurement Points

#Region "Dimension Filtering"
    ''' <summary>
    ''' Returns SeriesName, which is a different property from the SeriesID that GetPanelDLOOffset
    ''' uses as its lookup key.
    ''' </summary>
    Private Function CSGetSeries(ByVal SourcePanel As AWindow) As String
        Return SourcePanel.SeriesName
    End Function

    Private Sub CSDoorDimensionFiltering(ByVal window As AWindow)
    End Sub

    Private Function CalcFrameWidthfromGlassWidth(ByVal SourceWindow As AWindow, Optional ByVal IncludePocket As Boolean = True) As Single
        Dim FrameWidth As Single = 0
        Return FrameWidth
    End Function

    ''' <summary>
    ''' Reads the Call Width and Call Height answers to decide the lock flags and exception names,
    ''' sets the pocket-width locks directly from the Custom Pocket Width answer, and then applies
    ''' the flags to every sub-unit.
    ''' </summary>
    Private Sub CSDoorDimensionLockState(ByVal SourceWindow As AWindow)
        'Width
        Dim LockWidthDimensions As New List(Of String)
        Dim LockHeightDimensions As New List(Of String)

        Dim bWidthLocked As Boolean
        Dim bHeightLocked As Boolean
        Dim WidthDimension, NonLockWidth As Dimension
        Dim CurrentAnswer As String
        ' A "Custom" width answer unlocks width and records "Slab Width" as an exception; any
        ' other answer locks width. If Call Width is missing or unanswered, bWidthLocked stays
        ' False and the list stays empty.
        WidthDimension = SourceWindow.Dimensions("Call Width")
        If Not WidthDimension Is Nothing Then
            If Not WidthDimension.CurrentAnswer Is Nothing Then
                CurrentAnswer = WidthDimension.CurrentAnswer.BackendName
                Select Case CurrentAnswer
                    Case "Custom"
                        bWidthLocked = False
                        LockWidthDimensions.Add("Slab Width")
                    Case Else
                        bWidthLocked = True
                End Select
                NonLockWidth = SourceWindow.Dimensions("Finish Opening")
            End If
        End If
        Dim HeightDimension As Dimension
        ' Height follows the same pattern, and a "Custom" answer also records "Slab Height" as an
        ' exception. A missing or unanswered Call Height leaves bHeightLocked False.
        HeightDimension = SourceWindow.Dimensions("Call Height")
        If Not HeightDimension Is Nothing Then
            If Not HeightDimension.CurrentAnswer Is Nothing Then
                CurrentAnswer = HeightDimension.CurrentAnswer.BackendName
                Select Case CurrentAnswer
                    Case "Custom"
                        bHeightLocked = True
                        LockHeightDimensions.Add("Slab Height")
                    Case Else
                        bHeightLocked = True
                End Select
            End If
        End If

        Dim PocketDimension As Dimension
        ' "No" locks the left and right pocket widths as UserLocked, and "Yes" unlocks them as
        ' UserUnlocked; any other answer leaves them as they are. Each side is checked on its own,
        ' so a missing left pocket does not stop the right one from being set.
        PocketDimension = SourceWindow.Dimensions("Custom Pocket Width")
        If Not PocketDimension Is Nothing Then
            If Not PocketDimension.CurrentAnswer Is Nothing Then
                Dim LeftPocketDimension As Dimension = SourceWindow.Dimensions("Left Pocket Width")
                If Not LeftPocketDimension Is Nothing Then
                    Dim PocketCurrentAnswer As String = PocketDimension.CurrentAnswer.BackendName
                    Select Case PocketCurrentAnswer
                        Case "No" 'Standard
                            LeftPocketDimension.Locked = True
                            LeftPocketDimension.CommonLocked = CommonLock.UserLocked
                        Case "Yes" 'Custom
                            LeftPocketDimension.Locked = False
                            LeftPocketDimension.CommonLocked = CommonLock.UserUnlocked
                    End Select
                End If
                Dim RightPocketDimension As Dimension = SourceWindow.Dimensions("Right Pocket Width")
                If Not RightPocketDimension Is Nothing Then
                    Dim PocketCurrentAnswer As String = PocketDimension.CurrentAnswer.BackendName
                    Select Case PocketCurrentAnswer
                        Case "No" 'Standard
                            RightPocketDimension.Locked = True
                            RightPocketDimension.CommonLocked = CommonLock.UserLocked
                        Case "Yes" 'Custom
                            RightPocketDimension.Locked = False
                            RightPocketDimension.CommonLocked = CommonLock.UserUnlocked
                    End Select
                End If
            End If
        End If

        ' Applies the horizontal and vertical flags to each immediate sub-unit; the helper then
        ' recurses into deeper sub-units itself.
        If Not SourceWindow.SubUnits Is Nothing Then
            If SourceWindow.SubUnits.Count > 0 Then
                Dim pnl As AWindow
                For Each pnl In SourceWindow.SubUnits
                    CSSetDimensionLockStateByMeasurementType(pnl, MeasurementTypes.Horizontal, bWidthLocked, LockWidthDimensions)
                    CSSetDimensionLockStateByMeasurementType(pnl, MeasurementTypes.Vertical, bHeightLocked, LockHeightDimensions)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Calls CSDoorDimensionFiltering before anything else, then dispatches on the changed
    ''' dimension's BackendName. Names not listed below are ignored.
    ''' </summary>
    Private Sub CSDoorDimensionChangeLogic(ByVal NewDimension As Dimension, ByVal OldDimension As Dimension, ByVal window As AWindow)
        CSDoorDimensionFiltering(window) 'This will lock and unlock dimension
        ' Despite its name, this variable holds the changed dimension's backend name, not an
        ' answer.
        Dim CurrentAnswer As String = NewDimension.BackendName
        Select Case CurrentAnswer
            Case "Call Width"
                ' When the user enters a non-Custom Call Width, Custom Pocket Width is forced to
                ' "No". Nothing happens if that dimension or its "No" answer does not exist.
                If CSIsUserEnteredDimension(window) Then
                    If Not NewDimension.CurrentAnswer Is Nothing AndAlso NewDimension.CurrentAnswer.BackendName <> "Custom" Then
                        Dim PocketDimension As Dimension
                        PocketDimension = window.Dimensions("Custom Pocket Width")
                        If Not PocketDimension Is Nothing Then
                            If Not PocketDimension.Answers("No") Is Nothing Then
                                PocketDimension.CurrentAnswer = PocketDimension.Answers("No")
                                ' The pocket change then goes through the before hook, the
                                ' window's own change logic and the after hook in that order, with
                                ' the Call Width dimension passed as the old dimension.
                                BeforeWindowDimensionChangeLogic(PocketDimension, NewDimension, window)
                                window.DimensionChangeLogic(PocketDimension, NewDimension)
                                AfterWindowDimensionChangeLogic(PocketDimension, NewDimension, window)
                            End If
                        End If
                    End If
                End If
            Case "Frame Width"
                Dim frameWidth As Single
                Dim leftPocket As Single
                Dim rightPocket As Single

                ' For a non-custom width, the pocket widths are refilled from the corner widths
                ' and Finish Opening from the total panel widths. For a custom width, work happens
                ' only when the user entered the value, and the path depends on whether the pocket
                ' is custom.
                Dim CustomFrameWidthFlag As Boolean = CSIsCustomWidth(window)
                Select Case CustomFrameWidthFlag
                    Case False
                        Dim dim1 As Dimension = window.Dimensions("Left Pocket Width")
                        If dim1 IsNot Nothing Then
                            dim1.Value = CSGetLeftCornerWidth(window, True)
                        End If

                        Dim dim2 As Dimension = window.Dimensions("Right Pocket Width")
                        If dim2 IsNot Nothing Then
                            dim2.Value = CSGetRightCornerWidth(window, True)
                        End If

                        Dim dim3 As Dimension = window.Dimensions("Finish Opening")
                        If dim3 IsNot Nothing Then
                            dim3.Value = CSGetTotalPanelWidths(window)
                        End If
                    Case True
                        If CSIsUserEnteredDimension(window) Then
                            Select Case CSIsCustomPocket(window)
                                Case True
                                    ' Finish Opening is reset from the frame width first, because
                                    ' the width dimensions computed next are derived from it.
                                    CSResetFinishOpeningFromFrameWidth(window)
                                    CSCalcWidthDimensionsFromFinishOpening(NewDimension, OldDimension, window)
                                Case False
                                    CSCalcStandardWidthDimensionFromFrameWidth(NewDimension, OldDimension, window)
                            End Select
                        End If
                End Select

            Case "Frame Height"
                ' Slab height is the frame height minus the head and sill panel offsets. For
                ' example, 96 - (1.5 + 2.0) = 92.5, which is written to "Slab Height".
                Dim frameHeight As Single = window.Height
                Dim panelOffset As Single = CSGetFrameHeadPanelOffset(window)
                panelOffset += CSGetFrameSillPanelOffset(window)
                Dim slabDimension As Single = frameHeight - panelOffset
                CSSetSlabDimension(window, "Slab Height", slabDimension, False)
            Case "Custom Pocket Width"
                ' "No" clears the sticky flag on Pocket Width and recomputes the pocket and frame
                ' widths, while "Yes" only sets the flag. A missing answer or any other answer
                ' does nothing.
                If Not NewDimension.CurrentAnswer Is Nothing Then
                    Select Case NewDimension.CurrentAnswer.BackendName
                        Case "No" 'Standard
                            CSSetStickyDimensionProperty(window, "Pocket Width", False)
                            CSResetPocketWidthsAndFrameWidth(window)
                        Case "Yes" 'Custom
                            CSSetStickyDimensionProperty(window, "Pocket Width", True)
                    End Select
                End If
            Case "Left Pocket Width"
                ' Changing either pocket side re-syncs the panel widths against the frame width.
                SynPanelWidthToFrameWidth(window)
            Case "Right Pocket Width"
                SynPanelWidthToFrameWidth(window)
            Case "Finish Opening"
                ' These run in a fixed order: the width dimensions are derived from Finish
                ' Opening, standard pockets are recomputed from the panel widths, and the frame
                ' width is rebuilt last. The frame width needs the pocket values just produced, so
                ' it must come after them.
                If CSIsUserEnteredDimension(window) Then
                    CSCalcWidthDimensionsFromFinishOpening(NewDimension, OldDimension, window)
                    Select Case CSIsCustomPocket(window)
                        Case False
                            CSResetPocketWidthsFromPanelWidths(window)
                    End Select
                    CSResetFrameWidthFromPocketAndFinishOpening(window)
                End If
        End Select

    End Sub

    Private Sub CSSlabDimensionChangeLogic(ByVal NewDimension As Dimension, ByVal OldDimension As Dimension, ByVal window As AWindow)
        ' The changed slab dimension is marked sticky under its backend name only when the new and
        ' old dimensions are different objects.
        If NewDimension IsNot OldDimension Then
            CSSetStickyDimensionProperty(window, NewDimension.BackendName, True)
        End If
        Select Case NewDimension.BackendName
            ' A non-Custom Slab Width answer clears the Pocket Width sticky flag on the window
            ' passed in; a Custom answer or no answer leaves it as it is.
            Case "Slab Width"
                If Not NewDimension.CurrentAnswer Is Nothing Then
                    Select Case NewDimension.CurrentAnswer.BackendName
                        Case "Custom"
                            'Do Nothing
                        Case Else
                            CSSetStickyDimensionProperty(window, "Pocket Width", False)
                    End Select
                End If
            Case "Slab Height"
                ' Slab Height updates outward from the panel, to frame height and then glass
                ' height. Glass Height below goes from glass to panel and then to frame, so each
                ' change spreads from the value that was edited.
                SyncPanelHeightToFrameHeight(window)
                SyncPanelHeightToGlassHeight(window)
            Case "Glass Width"
                ' Panel width is synced from the glass width first. Finish Opening, pocket widths
                ' and frame width are then recomputed on ParentWindow, where those frame-level
                ' dimensions are looked up.
                SyncGlassWidthToPanelWidth(window)
                If CSIsUserEnteredDimension(window) Then
                    SyncFinsihOpeningToGlassWidths(window.ParentWindow, window)
                    ' Pockets and frame width are reset only for standard pockets, and only when
                    ' at least one pocket exists.
                    If CSIsCustomPocket(window) = False AndAlso CSPocketCount(window) > 0 Then
                        CSResetPocketWidthsFromPanelWidths(window.ParentWindow)
                        CSResetFrameWidthFromPocketAndFinishOpening(window.ParentWindow)
                    End If
                End If
            Case "Glass Height"
                SyncGlassHeightToPanelHeight(window)
                SyncPanelHeightToFrameHeight(window)
        End Select
    End Sub

    Private Sub CSSetDimensionLockStateByMeasurementType(ByVal window As AWindow, ByVal eMeasurementType As MeasurementTypes, ByVal Locked As Boolean, Optional ByVal ExceptionList As List(Of String) = Nothing)
        If Not window Is Nothing Then
            If Not window.Dimensions Is Nothing Then
                Dim [dim] As Dimension
                For Each [dim] In window.Dimensions
                    If [dim].MeasurementKind = eMeasurementType Then
                        If Not ExceptionList Is Nothing AndAlso Not ExceptionList.Contains([dim].BackendName) Then
                        End If
                    End If
                Next
            End If
            ' Recurses into every sub-unit with the same arguments, so one call from
            ' CSDoorDimensionLockState reaches nested units at any depth.
            If Not window.SubUnits Is Nothing Then
                If window.SubUnits.Count > 0 Then
                    Dim pnl As AWindow
                    For Each pnl In window.SubUnits
                        CSSetDimensionLockStateByMeasurementType(pnl, eMeasurementType, Locked, ExceptionList)
                    Next
                End If
            End If
        End If
    End Sub

#End Region ' Dimension Filtering

End Class
