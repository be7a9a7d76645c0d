' What the grille filters call and no part holds, written from their callers.

''' <summary>Joins a pattern's grille bars for the CNC: the outline the bars make together.</summary>
Public Class GrilleBarRemoval

    Private ReadOnly m_oConfig As ParadigmPlusAppConfig

    Public Sub New(ByVal Config As ParadigmPlusAppConfig)
        m_oConfig = Config
    End Sub

    ''' <summary>
    ''' The bars' outline segments for the named layer, as the CNC cuts crossing bars: a line is split
    ''' where another bar's outline crosses it, and the pieces that lie inside another bar are removed;
    ''' an arc is kept whole unless its middle lies inside another bar.
    ''' </summary>
    Public Function CombineGrilleBars(ByVal Bars As GrilleBarList, ByVal LayerName As String) As SegmentList
        Dim oOutlines As New Dictionary(Of GrilleBar, List(Of PointF))
        For Each oBar As GrilleBar In Bars
            oOutlines(oBar) = Outline(oBar)
        Next
        Dim oSegments As New SegmentList
        For Each oBar As GrilleBar In Bars
            For Each oSeg As ISegment In oBar.GrilleBarSegments
                Dim oLine As LineSegment = TryCast(oSeg, LineSegment)
                If oLine Is Nothing Then
                    Dim oArc As RadiusSegment = CType(oSeg, RadiusSegment)
                    Dim dMiddle As Double = oArc.StartAngle + oArc.EndAngle / 2
                    If Not InsideAnother(oOutlines, oBar, New PointF(CSng(oArc.CenterX + oArc.Radius * Math.Cos(dMiddle)), CSng(oArc.CenterY + oArc.Radius * Math.Sin(dMiddle)))) Then oSegments.Add(oSeg)
                    Continue For
                End If
                Dim dx As Double = oLine.EndX - oLine.StartX, dy As Double = oLine.EndY - oLine.StartY
                Dim oCuts As New List(Of Double) From {0.0, 1.0}
                For Each oOther As KeyValuePair(Of GrilleBar, List(Of PointF)) In oOutlines
                    If oOther.Key Is oBar Then Continue For
                    For i As Integer = 0 To oOther.Value.Count - 1
                        Dim a As PointF = oOther.Value(i), b As PointF = oOther.Value((i + 1) Mod oOther.Value.Count)
                        Dim ex As Double = b.X - a.X, ey As Double = b.Y - a.Y
                        Dim dDenominator As Double = dx * ey - dy * ex
                        If Math.Abs(dDenominator) < 0.000001 Then Continue For
                        Dim t As Double = ((a.X - oLine.StartX) * ey - (a.Y - oLine.StartY) * ex) / dDenominator
                        Dim u As Double = ((a.X - oLine.StartX) * dy - (a.Y - oLine.StartY) * dx) / dDenominator
                        If t > 0 AndAlso t < 1 AndAlso u >= 0 AndAlso u <= 1 Then oCuts.Add(t)
                    Next
                Next
                oCuts.Sort()
                For i As Integer = 0 To oCuts.Count - 2
                    If oCuts(i + 1) - oCuts(i) < 0.000001 Then Continue For
                    Dim dMiddle As Double = (oCuts(i) + oCuts(i + 1)) / 2
                    If InsideAnother(oOutlines, oBar, New PointF(CSng(oLine.StartX + dx * dMiddle), CSng(oLine.StartY + dy * dMiddle))) Then Continue For
                    If oCuts.Count = 2 Then
                        oSegments.Add(oLine)
                    Else
                        oSegments.Add(New LineSegment(CSng(oLine.StartX + dx * oCuts(i)), CSng(oLine.StartY + dy * oCuts(i)), CSng(oLine.StartX + dx * oCuts(i + 1)), CSng(oLine.StartY + dy * oCuts(i + 1))))
                    End If
                Next
            Next
        Next
        Return oSegments
    End Function

    ''' <summary>A bar's outline as a closed polygon: each line's start, each arc in 16 steps.</summary>
    Private Shared Function Outline(ByVal oBar As GrilleBar) As List(Of PointF)
        Dim oPoints As New List(Of PointF)
        For Each oSeg As ISegment In oBar.GrilleBarSegments
            Dim oArc As RadiusSegment = TryCast(oSeg, RadiusSegment)
            If oArc Is Nothing Then
                oPoints.Add(New PointF(oSeg.GetStartPoint().X, oSeg.GetStartPoint().Y))
            Else
                For iStep As Integer = 0 To 15
                    Dim dAngle As Double = oArc.StartAngle + oArc.EndAngle * iStep / 16
                    oPoints.Add(New PointF(CSng(oArc.CenterX + oArc.Radius * Math.Cos(dAngle)), CSng(oArc.CenterY + oArc.Radius * Math.Sin(dAngle))))
                Next
            End If
        Next
        Return oPoints
    End Function

    ''' <summary>Whether the point lies inside the outline of a bar other than the one named.</summary>
    Private Shared Function InsideAnother(ByVal oOutlines As Dictionary(Of GrilleBar, List(Of PointF)), ByVal oBar As GrilleBar, ByVal oPoint As PointF) As Boolean
        For Each oOther As KeyValuePair(Of GrilleBar, List(Of PointF)) In oOutlines
            If oOther.Key Is oBar OrElse oOther.Value.Count < 3 Then Continue For
            Dim bInside As Boolean = False
            For i As Integer = 0 To oOther.Value.Count - 1
                Dim a As PointF = oOther.Value(i), b As PointF = oOther.Value((i + 1) Mod oOther.Value.Count)
                If (a.Y > oPoint.Y) <> (b.Y > oPoint.Y) AndAlso oPoint.X < a.X + (oPoint.Y - a.Y) * (b.X - a.X) / (b.Y - a.Y) Then bInside = Not bInside
            Next
            If bInside Then Return True
        Next
        Return False
    End Function

End Class

''' <summary>A named group of a grille bill of materials' lines.</summary>
Public Class BOMGroup

    Public ReadOnly Name As String

    Public Sub New(ByVal Name As String)
        Me.Name = Name
    End Sub

End Class

Partial Public Class GeneralShapeParametric

    ''' <summary>Copies of the shape's components moved by (X, Y); the shape itself is unchanged.</summary>
    Public Function GetTranslatedComponents(ByVal X As Double, ByVal Y As Double) As IComponent()
        Using oMove As New System.Drawing.Drawing2D.Matrix
            oMove.Translate(CSng(X), CSng(Y))
            Return Components.Select(Function(c) c.GetTransformedComponent(oMove)).ToArray()
        End Using
    End Function

End Class
