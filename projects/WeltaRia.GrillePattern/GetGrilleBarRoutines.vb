#Region " Imports "
Imports System.Math
Imports WeltaRia.BasePatternLibrary
#End Region

Partial Public Class GetGrilleBarRoutines

#Region " Constants "
    '************************************************************************************************
    ' Arrays of REAL POSITIONS
    '************************************************************************************************
    'These numbers indicate the number of POINTS on a complete circle that would occur for a 30 and
    'a 3 degree arc.  Grille bars will only be added on arcs 3 and 30 degrees (the arcs are larger tolerance
    'than the actual thrill positions.. so lets say an arc measured 2.99 + the actual tolerance - this is 
    'going to mimic the exact positions that a user would see if they were dragging a grille around
    '
    'Thus I need to iterate thru a full circle.. whose radius I obviates if I'm working in radians
    'and see if I've missed a required point call SnaptoArray
    '************************************************************************************************
    Private Const NUM_OF_POSITIONS_IN_FULL_CIRCLE_GRILLE As Integer = 60
    Private Const NUM_OF_POSITIONS_IN_RADIUS_GRILLE_INTERSECTION As Integer = 3
    Private Const NUM_OF_POSITIONS_IN_RADIUS_GRILLE As Integer = 30
#End Region

#Region " GetLineGrilleBar "

