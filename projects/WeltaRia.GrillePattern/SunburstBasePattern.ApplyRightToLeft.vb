' Positions the radius bars and small open hub of a sunburst grille, and decides which radius bars
' line up with the vertical. The hub-centre, hub-top and radius-intersection functions build their
' coordinates from the glass, the window member's start and width, GetRPO and the joinery's
' Radius_Center_Point_Offset. GetSpecifyRadBars reads and sometimes rewrites the glass's question
' answers to build one alignment flag per bar coordinate. It then calls ApplyRightToLeft to decide
' whether the leading part of those flags must be reversed.
Imports System.Math
Imports TormeVex
Imports TormeVex.GeneralMath
Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary

#Region "Private Functions"

    ''' <summary>
    ''' Returns True when the flag order for this shape and facing must be reversed.
    ''' Octagon_Radius_Bar and SemiCircle always give True. DoubleRadius and SingleRadius give True
    ''' unless "Radius Bar Type" is answered "Elliptical". Oval and the neo-angle shapes give True
    ''' only for Interior facing, and an Elliptical answer overrides that as well. Every other shape
    ''' keeps the initial False.
    ''' </summary>
    Private Function ApplyRightToLeft(ByVal oGlass As Glass, _
                                    ByVal GlassShape As WindowTypes, _
                                ByVal GlassFacing As FacingTypes) As Boolean
        Dim oQuestion As Question
        ApplyRightToLeft = False
        Select Case GlassShape
            Case WindowTypes.Octagon_Radius_Bar
                ApplyRightToLeft = True
            Case WindowTypes.DoubleRadius, WindowTypes.SingleRadius
                ApplyRightToLeft = True
                oQuestion = oGlass.Questions("Radius Bar Type")
                If Not IsNothing(oQuestion) Then
                    If oQuestion.CurrentStringValue = "Elliptical" Then
                        ApplyRightToLeft = False
                    End If
                End If
            ' Circle and Divided_Circular_Lite have an empty case, so they keep the False set
            ' before the Select.
            Case WindowTypes.Circle, WindowTypes.Divided_Circular_Lite
            Case WindowTypes.SemiCircle
                ApplyRightToLeft = True
            Case WindowTypes.Oval, WindowTypes.TallNeoAngleLeft, _
                WindowTypes.TallNeoAngleRight, WindowTypes.WideNeoAngleLeft, WindowTypes.WideNeoAngleRight
                If (GlassFacing = FacingTypes.Interior) Then
                    ApplyRightToLeft = True
                End If
                ' The elliptical check runs after the facing test, so an "Elliptical" answer
                ' forces False even when the glass faces the interior.
                oQuestion = oGlass.Questions("Radius Bar Type")
                If Not IsNothing(oQuestion) Then
                    If oQuestion.CurrentStringValue = "Elliptical" Then
                        ApplyRightToLeft = False
                    End If
                End If
        End Select
    End Function

    ''' <summary>
    ''' Builds the hub's top quadrant point from the hub centre given by GetSmallOpenHubBrabeRen,
    ''' offset in Y by the hub radius; X is unchanged.
    ''' </summary>
    Private Function GetSmallOpenHubTopQuadPoint(ByRef joineryType As JoineryInfoSunburst, _
                           ByVal oGlass As Glass) As Point
        Dim oBrabeRen As Point
        Dim nCenterPtX As Single
        Dim nCenterPtY As Single
        Dim nTopPtY As Single
        oBrabeRen = GetSmallOpenHubBrabeRen(joineryType, oGlass)
        ' If no point comes back, both centre coordinates stay at zero, so the result becomes (0,
        ' HubRadius).
        If Not IsNothing(oBrabeRen) Then
            nCenterPtX = oBrabeRen.X
            nCenterPtY = oBrabeRen.Y
        End If
        ' For example, a centre of (12, 17) with HubRadius 4 gives a top point of (12, 21).
        nTopPtY = nCenterPtY + joineryType.SmallOpenHubSettings.HubRadius
        GetSmallOpenHubTopQuadPoint = New Point(nCenterPtX, nTopPtY)

    End Function

    'UPGRADE_NOTE: Object joineryType may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
    Private Function GetSmallOpenHubBrabeRen(ByVal JoineryType As JoineryInfoSunburst, _
                            ByVal oGlass As Glass) As Point
        ' Works out the hub centre relative to the window. Only Section, DoubleRadius, RadiusBar
        ' and WideNeoAngleLeft shapes are placed. Any other shape, or a missing glass or joinery,
        ' returns (0, 0).
        Dim nCenterPtY As Single
        Dim nCenterPtX As Single
        Dim CurrentSensorLoc As FacingTypes = FacingTypes.DirectionLess
        Dim nRPO As Single = GetRPO()
        ' The window's facing decides the side. The glass facing is consulted only when the window
        ' is DirectionLess. If neither gives a side, CurrentSensorLoc stays DirectionLess and the
        ' RadiusBar branch below sets nothing.
        If window.Facing = FacingTypes.Exterior Or (window.Facing = FacingTypes.DirectionLess And oGlass.GlassFacing = FacingTypes.Exterior) Then
            CurrentSensorLoc = FacingTypes.Exterior
        ElseIf window.Facing = FacingTypes.Interior Or (window.Facing = FacingTypes.DirectionLess And oGlass.GlassFacing = FacingTypes.Interior) Then
            CurrentSensorLoc = FacingTypes.Interior
        End If
        If Not (IsNothing(oGlass)) AndAlso Not (IsNothing(JoineryType)) Then
            Select Case oGlass.GlassShape
                Case WindowTypes.Section, WindowTypes.DoubleRadius
                    ' The centre sits horizontally at the middle of the glass, shifted from glass
                    ' to window coordinates.
                    nCenterPtX = (oGlass.Width / 2) + oGlass.StartX - window.StartX
                    nCenterPtY = oGlass.DOStartY - window.StartY - nRPO - JoineryType.Radius_Center_Point_Offset
                    ' The two steps reduce to window.StartY + nRPO + Radius_Center_Point_Offset.
                    ' For example, with DOStartY 50, window.StartY 10, RPO 5 and offset 2, the
                    ' first step gives 33 and this one gives 17.
                    nCenterPtY = oGlass.DOStartY - nCenterPtY
                Case WindowTypes.RadiusBar, WindowTypes.WideNeoAngleLeft
                    Select Case CurrentSensorLoc
                        Case FacingTypes.Exterior
                            ' Seen from the exterior, the centre sits inset from the window's
                            ' right edge by RPO plus the joinery offset.
                            nCenterPtX = window.Width - nRPO - JoineryType.Radius_Center_Point_Offset
                            nCenterPtY = oGlass.DOStartY - window.StartY - nRPO - JoineryType.Radius_Center_Point_Offset
                            nCenterPtY = oGlass.DOStartY - nCenterPtY
                        Case FacingTypes.Interior
                            ' Seen from the interior, the centre is mirrored to the left side,
                            ' inset by the same RPO plus offset.
                            nCenterPtX = nRPO + JoineryType.Radius_Center_Point_Offset
                            nCenterPtY = oGlass.DOStartY - window.StartY - nRPO - JoineryType.Radius_Center_Point_Offset
                            nCenterPtY = oGlass.DOStartY - nCenterPtY
                    End Select
            End Select
        End If

        GetSmallOpenHubBrabeRen = New Point(nCenterPtX, nCenterPtY)
    End Function

    'UPGRADE_NOTE: Object JoineryType may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
    Private Function GetSmallOpenHubXLocs(ByVal JoineryType As JoineryInfoSunburst, _
                                        ByVal oGlass As Glass) As Single()
        Dim nIntersectPts() As Single
        ' The hub is treated as a radius bar whose radius is the hub radius, so its X locations
        ' come straight from GetRadiusXLocs.
        nIntersectPts = GetRadiusXLocs(oGlass, JoineryType, JoineryType.SmallOpenHubSettings.HubRadius)
        GetSmallOpenHubXLocs = nIntersectPts
        Exit Function
    End Function
    'UPGRADE_NOTE: Object JoineryType may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
    Function GetRadiusXLocs(ByVal oGlass As Glass, _
                            ByVal JoineryType As JoineryInfoSunburst, _
                            ByVal BarRadius As Single) As Single()
        ' Finds where a bar circle of radius BarRadius meets the horizontal line at vertical
        ' distance d = DOStartY - window.StartY - RPO - Radius_Center_Point_Offset from the
        ' centre. Each X is centre ± Sqrt(BarRadius² - d²).
        Dim GlassFacing As FacingTypes
        Dim WindowShape As WindowTypes
        Dim LocBarXCoords() As Single = Nothing
        Dim RPO As Single = GetRPO()
        ' The branch is chosen by oGlass.GlassShape. GetGlassShape is used here only for the
        ' facing it hands back in GlassFacing.
        GetGlassShape(oGlass, WindowShape, GlassFacing)
        Select Case oGlass.GlassShape
            Case WindowTypes.Section, WindowTypes.DoubleRadius
                ''''Old radius bars
                ''''Location is an X value
                If BarRadius > oGlass.DOStartY - window.StartY - RPO - JoineryType.Radius_Center_Point_Offset Then
                    ' Two intersections exist only when BarRadius exceeds d; otherwise the result
                    ' stays Nothing. For example, with BarRadius 5, d 3 and a centre X of 20,
                    ' Sqrt(25 - 9) = 4, which gives 16 and 24.
                    ReDim LocBarXCoords(1)
                    ' Index 0 always holds the left intersection and index 1 the right one.
                    LocBarXCoords(0) = (oGlass.Width / 2) + oGlass.StartX - window.StartX - _
                        Sqrt((BarRadius ^ 2) - ((oGlass.DOStartY - window.StartY - RPO - JoineryType.Radius_Center_Point_Offset) ^ 2))
                    LocBarXCoords(1) = (oGlass.Width / 2) + oGlass.StartX - window.StartX + _
                        Sqrt((BarRadius ^ 2) - ((oGlass.DOStartY - window.StartY - RPO - JoineryType.Radius_Center_Point_Offset) ^ 2))
                End If
            Case WindowTypes.RadiusBar, WindowTypes.WideNeoAngleLeft
                'Locations are an x value
                ReDim LocBarXCoords(0)
                ' These shapes have a corner centre, so only one intersection is returned, on the
                ' side facing the viewer.
                If GlassFacing = FacingTypes.Exterior Then
                    ' For the exterior, the centre is near the right edge and the intersection
                    ' lies to its left.
                    LocBarXCoords(0) = window.Width - RPO - JoineryType.Radius_Center_Point_Offset - _
                        Sqrt((BarRadius ^ 2) - ((oGlass.DOStartY - window.StartY - RPO - JoineryType.Radius_Center_Point_Offset) ^ 2))
                Else
                    ' For the other facings, the centre is near the left edge and the intersection
                    ' lies to its right.
                    LocBarXCoords(0) = RPO + JoineryType.Radius_Center_Point_Offset + _
                        Sqrt((BarRadius ^ 2) - ((oGlass.DOStartY - window.StartY - RPO - JoineryType.Radius_Center_Point_Offset) ^ 2))
                End If
        End Select
        ' Shapes not listed, and two-point cases whose radius is too short, return Nothing, so
        ' callers must check for it.
        GetRadiusXLocs = LocBarXCoords
        LocBarXCoords = Nothing
    End Function
    'UPGRADE_NOTE: Object JoineryType may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'

    Public Overridable Sub GetSpecifyRadBars(ByVal oGlass As Glass, _
                                ByRef AlignRadBars() As Boolean,
                                ByVal BarXCoords() As Single,
                                ByRef JoineryType As JoineryInfoSunburst)
        ' Fills AlignRadBars with one True/False per entry in BarXCoords, meaning aligned with the
        ' vertical or not. In "Specify" mode the flags are read from the per-bar questions.
        ' Otherwise they are derived from the "Number Of Radius Bars" answer and the joinery's
        ' alignment priority. The order may then be reversed for right-to-left shapes.
        Dim EndPtr As Integer = 0
        Dim RadBarPtr As Integer = 0
        Dim TempPtr As Integer
        Dim TempBarPtr As Integer
        Dim I As Integer
        Dim GlassFacing As FacingTypes
        Dim ReCountBars As Boolean = False
        Dim ReCountCounter As Integer = 0
        Dim RevAlignRadBars() As Boolean
        Dim WindowShape As WindowTypes
        'Keep track of how many radius bars are supposed to be 
        'aligned with the 'Vertical' and store that value in EndPtr
        If Not BarXCoords Is Nothing Then
            ' ReDim Preserve keeps any flags the caller passed in. Bars the reversed walk below
            ' never visits keep their earlier value, and new slots start as False.
            ReDim Preserve AlignRadBars(UBound(BarXCoords))
        End If

        GetGlassShape(oGlass, WindowShape, GlassFacing)

        ' Each pass sets ReCountBars to True, so only the answer-rewriting branch below causes
        ' another pass. The counter check allows at most four passes, those with counter values 0
        ' to 3.
        While (Not ReCountBars)
            If ReCountCounter > 3 Then
                Exit While
            End If
            ReCountBars = True
            EndPtr = 0
            'for usability - we are now using direct access to
            'radius bar alignment questions rather than bar
            'count.
            If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
                Dim QuestionCount As Integer = 1
                ' Scans questions 1, 2, 3 and so on until one is missing. EndPtr counts the
                ' visible ones and RadBarPtr counts those answered "Yes".
                While Not oGlass.Questions("Align Radius " & QuestionCount & " with Vertical") Is Nothing
                    If oGlass.Questions("Align Radius " & QuestionCount & " with Vertical").Visible Then
                        EndPtr = EndPtr + 1
                        If oGlass.Questions("Align Radius " & QuestionCount & " with Vertical").CurrentStringValue = "Yes" Then
                            RadBarPtr = RadBarPtr + 1
                        End If
                    End If
                    QuestionCount = QuestionCount + 1
                End While
                QuestionCount = 1

                If Not BarXCoords Is Nothing Then
                    ' Bar index i maps to question i+1. A bar with no question, or with a hidden
                    ' one, keeps the default True set first.
                    For TempBarPtr = 0 To UBound(BarXCoords)
                        TempPtr = QuestionCount - 1
                        AlignRadBars(TempPtr) = True
                        If Not oGlass.Questions("Align Radius " & QuestionCount & " with Vertical") Is Nothing Then
                            If oGlass.Questions("Align Radius " & QuestionCount & " with Vertical").Visible Then
                                If oGlass.Questions("Align Radius " & QuestionCount & " with Vertical").CurrentStringValue = "Yes" Then
                                    AlignRadBars(TempPtr) = True
                                Else
                                    AlignRadBars(TempPtr) = False
                                End If
                            End If
                        End If
                        QuestionCount = QuestionCount + 1
                    Next
                End If

                'We change the number of radius bars if necessary,
                'or set the lower rectangle to false if necessary.
                If RadBarPtr > 0 Then
                    Try
                        ' The number of aligned bars found is written back as the "Number Of
                        ' Radius Bars" answer, marked as answered by the pattern, but only if the
                        ' answer looked up with that count is visible.
                        If oGlass.Questions("Number Of Radius Bars").Answers(RadBarPtr).Visible Then
                            oGlass.Questions("Number Of Radius Bars").SetCurrentAnswerByAnswerNameAndAnsweredBy(RadBarPtr.ToString, AnsweredBy.Pattern)
                        End If
                    Catch
                        'This can always happen if we are trying to set a answer which doesn't exist
                    End Try

                ElseIf RadBarPtr = 0 Then
                    Try
                        ' When no bar is aligned and a lower rectangle is used, zero radius bars
                        ' is chosen where that answer is visible, and answer visibility is then
                        ' refreshed.
                        If Not oGlass.Questions("Lower Rectangle Pattern").CurrentAnswer Is Nothing Then
                            If CBool((oGlass.Questions("Lower Rectangle Pattern").CurrentAnswer.StringValue = "Yes")) Then
                                If oGlass.Questions("Number Of Radius Bars").Answers(RadBarPtr).Visible Then
                                    oGlass.Questions("Number Of Radius Bars").SetCurrentAnswerByAnswerNameAndAnsweredBy(RadBarPtr.ToString, AnsweredBy.Pattern)
                                    SetAnswerVisibility(oGlass)
                                Else
                                    ' If zero is not an allowed answer, every visible "No"
                                    ' alignment question is switched to "Yes" and the whole count
                                    ' is rerun on the next pass.
                                    QuestionCount = 1
                                    ReCountBars = False
                                    ReCountCounter = ReCountCounter + 1
                                    While Not oGlass.Questions("Align Radius " & QuestionCount & " with Vertical") Is Nothing
                                        If oGlass.Questions("Align Radius " & QuestionCount & " with Vertical").Visible Then
                                            If oGlass.Questions("Align Radius " & QuestionCount & " with Vertical").CurrentStringValue = "No" Then
                                                oGlass.Questions("Align Radius " & QuestionCount & " with Vertical").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Align Radius " & QuestionCount & " with Vertical").Answers("Yes"), AnsweredBy.Pattern)
                                            End If
                                        End If
                                        QuestionCount = QuestionCount + 1
                                    End While
                                End If
                            End If
                        End If
                    Catch
                        'This can always happen if we are trying to set a answer which doesn't exist
                    End Try
                End If
            Else
                ' Without coordinates there is nothing to flag, so the method returns before the
                ' reversal step.
                If BarXCoords Is Nothing Then Exit Sub
                Dim TotalXCoords, EndRadBarPtr, ShapeCenterDivisionBarPtr, BarsOnOneSideOfVert, StopPtr, Offset As Integer
                Dim bReversed As Boolean
                '6/15/06
                'This code block is rewritten to reflect the new radius bar alignment priority constraint

                Dim SpecifiedNumRadBarsQuestion As Question
                SpecifiedNumRadBarsQuestion = oGlass.Questions("Number Of Radius Bars")
                Dim SpecifiedNumRadBars As Integer
                If Not SpecifiedNumRadBarsQuestion Is Nothing Then
                    If SpecifiedNumRadBarsQuestion.Visible Then
                        ' A missing or hidden question leaves SpecifiedNumRadBars at 0, which for
                        ' most shapes makes bReversed True.
                        SpecifiedNumRadBars = CInt(SpecifiedNumRadBarsQuestion.CurrentFloatValue)
                    End If
                End If
                'SpecifiedNumRadBars are number of nonaligned radius bars FYI

                'The total number of radius bar
                Dim NumRadBars As Integer = BarXCoords.Length
                EndPtr = BarXCoords.Length

                ' bReversed means that fewer bars are requested than could be placed, so only some
                ' are flagged by walking in priority order. Corner-centred shapes compare against
                ' every bar, while the others compare against the bars on one side of the
                ' vertical.
                Select Case oGlass.GlassShape
                    'Radius bars are assumed aligned for the following window shapes
                    Case WindowTypes.RadiusBar, WindowTypes.Oval, WindowTypes.TallNeoAngleLeft, _
                         WindowTypes.TallNeoAngleRight, WindowTypes.WideNeoAngleLeft, WindowTypes.WideNeoAngleRight
                        If NumRadBars > SpecifiedNumRadBars Then
                            bReversed = True
                        End If
                    Case Else
                        If NumRadBars Mod 2 = 0 Then
                            ' For example, 7 bars with 2 specified gives (7 - 1) / 2 = 3, which
                            ' exceeds 2, so bReversed is set.
                            If (NumRadBars / 2) > SpecifiedNumRadBars Then
                                bReversed = True
                            End If
                        End If
                        If NumRadBars Mod 2 = 1 Then
                            If ((NumRadBars - 1) / 2) > SpecifiedNumRadBars Then
                                bReversed = True
                            End If
                        End If
                End Select

                ' Index of the last bar left of the vertical. For example, 6 bars give 3 - 0 - 1 =
                ' 2, so indexes 0 to 2 form one side.
                BarsOnOneSideOfVert = CInt(GeneralMath.Round(BarXCoords.Length / 2, 0, 2)) - BarXCoords.Length Mod 2 - 1

                Dim Start, Stop1, Offset1 As Integer
                ' Start, Stop1 and Offset1 set the walk direction. Facing-specific cases cover the
                ' whole array, while DirectionLess covers only the first side, because the other
                ' side is mirrored below.
                Select Case JoineryType.RadiusBarAlignmentPriority
                    Case RadiusBarAlignments.OutsideToInside
                        'Start at the outside and work in
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Interior
                                Start = BarXCoords.Length - 1
                                Stop1 = LBound(BarXCoords)
                                Offset1 = -1
                            Case FacingTypes.Exterior
                                Start = LBound(BarXCoords)
                                Stop1 = BarXCoords.Length - 1
                                Offset1 = 1
                            Case Else
                                Start = LBound(BarXCoords)
                                Stop1 = CInt(GeneralMath.Round(BarXCoords.Length / 2, 0, 2)) - BarXCoords.Length Mod 2 - 1
                                Offset1 = 1
                        End Select
                    Case RadiusBarAlignments.InsideToOutside
                        'Start at the inside and work out
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Interior
                                Start = LBound(BarXCoords)
                                Stop1 = BarXCoords.Length - 1
                                Offset1 = 1
                            Case FacingTypes.Exterior
                                Start = BarXCoords.Length - 1
                                Stop1 = LBound(BarXCoords)
                                Offset1 = -1
                            Case Else
                                Start = CInt(GeneralMath.Round(BarXCoords.Length / 2, 0, 2)) - BarXCoords.Length Mod 2 - 1
                                Stop1 = LBound(BarXCoords)
                                Offset1 = -1
                        End Select
                    ' Normal priority cancels the partial walk, so every bar ends up aligned.
                    Case RadiusBarAlignments.Normal
                        'Handle a normal order
                        bReversed = False
                End Select
                ' Flags the first SpecifiedNumRadBars bars met in walk order. EndRadBarPtr
                ' advances on every step, including steps that flag nothing.
                If bReversed Then
                    ShapeCenterDivisionBarPtr = 0
                    EndRadBarPtr = (1 + NumRadBars Mod 2)
                    For TempBarPtr = Start To Stop1 Step Offset1
                        If ShapeCenterDivisionBarPtr < SpecifiedNumRadBars Then
                            AlignRadBars(TempBarPtr) = True
                            If oGlass.GlassFacing = FacingTypes.DirectionLess Then
                                ' For DirectionLess glass, each flagged bar also flags a bar past
                                ' the vertical, counted from BarsOnOneSideOfVert + 1 + n Mod 2
                                ' upward as the walk proceeds.
                                AlignRadBars(BarsOnOneSideOfVert + EndRadBarPtr) = True
                            End If
                            ShapeCenterDivisionBarPtr = ShapeCenterDivisionBarPtr + 1
                        End If
                        EndRadBarPtr = EndRadBarPtr + 1
                    Next TempBarPtr
                Else
                    ' With no reduction needed, every bar is aligned.
                    For TempBarPtr = 0 To UBound(BarXCoords)
                        AlignRadBars(TempBarPtr) = True
                    Next

                End If
            End If
        End While

        RevAlignRadBars = Nothing
        If Not IsNothing(GlassFacing) And Not BarXCoords Is Nothing Then
            If ApplyRightToLeft(oGlass, oGlass.GlassShape, GlassFacing) Then
                TempBarPtr = 0
                ' Reverses the first EndPtr flags and copies the rest unchanged. EndPtr is the
                ' visible question count in Specify mode and the coordinate count otherwise. For
                ' example, EndPtr 3 turns [T,F,F,T] into [F,F,T,T].
                If EndPtr > 0 Then
                    'If the facing is NOT interior, then order of the locations
                    'is left to right.
                    For I = EndPtr - 1 To 0 Step -1
                        ReDim Preserve RevAlignRadBars(TempBarPtr)
                        RevAlignRadBars(TempBarPtr) = AlignRadBars(I)
                        TempBarPtr = TempBarPtr + 1
                    Next I
                    ' Flags past EndPtr keep their own index, so only the leading block changes
                    ' order.
                    For I = EndPtr To UBound(AlignRadBars)
                        ReDim Preserve RevAlignRadBars(I)
                        RevAlignRadBars(I) = AlignRadBars(I)
                    Next I
                    AlignRadBars = RevAlignRadBars
                End If
            End If
        End If

    End Sub



    ''' <summary>
    ''' Moves the scallop point in place to the connection point computed from it and returns True.
    ''' When no point comes back, the arguments are left unchanged and the function's default
    ''' Boolean result, False, is returned.
    ''' </summary>
    Private Function SetScallopConnectionPoint(ByVal TempJoinery As JoineryInfoSunburst, _
                                        ByVal oGB As GrilleBar, _
                                        ByRef ScallopXPoint As Single, _
                                        ByRef ScallopYPoint As Single) As Boolean
        Dim oPoint As Point
        oPoint = GetScallopConnectionPoint(TempJoinery, oGB, New Point(ScallopXPoint, ScallopYPoint))
        If Not IsNothing(oPoint) Then
            ScallopXPoint = oPoint.X
            ScallopYPoint = oPoint.Y
            Return True
        End If
    End Function

#End Region
End Class
