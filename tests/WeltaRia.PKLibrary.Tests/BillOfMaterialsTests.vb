Imports System.Collections
Imports System.Data
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.PKLibrary
Imports Xunit

''' <summary>A bill of materials line the shared functions make from a frame's component segment (GeoBOM).</summary>
Public Class BillOfMaterialsTests

    Private Shared Function Side(ByVal orientation As Orientation, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single) As CompSegment
        Dim segment As New CompSegment
        segment.Orientation = orientation
        ' As a line component makes its segment: the line both as the segment and as its line.
        segment.LineSeg = New LineSegment(x1, y1, x2, y2)
        segment.Seg = segment.LineSeg
        Return segment
    End Function

    <Fact>
    Public Sub AFramesHeadBecomesAPartWithItsCutLengthAnglesAndConnections()
        ' A 36 by 48 rectangular frame, its sides in turn: sill, left jamb, head, right jamb.
        Dim sides() As CompSegment = {Side(Orientation.Sill, 36, 0, 0, 0), Side(Orientation.LeftSide, 0, 0, 0, 48),
                                      Side(Orientation.Head, 0, 48, 36, 48), Side(Orientation.RightSide, 36, 48, 36, 0)}
        Dim settings As New CompSettings
        Dim assembly As New MultilevelBom
        Dim instructions As New MultilevelBomInstructionList

        Assert.True(CSSharedFunctions.CreatePartGeoBOM_CreatePart("Frame Head", "HD-100", "Frame", "Head", 0.25, settings, Nothing, assembly, sides, sides(2), instructions))

        Dim part As MultilevelBomPart = assembly.Parts(0)
        Assert.Equal("Frame Head", part.Description)
        Assert.Equal("HD-100", part.Instructions("Profile").Value)
        Assert.Equal("Head", part.Instructions("Part Orientation").Value)
        Assert.Equal("Rectangular", part.Instructions("Connection 1").Value)
        Assert.Equal("Rectangular", part.Instructions("Connection 2").Value)
        ' The head runs the frame's width, with the length the caller adds; its mitred ends cut at 45 degrees.
        Assert.Equal(36.25, CDbl(part.Instructions("Cut Length").Value), 3)
        Assert.Equal("45", part.Instructions("Cut Angle 1").Value)
        Assert.Equal("45", part.Instructions("Cut Angle 2").Value)
    End Sub

    <Fact>
    Public Sub ASpecialOrderHardwarePartTakesItsVendorsPartNumberLeadTimeAndPrice()
        Using database As New LocalDatabase()
            Dim library As New VSALibrary With {.DataAccess = database.Open(), .PropertyBag = New Hashtable}
            ' The vendor's row, as the shared functions keep it in the library's query cache.
            Dim rows As New DataTable
            For Each column In {"Vendor", "VendorPartNumber", "VendorPartDescription", "Price", "VendorLeadTime"}
                rows.Columns.Add(column)
            Next
            rows.Rows.Add("Acme", "L-7", "Lever set", "12.5", "2.3")
            library.PropertyBag(" SELECT Vendor, VendorPartNumber, VendorPartDescription, Price, VendorLeadTime FROM Milenix_SP_Purchasing_SpecialOrderHardware" &
                                " WHERE FamilyID LIKE 'BHDDR' AND PartLookup LIKE 'Lever' AND IFNULL(ObsoleteDate, DATE('now', '+1 days')) > DATE('now')") = rows
            Dim assembly As New MultilevelBom("Hardware", 1)

            ' As the bills of materials run it, by library ID (PK 1025).
            library.RunPKLibraryClassFunction(1025, "BillOfMaterials_Hardware_Misc", "CreatePartByLookup", New Object() {assembly, "Lock", "BHDDR", "", "Lever", 2.0F, "Bronze", "", "", Nothing, Nothing})

            Dim part As MultilevelBomPart = assembly.Parts(0)
            Assert.Equal("Lock-Acme", part.ID)
            Assert.True(part.SpecialOrder)
            Assert.Equal("L-7", part.Instructions.Item("Vendor Part Number").Value)
            ' A lead time rounds up to whole days.
            Assert.Equal("3", part.Instructions.Item("Purchased Leadtime").Value.ToString())
            Assert.Equal("12.50", part.Instructions.Item("Price").Value)
            Assert.Equal("Lever, L-7", part.Instructions.Item("PurchaseDescription").Value)
            Assert.Equal("Bronze", part.Instructions.Item("EDI Color").Value)
            Assert.Equal("2", part.Instructions.Item("Quantity").Value)
        End Using
    End Sub

    <Fact>
    Public Sub APartsInstructionsHashTheSameInAnyOrder()
        Dim listed As New MultilevelBomInstructionList
        listed.Add(New MultilevelBomInstruction("Profile", "HD-100"))
        listed.Add(New MultilevelBomInstruction("Cut Length", 36.25))
        Dim reversed As New MultilevelBomInstructionList
        reversed.Add(New MultilevelBomInstruction("Cut Length", 36.25))
        reversed.Add(New MultilevelBomInstruction("Profile", "HD-100"))

        Assert.Equal(CSSharedFunctions.GetMD5Checksum(listed), CSSharedFunctions.GetMD5Checksum(reversed))
    End Sub

    <Fact>
    Public Sub AForgentHungFramesBalanceAndLimiterLocationsStepWithEachSashsOwnCoils()
        Using database As New LocalDatabase()
            ' A 60" high Forgent 2.0 double hung with an even sash split and no custom split.
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            Dim windowset As New Windowset With {.Name = "Forgent New Construction (2.0)", .DisplayName = "Double Hung"}
            windowset.Windows.Add(unit)
            asUnit.ParentWindowset = windowset
            asUnit.SeriesName = "Forgent Series"
            asUnit.Height = 60
            asUnit.PropertyBag = New Hashtable
            asUnit.Dimensions = New DimensionList
            asUnit.Dimensions.Add(New Dimension With {.BackendName = "Sash Split", .CurrentAnswer = New Answer With {.BackendName = "Even", .StringValue = "Even"}})
            asUnit.DataAccess = database.Open()
            asUnit.LibraryObject = New VSALibrary With {.DataAccess = asUnit.DataAccess, .PropertyBag = New Hashtable}
            Dim tree As New DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Double Hung", 0)
            asUnit.LibraryObject.PropertyBag("SELECT NAME, PARENT FROM Tree WHERE ID = 0") = tree
            ' Its frame as the Forgent balances leave it: two top coils and four bottom coils moved into Frame Hardware.
            Dim frame As New MultilevelBom("Frame", 1)
            Dim hardware As New MultilevelBom("Frame Hardware", 1)
            For Each coil In {"Coil Top Sash LH", "Coil Top Sash RH", "Coil Bottom Sash LH", "Coil Bottom Sash LH", "Coil Bottom Sash RH", "Coil Bottom Sash RH"}
                hardware.Parts.Add(New MultilevelBomPart("1100000185", 1) With {.Description = coil})
            Next
            frame.Add(hardware)
            Dim bill As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1025", "BillOfMaterials_Hardware_Misc", 0)

            bill.GetType().GetMethod("CreateFrameInstructions_ForgentBalanceAndSashStopLocations", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(bill, New Object() {unit, frame})

            ' Half the unit plus 5 3/16 above, 3 5/16 below; the bottom's two pairs of coils raise it and the limiter a step of 1.5.
            Assert.Equal("35.1875", frame.Instructions.Item("Top Balance Location").Value)
            Assert.Equal("34.8125", frame.Instructions.Item("Bottom Balance Location").Value)
            Assert.Equal("12.75", frame.Instructions.Item("Sash Limiter Location").Value)
        End Using
    End Sub

    <Fact>
    Public Sub AHung916UnitsBottomSashGetsItsLockBaseAndCover()
        Using database As New LocalDatabase()
            ' A #916 double hung, its bill holding a top and a bottom sash.
            Dim asUnit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Double Hung", "Classic Series", "Model", "#916")
            asUnit.BaseProductType = ProductTypes.DoubleHung
            ' The item master rows of the pivot, keeper, lock base and cover, as the shared functions keep them in the query cache.
            For Each code In {"5113300", "5162260", "5162100", "5162180"}
                Dim group As New DataTable
                group.Columns.Add("Name")
                group.Rows.Add("BHDDH Hardware")
                asUnit.LibraryObject.PropertyBag(" SELECT IG.Name FROM Milenix_ItemMasters IM JOIN Milenix_ItemGroups IG ON IM.GroupID = IG.GroupID WHERE Code = '" & code & "'") = group
                Dim item As New DataTable
                item.Columns.Add("UOM")
                item.Rows.Add("EA")
                asUnit.LibraryObject.PropertyBag(" SELECT * FROM Milenix_ItemMasters WHERE Code = '" & code & "'") = item
            Next
            Dim bill As New MultilevelBom("Unit", 1)
            Dim bottom As New MultilevelBom("Sash - Bottom", 1)
            bill.Add(New MultilevelBom("Sash - Top", 1))
            bill.Add(bottom)
            asUnit.MultiLevelBOM.Add(bill)
            Dim common As VSACommon = asUnit.ParentCommon
            common.DataAccess = asUnit.DataAccess

            ' As the bill of materials runs it, by library ID (PK 1025).
            asUnit.LibraryObject.RunPKLibraryClassFunction(1025, "BillOfMaterials_Hardware_Misc", "CSAfterCommonBOMCalculated_Hardware_Misc", New Object() {common})

            Assert.Contains(bottom.Parts.Cast(Of MultilevelBomPart), Function(p) p.Description = "Sash Lock Base")
            Assert.Contains(bottom.Parts.Cast(Of MultilevelBomPart), Function(p) p.Description = "Sash Lock Cover")
        End Using
    End Sub

End Class
