' Decides which order-loose instruction name a component-part order gets, and moves glass, grille
' bar, PDL bar, PTAC louver and astragal assemblies of each window's multilevel BOM under a
' matching sash, panel or frame assembly. Each move copies the source with CopyBOMAssemblies, adds
' the copy under the target, then adds a RemoveAssembly instruction to the source. Units that are
' not common-frame, or have no mulls, match targets on the same BOM level by their Glass Label
' instruction. Common-frame units with mulls match by Unit Location ID inside the unit's frame
' group. AFilterBOMAssemblies is called on every level once its copies are made.
Option Strict Off
Option Explicit On

Imports TormeVex
Imports ZALDETIA.DataLayer
Imports WeltaRia
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Partial Public Class BillOfMaterials
       Inherits GeneratedScript_BillOfMaterials

       ''' <summary>
       ''' Returns "Order Loose Assembly" for the listed stand-alone categories and for the listed
       ''' component part kit types, otherwise "Order Loose". Every question is read from
       ''' common.Windows(0); oWindow is only passed to the stand-alone glass check.
       ''' </summary>
       Private Function GetLooseInstructionValueForComponentPartKits(ByVal common As VSACommon, ByVal oWindow As AWindow) As String
           Dim sComponentPart As String
           Dim sComponentPartType As String
           Dim sProductCategory As String
           ' Default result, kept when the category is empty or matches no case below.
           Dim sQType As String = "Order Loose"
           '1691
           sProductCategory = ""
           ' Field service units keep their category in the Replacement Item question rather than
           ' Unit Type.
           If CC_IsFieldService(common.Windows(0)) Then
               sProductCategory = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Replacement Item", True, "")
           Else
               sProductCategory = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Unit Type", True, "")
           End If
           sComponentPart = GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Component Part", True, "")
           sComponentPartType = GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Component Part Type", True, "")
           ' An empty Component Part Type falls back to the Replacement Component Part Type
           ' answer.
           If sComponentPartType = "" Then
               sComponentPartType = GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Replacement Component Part Type", True, "")
           End If
           '1191
           If CC_IsStandAloneComponentPartsGlass(oWindow) Then
               sProductCategory = "Glass Only"
           End If

           ' Matching is on the exact back-end strings, so a category with different spelling or
           ' spacing keeps the default result.
           Select Case sProductCategory
               Case "Frame Only", "Sash Only"
                   sQType = "Order Loose Assembly"
               Case "Glass Only"
                   sQType = "Order Loose Assembly"
               Case "Combination Only"
                   sQType = "Order Loose Assembly"
               Case "Jambliner Only"
                   sQType = "Order Loose Assembly"
               Case "Head / Sill Track Only"
                   sQType = "Order Loose Assembly"
               Case "Astragal Only"
                   sQType = "Order Loose Assembly"
               ' A kit's result depends on its part type: "PDL Kit" gives "Order Loose Assembly",
               ' while a type not listed here leaves "Order Loose".
               Case "Component Part Kit"
                   Select Case sComponentPartType
                       Case "Glazing Bead", "Extension Jambs", "Stops", "Operator Cover", "Stops/Operator Cover"
                           sQType = "Order Loose Assembly"
                       Case "Saddle Only"
                           sQType = "Order Loose Assembly"
                       Case "PDL Kit"
                           sQType = "Order Loose Assembly"
                       Case "Exterior Casing/Accessories", "Interior Casing/Accessories", "ADA Ramp Kit"
                           sQType = "Order Loose Assembly"
                   End Select
           End Select
           Return sQType
       End Function

       'UWIN579 - [MSMT-010941] BOM Instructions are created incorrectly when using UIA

       Private Sub CopyGlassAssemblytoSash_Vinyl(ByVal common As VSACommon)
           ' True when the window is a common-frame product and the design has mulls; it chooses
           ' frame-group matching over Glass Label matching.
           Dim LatticeForOASHs As Boolean
           Dim FenTechUnit As Boolean
           Dim FenestrationCasementWindow As Boolean
           Dim FenestrationSingleHungWindow As Boolean
           Dim HingeType As String

           Dim oFrameGroups As FrameGroupCollection
           Dim frameGroupMulti As MultilevelBom
           Dim newolTargetAsmbly_2 As MultilevelBom
           Dim copyGlassAssembly As MultilevelBom
           Dim aRemoveInstructionGlass As MultilevelBomInstruction
           Dim windowIndex As Integer
           ' Each window is handled on its own. Several FenTech product combinations are skipped
           ' so that their BOMs are left untouched.
           For windowIndex = 0 To common.Windows.Count - 1

               FenTechUnit = CC_IsFenTechUnit(common.Windows(windowIndex))
               FenestrationCasementWindow = CC_IsCasement(common.Windows(windowIndex))
               FenestrationSingleHungWindow = CC_IsSingleHung(common.Windows(windowIndex))
               HingeType = GetQuestionCurrentBackEndValue(common.Windows(windowIndex), "Unit", "Hinging", True, "")
               ' FenTech casements hinged L or R are skipped.
               If FenestrationCasementWindow And (HingeType = "L" Or HingeType = "R") And FenTechUnit Then Continue For
               ' The series checks here and below read the first window's series for every window
               ' in the loop, not the current window's.
               If FenestrationSingleHungWindow And FenTechUnit And (common.Windows(0).SeriesName = "Latitude Series") Then Continue For
               LatticeForOASHs = CC_IsCommonFrameProduct(common.Windows(windowIndex))
               ' With no mulls, a common-frame product is handled by the Glass Label path.
               If (common.Mulls.Count = 0) Then LatticeForOASHs = False
               If (FenTechUnit And common.Windows(0).SeriesName = "Windquest Series" And common.Windows(0).ProductType <> ProductTypes.FW) Then Continue For

               If LatticeForOASHs = False Then
                   '1191
                   For lvl = 0 To common.Windows(windowIndex).MultiLevelBOM.Count - 1
                       For Each multiLevelBOM As MultilevelBom In common.Windows(windowIndex).MultiLevelBOM.Item(lvl)
                           ' A name containing both "Glass" and "Astragal" takes this branch,
                           ' because the astragal test is an ElseIf.
                           If multiLevelBOM.Name.Contains("Glass") Or multiLevelBOM.Name.Contains("Grille Bars") Or multiLevelBOM.Name.Contains("PDL Bars") Then
                               Dim glassLabel As String = ""
                               ' Assemblies without a Glass Label instruction have nothing to
                               ' match on and are not moved.
                               If multiLevelBOM.Instructions("Glass Label") IsNot Nothing Then
                                   glassLabel = multiLevelBOM.Instructions("Glass Label").Value

                                   For Each sashBOM As MultilevelBom In common.Windows(windowIndex).MultiLevelBOM.Item(lvl)
                                       ' Only assemblies on the same level are searched, and the
                                       ' source is excluded so it cannot be matched against
                                       ' itself.
                                       If sashBOM IsNot multiLevelBOM AndAlso sashBOM.Instructions("Glass Label") IsNot Nothing AndAlso (sashBOM.Name.Contains("Sash") Or sashBOM.Name.Contains("Panel") Or sashBOM.Name.Contains("Frame")) Then
                                           Dim glassLabelForSash As String = sashBOM.Instructions("Glass Label").Value
                                           If glassLabel = glassLabelForSash Then
                                               copyGlassAssembly = New MultilevelBom
                                               ' The returned assembly replaces the new empty one
                                               ' passed in, and that returned object is what gets
                                               ' added under the sash.
                                               copyGlassAssembly = CopyBOMAssemblies(copyGlassAssembly, multiLevelBOM, True, True)
                                               sashBOM.Add(copyGlassAssembly)

                                               ' BOF: WEA- 697 - (Task- WEA- 704)
                                               aRemoveInstructionGlass = New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                                               ' The instruction is added after the copy is taken,
                                               ' so it is attached to the source assembly and not
                                               ' to the copy.
                                               multiLevelBOM.Instructions.Add(aRemoveInstructionGlass)

                                               ' Only the first sash, panel or frame with the same
                                               ' label receives the copy.
                                               Exit For
                                           End If
                                       End If
                                   Next
                               End If
                           ElseIf multiLevelBOM.Name.Contains("Astragal") Then
                               If multiLevelBOM.Instructions("Glass Label") IsNot Nothing Then
                                   Dim strAstGlassLabel As String
                                   strAstGlassLabel = multiLevelBOM.Instructions("Glass Label").Value
                                   For Each PanelBOM As MultilevelBom In common.Windows(windowIndex).MultiLevelBOM.Item(lvl)
                                       ' Astragals are only moved under Panel assemblies, not
                                       ' under sash or frame assemblies.
                                       If PanelBOM IsNot multiLevelBOM AndAlso PanelBOM.Instructions("Glass Label") IsNot Nothing AndAlso PanelBOM.Name.Contains("Panel") Then
                                           Dim strPanelGlassLabel As String = PanelBOM.Instructions("Glass Label").Value
                                           If strAstGlassLabel = strPanelGlassLabel Then
                                               'WEA-664

                                               Dim copyAstraglAssembly As MultilevelBom
                                               copyAstraglAssembly = New MultilevelBom
                                               copyAstraglAssembly = CopyBOMAssemblies(copyAstraglAssembly, multiLevelBOM, True, True)
                                               PanelBOM.Add(copyAstraglAssembly)

                                               ' BOF: WEA- 697 - (Task- WEA- 704)
                                               Dim aRemoveInstructionAsTgl As MultilevelBomInstruction = New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                                               multiLevelBOM.Instructions.Add(aRemoveInstructionAsTgl)

                                               ' The same instruction instance is also added to
                                               ' every child of the astragal, so the source and all
                                               ' its children share one object.
                                               For Each asBOM As MultilevelBom In multiLevelBOM
                                                   asBOM.Instructions.Add(aRemoveInstructionAsTgl)
                                               Next
                                               ' Only the first matching panel receives the
                                               ' astragal.
                                               Exit For
                                           End If
                                       End If
                                   Next
                               End If
                           End If

                           '1771
                       Next

                       '1191
                       Call AFilterBOMAssemblies(common.Windows(windowIndex).MultiLevelBOM(lvl))
                   Next
               ElseIf LatticeForOASHs = True Then
                   'if Lattice is selected then copy Glass to Sash on Order.
                   For lvl = 0 To common.Windows(windowIndex).MultiLevelBOM.Count - 1
                       ' Common-frame path. PTAC Louver is matched on the exact name, while the
                       ' other kinds match on a substring of the name.
                       For Each olTargetAsmbly As MultilevelBom In common.Windows(windowIndex).MultiLevelBOM.Item(lvl)
                           If olTargetAsmbly.Name.Contains("Glass") Or olTargetAsmbly.Name.Contains("Grille Bars") Or olTargetAsmbly.Name.Contains("PDL Bars") Or olTargetAsmbly.Name = "PTAC Louver" Then
                               Dim UnitLocationIDGlass As String                    'WEA-637
                               Dim newoFrameAsmbly As MultilevelBom = Nothing
                               ' The source's Unit Location ID is the key used to find its target
                               ' in the frame group's BOM.
                               UnitLocationIDGlass = GetInstructionValues(olTargetAsmbly.Instructions("Unit Location ID"))
                               ' The frame groups are fetched again for each source assembly on
                               ' every level.
                               oFrameGroups = GetCommonFrameGroups(common.Windows(windowIndex))
                               If Not (oFrameGroups Is Nothing) AndAlso oFrameGroups.Count > 0 Then
                                   Dim currentFrameGroupIndex As Integer = 0
                                   Dim frameGroupIndex As Integer = 0
                                   ' Finds the 1-based position of the group whose WIDs contain
                                   ' the current window, which is why the group is read at
                                   ' frameGroupIndex - 1 below. The outer loop does not stop, so
                                   ' if the window appears in more than one group, the last such
                                   ' group is used.
                                   For Each frameGroupSE As FrameGroup In oFrameGroups
                                       currentFrameGroupIndex += 1
                                       For Each wid As AWindow In frameGroupSE.WIDs
                                           If wid Is common.Windows(windowIndex) Then
                                               frameGroupIndex = currentFrameGroupIndex
                                               Exit For
                                           End If
                                       Next
                                   Next

                                   ' Continues only when that group's first window has a non-empty
                                   ' multilevel BOM.
                                   If Not (oFrameGroups(frameGroupIndex - 1) Is Nothing) AndAlso Not (oFrameGroups(frameGroupIndex - 1).WIDs(0) Is Nothing) AndAlso Not (oFrameGroups(frameGroupIndex - 1).WIDs(0).MultiLevelBOM Is Nothing) AndAlso oFrameGroups(frameGroupIndex - 1).WIDs(0).MultiLevelBOM.Count > 0 Then
                                       ' Targets are searched on level 0 of the group's first
                                       ' window, whatever level the source came from.
                                       frameGroupMulti = oFrameGroups(frameGroupIndex - 1).WIDs(0).MultiLevelBOM(0)

                                       'WEA-664
                                       If oFrameGroups(frameGroupIndex - 1).WIDs(0) IsNot common.Windows(windowIndex) AndAlso common.Windows(windowIndex).MultiLevelBOM.Count <> 0 Then
                                           ' When the group's first window is a different window,
                                           ' level 0 of the current window's own BOM is searched
                                           ' instead.
                                           frameGroupMulti = common.Windows(windowIndex).MultiLevelBOM(0)
                                       End If
                                       For Each olFrameassembly As MultilevelBom In frameGroupMulti
                                           If olFrameassembly.Name.Contains("Sash") Or olFrameassembly.Name.Contains("Panel") Then
                                               If GetInstructionValues(olFrameassembly.Instructions("Unit Location ID")) = UnitLocationIDGlass Then

                                                   ' With a single glass, the first sash or panel at
                                                   ' the same location is taken. With more glass, the
                                                   ' Glass Label must also match.
                                                   If common.Windows(windowIndex).glass.Count = 1 Then
                                                       newoFrameAsmbly = olFrameassembly
                                                       Exit For
                                                   Else
                                                       If olFrameassembly.Name.Contains("Sash") Or olFrameassembly.Name.Contains("Panel") Then
                                                           Dim glassLabel As String = GetInstructionValues(olTargetAsmbly.Instructions("Glass Label"))
                                                           Dim sashLabel As String = GetInstructionValues(olFrameassembly.Instructions("Glass Label"))
                                                           If glassLabel = sashLabel Then
                                                               newoFrameAsmbly = olFrameassembly
                                                               Exit For
                                                           End If
                                                       End If
                                                   End If
                                               End If
                                           End If
                                       Next
                                       ' When no sash or panel matches, the first Frame is used
                                       ' whose Unit Location ID contains the source's ID. This is
                                       ' containment, not equality.
                                       If newoFrameAsmbly Is Nothing Then
                                           For Each olFrameassembly As MultilevelBom In frameGroupMulti
                                               If olFrameassembly.Name.Contains("Frame") Then
                                                   If GetInstructionValues(olFrameassembly.Instructions("Unit Location ID")).Contains(UnitLocationIDGlass) Then
                                                       newoFrameAsmbly = olFrameassembly
                                                       Exit For
                                                   End If
                                               End If
                                           Next

                                       End If
                                       ' A source with no target found is neither copied nor given
                                       ' a RemoveAssembly instruction.
                                       If newoFrameAsmbly IsNot Nothing Then
                                           newolTargetAsmbly_2 = New MultilevelBom
                                           newolTargetAsmbly_2 = CopyBOMAssemblies(newolTargetAsmbly_2, olTargetAsmbly, True, True)
                                           newoFrameAsmbly.Add(newolTargetAsmbly_2)

                                           ' The instruction is added after the copy is taken, so
                                           ' it goes onto the source only.
                                           Dim RemoveAss As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                                           olTargetAsmbly.Instructions.Add(RemoveAss)
                                           'BEGIN NEXTGEN DEV-955
                                           Dim currentGroupName As String = oFrameGroups(frameGroupIndex - 1).GroupName
                                           AddNewAssembyInstruction(olTargetAsmbly, "Group Name", currentGroupName)
                                           'END NEXTGEN DEV-955
                                       End If
                                   End If
                               End If
                           End If

                       Next

                       ' Called once per level, after every source on that level has been handled.
                       Call AFilterBOMAssemblies(common.Windows(windowIndex).MultiLevelBOM(lvl))
                   Next
               End If

           Next

       End Sub

   End Class
