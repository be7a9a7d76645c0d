Imports System.Collections
Imports System.Data
Imports WeltaRia
Imports Xunit

''' <summary>The line's common properties (261's SetCommonProperties), which 266's Description (PK library 230) sets after the line's text.</summary>
Public Class DescriptionTests

    <Fact>
    Public Sub AGlassSubUnitsDrawingNumberGoesToTheLinesExtraFields()
        Using database As New LocalDatabase()
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            Dim group As New WindowGroup
            Dim windowset As New Windowset With {.Name = "Double Hung", .DisplayName = "Double Hung", .ParentWindowGroup = group}
            group.WindowSets.Add(windowset)
            windowset.Windows.Add(unit)
            asUnit.ParentWindowset = windowset
            asUnit.SeriesName = "Classic Series"
            asUnit.SubUnitName = "Unit"
            asUnit.PropertyBag = New Hashtable
            asUnit.Dimensions = New DimensionList
            asUnit.Grilleapp = New clsGrilleApp
            asUnit.GrilleQuestionGroup = New GrilleQuestionGroup
            asUnit.DataAccess = database.Open()
            Dim tree As New DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Double Hung", 0)
            asUnit.LibraryObject = New VSALibrary With {.DataAccess = asUnit.DataAccess, .PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
            ' The glass sub-unit's drawing number, in the group 092's service filtering names "Internal Use".
            Dim glass As New Window
            Dim asGlass As AWindow = glass
            asGlass.SubUnitName = "Glass"
            asGlass.VisualIndicator = "A"
            asGlass.Dimensions = New DimensionList
            glass.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Internal Use"})
            glass.QuestionGroups("Internal Use").Questions.Add(New Question With {.BackendName = "Glass Drawing#", .CurrentStringValue = "GD-17"})
            asUnit.SubUnits.Add(glass)
            Dim common As New VSACommon With {.WrappingQuestionGroups = New QuestionGroupList, .LibraryObject = asUnit.LibraryObject, .DataAccess = asUnit.DataAccess}
            common.Windows.Add(unit)
            common.WindowSets.Add(windowset)

            WeltaRia.PKLibrary.CSSharedFunctions.SetCommonProperties(common)

            ' The shared functions read the group as "Internal use".
            Assert.Contains(common.ExtraFields,
                            Function(f) f.Name = "Description_ExtraFields_GlassDrawing" AndAlso f.Value = "A|GD-17")
        End Using
    End Sub

End Class
