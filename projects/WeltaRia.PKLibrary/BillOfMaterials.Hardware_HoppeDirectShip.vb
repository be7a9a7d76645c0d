' Marks loose Hoppe handle hardware in each window's multilevel bill of materials as direct-ship.
' For each window and each MultiLevelBOM index, the routine first collects candidate parts. For a
' stand-alone Door Handle Set component window it takes every part, and otherwise it takes the
' loose handle parts found by GetLooseComponentPartsInBOM. It then checks each candidate's vendor
' rows from the item masters. Only when every candidate qualifies does a second pass rename each
' candidate to the generic direct-ship part number and copy vendor number, lead time and cost into
' its instructions.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Math
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.Interface

Partial Public Class BillOfMaterials
   Inherits GeneratedScript_BillOfMaterials

   Private Sub Hardware_HoppeDirectShip(ByVal common As WeltaRia.AVSACommon)
      'Get Windows with Loose Handles

      For iWin As Integer = 0 To common.Windows.Count - 1
         ' Candidates and flags are rebuilt for each MultiLevelBOM index, so a result for one
         ' index never carries over to the next.
         For iBOM As Integer = 0 To common.Windows(iWin).MultiLevelBOM.Count - 1
            Dim tPartColl As New MultilevelBomPartList
            ' Set only for stand-alone Door Handle Set windows. It waives the "Handle Set" part
            ' type check below and enables the Direct Ship Hardware instruction and purchasing
            ' route.
            Dim bWindowHasLooseInsetGlassHoppe As Boolean = False
            If CSSharedFunctions.CC_IsStandAloneComponentPartsDoorHandleSets(common.Windows(iWin)) Then 'this is a Door Handle component part that is a stand alone window
               If CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(iWin), "Component Parts", "Hardware Type", True, "") = "Door Handle Set" Then
                  bWindowHasLooseInsetGlassHoppe = True
                  ' Every part of every BOM under this index becomes a candidate, with no
                  ' filtering by part type.
                  For Each tBOM As MultilevelBom In common.Windows(iWin).MultiLevelBOM(iBOM)
                     For Each tPart As MultilevelBomPart In tBOM.Parts
                        tPartColl.Add(tPart)
                     Next
                  Next
               End If
            Else ''this is a normal build window
               GetLooseComponentPartsInBOM(common.Windows(iWin), common.Windows(iWin).MultiLevelBOM(iBOM), "Loose Handle", tPartColl)
            End If
            'Do all Loose Inset Glass contain the Hoppe Part #

            Dim bAllHaveHoppePart As Boolean = False
            ' Together with bAllHaveHoppePart this means every candidate must be non-special-order
            ' with a HOPPE 12900 vendor row, and at least one must be a Handle Set part or belong
            ' to a flagged window. An empty collection leaves bAllHaveHoppePart False, so nothing
            ' is changed.
            Dim bOneMissingHoppePart As Boolean = False
            For Each tPart As MultilevelBomPart In tPartColl
               Dim bHasHoppePart As Boolean = False
               If tPart.SpecialOrder = False Then
                  Dim vendorPartData As DataTable = CSSharedFunctions.BOM_GetAllVendorPartLocationFromItemMasters(common.Windows(iWin).LibraryObject, tPart.ID)
                  For Each testRow As DataRow In vendorPartData.Rows
                     If testRow("Name") IsNot Nothing AndAlso Not IsDBNull(testRow("Name")) Then
                        ' Only an exact match of the vendor name counts.
                        If testRow("Name") = "HOPPE 12900" Then
                           bHasHoppePart = True
                           Exit For
                        End If
                     End If
                  Next
                  If bHasHoppePart AndAlso (GetInstructionValues(tPart.Instructions("Part Type")) = "Handle Set" Or bWindowHasLooseInsetGlassHoppe = True) Then
                     bAllHaveHoppePart = True
                  End If
               End If

               ' A special-order part fails even if it has the Hoppe vendor row, and the loop
               ' stops at the first failure.
               If bHasHoppePart = False Or tPart.SpecialOrder = True Then
                  bOneMissingHoppePart = True
                  Exit For
               End If
            Next
            If bAllHaveHoppePart = True And bOneMissingHoppePart = False Then
               'Add "Direct Ship Hardware", "Yes"
               'Turn isSpecial = True
               'set Part Number to: 'Hardware-Hoppe-DirectShip
               For Each tBOM As MultilevelBom In common.Windows(iWin).MultiLevelBOM(iBOM)
                  ' This pass walks the BOMs rather than tPartColl so that the owning tBOM is at
                  ' hand for the assembly instruction and routing.
                  For Each tPart As MultilevelBomPart In tBOM.Parts
                     'Do all Loose Inset Glass contain the Hoppe Part #
                     If tPartColl.Contains(tPart) Then
                        ' The lookup still uses the original part ID, so it must run before the ID
                        ' is replaced below.
                        Dim vendorPartData As DataTable = CSSharedFunctions.BOM_GetAllVendorPartLocationFromItemMasters(common.Windows(iWin).LibraryObject, tPart.ID)
                        For Each testRow As DataRow In vendorPartData.Rows
                           If testRow("Name") IsNot Nothing AndAlso Not IsDBNull(testRow("Name")) Then
                              If testRow("Name") = "HOPPE 12900" Then
                                 If bWindowHasLooseInsetGlassHoppe = True Then
                                    ' Added to the part's owning BOM, once for each converted
                                    ' part, and only for stand-alone Door Handle Set windows.
                                    AddNewAssembyInstruction(tBOM, "Direct Ship Hardware", "Yes")
                                    CSSharedFunctions.BOM_AddRouteCodes(tBOM.Routing, "Bradedor Purchasing", RouteCodes.BradedorPurchasing, 0, 0.0)
                                 End If
                                 ' The description and the Milenix Part Number instruction must
                                 ' read tPart.ID before the ID is replaced with the generic part
                                 ' number.
                                 tPart.Description &= ", Milenix Part: " & tPart.ID
                                 Dim partInstructions As MultilevelBomInstructionList = tPart.Instructions
                                 partInstructions.Add(New MultilevelBomInstruction("Milenix Part Number", tPart.ID))
                                 ' Marking the part as special order means a later pass over the
                                 ' same BOM would treat it as failing the Hoppe check.
                                 tPart.SpecialOrder = True

                                 tPart.ID = "Hardware-Hoppe-DirectShip"

                                 ' All values come from the same matching row, testRow. Columns
                                 ' other than the three named below are ignored.
                                 For column As Integer = 0 To vendorPartData.Columns.Count - 1
                                    Dim sResult As String = ""
                                    Dim retval As Object = testRow(column)
                                    If Not retval Is Nothing AndAlso Not IsDBNull(retval) Then sResult = retval
                                    Select Case vendorPartData.Columns(column).ColumnName
                                       Case "VendorPartNumber"
                                          ' An empty or null vendor number becomes "N/A", which
                                          ' then appears in both instructions and in the
                                          ' description.
                                          If sResult = "" Then sResult = "N/A"
                                          partInstructions.Add(New MultilevelBomInstruction("Vendor Part Number", sResult))
                                          partInstructions.Add(New MultilevelBomInstruction("EDI Vendor Part Number", sResult))
                                          tPart.Description &= ", Vendor Part: " & sResult

                                       Case "LeadTime"
                                          ' Non-numeric values become 0, and fractions round up.
                                          ' For example, "2.3" gives Ceiling(2.3) = 3, stored as
                                          ' "3".
                                          If Not IsNumeric(sResult) Then sResult = "0"
                                          partInstructions.Add(New MultilevelBomInstruction("Purchased Leadtime", _
                                             CStr(Ceiling(CSng(sResult)))))

                                       Case "BaseCost"
                                          Dim sBaseCost As String
                                          ' Zero, null or non-numeric costs fall back to "0.01".
                                          If IsNumeric(sResult) AndAlso Not (CDec(sResult) = 0) Then
                                             Dim curProductCost As Decimal = CDec(sResult)
                                             ' Costs that are exact at two decimals are stored
                                             ' formatted: 12.5 gives "12.50". Otherwise the full
                                             ' value is kept: 12.345 formats to 12.35, which
                                             ' differs, so "12.345" is stored.
                                             If CDbl(curProductCost) = CDbl(FormatNumber(curProductCost, 2)) Then
                                                sBaseCost = FormatNumber(curProductCost, 2)
                                             Else
                                                sBaseCost = curProductCost
                                             End If
                                          Else
                                             sBaseCost = "0.01"
                                          End If
                                          ' The same string is used for the price, the cost and
                                          ' the EDI price.
                                          partInstructions.Add(New MultilevelBomInstruction("Price", sBaseCost))
                                          partInstructions.Add(New MultilevelBomInstruction("Cost", sBaseCost))
                                          partInstructions.Add(New MultilevelBomInstruction("EDI Price", sBaseCost))
                                    End Select
                                 Next

                                 ' The description now holds the Milenix and vendor part numbers
                                 ' added above.
                                 partInstructions.Add(New MultilevelBomInstruction("PurchaseDescription", tPart.Description))
                                 partInstructions.Add(New MultilevelBomInstruction("EDI Part Description", tPart.Description))
                                 ' Stops after the first matching row, so duplicate HOPPE 12900
                                 ' rows cannot convert the part twice or add instructions twice.
                                 Exit For
                              End If
                           End If
                        Next
                     End If
                  Next
               Next
            End If
         Next
      Next
   End Sub

End Class
