' Works out window dimension values for the configuration: it decides whether two horizontal mulls
' may merge, copies matched glass values onto the sub units of fixed-glass windows, and fills the
' "Overall Dimensions" questions of a wrapping. SetWrappingOverallDimensionValues is the entry
' point for the wrapping. It picks the wrapping to compute on, runs the frame/rough opening/unit
' pass and the screen rough opening pass, then the increased rough opening pass on the source
' wrapping, and finally snaps overall widths and heights to a fine grid. The frame pass picks one
' of three ways to measure the windows. It can then redo the figures from the bounding box, and it
' ends by filling the per-side questions.
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.PKLibrary.SharedLibrary
Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic
    ''' <summary>
    ''' Adds a veto on top of the base rule. For each pairing of a top window of the left mull with
    ''' a top window of the right mull, it looks for a mull that the left window lists among its
    ''' RightMulls and the right window lists among its LeftMulls. If such a shared mull has a
    ''' selected option whose BackendName contains "Corner", the merge is refused. The bottom
    ''' windows are checked the same way afterwards.
    ''' </summary>
    Protected Overrides Function ShouldMergeHMulls(ByVal LeftMull As ParadigmPlus.Mull, ByVal RightMull As ParadigmPlus.Mull, ByVal Params As ParadigmPlus.AfterRegenerateMullsParameters) As Boolean
        ' The base result gates everything that follows, so a base refusal is never turned into a
        ' merge here. The loops can only change True to False.
        Dim bAllowMerge As Boolean = MyBase.ShouldMergeHMulls(LeftMull, RightMull, Params)

        If bAllowMerge Then
            For Each Win As AWindow In LeftMull.TopWindows
                For Each RightWin As AWindow In RightMull.TopWindows
                    For Each mllmmm As Mull In Win.RightMulls
                        For Each m As Mull In RightWin.LeftMulls
                            ' "Is" compares references, so a mull counts as shared only when both
                            ' windows hold the very same Mull object.
                            If m Is mllmmm Then
                                ' A mull with no selected option never vetoes. The String.Contains
                                ' match is ordinal and case-sensitive, so only the exact casing
                                ' "Corner" triggers it.
                                If mllmmm.SelectedMullOption IsNot Nothing AndAlso mllmmm.SelectedMullOption.BackendName.Contains("Corner") Then
                                    Return False
                                End If
                            End If
                        Next
                    Next
                Next
            Next

            ' This repeats the same search for windows below the two mulls. A corner mull found on
            ' either the top pairs or the bottom pairs is enough to refuse.
            For Each Win As AWindow In LeftMull.BottomWindows
                For Each RightWin As AWindow In RightMull.BottomWindows
                    For Each mllmmm As Mull In Win.RightMulls
                        For Each m As Mull In RightWin.LeftMulls
                            If m Is mllmmm Then
                                If mllmmm.SelectedMullOption IsNot Nothing AndAlso mllmmm.SelectedMullOption.BackendName.Contains("Corner") Then
                                    Return False
                                End If
                            End If
                        Next
                    Next
                Next

            Next
        End If

        ' This is reached only when no shared corner mull was found, so the base decision stands
        ' unchanged.
        Return bAllowMerge
    End Function
    ''' <summary>
    ''' The base logic runs first. For Window_Fixed_Glass products it then overwrites a sub unit
    ''' from its matched glass, but only when the sub unit has a parent window that is not a
    ''' CornerMainUnit. Sub units with no parent window, or under a corner main unit, keep the base
    ''' values, and other product types are left alone.
    ''' </summary>
    Public Overrides Sub StandardGlassSubUnitDimensionLogic(ByVal SourceWindowset As ParadigmPlus.AWindowset, ByVal SourceWindow As ParadigmPlus.AWindow, ByVal SourceSubUnit As ParadigmPlus.AWindow, Optional ByVal SourceParentSubUnit As ParadigmPlus.AWindow = Nothing)
        MyBase.StandardGlassSubUnitDimensionLogic(SourceWindowset, SourceWindow, SourceSubUnit, SourceParentSubUnit)

        Select Case SourceWindow.ProductType
            Case ProductTypes.Window_Fixed_Glass

                'start-c032605 backward compatibility
                If SourceSubUnit.ParentWindow IsNot Nothing AndAlso SourceSubUnit.ParentWindow.SubUnitType <> SubUnitTypes.CornerMainUnit Then
                    Dim TrueGlass As Glass = Nothing
                    ' A Nothing result means no positional match was found, and the sub unit is
                    ' then not updated.
                    TrueGlass = FindGlassForSubUnit(SourceSubUnit, SourceWindow)
                    If TrueGlass IsNot Nothing Then
                        SharedLibrary.UpdateSubUnitFromGlass(SourceSubUnit, TrueGlass)
                    End If
                End If
                'end-c032605

        End Select

    End Sub
    ''' <summary>
    ''' Matches the sub unit to a glass entry by position. The index advances once for each
    ''' FIFTY-type sub unit, in the order GetByType yields them. The first FIFTY sub unit whose
    ''' SubUnits list contains the source decides the result. Example: with glass entries g0 and g1,
    ''' a source listed under the second FIFTY sub unit gives index 1 and returns g1.
    ''' </summary>
    Private Function FindGlassForSubUnit(ByVal sourceSubUnit As AWindow, ByVal sourcewindow As AWindow) As Glass
        If sourcewindow IsNot Nothing AndAlso sourceSubUnit IsNot Nothing Then
            ' The positional lookup is attempted only when the glass count equals the window's
            ' SubUnits count. On any mismatch, or when either argument is Nothing, the result is
            ' Nothing.
            If sourcewindow.glass.Count = sourcewindow.SubUnits.Count Then
                Dim index As Integer = 0
                For Each sub50 As AWindow In sourcewindow.SubUnits.GetByType(SubUnitTypes.FIFTY)
                    If sub50.SubUnits.Contains(sourceSubUnit) Then
                        Return sourcewindow.glass(index)
                    End If
                    index += 1
                Next

            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' When bIncludeAttachedFieldMulls is set and the sub mull group of the first window has a
    ''' field mull, the frame and screen passes run on a temporary wrapping that spans every window
    ''' of that group. Only the "Overall Dimensions" values are then copied back to SourceWrap.
    ''' Otherwise both passes run on SourceWrap directly. The increased rough opening pass and the
    ''' final rounding always run on SourceWrap.
    ''' </summary>
    Public Sub SetWrappingOverallDimensionValues(ByVal SourceWrap As ParadigmPlus.VSAWrapping, ByVal bIncludeAttachedFieldMulls As Boolean)
        Dim mullWrappingSet As Boolean = False

        Dim sourceSMG As MullHelpers.SubMullGroup = Nothing

        ' The sub mull group is taken from the first window only. With no windows, sourceSMG stays
        ' Nothing and the field mull flag stays False, so the plain path is used.
        If SourceWrap.Windows.Count > 0 Then
            sourceSMG = MullHelpers.GetSMGFromWindow(SourceWrap.Windows(0))
            If sourceSMG IsNot Nothing Then
                ' One field mull anywhere in the group is enough to set the flag, and the scan
                ' stops there.
                For Each m As Mull In sourceSMG.Mulls
                    If m.MullType = MullTypes.FieldMull Then
                        mullWrappingSet = True
                        Exit For
                    End If
                Next
            End If
        End If

        If bIncludeAttachedFieldMulls AndAlso mullWrappingSet Then
            If sourceSMG IsNot Nothing Then
                'there are attached mulls
                'create a new vsawrapping so we can leave the original unaltered

                Dim tempWrap As AVSAWrapping = DataAccess.GetMullWindowGroupClass(1)
                tempWrap.Windows.AddRange(sourceSMG.WIDs)
                Dim lstWindowsets As New List(Of Windowset)

                ' Parent windowsets are collected without duplicates, compared by reference, in
                ' the order their windows first appear. Each windowset is therefore added to the
                ' temporary wrapping once.
                For Each w As AWindow In sourceSMG.WIDs
                    Dim add As Boolean = True
                    For Each ST As AWindowset In lstWindowsets
                        If ST Is w.ParentWindowset Then
                            add = False
                            Exit For
                        End If
                    Next
                    If add Then
                        lstWindowsets.Add(w.ParentWindowset)
                    End If
                Next

                tempWrap.WindowSets.AddRange(lstWindowsets)
                tempWrap.QuestionGroups = New QuestionGroupList
                ' The temporary wrapping gets its own QuestionGroupList, filled from the clone of
                ' the source groups. The passes below write into that list rather than into
                ' SourceWrap.QuestionGroups.
                tempWrap.QuestionGroups.AddRange(SourceWrap.QuestionGroups.Clone)
                SetWrappingOverallDimensionValues_FrameUnitRoughOpening(tempWrap)
                SetWrappingOverallDimensionValues_ScreenRO(tempWrap)

                ' Only questions in the "Overall Dimensions" group are copied back, matched by
                ' BackendName. A temporary question with no source counterpart is skipped, and
                ' nothing is copied when either group is missing.
                Dim tempOverallDims As QuestionGroup = tempWrap.QuestionGroups("Overall Dimensions")
                Dim sourceOverallDims As QuestionGroup = SourceWrap.QuestionGroups("Overall Dimensions")
                If tempOverallDims IsNot Nothing AndAlso sourceOverallDims IsNot Nothing Then
                    For Each q As Question In tempOverallDims.Questions
                        Dim qSource As Question = sourceOverallDims.Questions(q.BackendName)
                        If qSource IsNot Nothing Then
                            qSource.CurrentFloatValue = q.CurrentFloatValue
                        End If
                    Next
                End If
                ' The temporary wrapping is removed from the ParentWrapping collection of each
                ' windowset it was built from, so those windowsets no longer list it after the
                ' copy-back.
                For Each ws As AWindowset In tempWrap.WindowSets
                    ws.ParentWrapping.Remove(tempWrap)
                Next
            Else
                SetWrappingOverallDimensionValues_FrameUnitRoughOpening(SourceWrap)
                SetWrappingOverallDimensionValues_ScreenRO(SourceWrap)
            End If
        Else
            SetWrappingOverallDimensionValues_FrameUnitRoughOpening(SourceWrap)
            SetWrappingOverallDimensionValues_ScreenRO(SourceWrap)
        End If
        ' This runs on SourceWrap on every path, after the frame and screen values are in place.
        SetWrappingOverallDimensionValues_IncreasedRO(SourceWrap)
        Dim qg As QuestionGroup = SourceWrap.QuestionGroups("Overall Dimensions")
        If qg IsNot Nothing Then
            For Each q As Question In qg.Questions
                If q.QuestionType = QuestionTypes.Textbox Then
                    If q.BackendName.Contains("Overall") Then
                        If q.BackendName.Contains("Width") OrElse q.BackendName.Contains("Height") Then
                            ' This only touches Textbox questions whose BackendName contains
                            ' "Overall" plus either "Width" or "Height". A value that is already a
                            ' multiple of 0.0000125 is left as it is. Any other value is rounded
                            ' to the nearest multiple of 0.000025. In exact arithmetic, a value
                            ' 0.00001 past a multiple of 0.000025 is not a multiple of 0.0000125,
                            ' so it snaps back to that multiple of 0.000025.
                            If q.CurrentFloatValue = SharedLibrary.MathHelpers.Round(q.CurrentFloatValue, 0.0000125, GeneralMath.RoundDirection.Nearest) Then
                                Continue For
                            End If
                            q.CurrentFloatValue = SharedLibrary.MathHelpers.Round(q.CurrentFloatValue, 0.000025, GeneralMath.RoundDirection.Nearest)
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills the frame, rough opening and unit dimension width and height questions, and locks each
    ''' question it sets. If the first window is FrameOnly or FrameWithScreen, it reads the stored
    ''' windowset dimensions. If no window is stacked, it measures a parametric shape built from the
    ''' windows. Otherwise it uses the bounding box of the windows. A shape failure or a
    ''' non-positive frame size then redoes the bounding-box figures, and the per-side questions are
    ''' filled last.
    ''' </summary>
    Private Sub SetWrappingOverallDimensionValues_FrameUnitRoughOpening(ByVal SourceWrap As ParadigmPlus.VSAWrapping)
        Dim bErrorGeneratingShape As Boolean = False
        Dim overallFrameWidth As Single
        Dim overallFrameHeight As Single
        Dim overallOuterWidth As Single
        Dim overallOuterHeight As Single
        Dim overallOuterRight As Single
        Dim overallOuterBottom As Single
        Dim needStandardCalcs As Boolean = False

        Dim minLeft As Single
        Dim minRight As Single
        Dim minTop As Single
        Dim minBottom As Single

        ' The flag is set when a window's bottom mull has a bottom window that is also in this
        ' wrapping, or when the first grid position of a window is in a row above 0. The Exit For
        ' inside the bottom-window loop leaves only that inner loop, so the grid check still runs
        ' for that window. The grid Exit For ends the whole scan.
        Dim topOrBottomMull As Boolean = False
        For Each sourceWindow As Window In SourceWrap.Windows
            If sourceWindow.BottomMull IsNot Nothing Then
                For Each bw As AWindow In sourceWindow.BottomMull.BottomWindows
                    If SourceWrap.Windows.Contains(bw) Then
                        topOrBottomMull = True
                        Exit For
                    End If
                Next
            End If
            If sourceWindow.GridPositions IsNot Nothing AndAlso sourceWindow.GridPositions.Count > 0 Then
                If sourceWindow.GridPositions(0).Row > 0 Then
                    topOrBottomMull = True
                    Exit For
                End If
            End If
        Next

        'if only one window selected, use width & height
        If SourceWrap.Windows.Count > 0 AndAlso (SourceWrap.Windows(0).ProductConfiguration = ProductConfigurations.FrameOnly Or SourceWrap.Windows(0).ProductConfiguration = ProductConfigurations.FrameWithScreen) Then

            'story 10569
            Dim wWidth As Single = 0.0
            Dim wHeight As Single = 0.0
            Dim [dim] As Dimension = Nothing
            ' The frame size comes from the stored dimensions of the first windowset. A missing
            ' dimension leaves its value at 0, which the check further down turns into the
            ' bounding-box recalculation.
            [dim] = SourceWrap.WindowSets(0).Dimensions("Overall Frame Width")
            If [dim] IsNot Nothing Then
                wWidth = [dim].Value
            End If
            Dim q As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Frame Width")
            If q IsNot Nothing Then
                q.Locked = True
                q.CurrentFloatValue = wWidth
            End If
            [dim] = SourceWrap.WindowSets(0).Dimensions("Overall Frame Height")
            If [dim] IsNot Nothing Then
                wHeight = [dim].Value
            End If
            Dim qHeight As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Frame Height")
            If qHeight IsNot Nothing Then
                qHeight.Locked = True
                qHeight.CurrentFloatValue = wHeight
            End If

            Dim frameSettings As OffsetSettings

            frameSettings = GetOverallConfigurationOffsetSettings(SourceWrap, TipToTipTypes.RoughOpening)



            Dim qr As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Rough Opening Width")
            If qr IsNot Nothing Then
                qr.Locked = True
                ' The rough opening is the frame plus the side offsets. Example: a 36 wide frame
                ' with 0.5 offsets on the left and right gives 37.
                qr.CurrentFloatValue = wWidth + frameSettings.LeftSideOffset + frameSettings.RightSideOffset
            End If
            Dim qhr As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Rough Opening Height")
            If qhr IsNot Nothing Then
                qhr.Locked = True
                qhr.CurrentFloatValue = wHeight + frameSettings.BottomOffset + frameSettings.TopOffset
            End If

            Dim unitSettings As OffsetSettings

            ' The unit dimension follows the same pattern, using the UnitDimension offsets instead
            ' of the RoughOpening ones.
            unitSettings = GetOverallConfigurationOffsetSettings(SourceWrap, TipToTipTypes.UnitDimension)

            Dim qu As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Unit Dimension Width")
            If qu IsNot Nothing Then
                qu.Locked = True
                qu.CurrentFloatValue = wWidth + unitSettings.LeftSideOffset + unitSettings.RightSideOffset
            End If
            qu = SourceWrap.QuestionGroups.FindQuestion("Overall Unit Dimension Height")
            If qu IsNot Nothing Then
                qu.Locked = True
                qu.CurrentFloatValue = wHeight + unitSettings.BottomOffset + unitSettings.TopOffset
            End If

        ElseIf Not topOrBottomMull Then
            Dim windowset As Windowset = Nothing
            If SourceWrap.WindowSets.Count > 0 Then
                windowset = SourceWrap.WindowSets(0)
            End If
            If windowset IsNot Nothing Then
                Dim frameSettings As OffsetSettings
                frameSettings = GetOverallConfigurationOffsetSettings(SourceWrap, TipToTipTypes.RoughOpening)

                ' The inverted settings are used both to grow the shape and in the subtractions
                ' that override the rough opening width and height further down.
                frameSettings = frameSettings.GenerateInverseOffsetSettings()

                ' GENERATE SHAPE OF WINDOWS AND SUBTRACT UNITS
                Dim FrameShape As New GeneralShapeParametric
                Dim bIsSingleWindow As Boolean = False
                '   check if shapeparent is single window
                If windowset.Windows.Count = 1 AndAlso (windowset.Windows(0).WindowType = WindowTypes.Arch_Window_Fixed_Frame Or windowset.Windows(0).WindowType = WindowTypes.Window_FrameOnly) Then
                    bIsSingleWindow = True
                End If
                ' A failure while building the shape is swallowed and only sets the flag. The
                ' flag then sends the calculation to the bounding-box fallback below.
                Try
                    ' The shape is built from the wrapping's windows, copied into a plain list for
                    ' GenerateFromWindowlist.
                    Dim WinlistSource As New List(Of AWindow)
                    For Each w As AWindow In SourceWrap.Windows
                        WinlistSource.Add(w)
                    Next
                    FrameShape.GenerateFromWindowlist(WinlistSource)
                    FrameShape.GenerateOffsetShape(frameSettings)
                Catch ex As Exception
                    bErrorGeneratingShape = True
                End Try

                ' These calls also run after a caught failure. A shape left as Shape_None is then
                ' flagged just below.
                FrameShape.SortComponentsClockwise()
                FrameShape.RecalcuatePropertiesFromComponents()

                If FrameShape.Shape = ExtendedShapes.Shape_None Then
                    bErrorGeneratingShape = True
                End If


                '   calculate min values for dimensions
                If Not bErrorGeneratingShape Then

                    ' frame width
                    'modification for TFS 11679
                    Dim qFrameWidth As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Frame Width")
                    If qFrameWidth IsNot Nothing Then
                        qFrameWidth.Locked = True
                        If bIsSingleWindow Then
                            qFrameWidth.CurrentFloatValue = windowset.Windows(0).Width
                        Else
                            qFrameWidth.CurrentFloatValue = FrameShape.Width
                        End If
                        ' This value is kept for the width comparisons below. It stays 0 if the
                        ' question is absent.
                        overallFrameWidth = qFrameWidth.CurrentFloatValue
                    End If
                    'end modification

                    ' frame height
                    'modification for TFS 11679
                    Dim qFrameHeight As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Frame Height")
                    If qFrameHeight IsNot Nothing Then
                        qFrameHeight.Locked = True
                        If bIsSingleWindow Then
                            qFrameHeight.CurrentFloatValue = windowset.Windows(0).Height
                        Else
                            qFrameHeight.CurrentFloatValue = FrameShape.Height
                        End If
                        overallFrameHeight = qFrameHeight.CurrentFloatValue
                    End If
                    'end modification


                    'overallConfig Dimensions


                    If Not bIsSingleWindow Then
                        'get outer shape (cop or overallunie)
                        FrameShape = FrameShape.GenerateOffsetShape(frameSettings)
                    End If

                    Dim qROWidth As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Rough Opening Width")
                    If qROWidth IsNot Nothing Then
                        qROWidth.Locked = True
                        qROWidth.CurrentFloatValue = FrameShape.Width
                        ' The shape width is the default value. It is replaced by frame width
                        ' minus the inverted left and right offsets when the frame is at least as
                        ' wide as the shape, or for a single window. Example: a frame of 48 with
                        ' offsets of 0.5 each gives 48 - 0.5 - 0.5 = 47.
                        If overallFrameWidth >= FrameShape.Width Or bIsSingleWindow Then
                            qROWidth.CurrentFloatValue = overallFrameWidth - frameSettings.LeftSideOffset - frameSettings.RightSideOffset
                        End If
                    End If
                    Dim qROHeight As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Rough Opening Height")
                    If qROHeight IsNot Nothing Then
                        qROHeight.Locked = True
                        qROHeight.CurrentFloatValue = FrameShape.Height
                        ' Height uses a different test from width: the override applies when the
                        ' frame height exceeds the shape height, equals it, or the window is
                        ' single. It also needs the frame height question to exist.
                        If qFrameHeight IsNot Nothing AndAlso (qFrameHeight.CurrentFloatValue > qROHeight.CurrentFloatValue Or qROHeight.CurrentFloatValue = overallFrameHeight Or bIsSingleWindow) Then
                            qROHeight.CurrentFloatValue = qFrameHeight.CurrentFloatValue - (frameSettings.TopOffset + frameSettings.BottomOffset)
                        End If
                    End If

                    'unit 24057: changed as= WCFShape to = PK.AdvancedParamatic.GeneralShapeParametric.  Resulted in some changes to the property - function calls
                    FrameShape = GetWrappingADP(SourceWrap)
                    FrameShape.SortComponentsClockwise()


                    Dim unitSettings As OffsetSettings
                    unitSettings = GetOverallConfigurationOffsetSettings(SourceWrap, TipToTipTypes.UnitDimension)
                    ' The unit offsets are inverted the same way as the rough opening offsets.
                    unitSettings = unitSettings.GenerateInverseOffsetSettings

                    If Not bIsSingleWindow Then
                        'get outer shape (cop or overallunie)
                        FrameShape = FrameShape.GenerateOffsetShape(unitSettings)
                    End If
                    Dim qOUWidth As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Unit Dimension Width")
                    If qOUWidth IsNot Nothing Then
                        qOUWidth.Locked = True
                        qOUWidth.CurrentFloatValue = FrameShape.Width
                        ' The override here uses SinglesAreEqual instead of the >= used for the
                        ' rough opening, so only a frame width that matches the shape width
                        ' triggers it, apart from the single-window case.
                        If CommonConstants.SinglesAreEqual(overallFrameWidth, CSng(FrameShape.Width)) Or bIsSingleWindow Then
                            qOUWidth.CurrentFloatValue = overallFrameWidth - unitSettings.LeftSideOffset - unitSettings.RightSideOffset
                        End If
                    End If
                    qOUWidth = SourceWrap.QuestionGroups.FindQuestion("Overall Unit Dimension Height")
                    If qOUWidth IsNot Nothing Then
                        qOUWidth.Locked = True
                        qOUWidth.CurrentFloatValue = FrameShape.Height
                        ' The variable named qOUWidth now holds the unit dimension height
                        ' question.
                        If CommonConstants.SinglesAreEqual(overallFrameHeight, CSng(FrameShape.Height)) Or bIsSingleWindow Then
                            qOUWidth.CurrentFloatValue = overallFrameHeight - unitSettings.TopOffset - unitSettings.BottomOffset
                        End If
                    End If

                End If ' If Not bErrorGeneratingShape Then
            End If

        Else
            'one or more windows on top or bottom or have multiple rows
            '    get min and max values
            GetWindowlistBounds(New WindowList(SourceWrap.Windows), minLeft, minTop, minRight, minBottom)

            ' frame width
            Dim qFrameWidth As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Frame Width")
            If qFrameWidth IsNot Nothing Then
                qFrameWidth.Locked = True
                qFrameWidth.CurrentFloatValue = minRight - minLeft
            End If

            ' frame height
            Dim qFrameHeight As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Frame Height")
            If qFrameHeight IsNot Nothing Then
                qFrameHeight.Locked = True
                qFrameHeight.CurrentFloatValue = minBottom - minTop
            End If

            '   configuration layout dimensions
            Dim frameSettings As OffsetSettings
            frameSettings = GetOverallConfigurationOffsetSettings(SourceWrap, TipToTipTypes.RoughOpening)


            'overall rough opening width
            Dim qROWidth As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Rough Opening Width")
            If qROWidth IsNot Nothing Then
                qROWidth.Locked = True
                ' Unlike the single-row branch, the offsets here are not inverted and are added to
                ' the box. Example: a box from 10 to 46 is 36 wide, and with offsets of 1 on each
                ' side the rough opening is 38.
                qROWidth.CurrentFloatValue = minRight - minLeft + frameSettings.LeftSideOffset + frameSettings.RightSideOffset
            End If

            'overall rough opening height
            Dim qROHeight As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Rough Opening Height")
            If qROHeight IsNot Nothing Then
                qROHeight.Locked = True
                qROHeight.CurrentFloatValue = minBottom - minTop + frameSettings.BottomOffset + frameSettings.TopOffset
            End If

            Dim unitSettings As OffsetSettings
            ' The unit dimensions add the UnitDimension offsets to the same box.
            unitSettings = GetOverallConfigurationOffsetSettings(SourceWrap, TipToTipTypes.UnitDimension)
            'overall unit width
            Dim qw As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Unit Dimension Width")
            If qw IsNot Nothing Then
                qw.Locked = True
                qw.CurrentFloatValue = minRight - minLeft + unitSettings.LeftSideOffset + unitSettings.RightSideOffset
            End If

            'overall unit height
            qw = SourceWrap.QuestionGroups.FindQuestion("Overall Unit Dimension Height")
            If qw IsNot Nothing Then
                qw.Locked = True
                qw.CurrentFloatValue = minBottom - minTop + unitSettings.BottomOffset + unitSettings.TopOffset
            End If

        End If
        ' This is the fallback when either frame dimension came out zero or less, or the frame
        ' shape could not be generated. It recomputes everything from the bounding box, as in the stacked branch.
        If bErrorGeneratingShape Then
            needStandardCalcs = True
        End If
        Dim qFrameMinWidth As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Frame Width")
        ' A frame width of zero or less from any branch, including a missing stored dimension in
        ' the first branch, forces the recalculation. A missing question never forces it.
        If qFrameMinWidth IsNot Nothing AndAlso qFrameMinWidth.CurrentFloatValue <= 0.0 Then
            needStandardCalcs = True
        End If
        Dim qFrameMinHeight As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Frame Height")
        If qFrameMinHeight IsNot Nothing AndAlso qFrameMinHeight.CurrentFloatValue <= 0.0 Then
            needStandardCalcs = True
        End If


        If needStandardCalcs Then
            '    get min and max values
            GetWindowlistBounds(New WindowList(SourceWrap.Windows), overallOuterWidth, overallOuterHeight, overallOuterRight, overallOuterBottom)

            ' frame width
            Dim qFrameWidth As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Frame Width")
            If qFrameWidth IsNot Nothing Then
                qFrameWidth.Locked = True
                qFrameWidth.CurrentFloatValue = overallOuterRight - overallOuterWidth
            End If

            ' frame height
            Dim qFrameHeight As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Frame Height")
            If qFrameHeight IsNot Nothing Then
                qFrameHeight.Locked = True
                qFrameHeight.CurrentFloatValue = overallOuterBottom - overallOuterHeight
            End If

            '   configuration layout dimensions
            Dim frameSettings As OffsetSettings
            frameSettings = GetOverallConfigurationOffsetSettings(SourceWrap, TipToTipTypes.RoughOpening)


            'overall rough opening width
            Dim qROWidth As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Rough Opening Width")
            If qROWidth IsNot Nothing Then
                qROWidth.Locked = True
                qROWidth.CurrentFloatValue = overallOuterRight - overallOuterWidth + frameSettings.LeftSideOffset + frameSettings.RightSideOffset
            End If

            'overall rough opening height
            Dim qROHeight As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Rough Opening Height")
            If qROHeight IsNot Nothing Then
                qROHeight.Locked = True
                qROHeight.CurrentFloatValue = overallOuterBottom - overallOuterHeight + frameSettings.BottomOffset + frameSettings.TopOffset
            End If

            Dim unitSettings As OffsetSettings
            unitSettings = GetOverallConfigurationOffsetSettings(SourceWrap, TipToTipTypes.UnitDimension)
            'overall unit width
            Dim qw As Question = SourceWrap.QuestionGroups.FindQuestion("Overall Unit Dimension Width")
            If qw IsNot Nothing Then
                qw.Locked = True
                qw.CurrentFloatValue = overallOuterRight - overallOuterWidth + unitSettings.LeftSideOffset + unitSettings.RightSideOffset
            End If

            'overall unit height
            qw = SourceWrap.QuestionGroups.FindQuestion("Overall Unit Dimension Height")
            If qw IsNot Nothing Then
                qw.Locked = True
                qw.CurrentFloatValue = overallOuterBottom - overallOuterHeight + unitSettings.BottomOffset + unitSettings.TopOffset
            End If
        End If

        ' The per-side questions are filled on every path, after all overall values are final.
        SetWrappingOverallDimensionValuesPerSide(SourceWrap)
    End Sub
    ''' <summary>
    ''' The number of sides comes from counting "Side …" questions whose BackendName ends in "
    ''' Overall Frame Width", not from the number of per-side window lists. Side i gets list i-1.
    ''' Sides beyond the available lists get an empty WindowList. Example: 3 side questions and 2
    ''' lists give side 3 an empty list.
    ''' </summary>
    Private Sub SetWrappingOverallDimensionValuesPerSide(ByVal SourceWrap As ParadigmPlus.AVSAWrapping)
        'Per TFS 69276.  Windows like the Polygonal just have multiple sides, but we need to treat it like a Corner.
        If SourceWrap.Windows.Count > 0 Then
            Dim listpersideLists As List(Of WindowList) = Nothing
            Dim listPerSide As WindowList = Nothing

            Dim cLatest As MullHelpers.SubMullGroup = Nothing
            ' As in SetWrappingOverallDimensionValues, the sub mull group is taken from the first
            ' window only.
            cLatest = MullHelpers.GetSMGFromWindow(SourceWrap.Windows(0))
            listpersideLists = CSSharedFunctions.Corner_GetWindowListsPerSideFromSMG(cLatest)
            If listpersideLists IsNot Nothing AndAlso listpersideLists.Count > 0 Then
                'if we have side window lists, then get the windowlist for each side and pass it in to the setwrapping function
                Dim qg420 As QuestionGroup = Nothing
                Dim qList As Question = Nothing
                Dim sidecount As Integer = 0
                qg420 = SourceWrap.QuestionGroups("Overall Dimensions")
                ' Without the "Overall Dimensions" group, sidecount stays 0 and no per-side call
                ' is made.
                If qg420 IsNot Nothing Then
                    For Each qa As Question In qg420.Questions
                        If qa.BackendName.StartsWith("Side ") Then
                            If qa.BackendName.EndsWith(" Overall Frame Width") Then
                                sidecount += 1
                            End If
                        End If
                    Next
                End If
                For i As Integer = 1 To sidecount
                    listPerSide = New WindowList
                    If listpersideLists.Count >= i Then
                        listPerSide = listpersideLists(i - 1)
                    End If
                    ' The side number passed on is 1-based, matching the loop counter.
                    Corner_SetWrappingOverallDimensionValuesPerSide(SourceWrap, listPerSide, i)
                Next
            End If
        End If
    End Sub
End Class