#Region " Does not contain VectorObject "
    ''' <summary>
    ''' Builds a free-standing straight bar through (xPoint, yPoint) at angle. The returned object
    ''' is the one produced from oGlass, with its main, internal and air-space lists replaced by the
    ''' surround, spacer and exterior results when those are non-empty. JoineryType and its
    ''' InternalGrilles and ExteriorGrilles are read unconditionally, so none of them may be
    ''' Nothing.
    ''' </summary>
    Public Overloads Shared Function GetLineGrilleBar(ByVal xPoint As Single, _
        ByVal yPoint As Single, _
        ByVal angle As Single, _
        ByVal BarThickness As Single, _
        ByVal oGlass As Glass, _
        ByVal oSurroundGlass As Glass, ByVal oSpacerGlass As Glass, _
        ByVal JoineryType As BasePatternLibrary.JoineryInfo) As GrilleBar

        Dim oGrilleBar, oTempBar As GrilleBar
        ' -1 marks that there is no internal grille; only a positive value switches to the
        ' thickness-aware inner overloads below.
        Dim InternalThickness As Single = -1.0F
        Dim ExteriorThickness As Single = -1.0F

        If JoineryType.InternalGrilles.BarThickness > 0 Then
            InternalThickness = JoineryType.InternalGrilles.BarThickness
            If JoineryType.InternalGrilles.HasCheckRail Then
                ' A bar counts as the check rail when the requested BarThickness matches
                ' CheckRailBarThickness within 0.0001, and then the internal thickness becomes the
                ' check-rail value. Example: internal BarThickness 0.75 and CheckRailBarThickness
                ' 1.5; a request of 1.5 gives InternalThickness 1.5, while a request of 1.0 keeps
                ' 0.75.
                If Abs(BarThickness - JoineryType.InternalGrilles.CheckRailBarThickness) < 0.0001 Then
                    If JoineryType.InternalGrilles.CheckRailBarThickness > 0 Then
                        InternalThickness = JoineryType.InternalGrilles.CheckRailBarThickness
                    End If
                End If
            End If
        End If

        ' The six-argument inner overload adds the internal thickness; the five-argument one is
        ' used when internal grilles are off.
        If InternalThickness > 0 Then
            oGrilleBar = GetLineGrilleBar(oGlass, xPoint, yPoint, angle, BarThickness, InternalThickness)
        Else
            oGrilleBar = GetLineGrilleBar(oGlass, xPoint, yPoint, angle, BarThickness)
        End If

        If Not oSurroundGlass Is Nothing Then
            ' The surround pass uses only BarThickness, never the internal thickness. Its segments
            ' replace the main list only when it found at least one, so a surround outline that
            ' yields nothing leaves the oGlass segments in place.
            oTempBar = GetLineGrilleBar(oSurroundGlass, xPoint, yPoint, angle, BarThickness)
            If oTempBar.GrilleBarSegments.Count > 0 Then
                oGrilleBar.GrilleBarSegments = oTempBar.GrilleBarSegments
            End If
            oTempBar = Nothing
        End If

        'Internal Spacer
        If InternalThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength Then
            If Not oSpacerGlass Is Nothing Then
                oTempBar = GetLineGrilleBar(oSpacerGlass, xPoint, yPoint, angle, BarThickness, InternalThickness)
                If oTempBar.GrilleBarSegmentsInternal.Count > 0 Then
                    oGrilleBar.GrilleBarSegmentsInternal = oTempBar.GrilleBarSegmentsInternal
                End If
                oTempBar = Nothing
            End If
        End If

        ' ExteriorThickness follows the same check-rail rule as the internal thickness. If
        ' ExteriorGrilles.BarThickness is not positive, it stays at -1 and that value is what gets
        ' passed below.
        If JoineryType.ExteriorGrilles.DrawGrilleBars Then
            If JoineryType.ExteriorGrilles.BarThickness > 0 Then
                ExteriorThickness = JoineryType.ExteriorGrilles.BarThickness
                If JoineryType.ExteriorGrilles.HasCheckRail Then
                    If Abs(BarThickness - JoineryType.ExteriorGrilles.CheckRailBarThickness) < 0.0001 Then
                        If JoineryType.ExteriorGrilles.CheckRailBarThickness > 0 Then
                            ExteriorThickness = JoineryType.ExteriorGrilles.CheckRailBarThickness
                        End If
                    End If
                End If
            End If
            ' The exterior glass is used only when drawing to cut length and an exterior glass is
            ' set; otherwise the bar is recomputed against oGlass with the exterior thickness.
            ' Either way, the temporary bar's main segments become the air-space list.
            If JoineryType.ExteriorGrilles.DrawToCutLength And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then
                oTempBar = GetLineGrilleBar(JoineryType.ExteriorGrilles.Glass, xPoint, yPoint, angle, ExteriorThickness)
            Else
                oTempBar = GetLineGrilleBar(oGlass, xPoint, yPoint, angle, ExteriorThickness)
            End If
            ' An empty exterior result leaves the main bar's air-space list untouched.
            If oTempBar.GrilleBarSegments.Count > 0 Then
                oGrilleBar.GrilleBarSegmentsAirSpace = oTempBar.GrilleBarSegments
            End If
        End If

        ' The returned bar is the oGlass result; the temporary bars only lend it their lists.
        Return oGrilleBar
    End Function
#End Region

#Region " Contains VectorObjects - Normal "
    ''' <summary>
    ''' Builds a straight bar with one end resting on another object: startTouch True means the
    ''' start touches TouchObj, and False means the end does. Layering follows the free-standing
    ''' overload, but the main, spacer and exterior-glass passes are retried with a clone of
    ''' TouchObj whose main segments are swapped for its internal or air-space list. The bar type is
    ''' also re-derived from the angle.
    ''' </summary>
    Public Overloads Shared Function GetLineGrilleBar(ByVal xPoint As Single, _
    ByVal yPoint As Single, _
    ByVal angle As Single, _
    ByVal BarThickness As Single, _
    ByVal startTouch As Boolean, ByVal TouchObj As Object, _
    ByVal oGlass As Glass, _
    ByVal oSurroundGlass As Glass, ByVal oSpacerGlass As Glass, _
    ByVal JoineryType As BasePatternLibrary.JoineryInfo) As GrilleBar

        Dim oGrilleBar, oTempBar As GrilleBar
        Dim InternalThickness As Single = -1.0F
        Dim ExteriorThickness As Single = -1.0F

        If JoineryType.InternalGrilles.BarThickness > 0 Then
            InternalThickness = JoineryType.InternalGrilles.BarThickness
            If JoineryType.InternalGrilles.HasCheckRail Then
                If Abs(BarThickness - JoineryType.InternalGrilles.CheckRailBarThickness) < 0.0001 Then
                    If JoineryType.InternalGrilles.CheckRailBarThickness > 0 Then
                        InternalThickness = JoineryType.InternalGrilles.CheckRailBarThickness
                    End If
                End If
            End If
        End If

        If InternalThickness > 0 Then
            ' The first pass uses TouchObj as given, and its result stands if TouchObj cannot be
            ' cloned as a GrilleBar.
            oGrilleBar = GetLineGrilleBar(oGlass, xPoint, yPoint, angle, BarThickness, startTouch, TouchObj, InternalThickness)
            Dim oTempVO As New GrilleBar
            ' When TouchObj is Nothing, the CType yields Nothing and the CloneMe call throws; when
            ' it is some other type, CType throws. Both cases are caught and leave oTempVO
            ' Nothing, so the first-pass result is kept.
            Try
                oTempVO = CType(TouchObj, GrilleBar).CloneMe
                ' The clone's main list is set to the touching bar's internal list, so the retry
                ' meets that bar's internal layer; the touching bar's own GrilleBarSegments is not
                ' reassigned.
                oTempVO.GrilleBarSegments = CType(TouchObj, GrilleBar).GrilleBarSegmentsInternal
            Catch
                oTempVO = Nothing
            End Try

            If Not IsNothing(oTempVO) Then
                oGrilleBar = GetLineGrilleBar(oGlass, xPoint, yPoint, angle, BarThickness, startTouch, oTempVO, InternalThickness)
            End If
        Else
            oGrilleBar = GetLineGrilleBar(oGlass, xPoint, yPoint, angle, BarThickness, startTouch, TouchObj)
        End If

        ' Exactly one of StartTouch and EndTouch ends up True, following the Boolean argument,
        ' whatever the inner overload set.
        If startTouch Then
            oGrilleBar.StartTouch = True
            oGrilleBar.EndTouch = False
        Else
            oGrilleBar.StartTouch = False
            oGrilleBar.EndTouch = True
        End If

        ' With VB precedence this reads (Horizontal And X extent) Or (Vertical And Y extent).
        ' Diagonal bars, and horizontal or vertical bars whose relevant coordinates match within
        ' 0.0001, keep their type.
        If oGrilleBar.GrilleBarType = GrilleBarTypes.Horizontal And _
                Abs(oGrilleBar.DrawStartX - oGrilleBar.DrawEndX) > 0.0001 Or _
                oGrilleBar.GrilleBarType = GrilleBarTypes.Vertical And _
                Abs(oGrilleBar.DrawStartY - oGrilleBar.DrawEndY) > 0.0001 Then
            ' PI / 180 is one degree in radians, so each band below spans one degree either side
            ' of its target angle.
            Dim HalfDegree As Single = PI / 180
            ' An angle near 0, PI or 2*PI gives Vertical, an angle near PI/2 or 3*PI/2 gives
            ' Horizontal, and anything else gives Diagonal. Example: 1.5708 is within 0.0175 of
            ' PI/2, so Horizontal; 0.8 matches no band, so Diagonal; a negative angle such as
            ' -0.005 fails the first test and also becomes Diagonal.
            If angle >= 0 And angle < HalfDegree Or _
                angle < PI + HalfDegree And angle > PI - HalfDegree Or _
                angle > 2 * PI - HalfDegree And angle <= 2 * PI Then  'vertical bar
                oGrilleBar.GrilleBarType = GrilleBarTypes.Vertical
            ElseIf angle > PI / 2 - HalfDegree And angle < PI / 2 + HalfDegree Or _
                angle < PI * 3 / 2 + HalfDegree And angle > PI * 3 / 2 - HalfDegree Then 'horizontalbar
                oGrilleBar.GrilleBarType = GrilleBarTypes.Horizontal
            Else
                oGrilleBar.GrilleBarType = GrilleBarTypes.Diagonal
            End If
        End If

        If Not oSurroundGlass Is Nothing Then
            ' This pass, like the exterior pass without a cut-length glass, gets TouchObj
            ' unchanged; only the internal-thickness and exterior-glass passes use the
            ' layer-swapped clone.
            oTempBar = GetLineGrilleBar(oSurroundGlass, xPoint, yPoint, angle, BarThickness, startTouch, TouchObj)
            If oTempBar.GrilleBarSegments.Count > 0 Then
                oGrilleBar.GrilleBarSegments = oTempBar.GrilleBarSegments
            End If
        End If

        'Internal Spacer
        If InternalThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength Then
            If Not oSpacerGlass Is Nothing Then
                ' As with the main bar, the first spacer result stands if the clone fails; a
                ' successful clone replaces it before its internal segments are copied.
                oTempBar = GetLineGrilleBar(oSpacerGlass, xPoint, yPoint, angle, BarThickness, startTouch, TouchObj, InternalThickness)

                Dim oTempVO As New GrilleBar
                Try
                    oTempVO = CType(TouchObj, GrilleBar).CloneMe
                    oTempVO.GrilleBarSegments = CType(TouchObj, GrilleBar).GrilleBarSegmentsInternal
                Catch
                    oTempVO = Nothing
                End Try

                If Not IsNothing(oTempVO) Then
                    oTempBar = GetLineGrilleBar(oSpacerGlass, xPoint, yPoint, angle, BarThickness, startTouch, oTempVO, InternalThickness)
                End If

                If oTempBar.GrilleBarSegmentsInternal.Count > 0 Then
                    oGrilleBar.GrilleBarSegmentsInternal = oTempBar.GrilleBarSegmentsInternal
                End If
            End If
        End If

        If JoineryType.ExteriorGrilles.DrawGrilleBars Then
            If JoineryType.ExteriorGrilles.BarThickness > 0 Then
                ExteriorThickness = JoineryType.ExteriorGrilles.BarThickness
                If JoineryType.ExteriorGrilles.HasCheckRail Then
                    If Abs(BarThickness - JoineryType.ExteriorGrilles.CheckRailBarThickness) < 0.0001 Then
                        If JoineryType.ExteriorGrilles.CheckRailBarThickness > 0 Then
                            ExteriorThickness = JoineryType.ExteriorGrilles.CheckRailBarThickness
                        End If
                    End If
                End If
            End If
            If JoineryType.ExteriorGrilles.DrawToCutLength And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then
                oTempBar = GetLineGrilleBar(JoineryType.ExteriorGrilles.Glass, xPoint, yPoint, angle, ExteriorThickness, startTouch, TouchObj)

                ' This is the same clone-and-retry as the internal pass, but the clone carries the
                ' touching bar's air-space segments to match the exterior layer being built.
                Dim oTempVO As New GrilleBar
                Try
                    oTempVO = CType(TouchObj, GrilleBar).CloneMe
                    oTempVO.GrilleBarSegments = CType(TouchObj, GrilleBar).GrilleBarSegmentsAirSpace
                Catch
                    oTempVO = Nothing
                End Try

                If Not IsNothing(oTempVO) Then
                    oTempBar = GetLineGrilleBar(JoineryType.ExteriorGrilles.Glass, xPoint, yPoint, angle, ExteriorThickness, startTouch, oTempVO)
                End If
            Else
                ' Without an exterior glass, TouchObj is passed as is, so the air-space layer is
                ' computed against the touching bar's main segments.
                oTempBar = GetLineGrilleBar(oGlass, xPoint, yPoint, angle, ExteriorThickness, startTouch, TouchObj)
            End If
            If oTempBar.GrilleBarSegments.Count > 0 Then
                oGrilleBar.GrilleBarSegmentsAirSpace = oTempBar.GrilleBarSegments
            End If
        End If

        Return oGrilleBar

    End Function
