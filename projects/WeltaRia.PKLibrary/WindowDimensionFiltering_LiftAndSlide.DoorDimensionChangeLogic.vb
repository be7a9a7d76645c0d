' Reacts to dimension edits on a lift-and-slide door and its slab sub-units, keeping glass widths,
' panel sizes, pocket widths, the finish opening and the frame width consistent with each other.
' DoorDimensionChangeLogic and SlabDimensionChangeLogic dispatch on the changed dimension's
' BackendName and call the setters below. Each setter writes its target either directly, followed
' by a Before/DimensionChangeLogic/After cascade, or through TrackDimensionChange with the shared
' CommonConstants._IgnoreUserDimEntry flag raised. In a custom-width door, a slab's glass width
' can be marked sticky; EvenlyDivideGlassWidths then spreads the remaining width over the
' non-sticky slabs only. UpdateDimensions then re-derives the pockets, the slab locations, the
' finish opening and, last, the frame width from those values.
Imports System.Text
Imports TormeVex
Imports TormeVex.GeneralMath
Imports ZALDETIA.Interface
Imports WeltaRia

Partial Public Class WindowDimensionFiltering_LiftAndSlide
    Inherits VSAPKLibrary


#Region "Dimension Change Logic"
    ''' <summary>
    ''' Door-level dispatcher: only the backend names listed below are handled, and any other
    ''' dimension change falls through with no effect.
    ''' </summary>
    Private Sub DoorDimensionChangeLogic(ByVal NewDimension As Dimension, _
                                         ByVal OldDimension As Dimension, _
                                         ByVal window As AWindow)

        Select Case NewDimension.BackendName
            ' A standard width choice is applied as a glass width on every slab first, so the
            ' frame width, slab locations, pockets and finish opening recalculated afterwards
            ' start from the new glass sizes; a "Custom" answer changes nothing here.
            Case "Call Width"
                If NewDimension.CurrentAnswer IsNot Nothing Then
                    Select Case NewDimension.CurrentAnswer.BackendName
                        Case "Custom"
                        Case Else
                            Dim newFrameWidth As Single = NewDimension.CurrentAnswer.FloatValue
                            SetAllGlassWidths(window, newFrameWidth)
                            ' GetFrameWidth's result is pushed into Frame Width with the ignore
                            ' flag raised only for the duration of the call, so the
                            ' dimension-tracking code sees it as set by code rather than typed.
                            Dim FrameWidthdim As Dimension = window.Dimensions("Frame Width")
                            If FrameWidthdim IsNot Nothing Then
                                CommonConstants._IgnoreUserDimEntry = True
                                window.TrackDimensionChange(FrameWidthdim, GetFrameWidth(window))
                                CommonConstants._IgnoreUserDimEntry = False
                            End If
                            ' The three setters run in direct mode (False): each assigns its value
                            ' and runs the change cascade itself, instead of going through
                            ' TrackDimensionChange.
                            CSCalculateSlabLocations(window)
                            SetLeftPocketWidthForStandardUnit(window, False)
                            SetRightPocketWidthForStandardUnit(window, False)
                            SetFinishOpeningForStandardUnit(window, False)
                    End Select
                End If
            Case "Call Height"
                If NewDimension.CurrentAnswer IsNot Nothing Then
                    Select Case NewDimension.CurrentAnswer.BackendName
                        ' With a custom height, Frame Height is only re-tracked with its own
                        ' current value, and only when the call height value did not actually
                        ' change and a positive frame height already exists.
                        Case "Custom"
                            Dim FrameHtDim As Dimension = window.Dimensions("Frame Height")
                            If FrameHtDim IsNot Nothing AndAlso _
                                        NewDimension.Value = OldDimension.Value AndAlso FrameHtDim.Value > 0 Then
                                CommonConstants._IgnoreUserDimEntry = True
                                window.TrackDimensionChange(FrameHtDim, FrameHtDim.Value)
                                CommonConstants._IgnoreUserDimEntry = False
                            End If
                        ' With a standard height answer, its FloatValue becomes the frame height.
                        Case Else
                            Dim FrameHtDim As Dimension = window.Dimensions("Frame Height")
                            If FrameHtDim IsNot Nothing AndAlso _
                                NewDimension.CurrentAnswer IsNot Nothing Then
                                CommonConstants._IgnoreUserDimEntry = True
                                window.TrackDimensionChange(FrameHtDim, NewDimension.CurrentAnswer.FloatValue)
                                CommonConstants._IgnoreUserDimEntry = False
                            End If
                    End Select
                End If
            Case "Custom Pocket Width"
                If NewDimension.CurrentAnswer IsNot Nothing Then
                    Select Case NewDimension.CurrentAnswer.BackendName
                        ' Turning custom pocket widths off ("No") puts both pocket widths back to
                        ' the corner widths; a "Yes" answer takes no action here.
                        Case "No"
                            ResetPocketWidthsFromOffsets(window, True)
                    End Select
                End If

            Case "Frame Width"
                ' Frame width edits only matter for custom-width doors; for standard widths the
                ' Call Width path above already keeps the frame in step.
                If Not CSIsCustomWidth(window) Then Exit Sub

                ' Every slab's sticky glass width is cleared first, so a new frame width is spread
                ' over all panels rather than around widths the user pinned earlier.
                ResetStickyDimensionProperty(window.SubUnits.GetByType(SubUnitTypes.Slab), _
                                             "Glass Width")

                Dim SetFinishOpening As Boolean = False
                Dim SetPocketWidthsFromOffset As Boolean = True

                'Check the Custom Pocket Width Question
                Dim cpw As Dimension = window.Dimensions("Custom Pocket Width")
                ' The custom pocket question is matched on DisplayName "Yes", while the "Custom
                ' Pocket Width" case above matches BackendName "No".
                If cpw IsNot Nothing AndAlso cpw.CurrentAnswer IsNot Nothing AndAlso cpw.CurrentAnswer.DisplayName = "Yes" Then _
                    SetPocketWidthsFromOffset = False

                ' With pockets and automatic pocket widths, glass widths are derived from the
                ' frame width and everything else follows; otherwise the finish opening is taken
                ' from the entered frame width and the glass is redistributed from it.
                If (CSGetPocketCount(window) > 0) Or SetFinishOpening Then
                    If SetPocketWidthsFromOffset Or SetFinishOpening Then
                        Dim newGlassWidth As Single = GetGlassWidthForCustomFrameWidthEntry(window, NewDimension.Value)
                        SetAllGlassWidths(window, newGlassWidth)
                        CSCalculateSlabLocations(window)
                        SetLeftPocketWidthForStandardUnit(window, False)
                        SetRightPocketWidthForStandardUnit(window, False)
                        SetFinishOpeningForStandardUnit(window, False)
                    Else
                        SetFinishOpeningForCustomUnit(window, NewDimension.Value, False)
                        UpdateDimensions(window, Nothing, False)
                    End If
                Else
                    ' No pockets: passing 0 makes SetFinishOpeningForCustomUnit use the window's
                    ' Width as the finish opening.
                    SetFinishOpeningForCustomUnit(window, 0, False)
                    UpdateDimensions(window, Nothing, False)
                End If

            Case "Frame Height"
                SetAllPanelHeightsFromFrameHeight(window)

            ' Only a user-entered finish opening causes a redistribution, and it divides the glass
            ' from the finish opening (True) rather than from the window width; sticky widths are
            ' cleared first so all slabs share it evenly.
            Case "Finish Opening"
                If CSIsUserEnteredDimension(window) Then
                    ResetStickyDimensionProperty(window.SubUnits.GetByType(SubUnitTypes.Slab), _
                                                 "Glass Width")
                    UpdateDimensions(window, Nothing, True)
                End If

            ' A user-entered pocket width changes the frame width, which is rebuilt as pocket
            ' widths plus finish opening through the tracked path.
            Case "Left Pocket Width"
                If CSIsUserEnteredDimension(window) Then UpdateFrameWidthFromDimensions(window, True)

            Case "Right Pocket Width"
                If CSIsUserEnteredDimension(window) Then UpdateFrameWidthFromDimensions(window, True)
        End Select

    End Sub

    ''' <summary>
    ''' Inverts the frame-width formula into one glass width per opening: the frame width minus
    ''' panel deducts, track-end widths on non-pocket sides and per-pocket connector offsets, shared
    ''' by panels plus pockets. Example: frame 120, deducts 6, 2 panels, 1 pocket, track end 2, left
    ''' pocket only, slab connector offset 0.5 doubled to 1, plus 1.875 for "Lift and Slide Door"
    ''' gives 2.875; (120 - (6 + 0 + 2 + 2.875)) / 3 = 36.375. A zero divisor gives Infinity or NaN
    ''' under Single arithmetic, not an exception.
    ''' </summary>
    Private Function GetGlassWidthForCustomFrameWidthEntry(ByVal window As AWindow, _
                                                           ByVal FrameWidth As Single) As Single
        Dim GlassWidth As Single
        GlassWidth = 0

        Dim windowType As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, window)
        Dim totalpaneldeducts As Single = CSGetTotalPanelDeducts(window)
        Dim panelcount As Integer = CSGetPanelCount(window)
        Dim pocketcount As Integer = CSGetPocketCount(window)
        Dim connectorSideByOffset As Single = 0
        Dim LeftPocketOffset As Single = 0
        ' A side that has a pocket contributes no track-end width to the deduction.
        LeftPocketOffset = CSGetTrackEndWidth(window)

        If HasLeftPocket(window) Then LeftPocketOffset = 0
        Dim RightPocketOffset As Single = 0
        RightPocketOffset = CSGetTrackEndWidth(window)

        If HasRightPocket(window) Then RightPocketOffset = 0

        ' Only the first slab's side-by-side connector offset is read, and it is doubled to cover
        ' both sides of the connection.
        Dim ConnectorSideSlabs As WindowList = window.SubUnits.GetByType(SubUnitTypes.Slab)
        If ConnectorSideSlabs.Count > 0 Then
            If ConnectorSideSlabs(0) IsNot Nothing Then
                connectorSideByOffset = CSGetConnectorSideGlassOffset(ConnectorSideSlabs(0), CSConnectorTypes.SideBySide) * 2
            End If
        End If

        ' The product name selects an extra constant: it is always added for "Lift and Slide
        ' Door", added for "Multi Slide Door" only when pockets exist, and other products add
        ' none.
        Select Case windowType
            Case "Lift and Slide Door"
                connectorSideByOffset = connectorSideByOffset + 1.875
            Case "Multi Slide Door"
                If pocketcount > 0 Then connectorSideByOffset = connectorSideByOffset + 3.15625
        End Select

        ' The connector offset is charged once per pocket, and pockets count as openings in the
        ' divisor alongside panels.
        GlassWidth = (FrameWidth - (totalpaneldeducts + LeftPocketOffset + RightPocketOffset + (connectorSideByOffset * pocketcount))) / (panelcount + pocketcount)
        ' Rounding to 5 decimals removes Single noise before the value is written into every slab.
        GlassWidth = System.Math.Round(GlassWidth, 5)

        Return GlassWidth

    End Function


