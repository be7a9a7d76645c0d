' Builds a gothic eyebrow parametric from named parameters and checks what DrawMeLayers leaves
' behind. That covers the layers it appends to the list passed in, the glass panes it stores on
' the shape with their daylight openings and segment counts, and the marker layer an operation
' appends last. Hung operations store the lower sash's pane first. Redrawing reuses the panes
' already stored. A radius too short for the frame throws an exception whose message starts with
' Log=.
Imports WeltaRia
Imports WeltaRia.Parametrics
Imports Xunit
Imports ZALDETIA.Controls.RenderControl.Primes

Public Class GothicEyebrowTests

    ''' <summary>
    ''' A 40 by 30 eyebrow with 15 high sides and a 25 radius, its glass 1 in from the frame and
    ''' its daylight opening 0.5 in from the glass, set as a PK library sets a parametric.
    ''' </summary>
    Private Shared Function ExampleFrame(ByVal Operation As String) As GothicEyebrow
        Dim eyebrow As New GothicEyebrow
        eyebrow.AddParameter("Frame Width", 40)
        eyebrow.AddParameter("Frame Height", 30)
        eyebrow.AddParameter("Frame Short Side", 15)
        eyebrow.AddParameter("Frame Radius", 25)
        eyebrow.AddParameter("StartX", 0)
        eyebrow.AddParameter("StartY", 0)
        ' Nothing leaves Operation unset, which the tests use for a fixed unit with one arched
        ' pane.
        If Operation IsNot Nothing Then eyebrow.AddParameter("Operation", Operation)
        ' Every glass offset is 1, so glass sits 1 in from the frame on each side. Every daylight
        ' offset below is 0.5 more, putting the opening 1.5 in from the frame.
        For Each name As String In {"Glass Sill Offset", "Glass Side Offset", "Glass Head Offset", "Glass Lower Sill Offset", "Glass Lower Side Offset", "Glass Lower Head Offset"}
            eyebrow.AddParameter(name, 1)
        Next
        For Each name As String In {"Sill", "Side", "Head", "Lower Sill", "Lower Side", "Lower Head"}
            eyebrow.AddParameter("Daylight Opening " & name & " Offset from Glass", 0.5)
        Next
        Return eyebrow
    End Function

    ''' <summary>
    ''' Takes a layer as Object, as ArrayList elements come, and returns the first item of the
    ''' region prime at the given index.
    ''' </summary>
    Private Shared Function FirstLine(ByVal Layer As Object, ByVal PrimeIndex As Integer) As DrawRegion.RegionLine
        Dim region As DrawRegion = CType(Layer, LayerContainer).oPrimes(PrimeIndex)
        Return CType(region.RegionItems(0), DrawRegion.RegionItem).Item
    End Function

    <Fact>
    Public Sub DrawsOneRingPerDetailAndStoresTheArchedDaylightOpening()
        Dim eyebrow = ExampleFrame(Nothing)
        ' These detail offsets add an Additional Detail layer, drawn between the frame and the
        ' glass.
        eyebrow.AddParameter("Additional Detail 1 Sill Offset", 0.5)
        eyebrow.AddParameter("Additional Detail 1 Side Offset", 0.5)
        eyebrow.AddParameter("Additional Detail 1 Head Offset", 0.5)
        Dim layers As New ArrayList

        eyebrow.DrawMeLayers(layers)

        Assert.Equal({"Outside Frame", "Additional Detail", "Glass", "Daylight Opening"}, layers.Cast(Of LayerContainer).Select(Function(l) l.sLayerName))
        ' The frame's left side runs up the 15 high short side.
        Dim frameSide = FirstLine(layers(0), 0)
        Assert.Equal({0.0F, 0.0F, 0.0F, 15.0F}, {frameSide.X1, frameSide.Y1, frameSide.X2, frameSide.Y2})
        Dim pane As Glass = Assert.Single(eyebrow.glass)
        ' 1 glass offset + 0.5 daylight offset gives the 1.5 start, and 40 − 2 × 1.5 gives the 37
        ' width.
        Assert.Equal({1.5F, 1.5F, 37.0F}, {pane.DOStartX, pane.DOStartY, pane.DOWidth})
        Assert.Equal(26.988, pane.DOHeight, 3)
        ' Five segments for the arched outline, both for the glass and for the daylight opening.
        Assert.Equal(5, pane.GlassSegments.Count)
        Assert.Equal(5, pane.DOSegments.Count)
    End Sub

    <Fact>
    Public Sub HungWindowsStoreTheLowerSashFirst()
        Dim eyebrow = ExampleFrame("Single Hung")
        ' A fixed proportion of 12 makes the lower sash's glass 12 high.
        eyebrow.AddParameter("Proportion", 12)
        eyebrow.AddParameter("Proportion Type", "Fixed")

        eyebrow.DrawMeLayers(New ArrayList)

        Assert.Equal(2, eyebrow.glass.Count)
        Dim lower As Glass = eyebrow.glass(0)
        ' Lower glass: 1 in from the frame, 40 − 2 wide and 12 high. Its opening is 0.5 in from
        ' that on each side: starting at 1.5, 37 wide and 11 high.
        Assert.Equal({1.0F, 1.0F, 38.0F, 12.0F}, {lower.StartX, lower.StartY, lower.Width, lower.Height})
        Assert.Equal({1.5F, 1.5F, 37.0F, 11.0F}, {lower.DOStartX, lower.DOStartY, lower.DOWidth, lower.DOHeight})
        ' Four segments, a plain rectangle, against the arched pane's five.
        Assert.Equal(4, lower.GlassSegments.Count)
        ' The arched glass sits on top of the lower sash: 1 + 12 + 1 + 1 up, its opening 0.5 more.
        Assert.Equal(15.5F, eyebrow.glass(1).DOStartY)
    End Sub

    <Fact>
    Public Sub UpOperationDrawsAnArrowCentredInTheLowerSash()
        Dim eyebrow = ExampleFrame("Double Hung")
        eyebrow.AddParameter("Proportion", 12)
        eyebrow.AddParameter("Proportion Type", "Fixed")
        ' Up Operation adds an Arrow layer, appended after all the others.
        eyebrow.AddParameter("Up Operation", "Up")
        Dim layers As New ArrayList

        eyebrow.DrawMeLayers(layers)

        Dim arrow As LayerContainer = layers(layers.Count - 1)
        Assert.Equal("Arrow", arrow.sLayerName)
        ' The tip is at the middle of the 37 by 11 opening, a third of its height above the
        ' arrow's foot: x 20, y 1.5 + (11 - 11 / 3) / 2 + 11 / 3.
        Dim tip = FirstLine(arrow, 0)
        Assert.Equal(20.0, tip.X1, 3)
        ' 11 / 3 is about 3.667, so the tip's y is 1.5 + (11 − 3.667) / 2 + 3.667 = 1.5 + 3.667 +
        ' 3.667 = 8.833.
        Assert.Equal(8.833, tip.Y1, 3)
    End Sub

    <Fact>
    Public Sub LeftOperationDrawsTheSwingMarkerToTheLeftSide()
        ' Operation L draws a swing marker on its own Operation layer.
        Dim eyebrow = ExampleFrame("L")
        Dim layers As New ArrayList

        eyebrow.DrawMeLayers(layers)

        Dim marker As LayerContainer = layers(layers.Count - 1)
        Assert.Equal("Operation", marker.sLayerName)
        ' The marker's layer is appended once.
        Assert.Single(layers.Cast(Of LayerContainer).Where(Function(l) l.sLayerName = "Operation"))
        Dim firstLine As DrawLine = marker.oPrimes(0)
        ' The first line starts at the opening's right edge (40 − 1.5 = 38.5) at its foot, y 1.5,
        ' and runs to its left edge, x 1.5.
        Assert.Equal({38.5F, 1.5F, 1.5F}, {firstLine.X1, firstLine.Y1, firstLine.X2})
        Assert.Equal(8.094, firstLine.Y2, 3)
    End Sub

    <Fact>
    Public Sub RedrawingReusesTheGlassAlreadyInTheList()
        Dim eyebrow = ExampleFrame(Nothing)
        ' The first draw creates the single pane.
        eyebrow.DrawMeLayers(New ArrayList)
        Dim pane As Glass = eyebrow.glass(0)

        eyebrow.DrawMeLayers(New ArrayList)

        ' The second draw keeps the same Glass instance, and its segment lists hold five each, as
        ' after the first draw.
        Assert.Same(pane, Assert.Single(eyebrow.glass))
        Assert.Equal(5, pane.GlassSegments.Count)
        Assert.Equal(5, pane.DOSegments.Count)
    End Sub

    <Fact>
    Public Sub ARadiusTooShortForTheFrameThrowsWithTheLog()
        Dim eyebrow = ExampleFrame(Nothing)
        ' A radius of 10 is less than half the 40 width.
        eyebrow.AddParameter("Frame Radius", 10)

        Dim failure = Assert.Throws(Of Exception)(Sub() eyebrow.DrawMeLayers(New ArrayList))

        ' Only the start of the message is checked.
        Assert.StartsWith("Log=", failure.Message)
    End Sub

End Class
