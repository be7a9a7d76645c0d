' Runs the dimension filtering of PK libraries 1020 and 1012 over windowsets and units built in
' memory, then checks which dimensions and answers come out visible, locked, renamed or defaulted.
' NewDimensionLogic initialises a TelvoTia factory on the build output folder to get the 1020
' logic, while the 1012 tests use ClassFactoryTests.NewFactory. The helpers create dimensions
' whose backend and display names match, so the filters find each one by name, and add them to a
' windowset or unit before the filter runs. Non-public filtering steps are reached by reflection
' on the object's runtime type.
Imports System.IO
Imports WeltaRia
Imports WeltaRia.PKLibrary
Imports Xunit

''' <summary>
''' The C# dimension logic (in PK library 1020), created by the class factory as the
''' configurator does, filtering a windowset's dimensions.
''' </summary>
Public Class DimensionFilteringTests

    ''' <summary>
    ''' The path goes four levels above the test's base directory and then into bin; GetFullPath
    ''' folds the ".." segments into an absolute path.
    ''' </summary>
    Private Shared ReadOnly BuildOutput As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"))

    Private Shared Function NewDimensionLogic() As NonCS_DimensionLogic
        Dim factory As New TelvoTia
        ' The build output is passed as both folder arguments, with VBNET as the compiled DLL type
        ' and no cache logging.
        factory.Initialize(False, Nothing, BuildOutput, "Company", BuildOutput, Nothing, CompiledPKDLLTypes.VBNET, Nothing, Nothing,
                           -1, False, False, String.Empty, False, False, PKCacheLogLevels.None, False)
        ' DirectCast throws if the factory returns anything other than a NonCS_DimensionLogic.
        Return DirectCast(factory.GetObject("pklibrary", "1020", "NonCS_DimensionLogic", 0), NonCS_DimensionLogic)
    End Function

    ''' <summary>
    ''' Each answer gets the same backend and display name. The dimension is returned so that a
    ''' caller can pick its current answer.
    ''' </summary>
    Private Shared Function AddDimension(ByVal windowset As AWindowset, ByVal name As String, ParamArray answers As String()) As Dimension
        Dim oDimension As New Dimension With {.BackendName = name, .DisplayName = name}
        For Each answer As String In answers
            oDimension.Answers.Add(New Answer With {.BackendName = answer, .DisplayName = answer})
        Next
        windowset.Dimensions.Add(oDimension)
        Return oDimension
    End Function

    ''' <summary>
    ''' Builds two units, tip-to-tip glass visible, a measurement type with three answers, five
    ''' plain dimensions and a split dimension offering halves, thirds and a third-half split.
    ''' </summary>
    Private Shared Function TwoUnitWindowset(ByVal measuredBy As String) As Windowset
        Dim windowset As New Windowset With {.TipToTipGlassVisible = True}
        windowset.Windows.Add(New Window)
        windowset.Windows.Add(New Window)
        Dim measurementType = AddDimension(windowset, "TipToTip Measurement Type", "Frame Size", "Glass", "Rough Opening")
        ' The current answer is the one named by measuredBy: "Frame Size", "Glass" or "Rough
        ' Opening".
        measurementType.CurrentAnswer = measurementType.Answers(measuredBy)
        For Each name In {"Overall Frame Width", "Overall Frame Height", "TipToTip Width", "Desired Width", "Facing"}
            AddDimension(windowset, name)
        Next
        AddDimension(windowset, "Split Dimension", "1/2-1/2", "1/3-1/3-1/3", "1/3-1/2")
        Return windowset
    End Function

    <Fact>
    Public Sub AWindowsetMeasuredByGlassEntersItsGlassSizeAndLocksItsFrame()
        Dim windowset = TwoUnitWindowset("Glass")

        ' The filter changes the windowset's dimensions in place.
        NewDimensionLogic().StandardWindowsetDimensionFiltering(windowset)

        Dim dimensions = windowset.Dimensions
        ' Rough opening is not offered by the base library; glass is, as the windowset turns it on.
        Assert.Equal({True, True, False}, dimensions("TipToTip Measurement Type").Answers.Select(Function(a) a.Visible).ToArray())
        Assert.Equal("Glass", dimensions("TipToTip Measurement Type").CurrentAnswerBackendName)
        Assert.True(dimensions("Overall Frame Width").Visible)
        ' When measuring by glass, the frame width is shown but locked, while the tip-to-tip width
        ' stays editable under the name Glass Width.
        Assert.True(dimensions("Overall Frame Width").Locked)
        Assert.True(dimensions("TipToTip Width").Visible)
        Assert.False(dimensions("TipToTip Width").Locked)
        Assert.Equal("Glass Width", dimensions("TipToTip Width").DisplayName)
        Assert.False(dimensions("Desired Width").Visible)
        Assert.False(dimensions("Facing").Visible)
        ' Two units: only the halves split them whole.
        Assert.Equal({True, False, False}, dimensions("Split Dimension").Answers.Select(Function(a) a.Visible).ToArray())
    End Sub

    ''' <summary>
    ''' When measuring by frame size, the frame width stays editable and the tip-to-tip width is
    ''' hidden under its own name. With no measurement type at all, the filter throws.
    ''' </summary>
    <Fact>
    Public Sub AFrameSizedWindowsetKeepsItsFrameEditableAndAnUnassignedOneIsRefused()
        Dim windowset = TwoUnitWindowset("Frame Size")
        Dim logic = NewDimensionLogic()

        logic.StandardWindowsetDimensionFiltering(windowset)

        Assert.False(windowset.Dimensions("Overall Frame Width").Locked)
        Assert.False(windowset.Dimensions("TipToTip Width").Visible)
        Assert.Equal("TipToTip Width", windowset.Dimensions("TipToTip Width").DisplayName)

        windowset.Dimensions.Remove(windowset.Dimensions("TipToTip Measurement Type"))
        ' ThrowsAny accepts any exception type, including derived ones.
        Assert.ThrowsAny(Of Exception)(Sub() logic.StandardWindowsetDimensionFiltering(windowset))
    End Sub

    ''' <summary>A sash kit's "Bottom Bevel" as the dimension filter (PK library 1012) offers it.</summary>
    Private Shared Function KitWithBottomBevel(ByVal series As String, ByVal windowsetName As String) As Window
        Dim unit As New Window
        Dim asUnit As AWindow = unit
        asUnit.SeriesName = series
        asUnit.ParentWindowset = New Windowset With {.Name = windowsetName}
        asUnit.Dimensions = New DimensionList
        ' The bevel and all three of its answers start hidden, so anything visible afterwards was
        ' turned on by the filter.
        Dim bevel As New Dimension With {.BackendName = "Bottom Bevel", .DisplayName = "Bottom Bevel", .Visible = False}
        For Each answer As String In {"Standard Bevel", "14 Degree", "10 Degree"}
            bevel.Answers.Add(New Answer With {.BackendName = answer, .DisplayName = answer, .Visible = False})
        Next
        asUnit.Dimensions.Add(bevel)
        Return unit
    End Function

    ''' <summary>
    ''' A Classic Series sash kit should show only the standard bevel, relabelled with its 14
    ''' degrees and set as current. A Heritage kit also keeps 10 Degree but drops the separate 14
    ''' Degree answer, and a plain Double Hung unit is left untouched.
    ''' </summary>
    <Fact>
    Public Sub ASashKitsBottomBevelDefaultsToTheStandardFourteenDegreeBevelAndOnlyClassicAndUltraKitsAreHeldToIt()
        Dim filtering = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1012", "WindowDimensionFiltering", 0), WindowDimensionFiltering)
        ' Returns the backend names of the visible bevel answers in list order, so the results can
        ' be compared as arrays.
        Dim visibleAnswers = Function(unit As Window) unit.Dimensions("Bottom Bevel").Answers.Where(Function(a) a.Visible).Select(Function(a) a.BackendName).ToArray()

        Dim classic = KitWithBottomBevel("Classic Series", "Double Hung Sash Kit")
        filtering.FilterBottomBevel(classic)
        Dim bevel = classic.Dimensions("Bottom Bevel")
        Assert.True(bevel.Visible)
        Assert.Equal({"Standard Bevel"}, visibleAnswers(classic))
        Assert.Equal("Standard Bevel (14 Degree)", bevel.Answers("Standard Bevel").DisplayName)
        Assert.Equal(14.0F, bevel.Answers("Standard Bevel").FloatValue)
        ' Assert.Same requires the very same answer object, not just an equal one.
        Assert.Same(bevel.Answers("Standard Bevel"), bevel.CurrentAnswer)

        ' Another series' kit keeps its other bevels; the 14 degree answer is the standard one.
        Dim other = KitWithBottomBevel("Heritage Series", "Double Hung Sash Kit")
        filtering.FilterBottomBevel(other)
        Assert.Equal({"Standard Bevel", "10 Degree"}, visibleAnswers(other))

        ' A unit that is no kit (nor a jambliner-only hung unit) is left alone.
        Dim unitOnly = KitWithBottomBevel("Classic Series", "Double Hung")
        filtering.FilterBottomBevel(unitOnly)
        Assert.False(unitOnly.Dimensions("Bottom Bevel").Visible)
        Assert.Empty(visibleAnswers(unitOnly))
    End Sub

    ''' <summary>
    ''' A casement bay with no Angle Of Deflection dimension should pass through the private
    ''' deflection filter without that dimension being created.
    ''' </summary>
    <Fact>
    Public Sub ABayWithoutAnAngleOfDeflectionIsPassedOverForACasement()
        Dim filtering As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1012", "WindowDimensionFiltering", 0)
        Dim bay As New Windowset With {.Name = "Casement Bay", .ProductConfiguration = ProductConfigurations.pcWindowsetBay}
        Dim unit As New Window
        DirectCast(unit, AWindow).ParentWindowset = bay
        bay.Windows.Add(unit)

        ' The method takes the bay windowset and its unit, in that order.
        filtering.GetType().GetMethod("FilterBowBayDeflection", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(filtering, New Object() {bay, unit})

        ' The dimension lookup returns Nothing for a missing name, which is what this check relies
        ' on.
        Assert.Null(bay.Dimensions("Angle Of Deflection"))
    End Sub

    ''' <summary>
    ''' A lift-and-slide door's finish opening of 100, split over a cached panel count of 2, gives
    ''' each panel a glass width of 50; the panels' current 30 does not enter the result.
    ''' </summary>
    <Fact>
    Public Sub ADoorsFinishOpeningIsSharedEvenlyBetweenItsPanelsGlass()
        Dim door As AWindow = New Window With {.ParentWindowset = New Windowset With {.Name = "Patio Door"}}
        Dim tree As New System.Data.DataTable
        tree.Columns.Add("NAME")
        tree.Columns.Add("PARENT", GetType(Integer))
        tree.Rows.Add("Patio Door", 0)
        ' The tree table answers the library's keyed tree query with the door's windowset name.
        door.LibraryObject = New VSALibrary With {.PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
        door.Dimensions = New DimensionList From {New Dimension With {.BackendName = "Finish Opening", .Value = 100}}
        For Each name In {"Panel 1", "Panel 2"}
            Dim panel As AWindow = New Window
            panel.SubUnitType = SubUnitTypes.Panel
            panel.SubUnitName = name
            panel.ParentWindow = door
            panel.ParentWindowset = door.ParentWindowset
            panel.LibraryObject = door.LibraryObject
            ' Each panel is a Panel sub-unit linked to the door and shares its windowset and
            ' library object.
            panel.Dimensions = New DimensionList From {New Dimension With {.BackendName = "Glass Width", .Value = 30}}
            door.SubUnits.Add(panel)
        Next
        ' The panel count as the door's filtering caches it.
        door.PropertyBag = New Hashtable
        ' The door gets a new PropertyBag just before the panel count is stored on it.
        SharedLibrary.SetCustomWindowProperty(door, "Panel Count", 2)
        ' The private method returns a boxed value, which CSng converts for the comparison.
        Dim filtering As New WindowDimensionFiltering_LiftAndSlide

        ' The glass widths that a new finish opening gives the panels: it split in two.
        Assert.Equal(50.0F, CSng(filtering.GetType().GetMethod("CSGetEvenSplitGlassWidthsFromFinishOpening", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(filtering, {door})))
    End Sub

End Class
