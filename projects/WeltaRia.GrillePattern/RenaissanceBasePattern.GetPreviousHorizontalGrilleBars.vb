' Builds the list of horizontal grille bar heights for one glass by carrying over level bars from
' glass that precedes it in the grille engine's steps. It walks each step's window in order and
' reads that window's grille bars and the gaps between its glass compartments, until it reaches
' the window that holds the target glass. Along the way it dedupes by height rounded to two
' decimals and clips to the glass's bottom and top. When the joinery asks to match the top edge
' DLO, it then adds a radius level bar and evenly spaced bars above it. Mull positions and a
' custom hook each get the list last.
Option Explicit On
Option Strict On
Imports TormeVex
Imports WeltaRia

Partial Public MustInherit Class RenaissanceBasePattern
    Inherits PatternLibrary

#Region "Locations of Horizontal Grille Bars /Mullions"

#Region " GetPreviousHorizontalGrilleBars"
    ' ----- function to get the location of the prev horizontal mullions
    Public Overridable Function GetPreviousHorizontalGrilleBars(ByVal oGlass As Glass) As GrilleBarList
        'return a grille bar array for the passed in glass  
        Dim fBarThickness As Single
        Dim Found As Boolean
        Dim i, x As Integer
        Dim newBar, nthBar As GrilleBar, oGrilleBar As GrilleBar, oSegment As ISegment
        Dim GlassTop, GlassBottom As Single
        Dim BarCenterX, BarCenterY As Single
        Dim GrilleBarCenterY As Single
        Dim BarList As New GrilleBarList
        Dim oGlass2 As Glass = Nothing
        Dim oWindow As AWindow
        Dim step1 As [Step]
        Dim GlassHeight As Single
        Dim midGlass As Glass = Nothing
        Dim prevGlass As Glass = Nothing
        Dim AddBar As Single
        Dim DOHeightProxy As Single
        Dim Level As GrilleBar
        Dim bottomRadius As Single
        Dim MatchedEdgeofStepAddition As Single
        Dim MatchedEdgeDivisionHeight As Single
        Dim Parent As Single
        Dim MaxHeight As Single
        Dim UseEqualHeightsUnderRadius As Boolean = True
        Dim aPoints() As Double = Nothing
        Dim HTProxy, HBProxy As Single
        Dim LightSpeedMinLevel As Single = 999.0
        MaxHeight = 0.0
        Dim MinLSHeight As Single = 999.0
        Dim MaxLSHeight As Single
        Dim Include_DLO_Offset As Boolean
        Dim JoineryData As JoineryInfoRenaissance ' TFS 273144
        Dim Radius_Minimum_Level As New GrilleBar
        ' The joinery settings drive the DLO matching passes, the division type, the offsets and
        ' the radius division type, and the same object goes to GetDOHeight and
        ' GetCustomPreviousBars.
        JoineryData = Me.GetJoineryTypeForPatternRenaissance(oGlass) ' TFS 273144        
        ' This only holds a height. It stays at zero unless the equal-heights scan finds a glass
        ' whose DO bottom plus top is below the target's, and zero means no level bar is added
        ' later.
        Radius_Minimum_Level.DrawStartY = 0.0
        Dim gshape As WindowTypes
        ' A glass shape of zero falls back to the whole window's type, so the GlassTop choice
        ' below follows the window shape.
        If oGlass.GlassShape = 0 Then
            gshape = window.WindowType
        Else
            gshape = oGlass.GlassShape
        End If
        ' Without a grille engine the step scan is skipped and GlassBottom and GlassTop stay at
        ' zero. BarList then only receives what GetPreviousHorizontalMulls and
        ' GetCustomPreviousBars add.
        If grilleEngine Is Nothing = False Then
            fBarThickness = CSng(Grilleapp.BarThickness)

            GlassBottom = oGlass.DOStartY

            ' GlassTop is the upper clip limit for carried bars. Arched and eyebrow shapes stop at
            ' the window's leg height. A triangle stops below its apex: with height 40, width 30
            ' and bar thickness 0.75, the top is bottom + 40 − 15 − 0.375, which is bottom +
            ' 24.625.
            Select Case gshape
                Case WindowTypes.Gothic_Arch, WindowTypes.Eyebrow
                    GlassTop = window.StartY + window.Dimensions.FindByType(MeasurementTypes._legHeight).Value
                Case WindowTypes.Snapset, WindowTypes.French_Arch, WindowTypes.Octagon
                    GlassTop = oGlass.DOStartY + CSng(oGlass.DOHeight)
                Case WindowTypes.Triangle
                    GlassTop = GlassBottom + CSng(oGlass.DOHeight) - (CSng(oGlass.DOWidth) / 2.0F) - (fBarThickness / 2.0F)
                Case WindowTypes.CircleTopRectangle
                    GlassTop = window.StartY + window.Dimensions.FindByType(MeasurementTypes._legHeight).Value
                Case Else
                    GlassTop = GlassBottom + CSng(oGlass.DOHeight)
            End Select
            'Find the DO DI values by stepping through the windows
            For Each step1 In grilleEngine.Steps
                oWindow = step1.window
                If oWindow.Dimensions.FindByType(MeasurementTypes._lightspeedTopHeight) Is Nothing = False Then
                    MaxLSHeight = oWindow.Dimensions.FindByType(MeasurementTypes._lightspeedTopHeight).Value
                Else
                    MaxLSHeight = 0.0
                End If
                If oWindow.Grillepattern Is Nothing = False Then
                    For Each oGlass2 In oWindow.glass
                        If oGlass2 Is oGlass Then
                            Exit For
                        End If
                        For Each oGrilleBar In oWindow.Grillepattern.GrilleBars
                            GrilleBarCenterY = 0.0
                            ' A horizontal bar counts only if its ends differ by less than half a
                            ' bar thickness. With thickness 0.75, a start of 10 and an end of 10.2
                            ' pass, and the height taken is the start Y, 10.
                            If (oGrilleBar.GrilleBarType = GrilleBarTypes.HorizontalBar) And ((oGrilleBar.DrawStartY + fBarThickness / 2) > oGrilleBar.DrawEndY And (oGrilleBar.DrawStartY - fBarThickness / 2) < oGrilleBar.DrawEndY) Then
                                Select Case oGrilleBar.GrilleBarType
                                    Case GrilleBarTypes.HorizontalBar
                                        GrilleBarCenterY = oGrilleBar.DrawStartY
                                End Select
                            ElseIf (oGrilleBar.GrilleBarType = GrilleBarTypes.Radius) Then
                                ' The window type tested here is the current pattern's window, not
                                ' the stepped window oWindow.
                                Select Case window.WindowType
                                    Case WindowTypes.Arch_1, WindowTypes.CircleTopRectangle, WindowTypes.French_Arch, WindowTypes.Radius_Bar
                                        Dim isSegmentFound As Boolean = False
                                        ' Any radius segment whose centre is 1/32 or more away
                                        ' from the bar's own centre, in X or Y, disqualifies the
                                        ' bar. Only bars whose radius segments are all concentric
                                        ' with the bar, or that have none, are kept.
                                        For Each oSegment In oGrilleBar.GrilleBarSegments
                                            If oSegment.SegmentType = SegmentTypes.RadiusSegment Then
                                                isSegmentFound = True
                                                If Math.Abs(oGrilleBar.CenterX - CType(oSegment, RadiusSegment).CenterX) < 0.03125 AndAlso Math.Abs(oGrilleBar.CenterY - CType(oSegment, RadiusSegment).CenterY) < 0.03125 Then
                                                    isSegmentFound = False
                                                End If
                                                If isSegmentFound = True Then ' TFS 251326 Exit When
                                                    Exit For
                                                    ' End TFS 251326
                                                End If
                                            End If
                                        Next
                                        ' A qualifying radius bar is placed at its higher
                                        ' endpoint, which is the crest height.
                                        If isSegmentFound = False Then
                                            If oGrilleBar.DrawStartY > oGrilleBar.DrawEndY Then
                                                GrilleBarCenterY = oGrilleBar.DrawStartY
                                            Else
                                                GrilleBarCenterY = oGrilleBar.DrawEndY
                                            End If
                                        End If
                                End Select
                            End If
                            ' A height of zero marks a bar that did not qualify, so bars lying at
                            ' or below Y = 0 are also ignored.
                            If GrilleBarCenterY > 0.0 Then
                                BarCenterX = oGrilleBar.DrawStartX + ((oGrilleBar.DrawEndX - oGrilleBar.DrawStartX) / 2)
                                BarCenterY = oGrilleBar.DrawStartY + ((oGrilleBar.DrawEndY - (oGrilleBar.DrawStartY)) / 2)
                                ' The bar's midpoint must lie strictly inside the DO rectangle of
                                ' the compartment being scanned, which ties each bar to one
                                ' earlier glass.
                                If ((BarCenterX > oGlass2.DOStartX) And (BarCenterX < (oGlass2.DOStartX + oGlass2.DOWidth)) And (BarCenterY > oGlass2.DOStartY) And (BarCenterY < (oGlass2.DOStartY + oGlass2.DOHeight))) Then
                                    If GrilleBarCenterY > GlassBottom And GrilleBarCenterY < GlassTop Then
                                        'Do not add the grille bar if the grillebar already exists in the new grillebar list
                                        Found = False
                                        For Each nthBar In BarList
                                            ' Heights are compared rounded to two decimals, so
                                            ' 12.344 and 12.336 both round to 12.34 and count as
                                            ' the same bar.
                                            If Math.Round(nthBar.DrawStartY, 2) = Math.Round(GrilleBarCenterY, 2) Then
                                                Found = True
                                                Exit For
                                            End If
                                        Next nthBar
                                        If Found = False Then
                                            'Bar added to array is a primary bar (Vertical or Radius)
                                            If oGrilleBar.GrilleBarType <> GrilleBarTypes.HorizontalBar Then
                                                ' TFS 232508
                                                If oGrilleBar.DrawEndY <> oGrilleBar.DrawStartY Then
                                                    ' End TFS 232508
                                                    ' Determine if the radius is a mirror image of this glass
                                                    Dim CreateMirrorImage As Boolean = False
                                                    ' Mirroring applies only when the target glass is an
                                                    ' arch or radius-bar shape and the source
                                                    ' compartment has that same shape. Any other radius
                                                    ' bar becomes a flat bar at its crest.
                                                    Select Case oGlass.GlassShape
                                                        Case WindowTypes.Arch_1, WindowTypes.French_Arch, WindowTypes.Radius_Bar
                                                            If oGlass2.GlassShape = oGlass.GlassShape Then
                                                                CreateMirrorImage = True
                                                            End If
                                                    End Select
                                                    newBar = New GrilleBar
                                                    ' Mirror Image Radius

                                                    If CreateMirrorImage = False Then
                                                        ' A non-mirrored radius bar becomes a zero-length
                                                        ' horizontal marker. It carries only the crest Y,
                                                        ' and its X values are left unset.
                                                        newBar.DrawStartY = GrilleBarCenterY
                                                        newBar.DrawEndY = GrilleBarCenterY
                                                        newBar.GrilleBarType = GrilleBarTypes.HorizontalBar
                                                    Else
                                                        ' The mirror axis is halfway between the stepped
                                                        ' window's right edge and the current window's left
                                                        ' edge. With oWindow at StartX 0 and width 36, and
                                                        ' the current window at StartX 38, the axis is 37,
                                                        ' and a bar centred at X 18 reflects to 56.
                                                        Dim centerX As Single = (oWindow.StartX + oWindow.Width + window.StartX) _
                                                        / 2
                                                        ' We are reflecting the exisitng bar on the new glass
                                                        newBar.CenterX = centerX + (centerX - oGrilleBar.CenterX)
                                                        ' This gives the same value as the line above, since
                                                        ' axis + (axis − x) equals 2·axis − x.
                                                        newBar.CenterX = (2 * centerX) - oGrilleBar.CenterX
                                                        newBar.CenterY = oGrilleBar.CenterY
                                                        newBar.DrawStartX = (2 * centerX) - oGrilleBar.DrawEndX
                                                        newBar.DrawEndX = (2 * centerX) - oGrilleBar.DrawStartX
                                                        ' The higher Y is put in DrawStartY so that later
                                                        ' rounding checks compare the crest. Equal Y values
                                                        ' cannot reach here because of the DrawEndY ≠
                                                        ' DrawStartY test.
                                                        If oGrilleBar.DrawEndY > oGrilleBar.DrawStartY Then
                                                            newBar.DrawStartY = oGrilleBar.DrawEndY
                                                            newBar.DrawEndY = oGrilleBar.DrawStartY
                                                        ElseIf oGrilleBar.DrawStartY > oGrilleBar.DrawEndY Then
                                                            newBar.DrawStartY = oGrilleBar.DrawStartY
                                                            newBar.DrawEndY = oGrilleBar.DrawEndY
                                                        End If
                                                        ' Reflection reverses the direction of the bar, so
                                                        ' what each end touches is swapped along with the
                                                        ' swapped X ends.
                                                        newBar.StartTouch = oGrilleBar.EndTouch
                                                        newBar.EndTouch = oGrilleBar.StartTouch
                                                        newBar.Radius = oGrilleBar.Radius
                                                        newBar.GrilleBarType = GrilleBarTypes.Radius
                                                    End If
                                                    ' Only radius bars get here, and one whose ends
                                                    ' share a Y is dropped rather than converted.
                                                    ' Horizontal bars go in below as the source object
                                                    ' itself.
                                                    BarList.Add(newBar)
                                                End If ' End TFS 2325078
                                            Else
                                                ' Bar added to array is a divided light bar
                                                BarList.Add(oGrilleBar)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next oGrilleBar

                    Next oGlass2
                End If
                'add a bar between glass compartments
                If oWindow.glass.Count > 1 Then
                    ' Every unordered pair of compartments in the stepped window is checked once.
                    For i = 0 To oWindow.glass.Count - 1
                        Dim calculateMid As Boolean = False
                        For x = i + 1 To oWindow.glass.Count - 1
                            calculateMid = False
                            ' The gap tests are strict, so compartments that touch or overlap
                            ' vertically produce no bar. Of a separated pair, midGlass is the
                            ' lower one and prevGlass the upper one.
                            If oWindow.glass(i).DOStartY + oWindow.glass(i).DOHeight < oWindow.glass(x).DOStartY Then
                                midGlass = oWindow.glass(i)
                                prevGlass = oWindow.glass(x)
                            ElseIf oWindow.glass(x).DOStartY + oWindow.glass(x).DOHeight < oWindow.glass(i).DOStartY Then
                                midGlass = oWindow.glass(x)
                                prevGlass = oWindow.glass(i)
                            Else
                                calculateMid = True
                            End If


                            If Not calculateMid Then
                                'Check if there is any glass between the oSandwichedGlass and the prevGlass.If yes don't add the muntin bar.

                                For y As Integer = 0 To Me.glass.Count - 1
                                    ' The in-between test uses this pattern's own glass list, not
                                    ' the stepped window's. A glass lying strictly inside the gap
                                    ' suppresses the bar for that pair.
                                    If (midGlass.DOStartY + midGlass.DOHeight < Me.glass(y).DOStartY) And (Me.glass(y).DOStartY + Me.glass(y).DOHeight < prevGlass.DOStartY) Then
                                        calculateMid = True
                                    End If
                                Next y
                            End If
                            If Not calculateMid Then
                                ' The bar goes at the centre of the gap. A lower glass spanning 0
                                ' to 20 and an upper glass starting at 21 give 20.5.
                                AddBar = midGlass.DOStartY + midGlass.DOHeight + CType((prevGlass.DOStartY - (midGlass.DOStartY + midGlass.DOHeight)) / 2, Single)
                                If AddBar > GlassBottom And AddBar < GlassTop Then
                                    'Do not add the grille bar if the grillebar already exists in the new grillebar list
                                    Found = False
                                    For Each nthBar In BarList
                                        If Math.Round(nthBar.DrawStartY, 2) = Math.Round(AddBar, 2) Then
                                            Found = True
                                            Exit For
                                        End If
                                    Next nthBar
                                    If Found = False Then
                                        newBar = New GrilleBar
                                        newBar.DrawStartY = AddBar
                                        newBar.DrawEndY = AddBar
                                        BarList.Add(newBar)
                                    End If
                                End If
                            End If
                        Next x
                    Next i
                End If
                ' This first DLO pass runs inside the step loop on the bars gathered so far. Its
                ' only output is Radius_Minimum_Level.
                If JoineryData.MatchTopEdgeDLO = True Then ' TFS 273144
                    i = 0
                    For Each oGrilleBar In BarList
                        ' Only bars below the current window's top edge feed the spacing
                        ' calculation, and i counts them.
                        If oGrilleBar.DrawStartY < window.StartY + window.Height Then
                            GrillePatternHelperFunctions.ResetArray(aPoints, i)
                            aPoints(i) = oGrilleBar.DrawStartY
                            i = i + 1
                        End If
                    Next
                    If IsNothing(aPoints) = False Then
                        Array.Sort(aPoints)
                        ' The height and Parent values used after this call are the ones
                        ' GetDOHeight leaves for the target glass.
                        GetDOHeight(oGlass, window, GlassHeight, Parent, JoineryData) ' TFS 273144
                        MatchedEdgeofStepAddition = GlassHeight
                        DOHeightProxy = MatchedEdgeofStepAddition
                        ' After sorting, AddBar becomes the gap between each point and the one
                        ' before it, with the first point measured from GlassHeight. With
                        ' GlassHeight 10 and points 14 and 18, the gaps are 4 and 4, so the final
                        ' AddBar is 4 and MaxHeight is 18.
                        For i = 0 To UBound(aPoints)
                            oGrilleBar = New GrilleBar(GrilleBarTypes.HorizontalBar)
                            oGrilleBar.DrawStartY = CType(aPoints(i), Single)
                            Select Case oGrilleBar.GrilleBarType
                                Case GrilleBarTypes.HorizontalBar
                                    If oGrilleBar.DrawStartY > MaxHeight Then
                                        MaxHeight = oGrilleBar.DrawStartY
                                    End If
                                    If oGrilleBar.DrawStartY < MinLSHeight Then
                                        MinLSHeight = oGrilleBar.DrawStartY
                                    End If
                                    AddBar = oGrilleBar.DrawStartY - DOHeightProxy
                                    DOHeightProxy = oGrilleBar.DrawStartY
                            End Select
                        Next
                        If MaxHeight > 0.0 Then
                            ' bottomRadius is the height left above the highest bar. From that
                            ' example with Parent 20, it is 10 + 20 − 18 = 12.
                            bottomRadius = MatchedEdgeofStepAddition + Parent - MaxHeight
                            ' With bottomRadius 12 and AddBar 4 this gives 3. A value of 13 would
                            ' round up to 4.
                            Dim NumberOfBars As Single = GeneralMath.Round(bottomRadius / AddBar, 0.0F, GeneralMath.RoundDirection.Up)
                            Select Case JoineryData.HorizontalDivisionReference
                                Case HorizontalDivisionReference.NumberHighByRectangle
                                    ' The answer to "Number Of Radius Bars" is taken off the
                                    ' count, plus one or two more depending on where the
                                    ' horizontal count is referenced.
                                    NumberOfBars = NumberOfBars - CType(oGlass.Questions("Number Of Radius Bars").CurrentFloatValue + 1, Single)
                                Case HorizontalDivisionReference.NumberHigh_At_Center
                                    NumberOfBars = NumberOfBars - oGlass.Questions("Number Of Radius Bars").CurrentFloatValue
                                Case HorizontalDivisionReference.NumberHigh_At_Side
                                    NumberOfBars = NumberOfBars - CType(oGlass.Questions("Number Of Radius Bars").CurrentFloatValue + 2, Single)
                            End Select
                            ' If no bars remain for the radius area, the equal-heights scan is
                            ' skipped and Radius_Minimum_Level keeps its previous value.
                            If NumberOfBars < 1 Then UseEqualHeightsUnderRadius = False

                            If UseEqualHeightsUnderRadius = True Then
                                For Each oGlass2 In oWindow.glass
                                    Dim JoineryData2 As BasePatternLibrary.JoineryInfo = JoineryData ' TFS 273144
                                    ' Each compartment of the stepped window is measured with that
                                    ' window's own light-speed head and side offsets.
                                    JoineryData2.LightSpeedHeightOffset = oWindow.Grilleapp.LightSpeedOffsetHead
                                    JoineryData2.LightSpeedWidthOffset = oWindow.Grilleapp.LightSpeedOffsetSide
                                    GetDOHeight(oGlass2, oWindow, HBProxy, HTProxy, JoineryData2)
                                    ' Among compartments whose DO bottom plus top stays below the
                                    ' target's GlassHeight + Parent, the largest sum is kept as
                                    ' the radius minimum level.
                                    If (HBProxy + HTProxy) < (GlassHeight + Parent) Then
                                        If (HBProxy + HTProxy) > Radius_Minimum_Level.DrawStartY Then
                                            Radius_Minimum_Level.DrawStartY = HBProxy + HTProxy
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If ' End TFS 273144
                ' The step loop ends once the window holding oGlass has been handled, so later
                ' steps never contribute.
                If oGlass2 Is oGlass Then
                    Exit For
                End If
            Next ' next step1
        End If

        ' Mull positions are merged into BarList before the final DLO pass, so they take part in
        ' its dedupe and spacing.
        GetPreviousHorizontalMulls(oGlass, window, BarList)

        If JoineryData.MatchTopEdgeDLO = True Then 'TFS 273144
            ' A positive radius minimum level becomes a real bar, raised by the joinery's DLO
            ' offset.
            If Not IsNothing(Radius_Minimum_Level) AndAlso Radius_Minimum_Level.DrawStartY > 0.0 Then

                Level = New GrilleBar
                Level.DrawStartY = Radius_Minimum_Level.DrawStartY + JoineryData.MatchDLOOffset
                Level.DrawEndY = Radius_Minimum_Level.DrawStartY + JoineryData.MatchDLOOffset
                Found = False
                For Each nthBar In BarList
                    If Math.Round(nthBar.DrawStartY, 2) = Math.Round(Level.DrawStartY, 2) Then
                        Found = True
                        Exit For
                    End If
                Next nthBar
                If Found = False Then
                    ' The evenly spaced bars further down are generated only when this level bar
                    ' was actually added.
                    Include_DLO_Offset = True
                    BarList.Add(Level)
                End If
            End If
            ' The points are gathered again, now including mulls and the level bar. MaxHeight and
            ' MinLSHeight are not reset, so they also keep extremes from the first pass.
            i = 0
            For Each oGrilleBar In BarList
                If oGrilleBar.DrawStartY < window.StartY + window.Height Then
                    GrillePatternHelperFunctions.ResetArray(aPoints, i)
                    aPoints(i) = oGrilleBar.DrawStartY
                    i = i + 1
                End If
            Next
            If IsNothing(aPoints) = False Then
                Array.Sort(aPoints)
                GetDOHeight(oGlass, window, GlassHeight, Parent, JoineryData) ' TFS 273144
                MatchedEdgeofStepAddition = GlassHeight
                DOHeightProxy = MatchedEdgeofStepAddition
                For i = 0 To UBound(aPoints)
                    oGrilleBar = New GrilleBar(GrilleBarTypes.HorizontalBar)
                    oGrilleBar.DrawStartY = CType(aPoints(i), Single)
                    Select Case oGrilleBar.GrilleBarType
                        Case GrilleBarTypes.HorizontalBar
                            If oGrilleBar.DrawStartY > MaxHeight Then
                                MaxHeight = oGrilleBar.DrawStartY
                            End If
                            If oGrilleBar.DrawStartY < MinLSHeight Then
                                MinLSHeight = oGrilleBar.DrawStartY
                            End If
                            AddBar = oGrilleBar.DrawStartY - DOHeightProxy
                            DOHeightProxy = oGrilleBar.DrawStartY
                    End Select
                Next
                ' Both the last gap and the top bar must be positive before dividing, which rules
                ' out a zero step or an empty height.
                If AddBar > 0.0 And MaxHeight > 0.0 Then
                    bottomRadius = MatchedEdgeofStepAddition + Parent - MaxHeight
                    Dim NumberOfBars As Single = GeneralMath.Round(bottomRadius / AddBar, 0.0F, GeneralMath.RoundDirection.Up)

                    ' With bottomRadius 10 and a last gap of 4, NumberOfBars is 3 and each
                    ' division is 3.333.
                    MatchedEdgeDivisionHeight = bottomRadius / NumberOfBars

                    Select Case JoineryData.DivisionType
                        Case BasePatternLibrary.DivisionType.NoBar
                            ' For NoBar, half a bar is taken off the top and the bars between
                            ' divisions are removed. With thickness 0.75, 10 becomes 9.625, and
                            ' (9.625 − 1.5) / 3 gives about 2.708.
                            bottomRadius = bottomRadius - (Grilleapp.BarThickness / 2)
                            MatchedEdgeDivisionHeight = (bottomRadius - ((NumberOfBars - 1) * Grilleapp.BarThickness)) / NumberOfBars
                    End Select


                    ' The reference adjustments here differ from the ones in the first pass.
                    ' NumberHighByRectangle takes off a flat 2, with no radius-bar term.
                    Select Case JoineryData.HorizontalDivisionReference
                        Case HorizontalDivisionReference.NumberHighByRectangle
                            NumberOfBars = NumberOfBars - 2
                        Case HorizontalDivisionReference.NumberHigh_At_Center
                            NumberOfBars = NumberOfBars - CType(oGlass.Questions("Number Of Radius Bars").CurrentFloatValue, Single)
                        Case HorizontalDivisionReference.NumberHigh_At_Side
                            NumberOfBars = NumberOfBars - CType(oGlass.Questions("Number Of Radius Bars").CurrentFloatValue + 2, Single)
                    End Select
                    Select Case JoineryData.RadiusDivisionType
                        ' The half-height first-light radius division keeps its count. Every other
                        ' radius division type takes off the radius-bar answer minus one.
                        Case RadiusDivisionType.EqualDivisionfromCenter_1stLightHalfHeight
                        Case Else ' TFS#240522 - Condition passed to reduce the number of bar by radius bars
                            NumberOfBars = NumberOfBars - CType(oGlass.Questions("Number Of Radius Bars").CurrentFloatValue - 1, Single)
                    End Select

                    If Include_DLO_Offset = True Then
                        ' Each new level is stacked on the last entry in BarList. If a level is a
                        ' duplicate and not added, the next pass recomputes the same height. A
                        ' count below one produces no bars.
                        For i = 0 To CInt(NumberOfBars - 1)
                            Level = New GrilleBar
                            Select Case JoineryData.DivisionType
                                Case BasePatternLibrary.DivisionType.Equal
                                    Level.DrawStartY = BarList(BarList.Count - 1).DrawStartY + MatchedEdgeDivisionHeight
                                Case BasePatternLibrary.DivisionType.NoBar
                                    ' Division types other than Equal and NoBar leave DrawStartY
                                    ' as a new GrilleBar has it.
                                    Level.DrawStartY = BarList(BarList.Count - 1).DrawStartY + MatchedEdgeDivisionHeight + Grilleapp.BarThickness
                            End Select
                            Level.DrawEndY = Level.DrawStartY

                            Found = False
                            For Each nthBar In BarList
                                If Math.Round(nthBar.DrawStartY, 2) = Math.Round(Level.DrawStartY, 2) Then
                                    Found = True
                                    Exit For
                                End If
                            Next nthBar
                            If Found = False Then
                                BarList.Add(Level)
                            End If
                        Next i
                    End If
                End If
            End If
        End If
        ' The collected list goes through GetCustomPreviousBars last, and whatever it returns is
        ' what the caller receives.
        BarList = GetCustomPreviousBars(oGlass, BarList, JoineryData)
        Return BarList
    End Function
#End Region

#End Region

End Class
