Imports System.Collections
Imports System.Data
Imports WeltaRia
Imports ZALDETIA.Controls.RenderControl.Primes
Imports Xunit

''' <summary>
''' WindowDrawing (PK library 220) drawing a window group's units as the configurator does:
''' asked for its drawing, the group lays out and draws its units, each unit hands itself to the library class its data access loads
''' through the class factory, and the group returns what they drew.
''' </summary>
Public Class WindowDrawingTests

    <Fact>
    Public Sub AGroupsUnitIsDrawnByTheLibraryAndItsOutlineAndGlassAreAmongTheGroupsPrimeContainers()
        Using database As New LocalDatabase()
            Dim data = database.Open()
            Dim group As New WindowGroup
            Dim windowset As New Windowset With {.ParentWindowGroup = group, .Name = "Casement"}
            Dim asSet As AWindowset = windowset
            asSet.Width = 36
            asSet.Height = 60
            group.WindowSets.Add(windowset)
            ' The library's query cache holds the unit's product tree node, as the shared functions keep it.
            Dim tree As New DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Casement", 0)
            Dim library As New VSALibrary With {.DataAccess = data, .PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
            Dim unit As New Window With {.LibraryObject = library, .DataAccess = data, .ParentWindowset = windowset, .PropertyBag = New Hashtable,
                                         .Dimensions = New DimensionList, .SubUnitName = "Unit", .SeriesName = "Casement Series",
                                         .Grilleapp = New clsGrilleApp, .GrilleQuestionGroup = New GrilleQuestionGroup}
            Dim asUnit As AWindow = unit
            asUnit.glass.Add(New Glass With {.StartX = 2, .StartY = 2, .Width = 32, .Height = 56})
            windowset.Windows.Add(unit)

            Dim containers As ArrayList = group.GetPrimeContainers()
            Dim layers = DirectCast(containers(0), PrimeContainer).oLayers.Cast(Of LayerContainer)().ToList()
            Dim frame = DirectCast(layers.Single(Function(l) l.sLayerName = "Frame").oPrimes(0), DrawRectangle)
            Assert.Equal((0.0F, 0.0F, 36.0F, 60.0F), (frame.X1, frame.Y1, frame.Width, frame.Height))
            Dim glass = DirectCast(layers.Single(Function(l) l.sLayerName = "Glass").oPrimes(0), DrawRectangle)
            Assert.Equal((2.0F, 2.0F, 32.0F, 56.0F), (glass.X1, glass.Y1, glass.Width, glass.Height))
        End Using
    End Sub

End Class
