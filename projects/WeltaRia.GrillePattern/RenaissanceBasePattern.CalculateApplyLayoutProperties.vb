' Builds the layout record that a Renaissance grille pattern draws from. It also supplies helpers
' that size border bars, reconcile a user-entered flanker spoke angle, proportion spoke angles and
' count division openings. CalculateApplyLayoutProperties reads the shared window and Grilleapp
' state and the glass's question answers, and shifts the glass daylight-opening coordinates to be
' relative to the window. It then calls GetRPO, CalculateInsideRadius and the division width and
' height helpers to fill the rest of the record. The flanker-angle helpers record their outcome in
' blnFlankerPAOverwritten and write the chosen angle back, in degrees, to the first glass's
' "Flanker Spoke Angle" question, while working in radians.
Imports WeltaRia.pp_utilities.Utilities

Partial Public MustInherit Class RenaissanceBasePattern
    Inherits PatternLibrary


#Region "Declarations"

#End Region

#Region "Calculate Apply Layout Properties"

    ''' <summary>
    ''' Joinery is fetched first because its offsets and references feed several fields, and
    ''' GlassShape must be assigned before CalculateInsideRadius runs, since that method branches on
    ''' it.
    ''' </summary>
    Private Function CalculateApplyLayoutProperties(ByVal oGlass As Glass) As ApplyLayoutPropertiesRenaissance
        Dim ApplyLayoutProperties As ApplyLayoutPropertiesRenaissance
        Dim Joinery As JoineryInfoRenaissance = Nothing
        Joinery = GetJoineryTypeForPatternRenaissance(oGlass)
        ApplyLayoutProperties = New ApplyLayoutPropertiesRenaissance
        With ApplyLayoutProperties
            .WindowHeight = window.Height
            .WindowWidth = window.Width
            .BarThickness = Grilleapp.BarThickness
            .HeightO = Joinery.LightSpeedHeightOffset
            .WidthO = Joinery.LightSpeedWidthOffset
            ' The daylight-opening box is moved into window-relative coordinates, e.g. glass
            ' DOStartX 12.5 with window StartX 2.5 gives 10, and a DOWidth of 20 then gives DOEndX
            ' 30.
            .DOStartX = oGlass.DOStartX - window.StartX
            .DOStartY = oGlass.DOStartY - window.StartY
            .DOEndX = .DOStartX + oGlass.DOWidth
            .DOEndY = .DOStartY + oGlass.DOHeight
            ' GetGlassShape fills GlassShape and GlassFacing through its ByRef arguments; the
            ' facing Select below and CalculateInsideRadius both depend on these values.
            GetGlassShape(oGlass, .GlassShape, .GlassFacing)
            ' When no grille arc radius measurement exists, RadiusXA and RadiusYA keep whatever
            ' the new record started with.
            If window.Dimensions.FindByType(MeasurementTypes.wpGrilleArcRadiusX) IsNot Nothing Then
                .RadiusXA = window.Dimensions.FindByType(MeasurementTypes.wpGrilleArcRadiusX).Value
                .RadiusYA = window.Dimensions.FindByType(MeasurementTypes.wpGrilleArcRadiusY).Value
            ElseIf window.Dimensions.FindByType(MeasurementTypes.wpGrilleArcRadiusX) IsNot Nothing Then
                .RadiusXA = window.Dimensions.FindByType(MeasurementTypes.wpGrilleArcRadiusX).Value
                .RadiusYA = window.Dimensions.FindByType(MeasurementTypes.wpGrilleArcRadiusY).Value
            End If
            .FrameYA = .RadiusYA
            ' The arc centre lies RadiusYA above the window's top edge, e.g. RadiusYA 18 and
            ' window StartY 4 give RadCenterY -14.
            .RadCenterY = -CSng(.RadiusYA)
            .RadCenterY = .RadCenterY + window.StartY
            ' Right-facing arcs centre beyond the right edge and left-facing arcs before the left
            ' edge, e.g. StartX 0, width 48, RadiusXA 24 gives 72 or -24; other facings use the
            ' mid-width.
            Select Case .GlassFacing
                Case FacingTypes.wpRight
                    .RadCenterX = window.StartX + .WindowWidth + .RadiusXA
                Case FacingTypes.wpLeft
                    .RadCenterX = window.StartX - .RadiusXA
                Case Else
                    .RadCenterX = .WindowWidth / 2
            End Select
            Select Case window.WindowType
                ' Exterior-radius windows override the facing result with the mid-width and a
                ' negated half-width radius, e.g. width 48 gives RadCenterX 24 and RadiusXA -24.
                Case WindowTypes.wpExteriorRadius
                    .RadCenterX = window.Width / 2
                    .RadiusXA = -window.Width / 2
            End Select
            .RPO = GetRPO()
            ' CInt rounds the float answers to the nearest even integer on a tie, so 2.5 becomes 2
            ' and 3.5 becomes 4.
            .NumRadius = CInt(oGlass.Questions("Number Of Radius Bars").CurrentFloatValue)
            .NumWide = CInt(oGlass.Questions("Number Wide").CurrentFloatValue)
            .NumSpokes = CInt(oGlass.Questions("Number of Spokes").CurrentFloatValue)
            ' With a DO-referenced joinery the bar count becomes an opening count, e.g. 3 wide
            ' becomes 4.
            If Joinery.WideHighReference = BasePatternLibrary.WideHighReference.DOReference Then
                .NumWide = .NumWide + 1
            End If
            .NumHigh = GetRectNumHigh(oGlass, Joinery)
            ' A hidden question counts as "No" even if its stored answer is "Yes"; And evaluates
            ' both sides, so the question must exist.
            If oGlass.Questions("Bring Horizontal Bars Through").CurrentStringValue = "Yes" And oGlass.Questions("Bring Horizontal Bars Through").Visible = True Then
                .BHorzThrough = True
            Else
                .BHorzThrough = False
            End If

            ' Palladian and Veneto windows tie vertical pass-through to horizontal pass-through;
            ' every other window accepts "Yes" or "Custom Aligned" only while the question is
            ' visible.
            If (window.WindowType = WindowTypes.wpPalladian Or window.WindowType = WindowTypes.wpVeneto) And .BHorzThrough Then
                .BVertThrough = True
            Else

                If (oGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Yes" Or oGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Custom Aligned") And oGlass.Questions("Bring Vertical Bars Through").Visible = True Then
                    .BVertThrough = True
                Else
                    .BVertThrough = False
                End If
            End If


            ' These helpers fill their outputs by reference, and the division end points are
            ' derived from them, e.g. DivStartX 2 with DivWidth 30 gives DivEndX 32.
            GetSpecifyCoordinates(oGlass, .SpecifyXLocs, .SpecifyYLocs)
            CalculateInsideRadius(oGlass, ApplyLayoutProperties)
            GetDOWidth(oGlass, window, .DivStartX, .DivWidth, Joinery)
            GetDOHeight(oGlass, window, .DivStartY, .DivHeight, Joinery)
            .DivEndX = .DivStartX + .DivWidth
            .DivEndY = .DivStartY + .DivHeight

            ' A radius bar count of zero is raised to 1 only after everything else is set, so
            ' consumers of the returned record never see zero, while negative counts pass through
            ' unchanged.
            If .NumRadius = 0 Then .NumRadius = 1
        End With
        Return ApplyLayoutProperties
    End Function
    ''' <summary>
    ''' For exterior-radius glass the inside radius is the window radius less the part of the window
    ''' below the opening's bottom. For interior-radius glass it is taken from the first radius
    ''' segment; if no such segment exists, iRadius keeps its prior value.
    ''' </summary>
    Private Sub CalculateInsideRadius(ByVal oglass As Glass, ByRef ApplyLayoutProperties As ApplyLayoutPropertiesRenaissance)
        Dim Joinery As JoineryInfoRenaissance
        Dim oSegList As SegmentList
        Dim oSeg As ISegment
        Joinery = GetJoineryTypeForPatternRenaissance(oglass)
        With ApplyLayoutProperties
            Select Case .GlassShape
                Case WindowTypes.wpExteriorRadius
                    ' Example: radius 30, window height 40 and DOEndY 36 give iRadius 26.
                    .iRadius = window.Dimensions.FindByType(MeasurementTypes.wpRadius).Value - window.Height + .DOEndY
                    Select Case Joinery.DivisionStartPoint
                        Case DivisionStartPointEnum.GlassBiteReference
                            ' With glass-bite reference the glass bottom is used instead, e.g.
                            ' glass StartY 5, Height 35 and window StartY 0 give 30 - 40 + 40 =
                            ' 30.
                            .iRadius = window.Dimensions.FindByType(MeasurementTypes.wpRadius).Value - window.Height + (oglass.StartY + oglass.Height) - window.StartY
                    End Select
                Case WindowTypes.wpInteriorRadius
                    oSegList = New SegmentList
                    ' When DivisionStartPoint matches neither case, the empty new list is searched
                    ' and iRadius stays unchanged.
                    Select Case Joinery.DivisionStartPoint
                        Case DivisionStartPointEnum.GlassBiteReference
                            oSegList = oglass.GlassSegments
                        Case DivisionStartPointEnum.DivisionReference
                            oSegList = oglass.DOSegments
                    End Select
                    For Each oSeg In oSegList
                        If oSeg.SegmentType = SegmentTypes.wpSegRadius Then
                            .iRadius = CType(oSeg, RadiusSegment).Radius
                            ' Only the first radius segment in list order is used.
                            Exit For
                        End If
                    Next
            End Select
        End With
    End Sub


