Imports System.Collections
Imports System.Data
Imports WeltaRia
Imports Xunit

''' <summary>
''' 258's routings and assembly instructions (PK library 1029), created by the class factory and
''' run by name, as the bills of materials run them through the library.
''' </summary>
Public Class RoutingTests

    Private Shared Function DoubleHung(ByVal shape As WindowTypes) As Window
        Dim unit As New Window
        Dim asUnit As AWindow = unit
        Dim tree As New DataTable
        tree.Columns.Add("NAME")
        tree.Columns.Add("PARENT", GetType(Integer))
        tree.Rows.Add("Double Hung", 0)
        asUnit.LibraryObject = New VSALibrary With {.PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
        Dim windowset As New Windowset With {.Name = "Double Hung", .DisplayName = "Double Hung"}
        windowset.Windows.Add(unit)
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
        Dim routings As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1029", "BillOfMaterials_Routings_AssemblyInstructions", 0)
        Dim productionLine = Function(unit As Window, assembly As String) CStr(routings.GetType().GetMethod("GetProductionLine_Units_Wood").Invoke(routings, New Object() {unit, assembly}))

        Assert.Equal("Double Hung Assembly", productionLine(DoubleHung(WindowTypes.Rectangle), "Top Sash"))
        Assert.Equal("Radius and Direct Set Assembly", productionLine(DoubleHung(WindowTypes.HalfRadius), "Top Sash"))
        Assert.Equal("Double Hung Assembly", productionLine(DoubleHung(WindowTypes.HalfRadius), "Bottom Sash"))
    End Sub

End Class
