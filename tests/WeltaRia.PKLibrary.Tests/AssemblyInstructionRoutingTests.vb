' Each test builds a unit in its own LocalDatabase with BillOfMaterialsClassTests.NewUnit and
' hangs bill nodes on the unit or its common. It then runs one routing step by its method name
' through RoutingTests.Run. Finally it checks the instructions that step left on those nodes, or
' the number it returned. WithReleasingView gives a node the "Releasing View" instruction that the
' shipping label test expects to see copied.
Imports TormeVex
Imports WeltaRia
Imports Xunit

''' <summary>
''' The shipping label, packing list and labor steps of the routings and
''' assembly instructions (PK library 1029), created by the class factory and run by name.
''' </summary>
Public Class AssemblyInstructionRoutingTests

    ''' <summary>
    ''' Makes a quantity-1 node holding one "Releasing View" instruction, so the unit's node and the
    ''' parent's node can be told apart by the view each carries.
    ''' </summary>
    Private Shared Function WithReleasingView(ByVal name As String, ByVal view As String) As MultilevelBom
        Dim assembly As New MultilevelBom(name, 1)
        assembly.Instructions.Add(New MultilevelBomInstruction("Releasing View", view))
        Return assembly
    End Function

    <Fact>
    Public Sub AVinylUnitOnTheParentsVinylLineTakesTheParentsReleasingViewOnItsShippingLabel()
        ' The Using block disposes the database when the test ends, even when an assertion throws
        ' first.
        Using database As New LocalDatabase()
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Casement", "Teutonic Series", "Unit Type", "Complete Unit")
            ' The unit's node holds "Elevation 2" and the parent's node "Elevation 1". The second
            ' assertion passes only if the unit node takes the parent's view instead of keeping
            ' its own.
            Dim unitBom As MultilevelBom = WithReleasingView("Unit", "Elevation 2")
            unit.MultiLevelBOM.Add(unitBom)
            Dim parent As MultilevelBom = WithReleasingView("Parent Window Assembly Instructions", "Elevation 1")
            unit.ParentCommon.MultiLevelBOM.Add(parent)

            ' The step is given the common, not the unit, yet both nodes are expected to carry the
            ' label.
            RoutingTests.Run("Add_1016M_ShippingLabel", unit.ParentCommon)

            Assert.Equal("Elevation 1", parent.Instructions.Item("1016M - Shipping Label").Value)
            Assert.Equal("Elevation 1", unitBom.Instructions.Item("1016M - Shipping Label").Value)
        End Using
    End Sub

    <Fact>
    Public Sub LooseShippedVistaLuxePartsArePackedByTheirTypeAndThresholdsAreNot()
        Using database As New LocalDatabase()
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Casement", "VistaLuxe Collection", "Unit Type", "Complete Unit")
            Dim frame As New MultilevelBom("Frame", 1)
            ' Lambda that builds a part, gives it type, class and ship-loose instructions, adds it
            ' to the frame and returns it. Every part shares the "Aluminum Extrusion" class, so
            ' only type and ship-loose differ between the three cases.
            Dim part = Function(id As String, partType As String, shipLoose As String)
                           Dim loosePart As New MultilevelBomPart(id, 1) With {.Description = id}
                           loosePart.Instructions.Add(New MultilevelBomInstruction("Part Type", partType))
                           loosePart.Instructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                           loosePart.Instructions.Add(New MultilevelBomInstruction("Ship Loose", shipLoose))
                           frame.Parts.Add(loosePart)
                           Return loosePart
                       End Function
            ' The drip cap is a Drip Cap type shipped loose, the only mix of the three expected to
            ' get a packing list line.
            Dim dripCap As MultilevelBomPart = part("Drip Cap", "Drip Cap", "Yes")
            ' A Threshold shipped loose: it differs from the drip cap only by its type.
            Dim threshold As MultilevelBomPart = part("Threshold", "Threshold", "Yes")
            ' A Drip Cap type not shipped loose: it differs from the drip cap only by "No".
            Dim fixedCap As MultilevelBomPart = part("Fixed Drip Cap", "Drip Cap", "No")
            Dim unitBom As New MultilevelBom("Unit", 1)
            unitBom.Add(frame)

            ' This step takes the unit and the "Unit" node holding the frame, which shows the
            ' parts sit two levels down.
            RoutingTests.Run("Add_1171W_VistaLuxePartsPackingList", unit, unitBom)

            Assert.Equal("40 Drip Cap", dripCap.Instructions("1171W - VistaLuxe Parts Packing List").Value)
            ' Asserting Null expects a missing instruction name to give Nothing rather than throw.
            Assert.Null(threshold.Instructions("1171W - VistaLuxe Parts Packing List"))
            Assert.Null(fixedCap.Instructions("1171W - VistaLuxe Parts Packing List"))
        End Using
    End Sub

    <Fact>
    Public Sub ALatitudeKVWPocketReplacementDoubleHungTakesTheKVWAddOnItsUnitAndFrameLabor()
        Using database As New LocalDatabase()
            ' The doubled quote in the model answer is VB's escape, so the answer reads 3 1/4"
            ' Frame.
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Double Hung", "Latitude Series", "Unit Type", "Complete Unit", "Model", "Double Hung-Replacement : 3 1/4"" Frame")
            unit.ProductType = ProductTypes.DoubleHung
            ' Call width 3-0 and call height 5-0 are added as dimensions, each answer carrying the
            ' same text in BackendName and StringValue.
            unit.Dimensions.Add(New Dimension With {.BackendName = "Call Width", .CurrentAnswer = New Answer With {.BackendName = "3-0", .StringValue = "3-0"}})
            unit.Dimensions.Add(New Dimension With {.BackendName = "Call Height", .CurrentAnswer = New Answer With {.BackendName = "5-0", .StringValue = "5-0"}})

            ' Run returns Object, so CSng turns the returned labor into a Single before it is
            ' compared.
            Dim labor As Single = CSng(RoutingTests.Run("AddLaborAssemblyInstructions", unit.ParentCommon, New MultilevelBom("Unit", 1)))

            ' The Single is widened to Double and rounded to 3 places. 1.3F widens to about
            ' 1.29999995, which rounds to 1.300 and equals 0.8 + 0.5.
            Assert.Equal(0.8 + 0.5, labor, 3)
            ' The frame's own minutes take the same add.
            Dim minutes As Single = CSng(RoutingTests.Run("AddLaborSubAssemblyInstructions", unit.ParentCommon, New MultilevelBom("Frame", 1)))
            ' The frame step is expected to add the same 0.5 as the unit step, on a base of 0.266.
            Assert.Equal(0.266 + 0.5, minutes, 3)
        End Using
    End Sub

End Class
