' Works out, for the corner where two segments meet, a pair of offsets and the cut angles for the
' meeting ends. GetSettings first measures the corner angle from oCompSeg1's joinery angles. It
' then sorts that angle into right, obtuse, acute or straight-through. That class and the pair of
' orientations pick a construction type from a CompSettings field, and the type decides whether
' each side gets its plain offset or its offset plus thickness. The offsets come back in a
' two-element Single array, while the cut angles are written into StartCutAngle and EndCutAngle on
' the segments themselves, so a caller must read both. For a line meeting a non-line, the cut
' angle comes from two points returned by GetConnectionLoc and the distance between them.
Imports WeltaRia.MSFMacroLibrary

Partial Public Class SharedLibrary
    Inherits VSAPKLibrary
    Partial Public Class CalcComLengthHelpers
        Inherits VSACommon
        ''' <summary>
        ''' Index 0 of the result belongs to oCompSeg1 and index 1 to oCompSeg2. oCompSeg1First
        ''' matters only when exactly one kind of pairing is hit: a pair that is neither two lines
        ''' nor two circles. In that case it decides whether the line is reversed before the
        ''' connection points are measured.
        ''' </summary>
        Public Shared Function GetSettings(ByRef oCompSeg1 As CompSegment, ByRef oCompSeg2 As CompSegment, _
                ByVal CSettings As CompSettings, Optional ByVal oCompSeg1First As Boolean = True) As Single()
            ' Holds the corner angle in radians from the first block and is reused at the end for
            ' the line-to-arc cut angle. As a Double local it starts at 0, so when neither segment
            ' is a line it stays 0. Every later comparison with π/2 then falls into the branches
            ' for angles below the right-angle window.
            Dim fTempAngle As Double
            ' The chosen construction type, either copied from a CompSettings field or forced to
            ' Miter. Branches that assign nothing leave it at its default value. Only a Miter
            ' value switches the two-line cut formula and the Miter connection points used after
            ' the large Select.
            Dim iFmtCorner As ConstructionType
            ' Upper bound 1 gives two elements. Any element no branch assigns, as with orientation
            ' pairs whose Case is empty, is returned as 0.
            Dim oCutFormats(1) As Single

            'get the corner tightness degree
            If oCompSeg1.Seg.SegmentType = SegmentTypes.Line Or oCompSeg2.Seg.SegmentType = SegmentTypes.Line Then
                ' dX1,dY1 take oCompSeg1's start when it is a line, or its arc end otherwise.
                ' dX2,dY2 take oCompSeg2's end when it is a line, or its arc start otherwise.
                Dim dX1 As Double
                Dim dY1 As Double
                Dim dX2 As Double
                Dim dY2 As Double
                'one of the segments is a straight line
                If oCompSeg1.Seg.SegmentType = SegmentTypes.Line Then
                    dX1 = oCompSeg1.LineSeg.StartX
                    dY1 = oCompSeg1.LineSeg.StartY
                Else
                    ' The arc end is placed at angle StartAngle + EndAngle on the circle, so
                    ' EndAngle acts as the swept amount. For example, centre (0,0), radius 10,
                    ' StartAngle 0 and EndAngle π/2 give roughly (0,10).
                    fTempAngle = oCompSeg1.RadSeg.StartAngle + oCompSeg1.RadSeg.EndAngle
                    dX1 = oCompSeg1.RadSeg.CenterX + oCompSeg1.RadSeg.Radius * Math.Cos(fTempAngle)
                    dY1 = oCompSeg1.RadSeg.CenterY + oCompSeg1.RadSeg.Radius * Math.Sin(fTempAngle)
                End If
                If oCompSeg2.Seg.SegmentType = SegmentTypes.Line Then
                    dX2 = oCompSeg2.LineSeg.EndX
                    dY2 = oCompSeg2.LineSeg.EndY
                Else
                    ' For an arc in second place the compared point is its start, at StartAngle on
                    ' the circle.
                    fTempAngle = oCompSeg2.RadSeg.StartAngle
                    dX2 = oCompSeg2.RadSeg.CenterX + oCompSeg2.RadSeg.Radius * Math.Cos(fTempAngle)
                    dY2 = oCompSeg2.RadSeg.CenterY + oCompSeg2.RadSeg.Radius * Math.Sin(fTempAngle)
                End If
                ' The points count as touching when X and Y each differ by less than 1/32 (an open
                ' window on each axis). For example, (5,0) against (5.02,0) touches, but (5,0)
                ' against (5.04,0) does not.
                If dX1 + 0.03125 > dX2 And dX1 - 0.03125 < dX2 And _
                dY1 + 0.03125 > dY2 And dY1 - 0.03125 < dY2 Then
                    ' Both joinery angles are read from oCompSeg1. oCompSeg2's joinery angles
                    ' never feed the corner angle; the touching test only chooses between
                    ' oCompSeg1's start and end.
                    fTempAngle = oCompSeg1.JoineryStartAngle
                Else
                    fTempAngle = oCompSeg1.JoineryEndAngle
                End If
            ElseIf oCompSeg1.Seg.SegmentType <> SegmentTypes.Line Then
                ' Reached only when neither segment is a line. Nothing is computed here, so
                ' fTempAngle keeps its initial 0 for such pairs.
                If oCompSeg2.Seg.SegmentType <> SegmentTypes.Line Then
                    'both segments are circles or ellipses
                End If
            End If

            ' An undefined orientation on either segment bypasses the whole selection. Both
            ' offsets become SillO, and iFmtCorner keeps its default value.
            If oCompSeg1.Orientation = Orientation.Undefined Or oCompSeg2.Orientation = Orientation.Undefined Then
                oCutFormats(0) = CSettings.SillO
                oCutFormats(1) = CSettings.SillO
            Else
                'get the cut angles
                Select Case oCompSeg1.Orientation
                    ' With a sill first, the right-angle, obtuse and acute cases read RectSill,
                    ' PolyParaSill and PolyPointSill respectively. Index 1 is then filled from the
                    ' left or right side fields according to oCompSeg2.
                    Case Orientation.Sill
                        Select Case oCompSeg2.Orientation
                            ' An empty Case: for these partners both offsets stay 0 and iFmtCorner
                            ' is not assigned.
                            Case Orientation.Sill, Orientation.Leg, Orientation.RightLeg
                            Case Orientation.LeftSide, Orientation.RightSide
                                ' The right-angle window is fTempAngle strictly between π/2 − 1/32
                                ' and π/2 + 1/32, about 1.5395 to 1.6020 radians. SillO is written
                                ' before the Select, so a RectSill value with no Case below (for
                                ' example Socket) returns SillO at index 0 and 0 at index 1.
                                If fTempAngle + 0.03125 > Math.PI / 2 And fTempAngle - 0.03125 < Math.PI / 2 Then
                                    iFmtCorner = CSettings.RectSill
                                    oCutFormats(0) = CSettings.SillO
                                    Select Case iFmtCorner
                                        Case ConstructionType.BladeFinger
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                oCutFormats(1) = CSettings.LeftSideO
                                            Else
                                                oCutFormats(1) = CSettings.RightSideO
                                            End If
                                        Case ConstructionType.Butt, ConstructionType.Miter
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                oCutFormats(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(1) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                    End Select
                                ElseIf fTempAngle > Math.PI / 2 Then
                                    iFmtCorner = CSettings.PolyParaSill
                                    Select Case iFmtCorner
                                        Case ConstructionType.BladeFinger
                                            oCutFormats(0) = CSettings.SillO
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                oCutFormats(1) = CSettings.LeftSideO
                                            Else
                                                oCutFormats(1) = CSettings.RightSideO
                                            End If
                                        Case ConstructionType.Butt
                                            oCutFormats(0) = CSettings.SillO
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                oCutFormats(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(1) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                        Case ConstructionType.Miter
                                            oCutFormats(0) = CSettings.SillO + CSettings.SillT
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                oCutFormats(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(1) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                    End Select
                                Else
                                    ' Everything at or below π/2 − 1/32 lands here, including 0
                                    ' when the first block found no line. Every listed type gives
                                    ' the sill SillO + SillT.
                                    iFmtCorner = CSettings.PolyPointSill
                                    Select Case iFmtCorner
                                        Case ConstructionType.BladeFinger
                                            oCutFormats(0) = CSettings.SillO + CSettings.SillT
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                oCutFormats(1) = CSettings.LeftSideO
                                            Else
                                                oCutFormats(1) = CSettings.RightSideO
                                            End If
                                        Case ConstructionType.Butt
                                            oCutFormats(0) = CSettings.SillO + CSettings.SillT
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                oCutFormats(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(1) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                        Case ConstructionType.Miter
                                            oCutFormats(0) = CSettings.SillO + CSettings.SillT
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                oCutFormats(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(1) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                    End Select
                                End If
                            Case Orientation.Head
                                ' A sill meeting a head uses PolyPointSill only when both are
                                ' lines, and RadEyeSill otherwise; the corner angle is not
                                ' consulted. BladeFinger has no Case here, so it leaves both
                                ' offsets 0.
                                If oCompSeg1.Seg.SegmentType = SegmentTypes.Line And oCompSeg2.Seg.SegmentType = SegmentTypes.Line Then
                                    iFmtCorner = CSettings.PolyPointSill
                                Else
                                    iFmtCorner = CSettings.RadEyeSill
                                End If
                                Select Case iFmtCorner
                                    Case ConstructionType.Socket
                                        oCutFormats(0) = CSettings.SillO + CSettings.SillT
                                        oCutFormats(1) = CSettings.HeadO
                                    Case ConstructionType.Butt
                                        oCutFormats(0) = CSettings.SillO + CSettings.SillT
                                        oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                    Case ConstructionType.Miter
                                        oCutFormats(0) = CSettings.SillO + CSettings.SillT
                                        oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                End Select
                            Case Else
                                'do nothing
                        End Select
                    ' With a side first the indexes swap roles: index 0 carries the side's offset
                    ' and index 1 the partner's. oCompSeg1's LeftSide test picks which side fields
                    ' are read.
                    Case Orientation.LeftSide, Orientation.RightSide
                        Select Case oCompSeg2.Orientation
                            Case Orientation.Sill
                                ' The angle classes match the sill-first case, but the per-type
                                ' choice of offset or offset-plus-thickness differs. For example,
                                ' Butt gives the side O + T and the sill SillO at a right angle,
                                ' yet the side plain O and the sill SillO when obtuse.
                                If fTempAngle + 0.03125 > Math.PI / 2 And fTempAngle - 0.03125 < Math.PI / 2 Then
                                    iFmtCorner = CSettings.RectSill
                                    Select Case iFmtCorner
                                        Case ConstructionType.BladeFinger
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO
                                            End If
                                            oCutFormats(1) = CSettings.SillO + CSettings.SillT
                                        Case ConstructionType.Butt
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                            oCutFormats(1) = CSettings.SillO
                                        Case ConstructionType.Miter
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                            oCutFormats(1) = CSettings.SillO + CSettings.SillT
                                    End Select
                                ElseIf fTempAngle > Math.PI / 2 Then
                                    iFmtCorner = CSettings.PolyParaSill
                                    Select Case iFmtCorner
                                        Case ConstructionType.BladeFinger
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO
                                            End If
                                            oCutFormats(1) = CSettings.SillO + CSettings.SillT
                                        Case ConstructionType.Butt
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO
                                            End If
                                            oCutFormats(1) = CSettings.SillO
                                        Case ConstructionType.Miter
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                            oCutFormats(1) = CSettings.SillO + CSettings.SillT
                                    End Select
                                Else
                                    iFmtCorner = CSettings.PolyPointSill
                                    Select Case iFmtCorner
                                        Case ConstructionType.BladeFinger
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                            oCutFormats(1) = CSettings.SillO + CSettings.SillT
                                        Case ConstructionType.Butt
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                            oCutFormats(1) = CSettings.SillO
                                        Case ConstructionType.Miter
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                            oCutFormats(1) = CSettings.SillO + CSettings.SillT
                                    End Select
                                End If
                            ' For a Leg partner, the touching test is exact equality of
                            ' oCompSeg1's line start with oCompSeg2's line end, with no 1/32
                            ' tolerance. Touching ends force a Miter with plain offsets; otherwise
                            ' RectHead decides.
                            Case Orientation.Leg
                                If oCompSeg1.LineSeg.StartX = oCompSeg2.LineSeg.EndX And oCompSeg1.LineSeg.StartY = oCompSeg2.LineSeg.EndY Then
                                    iFmtCorner = ConstructionType.Miter
                                    If oCompSeg1.Orientation = Orientation.LeftSide Then
                                        oCutFormats(0) = CSettings.LeftSideO
                                    Else
                                        oCutFormats(0) = CSettings.RightSideO
                                    End If
                                    oCutFormats(1) = CSettings.HeadO
                                Else
                                    iFmtCorner = CSettings.RectHead
                                    Select Case iFmtCorner
                                        Case ConstructionType.Socket
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO
                                            End If
                                            oCutFormats(1) = CSettings.HeadO
                                        Case ConstructionType.BladeFinger
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                            oCutFormats(1) = CSettings.HeadO
                                        Case ConstructionType.Miter
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                            oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                    End Select
                                End If
                            ' RightLeg reverses the Leg rule: touching ends read RectHead, and
                            ' non-touching ends force a Miter with plain offsets.
                            Case Orientation.RightLeg
                                If oCompSeg1.LineSeg.StartX = oCompSeg2.LineSeg.EndX And oCompSeg1.LineSeg.StartY = oCompSeg2.LineSeg.EndY Then
                                    iFmtCorner = CSettings.RectHead
                                    Select Case iFmtCorner
                                        Case ConstructionType.Socket
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                            oCutFormats(1) = CSettings.HeadO
                                        Case ConstructionType.BladeFinger
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                            oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                        Case ConstructionType.Miter
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                            oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                    End Select
                                Else
                                    iFmtCorner = ConstructionType.Miter
                                    If oCompSeg1.Orientation = Orientation.LeftSide Then
                                        oCutFormats(0) = CSettings.LeftSideO
                                    Else
                                        oCutFormats(0) = CSettings.RightSideO
                                    End If
                                    oCutFormats(1) = CSettings.HeadO
                                End If
                            Case Orientation.Head
                                ' A right angle counts here only when both segments are lines. An
                                ' arc pair near π/2 instead goes to the obtuse or acute branch,
                                ' depending on which side of π/2 its angle lies.
                                If fTempAngle + 0.03125 > Math.PI / 2 And fTempAngle - 0.03125 < Math.PI / 2 And _
                                oCompSeg1.Seg.SegmentType = SegmentTypes.Line And oCompSeg2.Seg.SegmentType = SegmentTypes.Line Then
                                    iFmtCorner = CSettings.RectHead
                                    Select Case iFmtCorner
                                        Case ConstructionType.Socket
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO
                                            End If
                                            oCutFormats(1) = CSettings.HeadO
                                        Case ConstructionType.BladeFinger
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO
                                            End If
                                            oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                        Case ConstructionType.Miter
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                            oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                    End Select
                                ElseIf fTempAngle > Math.PI / 2 Then
                                    ' Obtuse side-to-head corners read RadExtEyeSide when either
                                    ' segment is a Circle, and PolyTrapSSide otherwise.
                                    If oCompSeg1.Seg.SegmentType = SegmentTypes.Circle Or oCompSeg2.Seg.SegmentType = SegmentTypes.Circle Then
                                        iFmtCorner = CSettings.RadExtEyeSide
                                    Else
                                        iFmtCorner = CSettings.PolyTrapSSide
                                    End If

                                    ' With a Circle involved and fTempAngle within 1/32 of π, the
                                    ' corner is treated as straight-through: a Miter with HeadO +
                                    ' HeadT on both indexes, skipping the Select. Setting
                                    ' iFmtCorner to Miter also steers the Miter branch later used
                                    ' to find the line-to-arc connection points.
                                    If (oCompSeg1.Seg.SegmentType = SegmentTypes.Circle Or oCompSeg2.Seg.SegmentType = SegmentTypes.Circle) And _
                                    fTempAngle + 0.03125 > Math.PI And fTempAngle - 0.03125 < Math.PI Then
                                        iFmtCorner = ConstructionType.Miter
                                        oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                        oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                    Else
                                        Select Case iFmtCorner
                                            Case ConstructionType.Socket
                                                If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                    oCutFormats(0) = CSettings.LeftSideO
                                                Else
                                                    oCutFormats(0) = CSettings.RightSideO
                                                End If
                                                oCutFormats(1) = CSettings.HeadO
                                            Case ConstructionType.BladeFinger
                                                If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                    oCutFormats(0) = CSettings.LeftSideO
                                                Else
                                                    oCutFormats(0) = CSettings.RightSideO
                                                End If
                                                oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                            Case ConstructionType.Miter
                                                If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                    oCutFormats(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                                Else
                                                    oCutFormats(0) = CSettings.RightSideO + CSettings.RightSideT
                                                End If
                                                oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                        End Select
                                    End If
                                Else
                                    ' Acute side-to-head corners read RadQEyeTSide with a Circle
                                    ' and PolyTrapTSide otherwise. Every listed type gives the
                                    ' side its offset plus thickness.
                                    If oCompSeg1.Seg.SegmentType = SegmentTypes.Circle Or oCompSeg2.Seg.SegmentType = SegmentTypes.Circle Then
                                        iFmtCorner = CSettings.RadQEyeTSide
                                    Else
                                        iFmtCorner = CSettings.PolyTrapTSide
                                    End If
                                    Select Case iFmtCorner
                                        Case ConstructionType.Socket
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                            oCutFormats(1) = CSettings.HeadO
                                        Case ConstructionType.BladeFinger
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                            oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                        Case ConstructionType.Miter
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                oCutFormats(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(0) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                            oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                    End Select
                                End If
                            Case Else
                                'do nothing

                        End Select

                    ' With a head first, index 0 carries the head's offset.
                    Case Orientation.Head
                        Select Case oCompSeg2.Orientation
                            Case Orientation.Sill
                                ' The Circle test comes first, so a circular head meeting a sill
                                ' uses RadEyeSill at any angle. For two lines, the right-angle
                                ' window picks RectSill and every other angle picks PolyPointSill.
                                ' The head always gets HeadO + HeadT; only Butt leaves the sill at
                                ' plain SillO.
                                If oCompSeg1.Seg.SegmentType = SegmentTypes.Circle Or oCompSeg2.Seg.SegmentType = SegmentTypes.Circle Then
                                    iFmtCorner = CSettings.RadEyeSill
                                ElseIf fTempAngle + 0.03125 > Math.PI / 2 And fTempAngle - 0.03125 < Math.PI / 2 Then
                                    iFmtCorner = CSettings.RectSill
                                Else
                                    iFmtCorner = CSettings.PolyPointSill
                                End If

                                Select Case iFmtCorner
                                    Case ConstructionType.Socket
                                        oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                        oCutFormats(1) = CSettings.SillO + CSettings.SillT
                                    Case ConstructionType.BladeFinger
                                        oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                        oCutFormats(1) = CSettings.SillO + CSettings.SillT
                                    Case ConstructionType.Butt
                                        oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                        oCutFormats(1) = CSettings.SillO
                                    Case ConstructionType.Miter
                                        oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                        oCutFormats(1) = CSettings.SillO + CSettings.SillT
                                End Select
                            Case Orientation.LeftSide, Orientation.RightSide
                                ' Mirrors the side-then-head case with the indexes swapped: the
                                ' side offset goes to index 1 and is chosen by oCompSeg2's
                                ' LeftSide test. A right angle again requires two lines.
                                If fTempAngle + 0.03125 > Math.PI / 2 And fTempAngle - 0.03125 < Math.PI / 2 And _
                                oCompSeg1.Seg.SegmentType = SegmentTypes.Line And oCompSeg2.Seg.SegmentType = SegmentTypes.Line Then
                                    iFmtCorner = CSettings.RectHead
                                    Select Case iFmtCorner
                                        Case ConstructionType.Socket
                                            oCutFormats(0) = CSettings.HeadO
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                oCutFormats(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(1) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                        Case ConstructionType.BladeFinger
                                            oCutFormats(0) = CSettings.HeadO
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                oCutFormats(1) = CSettings.LeftSideO
                                            Else
                                                oCutFormats(1) = CSettings.RightSideO
                                            End If
                                        Case ConstructionType.Miter
                                            oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                oCutFormats(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(1) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                    End Select
                                ElseIf fTempAngle > Math.PI / 2 Then
                                    If oCompSeg1.Seg.SegmentType = SegmentTypes.Circle Or oCompSeg2.Seg.SegmentType = SegmentTypes.Circle Then
                                        iFmtCorner = CSettings.RadExtEyeSide
                                    Else
                                        iFmtCorner = CSettings.PolyTrapSSide
                                    End If
                                    ' The Circle test repeats the one above. The arc and line
                                    ' variants therefore differ only in Socket and BladeFinger,
                                    ' where the arc variant gives the head HeadO + HeadT instead
                                    ' of plain HeadO.
                                    If oCompSeg1.Seg.SegmentType = SegmentTypes.Circle Or oCompSeg2.Seg.SegmentType = SegmentTypes.Circle Then
                                        Select Case iFmtCorner
                                            Case ConstructionType.Socket
                                                oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                                If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                    oCutFormats(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                                Else
                                                    oCutFormats(1) = CSettings.RightSideO + CSettings.RightSideT
                                                End If
                                            Case ConstructionType.BladeFinger
                                                oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                                If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                    oCutFormats(1) = CSettings.LeftSideO
                                                Else
                                                    oCutFormats(1) = CSettings.RightSideO
                                                End If
                                            Case ConstructionType.Miter
                                                oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                                If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                    oCutFormats(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                                Else
                                                    oCutFormats(1) = CSettings.RightSideO + CSettings.RightSideT
                                                End If
                                        End Select
                                        ' Here straight-through is detected within 1/32 of π, and
                                        ' it replaces whatever the Select above produced.
                                        If fTempAngle + 0.03125 > Math.PI And fTempAngle - 0.03125 < Math.PI Then
                                            iFmtCorner = ConstructionType.Miter
                                            oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                            oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                        End If
                                    Else
                                        Select Case iFmtCorner
                                            Case ConstructionType.Socket
                                                oCutFormats(0) = CSettings.HeadO
                                                If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                    oCutFormats(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                                Else
                                                    oCutFormats(1) = CSettings.RightSideO + CSettings.RightSideT
                                                End If
                                            Case ConstructionType.BladeFinger
                                                oCutFormats(0) = CSettings.HeadO
                                                If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                    oCutFormats(1) = CSettings.LeftSideO
                                                Else
                                                    oCutFormats(1) = CSettings.RightSideO
                                                End If
                                            Case ConstructionType.Miter
                                                oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                                If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                    oCutFormats(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                                Else
                                                    oCutFormats(1) = CSettings.RightSideO + CSettings.RightSideT
                                                End If
                                        End Select
                                    End If
                                Else
                                    ' Acute head-to-side corners give the head HeadO + HeadT for
                                    ' every listed type; only BladeFinger leaves the side at its
                                    ' plain offset.
                                    If oCompSeg1.Seg.SegmentType = SegmentTypes.Circle Or oCompSeg2.Seg.SegmentType = SegmentTypes.Circle Then
                                        iFmtCorner = CSettings.RadQEyeTSide
                                    Else
                                        iFmtCorner = CSettings.PolyTrapTSide
                                    End If
                                    Select Case iFmtCorner
                                        Case ConstructionType.Socket
                                            oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                oCutFormats(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(1) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                        Case ConstructionType.BladeFinger
                                            oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                oCutFormats(1) = CSettings.LeftSideO
                                            Else
                                                oCutFormats(1) = CSettings.RightSideO
                                            End If
                                        Case ConstructionType.Miter
                                            oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                oCutFormats(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                oCutFormats(1) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                    End Select
                                End If
                            ' A head meeting either leg is always a Miter. With a Circle involved
                            ' both indexes get HeadO + HeadT, and with two lines both get plain
                            ' HeadO.
                            Case Orientation.Leg, Orientation.RightLeg
                                iFmtCorner = ConstructionType.Miter
                                If oCompSeg1.Seg.SegmentType = SegmentTypes.Circle Or oCompSeg2.Seg.SegmentType = SegmentTypes.Circle Then
                                    oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                    oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                Else
                                    oCutFormats(0) = CSettings.HeadO
                                    oCutFormats(1) = CSettings.HeadO
                                End If
                            ' Two heads branch on segment type: both circles, exactly one circle,
                            ' a horizontal line, or two sloped lines.
                            Case Orientation.Head
                                If oCompSeg1.Seg.SegmentType = SegmentTypes.Circle And oCompSeg2.Seg.SegmentType = SegmentTypes.Circle Then
                                    ' Two circles whose angles chain exactly (one's start equals
                                    ' the other's start plus sweep) are treated as a smooth
                                    ' continuation. Both get HeadO + HeadT, and iFmtCorner is not
                                    ' assigned.
                                    If oCompSeg1.RadSeg.StartAngle = oCompSeg2.RadSeg.StartAngle + oCompSeg2.RadSeg.EndAngle Or _
                                    oCompSeg1.RadSeg.StartAngle + oCompSeg1.RadSeg.EndAngle = oCompSeg2.RadSeg.StartAngle Then
                                        oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                        oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                    Else
                                        iFmtCorner = CSettings.RadGothicHead
                                        Select Case iFmtCorner
                                            Case ConstructionType.Miter
                                                oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                                oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                            Case ConstructionType.Socket
                                                ' For a Socket gothic head, if oCompSeg1's centre X
                                                ' is greater then both get HeadO + HeadT; otherwise
                                                ' oCompSeg2 gets plain HeadO.
                                                If oCompSeg1.RadSeg.CenterX > oCompSeg2.RadSeg.CenterX Then
                                                    oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                                    oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                                Else
                                                    oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                                    oCutFormats(1) = CSettings.HeadO
                                                End If
                                        End Select
                                    End If
                                ElseIf oCompSeg1.Seg.SegmentType = SegmentTypes.Circle Or oCompSeg2.Seg.SegmentType = SegmentTypes.Circle Then
                                    ' This branch means exactly one of the two heads is a circle.
                                    ' Both indexes get HeadO + HeadT, and iFmtCorner is not
                                    ' assigned.
                                    oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                    oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                ElseIf oCompSeg1.LineSeg.StartY = oCompSeg1.LineSeg.EndY Or oCompSeg2.LineSeg.StartY = oCompSeg2.LineSeg.EndY Then
                                    ' Two head lines where either is exactly horizontal (StartY
                                    ' equal to EndY, no tolerance) read PolyClipHead. Its value is
                                    ' stored for the later steps, but both offsets are HeadO +
                                    ' HeadT whatever it is.
                                    iFmtCorner = CSettings.PolyClipHead
                                    oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                    oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                Else
                                    ' Two sloped head lines read PolyPointHead. BladeFinger and
                                    ' any unlisted value leave both offsets 0.
                                    iFmtCorner = CSettings.PolyPointHead
                                    Select Case iFmtCorner
                                        Case ConstructionType.BladeFinger 'Goes all the way around'
                                        Case ConstructionType.Socket
                                            ' For Socket, the line whose start X is smaller
                                            ' decides which joinery angle of oCompSeg1 is read:
                                            ' its end angle when oCompSeg1 starts further left,
                                            ' and its start angle otherwise. An angle of at least
                                            ' π/2 gives index 0 plain HeadO.
                                            If oCompSeg1.LineSeg.StartX < oCompSeg2.LineSeg.StartX Then
                                                If oCompSeg1.JoineryEndAngle >= Math.PI / 2 Then
                                                    oCutFormats(0) = CSettings.HeadO
                                                    oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                                Else
                                                    oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                                    oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                                End If
                                            Else
                                                If oCompSeg1.JoineryStartAngle >= Math.PI / 2 Then
                                                    oCutFormats(0) = CSettings.HeadO
                                                    oCutFormats(1) = CSettings.HeadO
                                                Else
                                                    oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                                    oCutFormats(1) = CSettings.HeadO
                                                End If
                                            End If
                                        Case ConstructionType.Miter
                                            oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                            oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                                        Case Else
                                            'do nothing
                                    End Select
                                End If
                            Case Else
                                'do nothing
                        End Select
                    ' A Leg first handles only a LeftSide or a Head partner; the listed empty
                    ' partners leave both offsets 0.
                    Case Orientation.Leg
                        Select Case oCompSeg2.Orientation
                            Case Orientation.Sill, Orientation.RightSide, Orientation.Leg, Orientation.RightLeg
                            Case Orientation.LeftSide
                                ' An exact endpoint match (oCompSeg1 start equal to oCompSeg2 end)
                                ' reads RectHead. Otherwise the corner is a Miter with plain HeadO
                                ' and LeftSideO.
                                If oCompSeg1.LineSeg.StartX = oCompSeg2.LineSeg.EndX And oCompSeg1.LineSeg.StartY = oCompSeg2.LineSeg.EndY Then
                                    iFmtCorner = CSettings.RectHead
                                    Select Case iFmtCorner
                                        Case ConstructionType.Socket
                                            oCutFormats(0) = CSettings.HeadO
                                            oCutFormats(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Case ConstructionType.BladeFinger
                                            oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                            oCutFormats(1) = CSettings.LeftSideO
                                        Case ConstructionType.Miter
                                            oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                            oCutFormats(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Case Else
                                            'do nothing
                                    End Select
                                Else
                                    iFmtCorner = ConstructionType.Miter
                                    oCutFormats(0) = CSettings.HeadO
                                    oCutFormats(1) = CSettings.LeftSideO
                                End If
                            Case Orientation.Head
                                iFmtCorner = ConstructionType.Miter
                                oCutFormats(0) = CSettings.HeadO
                                oCutFormats(1) = CSettings.HeadO
                            Case Else
                                'do nothing
                        End Select
                    ' RightLeg mirrors Leg using RightSide, with the endpoint rule reversed: a
                    ' match forces a Miter with plain offsets, and a mismatch reads RectHead.
                    Case Orientation.RightLeg
                        Select Case oCompSeg2.Orientation
                            Case Orientation.Sill, Orientation.LeftSide, Orientation.Leg, Orientation.RightLeg
                            Case Orientation.RightSide
                                If oCompSeg1.LineSeg.StartX = oCompSeg2.LineSeg.EndX And oCompSeg1.LineSeg.StartY = oCompSeg2.LineSeg.EndY Then
                                    iFmtCorner = ConstructionType.Miter
                                    oCutFormats(0) = CSettings.HeadO
                                    oCutFormats(1) = CSettings.RightSideO
                                Else
                                    iFmtCorner = CSettings.RectHead
                                    Select Case iFmtCorner
                                        Case ConstructionType.Socket
                                            oCutFormats(0) = CSettings.HeadO
                                            oCutFormats(1) = CSettings.RightSideO + CSettings.RightSideT
                                        Case ConstructionType.BladeFinger
                                            oCutFormats(0) = CSettings.HeadO
                                            oCutFormats(1) = CSettings.RightSideO
                                        Case ConstructionType.Miter
                                            oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                                            oCutFormats(1) = CSettings.RightSideO + CSettings.RightSideT
                                        Case Else
                                            'do nothing
                                    End Select
                                End If
                            Case Orientation.Head
                                iFmtCorner = ConstructionType.Miter
                                oCutFormats(0) = CSettings.HeadO
                                oCutFormats(1) = CSettings.HeadO
                            Case Else
                                'do nothing
                        End Select

                    ' A Custom first segment is a Miter with HeadO + HeadT on both indexes,
                    ' whatever oCompSeg2 is. First orientations with no Case here leave both
                    ' offsets 0.
                    Case Orientation.Custom
                        iFmtCorner = ConstructionType.Miter
                        oCutFormats(0) = CSettings.HeadO + CSettings.HeadT
                        oCutFormats(1) = CSettings.HeadO + CSettings.HeadT
                End Select
            End If

            'Get the correct cut angle based on the Corner'
            If oCompSeg1.Seg.SegmentType = SegmentTypes.Line And oCompSeg2.Seg.SegmentType = SegmentTypes.Line Then
                'normal stuff of line to line
                If iFmtCorner = ConstructionType.Miter Then
                    ' For two lines the cut goes on the touching ends. If oCompSeg1's start is
                    ' within 1/32 of oCompSeg2's end on both axes, those two ends get the angle;
                    ' otherwise oCompSeg2's start and oCompSeg1's end do. A Miter cuts half the
                    ' supplement, π/2 − θ/2: θ = π/2 gives π/4, and θ = 2π/3 gives π/6.
                    If oCompSeg1.LineSeg.StartX + 0.03125F > oCompSeg2.LineSeg.EndX And _
                    oCompSeg1.LineSeg.StartX - 0.03125F < oCompSeg2.LineSeg.EndX And _
                    oCompSeg1.LineSeg.StartY + 0.03125F > oCompSeg2.LineSeg.EndY And _
                    oCompSeg1.LineSeg.StartY - 0.03125F < oCompSeg2.LineSeg.EndY Then
                        oCompSeg1.StartCutAngle = Math.PI / 2 - fTempAngle / 2
                        oCompSeg2.EndCutAngle = Math.PI / 2 - fTempAngle / 2
                    Else
                        oCompSeg2.StartCutAngle = Math.PI / 2 - fTempAngle / 2
                        oCompSeg1.EndCutAngle = Math.PI / 2 - fTempAngle / 2
                    End If
                Else
                    ' Any non-Miter type cuts the difference from a right angle, |θ − π/2|. θ =
                    ' π/2 gives 0 (a square cut), and both θ = π/3 and θ = 2π/3 give π/6.
                    If oCompSeg1.LineSeg.StartX + 0.03125F > oCompSeg2.LineSeg.EndX And _
                    oCompSeg1.LineSeg.StartX - 0.03125F < oCompSeg2.LineSeg.EndX And _
                    oCompSeg1.LineSeg.StartY + 0.03125F > oCompSeg2.LineSeg.EndY And _
                    oCompSeg1.LineSeg.StartY - 0.03125F < oCompSeg2.LineSeg.EndY Then
                        oCompSeg1.StartCutAngle = Math.Abs(fTempAngle - Math.PI / 2)
                        oCompSeg2.EndCutAngle = Math.Abs(fTempAngle - Math.PI / 2)
                    Else
                        oCompSeg2.StartCutAngle = Math.Abs(fTempAngle - Math.PI / 2)
                        oCompSeg1.EndCutAngle = Math.Abs(fTempAngle - Math.PI / 2)
                    End If
                End If
            ElseIf oCompSeg1.Seg.SegmentType = SegmentTypes.Circle And oCompSeg2.Seg.SegmentType = SegmentTypes.Circle Then
                ' For two circles only oCompSeg1 changes. A non-negative StartCutAngle is kept and
                ' its EndCutAngle zeroed, while a negative StartCutAngle is itself replaced by 0.
                ' oCompSeg2 keeps whatever cut angles it had.
                If oCompSeg1.StartCutAngle >= 0 Then
                    oCompSeg1.EndCutAngle = 0
                Else
                    oCompSeg1.StartCutAngle = 0
                End If
            Else
                ' Every pair that is neither two lines nor two circles lands here. The cut angle
                ' is derived from two connection points and the distance between them.
                Dim oLineComp As CompSegment
                Dim oArcComp As CompSegment

                ' Sign applied to the first offset passed to GetConnectionLoc; it becomes −1 when
                ' the line is reversed below.
                Dim iCompDir As Integer = 1

                Dim oLineEndPoint As New Point
                Dim oArcEndPoint As New Point

                'get the connection points of both segments
                If oCompSeg1.Seg.SegmentType = SegmentTypes.Line Then
                    ' If oCompSeg1 is a Line it plays the line and oCompSeg2 the arc; otherwise
                    ' the roles swap. The line is reversed, by building a new LineSegment from end
                    ' to start, exactly when it comes second in the order set by oCompSeg1First.
                    oLineComp = oCompSeg1
                    oArcComp = oCompSeg2
                    If Not oCompSeg1First Then
                        oLineComp.Seg = New LineSegment(oLineComp.LineSeg.EndX, oLineComp.LineSeg.EndY, oLineComp.LineSeg.StartX, oLineComp.LineSeg.StartY)
                        ' LineSeg is reassigned from Seg so both members hold the same reversed
                        ' segment before GetConnectionLoc reads it.
                        oLineComp.LineSeg = oLineComp.Seg
                        iCompDir = -1
                    End If
                Else
                    oArcComp = oCompSeg1
                    oLineComp = oCompSeg2
                    If oCompSeg1First Then
                        oLineComp.Seg = New LineSegment(oLineComp.LineSeg.EndX, oLineComp.LineSeg.EndY, oLineComp.LineSeg.StartX, oLineComp.LineSeg.StartY)
                        oLineComp.LineSeg = oLineComp.Seg
                        iCompDir = -1
                    End If

                End If

                ' Each branch asks GetConnectionLoc for two points with the same line and arc. The
                ' calls differ in the first offset (the line's offset, signed by iCompDir) and
                ' sometimes in the second (HeadO or HeadO + HeadT). Lines oriented as Head use the
                ' SideO and SideT fields here.
                Select Case oLineComp.Orientation
                    Case Orientation.LeftSide, Orientation.Head, Orientation.RightSide
                        Select Case iFmtCorner
                            ' The Socket pair shares HeadO as its second argument, and the
                            ' BladeFinger pair shares HeadO + HeadT. In both, the line point uses
                            ' the plain offset and the arc point uses offset plus thickness.
                            Case ConstructionType.Socket
                                If oLineComp.Orientation = Orientation.LeftSide Then
                                    oLineEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * CSettings.LeftSideO, CSettings.HeadO)
                                    oArcEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * (CSettings.LeftSideO + CSettings.LeftSideT), CSettings.HeadO)
                                ElseIf oLineComp.Orientation = Orientation.RightSide Then
                                    oLineEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * CSettings.RightSideO, CSettings.HeadO)
                                    oArcEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * (CSettings.RightSideO + CSettings.RightSideT), CSettings.HeadO)
                                Else
                                    oLineEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * CSettings.SideO, CSettings.HeadO)
                                    oArcEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * (CSettings.SideO + CSettings.SideT), CSettings.HeadO)
                                End If
                            Case ConstructionType.BladeFinger
                                If oLineComp.Orientation = Orientation.LeftSide Then
                                    oLineEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * CSettings.LeftSideO, CSettings.HeadO + CSettings.HeadT)
                                    oArcEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * (CSettings.LeftSideO + CSettings.LeftSideT), CSettings.HeadO + CSettings.HeadT)
                                ElseIf oLineComp.Orientation = Orientation.RightSide Then
                                    oLineEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * CSettings.RightSideO, CSettings.HeadO + CSettings.HeadT)
                                    oArcEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * (CSettings.RightSideO + CSettings.RightSideT), CSettings.HeadO + CSettings.HeadT)
                                Else
                                    oLineEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * CSettings.SideO, CSettings.HeadO + CSettings.HeadT)
                                    oArcEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * (CSettings.SideO + CSettings.SideT), CSettings.HeadO + CSettings.HeadT)
                                End If
                            Case ConstructionType.Miter
                                ' Only an angle exactly equal to π skips GetConnectionLoc. The
                                ' points become (0,0) and (T,0) for the line's thickness field, so
                                ' the distance equals T. For a LeftSide line with positive T that
                                ' gives LeftSideT/LeftSideT = 1 and Math.Acos(1) = 0, a square
                                ' cut. A Head line uses SideT here but HeadT below, giving
                                ' HeadT/SideT.
                                If fTempAngle = Math.PI Then
                                    oLineEndPoint.X = 0
                                    oLineEndPoint.Y = 0
                                    If oLineComp.Orientation = Orientation.LeftSide Then
                                        oArcEndPoint.X = CSettings.LeftSideT
                                    ElseIf oLineComp.Orientation = Orientation.RightSide Then
                                        oArcEndPoint.X = CSettings.RightSideT
                                    Else
                                        oArcEndPoint.X = CSettings.SideT
                                    End If
                                    oArcEndPoint.Y = 0
                                ElseIf oLineComp.Orientation = Orientation.LeftSide Then
                                    ' In the Miter branch the roles swap: the line point takes
                                    ' offset plus thickness with HeadO + HeadT, and the arc point
                                    ' the plain offset with HeadO.
                                    oLineEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * (CSettings.LeftSideO + CSettings.LeftSideT), CSettings.HeadO + CSettings.HeadT)
                                    oArcEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * CSettings.LeftSideO, CSettings.HeadO)
                                ElseIf oLineComp.Orientation = Orientation.RightSide Then
                                    oLineEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * (CSettings.RightSideO + CSettings.RightSideT), CSettings.HeadO + CSettings.HeadT)
                                    oArcEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * CSettings.RightSideO, CSettings.HeadO)
                                Else
                                    oLineEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * (CSettings.SideO + CSettings.SideT), CSettings.HeadO + CSettings.HeadT)
                                    oArcEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * CSettings.SideO, CSettings.HeadO)
                                End If
                        End Select
                    Case Orientation.Leg, Orientation.RightLeg
                        ' Legs pass HeadO as the first offset too. The first point uses HeadO for
                        ' both arguments and the second uses HeadO + HeadT for both.
                        oLineEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * CSettings.HeadO, CSettings.HeadO)
                        oArcEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * (CSettings.HeadO + CSettings.HeadT), CSettings.HeadO + CSettings.HeadT)
                    Case Orientation.Sill
                        ' For sill lines, BladeFinger and unlisted types leave both points at
                        ' their New Point values. Socket pairs with HeadO, Butt with HeadO +
                        ' HeadT, and Miter swaps plain and thick offsets as in the side case.
                        Select Case iFmtCorner
                            Case ConstructionType.BladeFinger
                            Case ConstructionType.Socket
                                oLineEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * CSettings.SillO, CSettings.HeadO)
                                oArcEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * (CSettings.SillO + CSettings.SillT), CSettings.HeadO)
                            Case ConstructionType.Butt
                                oLineEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * CSettings.SillO, CSettings.HeadO + CSettings.HeadT)
                                oArcEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * (CSettings.SillO + CSettings.SillT), CSettings.HeadO + CSettings.HeadT)
                            Case ConstructionType.Miter
                                oLineEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * (CSettings.SillO + CSettings.SillT), CSettings.HeadO + CSettings.HeadT)
                                oArcEndPoint = GetConnectionLoc(oLineComp, oArcComp, iCompDir * CSettings.SillO, CSettings.HeadO)
                            Case Else
                                'do nothing
                        End Select
                End Select

                ' fLineLength is the distance between the two connection points, and fCompLength
                ' the thickness-to-distance ratio passed to Math.Acos.
                Dim fLineLength As Double
                Dim fCompLength As Double


                'now get the cut angles
                'get the line components length
                fLineLength = Math.Sqrt((oLineEndPoint.X - oArcEndPoint.X) ^ 2 + (oLineEndPoint.Y - oArcEndPoint.Y) ^ 2)
                ' With a positive distance d, the cut angle is acos(T / d) for the line's
                ' thickness T. For example, HeadT 2 and d 4 give acos(0.5) = π/3, and d equal to T
                ' gives 0. When T exceeds d the ratio is above 1 and Math.Acos returns NaN.
                If fLineLength > 0 Then
                    'get the compoent of the composite
                    Select Case oLineComp.Orientation
                        Case Orientation.Head, Orientation.Leg, Orientation.RightLeg
                            fCompLength = CSettings.HeadT / fLineLength
                            fTempAngle = Math.Acos(fCompLength)
                        Case Orientation.LeftSide
                            fCompLength = CSettings.LeftSideT / fLineLength
                            fTempAngle = Math.Acos(fCompLength)
                        Case Orientation.RightSide
                            fCompLength = CSettings.RightSideT / fLineLength
                            fTempAngle = Math.Acos(fCompLength)
                        Case Orientation.Sill
                            fCompLength = CSettings.SillT / fLineLength
                            fTempAngle = Math.Acos(fCompLength)
                        ' Any other orientation skips the acos step. fTempAngle then still holds
                        ' the corner angle from the first block, and that value is what gets
                        ' stored.
                        Case Else
                            'do nothing
                    End Select
                Else
                    ' Coincident points give a cut angle of 0 rather than a division by zero.
                    fTempAngle = 0
                End If

                ' As in the two-circle case, a negative StartCutAngle on oCompSeg1 is replaced;
                ' otherwise its EndCutAngle is set. Only oCompSeg1 receives the angle, whichever
                ' of the two is the arc.
                If oCompSeg1.StartCutAngle >= 0 Then
                    oCompSeg1.EndCutAngle = fTempAngle
                Else
                    oCompSeg1.StartCutAngle = fTempAngle
                End If

            End If
            ' The offsets return through the array. The cut angles reach the caller only through
            ' the properties set on oCompSeg1 and oCompSeg2.
            Return oCutFormats

        End Function
    End Class
End Class