#End Region


#Region "Slab Dimension Change Logic"

    ''' <summary>
    ''' Slab-level dispatcher, called with a slab as window; it works on window.ParentWindow when
    ''' the door has to be rebalanced.
    ''' </summary>
    Private Sub SlabDimensionChangeLogic(ByVal NewDimension As Dimension, _
                                         ByVal OldDimension As Dimension, _
                                         ByVal window As AWindow)

        Select Case NewDimension.BackendName
            Case "Glass Width"
                ' The panel width follows the glass in direct mode before the door properties are
                ' updated, so they see the new slab width.
                SetPanelWidthFromGlassWidth(window, False)
                CSSetDoorDimensioningProperties(NewDimension, OldDimension, window)

                ' Only a user-typed glass width on a custom-width door is pinned as sticky; the
                ' door is then redistributed with this slab as the source panel, so the other
                ' slabs absorb the difference.
                If CSIsCustomWidth(window.ParentWindow) AndAlso CSIsUserEnteredDimension(window) Then
                    CSSetStickyDimensionProperty(window, NewDimension.BackendName, True)
                    UpdateDimensions(window.ParentWindow, window, False)
                End If

            Case "Glass Height"
                SetPanelHeightFromGlassHeight(window)

            ' A slab width change triggers nothing here.
            Case "Slab Width"

            Case "Slab Height"
                SetGlassHeightFromPanelHeight(window)
        End Select

    End Sub

