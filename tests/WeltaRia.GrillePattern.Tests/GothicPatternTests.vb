Option Strict Off

Imports WeltaRia
Imports Xunit

Public Class GothicPatternTests

    <Fact>
    Public Sub LaysTheLowerRectanglesThreeLitesWideWithEqualDaylights()
        Dim pattern = RectanglePatternTests.LoadPattern("1313", 36, 48, "Lower Rectangle Pattern=No|Yes", "Rectangle Shape Type=None", "Additional Rectangle Options=None",
                                                        "Lower Rectangle Specify Type=None", "Springline Type=None", "Number of Gothic Lites=0", "Grille Config String= ",
                                                        "Horizontal Bars=None", "Vertical Bars=None", "Horizontal Changed 1=False", "Vertical Changed 1=False")
        pattern.ApplyLayout()

        ' GP1313 starts each pane three wide with its lower rectangle pattern: two upright bars over the rectangle's height
        ' (its drawing named the shape DORectangleProfile, which no pane's shape was, so it laid no bar).
        Assert.Equal("WeltaRia.GrillePattern.GP1313", pattern.GetType().FullName)
        Assert.Equal({11.875F, 24.125F}, pattern.GrilleBars.Select(Function(b) b.DrawStartX).OrderBy(Function(x) x))
        Assert.All(pattern.GrilleBars, Sub(b) Assert.Equal({b.DrawStartX, 0.0F, 48.0F}, {b.DrawEndX, Math.Min(b.DrawStartY, b.DrawEndY), Math.Max(b.DrawStartY, b.DrawEndY)}))
    End Sub

End Class
