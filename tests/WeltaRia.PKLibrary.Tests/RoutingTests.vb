' Checks the routing and assembly-instruction class of PK library 1029 by creating it through the
' class factory and calling its members by name through reflection. Each test passes in window
' units and multilevel bill entries that it builds itself. A unit comes either from DoubleHung,
' which needs no database and answers the product-tree query from an in-memory table, or from
' BillOfMaterialsClassTests.NewUnit inside a LocalDatabase that the Using block disposes. Results
' are read back from the instructions and parts that the members add to the entries passed in. Run
' creates a new routings object on every call, so no state carries from one call to the next.
Imports System.Collections
Imports System.Data
Imports WeltaRia
Imports Xunit

''' <summary>
''' The routings and assembly instructions (PK library 1029), created by the class factory and
''' run by name, as the bills of materials run them through the library.
''' </summary>
Public Class RoutingTests

    ''' <summary>
    ''' Builds a double-hung unit with no database behind it; only the shape changes between
    ''' callers. The unit sits alone in a Double Hung window set, with empty property bag and
    ''' dimensions.
    ''' </summary>
    Private Shared Function DoubleHung(ByVal shape As WindowTypes) As Window
        Dim unit As New Window
        Dim asUnit As AWindow = unit
        Dim tree As New DataTable
        tree.Columns.Add("NAME")
        tree.Columns.Add("PARENT", GetType(Integer))
        tree.Rows.Add("Double Hung", 0)
        ' The library's property bag holds a one-row table under the exact text of the tree query
        ' for ID 0: a node named Double Hung whose parent is 0.
        asUnit.LibraryObject = New VSALibrary With {.PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
        Dim windowset As New Windowset With {.Name = "Double Hung", .DisplayName = "Double Hung"}
        windowset.Windows.Add(unit)
        ' The set lists the unit and the unit points back to the set, so the link holds both ways.
        asUnit.ParentWindowset = windowset
        asUnit.SeriesName = "Classic Series"
        asUnit.SubUnitName = "Unit"
        asUnit.Shape = shape
        asUnit.PropertyBag = New Hashtable
        asUnit.Dimensions = New DimensionList
        Return unit
    End Function

    <Fact>
    Public Sub AHungUnitsAssembliesGoToTheHungLineButARadiusHeadsTopSashToTheRadiusLine()
        ' The routings object is built once and reused by every call of the lambda below.
        Dim routings As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1029", "BillOfMaterials_Routings_AssemblyInstructions", 0)
        ' GetMethod with no binding flags searches public members only, unlike Run below. The
        ' result is cast to a string line name.
        Dim productionLine = Function(unit As Window, assembly As String) CStr(routings.GetType().GetMethod("GetProductionLine_Units_Wood").Invoke(routings, New Object() {unit, assembly}))

        ' The shape and the assembly name decide the line together. A rectangular unit's top sash
        ' stays on the hung line, and a half-radius unit's top sash moves to the radius line. A
        ' half-radius unit's bottom sash still goes to the hung line.
        Assert.Equal("Double Hung Assembly", productionLine(DoubleHung(WindowTypes.Rectangle), "Top Sash"))
        Assert.Equal("Radius and Direct Set Assembly", productionLine(DoubleHung(WindowTypes.HalfRadius), "Top Sash"))
        Assert.Equal("Double Hung Assembly", productionLine(DoubleHung(WindowTypes.HalfRadius), "Bottom Sash"))
    End Sub

    ''' <summary>One of the routings' own members, run by name as the bills of materials run the routings through the library.</summary>
    Friend Shared Function Run(ByVal member As String, ByVal ParamArray arguments() As Object) As Object
        ' A new routings object on every call, so nothing one test sets on it reaches another.
        Dim routings As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1029", "BillOfMaterials_Routings_AssemblyInstructions", 0)
        ' Both public and non-public instance members are searched, so Friend and Private routing
        ' members can be called. GetMethod returns Nothing for an unknown name and throws when the
        ' name is overloaded. The arguments must match the member's parameters in count and order.
        Return routings.GetType().GetMethod(member, Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(routings, arguments)
    End Function

    <Fact>
    Public Sub AnExteriorDoorsLaborIsWorkedOutWhenItsHingingHasNoVentingEntry()
        Using database As New LocalDatabase()
            ' NewUnit takes question and answer pairs after the series: Unit Type is Complete Unit
            ' and Hinging is X.
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Exterior Swinging Door", "Classic Series", "Unit Type", "Complete Unit", "Hinging", "X")
            ' One panel wide, so sash labor is counted for one panel.
            unit.ParentWindowset.LayoutQuestions.Add(New Question With {.BackendName = "Number of Panels Wide", .Visible = True, .CurrentFloatValue = 1})
            ' The call width and height are given as answers on the dimensions, 3-0 by 6-8.
            unit.Dimensions.Add(New Dimension With {.BackendName = "Call Width", .CurrentAnswer = New Answer With {.BackendName = "3-0", .StringValue = "3-0"}})
            unit.Dimensions.Add(New Dimension With {.BackendName = "Call Height", .CurrentAnswer = New Answer With {.BackendName = "6-8", .StringValue = "6-8"}})

            ' Table 159 holds no venting count for this hinging: the door frame and one panel's sash labor, no venting labor.
            Dim labor As Single = Run("AddLaborAssemblyInstructionsBradedor", unit.ParentCommon, New TormeVex.MultilevelBom("Unit", 1))

            ' The four figures sum to 1.266. Equal with precision 3 rounds both that sum and the
            ' Single result to three decimals before comparing, so float error below that does not
            ' fail.
            Assert.Equal(0.877 + 0.058 + 0.043 + 0.288, labor, 3)
        End Using
    End Sub

    <Fact>
    Public Sub ATripleSlidingWindowsFrameTakesTheSlidersSawProcessCode()
        Using database As New LocalDatabase()
            ' No hinging pair is given this time, only the unit type.
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Triple Sliding Window", "Forgent Series", "Unit Type", "Complete Unit")
            Dim frame As New TormeVex.MultilevelBom("Frame", 1)

            ' The member writes into the frame entry passed in, and the test reads the instruction
            ' back from it.
            Run("AddForgent_Saw_Welding_ColorCodeInstructions", unit, frame)

            Assert.Equal("FORDH", frame.Instructions.Item("Saw ProcessCode").Value)
        End Using
    End Sub

    <Fact>
    Public Sub AWoodUnitInNoMullGroupIsRoutedThroughToItsParentAssembly()
        Using database As New LocalDatabase()
            ' A unit whose window set stands in no window group: it has no sub mull group.
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Double Hung", "Classic Series", "Unit Type", "Complete Unit")
            ' With no window group the unit has no sub mull group to report.
            unit.ParentWindowset.ParentWindowGroup = Nothing
            ' The unit's own bill holds one Unit entry, and this entry is the one that receives
            ' the Work Center.
            unit.MultiLevelBOM.Add(New TormeVex.MultilevelBom("Unit", 1))
            ' The entry the wrapping's bill always adds first.
            Dim parent As New TormeVex.MultilevelBom("Parent Window Assembly Instructions", 1)
            unit.ParentCommon.MultiLevelBOM.Add(parent)

            ' The member takes the common, not the unit, yet it reaches the unit's bill through
            ' it.
            Run("AddReportInstructions_Wood", unit.ParentCommon)

            Assert.Equal("Double Hung Assembly", unit.MultiLevelBOM(0).Instructions.Item("Work Center").Value)
            ' With no mull group, the parent entry's Mull Summary is written as None.
            Assert.Equal("None", parent.Instructions.Item("Mull Summary").Value)
        End Using
    End Sub

    <Fact>
    Public Sub AForgentDirectSetGlassShimWithoutACutLengthIsLeftOffTheCutPartsList()
        Using database As New LocalDatabase()
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Casement", "Forgent Series", "Unit Type", "Complete Unit")
            ' The window set's name is what marks this casement as direct set.
            unit.ParentWindowset.Name = "Forgent New Construction Direct Set"
            Dim sash As New TormeVex.MultilevelBom("Sash", 1)
            ' The shim carries no Cut Length instruction.
            Dim shim As New TormeVex.MultilevelBomPart("Shim", 1) With {.Description = "Glass Shim"}
            sash.Parts.Add(shim)
            unit.MultiLevelBOM.Add(sash)

            ' As the vinyl routing passes each remaining sash part, with or without a cut length.
            Run("Add_1150M_CutPartsList", unit, sash, shim, "Casement")

            ' With no cut length, the shim receives no instruction at all, so it is left off the
            ' cut parts list.
            Assert.Empty(shim.Instructions)
        End Using
    End Sub

    <Fact>
    Public Sub AFrameInAFactoryMulledUnitGetsTheFactoryMullMoveLabel()
        Using database As New LocalDatabase()
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Casement", "Classic Series", "Unit Type", "Complete Unit")
            ' A factory mull with the Standard Mull option is placed on the unit's common, not on
            ' the unit.
            unit.ParentCommon.Mulls.Add(New Mull With {.MullType = MullTypes.FactoryMull, .SelectedMullOption = New MullOption With {.BackendName = "Standard Mull"}})
            Dim frame As New TormeVex.MultilevelBom("Frame", 1)
            unit.MultiLevelBOM.Add(frame)

            Run("Add_1154M_MoveLabelInstruction", unit, frame)

            ' The instruction's name carries the mull kind, and its value repeats it.
            Assert.Equal("Factory Mull", frame.Instructions.Item("Move Label Info-Factory Mull").Value)
        End Using
    End Sub

    <Fact>
    Public Sub AFrameCrateOneSheetLongIsCutWholeFromItsCutoffs()
        Dim unit As Window = DoubleHung(WindowTypes.Rectangle)
        Dim asUnit As AWindow = unit
        ' 89.5" wide: the crate is 89.5 + 6.5 = 96" long, so no full sheet is added.
        asUnit.Width = 89.5F
        asUnit.Height = 60.0F
        ' The wrapping gives a jamb depth of 4 9/16 inches under the Casing-Jambs-Trim group.
        Dim wrapping As New VSAWrapping
        wrapping.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Casing-Jambs-Trim", .Name = "Casing-Jambs-Trim"})
        wrapping.QuestionGroups("Casing-Jambs-Trim").Questions.Add(BillOfMaterialsClassTests.Answered("Jamb Depth", "4 9/16"""))
        asUnit.ParentWrapping = wrapping
        Dim frame As New TormeVex.MultilevelBom("Frame", 1)

        ' The third argument names the parts list that the crate parts are written to.
        Run("AddCrateLumberPartsAndInstructions", unit, frame, "1081W - Crate Parts List")

        ' Single throws unless exactly one frame part has that description, so each cutoff must be
        ' added once. Cut Length is read back as a string.
        Dim cutLength = Function(description As String) (From part As TormeVex.MultilevelBomPart In frame.Parts Where part.Description = description Select CStr(part.Instructions("Cut Length").Value)).Single()
        ' Both cutoffs take the whole 96-inch crate length.
        Assert.Equal("96", cutLength("1/2"" Plywood Top Cutoff"))
        Assert.Equal("96", cutLength("3/4"" Plywood Sides Cutoff"))
    End Sub

    <Fact>
    Public Sub ARadiusDoubleHungsFramePartsAndTheirChildrenGoOnTheFinalAssemblyList()
        ' The frame holds one part directly and a child Jambliner entry that holds its own part.
        ' The member must therefore walk the child entries as well.
        Dim frame As New TormeVex.MultilevelBom("Frame", 1)
        Dim nosing As New TormeVex.MultilevelBomPart("Nosing") With {.Description = "Exterior Nosing"}
        nosing.Instructions.Add(New TormeVex.MultilevelBomInstruction("Part Type", "Exterior Nosing"))
        frame.Parts.Add(nosing)
        Dim jambliner As New TormeVex.MultilevelBom("Jambliner", 1)
        Dim liner As New TormeVex.MultilevelBomPart("Liner") With {.Description = "Jambliner"}
        liner.Instructions.Add(New TormeVex.MultilevelBomInstruction("Part Type", "Jambliner"))
        jambliner.Parts.Add(liner)
        frame.Add(jambliner)

        ' The half-radius shape is what makes the unit a radius double hung.
        Run("Add_1299W_RadiusDoubleHungFinalAssemblyPartsList", DoubleHung(WindowTypes.HalfRadius), frame)

        For Each part As TormeVex.MultilevelBomPart In {nosing, liner}
            ' Each part gets the final assembly list and not the sub assembly list. The Null check
            ' expects the indexer to give Nothing for an instruction the part does not hold.
            Assert.NotNull(part.Instructions("1299W - Radius Double Hung Final Assembly Parts List"))
            Assert.Null(part.Instructions("1298W - Radius Double Hung Sub Assembly Parts List"))
        Next
    End Sub

    <Fact>
    Public Sub AnAluminumExteriorKBarWithoutAProfileStillGoesOnThePDLCutList()
        Dim grille As New TormeVex.MultilevelBom("Grille", 1)
        ' The bar has a Part Type but no profile instruction.
        Dim bar As New TormeVex.MultilevelBomPart("KBar") With {.Description = "K-Bar"}
        bar.Instructions.Add(New TormeVex.MultilevelBomInstruction("Part Type", "K-Bar"))
        grille.Parts.Add(bar)

        ' The last argument is the grille's exterior type, and it becomes the instruction's value.
        Run("Add_1168W_WoodExteriorPDLPartsList", DoubleHung(WindowTypes.Rectangle), grille, bar, "Aluminum Exterior")

        Assert.Equal("Aluminum Exterior", bar.Instructions("1168W - PDL Cut Parts List").Value)
    End Sub

End Class
