Imports System.Reflection
Imports TormeVex
Imports WeltaRia
Imports Xunit

''' <summary>The sliding window sash and door frame parts of the frame and sash bill of materials (PK library 1026), created by the class factory as the bills run it by ID.</summary>
Public Class SlidingAndDoorFrameBillOfMaterialsTests

    ''' <summary>Runs one of the bill's own members as its builders call it, its queries answered from the unit's library.</summary>
    Private Shared Function Run(ByVal library As VSALibrary, ByVal member As String, ByVal ParamArray arguments() As Object) As Object
        Dim bill As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1026", "BillOfMaterials_Frame_Sash", 0)
        bill.LibraryObject = library
        bill.PropertyBag = library.PropertyBag
        Try
            Return bill.GetType().GetMethod(member, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(bill, arguments)
        Catch ex As TargetInvocationException
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            Return Nothing
        End Try
    End Function

    <Fact>
    Public Sub ANewConstructionTripleSplitInThirdsCutsTheLeftSashsAtriumHeadCoverToItsThirdLessItsDeduction()
        Using database As New LocalDatabase()
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Forgent New Construction Triple Sliding Window", "Forgent Series")
            unit.Width = 60
            unit.Height = 36
            unit.Dimensions.Add(New Dimension With {.BackendName = "Sash Split", .CurrentAnswer = New Answer With {.BackendName = "1/3 - 1/3 - 1/30.3333333", .DisplayName = "1/3 - 1/3 - 1/3"}})

            ' As the sliding sash bill cuts the left sash's glazing bead cover (1448) on its head.
            Dim length = CSng(Run(unit.LibraryObject, "GetCutLengthForgentTripleSlidingAndSlidingWindow", unit, New MultilevelBom("Sash - Left", 1), "1448", "Head", "Glazing Bead Cover"))

            Assert.Equal(20 - 3.331, length, 3)
        End Using
    End Sub

End Class
