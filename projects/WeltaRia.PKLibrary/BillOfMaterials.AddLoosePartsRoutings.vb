' Walks a multilevel bill of materials recursively and, for each loose assembly, rewrites its
' routing and adds the instructions that send its parts to bundling, paint bundling, packaging or
' a ship-from department's master route. The unit-level answers come from the first window of
' Common, and GetLoosePartsRoutingsInfo supplies whether to run plus six department flags;
' together they decide which branches run. Each qualifying part is then classed as a cut or wood
' part or as hardware, and gets parts-list, label and return-department instructions to match.
' After the part loop, the assembly's routing is filtered and extended, and release views and lead
' times are written to the assembly, its parent and the unit-level BOM. The method then calls
' itself for every sub-assembly, so parents are handled before children and every flag is
' recomputed at each level.
Option Strict Off
Option Explicit On

Imports System.Math
Imports TormeVex.Drawings
Imports TormeVex.Scheduling
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports TormeVex.XYZDirection
Imports TormeVex.ChangeBuilder
Imports System.Reflection
Imports TormeVex.Part4XLButtonSpec
Imports Microsoft.Win32

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Handles one assembly and then recurses into its sub-assemblies. oMainCommon supplies the
    ''' windows scanned for model, series and display answers; Common supplies the unit-level BOM
    ''' (its first MultiLevelBOM item), its first window's answers and the product code; oAssembly
    ''' is the node being routed. Both early exits return before the recursion at the end, so when
    ''' an assembly is skipped its whole subtree is skipped too.
    ''' </summary>
    Private Sub AddLoosePartsRoutings(ByVal oMainCommon As WeltaRia.VSACommon, ByVal Common As WeltaRia.VSACommon, ByVal oAssembly As TormeVex.MultilevelBom)


        ' Add Routes and Instructions to Loose Parts
        If Not Common.MultiLevelBOM.Item(0) Is Nothing AndAlso GetInstructionValues(Common.MultiLevelBOM.Item(0).Instructions("Manufacturing Branch Override")) = "Not Manufactured" AndAlso GetInstructionValues(Common.MultiLevelBOM.Item(0).Instructions("Shipping Branch Override")) = "Not Shipped" Then Exit Sub
        ' The routing-info object decides whether this assembly is processed at all and supplies
        ' the six ship-from department flags that are copied into locals below.
        Dim oLooseRoutingsInfo As MilenixLoosePartsRoutingsInfo = GetLoosePartsRoutingsInfo(oMainCommon, Common, oAssembly)
        If Not oLooseRoutingsInfo.RunLooseAssembly Then Exit Sub

        ' When no parent is found, the assembly acts as its own parent. Every later read of
        ' ParentAssembly.Name or its instructions then has an object, and lead times and release
        ' views meant for the parent land on the assembly itself.
        Dim ParentAssembly As TormeVex.MultilevelBom = CSSharedFunctions.BOM_GetParentAssembly(Common, oAssembly)
        If ParentAssembly Is Nothing Then ParentAssembly = oAssembly
        Dim sPartNumber As String = Common.ProductCode
        ' An absent product code becomes an empty string, so the StartsWith and Contains checks on
        ' sPartNumber further down never run on Nothing.
        If sPartNumber Is Nothing Then sPartNumber = ""
        ' These unit-level strings and flags keep their empty or False values when Common has no
        ' windows. In that case the glass, screen, door and stand-alone checks below are skipped
        ' entirely.
        Dim sUnitType As String = ""
        Dim sUnitComponentPartType As String = ""
        Dim IsIntegralPaintOperatorKit As Boolean = False
        Dim IsForgentComplement As Boolean = False
        Dim IsDoor As Boolean = False
        Dim IsStandAloneComponentPartsAluminumExtrusion As Boolean = False
        Dim IsStandAloneComponentPartsPanelInsert As Boolean = False
        Dim IsSimonton As Boolean = False
        Dim IsStandAloneComponentPartsWoodPart As Boolean = False
        If Common.Windows.Count > 0 Then
            ' All unit-level answers are read from the first window of Common only; any other
            ' windows it holds are not consulted here.
            sUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows.Item(0), "Unit", "Unit Type")
            sUnitComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows.Item(0), "Unit", "Component Part Type")
            ' A blank component part type falls back to the replacement question, so the
            ' glazing-bead tests later on also work for replacement orders.
            If sUnitComponentPartType = "" Then
                sUnitComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows.Item(0), "Unit", "Replacement Component Part Type")
            End If

            Dim IsFieldService As Boolean = CSSharedFunctions.CC_IsFieldService(Common.Windows.Item(0))
            Dim sReplacementItem As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows.Item(0), "Unit", "Replacement Item")
            ' For field-service units with a replacement item answer, that answer replaces the
            ' unit type. For example, a replacement item of "Sill Only" on a door unit turns on
            ' the door sill-only exclusions used throughout the method.
            If IsFieldService And Not sReplacementItem = "" Then sUnitType = sReplacementItem

            ' Glass and screen stand-alone parts overwrite both the unit type and the part number.
            ' The screen test runs second, so a unit that passes both checks ends up as "Screen".
            If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(Common.Windows.Item(0)) Then
                sUnitType = "Glass Only"
                sPartNumber = "Glass Only"
            End If

            If CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(Common.Windows.Item(0)) Then
                sUnitType = "Screen"
                sPartNumber = "Screen"
            End If


            ' The operator-kit flag only marks the unit. The assembly-name checks further down
            ' narrow it to either the kit assembly itself or a cover assembly.
            If CSSharedFunctions.CC_IsEvoOperatorKit(Common.Windows.Item(0)) Then
                IsIntegralPaintOperatorKit = True
            End If

            ' The special-order flag later forces every qualifying part down the cut/wood-part
            ' branch, whatever its cut length or pick-list status.
            If CSSharedFunctions.CC_IsSpecialOrderItem(Common.Windows.Item(0)) Then
                IsSimonton = True
            End If

            ' These three stand-alone flags steer route filtering (extrusions), bead-holder
            ' handling (wood parts), and whether the destination instruction is rewritten (panel
            ' inserts).
            IsStandAloneComponentPartsAluminumExtrusion = CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(Common.Windows.Item(0))
            IsStandAloneComponentPartsWoodPart = CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(Common.Windows.Item(0))
            IsStandAloneComponentPartsPanelInsert = CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(Common.Windows.Item(0))

            ' IsDoor combined with the unit type "Sill Only" forms the sill-only case, which
            ' several of the routing, bundling and release-view steps below skip.
            If CSSharedFunctions.CC_IsDoor(Common.Windows.Item(0)) Then IsDoor = True
        End If

        ' Both flags are set only when the unit is an operator kit and this assembly has parts.
        ' The kit assembly clears the extrusion pick-list need and keeps its parts off the
        ' cut-length path, while an operator-cover assembly forces its parts onto the cut/wood
        ' path.
        Dim blnIsOperatorKitExpandModuleTestingVariableInstalled As Boolean = False
        Dim IsIntegralPaintOperatorKit2091 As Boolean = False
        If IsIntegralPaintOperatorKit And oAssembly.Parts.Count > 0 Then
            ' The kit assembly needs an exact name match; a cover assembly only needs a name that
            ' contains "Operator Cover".
            If oAssembly.Name = "Evo Operator Kit" Then
                blnIsOperatorKitExpandModuleTestingVariableInstalled = True
            ElseIf oAssembly.Name.Contains("Operator Cover") Then
                IsIntegralPaintOperatorKit2091 = True
            End If
        End If

        Dim IsVistaluxeCollection As Boolean = False
        Dim ShipFromVistaLuxeDoorSillsDepartment As Boolean = False
        Dim sReplacementUnitReturnToDisplay As String = ""
        ' Scans every window of the main Common, not just this BOM's Common. The
        ' complementary-model flag becomes True if any window matches, while the display-return
        ' answer is overwritten on each pass, so the last window's value is the one used later.
        For Each objWindow As WeltaRia.AWindow In oMainCommon.Windows
            Dim sModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Unit", "Model")
            If sModel = "Complementary Forgent - Wood" Then
                IsForgentComplement = True
            End If


            sReplacementUnitReturnToDisplay = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Internal Use", "Route to Displays")
            If objWindow.SeriesName = "VistaLuxe Collection" Then
                IsVistaluxeCollection = True
                Dim MoveSillToMTOFortCollinsSaw As Boolean = False
                ' A sill assembly qualifies for the door-sill department only when Common has no
                ' windows and its parent is not an exterior casing/accessories assembly.
                If oAssembly.Name.StartsWith("Sill ") And Common.Windows.Count = 0 And Not ParentAssembly.Name.Contains("Exterior Casing/Accessories") Then
                    MoveSillToMTOFortCollinsSaw = True
                End If
                Dim IsSillAccessory As Boolean = False
                If Not ParentAssembly Is Nothing Then
                    If ParentAssembly.Name.StartsWith("Sill ") Then IsSillAccessory = True
                End If
                ' Either of the cases above qualifies only when the assembly's profile instruction
                ' equals "4520". The resulting flag keeps the door-sills route during filtering
                ' and blocks the bundling destination and label rewrites.
                If (MoveSillToMTOFortCollinsSaw Or (IsSillAccessory And Common.Windows.Count = 0)) Then
                    If GetInstructionValues(oAssembly.Instructions("Profile")) = "4520" Then
                        ShipFromVistaLuxeDoorSillsDepartment = True
                    End If
                End If
            End If
        Next

        Dim IsOrderLoosePart As Boolean = False
        If Common.MultiLevelBOM.Count > 0 Then
            ' Only the exact value "Order Loose" counts here, whereas the pick-list choice below
            ' also accepts "Order Loose Assembly". Order-loose units get their first window's unit
            ' release view reset to packaging in the non-wood branch.
            If GetInstructionValues(Common.MultiLevelBOM(0).Instructions("Loose")) = "Order Loose" Then
                IsOrderLoosePart = True
            End If
        End If

        ' This flag is set when a pass-through part drops its kitting list. Because it is declared
        ' outside the part loop, once True it stops the final Return Department reset for that
        ' part and for every later part of the assembly.
        Dim RemoveWarehousePickListItem As Boolean = False

        ' These are local copies of the department flags. Any one of them being True keeps parts
        ' out of bundling and moves the routing changes onto the parent's master route.
        Dim ShipFromRadiusDirectSetDepartment As Boolean = oLooseRoutingsInfo.ShipFromRadiusDirectSetDepartment
        Dim ShipFromRadiusDoorsDepartment As Boolean = oLooseRoutingsInfo.ShipFromRadiusDoorsDepartment
        Dim ShipFromDoorSillsDepartment As Boolean = oLooseRoutingsInfo.ShipFromDoorSillsDepartment
        Dim ShipFromDoorShopDepartment As Boolean = oLooseRoutingsInfo.ShipFromDoorShopDepartment
        Dim ShipFromCasementDepartment As Boolean = oLooseRoutingsInfo.ShipFromCasementDepartment
        Dim ShipFromDoubleHungDepartment As Boolean = oLooseRoutingsInfo.ShipFromDoubleHungDepartment
        ' Leaf assemblies (those with no parts) lose all routing unless an exception holds. The
        ' exceptions are loose jambs on either radius production line, any radius ship-from flag,
        ' an existing displays or loose-sash/sliding master route, the door sill-only case, or the
        ' assembly named Common Instructions. Every Or in the condition sits inside its own
        ' parentheses.
        If oAssembly.Parts.Count = 0 AndAlso (Not (oAssembly.Name = "Loose Jambs" And
                                         (GetInstructionValues(oAssembly.Instructions("Production Line")) = "Radius and Direct Set Assembly" Or
                                         GetInstructionValues(oAssembly.Instructions("Production Line")) = "Radius Door Assembly")) _
            And Not (ShipFromRadiusDirectSetDepartment Or ShipFromRadiusDoorsDepartment)) _
            AndAlso (Not CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Displays") _
            And Not CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Double Hung Loose Sash Master") _
            And Not CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Casement Loose Sash Master") _
            And Not CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Sliding Window Master") _
            And Not (IsDoor And sUnitType = "Sill Only")) _
            AndAlso Not oAssembly.Name = "Common Instructions" Then 'Common Instructions may be shipped loose to Bunting or Fort Collins. Do not remove the routing on this assembly. VSA Case #12342
            ' Assigning a new empty list clears the routing, rather than removing entries from the
            ' existing list one by one.
            Dim RoutingsToRemove As New System.Collections.ArrayList
            oAssembly.Routing = RoutingsToRemove
        End If

        ' 6/6/2014 - VSA Case #11715 - There are some scenarios where loose parts get removed and do
        ' not get the wood and paint strings added. Specifically when, a Window-Level Assembly is loose and
        ' the Unit has multiple Windows where one or more windows are not Loose.
        If oAssembly.Parts.Count > 0 And oAssembly.Instructions("RemoveAssembly") Is Nothing Then

            Dim oUnitLevelMultiLevelBomInstructions As TormeVex.MultilevelBom
            Dim IsWoodPart As Boolean
            ' IsWoodOrPaint records that at least one part passed the filters below, and
            ' IsWoodPart records that at least one part took the cut/wood branch. Together they
            ' choose packaging, bundling or master-route handling after the loop.
            Dim IsWoodOrPaint As Boolean

            ' The first BOM of Common is treated as the unit level. Bundling release views and
            ' shipping labels are written to it.
            oUnitLevelMultiLevelBomInstructions = Common.MultiLevelBOM.Item(0)

            IsWoodOrPaint = False
            IsWoodPart = False

            ' This flag is declared outside the part loop. Once any part's item-master profile
            ' starts with "BPT" it stays True, later parts skip the lookup, and packaging uses the
            ' paint packaging route instead of components packaging.
            Dim IsStandAloneComponentPartsPaintStain As Boolean = False
            If Common.Windows.Count > 0 Then
                IsStandAloneComponentPartsPaintStain = CSSharedFunctions.CC_IsStandAloneComponentPartsPaintStain(Common.Windows.Item(0))
            End If

            For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                ' A part is skipped when it is mill-colored and flagged as the mill part for a
                ' painted part, unless its profile is BU118 or BU154. Example: Color "Mill", flag
                ' "True" and profile "X1" give Not(True) Or False = False, so the part is skipped;
                ' the same part with profile BU118 gives False Or True and is processed.
                If Not (GetInstructionValues(oPart.Instructions("Color")) = "Mill" And GetInstructionValues(oPart.Instructions("BOM_MillPartForPaintedPart")) = "True") Or
                (GetInstructionValues(oPart.Instructions("Profile")) = "BU118" Or GetInstructionValues(oPart.Instructions("Profile")) = "BU154") Then

                    ' This check also excludes the labor and overhead pseudo-parts, the mill
                    ' aluminum-extrusion counterpart of a painted extrusion (with the same
                    ' BU118/BU154 exception), and any part whose description contains "PDL Bars".
                    If Not oPart.ID = "Bradedor Labor" And Not oPart.ID = "Bradedor Overhead" And
                        Not (GetInstructionValues(oPart.Instructions("Part Class")) = "Aluminum Extrusion" And
                        GetInstructionValues(oPart.Instructions("Color")) = "Mill" And GetInstructionValues(oPart.Instructions("BOM_MillPartForPaintedPart")) = "True" And
                        Not (GetInstructionValues(oPart.Instructions("Profile")) = "BU118" Or GetInstructionValues(oPart.Instructions("Profile")) = "BU154")) _
                        And Not oPart.Description.Contains("PDL Bars") Then   ' hack for Revit project

                        IsWoodOrPaint = True
                        If IsStandAloneComponentPartsPaintStain = False Then
                            Dim sWoodReturnToDepartment As String = ""
                            Dim dtItemMasterProfiles As DataTable

                            ' Only the first column of each returned profile row is tested.
                            dtItemMasterProfiles = CSSharedFunctions.BOM_GetProfileByPartNumber(LibraryObject, oPart.ID)
                            If Not dtItemMasterProfiles Is Nothing Then
                                For Each drItemMasterProfiles As DataRow In dtItemMasterProfiles.Rows
                                    If Not drItemMasterProfiles Is Nothing Then
                                        If Not drItemMasterProfiles(0) Is Nothing Then
                                            If drItemMasterProfiles(0).ToString.StartsWith("BPT") Then
                                                IsStandAloneComponentPartsPaintStain = True
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If

                        ' bExtrusionNeedsPicklist keeps a part off the cut/wood branch unless one
                        ' of the forcing terms in the condition below applies.
                        Dim bExtrusionNeedsPicklist As Boolean = False
                        Dim sPartID As String
                        sPartID = oPart.ID
                        ' The trackpoint lookup runs only for aluminum extrusions whose profile
                        ' equals their part ID, and only when a window exists to pass in. The part
                        ' is wrapped in a one-item list for the call.
                        If GetInstructionValues(oPart.Instructions("Part Class")) = "Aluminum Extrusion" And GetInstructionValues(oPart.Instructions("Profile")) = sPartID AndAlso Common.Windows.Count > 0 Then
                            Dim oTrackpointPartList As New TormeVex.MultilevelBomPartList
                            oTrackpointPartList.Add(oPart)
                            LookupTrackpointValue_PaintedExtrusionID(Common, Common.Windows.Item(0), oTrackpointPartList, oAssembly)
                        End If

                        ' IsEndCap both skips the waste-factor lookup and forces the part onto the
                        ' cut/wood branch. It is set for end-cap sill nosing, for glazing bead
                        ' holders on glazing-bead or wood-part stand-alone units, for every part
                        ' of a steel field mull, and for B5113 profiles of a wood/metal field mull
                        ' whose unit series contains "Classic".
                        Dim bGetWasteFactor As Boolean = True
                        Dim IsEndCap As Boolean = False

                        If GetInstructionValues(oPart.Instructions("Part Type")) = "End Cap Sill Nosing" Then
                            bGetWasteFactor = False
                            IsEndCap = True
                        ElseIf GetInstructionValues(oPart.Instructions("Part Type")) = "Glazing Bead Holder" And (sUnitComponentPartType = "Glazing Bead" Or IsStandAloneComponentPartsWoodPart) Then
                            bGetWasteFactor = False
                            IsEndCap = True
                        ElseIf sPartNumber.StartsWith("Field Mull Steel") Then
                            bGetWasteFactor = False
                            IsEndCap = True
                        ElseIf sPartNumber.StartsWith("Field Mull Wood/Metal") Then
                            If GetInstructionValues(oPart.Instructions("Profile")) = "B5113" Then
                                If GetInstructionValues(oUnitLevelMultiLevelBomInstructions.Instructions("Series")).Contains("Classic") Then
                                    bGetWasteFactor = False
                                    IsEndCap = True
                                End If
                            End If
                        End If

                        If bGetWasteFactor Then
                            ' A waste factor equal to 79 in any returned item-master row marks the
                            ' part as needing a pick list.
                            Dim dtItemMasters As DataTable = CSSharedFunctions.BOM_GetFieldsFromItemMasters(LibraryObject, oPart.ID, {"wastefactor"})

                            ' Resets the part ID to the value captured before the trackpoint
                            ' lookup.
                            oPart.ID = sPartID
                            If Not dtItemMasters Is Nothing Then
                                For Each drItemMatsers As DataRow In dtItemMasters.Rows
                                    If Not drItemMatsers Is Nothing Then
                                        ' With Option Strict Off, the Object column value is
                                        ' compared to 79 by late binding. The DBNull check before
                                        ' it, joined by AndAlso, keeps that comparison from
                                        ' running on a null value.
                                        If Not drItemMatsers("WasteFactor") Is Nothing AndAlso Not IsDBNull(drItemMatsers("WasteFactor")) AndAlso drItemMatsers("WasteFactor") = 79 Then
                                            bExtrusionNeedsPicklist = True
                                        End If
                                    End If
                                Next
                            End If
                        End If


                        ' Check if part is in the Warehouse Pick List Parts List.
                        Dim blnIsPartInWarehousePickList As Boolean = False
                        Dim dtWarehousePickList As DataTable
                        ' The pick-list table is fetched again for every qualifying part.
                        dtWarehousePickList = CSSharedFunctions.BOM_GetWarehousePicklistProfiles(LibraryObject)
                        If Not dtWarehousePickList Is Nothing AndAlso dtWarehousePickList.Rows.Count > 0 Then
                            Dim drWarehousePicklistParts As DataRow()
                            ' The second placeholder receives an empty string, so a row matches
                            ' when its Profile equals this part's profile and its Part Number is
                            ' either '' or the wildcard '*'.
                            drWarehousePicklistParts = dtWarehousePickList.Select(String.Format("[Profile] = '{0}' AND ([Part Number] = '{1}' OR [Part Number] = '*')", GetInstructionValues(oPart.Instructions("Profile")), ""))
                            If Not drWarehousePicklistParts Is Nothing AndAlso drWarehousePicklistParts.Length > 0 Then
                                blnIsPartInWarehousePickList = True
                            End If
                        End If

                        Dim PartType As String
                        PartType = GetInstructionValues(oPart.Instructions("Part Type"))
                        ' A part carrying the applied-to-covers instruction turns the cover flag
                        ' on, and the flag stays on for the remaining parts. On the kit assembly
                        ' itself, the pick-list flag is cleared instead.
                        If Not oPart.Instructions("Applied to 4216 Covers before shipping") Is Nothing And Not blnIsOperatorKitExpandModuleTestingVariableInstalled Then
                            IsIntegralPaintOperatorKit2091 = True
                        ElseIf blnIsOperatorKitExpandModuleTestingVariableInstalled Then
                            bExtrusionNeedsPicklist = False
                        End If


                        ' And and AndAlso bind tighter than Or, so this reads as: (cut length
                        ' present and numeric, not weatherstrip, nail fin or drip cap, no
                        ' extrusion pick list, not in the warehouse pick list, not the kit
                        ' assembly) Or any radius flag Or the cover flag Or support brackets Or
                        ' insulated platform Or special order Or end cap. AndAlso keeps IsNumeric
                        ' from reading a missing cut length. Example: a weatherstrip reaches this
                        ' branch only through one of the Or terms.
                        If (Not oPart.Instructions("Cut Length") Is Nothing And Not (PartType.Contains("Weatherstrip") Or PartType = "Nail Fin" Or PartType = "Drip Cap")) _
                            AndAlso IsNumeric(oPart.Instructions("Cut Length").Value) _
                            And Not bExtrusionNeedsPicklist And Not blnIsPartInWarehousePickList And Not blnIsOperatorKitExpandModuleTestingVariableInstalled _
                            Or ShipFromRadiusDirectSetDepartment Or ShipFromRadiusDoorsDepartment Or IsIntegralPaintOperatorKit2091 Or PartType = "Support Brackets" _
                            Or PartType = "Insulated Platform" Or IsSimonton Or IsEndCap Then
                            IsWoodPart = True
                            ' NewDescription is built from species, part type and color, separated
                            ' by spaces. For example, "Pine", "Extension Jamb" and "Primed Latex"
                            ' give "Pine Extension Jamb Primed Latex"; with no color it keeps a
                            ' trailing space. It becomes the value of the bundling parts-list and
                            ' label instructions.
                            Dim NewDescription As String = ""
                            Dim sPartColor As String = GetInstructionValues(oPart.Instructions("Color"))
                            Dim sPartSpecies As String = GetInstructionValues(oPart.Instructions("Species"))
                            ' Interior species is used as the fallback when the part has no
                            ' species answer.
                            If sPartSpecies.Length = 0 Then sPartSpecies = GetInstructionValues(oPart.Instructions("Interior Species"))

                            If sPartSpecies.Length > 0 Then NewDescription &= sPartSpecies & " "
                            If PartType.Length > 0 Then NewDescription &= PartType & " "
                            If sPartColor.Length > 0 Then NewDescription &= sPartColor

                            ' Only the assembly's water-based double clear coat adds " (Water
                            ' Based)" to the parts-list text.
                            If Not oAssembly.Instructions("Interior Paint Color") Is Nothing Then
                                Dim sAssemblyName As String = oAssembly.Instructions("Interior Paint Color").Value
                                If sAssemblyName = "Double Coat Clear (Water Based)" Then
                                    If sAssemblyName.Length > 0 Then NewDescription &= " (Water Based)"
                                End If
                            End If

                            ' Species and color are appended to the part's own description only
                            ' when they are not already in it.
                            If Not oPart.Description.Contains(sPartSpecies) And sPartSpecies.Length > 0 Then oPart.Description &= " " & sPartSpecies
                            ' Do not tie the Color instruction value of the part to the starting part description if
                            ' the "Part Not Visible" is set to True. This will catch the glazing bead holders that 
                            ' need to be assembled inside vinyl parts and are assembled before paint but will be shipped loose.
                            If GetInstructionValues(oPart.Instructions("Part Not Visible")) <> "True" Then
                                If Not oPart.Description.Contains(sPartColor) And sPartColor.Length > 0 Then oPart.Description &= " " & sPartColor
                            End If

                            ' This flag is set when any part in the parent's sub-assemblies has a
                            ' finished color (anything other than unfinished, primed latex or
                            ' blank). It then sends this bead-holder part to paint bundling even
                            ' if its own color is unfinished.
                            Dim IsWoodPartMullBaseWithPanelInsertChild As Boolean = False

                            If oAssembly.Name.Contains("Glazing Bead Holder") And IsStandAloneComponentPartsWoodPart Then
                                For Each oParentAssembly As TormeVex.MultilevelBom In ParentAssembly
                                    For Each oChildPart As TormeVex.MultilevelBomPart In oParentAssembly.Parts
                                        Dim colorInstruction As String = GetInstructionValues(oChildPart.Instructions("Color"))

                                        If Not (colorInstruction = "Unfinished" Or
                                          colorInstruction = "Primed Latex" Or
                                          colorInstruction = "") Then
                                            IsWoodPartMullBaseWithPanelInsertChild = True
                                        End If
                                    Next
                                Next
                            End If

                            ' Bundling department instructions are written only when no ship-from
                            ' department flag is set and the unit is not a door sill-only order.
                            If Not ShipFromRadiusDirectSetDepartment And Not ShipFromRadiusDoorsDepartment And
                               Not ShipFromDoorSillsDepartment And Not ShipFromDoorShopDepartment And Not ShipFromCasementDepartment And Not ShipFromDoubleHungDepartment And Not (IsDoor And sUnitType = "Sill Only") Then

                                Dim ComponentPartClass As String = GetInstructionValues(oPart.Instructions("Part Class"))
                                ' Unfinished, primed or uncolored wood parts, and every non-wood
                                ' part, go to plain bundling. Finished wood parts, or parts whose
                                ' parent group holds finished parts, go to paint bundling with its
                                ' release view. Example: a Wood Part colored "White" fails the
                                ' first test and takes the Else branch.
                                If (((sPartColor = "Unfinished" Or sPartColor = "Primed Latex" Or sPartColor = "") And ComponentPartClass = "Wood Part") Or
                                    Not ComponentPartClass = "Wood Part") And Not IsWoodPartMullBaseWithPanelInsertChild Then
                                    AddNewPartInstruction(oPart, "1206W - Bundling Parts List", NewDescription)
                                    AddNewPartInstruction(oPart, "Return Department", "Bundling")
                                    AddNewAssembyInstruction(oAssembly, "Return Department", "Bundling")
                                    ' Primed latex parts also get the primed label. When a paint
                                    ' route exists, that label later keeps the department at
                                    ' Bundling instead of Paint Bundling.
                                    If sPartColor = "Primed Latex" Then
                                        AddNewPartInstruction(oPart, "1320W - Primed Latex Label", NewDescription)
                                    End If
                                Else
                                    AddNewPartInstruction(oPart, "1271W - Bundling Paint Parts List", NewDescription)
                                    AddNewAssembyInstruction(oAssembly, "Paint Releasing View", "2121W - Bundling Paint Release")
                                    AddNewPartInstruction(oPart, "Return Department", "Paint Bundling")
                                    AddNewAssembyInstruction(oAssembly, "Return Department", "Paint Bundling")
                                End If
                            End If

                            ' An existing finished-parts label is redirected to Bundling unless it
                            ' already names miter saw, pass-through or bead cutting, or a radius,
                            ' casement, double-hung or series door-sill flag is set.
                            If Not oPart.Instructions("1097W - MTO Finished Parts Label") Is Nothing And Not ShipFromRadiusDirectSetDepartment And Not ShipFromRadiusDoorsDepartment _
                               And Not ShipFromVistaLuxeDoorSillsDepartment And Not ShipFromCasementDepartment And Not ShipFromDoubleHungDepartment Then
                                If Not oPart.Instructions("1097W - MTO Finished Parts Label").Value = "Miter Saw" And _
                                    Not oPart.Instructions("1097W - MTO Finished Parts Label").Value = "Bundling-Pass Through" And _
                                    Not oPart.Instructions("1097W - MTO Finished Parts Label").Value = "Bead Cutting-Bundling" Then
                                    oPart.Instructions("1097W - MTO Finished Parts Label").Value = "Bundling"
                                End If
                            End If

                            If Not oAssembly.Instructions("Destination") Is Nothing And Not ShipFromRadiusDirectSetDepartment And Not ShipFromVistaLuxeDoorSillsDepartment _
                               And Not ShipFromRadiusDoorsDepartment And Not ShipFromCasementDepartment And Not ShipFromDoubleHungDepartment And Not IsStandAloneComponentPartsPanelInsert Then
                                Dim CCBundlingDepartment As String = "Bundling"
                                ' And binds before Or here, so pass-through applies to wood/metal
                                ' field mulls with an MTO destination, and also to any assembly
                                ' whose destination is already pass-through.
                                If sPartNumber.StartsWith("Field Mull Wood/Metal") And oAssembly.Instructions("Destination").Value.StartsWith("MTO") Or oAssembly.Instructions("Destination").Value = "Bundling-Pass Through" Then
                                    CCBundlingDepartment = "Bundling-Pass Through"
                                    ' When both the finished label and the kitting list exist, the
                                    ' label follows the pass-through department, the kitting list
                                    ' and the kitting route are removed, and the warehouse flag
                                    ' stops the later return-department reset.
                                    If Not oPart.Instructions("1097W - MTO Finished Parts Label") Is Nothing And
                                      Not oPart.Instructions("1107W - MTO Kitting Parts List") Is Nothing Then

                                        oPart.Instructions("1097W - MTO Finished Parts Label").Value = CCBundlingDepartment
                                        DeleteInstructionFromPart(oPart, oPart.Instructions("1107W - MTO Kitting Parts List"))
                                        If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor MTO Kitting") Then DeleteRoutingFromAssembly(oAssembly, "Bradedor MTO Kitting")
                                        RemoveWarehousePickListItem = True
                                    End If
                                End If

                                ' A bead-cutting label overrides pass-through as the department
                                ' name.
                                If Not oPart.Instructions("1097W - MTO Finished Parts Label") Is Nothing AndAlso oPart.Instructions("1097W - MTO Finished Parts Label").Value = "Bead Cutting-Bundling" Then
                                    CCBundlingDepartment = "Bead Cutting-Bundling"
                                End If

                                ' The destination is written first; the checks below may overwrite
                                ' it with "Miter Saw" when that route exists.
                                oAssembly.Instructions("Destination").Value = CCBundlingDepartment
                                ' Wood/metal field mulls with a paint route keep the department
                                ' chosen above. Other assemblies with a paint route become Paint
                                ' Bundling, or Bundling if the primed label exists, prefixed with
                                ' "Miter Saw-" when a miter saw route also exists. Without a paint
                                ' route, a miter saw route alone gives "Miter Saw". Example: paint
                                ' and miter routes with no primed label give "Miter Saw-Paint
                                ' Bundling".
                                If sPartNumber.Contains("Field Mull Wood/Metal") And (CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Paint Shop") Or CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor VistaLuxe Paint")) Then
                                    'Do not change return department
                                ElseIf CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Paint Shop") Or CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor VistaLuxe Paint") Then
                                    CCBundlingDepartment = "Paint Bundling"
                                    If Not oPart.Instructions("1320W - Primed Latex Label") Is Nothing Then
                                        CCBundlingDepartment = "Bundling"
                                    End If

                                    If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Miter Saw") Then
                                        CCBundlingDepartment = "Miter Saw-" & CCBundlingDepartment
                                        oAssembly.Instructions("Destination").Value = "Miter Saw"
                                    End If
                                ElseIf CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Miter Saw") Then
                                    CCBundlingDepartment = "Miter Saw"
                                    oAssembly.Instructions("Destination").Value = "Miter Saw"
                                End If
                                ' The same department is written to the assembly and to the part;
                                ' an existing part instruction is updated rather than a second one
                                ' being added.
                                AddNewAssembyInstruction(oAssembly, "Return Department", CCBundlingDepartment)

                                If Not oPart.Instructions("Return Department") Is Nothing Then
                                    oPart.Instructions("Return Department").Value = CCBundlingDepartment
                                Else
                                    AddNewPartInstruction(oPart, "Return Department", CCBundlingDepartment)
                                End If
                            End If

                            ' The pick list defaults to the ship-loose list. Only an order-loose
                            ' answer on the unit-level BOM switches it to 1208W; any other value,
                            ' blank included, keeps 1207W.
                            Dim PartPickList As String = "1207W"

                            If Not oUnitLevelMultiLevelBomInstructions Is Nothing Then
                                Dim LooseInstructionValue As String = GetInstructionValues(oUnitLevelMultiLevelBomInstructions.Instructions("Loose"))
                                ' A door glazing-bead component kit shipped from the radius
                                ' direct-set department is treated as ship-loose, regardless of
                                ' the unit's own answer.
                                If IsDoor And ShipFromRadiusDirectSetDepartment And sUnitType = "Component Part Kit" And sUnitComponentPartType.Contains("Glazing Bead") Then LooseInstructionValue = "Ship Loose Assembly"
                                Select Case LooseInstructionValue
                                    Case "Ship Loose", "Ship Loose Assembly"
                                        PartPickList = "1207W"
                                    Case "Order Loose", "Order Loose Assembly"
                                        PartPickList = "1208W"
                                End Select


                                ' The unit-level release view and shipping label are set only when
                                ' no ship-from flag is set. The choice is the complementary-model
                                ' view if any window matched, the paint bundling view if the
                                ' assembly got the paint release view above (except wood/metal
                                ' field mulls), and plain bundling otherwise.
                                If Not ShipFromRadiusDirectSetDepartment And Not ShipFromRadiusDoorsDepartment _
                                   And Not ShipFromVistaLuxeDoorSillsDepartment And Not ShipFromDoorSillsDepartment And Not ShipFromDoorShopDepartment _
                                   And Not ShipFromVistaLuxeDoorSillsDepartment And Not ShipFromCasementDepartment _
                                   And Not ShipFromDoubleHungDepartment Then

                                    If IsForgentComplement Then
                                        AddNewAssembyInstruction(oUnitLevelMultiLevelBomInstructions, "Releasing View", "2152W - Bundling Forgent Complementary")
                                        AddNewAssembyInstruction(oUnitLevelMultiLevelBomInstructions, "1016W - Shipping Label", "2152W - Bundling")
                                    Else
                                        If GetInstructionValues(oAssembly.Instructions("Paint Releasing View")) = "2121W - Bundling Paint Release" And Not sPartNumber.Contains("Field Mull Wood/Metal") Then
                                            AddNewAssembyInstruction(oUnitLevelMultiLevelBomInstructions, "Releasing View", "2123W - Bundling Paint")
                                            AddNewAssembyInstruction(oUnitLevelMultiLevelBomInstructions, "1016W - Shipping Label", "2123W - Bundling Paint")
                                        Else
                                            AddNewAssembyInstruction(oUnitLevelMultiLevelBomInstructions, "Releasing View", "2091W - Bundling")
                                            AddNewAssembyInstruction(oUnitLevelMultiLevelBomInstructions, "1016W - Shipping Label", "2091W - Bundling")
                                        End If
                                    End If
                                    ' Existing release views on every BOM of Common, and on the
                                    ' parent, are overwritten with the same choice; here
                                    ' instructions are only changed, never added. The operator-kit
                                    ' parent keeps its current view when the plain bundling view
                                    ' would apply.
                                    If Not (IsDoor And sUnitType = "Sill Only") Then
                                        For Each MultiLevelBOOP As TormeVex.MultilevelBom In Common.MultiLevelBOM
                                            If Not MultiLevelBOOP.Instructions("Releasing View") Is Nothing Then
                                                If IsForgentComplement Then
                                                    MultiLevelBOOP.Instructions("Releasing View").Value = "2152W - Bundling Forgent Complementary"
                                                Else
                                                    If GetInstructionValues(oAssembly.Instructions("Paint Releasing View")) = "2121W - Bundling Paint Release" And Not sPartNumber.Contains("Field Mull Wood/Metal") Then
                                                        MultiLevelBOOP.Instructions("Releasing View").Value = "2123W - Bundling Paint"
                                                    Else
                                                        MultiLevelBOOP.Instructions("Releasing View").Value = "2091W - Bundling"
                                                    End If
                                                End If
                                            End If
                                        Next

                                        If Not ParentAssembly.Instructions("Releasing View") Is Nothing Then
                                            If IsForgentComplement Then
                                                ParentAssembly.Instructions("Releasing View").Value = "2152W - Bundling Forgent Complementary"
                                            Else
                                                If GetInstructionValues(oAssembly.Instructions("Paint Releasing View")) = "2121W - Bundling Paint Release" And Not sPartNumber.Contains("Field Mull Wood/Metal") Then
                                                    ParentAssembly.Instructions("Releasing View").Value = "2123W - Bundling Paint"
                                                Else
                                                    If Not (IsIntegralPaintOperatorKit And ParentAssembly.Name = "Evo Operator Kit") Then
                                                        ParentAssembly.Instructions("Releasing View").Value = "2091W - Bundling"
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            ' The ship-loose list value is a sort key whose two-digit prefix
                            ' orders the groups, tested in this order. Examples: "Exterior Mull
                            ' Cover" gives "30 - Exterior Mull", "Pine Exterior Casing" gives "40
                            ' - Exterior Casing", and an unmatched "Stop" gives "90 - Stop". A
                            ' description containing "Interior Mull" is caught first and never
                            ' reaches the exterior tests.
                            If PartPickList = "1207W" Then
                                Dim PickListLooseAssemblySort As String = ""
                                If oPart.Description.Contains("Extension Jamb") Then
                                    PickListLooseAssemblySort = "10 - Extension Jambs"
                                ElseIf oPart.Description.Contains("Interior Mull") Then
                                    PickListLooseAssemblySort = "20 - Interior Mull"
                                ElseIf (oPart.Description.Contains("Exterior") And oPart.Description.Contains("Mull")) Then
                                    PickListLooseAssemblySort = "30 - Exterior Mull"
                                ElseIf oPart.Description.Contains("Exterior Casing") Then
                                    PickListLooseAssemblySort = "40 - Exterior Casing"
                                ElseIf oPart.Description.Contains("Drip Cap") Then
                                    PickListLooseAssemblySort = "50 - Drip Cap"
                                Else : PickListLooseAssemblySort = "90 - " & oPart.Description
                                End If
                                ' Order-loose parts simply carry their current description on the
                                ' order-loose list.
                                AddNewPartInstruction(oPart, "1207W - Ship Loose Parts List", PickListLooseAssemblySort)
                            Else : AddNewPartInstruction(oPart, "1208W - Order Loose Parts List", oPart.Description)
                            End If


                            ' This runs after NewDescription and the parts-list values are set, so
                            ' the appended text changes only the part description.
                            If GetInstructionValues(oPart.Instructions("Part Not Visible")) <> "True" Then

                                Dim sColor As String = GetInstructionValues(oPart.Instructions("Color"))
                                Dim sCustomInterior As String = GetInstructionValues(oPart.Instructions("Custom Interior Color"))
                                Dim sPartFinishType As String = GetInstructionValues(oPart.Instructions("Finish Type"))
                                ' A finish type already contained in the color is dropped; for
                                ' example, color "Stain Dark" with finish "Stain" adds nothing for
                                ' the finish.
                                If sColor.Contains(sPartFinishType) Then sPartFinishType = ""

                                ' Only adding to the part description after the initial "New Description" string is created above.
                                ' Additional strings below ensures the initial string is available for reports; if we only add the
                                ' string if it's not currently there from the original paint string. Extensions and mull covers were coming back
                                ' as Interior, Exterior or Frame without color or species.
                                If sPartSpecies.Length > 0 And Not oPart.Description.Contains(sPartSpecies) Then oPart.Description &= " " & sPartSpecies
                                If sColor.Length > 0 And Not oPart.Description.Contains(sColor) Then oPart.Description &= " " & sColor
                                If sCustomInterior.Length > 0 And Not oPart.Description.Contains(sCustomInterior) Then oPart.Description &= " " & sCustomInterior
                                If sPartFinishType.Length > 0 And Not oPart.Description.Contains(sPartFinishType) Then oPart.Description &= " " & sPartFinishType
                            End If

                            ' VSA Case #11556 - not adding routes because we're not recreating the instruction
                            ' creating the return department in the paint operations logic above.
                            If (Not oPart.Instructions("Return Department") Is Nothing And Not ShipFromRadiusDirectSetDepartment And Not ShipFromRadiusDoorsDepartment) _
                                  AndAlso Not oPart.Instructions("Return Department").Value = "Paint Bundling" _
                                  And Not ShipFromCasementDepartment And Not ShipFromDoubleHungDepartment And Not RemoveWarehousePickListItem Then
                                oPart.Instructions("Return Department").Value = "Bundling"
                            End If

                            ' A part with a paint request label makes sure the paint shop route
                            ' exists on the assembly with a lead time of 2. It also removes any
                            ' series paint route, its lead time and the part's series paint list.
                            If Not oPart.Instructions("1125W - Paint Request Label") Is Nothing Then
                                If Not CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Paint Shop") Then
                                    Dim routingpaint As System.Collections.ArrayList = oAssembly.Routing
                                    Call CSSharedFunctions.BOM_AddRouteCodes(routingpaint, "Bradedor Paint Shop", 104, 0, 0)
                                    Call AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                                    '5/9/2013 VSA Case #4206- Paint Loose Assemblies - updated
                                    If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor VistaLuxe Paint") Then
                                        DeleteRoutingFromAssembly(oAssembly, "Bradedor VistaLuxe Paint")
                                        DeleteInstructionFromAssembly(oAssembly, oAssembly.Instructions("Leadtime Bradedor VistaLuxe Paint"))
                                        ' It is assumed that there is only a single part with a primed latex color instruction.
                                        DeleteInstructionFromPart(oPart, oPart.Instructions("1257W - VistaLuxe Paint Parts List"))
                                    End If
                                End If
                            End If
                            LookupSharepointValue_BundlingWoodPartMachines(oMainCommon, oPart)
                        Else ' Not a Wood Part
                            ' Non-wood parts go on both the container list and the loose hardware
                            ' list, taking their size and length answers from the assembly.
                            AddNewPartInstruction(oPart, "1131W - Container Parts List", oPart.Description)
                            AddNewPartInstruction(oPart, "1130W - Loose Hardware Parts List", oPart.Description)

                            Dim sSize As String = GetInstructionValues(oAssembly.Instructions("Size"))
                            If Not sSize Is Nothing Then AddNewPartInstruction(oPart, "Size", sSize)

                            Dim sSpecifyPartLengthInInches As String = GetInstructionValues(oAssembly.Instructions("Specify Part Length (In Inches)"))
                            If Not oAssembly.Instructions("Specify Part Length (In Inches)") Is Nothing Then
                                ' VSA Case #5013 - The length of the part in inches is saved as a string.
                                '  Hence, the need to convert the string instruction value to double.
                                AddNewPartInstruction(oPart, "Specify Part Length (In Inches)", sSpecifyPartLengthInInches)

                                ' For lineal-feet components, the part quantity becomes the length
                                ' in feet; for example, "36" inches gives 3. CDbl needs a numeric
                                ' answer here or it throws.
                                Dim sComponentUOM As String = GetInstructionValues(oAssembly.Instructions("Component Part Unit of Measure"))
                                If sComponentUOM = "LF - LINEAL FEET" Then
                                    oPart.Value = (CDbl(sSpecifyPartLengthInInches) / 12)
                                End If
                            End If

                            Dim sSpecifyPartLengthInFeet As String = GetInstructionValues(oAssembly.Instructions("Specify Part Length (In Feet)"))
                            If Not oAssembly.Instructions("Specify Part Length (In Feet)") Is Nothing Then
                                AddNewPartInstruction(oPart, "Specify Part Length (In Feet)", sSpecifyPartLengthInFeet)
                            End If

                            ' For BPT Buyout Items on the Cardell doors. Doors only have Specify Part Length on the
                            ' Component Part.
                            If sSpecifyPartLengthInInches = "" AndAlso sSize.Contains("Specify in Inches") Then
                                sSpecifyPartLengthInInches = GetInstructionValues(oAssembly.Instructions("Specify Part Length"))
                                If Not oAssembly.Instructions("Specify Part Length") Is Nothing Then
                                    AddNewPartInstruction(oPart, "Specify Part Length", sSpecifyPartLengthInInches)

                                    Dim sComponentUOM As String = GetInstructionValues(oAssembly.Instructions("Component Part Unit of Measure"))
                                    If sComponentUOM = "LF - LINEAL FEET" Then
                                        oPart.Value = (CDbl(sSpecifyPartLengthInInches) / 12)
                                    End If
                                End If
                            End If

                            ' For BPT Buyout Items on the Cardell doors. Comes in analog with sill kits.
                            If sSpecifyPartLengthInFeet = "" AndAlso sSize = "Lineal Feet" Then
                                sSpecifyPartLengthInFeet = GetInstructionValues(oAssembly.Instructions("Specify Part Length"))
                                If Not oAssembly.Instructions("Specify Part Length") Is Nothing Then
                                    AddNewPartInstruction(oPart, "Specify Part Length", sSpecifyPartLengthInFeet)
                                End If
                            End If
                        End If

                    End If
                End If
            Next

            ' Routing is rebuilt only when at least one part passed the filters. The working list
            ' starts empty and is assigned back to the assembly only at the end, and only when no
            ' ship-from flag is set.
            If IsWoodOrPaint Then

                Dim kRouting As System.Collections.ArrayList
                Dim AllLooseAssemblyPartsRouting As New System.Collections.ArrayList
                kRouting = oAssembly.Routing

                ' All loose parts should have the wood and paint strings. Reverting to old process
                ' caused the loose bundling to be routed in the wrong order to the paint shop. VSA Case #10287.
                For Each kRoute As TormeVex.Scheduling.Workstation In oAssembly.Routing
                    ' Routes with sequence number 90, and the door-sills route, are dropped, with
                    ' some exceptions. The door-sills route is kept for the series door-sill case,
                    ' the multi-slide door route is kept for stand-alone aluminum extrusions, and
                    ' every route is kept for a door sill-only unit.
                    Dim sequenceNumber As Integer
                    sequenceNumber = GetScheduleSequenceNumberForRouteCodeID(kRoute.ID)

                    If sequenceNumber <> 90 AndAlso kRoute.Name <> "Bradedor VistaLuxe Door Sills" Then
                        AllLooseAssemblyPartsRouting.Add(kRoute)
                    ElseIf ShipFromVistaLuxeDoorSillsDepartment And kRoute.Name = "Bradedor VistaLuxe Door Sills" Then
                        AllLooseAssemblyPartsRouting.Add(kRoute)
                    ElseIf IsStandAloneComponentPartsAluminumExtrusion And kRoute.Name = "Bradedor MultiSlide Door" Then
                        AllLooseAssemblyPartsRouting.Add(kRoute)
                    ElseIf IsDoor And sUnitType = "Sill Only" Then
                        AllLooseAssemblyPartsRouting.Add(kRoute)
                    End If
                Next

                'VSA Case #11193
                If Not IsWoodPart Then
                    AddNewAssembyInstruction(oAssembly, "1072K - Container Label", oAssembly.Name)
                    ' Add Packaging route to subassemblies
                    If Not CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Components Packaging") And Not ShipFromRadiusDirectSetDepartment And Not ShipFromRadiusDoorsDepartment Then
                        ' For vinyl parts, the filtered list is put on the assembly before the
                        ' library function runs and read back afterwards. Whatever routing the
                        ' function leaves on the assembly therefore becomes the working list.
                        If Common.CategoryCode = "Vinyl Parts" AndAlso Common.Windows.Count > 0 Then
                            oAssembly.Routing = AllLooseAssemblyPartsRouting
                            Dim objs(1) As Object
                            objs(0) = Common.Windows(0)
                            objs(1) = oAssembly
                            LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "Add_1196W_VinylFabricationPartsList", objs)
                            AllLooseAssemblyPartsRouting = oAssembly.Routing
                        End If


                        ' The paint/stain flag from the part loop picks paint packaging with lead
                        ' time 1. Otherwise components packaging gets lead time 11 on the parent
                        ' when a displays route exists, or else 1, which is also copied to every
                        ' sub-assembly of the parent.
                        If Not IsStandAloneComponentPartsPaintStain Then
                            CSSharedFunctions.BOM_AddRouteCodes(AllLooseAssemblyPartsRouting, "Bradedor Components Packaging", 79, 0, 0)
                            If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Displays") Then
                                AddNewAssembyInstruction(ParentAssembly, "Leadtime Bradedor Components Packaging", 11)
                            Else
                                AddNewAssembyInstruction(ParentAssembly, "Leadtime Bradedor Components Packaging", 1)
                                AddAssembyInstructionToAllSubassemblies(ParentAssembly, ParentAssembly.Instructions("Leadtime Bradedor Components Packaging"))
                            End If
                        Else
                            CSSharedFunctions.BOM_AddRouteCodes(AllLooseAssemblyPartsRouting, "Bradedor Paint Packaging", 167, 0, 0)
                            AddNewAssembyInstruction(ParentAssembly, "Leadtime Bradedor Paint Packaging", 1)
                        End If

                        ' The packaging release view is added to the assembly whichever packaging
                        ' route was chosen.
                        AddNewAssembyInstruction(oAssembly, "Releasing View", "2070W - Packaging")

                        If Common.MultiLevelBOM.Count > 0 Then
                            Dim sDisplayUnit As String = GetInstructionValues(Common.MultiLevelBOM.Item(0).Instructions("Display Unit"))
                            ' This reads as (not "No" and not blank) Or return-to-display equals
                            ' "Yes". Such units add the displays route once, together with the
                            ' display label, the display release view, and lead time 11 on the
                            ' parent and on each of its sub-assemblies.
                            If Not sDisplayUnit = "No" And Not sDisplayUnit = "" Or (sReplacementUnitReturnToDisplay = "Yes") Then
                                If Not CSSharedFunctions.BOM_CheckRouteCodeExist(AllLooseAssemblyPartsRouting, "Bradedor Displays") Then
                                    CSSharedFunctions.BOM_AddRouteCodes(AllLooseAssemblyPartsRouting, "Bradedor Displays", 146, 0, 0)
                                    AddNewAssembyInstruction(Common.MultiLevelBOM.Item(0), "1232K - Display Shipping Label", "Loose Component Part")
                                    AddNewAssembyInstruction(Common.MultiLevelBOM.Item(0), "Releasing View", "2001W - Bradedor Displays")
                                    AddNewAssembyInstruction(ParentAssembly, "Leadtime Bradedor Components Packaging", 11)

                                    For Each oSubAssem As TormeVex.MultilevelBom In ParentAssembly
                                        AddNewAssembyInstruction(oSubAssem, "Leadtime Bradedor Components Packaging", 11)
                                    Next
                                End If
                            End If
                            ' Unless the unit-level view is already the display view, it and every
                            ' existing release view in Common are set to packaging. Display views
                            ' are never overwritten here.
                            If Not GetInstructionValues(Common.MultiLevelBOM.Item(0).Instructions("Releasing View")) = "2001W - Bradedor Displays" Then
                                AddNewAssembyInstruction(Common.MultiLevelBOM.Item(0), "Releasing View", "2070W - Packaging")
                            End If

                            For Each oSubAssem As TormeVex.MultilevelBom In Common.MultiLevelBOM
                                If Not oSubAssem.Instructions("Releasing View") Is Nothing Then
                                    If Not oSubAssem.Instructions("Releasing View").Value = "2001W - Bradedor Displays" Then
                                        oSubAssem.Instructions("Releasing View").Value = "2070W - Packaging"
                                    End If
                                End If
                            Next
                            ' Order-loose units also reset the first window's unit BOM view. Each
                            ' object on the way is checked for presence first, and the name must
                            ' be "Unit".
                            If IsOrderLoosePart Then
                                If Not Common Is Nothing Then
                                    If Not Common.Windows Is Nothing Then
                                        If Common.Windows.Count > 0 Then
                                            If Common.Windows(0).MultiLevelBOM.Count > 0 Then
                                                If Common.Windows(0).MultiLevelBOM(0).Name = "Unit" Then
                                                    If Not Common.Windows(0).MultiLevelBOM(0).Instructions("Releasing View") Is Nothing Then
                                                        If Not Common.Windows(0).MultiLevelBOM(0).Instructions("Releasing View").Value = "2001W - Bradedor Displays" Then
                                                            Common.Windows(0).MultiLevelBOM(0).Instructions("Releasing View").Value = "2070W - Packaging"
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' Perpetual parts are pointed at the packaging warehouse location. The
                        ' name and code instructions are updated only when present, while
                        ' WarehouseLocation is set unconditionally.
                        For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                            If GetInstructionValues(oPart.Instructions("Perpetual")) = "Yes" Then
                                Dim sWarehouseLocationName As String = ""
                                Dim sWarehouseLocationCode As String = ""
                                sWarehouseLocationName = "Bradedor Packaging"
                                sWarehouseLocationCode = "W25"

                                If Not oPart.Instructions("Warehouse Location Name") Is Nothing Then
                                    oPart.Instructions("Warehouse Location Name").Value = sWarehouseLocationName
                                End If

                                If Not oPart.Instructions("Warehouse Location Code") Is Nothing Then
                                    oPart.Instructions("Warehouse Location Code").Value = sWarehouseLocationCode
                                End If

                                oPart.WarehouseLocation = sWarehouseLocationCode
                            End If
                        Next
                    End If
                ElseIf IsWoodPart AndAlso Not CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Bundling") Then
                    If Not ShipFromRadiusDirectSetDepartment And Not ShipFromRadiusDoorsDepartment _
                       And Not ShipFromDoorSillsDepartment And Not ShipFromDoorShopDepartment And Not ShipFromCasementDepartment And Not ShipFromDoubleHungDepartment Then
                        ' With no ship-from flags, the bundling route with lead time 1 is added to
                        ' the working list. Units whose first main window passes CC_IsVivante get
                        ' the alternate master route instead.
                        If Not (oMainCommon.Windows.Count > 0 AndAlso CSSharedFunctions.CC_IsVivante(oMainCommon.Windows(0))) Then
                            CSSharedFunctions.BOM_AddRouteCodes(AllLooseAssemblyPartsRouting, "Bradedor Bundling", 147, 0, 0)
                            AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor Bundling", 1)

                            ' Assembly Symbolic Views
                            If Not (IsDoor And sUnitType = "Sill Only") And Not ShipFromVistaLuxeDoorSillsDepartment Then
                                If IsForgentComplement Then
                                    AddNewAssembyInstruction(oAssembly, "Releasing View", "2152W - Bundling Forgent Complementary")
                                Else
                                    If GetInstructionValues(oAssembly.Instructions("Paint Releasing View")) = "2121W - Bundling Paint Release" And Not sPartNumber.Contains("Field Mull Wood/Metal") Then
                                        AddNewAssembyInstruction(oAssembly, "Releasing View", "2123W - Bundling Paint")
                                    Else
                                        AddNewAssembyInstruction(oAssembly, "Releasing View", "2091W - Bundling")
                                    End If
                                End If
                            End If

                            ' This uses the same display rule as the packaging branch, but the
                            ' route check is made only against the working list, and no lead time
                            ' is set here.
                            Dim sDisplayUnit As String = GetInstructionValues(Common.MultiLevelBOM.Item(0).Instructions("Display Unit"))
                            If (Not sDisplayUnit = "No" And Not sDisplayUnit = "" Or sReplacementUnitReturnToDisplay = "Yes") AndAlso Not CSSharedFunctions.BOM_CheckRouteCodeExist(AllLooseAssemblyPartsRouting, "Bradedor Displays") Then
                                CSSharedFunctions.BOM_AddRouteCodes(AllLooseAssemblyPartsRouting, "Bradedor Displays", 146, 0, 0)
                                AddNewAssembyInstruction(Common.MultiLevelBOM.Item(0), "1232K - Display Shipping Label", "Loose Component Part")
                                AddNewAssembyInstruction(Common.MultiLevelBOM.Item(0), "Releasing View", "2001W - Bradedor Displays")
                            End If

                            ' Primed latex parts lose the paint request label and the paint shop
                            ' route. The route is removed both from the assembly and from the
                            ' working list, because the working list later replaces the assembly
                            ' routing.
                            For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                                Dim sComponentColor As String = GetInstructionValues(oPart.Instructions("Color"))
                                If GetInstructionValues(oPart.Instructions("Color")) = "Primed Latex" Then
                                    If Not oPart.Instructions("1125W - Paint Request Label") Is Nothing Then
                                        DeleteInstructionFromPart(oPart, oPart.Instructions("1125W - Paint Request Label"))
                                        DeleteRoutingFromAssembly(oAssembly, "Bradedor Paint Shop")
                                        Dim tempBradedorBundlingRoute As New ArrayList
                                        For Each oRouteCode As TormeVex.Scheduling.Workstation In AllLooseAssemblyPartsRouting
                                            Select Case oRouteCode.Name
                                                Case "Bradedor Paint Shop"
                                                Case Else
                                                    tempBradedorBundlingRoute.Add(oRouteCode)
                                            End Select
                                        Next
                                        AllLooseAssemblyPartsRouting = tempBradedorBundlingRoute
                                    End If
                                End If
                            Next
                        Else
                            CSSharedFunctions.BOM_AddRouteCodes(AllLooseAssemblyPartsRouting, "Fort Collins Master", 132, 0, 0)
                            AddNewAssembyInstruction(oAssembly, "Leadtime Fort Collins Master", 1)
                        End If
                    ElseIf Not ShipFromDoorSillsDepartment And Not ShipFromDoorShopDepartment And Not ShipFromCasementDepartment And Not ShipFromDoubleHungDepartment And Not ShipFromVistaLuxeDoorSillsDepartment Then
                        If Not ParentAssembly Is Nothing Then
                            If ShipFromRadiusDirectSetDepartment And Not CSSharedFunctions.BOM_CheckRouteCodeExist(ParentAssembly, "Bradedor Radius and Direct Set Master") Then
                                Dim routingMaster As System.Collections.ArrayList = ParentAssembly.Routing
                                CSSharedFunctions.BOM_AddRouteCodes(routingMaster, "Bradedor Radius and Direct Set Master", 90, 0, 0)
                                ' The lead time defaults to 5 and takes the numeric master lead
                                ' time from a window BOM that has the master route. Exit For
                                ' leaves only the inner loop, so a match in a later window
                                ' replaces an earlier one.
                                Dim iLeadtime As Integer = 5
                                For Each oWindow As WeltaRia.AWindow In oMainCommon.Windows
                                    For Each oWindowBom As TormeVex.MultilevelBom In oWindow.MultiLevelBOM
                                        If CSSharedFunctions.BOM_CheckRouteCodeExist(oWindowBom, "Bradedor Radius and Direct Set Master") AndAlso Not oWindowBom.Instructions("Leadtime Bradedor Radius and Direct Set Master") Is Nothing AndAlso IsNumeric(oWindowBom.Instructions("Leadtime Bradedor Radius and Direct Set Master").Value) Then
                                            iLeadtime = CInt(oWindowBom.Instructions("Leadtime Bradedor Radius and Direct Set Master").Value)
                                            Exit For
                                        End If
                                    Next
                                Next
                                ' An existing assembly lead time is renamed to the master name
                                ' before the master lead time is written.
                                If Not ParentAssembly.Instructions("Leadtime Bradedor Radius and Direct Set Assembly") Is Nothing Then
                                    ParentAssembly.Instructions("Leadtime Bradedor Radius and Direct Set Assembly").Name = "Leadtime Bradedor Radius and Direct Set Master"
                                    AddNewAssembyInstruction(ParentAssembly, "Leadtime Bradedor Radius and Direct Set Master", iLeadtime)
                                Else
                                    AddNewAssembyInstruction(ParentAssembly, "Leadtime Bradedor Radius and Direct Set Master", iLeadtime)
                                End If
                                If CSSharedFunctions.BOM_CheckRouteCodeExist(ParentAssembly, "Bradedor Radius and Direct Set Sub Assembly") Then
                                    DeleteRoutingFromAssembly(ParentAssembly, "Bradedor Radius and Direct Set Sub Assembly")
                                End If
                                ' For corner post and corner glazing kits, the master route just
                                ' added is removed again when the parent also has the assembly
                                ' route.
                                If (sPartNumber = "Corner Post Kit" Or sPartNumber = "Corner Glazing Kit") AndAlso (CSSharedFunctions.BOM_CheckRouteCodeExist(ParentAssembly, "Bradedor Radius and Direct Set Assembly") And CSSharedFunctions.BOM_CheckRouteCodeExist(ParentAssembly, "Bradedor Radius and Direct Set Master")) Then
                                    DeleteRoutingFromAssembly(ParentAssembly, "Bradedor Radius and Direct Set Master")
                                End If
                                AddNewAssembyInstruction(ParentAssembly, "Releasing View", "2066W - Radius and Direct Sets")
                                AddAssembyInstructionToAllSubassemblies(ParentAssembly, ParentAssembly.Instructions("Releasing View"))
                            ElseIf ShipFromRadiusDoorsDepartment And Not CSSharedFunctions.BOM_CheckRouteCodeExist(ParentAssembly, "Bradedor Radius Door Master") Then
                                Dim routingMaster As System.Collections.ArrayList = ParentAssembly.Routing
                                CSSharedFunctions.BOM_AddRouteCodes(routingMaster, "Bradedor Radius Door Master", 168, 0, 0)
                                If Not ParentAssembly.Instructions("Leadtime Bradedor Radius Door Assembly") Is Nothing Then
                                    ParentAssembly.Instructions("Leadtime Bradedor Radius Door Assembly").Name = "Leadtime Bradedor Radius Door Master"
                                Else
                                    AddNewAssembyInstruction(ParentAssembly, "Leadtime Bradedor Radius Door Master", 4)
                                End If
                                If CSSharedFunctions.BOM_CheckRouteCodeExist(ParentAssembly, "Bradedor Radius Door Sub Assembly") Then
                                    DeleteRoutingFromAssembly(ParentAssembly, "Bradedor Radius Door Sub Assembly")
                                End If
                                AddNewAssembyInstruction(ParentAssembly, "Releasing View", "2103W - Bradedor Radius Doors")
                                AddAssembyInstructionToAllSubassemblies(ParentAssembly, ParentAssembly.Instructions("Releasing View"))
                            End If
                        End If
                    ElseIf ShipFromDoorSillsDepartment Or ShipFromDoorShopDepartment Or ShipFromVistaLuxeDoorSillsDepartment Then
                        If Not ParentAssembly Is Nothing Then
                            If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor VistaLuxe Door Assembly") Or CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor VistaLuxe Door Sills") Then
                                If Not CSSharedFunctions.BOM_CheckRouteCodeExist(ParentAssembly, "Bradedor VistaLuxe Door Master") Then
                                    Dim routingMaster As System.Collections.ArrayList = ParentAssembly.Routing
                                    CSSharedFunctions.BOM_AddRouteCodes(routingMaster, "Bradedor VistaLuxe Door Master", 96, 0, 0)
                                    AddNewAssembyInstruction(ParentAssembly, "Releasing View", "2096W - VistaLuxe Doors")
                                    AddNewAssembyInstruction(ParentAssembly, "Leadtime Bradedor VistaLuxe Door Master", 2)
                                    AddAssembyInstructionToAllSubassemblies(ParentAssembly, ParentAssembly.Instructions("Releasing View"))
                                End If
                            ElseIf (CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Swing Door Assembly") Or ShipFromDoorShopDepartment) AndAlso Not CSSharedFunctions.BOM_CheckRouteCodeExist(ParentAssembly, "Bradedor Swing Door Master") Then
                                Dim routingMaster As System.Collections.ArrayList = ParentAssembly.Routing
                                CSSharedFunctions.BOM_AddRouteCodes(routingMaster, "Bradedor Swing Door Master", 92, 0, 0)
                                If IsForgentComplement Then
                                    AddNewAssembyInstruction(ParentAssembly, "Releasing View", "2145W - Bradedor Swing Door Forgent Complementary")
                                Else
                                    AddNewAssembyInstruction(ParentAssembly, "Releasing View", "2059W - Bradedor Swing Door")
                                End If
                                AddNewAssembyInstruction(ParentAssembly, "Leadtime Bradedor Swing Door Master", 2)
                                AddAssembyInstructionToAllSubassemblies(ParentAssembly, ParentAssembly.Instructions("Releasing View"))
                            End If
                        End If
                    ElseIf (ShipFromCasementDepartment Or ShipFromDoubleHungDepartment) AndAlso Not ParentAssembly Is Nothing Then
                        If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Casement Assembly") Then
                            If Not CSSharedFunctions.BOM_CheckRouteCodeExist(ParentAssembly, "Bradedor Casement Master") Then
                                Dim routingMaster As System.Collections.ArrayList = ParentAssembly.Routing
                                CSSharedFunctions.BOM_AddRouteCodes(routingMaster, "Bradedor Casement Master", 124, 0, 0)
                                AddNewAssembyInstruction(ParentAssembly, "Releasing View", "2079W - Bradedor Casements")
                                AddNewAssembyInstruction(ParentAssembly, "Leadtime Bradedor Casement Master", 2)
                                AddAssembyInstructionToAllSubassemblies(ParentAssembly, ParentAssembly.Instructions("Releasing View"))
                            End If
                        ElseIf CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Double Hung Assembly") AndAlso Not CSSharedFunctions.BOM_CheckRouteCodeExist(ParentAssembly, "Bradedor Double Hung Master") Then
                            Dim routingMaster As System.Collections.ArrayList = ParentAssembly.Routing
                            CSSharedFunctions.BOM_AddRouteCodes(routingMaster, "Bradedor Double Hung Master", 126, 0, 0)
                            AddNewAssembyInstruction(ParentAssembly, "Releasing View", "2077W - Bradedor Double Hung")
                            AddNewAssembyInstruction(ParentAssembly, "Leadtime Bradedor Double Hung Master", 2)
                            AddAssembyInstructionToAllSubassemblies(ParentAssembly, ParentAssembly.Instructions("Releasing View"))
                        End If
                    End If

                    ' The container label is added only when no ship-from flag is set. Radius
                    ' cases set the unit-level release view instead, while door-sill, door-shop,
                    ' casement and double-hung cases add neither here.
                    If Not ShipFromRadiusDirectSetDepartment And Not ShipFromRadiusDoorsDepartment And Not ShipFromDoorSillsDepartment And Not ShipFromDoorShopDepartment And Not ShipFromCasementDepartment And Not ShipFromDoubleHungDepartment Then
                        AddNewAssembyInstruction(oAssembly, "1072K - Container Label", oAssembly.Name)
                    ElseIf Not ShipFromDoorSillsDepartment And Not ShipFromDoorShopDepartment AndAlso Common.MultiLevelBOM.Count > 0 Then
                        If ShipFromRadiusDirectSetDepartment Then
                            AddNewAssembyInstruction(Common.MultiLevelBOM.Item(0), "Releasing View", "2066W - Radius and Direct Sets")
                        ElseIf ShipFromRadiusDoorsDepartment Then
                            AddNewAssembyInstruction(Common.MultiLevelBOM.Item(0), "Releasing View", "2103W - Bradedor Radius Doors")
                        End If
                    End If
                End If

                ' The working list replaces the assembly routing only when no ship-from flag is
                ' set; in the other cases, the routing changes were made on the parent's list
                ' instead.
                If Not ShipFromRadiusDirectSetDepartment And Not ShipFromRadiusDoorsDepartment And Not ShipFromDoorSillsDepartment And Not ShipFromDoorShopDepartment And Not ShipFromCasementDepartment And Not ShipFromDoubleHungDepartment Then
                    oAssembly.Routing = AllLooseAssemblyPartsRouting
                    ' This runs after the assignment, so it sees the rebuilt routing.
                    RemoveFinalAssemblyRoutingsFromAluminumExtrusionAssemblies2(Common, oAssembly)
                End If
            End If
        End If

        ' The recursion runs after this assembly is fully handled, once for every sub-assembly,
        ' whether or not this level was routed. Each call recomputes its flags from Common and the
        ' sub-assembly.
        For Each SubAssembly As TormeVex.MultilevelBom In oAssembly
            AddLoosePartsRoutings(oMainCommon, Common, SubAssembly)
        Next


    End Sub


End Class
