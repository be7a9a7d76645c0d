' Checks the shared functions of PK library 200 by calling CSSharedFunctions, CommonConstants and
' SharedLibrary directly. Their inputs are windows, window sets, groups and mulls built in memory,
' some backed by a LocalDatabase that each Using block disposes. Units come from the Unit helper
' or from BillOfMaterialsClassTests.NewUnit, and Joining links two units with an integral mull.
' Where a query must be answered, the test puts the result table in a VSALibrary property bag
' under the query's text. GlassLibrary instead answers every library class call with 30. Several
' tests build two variants of one unit and compare them, so any difference comes from the single
' answer that changes.
Imports System.Collections
Imports System.Collections.Generic
Imports WeltaRia
Imports WeltaRia.PKLibrary
Imports Xunit

''' <summary>The shared functions (PK library 200) that the bills of materials and drawings call on a window group.</summary>
Public Class SharedFunctionsTests

    ''' <summary>
    ''' Creates a unit of the given series and links it to the window set both ways. StartX sets its
    ''' horizontal start, which the group tests below read as left-to-right order.
    ''' </summary>
    Private Shared Function Unit(ByVal windowset As AWindowset, ByVal x As Single, ByVal series As String) As Window
        Dim oWindow As New Window
        Dim asUnit As AWindow = oWindow
        asUnit.SeriesName = series
        asUnit.ParentWindowset = windowset
        asUnit.StartX = x
        windowset.Windows.Add(oWindow)
        Return oWindow
    End Function

    ''' <summary>
    ''' Creates an integral mull between one left and one right unit. Only the option name differs
    ''' between callers, and the series decides which option joins frames.
    ''' </summary>
    Private Shared Function Joining(ByVal left As AWindow, ByVal right As AWindow, ByVal optionName As String) As Mull
        Dim oMull As New Mull With {.MullType = MullTypes.INTEGRAL_MULL, .SelectedMullOption = New MullOption With {.BackendName = optionName}}
        oMull.LeftWindows.Add(left)
        oMull.RightWindows.Add(right)
        Return oMull
    End Function

    <Fact>
    Public Sub CommonFrameGroupsJoinTheUnitsOfTheSeriesIntegralMullOption()
        ' Group and window set are linked both ways.
        Dim group As New WindowGroup
        Dim windowset As New Windowset With {.ParentWindowGroup = group}
        group.WindowSets.Add(windowset)
        ' The three units start at 0, 36 and 72.
        Dim a = Unit(windowset, 0, "Teutonic Series"), b = Unit(windowset, 36, "Teutonic Series"), c = Unit(windowset, 72, "Teutonic Series")
        ' b is passed as the left unit although it starts right of a. The expected {a, b} below
        ' shows that groups follow StartX, not the mull's sides.
        windowset.mulls.Add(Joining(b, a, "Integral Mull"))
        windowset.mulls.Add(Joining(b, c, "Narrow (Mull Post)"))

        ' Teutonic units share a frame through an integral mull only; each group lists its units left to right.
        Dim groups = CSSharedFunctions.GetCommonFrameGroups(a)
        ' The integral mull joins a and b into one frame. The mull-post joint does not join frames
        ' for this series, so c stands alone, making two groups.
        Assert.Equal(2, groups.Count)
        Assert.Equal(New Object() {a, b}, groups(0).WIDs.ToArray())
        Assert.Equal(New Object() {c}, groups(1).WIDs.ToArray())

        ' Forgent units share it through the narrow mull post instead.
        For Each oWindow As AWindow In windowset.Windows
            ' Only the series changes; the two mulls stay as they were.
            oWindow.SeriesName = "Forgent Series"
        Next
        groups = CSSharedFunctions.GetCommonFrameGroups(a)
        Assert.Equal(2, groups.Count)
        ' Now the mull post joins b and c and the integral mull no longer joins a, so the split
        ' moves to {a} and {b, c}.
        Assert.Equal(New Object() {a}, groups(0).WIDs.ToArray())
        Assert.Equal(New Object() {b, c}, groups(1).WIDs.ToArray())
    End Sub

    <Fact>
    Public Sub CommonFrameGroupsJoinTheUnitsOfTwoWindowSetsMulledInTheGroup()
        Dim group As New WindowGroup
        Dim left As New Windowset With {.ParentWindowGroup = group}, right As New Windowset With {.ParentWindowGroup = group}
        group.WindowSets.Add(left)
        group.WindowSets.Add(right)
        Dim a = Unit(left, 0, "Teutonic Series"), b = Unit(right, 36, "Teutonic Series")
        ' The mull belongs to the group, not to either window set, and each unit sits in a
        ' different set.
        group.mulls.Add(Joining(a, b, "Integral Mull"))

        ' The group's mull between the two window sets joins their units into one frame, as a window set's own mull does.
        Dim groups = CSSharedFunctions.GetCommonFrameGroups(a)
        ' Two units from two sets end up in a single group.
        Assert.Equal(1, groups.Count)
        Assert.Equal(New Object() {a, b}, groups(0).WIDs.ToArray())
    End Sub

    <Fact>
    Public Sub ASlidingDoorsScrewPackageIsLookedUpByItsFrameAssembly()
        Using database As New LocalDatabase()
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            ' database.Open supplies the data access shared by the unit and its library.
            asUnit.DataAccess = database.Open()
            Dim tree As New System.Data.DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Sliding Patio Door", 0)
            ' The property bag maps the tree query for ID 0 to a node named Sliding Patio Door
            ' with parent 0.
            asUnit.LibraryObject = New VSALibrary With {.DataAccess = asUnit.DataAccess, .PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
            asUnit.PropertyBag = New Hashtable
            asUnit.SeriesName = "Classic Series"
            Dim windowset As New Windowset With {.Name = "Sliding Patio Door", .DisplayName = "Sliding Patio Door"}
            ' Two panels wide; the expected package code carries this width.
            windowset.LayoutQuestions.Add(New Question With {.BackendName = "Number of Panels Wide", .CurrentFloatValue = 2})
            windowset.Windows.Add(unit)
            asUnit.ParentWindowset = windowset
            asUnit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Unit"})
            ' Each string is question|answer, split at the bar into the question's backend name
            ' and its answer's backend name.
            For Each question In {"Component Part|Accessory Screw Package", "Frame Assembly|Frame Setup - Panel(s) Installed"}
                asUnit.QuestionGroups("Unit").Questions.Add(New Question With {.BackendName = question.Split("|"c)(0), .Visible = True, .CurrentAnswer = New Answer With {.BackendName = question.Split("|"c)(1)}})
            Next

            ' A two-wide door set up with its panels installed takes the set-up package.
            Assert.Equal("Accessory Screw Package|2WideSIA|-", CSSharedFunctions.CustomString("ReturnComponentLookup", Nothing, unit))
        End Using
    End Sub

    <Fact>
    Public Sub ACustomGlassOfAVistaLuxeCasementTakesTheBeadOfItsThickness()
        Using database As New LocalDatabase()
            Dim windowset As New Windowset With {.Name = "Casement", .DisplayName = "Casement"}
            ' This window set has no group; the unit only needs its set and series here.
            Dim oUnit = Unit(windowset, 0, "VistaLuxe Collection")
            Dim asUnit As AWindow = oUnit
            Dim tree As New System.Data.DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Casement", 0)
            asUnit.DataAccess = database.Open()
            asUnit.LibraryObject = New VSALibrary With {.DataAccess = asUnit.DataAccess, .PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
            asUnit.PropertyBag = New Hashtable
            asUnit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Unit"})
            ' The casement's frame style is Accent, which together with the glass thickness picks
            ' the bead.
            asUnit.QuestionGroups("Unit").Questions.Add(New Question With {.BackendName = "Frame Style", .Visible = True, .CurrentAnswer = New Answer With {.BackendName = "Accent"}})
            ' The glass is a rectangular sub-unit linked both ways to the casement. It carries the
            ' custom thickness answer 3/4 in its own Glass group.
            Dim glass As New Window
            Dim asGlass As AWindow = glass
            asGlass.ParentWindow = oUnit
            asGlass.Shape = WindowTypes.Rectangle
            asUnit.SubUnits.Add(glass)
            asGlass.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Glass"})
            asGlass.QuestionGroups("Glass").Questions.Add(New Question With {.BackendName = "Custom Glass Type Thickness - need for bead sizing", .Visible = True, .CurrentAnswer = New Answer With {.BackendName = "3/4"}})

            ' A 3/4" custom glass is double glazed: an Accent casement's bead.
            Assert.Equal("6323", CSSharedFunctions.BOM_GetPartProfile_GlazingBead(oUnit, glass, "", False))
        End Using
    End Sub

    <Fact>
    Public Sub AWoodPartsRadiusAddOnIsWrittenAsAPrice()
        Dim group As New WindowGroup
        Dim windowset As New Windowset With {.ParentWindowGroup = group}
        group.WindowSets.Add(windowset)
        Dim asUnit As AWindow = Unit(windowset, 0, "Classic Series")
        ' The add-on holds 12.345 as free text in the unit's Component Parts group.
        Dim addOn As New Question With {.BackendName = "WoodPart Radius/Geo List Add-On", .CurrentStringValue = "12.345"}
        asUnit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Component Parts"})
        asUnit.QuestionGroups("Component Parts").Questions.Add(addOn)

        ' Walks the group down to each unit's questions and rewrites the add-on in place. 12.345
        ' is rounded to two places and given a dollar sign, giving $12.35.
        CSSharedFunctions.FormatQAFreeText(group)
        Assert.Equal("$12.35", addOn.CurrentStringValue)
    End Sub

    <Fact>
    Public Sub AStandardUnitMadeOfASubUnitTakesItsGlassSizesAsFrameSizesAndLeavesTheSubUnitAsItWas()
        ' The sub-unit's glass is 20 by 30, held as visible dimensions.
        Dim subUnit As AWindow = New Window With {.Dimensions = New DimensionList}
        subUnit.Dimensions.Add(New Dimension With {.BackendName = "Glass Width", .Visible = True, .Value = 20})
        subUnit.Dimensions.Add(New Dimension With {.BackendName = "Glass Height", .Visible = True, .Value = 30})
        ' A COLOR question with two answers, WHITE current, in a group whose display name is
        ' Colors.
        Dim color As New Question With {.BackendName = "COLOR"}
        color.Answers.Add(New Answer With {.BackendName = "WHITE"})
        color.Answers.Add(New Answer With {.BackendName = "BLACK"})
        color.CurrentAnswer = color.Answers(0)
        Dim colors As New QuestionGroup With {.BackendName = "COLORS", .Name = "Colors"}
        colors.Questions.Add(color)
        subUnit.QuestionGroups.Add(colors)
        ' A grille app with GAI 5 and a visible Bar Color question, set as the sub-unit's current
        ' grille app.
        Dim colonial As New clsGrilleApp With {.GAI = 5}
        colonial.Questions.Add(New Question With {.BackendName = "Bar Color", .Visible = True})
        subUnit.AllGrilleApps.Add(colonial)
        subUnit.Grilleapp = colonial

        ' The standard unit is a copy of the sub-unit (GenerateWindowsetFromWindow's) whose sizes are replaced, then answered apart.
        Dim standard As AWindow = SharedLibrary.GenerateStandardWindowFromSubUnit(subUnit)
        ' Changing the copy's answer and hiding its grille question shows whether the copy shares
        ' either of them with the sub-unit.
        standard.QuestionGroups(0).Questions(0).CurrentAnswer = color.Answers(1)
        standard.Grilleapp.Questions(0).Visible = False

        ' Only the copy's dimensions are renamed from glass to frame, and they keep the values 20
        ' and 30.
        Assert.Equal(New String() {"Frame Width", "Frame Height"}, standard.Dimensions.Select(Function(d) d.BackendName).ToArray())
        Assert.Equal(New String() {"Glass Width", "Glass Height"}, subUnit.Dimensions.Select(Function(d) d.BackendName).ToArray())
        Assert.Equal(New Single() {20, 30}, standard.Dimensions.Select(Function(d) d.Value).ToArray())
        Assert.Equal("Colors", standard.QuestionGroups(0).Name)
        ' The sub-unit's COLOR stays WHITE after the copy's became BLACK, so question groups are
        ' copied rather than shared.
        Assert.Equal("WHITE", color.CurrentAnswer.BackendName)
        ' The copy's current grille app is the one its GAI 5 finds in the copy, and the original's
        ' Bar Color stays visible.
        Assert.Same(standard.GetGrilleApp(5), standard.Grilleapp)
        Assert.True(colonial.Questions(0).Visible)
    End Sub

    ''' <summary>A library whose glass costing weighs every pane 30.</summary>
    Private Class GlassLibrary
        Inherits VSALibrary
        ''' <summary>
        ''' Ignores the library ID, class, function and parameters and returns 30, so every pane
        ''' costed through this library gives the same figure.
        ''' </summary>
        Public Overrides Function RunPKLibraryClassFunction(ByVal LibraryID As Integer, ByVal ClassName As String, ByVal FunctionName As String, ByVal ParamArray Parameters() As Object) As Object
            Return 30.0F
        End Function
    End Class

    <Fact>
    Public Sub AForgentTopSashWithNoSashSplitAnswerWeighsTheSameWhateverItsUpperGlassUnitsHeight()
        Dim weights As New List(Of Single)
        Dim tree As New System.Data.DataTable
        tree.Columns.Add("NAME")
        tree.Columns.Add("PARENT", GetType(Integer))
        tree.Rows.Add("Double Hung", 0)
        ' The two rounds differ only in the upper glass height, 20 then 40; the tree table is
        ' shared by both.
        For Each glassHeight As Single In {20, 40}
            Dim oWindow = Unit(New Windowset With {.Name = "Double Hung", .DisplayName = "Double Hung"}, 0, "Forgent Series")
            Dim asUnit As AWindow = oWindow
            asUnit.LibraryObject = New VSALibrary With {.PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
            asUnit.PropertyBag = New Hashtable
            asUnit.SubUnitName = "Unit"
            asUnit.Width = 36
            asUnit.Height = 60
            ' Both sash split dimensions exist, but neither has an answer.
            asUnit.Dimensions = New DimensionList From {New Dimension With {.BackendName = "Sash Split"}, New Dimension With {.BackendName = "Custom Sash Split"}}
            ' The upper glass is 32 by 28, and its ParentWindow is the unit.
            Dim upper As AWindow = New Window With {.SubUnitName = "Upper Glass", .Width = 32, .Height = 28, .ParentWindow = oWindow}
            ' The glass reaches GlassLibrary through its ParentCommon, so its pane costing returns
            ' 30.
            upper.ParentCommon = New VSACommon With {.LibraryObject = New GlassLibrary}
            upper.glass.Add(New Glass With {.GlassShape = WindowTypes.Rectangle})
            upper.Dimensions = New DimensionList From {New Dimension With {.BackendName = "Glass Height", .Value = glassHeight}}
            asUnit.SubUnits.Add(upper)
            ' The optional second argument is left out, and the result is stored as a Single.
            weights.Add(CSSharedFunctions.CustomValue("CalculateTopSashWeight", , oWindow))
        Next

        ' With no sash split answer the top glass unit's height stays 0 (the shared functions' rule), so the upper glass unit's height is not read.
        Assert.True(weights(0) > 30)
        Assert.Equal(weights(0), weights(1))
    End Sub

    <Fact>
    Public Sub AnXDDoorWithinTheScreenLimitsCanTakeTheScreen()
        Dim windowset As New Windowset With {.Name = "XD Door", .DisplayName = "XD Door"}
        ' One panel wide, together with 30 by 80 and the XD shape, keeps the door inside each
        ' limit.
        windowset.LayoutQuestions.Add(New Question With {.BackendName = "Number of Panels Wide", .CurrentFloatValue = 1})
        Dim oUnit = Unit(windowset, 0, "Classic Series")
        Dim asUnit As AWindow = oUnit
        asUnit.Shape = WindowTypes.XD
        asUnit.Width = 30
        asUnit.Height = 80

        ' A one-wide XD door inside every size limit passes all the checks, so the screen is offered.
        Assert.True(CSSharedFunctions.CustomCondition("IsXDScreenAvailable", oUnit))
    End Sub

    <Fact>
    Public Sub AMultiSlideDoorWithThreeStationaryPanelsAndNoPocketTakesTheSecondaryStatPrice()
        Using database As New LocalDatabase()
            Dim oUnit = Unit(New Windowset With {.Name = "Multi Slide Door", .DisplayName = "Multi Slide Door"}, 0, "Classic Series")
            Dim asUnit As AWindow = oUnit
            asUnit.DataAccess = database.Open()
            ' An empty property bag: no query result is fed in by hand here.
            asUnit.LibraryObject = New VSALibrary With {.DataAccess = asUnit.DataAccess, .PropertyBag = New Hashtable}
            asUnit.PropertyBag = New Hashtable
            asUnit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Unit"})
            ' Hinging SSSA and No Pocket(s), written as question|answer.
            For Each question In {"Hinging|SSSA", "Pocket|No Pocket(s)"}
                asUnit.QuestionGroups("Unit").Questions.Add(New Question With {.BackendName = question.Split("|"c)(0), .Visible = True, .CurrentAnswer = New Answer With {.BackendName = question.Split("|"c)(1)}})
            Next

            ' Three stationary panels (the stat count of the hinging) exceed the two a pocketless door includes.
            Assert.True(CSSharedFunctions.CustomCondition("SecondaryStats", oUnit))
        End Using
    End Sub

    <Fact>
    Public Sub AWindowWhoseProductTreeEndsAtARootWithNoParentIsNotAComplementaryProduct()
        Dim oUnit = Unit(New Windowset With {.Name = "Casement", .DisplayName = "Casement"}, 0, "Classic Series")
        Dim asUnit As AWindow = oUnit
        Dim tree As New System.Data.DataTable
        tree.Columns.Add("NAME")
        tree.Columns.Add("PARENT", GetType(Integer))
        ' The parent column is DBNull rather than a number.
        tree.Rows.Add("Casement", DBNull.Value)
        asUnit.LibraryObject = New VSALibrary With {.PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
        asUnit.PropertyBag = New Hashtable

        ' The walk up the tree stops at a node with no parent, as it does at a parent of 0.
        Assert.False(CSSharedFunctions.CC_IsComplementaryProducts(oUnit))
    End Sub

    <Fact>
    Public Sub APartWithNoOverheadCostCostsNothing()
        Dim oUnit As New Window
        Dim asUnit As AWindow = oUnit
        Dim parts As New System.Data.DataTable
        parts.Columns.Add("OverheadCost", GetType(Single))
        parts.Rows.Add(DBNull.Value)
        ' A one-row table whose OverheadCost is DBNull, held under the item-master query for code
        ' 5094774.
        asUnit.LibraryObject = New VSALibrary With {.PropertyBag = New Hashtable From {{"SELECT OverheadCost FROM Milenix_ItemMasters WHERE Code = '5094774'", parts}}}

        ' The null cost comes back as the string 0.
        Assert.Equal("0", CSSharedFunctions.PKPartsReturnOverheadCost(oUnit, "5094774"))
    End Sub

    <Fact>
    Public Sub AWindquestHighPerformanceSmallPaneWeighsAsMuchAsATemperedOne()
        Dim weights As New List(Of Single)
        Using database As New LocalDatabase()
            ' weights collects four values in order: top and bottom sash with untempered panes,
            ' then top and bottom with tempered panes.
            For Each tempered In {"No", "Yes"}
                Dim oWindow As Window = BillOfMaterialsClassTests.NewUnit(database, "Double Hung", "Windquest Series")
                Dim asUnit As AWindow = oWindow
                asUnit.Width = 30
                asUnit.Height = 40
                asUnit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Performance"})
                asUnit.QuestionGroups("Performance").Questions.Add(BillOfMaterialsClassTests.Answered("Performance", "High Performance"))
                For Each pane In {"Upper Glass", "Lower Glass"}
                    ' Both panes are 24 by 17 in both rounds, so only the Tempered answer differs
                    ' between rounds.
                    Dim glass As AWindow = New Window With {.SubUnitName = pane, .Width = 24, .Height = 17, .ParentWindow = oWindow}
                    glass.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Glass"})
                    glass.QuestionGroups("Glass").Questions.Add(BillOfMaterialsClassTests.Answered("Tempered", tempered))
                    asUnit.SubUnits.Add(glass)
                Next
                weights.Add(CSSharedFunctions.CustomValue("CalculateTopSashWeight", , oWindow))
                weights.Add(CSSharedFunctions.CustomValue("CalculateBottomSashWeight", , oWindow))
            Next
        End Using

        ' High Performance lifts the lightest (2.44) factor to the tempered pane's 3.26, on both sashes.
        Assert.Equal(weights(2), weights(0))
        Assert.Equal(weights(3), weights(1))
    End Sub

    <Fact>
    Public Sub AnOrdersExportCodeIsThatOfItsHighestRankedItem()
        Dim common As New VSACommon
        ' The door is listed first and the casement second, each in its own window set and each
        ' answered as a Complete Unit.
        For Each item In {"Exterior Swinging Door|Ultra Series", "Casement|Latitude Series"}
            Dim oWindow = Unit(New Windowset With {.Name = item.Split("|"c)(0), .DisplayName = item.Split("|"c)(0)}, 0, item.Split("|"c)(1))
            Dim asUnit As AWindow = oWindow
            asUnit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Unit"})
            asUnit.QuestionGroups("Unit").Questions.Add(BillOfMaterialsClassTests.Answered("Unit Type", "Complete Unit"))
            common.Windows.Add(oWindow)
        Next

        ' A wooden door (400) outranks a vinyl window (100) listed after it.
        Assert.Equal("4418.20.40.00|Wooden Doors", CSSharedFunctions.CustomString("ReturnExportCode", common, common.Windows(0)))
    End Sub

    <Fact>
    Public Sub ATripleGlassOfOneAndSevenSixteenthsIsNotAlsoOneAndAQuarterThick()
        Using database As New LocalDatabase()
            Dim oWindow As Window = BillOfMaterialsClassTests.NewUnit(database, "Casement", "Ultra Series")
            Dim asUnit As AWindow = oWindow
            asUnit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Glass"})
            ' Triple Glazed together with a fractional thickness of 1 7/16 inches.
            asUnit.QuestionGroups("Glass").Questions.Add(BillOfMaterialsClassTests.Answered("Glass Thickness", "Triple Glazed"))
            asUnit.QuestionGroups("Glass").Questions.Add(BillOfMaterialsClassTests.Answered("Fractional Glass Thickness", "1 7/16"""))

            ' The fraction decides between the two checks: 1 7/16 passes the 1 7/16 check and
            ' fails the 1 1/4 check.
            Assert.True(CSSharedFunctions.CC_Is1716Thick(oWindow))
            Assert.False(CSSharedFunctions.CC_Is125Thick(oWindow))
        End Using
    End Sub

    <Fact>
    Public Sub ADecimalBecomesOneLowestTermsFractionWithItsSignOnce()
        ' 2.3 less 2 is not exactly 0.3 in binary; the numerator is still a whole 3.
        Assert.Equal("2 3/10", CommonConstants.Num2Frac(2.3))
        ' The sign is written once, before the whole part, so -2.75 gives -2 3/4.
        Assert.Equal("-2 3/4", CommonConstants.Num2Frac(-2.75))
        ' With no whole part, only the signed fraction remains: -1/2.
        Assert.Equal("-1/2", CommonConstants.Num2Frac(-0.5))
    End Sub

End Class