#End Region
#Region "Functions To Apply Elements To The Pattern"
#Region "GetRPO"
    ''' <summary>
    ''' The pivoted-outside height takes precedence; the fighting height is a fallback for
    ''' proportioned arch tops and Palladians only; otherwise the Single default of 0 is returned.
    ''' </summary>
    Private Function GetRPO() As Single
        If window.Dimensions.FindByType(MeasurementTypes.wpGrilleRadiallyPivotedOutsideHeight) IsNot Nothing Then
            GetRPO = window.Dimensions.FindByType(MeasurementTypes.wpGrilleRadiallyPivotedOutsideHeight).Value
        ElseIf (window.WindowType = WindowTypes.wpProportionedArchTop Or window.WindowType = WindowTypes.wpPalladian) AndAlso _
            window.Dimensions.FindByType(MeasurementTypes.wpGrilleFightingHeight) IsNot Nothing Then
            GetRPO = window.Dimensions.FindByType(MeasurementTypes.wpGrilleFightingHeight).Value
        End If
        ' Proportioned arch tops always end with height minus half the width, overriding either
        ' measurement, e.g. 60 - 48 / 2 = 36.
        If window.WindowType = WindowTypes.wpProportionedArchTop Then
            GetRPO = window.Height - window.Width / 2
        End If
    End Function
