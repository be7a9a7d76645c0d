Imports TormeVex
Imports WeltaRia
Imports WeltaRia.PKLibrary
Imports Xunit

''' <summary>A bill of materials line the shared functions make from a frame's component segment (GeoBOM).</summary>
Public Class BillOfMaterialsTests

    Private Shared Function Side(ByVal orientation As Orientation, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single) As CompSegment
        Dim segment As New CompSegment
        segment.Orientation = orientation
        ' As a line component makes its segment: the line both as the segment and as its line.
        segment.LineSeg = New LineSegment(x1, y1, x2, y2)
        segment.Seg = segment.LineSeg
        Return segment
    End Function

    <Fact>
    Public Sub AFramesHeadBecomesAPartWithItsCutLengthAnglesAndConnections()
        ' A 36 by 48 rectangular frame, its sides in turn: sill, left jamb, head, right jamb.
        Dim sides() As CompSegment = {Side(Orientation.Sill, 36, 0, 0, 0), Side(Orientation.LeftSide, 0, 0, 0, 48),
                                      Side(Orientation.Head, 0, 48, 36, 48), Side(Orientation.RightSide, 36, 48, 36, 0)}
        Dim settings As New CompSettings
        Dim assembly As New MultilevelBom
        Dim instructions As New MultilevelBomInstructionList

        Assert.True(CSSharedFunctions.CreatePartGeoBOM_CreatePart("Frame Head", "HD-100", "Frame", "Head", 0.25, settings, Nothing, assembly, sides, sides(2), instructions))

        Dim part As MultilevelBomPart = assembly.Parts(0)
        Assert.Equal("Frame Head", part.Description)
        Assert.Equal("HD-100", part.Instructions("Profile").Value)
        Assert.Equal("Head", part.Instructions("Part Orientation").Value)
        Assert.Equal("Rectangular", part.Instructions("Connection 1").Value)
        Assert.Equal("Rectangular", part.Instructions("Connection 2").Value)
        ' The head runs the frame's width, with the length the caller adds; its mitred ends cut at 45 degrees.
        Assert.Equal(36.25, CDbl(part.Instructions("Cut Length").Value), 3)
        Assert.Equal("45", part.Instructions("Cut Angle 1").Value)
        Assert.Equal("45", part.Instructions("Cut Angle 2").Value)
    End Sub

End Class