#End Region

#Region " Contains VectorObjects - Intersection "
    ''' <summary>
    ''' Builds a straight bar running between two objects, startTouch and endTouch, typed Object and
    ''' passed to the inner overloads as given. Unlike the single-touch overload, the main bar is
    ''' not retried against internal segments, and its type and touch flags are not changed here.
    ''' </summary>
    Public Overloads Shared Function GetLineGrilleBar(ByVal xPoint As Single, _
    ByVal yPoint As Single, _
    ByVal angle As Single, _
    ByVal BarThickness As Single, _
    ByVal startTouch As Object, _
    ByVal endTouch As Object, _
    ByVal oGlass As Glass, _
    ByVal oSurroundGlass As Glass, ByVal oSpacerGlass As Glass, _
    ByVal JoineryType As BasePatternLibrary.JoineryInfo) As GrilleBar

        Dim oGrilleBar, oTempBar As GrilleBar
        Dim InternalThickness As Single = -1.0F
        Dim ExteriorThickness As Single = -1.0F

        If JoineryType.InternalGrilles.BarThickness > 0 Then
            InternalThickness = JoineryType.InternalGrilles.BarThickness
            If JoineryType.InternalGrilles.HasCheckRail Then
                If Abs(BarThickness - JoineryType.InternalGrilles.CheckRailBarThickness) < 0.0001 Then
                    If JoineryType.InternalGrilles.CheckRailBarThickness > 0 Then
                        InternalThickness = JoineryType.InternalGrilles.CheckRailBarThickness
                    End If
                End If
            End If
        End If

        If InternalThickness > 0 Then
            ' Both touching objects go to the inner overload unchanged, with the internal
            ' thickness added when internal grilles are on.
            oGrilleBar = GetLineGrilleBar(oGlass, xPoint, yPoint, angle, BarThickness, startTouch, endTouch, InternalThickness)
        Else
            oGrilleBar = GetLineGrilleBar(oGlass, xPoint, yPoint, angle, BarThickness, startTouch, endTouch)
        End If

        If Not oSurroundGlass Is Nothing Then
            oTempBar = GetLineGrilleBar(oSurroundGlass, xPoint, yPoint, angle, BarThickness, startTouch, endTouch)
            If oTempBar.GrilleBarSegments.Count > 0 Then
                oGrilleBar.GrilleBarSegments = oTempBar.GrilleBarSegments
            End If
        End If

        'Internal Spacer
        If InternalThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength Then
            If Not oSpacerGlass Is Nothing Then
                oTempBar = GetLineGrilleBar(oSpacerGlass, xPoint, yPoint, angle, BarThickness, startTouch, endTouch, InternalThickness)

                ' Both clones must succeed. A failure on either one sets both back to Nothing, so
                ' the retry runs only with two GrilleBar neighbours; otherwise the first spacer
                ' result is used.
                Dim oTempVO1, oTempVO2 As New GrilleBar
                Try
                    oTempVO1 = CType(startTouch, GrilleBar).CloneMe
                    ' Here the layer swap reads from the clone's own internal list, not from the
                    ' original object.
                    oTempVO1.GrilleBarSegments = oTempVO1.GrilleBarSegmentsInternal
                    oTempVO2 = CType(endTouch, GrilleBar).CloneMe
                    oTempVO2.GrilleBarSegments = oTempVO2.GrilleBarSegmentsInternal
                Catch
                    oTempVO1 = Nothing : oTempVO2 = Nothing
                End Try

                If Not IsNothing(oTempVO1) And Not IsNothing(oTempVO2) Then
                    oTempBar = GetLineGrilleBar(oSpacerGlass, xPoint, yPoint, angle, BarThickness, oTempVO1, oTempVO2, InternalThickness)
                End If

                If oTempBar.GrilleBarSegmentsInternal.Count > 0 Then
                    oGrilleBar.GrilleBarSegmentsInternal = oTempBar.GrilleBarSegmentsInternal
                End If
            End If
        End If

        If JoineryType.ExteriorGrilles.DrawGrilleBars Then
            If JoineryType.ExteriorGrilles.BarThickness > 0 Then
                ExteriorThickness = JoineryType.ExteriorGrilles.BarThickness
                If JoineryType.ExteriorGrilles.HasCheckRail Then
                    If Abs(BarThickness - JoineryType.ExteriorGrilles.CheckRailBarThickness) < 0.0001 Then
                        If JoineryType.ExteriorGrilles.CheckRailBarThickness > 0 Then
                            ExteriorThickness = JoineryType.ExteriorGrilles.CheckRailBarThickness
                        End If
                    End If
                End If
            End If
            If JoineryType.ExteriorGrilles.DrawToCutLength And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then
                oTempBar = GetLineGrilleBar(JoineryType.ExteriorGrilles.Glass, xPoint, yPoint, angle, _
                    ExteriorThickness, startTouch, endTouch)

                Dim oTempVO1, oTempVO2 As New GrilleBar
                Try
                    oTempVO1 = CType(startTouch, GrilleBar).CloneMe
                    ' Each clone presents its air-space segments as its main list, so the exterior
                    ' bar meets the neighbours' exterior layer.
                    oTempVO1.GrilleBarSegments = oTempVO1.GrilleBarSegmentsAirSpace
                    oTempVO2 = CType(endTouch, GrilleBar).CloneMe
                    oTempVO2.GrilleBarSegments = oTempVO2.GrilleBarSegmentsAirSpace
                Catch
                    oTempVO1 = Nothing : oTempVO2 = Nothing
                End Try

                If Not IsNothing(oTempVO1) And Not IsNothing(oTempVO2) Then
                    oTempBar = GetLineGrilleBar(JoineryType.ExteriorGrilles.Glass, xPoint, yPoint, angle, _
                        ExteriorThickness, oTempVO1, oTempVO2)
                End If

            Else
                oTempBar = GetLineGrilleBar(oGlass, xPoint, yPoint, angle, ExteriorThickness, startTouch, endTouch)
            End If
            If oTempBar.GrilleBarSegments.Count > 0 Then
                oGrilleBar.GrilleBarSegmentsAirSpace = oTempBar.GrilleBarSegments
            End If
        End If
        ' Lists whose secondary pass was skipped or came back empty keep what the oGlass pass
        ' produced.
        Return oGrilleBar

    End Function

#End Region

#End Region

#Region " GetRadiusGrilleBar "

#Region " Does not contain VectorObjects "
    ''' <summary>
    ''' Builds an arc of the given radius around (CenterX, CenterY), starting at startAngle, in the
    ''' same layers as the straight bars. No check-rail match is made here: the internal pass uses
    ''' InternalGrilles.BarThickness directly, and the exterior pass uses
    ''' ExteriorGrilles.BarThickness directly even when it is zero or negative.
    ''' </summary>
    Public Shared Function GetRadiusGrilleBar(ByVal CenterX As Single, ByVal CenterY As Single, _
        ByVal radius As Single, ByVal startAngle As Single, ByVal BarThickness As Single, _
        ByVal oGlass As Glass, _
        ByVal oSurroundGlass As Glass, ByVal oSpacerGlass As Glass, _
        ByVal JoineryType As BasePatternLibrary.JoineryInfo) As GrilleBar

        Dim oGrilleBar, oTempBar As GrilleBar

        If JoineryType.InternalGrilles.BarThickness > 0 Then
            ' A positive internal thickness selects the inner overload that also receives that
            ' thickness.
            oGrilleBar = GetRadiusGrilleBar(oGlass, CenterX, CenterY, radius, startAngle, BarThickness, _
                JoineryType.InternalGrilles.BarThickness)
        Else
            oGrilleBar = GetRadiusGrilleBar(oGlass, CenterX, CenterY, radius, startAngle, BarThickness)
        End If

        If Not oSurroundGlass Is Nothing Then
            oTempBar = GetRadiusGrilleBar(oSurroundGlass, CenterX, CenterY, radius, startAngle, BarThickness)
            If oTempBar.GrilleBarSegments.Count > 0 Then
                oGrilleBar.GrilleBarSegments = oTempBar.GrilleBarSegments
            End If
        End If

        'Internal Spacer
        If JoineryType.InternalGrilles.BarThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength Then
            If Not oSpacerGlass Is Nothing Then
                oTempBar = GetRadiusGrilleBar(oSpacerGlass, CenterX, CenterY, radius, startAngle, BarThickness, _
                    JoineryType.InternalGrilles.BarThickness)
                If oTempBar.GrilleBarSegmentsInternal.Count > 0 Then
                    oGrilleBar.GrilleBarSegmentsInternal = oTempBar.GrilleBarSegmentsInternal
                End If
            End If
        End If

        If JoineryType.ExteriorGrilles.DrawGrilleBars Then
            ' The exterior glass is preferred when drawing to cut length; the thickness passed is
            ' the exterior one, not BarThickness.
            If JoineryType.ExteriorGrilles.DrawToCutLength And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then
                oTempBar = GetRadiusGrilleBar(JoineryType.ExteriorGrilles.Glass, CenterX, CenterY, radius, startAngle, JoineryType.ExteriorGrilles.BarThickness)
            Else
                oTempBar = GetRadiusGrilleBar(oGlass, CenterX, CenterY, radius, startAngle, JoineryType.ExteriorGrilles.BarThickness)
            End If
            If oTempBar.GrilleBarSegments.Count > 0 Then
                oGrilleBar.GrilleBarSegmentsAirSpace = oTempBar.GrilleBarSegments
            End If
        End If
        ' The result is the oGlass arc, with any non-empty surround, spacer or exterior lists
        ' swapped in.
        Return oGrilleBar
    End Function
#End Region

#Region " Contains a VectorObject of begin or end Touch "

    ''' <summary>
    ''' Builds an arc with one end on touchObject, where startTouch picks which end. The main bar is
    ''' built once with touchObject as given; only the spacer and exterior-glass passes retry with a
    ''' layer-swapped clone. No touch flags or bar type are set here.
    ''' </summary>
    Public Shared Function GetRadiusGrilleBar(ByVal CenterX As Single, ByVal CenterY As Single, _
           ByVal radius As Single, ByVal startAngle As Single, ByVal BarThickness As Single, _
           ByVal startTouch As Boolean, ByVal touchObject As Object, _
           ByVal oGlass As Glass, _
           ByVal oSurroundGlass As Glass, ByVal oSpacerGlass As Glass, _
           ByVal JoineryType As BasePatternLibrary.JoineryInfo) As GrilleBar

        Dim oGrilleBar, oTempBar As GrilleBar


        If JoineryType.InternalGrilles.BarThickness > 0 Then
            oGrilleBar = GetRadiusGrilleBar(oGlass, CenterX, CenterY, radius, startAngle, BarThickness, _
                startTouch, touchObject, JoineryType.InternalGrilles.BarThickness)
        Else
            oGrilleBar = GetRadiusGrilleBar(oGlass, CenterX, CenterY, radius, startAngle, BarThickness, _
                startTouch, touchObject)
        End If

        If Not oSurroundGlass Is Nothing Then
            oTempBar = GetRadiusGrilleBar(oSurroundGlass, CenterX, CenterY, radius, startAngle, BarThickness, _
                startTouch, touchObject)
            If oTempBar.GrilleBarSegments.Count > 0 Then
                oGrilleBar.GrilleBarSegments = oTempBar.GrilleBarSegments
            End If
        End If

        'Internal Spacer
        If JoineryType.InternalGrilles.BarThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength Then
            If Not oSpacerGlass Is Nothing Then
                oTempBar = GetRadiusGrilleBar(oSpacerGlass, CenterX, CenterY, radius, startAngle, BarThickness, _
                    startTouch, touchObject, JoineryType.InternalGrilles.BarThickness)

                Dim oTempVO As New GrilleBar
                ' A touchObject that is Nothing or not a GrilleBar throws inside the Try and
                ' leaves oTempVO Nothing, so the first spacer result is kept.
                Try
                    oTempVO = CType(touchObject, GrilleBar).CloneMe
                    oTempVO.GrilleBarSegments = oTempVO.GrilleBarSegmentsInternal
                Catch
                    oTempVO = Nothing
                End Try

                If Not IsNothing(oTempVO) Then
                    oTempBar = GetRadiusGrilleBar(oSpacerGlass, CenterX, CenterY, radius, startAngle, BarThickness, _
                        startTouch, oTempVO, JoineryType.InternalGrilles.BarThickness)
                End If
                If oTempBar.GrilleBarSegmentsInternal.Count > 0 Then
                    oGrilleBar.GrilleBarSegmentsInternal = oTempBar.GrilleBarSegmentsInternal
                End If
            End If
        End If

        If JoineryType.ExteriorGrilles.DrawGrilleBars Then
            If JoineryType.ExteriorGrilles.DrawToCutLength And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then
                oTempBar = GetRadiusGrilleBar(JoineryType.ExteriorGrilles.Glass, CenterX, CenterY, radius, _
                    startAngle, JoineryType.ExteriorGrilles.BarThickness, _
                    startTouch, touchObject)

                Dim oTempVO As New GrilleBar
                Try
                    oTempVO = CType(touchObject, GrilleBar).CloneMe
                    ' The clone's air-space segments stand in for its main list, so the exterior
                    ' arc is computed against the neighbour's exterior layer.
                    oTempVO.GrilleBarSegments = oTempVO.GrilleBarSegmentsAirSpace
                Catch
                    oTempVO = Nothing
                End Try

                If Not IsNothing(oTempVO) Then
                    oTempBar = GetRadiusGrilleBar(JoineryType.ExteriorGrilles.Glass, CenterX, CenterY, radius, _
                        startAngle, JoineryType.ExteriorGrilles.BarThickness, _
                        startTouch, oTempVO)
                End If
            Else
                ' Without an exterior glass, touchObject is passed unchanged and oGlass is used
                ' with the exterior thickness.
                oTempBar = GetRadiusGrilleBar(oGlass, CenterX, CenterY, radius, _
                     startAngle, JoineryType.ExteriorGrilles.BarThickness, _
                     startTouch, touchObject)
            End If
            If oTempBar.GrilleBarSegments.Count > 0 Then
                oGrilleBar.GrilleBarSegmentsAirSpace = oTempBar.GrilleBarSegments
            End If
        End If

        Return oGrilleBar

    End Function
