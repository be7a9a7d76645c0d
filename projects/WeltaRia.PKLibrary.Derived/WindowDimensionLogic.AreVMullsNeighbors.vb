' Extends the shared dimension logic with window-specific rules for mull adjacency, mull peaks on
' shaped windowsets, which dimensions and answers are visible or locked, radius and short-side
' values for arched shapes, and tip-to-tip offsets. Most overrides call the base implementation
' first and then adjust the dimensions, answers or mulls it left behind, so the order "base, then
' local filtering" matters throughout. The shape-fill overrides work the other way round: they set
' short side or radius values first and then let the base fill run on them. Dimensions are looked
' up by display name and skipped when absent, so a missing dimension simply turns a step off.
Imports TormeVex
Imports ZALDETIA.DataLayer
Imports ZALDETIA.DataLayer.SQL
Imports ZALDETIA.Language
Imports WeltaRia
Imports WeltaRia.PKLibrary.SharedLibrary.Drawing
Imports WeltaRia.PKLibrary.SharedLibrary.General
Imports WeltaRia.PKLibrary.SharedLibrary.QnAHelpers
Imports WeltaRia.PKLibrary.SharedLibrary.String
Imports WeltaRia.PKLibrary.SharedLibrary.SharedFunctions
Imports VB = Microsoft.VisualBasic

Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic

    Public sFaceToWidth As Single = 0.4375


    Protected Overrides Function AreVMullsNeighbors(ByVal LowerMull As WeltaRia.Mull, ByVal UpperMull As WeltaRia.Mull, ByVal WG As WeltaRia.AWindowGroup) As Boolean
        Dim Neighbors As Boolean

        ' Starts from the base decision; the loop below can only turn a False into True, never the
        ' reverse.
        Neighbors = MyBase.AreVMullsNeighbors(LowerMull, UpperMull, WG)

        ' Make sure we don't ignore mull spacing between mulls of different window sets, except between adjacent I.S.O. window sets
        Dim TempWindowset As AWindowset
        For Each TempWindowset In WG.WindowSets
            ' Only OtherShape windowsets force adjacency, and only when both mulls belong to that
            ' same windowset; mulls split across two windowsets keep the base result.
            If TempWindowset.ProductConfiguration = ProductConfigurations.OtherShape Then
                If TempWindowset.mulls.Contains(LowerMull) AndAlso TempWindowset.mulls.Contains(UpperMull) Then
                    Neighbors = True
                End If
            End If
        Next

        Return Neighbors

    End Function


    '==========================
    ' ****** WindowsetLogic ******
    '==========================

    Public Overrides Sub MullShapingIsoscelesTriangle(ByVal Windowset As WeltaRia.AWindowset)
        ' Peak filtering runs after the base shaping so its SetShape(Nothing) and height override
        ' whatever shape the base gave the peak mull.
        MyBase.MullShapingIsoscelesTriangle(Windowset)

        MullPeakFiltering(Windowset)

    End Sub

    'Only available for windowsets with an even number of windows.
    Public Sub MullPeakFiltering(ByVal windowset As AWindowset)


        Dim PeakHeight As Single = 0
        Dim LeftWindowWidth As Single
        Dim RightWindowWidth As Single
        Dim RightWindow As AWindow = Nothing
        Dim LeftWindow As AWindow = Nothing
        ' Used only in the fallback branch; the simple one-window-per-side branch compares frame
        ' widths exactly.
        Dim Tolerance As Single = 0.01
        Dim CenterMullY As Single = 0
        Dim WindowGroup As AWindowGroup
        Dim WindowsInGroup As WindowList
        Dim HorzMullsInGroup As MullList

        ' The windowset is used only to reach its parent group; the filtering then works on every
        ' horizontal mull of that group, not just this windowset's.
        WindowGroup = windowset.ParentWindowGroup
        If Not WindowGroup Is Nothing Then
            HorzMullsInGroup = WindowGroup.Mulls.FilterByOrientation(MullOrientations.Horizontal)

            Dim tempMull As Mull
            Dim FurthestMullY As Single

            If Not HorzMullsInGroup Is Nothing AndAlso HorzMullsInGroup.Count > 0 Then
                ' The parity test is on the whole group's window count, not on the windowset
                ' passed in.
                If WindowGroup.WindowCount Mod 2 = 0 Then
                    WindowsInGroup = WindowGroup.GetAllWindows

                    'Find furthest mull
                    For Each tempMull In HorzMullsInGroup
                        ' FurthestMullY starts at 0 and keeps the largest EndY; every mull that
                        ' ties with it is processed by the next loop.
                        If tempMull.EndY > FurthestMullY Then
                            FurthestMullY = tempMull.EndY
                        End If
                    Next

                    For Each tempMull In HorzMullsInGroup
                        If tempMull.EndY = FurthestMullY Then
                            ' Simple case: exactly one window on each side of the peak mull.
                            If tempMull.RightWindows.Count = 1 AndAlso tempMull.LeftWindows.Count = 1 Then
                                RightWindow = tempMull.RightWindows.Item(0)
                                LeftWindow = tempMull.LeftWindows.Item(0)
                                LeftWindowWidth = LeftWindow.Dimensions.GetDimensionValue("Frame Width")
                                RightWindowWidth = RightWindow.Dimensions.GetDimensionValue("Frame Width")
                                ' The straightened mull takes the taller of the two windows, e.g.
                                ' heights 50 and 60 give 60.
                                PeakHeight = Math.Max(LeftWindow.Height, RightWindow.Height)

                                ' A peak is only flattened when the two sides differ; e.g. frame
                                ' widths 30 and 36 with both windows in the same windowset clear
                                ' the mull's shape, while equal widths leave the base shape as is.
                                If RightWindowWidth <> LeftWindowWidth Then
                                    If RightWindow.ParentWindowset Is LeftWindow.ParentWindowset Then
                                        tempMull.SetShape(Nothing)
                                        tempMull.Height = PeakHeight
                                    End If
                                End If

                            Else         'Fail-safe for awkward mulls
                                ' Fallback for a peak mull with several windows on a side: it
                                ' finds the lowest StartY and highest EndY on both sides and the
                                ' window that reaches that highest EndY.
                                Dim FurthestLOU As Single
                                Dim NextToFurthestRightWindow As AWindow
                                Dim NextToFurthestLeftWindow As AWindow
                                Dim tempEndLou As Single

                                ' FurthestLOU starts at 0 and only moves when some window's StartY
                                ' is below 0, so with non-negative coordinates it stays 0.
                                FurthestLOU = 0
                                tempEndLou = 0
                                NextToFurthestLeftWindow = Nothing
                                NextToFurthestRightWindow = Nothing
                                'Search for restrictions on the right
                                For Each RightWindow In tempMull.RightWindows
                                    If RightWindow.StartY < FurthestLOU Then
                                        FurthestLOU = RightWindow.StartY
                                    End If
                                    If RightWindow.EndY > tempEndLou Then
                                        tempEndLou = RightWindow.EndY
                                    End If
                                    ' Because tempEndLou was just raised to this EndY when needed,
                                    ' this holds for every window that sets or ties the running
                                    ' maximum, so the last such window wins.
                                    If tempEndLou = RightWindow.EndY Then
                                        NextToFurthestRightWindow = RightWindow
                                    End If
                                Next
                                ' RightWindowWidth temporarily holds the right side's largest
                                ' EndY, not a width; the frame widths are read into it again
                                ' below.
                                RightWindowWidth = tempEndLou
                                'Search for restrictions on the left
                                tempEndLou = 0
                                For Each LeftWindow In tempMull.LeftWindows
                                    If LeftWindow.StartY < FurthestLOU Then
                                        FurthestLOU = LeftWindow.StartY
                                    End If
                                    If LeftWindow.EndY > tempEndLou Then
                                        tempEndLou = LeftWindow.EndY
                                    End If
                                    If tempEndLou = LeftWindow.EndY Then
                                        NextToFurthestLeftWindow = LeftWindow
                                    End If
                                Next
                                LeftWindowWidth = tempEndLou

                                ' The peak height is the higher of the two sides' top edges, e.g.
                                ' right side reaching 72 and left side 60 gives 72.
                                PeakHeight = Math.Max(LeftWindowWidth, RightWindowWidth)

                                If NextToFurthestLeftWindow IsNot Nothing AndAlso NextToFurthestRightWindow IsNot Nothing Then
                                    LeftWindowWidth = NextToFurthestLeftWindow.Dimensions.GetDimensionValue("Frame Width")
                                    RightWindowWidth = NextToFurthestRightWindow.Dimensions.GetDimensionValue("Frame Width")

                                    ' Unlike the simple case, widths count as different only
                                    ' beyond 0.01.
                                    If System.Math.Abs(LeftWindowWidth - RightWindowWidth) > Tolerance Then
                                        If NextToFurthestRightWindow.ParentWindowset Is NextToFurthestLeftWindow.ParentWindowset Then
                                            tempMull.SetShape(Nothing)
                                            ' The height spans from the lowest start found to the
                                            ' peak; with FurthestLOU at 0 and a peak of 72 the
                                            ' mull becomes 72 high.
                                            tempMull.Height = PeakHeight - FurthestLOU
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    Public Overrides Sub MullShapingPentagon(ByVal Windowset As WeltaRia.AWindowset)
        MyBase.MullShapingPentagon(Windowset)

        ' Same order as for the isosceles triangle: base pentagon shaping first, then the peak
        ' mull is straightened where the sides differ.
        MullPeakFiltering(Windowset)

    End Sub

    Public Overrides Sub StandardWindowDimensionFiltering(ByVal SourceWindowset As WeltaRia.AWindowset, ByVal SourceWindow As WeltaRia.AWindow)
        Dim bIsLinealOrComponentPart As Boolean
        Dim bIsLinealBulkPart As Boolean
        Dim bIsComponentPartOtherComponent As Boolean
        Dim bIsStandAloneComponentPart As Boolean
        Dim bIsStandAloneComponentPartGlass As Boolean
        Dim bIsStandAloneComponentPartsPanelInsert As Boolean
        Dim bIsStandAloneComponentPartsScreen As Boolean

        Dim CallHeight As Dimension
        Dim Dim2 As Dimension
        Dim ans As Answer
        Dim FiniOpeningDimension As ParadigmPlus.Dimension


        ' Resets each window dimension's availability for the windowset's grow-size mode before
        ' the base filtering, so the base and later steps work from that reset state.
        For Each Dim2 In SourceWindow.Dimensions
            SetWindowDimensionAvailabilityStandard(SourceWindowset.GrowSize, Dim2, False)
        Next

        MyBase.StandardWindowDimensionFiltering(SourceWindowset, SourceWindow)

        If SourceWindow.ProductType = ProductTypes.WindowMember Then
            ' A window member's "Finished Opening" is only switched on here, never hidden, and
            ' only when a pocket is chosen.
            FiniOpeningDimension = SourceWindow.Dimensions.Item("Finished Opening")
            If Not FiniOpeningDimension Is Nothing Then
                Dim strCurrentNotationValue As String
                Dim strCurrentBackendValueAnalytic As String = ""
                strCurrentNotationValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket", True, strCurrentBackendValueAnalytic)
                ' Any non-empty pocket backend value other than "No Pocket(s)" counts as having a
                ' pocket; an empty value leaves the dimension as the base set it.
                If VB.Len(strCurrentNotationValue) > 0 And strCurrentNotationValue <> "No Pocket(s)" Then
                    FiniOpeningDimension.Visible = True
                End If
            End If
        End If

        'Lock width on the first frame in a non-Grow Size windowset
        If SourceWindowset.GrowSize = False And SourceWindowset.Windows.Count = 1 Then
            ' Only a single-window, non-grow-size windowset gets its frame width locked;
            ' multi-window sets keep it editable.
            If SourceWindow.Dimensions.Item("Frame Width") Is Nothing Then
            Else
                SourceWindow.Dimensions.Item("Frame Width").Locked = True
            End If
        End If

        ' Runs the library's standard size filter after the local visibility changes, so the call
        ' height check below sees the result of that filter.
        LibraryObject.RunPKLibraryClassFunction(1012, "WindowDimensionFiltering", "StandardSizeFilter", SourceWindowset, SourceWindow)

        ' If the current call height answer has been hidden by the filtering, the window moves to
        ' the first visible answer through TrackDimensionChange; when no answer is visible the
        ' current one is left as it is.
        CallHeight = SourceWindow.Dimensions.Item("Call Height")
        If CallHeight Is Nothing Then
        Else
            If CallHeight.Visible = False Then
            Else
                If CallHeight.CurrentAnswer Is Nothing Then
                Else
                    If CallHeight.Answers.Item(CallHeight.CurrentAnswer.BackendName).Visible Then
                    Else
                        For Each ans In CallHeight.Answers
                            If ans.Visible Then
                                SourceWindow.TrackDimensionChange(CallHeight, ans)
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End If

        bIsLinealBulkPart = CSSharedFunctions.CC_IsLinealBulkParts(SourceWindow)
        bIsComponentPartOtherComponent = CSSharedFunctions.CC_IsComponentPartsOtherComponent(SourceWindow)
        bIsStandAloneComponentPart = CSSharedFunctions.CC_IsStandAloneComponentParts(SourceWindow)
        bIsStandAloneComponentPartGlass = CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(SourceWindow)
        bIsStandAloneComponentPartsScreen = CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(SourceWindow)
        bIsStandAloneComponentPartsPanelInsert = CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(SourceWindow)

        ' Only the lineal bulk, other-component, stand-alone and panel-insert checks feed this
        ' combination; when any of them holds, both overall frame dimensions are hidden.
        bIsLinealOrComponentPart = bIsLinealBulkPart Or bIsComponentPartOtherComponent Or bIsStandAloneComponentPart Or bIsStandAloneComponentPartsPanelInsert
        If bIsLinealOrComponentPart Then
            If SourceWindow.Dimensions.Item("Overall Frame Width") Is Nothing Then
            Else
                SourceWindow.Dimensions.Item("Overall Frame Width").Visible = False
            End If
            If SourceWindow.Dimensions.Item("Overall Frame Height") Is Nothing Then
            Else
                SourceWindow.Dimensions.Item("Overall Frame Height").Visible = False
            End If
        End If

    End Sub


    Public Overrides Sub StandardWindowsetDimensionFiltering(ByVal SourceWindowset As WeltaRia.AWindowset)
        ' Base filtering runs first; the corner rules below then rebuild the answer lists they
        ' touch from scratch.
        MyBase.StandardWindowsetDimensionFiltering(SourceWindowset)
        Dim CornerUnit As AWindowset
        Dim bIsComponentParts As Boolean
        Dim bIsUserOnDevServer As Boolean
        Dim bIsVistaLuxe As Boolean
        Dim bIsOtherShape As Boolean
        Dim UnitType As Dimension
        Dim CornerAngle As Dimension
        Dim CustomCornerAngle As Dimension
        Dim CornerConnectionTypeDim As Dimension
        Dim Miter As Dimension
        Dim InvertedCorner As Boolean
        Dim bShowDemoute As Boolean
        Dim BoxedAndNonBoxated As Boolean
        Dim NonBoxedCornerPost As Boolean
        Dim MiteredCornerPost As Boolean
        Dim NonMiteredCornerMull As Boolean
        Dim bFiltered As Boolean

        If Not SourceWindowset Is Nothing Then
            If SourceWindowset.ProductConfiguration = ProductConfigurations.Corner Then
                ' Corner rules need at least one window, because every product check below reads
                ' the first window.
                If SourceWindowset.Windows.Count > 0 Then
                    CornerUnit = SourceWindowset
                    Dim d As Dimension = CornerUnit.Dimensions("Side 1 Width")
                    If Not d Is Nothing Then d.DisplayName = "Frame Side 1 Width"
                    d = CornerUnit.Dimensions("Side 2 Width")
                    If Not d Is Nothing Then d.DisplayName = "Frame Side 2 Width"

                    bIsVistaLuxe = CSSharedFunctions.CC_IsVistaLuxeDirectSet(CornerUnit.Windows(0))
                    ' Component-parts corners are recognised by the windowset name's ending, not
                    ' by a product check on the window.
                    bIsComponentParts = CornerUnit.Name.EndsWith("CS/AW Corner")
                    bIsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(CornerUnit.Windows(0))
                    bIsOtherShape = CSSharedFunctions.CC_IsOtherShape(CornerUnit.Windows(0))

                    UnitType = CornerUnit.Dimensions.Item("Corner Unit Type")
                    If UnitType Is Nothing Then
                    Else
                        ' All answers are shown again first, so hiding from an earlier pass does
                        ' not carry over and each call starts from the full list.
                        UnitType.Answers.ShowAllAnswers()
                        bShowDemoute = False
                        ' "Inverted" stays available only when the corner is both component parts
                        ' and other shape; in every other case it is hidden.
                        If Not (bIsComponentParts And bIsOtherShape) Then
                            bShowDemoute = True
                        End If
                        If bShowDemoute Then
                            UnitType.Answers.SetVisible(False, "Inverted")
                        End If
                        UnitType.Locked = False
                        UnitType.CommonLocked = CommonLock.UnLocked
                        ' Validation comes after the visibility and lock changes so it checks the
                        ' current answer against the final answer list.
                        SharedLibrary.QnAHelpers.ValidateCurrentAnswerShared(UnitType, True)
                    End If

                    CornerAngle = CornerUnit.Dimensions.Item("Corner Angle")
                    If CornerAngle Is Nothing Then
                    Else
                        CornerAngle.Answers.ShowAllAnswers()
                        CornerAngle.Locked = False
                        CornerAngle.CommonLocked = CommonLock.UnLocked
                        SharedLibrary.QnAHelpers.ValidateCurrentAnswerShared(CornerAngle, True)
                    End If
                    CustomCornerAngle = CornerUnit.Dimensions.Item("Custom Corner Angle")
                    If CustomCornerAngle Is Nothing Then
                    Else
                        ' The custom angle is shown only when "Custom" is the chosen corner angle;
                        ' otherwise it is hidden and its value is left untouched.
                        If Not CornerAngle Is Nothing AndAlso Not CornerAngle.CurrentAnswer Is Nothing AndAlso CornerAngle.CurrentAnswerBackendName = "Custom" Then
                            CustomCornerAngle.Visible = True
                            Dim MinSize As Single = 90
                            Dim MaxSize As Single = 170
                            ' Clamped to whole degrees from 90 to 170, e.g. 85 becomes 90, 175
                            ' becomes 170 and 120.6 becomes 120.
                            If CustomCornerAngle.Value < MinSize Then
                                CustomCornerAngle.Value = MinSize
                            ElseIf CustomCornerAngle.Value > MaxSize Then
                                CustomCornerAngle.Value = MaxSize
                            ElseIf CustomCornerAngle.Value <> CInt(CustomCornerAngle.Value) Then
                                CustomCornerAngle.Value = Math.Floor(CustomCornerAngle.Value)
                            End If
                        Else
                            CustomCornerAngle.Visible = False
                        End If
                    End If

                    CornerConnectionTypeDim = CornerUnit.Dimensions.Item("Corner Connection Type")
                    If CornerConnectionTypeDim Is Nothing Then
                    Else
                        CornerConnectionTypeDim.Answers.ShowAllAnswers()
                        ' Stays 0 when no corner angle is chosen; a negative corner angle value
                        ' falls back to the custom angle, but only while that is visible.
                        Dim iCornerAngle As Single = 0
                        If Not CornerAngle Is Nothing Then
                            If Not CornerAngle.CurrentAnswer Is Nothing Then
                                If CornerAngle.Value >= 0 Then
                                    iCornerAngle = CornerAngle.Value
                                ElseIf Not CustomCornerAngle Is Nothing Then
                                    If CustomCornerAngle.Visible Then
                                        iCornerAngle = CustomCornerAngle.Value
                                    End If
                                End If
                            End If
                        End If
                        InvertedCorner = False
                        If Not UnitType Is Nothing Then
                            If Not UnitType.CurrentAnswer Is Nothing Then
                                If UnitType.CurrentAnswerBackendName = "Inverted" Then
                                    InvertedCorner = True
                                End If
                            End If
                        End If
                        BoxedAndNonBoxated = False
                        NonBoxedCornerPost = False
                        NonMiteredCornerMull = False
                        MiteredCornerPost = False
                        ' Each flag hides one connection answer. Example: a VistaLuxe corner at
                        ' 135 degrees, not inverted, loses both boxed answers but keeps "Mitered
                        ' Corner w/ Post"; at 120 degrees that answer is hidden too.
                        If bIsVistaLuxe Then
                            BoxedAndNonBoxated = True
                            NonBoxedCornerPost = True
                            If Not (iCornerAngle = 90 Or iCornerAngle = 135) Or InvertedCorner = True Then
                                MiteredCornerPost = True
                            End If
                        ElseIf bIsComponentParts Then
                            ' For other-shape component parts the boxed corner mull stays only at
                            ' exactly 90 degrees, the boxed post is always hidden, and an inverted
                            ' corner also loses the mitered-with-post answer.
                            If bIsOtherShape Then
                                If iCornerAngle <> 90 Then
                                    BoxedAndNonBoxated = True
                                End If
                                NonBoxedCornerPost = True
                                If InvertedCorner Then
                                    MiteredCornerPost = True
                                End If
                            Else
                                If Not iCornerAngle = 90 Or InvertedCorner = True Then
                                    BoxedAndNonBoxated = True
                                    NonBoxedCornerPost = True
                                End If
                                MiteredCornerPost = True
                            End If
                        End If
                        If BoxedAndNonBoxated Then
                            CornerConnectionTypeDim.Answers.SetVisible(False, "Boxed Corner Mull")
                        End If
                        If NonBoxedCornerPost Then
                            CornerConnectionTypeDim.Answers.SetVisible(False, "Boxed Corner Post")
                        End If
                        If MiteredCornerPost Then
                            CornerConnectionTypeDim.Answers.SetVisible(False, "Mitered Corner w/ Post")
                        End If
                        If NonMiteredCornerMull Then
                            CornerConnectionTypeDim.Answers.SetVisible(False, "Mitered Corner w/o Post")
                        End If
                        CornerConnectionTypeDim.Locked = False
                        CornerConnectionTypeDim.CommonLocked = CommonLock.UnLocked
                        SharedLibrary.QnAHelpers.ValidateCurrentAnswerShared(CornerConnectionTypeDim, True)
                    End If
                    Miter = CornerUnit.Dimensions.Item("Mitered Unit")
                    If Not Miter Is Nothing Then
                        ' A "Mitered Unit" dimension whose backend name is "Corner Connection
                        ' Type" is left alone; any other one is hidden with all its answers.
                        If Miter.BackendName = "Corner Connection Type" Then
                        Else
                            Miter.Visible = False
                            Miter.Answers.HideAllAnswers()
                        End If
                    End If
                End If
            End If
            ' Runs for every non-null windowset, not only corners.
            FilterRadiusDLODimensions(SourceWindowset)
        End If
    End Sub

    Public Overrides Function GetRadiusfromWidth(ByVal windowset As WeltaRia.AWindowset, ByVal ShapePortion As String) As Single
        ' Only half shapes take a radius from the width through the base; "Full" and any other
        ' portion return Nothing, which gives 0 as a Single.
        Select Case ShapePortion
            Case "Half"
                Return MyBase.GetRadiusfromWidth(windowset, ShapePortion)
            Case "Full"
                Return Nothing
            Case Else
                Return Nothing
        End Select
    End Function

    Private Sub ValidateRadiusQuarterEyebrowAboveSpringline(ByVal windowset As AWindowset)
        Dim minRadius As Single = 0

        minRadius = CalcMinRadius(windowset)

        ' Raises the overall frame radius up to the computed minimum and never lowers it; a result
        ' of 0 or -1 from CalcMinRadius skips the change.
        If (minRadius > 0) AndAlso _
            (windowset.Dimensions.Item("Overall Frame Radius") IsNot Nothing) AndAlso _
                (windowset.Dimensions.Item("Overall Frame Radius").Value < minRadius) Then
            windowset.Dimensions.Item("Overall Frame Radius").Value = minRadius
        End If
    End Sub

    Private Function CalcMinRadius(ByVal windowset As AWindowset) As Single
        Dim overallWidthDim As Dimension = Nothing
        Dim overallHeightDim As Dimension = Nothing
        Dim shortSideDim As Dimension = Nothing


        overallWidthDim = windowset.Dimensions.Item("Overall Frame Width")
        overallHeightDim = windowset.Dimensions.Item("Overall Frame Height")
        shortSideDim = windowset.Dimensions.Item("Overall Frame Short Side")

        ' All three dimensions must exist and be positive; otherwise -1 is returned so the caller
        ' leaves the radius alone.
        If (overallWidthDim IsNot Nothing) AndAlso _
        (overallHeightDim IsNot Nothing) AndAlso _
        (shortSideDim IsNot Nothing) AndAlso _
            (overallWidthDim.Value > 0) AndAlso _
            (overallHeightDim.Value > 0) AndAlso _
            (shortSideDim.Value > 0) Then

            ' The rise passed on is overall height minus short side.
            Return CalcMinRadius(overallWidthDim.Value, (overallHeightDim.Value - shortSideDim.Value))
        End If

        Return -1
    End Function

    Private Function CalcMinRadius(ByVal Temp1 As Single, ByVal Temp2 As Single) As Single
        ' When either value is not positive nothing is returned explicitly, so the function yields
        ' the Single default of 0.
        If (Temp1 > 0) And (Temp2 > 0) Then
            ' Swaps so that Temp2 is the smaller value and serves as the divisor.
            If Temp1 < Temp2 Then
                Dim temp As Single = Temp2
                Temp2 = Temp1
                Temp1 = temp
            End If

            ' Computes (small² + large²) / (2 × small); e.g. width 48 and rise 12 give (144 +
            ' 2304) / 24 = 102.
            Return CSng(((Temp2 ^ 2 + 0 + Temp1 ^ 2) / (2 * Temp2)))
        End If
    End Function

    Public Overrides Sub FillEyebrow(ByVal windowset As AWindowset)
        MyBase.FillEyebrow(windowset)
    End Sub

    Public Overrides Sub FillEllipseAboveSpringline(ByVal windowset As AWindowset)
        ' The short side is set and locked before the base fill so the base works from the locked
        ' values.
        SetEllipseShortSide(windowset)
        MyBase.FillEllipseAboveSpringline(windowset)
    End Sub

    Public Overrides Sub FillEyebrowAboveSpringline(ByVal windowset As WeltaRia.AWindowset)
        ' The short side comes from the custom drop before the base eyebrow fill runs.
        EyebrowAboveSpringline_SetShortSideBasedOnDrop(windowset)
        MyBase.FillEyebrowAboveSpringline(windowset)
    End Sub

    Public Overrides Sub FillQuarterEyebrowAboveSpringline(ByVal windowset As WeltaRia.AWindowset)
        ' The radius is raised to its minimum first so the base quarter-eyebrow fill starts from a
        ' value at least that large.
        ValidateRadiusQuarterEyebrowAboveSpringline(windowset)
        MyBase.FillQuarterEyebrowAboveSpringline(windowset)
    End Sub

    Private Sub EyebrowAboveSpringline_SetShortSideBasedOnDrop(ByVal oWindowSet As AWindowset)
        Dim bCalledMessageToUser As Boolean = False

        Dim dDrop As Single
        ' Every window with a visible "Drop" and a "Custom Drop" writes the short side, so with
        ' several such windows the last one wins.
        For Each oWindow As Window In oWindowSet.Windows
            If oWindow.Dimensions("Drop") IsNot Nothing Then
                If Not oWindow.Dimensions("Custom Drop") Is Nothing Then
                    If oWindow.Dimensions("Drop").Visible Then
                        bCalledMessageToUser = True
                        dDrop = oWindow.Dimensions("Custom Drop").Value
                        ' Short side is the windowset height minus the custom drop, e.g. height 60
                        ' and drop 12 give 48.
                        oWindowSet.Dimensions("Overall Frame Short Side").Value = _
                          oWindowSet.Height - dDrop
                        'Perform the logic process for this drop change on short side.
                        BeforeWindowSetDimensionChangeLogic(oWindowSet.Dimensions("Overall Frame Short Side"), _
                          oWindowSet.Dimensions("Overall Frame Short Side"), oWindowSet)
                        ' The before, main and after change steps run in that order with the short
                        ' side passed as both changed and source dimension, so dependent
                        ' dimensions update as if it had been edited.
                        oWindowSet.DimensionChangeLogic(oWindowSet.Dimensions("Overall Frame Short Side"), _
                        oWindowSet.Dimensions("Overall Frame Short Side"))
                        AfterWindowSetDimensionChangeLogic(oWindowSet.Dimensions("Overall Frame Short Side"), _
                           oWindowSet.Dimensions("Overall Frame Short Side"), oWindowSet)
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub SetEllipseShortSide(ByVal windowset As AWindowset)
        Dim isVinyl As Boolean
        isVinyl = CSSharedFunctions.CC_IsVinyl(windowset.Windows.Item(0))
        ' Applies only to a non-vinyl windowset made of a single standard ellipse window.
        If Not isVinyl AndAlso windowset.Windows.Count = 1 _
        AndAlso windowset.Windows.Item(0).WindowType = WindowTypes.StdEllipse Then
            Dim overallSideDimension As Dimension = windowset.Dimensions.Item("Overall Frame Short Side")

            If overallSideDimension IsNot Nothing Then
                ' The short side is fixed at height minus 15, e.g. 40 gives 25, and both radii are
                ' locked along with it; nothing is set when the short side dimension is missing.
                overallSideDimension.Value = windowset.Height - 15
                overallSideDimension.Locked = True

                overallSideDimension = windowset.Dimensions.Item("Overall Frame Minor Radius")
                If overallSideDimension IsNot Nothing Then
                    overallSideDimension.Locked = True
                End If

                overallSideDimension = windowset.Dimensions.Item("Overall Frame Major Radius")
                If overallSideDimension IsNot Nothing Then
                    overallSideDimension.Locked = True
                End If
            End If
        End If
    End Sub

    Public Overrides Sub AfterWindowSetGrowSizeChanged(ByVal windowset As AWindowset)
        MyBase.AfterWindowSetGrowSizeChanged(windowset)
    End Sub

    Public Overrides Function GetMiteredCornerOverallFrameOffset(ByVal CornerUnit As AWindowset) As System.Single
        ' The offset for a mitered corner is taken from the boxed corner mull width of the same
        ' corner unit.
        GetMiteredCornerOverallFrameOffset = CSSharedFunctions.Corner_ReturnBoxedCornerMullWidth(CornerUnit)
    End Function

    Public Overrides Function GetTipToTipOffsets(ByVal SourceWindowset As WeltaRia.AWindowset, ByVal CurrentTipToTipMeasurement As WeltaRia.TipToTipTypes) As OffsetSettings
        ' The base result is kept for any measurement type not handled below, such as Left or
        ' Right on a bow or bay, or Right on a corner.
        GetTipToTipOffsets = MyBase.GetTipToTipOffsets(SourceWindowset, CurrentTipToTipMeasurement)

        ' Bow or bay is checked before the corner configuration, so a windowset matching both gets
        ' bow or bay offsets.
        If BB_IsBowBay(SourceWindowset) Then
            Select Case CurrentTipToTipMeasurement
                Case TipToTipTypes.UpDown
                    GetTipToTipOffsets = BB_ReturnOverallUDOffsets(SourceWindowset)
                Case TipToTipTypes.RightOuter
                    GetTipToTipOffsets = BB_ReturnOverallROOffsets(SourceWindowset)
            End Select
        ElseIf SourceWindowset.ProductConfiguration = ProductConfigurations.Corner Then
            Select Case CurrentTipToTipMeasurement
                Case TipToTipTypes.UpDown
                    GetTipToTipOffsets = Corner_ReturnOverallUDOffsets(SourceWindowset)
                Case TipToTipTypes.RightOuter
                    GetTipToTipOffsets = Corner_ReturnOverallROOffsets(SourceWindowset)
                Case TipToTipTypes.Left
                    GetTipToTipOffsets = Corner_ReturnOverallFrameOffsets(SourceWindowset)
                Case TipToTipTypes.Right
            End Select
        Else

            Dim sourceWindow As AWindow = Nothing
            ' With no windows the generic offsets are computed with Nothing as the window.
            If SourceWindowset.Windows.Count > 0 Then
                sourceWindow = DirectCast(SourceWindowset.Windows(0), AWindow)
            End If

            GetTipToTipOffsets = GetTipToTipOffsetsReturnValue(SourceWindowset, CurrentTipToTipMeasurement, sourceWindow)

        End If
    End Function

    Public Function GetTipToTipOffsetsWindow(ByVal SourceWindowset As WeltaRia.AWindowset, ByVal CurrentTipToTipMeasurement As WeltaRia.TipToTipTypes, ByVal SourceWindow As WeltaRia.AWindow) As OffsetSettings
        GetTipToTipOffsetsWindow = GetTipToTipOffsets(SourceWindowset, CurrentTipToTipMeasurement)

        ' The returned offsets come from the generic calculation with the caller's window,
        ' replacing the windowset-level result assigned just above.
        GetTipToTipOffsetsWindow = GetTipToTipOffsetsReturnValue(SourceWindowset, CurrentTipToTipMeasurement, SourceWindow)
    End Function

End Class
