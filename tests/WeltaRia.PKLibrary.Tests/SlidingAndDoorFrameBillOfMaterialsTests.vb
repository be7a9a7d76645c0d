Imports TormeVex
Imports WeltaRia
Imports Xunit

''' <summary>The sliding window sash and door frame parts of the frame and sash bill of materials (PK library 1026), created by the class factory as the bills run it by ID.</summary>
Public Class SlidingAndDoorFrameBillOfMaterialsTests

    <Fact>
    Public Sub ANewConstructionTripleSplitInThirdsCutsTheLeftSashsAtriumHeadCoverToItsThirdLessItsDeduction()
        Using database As New LocalDatabase()
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Forgent New Construction Triple Sliding Window", "Forgent Series")
            unit.Width = 60
            unit.Height = 36
            unit.Dimensions.Add(New Dimension With {.BackendName = "Sash Split", .CurrentAnswer = New Answer With {.BackendName = "1/3 - 1/3 - 1/30.3333333", .DisplayName = "1/3 - 1/3 - 1/3"}})

            ' As the sliding sash bill cuts the left sash's glazing bead cover (1448) on its head.
            Dim length = CSng(FrameSashBillOfMaterialsTests.Run(unit.LibraryObject, "GetCutLengthForgentTripleSlidingAndSlidingWindow", unit, New MultilevelBom("Sash - Left", 1), "1448", "Head", "Glazing Bead Cover"))

            Assert.Equal(20 - 3.331, length, 3)
        End Using
    End Sub

    <Theory>
    <InlineData("Exterior Swinging Door")>
    <InlineData("Complementary Products")>
    Public Sub AnOutswingVistaLuxeDoorsMarginCoverAndItsBulbWeatherstripGoOnTheHingedRightSlabsFrame(ByVal productTreeNode As String)
        Using database As New LocalDatabase("INSERT INTO AttributesGroup VALUES (202, 0)",
                                            "INSERT INTO Attributes VALUES (202, 'Stationary Left', 'Left Slab', 'Outswing', 'S', '2000-01-01')",
                                            "INSERT INTO Attributes VALUES (202, 'Stationary Left', 'Right Slab', 'Outswing', 'R', '2000-01-01')")
            ' A two-wide outswing door, its left slab stationary and its right slab hinged, with a margin cover;
            ' a door under the complementary products node takes that line's own astragal branch.
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Exterior Swinging Door", "VistaLuxe Collection", "Operation", "Outswing", "Hinging", "Stationary Left")
            DirectCast(unit.LibraryObject.PropertyBag("SELECT NAME, PARENT FROM Tree WHERE ID = 0"), System.Data.DataTable).Rows(0)("NAME") = productTreeNode
            unit.ParentWindowset.LayoutQuestions.Add(New Question With {.BackendName = "Number of Panels Wide", .Visible = True, .CurrentFloatValue = 2})
            unit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Hardware-Accessories", .Name = "Hardware-Accessories"})
            unit.QuestionGroups("Hardware-Accessories").Questions.Add(BillOfMaterialsClassTests.Answered("Astragal Margin Cover", "Yes"))
            unit.ParentWrapping = New VSAWrapping
            Dim frames As New MultilevelBom("Unit", 1)
            Dim leftFrame As New MultilevelBom("Panel 1", 1)
            Dim rightFrame As New MultilevelBom("Panel 2", 1)
            frames.Add(leftFrame)
            frames.Add(rightFrame)
            unit.MultiLevelBOM.Add(frames)

            FrameSashBillOfMaterialsTests.Run(unit.LibraryObject, "CreateBOMParts_DoorAstragals", unit, New MultilevelBom("Astragal 1", 1))

            Assert.Equal({"BU675", "B5099"}, rightFrame.Parts.Cast(Of MultilevelBomPart).Select(Function(p) p.ID))
            Assert.Empty(leftFrame.Parts)
        End Using
    End Sub

End Class
