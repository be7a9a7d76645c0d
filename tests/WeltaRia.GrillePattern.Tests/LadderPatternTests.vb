' Checks that laying out ladder pattern 1305 makes every Ladder Count answer visible again, even
' one hidden beforehand.
Option Strict Off

Imports WeltaRia
Imports Xunit

Public Class LadderPatternTests

    <Fact>
    Public Sub WithADivisionTheLadderCountOffersAllItsAnswersAgain()
        ' Answers all five numbered Vertical Changed and Horizontal Changed questions False, ahead
        ' of the rest.
        Dim changed = Enumerable.Range(1, 5).SelectMany(Function(i) {"Vertical Changed " & i & "=False", "Horizontal Changed " & i & "=False"})
        Dim pattern = RectanglePatternTests.LoadPattern("1305", 24, 36, changed.Concat({"Ladder Count=1|2|Single", "Lower Number Wide=0|1|2", "Lower Number High=0|1|2", "Ladder Count Left=0|1", "Ladder Count Right=0|1", "Ladder Count Head=0|1", "Ladder Count Sill=0|1", "Corner DLO=0", "First Bar Spacing=0", "Second Bar Spacing=0", "Checkrail Spacing=0", "Full Vertical Bar=No", "Full Horizontal Bar=No", "Horizontal Bars=None", "Vertical Bars=None"}).ToArray())
        Dim pane = pattern.glass(0)
        Dim count = pane.Questions("Ladder Count")
        ' Hiding Single before Initialize is what lets the last assertion show that Initialize
        ' turns it back on.
        count.Answers("Single").Visible = False

        ' The ladder pattern's filtering finds the question as "ladder Count" and offers all its answers again as "Ladder Count".
        pattern.Initialize()

        Assert.True(count.Answers("Single").Visible)
    End Sub

End Class
