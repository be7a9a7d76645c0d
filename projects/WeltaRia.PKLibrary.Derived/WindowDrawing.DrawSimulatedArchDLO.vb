Imports System.Math
Imports System.Drawing
Imports System.Drawing.Color

Imports ZALDETIA.Controls.RenderControl
Imports ZALDETIA.Controls.RenderControl.Primes

Imports WeltaRia.PKLibrary.Common
Imports WeltaRia.PKLibrary.Drawing
Imports WeltaRia.Interface
Imports WeltaRia.Interface.Primes


Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing


#Region "AWindow level Drawing"

#Region "Simulated Componoent Arch DLO"
    Private Sub DrawSimulatedArchDLO(ByVal SourceWindow As AWindow)
        Dim glassSubUnits As WindowList = Nothing

        'Check to see if there are segmented subunits that we need to update
        glassSubUnits = FindGlassSubunitsWithSimulatedArc(SourceWindow)

        ' Nothing is redrawn when no glass subunit carries a simulated arc.
        If glassSubUnits Is Nothing OrElse glassSubUnits.Count <= 0 Then
            Return
        End If

        '----------
        'This Drawing Function handles any subunits that are Rectangular with/without a round, people need
        'to really look for the nitty gritty details before editing anything so that we don't break other stuff.
        '----------

        Dim newRegionLines As New List(Of DrawRegion.RegionLine)
        'build list of all windows, because we will need to draw the frame for each of the dlo windows
        Dim winRadiusList As WindowList
        Dim tempWindowGeomList As WindowList
        Dim glassDLOLayers As List(Of String) ' list of layers that have to do with DLO stuff for this window
        Dim frameLayers As List(Of String)
        Dim glassLayers As List(Of String)
        'we need to keep adding to each list so we only search for the layers once, instead of the layers each time the window has changed
        Dim dloLayerNames As List(Of String)
        Dim glassLayerNames As List(Of String)
        Dim frameLayerNames As List(Of String)

        Dim foundDLOPrime As DrawRegion = Nothing
        Dim foundPrimes As List(Of DrawRegion) = Nothing
        Dim foundLayerPrime As DrawRegion
        Dim mainDLORegionLines As List(Of DrawRegion.RegionLine)
        Dim mainGlassRegionLines As List(Of DrawRegion.RegionLine)
        Dim mainFrameRegionLines As List(Of DrawRegion.RegionLine)
        Dim workingRegionLines As List(Of DrawRegion.RegionLine)
        Dim workingGlass As Glass
        Dim workingSegs As SegmentList
        Dim measure As Dimension
        Dim currentAnswer As Answer

        ' The sentinels make the first Min and Max comparison always take the real coordinate.
        Dim mainDLOLeftMostX As Single = Single.MaxValue
        Dim mainDLORightMostX As Single = Single.MinValue
        Dim mainDLOTopMostY As Single = Single.MinValue
        Dim mainDLOBottomMostY As Single = Single.MaxValue
        Dim mainGlassLeftMostX As Single = Single.MaxValue
        Dim mainGlassRightMostX As Single = Single.MinValue
        Dim mainGlassTopMostY As Single = Single.MinValue
        Dim mainGlassBottomMostY As Single = Single.MaxValue
        Dim mainFrameLeftMostX As Single = Single.MaxValue
        Dim mainFrameRightMostX As Single = Single.MinValue
        Dim mainFrameTopMostY As Single = Single.MinValue
        Dim mainFrameBottomMostY As Single = Single.MaxValue

        Dim dlohorizontal As Single = 0
        Dim dlovertical As Single = 0
        Dim horizontal As Single = 0
        Dim vertical As Single = 0
        Dim xAxis As Single = 0
        Dim yAxis As Single = 0
        Dim radius As Single = 0
        Dim arcOffset As Single = 0
        Dim travel As Single = 0
        Dim centerY As Single = 0
        Dim arcStartAngle As Single = 0
        Dim arcSwingAngle As Single = 0

        Dim newWindowShape As WindowTypes = Nothing
        Dim newWindowFacing As FacingTypes = FacingTypes.parmDown

        Dim DLORadius As Single = 0
        Dim DLOXaxis As Single = 0
        Dim DLOYaxis As Single = 0

        Dim lowerWindow As AWindow
        ' This is used for every "does the arc meet this edge" test, because the Sqrt results
        ' rarely match exactly.
        Const DrawingTolerance As Double = 0.0000125 ' Used to help compare values due to floating point errors
        Dim startAngle As Single = 0
        Dim endAngle As Single = 0
        Dim swingAngle As Single = 0

        winRadiusList = New WindowList()
        Dim IndividualRadius As Boolean = False

        'update an array of the dlo/glass/frame layer names so that we always know if we are drawing in the right layers
        glassDLOLayers = New List(Of String)(1)
        glassLayers = New List(Of String)(1)
        frameLayers = New List(Of String)(1)

        foundLayerPrime = Nothing
        workingRegionLines = Nothing

        mainDLORegionLines = New List(Of DrawRegion.RegionLine)
        mainGlassRegionLines = New List(Of DrawRegion.RegionLine)
        mainFrameRegionLines = New List(Of DrawRegion.RegionLine)

        'cycle through all the sub units to draw the TDL DLO
        workingGlass = Nothing
        workingSegs = Nothing
        measure = Nothing
        currentAnswer = Nothing
        dloLayerNames = New List(Of String)(1)
        glassLayerNames = New List(Of String)(1)
        frameLayerNames = New List(Of String)(1)
        lowerWindow = Nothing

        'Actually start the generation.
        For Each lowerWindow In glassSubUnits

            measure = lowerWindow.Dimensions("Radius Type")

            ' The flag is never reset inside the loop, so once it is set, every later subunit
            ' takes the row path.
            If Not measure Is Nothing AndAlso Not measure.CurrentAnswer Is Nothing Then
                If measure.CurrentAnswer.BackendName <> "Individual Radius" Then
                    IndividualRadius = True
                End If
            End If

            If IndividualRadius Then
                'it is set to Row Radius so we need to creator other objects for the other glass windows in this window...
                winRadiusList = GetDLORadiusWindowsInRow(SourceWindow)
            Else
                winRadiusList.Add(SourceWindow)
            End If

            ' This first sweep only gathers line lists from every window involved. The drawing
            ' happens in the second sweep below.
            For Each individualOurwindow As AWindow In winRadiusList

                tempWindowGeomList = FindGlassSubunitsWithSimulatedArc(individualOurwindow)

                For Each glassSubUnit As AWindow In tempWindowGeomList

                    'find the layer names for these windows (do this here so we aren't wasting time when the window has no dlo's)
                    GetLayerNames(glassSubUnit, glassDLOLayers, glassLayers, frameLayers)

                    'find the primes draw regions in these layers
                    foundPrimes = FindLayerPrimes(individualOurwindow, glassDLOLayers)
                    ' find their region lines
                    If Not foundPrimes Is Nothing AndAlso foundPrimes.Count > 0 Then
                        For Each foundLayerPrime In foundPrimes
                            'get the list of lines from thing
                            mainDLORegionLines.AddRange(FindDrawRegionLines(foundLayerPrime))
                        Next
                    End If

                    foundPrimes = FindLayerPrimes(individualOurwindow, glassLayers)
                    ' find their region lines
                    If Not foundPrimes Is Nothing AndAlso foundPrimes.Count > 0 Then
                        ' but right now assume one prime...
                        For Each foundLayerPrime In foundPrimes
                            'get the list of lines from thing
                            mainGlassRegionLines.AddRange(FindDrawRegionLines(foundLayerPrime))
                        Next
                    End If

                    'find the primes draw regions in these layers
                    foundPrimes = FindLayerPrimes(individualOurwindow, frameLayers)
                    ' find their region lines
                    If Not foundPrimes Is Nothing AndAlso foundPrimes.Count > 0 Then
                        For Each foundLayerPrime In foundPrimes
                            'get the list of lines from thing
                            mainFrameRegionLines.AddRange(FindDrawRegionLines(foundLayerPrime))
                        Next
                    End If
                Next glassSubUnit
            Next individualOurwindow
        Next lowerWindow

        For Each lowerWindow In glassSubUnits
            For Each workingGlass In lowerWindow.glass
                measure = lowerWindow.Dimensions("DLO Radius Facing")
                If Not measure Is Nothing AndAlso Not measure.CurrentAnswer Is Nothing Then
                    ' The stored number is parsed as an enum value. The last facing read is kept
                    ' when a subunit has no answer, and the initial value is parmDown.
                    newWindowFacing = System.Enum.Parse(GetType(FacingTypes), measure.CurrentAnswer.FloatValue)
                End If
                measure = lowerWindow.Dimensions("DLO Radius")
                ' A missing or non-positive radius keeps the value from the previous glass, or 0
                ' on the first one, and every arc formula divides by it.
                If Not measure Is Nothing AndAlso measure.Value > 0 Then
                    DLORadius = measure.Value
                End If
                measure = lowerWindow.Dimensions("DLO X-Axis")
                If Not measure Is Nothing Then
                    DLOXaxis = measure.Value
                End If
                measure = lowerWindow.Dimensions("DLO Y-Axis")
                If Not measure Is Nothing Then
                    DLOYaxis = measure.Value
                End If
                dloLayerNames.Clear()
                glassLayerNames.Clear()
                GetLayerNames(lowerWindow, dloLayerNames, glassLayerNames, frameLayerNames)
                ' Pass 0 handles the daylight opening, pass 1 the glass and pass 2 the frame.
                ' Later passes rely on the bounds and shape left by earlier ones, so the order
                ' cannot change.
                For i As Integer = 0 To 2
                    foundDLOPrime = Nothing
                    Select Case i 'loop thru the dlo, glass, frame layers
                        Case 0
                            workingRegionLines = mainDLORegionLines
                            foundPrimes = FindLayerPrimes(SourceWindow, dloLayerNames)
                        Case 1
                            'keep the bounds found in the first pass
                            mainFrameLeftMostX = mainGlassLeftMostX
                            mainFrameRightMostX = mainGlassRightMostX
                            mainFrameTopMostY = mainGlassTopMostY
                            mainFrameBottomMostY = mainGlassBottomMostY
                            workingRegionLines = mainGlassRegionLines
                            foundPrimes = FindLayerPrimes(SourceWindow, glassLayerNames)
                        Case 2
                            workingRegionLines = mainFrameRegionLines
                            foundPrimes = FindLayerPrimes(SourceWindow, frameLayerNames)
                    End Select

                    If Not foundPrimes Is Nothing AndAlso foundPrimes.Count > 0 Then
                        newRegionLines.Clear()
                        ' but right now assume one prime...
                        For Each foundDLOPrime In foundPrimes
                            'get the list of lines from thing
                            newRegionLines.AddRange(FindDrawRegionLines(foundDLOPrime))
                        Next
                        ' Only a region that is still four straight lines (a plain rectangle) is
                        ' reshaped. Once an arc replaces its top, FindDrawRegionLines skips the
                        ' arc and returns three lines or fewer, so the same region is skipped on
                        ' any later glass of this subunit.
                        If Not newRegionLines Is Nothing AndAlso newRegionLines.Count = 4 Then
                            GetBoundingBoxLocations(newRegionLines, mainGlassLeftMostX, mainGlassRightMostX, _
                                                    mainGlassTopMostY, mainGlassBottomMostY)
                            'before changing any glass segment stuff, get the overall location of the DLO window in the frame
                            horizontal = mainGlassRightMostX - mainGlassLeftMostX
                            ' Y grows upward here: the top is the largest Y, so vertical is top
                            ' minus bottom.
                            vertical = mainGlassTopMostY - mainGlassBottomMostY

                            ' workingRegionLines is the combined list from the first sweep, so
                            ' this box can span several windows.
                            GetBoundingBoxLocations(workingRegionLines, mainDLOLeftMostX, mainDLORightMostX, _
                                                    mainDLOTopMostY, mainDLOBottomMostY)
                            dlohorizontal = mainDLORightMostX - mainDLOLeftMostX
                            dlovertical = mainDLOTopMostY - mainDLOBottomMostY

                            Select Case i
                                Case 0
                                        'must have set dialog to say that the frame and dlo will always be the same radius (a segment that is an arc))
                                    radius = DLORadius
                                    xAxis = DLOXaxis
                                    yAxis = DLOYaxis
                                Case 1, 2
                                    ' Growing the radius by the gap between this layer's top and
                                    ' the DLO top keeps the arc concentric with the DLO arc. For
                                    ' example, DLO radius 30, DLO top 50 and glass top 50.5 give
                                    ' radius 30.5, and centerY = 50.5 - 30.5 = 20 = 50 - 30.
                                    radius = DLORadius + (mainGlassTopMostY - mainFrameTopMostY)
                                    Select Case newWindowFacing
                                        Case FacingTypes.parmRight
                                            ' This keeps the centre X (travel = right + xAxis) at
                                            ' the same place as the DLO arc's centre. For a down
                                            ' facing the value is left unchanged because that
                                            ' branch does not read xAxis.
                                            xAxis = DLOXaxis - (mainGlassRightMostX - mainFrameRightMostX)
                                        Case FacingTypes.parmLeft
                                            xAxis = DLOXaxis + (mainGlassLeftMostX - mainFrameLeftMostX)
                                    End Select
                                    ' With centerY = bottom - yAxis, this keeps the arc centre at
                                    ' the DLO centre's height. For example, DLO Y-Axis 10, DLO
                                    ' bottom 0 and glass bottom -0.5 give yAxis 9.5, and the
                                    ' centre stays at -10.
                                    yAxis = DLOYaxis + mainGlassBottomMostY - mainFrameBottomMostY

                            End Select


                            'create daylight shape based on our dimensions
                            Select Case newWindowFacing
                                Case FacingTypes.parmDown
                                    travel = mainGlassLeftMostX + horizontal / 2
                                    arcOffset = horizontal / 2
                                    centerY = mainGlassTopMostY - radius
                                    ' arcStartAngle holds a Y value here: the height where the
                                    ' circle crosses both side edges. For example, width 40, top
                                    ' 30 and radius 25 give centerY 5, and sqrt(625 - 400) + 5 =
                                    ' 20. The radius must be at least half the width, or Sqrt and
                                    ' Acos return NaN.
                                    arcStartAngle = Math.Sqrt((radius ^ 2) - (arcOffset ^ 2)) + centerY
                                    arcSwingAngle = vertical + mainGlassBottomMostY
                                    ' Acos returns radians. With half width 20 and radius 25 this
                                    ' gives start 0.6435, end 2.4981 and swing 1.8546, an arc
                                    ' symmetric about the top centre.
                                    startAngle = Acos(horizontal / 2 / radius)
                                    endAngle = PI - Acos(arcOffset / radius)
                                    swingAngle = endAngle - startAngle

                                    Select Case i
                                        Case 0, 1   'Only update dlo and glass.
                                            foundDLOPrime.RegionItems.Clear()
                                            ' Side lines are only needed when the arc meets the
                                            ' sides above the bottom. Otherwise the arc itself
                                            ' runs down to the bottom corners.
                                            If arcStartAngle > mainGlassBottomMostY Then
                                                foundDLOPrime.AddLine(mainGlassLeftMostX, mainGlassBottomMostY, mainGlassLeftMostX, arcStartAngle)
                                            End If
                                            foundDLOPrime.AddArc(travel, centerY, radius, startAngle, swingAngle)
                                            If arcStartAngle > mainGlassBottomMostY Then
                                                foundDLOPrime.AddLine(mainGlassRightMostX, arcStartAngle, mainGlassRightMostX, mainGlassBottomMostY)
                                            End If
                                            ' The items are added in a single loop order: left
                                            ' side up, arc, right side down, then the bottom back
                                            ' to the start. UpdateDrawingSegments copies them in
                                            ' this order, so reordering breaks the continuous
                                            ' outline.
                                            foundDLOPrime.AddLine(mainGlassRightMostX, mainGlassBottomMostY, mainGlassLeftMostX, mainGlassBottomMostY)
                                    End Select

                                Case FacingTypes.parmRight
                                    ' The arc centre lies xAxis beyond the right edge and yAxis
                                    ' below the bottom. For example, left 0, right 20, bottom 0,
                                    ' xAxis 5, yAxis 10 and radius 40 give centre (25, -10), a
                                    ' left-edge crossing at 21.22 and a right-edge crossing at
                                    ' 29.69.
                                    travel = mainGlassRightMostX + xAxis
                                    arcOffset = travel - mainGlassLeftMostX
                                    centerY = -yAxis + mainGlassBottomMostY

                                    ' arcStartAngle is the crossing height at the far (left) edge,
                                    ' and arcSwingAngle is the height at the near (right) edge.
                                    ' The radius must be at least arcOffset, or the Sqrt gives
                                    ' NaN.
                                    arcStartAngle = Math.Sqrt((radius ^ 2) - (arcOffset ^ 2)) + centerY
                                    arcSwingAngle = Math.Sqrt((radius ^ 2) - (xAxis ^ 2)) + centerY
                                    startAngle = PI - Acos(xAxis / radius)
                                    endAngle = PI - Acos(arcOffset / radius)
                                    swingAngle = endAngle - startAngle

                                    Select Case i
                                        Case 0, 1
                                            foundDLOPrime.RegionItems.Clear()
                                            ' The left side is left out when the arc already
                                            ' reaches the bottom at the left edge. The tolerance
                                            ' absorbs Single rounding so that a near-zero stub
                                            ' line is not drawn.
                                            If Abs(arcStartAngle - mainGlassBottomMostY) > DrawingTolerance Then
                                                foundDLOPrime.AddLine(mainGlassLeftMostX, mainGlassBottomMostY, _
                                                                      mainGlassLeftMostX, arcStartAngle)
                                            End If
                                            foundDLOPrime.AddArc(travel, centerY, radius, startAngle, swingAngle)
                                            foundDLOPrime.AddLine(mainGlassRightMostX, arcSwingAngle, _
                                                                  mainGlassRightMostX, mainGlassBottomMostY)
                                            foundDLOPrime.AddLine(mainGlassRightMostX, mainGlassBottomMostY, _
                                                             mainGlassLeftMostX, mainGlassBottomMostY)
                                    End Select
                                Case FacingTypes.parmLeft
                                    ' This mirrors the right facing: the centre sits xAxis left of
                                    ' the left edge. arcSwingAngle is then the left-edge height
                                    ' and arcStartAngle the right-edge height. With the same
                                    ' numbers the left edge is 29.69 and the right edge 21.22.
                                    travel = mainGlassLeftMostX - xAxis
                                    arcOffset = mainGlassRightMostX - travel
                                    centerY = -yAxis + mainGlassBottomMostY

                                    arcStartAngle = Math.Sqrt((radius ^ 2) - (arcOffset ^ 2)) + centerY
                                    arcSwingAngle = Math.Sqrt((radius ^ 2) - (xAxis ^ 2)) + centerY
                                    ' For example, arcOffset 25, xAxis 5 and radius 40 give start
                                    ' 0.8957, end 1.4455 and swing 0.5498 radians.
                                    startAngle = Acos(arcOffset / radius)
                                    endAngle = Acos(xAxis / radius)
                                    swingAngle = endAngle - startAngle


                                    Select Case i
                                        Case 0, 1
                                            foundDLOPrime.RegionItems.Clear()
                                            foundDLOPrime.AddLine(mainGlassLeftMostX, mainGlassBottomMostY, _
                                                         mainGlassLeftMostX, arcSwingAngle)
                                            foundDLOPrime.AddArc(travel, centerY, radius, startAngle, swingAngle)

                                            If Abs(arcStartAngle - mainGlassBottomMostY) > DrawingTolerance Then
                                                foundDLOPrime.AddLine(mainGlassRightMostX, arcStartAngle, _
                                                                      mainGlassRightMostX, mainGlassBottomMostY)
                                            End If
                                            foundDLOPrime.AddLine(mainGlassRightMostX, mainGlassBottomMostY, _
                                                             mainGlassLeftMostX, mainGlassBottomMostY)

                                    End Select
                            End Select
                            'Determine the glass shape and facing.
                            Select Case i
                                ' The shape is classified only from the DLO pass. The glass pass
                                ' (case 1) stores this same value, even though its own crossing
                                ' heights differ.
                                Case 0        ' only want it the first time (the main glass)
                                    Select Case newWindowFacing
                                        Case FacingTypes.parmLeft, FacingTypes.parmRight
                                            newWindowShape = WindowTypes.parmOther
                                            ' arcStartAngle equals centerY only when the Sqrt term
                                            ' is zero, which means the circle is tangent to the
                                            ' far edge (radius equals arcOffset).
                                            If Abs(arcStartAngle - centerY) < DrawingTolerance Then
                                                'we have made the outside of the glass curve down
                                                If arcStartAngle > mainGlassBottomMostY Then
                                                    newWindowShape = WindowTypes.parmSDH
                                                Else
                                                    ' This is an exact Single comparison. A radius that
                                                    ' differs from the width by rounding leaves the
                                                    ' shape as parmOther.
                                                    If radius = horizontal Then
                                                        newWindowShape = WindowTypes.parmSDF
                                                    End If
                                                End If
                                            Else
                                                ' we have made the outside of the glass look like an Arch
                                                If Abs(arcStartAngle - mainGlassBottomMostY) < DrawingTolerance Then
                                                    newWindowShape = WindowTypes.parmQuarterArch
                                                End If
                                            End If

                                        Case Else
                                            newWindowShape = WindowTypes.parmArch
                                            ' Here the Sqrt term is zero when the radius equals
                                            ' half the width, so the arc turns vertical at the
                                            ' sides.
                                            If Abs(arcStartAngle - centerY) < DrawingTolerance Then
                                                'we have made the outside of the glass Curve Down
                                                If arcStartAngle > mainGlassBottomMostY Then
                                                    newWindowShape = WindowTypes.parmSDU
                                                Else
                                                    ' This is an exact comparison, so a radius off by
                                                    ' rounding keeps the parmArch default.
                                                    If radius = horizontal / 2 Then
                                                        newWindowShape = WindowTypes.parmHalfRound
                                                    End If
                                                End If
                                            Else
                                                If Abs(arcStartAngle - mainGlassBottomMostY) < DrawingTolerance Then
                                                    'we have made the outside of the glass look like an Arch
                                                    newWindowShape = WindowTypes.parmSegment
                                                End If
                                            End If
                                    End Select
                            End Select

                            ' For a down facing this restores the original rectangle height. For
                            ' left and right facings it is the height of the taller edge nearest
                            ' the arc centre, 29.69 in the examples above.
                            vertical = arcSwingAngle - mainGlassBottomMostY
                            If Not workingGlass Is Nothing Then
                                workingSegs = Nothing
                                Select Case i 'loop thru the dlo, glass, frame layers
                                    Case 0
                                        workingSegs = workingGlass.DOSegments
                                        'change the height
                                        workingGlass.DOHeight = vertical
                                        workingGlass.DOWidth = horizontal 'change the width
                                        measure = lowerWindow.Dimensions("DLO Width")
                                        If Not measure Is Nothing Then
                                            measure.Value = horizontal
                                        End If

                                        measure = lowerWindow.Dimensions("DLO Height")
                                        If Not measure Is Nothing Then
                                            measure.Value = vertical
                                        End If
                                        measure = lowerWindow.Dimensions("DLO Shape")
                                        If Not measure Is Nothing Then
                                            ' The shape answer is looked up by the enum member's
                                            ' name, with "NotSet" as the fallback. If neither
                                            ' answer exists, the current answer stays as it was.
                                            currentAnswer = measure.Answers(newWindowShape.ToString)
                                            If currentAnswer Is Nothing Then
                                                currentAnswer = measure.Answers("NotSet")
                                            End If

                                            If Not currentAnswer Is Nothing Then
                                                measure.CurrentAnswer = currentAnswer
                                            End If
                                        End If

                                    Case 1
                                        workingGlass.GlassFacing = newWindowFacing
                                        workingGlass.GlassShape = newWindowShape
                                        workingSegs = workingGlass.GlassSegments
                                        workingGlass.Height = vertical   'change the height
                                        workingGlass.Width = horizontal 'change the width
                                        measure = lowerWindow.Dimensions("Glass Width")
                                        If Not measure Is Nothing Then
                                            measure.Value = horizontal
                                        End If

                                        measure = lowerWindow.Dimensions("Glass Height")
                                        If Not measure Is Nothing Then
                                            measure.Value = vertical
                                        End If

                                        measure = lowerWindow.Dimensions("Glass Shape")
                                        If Not measure Is Nothing Then
                                            currentAnswer = measure.Answers(newWindowShape.ToString)
                                            If currentAnswer Is Nothing Then
                                                currentAnswer = measure.Answers("NotSet")
                                            End If

                                            If Not currentAnswer Is Nothing Then
                                                measure.CurrentAnswer = currentAnswer
                                            End If
                                        End If
                                    Case 2
                                        ' The frame outline is never redrawn. Only the frame
                                        ' dimensions are written, and the short side is the
                                        ' far-edge height above the bottom, 21.22 in the examples.
                                        SourceWindow.Facing = newWindowFacing
                                        measure = SourceWindow.Dimensions("Frame Short Side")
                                        If Not measure Is Nothing Then
                                            measure.Value = arcStartAngle - mainGlassBottomMostY
                                        End If
                                        measure = SourceWindow.Dimensions("Frame Radius")
                                        If Not measure Is Nothing Then
                                            measure.Value = radius
                                        End If
                                        measure = SourceWindow.Dimensions("Frame X-Axis")
                                        If Not measure Is Nothing Then
                                            measure.Value = xAxis
                                        End If
                                        measure = SourceWindow.Dimensions("Frame Y-Axis")
                                        If Not measure Is Nothing Then
                                            measure.Value = yAxis
                                        End If
                                End Select

                                ' Segments are rebuilt only from outlines that were just redrawn.
                                ' The frame prime in pass 2 was not changed, so its segments are
                                ' left alone.
                                Select Case i
                                    Case 0, 1
                                        'Don't update the Frame for a segmented window.
                                        UpdateDrawingSegments(workingSegs, foundDLOPrime)
                                End Select
                            End If

                        End If
                    End If
                Next i
            Next

        Next lowerWindow
    End Sub