#End Region


#Region "Private Procedures: Dimension Population UtilitYSetters"

    ''' <summary>
    ''' Applies one glass width to every sub-unit that has a "Glass Width" dimension, skipping slabs
    ''' whose width is sticky, so pinned values survive a bulk reset.
    ''' </summary>
    Private Sub SetAllGlassWidths(ByVal ParentWindow As AWindow, _
                                  ByVal Value As Single)

        ' With no sub-units (Nothing or empty) there is nothing to do.
        If ParentWindow.SubUnits Is Nothing OrElse ParentWindow.SubUnits.Count <= 0 Then Exit Sub

        Dim SlabDim As Dimension

        For Each slab As AWindow In ParentWindow.SubUnits
            SlabDim = slab.Dimensions("Glass Width")
            If SlabDim IsNot Nothing Then
                If Not CSIsDimensionSticky(slab, SlabDim.BackendName) Then
                    CommonConstants._IgnoreUserDimEntry = True
                    ' The write happens only while CommonConstants.bResetGlassSize is True; the
                    ' ignore flag is still raised and lowered either way.
                    If CommonConstants.bResetGlassSize Then slab.TrackDimensionChange(SlabDim, Value)
                    CommonConstants._IgnoreUserDimEntry = False
                End If
            End If
        Next slab
    End Sub

    ''' <summary>
    ''' Same loop as SetAllGlassWidths for heights, but without a sticky check and without the
    ''' bResetGlassSize condition, so every slab's glass height is overwritten.
    ''' </summary>
    Private Sub SetAllGlassHeights(ByVal ParentWindow As AWindow, _
                                   ByVal Value As Single)

        If ParentWindow.SubUnits Is Nothing OrElse ParentWindow.SubUnits.Count <= 0 Then Exit Sub

        Dim SlabDim As Dimension

        For Each slab As AWindow In ParentWindow.SubUnits
            SlabDim = slab.Dimensions("Glass Height")
            If SlabDim IsNot Nothing Then
                CommonConstants._IgnoreUserDimEntry = True
                slab.TrackDimensionChange(SlabDim, Value)
                CommonConstants._IgnoreUserDimEntry = False
            End If
        Next slab
    End Sub

    ''' <summary>
    ''' Every slab receives the same panel height, computed once from the door's frame height before
    ''' the loop.
    ''' </summary>
    Private Sub SetAllPanelHeightsFromFrameHeight(ByVal ParentWindow As AWindow)

        Dim SlabDim As Dimension
        Dim PanelHt As Single

        If ParentWindow.SubUnits IsNot Nothing AndAlso ParentWindow.SubUnits.Count > 0 Then

            PanelHt = CSGetPanelHeightFromFrameHeight(ParentWindow)

            For Each slab As AWindow In ParentWindow.SubUnits
                SlabDim = slab.Dimensions("Slab Height")
                If SlabDim IsNot Nothing Then
                    CommonConstants._IgnoreUserDimEntry = True
                    slab.TrackDimensionChange(SlabDim, PanelHt)
                    CommonConstants._IgnoreUserDimEntry = False
                End If
            Next slab
        End If

    End Sub

    ''' <summary>
    ''' Derives the slab width from the slab's current glass width. The mode flag picks a direct
    ''' assignment with a cascade, or a tracked change (the default, True).
    ''' </summary>
    Private Sub SetPanelWidthFromGlassWidth(ByVal SourcePanel As AWindow, _
                                            Optional ByVal SimulateUserDimensionChangeLogic As Boolean = True)
        Dim GlassDim As Dimension = CSGetPanelGlassWidthDimension(SourcePanel)
        Dim panelDim As Dimension = SourcePanel.Dimensions("Slab Width")

        If GlassDim IsNot Nothing AndAlso panelDim IsNot Nothing Then
            Dim PanelWidth As Single = CSGetPanelWidthFromGlassWidth(SourcePanel, GlassDim.Value)
            ' The stored slab width is first rounded down to a 0.03125 step and written back, so
            ' the comparison below is made against the rounded value; for example 36.40 becomes
            ' 36.375.
            panelDim.Value = SharedLibrary.MathHelpers.Round(panelDim.Value, 0.03125, RoundDirection.Down)

            ' The cascade runs only when the value really changes, which stops needless re-entry
            ' into the change logic.
            If panelDim.Value <> PanelWidth Then
                ' In direct mode the same dimension object is passed as both new and old, so
                ' handlers comparing old and new values see no difference.
                If SimulateUserDimensionChangeLogic = False Then
                    panelDim.Value = PanelWidth
                    BeforeWindowDimensionChangeLogic(panelDim, panelDim, SourcePanel)
                    SourcePanel.DimensionChangeLogic(panelDim, panelDim)
                    AfterWindowDimensionChangeLogic(panelDim, panelDim, SourcePanel)
                ElseIf SimulateUserDimensionChangeLogic = True Then
                    CommonConstants._IgnoreUserDimEntry = True
                    SourcePanel.TrackDimensionChange(panelDim, PanelWidth)
                    CommonConstants._IgnoreUserDimEntry = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Derives the slab height from the slab's glass height and always uses the tracked path, never
    ''' the direct cascade.
    ''' </summary>
    Private Sub SetPanelHeightFromGlassHeight(ByVal SourcePanel As AWindow)
        Dim GlassDim As Dimension = CSGetPanelGlassHeightDimension(SourcePanel)
        Dim panelDim As Dimension = SourcePanel.Dimensions("Slab Height")

        If GlassDim IsNot Nothing AndAlso panelDim IsNot Nothing Then
            Dim PanelHeight As Single = CSGetPanelHeightFromGlassHeight(SourcePanel, GlassDim.Value)

            If panelDim.Value <> PanelHeight Then
                CommonConstants._IgnoreUserDimEntry = True
                SourcePanel.TrackDimensionChange(panelDim, PanelHeight)
                CommonConstants._IgnoreUserDimEntry = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of SetPanelWidthFromGlassWidth, deriving the glass width from the slab width, without
    ''' the rounding step.
    ''' </summary>
    Private Sub SetGlassWidthFromPanelWidth(ByVal SourcePanel As AWindow, _
                                            Optional ByVal SimulateUserDimensionChangeLogic As Boolean = True)
        Dim GlassDim As Dimension = CSGetPanelGlassWidthDimension(SourcePanel)
        Dim panelDim As Dimension = SourcePanel.Dimensions("Slab Width")

        If GlassDim IsNot Nothing AndAlso panelDim IsNot Nothing Then
            Dim GlassWidth As Single = CSGetGlassWidthFromPanelWidth(SourcePanel, panelDim.Value)

            If GlassDim.Value <> GlassWidth Then
                If SimulateUserDimensionChangeLogic = False Then
                    GlassDim.Value = GlassWidth
                    BeforeWindowDimensionChangeLogic(GlassDim, GlassDim, SourcePanel)
                    SourcePanel.DimensionChangeLogic(GlassDim, GlassDim)
                    AfterWindowDimensionChangeLogic(GlassDim, GlassDim, SourcePanel)
                ElseIf SimulateUserDimensionChangeLogic = True Then
                    CommonConstants._IgnoreUserDimEntry = True
                    SourcePanel.TrackDimensionChange(GlassDim, GlassWidth)
                    CommonConstants._IgnoreUserDimEntry = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of SetPanelHeightFromGlassHeight: the glass height follows the slab height through
    ''' the tracked path.
    ''' </summary>
    Private Sub SetGlassHeightFromPanelHeight(ByVal SourcePanel As AWindow)
        Dim GlassDim As Dimension = CSGetPanelGlassHeightDimension(SourcePanel)
        Dim panelDim As Dimension = SourcePanel.Dimensions("Slab Height")

        If GlassDim IsNot Nothing AndAlso panelDim IsNot Nothing Then
            Dim GlassHeight As Single = CSGetGlassHeightFromPanelHeight(SourcePanel, panelDim.Value)

            If GlassDim.Value <> GlassHeight Then
                CommonConstants._IgnoreUserDimEntry = True
                SourcePanel.TrackDimensionChange(GlassDim, GlassHeight)
                CommonConstants._IgnoreUserDimEntry = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' For a standard unit, the left pocket width is whatever the left corner width returns; a
    ''' missing dimension means no left pocket to set.
    ''' </summary>
    Private Sub SetLeftPocketWidthForStandardUnit(ByVal ParentWindow As AWindow, _
                                                  Optional ByVal SimulateUserDimensionChangeLogic As Boolean = True)

        Dim LPWDim As Dimension = ParentWindow.Dimensions("Left Pocket Width")
        If LPWDim Is Nothing Then Exit Sub

        ' The True argument is passed the same way by every corner-width call in this class.
        Dim lcw As Single = CSGetLeftCornerWidth(ParentWindow, True)
        If LPWDim.Value <> lcw Then
            If SimulateUserDimensionChangeLogic = False Then
                LPWDim.Value = lcw
                BeforeWindowDimensionChangeLogic(LPWDim, LPWDim, ParentWindow)
                ParentWindow.DimensionChangeLogic(LPWDim, LPWDim)
                AfterWindowDimensionChangeLogic(LPWDim, LPWDim, ParentWindow)
            ElseIf SimulateUserDimensionChangeLogic = True Then
                CommonConstants._IgnoreUserDimEntry = True
                ParentWindow.TrackDimensionChange(LPWDim, lcw)
                CommonConstants._IgnoreUserDimEntry = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Right-side twin of SetLeftPocketWidthForStandardUnit, using the right corner width.
    ''' </summary>
    Private Sub SetRightPocketWidthForStandardUnit(ByVal ParentWindow As AWindow, _
                                                   Optional ByVal SimulateUserDimensionChangeLogic As Boolean = True)

        Dim RPWDim As Dimension = ParentWindow.Dimensions("Right Pocket Width")
        If RPWDim Is Nothing Then Exit Sub

        Dim lcw As Single = CSGetRightCornerWidth(ParentWindow, True)
        If RPWDim.Value <> lcw Then
            If SimulateUserDimensionChangeLogic = False Then
                RPWDim.Value = lcw
                BeforeWindowDimensionChangeLogic(RPWDim, RPWDim, ParentWindow)
                ParentWindow.DimensionChangeLogic(RPWDim, RPWDim)
                AfterWindowDimensionChangeLogic(RPWDim, RPWDim, ParentWindow)
            ElseIf SimulateUserDimensionChangeLogic = True Then
                CommonConstants._IgnoreUserDimEntry = True
                ParentWindow.TrackDimensionChange(RPWDim, lcw)
                CommonConstants._IgnoreUserDimEntry = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' The finish opening of a standard unit is whatever CalcFinishOpeningWidth returns for the
    ''' current state, so call it after slab locations and pockets are updated.
    ''' </summary>
    Private Sub SetFinishOpeningForStandardUnit(ByVal ParentWindow As AWindow, _
                                                Optional ByVal SimulateUserDimensionChangeLogic As Boolean = True)
        Dim FinishOpeningDim As Dimension = ParentWindow.Dimensions("Finish Opening")
        If FinishOpeningDim Is Nothing Then Exit Sub

        Dim FinishOpeningWidth As Single = CalcFinishOpeningWidth(ParentWindow)
        If FinishOpeningDim.Value <> FinishOpeningWidth Then
            If SimulateUserDimensionChangeLogic = False Then
                FinishOpeningDim.Value = FinishOpeningWidth
                BeforeWindowDimensionChangeLogic(FinishOpeningDim, FinishOpeningDim, ParentWindow)
                ParentWindow.DimensionChangeLogic(FinishOpeningDim, FinishOpeningDim)
                AfterWindowDimensionChangeLogic(FinishOpeningDim, FinishOpeningDim, ParentWindow)
            ElseIf SimulateUserDimensionChangeLogic = True Then
                CommonConstants._IgnoreUserDimEntry = True
                ParentWindow.TrackDimensionChange(FinishOpeningDim, FinishOpeningWidth)
                CommonConstants._IgnoreUserDimEntry = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' The finish opening is the frame width minus the widths of the pockets that exist. Example:
    ''' frame 120 with a 15 left pocket and no right pocket gives 105.
    ''' </summary>
    Private Sub SetFinishOpeningForCustomUnit(ByVal ParentWindow As AWindow, _
                                              ByVal FrameWidth As Single, _
                                              Optional ByVal SimulateUserDimensionChangeLogic As Boolean = True)
        Dim FinishOpeningDim As Dimension = ParentWindow.Dimensions("Finish Opening")
        If FinishOpeningDim Is Nothing Then Exit Sub

        Dim FinishOpeningWidth As Single

        ' A positive frame width uses the stored pocket-width dimensions, which the
        ' HasLeftPocket/HasRightPocket checks expect to be present.
        If FrameWidth > 0 Then
            FinishOpeningWidth = FrameWidth
            If HasLeftPocket(ParentWindow) Then FinishOpeningWidth = FinishOpeningWidth - ParentWindow.Dimensions("Left Pocket Width").Value
            If HasRightPocket(ParentWindow) Then FinishOpeningWidth = FinishOpeningWidth - ParentWindow.Dimensions("Right Pocket Width").Value
        ElseIf CSGetPocketCount(ParentWindow) > 0 Then
            FinishOpeningWidth = ParentWindow.Width - CSGetLeftCornerWidth(ParentWindow, True) - CSGetRightCornerWidth(ParentWindow, True)
        Else
            FinishOpeningWidth = ParentWindow.Width
        End If

        If FinishOpeningDim.Value <> FinishOpeningWidth Then
            If SimulateUserDimensionChangeLogic = False Then
                FinishOpeningDim.Value = FinishOpeningWidth
                BeforeWindowDimensionChangeLogic(FinishOpeningDim, FinishOpeningDim, ParentWindow)
                ParentWindow.DimensionChangeLogic(FinishOpeningDim, FinishOpeningDim)
                AfterWindowDimensionChangeLogic(FinishOpeningDim, FinishOpeningDim, ParentWindow)
            ElseIf SimulateUserDimensionChangeLogic = True Then
                CommonConstants._IgnoreUserDimEntry = True
                ParentWindow.TrackDimensionChange(FinishOpeningDim, FinishOpeningWidth)
                CommonConstants._IgnoreUserDimEntry = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the frame width as the sum of the parts. Example: left pocket 10 visible, right
    ''' pocket 10 hidden, finish opening 80 gives a frame width of 90.
    ''' </summary>
    Private Sub UpdateFrameWidthFromDimensions(ByVal ParentWindow As AWindow, _
                                               Optional ByVal SimulateUserDimensionChangeLogic As Boolean = True)
        Dim [dim] As Dimension
        Dim FrameWidth As Single

        [dim] = ParentWindow.Dimensions("Left Pocket Width")
        ' Pocket widths count only while their dimension is visible, so a hidden side adds
        ' nothing.
        If [dim] IsNot Nothing AndAlso [dim].Visible Then FrameWidth = FrameWidth + [dim].Value

        [dim] = ParentWindow.Dimensions("Right Pocket Width")
        If [dim] IsNot Nothing AndAlso [dim].Visible Then FrameWidth = FrameWidth + [dim].Value

        [dim] = ParentWindow.Dimensions("Finish Opening")
        ' The finish opening is added whether visible or not.
        If [dim] IsNot Nothing Then FrameWidth = FrameWidth + [dim].Value

        [dim] = ParentWindow.Dimensions("Frame Width")
        If [dim] IsNot Nothing Then
            ' Writes only on a real difference, so a recomputed value equal to the current one
            ' triggers no cascade.
            If [dim].Value <> FrameWidth Then
                If SimulateUserDimensionChangeLogic = False Then
                    [dim].Value = FrameWidth
                    BeforeWindowDimensionChangeLogic([dim], [dim], ParentWindow)
                    ParentWindow.DimensionChangeLogic([dim], [dim])
                    AfterWindowDimensionChangeLogic([dim], [dim], ParentWindow)
                ElseIf SimulateUserDimensionChangeLogic = True Then
                    CommonConstants._IgnoreUserDimEntry = True
                    ParentWindow.TrackDimensionChange([dim], FrameWidth)
                    CommonConstants._IgnoreUserDimEntry = False
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resets both pocket widths to their corner widths independently; a missing side is skipped
    ''' without affecting the other.
    ''' </summary>
    Private Sub ResetPocketWidthsFromOffsets(ByVal ParentWindow As AWindow, _
                                             Optional ByVal SimulateUserDimensionChangeLogic As Boolean = True)

        Dim LPWDim As Dimension = ParentWindow.Dimensions("Left Pocket Width")
        If LPWDim IsNot Nothing Then
            Dim lcw As Single = CSGetLeftCornerWidth(ParentWindow, True)
            If LPWDim.Value <> lcw Then
                If SimulateUserDimensionChangeLogic = False Then
                    LPWDim.Value = lcw
                    BeforeWindowDimensionChangeLogic(LPWDim, LPWDim, ParentWindow)
                    ParentWindow.DimensionChangeLogic(LPWDim, LPWDim)
                    AfterWindowDimensionChangeLogic(LPWDim, LPWDim, ParentWindow)
                ElseIf SimulateUserDimensionChangeLogic = True Then
                    CommonConstants._IgnoreUserDimEntry = True
                    ParentWindow.TrackDimensionChange(LPWDim, lcw)
                    CommonConstants._IgnoreUserDimEntry = False
                End If
            End If
        End If

        ' The right side is handled exactly like the left, using the right corner width.
        Dim RPWDim As Dimension = ParentWindow.Dimensions("Right Pocket Width")
        If RPWDim IsNot Nothing Then
            Dim RCW As Single = CSGetRightCornerWidth(ParentWindow, True)
            If RPWDim.Value <> RCW Then
                If SimulateUserDimensionChangeLogic = False Then
                    RPWDim.Value = RCW
                    BeforeWindowDimensionChangeLogic(RPWDim, RPWDim, ParentWindow)
                    ParentWindow.DimensionChangeLogic(RPWDim, RPWDim)
                    AfterWindowDimensionChangeLogic(RPWDim, RPWDim, ParentWindow)
                ElseIf SimulateUserDimensionChangeLogic = True Then
                    CommonConstants._IgnoreUserDimEntry = True
                    ParentWindow.TrackDimensionChange(RPWDim, RCW)
                    CommonConstants._IgnoreUserDimEntry = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Order matters: the glass is divided first, then pockets, slab locations and the finish
    ''' opening are recomputed, and the frame width is summed last, from the values just written.
    ''' All later steps use direct mode.
    ''' </summary>
    Private Sub UpdateDimensions(ByVal ParentWindow As AWindow, _
                                 ByVal SourcePanel As AWindow, _
                                 Optional ByVal UseFinishOpeningDimension As Boolean = False)
        Dim GlassWidth As Single


        ' When every slab was sticky, the glass width is not written; the stickiness has just been
        ' cleared, and the remaining steps still run.
        If EvenlyDivideGlassWidths(ParentWindow, SourcePanel, GlassWidth, UseFinishOpeningDimension) Then
            CSSetSlabDimension(ParentWindow, "Glass Width", GlassWidth, True)
        End If

        ResetPocketWidthsFromOffsets(ParentWindow, False)
        CSCalculateSlabLocations(ParentWindow)
        SetFinishOpeningForStandardUnit(ParentWindow, False)
        UpdateFrameWidthFromDimensions(ParentWindow, False)
    End Sub


    ''' <summary>
    ''' Works out the width to share among the non-sticky slabs and returns it through GlassWidth
    ''' ByRef; the result is False only when all of several slabs were sticky.
    ''' </summary>
    Private Function EvenlyDivideGlassWidths(ByVal ParentWindow As AWindow, _
                                             ByVal SourcePanel As AWindow, _
                                             ByRef GlassWidth As Single, _
                                             ByVal UseFinishOpeningDimension As Boolean) As Boolean
        Dim PanelsWidthFromExpAtDefault As Single
        Dim StickyPanelWidths As Single
        Dim PanelCount As Integer
        Dim SlabDim As Dimension
        Dim FrameWidth As Single
        Dim slabs As WindowList = ParentWindow.SubUnits.GetByType(SubUnitTypes.Slab)
        Dim columnName As String
        columnName = "Glass Width"
        Dim stickyCount As Integer

        'Get the total frame width
        If UseFinishOpeningDimension Then
            ' A finish opening that is missing or not positive leaves FrameWidth at 0, so the
            ' division below runs on a zero width.
            If ParentWindow.Dimensions("Finish Opening") IsNot Nothing AndAlso ParentWindow.Dimensions("Finish Opening").Value > 0 Then
                FrameWidth = ParentWindow.Dimensions("Finish Opening").Value
                ' Each pocket adds one panel overlap back in, because the panel sliding into a
                ' pocket reaches past the opening.
                FrameWidth = FrameWidth + (CSGetPocketCount(ParentWindow) * GetPocketToPanelOverlap(ParentWindow, SourcePanel))

                'Checking whether door type has left track end
                If Not HasLeftPocket(ParentWindow) Then

                    ' On the left, corner door types subtract the left corner width and the rest
                    ' subtract a track end; the names matched here put the angle first, while the
                    ' right side below puts it last.
                    Select Case CSGetDoorType(ParentWindow)
                        Case "90 Bypass", "90 Pocket", "135 Bypass", "135 Pocket"
                            FrameWidth = FrameWidth - CSGetLeftCornerWidth(ParentWindow, True)
                        Case Else
                            FrameWidth = FrameWidth - CSGetTrackEndWidth(ParentWindow)
                    End Select

                End If

                If Not HasRightPocket(ParentWindow) Then
                    Select Case CSGetDoorType(ParentWindow)
                        Case "Bypass 90", "Pocket 90", "Bypass 135", "Pocket 135"
                            FrameWidth = FrameWidth - CSGetRightCornerWidth(ParentWindow, True)
                        Case Else
                            FrameWidth = FrameWidth - CSGetTrackEndWidth(ParentWindow)
                    End Select
                End If
            End If
        Else

            ' Without the finish opening, the space starts from the window width less both corner
            ' widths, plus the pocket overlaps.
            FrameWidth = ParentWindow.Width - CSGetLeftCornerWidth(ParentWindow, True) - CSGetRightCornerWidth(ParentWindow, True)
            FrameWidth = FrameWidth + (CSGetPocketCount(ParentWindow) * GetPocketToPanelOverlap(ParentWindow, SourcePanel))
        End If

        ' With no slabs, PanelCount stays 0 and no sticky width is collected.
        If slabs IsNot Nothing AndAlso slabs.Count > 0 Then
            PanelCount = slabs.Count

            ' The sticky count is taken before the loop and is used only to spot the all-sticky
            ' case.
            stickyCount = CSGetStickyDimensionCount(slabs, columnName)

            'Get the total width from sticky panel
            Dim sb As New System.Text.StringBuilder

            For Each slab As AWindow In slabs
                sb.AppendLine("Slab #" & (slabs.IndexOf(slab) + 1) & ": Glass Width is sticky = " & CSIsDimensionSticky(slab, columnName).ToString)

                ' Sticky slabs keep their own glass width: it is taken out of the shared space and
                ' their panel removed from the divisor.
                If CSIsDimensionSticky(slab, columnName) Then
                    SlabDim = slab.Dimensions(columnName)
                    If SlabDim IsNot Nothing Then
                        StickyPanelWidths = StickyPanelWidths + SlabDim.Value
                        PanelCount = PanelCount - 1
                    End If
                End If
            Next slab

            If sb IsNot Nothing AndAlso sb.Length > 0 Then
                DebugWriter.WriteGeneralLog("Sticky Information", sb, True)
            End If

            ' When every one of two or more slabs is sticky, nothing is left to share, so
            ' stickiness is cleared and False is returned; a single sticky slab is not caught
            ' here.
            If slabs.Count > 1 AndAlso slabs.Count = stickyCount Then

                sb = New System.Text.StringBuilder
                'Reset the sticky dimension property
                ResetStickyDimensionProperty(slabs, columnName)

                For Each slab As AWindow In slabs
                    sb.AppendLine("Slab #" & (slabs.IndexOf(slab) + 1) & ": Glass Width is sticky = " & CSIsDimensionSticky(slab, columnName).ToString)
                Next slab

                If sb IsNot Nothing AndAlso sb.Length > 0 Then
                    DebugWriter.WriteGeneralLog("Sticky Information", sb, True)
                End If


                Return False
            End If
        End If

        ' Panel deducts and sticky widths are both removed from the available width before
        ' dividing.
        PanelsWidthFromExpAtDefault = CSGetTotalPanelDeducts(ParentWindow) + StickyPanelWidths

        ' Example: width 100, deducts 4, three slabs with one sticky at 30 gives (100 - 34) / 2 =
        ' 33. With a PanelCount of 0, Single division gives Infinity or NaN.
        GlassWidth = (FrameWidth - PanelsWidthFromExpAtDefault) / PanelCount

        Return True

    End Function

#End Region
End Class
