' What the grille filters call and no project holds, written from their callers.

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
            oOutlines(oBar) = GrilleBarCutting.Outline(oBar)
        Next
        Dim oSegments As New SegmentList
        For Each oBar As GrilleBar In Bars
            For Each oSeg As ISegment In oBar.GrilleBarSegments
                Dim oLine As LineSegment = TryCast(oSeg, LineSegment)
                If oLine Is Nothing Then
                    If Not GrilleBarCutting.ArcInsideAnother(oOutlines, oBar, CType(oSeg, RadiusSegment)) Then oSegments.Add(oSeg)
                    Continue For
                End If
                Dim dx As Double = oLine.EndX - oLine.StartX, dy As Double = oLine.EndY - oLine.StartY
                Dim oPieces As List(Of KeyValuePair(Of Double, Double)) = GrilleBarCutting.KeptPieces(oOutlines, oBar, New PointF(CSng(oLine.StartX), CSng(oLine.StartY)), New PointF(CSng(oLine.EndX), CSng(oLine.EndY)))
                For Each oPiece As KeyValuePair(Of Double, Double) In oPieces
                    If oPiece.Key = 0 AndAlso oPiece.Value = 1 Then
                        oSegments.Add(oLine)
                    Else
                        oSegments.Add(New LineSegment(CSng(oLine.StartX + dx * oPiece.Key), CSng(oLine.StartY + dy * oPiece.Key), CSng(oLine.StartX + dx * oPiece.Value), CSng(oLine.StartY + dy * oPiece.Value)))
                    End If
                Next
            Next
        Next
        Return oSegments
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