#End Region
#Region "ApplyBars"
    Private Sub ApplyHorizontalBars(ByVal oGlass As Glass, ByVal ApplyLayoutProperties As ApplyLayoutPropertiesRenaissance)
    End Sub
    Private Sub ApplyVerticalBars(ByVal oGlass As Glass, ByVal ApplyLayoutProperties As ApplyLayoutPropertiesRenaissance)
    End Sub
    Private Sub ApplyInsideVerticalRadiusBars(ByVal oGlass As Glass, ByVal ApplyLayoutProperties As ApplyLayoutPropertiesRenaissance)
    End Sub
    Private Sub ApplyInsideSpokesBars(ByVal oGlass As Glass, ByVal ApplyLayoutProperties As ApplyLayoutPropertiesRenaissance)
    End Sub
    Private Sub ApplyFlankerSpokeBars(ByVal oGlass As Glass, ByVal ApplyLayoutProperties As ApplyLayoutPropertiesRenaissance)
    End Sub
    Private Sub ApplyHubBars(ByVal oGlass As Glass, ByVal ApplyLayoutProperties As ApplyLayoutPropertiesRenaissance)
    End Sub
    Private Sub ApplyRadiusBars(ByVal oGlass As Glass, ByVal ApplyLayoutProperties As ApplyLayoutPropertiesRenaissance)
    End Sub

#End Region

