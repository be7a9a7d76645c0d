Imports System.Reflection
Imports TormeVex
Imports WeltaRia
Imports Xunit

''' <summary>257's wrapping bill of materials (PK library 1028), created by the class factory as the bills run it by ID.</summary>
Public Class WrappingBillOfMaterialsTests

    ''' <summary>A private function of the wrapping bill, run as the bill's own jobs run it.</summary>
    Private Shared Function RunBill(ByVal name As String, ByVal ParamArray arguments As Object()) As Object
        Dim bill As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1028", "BillOfMaterials_Wrapping", 0)
        Return bill.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(bill, arguments)
    End Function

    <Fact>
    Public Sub AWindquestBrickmouldHeadPieceIsAsThickAsTheSillAndSidePiecesTakeIt()
        Using database As New LocalDatabase()
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Double Hung", "Windquest Series", "Unit Type", "Complete Unit")
            Dim wrapping As New VSAWrapping
            wrapping.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Casing-Jambs-Trim", .Name = "Casing-Jambs-Trim"})
            unit.ParentWrapping = wrapping

            ' As the vinyl exterior casing bill sizes each piece of a 2" brickmould.
            Dim sill As CompSettings = RunBill("VinylGetExteriorAccessoryPartOffsets", unit.ParentCommon, "Sill", "2"" Brickmould")
            Dim head As CompSettings = RunBill("VinylGetExteriorAccessoryPartOffsets", unit.ParentCommon, "Head", "2"" Brickmould")

            Assert.Equal(1.625F, sill.HeadO)
            Assert.Equal(sill.HeadO, head.HeadT)
            Assert.Equal(1.625F, head.SillO)
        End Using
    End Sub

End Class
