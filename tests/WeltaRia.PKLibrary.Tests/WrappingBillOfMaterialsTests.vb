Imports System.Collections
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

    <Fact>
    Public Sub AVinylMullCoverWhoseProfileHasNoStockLengthIsStillCutToItsMull()
        ' Table 214 gives the cover's profile, 213 the allowance on the mull's length.
        Using database As New LocalDatabase("INSERT INTO AttributesGroup VALUES (214, 0)", "INSERT INTO AttributesGroup VALUES (213, 0)",
                                            "INSERT INTO Attributes VALUES (214, 'Classic Series', 'MullCoverInterior', 'Standard Mull', 'MC1', '2000-01-01')",
                                            "INSERT INTO Attributes VALUES (213, 'Classic Series', 'MullCoverInterior', 'Vertical', '0.5', '2000-01-01')")
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Double Hung", "Classic Series", "Unit Type", "Complete Unit")
            Dim mull As New Mull With {.MullType = MullTypes.FieldMull, .MullOrientation = MullOrientations.Vertical, .Width = 1.5F, .Height = 48,
                                       .CurrentAnswer = New Answer With {.DisplayName = "Standard Mull"}}
            Dim group As New WeltaRia.PKLibrary.MullHelpers.SubMullGroup
            group.AddMull(mull)
            Dim cover As New MultilevelBomPart("MullCoverInterior", 1) With {.Description = "Interior Mull Cover Vertical White"}
            Dim mullBom As New MultilevelBom("Mull 1", 1)
            ' The profile's row in table 215 leaves its stock length empty.
            Dim bill As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1028", "BillOfMaterials_Wrapping", 0)
            Dim stock As New System.Data.DataTable
            stock.Columns.Add("AttrValue")
            stock.Columns.Add("Attr2")
            stock.Columns.Add("Attr3")
            stock.Rows.Add("MC1", DBNull.Value, "White")
            bill.PropertyBag = New Hashtable From {{"SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 215 AND Attr1 = 'MC1'", stock},
                                                   {"SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 215 AND Attr1 = 'MC1'", stock}}

            ' As the vinyl mull bill (VinylMullComponentGeoBom) adds the cover.
            bill.GetType().GetMethod("MullPartInstructions", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(bill,
                New Object() {unit.ParentCommon, mull, cover, mullBom, group, Type.Missing})

            Assert.Equal("48.5", cover.Instructions.Item("Cut Length").Value)
        End Using
    End Sub

End Class
