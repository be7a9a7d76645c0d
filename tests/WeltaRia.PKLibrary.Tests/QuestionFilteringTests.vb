' Runs question filters of the PK library and checks which questions and answers end up visible,
' locked or answered. The filters are reached in three ways: from the class factory by library ID
' and class name, through a unit's library with RunPKLibraryClassFunction, or by reflection on
' non-public methods with positional argument arrays. Each test first builds a unit in memory: a
' Window used through AWindow, its window set, and question groups and answers named exactly as
' the filters look them up. Where a filter reads data, the test also supplies a LocalDatabase
' connection and a VSALibrary whose PropertyBag maps a product tree query's text to a ready-made
' result table.
Imports WeltaRia
Imports Xunit

''' <summary>A question filter of the PK library, loaded through the class factory as the configurator loads it.</summary>
Public Class QuestionFilteringTests

    ''' <summary>
    ''' Builds a unit whose "Service" group holds one visible string question, "Color", set to the
    ''' given value. The unit is wired to the window set and to a fresh VSACommon, then appended to
    ''' the mull group. Units are appended in call order, so the first call made creates the group's
    ''' first unit.
    ''' </summary>
    Private Shared Function ServiceUnit(ByVal mullGroup As MullWindowGroups, ByVal windowset As Windowset, ByVal color As String) As Window
        Dim oWindow As New Window
        ' oWindow and asUnit are one object; the AWindow view reaches the members set below.
        Dim asUnit As AWindow = oWindow
        asUnit.ParentWindowset = windowset
        asUnit.ParentCommon = New VSACommon
        Dim service As New QuestionGroup With {.BackendName = "Service"}
        service.Questions.Add(New Question With {.BackendName = "Color", .QuestionType = QuestionTypes.StringQuestion, .Visible = True, .CurrentStringValue = color})
        asUnit.QuestionGroups.Add(service)
        ' Appending here fixes the unit's position in the mull group; the service filter reads its
        ' source from the first position.
        mullGroup.Windows.Add(oWindow)
        Return oWindow
    End Function

    <Fact>
    Public Sub TheServiceFilterCopiesTheFirstUnitsAnswerToTheServiceUnitAndLocksIt()
        ' DirectCast throws InvalidCastException if the factory hands back another type, so a
        ' wrong ID or class name fails here rather than at the call below.
        Dim filter = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1011", "WindowQuestionFiltering_Service", 0), WeltaRia.PKLibrary.WindowQuestionFiltering_Service)
        Dim group As New WindowGroup
        ' The window set points up to the group, and the group holds the mull group both units
        ' join, linking the serviced unit to its sibling.
        Dim windowset As New Windowset With {.ParentWindowGroup = group}
        Dim mullGroup As New MullWindowGroups
        group.mullWindowGroups.Add(mullGroup)
        ' The first unit answers "Bronze" and the second starts empty; only the second is
        ' filtered, so its value can only come from the first.
        Dim first = ServiceUnit(mullGroup, windowset, "Bronze"), serviced = ServiceUnit(mullGroup, windowset, "")

        ' The arguments are the unit to fill, then the group name, then the question name within
        ' that group.
        filter.LockServiceQuestions(serviced, "Service", "Color")

        ' Reads the serviced unit's own question by group and question name to check what the
        ' filter wrote into it.
        Dim copied = serviced.QuestionGroups.Item("Service").Questions.Item("Color")
        Assert.Equal("Bronze", copied.CurrentStringValue)
        Assert.True(copied.Locked)
        ' Besides Locked, the common lock must be the automatic kind, not merely set.
        Assert.Equal(CommonLock.CommonLockAutomatic, copied.CommonLocked)
        ' A hidden question keeps its own value; a unit without the question ends the walk.
        copied.CurrentStringValue = "White"
        ' Changing the value and then hiding the question makes the second call show whether a
        ' hidden question is overwritten.
        copied.Visible = False
        filter.LockServiceQuestions(serviced, "Service", "Color")
        Assert.Equal("White", copied.CurrentStringValue)
    End Sub

    <Fact>
    Public Sub AStileAndRailHeadRailFollowsItsNewDepthAndAnArchedHeadAddsItsDropToTheFace()
        ' Library 1009 supplies the panel style filter; the cast pins the exact type the test
        ' calls.
        Dim filter = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1009", "WindowQuestionFiltering_PanelStyle", 0), WeltaRia.PKLibrary.WindowQuestionFiltering_PanelStyle)
        Dim headRail As New Window
        Dim asRail As AWindow = headRail
        ' The type and name mark this window as the head rail of a stile-and-rail panel; its Width
        ' of 30 is the chord used for the arch's drop below.
        asRail.SubUnitType = SubUnitTypes.Stile_And_Rail_Rail
        asRail.SubUnitName = "Head Rail"
        asRail.Width = 30
        asRail.Dimensions = New DimensionList
        ' Four of the five dimensions start at 3; Rail Radius is 25. Rail Radius and Rail Face
        ' carry no MeasurementKind.
        For Each named In {New Dimension With {.BackendName = "Rail Width", .MeasurementKind = MeasurementTypes.Rail_Stile_Depth, .Value = 3},
                           New Dimension With {.BackendName = "Rail Height", .MeasurementKind = MeasurementTypes.Height, .Value = 3},
                           New Dimension With {.BackendName = "Top Rail Back", .MeasurementKind = MeasurementTypes.Top_Rail_Back, .Value = 3},
                           New Dimension With {.BackendName = "Rail Radius", .Value = 25},
                           New Dimension With {.BackendName = "Rail Face", .Value = 3}}
            asRail.Dimensions.Add(named)
        Next
        Dim options As New QuestionGroup With {.BackendName = "General Sash Or Slab Options"}
        ' "RectOutArchIn" is the head shape under test; it is set as CurrentAnswer without being
        ' added to the question's Answers.
        options.Questions.Add(New Question With {.BackendName = "Head Rail Shape", .QuestionType = QuestionTypes.Standard_Question, .CurrentAnswer = New Answer With {.BackendName = "RectOutArchIn", .Visible = True}})
        asRail.QuestionGroups.Add(options)
        ' Builds a fresh Rail Width dimension for each call, so the new and old values passed to
        ' the filter are objects separate from the rail's own list.
        Dim depth = Function(value As Single) New Dimension With {.BackendName = "Rail Width", .MeasurementKind = MeasurementTypes.Rail_Stile_Depth, .Value = value}

        ' The new depth 4 comes first and the old depth 3 second, followed by the rail being
        ' changed.
        filter.BeforeWindowDimensionChangeLogic_SnR(depth(4), depth(3), headRail)

        ' Back and height both follow the new depth from 3 to 4. The face checked next becomes
        ' that 4 plus the arch's drop: half the 30 width is 15, the square root of 25² − 15² is
        ' 20, and 4 + 5 = 9. The face is compared to three decimal places because it is a computed
        ' Single.
        Assert.Equal(4.0F, asRail.Dimensions.Item("Top Rail Back").Value)
        Assert.Equal(4.0F, asRail.Dimensions.Item("Rail Height").Value)
        ' A radius of 25 over the 30 wide head drops 25 - 20 = 5 below its chord.
        Assert.Equal(9.0F, asRail.Dimensions.Item("Rail Face").Value, 3)

        ' A depth of zero moves only the back of the rail.
        filter.BeforeWindowDimensionChangeLogic_SnR(depth(0), depth(4), headRail)
        ' Here the old depth is 4, matching what the first call left behind.
        Assert.Equal(0.0F, asRail.Dimensions.Item("Top Rail Back").Value)
        Assert.Equal(4.0F, asRail.Dimensions.Item("Rail Height").Value)
        ' The face still holds the 9 written by the first call.
        Assert.Equal(9.0F, asRail.Dimensions.Item("Rail Face").Value, 3)
    End Sub

    <Fact>
    Public Sub TheHardwareFilterShowsARollerCatchOnABothWaysHingedUnit()
        ' Library 1005 supplies the hardware and accessories filter.
        Dim filter = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1005", "WindowQuestionFiltering_Hardware_Accessories", 0), WeltaRia.PKLibrary.WindowQuestionFiltering_Hardware_Accessories)
        ' The database connection lives only inside this Using block and is released after the
        ' asserts.
        Using database As New LocalDatabase()
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            ' The unit as the data access hands it out: its library, attribute tables and query cache.
            asUnit.DataAccess = database.Open()
            ' A one-row product tree: NAME "Casement" with PARENT 0, the same name the window set
            ' carries below.
            Dim tree As New System.Data.DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Casement", 0)
            ' The library's PropertyBag is a Hashtable keyed by the exact query text. String keys
            ' compare ordinally, so any change in spacing or case would miss this entry.
            asUnit.LibraryObject = New VSALibrary With {.DataAccess = asUnit.DataAccess, .PropertyBag = New System.Collections.Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
            ' The unit gets its own empty bag, separate from the library's query bag.
            asUnit.PropertyBag = New System.Collections.Hashtable
            Dim windowset As New Windowset With {.Name = "Casement", .DisplayName = "Casement"}
            windowset.Windows.Add(unit)
            asUnit.ParentWindowset = windowset
            asUnit.SeriesName = "Classic Series"
            Dim hardware As New QuestionGroup With {.BackendName = "Hardware-Accessories"}
            ' The roller catch starts hidden, with a visible "Yes" answer, so a visible result can
            ' only come from the filter.
            Dim rollerCatch As New Question With {.BackendName = "Roller Catch", .QuestionType = QuestionTypes.Standard_Question, .Visible = False}
            rollerCatch.Answers.Add(New Answer With {.BackendName = "Yes", .Visible = True})
            hardware.Questions.Add(rollerCatch)
            asUnit.QuestionGroups.Add(hardware)
            Dim unitGroup As New QuestionGroup With {.BackendName = "Unit"}
            ' Answer "B" is the hinging the test name calls both ways; it is made current by
            ' taking it from the question's own Answers.
            Dim hinging As New Question With {.BackendName = "Hinging", .QuestionType = QuestionTypes.Standard_Question}
            hinging.Answers.Add(New Answer With {.BackendName = "B", .Visible = True})
            hinging.CurrentAnswer = hinging.Answers(0)
            unitGroup.Questions.Add(hinging)
            asUnit.QuestionGroups.Add(unitGroup)

            ' The first pass runs before any Unit Type question exists on the unit.
            filter.Filter(unit)

            Assert.True(rollerCatch.Visible)

            ' Glass alone takes no hardware: the whole group is hidden.
            Dim unitType As New Question With {.BackendName = "Unit Type", .QuestionType = QuestionTypes.Standard_Question}
            ' A Unit Type question answering "Glass Only" is added to the same Unit group after
            ' the first pass.
            unitType.Answers.Add(New Answer With {.BackendName = "Glass Only", .Visible = True})
            unitType.CurrentAnswer = unitType.Answers(0)
            unitGroup.Questions.Add(unitType)
            ' Filtering the same unit again must now hide the roller catch the first pass showed.
            filter.Filter(unit)
            Assert.False(rollerCatch.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub TheHardwareFilterHidesAHandleLocationTooHighForAShortVivanteCasement()
        ' A fresh factory and filter for this test; nothing is shared with the other hardware
        ' tests.
        Dim filter = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1005", "WindowQuestionFiltering_Hardware_Accessories", 0), WeltaRia.PKLibrary.WindowQuestionFiltering_Hardware_Accessories)
        ' Attribute group 451 gets two rows whose text matches the two handle location answers. A
        ' doubled quote inside a VB string literal is one quote character, so the SQL text holds a
        ' single inch mark.
        Using database As New LocalDatabase("INSERT INTO AttributesGroup VALUES (451, 0)",
                                            "INSERT INTO Attributes VALUES (451, 'VV1', 'Low - 18 1/2"" From Bottom of Sash', '', 'True', '2000-01-01')",
                                            "INSERT INTO Attributes VALUES (451, 'VV1', 'Medium - 28 5/16"" From Bottom of Sash', '', 'True', '2000-01-01')")
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            asUnit.DataAccess = database.Open()
            Dim tree As New System.Data.DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Casement", 0)
            asUnit.LibraryObject = New VSALibrary With {.DataAccess = asUnit.DataAccess, .PropertyBag = New System.Collections.Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
            asUnit.PropertyBag = New System.Collections.Hashtable
            ' The series is the window set's, as the data load and a saved set give it; the unit carries none of its own.
            Dim windowset As New Windowset With {.Name = "Casement", .DisplayName = "Casement", .SeriesName = "Vivante Windows and Doors"}
            windowset.Windows.Add(unit)
            asUnit.ParentWindowset = windowset
            ' The height of 60 is the input the handle location check works from.
            asUnit.Height = 60
            Dim hardware As New QuestionGroup With {.BackendName = "Hardware-Accessories"}
            ' The question starts with no current answer and the two answers added below.
            Dim location As New Question With {.BackendName = "Window Handle Location", .QuestionType = QuestionTypes.Standard_Question}
            ' The answers as the PK's own checks name them (CSSharedFunctions, WindowQuestionFiltering_Hardware_Accessories: "... From Bottom of Sash").
            location.Answers.Add(New Answer With {.BackendName = "Low - 18 1/2"" From Bottom of Sash"})
            ' The second answer is the one the sash height rules out.
            location.Answers.Add(New Answer With {.BackendName = "Medium - 28 5/16"" From Bottom of Sash"})
            hardware.Questions.Add(location)
            asUnit.QuestionGroups.Add(hardware)

            ' The full Filter entry point is used here, not a single check.
            filter.Filter(unit)

            ' 60 high: the middle of the sash is 24 above the hinge cut-out, under the medium handle's 29 13/16.
            Assert.True(location.Visible)
            ' The question stays shown, and of its answers only the first remains visible.
            Assert.True(location.Answers(0).Visible)
            Assert.False(location.Answers(1).Visible)
        End Using
    End Sub

    <Fact>
    Public Sub TheHardwareFilterTranslatesA54LockToThe54InchLockHeight()
        ' Same filter as the other hardware tests, on a unit with no attribute rows.
        Dim filter = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1005", "WindowQuestionFiltering_Hardware_Accessories", 0), WeltaRia.PKLibrary.WindowQuestionFiltering_Hardware_Accessories)
        Using database As New LocalDatabase()
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            asUnit.DataAccess = database.Open()
            Dim tree As New System.Data.DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Casement", 0)
            asUnit.LibraryObject = New VSALibrary With {.DataAccess = asUnit.DataAccess, .PropertyBag = New System.Collections.Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
            asUnit.PropertyBag = New System.Collections.Hashtable
            Dim windowset As New Windowset With {.Name = "Casement", .DisplayName = "Casement"}
            windowset.Windows.Add(unit)
            asUnit.ParentWindowset = windowset
            asUnit.SeriesName = "Classic Series"
            ' An order translated from PK version 13: the "54 Lock" answer moves to the lock height.
            Dim unitGroup As New QuestionGroup With {.BackendName = "Unit"}
            ' The helper's string value "13" is what marks the order as translated.
            unitGroup.Questions.Add(New Question With {.BackendName = "Translate Helper", .QuestionType = QuestionTypes.StringQuestion, .CurrentStringValue = "13"})
            asUnit.QuestionGroups.Add(unitGroup)
            Dim hardware As New QuestionGroup With {.BackendName = "Hardware-Accessories"}
            ' "54 Lock" is answered "Yes", taken from its own answer list.
            Dim lock54 As New Question With {.BackendName = "54 Lock", .QuestionType = QuestionTypes.Standard_Question}
            lock54.Answers.Add(New Answer With {.BackendName = "Yes", .Visible = True})
            lock54.CurrentAnswer = lock54.Answers(0)
            hardware.Questions.Add(lock54)
            ' The answers as the PK's own checks name them (WindowQuestionFiltering_Hardware_Accessories, BillOfMaterials_Hardware_Misc: "54"" Lock Height").
            Dim lockHeight As New Question With {.BackendName = "Lock Height", .QuestionType = QuestionTypes.Standard_Question, .Visible = True}
            lockHeight.Answers.Add(New Answer With {.BackendName = "Standard", .Visible = True})
            lockHeight.Answers.Add(New Answer With {.BackendName = "54"" Lock Height", .Visible = True})
            lockHeight.CurrentAnswer = lockHeight.Answers(0)
            hardware.Questions.Add(lockHeight)
            asUnit.QuestionGroups.Add(hardware)

            ' One Filter call both reads "54 Lock" and moves Lock Height.
            filter.Filter(unit)

            ' The name compared holds one quote character after 54, matching the answer added
            ' above.
            Assert.Equal("54"" Lock Height", lockHeight.CurrentAnswer.BackendName)
        End Using
    End Sub

    <Fact>
    Public Sub ThePerformanceFilterHidesAnOtherShapesRatingsButShowsItsDescription()
        ' Library 1001 supplies the performance filter.
        Dim filter = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1001", "WindowQuestionFiltering_Performance", 0), WeltaRia.PKLibrary.WindowQuestionFiltering_Performance)
        Using database As New LocalDatabase()
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            asUnit.DataAccess = database.Open()
            Dim tree As New System.Data.DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            ' The product tree names the unit "Other", the same name as its window set.
            tree.Rows.Add("Other", 0)
            asUnit.LibraryObject = New VSALibrary With {.DataAccess = asUnit.DataAccess, .PropertyBag = New System.Collections.Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
            asUnit.PropertyBag = New System.Collections.Hashtable
            Dim windowset As New Windowset With {.Name = "Other", .DisplayName = "Other"}
            windowset.Windows.Add(unit)
            asUnit.ParentWindowset = windowset
            asUnit.SeriesName = "Classic Series"
            ' The unit gets an empty dimension list rather than none.
            asUnit.Dimensions = New DimensionList
            Dim performance As New QuestionGroup With {.BackendName = "Performance"}
            ' The rating starts visible on "Standard"; the description starts hidden.
            Dim rating As New Question With {.BackendName = "Performance", .QuestionType = QuestionTypes.Standard_Question, .Visible = True}
            rating.Answers.Add(New Answer With {.BackendName = "Standard", .Visible = True})
            rating.CurrentAnswer = rating.Answers(0)
            Dim description As New Question With {.BackendName = "Other Performance Description", .QuestionType = QuestionTypes.TextBox, .Visible = False}
            performance.Questions.Add(rating)
            performance.Questions.Add(description)
            ' The stored rating information starts as an empty string.
            performance.Questions.Add(New Question With {.BackendName = "Rating and Certification Info", .QuestionType = QuestionTypes.TextBox, .CurrentStringValue = ""})
            asUnit.QuestionGroups.Add(performance)

            ' The performance check is called directly instead of through a general Filter method.
            filter.QuestionFilters_Performance(unit)

            Assert.False(rating.Visible)
            ' The ratings question is hidden while the free-text description is shown.
            Assert.True(description.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub TheUnitFilterOffersAnEntryDoorKitOnlyItsDoorPartTypes()
        ' No factory here: the filter is reached only through the unit's library, by ID 1003 and
        ' class name.
        Using database As New LocalDatabase()
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            ' The unit as the data access hands it out: its library and its product tree's name.
            asUnit.DataAccess = database.Open()
            Dim tree As New System.Data.DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Entry Door", 0)
            asUnit.LibraryObject = New VSALibrary With {.DataAccess = asUnit.DataAccess, .PropertyBag = New System.Collections.Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
            asUnit.PropertyBag = New System.Collections.Hashtable
            asUnit.SeriesName = "Classic Series"
            Dim windowset As New Windowset With {.Name = "Entry Door", .DisplayName = "Entry Door"}
            windowset.Windows.Add(unit)
            asUnit.ParentWindowset = windowset
            ' These groups are added empty, so each exists by name when the unit filter looks them
            ' up.
            For Each name In {"Display", "Lineal-Bulk Parts", "myQ Pet Portal", "myQ Pet Portal Site Verification"}
                asUnit.QuestionGroups.Add(New QuestionGroup With {.BackendName = name})
            Next
            Dim unitGroup As New QuestionGroup With {.BackendName = "Unit"}
            ' "Component Part Kit" is the unit type that turns the unit into a kit.
            Dim unitType As New Question With {.BackendName = "Unit Type", .QuestionType = QuestionTypes.Standard_Question, .Visible = True}
            unitType.Answers.Add(New Answer With {.BackendName = "Component Part Kit", .Visible = True})
            unitType.CurrentAnswer = unitType.Answers(0)
            ' The part type starts hidden, with four answers that all start visible.
            Dim partType As New Question With {.BackendName = "Component Part Type", .QuestionType = QuestionTypes.Standard_Question, .Visible = False}
            For Each name In {"Deadbolt", "Door Hinges", "PDL Kit", "Hardware"}
                partType.Answers.Add(New Answer With {.BackendName = name, .Visible = True})
            Next
            unitGroup.Questions.Add(unitType)
            unitGroup.Questions.Add(partType)
            asUnit.QuestionGroups.Add(unitGroup)

            ' As the grille rating script runs it: by library ID and class name, through the unit's library.
            asUnit.LibraryObject.RunPKLibraryClassFunction(1003, "WindowQuestionFiltering_Unit", "QuestionFilters_Unit", New Object() {unit})

            ' The question that started hidden must now be shown.
            Assert.True(partType.Visible)
            ' Where and Select keep the order the answers were added, so the expected array lists
            ' them in that order; the last two answers end up hidden.
            Assert.Equal({"Deadbolt", "Door Hinges"}, partType.Answers.Where(Function(a) a.Visible).Select(Function(a) a.BackendName).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub TheGrilleFilterPlacesAHungUnitsPanesByHeightAndSideBySidePanesByWidth()
        Using database As New LocalDatabase()
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            asUnit.DataAccess = database.Open()
            ' This library has no PropertyBag and no product tree; the location call reads only
            ' the unit and its glass.
            asUnit.LibraryObject = New VSALibrary With {.DataAccess = asUnit.DataAccess}
            ' The window set's name and the unit's short description both say "Double Hung".
            asUnit.ParentWindowset = New Windowset With {.Name = "Double Hung"}
            asUnit.ShortDescription = "Double Hung"
            ' Both panes start at x 0; the upper one sits 30 higher than the lower.
            Dim upper As New Glass With {.StartX = 0, .StartY = 30}, lower As New Glass With {.StartX = 0, .StartY = 0}
            asUnit.glass.Add(upper)
            asUnit.glass.Add(lower)
            ' As the bills of materials ask for it: by library ID and class name.
            Dim locate = Function(pane As Glass) CType(asUnit.LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GetGlassLocation", New Object() {unit, pane}), Location)

            ' Each locate call runs the grid filter of library 1008 with the unit and one pane,
            ' then casts the result to Location; the pane at y 30 is the top and the pane at y 0
            ' the bottom.
            Assert.Equal({Location.Top, Location.Bottom}, {locate(upper), locate(lower)})

            ' Side by side, the panes are ranked by their left edges: of two, the right one is the center.
            asUnit.ShortDescription = "Casement"
            ' Only the description changes; the window set keeps its name. The upper pane moves to
            ' x 20 at y 0, so both panes now share a height and differ only in x.
            upper.StartX = 20 : upper.StartY = 0
            ' The pane at x 0 ranks left and the pane at x 20 right, giving LeftCenter and Center.
            Assert.Equal({Location.LeftCenter, Location.Center}, {locate(lower), locate(upper)})
        End Using
    End Sub

    ''' <summary>A bar's outline from (x1, y1) to (x2, y2), one unit wide.</summary>
    Private Shared Function Bar(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single) As GrilleBar
        ' A full bar whose draw line runs from the first point to the second.
        Dim oBar As New GrilleBar(GrilleBarTypes.FullBar) With {.DrawStartX = x1, .DrawStartY = y1, .DrawEndX = x2, .DrawEndY = y2}
        ' A vertical bar (equal x) is widened by 0.5 on each side in x. Any other bar, slanted
        ' ones included, is widened by 0.5 in y.
        Dim w As Single = If(x1 = x2, 0.5F, 0), h As Single = If(x1 = x2, 0, 0.5F)
        ' The four segments trace a closed outline: one long side, the far end cap, the other long
        ' side back, then the near end cap. For example, Bar(15, 0, 15, 40) outlines x 14.5 to
        ' 15.5 and y 0 to 40.
        oBar.GrilleBarSegments.AddLineSegment(x1 - w, y1 - h, x2 - w, y2 - h)
        oBar.GrilleBarSegments.AddLineSegment(x2 - w, y2 - h, x2 + w, y2 + h)
        oBar.GrilleBarSegments.AddLineSegment(x2 + w, y2 + h, x1 + w, y1 + h)
        oBar.GrilleBarSegments.AddLineSegment(x1 + w, y1 + h, x1 - w, y1 - h)
        Return oBar
    End Function

    <Fact>
    Public Sub TheGridFilterCountsFourLitesWhereTwoBarsCross()
        ' The grid filter of library 1008 is taken straight from the factory here, not through a
        ' unit's library.
        Dim filter = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1008", "GrilleAppQuestionFiltering_Grids", 0), WeltaRia.PKLibrary.GrilleAppQuestionFiltering_Grids)
        Dim pane As New Glass With {.Width = 30, .Height = 40}
        ' The pane's outline runs from (0, 0) around to (0, 0), matching its Width of 30 and
        ' Height of 40.
        pane.DOSegments.AddLineSegment(0, 0, 0, 40)
        pane.DOSegments.AddLineSegment(0, 40, 30, 40)
        pane.DOSegments.AddLineSegment(30, 40, 30, 0)
        pane.DOSegments.AddLineSegment(30, 0, 0, 0)
        ' The pane carries a "Number of Lites" question of its own.
        pane.Questions.Add(New Question With {.BackendName = "Number of Lites"})
        ' The unit matches the pane's size, and the pane is its only glass.
        Dim unit As New Window With {.Width = 30, .Height = 40}
        unit.glass.Add(pane)
        unit.Grillepattern = New clsGrillePattern
        ' A vertical bar at x 15 and a horizontal bar at y 20 both span the whole pane and cross
        ' at (15, 20), leaving four 15 by 20 panes.
        unit.Grillepattern.GrilleBars.Add(Bar(15, 0, 15, 40))
        unit.Grillepattern.GrilleBars.Add(Bar(0, 20, 30, 20))
        ' The three counts are passed ByRef and start at 0; the filter writes the results into
        ' them.
        Dim total, rectangles, shapes As Integer

        filter.GetABLiteCountInformation(unit, total, rectangles, shapes)

        ' The bars are cut where they cross, so the four panes between them are four rectangle lites.
        Assert.Equal({4, 4, 0}, {total, rectangles, shapes})
    End Sub

    <Fact>
    Public Sub TheGridFilterCountsNoLitesOnAHalfCircleWithoutAGrillePattern()
        Dim filter = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1008", "GrilleAppQuestionFiltering_Grids", 0), WeltaRia.PKLibrary.GrilleAppQuestionFiltering_Grids)
        ' A half circle 30 wide and 15 high, with no glass and no grille pattern set.
        Dim unit As New Window With {.Width = 30, .Height = 15, .WindowType = WindowTypes.halfCircle}
        Dim total, rectangles, shapes As Integer

        filter.GetABLiteCountInformation(unit, total, rectangles, shapes)

        ' All three counts stay at 0.
        Assert.Equal({0, 0, 0}, {total, rectangles, shapes})
    End Sub

    <Fact>
    Public Sub TheUnitFilterGivesTheGroupsOtherUnitsTheFirstUnitsFrameThickness()
        Using database As New LocalDatabase()
            Dim group As New WindowGroup
            ' The window set is registered with its group and points back to it, so each unit's
            ' set leads to the same group.
            Dim windowset As New Windowset With {.Name = "Sliding Patio Door", .DisplayName = "Sliding Patio Door", .ParentWindowGroup = group}
            group.WindowSets.Add(windowset)
            Dim tree As New System.Data.DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Sliding Patio Door", 0)
            ' One library and one connection serve both units, unlike the tests that give each
            ' unit its own.
            Dim library As New VSALibrary With {.DataAccess = database.Open(), .PropertyBag = New System.Collections.Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
            ' Two 2 1/4" panel doors of the group, the first with a 2 1/4" frame, the second with a 1 3/4" one.
            Dim thickness As New List(Of Question)
            ' The first unit gets a 2 1/4" frame and the second a 1 3/4" one; the loop order fixes
            ' which unit is first in the window set.
            For Each frame In {"2 1/4""", "1 3/4"""}
                Dim unit As New Window
                Dim asUnit As AWindow = unit
                asUnit.DataAccess = library.DataAccess
                asUnit.LibraryObject = library
                asUnit.PropertyBag = New System.Collections.Hashtable
                asUnit.SeriesName = "Classic Series"
                ' Adding the unit to the shared window set places it after any unit added before
                ' it.
                windowset.Windows.Add(unit)
                asUnit.ParentWindowset = windowset
                For Each name In {"Display", "Lineal-Bulk Parts", "myQ Pet Portal", "myQ Pet Portal Site Verification"}
                    asUnit.QuestionGroups.Add(New QuestionGroup With {.BackendName = name})
                Next
                Dim unitGroup As New QuestionGroup With {.BackendName = "Unit"}
                ' Each entry is "question|answer"; both units are complete units with 2 1/4"
                ' panels.
                For Each question In {"Unit Type|Complete Unit", "Panel Thickness|2 1/4"""}
                    ' Split is called once for the name (index 0) and once for the answer (index
                    ' 1).
                    Dim q As New Question With {.BackendName = question.Split("|"c)(0), .QuestionType = QuestionTypes.Standard_Question, .Visible = True}
                    q.Answers.Add(New Answer With {.BackendName = question.Split("|"c)(1), .Visible = True})
                    q.CurrentAnswer = q.Answers(0)
                    unitGroup.Questions.Add(q)
                Next
                Dim frameThickness As New Question With {.BackendName = "Frame Thickness", .QuestionType = QuestionTypes.Standard_Question, .Visible = True}
                For Each answer In {"1 3/4""", "2 1/4"""}
                    frameThickness.Answers.Add(New Answer With {.BackendName = answer, .Visible = True})
                Next
                ' Answers is indexed by answer name here, so the current answer is the one whose
                ' name equals this unit's frame value.
                frameThickness.CurrentAnswer = frameThickness.Answers(frame)
                unitGroup.Questions.Add(frameThickness)
                ' The list keeps each unit's Frame Thickness question in unit order, so index 1 is
                ' the second unit's.
                thickness.Add(frameThickness)
                asUnit.QuestionGroups.Add(unitGroup)
            Next

            ' As the grille rating script runs it, on the first unit.
            library.RunPKLibraryClassFunction(1003, "WindowQuestionFiltering_Unit", "QuestionFilters_Unit", New Object() {windowset.Windows(0)})

            ' Only the second unit is checked: its 1 3/4" frame has taken the first unit's 2 1/4".
            Assert.Equal("2 1/4""", thickness(1).CurrentAnswerBackendName)
            ' The copied answer is also locked.
            Assert.True(thickness(1).Locked)
        End Using
    End Sub

    ''' <summary>A unit alone in its window set and group, in a wrapping; answers are "group|question|answer", the wrapping's in "Casing-Jambs-Trim".</summary>
    Private Shared Function WrappedUnit(ByVal database As LocalDatabase, ByVal windowsetName As String, ByVal series As String, ByVal unitAnswers As String(), ByVal wrappingAnswers As String()) As AWindow
        ' Each call opens a new connection on the shared database and builds its own library,
        ' group, window set and wrapping.
        Dim unit As New Window
        Dim asUnit As AWindow = unit
        asUnit.DataAccess = database.Open()
        Dim tree As New System.Data.DataTable
        tree.Columns.Add("NAME")
        tree.Columns.Add("PARENT", GetType(Integer))
        ' The product tree's single row takes the window set's name.
        tree.Rows.Add(windowsetName, 0)
        asUnit.LibraryObject = New VSALibrary With {.DataAccess = asUnit.DataAccess, .PropertyBag = New System.Collections.Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
        asUnit.PropertyBag = New System.Collections.Hashtable
        asUnit.SeriesName = series
        ' A fresh group and window set hold only this unit.
        Dim group As New WindowGroup
        Dim windowset As New Windowset With {.Name = windowsetName, .DisplayName = windowsetName, .ParentWindowGroup = group}
        group.WindowSets.Add(windowset)
        windowset.Windows.Add(unit)
        asUnit.ParentWindowset = windowset
        ' The wrapping holds the unit and the unit points back to it, so the wrapping can be
        ' reached from the unit.
        Dim wrapping As New VSAWrapping
        wrapping.Windows.Add(unit)
        asUnit.ParentWrapping = wrapping
        ' The unit's own answers come first, followed by the wrapping answers, each prefixed with
        ' the Casing-Jambs-Trim group.
        For Each answer In unitAnswers.Concat(wrappingAnswers.Select(Function(a) "Casing-Jambs-Trim|" & a))
            Dim parts = answer.Split("|"c)
            ' An answer goes to the unit's groups when it is one of the strings passed in
            ' unitAnswers; otherwise it goes to the wrapping's groups.
            Dim groups As QuestionGroupList = If(unitAnswers.Contains(answer), asUnit.QuestionGroups, wrapping.QuestionGroups)
            ' The indexer yields Nothing for a missing group name, so a group is created the first
            ' time it is named and reused for later questions.
            If groups(parts(0)) Is Nothing Then groups.Add(New QuestionGroup With {.BackendName = parts(0)})
            ' Each question is visible and gets its answer only as CurrentAnswer; its Answers list
            ' stays empty.
            groups(parts(0)).Questions.Add(New Question With {.BackendName = parts(1), .Visible = True, .CurrentAnswer = New Answer With {.BackendName = parts(2)}})
        Next
        Return unit
    End Function

    ''' <summary>Runs one of the casing filter's (PK 1007) checks on a unit's wrapping and sub mull group, as the filter's Validate does.</summary>
    Private Shared Sub RunCasingCheck(ByVal check As String, ByVal unit As AWindow, ByVal question As Question, ParamArray series As Object())
        ' The filter is typed Object, and a fresh factory is made for each check.
        Dim filter As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1007", "WrappingQuestionFiltering_Casing", 0)
        ' The private method is found by name among non-public instance methods. Its arguments are
        ' the wrapping, the unit's SMG from MullHelpers, any series arguments, then the question.
        ' A count that does not match the method's parameters makes Invoke throw
        ' TargetParameterCountException, and any error inside the check arrives wrapped in
        ' TargetInvocationException.
        filter.GetType().GetMethod(check, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(filter,
            New Object() {unit.ParentWrapping, WeltaRia.PKLibrary.MullHelpers.GetSMGFromWindow(unit)}.Concat(series).Concat({question}).ToArray())
    End Sub

    <Fact>
    Public Sub TheCasingFilterOffersAModernTrimExtensionJambToAWalkOutCasementBow()
        Using database As New LocalDatabase()
            ' The wrapping's walk-out head and seat board, and a jamb 2" deeper than its base.
            Dim unit = WrappedUnit(database, "Casement Bow", "Ultra Series", {"Unit|Unit Type|Complete Unit"},
                                   {"Head and Seat Board|Walk Out", "Jamb Base|4 9/16""", "Jamb Depth|6 9/16"""})
            ' The question starts hidden, so a visible result comes from the check.
            Dim modernTrim As New Question With {.BackendName = "Modern Trim Extension Jamb", .Visible = False}

            ' The series name is passed as the one extra argument between the SMG and the
            ' question.
            RunCasingCheck("Validate_ModernTrimExtensionJamb", unit, modernTrim, "Ultra Series")

            Assert.True(modernTrim.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub TheCasingFilterHidesOffsetJambsFromAPushOutWithARecessedHeadRetractableScreen()
        Using database As New LocalDatabase()
            ' On the unit: a push out model, a retractable screen, and the recessed head location
            ' answered "Yes". On the wrapping: only the jamb depth.
            Dim unit = WrappedUnit(database, "Casement", "Classic Series",
                                   {"Unit|Unit Type|Complete Unit", "Unit|Model|Push Out", "Hardware-Accessories|Screen|Retractable Screen",
                                    "Hardware-Accessories|Retractable Screen with Recessed Head Location|Yes"}, {"Jamb Depth|6 9/16"""})
            ' Offset Jambs starts visible, so a hidden result comes from the check.
            Dim offsetJambs As New Question With {.BackendName = "Offset Jambs", .Visible = True}

            ' No series argument is passed, so the call carries the wrapping, the SMG and the
            ' question only.
            RunCasingCheck("Validate_OffsetJambsQuestion", unit, offsetJambs)

            Assert.False(offsetJambs.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub TheCasingFilterHidesTheExteriorCasingOfAClassicRectangle()
        Using database As New LocalDatabase()
            ' A rectangle: the unit holds no "Frame Radius" dimension.
            Dim unit = WrappedUnit(database, "Casement", "Classic Series", {"Unit|Unit Type|Complete Unit"}, {"Jamb Depth|4 9/16"""})
            unit.Dimensions = New DimensionList
            ' The casing question starts visible, with a visible "No Casing" answer.
            Dim casing As New Question With {.BackendName = "Exterior Casing Accessories", .Visible = True}
            casing.Answers.Add(New Answer With {.BackendName = "No Casing", .Visible = True})

            ' The series is passed as the extra argument.
            RunCasingCheck("Validate_CasingQuestion", unit, casing, "Classic Series")

            Assert.False(casing.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ADealerSeesTheApproverOfAnApprovedWoodPartRadius()
        ' The unit filter of library 1003, kept as Object; its private approval methods are
        ' invoked by reflection.
        Dim filter As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1003", "WindowQuestionFiltering_Unit", 0)
        Dim unit As New Window
        Dim asUnit As AWindow = unit
        ' Both component part questions are answered "Yes"; no user object is set on the unit.
        asUnit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Component Parts"})
        For Each question In {"For Radius/Geometric Unit", "WoodPart Radius/Geo Approval"}
            asUnit.QuestionGroups("Component Parts").Questions.Add(New Question With {.BackendName = question, .Visible = True, .CurrentAnswer = New Answer With {.BackendName = "Yes"}})
        Next
        Dim approvedBy As New Question With {.BackendName = "WoodPart Radius/Geo Approved By"}
        ' Six positional arguments: the unit, the approval question, the approver, then three
        ' questions the test does not check.
        Dim radius As Object() = {unit, asUnit.QuestionGroups("Component Parts").Questions("WoodPart Radius/Geo Approval"), approvedBy, New Question, New Question, New Question}

        ' A user without internal options, the radius approved: the approver shows, locked.
        filter.GetType().GetMethod("FilterWoodPartRadiusApproval", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(filter, radius)
        ' AndAlso requires the approver to be both shown and locked.
        Assert.True(approvedBy.Visible AndAlso approvedBy.Locked)
    End Sub

    <Fact>
    Public Sub ADealerSeesTheApproverOfACustomWoodPartProfile()
        Dim filter As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1003", "WindowQuestionFiltering_Unit", 0)
        Dim unit As New Window
        Dim asUnit As AWindow = unit
        asUnit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Component Parts"})
        ' The component profile is answered "Not Listed / Custom".
        asUnit.QuestionGroups("Component Parts").Questions.Add(New Question With {.BackendName = "Component Profile", .Visible = True, .CurrentAnswer = New Answer With {.BackendName = "Not Listed / Custom"}})
        Dim approvedBy As New Question With {.BackendName = "Custom WoodPart Profile Approved By"}
        ' Twelve positional arguments, with the approver in the sixth place; the rest are
        ' questions the test does not check.
        Dim profile As Object() = {unit, asUnit.QuestionGroups("Component Parts").Questions("Component Profile"), New Question, New Question, New Question, approvedBy, New Question, New Question, New Question, New Question, New Question, New Question}

        ' A user without internal options, the profile custom: the approver shows, locked.
        filter.GetType().GetMethod("FilterCustomWoodPartProfileApproval", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(filter, profile)
        Assert.True(approvedBy.Visible AndAlso approvedBy.Locked)
    End Sub

    <Fact>
    Public Sub AnInternalUserGetsNoApproverStampOnACustomWoodPartSpeciesUntilItIsApproved()
        Dim filter As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1003", "WindowQuestionFiltering_Unit", 0)
        Dim unit As New Window
        Dim asUnit As AWindow = unit
        ' This unit has a user object with Manufacturer set, unlike the dealer tests, which set
        ' none.
        asUnit.UserObject = New ZALDETIA.User.clsUser With {.Manufacturer = True}
        asUnit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Component Parts"})
        ' The approval starts hidden and unanswered.
        Dim approval As New Question With {.BackendName = "Custom WoodPart Species Approval", .Visible = False}
        asUnit.QuestionGroups("Component Parts").Questions.Add(New Question With {.BackendName = "Species", .Visible = True, .CurrentAnswer = New Answer With {.BackendName = "Custom"}})
        asUnit.QuestionGroups("Component Parts").Questions.Add(approval)
        Dim approvedBy As New Question With {.BackendName = "Custom WoodPart Species Approved By", .Visible = False}
        Dim vendor As New Question With {.BackendName = "Custom WoodPart Species Vendor", .Visible = False}
        ' Ten positional arguments: the unit, the species, the approval, the approver, a
        ' placeholder, the vendor, then four placeholders.
        Dim species As Object() = {unit, asUnit.QuestionGroups("Component Parts").Questions("Species"), approval, approvedBy, New Question, vendor, New Question, New Question, New Question, New Question}

        ' The species custom, the approval not yet answered: the approval shows, no approver is stamped.
        filter.GetType().GetMethod("FilterCustomWoodPartSpeciesApproval", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(filter, species)
        Assert.True(approval.Visible)
        ' Neither the approver nor the vendor is shown.
        Assert.False(approvedBy.Visible OrElse vendor.Visible)
        ' The approver's text must be empty, not merely hidden.
        Assert.Equal("", approvedBy.CurrentStringValue)
    End Sub

    <Fact>
    Public Sub ADealerSeesTheApproverOfAnApprovedAluminumExtrusionRadius()
        Dim filter As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1003", "WindowQuestionFiltering_Unit", 0)
        Dim unit As New Window
        Dim asUnit As AWindow = unit
        ' Same pattern as the wood part radius, under the "Extrusion Component Parts" group, with
        ' both questions answered "Yes".
        asUnit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Extrusion Component Parts"})
        For Each question In {"Radius", "Aluminum Extrusion Radius Approval"}
            asUnit.QuestionGroups("Extrusion Component Parts").Questions.Add(New Question With {.BackendName = question, .Visible = True, .CurrentAnswer = New Answer With {.BackendName = "Yes"}})
        Next
        Dim approvedBy As New Question With {.BackendName = "Aluminum Extrusion Radius Approved By"}
        ' Six positional arguments: the unit, the approval, the approver, then three questions the
        ' test does not check.
        Dim radius As Object() = {unit, asUnit.QuestionGroups("Extrusion Component Parts").Questions("Aluminum Extrusion Radius Approval"), approvedBy, New Question, New Question, New Question}

        ' A user without internal options, the radius approved: the approver shows, locked.
        filter.GetType().GetMethod("FilterAluminumExtrusionRadiusApproval", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(filter, radius)
        Assert.True(approvedBy.Visible AndAlso approvedBy.Locked)
    End Sub

    <Fact>
    Public Sub ADealerSeesTheApproverOfACustomStileOnASlidingDoorWithoutGlassSubUnits()
        Dim filter As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1003", "WindowQuestionFiltering_Unit", 0)
        Dim unit As New Window
        Dim asUnit As AWindow = unit
        ' The window set's name is the only window set data the check gets; the unit has no glass.
        asUnit.ParentWindowset = New Windowset With {.Name = "Sliding Patio Door"}
        asUnit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Unit"})
        ' "Specify Stiles" as the panel style and "Yes" for the custom stile/rail approval.
        For Each question In {"Panel Style|Specify Stiles", "Custom Stile/Rail Approval|Yes"}
            asUnit.QuestionGroups("Unit").Questions.Add(New Question With {.BackendName = question.Split("|"c)(0), .Visible = True, .CurrentAnswer = New Answer With {.BackendName = question.Split("|"c)(1)}})
        Next
        Dim approvedBy As New Question With {.BackendName = "Custom Stile/Rail Approved By"}
        ' Nine positional arguments, with the approval second and the approver third.
        Dim stileRail As Object() = {unit, asUnit.QuestionGroups("Unit").Questions("Custom Stile/Rail Approval"), approvedBy, New Question, New Question, New Question, New Question, New Question, New Question}

        ' A unit with no glass sub-unit to read rails from, its panel style specified: the approver shows, locked.
        filter.GetType().GetMethod("FilterCustomStileRailApproval", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(filter, stileRail)
        Assert.True(approvedBy.Visible AndAlso approvedBy.Locked)
    End Sub

    <Fact>
    Public Sub ADealerSeesTheApproverOfGlassShippedLooseOnceTheShipLooseApprovalIsYes()
        ' The glass filter of library 1004.
        Dim filter As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1004", "WindowQuestionFiltering_Glass", 0)
        Dim unit As New Window
        Dim asUnit As AWindow = unit
        asUnit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Glass"})
        ' Glass is to be shipped loose.
        asUnit.QuestionGroups("Glass").Questions.Add(New Question With {.BackendName = "Ship Glass Loose", .Visible = True, .CurrentAnswer = New Answer With {.BackendName = "Yes"}})
        ' Only internal users see the approval question; a dealer is shown its result.
        Dim approval As New Question With {.BackendName = "Ship Glass Loose Approval", .Visible = False, .CurrentAnswer = New Answer With {.BackendName = "Yes"}}
        asUnit.QuestionGroups("Glass").Questions.Add(approval)
        Dim approvedBy As New Question With {.BackendName = "Ship Glass Loose Approved By"}

        ' Five positional arguments: the unit, the approval, the approver, then two questions the
        ' test does not check.
        filter.GetType().GetMethod("FilterShipGlassLooseApproval", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(filter, New Object() {unit, approval, approvedBy, New Question, New Question})
        Assert.True(approvedBy.Visible AndAlso approvedBy.Locked)
    End Sub

    <Fact>
    Public Sub TheCasingFilterFillsTheCsaS119RatingFromItsOwnPlaceInTheStoredList()
        Using database As New LocalDatabase()
            ' No wrapping answers; only the unit type is set.
            Dim unit = WrappedUnit(database, "Casement", "Classic Series", {"Unit|Unit Type|Complete Unit"}, {})
            Dim performance As New QuestionGroup With {.BackendName = "Overall Performance"}
            ' Three string questions; the two rating questions start empty.
            For Each name In {"Rating and Certification Info", "CSA A440 S1-17", "CSA A440 S1-19"}
                performance.Questions.Add(New Question With {.BackendName = name, .QuestionType = QuestionTypes.StringQuestion})
            Next
            ' Positions 0 to 25 of the stored list, each holding its own index.
            performance.Questions("Rating and Certification Info").CurrentStringValue = String.Join(",", Enumerable.Range(0, 26))
            ' The casing filter of library 1007, called with the wrapping, the SMG and the
            ' performance group, and no series argument.
            Dim filter As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1007", "WrappingQuestionFiltering_Casing", 0)

            filter.GetType().GetMethod("FilterOverallPerformance", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(filter,
                New Object() {unit.ParentWrapping, WeltaRia.PKLibrary.MullHelpers.GetSMGFromWindow(unit), performance})

            ' Because each position holds its own index, the results show the S1-17 rating is read
            ' from position 16 and the S1-19 rating from position 25.
            Assert.Equal("16", performance.Questions("CSA A440 S1-17").CurrentStringValue)
            Assert.Equal("25", performance.Questions("CSA A440 S1-19").CurrentStringValue)
        End Using
    End Sub

    <Fact>
    Public Sub AnImpactRatedSmallForgentPictureIsOfferedOnlyItsOwnLaminatedGlass()
        Using database As New LocalDatabase()
            ' The unit is answered on the impact rating and sized 30 wide by 60 high.
            Dim unit = WrappedUnit(database, "CS/AW Picture", "Forgent Series", {"Performance|Performance|Impact Missile D - Zone 4"}, {})
            unit.Width = 30
            unit.Height = 60
            Dim filter As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1004", "WindowQuestionFiltering_Glass", 0)
            ' Each call checks one laminated glass type for this unit and converts the returned
            ' object to Boolean.
            Dim visible = Function(glassType As String) CBool(filter.GetType().GetMethod("LamiTypeVisible", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(filter, New Object() {unit, glassType}))

            Assert.True(visible("Lami85"))
            ' Of the two laminated types, only the first is offered.
            Assert.False(visible("Lami80"))
        End Using
    End Sub

    ''' <summary>
    ''' The series a stand-alone component part of that window set is offered after the unit filter (PK 1003) runs: the
    ''' Classic Series and the first of its products chosen, the part's further questions those named.
    ''' </summary>
    Private Shared Function OfferedComponentSeries(ByVal database As LocalDatabase, ByVal windowsetName As String, ByVal products As String(), ByVal questions As String()) As String()
        ' The series is answered "Classic Series" and the product is the first entry of products,
        ' so products needs at least one entry or the indexing throws.
        Dim unit = WrappedUnit(database, windowsetName, "Classic Series", {"Component Parts|Component Series|Classic Series", "Component Parts|Component Product|" & products(0)}, {})
        ' These groups are added empty so the unit filter finds each of them by name.
        For Each name In {"Display", "Unit", "Lineal-Bulk Parts", "myQ Pet Portal", "myQ Pet Portal Site Verification", "Complementary Parts", "Additional Items"}
            unit.QuestionGroups.Add(New QuestionGroup With {.BackendName = name})
        Next
        Dim parts = unit.QuestionGroups("Component Parts")
        Dim series = parts.Questions("Component Series")
        ' Four series answers, the first being "*All"; all start visible.
        For Each name In {"*All", "Classic Series", "Forgent Series", "Ultra Series"}
            series.Answers.Add(New Answer With {.BackendName = name, .Visible = True})
        Next
        For Each name In products
            parts.Questions("Component Product").Answers.Add(New Answer With {.BackendName = name, .Visible = True})
        Next
        ' The further questions start hidden.
        For Each name In questions
            parts.Questions.Add(New Question With {.BackendName = name, .Visible = False})
        Next
        ' The library's bag is replaced with what the database's QueryCache returns when given the
        ' current bag.
        unit.LibraryObject.PropertyBag = database.QueryCache(unit.LibraryObject.PropertyBag)

        unit.LibraryObject.RunPKLibraryClassFunction(1003, "WindowQuestionFiltering_Unit", "QuestionFilters_Unit", New Object() {unit})

        ' Returns the names of the series still visible, in the order they were added.
        Return series.Answers.Where(Function(a) a.Visible).Select(Function(a) a.BackendName).ToArray()
    End Function

    <Fact>
    Public Sub TheCoilStockFilterOffersOnlyTheSeriesThatHaveCoilStock()
        ' Coil stock in table 341 for the Classic Series' trim coil and for any Forgent Series product; none for the Ultra Series.
        Using database As New LocalDatabase("INSERT INTO AttributesGroup VALUES (341, 0)",
                                            "INSERT INTO Attributes VALUES (341, 'Classic Series::Trim Coil', '-', '-', 'True', '2000-01-01')",
                                            "INSERT INTO Attributes VALUES (341, 'Forgent Series::*All', '-', '-', 'True', '2000-01-01')")
            ' The rows pair a series with a product: the first names this product and the second
            ' names "*All". The result keeps only those two series; "*All" and the series without
            ' a row are hidden.
            Assert.Equal({"Classic Series", "Forgent Series"},
                         OfferedComponentSeries(database, "Coil Stock", {"Trim Coil"}, {"Width", "Size", "Finish Type", "Color", "Specify Part Length"}))
        End Using
    End Sub

    <Fact>
    Public Sub TheScrewFilterOffersOnlyTheSeriesThatHaveScrews()
        ' Screws in table 340 for the Classic Series' frame screws and for any Forgent Series product; none for the Ultra Series.
        Using database As New LocalDatabase("INSERT INTO AttributesGroup VALUES (340, 0)",
                                            "INSERT INTO Attributes VALUES (340, 'Classic Series::Frame Screws', '-', '-', 'True', '2000-01-01')",
                                            "INSERT INTO Attributes VALUES (340, 'Forgent Series::*All', '-', '-', 'True', '2000-01-01')")
            ' Two products are offered and the first is chosen. The outcome matches the coil stock
            ' test, but it comes from table 340 instead of 341.
            Assert.Equal({"Classic Series", "Forgent Series"},
                         OfferedComponentSeries(database, "Screws", {"Frame Screws", "*All"}, {"Diameter", "Length", "Head Drive Type", "Head Shape", "Thread Type", "Material", "Screw Color", "Part Number"}))
        End Using
    End Sub

End Class
