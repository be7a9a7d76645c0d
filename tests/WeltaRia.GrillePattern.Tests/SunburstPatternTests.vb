Option Strict Off

Imports System.Drawing
Imports WeltaRia
Imports Xunit

Public Class SunburstPatternTests

    ''' <summary>A half round pane of the given radius (its center on the sill, y up as the model has it), with sunburst pattern n loaded through the class factory.</summary>
    Private Shared Function LoadSunburst(id As String, radius As Single, spokes As Integer) As AGrillePattern
        Dim pane As New Glass With {.DOWidth = radius * 2, .DOHeight = radius, .Width = radius * 2, .Height = radius, .GlassShape = WindowTypes.Half_Circle}
        pane.DOSegments.AddLineSegment(radius * 2, 0, 0, 0)
        pane.DOSegments.Add(New RadiusSegment(radius, radius, 0, CSng(Math.PI), CSng(-Math.PI)))
        Return LoadSunburst(id, pane, spokes)
    End Function

    Private Shared Function LoadSunburst(id As String, pane As Glass, spokes As Integer, Optional otherSpokes As String = "") As AGrillePattern
        Return RectanglePatternTests.LoadPattern(id, pane, "Number of Spokes=" & spokes & otherSpokes, "Number Of Radius Bars=0|1|2", "Lower Rectangle Pattern=No|Yes",
                                                 "Spoke Configuration=Spokes", "Hub Type=None|Open Hub|Closed Hub|Split Hub|Solid Hub", "Standard Hub Type=None", "Radius Bar Type=None",
                                                 "Scallop Configuration=None", "Springline Type=None", "Horizontal Bars=None", "Internal Spacers=No|Yes",
                                                 "Standard Number of Spokes=" & spokes, "Standard Number of Radius Bars=0", "Rectangle Shape Type=None",
                                                 "Additional Rectangle Options=None", "Lower Rectangle Specify Type=None", "Grille Config String= ",
                                                 "Number of Spider Lites=0", "Distance To Scallop=0", "Solid Hub Radius=0")
    End Function

    <Fact>
    Public Sub LaysItsSpokesOutAtEqualAnglesFromTheCenterToTheArc()
        For Each size In {New With {.Radius = 20.0F, .Spokes = 3}, New With {.Radius = 36.0F, .Spokes = 5}}
            Dim pattern = LoadSunburst("1311", size.Radius, size.Spokes)
            pattern.ApplyLayout()

            Assert.Equal("WeltaRia.GrillePattern.GP1311", pattern.GetType().FullName)
            Assert.Equal(size.Spokes, pattern.GrilleBars.Count)
            ' Each spoke runs from the center of the sill to the arc, the spokes dividing the half turn equally.
            Dim angles As New List(Of Double)
            For Each spoke In pattern.GrilleBars
                Dim ends = {New PointF(spoke.DrawStartX, spoke.DrawStartY), New PointF(spoke.DrawEndX, spoke.DrawEndY)}
                Dim outer = ends.OrderBy(Function(p) Math.Abs(p.Y) + Math.Abs(p.X - size.Radius)).Last()
                Assert.Equal(size.Radius, CSng(Math.Sqrt((outer.X - size.Radius) ^ 2 + outer.Y ^ 2)), 2)
                angles.Add(Math.Round(Math.Atan2(outer.Y, outer.X - size.Radius) * 180 / Math.PI, 2))
            Next
            Assert.Equal(Enumerable.Range(1, size.Spokes).Select(Function(i) Math.Round(180.0 * i / (size.Spokes + 1), 2)), angles.OrderBy(Function(a) a))
        Next
    End Sub

    <Fact>
    Public Sub AFrameRadiusPaneReadsItsFrameRadiusDimensionForItsSpokes()
        ' A 40 by 30 pane: 20 high sides under an arc of radius 25 (the window's "Frame Radius" dimension).
        Dim pane As New Glass With {.DOWidth = 40, .DOHeight = 30, .Width = 40, .Height = 30, .GlassShape = WindowTypes.Frame_Radius}
        pane.DOSegments.AddLineSegment(40, 0, 0, 0)
        pane.DOSegments.AddLineSegment(0, 0, 0, 20)
        pane.DOSegments.Add(New RadiusSegment(20, 25, 5, CSng(Math.PI - Math.Atan(0.75)), CSng(2 * Math.Atan(0.75) - Math.PI)))
        pane.DOSegments.AddLineSegment(40, 20, 40, 0)
        Dim pattern = LoadSunburst("1311", pane, 3)
        pattern.window.Dimensions.Add(New Dimension With {.BackendName = "Frame Radius", .Value = 25})
        pattern.ApplyLayout()

        ' Three spokes from the center of the sill: the outer two to the tops of the sides, the middle one up the
        ' inside radius the frame radius gives (it read the dimension as "FRAME RADIUS", which no window holds).
        Assert.Equal({"0 20", "20 24.36", "40 20"}, pattern.GrilleBars.OrderBy(Function(b) b.DrawEndX).Select(Function(b) b.DrawEndX & " " & Math.Round(b.DrawEndY, 2)))
        Assert.All(pattern.GrilleBars, Sub(b) Assert.Equal({20.0F, 0.0F}, {b.DrawStartX, b.DrawStartY}))
    End Sub

    <Fact>
    Public Sub ALowerRectangleDividesItsWidthIntoEqualDaylightsBetweenItsVerticalBars()
        ' A 60 by 30 pane, its lower rectangle pattern three lites wide (two spokes, neither upright).
        Dim pane As New Glass With {.DOWidth = 60, .DOHeight = 30, .Width = 60, .Height = 30, .GlassShape = WindowTypes.Rectangle}
        pane.DOSegments.AddLineSegment(0, 0, 0, 30)
        pane.DOSegments.AddLineSegment(0, 30, 60, 30)
        pane.DOSegments.AddLineSegment(60, 30, 60, 0)
        pane.DOSegments.AddLineSegment(60, 0, 0, 0)
        Dim pattern = RectanglePatternTests.LoadPattern("1315", pane, "Number of Spokes=2", "Number Of Radius Bars=0", "Lower Rectangle Pattern=Yes|No",
                                                        "Spoke Configuration=Spokes", "Hub Type=None", "Standard Hub Type=None", "Radius Bar Type=None",
                                                        "Scallop Configuration=None", "Springline Type=None", "Horizontal Bars=None", "Internal Spacers=No|Yes",
                                                        "Standard Number of Spokes=2", "Standard Number of Radius Bars=0", "Rectangle Shape Type=None",
                                                        "Additional Rectangle Options=None", "Lower Rectangle Specify Type=None", "Grille Config String= ",
                                                        "Number of Spider Lites=0", "Distance To Scallop=0", "Solid Hub Radius=0", "Horizontal Bar Daylight Opening=0",
                                                        "Vertical Bar Daylight Opening=0", "Align Radius Bars with All Verticals=Yes|No")
        pane.Questions("Number Wide").SetCurrentAnswerAndAnsweredBy(pane.Questions("Number Wide").Answers.ItemByName("3"))
        pattern.ApplyLayout()

        ' The sunburst's equal spaces are the base's equal daylights (the joinery's division): two 3/4 bars leave
        ' three daylights of 19 1/2, so the bars' centres stand at 19 7/8 and 40 1/8, from the sill to the head.
        Dim verticals = pattern.GrilleBars.Where(Function(b) b.GrilleBarType = GrilleBarTypes.Vertical AndAlso b.DrawStartY = 0).OrderBy(Function(b) b.DrawStartX)
        Assert.Equal({19.875F, 40.125F}, verticals.Select(Function(b) b.DrawStartX))
        Assert.All(verticals, Sub(b) Assert.Equal(30.0F, b.DrawEndY))
    End Sub

    <Fact>
    Public Sub AHalfRoundOffersOneToEightSpokes()
        Dim pane As New Glass With {.DOWidth = 40, .DOHeight = 20, .Width = 40, .Height = 20, .GlassShape = WindowTypes.Forgent_Half_Round}
        pane.DOSegments.AddLineSegment(40, 0, 0, 0)
        pane.DOSegments.Add(New RadiusSegment(20, 20, 0, CSng(Math.PI), CSng(-Math.PI)))
        Dim pattern = LoadSunburst("1310", pane, 3, "|1|2|4|5|6|7|8|12|16")

        Dim spokes = pattern.glass(0).Questions("Number of Spokes")
        ' Each answer's value is its count, as the data load reads it; then the pattern is laid out again.
        For Each answer As Answer In spokes.Answers
            answer.FloatValue = CSng(answer.BackendName)
        Next
        pattern.ApplyLayout()

        ' GP1310's spoke counts by the pane's shape: a half round takes one to eight.
        Assert.Equal({1, 2, 3, 4, 5, 6, 7, 8}, spokes.Answers.Cast(Of Answer).Where(Function(a) a.Visible).Select(Function(a) CInt(a.FloatValue)).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub ASpecifiedDivisionAlignsEveryRadiusBarWhenNoneIsAlignedAndZeroBarsIsNotOffered()
        ' A semicircle with a lower rectangle under a custom specify division, both radius bars answered not aligned.
        Dim pane As New Glass With {.DOWidth = 40, .DOHeight = 20, .Width = 40, .Height = 20, .GlassShape = WindowTypes.Half_Circle}
        pane.DOSegments.AddLineSegment(40, 0, 0, 0)
        pane.DOSegments.Add(New RadiusSegment(20, 20, 0, CSng(Math.PI), CSng(-Math.PI)))
        Dim pattern As Object = RectanglePatternTests.LoadPattern("1311", pane, "Number of Spokes=3", "Number Of Radius Bars=0|1|2", "Lower Rectangle Pattern=No|Yes",
                                                              "Spoke Configuration=Spokes", "Hub Type=None|Open Hub|Closed Hub|Split Hub|Solid Hub", "Standard Hub Type=None", "Radius Bar Type=None",
                                                              "Scallop Configuration=None", "Springline Type=None", "Horizontal Bars=None", "Internal Spacers=No|Yes",
                                                              "Standard Number of Spokes=3", "Standard Number of Radius Bars=0", "Rectangle Shape Type=None",
                                                              "Additional Rectangle Options=None", "Lower Rectangle Specify Type=None", "Grille Config String= ",
                                                              "Number of Spider Lites=0", "Distance To Scallop=0", "Solid Hub Radius=0",
                                                              "Align Radius 1 with Vertical=No|Yes", "Align Radius 2 with Vertical=No|Yes")
        pane.GlassShape = WindowTypes.SemiCircle
        pane.Questions("Grille Division Type").SetCurrentAnswerAndAnsweredBy(pane.Questions("Grille Division Type").Answers.ItemByName("Custom Specify"))
        For Each name In {"Align Radius 1 with Vertical", "Align Radius 2 with Vertical"}
            pane.Questions(name).SetCurrentAnswerAndAnsweredBy(pane.Questions(name).Answers.ItemByName("No"))
            pane.Questions(name).Visible = True
        Next
        ' (The answer's value as the data load gives it.)
        pane.Questions("Lower Rectangle Pattern").Answers.ItemByName("Yes").StringValue = "Yes"
        pane.Questions("Lower Rectangle Pattern").SetCurrentAnswerAndAnsweredBy(pane.Questions("Lower Rectangle Pattern").Answers.ItemByName("Yes"))
        pane.Questions("Number Of Radius Bars").Answers.ItemByName("0").Visible = False
        Dim aligned() As Boolean = Nothing

        ' (The patterns load by name, so the pattern's own method is reached late bound.)
        pattern.GetSpecifyRadBars(pane, aligned, {10.0F, 30.0F}, Nothing)

        ' Zero bars cannot be chosen, so both answers turn to Yes and are counted again, once: two bars, both aligned.
        Assert.Equal({True, True}, aligned)
        Assert.Equal("Yes", pane.Questions("Align Radius 2 with Vertical").CurrentStringValue)
    End Sub

End Class
