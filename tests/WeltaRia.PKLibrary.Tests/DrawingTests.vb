Imports WeltaRia.PKLibrary
Imports Xunit

''' <summary>The advanced drawing's shape closing (the shared functions' CloseShape) on a drawn outline.</summary>
Public Class DrawingTests

    <Fact>
    Public Sub ClosingAShapeTrimsEachLineToWhereItMeetsTheNext()
        ' A 10 by 10 square drawn with lines that overshoot each corner by 1.
        Dim shape As AAdvacnedDrawingParametric = New GeneralShapeParametric
        shape.Components.Add(New LineComponent(New PointD(-1, 0), New PointD(11, 0)))
        shape.Components.Add(New LineComponent(New PointD(10, -1), New PointD(10, 11)))
        shape.Components.Add(New LineComponent(New PointD(11, 10), New PointD(-1, 10)))
        shape.Components.Add(New LineComponent(New PointD(0, 11), New PointD(0, -1)))

        CSSharedFunctions.CloseShape(shape)

        Dim corners = shape.Components.Select(Function(c) (c.StartPoint.X, c.StartPoint.Y, c.EndPoint.X, c.EndPoint.Y)).ToList()
        Assert.Equal((0.0, 0.0, 10.0, 0.0), corners(0))
        Assert.Equal((10.0, 0.0, 10.0, 10.0), corners(1))
        Assert.Equal((10.0, 10.0, 0.0, 10.0), corners(2))
        Assert.Equal((0.0, 10.0, 0.0, 0.0), corners(3))
    End Sub

End Class