#End Region

#Region " Contains VectorObjects - Intersection "
    ''' <summary>
    ''' Builds an arc between two touching objects, with the same layering as the two-touch straight
    ''' bar and with internal and exterior thicknesses taken straight from JoineryType.
    ''' </summary>
    Public Shared Function GetRadiusGrilleBar(ByVal CenterX As Single, ByVal CenterY As Single, _
          ByVal radius As Single, ByVal startAngle As Single, ByVal BarThickness As Single, _
          ByVal startTouch As Object, ByVal endTouch As Object, _
          ByVal oGlass As Glass, ByVal oSurroundGlass As Glass, ByVal oSpacerGlass As Glass, _
          ByVal JoineryType As BasePatternLibrary.JoineryInfo) As GrilleBar

        Dim oGrilleBar, oTempBar As GrilleBar


        If JoineryType.InternalGrilles.BarThickness > 0 Then
            oGrilleBar = GetRadiusGrilleBar(oGlass, CenterX, CenterY, radius, startAngle, _
                BarThickness, startTouch, endTouch, JoineryType.InternalGrilles.BarThickness)
        Else
            oGrilleBar = GetRadiusGrilleBar(oGlass, CenterX, CenterY, radius, startAngle, BarThickness, startTouch, endTouch)

        End If

        If Not oSurroundGlass Is Nothing Then
            oTempBar = GetRadiusGrilleBar(oSurroundGlass, CenterX, CenterY, radius, _
                startAngle, BarThickness, startTouch, endTouch)

            If oTempBar.GrilleBarSegments.Count > 0 Then
                oGrilleBar.GrilleBarSegments = oTempBar.GrilleBarSegments
            End If
        End If

        'Internal Spacer
        If JoineryType.InternalGrilles.BarThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength Then
            If Not oSpacerGlass Is Nothing Then
                oTempBar = GetRadiusGrilleBar(oSpacerGlass, CenterX, CenterY, radius, startAngle, _
                   BarThickness, startTouch, endTouch, JoineryType.InternalGrilles.BarThickness)

                ' Both neighbours must clone as GrilleBar for the spacer retry; otherwise the
                ' first spacer pass, run with the original objects, supplies the internal
                ' segments.
                Dim oTempVO1, oTempVO2 As New GrilleBar
                Try
                    oTempVO1 = CType(startTouch, GrilleBar).CloneMe
                    oTempVO1.GrilleBarSegments = oTempVO1.GrilleBarSegmentsInternal
                    oTempVO2 = CType(endTouch, GrilleBar).CloneMe
                    oTempVO2.GrilleBarSegments = oTempVO2.GrilleBarSegmentsInternal
                Catch
                    oTempVO1 = Nothing : oTempVO2 = Nothing
                End Try

                If Not IsNothing(oTempVO1) And Not IsNothing(oTempVO2) Then
                    oTempBar = GetRadiusGrilleBar(oSpacerGlass, CenterX, CenterY, radius, startAngle, _
                        BarThickness, oTempVO1, oTempVO2, JoineryType.InternalGrilles.BarThickness)
                End If
                If oTempBar.GrilleBarSegmentsInternal.Count > 0 Then
                    oGrilleBar.GrilleBarSegmentsInternal = oTempBar.GrilleBarSegmentsInternal
                End If
            End If
        End If

        If JoineryType.ExteriorGrilles.DrawGrilleBars Then
            If JoineryType.ExteriorGrilles.DrawToCutLength And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then
                oTempBar = GetRadiusGrilleBar(JoineryType.ExteriorGrilles.Glass, CenterX, CenterY, radius, _
                    startAngle, JoineryType.ExteriorGrilles.BarThickness, startTouch, endTouch)


                Dim oTempVO1, oTempVO2 As New GrilleBar
                Try
                    ' Each clone's air-space list becomes its main list before the exterior retry;
                    ' one failed clone cancels the retry for both.
                    oTempVO1 = CType(startTouch, GrilleBar).CloneMe
                    oTempVO1.GrilleBarSegments = oTempVO1.GrilleBarSegmentsAirSpace
                    oTempVO2 = CType(endTouch, GrilleBar).CloneMe
                    oTempVO2.GrilleBarSegments = oTempVO2.GrilleBarSegmentsAirSpace
                Catch
                    oTempVO1 = Nothing : oTempVO2 = Nothing
                End Try

                If Not IsNothing(oTempVO1) And Not IsNothing(oTempVO2) Then
                    oTempBar = GetRadiusGrilleBar(JoineryType.ExteriorGrilles.Glass, CenterX, CenterY, radius, _
                        startAngle, JoineryType.ExteriorGrilles.BarThickness, oTempVO1, oTempVO2)
                End If
            Else
                ' Without an exterior glass, the neighbours are passed unchanged and oGlass is
                ' used with the exterior thickness.
                oTempBar = GetRadiusGrilleBar(oGlass, CenterX, CenterY, radius, startAngle, _
                   JoineryType.ExteriorGrilles.BarThickness, startTouch, endTouch)
            End If

            If oTempBar.GrilleBarSegments.Count > 0 Then
                oGrilleBar.GrilleBarSegmentsAirSpace = oTempBar.GrilleBarSegments
            End If
        End If
        Return oGrilleBar
    End Function