#Region "Border Patterns"
    ''' <summary>
    ''' Outer bars get the joinery border size as their specified position, and their "Changed" flag
    ''' is set to TRUE; inner bars are flagged FALSE. Missing questions are skipped.
    ''' </summary>
    Private Sub SetBorderGrid(ByVal oGlass As Glass, ByVal Joinery As JoineryInfo)
        Dim oQuestion As Question
        Dim JoineryU As JoineryInfoRenaissance
        JoineryU = GetJoineryTypeForPatternRenaissance(oGlass)
        Dim dBorderSize As Single = JoineryU.BorderSize
        Dim iI As Integer
        Dim iNumVis As Integer, iNumHis As Integer
        GetCSNumVis(oGlass, iNumVis, iNumHis, JoineryU, False)
        ' Vertical bars are touched only when there are at least three; with one or two, their
        ' questions keep their current answers.
        For iI = 1 To iNumVis
            If iNumVis >= 3 Then
                If iI = 1 Or iI = iNumVis Then
                    oQuestion = oGlass.Questions("Vertical Specify " & iI)
                    If Not IsNothing(oQuestion) Then _
                    oQuestion.SetCurrentFloatValueAndAnsweredBy(dBorderSize, AnsweredBy.wpDefaultValue)
                    oQuestion = oGlass.Questions("Vertical Changed " & iI)
                    If Not IsNothing(oQuestion) Then _
                    oQuestion.SetCurrentStringValueAndAnsweredBy("TRUE", AnsweredBy.wpDefaultValue)
                Else
                    oQuestion = oGlass.Questions("Vertical Changed " & iI)
                    If Not IsNothing(oQuestion) Then _
                     oQuestion.SetCurrentStringValueAndAnsweredBy("FALSE", AnsweredBy.wpDefaultValue)

                End If
            End If
        Next

        For iI = 1 To iNumHis
            ' The last horizontal bar always gets the border size, but the first only when there
            ' are three or more, e.g. with 2 bars, bar 1 is flagged FALSE and bar 2 gets the
            ' border.
            If (iI = 1 And iNumHis >= 3) Or iI = iNumHis Then
                ' In a Ladder Prairie configuration the first horizontal bar is left entirely as
                ' it was; the answer objects are compared by reference.
                If iI = 1 And oGlass.Questions("Pattern Configuration").CurrentAnswer Is oGlass.Questions("Pattern Configuration").Answers("Ladder Prairie") Then Continue For
                oQuestion = oGlass.Questions("Horizontal Specify " & iI)
                If Not IsNothing(oQuestion) Then _
                oQuestion.SetCurrentFloatValueAndAnsweredBy(dBorderSize, AnsweredBy.wpDefaultValue)
                oQuestion = oGlass.Questions("Horizontal Changed " & iI)
                If Not IsNothing(oQuestion) Then _
                oQuestion.SetCurrentStringValueAndAnsweredBy("TRUE", AnsweredBy.wpDefaultValue)
            Else
                oQuestion = oGlass.Questions("Horizontal Changed " & iI)
                If Not IsNothing(oQuestion) Then
                    oQuestion.SetCurrentStringValueAndAnsweredBy("FALSE", AnsweredBy.wpDefaultValue)
                End If
            End If
        Next
    End Sub
#End Region

