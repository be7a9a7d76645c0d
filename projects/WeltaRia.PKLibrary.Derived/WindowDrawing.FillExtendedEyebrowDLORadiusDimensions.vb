' Fills the derived radius dimensions of eyebrow-shaped radius DLO windows in a window row, and
' draws simulated-arch DLOs for a wrap once. Both fill routines take the same path. They collect
' the row's radius DLO windows and expand them into glass subunits, measure the row's glass
' extents, and find a drop. They set the overall short side, then copy the overall radius, radius
' type and facing to each subunit and compute its drop, short side and axis values from the
' facing. Locals such as Facing, DLOWidth and DLODrop keep their values from one subunit to the
' next, so the order in which windows are visited affects the results.
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Bitmap
Imports System.Drawing.Drawing2D
Imports TormeVex.CommonFunctions
Imports TormeVex.CommonConstants
Imports TormeVex.Measurement
Imports WeltaRia
Imports ZALDETIA.RenderControl
Imports ZALDETIA.Structures.DrawingConstants
Imports ZALDETIA.Structures.RenderGlobals
Imports ZALDETIA.WindowClassLibrary

Partial Class WindowDrawing
    Inherits GeneratedScript_Drawing


#Region "Fill routines"
#Region "Customer Specific Fill Routines"
    ''' <summary>
    ''' Works on the whole row of the given windowset, not only on that windowset, and uses the
    ''' widest glass of the row as the chord when it derives a radius.
    ''' </summary>
    Private Sub FillExtendedEyebrowDLORadiusDimensions(ByVal SourceWindowset As AWindowset)
        ' Ends without changes when there is no windowset or it is not a radius DLO.
        If SourceWindowset Is Nothing OrElse Not WindowsetIsRadiusDLO(SourceWindowset) Then Exit Sub

        Dim DLOSubunitList As WindowList = Nothing
        ' The row's radius DLO windows. Each one is later expanded on its own into glass subunits.
        Dim DLOList As WindowList = GetDLORadiusWindowsInRow(SourceWindowset, SourceWindowset.ParentWindowGroup, True)
        Dim ClearList As New WindowList

        Dim DrawDimension As Dimension = Nothing
        Dim ArcDimension As Dimension = Nothing
        Dim CurrentAnswer As Answer = Nothing
        Dim RadiusType As String = ""
        ' Extents start at the opposite extremes so that the first glass Min/Max replaces them.
        ' With an empty subunit list they stay at these extremes and the derived widths are
        ' meaningless.
        Dim DOLeft As Single = Single.MaxValue
        Dim DORight As Single = Single.MinValue
        Dim DOTop As Single = Single.MinValue
        Dim DOBottom As Single = Single.MaxValue
        Dim DLOTop As Single = Single.MinValue
        Dim DLOBottom As Single = Single.MaxValue
        Dim DLOLeft As Single = Single.MaxValue
        Dim DLORight As Single = Single.MinValue
        Dim GlassWidth As Single = Single.MinValue

        ' Facing is set only when a subunit has a "DLO Radius Facing" answer. Otherwise the value
        ' from the previous subunit, or Down at the start, is used.
        Dim Facing As FacingTypes = FacingTypes.Down
        Dim DLOWidth As Single = 0
        Dim DLODrop As Single = 0
        Dim DLOShortSide As Single = 0
        Dim MaxDrop As Single = Single.MinValue
        Dim DOWidth As Single = 0
        Dim DOHeight As Single = 0

        Dim DOShortSide As Single = 0
        Dim SharedRadIndexX As Single = 0
        Dim OverallDLOShortSide As Single = 0
        Dim Angle As Double
        Dim ArcAngle As Double
        Dim MainWindow As AWindow = Nothing
        Dim RadiusX As Single
        Dim MaxChordLength As Double : Dim MaxChordArcLength As Double

        ' Expands the row windows into the subunits that carry glass, so the extents below come
        ' from the glass and not from the window frames.
        DLOSubunitList = FindGlassSubunitsWithSimulatedArc(DLOList)

        'Find the full row window set dimensions and the widest glass.
        For Each CurrentWindow As AWindow In DLOSubunitList
            ' Bounding box of all DO glass in the row. Top is the largest StartY+Height and Bottom
            ' the smallest StartY, so Y grows upward.
            For Each WindowsetGlass As Glass In CurrentWindow.glass
                DOLeft = Min(DOLeft, WindowsetGlass.DOStartX)
                DORight = Max(DORight, WindowsetGlass.DOStartX + WindowsetGlass.DOWidth)
                DOBottom = Min(DOBottom, WindowsetGlass.DOStartY)
                DOTop = Max(DOTop, WindowsetGlass.DOStartY + WindowsetGlass.DOHeight)

                GlassWidth = Max(GlassWidth, WindowsetGlass.DOWidth)
            Next WindowsetGlass
        Next CurrentWindow

        DOWidth = DORight - DOLeft
        DOHeight = DOTop - DOBottom
        ' Horizontal centre of the row, for example 60 for glass spanning 0 to 120. The Shared
        ' Radius facing test below compares each subunit's StartX and EndX against it.
        SharedRadIndexX = DOLeft + (DOWidth / 2)

        'Find the drop from the first DLO window that shows one
        For Each CurrentWindow As Window In DLOSubunitList
            ' A dimension is looked up on the subunit first and then on its main window, when
            ' there is one. The same fallback is used for every Drop and Custom Drop lookup.
            MainWindow = GetMainWindow(CurrentWindow)

            DrawDimension = CurrentWindow.Dimensions("Drop")
            If DrawDimension Is Nothing AndAlso MainWindow IsNot Nothing Then DrawDimension = MainWindow.Dimensions("Drop")
            ' Only a visible Drop counts. Its numeric value is read from "Custom Drop", not from
            ' "Drop" itself.
            If DrawDimension IsNot Nothing AndAlso DrawDimension.Visible Then
                DrawDimension = CurrentWindow.Dimensions("Custom Drop")
                If DrawDimension Is Nothing AndAlso MainWindow IsNot Nothing Then DrawDimension = MainWindow.Dimensions("Custom Drop")
                ' A visible Drop with no Custom Drop ends the search, leaving DLODrop at 0.
                If DrawDimension Is Nothing Then Exit For

                DLODrop = DrawDimension.Value
                DLOShortSide = DOHeight - DLODrop
                Exit For
            End If
        Next CurrentWindow
        ' MaxDrop starts at Single.MinValue, so this simply yields the found drop, or 0 when none
        ' was found.
        MaxDrop = Max(MaxDrop, DLODrop)

        'Set the overall DLO short side dimension with the maximum for the width drop.
        ArcDimension = SourceWindowset.Dimensions("Overall DLO Short Side")
        ' Written only when a positive drop was found. Otherwise the stored overall short side is
        ' left untouched.
        If ArcDimension IsNot Nothing AndAlso MaxDrop > 0 Then
            OverallDLOShortSide = DOHeight - MaxDrop
            ArcDimension.Value = OverallDLOShortSide
        End If

        ' Each row window is measured and filled on its own. The row-wide values above (DOWidth,
        ' DOHeight, MaxDrop, SharedRadIndexX) stay fixed for the whole loop.
        For Each RowWindow As AWindow In DLOList 'Cycle through Eyebrow windows in Window Row
            ' Resets the per-window extents and widest glass so that they describe only this row
            ' window's subunits.
            DLOLeft = Single.MaxValue
            DLORight = Single.MinValue
            DLOBottom = Single.MaxValue
            DLOTop = Single.MinValue
            GlassWidth = Single.MinValue
            ClearList.Clear()
            ClearList.Add(RowWindow)
            ' Wraps the single row window in a list because FindGlassSubunitsWithSimulatedArc
            ' takes a list.
            DLOSubunitList = FindGlassSubunitsWithSimulatedArc(ClearList)

            For Each SubunitWindow As AWindow In DLOSubunitList 'Cycle through glass units in Eyebrow window to find larger subunit values
                For Each WindowsetGlass As Glass In SubunitWindow.glass
                    DLOLeft = Min(DLOLeft, WindowsetGlass.DOStartX)
                    DLORight = Max(DLORight, WindowsetGlass.DOStartX + WindowsetGlass.DOWidth)
                    DLOBottom = Min(DLOBottom, WindowsetGlass.DOStartY)
                    DLOTop = Max(DLOTop, WindowsetGlass.DOStartY + WindowsetGlass.DOHeight)

                    GlassWidth = Max(GlassWidth, WindowsetGlass.DOWidth)
                Next WindowsetGlass
            Next SubunitWindow 'End cycle through glass units in Eyebrow window

            ' Every subunit of this row window is filled with the extents of the whole row window,
            ' not with its own.
            For Each CurrentWindow As AWindow In DLOSubunitList  'Cycle through EB windows with larger glass values
                MainWindow = GetMainWindow(CurrentWindow)

                'Fill Dimensionless Radius in eyebrow windows
                ArcDimension = SourceWindowset.Dimensions("Overall DLO Radius")
                DrawDimension = CurrentWindow.Dimensions("DLO Radius")
                If DrawDimension IsNot Nothing AndAlso ArcDimension IsNot Nothing Then
                    ' A positive overall radius is copied into the subunit and used as DLOWidth.
                    ' DLOWidth therefore holds the radius, not a width.
                    If (ArcDimension.Value > 0) Then
                        DrawDimension.Value = ArcDimension.Value
                        DLOWidth = DrawDimension.Value
                    ElseIf DLOShortSide > 0 AndAlso DLODrop > 0 Then
                        ' Radius from drop (sagitta) and half chord: R = (d² + (w/2)²) / (2d). For
                        ' a drop of 10 and a glass width of 40, R = (100 + 400) / 20 = 25. Writing
                        ' it back to the overall radius makes later subunits take the copy branch
                        ' above.
                        DLOWidth = ((DLODrop ^ 2) + ((GlassWidth / 2) ^ 2)) / (2 * DLODrop)
                        DrawDimension.Value = DLOWidth
                        ArcDimension.Value = DLOWidth
                    End If
                End If 'End fill dimensionless radius

                'Fill the window based radius drop
                ArcDimension = SourceWindowset.Dimensions("Overall Radius Type")
                ' Runs only when the windowset has a chosen radius type. Its BackendName is kept
                ' in RadiusType for the drop handling in the Down case.
                If ArcDimension IsNot Nothing AndAlso ArcDimension.CurrentAnswer IsNot Nothing Then
                    RadiusType = ArcDimension.CurrentAnswer.BackendName
                    DrawDimension = CurrentWindow.Dimensions("Radius Type")
                    If DrawDimension IsNot Nothing Then
                        ' The subunit's radius type answer is matched by the windowset answer's
                        ' BackendName and left unchanged when no answer has that name.
                        CurrentAnswer = DrawDimension.Answers(ArcDimension.CurrentAnswer.BackendName)
                        If CurrentAnswer IsNot Nothing Then
                            DrawDimension.CurrentAnswer = CurrentAnswer
                        End If
                    End If

                    DrawDimension = CurrentWindow.Dimensions("DLO Radius Facing")
                    If DrawDimension IsNot Nothing Then
                        CurrentAnswer = Nothing
                        ' Individual Radius leaves the facing answer as it is. Only Shared Radius
                        ' picks a facing from the subunit's place relative to the row centre.
                        Select Case ArcDimension.CurrentAnswer.BackendName
                            Case "Individual Radius"
                            Case "Shared Radius"
                                If SharedRadIndexX > 0 Then
                                    ' With centre 60, a subunit from 0 to 40 faces Left, 40 to 80
                                    ' faces Down and 80 to 120 faces Right. An edge lying exactly
                                    ' on the centre matches no branch and keeps the current
                                    ' answer.
                                    If CurrentWindow.EndX < SharedRadIndexX Then
                                        CurrentAnswer = DrawDimension.Answers(FacingTypes.Left.ToString)
                                    ElseIf CurrentWindow.StartX < SharedRadIndexX AndAlso CurrentWindow.EndX > SharedRadIndexX Then
                                        CurrentAnswer = DrawDimension.Answers(FacingTypes.Down.ToString)
                                    ElseIf CurrentWindow.StartX > SharedRadIndexX AndAlso CurrentWindow.EndX > SharedRadIndexX Then
                                        CurrentAnswer = DrawDimension.Answers(FacingTypes.Right.ToString)
                                    End If
                                End If
                        End Select

                        If CurrentAnswer IsNot Nothing Then
                            DrawDimension.CurrentAnswer = CurrentAnswer
                        End If

                        ' Enum.Parse receives the answer's FloatValue, so the facing answers are
                        ' expected to carry the numeric value of a FacingTypes member.
                        If DrawDimension.CurrentAnswer IsNot Nothing Then Facing = [Enum].Parse(GetType(FacingTypes), DrawDimension.CurrentAnswer.FloatValue)
                    End If
                End If 'Fill the window based radius drop

                ' How far the arc centre lies below the glass bottom: radius minus row height, for
                ' example 25 − 20 = 5.
                DOShortSide = DLOWidth - DOHeight
                Select Case Facing
                    Case FacingTypes.Down 'Fill eyebrow with a down facing radius
                        ' Height of the arc above its centre at the subunit's half width, minus
                        ' the centre offset. With R = 25, a width of 40 and an offset of 5: √(625
                        ' − 400) − 5 = 10, so the drop is 20 − 10 = 10.
                        DLOShortSide = Sqrt((DLOWidth ^ 2) - (((DLORight - DLOLeft) / 2) ^ 2)) - DOShortSide
                        DLODrop = DOHeight - DLOShortSide

                        DrawDimension = CurrentWindow.Dimensions("Drop")
                        If DrawDimension Is Nothing AndAlso MainWindow IsNot Nothing Then DrawDimension = MainWindow.Dimensions("Drop")
                        ' With Individual Radius and a visible Drop, the user's Custom Drop
                        ' replaces the computed drop and short side.
                        If DrawDimension IsNot Nothing AndAlso DrawDimension.Visible AndAlso RadiusType = "Individual Radius" Then
                            DrawDimension = CurrentWindow.Dimensions("Custom Drop")
                            If DrawDimension Is Nothing AndAlso MainWindow IsNot Nothing Then DrawDimension = MainWindow.Dimensions("Custom Drop")
                            If DrawDimension IsNot Nothing Then
                                DLODrop = DrawDimension.Value
                                DLOShortSide = DOHeight - DLODrop
                            End If
                        ElseIf DrawDimension IsNot Nothing Then
                            ' Otherwise the Drop selection defaults to "Custom". A listed answer
                            ' replaces it when its value is at the computed drop or no more than
                            ' 0.0000125 above it. Custom Drop always receives the exact computed
                            ' drop.
                            DrawDimension.CurrentAnswer = DrawDimension.Answers("Custom")
                            For Each CurrentAnswer In DrawDimension.Answers
                                If CurrentAnswer.FloatValue - DLODrop >= 0 AndAlso _
                                CurrentAnswer.FloatValue - DLODrop < 0.0000125 Then
                                    DrawDimension.CurrentAnswer = CurrentAnswer
                                    Exit For
                                End If
                            Next CurrentAnswer
                            DrawDimension = CurrentWindow.Dimensions("Custom Drop")
                            If DrawDimension Is Nothing AndAlso MainWindow IsNot Nothing Then DrawDimension = MainWindow.Dimensions("Custom Drop")
                            If DrawDimension IsNot Nothing Then DrawDimension.Value = DLODrop
                        End If

                        DrawDimension = CurrentWindow.Dimensions("DLO Short Side")
                        If DrawDimension IsNot Nothing Then DrawDimension.Value = DLOShortSide

                    Case FacingTypes.Left, FacingTypes.Right 'Fill eyebrow with an angle facing radius
                        RadiusX = 0
                        ' Angle and ArcAngle depend on row values and the radius. When MaxDrop is
                        ' 0 the division gives infinity in Double arithmetic and Atan returns π/2.
                        Angle = Atan(DOWidth / MaxDrop)
                        ArcAngle = PI / 2 - Asin(Sqrt((GlassWidth ^ 2) + (MaxDrop ^ 2)) / 2 / DLOWidth)
                        MaxChordArcLength = Round(DLOWidth * Sin(ArcAngle - Angle), 10)
                        MaxChordLength = Round(DLOWidth * Cos(ArcAngle - Angle) - DOHeight, 10)

                        'simulated arch end window
                        If Facing = FacingTypes.Left Then
                            ' Left facing: distance from the subunit's right edge to the row
                            ' centre, which is centre − DLORight. For a row from 0 to 120 and a
                            ' subunit from 0 to 40, RadiusX = 60 − 40 = 20.
                            RadiusX = (DOLeft + (DOWidth / 2)) - DLOLeft - (DLORight - DLOLeft)
                        Else
                            ' Right facing: distance from the row centre to the subunit's left
                            ' edge. For a subunit from 80 to 120 in the same row, RadiusX = 80 −
                            ' 60 = 20.
                            RadiusX = DLOLeft - DOLeft - DOWidth / 2
                        End If

                        ' Arc height at the subunit's outer edge (RadiusX plus its width, 60 in
                        ' both examples). With R = 100 and a row height of 40 the offset is 60,
                        ' giving √(10000 − 3600) − 60 = 20.
                        DLOShortSide = Sqrt(DLOWidth ^ 2 - (RadiusX + (DLORight - DLOLeft)) ^ 2) - DOShortSide

                        DrawDimension = CurrentWindow.Dimensions("DLO X-Axis")
                        ' The X- and Y-axis dimensions receive the horizontal distance to the arc
                        ' centre and the centre's offset below the glass.
                        If DrawDimension IsNot Nothing Then DrawDimension.Value = RadiusX

                        DrawDimension = CurrentWindow.Dimensions("DLO Y-Axis")
                        If DrawDimension IsNot Nothing Then DrawDimension.Value = DOShortSide

                        DrawDimension = CurrentWindow.Dimensions("DLO Short Side")
                        If DrawDimension IsNot Nothing Then DrawDimension.Value = DLOShortSide

                End Select 'Fill eyebrow with a down facing/angle facing radius
            Next CurrentWindow 'End cycle through EB windows with larger glass values
        Next RowWindow 'cycle through Eyebrow windows in Window Row 

    End Sub 'End Fill Customer Specific Extended Eyebrow Radius Dimensions

    ''' <summary>
    ''' The quarter-eyebrow variant. It follows the same steps but uses the narrowest glass as the
    ''' chord, can take the drop from a stored overall short side, and places angle-facing subunits
    ''' from the chord geometry below.
    ''' </summary>
    Private Sub FillExtendedQuarterEyebrowDLORadiusDimensions(ByVal SourceWindowset As AWindowset)
        If SourceWindowset Is Nothing OrElse Not WindowsetIsRadiusDLO(SourceWindowset) Then Exit Sub

        Dim DLOSubunitList As WindowList = Nothing
        Dim DLOList As WindowList = GetDLORadiusWindowsInRow(SourceWindowset, SourceWindowset.ParentWindowGroup, True)
        Dim ClearList As New WindowList

        Dim DrawDimension As Dimension = Nothing
        Dim ArcDimension As Dimension = Nothing
        Dim CurrentAnswer As Answer = Nothing
        Dim RadiusType As String = ""
        Dim DOLeft As Single = Single.MaxValue
        Dim DORight As Single = Single.MinValue
        Dim DOTop As Single = Single.MinValue
        Dim DOBottom As Single = Single.MaxValue
        Dim DLOTop As Single = Single.MinValue
        Dim DLOBottom As Single = Single.MaxValue
        Dim DLOLeft As Single = Single.MaxValue
        Dim DLORight As Single = Single.MinValue
        ' Starts at Single.MaxValue because this routine keeps the minimum glass width. The value
        ' is not reset per row window, so it stays the narrowest width seen so far in the row.
        Dim GlassWidth As Single = Single.MaxValue

        Dim Facing As FacingTypes = FacingTypes.Down
        Dim DLOWidth As Single = 0
        Dim DLODrop As Single = 0
        Dim DLOShortSide As Single = 0
        Dim MaxDrop As Single = Single.MinValue
        Dim DOWidth As Single = 0
        Dim DOHeight As Single = 0

        Dim DOShortSide As Single = 0
        Dim SharedRadIndexX As Single = 0
        Dim OverallDLOShortSide As Single = 0
        Dim Angle As Double
        Dim ArcAngle As Double
        Dim MainWindow As AWindow = Nothing
        Dim RadiusX As Single
        Dim MaxChordLength As Double : Dim MaxChordArcLength As Double

        DLOSubunitList = FindGlassSubunitsWithSimulatedArc(DLOList)

        'Find the full row window set dimensions and the narrowest glass.
        For Each CurrentWindow As AWindow In DLOSubunitList
            For Each WindowsetGlass As Glass In CurrentWindow.glass
                DOLeft = Min(DOLeft, WindowsetGlass.DOStartX)
                DORight = Max(DORight, WindowsetGlass.DOStartX + WindowsetGlass.DOWidth)
                DOBottom = Min(DOBottom, WindowsetGlass.DOStartY)
                DOTop = Max(DOTop, WindowsetGlass.DOStartY + WindowsetGlass.DOHeight)

                GlassWidth = Min(GlassWidth, WindowsetGlass.DOWidth)
            Next WindowsetGlass
        Next CurrentWindow

        DOWidth = DORight - DOLeft
        ' No row centre is computed here, so SharedRadIndexX keeps its initial 0.
        DOHeight = DOTop - DOBottom

        'Find the drop from the first DLO window that shows one
        For Each CurrentWindow As Window In DLOSubunitList
            MainWindow = GetMainWindow(CurrentWindow)

            DrawDimension = CurrentWindow.Dimensions("Drop")
            If DrawDimension Is Nothing AndAlso MainWindow IsNot Nothing Then DrawDimension = MainWindow.Dimensions("Drop")
            If DrawDimension IsNot Nothing AndAlso DrawDimension.Visible Then
                DrawDimension = CurrentWindow.Dimensions("Custom Drop")
                If DrawDimension Is Nothing AndAlso MainWindow IsNot Nothing Then DrawDimension = MainWindow.Dimensions("Custom Drop")
                If DrawDimension Is Nothing Then Exit For

                DLODrop = DrawDimension.Value
                DLOShortSide = DOHeight - DLODrop
                Exit For
            End If
        Next CurrentWindow
        ' Yields the found drop, or 0 when no visible drop exists.
        MaxDrop = Max(MaxDrop, DLODrop)

        'Set the overall DLO short side dimension with the maximum for the width drop.
        ArcDimension = SourceWindowset.Dimensions("Overall DLO Short Side")
        If ArcDimension IsNot Nothing AndAlso MaxDrop > 0 Then
            OverallDLOShortSide = DOHeight - MaxDrop
            ArcDimension.Value = OverallDLOShortSide
        ElseIf ArcDimension IsNot Nothing AndAlso ArcDimension.Value >= 0 Then
            OverallDLOShortSide = ArcDimension.Value
            MaxDrop = DOHeight - OverallDLOShortSide
        End If

        For Each RowWindow As AWindow In DLOList 'Cycle through Eyebrow windows in Window Row
            DLOLeft = Single.MaxValue
            DLORight = Single.MinValue
            DLOBottom = Single.MaxValue
            DLOTop = Single.MinValue
            ClearList.Clear()
            ClearList.Add(RowWindow)
            DLOSubunitList = FindGlassSubunitsWithSimulatedArc(ClearList)

            For Each SubunitWindow As AWindow In DLOSubunitList 'Cycle through glass units in Eyebrow window to find larger subunit values
                For Each WindowsetGlass As Glass In SubunitWindow.glass
                    DLOLeft = Min(DLOLeft, WindowsetGlass.DOStartX)
                    DLORight = Max(DLORight, WindowsetGlass.DOStartX + WindowsetGlass.DOWidth)
                    DLOBottom = Min(DLOBottom, WindowsetGlass.DOStartY)
                    DLOTop = Max(DLOTop, WindowsetGlass.DOStartY + WindowsetGlass.DOHeight)

                    GlassWidth = Min(GlassWidth, WindowsetGlass.DOWidth)
                Next WindowsetGlass
            Next SubunitWindow 'End cycle through glass units in Eyebrow window

            For Each CurrentWindow As AWindow In DLOSubunitList  'Cycle through EB windows with larger glass values
                MainWindow = GetMainWindow(CurrentWindow)

                'Fill Dimensionless Radius in eyebrow windows
                ArcDimension = SourceWindowset.Dimensions("Overall DLO Radius")
                DrawDimension = CurrentWindow.Dimensions("DLO Radius")
                If DrawDimension IsNot Nothing AndAlso ArcDimension IsNot Nothing Then
                    If (ArcDimension.Value > 0) Then
                        DrawDimension.Value = ArcDimension.Value
                        DLOWidth = DrawDimension.Value
                    ElseIf DLOShortSide > 0 AndAlso DLODrop > 0 Then
                        DLOWidth = ((DLODrop ^ 2) + ((GlassWidth / 2) ^ 2)) / (2 * DLODrop)
                        DrawDimension.Value = DLOWidth
                        ArcDimension.Value = DLOWidth
                    End If
                End If 'End fill dimensionless radius

                'Fill the window based radius drop
                ArcDimension = SourceWindowset.Dimensions("Overall Radius Type")
                If ArcDimension IsNot Nothing AndAlso ArcDimension.CurrentAnswer IsNot Nothing Then
                    RadiusType = ArcDimension.CurrentAnswer.BackendName
                    DrawDimension = CurrentWindow.Dimensions("Radius Type")
                    If DrawDimension IsNot Nothing Then
                        CurrentAnswer = DrawDimension.Answers(ArcDimension.CurrentAnswer.BackendName)
                        If CurrentAnswer IsNot Nothing Then
                            DrawDimension.CurrentAnswer = CurrentAnswer
                        End If
                    End If

                    DrawDimension = CurrentWindow.Dimensions("DLO Radius Facing")
                    If DrawDimension IsNot Nothing Then
                        CurrentAnswer = Nothing
                        Select Case ArcDimension.CurrentAnswer.BackendName
                            Case "Individual Radius"
                                ' Individual Radius replaces the row extents with this row
                                ' window's own extents. Because DOLeft and the other row values
                                ' are not restored, later subunits and row windows also see them.
                                DOLeft = DLOLeft
                                DORight = DLORight
                                DOWidth = DLORight - DLOLeft
                                DOHeight = DLOTop - DLOBottom
                            Case "Shared Radius"
                                ' Shared Radius uses the full row width as the chord instead of
                                ' the narrowest glass.
                                GlassWidth = DOWidth
                                ' Since SharedRadIndexX stays 0 in this routine, this test fails
                                ' and the facing answer is left as it was.
                                If SharedRadIndexX > 0 Then
                                    If CurrentWindow.EndX < SharedRadIndexX Then
                                        CurrentAnswer = DrawDimension.Answers(FacingTypes.Left.ToString)
                                    ElseIf CurrentWindow.StartX < SharedRadIndexX AndAlso CurrentWindow.EndX > SharedRadIndexX Then
                                        CurrentAnswer = DrawDimension.Answers(FacingTypes.Down.ToString)
                                    ElseIf CurrentWindow.StartX > SharedRadIndexX AndAlso CurrentWindow.EndX > SharedRadIndexX Then
                                        CurrentAnswer = DrawDimension.Answers(FacingTypes.Right.ToString)
                                    End If
                                End If
                        End Select

                        If CurrentAnswer IsNot Nothing Then
                            DrawDimension.CurrentAnswer = CurrentAnswer
                        End If

                        If DrawDimension.CurrentAnswer IsNot Nothing Then Facing = [Enum].Parse(GetType(FacingTypes), DrawDimension.CurrentAnswer.FloatValue)
                    End If
                End If 'Fill the window based radius drop

                DOShortSide = DLOWidth - DOHeight
                Select Case Facing
                    Case FacingTypes.Down 'Fill eyebrow with a down facing radius
                        DLOShortSide = Sqrt((DLOWidth ^ 2) - (((DLORight - DLOLeft) / 2) ^ 2)) - DOShortSide
                        DLODrop = DOHeight - DLOShortSide

                        DrawDimension = CurrentWindow.Dimensions("Drop")
                        If DrawDimension Is Nothing AndAlso MainWindow IsNot Nothing Then DrawDimension = MainWindow.Dimensions("Drop")
                        If DrawDimension IsNot Nothing AndAlso DrawDimension.Visible AndAlso RadiusType = "Individual Radius" Then
                            DrawDimension = CurrentWindow.Dimensions("Custom Drop")
                            If DrawDimension Is Nothing AndAlso MainWindow IsNot Nothing Then DrawDimension = MainWindow.Dimensions("Custom Drop")
                            If DrawDimension IsNot Nothing Then
                                DLODrop = DrawDimension.Value
                                DLOShortSide = DOHeight - DLODrop
                            End If
                        ElseIf DrawDimension IsNot Nothing Then
                            DrawDimension.CurrentAnswer = DrawDimension.Answers("Custom")
                            For Each CurrentAnswer In DrawDimension.Answers
                                If CurrentAnswer.FloatValue - DLODrop >= 0 AndAlso _
                                CurrentAnswer.FloatValue - DLODrop < 0.0000125 Then
                                    DrawDimension.CurrentAnswer = CurrentAnswer
                                    Exit For
                                End If
                            Next CurrentAnswer
                            DrawDimension = CurrentWindow.Dimensions("Custom Drop")
                            If DrawDimension Is Nothing AndAlso MainWindow IsNot Nothing Then DrawDimension = MainWindow.Dimensions("Custom Drop")
                            If DrawDimension IsNot Nothing Then DrawDimension.Value = DLODrop
                        End If

                        DrawDimension = CurrentWindow.Dimensions("DLO Short Side")
                        If DrawDimension IsNot Nothing Then DrawDimension.Value = DLOShortSide

                    Case FacingTypes.Left, FacingTypes.Right 'Fill eyebrow with an angle facing radius
                        RadiusX = 0
                        ' The diagonal from the row width and MaxDrop is treated as a chord. For a
                        ' width of 40, a drop of 30 and R = 50, the chord is 50, Angle = atan(4/3)
                        ' and ArcAngle = π/2 − asin(0.5) = π/3. If the chord exceeds twice the
                        ' radius, Asin returns NaN and every value derived from it is NaN.
                        Angle = Atan(DOWidth / MaxDrop)
                        ArcAngle = PI / 2 - Asin(Sqrt((DOWidth ^ 2) + (MaxDrop ^ 2)) / 2 / DLOWidth)
                        ' R·sin and R·cos of (ArcAngle − Angle) split the radius into horizontal
                        ' and vertical parts. Height is subtracted from the vertical part, and
                        ' both results are rounded to 10 decimal places.
                        MaxChordArcLength = Round(DLOWidth * Sin(ArcAngle - Angle), 10)
                        MaxChordLength = Round(DLOWidth * Cos(ArcAngle - Angle) - DOHeight, 10)

                        If Facing = FacingTypes.Left Then
                            ' Left facing simplifies to MaxChordArcLength + GlassWidth − (DLORight
                            ' − DLOLeft), so it depends on the widths and not on the subunit's
                            ' position.
                            RadiusX = MaxChordArcLength + DLOLeft + GlassWidth - DLOLeft - (DLORight - DLOLeft)
                        Else
                            ' Right facing adds the subunit's offset from the row's left edge to
                            ' the horizontal part.
                            RadiusX = MaxChordArcLength + DLOLeft - DOLeft
                        End If
                        ' Arc height at RadiusX plus the subunit width, measured from the vertical
                        ' offset MaxChordLength rather than from radius minus height.
                        DLOShortSide = Sqrt(DLOWidth ^ 2 - (RadiusX + (DLORight - DLOLeft)) ^ 2) - MaxChordLength

                        DrawDimension = CurrentWindow.Dimensions("DLO X-Axis")
                        If DrawDimension IsNot Nothing Then DrawDimension.Value = RadiusX

                        DrawDimension = CurrentWindow.Dimensions("DLO Y-Axis")
                        ' The Y axis receives the rounded vertical part computed above, not
                        ' DOShortSide as in the extended eyebrow routine.
                        If DrawDimension IsNot Nothing Then DrawDimension.Value = MaxChordLength

                        DrawDimension = CurrentWindow.Dimensions("DLO Short Side")
                        If DrawDimension IsNot Nothing Then DrawDimension.Value = DLOShortSide

                End Select 'Fill eyebrow with a down facing/angle facing radius
            Next CurrentWindow 'End cycle through EB windows with larger glass values
        Next RowWindow 'cycle through Eyebrow windows in Window Row 

    End Sub

    ''' <summary>
    ''' Draws every radius DLO window in the wrap, but only when the given window is the last one in
    ''' the wrap's list, so the wrap is drawn once.
    ''' </summary>
    Private Sub DrawSimulatedArchDLO(ByVal SourceWindow As AWindow, ByVal sourceWrap As AVSAWrapping)
        Dim CurrentWindow As AWindow
        ' Ends on a missing wrap or window, or when the window is not the wrap's last entry.
        If sourceWrap Is Nothing OrElse SourceWindow Is Nothing OrElse _
            sourceWrap.Windows(sourceWrap.Windows.Count - 1) IsNot SourceWindow Then Exit Sub

        'Draw Unibody DLO
        For Each CurrentWindow In sourceWrap.Windows
            If Not WindowIsRadiusDLO(CurrentWindow) Then Continue For
            ' Calls the single-argument DrawSimulatedArchDLO for each radius DLO. Windows that are
            ' not radius DLOs are skipped.
            DrawSimulatedArchDLO(CurrentWindow)
        Next CurrentWindow
    End Sub


#End Region

#End Region
End Class
