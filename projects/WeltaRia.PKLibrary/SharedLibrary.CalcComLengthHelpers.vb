' Builds surround trim outlines for window shapes and supplies the geometry and rounding helpers
' they rely on. DrawSurround turns a segment list into CompSegments through GetCompSegments, which
' gives each segment a Top, Right, Bottom or Left orientation by window type and segment count. It
' then runs CalcCompLengths twice, with different head, side and sill offsets, to get two
' outlines. Each segment of the first outline is paired with its counterpart in the second, each
' matched pair becomes one closed Surround grille bar, and one of the two outlines can also be
' handed back as a segment list. GetOAValues and GetOAMeasurements compute overall bounding boxes,
' and MathHelpers rounds values to a tolerance, converts angles and works out simple rectangle
' sizes.
Option Strict On
Imports WeltaRia.EngineeringMeasurements
Imports WeltaRia.WallTools
Imports System.Math
Imports TormeVex
Imports TormeVex.GeneralMath
Imports ZALDETIA.ProjectAccess
Imports System.Runtime.InteropServices
Imports WeltaRia
Imports WeltaRia.EngMeasureFuncs


Partial Public Class SharedLibrary
    Inherits WeltaRia.VSAPKLibrary

    Partial Public Class CalcComLengthHelpers
        Inherits VSACommon

        ''' <summary>
        ''' Returns one GrilleBar for each segment of the first outline that finds a partner in the
        ''' second; unmatched segments add nothing, so the list can be shorter than oSegList, and it
        ''' is empty when GetCompSegments gives Nothing. The first CalcCompLengths call uses the
        ''' negated offsets and the second uses width minus offset, so for each orientation the two
        ''' settings differ by exactly the width: a side offset of 0.5 and side width of 3 give -0.5
        ''' and 2.5. ISSurround is written only when the caller passes a list in; its old contents
        ''' are replaced, not read.
        ''' </summary>
        Public Shared Function DrawSurround(ByVal oSegList As SegmentList, ByVal Shape As WindowTypes, ByVal SurroundSillOffset As Single,
                               ByVal SurroundSideOffset As Single, ByVal SurroundHeadOffset As Single, ByVal SurroundSillWidth As Single,
                               ByVal SurroundSideWidth As Single, ByVal SurroundHeadWidth As Single, Optional ByRef ISSurround As SegmentList = Nothing) As GrilleBarList

            Dim retGrilleBarList As New GrilleBarList

            'this function has an offset capability for for surrounds.  It is used to offset the od and id profiles from the wall size values
            '  resulting values represent sad surround size values.
            Dim oCompSegments(oSegList.Count - 1) As CompSegment
            Dim intCount As Integer
            Dim oVariableInfo As CompSettings

            oCompSegments = GetCompSegments(oSegList, Shape, FacingTypes.Out)
            If oCompSegments Is Nothing Then Return retGrilleBarList

            'First, campute outer most polygon using MITER joinery
            oVariableInfo.HeadO = -SurroundHeadOffset
            oVariableInfo.SideO = -SurroundSideOffset
            oVariableInfo.SillO = -SurroundSillOffset

            Dim TempCompSeg() As CompSegment
            Dim SourceCompSeg() As CompSegment = Nothing
            ' TempCompSeg holds the first outline, built from the negated offsets set just above.
            TempCompSeg = CalcCompLengths(oCompSegments, oVariableInfo)

            Dim TargetCompSeg() As CompSegment
            Dim dblRadiusEndAngle As Double
            Dim dblRadiusStartAngle As Double
            Dim dblRadiusSweepAngle As Double
            ' The copy keeps SourceCompSeg's length equal to TempCompSeg's, growing it one slot
            ' per pass; start and end points get new Point objects with only X and Y copied, and
            ' Seg is not among the copied fields, so it stays empty in SourceCompSeg.
            For intCount = 0 To UBound(TempCompSeg)
                ReDim Preserve SourceCompSeg(intCount)
                SourceCompSeg(intCount).EndPoint = New Point()
                SourceCompSeg(intCount).StartPoint = New Point()
                SourceCompSeg(intCount).JoineryEndAngle = TempCompSeg(intCount).JoineryEndAngle
                SourceCompSeg(intCount).EndPoint.X = TempCompSeg(intCount).EndPoint.X
                SourceCompSeg(intCount).EndPoint.Y = TempCompSeg(intCount).EndPoint.Y
                SourceCompSeg(intCount).ISRadius = TempCompSeg(intCount).ISRadius
                SourceCompSeg(intCount).Orientation = TempCompSeg(intCount).Orientation
                SourceCompSeg(intCount).OSRadius = TempCompSeg(intCount).OSRadius
                SourceCompSeg(intCount).JoineryStartAngle = TempCompSeg(intCount).JoineryStartAngle
                SourceCompSeg(intCount).StartPoint.X = TempCompSeg(intCount).StartPoint.X
                SourceCompSeg(intCount).StartPoint.Y = TempCompSeg(intCount).StartPoint.Y
                SourceCompSeg(intCount).RadiusEndAngle = TempCompSeg(intCount).RadiusEndAngle
                SourceCompSeg(intCount).RadiusStartAngle = TempCompSeg(intCount).RadiusStartAngle
                SourceCompSeg(intCount).RadiusSweepAngle = TempCompSeg(intCount).RadiusSweepAngle
                SourceCompSeg(intCount).LineSeg = TempCompSeg(intCount).LineSeg
                SourceCompSeg(intCount).RadSeg = TempCompSeg(intCount).RadSeg
            Next
            'joinery widths
            oVariableInfo.HeadO = SurroundHeadWidth - SurroundHeadOffset
            oVariableInfo.SideO = SurroundSideWidth - SurroundSideOffset
            oVariableInfo.SillO = SurroundSillWidth - SurroundSillOffset
            'joinery widths
            TargetCompSeg = CalcCompLengths(oCompSegments, oVariableInfo)
            ' Pairs each first-outline segment with a second-outline segment, arcs by centre and
            ' lines by direction. The first candidate in TargetCompSeg that passes is taken, so
            ' when two target lines fall within the angle tolerance of a source line the earlier
            ' one is used.
            For intCount = 0 To UBound(SourceCompSeg)
                Dim NewGB As New GrilleBar
                Dim MatchingSeg As Integer = -1
                Dim i As Integer
                ' An OSRadius above zero marks an arc and zero or below marks a line; the target
                ' searches use the same test, so arcs pair only with arcs and lines only with
                ' lines.
                If SourceCompSeg(intCount).OSRadius > 0 Then
                    'this is a radius segment!
                    'search for a matching segment in the target list
                    For i = 0 To UBound(TargetCompSeg)
                        If TargetCompSeg(i).OSRadius > 0 Then
                            ' Centres must agree within 0.015625 on X and on Y separately, so a
                            ' source arc centred at (20, 30) pairs with a target arc centred at
                            ' (20.01, 30) but not with one at (20.02, 30).
                            If Abs(SourceCompSeg(intCount).RadSeg.CenterX - TargetCompSeg(i).RadSeg.CenterX) <= 0.015625# Then
                                If Abs(SourceCompSeg(intCount).RadSeg.CenterY - TargetCompSeg(i).RadSeg.CenterY) <= 0.015625# Then
                                    MatchingSeg = i
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                Else
                    'get the angle of the source line
                    Dim SourceAngle As Double = DrawingHelpers.GetAngle(SourceCompSeg(intCount).LineSeg)
                    Dim TargetAngle As Double
                    For i = 0 To UBound(TargetCompSeg)
                        If TargetCompSeg(i).OSRadius <= 0 Then
                            TargetAngle = DrawingHelpers.GetAngle(TargetCompSeg(i).LineSeg)
                            ' Lines pair when their GetAngle results differ by at most 0.15625,
                            ' e.g. 1.0 and 1.1; the plain difference is used with no wrap-around.
                            If Abs(SourceAngle - TargetAngle) <= 0.15625 Then
                                MatchingSeg = i
                                Exit For
                            End If
                        End If
                    Next
                End If
                ' MatchingSeg stays -1 when no candidate passed, and then no bar is built for this
                ' source segment.
                If MatchingSeg >= 0 And MatchingSeg <= UBound(TargetCompSeg) Then
                    'first, check if it is radius
                    If SourceCompSeg(intCount).RadSeg IsNot Nothing And TargetCompSeg(MatchingSeg).RadSeg IsNot Nothing Then
                        ' Each arc's Radius is overwritten with its OSRadius before NewGB.Radius
                        ' reads the target's value.
                        TargetCompSeg(MatchingSeg).RadSeg.Radius = TargetCompSeg(MatchingSeg).OSRadius
                        SourceCompSeg(intCount).RadSeg.Radius = SourceCompSeg(intCount).OSRadius

                        dblRadiusEndAngle = TargetCompSeg(MatchingSeg).RadiusEndAngle
                        dblRadiusStartAngle = TargetCompSeg(MatchingSeg).RadiusStartAngle
                        dblRadiusSweepAngle = TargetCompSeg(MatchingSeg).RadiusSweepAngle
                        NewGB.CenterX = TargetCompSeg(MatchingSeg).RadSeg.CenterX
                        NewGB.CenterY = TargetCompSeg(MatchingSeg).RadSeg.CenterY
                        NewGB.EndRad = CSng(dblRadiusStartAngle)
                        NewGB.Radius = TargetCompSeg(MatchingSeg).RadSeg.Radius
                        NewGB.StartRad = CSng(dblRadiusEndAngle)
                        NewGB.DrawEndX = SourceCompSeg(intCount).EndPoint.X
                        NewGB.DrawEndY = SourceCompSeg(intCount).EndPoint.Y
                        NewGB.DrawStartX = SourceCompSeg(intCount).StartPoint.X
                        NewGB.DrawStartY = SourceCompSeg(intCount).StartPoint.Y
                        ' Full-circle case: a start within one degree (PI/180) of zero and a sweep
                        ' within one degree of 2*PI, e.g. start 0.01 and sweep 6.27, gives two
                        ' whole circles, the target at its OSRadius and the source at its
                        ' ISRadius.
                        If Abs(dblRadiusStartAngle) < PI / 180 AndAlso Abs(dblRadiusSweepAngle - 2 * PI) < PI / 180 Then
                            NewGB.GrilleBarSegments.Add(New RadiusSegment(TargetCompSeg(MatchingSeg).OSRadius, TargetCompSeg(MatchingSeg).RadSeg.CenterX,
                                                                          TargetCompSeg(MatchingSeg).RadSeg.CenterY, 0, 6.28144F))
                            NewGB.GrilleBarSegments.Add(New RadiusSegment(SourceCompSeg(intCount).ISRadius, SourceCompSeg(intCount).RadSeg.CenterX,
                                                                          SourceCompSeg(intCount).RadSeg.CenterY, 0, 6.28144F))

                        End If
                        ' Any other arc is outlined as one closed loop: the target arc run forward
                        ' from its start angle, a line from the target end to the source end, the
                        ' source arc run backward with a negative sweep from its end angle, and a
                        ' line from the source start back to the target start.
                        If NewGB.GrilleBarSegments.Count = 0 Then
                            NewGB.GrilleBarSegments.Add(New RadiusSegment(TargetCompSeg(MatchingSeg).OSRadius, TargetCompSeg(MatchingSeg).RadSeg.CenterX,
                                                                          TargetCompSeg(MatchingSeg).RadSeg.CenterY, CSng(dblRadiusStartAngle), CSng(dblRadiusSweepAngle)))
                            NewGB.GrilleBarSegments.Add(New LineSegment(TargetCompSeg(MatchingSeg).EndPoint.X, TargetCompSeg(MatchingSeg).EndPoint.Y,
                                                         SourceCompSeg(intCount).EndPoint.X, SourceCompSeg(intCount).EndPoint.Y))
                            dblRadiusEndAngle = SourceCompSeg(intCount).RadiusEndAngle
                            dblRadiusStartAngle = SourceCompSeg(intCount).RadiusStartAngle
                            dblRadiusSweepAngle = SourceCompSeg(intCount).RadiusSweepAngle

                            ' The inner arc uses the source's ISRadius while the outer one uses
                            ' the target's OSRadius; the angle variables were reloaded from the
                            ' source segment just above.
                            NewGB.GrilleBarSegments.Add(New RadiusSegment(SourceCompSeg(intCount).ISRadius, SourceCompSeg(intCount).RadSeg.CenterX,
                                                                          SourceCompSeg(intCount).RadSeg.CenterY, CSng(dblRadiusEndAngle), CSng(-dblRadiusSweepAngle)))
                            NewGB.GrilleBarSegments.Add(New LineSegment(SourceCompSeg(intCount).StartPoint.X, SourceCompSeg(intCount).StartPoint.Y,
                                                    TargetCompSeg(MatchingSeg).StartPoint.X, TargetCompSeg(MatchingSeg).StartPoint.Y))
                        End If
                    ElseIf SourceCompSeg(intCount).LineSeg IsNot Nothing And TargetCompSeg(MatchingSeg).LineSeg IsNot Nothing Then
                        ' The bar's draw coordinates come from the source LineSeg, while the
                        ' outline below uses the CompSegment start and end points.
                        NewGB.DrawStartX = SourceCompSeg(intCount).LineSeg.StartX
                        NewGB.DrawStartY = SourceCompSeg(intCount).LineSeg.StartY
                        NewGB.DrawEndX = SourceCompSeg(intCount).LineSeg.EndX
                        NewGB.DrawEndY = SourceCompSeg(intCount).LineSeg.EndY
                        'this is actually a line ,line; make sure the surround has a closed path
                        NewGB.GrilleBarSegments.Add(New LineSegment(TargetCompSeg(MatchingSeg).StartPoint.X, TargetCompSeg(MatchingSeg).StartPoint.Y,
                            TargetCompSeg(MatchingSeg).EndPoint.X, TargetCompSeg(MatchingSeg).EndPoint.Y))
                        ' The four lines run from target start to target end, across to the source
                        ' end, back along the source line, and across to the target start, so the
                        ' quadrilateral ends where it began.
                        NewGB.GrilleBarSegments.Add(New LineSegment(TargetCompSeg(MatchingSeg).EndPoint.X, TargetCompSeg(MatchingSeg).EndPoint.Y,
                            SourceCompSeg(intCount).EndPoint.X, SourceCompSeg(intCount).EndPoint.Y))
                        NewGB.GrilleBarSegments.Add(New LineSegment(SourceCompSeg(intCount).EndPoint.X, SourceCompSeg(intCount).EndPoint.Y,
                            SourceCompSeg(intCount).StartPoint.X, SourceCompSeg(intCount).StartPoint.Y))
                        NewGB.GrilleBarSegments.Add(New LineSegment(SourceCompSeg(intCount).StartPoint.X, SourceCompSeg(intCount).StartPoint.Y,
                            TargetCompSeg(MatchingSeg).StartPoint.X, TargetCompSeg(MatchingSeg).StartPoint.Y))
                    End If
                    ' Every matched pair is tagged Surround and added in source order, so the bars
                    ' follow the order of the first outline.
                    NewGB.GrilleBarType = GrilleBarTypes.Surround
                    retGrilleBarList.Add(NewGB)
                End If
            Next
            ' A SurroundSideWidth below zero selects the second outline (TargetCompSeg) for
            ' ISSurround; otherwise the first outline (SourceCompSeg) is used.
            If ISSurround IsNot Nothing Then
                Dim MySegList As New SegmentList
                Dim SourceSeg As CompSegment()
                If SurroundSideWidth < 0 Then
                    SourceSeg = TargetCompSeg
                Else
                    SourceSeg = SourceCompSeg
                End If

                For i As Integer = 0 To UBound(SourceSeg)
                    Dim RadSeg As RadiusSegment
                    If SourceSeg(i).OSRadius > 0 Then
                        dblRadiusEndAngle = SourceSeg(i).RadiusEndAngle
                        dblRadiusStartAngle = SourceSeg(i).RadiusStartAngle
                        dblRadiusSweepAngle = SourceSeg(i).RadiusSweepAngle

                        ' The arc is rebuilt from its end angle and sweep with start = end -
                        ' sweep, e.g. end 1.5 and sweep 1.0 give start 0.5; its radius is OSRadius
                        ' whichever outline was chosen.
                        RadSeg = New RadiusSegment(SourceSeg(i).OSRadius, SourceSeg(i).RadSeg.CenterX, SourceSeg(i).RadSeg.CenterY,
                                                   CSng(dblRadiusEndAngle - dblRadiusSweepAngle), CSng(dblRadiusSweepAngle))
                        ' An end angle of 0 with a whole-turn sweep gives a start of -2*PI; when
                        ' StartAngle is within one degree of -2*PI and EndAngle within one degree
                        ' of 2*PI, the arc is reset to start 0 and end 6.28144.
                        If Abs(-RadSeg.StartAngle - 2 * PI) < PI / 180 AndAlso Abs(RadSeg.EndAngle - 2 * PI) < PI / 180 Then
                            RadSeg.StartAngle = 0
                            RadSeg.EndAngle = 6.28144F
                        End If
                        MySegList.Add(RadSeg)
                    Else
                        ' Lines are copied straight from the CompSegment start and end points.
                        MySegList.Add(New LineSegment(SourceSeg(i).StartPoint.X, SourceSeg(i).StartPoint.Y, SourceSeg(i).EndPoint.X, SourceSeg(i).EndPoint.Y))
                    End If
                Next
                ' The new list, in the chosen outline's segment order, replaces whatever list the
                ' caller passed in.
                ISSurround = MySegList
            End If
            Return retGrilleBarList
        End Function


        ''' <summary>
        ''' Wraps each segment in a CompSegment in list order and sets its Orientation from the
        ''' window type and the segment count. Only the listed type and count pairs set
        ''' orientations; any other count, or an unlisted type, leaves Orientation at its default.
        ''' An empty list gives an empty array rather than Nothing. ShapeFacing matters only in the
        ''' three-segment cases of the first group, Rectangle/Vent and Triangle, and in the
        ''' four-segment OctagonFixed case.
        ''' </summary>
        Public Shared Function GetCompSegments(ByVal oSegList As SegmentList, ByVal SegShape As WindowTypes, ByVal ShapeFacing As FacingTypes) As CompSegment()
            Dim SourceCompSeg(oSegList.Count - 1) As CompSegment
            Dim x As Integer = 0
            For Each Segment As ISegment In oSegList
                ' Array elements are written without being constructed, so CompSegment is a value
                ' type held directly in the array.
                SourceCompSeg(x).Seg = Segment
                x += 1
            Next

            Select Case SegShape
                Case WindowTypes.QuadWindow, WindowTypes.CustomMulti, WindowTypes.ThreePartPicture, _
                     WindowTypes.QuadCasement, WindowTypes.PentaCasement, WindowTypes.TriangleCasement, WindowTypes.H_Baywindow, _
                     WindowTypes.TripleCasement
                    ' Cases test UBound, which is the count minus one: Case 3 means four segments,
                    ' read here as Top, Right, Bottom, Left.
                    Select Case UBound(SourceCompSeg)
                        Case 3
                            SourceCompSeg(0).Orientation = Orientation.Top
                            SourceCompSeg(1).Orientation = Orientation.Right
                            SourceCompSeg(2).Orientation = Orientation.Bottom
                            SourceCompSeg(3).Orientation = Orientation.Left
                        Case 2
                            ' With three segments the facing decides which side is absent: facing
                            ' In gives Right, Bottom, Left with no Top, and any other facing gives
                            ' Top, Right, Left with no Bottom.
                            If ShapeFacing = FacingTypes.In Then
                                SourceCompSeg(0).Orientation = Orientation.Right
                                SourceCompSeg(1).Orientation = Orientation.Bottom
                                SourceCompSeg(2).Orientation = Orientation.Left
                            Else
                                SourceCompSeg(0).Orientation = Orientation.Top
                                SourceCompSeg(1).Orientation = Orientation.Right
                                SourceCompSeg(2).Orientation = Orientation.Left
                            End If
                        Case 1
                            SourceCompSeg(0).Orientation = Orientation.Right
                            SourceCompSeg(1).Orientation = Orientation.Left
                    End Select
                Case WindowTypes.HexCasement
                    Select Case UBound(SourceCompSeg)
                        Case 4
                            SourceCompSeg(0).Orientation = Orientation.Top
                            SourceCompSeg(1).Orientation = Orientation.Right
                            SourceCompSeg(2).Orientation = Orientation.Right
                            SourceCompSeg(3).Orientation = Orientation.Bottom
                            SourceCompSeg(4).Orientation = Orientation.Left
                    End Select
                Case WindowTypes.OctagonCasement
                    Select Case UBound(SourceCompSeg)
                        Case 5
                            SourceCompSeg(0).Orientation = Orientation.Top
                            SourceCompSeg(1).Orientation = Orientation.Right
                            SourceCompSeg(2).Orientation = Orientation.Right
                            SourceCompSeg(3).Orientation = Orientation.Right
                            SourceCompSeg(4).Orientation = Orientation.Bottom
                            SourceCompSeg(5).Orientation = Orientation.Left
                    End Select
                Case WindowTypes.V_Trapezoid
                    Select Case UBound(SourceCompSeg)
                        Case 3
                            SourceCompSeg(0).Orientation = Orientation.Right
                            SourceCompSeg(1).Orientation = Orientation.Right
                            SourceCompSeg(2).Orientation = Orientation.Right
                            SourceCompSeg(3).Orientation = Orientation.Left
                    End Select
                Case WindowTypes.OctagonSlider
                    Select Case UBound(SourceCompSeg)
                        Case 5
                            SourceCompSeg(0).Orientation = Orientation.Top
                            SourceCompSeg(1).Orientation = Orientation.Right
                            SourceCompSeg(2).Orientation = Orientation.Right
                            SourceCompSeg(3).Orientation = Orientation.Right
                            SourceCompSeg(4).Orientation = Orientation.Bottom
                            SourceCompSeg(5).Orientation = Orientation.Left
                    End Select
                Case WindowTypes.Trapezoid
                    Select Case UBound(SourceCompSeg)
                        Case 1
                            SourceCompSeg(0).Orientation = Orientation.Right
                            SourceCompSeg(1).Orientation = Orientation.Left
                    End Select
                Case WindowTypes.SingleHungWindow, WindowTypes.Door, WindowTypes.Elliptic_Instance, _
                     WindowTypes.HorizontalSlider
                    ' These types mark every segment Right whatever the count; x is reused from
                    ' the fill loop above.
                    For x = 0 To UBound(SourceCompSeg)
                        SourceCompSeg(x).Orientation = Orientation.Right
                    Next
                Case WindowTypes.Oval
                    Select Case UBound(SourceCompSeg)
                        Case 2
                            SourceCompSeg(0).Orientation = Orientation.Right
                            SourceCompSeg(1).Orientation = Orientation.Right
                            SourceCompSeg(2).Orientation = Orientation.Left
                    End Select
                Case WindowTypes.CircleInst
                    Select Case UBound(SourceCompSeg)
                        Case 4
                            SourceCompSeg(0).Orientation = Orientation.Top
                            SourceCompSeg(1).Orientation = Orientation.Right
                            SourceCompSeg(2).Orientation = Orientation.Right
                            SourceCompSeg(3).Orientation = Orientation.Bottom
                            SourceCompSeg(4).Orientation = Orientation.Left
                    End Select
                Case WindowTypes.SemiEllipticalFanlight
                    Select Case UBound(SourceCompSeg)
                        Case 1
                            SourceCompSeg(0).Orientation = Orientation.Right
                            SourceCompSeg(1).Orientation = Orientation.Left
                    End Select
                Case WindowTypes.SemiCircularFanlight
                    Select Case UBound(SourceCompSeg)
                        Case 2
                            SourceCompSeg(0).Orientation = Orientation.Right
                            SourceCompSeg(1).Orientation = Orientation.Right
                            SourceCompSeg(2).Orientation = Orientation.Left
                    End Select
                Case WindowTypes.Custom
                    Select Case UBound(SourceCompSeg)
                        Case 4
                            SourceCompSeg(0).Orientation = Orientation.Top
                            SourceCompSeg(1).Orientation = Orientation.Right
                            SourceCompSeg(2).Orientation = Orientation.Right
                            SourceCompSeg(3).Orientation = Orientation.Bottom
                            SourceCompSeg(4).Orientation = Orientation.Left
                    End Select
                Case WindowTypes.OctagonFixed
                    Select Case UBound(SourceCompSeg)
                        Case 3
                            ' With four segments, facing In gives Right, Right, Bottom, Left, and
                            ' any other facing gives Top, Right, Right, Left.
                            If ShapeFacing = FacingTypes.In Then
                                SourceCompSeg(0).Orientation = Orientation.Right
                                SourceCompSeg(1).Orientation = Orientation.Right
                                SourceCompSeg(2).Orientation = Orientation.Bottom
                            Else
                                SourceCompSeg(0).Orientation = Orientation.Top
                                SourceCompSeg(1).Orientation = Orientation.Right
                                SourceCompSeg(2).Orientation = Orientation.Right
                            End If
                            SourceCompSeg(3).Orientation = Orientation.Left
                    End Select
                Case WindowTypes.Hexagon_Instance
                    Select Case UBound(SourceCompSeg)
                        Case 4
                            SourceCompSeg(0).Orientation = Orientation.Top
                            SourceCompSeg(1).Orientation = Orientation.Right
                            SourceCompSeg(2).Orientation = Orientation.Right
                            SourceCompSeg(3).Orientation = Orientation.Bottom
                            SourceCompSeg(4).Orientation = Orientation.Left
                    End Select
                Case WindowTypes.Rectangle, WindowTypes.Vent
                    Select Case UBound(SourceCompSeg)
                        Case 2
                            ' A three-segment Rectangle or Vent facing In reads Right, Bottom,
                            ' Left; otherwise it reads Top, Right, Left.
                            If ShapeFacing = FacingTypes.In Then
                                SourceCompSeg(0).Orientation = Orientation.Right
                                SourceCompSeg(1).Orientation = Orientation.Bottom
                            Else
                                SourceCompSeg(0).Orientation = Orientation.Top
                                SourceCompSeg(1).Orientation = Orientation.Right
                            End If
                            SourceCompSeg(2).Orientation = Orientation.Left
                    End Select
                Case WindowTypes.DualEllipticFanlightUnit
                    Select Case UBound(SourceCompSeg)
                        Case 3
                            SourceCompSeg(0).Orientation = Orientation.Top
                            SourceCompSeg(1).Orientation = Orientation.Right
                            SourceCompSeg(2).Orientation = Orientation.Bottom
                            SourceCompSeg(3).Orientation = Orientation.Left
                    End Select
                Case WindowTypes.Triangle
                    Select Case UBound(SourceCompSeg)
                        Case 2
                            If ShapeFacing = FacingTypes.In Then
                                SourceCompSeg(0).Orientation = Orientation.Right
                                SourceCompSeg(1).Orientation = Orientation.Bottom
                            Else
                                SourceCompSeg(0).Orientation = Orientation.Top
                                SourceCompSeg(1).Orientation = Orientation.Right
                            End If
                            SourceCompSeg(2).Orientation = Orientation.Left
                    End Select
            End Select

            Return SourceCompSeg

        End Function
        ''' <summary>
        ''' Returns the low corner of a segment list's overall box in sngStartX and sngStartY and
        ''' its size in sngWidth and sngHeight. Lines contribute both end points, and arcs
        ''' contribute the box that GetArcWidthHeight gives for them. Despite their names,
        ''' sngNewLeft tracks the largest X and sngNewTop the largest Y. An empty list returns all
        ''' four outputs as 0.
        ''' </summary>
        Public Shared Sub GetOAValues(ByVal SegList As SegmentList, ByRef sngStartX As Single, ByRef sngStartY As Single, _
                                                ByRef sngWidth As Single, ByRef sngHeight As Single)
            ' GetOAValues() - Used to compute the XY values bounding box for 
            '                 a segment list.
            Dim sngLeft As Single
            Dim sngTop As Single
            Dim sngNewLeft As Single
            Dim sngNewTop As Single
            Dim sngNewBottom As Single
            Dim sngNewRight As Single
            Dim BoundBox As RadiusBox

            Dim x As ISegment
            Dim xLine As LineSegment
            Dim xArc As RadiusSegment

            sngStartX = 0
            sngStartY = 0
            sngNewLeft = 0
            sngNewTop = 0

            ' Cycle through items in list
            ' Based on LineSegment or RadiusSegment, determine left, top, right, bottom
            For Each x In SegList
                ' Any segment whose type is not Line is cast to RadiusSegment.
                If x.SegmentType = SegmentTypes.Line Then
                    ' We have a LineSegment.
                    ' Get line coordinates
                    xLine = CType(x, LineSegment)
                    sngLeft = xLine.StartX
                    sngTop = xLine.StartY
                    sngNewRight = xLine.EndX
                    sngNewBottom = xLine.EndY
                Else
                    ' We have a RadiusSegment.
                    ' Get bounding box
                    xArc = CType(x, RadiusSegment)
                    ' The arc's box is built from its centre, radius and angles, and both of its
                    ' corners then go through the same minimum and maximum tests as line end
                    ' points.
                    BoundBox = GetArcWidthHeight(xArc.CenterX, xArc.CenterY, xArc.Radius, xArc.StartAngle, xArc.EndAngle)
                    ' Get arc coordinates
                    sngLeft = BoundBox.StartPoint.X
                    sngTop = BoundBox.StartPoint.Y
                    sngNewRight = BoundBox.EndPoint.X
                    sngNewBottom = BoundBox.EndPoint.Y
                End If

                ' First, compare current values
                If sngStartX = 0 And sngStartY = 0 And sngNewLeft = 0 And sngNewTop = 0 Then

                    ' While the low corner and both maxima are all still 0, the trackers are
                    ' seeded from the current segment. Example: lines (2,1)-(10,1) and
                    ' (10,1)-(10,6) seed a low corner of (2,1) with max X 10 and max Y 1, then the
                    ' second line raises max Y to 6, giving width 8 and height 5.
                    sngStartX = sngLeft
                    sngStartY = sngTop

                    sngNewLeft = sngNewRight
                    sngNewTop = sngNewBottom
                End If

                ' Each point is tested against both the minimum and the maximum, so a line drawn
                ' right-to-left or bottom-to-top counts the same.
                If sngStartX > sngLeft Then sngStartX = sngLeft
                If sngStartX > sngNewRight Then sngStartX = sngNewRight
                If sngNewTop < sngTop Then sngNewTop = sngTop
                If sngNewTop < sngNewBottom Then sngNewTop = sngNewBottom

                If sngNewLeft < sngLeft Then sngNewLeft = sngLeft
                If sngNewLeft < sngNewRight Then sngNewLeft = sngNewRight

                If sngStartY > sngTop Then sngStartY = sngTop
                If sngStartY > sngNewBottom Then sngStartY = sngNewBottom

            Next

            ' Get width and height
            sngWidth = sngNewLeft - sngStartX
            sngHeight = sngNewTop - sngStartY

        End Sub
        ''' <summary>
        ''' Returns the overall box of the CompSegments' Seg geometry. Start values begin at
        ''' Single.MaxValue and end values at Single.MinValue, so the first point measured replaces
        ''' them. Arcs contribute only GetStartPoint and GetEndPoint, so any part of an arc that
        ''' bulges past its end points does not widen the box, unlike in GetOAValues. Entries whose
        ''' Seg is Nothing are skipped; if none are left, the starting values remain and Width and
        ''' Height come out negative.
        ''' </summary>
        Public Shared Function GetOAMeasurements(SourceCompSegs() As CompSegment) As GeneralMeasurements
            Dim retmeas As New GeneralMeasurements
            'Outer Measurements (overall)
            '  Overall Height and Width
            retmeas.StartX = Single.MaxValue
            retmeas.StartY = Single.MaxValue
            retmeas.EndX = Single.MinValue
            retmeas.EndY = Single.MinValue
            For Each seg In SourceCompSegs
                If Not IsNothing(seg.Seg) Then
                    ' Only Line and Radius segment types are measured; any other SegmentType is
                    ' passed over.
                    Select Case seg.Seg.SegmentType
                        Case SegmentTypes.Line
                            Dim LineSeg As LineSegment = CType(seg.Seg, LineSegment)
                            If LineSeg.StartX < retmeas.StartX Then retmeas.StartX = LineSeg.StartX
                            If LineSeg.EndX < retmeas.StartX Then retmeas.StartX = LineSeg.EndX
                            If LineSeg.StartY < retmeas.StartY Then retmeas.StartY = LineSeg.StartY
                            If LineSeg.EndY < retmeas.StartY Then retmeas.StartY = LineSeg.EndY

                            If LineSeg.StartX > retmeas.EndX Then retmeas.EndX = LineSeg.StartX
                            If LineSeg.EndX > retmeas.EndX Then retmeas.EndX = LineSeg.EndX
                            If LineSeg.StartY > retmeas.EndY Then retmeas.EndY = LineSeg.StartY
                            If LineSeg.EndY > retmeas.EndY Then retmeas.EndY = LineSeg.EndY
                        Case SegmentTypes.Radius
                            Dim RadSeg As RadiusSegment = CType(seg.Seg, RadiusSegment)
                            If RadSeg.GetStartPoint.X < retmeas.StartX Then retmeas.StartX = RadSeg.GetStartPoint.X
                            If RadSeg.GetEndPoint.X < retmeas.StartX Then retmeas.StartX = RadSeg.GetEndPoint.X
                            If RadSeg.GetStartPoint.Y < retmeas.StartY Then retmeas.StartY = RadSeg.GetStartPoint.Y
                            If RadSeg.GetEndPoint.Y < retmeas.StartY Then retmeas.StartY = RadSeg.GetEndPoint.Y

                            If RadSeg.GetStartPoint.X > retmeas.EndX Then retmeas.EndX = RadSeg.GetStartPoint.X
                            If RadSeg.GetEndPoint.X > retmeas.EndX Then retmeas.EndX = RadSeg.GetEndPoint.X
                            If RadSeg.GetStartPoint.Y > retmeas.EndY Then retmeas.EndY = RadSeg.GetStartPoint.Y
                            If RadSeg.GetEndPoint.Y > retmeas.EndY Then retmeas.EndY = RadSeg.GetEndPoint.Y
                    End Select

                End If
            Next
            retmeas.Width = retmeas.EndX - retmeas.StartX
            retmeas.Height = retmeas.EndY - retmeas.StartY
            Return retmeas
        End Function
    End Class

    Partial Public Class MathHelpers

        ''' <summary>
        ''' -0.0 compares equal to 0.0, so both zeros become positive 0, and every other value
        ''' passes through unchanged.
        ''' </summary>
        Public Shared Function FixAproximationError(ByVal SourceValue As Double) As Double
            Dim RetValue As Double = SourceValue
            'fix for "negative zero" - handled differently in .net(2002 on)
            If RetValue = 0.0 Then RetValue = 0
            Return RetValue
        End Function

        ''' <summary>
        ''' Uses UpFromZero as the default handling for negative values.
        ''' </summary>
        Public Shared Function Round(ByVal SourceValue As Double, ByVal Tolerance As Double, ByVal RoundingDirection As GeneralMath.RoundDirection) As Double

            Return Round(SourceValue, Tolerance, RoundingDirection, MathHelpers.NegativeNumberRoundingOptions.UpFromZero)

        End Function

        ''' <summary>
        ''' Divides by Tolerance to count steps, takes the multiples of Tolerance on either side,
        ''' chooses one by direction, and then lets ValidateRounding trim it. Example: 7.3 at 0.25
        ''' gives 29.2 steps, a Down target of 7.25 and an Up target of 7.5; Closest picks 7.25
        ''' because 0.05 is less than 0.2.
        ''' </summary>
        Public Shared Function Round(ByVal SourceValue As Double, ByVal Tolerance As Double, ByVal RoundingDirection As GeneralMath.RoundDirection, ByVal NegativeValueRoundingOption As MathHelpers.NegativeNumberRoundingOptions) As Double

            'Should round to closest supplied value

            Dim RoundDownTarget As Double
            Dim RoundUpTarget As Double
            Dim ret As Double = SourceValue

            Dim temp As Double = SourceValue / Tolerance

            ' A whole number of steps keeps SourceValue as is, whatever the direction. Binary
            ' fractions can break this: 0.3 at 0.1 gives about 2.9999999999999996 steps and so
            ' goes through rounding.
            If temp Mod 1 <> 0 Then
                'need rounding- value is not evenly divisible
                If temp < 0 Then
                    ' For negatives, UpFromZero makes Up move away from zero and Down toward
                    ' it, while UpToZero makes Up the larger value. Example, -7.3 at tolerance
                    ' 0.25: UpFromZero gives Down -7.25 and Up -7.5; UpToZero gives Up -7.25 and
                    ' Down -7.5.
                    Select Case NegativeValueRoundingOption
                        Case MathHelpers.NegativeNumberRoundingOptions.UpToZero
                            RoundUpTarget = Math.Truncate(temp) * Tolerance
                            RoundDownTarget = (Math.Truncate(temp) - 1) * Tolerance
                        Case MathHelpers.NegativeNumberRoundingOptions.UpFromZero
                            RoundDownTarget = Math.Truncate(temp) * Tolerance
                            RoundUpTarget = (Math.Truncate(temp) - 1) * Tolerance
                    End Select
                Else
                    ' For positive steps truncation moves down, so Down is the lower multiple and
                    ' Up the next one above.
                    RoundDownTarget = Math.Truncate(temp) * Tolerance
                    RoundUpTarget = (Math.Truncate(temp) + 1) * Tolerance
                End If

                ' Down and Up take their target directly, while Closest compares the distance to
                ' each.
                Select Case RoundingDirection
                    Case GeneralMath.RoundDirection.Closest
                        If Abs(SourceValue - RoundDownTarget) < Abs(RoundUpTarget - SourceValue) Then
                            ret = RoundDownTarget
                        ElseIf Abs(SourceValue - RoundDownTarget) > Abs(RoundUpTarget - SourceValue) Then
                            ret = RoundUpTarget
                        Else
                            ' An exact tie goes to RoundUpTarget. Example: 7.375 at 0.25 gives
                            ' 7.5, and -7.375 gives -7.5 under UpFromZero but -7.25 under
                            ' UpToZero.
                            ret = RoundUpTarget
                        End If
                    Case GeneralMath.RoundDirection.Down
                        ret = RoundDownTarget
                    Case GeneralMath.RoundDirection.Up
                        ret = RoundUpTarget
                    Case Else
                        ' The other names (Nearest, AwayFromZero, vsaRound...) round as GeneralMath reads them.
                        ret = GeneralMath.Round(SourceValue, Tolerance, RoundingDirection)
                End Select
            End If

            'Do some string validation on original values

            Return ValidateRounding(ret, Tolerance)

        End Function


        ''' <summary>
        ''' Trims a rounded value's fractional digits by comparing the Single text of Value and
        ''' Tolerance. If Value's text has no decimal point, or its fraction is no longer than the
        ''' tolerance's, Value comes back unchanged. Otherwise Value's text is cut and parsed again,
        ''' which truncates rather than rounds.
        ''' </summary>
        Private Shared Function ValidateRounding(ByVal Value As Double, ByVal Tolerance As Double) As Double
            Dim retvalue As Double

            Dim ValueString As String = CType(Value, Single).ToString
            Dim ToleranceString As String = CType(Tolerance, Single).ToString

            If Not ValueString.Contains(".") AndAlso ToleranceString.Contains(".") Then
                retvalue = Value
            ElseIf Not ValueString.Contains(".") AndAlso Not ToleranceString.Contains(".") Then
                retvalue = Value
            ElseIf ValueString.Substring(ValueString.IndexOf(".") + 1).Length > ToleranceString.Substring(ToleranceString.IndexOf(".") + 1).Length Then
                If Not ToleranceString.Contains(".") Then
                    retvalue = Double.Parse(ValueString.Substring(0, ValueString.IndexOf(".") + 1))
                Else
                    ' Keeps the integer part, the point and as many fraction digits as the
                    ' tolerance text's length minus two: 7.125 at 0.25 keeps four characters,
                    ' "7.12", giving 7.12.
                    retvalue = Double.Parse(ValueString.Substring(0, ValueString.IndexOf(".") + ToleranceString.Length - 1))
                End If
            Else
                retvalue = Value
            End If
            Return retvalue
        End Function
        ''' <summary>
        ''' The Single overloads widen to Double, run the same rounding, and narrow the result back
        ''' to Single.
        ''' </summary>
        Public Shared Function Round(ByVal SourceValue As Single, ByVal Tolerance As Single, ByVal RoundingDirection As GeneralMath.RoundDirection) As Single
            Return Round(SourceValue, Tolerance, RoundingDirection, MathHelpers.NegativeNumberRoundingOptions.UpFromZero)
        End Function

        Public Shared Function Round(ByVal SourceValue As Single, ByVal Tolerance As Single, ByVal RoundingDirection As GeneralMath.RoundDirection, _
                                    ByVal NegativeValueRoundingOption As MathHelpers.NegativeNumberRoundingOptions) As Single
            Return CType(Round(CType(SourceValue, Double), CType(Tolerance, Double), RoundingDirection, NegativeValueRoundingOption), Single)
        End Function

        ''' <summary>
        ''' PI radians gives 180 degrees.
        ''' </summary>
        Public Shared Function ConvertRadiansToDegrees(ByVal RadianValue As Double) As Double
            Return RadianValue * (180 / Math.PI)
        End Function

        ''' <summary>
        ''' 90 degrees gives PI/2 radians.
        ''' </summary>
        Public Shared Function ConvertDegreesToRadians(ByVal DegreeValue As Double) As Double
            Return DegreeValue * (Math.PI / 180)
        End Function

        ''' <summary>
        ''' Perimeter of a rectangle: 36 by 48 gives 168.
        ''' </summary>
        Public Shared Function CalcuatePerimeter(ByVal Width As Double, ByVal Height As Double) As Double
            Return (Width * 2) + (Height * 2)
        End Function

        Public Shared Function CalculateArea(ByVal Width As Double, ByVal Height As Double) As Double
            Return Width * Height
        End Function

        ''' <summary>
        ''' 144 square inches make a square foot, so 36 by 48 inches is 1728 square inches, or 12
        ''' square feet.
        ''' </summary>
        Public Shared Function CalculateSqFtArea(ByVal WidthInInches As Double, ByVal HeightInInches As Double) As Double
            Return CalculateArea(CType(WidthInInches, Double), CType(HeightInInches, Double)) / 144.0
        End Function

        ''' <summary>
        ''' Width plus height: 36 by 48 gives 84.
        ''' </summary>
        Public Shared Function CalculateUnitedInch(ByVal Width As Double, ByVal Height As Double) As Double
            Return Width + Height
        End Function

        ''' <summary>
        ''' The side to solve is marked by passing Double.Epsilon for it; a missing leg gives
        ''' Sqrt(C^2 - other^2) and a missing hypotenuse gives Sqrt(A^2 + B^2), e.g. A =
        ''' Double.Epsilon, B = 3, C = 5 gives 4. Only the first marked side is solved, checked in
        ''' the order A, B, C; with none marked the result is -1. A leg longer than C makes
        ''' Math.Sqrt return NaN.
        ''' </summary>
        Public Shared Function SolvePythagorian(ByVal A As Double, ByVal B As Double, ByVal C As Double) As Double
            'Note:  Only 3 paramaters maybe "nothing".  The branch to solve. If any of the other values are 0, it will look
            '       incorrect.
            If A = Double.Epsilon Then
                If Not IsNothing(B) And Not IsNothing(C) Then
                    Return Math.Sqrt((C ^ 2) - (B ^ 2))
                End If
            ElseIf B = Double.Epsilon Then
                If Not IsNothing(A) And Not IsNothing(C) Then
                    Return Math.Sqrt((C ^ 2) - (A ^ 2))
                End If
            ElseIf C = Double.Epsilon Then
                If Not IsNothing(A) And Not IsNothing(B) Then
                    Return Math.Sqrt((A ^ 2) + (B ^ 2))
                End If
            End If
            Return -1
        End Function
    End Class
End Class
