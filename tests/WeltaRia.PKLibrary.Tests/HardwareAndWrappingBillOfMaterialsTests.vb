Imports System.Data
Imports System.Reflection
Imports TormeVex
Imports WeltaRia
Imports Xunit

''' <summary>The hardware (PK library 1025) and wrapping (1028) bills of materials, created by the class factory as the bills run them by ID.</summary>
Public Class HardwareAndWrappingBillOfMaterialsTests

    ''' <summary>Runs one of the bill's own members as its builders call it, its queries answered from the unit's library.</summary>
    Private Shared Function Run(ByVal id As String, ByVal name As String, ByVal library As VSALibrary, ByVal member As String, ByVal ParamArray arguments() As Object) As Object
        Dim bill As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", id, name, 0)
        If library IsNot Nothing Then
            bill.LibraryObject = library
            bill.PropertyBag = library.PropertyBag
        End If
        Try
            Return bill.GetType().GetMethod(member, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public).Invoke(bill, arguments)
        Catch ex As TargetInvocationException
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            Return Nothing
        End Try
    End Function

    <Fact>
    Public Sub AnOlderMultiPointLockTakesTheExtensionOfItsDoorsHeight()
        Using database As New LocalDatabase()
            ' A two-panel door locking on Panel 1, with the older multi-point lock.
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Sliding Patio Door", "Classic Series", "Hinging", "AF")
            unit.glass.AddRange({New Glass, New Glass})
            Dim hardware As New QuestionGroup With {.BackendName = "Hardware-Accessories", .Name = "Hardware-Accessories"}
            hardware.Questions.Add(BillOfMaterialsClassTests.Answered("Door Hardware", "Multi-Point Lock Pre-#404"))
            unit.QuestionGroups.Add(hardware)
            ' The item master rows of the rollers, gear and extensions, as the shared functions keep them in the query cache.
            For Each code In {"5137170", "5019520", "5020590", "5023580", "5019240"}
                Dim itemGroup As New DataTable
                itemGroup.Columns.Add("Name")
                itemGroup.Rows.Add("BHDGP Hardware")
                unit.LibraryObject.PropertyBag(" SELECT IG.Name FROM Milenix_ItemMasters IM JOIN Milenix_ItemGroups IG ON IM.GroupID = IG.GroupID WHERE Code = '" & code & "'") = itemGroup
                Dim item As New DataTable
                item.Columns.Add("UOM")
                item.Rows.Add("EA")
                unit.LibraryObject.PropertyBag(" SELECT * FROM Milenix_ItemMasters WHERE Code = '" & code & "'") = item
            Next
            Dim extension = Function(height As Single) As String
                                unit.Height = height
                                Dim panel As New MultilevelBom("Panel 1", 1)
                                Dim door As New MultilevelBom("Unit", 1)
                                door.Add(panel)
                                ' As AddPartsFromUnitToCommonFrame runs it on the door's bill.
                                Run("1025", "BillOfMaterials_Hardware_Misc", unit.LibraryObject, "Hardware_SlidingPatioDoor", unit, door)
                                Return panel.Parts.Cast(Of MultilevelBomPart)().Single(Function(p) p.Description = "Multi Point Extension").ID
                            End Function

            ' An 8-0 door takes the longest extension, one just over 6-8 the middle one.
            Assert.Equal("5019240", extension(95.9375F))
            Assert.Equal("5023580", extension(81.5F))
        End Using
    End Sub

    <Fact>
    Public Sub AVerticalMullBetweenEllipseHeadsIsRaisedToTheArcWhenTheHeadsAreCombined()
        Dim common As New VSACommon
        Dim group As New WindowGroup
        Dim windowset As New Windowset With {.Name = "Picture", .ParentWindowGroup = group}
        group.WindowSets.Add(windowset)
        ' Two 24 by 40 quarter heads of one 50" ellipse, a 2" mull 30" tall between them.
        Dim mull As New Mull With {.MullType = MullTypes.FieldMulls, .MullOrientation = MullOrientations.Vertical, .StartX = 24, .Width = 2, .Height = 30}
        For Each startX As Single In {0F, 26F}
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            asUnit.Shape = WindowTypes.Ellipse
            asUnit.StartX = startX
            asUnit.Width = 24
            asUnit.Height = 40
            asUnit.ParentWindowset = windowset
            asUnit.ParentCommon = common
            asUnit.Dimensions = New DimensionList From {New Dimension With {.BackendName = "Frame Major Radius", .Value = 25}}
            windowset.Windows.Add(unit)
            common.Windows.Add(unit)
            If startX = 0 Then
                mull.LeftWindows.Add(unit)
                asUnit.RightMulls.Add(mull)
            Else
                mull.RightWindows.Add(unit)
                asUnit.LeftMulls.Add(mull)
            End If
        Next
        windowset.mulls.Add(mull)

        Run("1028", "BillOfMaterials_Wrapping", Nothing, "CombineRadiusGeometricHeadParts", common)

        ' The arc 1" left of the mull's far side: sqrt(25^2 - 1) above its centre, 15" above the sill.
        Assert.Equal(CSng(Math.Sqrt(624) + 15), mull.Height, 3)
    End Sub

End Class