#End Region

    ''' <summary>
    ''' This gets the Bounding box locations for a group of draw Region lines that create a shape
    ''' This is helpful in finding out where the main glass region is located over the opening in this instance
    ''' </summary>
    ''' <param name="alRegionLines">List of Region lines</param>
    ''' <param name="LeftMostX">The left most x location of the region</param>
    ''' <param name="RightMostX">The right most x location of the region</param>
    ''' <param name="TopMostY">The top most y location of the region</param>
    ''' <param name="BottomMostY">The bottom most y location of the region</param>
    ''' <remarks></remarks>
    Private Sub GetBoundingBoxLocations(ByVal alRegionLines As List(Of DrawRegion.RegionLine), _
                                ByRef LeftMostX As Single, ByRef RightMostX As Single, _
                                ByRef TopMostY As Single, ByRef BottomMostY As Single)

        Dim newRegionLine As DrawRegion.RegionLine
        ' A Nothing list leaves the caller's values untouched. An empty list leaves them at the
        ' MaxValue and MinValue sentinels, so any width taken from them is meaningless.
        If Not alRegionLines Is Nothing Then
            'loop through the region lines and get the min and max locations from the line locations
            LeftMostX = Single.MaxValue
            RightMostX = Single.MinValue
            BottomMostY = Single.MaxValue
            TopMostY = Single.MinValue
            For Each newRegionLine In alRegionLines
                'check the X locations of the line
                LeftMostX = Min(LeftMostX, newRegionLine.X1)
                LeftMostX = Min(LeftMostX, newRegionLine.X2)
                RightMostX = Max(RightMostX, newRegionLine.X1)
                RightMostX = Max(RightMostX, newRegionLine.X2)
                'Check the y Locations
                BottomMostY = Min(BottomMostY, newRegionLine.Y1)
                BottomMostY = Min(BottomMostY, newRegionLine.Y2)
                TopMostY = Max(TopMostY, newRegionLine.Y1)
                TopMostY = Max(TopMostY, newRegionLine.Y2)
            Next
        End If
    End Sub

    ''' <summary>
    ''' We need to keep adding to each list so we only search for the layers once, instead of the layers each time the window has changed
    ''' </summary>
    ''' <param name="oSourceSubUnit"></param>
    ''' <param name="alDLOLayerNames"></param>
    ''' <param name="alGlassLayerNames"></param>
    ''' <remarks></remarks>
    Private Sub GetLayerNames(ByVal oSourceSubUnit As AWindow, ByRef alDLOLayerNames As List(Of String), _
                                ByRef alGlassLayerNames As List(Of String), ByRef alframelayernames As List(Of String))

        ' A Nothing subunit leaves the caller's lists as they were.
        If oSourceSubUnit Is Nothing Then Exit Sub
        ' The parameters are ByRef and reassigned, so the caller's variables receive new lists.
        ' Earlier contents are dropped from those variables, not appended to.
        alDLOLayerNames = New List(Of String)
        alGlassLayerNames = New List(Of String)
        alframelayernames = New List(Of String)
        alframelayernames.Add("Frame")
        alframelayernames.Add("Outside Of Frame")

        ' Both spellings of the centre-left and centre-right names map to the same layers. Any
        ' unlisted name falls back to the generic layers.
        Select Case oSourceSubUnit.SubUnitName
            Case "Lower Glass"
                alDLOLayerNames.Add("Bottom Daylight Opening")
                alGlassLayerNames.Add("Bottom Glass")
            Case "Center Glass"
                alDLOLayerNames.Add("Center Daylight Opening")
                alGlassLayerNames.Add("Center Glass")
            Case "Center Left Glass", "Left Center Glass"
                alDLOLayerNames.Add("Left Center Daylight Opening")
                alGlassLayerNames.Add("Left Center Glass")
            Case "Center Right Glass", "Right Center Glass"
                alDLOLayerNames.Add("Right Center Daylight Opening")
                alGlassLayerNames.Add("Right Center Glass")
            Case "Left Glass"
                alDLOLayerNames.Add("Left Daylight Opening")
                alGlassLayerNames.Add("Left Glass")
            Case "Right Glass"
                alDLOLayerNames.Add("Right Daylight Opening")
                alGlassLayerNames.Add("Right Glass")
            Case "Upper Glass"
                alDLOLayerNames.Add("Top Daylight Opening")
                alGlassLayerNames.Add("Top Glass")
            Case Else
                alDLOLayerNames.Add("Daylight Opening")
                alGlassLayerNames.Add("Glass")
        End Select
    End Sub

    ''' <summary>
    ''' This replaces the whole segment list with the region's items, in the same order. Only arcs
    ''' and lines are carried over, and a Nothing list is a no-op.
    ''' </summary>
    Private Sub UpdateDrawingSegments(ByRef alSegments As SegmentList, ByVal UpdatedDrawRegion As DrawRegion)
        Dim totalAngle As Single
        Dim startAngle As Single
        Dim swingAngle As Single

        If alSegments Is Nothing Then Exit Sub
        alSegments.Clear()

        'Loop through the window's draw region (boundaries) and make its glass segments match these coordinates
        For Each baseItem As DrawRegion.RegionItem In UpdatedDrawRegion.RegionItems

            Select Case baseItem.Type
                Case DrawRegion.RegionType.Arc

                    Dim newArcData As DrawRegion.RegionArc = baseItem.Item
                    ' adding from region arc seg
                    swingAngle = Pi / 180 * newArcData.EndAngle
                    ' The region angles are read in degrees. For example, StartAngle 30 and
                    ' EndAngle 120 give start 330° (5.7596), swing 2.0944 and total 3.6652 radians
                    ' (210°).
                    startAngle = Pi / 180 * (360 - newArcData.StartAngle)
                    totalAngle = startAngle - swingAngle

                    alSegments.AddRadiusSegment(newArcData.Radius, newArcData.CenterX, newArcData.CenterY, _
                                                        totalAngle, swingAngle)
                Case DrawRegion.RegionType.Line
                    'adding from a region line segment
                    Dim newLineData As DrawRegion.RegionLine = baseItem.Item
                    alSegments.AddLineSegment(newLineData.X1, newLineData.Y1, newLineData.X2, newLineData.Y2)
                Case Else
                    'Do nothing
            End Select
        Next

    End Sub

    ''' <summary>
    ''' give me a list of layers to search for and I'll give you their primes
    ''' </summary>
    ''' <param name="sourceWindow">the window to search the layers</param>
    ''' <param name="LayerNames">the list of layers</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FindLayerPrimes(ByVal sourceWindow As AWindow, ByVal LayerNames As List(Of String)) As List(Of DrawRegion)
        ' This always returns a list, possibly empty, never Nothing. It holds at most one prime
        ' per layer, in the order of LayerNames.
        Dim alPrimes As New List(Of DrawRegion)
        Dim oPrime As DrawRegion = Nothing

        If Not LayerNames Is Nothing Then
            For Each sLayer As String In LayerNames
                oPrime = FindLayerPrimes(sourceWindow, sLayer)
                If Not oPrime Is Nothing Then
                    alPrimes.Add(oPrime)
                End If
            Next
        End If
        Return alPrimes
    End Function

    ''' <summary>
    ''' For the window you pass in, find the primes in a specific layer
    ''' </summary>
    ''' <param name="sourceWindow">the window whose primes you want.</param>
    ''' <param name="LayerName">the layer whose primes you want to find in this window</param>
    ''' <returns></returns>
    ''' <remarks>in the current release, assume only one prime in the layer.</remarks>
    Private Function FindLayerPrimes(ByVal sourceWindow As AWindow, ByVal LayerName As String) As DrawRegion
        ' This returns the first prime of the first matching layer that has one. It returns
        ' Nothing for a Nothing window or when no matching layer holds a prime.
        If Not sourceWindow Is Nothing Then
            For Each oLayer As LayerContainer In sourceWindow.oPC.oLayers
                Select Case oLayer.sLayerName
                    Case LayerName
                        For Each oPrime As DrawRegion In oLayer.oPrimes
                            'for the current release just use one.
                            Return oPrime
                        Next
                End Select
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' for the drawing region you pass in, find the region lines if any
    ''' </summary>
    ''' <param name="oDrawRegion">the region that we want the lines for.</param>
    ''' <returns></returns>
    ''' <remarks>If there are no Region Lines, it returns a new list, if Nothing gets passed in, it just returns a new List</remarks>
    Private Function FindDrawRegionLines(ByVal oDrawRegion As DrawRegion) As List(Of DrawRegion.RegionLine)
        ' Arcs are skipped, so a region that was redrawn with an arc returns fewer lines than it
        ' has sides.
        Dim alRegionLines As New List(Of DrawRegion.RegionLine)


        If Not oDrawRegion Is Nothing Then
            For Each oRegionItem As DrawRegion.RegionItem In oDrawRegion.RegionItems
                Select Case oRegionItem.eType
                    Case DrawRegion.RegionType.Line
                        alRegionLines.Add(oRegionItem.Item)
                    Case Else
                        'For now don't care about arcs, etc.
                End Select
            Next
        End If

        Return alRegionLines
    End Function

#Region "Draw Casing"

    ''' <summary>
    ''' DrawCasing Draws the casing around the window to make it look like a jamb.
    ''' </summary>
    ''' <param name="SourceCommon">the common that is going to get a casing drawn around it.</param>
    ''' <remarks>This will find the groups of frames in the common and then will draw their casing.</remarks>
    Private Sub DrawCasing(ByVal SourceCommon As AVSACommon)
        Dim lsFrameGroups As FrameGroupCollection
        Dim alMullTypes As MullTypeList
        Dim param As GenerateFrameGroupsParam

        If Not SourceCommon Is Nothing Then
            ' The skip checks below read Windows.Item(0), so the common must not be empty. Only
            ' the first window decides the skip for the whole common.
            If SourceCommon.Windows.Count = 0 Then Exit Sub

            'Skip this sub if SourceCommon is Other Milenix Item (Section 5.75.9)
            If CC_IsOtherMilenixItem(SourceCommon.Windows.Item(0)) Or _
            CC_IsOtherMilenixPart(SourceCommon.Windows.Item(0)) Or _
                CC_IsSpecialOrderItem(SourceCommon.Windows.Item(0)) Or _
                CC_IsCustomUnit(SourceCommon.Windows.Item(0)) Or _
                CC_IsOtherShape(SourceCommon.Windows.Item(0)) Or _
                CC_IsLinealBulkParts(SourceCommon.Windows.Item(0)) Or _
                CC_IsComponentPartsOtherComponent(SourceCommon.Windows.Item(0)) Or _
                CC_IsTestItem(SourceCommon.Windows.Item(0)) Or _
                CC_IsStandAloneComponentParts(SourceCommon.Windows.Item(0)) Then
                Exit Sub
            End If

            'mull types can be type 1, 2, 3, which are the HQ, VQ, SQ
            alMullTypes = New MullTypeList(New MullTypes() {MullTypes.StackedMullion, MullTypes.JoinedMullion, MullTypes.SplitMullion})

            'Create the FramingGroups for the rows and columns of windows 

            param = New GenerateFrameGroupsParam(SourceCommon.GetWindowGroup, alMullTypes)
            ' Windows are grouped by the stacked, joined and split mull types listed above.
            lsFrameGroups = GenerateFrameGroups(param)

            ' When no groups come back, all windows in the common are cased as one unsorted set.
            If lsFrameGroups.Count > 0 Then
                'Iterate Though FrameGroups.

                For Each group As FrameGroup In lsFrameGroups
                    'Order the Windows in the Group so they are in order.

                    If Not group Is Nothing Then
                        'Correctly sort window IDs array.
                        group.WIDs.Sort(New IMulledStartYXComparer)
                    End If

                    'Run the new DrawCasingForWindows command.
                    DrawCasingForWindows(group.WIDs, SourceCommon)
                Next
            Else
                'If we get here, the frame group's mulls are all dimensioned to -1.
                'Call DrawCasingForWindows with all of the windows in the common instead.
                DrawCasingForWindows(SourceCommon.GetWindowGroup.GetAllWindows, SourceCommon)
            End If
        End If
    End Sub
#End Region

#End Region
End Class
