Imports System.Collections
Imports System.Data
Imports WeltaRia
Imports Xunit

''' <summary>The PK library's rules that read a model value under another name than the product database's (Rectangular, Corner).</summary>
Public Class ModelNameTests

    <Fact>
    Public Sub ARectangularPaneWithCustomSpecifiedBarsGetsNoNonRectangularNote()
        Using database As New LocalDatabase()
            Dim limits As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "225", "CalcLimitations", 0)
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            Dim windowset As New Windowset With {.Name = "Double Hung", .DisplayName = "Double Hung"}
            windowset.Windows.Add(unit)
            asUnit.ParentWindowset = windowset
            asUnit.SeriesName = "Classic Series"
            asUnit.SubUnitName = "Unit"
            asUnit.PropertyBag = New Hashtable
            asUnit.Dimensions = New DimensionList
            asUnit.Grilleapp = New clsGrilleApp With {.GAI = 1}
            asUnit.GrilleQuestionGroup = New GrilleQuestionGroup
            asUnit.DataAccess = database.Open()
            Dim tree As New DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Double Hung", 0)
            asUnit.LibraryObject = New VSALibrary With {.PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
            Dim glassUnit As New Window
            DirectCast(glassUnit, AWindow).SubUnitName = "Glass"
            DirectCast(glassUnit, AWindow).ParentWindow = unit
            asUnit.SubUnits.Add(glassUnit)
            ' The pane as the standard glass parametric makes it: a Rectangle.
            Dim pane As New Glass With {.GlassShape = WindowTypes.Rectangle}
            pane.Questions.Add(New Question With {.BackendName = "Grille Division Type", .CurrentAnswer = New Answer With {.BackendName = "Custom Specify"}})
            DirectCast(glassUnit, AWindow).glass.Add(pane)
            Dim common As New VSACommon With {.WrappingQuestionGroups = New QuestionGroupList, .LibraryObject = asUnit.LibraryObject}
            common.Windows.Add(unit)
            ' CalculateLimitations' lite division step, run alone.
            Dim liteDivisions = Sub() limits.GetType().GetMethod("CalculateLimitations_LiteDivisions", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(limits, New Object() {common, ""})

            liteDivisions()
            Assert.DoesNotContain(common.LimitationErrors, Function(l) l.Message.Contains("non-rectagular"))
            ' The grille patterns (GP1311, GP1310) and the rating groups (WindowQuestionFiltering_Performance) read the shape by its name.
            Assert.Equal("Rectangle", pane.GlassShape.ToString())

            ' A half round pane with bars placed by hand gets it.
            pane.GlassShape = WindowTypes.HalfRound
            common.LimitationErrors.Clear()
            liteDivisions()
            Assert.Contains(common.LimitationErrors, Function(l) l.Message.Contains("non-rectagular"))
        End Using
    End Sub

    <Fact>
    Public Sub ACornerUnitWithACornerMullOnItsLeftHasItsCornerOnTheLeft()
        ' A corner unit as the product database's configurations name it (and NonCS_DrawingLogic and CalcLimitations read it).
        Dim unit As New Window
        Dim asUnit As AWindow = unit
        asUnit.ProductConfiguration = ProductConfigurations.CornerUnit
        asUnit.LeftMulls.Add(New Mull With {.SelectedMullOption = New MullOption With {.BackendName = "Mitered Corner"}})

        Assert.True(WeltaRia.PKLibrary.CSSharedFunctions.CC_IsCornerOnLeftSide(unit))
        Assert.False(WeltaRia.PKLibrary.CSSharedFunctions.CC_IsCornerOnRightSide(unit))
        Assert.Equal("CornerUnit", asUnit.ProductConfiguration.ToString())
    End Sub

End Class