#End Region

#End Region

#Region " GetFullCircleGrilleBar "
    ''' <summary>
    ''' Builds a full circle of the given radius around (CenterX, CenterY). The glass arguments only
    ''' decide which passes run, because the inner calls take no glass: the surround pass recomputes
    ''' the same circle with BarThickness, and the exterior result depends only on centre, radius
    ''' and ExteriorGrilles.BarThickness whichever branch runs. Radius end angles in all four lists
    ''' are then capped.
    ''' </summary>
    Public Shared Function GetFullCircleGrilleBar(ByVal CenterX As Single, ByVal CenterY As Single, _
            ByVal radius As Single, ByVal BarThickness As Single, _
            ByVal oGlass As Glass, _
            ByVal oSurroundGlass As Glass, ByVal oSpacerGlass As Glass, _
            ByVal JoineryType As BasePatternLibrary.JoineryInfo) As GrilleBar

        Dim oGrilleBar, oTempBar As GrilleBar

        If JoineryType.InternalGrilles.BarThickness > 0 Then
            oGrilleBar = GetFullCircleGrilleBar(CenterX, CenterY, radius, BarThickness, _
                JoineryType.InternalGrilles.BarThickness)
        Else
            oGrilleBar = GetFullCircleGrilleBar(CenterX, CenterY, radius, BarThickness)
        End If

        If Not oSurroundGlass Is Nothing Then
            ' This call uses the same arguments as the non-internal main call, and its segments
            ' replace the main list whenever it has any.
            oTempBar = GetFullCircleGrilleBar(CenterX, CenterY, radius, BarThickness)
            If oTempBar.GrilleBarSegments.Count > 0 Then
                oGrilleBar.GrilleBarSegments = oTempBar.GrilleBarSegments
            End If
        End If

        'Internal Spacer
        If JoineryType.InternalGrilles.BarThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength Then
            If Not oSpacerGlass Is Nothing Then
                oTempBar = GetFullCircleGrilleBar(CenterX, CenterY, radius, BarThickness, _
                    JoineryType.InternalGrilles.BarThickness)
                If oTempBar.GrilleBarSegmentsInternal.Count > 0 Then
                    oGrilleBar.GrilleBarSegmentsInternal = oTempBar.GrilleBarSegmentsInternal
                End If
            End If
        End If

        If JoineryType.ExteriorGrilles.DrawGrilleBars Then
            If JoineryType.ExteriorGrilles.DrawToCutLength And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then
                oTempBar = GetFullCircleGrilleBar(CenterX, CenterY, radius, JoineryType.ExteriorGrilles.BarThickness)
            Else
                oTempBar = GetFullCircleGrilleBar(CenterX, CenterY, radius, JoineryType.ExteriorGrilles.BarThickness)
            End If
            If oTempBar.GrilleBarSegments.Count > 0 Then
                oGrilleBar.GrilleBarSegmentsAirSpace = oTempBar.GrilleBarSegments
            End If
        End If

        'this is the last point we can check for .. for GP1010.683
        If Not oGrilleBar.GrilleBarSegments Is Nothing Then
            ' Indexes 0 to 3 walk the four segment lists in turn, and a list that is Nothing is
            ' skipped. The whole cap is skipped when the main list is Nothing, even if the other
            ' lists are set.
            For x As Integer = 0 To 3
                Dim oSegList As SegmentList = Nothing
                Select Case x
                    Case 0 : oSegList = oGrilleBar.GrilleBarSegments
                    Case 1 : oSegList = oGrilleBar.GrilleBarSegmentsAirSpace
                    Case 2 : oSegList = oGrilleBar.GrilleBarSegmentsForBOM
                    Case 3 : oSegList = oGrilleBar.GrilleBarSegmentsInternal
                End Select

                If Not oSegList Is Nothing Then
                    For Each oSegment As ISegment In oSegList
                        ' The cast assumes that a segment reporting SegmentTypes.Radius is a
                        ' RadiusSegment; CType throws otherwise.
                        If oSegment.SegmentType = SegmentTypes.Radius Then
                            Dim oRS As RadiusSegment = CType(oSegment, RadiusSegment)
                            ' End angles at or above 6.28144 are capped to that value, and smaller
                            ' ones are untouched; for example, 6.2832 becomes 6.28144 while 3.14
                            ' stays. The segments are changed in place inside the lists held by
                            ' the returned bar.
                            If oRS.EndAngle >= 6.28144F Then
                                oRS.EndAngle = 6.28144F
                            End If
                        End If
                    Next
                End If
            Next
        End If

        ' The returned bar carries the capped segments in every list that was present.
        Return oGrilleBar
    End Function
#End Region


End Class
