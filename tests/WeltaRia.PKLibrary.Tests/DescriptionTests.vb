' Checks the Description class of PK library 230 and the shared SetCommonProperties routine by
' wiring small graphs of units, sub-units, windowsets and common objects by hand, then reading
' back the extra fields, description groups or formatted text they yield. Most tests get the
' Description from ClassFactoryTests.NewFactory().GetObject and call its non-public members
' through reflection, so each argument array must match that member's parameter order. Tests that
' need data wrap a LocalDatabase in Using, and the unit, the library object and the common object
' share the data access that its Open returns. A hand-built tree DataTable sits in the library's
' PropertyBag under the tree query's SQL text.
Imports System.Collections
Imports System.Data
Imports WeltaRia
Imports Xunit

''' <summary>The line's common properties (SetCommonProperties), which the Description (PK library 230) sets after the line's text.</summary>
Public Class DescriptionTests

    ''' <summary>
    ''' A unit whose glass sub-unit carries a drawing number should get an extra field that joins
    ''' the glass's visual indicator and the number with a pipe, so "A" and "GD-17" give "A|GD-17".
    ''' </summary>
    <Fact>
    Public Sub AGlassSubUnitsDrawingNumberGoesToTheLinesExtraFields()
        Using database As New LocalDatabase()
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            Dim group As New WindowGroup
            ' The windowset points to its group and the group lists the windowset. With the next
            ' two lines, each link is set in both directions, so code walking up from the unit or
            ' down from the group reaches the same objects.
            Dim windowset As New Windowset With {.Name = "Double Hung", .DisplayName = "Double Hung", .ParentWindowGroup = group}
            group.WindowSets.Add(windowset)
            windowset.Windows.Add(unit)
            asUnit.ParentWindowset = windowset
            asUnit.SeriesName = "Classic Series"
            asUnit.SubUnitName = "Unit"
            ' The unit gets empty bags, lists and grille objects so that none of these members is
            ' left as Nothing.
            asUnit.PropertyBag = New Hashtable
            asUnit.Dimensions = New DimensionList
            asUnit.Grilleapp = New clsGrilleApp
            asUnit.GrilleQuestionGroup = New GrilleQuestionGroup
            asUnit.DataAccess = database.Open()
            ' One tree row names the windowset with parent 0, which is the only ID the keyed query
            ' asks for.
            Dim tree As New DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Double Hung", 0)
            ' The PropertyBag is a Hashtable keyed by the exact SQL string, so only that same text
            ' finds the tree table.
            asUnit.LibraryObject = New VSALibrary With {.DataAccess = asUnit.DataAccess, .PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
            ' The glass sub-unit's drawing number, in the group the service filtering names "Internal Use".
            Dim glass As New Window
            Dim asGlass As AWindow = glass
            asGlass.SubUnitName = "Glass"
            asGlass.VisualIndicator = "A"
            asGlass.Dimensions = New DimensionList
            ' The drawing number sits in a question group of its own, apart from the unit's other
            ' groups.
            glass.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Internal Use"})
            glass.QuestionGroups("Internal Use").Questions.Add(New Question With {.BackendName = "Glass Drawing#", .CurrentStringValue = "GD-17"})
            ' The glass is reached only through the unit's SubUnits; its ParentWindow is not set
            ' in this test.
            asUnit.SubUnits.Add(glass)
            ' The common object shares the unit's library object and data access and starts with
            ' an empty WrappingQuestionGroups list; the next lines add the unit and the windowset
            ' to its lists.
            Dim common As New VSACommon With {.WrappingQuestionGroups = New QuestionGroupList, .LibraryObject = asUnit.LibraryObject, .DataAccess = asUnit.DataAccess}
            common.Windows.Add(unit)
            common.WindowSets.Add(windowset)

            ' The routine fills common.ExtraFields in place. Contains with a predicate passes if
            ' any one field matches both name and value, so other extra fields may sit beside it.
            WeltaRia.PKLibrary.CSSharedFunctions.SetCommonProperties(common)

            ' The shared functions read the group as "Internal use".
            Assert.Contains(common.ExtraFields,
                            Function(f) f.Name = "Description_ExtraFields_GlassDrawing" AndAlso f.Value = "A|GD-17")
        End Using
    End Sub

    ''' <summary>
    ''' Adds a visible question to the window's "Unit" group, creating that group on first use; this
    ''' relies on the group lookup returning Nothing for a missing name. The answer's backend and
    ''' display names are both the given value, so Answer(w, "Model", "Ultra") gives a current
    ''' answer named "Ultra" either way.
    ''' </summary>
    Private Shared Sub Answer(ByVal window As AWindow, ByVal question As String, ByVal value As String)
        If window.QuestionGroups("Unit") Is Nothing Then window.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Unit", .Name = "Unit"})
        window.QuestionGroups("Unit").Questions.Add(New Question With {.BackendName = question, .Visible = True, .CurrentAnswer = New Answer With {.BackendName = value, .DisplayName = value}})
    End Sub

    ''' <summary>
    ''' A sash-only sliding unit's right sash should get exactly one description group, whose first
    ''' line gives the reference sash size derived from the right glass's 30 by 50 size.
    ''' </summary>
    <Fact>
    Public Sub ASlidingSashOnlyUnitsRightSashTakesItsReferenceSashSize()
        ' Both seeded rows carry group ID 362 and the keys 'DescBuild_Sash' and 'Sash Only', which
        ' are the same text as the method invoked below and the Unit Type answer given to the
        ' unit.
        Using database As New LocalDatabase("INSERT INTO AttributesGroup VALUES (362, 0)",
                                            "INSERT INTO Attributes VALUES (362, 'DescBuild_Sash', 'Sash Only', '-', 'True', '2000-01-01')")
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            Dim group As New WindowGroup
            Dim windowset As New Windowset With {.Name = "Double Sliding Window", .DisplayName = "Double Sliding Window", .ParentWindowGroup = group}
            group.WindowSets.Add(windowset)
            windowset.Windows.Add(unit)
            asUnit.ParentWindowset = windowset
            asUnit.SeriesName = "Classic Series"
            asUnit.SubUnitName = "Unit"
            asUnit.Shape = WindowTypes.WINDOW_STANDARD
            asUnit.PropertyBag = New Hashtable
            asUnit.Dimensions = New DimensionList
            asUnit.DataAccess = database.Open()
            Dim tree As New DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Double Sliding Window", 0)
            asUnit.LibraryObject = New VSALibrary With {.DataAccess = asUnit.DataAccess, .PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
            Answer(asUnit, "Unit Type", "Sash Only")
            Answer(asUnit, "Model", "Ultra")
            Dim common As New VSACommon With {.WrappingQuestionGroups = New QuestionGroupList, .LibraryObject = asUnit.LibraryObject, .DataAccess = asUnit.DataAccess}
            common.Windows.Add(unit)
            common.WindowSets.Add(windowset)
            ' The unit and, further down, its glass both point back to the common object, so the
            ' method can reach it from either window.
            asUnit.ParentCommon = common
            ' The right sash's glass, 30 by 50.
            Dim glass As New Window
            Dim asGlass As AWindow = glass
            asGlass.SubUnitName = "Right Glass"
            asGlass.SubUnitType = SubUnitTypes.Transom
            asGlass.Shape = WindowTypes.WINDOW_STANDARD
            asGlass.Width = 30
            asGlass.Height = 50
            asGlass.ParentWindowset = windowset
            asGlass.ParentCommon = common
            asGlass.LibraryObject = asUnit.LibraryObject
            ' The glass gives the same Model answer as the unit.
            Answer(asGlass, "Model", "Ultra")
            asUnit.SubUnits.Add(glass)
            ' Unlike the first test, the glass here also links up to its parent unit.
            asGlass.ParentWindow = unit

            ' The factory returns the Description as Object, so the private method is found by
            ' name on its runtime type.
            Dim description As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "230", "Description", 0)
            Dim groups As New List(Of WeltaRia.PKLibrary.NonCS_Description.clsDescriptionGroup)
            ' DescBuild_Sash takes the common object, Nothing, a new description and the list it
            ' appends its groups to; the test reads that list afterwards.
            description.GetType().GetMethod("DescBuild_Sash", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(description, New Object() {common, Nothing, New WeltaRia.PKLibrary.NonCS_Description.clsDescription, groups})

            ' Its width is the right sash's (the glass plus 3"), its height the flanker's (plus 2 5/8").
            Dim sash As WeltaRia.PKLibrary.NonCS_Description.clsDescriptionGroup = groups.Single()
            ' Single throws unless exactly one group was appended. The doubled quote in the
            ' literal is a single inch mark.
            Assert.Equal("Reference Sash Size 33"" x 52 5/8""", sash.SubDescList(0).Desc)
        End Using
    End Sub

    ''' <summary>
    ''' A complete unit that has only the plain "Hallmark No." question, without its starred
    ''' variant, should get the SpecialInformation extra field "LBL-HMRK".
    ''' </summary>
    <Fact>
    Public Sub ACompleteUnitWithOnlyThePlainHallmarkQuestionTakesTheHallmarkLabel()
        Using database As New LocalDatabase()
            ' The shared helper builds a Double Hung, Classic Series unit answered "Complete Unit"
            ' for Unit Type, with a common object reachable through ParentCommon.
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Double Hung", "Classic Series", "Unit Type", "Complete Unit")
            ' The starred variant of the question is absent.
            unit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Performance", .Name = "Performance"})
            unit.QuestionGroups("Performance").Questions.Add(New Question With {.BackendName = "Hallmark No.", .CurrentStringValue = "HM-1234"})
            Dim common As VSACommon = unit.ParentCommon
            ' Before the routine runs, the common object takes the unit's data access and
            ' windowset, just as the first test sets them on its own common.
            common.DataAccess = unit.DataAccess
            common.WindowSets.Add(unit.ParentWindowset)

            WeltaRia.PKLibrary.CSSharedFunctions.SetCommonProperties(common)

            Assert.Contains(common.ExtraFields, Function(f) f.Name = "SpecialInformation" AndAlso f.Value = "LBL-HMRK")
        End Using
    End Sub

    ''' <summary>
    ''' The "ES Door N &amp; N/C Zones" rating definition should be shown with the glass. Single
    ''' also fails if no definition, or more than one, has that backend name.
    ''' </summary>
    <Fact>
    Public Sub TheNorthernDoorEnergyStarRatingIsShownWithTheGlass()
        Using database As New LocalDatabase()
            Dim description As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "230", "Description", 0)
            ' DataAccess is set through the AVSAObject cast; the call on the next line is late
            ' bound on the Object variable.
            DirectCast(description, AVSAObject).DataAccess = database.Open()
            ' An empty window group is enough for the definitions to be built.
            Dim ratings As PerformanceRatingDefinitionList = description.GetPerformanceRatingDefinitions(New WindowGroup)
            Assert.Equal(PerformanceRatingDefinitionVisibility.Glass, ratings.Single(Function(r) r.BackendName = "ES Door N & N/C Zones").Visibility)
        End Using
    End Sub

    ''' <summary>
    ''' An unanswered dropdown of the no-default kind should still be recorded under its question,
    ''' with its text and an empty answer.
    ''' </summary>
    <Fact>
    Public Sub AnUnansweredDropdownWithoutADefaultIsKeptByItsQuestionWithABlankAnswer()
        Dim description As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "230", "Description", 0)
        Dim unit As New Window
        DirectCast(unit, AWindow).SubUnitName = "Unit"
        DirectCast(unit, AWindow).VisualIndicator = "A"
        Dim question As New Question With {.BackendName = "Hinge Color", .DisplayName = "Hinge Color", .Visible = True, .QuestionType = QuestionTypes.pvtDropdownNoDefault}
        Dim questions As New QuestionList
        questions.Add(question)
        ' QADictionary is keyed by ID1, then by the unit and sub-unit, and holds the Description's own entry class.
        Dim entry As Type = description.GetType().GetNestedType("clsDescrQAInfoMilenix", Reflection.BindingFlags.NonPublic)
        ' The entry class is nested and non-public, so the dictionary types are built from its
        ' Type at run time: the outer Dictionary(Of String, Dictionary(Of String, List(Of entry)))
        ' and the inner one it holds.
        Dim inner As Type = GetType(Dictionary(Of ,)).MakeGenericType(GetType(String), GetType(List(Of )).MakeGenericType(entry))
        Dim qaDictionary As Object = Activator.CreateInstance(GetType(Dictionary(Of ,)).MakeGenericType(GetType(String), inner))
        ' The arguments follow the method's parameter order: a new common object, the unit, the
        ' question list, the dictionary to fill, 0 and the description name "ExpandedDescription".
        description.GetType().GetMethod("DescBuild_QAList_BuildQAInfo", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(description, New Object() {New VSACommon, unit, questions, qaDictionary, 0, "ExpandedDescription"})

        ' The inner key joins the visual indicator, "{}" and the sub-unit name, so "A" and "Unit"
        ' give "A{}Unit". Index 0 is the first entry kept for that unit.
        Dim kept As Object = qaDictionary(question.QuestionID.ToString)("A{}Unit")(0)
        Assert.Equal("Hinge Color", kept.QuestionText)
        ' The blank answer is an empty string, not Nothing.
        Assert.Equal("", kept.AnswerText)
    End Sub

    ''' <summary>
    ''' A windowset with no dimensions or layout questions of its own should still produce a single
    ''' group that lists its unit's visible dimensions.
    ''' </summary>
    <Fact>
    Public Sub AWindowsetWithNeitherDimensionsNorLayoutQuestionsStillListsItsUnitsDimensions()
        Dim description As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "230", "Description", 0)
        Dim unit As New Window
        DirectCast(unit, AWindow).Dimensions = New DimensionList
        ' A visible numeric Width of 30 is listed as its name, a colon and its value, "Width: 30".
        DirectCast(unit, AWindow).Dimensions.Add(New Dimension With {.DisplayName = "Width", .Visible = True, .QuestionType = QuestionTypes.TYPE_NUMERIC, .Value = 30})
        Dim windowset As New Windowset With {.Name = "Double Hung"}
        windowset.Windows.Add(unit)
        Dim common As New VSACommon
        common.Windows.Add(unit)

        ' The result is read as a sequence of Object, so each group's members are reached late
        ' bound.
        Dim groups As IEnumerable(Of Object) = description.BuildWindowsetDescList(windowset, 1, 0, common)

        ' The unit's group has no windowset group to link to.
        Dim dimensions As Object = groups.Single()
        Assert.Equal("Width: 30", dimensions.Description)
        Assert.Null(dimensions.AssociatedDescGroup)
    End Sub

    ''' <summary>
    ''' Passing an empty CPD leaves the CPD rating marked not set, while U-Value, written from the
    ''' numeric arguments, is set. In VB the Call keyword is needed to invoke a method directly on a
    ''' New expression.
    ''' </summary>
    <Fact>
    Public Sub AUnitRatedWithoutACPDNumberShowsItsCPDAsNotSet()
        Dim unit As AWindow = New Window
        unit.PerformanceRatingValues = New PerformanceRatingValueList

        ' The Description passes the CPD on unchanged; the data access reads it as empty where the database holds none.
        Call New WeltaRia.PKLibrary.NonCS_Description().UpdateWindowPerformanceRatingNFRCValues(unit, 0.3F, 0.25F, 50.0F, 0.5F, 0.1F, "")

        Assert.False(unit.PerformanceRatingValues("U-Value").NotSet)
        Assert.True(unit.PerformanceRatingValues("CPD").NotSet)
    End Sub

    ' The description's formatting steps (NonCS_Description), as ModifyDescriptions runs them on a description's tables.
    Private Shared Function Row(ByVal attr1 As String, ByVal attr2 As String, ByVal attr3 As String, ByVal value As String) As WeltaRia.PKLibrary.PKDataAccess.AttributeRecord
        ' Wraps a FullAttributeRecord, built from a first argument of 1, the three attribute
        ' columns and the value, in the AttributeRecord type that the description tables hold.
        Return New WeltaRia.PKLibrary.PKDataAccess.AttributeRecord(New FullAttributeRecord(1, attr1, attr2, attr3, value))
    End Function

    ''' <summary>
    ''' A QUESTIONANSWERNAME row that names only the question Color, with no value ID, should change
    ''' the Color item's displayed answer from "White" to "Snow White".
    ''' </summary>
    <Fact>
    Public Sub AnAnswerNameRowWithoutAValueIDRenamesEveryAnswerOfItsQuestion()
        Dim description As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "230", "Description", 0)
        Dim standard As New WeltaRia.PKLibrary.NonCS_Description.Description("Standard")
        ' The item is added under section Unit as question Color answered White and is displayed
        ' as its value only.
        standard.AddItem("Unit", "Unit", Nothing, "A", WeltaRia.PKLibrary.NonCS_Description.SegmentKeyType.Text, 1, "Color", "White", "Color", "White", True,
                         WeltaRia.PKLibrary.NonCS_Description.ItemDisplayType.ValueOnly, Nothing, WeltaRia.PKLibrary.NonCS_Description.ItemType.Question)
        standard.ItemTable.Add(Row("Unit", "QUESTIONANSWERNAME", "Color", "Snow White"))
        Dim descriptions As New WeltaRia.PKLibrary.NonCS_Description.DescriptionList
        descriptions.Add(standard)

        ' ModifyDescriptions is non-public; it runs over the whole description list, and its
        ' second argument is Nothing here.
        GetType(WeltaRia.PKLibrary.NonCS_Description).GetMethod("ModifyDescriptions", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(description, New Object() {descriptions, Nothing})

        ' The path is section "Unit", then its items named "Color". Single fails if the rename
        ' added a second item instead of changing the first.
        Assert.Equal("Snow White", standard.Sections.GetSectionByName("Unit").Segments.GetItemsByName("Color").Single().ValueDisplay)
    End Sub

    ''' <summary>
    ''' A NEWLINE row with an empty order is skipped rather than stopping the pass, so the DELIMITER
    ''' row after it still sets the section delimiter to "/".
    ''' </summary>
    <Fact>
    Public Sub APartialDescriptionsNewLineRowWithoutAnOrderIsSkippedAndTheNextRowsApply()
        Dim description As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "230", "Description", 0)
        Dim brief As New WeltaRia.PKLibrary.NonCS_Description.Description("Brief")
        ' Row takes Attr1, Attr2, Attr3 and the value; here Attr3, which holds the order, is
        ' empty.
        brief.OverallTable.Add(Row("Product", "NEWLINE", "", ""))
        brief.OverallTable.Add(Row("DELIMITER", "", "", "/"))

        GetType(WeltaRia.PKLibrary.NonCS_Description).GetMethod("ApplyFormattingForPartialDescription", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(description, New Object() {brief})

        Assert.Equal("/", brief.SectionDelimeter)
    End Sub

    ''' <summary>
    ''' Lines wrap at a DescriptionLength of 10 with no indent. "AAAAAA" fills 6 characters, and
    ''' adding "BBBBBB" would need at least 12, which is past 10, so it starts a new line; "CCCCCC"
    ''' does the same. No line in the expected text ends with the delimiter.
    ''' </summary>
    <Fact>
    Public Sub AWrappedLineCountsTheOptionThatStartsIt()
        Dim groups As New WeltaRia.PKLibrary.NonCS_Description.DescriptionGroupList With {.DescriptionLength = 10, .IndentCharLength = 0}
        ' The header "Unit #1", with "Options" beneath it, is rendered from these constructor
        ' arguments; "," is the delimiter between options.
        Dim unit As New WeltaRia.PKLibrary.NonCS_Description.DescriptionGroup("1", "Unit", 1, "Options", ",") With {.Teir = 1}
        unit.AddToDesc("AAAAAA")
        unit.AddToDesc("BBBBBB")
        unit.AddToDesc("CCCCCC")
        groups.Add(unit)

        ' Each option that would take its line past ten characters starts a new line.
        Assert.Equal(String.Join(vbNewLine, "Unit #1", "Options", "AAAAAA", "BBBBBB", "CCCCCC"), groups.Description)
    End Sub

End Class