#Region "Flanker Spoke Angle"
    ''' <summary>
    ''' Records whether the user's angle replaced the computed one; when it did, the passed joinery
    ''' is switched to above-corner spoke intersection and a head-side-mitered tri corner becomes a
    ''' plain tri corner.
    ''' </summary>
    Private Sub FlankerPAOverwritten(ByVal SetValue As Boolean, ByVal JoineryI As JoineryInfoRenaissance)
        blnFlankerPAOverwritten = SetValue
        If blnFlankerPAOverwritten = True Then
            JoineryI.CornerSpokeIntersection = CornerSpokeIntersectionType.AboveCorner
            Select Case JoineryI.TriCornerType
                Case TriCornerConstruction.HeadSideMitered_SpokeMiteredToCenter
                    JoineryI.TriCornerType = TriCornerConstruction.Tri_Corner
                Case TriCornerConstruction.SideSpokeMitered_HeadLappedToSpoke
                    Exit Select
            End Select
        End If
    End Sub
    ''' <summary>
    ''' FlankerPA is in radians and the question holds degrees, e.g. 0.5236 is stored as 30.
    ''' </summary>
    Private Sub setFlankerSpokeAngle(ByVal FlankerPA As Double)
        If glass.Item(0).Questions("Flanker Spoke Angle") IsNot Nothing Then
            glass.Item(0).Questions("Flanker Spoke Angle").SetCurrentFloatValueAndAnsweredBy(FlankerPA * 180 / Math.PI, AnsweredBy.wpDefaultValue)
        End If
    End Sub
    ''' <summary>
    ''' A visible question first clears the overwritten flag, and a positive degree answer then
    ''' replaces the angle, e.g. 45 becomes 0.7854 radians, and sets the flag again. Errors are
    ''' swallowed, and Finally writes the resulting angle back.
    ''' </summary>
    Private Function getFlankerSpokeAngle(ByVal FlankerPA As Double, ByVal JoineryI As JoineryInfoRenaissance) As Double
        Dim FlankerAngle As Double = FlankerPA
        Try
            If glass.Item(0).Questions("Flanker Spoke Angle") IsNot Nothing Then
                If glass.Item(0).Questions("Flanker Spoke Angle").Visible = True Then
                    FlankerPAOverwritten(False, JoineryI)
                    If glass.Item(0).Questions("Flanker Spoke Angle").CurrentFloatValue > 0 Then
                        FlankerPA = glass.Item(0).Questions("Flanker Spoke Angle").CurrentFloatValue
                        FlankerPA = FlankerPA * Math.PI / 180
                        FlankerPAOverwritten(True, JoineryI)
                    End If
                End If
            End If

        Catch
        Finally
            setFlankerSpokeAngle(FlankerPA)
        End Try
        Return FlankerPA
    End Function
    ''' <summary>
    ''' Without SpecifySpokeAngle the computed angle is kept and shown. With below-corner angles
    ''' allowed, the user value wins; otherwise only a larger user angle is accepted. For example,
    ''' computed 0.6 radians against a user 30 degrees keeps 0.6 and writes back about 34.4.
    ''' </summary>
    Private Function GetSetFlankerSpokeAngle(ByRef JoineryI As JoineryInfoRenaissance, ByVal FlankerPA As Double) As Double
        If JoineryI.SpecifySpokeAngle = True Then
            If JoineryI.SpecifySpokeAngleBelowCorner = True Then
                FlankerPA = getFlankerSpokeAngle(FlankerPA, JoineryI)
            Else
                Dim FlankerPASpec As Double = getFlankerSpokeAngle(FlankerPA, JoineryI)
                If FlankerPASpec > FlankerPA Then
                    FlankerPA = FlankerPASpec
                Else
                    setFlankerSpokeAngle(FlankerPA)
                End If
            End If
        Else
            setFlankerSpokeAngle(FlankerPA)
        End If
        Return FlankerPA
    End Function
    ''' <summary>
    ''' The flanker's complement angle is scaled down linearly with the spoke's horizontal distance
    ''' from the flanker, reaching zero at the mid-width or far division edge. The result is then
    ''' measured from vertical according to the glass facing.
    ''' </summary>
    Private Function GetSpokeAngle_ProportionedAngles(ByVal oGlass As Glass, ByVal ApplyLayoutProperties As ApplyLayoutPropertiesRenaissance, ByVal FlankerAngle As Double, ByVal FlankerX As Single, ByVal SpokeX As Single, ByVal DivStartX As Single) As Double
        FlankerAngle = Math.PI / 2 - FlankerAngle
        Dim SpokeAngle As Double
        If window.WindowType = WindowTypes.wpExteriorRadius Then
            ' Example: width 48, StartX 0, FlankerX 8 and SpokeX 16 give a fraction of 8 / 16 =
            ' 0.5, so a complement of pi/3 becomes pi/6, and a right or centred facing returns
            ' 2pi/3.
            SpokeAngle = FlankerAngle - (FlankerAngle * ((SpokeX - FlankerX) / ((window.Width / 2) - (FlankerX - window.StartX))))
        Else
            ' The distance formula follows the window's facing, while the final turn below follows
            ' the glass's facing.
            If window.Facing = FacingTypes.wpRight Then
                SpokeAngle = FlankerAngle - (FlankerAngle * ((SpokeX - FlankerX) / (window.Width - DivStartX - (FlankerX - window.StartX))))
            Else
                SpokeAngle = FlankerAngle - (FlankerAngle * ((FlankerX - SpokeX) / (FlankerX - window.StartX - DivStartX)))
            End If
        End If
        If ApplyLayoutProperties.GlassFacing = FacingTypes.wpRight Then
            SpokeAngle = Math.PI / 2 + SpokeAngle
        ElseIf ApplyLayoutProperties.GlassFacing = FacingTypes.wpLeft Then
            SpokeAngle = Math.PI / 2 - SpokeAngle
        Else
            SpokeAngle = Math.PI / 2 + SpokeAngle
        End If
        Return SpokeAngle
    End Function
#End Region

#Region "GetJoineryTypeForPattern"

    ''' <summary>
    ''' In this class the hook leaves FlankerPA unchanged; a derived pattern can override it to
    ''' adjust the angle through the ByRef argument.
    ''' </summary>
    Public Overridable Sub CustomizeFlankerSpokeAngle(ByRef FlankerPA As Double, ByVal sXCoord As Single, ByVal sYCoord As Single, ByVal sGrilleRadius As Single, ByVal oGlass As Glass, ByVal JoineryI As JoineryInfo)

    End Sub

    ''' <summary>
    ''' Computes the opening counts wide and high from the question answers, adjusted by pattern
    ''' configuration and joinery references.
    ''' </summary>
    Private Sub GetCSNumDOs(ByVal oglass As Glass, ByRef NumWide As Integer, ByRef NumHigh As Integer, ByRef Joineryi As JoineryInfoRenaissance)
        Dim iNumFlankerSpokes As Integer
        Dim iNumRadiusBars As Integer
        Dim bLadder As Boolean
        Dim wpShape As WindowTypes
        ' Glass without its own shape falls back to the window type.
        If oglass.GlassShape = WindowTypes.wpNothing Then
            wpShape = window.WindowType
        Else
            wpShape = oglass.GlassShape
        End If
        Try
            ' If the spokes lookup throws, the spoke count stays 0; either failure sets the radius
            ' bar count to 1.
            iNumFlankerSpokes = CInt(oglass.Questions("Number of Spokes").CurrentFloatValue)
            iNumRadiusBars = CInt(oglass.Questions("Number Of Radius Bars").CurrentFloatValue)
        Catch
            iNumRadiusBars = 1
        End Try
        NumWide = CInt(oglass.Questions("Number Wide").CurrentFloatValue)
        NumHigh = CInt(oglass.Questions("Number High").CurrentFloatValue)
        ' Two wide on exterior-radius glass is treated as semi-round, which skips all the
        ' configuration and horizontal-reference adjustments below.
        If NumWide = 2 Then
            Select Case wpShape
                Case WindowTypes.wpExteriorRadius
                    wpShape = WindowTypes.wpSemiRound
                Case WindowTypes.wpInteriorRadius
            End Select
        End If
        'added radius glass to condition NumRadiusBars...
        'this is now a legit Renaissance category

        If Not (wpShape = WindowTypes.wpSemiRound) Then
            Select Case oglass.Questions("Pattern Configuration").CurrentStringValue
                Case "Ladder"
                    ' The ladder cases test the glass's own shape, not wpShape, e.g. 5 spokes and
                    ' 2 radius bars give 4 + 4 = 8 wide on exterior-radius glass and 5 + 2 = 7
                    ' otherwise.
                    Select Case oglass.GlassShape
                        Case WindowTypes.wpExteriorRadius
                            NumWide = iNumFlankerSpokes - 1
                            NumWide = NumWide + iNumRadiusBars * 2
                        Case Else
                            NumWide = iNumFlankerSpokes
                            NumWide = NumWide + iNumRadiusBars * 1
                    End Select
                    bLadder = True
                Case "Ladder Prairie"
                    Select Case oglass.GlassShape
                        Case WindowTypes.wpExteriorRadius
                            NumWide = iNumFlankerSpokes - 1
                            NumWide = NumWide + iNumRadiusBars * 2
                        Case Else
                            NumWide = iNumFlankerSpokes
                            NumWide = NumWide + iNumRadiusBars * 1
                    End Select
                    bLadder = True
                Case "Border"
                Case "Closed Hub", "Solid Hub", "Split Hub"
                    ' Hub patterns with no rows high default to three openings wide.
                    If NumHigh <= 0 Then
                        NumWide = 3
                    End If

            End Select
            Select Case Joineryi.HorizontalDivisionReference
                Case HorizontalDivisionReference.NumberHigh_At_Center
                Case HorizontalDivisionReference.NumberHigh_At_Side
                    NumHigh = NumHigh + 1
                Case HorizontalDivisionReference.NumberHighByRectangle
                    ' Rectangle-based counting adds one row per radius bar plus one, e.g. 2 high
                    ' with 2 radius bars becomes 5.
                    NumHigh = NumHigh + (iNumRadiusBars + 1)
            End Select
        End If


        ' Ladders already count openings, so the DO-reference increment applies to their height
        ' only.
        If Joineryi.WideHighReference = WideHighReference.DOReference And bLadder = False Then
            'this is for radiused grilles
            NumWide = NumWide + 1
        End If
        If Joineryi.WideHighReference = WideHighReference.DOReference Then
            NumHigh = NumHigh + 1
        End If
    End Sub

#End Region
#End Region
End Class
