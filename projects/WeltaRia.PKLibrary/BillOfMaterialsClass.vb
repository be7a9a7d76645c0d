Imports TormeVex
Imports TormeVex.Scheduling
Imports WeltaRia
Imports System.Data.SqlClient

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Build Hardware Routings and Instructions 2"

   ''' <summary>
   ''' Adds routings, finish, planner, price, leadtimes and vendor colour codes to each Tri Euro
   ''' Hinge with a purchased colour, in this assembly and all sub-assemblies.
   ''' </summary>
   Private Sub TriEuroHingePurchasingRoutingsAndInstructions2(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)
      Dim oPart As CommonLibrary.MultilevelBomPart
      For Each oPart In oAssembly.Parts
         'This sub assumes RemoveExteriorColorFromBOM has been applied to black parts in WindowObject

         If (GetInstructionValues(oPart.Instructions("Part Type")) = "Tri Euro Hinge" And _
         Not oPart.Instructions("Purchased Color") Is Nothing) Then
            Dim oRefinishing As Boolean = False
            Dim sColor As String = GetInstructionValues(oPart.Instructions("Purchased Color"))
            Dim sAnswer As String = GetInstructionValues(oPart.Instructions("Color"))
            Dim iPurchasedLeadtime, iRushPurchasedLeadtime As Integer

            'Common Question Section Element
            'When user selects 'Mill' for any part in BOM that is paint purchased, replace "Mill" with Actual Color selected
            'Refinishing Routings
            Dim sDepartment As String = CStr(DirectCast(Me, VSAPKLibrary).LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", New Object() {oWindow, "Unit"}))
            'This (below) is how we should refer to parts when built as only components and not part of a window
            If CSSharedFunctions.CC_IsStandAloneComponentParts(oWindow) Then sDepartment = "Component Parts Packaging"

            Dim sFinishType As String = "70% Fluoropolymer"
            ' Mill means the part is bought unpainted and refinished, which sets oRefinishing for
            ' the vendor colour code steps below.
            Select Case sColor
               Case "Mill"

                  oRefinishing = True

                  Select Case sAnswer

                     ' Matching is case-sensitive, so both spellings of Hazelnut are listed.
                     Case "Autumn Spice", "Cafe Noir", "Cashmere Pearl", "Cosmic Gray", "Driftwood", "Espresso", "Galaxy Silver", "Golden Harvest", _
                     "Hazelnut", "HAZELNUT", "Night Sky", "Pearlescent White", "Pesto", _
                     "Silverstorm"
                        sFinishType = "Mica 70% Fluoropolymer"
                        AddNewPartInstruction(oPart, "2086W - Mica Aluminum", sDepartment)
                     Case "Custom", _
                     "1st Custom Color", "2nd Custom Color", "3rd Custom Color", "4th Custom Color", "5th Custom Color"

                        sFinishType = "70% Fluoropolymer"
                        AddNewPartInstruction(oPart, "2087W - Custom Aluminum", sDepartment)
                        If Not oWindow.QuestionGroups("Species-Finish-Color") Is Nothing AndAlso _
                           Not oWindow.QuestionGroups("Species-Finish-Color").Questions("Custom Euro Hinge Color") Is Nothing AndAlso _
                           oWindow.QuestionGroups("Species-Finish-Color").Questions("Custom Euro Hinge Color").Visible Then
                           Dim sEuroHingeCustomColor As String = oWindow.QuestionGroups("Species-Finish-Color").Questions("Custom Euro Hinge Color").CurrentStringValue
                           If sEuroHingeCustomColor.Length > 0 Then AddNewPartInstruction(oPart, "Color", sEuroHingeCustomColor)
                           ' sAnswer takes the question's text even when it is empty, so the price
                           ' test, leadtime lookups and custom colour checks below use this text
                           ' instead of the original answer.
                           sAnswer = sEuroHingeCustomColor
                        End If

                     Case Else
                        sFinishType = "70% Fluoropolymer"
                        ' The lookup key is the proper-cased colour name, so "HAZELNUT" and
                        ' "Hazelnut" both look up "Hazelnut". Only the exact string "True" selects
                        ' the custom aluminium routing; anything else selects lineal extrusions.
                        Dim bPaintedInBradedor As Boolean = CommonConstants.PK_LookupAttribute(oWindow, "448", StrConv(sAnswer, VbStrConv.ProperCase), "-", "-") = "True"
                        If bPaintedInBradedor Then
                           AddNewPartInstruction(oPart, "2087W - Custom Aluminum", sDepartment)
                        Else
                           AddNewPartInstruction(oPart, "2046W - Lineal Aluminum Extrusions", sDepartment)
                        End If

                  End Select
               ' This case is a variable, so it matches when the purchased colour equals the
               ' selected colour. A purchased colour that is neither Mill nor the selected colour
               ' adds no routing, but the part still gets the instructions below.
               Case sAnswer 'Purchased Stock
                  Dim bPaintedInBradedor As Boolean = CommonConstants.PK_LookupAttribute(oWindow, "448", StrConv(sAnswer, VbStrConv.ProperCase), "-", "-") = "True"
                  If bPaintedInBradedor Then
                     AddNewPartInstruction(oPart, "2087W - Custom Aluminum", sDepartment)
                  Else
                     AddNewPartInstruction(oPart, "2046W - Lineal Aluminum Extrusions", sDepartment)
                  End If
            End Select

            'Common RoutingsSection
            Dim sPlanner As String = ""

            'Inventory Method
            Dim sInventoryMethod As String = "PTS"
            Dim oPartList As New CommonLibrary.MultilevelBomPartList
            oPartList.Add(oPart)
            ' The lookup sets the Planner instruction on oPart, which the next line reads.
            oPartList = LookupIMValue_PartList(oWindow.ParentCommon, oPartList, "Planner")
            sPlanner = GetInstructionValues(oPart.Instructions("Planner"))
            ' StartsWith is case-sensitive. Any planner not starting with "PTO" is PTS and not a
            ' special order.
            If sPlanner.StartsWith("PTO") Then
               sInventoryMethod = "PTO"
               oPart.SpecialOrder = True
            Else
               oPart.SpecialOrder = False
            End If
            ' This part is always a special order, but its inventory method still follows the
            ' planner.
            If oPart.ID = "5094380" Then oPart.SpecialOrder = True

            AddNewPartInstruction(oPart, "Inventory Method", sInventoryMethod)

            'FinishType
            AddNewPartInstruction(oPart, "Finish Type", sFinishType)

            'Price and Cost
            Dim sQuantity As String = GetInstructionValues(oPart.Instructions("Quantity"))

            'Build Routings section here
            'Generate the purchased color/material word string and call the routings
            Dim sCreateColorMaterialWord As String = sColor
            ' For Mill parts the description names the selected colour rather than "Mill".
            If sColor = "Mill" Then sCreateColorMaterialWord = sAnswer

            'get the product sequence from window and add it to descriptions.
            Dim sInstruction As String = GetInstructionValues(oAssembly.Instructions("Product Sequence"))
            ' With no product sequence the description ends in a trailing ", ".
            If sInstruction.Length > 0 Then sInstruction = "Deliver To: " & sInstruction

            ' Example: "Tri Euro Hinge, Espresso, Mica 70% Fluoropolymer, Quantity: 4, Deliver To:
            ' " followed by the sequence.
            AddNewPartInstruction(oPart, "PurchaseDescription", GetInstructionValues(oPart.Instructions("Part Type")) & ", " & sCreateColorMaterialWord & ", " & sFinishType & ", Quantity: " & sQuantity & ", " & sInstruction)

            Dim dPrice As Single = 0
            ' Contains is case-sensitive. After the custom hinge colour has replaced sAnswer, the
            ' match depends on that text, not on the "Custom" answer.
            If sAnswer.Contains("Custom") Then
               dPrice = 12.3
            Else
               dPrice = 10.19
            End If

            ' Price and cost always carry the same value.
            AddNewPartInstruction(oPart, "Price", dPrice)
            AddNewPartInstruction(oPart, "Cost", dPrice)
            ' The check keeps one route code per assembly when it holds several hinges.
            If Not BOM_CheckRouteCodeExist(oAssembly, "Bradedor Purchasing") Then BOM_AddRouteCodes(oAssembly.Routing, "Bradedor Purchasing", 107, 0, 0)

            'Add Purchased Leadtime and Rush Purchased Leadtime Instructions
            iPurchasedLeadtime = GetPaintedAluminumExtrusionVendorLeadtimeValue(oWindow, sAnswer.ToUpper, sFinishType, "Purchased Leadtime")
            iRushPurchasedLeadtime = GetPaintedAluminumExtrusionVendorLeadtimeValue(oWindow, sAnswer.ToUpper, sFinishType, "Rush Purchased Leadtime")
            AddNewPartInstruction(oPart, "Purchased Leadtime", iPurchasedLeadtime)
            AddNewPartInstruction(oPart, "Rush Purchased Leadtime", iRushPurchasedLeadtime)

            'Additional Routings to get Vendor Name, Vendor Number, Vendor Color Code info for window and part brought in from Admin Section
            If oRefinishing = True Then

               Dim sCCC As String = ""
               ' The description defaults to the part's current Color, which may already hold the
               ' custom hinge colour added above.
               Dim sMilenixColorCode As String = GetInstructionValues(oPart.Instructions("Color"))
               Dim sKCCDescr As String = sMilenixColorCode

               ' This matches "1st Custom Color" through "5th Custom Color" but not the bare
               ' "Custom". Stripping the suffix leaves the prefix, for example "1st", which names
               ' the questions "1st Custom Exterior Color" and "1st Custom Exterior Milenix Color
               ' Code".
               If sAnswer.EndsWith(" Custom Color") Then

                  'not all custom parts will require a custom name when ordered from vendors. 
                  sMilenixColorCode = sAnswer.Replace(" Custom Color", "")

                  If Not oWindow.QuestionGroups("Species-Finish-Color") Is Nothing Then
                     If Not oWindow.QuestionGroups("Species-Finish-Color").Questions(sMilenixColorCode & " Custom Exterior Color") Is Nothing AndAlso _
                     oWindow.QuestionGroups("Species-Finish-Color").Questions(sMilenixColorCode & " Custom Exterior Color").Visible AndAlso _
                     oWindow.QuestionGroups("Species-Finish-Color").Questions(sMilenixColorCode & " Custom Exterior Color").CurrentStringValue.Length > 0 Then
                        sKCCDescr = oWindow.QuestionGroups("Species-Finish-Color").Questions(sMilenixColorCode & " Custom Exterior Color").CurrentStringValue
                        AddNewPartInstruction(oPart, "Color", "Custom " & sKCCDescr)
                        ' The description is changed only when it contains the answer text, for
                        ' example "1st Custom Color" becomes "Custom " followed by the entered
                        ' name.
                        If oPart.Description.Contains(sAnswer) Then oPart.Description = oPart.Description.Replace(sAnswer, "Custom " & sKCCDescr)
                     End If
                     If Not oWindow.QuestionGroups("Species-Finish-Color").Questions(sMilenixColorCode & " Custom Exterior Milenix Color Code") Is Nothing AndAlso _
                     oWindow.QuestionGroups("Species-Finish-Color").Questions(sMilenixColorCode & " Custom Exterior Milenix Color Code").Visible AndAlso _
                     oWindow.QuestionGroups("Species-Finish-Color").Questions(sMilenixColorCode & " Custom Exterior Milenix Color Code").CurrentStringValue.Length > 0 Then
                        sCCC = oWindow.QuestionGroups("Species-Finish-Color").Questions(sMilenixColorCode & " Custom Exterior Milenix Color Code").CurrentStringValue
                        AddNewPartInstruction(oPart, "Supplier Color Code", sCCC)
                     End If
                  End If

               Else
                  ' Non-custom colours take their code from the attribute lookup. For custom
                  ' colours sCCC stays "" unless the code question is visible and answered.
                  sCCC = CommonConstants.PK_LookupAttribute(oWindow, "276", "MilenixColorCode", sAnswer, "-")
               End If

               ' Vendor rows are looked up by finish type and colour code.
               Dim dtVendorInfo As DataTable = BOM_GetMilenixColorCodeInfo(oWindow.LibraryObject, sFinishType, sCCC, True)
               If Not dtVendorInfo Is Nothing AndAlso dtVendorInfo.Rows.Count > 0 Then

                  Dim sKKC As String = ""
                  Dim sMilenixColorCodeDescr As String = ""
                  Dim sMilenixColorAbbreviation As String = ""

                  ' The first row fixes the Milenix colour code. Later rows with a different code
                  ' are skipped, so only vendors of the first returned code are recorded, and the
                  ' table's row order decides which code wins.
                  For i As Integer = 0 To dtVendorInfo.Rows.Count - 1

                     Dim vRow As DataRow = dtVendorInfo.Rows(i)

                     Dim sCurrMilenixColorCode As String = ""
                     Dim sCurrMilenixColorCodeDescription As String = ""
                     Dim sCurrMilenixColorCodeAbbrev As String = ""
                     Dim sCurrVendorName As String = ""
                     Dim sCurrVendorNumber As String = ""
                     Dim sCurrVendorColorCode As String = ""

                     For Each vColumn As DataColumn In dtVendorInfo.Columns

                        ' DBNull columns leave their field as "".
                        If Not IsDBNull(vRow(vColumn)) Then

                           Select Case vColumn.ColumnName
                              Case "MilenixColorCode"
                                 sCurrMilenixColorCode = vRow(vColumn).ToString
                              Case "Color"
                                 sCurrMilenixColorCodeDescription = vRow(vColumn).ToString
                              Case "Abbreviation"
                                 sCurrMilenixColorCodeAbbrev = vRow(vColumn).ToString
                              Case "VendorName"
                                 sCurrVendorName = vRow(vColumn).ToString
                              Case "VendorNumber"
                                 sCurrVendorNumber = vRow(vColumn).ToString
                              Case "VendorColorCode"
                                 sCurrVendorColorCode = vRow(vColumn).ToString
                           End Select

                        End If

                     Next

                     If i = 0 Then
                        sKKC = sCurrMilenixColorCode
                        sMilenixColorCodeDescr = sCurrMilenixColorCodeDescription
                        sMilenixColorAbbreviation = sCurrMilenixColorCodeAbbrev
                     ElseIf sKKC <> sCurrMilenixColorCode Then
                        Continue For
                     End If

                     ' Each vendor number selects its own set of instruction names. Vendor numbers
                     ' not listed add nothing.
                     Select Case sCurrVendorNumber
                        Case "10388", "97814"
                           AddNewPartInstruction(oPart, "Akzo Kkron Vendor Name", sCurrVendorName)
                           AddNewPartInstruction(oPart, "Akzo Kkron Vendor Number", sCurrVendorNumber)
                           AddNewPartInstruction(oPart, "Akzo Kkron Color Code", sCurrVendorColorCode)

                        Case "10388", "97814"
                           AddNewPartInstruction(oPart, "Akzo Stain Vendor Name", sCurrVendorName)
                           AddNewPartInstruction(oPart, "Akzo Stain Vendor Number", sCurrVendorNumber)
                           AddNewPartInstruction(oPart, "Akzo Stain Color Code", sCurrVendorColorCode)

                        Case "11710"
                           AddNewPartInstruction(oPart, "Crystal Vendor Name", sCurrVendorName)
                           AddNewPartInstruction(oPart, "Crystal Vendor Number", sCurrVendorNumber)
                           AddNewPartInstruction(oPart, "Crystal Color Code", sCurrVendorColorCode)

                        Case "11711"
                           AddNewPartInstruction(oPart, "CrystalMosinee Vendor Name", sCurrVendorName)
                           AddNewPartInstruction(oPart, "CrystalMosinee Vendor Number", sCurrVendorNumber)
                           AddNewPartInstruction(oPart, "CrystalMosinee Color Code", sCurrVendorColorCode)

                        Case "14320"
                           AddNewPartInstruction(oPart, "Linetec Vendor Name", sCurrVendorName)
                           AddNewPartInstruction(oPart, "Linetec Vendor Number", sCurrVendorNumber)
                           AddNewPartInstruction(oPart, "Linetec Color Code", sCurrVendorColorCode)

                        Case "98523", "17590", "17591"
                           AddNewPartInstruction(oPart, "Sherwin Williams Vendor Name", sCurrVendorName)
                           AddNewPartInstruction(oPart, "Sherwin Williams Color Vendor Number", sCurrVendorNumber)
                           AddNewPartInstruction(oPart, "Sherwin Williams Color Code", sCurrVendorColorCode)

                     End Select

                  Next

                  AddNewPartInstruction(oPart, "Milenix Color Code", sKKC)
                  AddNewPartInstruction(oPart, "Milenix Color Code Description", sMilenixColorCodeDescr)
                  AddNewPartInstruction(oPart, "Milenix Color Code Abbreviation", sMilenixColorAbbreviation)
                  dtVendorInfo.Dispose()

               ElseIf Not dtVendorInfo Is Nothing AndAlso dtVendorInfo.Rows.Count = 0 Then
                  ' An empty result records a placeholder code so the purchase description below
                  ' shows it. When the table is Nothing, neither branch runs.
                  AddNewPartInstruction(oPart, "Crystal Color Code", "NOT AVAILABLE AT TIME OF CONFIG")
               End If
               ' Refinished parts get a second PurchaseDescription that adds the colour
               ' description and the Crystal colour code.
               AddNewPartInstruction(oPart, "PurchaseDescription", GetInstructionValues(oPart.Instructions("Part Type")) & ", " & _
               sKCCDescr & ", Crystal Color Code: " & _
               GetInstructionValues(oPart.Instructions("Crystal Color Code")) & ", " & _
               sFinishType & ", Quantity: " & sQuantity & ", " & sInstruction)

               'Add Part Number, UM Multiplier, Vendor Number, Price Code, Vendor Base Cost, Vendor Calculated Cost, Vendor Line Item Number, Buyer Number, and Product Types instructions
               Dim oEdiInstList As New MultilevelBomInstructionList
               ' The EDI list starts with the part number before the Crystal PO instructions are
               ' added.
               oEdiInstList.Add(New MultilevelBomInstruction("Part Number", oPart.ID))
               AddEDIInstructions_CrystalPO(oWindow, oAssembly, oPart, oEdiInstList)

               'Add this instruction here to prevent RS execution error
               AddNewPartInstruction(oPart, "Part Length", 3)

               'For every part where the Inventory Method is set to Order to Order the leadtime values will
               '... test against an source that can provide both standard and rush leadtimes. The value of the
               '... Order Type (standard or Rush) will be stored in a trackpoint group to be used during the
               '... add to schedule through workstation
               'NOTE: If an inventory method of Order to Order is found, the associated leadtime vaules will be stored in
               '... a trackpoint group to be later used so as not to recalculate while adding to schedule
               'New methodology for adding Smart Part numbers to Aluminum Extrusion parts
               AddAluminumExtrusionSmartPartNumbers(oWindow, oAssembly, oPart)
               'Replace Extrusion vendor base cost value with Molding vendor activity unit cost value to the Trackpoint instructions collection
               LookupTrackpointValue_VendorBaseCost(oWindow.ParentCommon, oPart, oEdiInstList)
            End If
         End If

      Next

      ' Sub-assemblies are handled after this level's parts, depth-first.
      Dim oBOM As CommonLibrary.MultilevelBom
      For Each oBOM In oAssembly
         TriEuroHingePurchasingRoutingsAndInstructions2(oWindow, oBOM)
      Next

   End Sub

   ''' <summary>
   ''' Per-window BOMs are handled before the common-level BOM. The common pass passes
   ''' Common.Windows(0), so at least one window must exist whenever Common.MultiLevelBOM has
   ''' entries.
   ''' </summary>
   Private Sub MoveExtrusionPartsToSubAssemblies(ByVal Common As WeltaRia.VSACommon)

      Dim oWindow As WeltaRia.AWindow
      Dim oMultiLevelBOM As CommonLibrary.MultilevelBom
      For Each oWindow In Common.Windows
         For Each oMultiLevelBOM In oWindow.MultiLevelBOM

            'The process to copy PDL Bar and Grille Bar Parts to interior PDL Bar/ Grille Bar Grids Sub Assembly
            '... is the same. If the Extrusion part is for Wood have a wood subassembly created and move to that.
            '... If the Extrusion part is for Aluminum, have an aluminum subassembly created and move to that.
            GetAluminumExtrusionPartsListsAndMoveToSubAssemblies(oWindow, oMultiLevelBOM)
            ' The aluminium move runs first, so the wood PDL bar move sees assemblies after the
            ' extruded parts have left.
            MoveWoodExteriorPDLBarsToInterioPDLBarAssembly(oWindow, oMultiLevelBOM)

         Next
      Next

      For Each oMultiLevelBOM In Common.MultiLevelBOM
         'The second parameter of this routine accepts only a MultiLevelBom Object. To handle the hardware parts present
         '... in the Window.MultiLevelBom use Common.Windows(0).Multi...Bom and process individually. Only once Common
         '... level Multi...Bom is completely build from the Common.Windows(intWindowIndex).Multi...Bom, then pass to this
         '... func at common level. This will move unrelated parts from common level Multi...Bom to hardware assembly. 
         GetAluminumExtrusionPartsListsAndMoveToSubAssemblies(Common.Windows(0), oMultiLevelBOM)
      Next

   End Sub

   ''' <summary>
   ''' Moves extruded aluminium parts of this assembly tree into their own sub-assemblies, then
   ''' marks empty exterior bar-grid assemblies for removal.
   ''' </summary>
   Private Sub GetAluminumExtrusionPartsListsAndMoveToSubAssemblies(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)
      'This function is being altered to also include the movement of PDL Bar Grids and Grille Bars Grids to relative Exterior/
      '... Interior subassemblies.

      'Hence in the new method of aluminum extrusion part movement, all the parts falling under specified attributes, irrespective
      '... of whether they are exterior PDL Bars, interior PDL bars or Grille Bars, the information isused to sort parts
      '... into PDL Bar groups and Grille Bar groups and queried for matching sort key to start specific part movement.

      'A part is to be considered an Aluminum Extrusion only if both DimensionName and DimensionList contain the 
      '... value "Aluminum Extruded Profile". If not, then an alternate queury similar to the one to be run for the Aluminum parts
      '... will run to segregate out the Extruded Wood Parts.
      'The aluminum extruded parts names while reporting are to start with
      '... "2086W - Lineal Aluminum Extrusions" for parts that are purchase painted in Bradedor PK-140 and "2046W - 2087W - Custom 
      '... Aluminum" for parts that are to be refinished. Hence for the below mentioned modifications to the code, the extruded
      '... aluminum parts that are painted in PK-140 will be identified using the gage specified for those with the Instruction
      '... "Paint"="No" in ElementAndGages.

      'Within this function, we do not call GetExtrudedPartsJoinedWithWoodParts(), the reason for the same being, the function to
      '... execute on AssemblyMove_RemoveMoveToNewListInstructions_GetNewAssemblyName() already does what is intended. I.e. Find
      '... those extruded parts that have a paired wood part and move it to an assembly but under a some extruded assembly name.
      '... Conversely, the extruded part names are not to reported, the extruded parts to be reported as is.

      'The below function get parts that are not extruded. The extruded parts that are to be moved out will be found under this 
      '... function.
      For Each oAssembly2 As CommonLibrary.MultilevelBom In oAssembly
         ' Children are processed before this level, so sub-assemblies created below are not
         ' walked again by this recursion.
         GetAluminumExtrusionPartsListsAndMoveToSubAssemblies(oWindow, oAssembly2)
      Next

      'Create a dummy instruction for use to mark PartsList items as "To Be Deleted"
      Dim oRemoveInst As New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")

      Dim oPartList As CommonLibrary.MultilevelBomPartList = GetExtrudedAluminumPartsInAssembly(oWindow, oAssembly)
      ' An empty extrusion list skips everything below, including the empty grid-assembly cleanup.
      If oPartList.Count > 0 Then
         'All the wood parts that have extruded parts joined with them
         Dim oExtrudedPartsJoinedWithWoodParts_PartList As CommonLibrary.MultilevelBomPartList = GetExtrudedPartsJoinedWithWoodParts(oWindow, oAssembly, oPartList)
         'Now identify those extruded parts that will be moved under their own sub-assembly ...
         Dim oExtrudedPartsToBeMovedToNewSubAssembly_PartList As CommonLibrary.MultilevelBomPartList = GetExtrudedPartsToBeMovedToNewSubAssembly(oWindow, oAssembly, oPartList, oExtrudedPartsJoinedWithWoodParts_PartList)

         For Each oPart As CommonLibrary.MultilevelBomPart In oExtrudedPartsToBeMovedToNewSubAssembly_PartList
            'Copied the section from V3 IsFSC... 
            'Now use the list of parts just returned to process aluminum items, mark them as "to be deleted"
            '... and add them to sub-assembly based on the CommonLibrary instruction AssemblyName. Mark items
            '... as "new" for future removal from their current assembly. Add them to new assembly with the
            '... correct drop down values in CommonLibrary as needed.
            If oPart.Instructions(oRemoveInst.Name) Is Nothing Then
               'Confirm this part was not already processed in this list (only want one entry per part in parent assembly)
               If Not oPart.Instructions("Profile") Is Nothing And Not oPart.Instructions("Part Type") Is Nothing Then
                  ' The new assembly starts with the Part Type as its name and is renamed below
                  ' when a rule applies.
                  Dim oMultilevelBOM As New CommonLibrary.MultilevelBom(oPart.Instructions("Part Type").Value, 1)
                  Dim sDescription As String = oPart.Description
                  Dim sAssemblyName As String
                  ' Naming precedence: BUAPP parts with a part description first, then non-bar
                  ' parts with a description, then any bar part. PDL bars in the "Frame" assembly
                  ' count as non-bar here. Any description containing "Bar" reaches the third
                  ' branch.
                  If GetInstructionValues(oPart.Instructions("Profile")) = "BUAPP" And _
                  GetInstructionValues(oPart.Instructions("Part Description")) <> "" Then
                     oMultilevelBOM.Name = GetInstructionValues(oPart.Instructions("Part Description"))
                  ElseIf Not (sDescription.Contains("PDL Bar") And _
                  Not oAssembly.Name = "Frame") And _
                  Not sDescription.Contains("Grille Bar") And _
                  GetInstructionValues(oPart.Instructions("Part Description")) <> "" Then
                     oMultilevelBOM.Name = GetInstructionValues(oPart.Instructions("Part Description"))
                  ElseIf sDescription.Contains("PDL Bar") Or _
                  sDescription.Contains("Grille Bar") Or _
                  sDescription.Contains("Bar") Then
                     sAssemblyName = oAssembly.Name
                     ' An empty Bar Location leaves the name unchanged, because every string
                     ' contains the empty string. For example, "Exterior PDL Bars" with location
                     ' "Top" becomes "Exterior PDL Bars Top", and a name already holding "Top"
                     ' stays as it is.
                     If Not sAssemblyName.Contains(GetInstructionValues(oPart.Instructions("Bar Location"))) Then sAssemblyName &= " " & GetInstructionValues(oPart.Instructions("Bar Location"))
                     oMultilevelBOM.Name = sAssemblyName
                  End If
                  Dim oThisPart As CommonLibrary.MultilevelBomPart
                  oThisPart = CopyBOMParts(New MultilevelBomPart, oPart)
                  ' Value is set from the source after the copy so the moved part keeps the same
                  ' amount.
                  oThisPart.Value = oPart.Value

                  'When redesigning the Aluminum Extrusion Parts Movement to Sub Assembly process, just move the parts.
                  'Do not add the part descriptors to routings collection or add instructions at this current level.
                  Dim oNewSubAsy As CommonLibrary.MultilevelBom
                  oNewSubAsy = Nothing
                  Dim strBOM_SpliceID As String = GetInstructionValues(oThisPart.Instructions("BOM_SpliceID"))
                  If Not oNewSubAsy Is Nothing Then
                     oNewSubAsy.Parts.Add(oThisPart)
                     oPart.Instructions.Add(oRemoveInst)
                     AddExtrudedAluminumPartInstructions_ColorFinishType(oWindow, oNewSubAsy, oThisPart, New CommonLibrary.MultilevelBomPartList)
                  Else
                     oMultilevelBOM.Parts.Add(oThisPart)   'NOTE: This add is to the window object by reference
                     If strBOM_SpliceID <> "" Then
                        AddNewAssembyInstruction(oMultilevelBOM, "BOM_SpliceID", strBOM_SpliceID)
                     End If

                     ' The new sub-assembly joins oAssembly, not the part list being looped over.
                     oAssembly.Add(oMultilevelBOM) 'NOTE: This add is to the window object by reference
                     oPart.Instructions.Add(oRemoveInst)

                     ' Scheduling, instruction copying and colour/finish run in this order on the
                     ' new sub-assembly.
                     AddExtrudedAssemblyToSchedules(oWindow, oMultilevelBOM, oAssembly)

                     CopyAssemblyInstructionsToWoodAndExtrusionPartSubAssemblies(oMultilevelBOM, oAssembly)
                     AddExtrudedAluminumPartInstructions_ColorFinishType(oWindow, oMultilevelBOM, oThisPart, New CommonLibrary.MultilevelBomPartList)

                     ' For these door types, every sub-assembly of the parent gets the parent's
                     ' routings, not only the new one. Capacity and Master workstations are left
                     ' out. The existence check stops repeats, because this runs once for each
                     ' moved part.
                     If CSSharedFunctions.CC_IsFSCSlidingDoor(oWindow) Or CSSharedFunctions.CC_IsFSCExteriorDoor(oWindow) Or _
                     CSSharedFunctions.CC_IsFSCSlidingDoorTransom(oWindow) Or CSSharedFunctions.CC_IsFSCSwingingDoorTransom(oWindow) Then
                        For Each oSubAssembly As CommonLibrary.MultilevelBom In oAssembly
                           For Each oRoutingItem As CommonLibrary.Scheduling.Workstation In oAssembly.Routing
                              If Not BOM_CheckRouteCodeExist(oSubAssembly, oRoutingItem.Name) AndAlso _
                              (Not oRoutingItem.Name.Contains("Capacity") And _
                              Not oRoutingItem.Name.EndsWith("Master")) Then
                                 oSubAssembly.Routing.Add(oRoutingItem)
                              End If
                           Next
                        Next
                     End If


                     AddNewAssembyInstruction(oMultilevelBOM, "Extruded Profile", GetInstructionValues(oThisPart.Instructions("Profile")))
                     ' Exterior Color is set only when no value is already present, such as one
                     ' copied from the parent above.
                     If oMultilevelBOM.Instructions("Exterior Color") Is Nothing Then
                        AddNewAssembyInstruction(oMultilevelBOM, "Exterior Color", GetInstructionValues(oThisPart.Instructions("Color")))
                     End If

                     'This overrides the value assigned in 'AddExtrudedAluminumPartInstructions_ColorFinishType' (above)
                     '... when aluminum combination line items are determined and the original unit value 
                     '... has been set back to '0'
                     If GetInstructionValues(oThisPart.Instructions("Part Class")) = "Fiberglass" Then
                        '****NOTE: DO NOT ADD A "Actual Allocation Method" IF IT IS NOT PRESENT
                        '...CalculatePartValue(sPartToCheck = "Wing + Flange") below was not designed to
                        '...handle a Nothing Actual Allocation Method for Glass Part
                        If oThisPart.Instructions("Actual Allocation Method") Is Nothing Then
                           oThisPart.Value = CalculatePartValue(oThisPart)
                        Else
                           'Collection to pass to the new Smart Part Numbering Method Function
                           Dim oPartInstructionList As New CommonLibrary.MultilevelBomInstructionList
                           'Add the same instructions that proved orginally what was needed. Now letting the function
                           '...sort out what is and is not needed on the fly.
                           oPartInstructionList.Add(New MultilevelBomInstruction("Default Allocation Method", _
                           GetInstructionValues(oThisPart.Instructions("Actual Allocation Method"))))
                           oThisPart.Value = CalculatePartValue_AluminumExtrusions_DefaultAllocationMethod(oWindow, oMultilevelBOM, oThisPart, oPartInstructionList)
                        End If
                     End If

                     '.Instructions.Item("Part Orientation") to be resuable with
                     '...any extruded parts with "allow" value other than "EXTERIOR SASH and EXTERIOR JAMB"
                     If Not oPart.Instructions("Part Orientation") Is Nothing And _
                     Not GetInstructionValues(oPart.Instructions("Profile")) = "BUAPP" And _
                     Not GetInstructionValues(oPart.Instructions("Part Description")) = oMultilevelBOM.Name Then 'Check for x y exists
                        ' The orientation is appended once, since the name is checked first.
                        If Not oMultilevelBOM.Name.Contains(oPart.Instructions("Part Orientation").Value) Then   'If x and y exists, use x but dont do it twice so check if already part of name
                           oMultilevelBOM.Name = oMultilevelBOM.Name & " " & oPart.Instructions("Part Orientation").Value
                        End If
                     End If
                  End If
               End If
            End If

         Next

         'With this call, Purchased Part info is flattened, i.e. listed below Suggested Order Purchase Job
         FilterMultiLevelBOMPartList(oAssembly.Parts)
         ' Cleanup applies only to exterior grille or PDL bar assemblies that have no parts left
         ' after filtering and whose name lacks Panel or Sash.
         If (oAssembly.Name.Contains("Exterior Grille Bars") Or oAssembly.Name.Contains("Exterior PDL Bars")) Then
            If oAssembly.Parts.Count = 0 And _
            Not oAssembly.Name.Contains("Panel") And _
            Not oAssembly.Name.Contains("Sash") _
            Then
               'Mark the PDL Bar Grids/ Grille Bar Grids Sub Assembly with no parts as "to be deleted"
               For Each oThisAssembly As CommonLibrary.MultilevelBom In oAssembly
                  ' Only child assemblies with neither parts nor children of their own are marked.
                  If oThisAssembly.Parts.Count = 0 And oThisAssembly.Count = 0 Then
                     oThisAssembly.Instructions.Add(oRemoveInst)
                  End If
               Next

               AFilterBOMAssemblies(oAssembly)
               'once sub assemblies have been filtered we need to determine if we still have an assembly if not mark for removal
               If oAssembly.Count = 0 Then oAssembly.Instructions.Add(oRemoveInst) 'Once PDL grilles don't have any parts anymore, they shouldn't show up on MHT report
               ' The routing is cleared for every assembly reaching this point, whether or not it
               ' was marked.
               Dim oNewRouting As New System.Collections.ArrayList
               oAssembly.Routing = oNewRouting
            End If
         End If

      End If

   End Sub

#End Region

End Class
