' These tests build units, window sets, groups and commons in memory and seed the library's query
' cache with DataTables. They then run single steps of the bill of materials (library 240) or the
' wrapping bill (library 1028). A step is run either by library ID through
' RunPKLibraryClassFunction, or by reflection on a non-public instance method of an object from
' the class factory. NewUnit is the shared fixture, also used by the routing tests; UnitOfType,
' RunBillStep, VinylMullInteriorCover and WorkOrderDescriptionOf wrap it or the reflection call.
' The tests then check the instructions, part values or table rows that the step left behind or
' returned.
Imports System.Collections
Imports TormeVex
Imports WeltaRia
Imports Xunit

''' <summary>
''' The bill of materials (PK library 240) and the wrapping bill (PK library 1028), created by
''' the class factory as the library runs its classes by ID.
''' </summary>
Public Class BillOfMaterialsClassTests

    ''' <summary>
    ''' The question and its answer are both marked Visible. The answer text goes only into the
    ''' answer's BackendName; no StringValue is set.
    ''' </summary>
    Friend Shared Function Answered(ByVal question As String, ByVal answer As String) As Question
        Return New Question With {.BackendName = question, .Visible = True, .CurrentAnswer = New Answer With {.BackendName = answer, .Visible = True}}
    End Function

    ''' <summary>A unit of that product and series with the "Unit" answers given (question, answer, ...), in a window set, group and common of its own.</summary>
    Friend Shared Function NewUnit(ByVal database As LocalDatabase, ByVal product As String, ByVal series As String, ByVal ParamArray answers As String()) As Window
        ' The Window is created once, and most of its members are set through its AWindow view,
        ' asUnit.
        Dim unit As New Window
        Dim asUnit As AWindow = unit
        ' The window set is named after the product in both Name and DisplayName, so a later test
        ' renaming it changes only Name.
        Dim windowset As New Windowset With {.Name = product, .DisplayName = product}
        windowset.Windows.Add(unit)
        ' Each link is made both ways by hand: the collection Add on one side and the parent
        ' reference on the other.
        asUnit.ParentWindowset = windowset
        Dim group As New WindowGroup
        group.WindowSets.Add(windowset)
        windowset.ParentWindowGroup = group
        asUnit.SeriesName = series
        asUnit.SubUnitName = "Unit"
        ' A fresh PropertyBag and DimensionList mean steps find empty collections here instead of
        ' Nothing.
        asUnit.PropertyBag = New Hashtable
        asUnit.Dimensions = New DimensionList
        ' The one data access from database.Open() is shared by the unit and its library object on
        ' the next line.
        asUnit.DataAccess = database.Open()
        ' The library object gets its own empty PropertyBag, separate from the unit's. Cached
        ' query results are seeded into this bag.
        asUnit.LibraryObject = New VSALibrary With {.DataAccess = asUnit.DataAccess, .PropertyBag = New Hashtable}
        ' Its product tree node, as the library caches the shared functions' queries.
        Dim tree As New System.Data.DataTable
        ' The table has two columns: NAME as text and PARENT as Integer, matching the query's
        ' select list.
        tree.Columns.Add("NAME")
        tree.Columns.Add("PARENT", GetType(Integer))
        ' A single node: the product's name with parent 0.
        tree.Rows.Add(product, 0)
        ' The Hashtable is keyed by the literal query text, so only a lookup with exactly this
        ' string for ID 0 finds the row. Tests that rename the product overwrite this same key.
        asUnit.LibraryObject.PropertyBag("SELECT NAME, PARENT FROM Tree WHERE ID = 0") = tree
        unit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Unit", .Name = "Unit"})
        ' Answers are read in pairs, stepping by 2. An odd count throws IndexOutOfRangeException
        ' at answers(i + 1), and no answers leaves the "Unit" group empty. For example, "Unit
        ' Type", "Sash Only" gives one question.
        For i As Integer = 0 To answers.Length - 1 Step 2
            ' The group is found by its name "Unit", which was just added above.
            unit.QuestionGroups("Unit").Questions.Add(Answered(answers(i), answers(i + 1)))
        Next
        ' The common starts with an empty wrapping question group list and shares the unit's
        ' library object, so cache entries seeded through either are the same.
        Dim common As New VSACommon With {.WrappingQuestionGroups = New QuestionGroupList, .LibraryObject = asUnit.LibraryObject}
        common.Windows.Add(unit)
        ' The common lists the unit, and the unit points back to the common, so steps given only
        ' the common can reach its units.
        asUnit.ParentCommon = common
        Return unit
    End Function

    ''' <summary>A Classic Series double hung whose "Unit Type" answer is the one given.</summary>
    Private Shared Function UnitOfType(ByVal database As LocalDatabase, ByVal unitType As String) As Window
        ' Fixes product and series to a Classic Series double hung, so only the "Unit Type" answer
        ' varies between the tests that use it.
        Return NewUnit(database, "Double Hung", "Classic Series", "Unit Type", unitType)
    End Function

    ''' <summary>Runs one of the bill of materials' own steps, as the bill runs it on its parts and assemblies.</summary>
    Private Shared Sub RunBillStep(ByVal name As String, ByVal ParamArray args As Object())
        ' A new factory is made on every call, and the bill object is fetched from it by library
        ' "240" and class name.
        Dim bill As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "240", "BillOfMaterials", 0)
        ' NonPublic Or Instance finds only non-public instance methods, not public or shared ones.
        ' An unmatched name gives Nothing, which makes Invoke throw NullReferenceException. An
        ' exception inside the step arrives wrapped in TargetInvocationException.
        bill.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(bill, args)
    End Sub

    <Fact>
    Public Sub ASashOnlyOrdersFrameAssemblyIsMarkedAsNotIncluded()
        Using database As New LocalDatabase()
            ' A "Sash Only" unit, with its frame node added straight to the unit's bill.
            Dim unit As AWindow = UnitOfType(database, "Sash Only")
            Dim frame As New MultilevelBom("Frame", 1)
            unit.MultiLevelBOM.Add(frame)

            ' As the wrapping's bill runs it, by library ID.
            unit.LibraryObject.RunPKLibraryClassFunction(240, "BillOfMaterials", "AddIsSubUnitIncludedAssemblyInstruction", New Object() {unit, frame})

            ' The value is compared as the text "False", not as a Boolean.
            Assert.Equal("False", frame.Instructions.Item("Is Subunit Included").Value)
        End Using
    End Sub

    <Fact>
    Public Sub ALeftSideScreenOrdersRightScreenAssemblyIsMarkedAsNotIncluded()
        Using database As New LocalDatabase()
            ' Sub Unit Type "Left" on a spring screen conversion kit. Only the opposite screen is
            ' expected to be marked.
            Dim unit As AWindow = NewUnit(database, "Double Hung", "Classic Series", "Unit Type", "Spring Screen Conversion Kit", "Sub Unit Type", "Left")
            Dim unitBom As New MultilevelBom("Unit", 1)
            Dim leftScreen As New MultilevelBom("Screen - Left", 1)
            Dim rightScreen As New MultilevelBom("Screen - Right", 1)
            unitBom.Add(leftScreen)
            unitBom.Add(rightScreen)
            unit.MultiLevelBOM.Add(unitBom)

            ' Each screen is run on its own, with the same unit, as two separate calls.
            For Each screen In {leftScreen, rightScreen}
                unit.LibraryObject.RunPKLibraryClassFunction(240, "BillOfMaterials", "AddIsSubUnitIncludedAssemblyInstruction", New Object() {unit, screen})
            Next

            ' The left screen gets no instruction at all, rather than "True".
            Assert.Null(leftScreen.Instructions.Item("Is Subunit Included"))
            Assert.Equal("False", rightScreen.Instructions.Item("Is Subunit Included").Value)
        End Using
    End Sub

    <Fact>
    Public Sub AnUpdatedWidthKeepsOneFractionalInstructionWithTheNewValue()
        ' No database or unit is needed: the step works on a bare frame node.
        Dim bill As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "240", "BillOfMaterials", 0)
        Dim frame As New MultilevelBom("Frame", 1)

        ' The width is given twice, 36.5 then 30. The second call must replace the fractional
        ' instruction from the first rather than add a second one.
        For Each width In {"36.5", "30"}
            ' The method name is passed exactly as the bill spells it, since GetMethod matches
            ' names exactly.
            bill.GetType().GetMethod("AddNewAssembyInstruction", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(bill, New Object() {frame, "Width", width})
        Next

        ' Every instruction with the fractional name is collected, so a leftover from the first
        ' width would show up as a second entry.
        Dim fractions As New Generic.List(Of String)
        For Each instruction As MultilevelBomInstruction In frame.Instructions
            If instruction.Name = "Width (Fractional Inches)" Then fractions.Add(CStr(instruction.Value))
        Next
        ' The VB literal "30""" is the text 30 followed by an inch mark, so 30 is expected with no
        ' fraction part.
        Assert.Equal({"30"""}, fractions)
    End Sub

    <Fact>
    Public Sub TwoMatchingPaintPartsAreCombinedWithTheirQuantitiesSummed()
        Dim bill As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "240", "BillOfMaterials", 0)
        Dim paints As New MultilevelBomPartList
        ' Two parts alike in ID, description, type Paint and profile P1, differing only in
        ' quantity: 2 then 3.
        For Each quantity In {"2", "3"}
            Dim paint As New MultilevelBomPart("PAINT-1", 1) With {.Description = "Paint White"}
            For Each instruction In {New MultilevelBomInstruction("Part Type", "Paint"), New MultilevelBomInstruction("Profile", "P1"), New MultilevelBomInstruction("Quantity", quantity)}
                paint.Instructions.Add(instruction)
            Next
            paints.Add(paint)
        Next
        Dim combined As New MultilevelBomPart("PAINT-1", 1)

        ' The arguments are the first paint part, the part to combine into, and the list holding
        ' both.
        bill.GetType().GetMethod("CombineSimilarPaintParts", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(bill, New Object() {paints(0), combined, paints})

        ' The combined part's Value is expected to end at 2.0.
        Assert.Equal(2.0F, combined.Value)
        ' The first part's Quantity is expected as the text "5", the sum 2 + 3.
        Assert.Equal("5", CStr(paints(0).Instructions.Item("Quantity").Value))
    End Sub

    <Fact>
    Public Sub AWrappingGuideTakesTheOverallDimensionsInDecimalAndFractionalInches()
        Using database As New LocalDatabase()
            Dim unit As AWindow = UnitOfType(database, "Complete Unit")
            Dim common As AVSACommon = unit.ParentCommon
            ' An "Overall Dimensions" group with a visible Width question whose float value is
            ' 36.5.
            Dim dimensions As New QuestionGroup With {.BackendName = "Overall Dimensions", .Name = "Overall Dimensions"}
            dimensions.Questions.Add(New Question With {.BackendName = "Width", .DisplayName = "Width", .Visible = True, .CurrentFloatValue = 36.5F})
            ' The group goes on the common's wrapping question groups, the list NewUnit left
            ' empty.
            common.WrappingQuestionGroups.Add(dimensions)
            ' The guide is a node on the common's bill, not on the unit's.
            Dim guide As New MultilevelBom("Interior Casing/Accessories", 1)
            common.MultiLevelBOM.Add(guide)

            ' As the bill of materials runs it, by library ID.
            unit.LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "AddWrappingAssemblyInstructions", New Object() {common})

            ' The decimal form is expected as the text "36.5".
            Assert.Equal("36.5", guide.Instructions.Item("Width").Value)
            ' The fractional form is expected as 36 1/2 plus an inch mark: 0.5 in is written as
            ' 1/2.
            Assert.Equal("36 1/2""", guide.Instructions.Item("Width (Fractional Inches)").Value)
        End Using
    End Sub

    <Fact>
    Public Sub AHeritageSlidingDoorsBasicJambDepthIsItsJambBaseWhenItsFrameIsTwoAndAQuarterThick()
        Using database As New LocalDatabase()
            Dim unit As AWindow = UnitOfType(database, "Complete Unit")
            ' The window set and series are changed after NewUnit, so the tree row NewUnit seeded
            ' still names "Double Hung".
            unit.ParentWindowset.Name = "Sliding Patio Door"
            unit.SeriesName = "Heritage Series"
            ' Its product tree node, as the library caches the shared functions' queries (Jet's OLE DB is not here).
            Dim tree As New System.Data.DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Sliding Patio Door", 0)
            ' Assigning through the Hashtable indexer replaces the value NewUnit stored under the
            ' same query key.
            unit.LibraryObject.PropertyBag("SELECT NAME, PARENT FROM Tree WHERE ID = 0") = tree
            Dim wrapping As New VSAWrapping
            wrapping.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Casing-Jambs-Trim", .Name = "Casing-Jambs-Trim"})
            ' The jamb base is given only as answer text, 4 9/16".
            wrapping.QuestionGroups("Casing-Jambs-Trim").Questions.Add(New Question With {.BackendName = "Jamb Base", .CurrentAnswer = New Answer With {.BackendName = "4 9/16"""}})
            unit.ParentWrapping = wrapping
            ' The frame thickness question is added to the unit's "Unit" group, after the "Unit
            ' Type" question.
            Dim thickness As New Question With {.BackendName = "Frame Thickness", .Visible = True, .CurrentAnswer = New Answer With {.BackendName = "2 1/4"""}}
            unit.QuestionGroups("Unit").Questions.Add(thickness)

            ' As the shared functions run it, by library ID: the 2 1/4" frame keeps its jamb base...
            Dim depth = Function() CSng(unit.LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "WoodAddExtensionJambParts_GetBasicJambDepth", New Object() {unit, False}))
            ' 4 9/16 = 4 + 0.5625 = 4.5625, which a Single holds exactly, so exact equality is
            ' safe.
            Assert.Equal(4.5625F, depth())
            ' ...where another frame thickness takes 5".
            thickness.CurrentAnswer = New Answer With {.BackendName = "1 3/4"""}
            Assert.Equal(5.0F, depth())
        End Using
    End Sub

    <Fact>
    Public Sub AWoodPartWhoseDrawnWidthVariesTakesTheProfileAliasOfItsOwnWidth()
        Using database As New LocalDatabase()
            ' A custom unit: the bill takes its short path, then checks each part's values.
            Dim unit As AWindow = UnitOfType(database, "Custom")
            ' The window set is renamed to "Custom Unit", and the tree row is re-seeded to match
            ' under the same key.
            unit.ParentWindowset.Name = "Custom Unit"
            Dim tree As New System.Data.DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Custom Unit", 0)
            unit.LibraryObject.PropertyBag("SELECT NAME, PARENT FROM Tree WHERE ID = 0") = tree
            Dim frame As New MultilevelBom("Frame", 1)
            Dim part As New MultilevelBomPart("Jamb", 1) With {.Description = "Jamb", .WarehouseLocation = "1"}
            ' A priced, located wood part whose drawn width varies, named as AddProfileWidthThicknessInstructions writes it
            ' (CheckPartValues reads "Profile Width From Drawing").
            For Each instruction In {New MultilevelBomInstruction("Profile", "1609"), New MultilevelBomInstruction("Part Class", "Wood Part"),
                                     New MultilevelBomInstruction("Profile Width from Drawing", "VARIES"),
                                     New MultilevelBomInstruction("Default Width", "2.5"), New MultilevelBomInstruction("Part Width", "2.25"), New MultilevelBomInstruction("Cost", "1")}
                part.Instructions.Add(instruction)
            Next
            ' The part sits directly on the frame, and the frame directly on the unit's bill.
            frame.Parts.Add(part)
            unit.MultiLevelBOM.Add(frame)

            ' As the bills of materials run it, by library ID.
            unit.LibraryObject.RunPKLibraryClassFunction(240, "BillOfMaterials", "CSAfterCommonBOMCalculated", New Object() {unit.ParentCommon})

            ' Its 2 1/4" width is not the profile's 2 1/2": the part takes the profile's alias.
            Assert.Equal("1609G", part.Instructions.Item("Profile Alias").Value)
        End Using
    End Sub

    ''' <summary>
    ''' A vertical field mull's interior cover as the vinyl mull bill (VinylMullComponentGeoBom) adds it, no
    ''' quantity given, its profile's stock length in table 215 being the one given.
    ''' </summary>
    Private Shared Function VinylMullInteriorCover(ByVal stockLength As Object) As MultilevelBomPart
        ' Table 214 gives the cover's profile, 213 the allowance on the mull's length.
        Using database As New LocalDatabase("INSERT INTO AttributesGroup VALUES (214, 0)", "INSERT INTO AttributesGroup VALUES (213, 0)",
                                            "INSERT INTO Attributes VALUES (214, 'Classic Series', 'MullCoverInterior', 'Standard Mull', 'MC1', '2000-01-01')",
                                            "INSERT INTO Attributes VALUES (213, 'Classic Series', 'MullCoverInterior', 'Vertical', '0.5', '2000-01-01')")
            ' The unit is built inside the database seeded with the rows from tables 214 and 213.
            Dim unit As AWindow = UnitOfType(database, "Complete Unit")
            ' A vertical field mull 1.5 wide and 48 high. Its "Standard Mull" answer and Vertical
            ' orientation match the values in the two seeded rows.
            Dim mull As New Mull With {.MullType = MullTypes.FieldMull, .MullOrientation = MullOrientations.Vertical, .Width = 1.5F, .Height = 48,
                                       .CurrentAnswer = New Answer With {.DisplayName = "Standard Mull"}}
            ' The sub mull group holds this one mull and is passed to the step with it.
            Dim group As New WeltaRia.PKLibrary.MullHelpers.SubMullGroup
            group.AddMull(mull)
            ' The cover's ID "MullCoverInterior" matches the seeded rows' value, and it carries no
            ' quantity instruction.
            Dim cover As New MultilevelBomPart("MullCoverInterior", 1) With {.Description = "Interior Mull Cover Vertical White"}
            Dim mullBom As New MultilevelBom("Mull 1", 1)
            ' The profile's row in table 215, as the bill reads its attribute tables.
            Dim bill As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1028", "BillOfMaterials_Wrapping", 0)
            ' One table serves both seeded queries, since it has all three columns: AttrValue,
            ' Attr2 and Attr3.
            Dim stock As New System.Data.DataTable
            stock.Columns.Add("AttrValue")
            stock.Columns.Add("Attr2")
            stock.Columns.Add("Attr3")
            ' A row for profile MC1 with the given stock length and the color White. DBNull leaves
            ' the length empty.
            stock.Rows.Add("MC1", stockLength, "White")
            ' A late-bound assignment on the Object replaces the bill's bag. The keys are the
            ' exact query texts for profile MC1.
            bill.PropertyBag = New Hashtable From {{"SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 215 AND Attr1 = 'MC1'", stock},
                                                   {"SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 215 AND Attr1 = 'MC1'", stock}}

            ' Type.Missing lets Invoke use the default value of the step's last optional
            ' parameter.
            bill.GetType().GetMethod("MullPartInstructions", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(bill,
                New Object() {unit.ParentCommon, mull, cover, mullBom, group, Type.Missing})
            ' The cover is returned as the Using ends and the database is disposed.
            Return cover
        End Using
    End Function

    <Fact>
    Public Sub AVinylMullsInteriorCoverIsOneCoverCutFromItsShareOfAStockLength()
        ' The stock length is given as the text "144".
        Dim cover As MultilevelBomPart = VinylMullInteriorCover("144")

        ' One cover is expected, written as the text "1".
        Assert.Equal("1", cover.Instructions.Item("Quantity").Value)
        ' The cut is 48 + 0.5 = 48.5, and 48.5 / 144 ≈ 0.3368 is the cover's Value, compared to 4
        ' decimal places.
        Assert.Equal(48.5 / 144, cover.Value, 4)
    End Sub

    ''' <summary>
    ''' With no stock length, the cut is still expected as 48 + 0.5 = 48.5, written as text.
    ''' </summary>
    <Fact>
    Public Sub AVinylMullCoverWhoseProfileHasNoStockLengthIsStillCutToItsMull()
        ' The profile's row leaves its stock length empty.
        Assert.Equal("48.5", VinylMullInteriorCover(DBNull.Value).Instructions.Item("Cut Length").Value)
    End Sub

    <Fact>
    Public Sub AWindquestBrickmouldHeadPieceIsAsThickAsTheSillAndSidePiecesTakeIt()
        Using database As New LocalDatabase()
            ' A Windquest Series double hung complete unit.
            Dim unit As AWindow = NewUnit(database, "Double Hung", "Windquest Series", "Unit Type", "Complete Unit")
            ' The wrapping has an empty "Casing-Jambs-Trim" group and no questions.
            Dim wrapping As New VSAWrapping
            wrapping.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Casing-Jambs-Trim", .Name = "Casing-Jambs-Trim"})
            unit.ParentWrapping = wrapping
            Dim bill As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1028", "BillOfMaterials_Wrapping", 0)

            ' As the vinyl exterior casing bill sizes each piece of a 2" brickmould.
            Dim offsets = Function(piece As String) CType(bill.GetType().GetMethod("VinylGetExteriorAccessoryPartOffsets", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(bill,
                New Object() {unit.ParentCommon, piece, "2"" Brickmould"}), CompSettings)
            Dim sill As CompSettings = offsets("Sill")
            Dim head As CompSettings = offsets("Head")

            ' The sill's HeadO is expected to be 1.625.
            Assert.Equal(1.625F, sill.HeadO)
            ' The head's HeadT is expected to equal the sill's HeadO.
            Assert.Equal(sill.HeadO, head.HeadT)
            ' The head's SillO is expected to be 1.625 as well.
            Assert.Equal(1.625F, head.SillO)
        End Using
    End Sub

    <Fact>
    Public Sub AGlazingBeadWithAnEmptyProfileLeavesTheOtherBeadsWoodPartsCounted()
        Using database As New LocalDatabase()
            Dim unit As AWindow = UnitOfType(database, "Complete Unit")
            ' A sash holding two wood glazing beads, the first one's profile left empty.
            Dim sash As New MultilevelBom("Sash", 1)
            Dim beads As New Generic.List(Of MultilevelBom)
            ' The first bead gets an empty profile and the second "1609".
            For Each profile In {"", "1609"}
                Dim bead As New MultilevelBom("Glazing Bead", 1)
                bead.Instructions.Add(New MultilevelBomInstruction("Manufacturing Process", "Wood"))
                bead.Instructions.Add(New MultilevelBomInstruction("Profile", profile))
                ' Each bead has one MakeToOrderWoodPart, so a count covering only the second bead
                ' is 1.
                bead.Parts.Add(New MultilevelBomPart("MakeToOrderWoodPart", 1) With {.Description = "Glazing Bead"})
                sash.Add(bead)
                beads.Add(bead)
            Next
            Dim bill As New MultilevelBom("Unit", 1)
            bill.Add(sash)
            unit.MultiLevelBOM.Add(bill)

            ' As the bill of materials runs it, by library ID.
            unit.LibraryObject.RunPKLibraryClassFunction(240, "BillOfMaterials", "GroupWoodPartsInAssembliesWithSameProfile", New Object() {unit.ParentCommon})

            ' The bead with the empty profile gets no count instruction at all.
            Assert.Null(beads(0).Instructions.Item("Assembly Part Count"))
            ' The other bead counts only its own part: 1.
            Assert.Equal(1, CInt(beads(1).Instructions.Item("Assembly Part Count").Value))
        End Using
    End Sub

    <Fact>
    Public Sub ALatitudeEyebrowsTempHeadTakesTheSillsLengthWhileTheHeadAndItsRadiusJambKeepTheirOwn()
        Using database As New LocalDatabase()
            ' No answers are passed, so the unit's "Unit" group is empty.
            Dim unit As AWindow = NewUnit(database, "Eyebrow", "Latitude Series")
            ' The product type ID and eyebrow shape are set by hand after NewUnit.
            unit.ProductTypeID = 9
            unit.Shape = WindowTypes.sbwEyebrow
            Dim frame As New MultilevelBom("Frame", 1)
            ' Two pieces: a sill cut 60 and a head cut 72. Each gets the same SAW code, its cut
            ' length, and the fractional form with an inch mark.
            For Each piece In {New String() {"Frame Sill", "60"}, New String() {"Frame Head", "72"}}
                Dim part As New MultilevelBomPart("EB-1", 1) With {.Description = piece(0)}
                For Each instruction In {New MultilevelBomInstruction("SAW Process Code", "S1"), New MultilevelBomInstruction("Cut Length", piece(1)),
                                         New MultilevelBomInstruction("Cut Length (Fractional Inches)", piece(1) & """")}
                    part.Instructions.Add(instruction)
                Next
                frame.Parts.Add(part)
            Next
            Dim bill As New MultilevelBom("Unit", 1)
            bill.Add(frame)
            unit.MultiLevelBOM.Add(bill)

            ' The step is run on the common, which reaches the frame through the unit's bill.
            RunBillStep("CreateExtraHeadJambPart", unit.ParentCommon)

            ' Single throws if none or more than one part has the description, so each lookup also
            ' proves there is exactly one such head.
            Dim length = Function(description As String) CStr(frame.Parts.Cast(Of MultilevelBomPart).Single(Function(p) p.Description = description).Instructions.Item("Cut Length").Value)
            ' The temp head takes the sill's 60, not the head's 72.
            Assert.Equal("60", length("Frame Head Temp"))
            Assert.Equal("72", length("Frame Head Radius"))
            Assert.Equal("72", length("Frame Head"))
        End Using
    End Sub

    <Fact>
    Public Sub AFinishedPartTemplatesSubstituteSpeciesLeavesAPartWithNoSpeciesAsItIsAndAppliesTheRest()
        Using database As New LocalDatabase()
            Dim unit As AWindow = UnitOfType(database, "Complete Unit")
            Dim bill As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "240", "BillOfMaterials", 0)
            ' A late-bound assignment gives the bill the unit's library object, where the template
            ' row is cached.
            bill.LibraryObject = unit.LibraryObject
            ' Profile 1609's one finished part template row, as the library caches the shared functions' queries.
            Dim columns As String = "ID, TemplateName, PartType, ManufacturingProcess, PrimaryMoulder, PrimaryTenoner, AlternateMoulders, RunTime, MoulderInstructions, TenonerInstructions, CutstockTemplate, TenonBeforeMould, NoTenon, Resaw, OverallCutstockThickness, OverallCutstockWidth, LeadtimeCutting, SpeciesOrientation, CutstockWidthAddon, MaxPartWidth, SubstituteSpecies, MouldAsBLANK, BlankProfile, BlankCutstockTemplate, BlankCNC, SeparateByOrientation, Treated, Primed, Visibility, PairOnTenoner, MaximumLength, MaximumGrade, LegacyProfileNumber, FinishedPartProfile"
            Dim templates As New System.Data.DataTable
            ' Splitting on ", " turns the list back into one column per name, matching the query's
            ' select list.
            For Each column In columns.Split({", "}, StringSplitOptions.None)
                templates.Columns.Add(column)
            Next
            ' The new row leaves every column it does not set as DBNull.
            Dim row = templates.Rows.Add()
            ' Sets the ID, process "M - Mixed", max width 10, substitute Cherry, max length 96 and
            ' profile 1609.
            row("ID") = "7" : row("ManufacturingProcess") = "M - Mixed" : row("MaxPartWidth") = "10" : row("SubstituteSpecies") = "Cherry" : row("MaximumLength") = "96" : row("LegacyProfileNumber") = "1609"
            ' The key includes the leading space and the exact WHERE text for profile 1609, since
            ' only an identical string finds it.
            unit.LibraryObject.PropertyBag(" SELECT " & columns & " FROM Milenix_SP_WoodParts_FinishedPartTemplates WHERE MaxPartWidth >= 0 AND (LegacyProfileNumber LIKE '1609' OR FinishedPartProfile LIKE '1609')") = templates
            ' A part with no species instruction.
            Dim jamb As New MultilevelBomPart("Jamb", 1) With {.Description = "Head Jamb"}
            ' The part has only a Profile instruction and no species.
            jamb.Instructions.Add(New MultilevelBomInstruction("Profile", "1609"))

            ' The returned Object is narrowed to MultilevelBomInstructionList by implicit
            ' conversion.
            Dim template As MultilevelBomInstructionList = bill.GetType().GetMethod("LookupSharepointValue_FinishedPartTemplate", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(bill,
                New Object() {unit.ParentCommon, unit, New MultilevelBom("Frame", 1), jamb})

            ' The description stays "Head Jamb", unchanged, for this part with no species.
            Assert.Equal("Head Jamb", jamb.Description)
            ' The row's MaximumLength of 96 is expected to come back as "Maximum Length".
            Assert.Equal("96", template.Item("Maximum Length").Value)
        End Using
    End Sub

    <Fact>
    Public Sub AFinishedPineOverOakStileKeepsItsSplitEdgebandTemplateListedBeforeThePlainStile()
        ' Exterior Pine, primed, with an Oak interior.
        Dim stile As New MultilevelBomPart("Stile", 1) With {.Description = "Left Stile"}
        For Each instruction In {New MultilevelBomInstruction("Exterior Species", "Pine"), New MultilevelBomInstruction("Exterior Finish", "Primed"), New MultilevelBomInstruction("Interior Species", "Oak")}
            stile.Instructions.Add(instruction)
        Next
        ' The split edgeband row is listed before the plain stile row.
        Dim templates As New System.Data.DataTable
        templates.Columns.Add("Part Type")
        templates.Rows.Add("Stile Split Edgeband")
        templates.Rows.Add("Stile")

        ' The first two arguments are Nothing, then the stile and the table the step filters.
        RunBillStep("FinishedPartTemplate_GetPartType", Nothing, Nothing, stile, templates)

        ' Assert.Single fails unless exactly one row is left, and that row must be the split
        ' edgeband.
        Assert.Equal("Stile Split Edgeband", CStr(Assert.Single(templates.Rows)("Part Type")))
    End Sub

    <Fact>
    Public Sub AStockedGPartKeepsTheNRowOfALengthThatHasNoGRowButAnFRow()
        Using database As New LocalDatabase()
            ' The rail's template name ends in "(G)".
            Dim unit As AWindow = UnitOfType(database, "Complete Unit")
            Dim rail As New MultilevelBomPart("Rail", 1) With {.Description = "Top Rail"}
            For Each instruction In {New MultilevelBomInstruction("Template Name", "1609 Rail (G)"), New MultilevelBomInstruction("Part Type", "Rail")}
                rail.Instructions.Add(instruction)
            Next
            ' Two 96" rows, one (F) and one (N), with no (G) row.
            Dim stocked As New System.Data.DataTable
            stocked.Columns.Add("Manufacturing Process")
            stocked.Columns.Add("Part Length")
            stocked.Rows.Add("(F)", "96")
            stocked.Rows.Add("(N)", "96")

            ' The step is given the common, the unit, the rail and the table it filters.
            RunBillStep("GetStockedFinishedParts_CheckManufacturingProcess", unit.ParentCommon, unit, rail, stocked)

            ' The N row stands in for the G part that no 96" row gives.
            Assert.Equal("(N)", CStr(Assert.Single(stocked.Rows)("Manufacturing Process")))
        End Using
    End Sub

    <Fact>
    Public Sub ASpecialOrderDoorSashExtrusionIsBoughtInTheShortestStockLengthSevenInchesOverItsCut()
        ' The part is made with a third constructor argument of True, which only this test passes.
        Dim part As New MultilevelBomPart("AluminumExtrusion", 1, True) With {.Description = "Door Sash Stile"}
        ' Cut 146, part length 146, and the door sash metal parts list instruction set to "Yes".
        For Each instruction In {New MultilevelBomInstruction("Cut Length (Rounded)", "146"), New MultilevelBomInstruction("Part Length", "146"),
                                 New MultilevelBomInstruction("1144W - Door Sash Metal Parts List", "Yes")}
            part.Instructions.Add(instruction)
        Next
        Dim template As New MultilevelBomInstructionList
        ' The vendor lengths are one semicolon-separated text: 144, 156 and 192.
        template.Add(New MultilevelBomInstruction("Vendor Available Length(s)", "144;156;192"))

        ' Only the part and the template are given; the first argument is Nothing.
        RunBillStep("AddPartLengthAluminumExtrusions", Nothing, part, template)

        ' 146" and the door sash's 7" fit the 156" stock.
        Assert.Equal("156", part.Instructions.Item("Part Length").Value)
    End Sub

    <Fact>
    Public Sub AnExtrusionWhoseTemplateLeavesCutToLengthBlankGetsNoDeliverySequence()
        Dim part As New MultilevelBomPart("AluminumExtrusion", 1)
        Dim template As New MultilevelBomInstructionList
        ' The template's "Cut To Length" is present but set to the empty string.
        template.Add(New MultilevelBomInstruction("Cut To Length", ""))

        RunBillStep("AddDeliverySequencePartInstructionToAluminumExtrusionParts", Nothing, Nothing, part, template)

        ' No "Delivery Sequence" instruction is expected at all.
        Assert.Null(part.Instructions.Item("Delivery Sequence"))
    End Sub

    <Fact>
    Public Sub AUnitsLocationIdReachesItsFramesCutParts()
        Dim unitBom As New MultilevelBom("Unit", 1)
        ' The location ID is set on the unit node, two levels above the cut parts node.
        unitBom.AddMultiLevelInstruction("Unit Location ID", "A1")
        Dim frame As New MultilevelBom("Frame", 1)
        Dim cutParts As New MultilevelBom("Frame Cut Parts", 1)
        ' The order of nodes is unit, then frame, then cut parts.
        frame.Add(cutParts)
        unitBom.Add(frame)

        ' Nothing is passed first and the empty string last.
        RunBillStep("AddHinging_UnitLocationIDOnSubAssemblies", Nothing, unitBom, "")

        ' The ?. operator gives Nothing when the instruction is missing, so the assertion fails
        ' instead of throwing NullReferenceException.
        Assert.Equal("A1", cutParts.Instructions.Item("Unit Location ID")?.Value)
    End Sub

    <Fact>
    Public Sub APdlBarLongerThanItsStockLengthTakesTwoJoinedLengthsAPiece()
        Dim bar As New MultilevelBomPart("PDL", 1) With {.Description = "PDL Bar"}
        ' Two bars are wanted, given as the text "2".
        bar.Instructions.Add(New MultilevelBomInstruction("Quantity", "2"))
        ' The one stock length, 144", is shorter than the 200" cut.
        Dim stock As New System.Data.DataTable
        For Each column In {"Part Length", "Part Number", "Allocate Percentage"}
            stock.Columns.Add(column)
        Next
        ' The allocate percentage is left as DBNull.
        stock.Rows.Add("144", "PDL-144", DBNull.Value)

        ' The bar, its 200 cut as a Single, the stock table, and an empty string are passed.
        RunBillStep("GetNextLargestSizePartNumberFromDataTable", bar, 200.0F, stock, "")

        ' The bar takes the stock row's part number as its ID.
        Assert.Equal("PDL-144", bar.ID)
        ' 200 is over 144, so each bar needs two lengths: 2 bars × 2 = 4.
        Assert.Equal(4.0, bar.Value, 3)
    End Sub

    ''' <summary>
    ''' The work order description the bill of materials writes on a unit's order node of that name and those
    ''' instructions (name, value, ...), or Nothing when it writes none.
    ''' </summary>
    Private Shared Function WorkOrderDescriptionOf(ByVal node As String, ByVal ParamArray instructions As String()) As String
        ' Each call gets its own database and unit, so one description cannot carry into another.
        Using database As New LocalDatabase()
            ' No answers are given, so the "Unit" group is empty.
            Dim unit As AWindow = NewUnit(database, "Double Hung", "Classic Series")
            unit.MultiLevelBOM.Add(New MultilevelBom("Unit", 1))
            ' The order node gets the given instructions in pairs, and goes on the common's bill.
            Dim order As New MultilevelBom(node, 1)
            For i As Integer = 0 To instructions.Length - 1 Step 2
                order.Instructions.Add(New MultilevelBomInstruction(instructions(i), instructions(i + 1)))
            Next
            unit.ParentCommon.MultiLevelBOM.Add(order)
            Dim bill As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "240", "BillOfMaterials", 0)
            ' The bill shares the unit's library object before the step runs.
            bill.LibraryObject = unit.LibraryObject

            ' The common is passed as both arguments.
            bill.GetType().GetMethod("WorkOrderDescriptions", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(bill,
                New Object() {unit.ParentCommon, unit.ParentCommon})

            Dim description As MultilevelBomInstruction = order.Instructions.Item("Work Order Description")
            ' Returns Nothing when the node has no description instruction, otherwise its value as
            ' text.
            Return If(description Is Nothing, Nothing, CStr(description.Value))
        End Using
    End Function

    <Fact>
    Public Sub AWoodPartsWorkOrderDescriptionListsItsCategoryAfterOneSeparator()
        ' Expects type, category and quantity joined by ", ", with the category written once.
        Assert.Equal("Wood Part, Casing, Quantity: 2", WorkOrderDescriptionOf("Common Instructions", "Work Order Type", "Wood Part", "Part Category", "Casing", "Quantity", "2"))
    End Sub

    <Fact>
    Public Sub AParentWindowAssemblyNodeWithNoWorkOrderTypeGetsNoWorkOrderDescription()
        ' A node with no instructions at all.
        Assert.Null(WorkOrderDescriptionOf("Parent Window Assembly Instructions"))
    End Sub

    <Fact>
    Public Sub AFramesAssembliesMoveToTheFirstWindowItListsNotToAnotherWhoseIndicatorIsAPrefixOfIt()
        Using database As New LocalDatabase()
            ' Unit 10 holds the "Unit" node; its indicator "10" starts with unit 1's "1".
            Dim unit10 As AWindow = UnitOfType(database, "Complete Unit")
            unit10.VisualIndicator = "10"
            unit10.MultiLevelBOM.Add(New MultilevelBom("Unit", 1))
            ' Unit 1 is in the same order but not in the frame.
            Dim unit1 As AWindow = UnitOfType(database, "Complete Unit")
            unit1.VisualIndicator = "1"
            Dim common As VSACommon = DirectCast(unit10.ParentCommon, VSACommon)
            ' Unit 1 joins unit 10's common. The common that UnitOfType made for unit 1 is not
            ' used.
            common.Windows.Add(unit1)
            Dim frame As New MultilevelBom("Frame", 1)
            ' The frame's summary lists only "10".
            frame.Instructions.Add(New MultilevelBomInstruction("Windows In Current Frame Summary", "10"))
            common.MultiLevelBOM.Add(frame)

            ' As the bill moves a two-sash frame's assemblies to its unit.
            RunBillStep("MoveFrameAssembliesToWrapping_2Sash1Frame2", common)

            ' Unit 10's bill is expected to hold the moved "Frame" node.
            Assert.NotNull(unit10.MultiLevelBOM("Frame"))
            ' Unit 1, whose indicator is a prefix of "10", is expected to get none.
            Assert.Null(unit1.MultiLevelBOM("Frame"))
        End Using
    End Sub

    <Fact>
    Public Sub ASplicedCutstockPartsPiecesLessTheirOverlapsStillCoverItsLength()
        ' 250" of alder cutstock (120" at most a piece) for a 247" finished part: 3" overlap a joint.
        Dim cutstock As New MultilevelBom("Cutstock", 1)
        Dim part As New MultilevelBomPart("MakeToOrderCutstock", 1) With {.Description = "Cutstock"}
        part.Instructions.Add(New MultilevelBomInstruction("Cut Length", "250"))
        part.Instructions.Add(New MultilevelBomInstruction("Cutstock Species", "Alder"))
        cutstock.Parts.Add(part)
        ' The finished jamb's 247 cut is passed alongside the 250 cutstock.
        Dim finished As New MultilevelBomPart("1234", 1) With {.Description = "Jamb"}
        finished.Instructions.Add(New MultilevelBomInstruction("Cut Length", "247"))

        ' As the cutstock step splits each part too long for one board (no unit is read on the way).
        RunBillStep("SpliceCutstockParts", Nothing, Nothing, cutstock, finished, True)

        ' Three pieces of (250 + 2 joints x 3) / 3 = 85 1/3, rounded up: 3 x 86 - 2 x 3 = 252 covers 250.
        Assert.Equal(3, cutstock.Parts.Count)
        ' Every piece has the same cut of "86", so no piece is left at a shorter remainder.
        For Each piece As MultilevelBomPart In cutstock.Parts
            Assert.Equal("86", piece.Instructions.Item("Cut Length").Value)
        Next
    End Sub

End Class
