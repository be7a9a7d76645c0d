' Checks the prairie patterns 1302 and 1303, with their bars chosen from the head, sill and sides.
' Most tests use a 36-high pane, lay it out, and read the bars' draw ends or the pane's questions.
' One test uses a round pane, and one uses a pane added by hand.
Option Strict Off

Imports WeltaRia
Imports Xunit

Public Class PrairiePatternTests

    ''' <summary>
    ''' Every prairie pane here is 36 high; only the pattern and the width change.
    ''' </summary>
    Private Shared Function LoadPrairie(horizontalBars As String, verticalBars As String, Optional id As String = "1302", Optional width As Single = 24) As AGrillePattern
        Return RectanglePatternTests.LoadPattern(id, width, 36, PrairieQuestions(horizontalBars, verticalBars))
    End Function

    Private Shared Function PrairieQuestions(horizontalBars As String, verticalBars As String) As String()
        ' The chosen bar answer leads each list, ahead of all six answers offered.
        Return {"Horizontal Bars=" & horizontalBars & "|Top & Bottom|Top Only|Bottom Only|Centered|None",
                                                 "Vertical Bars=" & verticalBars & "|Left & Right|Left Only|Right Only|Centered|None",
                                                 "Horizontal Bar Daylight Opening=4", "Vertical Bar Daylight Opening=4", "Ladder Count=1", "Number of Spokes=0",
                                                 "Support Bars=None", "Full Horizontal Bar=No", "Full Vertical Bar=No", "Frank Lite Size=0", "Octagon Pattern Type=None"}
    End Function

    <Fact>
    Public Sub LaysABarTheDaylightOpeningInFromEachChosenSide()
        Dim pattern = LoadPrairie("Top & Bottom", "Left & Right")
        pattern.ApplyLayout()

        Assert.Equal("WeltaRia.GrillePattern.GP1302", pattern.GetType().FullName)
        ' A bar counts as horizontal when its two ends share a Y within 0.001, and as vertical
        ' when they share an X.
        Dim horizontal = pattern.GrilleBars.Where(Function(b) Math.Abs(b.DrawStartY - b.DrawEndY) < 0.001).Select(Function(b) b.DrawStartY).OrderBy(Function(y) y)
        Dim vertical = pattern.GrilleBars.Where(Function(b) Math.Abs(b.DrawStartX - b.DrawEndX) < 0.001).Select(Function(b) b.DrawStartX).OrderBy(Function(x) x)
        ' With a daylight opening of 4, the bars sit 4 in from each side: 4 and 36 − 4 = 32 up,
        ' and 4 and 24 − 4 = 20 across.
        Assert.Equal({4.0F, 32.0F}, horizontal.ToArray(), New SingleComparer)
        Assert.Equal({4.0F, 20.0F}, vertical.ToArray(), New SingleComparer)

        ' Only the head: one bar 4 below it, across the opening.
        pattern = LoadPrairie("Top Only", "None")
        pattern.ApplyLayout()
        Dim bar = Assert.Single(pattern.GrilleBars)
        ' The single bar lies at 32, 4 below the head at 36, so Y grows toward the head.
        Assert.Equal({0.0F, 32.0F, 24.0F, 32.0F}, {bar.DrawStartX, bar.DrawStartY, bar.DrawEndX, bar.DrawEndY}, New SingleComparer)
    End Sub

    <Fact>
    Public Sub ANarrowEdgeLadderOverAnOpeningWiderThan48TakesOneSupportDivision()
        ' GP1303 on the narrow edge ladder application: 60 wide less its side ladders (4 each) and a bar leaves 51.25, past 48.
        For Each size In {New With {.Width = 60.0F, .Wide = "1"}, New With {.Width = 36.0F, .Wide = "0"}}
            Dim pattern = LoadPrairie("Top & Bottom", "Left & Right", "1303", size.Width)
            pattern.window.Grilleapp.GAI = 1  ' GrilleApplication.ApplicationType.NarrowEdgeLadder
            pattern.ApplyLayout()

            Dim numberWide = pattern.glass(0).Questions("Number Wide")
            Assert.Equal(size.Wide, numberWide.CurrentAnswer.BackendName)
            ' Whatever count is set, the question stays hidden from the user.
            Assert.False(numberWide.Visible)
        Next
    End Sub

    <Fact>
    Public Sub ARoundPaneIsFilteredThroughTheGrillePatternsOwnSurroundRoutines()
        ' WeltaRia.GrillePattern's question filtering imports its DrawSurroundRoutines for its comp segments; bound to the PK library's
        ' (WeltaRia.PKLibrary), a one-arc circle threw NullReferenceException in its GetSettings and the pattern never loaded.
        Dim pane As New Glass With {.DOWidth = 24, .DOHeight = 24, .Width = 24, .Height = 24, .GlassShape = WindowTypes.Circle}
        ' One arc sweeping 2π about 12,12 with radius 12 makes the whole circle.
        pane.DOSegments.AddRadiusSegment(12, 12, 12, 0, CSng(2 * Math.PI))
        Dim pattern = RectanglePatternTests.LoadPattern("1302", pane, PrairieQuestions("Top Only", "None"))
        pattern.ApplyLayout()

        ' The pattern only loads and shows this question when the round pane's filtering
        ' completes.
        Assert.True(pane.Questions("Grille Division Type").Visible)
    End Sub

    Private Class SingleComparer
        Implements IEqualityComparer(Of Single)
        ''' <summary>
        ''' Single values from the layout are compared within 0.001, not exactly.
        ''' </summary>
        Public Overloads Function Equals(a As Single, b As Single) As Boolean Implements IEqualityComparer(Of Single).Equals
            Return Math.Abs(a - b) < 0.001
        End Function
        Public Overloads Function GetHashCode(a As Single) As Integer Implements IEqualityComparer(Of Single).GetHashCode
            ' A constant hash puts every value in one bucket, so Equals with its tolerance alone
            ' decides.
            Return 0
        End Function
    End Class

    <Fact>
    Public Sub LayingOutAgainStartsTheTrueDividedLitesOfEveryPaneAfresh()
        ' Two panes side by side, each still holding a lite of an earlier layout: only the last pane's were dropped.
        Dim pattern = LoadPrairie("Top & Bottom", "Left & Right")
        ' This pane runs from 26 to 50, leaving a gap of 2 after the first pane's 0 to 24.
        Dim second As New Glass With {.DOStartX = 26, .StartX = 26, .DOWidth = 24, .DOHeight = 36, .Width = 24, .Height = 36, .GlassShape = WindowTypes.Rectangle}
        second.DOSegments.AddLineSegment(26, 0, 26, 36)
        second.DOSegments.AddLineSegment(26, 36, 50, 36)
        second.DOSegments.AddLineSegment(50, 36, 50, 0)
        second.DOSegments.AddLineSegment(50, 0, 26, 0)
        pattern.glass.Add(second)
        ' This is run again after adding the pane, so the pattern sets up the new pane along with
        ' the first.
        pattern.Initialize()
        For Each pane As Glass In pattern.glass
            ' A leftover lite in each pane shows whether layout clears every pane, not only the
            ' last.
            pane.TDLGlass.Add(New WeltaRia.TDLGlass)
        Next

        pattern.ApplyLayout()

        Assert.All(pattern.glass.Cast(Of Glass), Sub(pane) Assert.Empty(pane.TDLGlass))
    End Sub

End Class
