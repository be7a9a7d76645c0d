Imports System.Collections
Imports System.Data
Imports WeltaRia
Imports Xunit

''' <summary>
''' The brand's dimension logic (WindowDimensionLogic, PK library 215), created by the
''' class factory as the configurator does and run by name as the shared functions run it.
''' </summary>
Public Class WindowDimensionLogicTests

    Private Shared Function CallSize(ByVal name As String, ParamArray sizes As String()) As Dimension
        Dim oDimension As New Dimension With {.BackendName = name, .DisplayName = name}
        For Each size As String In sizes
            Dim feet = size.Split("-"c)
            oDimension.Answers.Add(New Answer With {.BackendName = size, .DisplayName = size, .FloatValue = CSng(feet(0)) * 12 + CSng(feet(1))})
        Next
        oDimension.Answers.Add(New Answer With {.BackendName = "Custom", .DisplayName = "Custom", .FloatValue = -1})
        Return oDimension
    End Function

    ''' <summary>A hung unit, 29 by 58 1/2, its two sashes' glass one above the other.</summary>
    Friend Shared Function HungUnit() As Window
        Dim unit As New Window
        Dim asUnit As AWindow = unit
        ' The library's query cache holds the unit's product tree node, as the shared functions
        ' keep it (their local queries go through Jet's OLE DB, which Mono lacks).
        Dim tree As New DataTable
        tree.Columns.Add("NAME")
        tree.Columns.Add("PARENT", GetType(Integer))
        tree.Rows.Add("Double Hung", 0)
        asUnit.LibraryObject = New VSALibrary With {.PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
        Dim windowset As New Windowset With {.Name = "Double Hung"}
        windowset.Windows.Add(unit)
        asUnit.ParentWindowset = windowset
        asUnit.SeriesName = "Classic Series"
        asUnit.SubUnitName = "Unit"
        asUnit.Width = 29
        asUnit.Height = 58.5
        asUnit.Dimensions = New DimensionList From {CallSize("Call Width", "2-0", "2-6", "3-0"), CallSize("Call Height", "4-0", "5-0")}
        asUnit.glass.Add(New Glass With {.StartX = 2, .StartY = 2, .Width = 25, .Height = 26})
        asUnit.glass.Add(New Glass With {.StartX = 2, .StartY = 30, .Width = 25, .Height = 26})
        Dim unitGroup As New QuestionGroup With {.BackendName = "Unit", .Name = "Unit"}
        ' The nominal sizes as the PK's own pricing and filters read them (TaldaNix_2021, Pricing_MM_2021, WindowQuestionFiltering_Glass: "2-8x6-8", "Oversized").
        Dim nominal As New Question With {.BackendName = "Nominal Size"}
        For Each size In {"2-6x5-0", "3-0x5-0", "Oversized"}
            nominal.Answers.Add(New Answer With {.BackendName = size, .DisplayName = size})
        Next
        unitGroup.Questions.Add(nominal)
        asUnit.QuestionGroups.Add(unitGroup)
        Return unit
    End Function

    <Fact>
    Public Sub AUnitsNextLargerSizeIsTheSmallestCallSizeThatHoldsItsBoxAndItsGlassGrowsWithIt()
        Dim logic As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "215", "WindowDimensionLogic", 0)
        Dim unit = HungUnit()
        Dim aParams() As Object = {unit, "", 0.0F, 0.0F, Nothing, Nothing}

        logic.GetType().GetMethod("GetNextLargerSizeInformation").Invoke(logic, aParams)

        Assert.Equal("2-6x5-0", aParams(1))
        Assert.Equal(30.0F, aParams(2))
        Assert.Equal(60.0F, aParams(3))
        ' One wider, the added 1 1/2 shared by the two sashes.
        Assert.Equal({26.0F, 26.0F}, aParams(4))
        Assert.Equal({26.75F, 26.75F}, aParams(5))

        ' Filling the window set answers each unit's nominal size with it.
        logic.AfterWindowSetFillWindows(unit.ParentWindowset)
        Assert.Equal("2-6x5-0", unit.QuestionGroups("Unit").Questions("Nominal Size").CurrentAnswer.BackendName)

        ' Wider than every call width: oversized, at its own size.
        DirectCast(unit, AWindow).Width = 40
        aParams = {unit, "", 0.0F, 0.0F, Nothing, Nothing}
        logic.GetType().GetMethod("GetNextLargerSizeInformation").Invoke(logic, aParams)
        Assert.Equal("Oversized", aParams(1))
        Assert.Equal(40.0F, aParams(2))
        Assert.Equal({25.0F, 25.0F}, aParams(4))
    End Sub

    <Fact>
    Public Sub ALibraryClassCallsAnotherLibrarysClassByItsIDThroughTheClassFactory()
        Using database As New LocalDatabase()
            Dim unit = HungUnit()
            Dim library = DirectCast(unit, AWindow).LibraryObject
            library.DataAccess = database.Open()

            ' The shared functions (PK 200) ask PK 215's dimension logic for the unit's next larger box width.
            Assert.Equal(30.0F, CSng(library.RunPKLibraryClassFunction(200, "CSSharedFunctions", "CustomValue", "GetNextLargestBSWidth", Nothing, unit)))
        End Using
    End Sub

    <Fact>
    Public Sub ARoughOpeningsSquareFeetTakeTheRoughOpeningOffsetsAndAreRoundedToTheNearestHundredth()
        Using database As New LocalDatabase()
            Dim unit = HungUnit()
            DirectCast(unit, AWindow).LibraryObject.DataAccess = database.Open()
            DirectCast(unit, AWindow).Width = 30
            Dim windowset = unit.ParentWindowset
            windowset.PropertyBag = New Hashtable

            ' 30 by 58 1/2 is 12.1875 square feet (the pricing rules' sq ft charge reads it): 12.19, not cut to 12.18.
            Assert.Equal(12.19F, WeltaRia.PKLibrary.CSSharedFunctions.CustomValue("CalculateRoughOpeningSQFT", Nothing, unit))

            ' The rough opening offsets the dimension logic keeps on the window set (a loaded one, not recalculated): 31 by 59 1/2.
            For Each side In {"Left", "Right", "Top", "Bottom"}
                windowset.Dimensions.Add(New Dimension With {.BackendName = "RoughOpening " & side & " Offset", .Value = 0.5})
            Next
            Assert.Equal(12.81F, WeltaRia.PKLibrary.CSSharedFunctions.CustomValue("CalculateRoughOpeningSQFT", Nothing, unit))
            ' The rough opening width and height take the same offsets on the box size.
            Assert.Equal(31.0F, WeltaRia.PKLibrary.CSSharedFunctions.CustomValue("GetRoughOpeningWidth", Nothing, unit))
        End Using
    End Sub
    <Fact>
    Public Sub AStackThatNeitherGrowsNorKeepsItsHeightsSplitsTheSetHeightEvenlyBetweenItsUnits()
        Dim logic = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "215", "WindowDimensionLogic", 0), WeltaRia.PKLibrary.NonCS_DimensionLogic)
        Dim windowset As AWindowset = New Windowset With {.Name = "Double Hung"}
        windowset.NumberHigh = 2
        windowset.Height = 100
        For row As Integer = 0 To 1
            Dim unit As AWindow = New Window
            unit.ParentWindowset = windowset
            unit.GridPositions.Add(New GridPosition(row, 0))
            unit.Dimensions = New DimensionList From {New Dimension With {.BackendName = "Frame Height"}}
            windowset.Windows.Add(unit)
        Next

        ' Each unit's height is read from the set's grid by its index in Windows.
        Dim startY As Single = 0
        For Each unit As AWindow In windowset.Windows
            logic.IncrementHeight_SyncStack(windowset, False, unit, startY)
        Next

        Assert.Equal(100.0F, startY)
        Assert.Equal(50.0F, windowset.Windows(1).Dimensions("Frame Height").Value)
    End Sub

    <Fact>
    Public Sub AForgentTripleSlidingWindowsSashSplitDefaultsToTheMainSashsShareOfTheSashWidths()
        Dim logic = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "215", "WindowDimensionLogic", 0), WeltaRia.PKLibrary.NonCS_DimensionLogic)
        For Each name In {"Forgent New Construction Triple Sliding Window", "Forgent Triple Sliding Window"}
            Dim windowset As AWindowset = New Windowset With {.Name = name}
            Dim unit As AWindow = New Window
            unit.ParentWindowset = windowset
            unit.SeriesName = "Forgent Series"
            unit.Width = 72
            unit.Dimensions = New DimensionList From {New Dimension With {.BackendName = "Sash Split"}}
            windowset.Windows.Add(unit)

            logic.SashSplitDimensionLogic(windowset, unit)

            ' 72 wide: the main sash's 15 9/16 of the sashes' 62 1/4, a quarter.
            Assert.Equal(0.25, unit.Dimensions("Sash Split").Value, 2)
        Next
    End Sub

    <Fact>
    Public Sub ABayThatKeepsItsOpeningsGivesTheCenterUnitTheFlankersChangeInItsOpeningToo()
        Dim bay As New BayCalculationProperties With {.CalculationOptions = New BayCalculationOptions With {.KeepGrowStatus = KeepGrowOptions.KeepOpenings}, .NumberWide = 3}
        bay.OverallFrameWidth = 120

        bay.FlankerUnitsFrameWidth = 35

        ' The overall stays 120: the center unit is 50 wide, frame and opening alike.
        Assert.Equal((50.0, 50.0), (bay.CenterUnitFrameWidth, bay.CenterUnitOpeningWidth))
    End Sub

End Class
