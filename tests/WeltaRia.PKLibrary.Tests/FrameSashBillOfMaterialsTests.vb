Imports System.Collections
Imports System.Collections.Generic
Imports System.Reflection
Imports TormeVex
Imports WeltaRia
Imports Xunit

''' <summary>The frame and sash bill of materials (PK library 1026), created by the class factory as the bills run it by ID.</summary>
Public Class FrameSashBillOfMaterialsTests

    ''' <summary>A rectangular frame's sides in turn: sill, left jamb, head, right jamb.</summary>
    Private Shared Function FrameSides(ByVal width As Single, ByVal height As Single) As CompSegment()
        Dim sides As New List(Of CompSegment)
        For Each side In {New With {.O = Orientation.Sill, .X1 = width, .Y1 = 0F, .X2 = 0F, .Y2 = 0F}, New With {.O = Orientation.LeftSide, .X1 = 0F, .Y1 = 0F, .X2 = 0F, .Y2 = height},
                          New With {.O = Orientation.Head, .X1 = 0F, .Y1 = height, .X2 = width, .Y2 = height}, New With {.O = Orientation.RightSide, .X1 = width, .Y1 = height, .X2 = width, .Y2 = 0F}}
            Dim segment As New CompSegment With {.Orientation = side.O, .LineSeg = New LineSegment(side.X1, side.Y1, side.X2, side.Y2)}
            segment.Seg = segment.LineSeg
            sides.Add(segment)
        Next
        Return sides.ToArray()
    End Function

    ''' <summary>Runs one of the bill's own members as its builders call it, its queries answered from the unit's library when one is given.</summary>
    Friend Shared Function Run(ByVal library As VSALibrary, ByVal member As String, ByVal ParamArray arguments() As Object) As Object
        Dim bill As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1026", "BillOfMaterials_Frame_Sash", 0)
        If library IsNot Nothing Then
            bill.LibraryObject = library
            bill.PropertyBag = library.PropertyBag
        End If
        Try
            Return bill.GetType().GetMethod(member, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(bill, arguments)
        Catch ex As TargetInvocationException
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            Return Nothing
        End Try
    End Function

    <Fact>
    Public Sub AMullWithNoConnectionOptionKeepsItsMullPostBomWithoutParts()
        Using database As New LocalDatabase()
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Casement", "Classic Series")
            Dim mull As New Mull With {.MullType = MullTypes.FieldMull, .MullOrientation = MullOrientations.Vertical, .Width = 1.5F, .Height = 48,
                                       .VisualIndicator = "Vertical : 1"}
            Dim mulls As New MullList From {mull}
            Dim frame As New MultilevelBom("Frame", 1)

            ' As the vinyl frame (piece 6) adds its integral mulls.
            Run(unit.LibraryObject, "VinylAllocateIntegralMullFrameParts_Teutonic2", unit, frame, mulls, New WindowList)

            Dim mullPost As MultilevelBom = frame(0)
            Assert.Equal("Mull Post Vertical", mullPost.Name)
            Assert.Empty(mullPost.Parts)
        End Using
    End Sub

    <Fact>
    Public Sub EachCasementStopTakesTheNextPartIdentifier()
        Using database As New LocalDatabase()
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Casement", "Heritage Series")
            unit.Width = 36
            unit.Height = 48
            Dim frame As New MultilevelBom("Frame", 1)
            ' The 4058 stop's stock lengths (table 243): none listed.
            Dim stock As New System.Data.DataTable
            stock.Columns.Add("AttrValue")
            stock.Columns.Add("Attr3")
            unit.LibraryObject.PropertyBag("SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 243 AND Attr1 = '4058' AND Attr2 = '-'") = stock

            ' As the wood casement frame (piece 13) adds its stops.
            Run(unit.LibraryObject, "CreateBOMParts_CasementStops", unit, frame, FrameSides(36, 48))

            Assert.Equal({"1", "2", "3", "4"}, frame.Parts.Cast(Of MultilevelBomPart).Select(Function(p) p.Instructions("Part Identifier").Value))
        End Using
    End Sub

    <Fact>
    Public Sub AGeometricFrameSillCutToItsSegmentsExactLengthTakesItsMinimumAngleDeduction()
        ' A vinyl 36 by 48 frame; its sill part as the vinyl frame bill writes it, cut to the segment's 36".
        Dim unit As New Window
        DirectCast(unit, AWindow).SeriesName = "Latitude Series"
        Dim frame As New MultilevelBom("Frame", 1)
        Dim sill As New MultilevelBomPart("Frame-Sill", 1) With {.Description = "Frame Sill"}
        For Each instruction In {New MultilevelBomInstruction("Cut Length", "36"), New MultilevelBomInstruction("Line Segment Name", "Sill"),
                                 New MultilevelBomInstruction("Cut Angle 1", "45"), New MultilevelBomInstruction("Cut Angle 2", "45")}
            sill.Instructions.Add(instruction)
        Next
        frame.Parts.Add(sill)

        Run(Nothing, "VinylRecalulateGeometricRadiusFrameCutLengths", unit, frame, FrameSides(36, 48))

        ' Each 45 degree end adds 1/8".
        Assert.Equal(36.25, CDbl(sill.Instructions("Cut Length").Value), 4)
    End Sub

    <Fact>
    Public Sub ASlidingPatioDoorsSideJambSettingsCarryTheSideProfilesThicknessForBothJambs()
        Dim unit As New Window
        DirectCast(unit, AWindow).SeriesName = "Classic Series"
        Dim common As New VSACommon
        common.Windows.Add(unit)

        ' As the patio door frame fetches them once for "LeftSide" and builds both side jambs from them.
        Dim settings As CompSettings = Run(Nothing, "GetOffsets_Frame_SlidingPatioDoor", common, "LeftSide", "2678")

        Assert.Equal(1.0625F, settings.LeftSideT)
        Assert.Equal(1.0625F, settings.RightSideT)
    End Sub

    <Fact>
    Public Sub ALiftAndSlideDoorOfOneSlidingPanelPocketedOnBothSidesGetsItsJambs()
        Using database As New LocalDatabase()
            ' One sliding panel ("S"), stacking left to right into a pocket on each side.
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Lift and Slide Door", "Vivante Windows and Doors",
                                             "Hinging", "S", "Stacking Direction", "Stack Left to Right - ISV", "Pocket", "Pocket on Both Sides")
            unit.ParentWindowset.LayoutQuestions.Add(New Question With {.BackendName = "Number of Panels Wide", .Visible = True, .CurrentFloatValue = 1})
            Dim frame As New MultilevelBom("Frame", 1)

            Run(unit.LibraryObject, "CreateBOMParts_VivanteLiftSlideDoor_Frame", unit, frame, FrameSides(72, 96))

            ' Each jamb takes the one-panel number, the right one as the left.
            Dim jambs = frame.Parts.Cast(Of MultilevelBomPart)().Where(Function(p) p.Description.StartsWith("Jamb ")).Select(Function(p) p.Description & " " & p.ID).OrderBy(Function(j) j)
            Assert.Equal({"Jamb Head 7247", "Jamb Left Side 7259", "Jamb Right Side 7259"}, jambs)
        End Using
    End Sub

    <Fact>
    Public Sub AVivanteDirectSetJambOfAnUnlistedDetailTakesNoPartNumberFromTheSideBefore()
        Using database As New LocalDatabase()
            ' A detail package the jamb numbers do not list.
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Direct Set", "Vivante Windows and Doors", "Architectural Detail Package", "Colonial")
            Dim glass As New Window
            unit.SubUnits.Add(glass)
            unit.ParentWrapping = New VSAWrapping
            Dim frame As New MultilevelBom("Frame", 1)

            Run(unit.LibraryObject, "CreateBOMParts_VivanteDirectSet_Frame", unit, frame, FrameSides(72, 96))

            ' No jamb takes the 7024 of the jamb cover made before it.
            Assert.Equal(4, frame.Parts.Cast(Of MultilevelBomPart)().Count(Function(p) p.Description.StartsWith("Jamb ") AndAlso p.ID = ""))
        End Using
    End Sub

    <Fact>
    Public Sub ATeutonicUnitsFrameTakesTheUnitJoinedToItByAnIntegralMull()
        Dim common As New VSACommon
        Dim a As New Window, b As New Window
        For Each unit As AWindow In {a, b}
            unit.ParentCommon = common
            common.Windows.Add(unit)
        Next
        Dim mull As New Mull With {.MullType = MullTypes.INTEGRAL_MULL, .SelectedMullOption = New MullOption With {.BackendName = "Integral Mull"}}
        mull.LeftWindows.Add(a)
        mull.RightWindows.Add(b)
        a.RightMulls.Add(mull)
        b.LeftMulls.Add(mull)
        common.Mulls.Add(mull)

        ' As VinylWindowGeoBom_Teutonic builds the frame's unit list.
        Dim frame = DirectCast(Run(Nothing, "BuildIntergralMullWindowList_Teutonic", a, common, New WindowList), WindowList).ToArray()

        Assert.Contains(a, frame)
        Assert.Contains(b, frame)
    End Sub

    <Fact>
    Public Sub SpecialOrderPaintComesOncePerDistinctCoatingColourAndPrimedBoardsTakeNoStain()
        Dim common As New VSACommon
        Dim unit As New Window
        common.Windows.Add(unit)
        Dim finishes As New QuestionGroup With {.BackendName = "Species-Finish-Color"}
        finishes.Questions.Add(BillOfMaterialsClassTests.Answered("Exterior Coating", "Yes"))
        finishes.Questions.Add(BillOfMaterialsClassTests.Answered("Exterior Coating Sash Color", "Dark Red"))
        finishes.Questions.Add(BillOfMaterialsClassTests.Answered("Exterior Coating Frame Color", "Red"))
        finishes.Questions.Add(BillOfMaterialsClassTests.Answered("Extension Jamb & Head and/or Seat Board Finish", "Primed"))
        unit.QuestionGroups.Add(finishes)
        ' Stock bow/bay accessories: a stained head or seat board would take a stain part.
        common.MultiLevelBOM.Add(New MultilevelBom("Bow/Bay Accessories", 1))

        Run(Nothing, "AddSpecialOrderFinishParts", common)

        Dim section As MultilevelBom = common.MultiLevelBOM.Item("Special Order Paint/Stain")
        ' "Red" sits inside "Dark Red" but is a colour of its own; the primed boards need no stain.
        Assert.Equal({"Paint", "Paint"}, section.Parts.Cast(Of MultilevelBomPart).Select(Function(part) part.ID))
        Assert.Equal({"Dark Red", "Red"}, section.Parts.Cast(Of MultilevelBomPart).Select(Function(part) part.Instructions(0).Value.ToString()))
    End Sub

    <Fact>
    Public Sub AThreeWideUnitsRightPanelTakesTheRightGlassAndItsCentrePanelTheCentreGlass()
        Dim windowset As New Windowset With {.Name = "Sliding Patio Door"}
        windowset.LayoutQuestions.Add(New Question With {.BackendName = "Number of Panels Wide", .CurrentFloatValue = 3})
        Dim unit As New Window
        DirectCast(unit, AWindow).ParentWindowset = windowset
        windowset.Windows.Add(unit)

        Dim matches = Function(panel As String, glass As String) CBool(Run(Nothing, "IsCorrectGlassforSash", unit, panel, glass))

        Assert.True(matches("Panel 3", "Right Glass"))
        Assert.False(matches("Panel 3", "Center Glass"))
        Assert.True(matches("Panel 2", "Center Glass"))
    End Sub

End Class
