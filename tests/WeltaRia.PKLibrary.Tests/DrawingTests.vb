' Builds drawing objects in memory, from loose line and arc components up to shapes, grids, set
' managers and door slabs. Each test runs one operation and checks the resulting geometry or what
' survives a save and load. Reload turns a shape's GetSerialization text into an XML element,
' which AAdvacnedDrawingParametric.GetADPFromSerialization reads back, so the round-trip tests
' pair the two. The glass offset tests instead build a unit, either by hand or through
' BillOfMaterialsClassTests.NewUnit, and let DrawingOverrideFunctions fill or adjust a
' DrawingInformation parameter list.
Imports System.Collections
Imports System.Data
Imports WeltaRia
Imports WeltaRia.PKLibrary
Imports Xunit

''' <summary>The advanced drawing's shape closing (the shared functions' CloseShape) on a drawn outline, and the drawing's glass offsets (PK 1013).</summary>
Public Class DrawingTests

    <Fact>
    Public Sub ClosingAShapeTrimsEachLineToWhereItMeetsTheNext()
        ' A 10 by 10 square drawn with lines that overshoot each corner by 1.
        Dim shape As AAdvacnedDrawingParametric = New GeneralShapeParametric
        ' Each line runs 1 past the corners at both ends, so CloseShape has to cut the lines
        ' rather than extend them. For example, the first line from (-1,0) to (11,0) meets the
        ' fourth line at x = 0 and the second at x = 10, leaving (0,0) to (10,0).
        shape.Components.Add(New LineComponent(New PointD(-1, 0), New PointD(11, 0)))
        shape.Components.Add(New LineComponent(New PointD(10, -1), New PointD(10, 11)))
        shape.Components.Add(New LineComponent(New PointD(11, 10), New PointD(-1, 10)))
        shape.Components.Add(New LineComponent(New PointD(0, 11), New PointD(0, -1)))

        CSSharedFunctions.CloseShape(shape)

        ' Components are read in the order they were added, so each assertion also checks that
        ' CloseShape kept that order while trimming the ends.
        Dim corners = shape.Components.Select(Function(c) (c.StartPoint.X, c.StartPoint.Y, c.EndPoint.X, c.EndPoint.Y)).ToList()
        Assert.Equal((0.0, 0.0, 10.0, 0.0), corners(0))
        Assert.Equal((10.0, 0.0, 10.0, 10.0), corners(1))
        Assert.Equal((10.0, 10.0, 0.0, 10.0), corners(2))
        Assert.Equal((0.0, 10.0, 0.0, 0.0), corners(3))
    End Sub

    <Fact>
    Public Sub ASimplifiedLayerKeepsARegionsArcAsTheArcItSweeps()
        ' A region arc starting at 30 degrees and sweeping 90 clockwise on screen runs from 240 to 330 with y up.
        Dim region As New ZALDETIA.Controls.RenderControl.Primes.DrawRegion
        ' On screen the arc runs from 30 to 30 + 90 = 120 degrees. Flipping y negates both angles
        ' to -30 and -120, that is 330 and 240, so the y-up arc runs from 240 to 330.
        region.AddArc(0, 0, 10, 30, 90)
        Dim layer As New ZALDETIA.Controls.RenderControl.Primes.LayerContainer("Glass")
        layer.AddPrime(region)

        ' The region is the layer's only prime, and DirectCast throws if the first simplified
        ' prime is not a DrawArc, so the test also fails when the region is not turned into an
        ' arc.
        Dim arc = DirectCast(New SharedLibrary.DrawingHelpers().GenerateSimplifiedPrimesLayer(layer).oPrimes(0), ZALDETIA.Controls.RenderControl.Primes.DrawArc)

        Assert.Equal((240.0F, 330.0F), (arc.StartAngle, arc.EndAngle))
    End Sub

    <Fact>
    Public Sub ARectangularPanesOutlineNamesEachSideByTheWayItRuns()
        ' Drawn clockwise with y up: the left side rises, the head runs right, the right side falls and the sill runs left.
        Dim pane As New Glass
        ' Each segment starts where the one before it ends, and the last closes back to (0,0), so
        ' the outline is one closed loop 30 wide and 20 high.
        pane.GlassSegments.Add(New LineSegment(0, 0, 0, 20))
        pane.GlassSegments.Add(New LineSegment(0, 20, 30, 20))
        pane.GlassSegments.Add(New LineSegment(30, 20, 30, 0))
        pane.GlassSegments.Add(New LineSegment(30, 0, 0, 0))

        Dim outline = BillOfMaterials_Glass.GenerateADPFromGlass(pane)

        ' Locations are sorted by name before comparing, so only which four sides appear counts,
        ' not the order GenerateADPFromGlass returns them in. The expected array is already in
        ' that alphabetical order.
        Assert.Equal({ComponentLocations.Head, ComponentLocations.LeftSide, ComponentLocations.RightSide, ComponentLocations.Sill},
                     outline.Components.Select(Function(c) c.ComponentLocation).OrderBy(Function(l) l.ToString()).ToArray())
    End Sub

    <Fact>
    Public Sub AForgentCasementsGlassComesAQuarterCloserToTheNarrowMullPostBesideIt()
        Using database As New LocalDatabase()
            Dim group As New WindowGroup
            Dim windowset As New Windowset With {.Name = "Casement", .DisplayName = "Casement", .ParentWindowGroup = group}
            group.WindowSets.Add(windowset)
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            asUnit.ParentWindowset = windowset
            asUnit.SeriesName = "Forgent Series"
            asUnit.PropertyBag = New Hashtable
            asUnit.Dimensions = New DimensionList
            asUnit.DataAccess = database.Open()
            ' The PropertyBag entry below keys this table by the exact query text, so the
            ' library's tree lookup for ID 0 returns one Casement row with parent 0.
            Dim tree As New DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Casement", 0)
            asUnit.LibraryObject = New VSALibrary With {.DataAccess = asUnit.DataAccess, .PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
            windowset.Windows.Add(unit)
            ' Only the left side gets a mull, with the narrow mull post option, so the two sides
            ' can be compared.
            asUnit.LeftMulls.Add(New Mull With {.MullType = MullTypes.VSAMull, .SelectedMullOption = New MullOption With {.BackendName = "Narrow (Mull Post)", .DisplayName = "Narrow Mull Post"}})
            Dim info As New DrawingInformation With {.Parameters = New ParametricParameterList}
            ' All four offsets start at 1.0, so any change the override makes shows as a
            ' difference from 1.
            For Each name In {"Glass Head Offset", "Glass Left Side Offset", "Glass Right Side Offset", "Glass Sill Offset"}
                info.Parameters.Add(name, 1.0F)
            Next

            Call New DrawingOverrideFunctions().OverrideGlassOffsetParameters(asUnit, info)

            ' One minus a quarter gives 0.75 on the mull side, while the right side, which has no
            ' mull, stays at 1.0.
            Assert.Equal(0.75F, info.Parameters("Glass Left Side Offset").FloatValue)
            Assert.Equal(1.0F, info.Parameters("Glass Right Side Offset").FloatValue)
        End Using
    End Sub

    <Fact>
    Public Sub AnArchedOldWorldClassicDoubleHungTakesTheShapedHeadsUpperGlassOffset()
        Using database As New LocalDatabase()
            Dim unit = BillOfMaterialsClassTests.NewUnit(database, "Double Hung", "Heritage Series", "Model", "Old World Classic")
            DirectCast(unit, AWindow).Shape = WindowTypes.CircleHead
            Dim info As New DrawingInformation With {.Parameters = New ParametricParameterList}

            ' The parameter list starts empty, so GetGlassOffsetParameters has to add the upper
            ' head offset itself rather than adjust an existing one.
            Call New DrawingOverrideFunctions().GetGlassOffsetParameters(unit, info)

            ' The shaped head's 5 13/32", not the square head's 3 9/32".
            Assert.Equal(5.40625F, info.Parameters("Glass Upper Head Offset").FloatValue)
        End Using
    End Sub

    <Fact>
    Public Sub AShapeTakenFromAUnitReadsItsFrameHeadLengthAndAWindowSetsItsTipToTipSize()
        ' GeneralShapeParametric reads the reserved dimensions by the names its updates write back.
        Dim unit As New Window
        ' Only the Frame Head Length dimension is given, and HeadLength is read from it by that
        ' backend name.
        DirectCast(unit, AWindow).Dimensions = New DimensionList From {New Dimension With {.BackendName = "Frame Head Length", .Value = 12}}
        Assert.Equal(12.0, New GeneralShapeParametric(unit).HeadLength)

        Dim windowset As New Windowset
        ' The width comes from the windowset's TipToTip Width, with the TipToTip Measurement Type
        ' answered Rough Opening alongside it.
        windowset.Dimensions = New DimensionList From {New Dimension With {.BackendName = "TipToTip Width", .Value = 40},
            New Dimension With {.BackendName = "TipToTip Measurement Type", .CurrentAnswer = New Answer With {.BackendName = "Rough Opening"}}}
        Assert.Equal(40.0, New GeneralShapeParametric(windowset, True).Width)
    End Sub

    <Fact>
    Public Sub ADoubleHungWithItsTopSashFixedLoadsBackTheTopFixedAnswerItWrites()
        Dim unit As New Window
        DirectCast(unit, AWindow).Dimensions = New DimensionList
        unit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Unit", .Name = "Unit"})
        ' TopFixed is the answer text that SyncFromAssigned must map to
        ' DoubleHungOperations.TopFixed.
        unit.QuestionGroups("Unit").Questions.Add(BillOfMaterialsClassTests.Answered("Operation / Venting", "TopFixed"))
        Dim sashes As New DoubleHungParametric With {.AssignedWindow = unit}

        sashes.SyncFromAssigned()

        Assert.Equal(DoubleHungParametric.DoubleHungOperations.TopFixed, sashes.Operation)
        ' After loading, the parametric reports no sync needed against the questions it was just
        ' read from.
        Assert.False(sashes.IsSyncRequiredForQuestions())
    End Sub

    <Fact>
    Public Sub AGridPlacesTheCellAfterAnEmptiedOneInItsOwnColumnAndStillSaves()
        Dim grid As New GenericADPGridManager With {.Shape = ExtendedShapes.Rectangle, .Width = 30, .Height = 10}
        grid.RowCount = 1
        grid.ColumnCount = 3
        ' Three columns across a width of 30 make each cell 10 wide. The middle cell, at row 0 and
        ' column 1, is set to Nothing, which leaves a gap.
        grid.SetCellADP(0, 1, Nothing, True)

        grid.Recalculate()

        ' Column 2 starts at 2 × 10 = 20, so the emptied cell still takes its 10 of width instead
        ' of the later cell sliding left to 10.
        Assert.Equal(20.0, grid.GetCellADP(0, 2).StartX, 3)
        ' Of the three cells one is empty, and the saved Cells element holds two children. Saving
        ' must not fail on the gap.
        Assert.Equal(2, Reload(grid).ChildNodes.Cast(Of Xml.XmlNode).Single(Function(n) n.Name = "Cells").ChildNodes.Count)
    End Sub

    <Fact>
    Public Sub ASetManagerWithEmptySlotsLaysOutSavesAndLoadsBack()
        ' Count is 2 but only slot 0 is filled, and slot 1 stays empty through layout, save and
        ' load.
        Dim cells As New GenericADPSetManager With {.Shape = ExtendedShapes.Rectangle, .Width = 30, .Height = 10, .Count = 2}
        cells.SetCellADP(0, New GeneralShapeParametric With {.Shape = ExtendedShapes.Rectangle})

        cells.Recalculate()
        Dim loaded = DirectCast(AAdvacnedDrawingParametric.GetADPFromSerialization(Reload(cells), False), GenericADPSetManager)

        Assert.Equal(2, loaded.Count)
        ' The loaded cell recalculates from its parent, and the empty slot comes back as Nothing
        ' rather than as a default shape.
        Assert.Equal(RecalculationMethods.FromParent, loaded.GetCellADP(0).RecalculationMethod)
        Assert.Null(loaded.GetCellADP(1))
    End Sub

    <Fact>
    Public Sub AShapeLoadsBackItsShapeLookupListAndLeavesItsAutoGenerateFlag()
        Dim rail As New GeneralShapeParametric With {.ShapeLookupList = TwoDimensionalShapeMetadataLists.RailList}

        Dim loaded = AAdvacnedDrawingParametric.GetADPFromSerialization(Reload(rail), False)

        ' The auto-generate flag is compared with the original's own value, whatever its default,
        ' so this only checks that it is carried over unchanged.
        Assert.Equal((TwoDimensionalShapeMetadataLists.RailList, rail.AutoGenerateComponenets), (loaded.ShapeLookupList, loaded.AutoGenerateComponenets))
    End Sub

    <Fact>
    Public Sub SettingTheFaceLocationMovesTheShapeToThatHeight()
        Dim shape As New GeneralShapeParametric With {.Shape = ExtendedShapes.Rectangle, .StartY = 5, .Width = 10, .Height = 10}
        shape.Recalculate()

        ' The shape starts at StartY 5 and has already been recalculated. Setting FaceLocation to
        ' 8 should leave StartY at 8, checked to 3 decimal places.
        shape.FaceLocation = 8

        Assert.Equal(8.0, shape.StartY, 3)
    End Sub

    <Fact>
    Public Sub CarvingByTwoShapesTakesBothAwayFromTheShape()
        Dim square As New GeneralShapeParametric With {.Shape = ExtendedShapes.Rectangle, .Width = 10, .Height = 10}
        square.Recalculate()
        ' The square spans 0 to 10 both ways. This strip covers x 8 to 12 and the next covers y 8
        ' to 12, so each one cuts 2 off one side.
        Dim right As New GeneralShapeParametric With {.Shape = ExtendedShapes.Rectangle, .StartX = 8, .Width = 4, .Height = 10}
        right.Recalculate()
        Dim top As New GeneralShapeParametric With {.Shape = ExtendedShapes.Rectangle, .StartY = 8, .Width = 10, .Height = 4}
        top.Recalculate()

        Dim carved = square.GetCarvedObject(right, top)

        ' Removing both strips leaves 10 - 2 = 8 each way, and rounding to 3 places absorbs any
        ' floating point error.
        Assert.Equal((8.0, 8.0), (Math.Round(carved.Width, 3), Math.Round(carved.Height, 3)))
    End Sub

    <Fact>
    Public Sub AStileAndRailDoorKeepsOneSlabPerSlabCountAndAnInterlockBetweenEach()
        Dim door As New StileAndRailDoor With {.SlabCount = 3}

        ' Dropping from 3 slabs to 1 must remove two slabs and both interlocks, keeping one fewer
        ' interlock than slabs.
        door.SlabCount = 1

        Assert.Equal((1, 0), (door.Slabs.Count, door.Interlocks.Count))
    End Sub

    <Fact>
    Public Sub ASlabWithARoundedSideGetsACurvedStileOnThatSide()
        ' A slab 20 high, drawn clockwise, whose left side is a half circle bulging out.
        Dim slab As New StileAndRailSlab With {.AutoGenerateFromShape = True, .Shape = ExtendedShapes.Blank}
        ' A radius of 10 about (0,10) covers the full height of 20 between the sill's end at (0,0)
        ' and the head's start at (0,20).
        slab.Components.Add(New RadiusComponent(10, New PointD(0, 10), Math.PI * 1.5, Math.PI / 2, ComponentLocations.LeftSide))
        slab.Components.Add(New LineComponent(New PointD(0, 20), New PointD(20, 20), ComponentLocations.Head))
        slab.Components.Add(New LineComponent(New PointD(20, 20), New PointD(20, 0), ComponentLocations.RightSide))
        slab.Components.Add(New LineComponent(New PointD(20, 0), New PointD(0, 0), ComponentLocations.Sill))

        slab.Recalculate()

        ' Radii are rounded and sorted in ascending order, so the inner arc, which is smaller by
        ' the left side offset, comes first.
        Dim radii = slab.LeftStile.Components.OfType(Of RadiusComponent)().Select(Function(r) Math.Round(r.Radius, 3)).OrderBy(Function(r) r).ToArray()
        ' The outline's arc and one the stile's depth inside it.
        Assert.Equal({10.0 - slab.AutoGenerateOffsets.LeftSideOffset, 10.0}, radii)
    End Sub

    <Fact>
    Public Sub AGridCopiedFromAnotherHoldsItsOwnCells()
        Dim original As New GridLayoutParametric With {.Width = 100, .Height = 100}
        original.RowCount = 2
        Dim copy As New GridLayoutParametric
        copy.CopyFromExisting(original)

        ' Fixing row 1's proportion on the copy must not touch the original, which has no fixed
        ' rows. The copy's grid items must also point back to the copy, not to the original.
        copy.SetRowProportion(1, 0.25)

        Assert.Equal({1}, copy.GetFixedRowIndicies())
        Assert.Empty(original.GetFixedRowIndicies())
        Assert.Same(copy, copy.GridItems(0, 0).ParentGridLayout)
    End Sub

    <Fact>
    Public Sub MovingAnElementLoadedFromTheCacheLeavesTheCachedElementWhereItWas()
        Dim cached As New ELMParametric With {.LengthReferenceLine = New LineComponent(New PointD(0, 0), New PointD(0, 10))}
        cached.Components.Add(New LineComponent(New PointD(0, 0), New PointD(0, 10)))
        cached.ExtraDetails.Add(New LineComponent(New PointD(0, 0), New PointD(0, 10)))
        ' LoadDXF is given this cache with an entry under the same name it is asked to load.
        Dim cache As New Dictionary(Of String, ELMParametric) From {{"part.dxf", cached}}
        Dim loaded As New ELMParametric
        loaded.LoadDXF("part.dxf", cache)

        ' Translating from (0,0) to (5,0) shifts x by 5. The cached element's lines staying at x =
        ' 0 shows that the loaded element holds its own copies of them.
        loaded.Translate(New PointD(0, 0), New PointD(5, 0))

        Assert.Equal((5.0, 5.0), (loaded.ExtraDetails(0).StartPoint.X, loaded.LengthReferenceLine.StartPoint.X))
        Assert.Equal((0.0, 0.0), (cached.ExtraDetails(0).StartPoint.X, cached.LengthReferenceLine.StartPoint.X))
    End Sub

    <Fact>
    Public Sub AnArcTakenFromADrawnArcEndsAtItsEndAngle()
        ' A quarter circle from 90 to 180 degrees.
        Dim arc As New RadiusComponent(New ZALDETIA.Controls.RenderControl.Primes.DrawArc(0, 0, 10, 90, 180, 0, Drawing.Color.Black))

        ' The drawn arc gives its angles in degrees, while RadiusComponent holds radians, so 90
        ' becomes π/2 and 180 becomes π. Both are rounded to 5 places before comparing.
        Assert.Equal((Math.Round(Math.PI / 2, 5), Math.Round(Math.PI, 5)), (Math.Round(arc.StartAngle, 5), Math.Round(arc.EndAngle, 5)))
    End Sub

    ''' <summary>
    ''' Writes the shape with GetSerialization(False, False) and returns the parsed root element,
    ''' the form that GetADPFromSerialization and the node checks read.
    ''' </summary>
    Private Shared Function Reload(ByVal shape As AAdvacnedDrawingParametric) As Xml.XmlNode
        Dim document As New Xml.XmlDocument
        document.LoadXml(shape.GetSerialization(False, False))
        Return document.DocumentElement
    End Function

    <Fact>
    Public Sub AHalfRoundDrawnFromItsShapeIsKnownAgainAsAHalfRound()
        Dim shape As New GeneralShapeParametric With {.Shape = ExtendedShapes.HalfRound, .Width = 20, .Height = 10, .Radius = 10}
        ' Builds the outline from the settings of 20 wide, 10 high and radius 10. HalfRound must
        ' be among the standard shapes that the derived metadata matches.
        shape.GenerateComponentsFromShape()

        Assert.Contains(ExtendedShapes.HalfRound, TwoDimensionalShapeMetadata.GenerateMetadataInformation(shape).GetMatchedStandardExtendedShapes())
    End Sub

End Class
