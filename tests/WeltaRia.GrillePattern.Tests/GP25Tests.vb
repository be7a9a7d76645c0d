Option Strict Off

Imports System.Drawing
Imports WeltaRia
Imports Xunit

Public Class GP25Tests

    ''' <summary>
    ''' Diamond pattern 25 over a one-pane window of a window set, loaded through the class factory, its pane's counts
    ''' and division answered as the wizard answers them, and laid out.
    ''' </summary>
    Private Shared Function LaidOutGP25(width As Single, height As Single, numberWide As String, numberHigh As String, division As String) As AGrillePattern
        Dim pattern = RectanglePatternTests.LoadPattern("25", width, height)
        Dim pane = pattern.glass(0)
        For Each answer In {"Number Wide=" & numberWide, "Number High=" & numberHigh, "Grille Division Type=" & division}
            Dim question = pane.Questions(answer.Split("="c)(0))
            Dim original = question.Clone()
            question.SetCurrentAnswerAndAnsweredBy(question.Answers(answer.Split("="c)(1)))
            pattern.QuestionChangeLogic(question, original)
        Next
        pattern.ApplyLayout()
        Return pattern
    End Function

    ''' <summary>Each bar as its two ends, the lower-left first, to 1/1000.</summary>
    Private Shared Function BarEnds(pattern As AGrillePattern) As IEnumerable(Of String)
        Return pattern.GrilleBars.Cast(Of GrilleBar).Select(Function(bar) String.Join(" ", {Math.Round(bar.DrawStartX, 3) & "," & Math.Round(bar.DrawStartY, 3),
                                                                                               Math.Round(bar.DrawEndX, 3) & "," & Math.Round(bar.DrawEndY, 3)}.OrderBy(Function(p) p))).OrderBy(Function(s) s)
    End Function

    <Fact>
    Public Sub LaysItsDiamondsOutBetweenTheDivisionsOfEachPaneSize()
        ' 2 wide by 1 high over 20 x 30: the diamonds' corners at the head and sill 0, 10 and 20 across.
        Dim pattern = LaidOutGP25(20, 30, "2", "1", "Custom")
        Assert.Equal("WeltaRia.GrillePattern.GP25", pattern.GetType().FullName)
        Assert.Equal({"0,0 10,30", "0,30 10,0", "10,0 20,30", "10,30 20,0"}, BarEnds(pattern))
        ' A diamond pattern of w by h counts 2wh + w + h lites.
        Assert.Equal(7.0F, pattern.glass(0).Questions("Number of Lites").CurrentFloatValue)

        ' 3 wide by 2 high over 36 x 48: equal daylights between bars of 3/4 (11.5 each), the side corners half way up.
        pattern = LaidOutGP25(36, 48, "3", "2", "Custom")
        Assert.Equal({"0,0 24.125,48", "0,24 11.875,0", "0,24 11.875,48", "0,48 24.125,0", "11.875,0 36,48", "11.875,48 36,0", "24.125,0 36,24", "24.125,48 36,24"}, BarEnds(pattern))
        Assert.Equal(17.0F, pattern.glass(0).Questions("Number of Lites").CurrentFloatValue)
        For Each bar As GrilleBar In pattern.GrilleBars
            Assert.NotEmpty(bar.GrilleBarSegments)
            Assert.Equal((bar.Positions.Count - 2) * 3, bar.TriangleIndices.Count)
        Next
    End Sub

    <Fact>
    Public Sub RefusesTheDivisionsItDoesNotOfferAOnePaneWindow()
        ' None is never offered for a single pane, nor Custom Specify by GP25's joinery, nor Typical without
        ' the brand's standard numbers: each falls back to the first offered division, and the pane keeps its bars.
        For Each refused In {"None", "Custom Specify", "Typical"}
            Dim pattern = LaidOutGP25(36, 48, "3", "2", refused)
            Dim division = pattern.glass(0).Questions("Grille Division Type")
            Assert.Equal("Custom", division.CurrentAnswer.BackendName)
            Assert.Equal("Custom", division.CurrentStringValue)
            Assert.Equal(8, pattern.GrilleBars.Count)
        Next
    End Sub

    <Fact>
    Public Sub AScallopFromTheCornerAlongTheSillClosesItsOutline()
        ' A scallop of radius 12 from the corner 16 along the sill: its ends touch the side and the sill, so two of
        ' its pieces share the sill's index and the sort reads their end points (the written Point it got there was
        ' no PointF to the late-bound sort, which threw).
        Dim pattern As Object = RectanglePatternTests.LoadPattern("25", 36, 60)
        Dim bar As GrilleBar = pattern.GetScallopGrilleBar(0.0F, 0.0F, 16.0F, 0.0F, 12.0F, 0.75F, pattern.glass(0), Nothing, Nothing, Nothing)

        Dim pieces = bar.GrilleBarSegments.Cast(Of ISegment)().ToList()
        Assert.Equal({11.625F, 12.375F}, pieces.OfType(Of RadiusSegment)().Select(Function(arc) arc.Radius))
        For i = 0 To pieces.Count - 1
            Dim [end] = pieces(i).GetEndPoint(), following = pieces((i + 1) Mod pieces.Count).GetStartPoint()
            Assert.True(Math.Abs([end].X - following.X) < 0.001 AndAlso Math.Abs([end].Y - following.Y) < 0.001, $"piece {i} ends at {[end]}, the next starts at {following}")
        Next
    End Sub

    <Fact>
    Public Sub ARadiusBarInAHalfRoundPaneEndsOnItsArc()
        ' A half round pane of radius 20 (its center on the sill at 20,20) and a bar of radius 30 about 20,40 below the
        ' sill, its middle straight up: the bar crosses only the pane's arc, so both its ends lie on that arc (the
        ' arc edge was bound to the line-and-arc DoTheyIntersect and threw InvalidCastException).
        Dim pane As New Glass With {.DOWidth = 40, .DOHeight = 20, .Width = 40, .Height = 20, .GlassShape = WindowTypes.Half_Circle}
        pane.DOSegments.AddLineSegment(40, 20, 0, 20)
        pane.DOSegments.Add(New RadiusSegment(20, 20, 20, CSng(Math.PI), CSng(Math.PI)))
        Dim pattern As Object = RectanglePatternTests.LoadPattern("25", pane)
        Dim bar As GrilleBar = pattern.GetRadiusGrilleBar(20.0F, 40.0F, 30.0F, CSng(1.5 * Math.PI), 0.75F, pattern.glass(0), Nothing, Nothing, Nothing)

        For Each [end] In {New PointF(bar.DrawStartX, bar.DrawStartY), New PointF(bar.DrawEndX, bar.DrawEndY)}
            Assert.Equal(20.0, Math.Sqrt((20 - [end].X) ^ 2 + (20 - [end].Y) ^ 2), 2)
        Next
        Assert.True(Math.Min(bar.DrawStartX, bar.DrawEndX) < 1 AndAlso Math.Max(bar.DrawStartX, bar.DrawEndX) > 39, $"{bar.DrawStartX} to {bar.DrawEndX}")
    End Sub

End Class
