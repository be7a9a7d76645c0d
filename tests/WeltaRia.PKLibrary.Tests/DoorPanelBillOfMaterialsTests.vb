' Runs two steps of the frame and sash bill by member name through
' FrameSashBillOfMaterialsTests.Run. Each step works on a unit that
' BillOfMaterialsClassTests.NewUnit builds on a LocalDatabase from question and answer pairs. The
' unit's question groups and sub-units are filled in before Run is called, because the bill reads
' them from the unit during the call. One test seeds an attribute row and asks for two members'
' profiles. The other reads back the instructions that the finish step writes onto a frame bill.
Imports TormeVex
Imports WeltaRia
Imports Xunit

''' <summary>The frame and sash bill of materials' stile and rail profile and frame finish steps (PK library 1026), run as the bills run them.</summary>
Public Class DoorPanelBillOfMaterialsTests

    ''' <summary>A slab sub-unit of that name, added to the unit.</summary>
    Private Shared Function AddSlab(ByVal unit As AWindow, ByVal name As String) As AWindow
        ' The size is fixed at 36 by 80. The slab is linked both ways, with ParentWindow pointing
        ' to the unit and the unit's SubUnits holding the slab, so code walking in either
        ' direction finds it.
        Dim slab As AWindow = New Window
        slab.SubUnitName = name
        slab.SubUnitType = SubUnitTypes.Slab
        slab.Width = 36
        slab.Height = 80
        slab.ParentWindow = unit
        unit.SubUnits.Add(slab)
        Return slab
    End Function

    <Fact>
    Public Sub AThickWoodFullLiteDoorsSillRailAndMultipointLockStileTakeTheirOwnOvoloProfiles()
        ' The left stile of an active inswing slab is its lock stile (attribute 268).
        Using database As New LocalDatabase("INSERT INTO AttributesGroup VALUES (268, 0)",
                                            "INSERT INTO Attributes VALUES (268, 'Inswing', 'L-Slab', 'Left Stile', 'Lock Stile', '2000-01-01')")
            ' After the product and series, NewUnit's arguments come in question and answer pairs.
            ' The Inswing operation here lines up with the seeded attribute row, which names
            ' Inswing and Left Stile.
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Exterior Swinging Door", "Classic Series", "Sash Material", "Wood", "Panel Style", "Full Lite",
                                                                  "Panel Thickness", "2 3/4""", "Panel Sticking", "Ovolo Sticking", "Hinging", "L", "Operation", "Inswing")
            ' The group has to be added first, because the next line looks it up by name.
            unit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Hardware-Accessories", .Name = "Hardware-Accessories"})
            unit.QuestionGroups("Hardware-Accessories").Questions.Add(BillOfMaterialsClassTests.Answered("Door Hardware", "Multi-Point Lock"))
            Dim slab As AWindow = AddSlab(unit, "Slab")
            ' Each call builds a fresh part carrying a 4.5 Overall Stile Width instruction and
            ' passes a bare window named for the member, so the two lookups share only the unit
            ' and the slab.
            Dim profile = Function(member As String) As String
                              Dim part As New MultilevelBomPart(member, 1)
                              part.Instructions.Add(New MultilevelBomInstruction("Overall Stile Width", "4.5"))
                              Return CStr(FrameSashBillOfMaterialsTests.Run(unit.LibraryObject, "GetPartProfile_WoodStilesAndRails_ExteriorSwingingDoors", unit, slab,
                                              New Window With {.SubUnitName = member}, New MultilevelBom("Panel 1", 1), part, 1))
                          End Function

            ' Both answers sit in one array, so a failure shows the two profiles side by side.
            Assert.Equal({"7556", "7558"}, {profile("Left Stile"), profile("Sill Rail")})
        End Using
    End Sub

    <Fact>
    Public Sub AnOperatorKitsFrameTakesItsStopsColourAndSpeciesIntoItsDescriptions()
        Using database As New LocalDatabase()
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Casement", "Classic Series", "Unit Type", "Evo Operator Conversion Kit")
            Dim finishes As New QuestionGroup With {.BackendName = "Species-Finish-Color", .Name = "Species-Finish-Color"}
            finishes.Questions.Add(BillOfMaterialsClassTests.Answered("Stop Species", "Oak"))
            finishes.Questions.Add(BillOfMaterialsClassTests.Answered("Interior Finish", "Painted"))
            finishes.Questions.Add(BillOfMaterialsClassTests.Answered("Interior Color", "White"))
            unit.QuestionGroups.Add(finishes)
            Dim frame As New MultilevelBom("Frame", 1)

            ' As the casement frame adds its species and finish.
            FrameSashBillOfMaterialsTests.Run(unit.LibraryObject, "AddSpeciesFinishAssemblyInstructions_Frames_All", unit, frame)

            ' The kit's custom bevel is its stops' oak, painted white.
            Assert.Equal("Oak", frame.Instructions("Frame Species")?.Value)
            ' The separate Interior Finish "Painted" and Interior Color "White" answers are
            ' expected to come out joined as one value, colour first.
            Assert.Equal("White Painted", frame.Instructions("Interior Color")?.Value)
        End Using
    End Sub
End Class
