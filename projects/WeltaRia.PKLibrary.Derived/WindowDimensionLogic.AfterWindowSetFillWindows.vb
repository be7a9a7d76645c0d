' Runs after a windowset has filled its windows and adjusts the dimensions and answers the user
' sees, their values and their labels. AfterWindowSetFillWindows applies panel-style filters to
' stile units, calls the base fill, and then runs a fixed sequence of sizing, syncing and
' visibility steps. Steps that run later can hide what earlier steps showed.
' SetGlassOpeningDimensions derives glass opening sizes for mitered casement glass. The remaining
' helpers derive pocket window sizes or relabel frame dimensions for sash kits and loose glass.
#Region "Import Statements"

Imports WeltaRia
Imports WeltaRia.CommonLibrary
Imports System.XML
Imports System.Data.SqlClient

#End Region

Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic

#Region "Event Code"

#Region "General Dimension Events"

    ''' <summary>
    ''' Each window loop below walks the whole windowset again rather than doing all the work in one
    ''' pass, because several steps depend on a step that acts on the whole windowset finishing
    ''' first.
    ''' </summary>
    Public Overrides Sub AfterWindowSetFillWindows(ByVal windowset As ParadigmPlus.AWindowset)

        Dim win As window
        For Each win In windowset.Windows
            ' Stile units are picked by a substring match on the product type's text, so any
            ' product type whose name contains "Stile" qualifies.
            If win.ProductType.ToString.Contains("Stile") Then
                Dim parms(0) As Object
                parms(0) = win
                ' Units with unlocked dimensions get the "_Copy" variant of the library filter,
                ' and all other stile units get the plain one; the same choice recurs below when
                ' face sizes are synced.
                If CC_IsUnlockDimensions(win) Then
                    LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "DimensionFilters_PanelStyle_Copy", parms)
                Else
                    LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "DimensionFilters_PanelStyle", parms)
                End If
            End If
        Next

        ' The panel-style filters run before the base fill and the glass sub-unit validation runs
        ' after it, so the validation checks windows the base class has already filled.
        MyBase.AfterWindowSetFillWindows(windowset)

        For Each win In windowset.Windows
            If win.ProductType.ToString.Contains("Stile") Then
                ValidateStileandRailGlassSubUnit(win)
            End If
        Next

        BB_SetBBDimensionProperties(windowset)

        'ticket 5336 - #2
        If Not windowset.ParentWindowGroup Is Nothing Then
            ' Tip-to-tip brick mould and rough opening sizes are offered only when the parent
            ' group holds exactly one windowset; with two or more they are hidden, and with no
            ' parent group the flags are left as they were.
            If windowset.ParentWindowGroup.WindowSets.Count = 1 Then
                windowset.TipToTipBrickMouldVisible = True
                windowset.TipToTipROVisible = True
            Else
                windowset.TipToTipBrickMouldVisible = False
                windowset.TipToTipROVisible = False
            End If
        End If


        For Each win In windowset.Windows
            ' Nominal size is set for every window, not only stile units.
            SetNominalSize(win)
        Next

        For Each win In windowset.Windows
            If win.ProductType.ToString.Contains("Stile") Then
                If CC_IsUnlockDimensions(win) Then
                    LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "SyncFaceToOverallDimensions_Copy", New Object() {win})
                Else
                    LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "SyncFaceToOverallDimensions", New Object() {win})
                End If
            End If
            ' The frame dimension display name is adjusted for every window, after the optional
            ' face-to-overall sync for stile units.
            AdjustWindowFrameDimensionDisplayName(win)
        Next

        '#4307 - Sight line displaying wrong value on print out
        If Not windowset.Windows(0) Is Nothing AndAlso _
            CC_IsUserOnDevServer(windowset.Windows(0)) AndAlso _
            Not UserObject Is Nothing AndAlso _
            (UserObject.UserName = "devuser1" Or UserObject.UserName = "devuser2") Then
            ' This block runs only for the first window on a dev server and for a fixed pair of
            ' user names. It first hides the "Enter By" dimension and every one of its answers so
            ' the individual-dimension helpers start from a blank state.
            For Each unitWin As AWindow In windowset.Windows
                Dim parentDimension As Dimension = unitWin.Dimensions("Enter By")
                If Not parentDimension Is Nothing Then
                    For Each ans As Answer In parentDimension.Answers
                        ans.Visible = False
                    Next
                    parentDimension.Visible = False
                End If
            Next
            ' All "Enter By" answers were hidden just above, so any answer counted as visible
            ' below was turned on by these five calls.
            SetIndividualSashDimensions(windowset)
            SetIndividualScreenDimensions(windowset)
            SetIndividualGlassDimensions(windowset)
            SetIndividualDLODimensions(windowset)
            SetIndividualGrilleDimensions(windowset)

            Dim parentDim As Dimension
            For Each unitWin As AWindow In windowset.Windows
                parentDim = unitWin.Dimensions("Enter By")
                If Not parentDim Is Nothing Then
                    Dim visibleAnswers As Integer = 0
                    For Each ans As Answer In parentDim.Answers
                        If ans.Visible Then visibleAnswers += 1
                    Next
                    ' If at least one answer survived, the dimension and its "Default Dimensions"
                    ' answer are shown; with zero visible answers the whole dimension stays
                    ' hidden.
                    If visibleAnswers > 0 Then
                        parentDim.Visible = True
                        If Not parentDim.Answers("Default Dimensions") Is Nothing Then
                            parentDim.Answers("Default Dimensions").Visible = True
                        End If
                    Else
                        parentDim.Visible = False
                    End If
                    ' A missing or hidden current answer falls back to "Default Dimensions" when
                    ' that answer exists, even when the dimension itself has just been hidden.
                    If parentDim.CurrentAnswer Is Nothing OrElse _
                        Not parentDim.CurrentAnswer.Visible Then
                        If Not parentDim.Answers("Default Dimensions") Is Nothing Then
                            parentDim.CurrentAnswer = parentDim.Answers("Default Dimensions")
                        End If
                    End If
                End If
            Next
        End If

        Select Case windowset.Shape
            ' For these non-rectangular shapes, rough opening and brickmould answers are hidden
            ' and the measurement type is forced to "Frame Size".
            Case WindowTypes.Angle, WindowTypes.Trapezoid, WindowTypes.SemiCircle, WindowTypes.GothicCircle, WindowTypes.Pentagon, WindowTypes.Hexagon, WindowTypes.EllipseQuarter, WindowTypes.Octagon, WindowTypes.RoundTop_DoubleStraight, WindowTypes.RectangleWithDoubleRoundedCorner, WindowTypes.QuarterCircle, WindowTypes.EllipseHalfTrapezoid, WindowTypes.Circle, WindowTypes.OneStraightOneConvexCurve, WindowTypes.TwoStraightsAndOneEllipseQuarter, WindowTypes.SemiEllipseConcave, WindowTypes.SemiEllipseConvex
                If Not windowset.Dimensions("TipToTip Measurement Type") Is Nothing Then
                    Dim ans As Answer
                    For Each ans In windowset.Dimensions("TipToTip Measurement Type").Answers
                        Select Case ans.BackendName
                            Case "Rough Opening", "Brickmould"
                                ans.Visible = False
                        End Select
                    Next
                    If Not windowset.Dimensions("TipToTip Measurement Type").CurrentAnswer Is Nothing Then
                        If Not windowset.Dimensions("TipToTip Measurement Type").Answers("Frame Size") Is Nothing AndAlso windowset.Dimensions("TipToTip Measurement Type").CurrentAnswer.BackendName <> "Frame Size" Then
                            ' The switch goes through the windowset's change tracking rather than
                            ' setting CurrentAnswer directly, and happens only when "Frame Size"
                            ' exists and is not already current.
                            windowset.TrackDimensionChange(windowset.Dimensions("TipToTip Measurement Type"), windowset.Dimensions("TipToTip Measurement Type").Answers("Frame Size"))

                        End If

                    End If

                End If
        End Select

        ' Stand-alone glass, screen or panel insert parts and other-shape units hide the same two
        ' answers, but unlike the shaped case the current answer is left alone. Or evaluates all
        ' four checks.
        If CC_IsStandAloneComponentPartsGlass(windowset.Windows(0)) Or CC_IsStandAloneComponentPartsScreen(windowset.Windows(0)) Or CC_IsStandAloneComponentPartsPanelInsert(windowset.Windows(0)) Or CC_IsOtherShape(windowset.Windows(0)) Then
            If Not windowset.Dimensions("TipToTip Measurement Type") Is Nothing Then
                Dim ans As Answer
                For Each ans In windowset.Dimensions("TipToTip Measurement Type").Answers
                    Select Case ans.BackendName
                        Case "Rough Opening", "Brickmould"
                            ans.Visible = False
                    End Select
                Next
            End If
        End If
        ' Pivot doors hide only the rough opening answer and keep brickmould.
        If CC_IsHDPivotDoor(windowset.Windows(0)) Then
            If Not windowset.Dimensions("TipToTip Measurement Type") Is Nothing Then
                Dim ans As Answer
                For Each ans In windowset.Dimensions("TipToTip Measurement Type").Answers
                    Select Case ans.BackendName
                        Case "Rough Opening"
                            ans.Visible = False
                    End Select
                Next
            End If
        End If

        For Each unitWin As AWindow In windowset.Windows
            ' Panel dimensions are updated for every window after the measurement-type answers
            ' above are settled.
            UpdateStileAndRailPanelDimensions(unitWin)
        Next

        ' Roof pitch dimensions are reset only when the windowset is set to grow.
        If windowset.GrowSize Then
            ResetRoofPitchDimensions(windowset)
        End If

        ' Glass opening sizes are set after the panel updates and before sub-unit dimensions are
        ' hidden below.
        SetGlassOpeningDimensions(windowset)

        For Each unitWin As AWindow In windowset.Windows
            If unitWin.ProductType.ToString.Contains("Stile") Then
                Dim sql As String = ""
                Dim unitPanelStyle As String = GetQuestionCurrentBackEndValue(unitWin, "Unit", "Panel Style", True, sql)
                Dim bIsOtherShape As Boolean = CC_IsOtherShape(unitWin)
                Dim bIsPartsOnly As Boolean = CC_IsPartsOnly(unitWin)
                ' Panel style is matched by prefix, so any style beginning "Custom Panel Style"
                ' triggers hiding of sub-unit dimensions, as do other-shape and parts-only units.
                If unitPanelStyle.StartsWith("Custom Panel Style") Or bIsOtherShape Or bIsPartsOnly Then
                    For Each s As AWindow In FindSubUnits(unitWin, "")
                        ' The unit itself is skipped so only its sub-units' dimensions are hidden.
                        If s IsNot unitWin Then
                            For Each dim1 As Dimension In s.Dimensions
                                ' A dimension is hidden unless it is a slab's "Slab Width" or
                                ' "Slab Height". For example, with a custom panel style a slab
                                ' keeps its width visible while a rail's dimensions are hidden.
                                ' Other-shape or parts-only units hide the slab sizes as well.
                                If (s.SubUnitType = SubUnitTypes.Slab AndAlso _
                                        (dim1.BackendName = "Slab Width" OrElse dim1.BackendName = "Slab Height")) = False OrElse bIsOtherShape OrElse bIsPartsOnly Then 'ticket #4861
                                    dim1.Visible = False
                                End If
                            Next
                        End If
                    Next
                End If
            End If
        Next

        'ticket 4988
        For Each w As AWindow In windowset.Windows
            ' For units of this one series, only the unit dimensions displayed as individual frame
            ' width or height stay visible. Every dimension on the glass, panel, slab, rail and
            ' stile sub-units is hidden.
            If w.SeriesName = "VistaLuxe Collection AL" Then
                For Each d As Dimension In w.Dimensions
                    If Not (d.DisplayName = "Individual Frame Width" Or d.DisplayName = "Individual Frame Height") Then
                        d.Visible = False
                    End If
                Next
                For Each s As AWindow In FindSubUnits(w, "Glass")
                    For Each d As Dimension In s.Dimensions
                        d.Visible = False
                    Next
                Next
                For Each s As AWindow In FindSubUnits(w, "Panel")
                    For Each d As Dimension In s.Dimensions
                        d.Visible = False
                    Next
                Next
                For Each s As AWindow In FindSubUnits(w, "Slab")
                    For Each d As Dimension In s.Dimensions
                        d.Visible = False
                    Next
                Next
                For Each s As AWindow In FindSubUnits(w, "Rail")
                    For Each d As Dimension In s.Dimensions
                        d.Visible = False
                    Next
                Next
                For Each s As AWindow In FindSubUnits(w, "Stile")
                    For Each d As Dimension In s.Dimensions
                        d.Visible = False
                    Next
                Next
            End If
        Next


    End Sub

    ''' <summary>
    ''' Derives glass opening sizes only for casement glass whose parent windowset shows a visible
    ''' "Mitered Corner w/o Post" corner type and whose window is mitered on the left or right;
    ''' every other glass sub-unit gets -1.
    ''' </summary>
    Private Sub SetGlassOpeningDimensions(ByVal targetWindowset As Windowset)
        For Each win As AWindow In targetWindowset.Windows
            For Each s As AWindow In FindSubUnits(win, "Glass")
                ' -1 means no opening applies; it is still written into the dimension, which is
                ' then hidden.
                Dim tempHeight As Single = -1
                Dim tempWidth As Single = -1
                If s.Shape = WindowTypes.Casement Then
                    If Not win.ParentWindowset Is Nothing Then
                        Dim cornerConnectionTypeDim As Dimension = win.ParentWindowset.Dimensions("Corner Connection Type")
                        If Not cornerConnectionTypeDim Is Nothing AndAlso _
                            Not cornerConnectionTypeDim.CurrentAnswer Is Nothing AndAlso _
                            cornerConnectionTypeDim.Visible = True AndAlso _
                            cornerConnectionTypeDim.CurrentAnswer.BackendName = "Mitered Corner w/o Post" AndAlso _
                            (CC_IsMiteredCornerOnLeftSide(win) Or CC_IsMiteredCornerOnRightSide(win)) Then
                            ' The opening is the glass size plus fixed allowances: glass 30 by 40
                            ' gives an opening of 30.125 by 40.25.
                            tempWidth = s.Width + 0.125
                            tempHeight = s.Height + 0.25
                        End If
                    End If
                End If
                Dim glassOpeningWidthDim As Dimension = s.Dimensions("Glass Opening Width")
                If Not glassOpeningWidthDim Is Nothing Then
                    ' Both opening dimensions are locked and cleared of common locking on every
                    ' pass, whether or not an opening applies.
                    glassOpeningWidthDim.Locked = True
                    glassOpeningWidthDim.CommonLocked = CommonLock.None
                    ' The value is written only when it differs by SinglesAreEqual's comparison,
                    ' so an unchanged size is not reassigned.
                    If Not SinglesAreEqual(glassOpeningWidthDim.Value, tempWidth) Then
                        glassOpeningWidthDim.Value = tempWidth
                    End If
                    ' A positive width shows the opening and hides "Glass Width" so only one width
                    ' is shown. Otherwise only the opening is hidden, and "Glass Width" keeps its
                    ' current visibility.
                    If tempWidth > 0 Then
                        glassOpeningWidthDim.Visible = True
                        Dim glassWidthDim As Dimension = s.Dimensions("Glass Width")
                        If Not glassWidthDim Is Nothing Then glassWidthDim.Visible = False
                    Else
                        glassOpeningWidthDim.Visible = False
                    End If
                End If
                Dim glassOpeningHeightDim As Dimension = s.Dimensions("Glass Opening Height")
                If Not glassOpeningHeightDim Is Nothing Then
                    glassOpeningHeightDim.Locked = True
                    glassOpeningHeightDim.CommonLocked = CommonLock.None
                    If Not SinglesAreEqual(glassOpeningHeightDim.Value, tempHeight) Then
                        glassOpeningHeightDim.Value = tempHeight
                    End If
                    ' Height follows the same rule as width, swapping the opening with "Glass
                    ' Height".
                    If tempHeight > 0 Then
                        glassOpeningHeightDim.Visible = True
                        Dim glassHeightDim As Dimension = s.Dimensions("Glass Height")
                        If Not glassHeightDim Is Nothing Then glassHeightDim.Visible = False
                    Else
                        glassOpeningHeightDim.Visible = False
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' For pocket windows that are not other shapes, hides the tip-to-tip choice, stops grow from
    ''' being shown, locks frame width and height, and derives the window size from windowset
    ''' dimensions A to D.
    ''' </summary>
    Private Sub SetPocketWindowDimensions(ByVal windowset As ParadigmPlus.AWindowset)
        Dim win As Window
        Dim dimA As Dimension
        Dim dimB As Dimension
        Dim dimC As Dimension
        Dim dimD As Dimension
        Dim widthValue As Single
        Dim topHeightValue As Single
        Dim bottomHeightValue As Single
        Dim pocketWidthValue As Single
        Dim pocketHeightValue As Single
        Dim ratio As Single
        Dim numberOfSlidesWide As Single

        For Each win In windowset.Windows
            If CC_IsPocketWindow(win) And (Not CC_IsOtherShape(win)) Then
                windowset.Dimensions("TipToTip Measurement Type").Visible = False
                windowset.KeepGrowVisible = False
                win.Dimensions("Frame Width").Locked = True
                win.Dimensions("Frame Height").Locked = True
                dimA = windowset.Dimensions("Dimension A")
                dimB = windowset.Dimensions("Dimension B")
                dimC = windowset.Dimensions("Dimension C")
                dimD = windowset.Dimensions("Dimension D")
                widthValue = dimA.Value
                bottomHeightValue = dimB.Value
                topHeightValue = dimC.Value
                pocketWidthValue = dimD.Value
                ' Size is derived only when all four inputs are positive; otherwise width and
                ' height are left unchanged.
                If widthValue > 0 AndAlso bottomHeightValue > 0 AndAlso topHeightValue > 0 AndAlso pocketWidthValue > 0 Then
                    numberOfSlidesWide = 1
                    ' Width is split across the slides when the parent windowset has a "Number
                    ' Wide" layout question; without one a single slide is assumed.
                    If Not win.ParentWindowset Is Nothing AndAlso Not win.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing Then
                        numberOfSlidesWide = win.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
                    End If
                    pocketHeightValue = topHeightValue - bottomHeightValue
                    ' Ratio is pocket width over the height between the bottom (B) and top (C)
                    ' values. For example, A=72.5, B=40, C=46, D=60 gives a height of 6 and a
                    ' ratio of 10.
                    ratio = pocketWidthValue / pocketHeightValue
                    ' At a ratio of 8 or more the height comes from the top value less 0.25 (45.75
                    ' in the example); below 8 it is the bottom value plus 0.25. The example with
                    ' Number Wide 2 gives a width of (72.5-0.5)/2 = 36.
                    If ratio >= 8 Then
                        win.Height = topHeightValue - 0.25
                    Else
                        win.Height = bottomHeightValue + 0.25
                    End If
                    win.Width = (widthValue - 0.5) / numberOfSlidesWide
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sash kits relabel the "Frame Size" answer and every windowset dimension whose backend name
    ''' contains "Frame". For example, "Overall Frame Width" becomes "Overall Sash Opening Width",
    ''' and removing "Overall" and trimming leaves "Sash Opening Width".
    ''' </summary>
    Private Sub SetSashKitDimensions(ByVal windowset As ParadigmPlus.AWindowset)
        Dim win As Window
        Dim dim1 As Dimension
        For Each win In windowset.Windows
            If CC_IsSashKit(win) Then
                windowset.KeepGrowVisible = False
                windowset.Dimensions("TipToTip Measurement Type").answers("Frame Size").DisplayName = "Sash Opening"
                For Each dim1 In windowset.Dimensions
                    If dim1.BackendName.Contains("Frame") Then
                        ' The label is rebuilt from the backend name, not the current display
                        ' name, so repeated runs give the same text instead of compounding
                        ' replacements.
                        dim1.DisplayName = Replace(dim1.BackendName, "Frame", "Sash Opening")
                        If dim1.DisplayName.Contains("Overall") Then
                            dim1.DisplayName = Trim(Replace(dim1.DisplayName, "Overall", ""))
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loose component glass follows the sash-kit relabelling with "Glass Size" in place of
    ''' "Frame".
    ''' </summary>
    Private Sub SetLooseComponentGlassDimensions(ByVal windowset As ParadigmPlus.AWindowset)
        Dim win As Window
        Dim dim1 As Dimension
        For Each win In windowset.Windows
            If CC_IsStandAloneComponentPartsGlass(win) Then
                windowset.KeepGrowVisible = False
                windowset.Dimensions("TipToTip Measurement Type").answers("Frame Size").DisplayName = "Glass Size"
                For Each dim1 In windowset.Dimensions
                    If dim1.BackendName.Contains("Frame") Then
                        dim1.DisplayName = Replace(dim1.BackendName, "Frame", "Glass Size")
                        If dim1.DisplayName.Contains("Overall") Then
                            ' Windowsets whose name contains "Custom" keep the "Overall" prefix,
                            ' for example "Overall Glass Size Height"; all others drop it.
                            If Not windowset.Name.Contains("Custom") Then
                                dim1.DisplayName = Trim(Replace(dim1.DisplayName, "Overall", ""))
                            End If
                        End If
                    End If
                Next
            End If
        Next
    End Sub

#End Region

#End Region

End Class
