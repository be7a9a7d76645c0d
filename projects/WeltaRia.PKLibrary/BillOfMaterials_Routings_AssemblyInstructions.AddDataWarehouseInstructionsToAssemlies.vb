' Walks one window's multilevel bill-of-materials tree depth first and attaches "DW_" color,
' finish, material, color-finish, color-code and abbreviation instructions to each assembly and to
' a chosen top-level BOM, plus a combined glass-type list. AddDataWarehouseInstructionsToAssemlies
' picks which finish component and side to ask GetSpeciesFinishColorDescription about, from
' window-wide tests and then from the assembly name. It writes unsuffixed keys on the assembly and
' component-suffixed keys on the top level, then recurses into the child BOMs. For three series it
' also calls GetDWColorValuesForCommon on every visit. That call gathers the exterior and interior
' color instructions found on the window's top-level BOMs and joins them onto each common BOM
' described as "Parent", so the joined text reflects whatever has been written by that point.
Imports System.Math
Imports WeltaRia
Imports WeltaRia.AConstants
Imports TormeVex
Imports WeltaRia.VSAWindowExtensions
Imports WeltaRia.AssemblyExtensions
Imports ZALDETIA.DataAccess
Imports DataAccess = ZALDETIA.DataAccess
Imports WeltaRia.VSAPK_File_IO

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Recursive entry point. strAssemblyTreeLevel selects the BOM that receives the suffixed keys:
    ''' "Unit" uses the window's first BOM and "Common" the common group's first BOM. The same value
    ''' is passed unchanged to every child call. Any other value leaves the top level as Nothing,
    ''' and the glass branch reads its Instructions directly, so that branch needs one of the two
    ''' strings.
    ''' </summary>
    Private Sub AddDataWarehouseInstructionsToAssemlies(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal strAssemblyTreeLevel As String)
        Dim oMultilevelBomTopLevel As MultilevelBom = Nothing
        Dim bIsFenTechOrVinylPart As Boolean
        Dim bIsGlassPart As Boolean = False


        ' Both tests are exact, case-sensitive string comparisons, and at most one of them can
        ' match.
        If strAssemblyTreeLevel = "Unit" Then
            oMultilevelBomTopLevel = oWindow.MultiLevelBOM(0)
        End If
        If strAssemblyTreeLevel = "Common" Then
            oMultilevelBomTopLevel = Common.MultiLevelBOM(0)
        End If

        ' This result depends only on the window, so when it is True every assembly visited for
        ' that window gets the frame treatment below, unless the panel insert test catches it
        ' first.
        bIsFenTechOrVinylPart = CC_IsFenTechUnit(oWindow)

        ' For vinyl windows the flag is also set per assembly: only this assembly's direct parts
        ' are searched, case-sensitively, for "Fentech" in the ID. Each child call repeats the
        ' search on its own parts.
        If CC_IsVinyl(oWindow) Then
            For Each part As MultilevelBomPart In oAssembly.Parts
                If part.ID.Contains("Fentech") Then
                    bIsFenTechOrVinylPart = True
                    Exit For
                End If
            Next
        End If

        ' bHasDisplay depends only on the group's first window, not on oWindow or the assembly, so
        ' it has the same value on every recursive visit.
        Dim strDisplay As String
        Dim bHasDisplay As Boolean = False
        ' Each step of the lookup chain is tested for Nothing before the next one, because the
        ' wrapping, the group or the question may be absent.
        If CC_IsTabletopDisplayFromOption(Common.Windows(0)) Then
            If Not Common.Windows(0).ParentWrapping Is Nothing Then
                If Not Common.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim") Is Nothing Then
                    If Not Common.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number") Is Nothing Then
                        If Common.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").Visible Then
                            strDisplay = Common.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").CurrentStringValue.ToString
                            ' Example: a visible question holding "" or "None - Special Order"
                            ' leaves bHasDisplay False. Any other text, such as a stock part
                            ' number, sets it, and every assembly not caught by the panel insert
                            ' test then takes the frame branch.
                            If Not strDisplay = "" And Not strDisplay = "None - Special Order" Then
                                bHasDisplay = True
                            End If
                        End If
                    End If
                End If
            End If

        End If
        'Add DW_Color to Top Level Instructions if this is a standalone panel insert part
        If CC_IsStandAloneComponentPartsPanelInsert(oWindow) Then
            ' The panel insert test depends only on the window, so when it passes, every assembly
            ' in the tree lands here. The twelve unsuffixed keys go to the top-level BOM only,
            ' nothing is written on oAssembly, and the name-based branches are skipped.
            Dim FinishColorInfoExt As MilenixSpeciesFinishColorInfo
            Dim FinishColorInfoInt As MilenixSpeciesFinishColorInfo
            ' Interior and exterior are looked up separately, so the two sides can carry different
            ' colors, finishes and materials.
            FinishColorInfoInt = GetSpeciesFinishColorDescription(oWindow, "Panel Insert", "Interior")
            FinishColorInfoExt = GetSpeciesFinishColorDescription(oWindow, "Panel Insert", "Exterior")
            AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Color_Interior", FinishColorInfoInt.DW_Color)
            AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Color_Exterior", FinishColorInfoExt.DW_Color)
            AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Finish_Interior", FinishColorInfoInt.DW_Finish)
            AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Finish_Exterior", FinishColorInfoExt.DW_Finish)
            AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Material_Interior", FinishColorInfoInt.DW_Material)
            AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Material_Exterior", FinishColorInfoExt.DW_Material)
            AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorFinish_Interior", FinishColorInfoInt.DW_ColorFinish)
            AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorFinish_Exterior", FinishColorInfoExt.DW_ColorFinish)
            AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorCode_Interior", FinishColorInfoInt.DW_ColorCode)
            AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorCode_Exterior", FinishColorInfoExt.DW_ColorCode)
            AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorAbbreviation_Interior", FinishColorInfoInt.DW_ColorAbbreviation)
            AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorAbbreviation_Exterior", FinishColorInfoExt.DW_ColorAbbreviation)
        Else

            ' Branch order decides the component. Name tests are case-sensitive substring checks,
            ' so a name holding both "Frame" and "Sash" takes this branch, and the two flags win
            ' over any name. Example: interior DW_Color "White" and exterior "Bronze" give
            ' DW_Color_Interior_Frame = White and DW_Color_Exterior_Frame = Bronze on the top
            ' level, and DW_Color_Interior = White and DW_Color_Exterior = Bronze on the assembly.
            If oAssembly.Name.Contains("Frame") Or bIsFenTechOrVinylPart Or bHasDisplay Then
                Dim FinishColorInfoExt As MilenixSpeciesFinishColorInfo
                Dim FinishColorInfoInt As MilenixSpeciesFinishColorInfo
                FinishColorInfoInt = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior")
                FinishColorInfoExt = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior")
                ' Top-level keys carry a component suffix so frame, sash, PDL and other values can
                ' sit side by side on one BOM. GetDWColorValuesForCommon later finds the color
                ' ones by substring.
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Color_Interior_Frame", FinishColorInfoInt.DW_Color)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Color_Exterior_Frame", FinishColorInfoExt.DW_Color)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Finish_Interior_Frame", FinishColorInfoInt.DW_Finish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Finish_Exterior_Frame", FinishColorInfoExt.DW_Finish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Material_Interior_Frame", FinishColorInfoInt.DW_Material)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Material_Exterior_Frame", FinishColorInfoExt.DW_Material)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorFinish_Interior_Frame", FinishColorInfoInt.DW_ColorFinish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorFinish_Exterior_Frame", FinishColorInfoExt.DW_ColorFinish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorCode_Interior_Frame", FinishColorInfoInt.DW_ColorCode)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorCode_Exterior_Frame", FinishColorInfoExt.DW_ColorCode)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorAbbreviation_Interior_Frame", FinishColorInfoInt.DW_ColorAbbreviation)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorAbbreviation_Exterior_Frame", FinishColorInfoExt.DW_ColorAbbreviation)

                ' The assembly gets the same values under unsuffixed names, since each assembly
                ' goes through only one branch per visit.
                AddNewAssemblyInstruction(oAssembly, "DW_Color_Interior", FinishColorInfoInt.DW_Color)
                AddNewAssemblyInstruction(oAssembly, "DW_Color_Exterior", FinishColorInfoExt.DW_Color)
                AddNewAssemblyInstruction(oAssembly, "DW_Finish_Interior", FinishColorInfoInt.DW_Finish)
                AddNewAssemblyInstruction(oAssembly, "DW_Finish_Exterior", FinishColorInfoExt.DW_Finish)
                AddNewAssemblyInstruction(oAssembly, "DW_Material_Interior", FinishColorInfoInt.DW_Material)
                AddNewAssemblyInstruction(oAssembly, "DW_Material_Exterior", FinishColorInfoExt.DW_Material)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorFinish_Interior", FinishColorInfoInt.DW_ColorFinish)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorFinish_Exterior", FinishColorInfoExt.DW_ColorFinish)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorCode_Interior", FinishColorInfoInt.DW_ColorCode)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorCode_Exterior", FinishColorInfoExt.DW_ColorCode)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorAbbreviation_Interior", FinishColorInfoInt.DW_ColorAbbreviation)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorAbbreviation_Exterior", FinishColorInfoExt.DW_ColorAbbreviation)


            ElseIf oAssembly.Name.Contains("Panel") Or oAssembly.Name.Contains("Sash") Then
                Dim FinishColorInfoExt As MilenixSpeciesFinishColorInfo
                Dim FinishColorInfoInt As MilenixSpeciesFinishColorInfo
                FinishColorInfoInt = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior")
                FinishColorInfoExt = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior")
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Color_Interior_Sash", FinishColorInfoInt.DW_Color)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Color_Exterior_Sash", FinishColorInfoExt.DW_Color)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Finish_Interior_Sash", FinishColorInfoInt.DW_Finish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Finish_Exterior_Sash", FinishColorInfoExt.DW_Finish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Material_Interior_Sash", FinishColorInfoInt.DW_Material)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Material_Exterior_Sash", FinishColorInfoExt.DW_Material)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorFinish_Interior_Sash", FinishColorInfoInt.DW_ColorFinish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorFinish_Exterior_Sash", FinishColorInfoExt.DW_ColorFinish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorCode_Interior_Sash", FinishColorInfoInt.DW_ColorCode)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorCode_Exterior_Sash", FinishColorInfoExt.DW_ColorCode)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorAbbreviation_Interior_Sash", FinishColorInfoInt.DW_ColorAbbreviation)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorAbbreviation_Exterior_Sash", FinishColorInfoExt.DW_ColorAbbreviation)


                AddNewAssemblyInstruction(oAssembly, "DW_Color_Interior", FinishColorInfoInt.DW_Color)
                AddNewAssemblyInstruction(oAssembly, "DW_Color_Exterior", FinishColorInfoExt.DW_Color)
                AddNewAssemblyInstruction(oAssembly, "DW_Finish_Interior", FinishColorInfoInt.DW_Finish)
                AddNewAssemblyInstruction(oAssembly, "DW_Finish_Exterior", FinishColorInfoExt.DW_Finish)
                AddNewAssemblyInstruction(oAssembly, "DW_Material_Interior", FinishColorInfoInt.DW_Material)
                AddNewAssemblyInstruction(oAssembly, "DW_Material_Exterior", FinishColorInfoExt.DW_Material)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorFinish_Interior", FinishColorInfoInt.DW_ColorFinish)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorFinish_Exterior", FinishColorInfoExt.DW_ColorFinish)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorCode_Interior", FinishColorInfoInt.DW_ColorCode)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorCode_Exterior", FinishColorInfoExt.DW_ColorCode)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorAbbreviation_Interior", FinishColorInfoInt.DW_ColorAbbreviation)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorAbbreviation_Exterior", FinishColorInfoExt.DW_ColorAbbreviation)

            ElseIf oAssembly.Name.Contains("PDL Bar") Then
                Dim FinishColorInfoExt As MilenixSpeciesFinishColorInfo
                Dim FinishColorInfoInt As MilenixSpeciesFinishColorInfo

                Dim lstGlassSubUnits As New WindowList
                ' The PDL finish is read from the glass subunit the bar belongs to, so bars in
                ' different glass subunits of one window can report different finishes.
                lstGlassSubUnits.AddRange(CSSharedFunctions.GetSubUnits(oWindow, "Glass"))

                Dim oGlassSubUnitPDLBelongsTo As AWindow = Nothing

                For Each oGlassSubunit As AWindow In lstGlassSubUnits
                    ' Subunits with no glass entries are skipped. The first remaining one whose
                    ' SubUnitName equals the assembly's "Glass Label" instruction value wins.
                    If Not oGlassSubunit.glass Is Nothing AndAlso oGlassSubunit.glass.Count > 0 Then
                        If oGlassSubunit.SubUnitName = CSSharedFunctions.GetInstructionValues(oAssembly.Instructions("Glass Label")) Then
                            oGlassSubUnitPDLBelongsTo = oGlassSubunit
                            Exit For
                        End If

                    End If
                Next

                ' When no subunit matches, the lookup falls back to the whole window.
                If oGlassSubUnitPDLBelongsTo Is Nothing Then
                    oGlassSubUnitPDLBelongsTo = oWindow
                End If

                FinishColorInfoInt = GetSpeciesFinishColorDescription(oGlassSubUnitPDLBelongsTo, "PDL", "Interior")
                FinishColorInfoExt = GetSpeciesFinishColorDescription(oGlassSubUnitPDLBelongsTo, "PDL", "Exterior")

                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Color_Interior_PDL", FinishColorInfoInt.DW_Color)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Color_Exterior_PDL", FinishColorInfoExt.DW_Color)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Finish_Interior_PDL", FinishColorInfoInt.DW_Finish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Finish_Exterior_PDL", FinishColorInfoExt.DW_Finish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Material_Interior_PDL", FinishColorInfoInt.DW_Material)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Material_Exterior_PDL", FinishColorInfoExt.DW_Material)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorFinish_Interior_PDL", FinishColorInfoInt.DW_ColorFinish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorFinish_Exterior_PDL", FinishColorInfoExt.DW_ColorFinish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorCode_Interior_PDL", FinishColorInfoInt.DW_ColorCode)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorCode_Exterior_PDL", FinishColorInfoExt.DW_ColorCode)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorAbbreviation_Interior_PDL", FinishColorInfoInt.DW_ColorAbbreviation)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorAbbreviation_Exterior_PDL", FinishColorInfoExt.DW_ColorAbbreviation)

                AddNewAssemblyInstruction(oAssembly, "DW_Color_Interior", FinishColorInfoInt.DW_Color)
                AddNewAssemblyInstruction(oAssembly, "DW_Color_Exterior", FinishColorInfoExt.DW_Color)
                AddNewAssemblyInstruction(oAssembly, "DW_Finish_Interior", FinishColorInfoInt.DW_Finish)
                AddNewAssemblyInstruction(oAssembly, "DW_Finish_Exterior", FinishColorInfoExt.DW_Finish)
                AddNewAssemblyInstruction(oAssembly, "DW_Material_Interior", FinishColorInfoInt.DW_Material)
                AddNewAssemblyInstruction(oAssembly, "DW_Material_Exterior", FinishColorInfoExt.DW_Material)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorFinish_Interior", FinishColorInfoInt.DW_ColorFinish)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorFinish_Exterior", FinishColorInfoExt.DW_ColorFinish)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorCode_Interior", FinishColorInfoInt.DW_ColorCode)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorCode_Exterior", FinishColorInfoExt.DW_ColorCode)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorAbbreviation_Interior", FinishColorInfoInt.DW_ColorAbbreviation)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorAbbreviation_Exterior", FinishColorInfoExt.DW_ColorAbbreviation)
            ElseIf oAssembly.Name.Contains("Wood Removable") Then

                Dim FinishColorInfoInt As MilenixSpeciesFinishColorInfo
                FinishColorInfoInt = GetSpeciesFinishColorDescription(oWindow, "Wood Removable", "Interior")
                ' Only six keys are written per target here, against twelve for the two-sided
                ' branches above.
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Color_Wood Removable", FinishColorInfoInt.DW_Color)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Finish_Wood Removable", FinishColorInfoInt.DW_Finish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Material_Wood Removable", FinishColorInfoInt.DW_Material)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorFinish_Wood Removable", FinishColorInfoInt.DW_ColorFinish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorCode_Wood Removable", FinishColorInfoInt.DW_ColorCode)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorAbbreviation_Wood Removable", FinishColorInfoInt.DW_ColorAbbreviation)

                AddNewAssemblyInstruction(oAssembly, "DW_Color_Interior", FinishColorInfoInt.DW_Color)
                AddNewAssemblyInstruction(oAssembly, "DW_Finish_Interior", FinishColorInfoInt.DW_Finish)
                AddNewAssemblyInstruction(oAssembly, "DW_Material_Interior", FinishColorInfoInt.DW_Material)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorFinish_Interior", FinishColorInfoInt.DW_ColorFinish)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorCode_Interior", FinishColorInfoInt.DW_ColorCode)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorAbbreviation_Interior", FinishColorInfoInt.DW_ColorAbbreviation)


            ElseIf oAssembly.Name.Contains("Screen") Then
                Dim FinishColorInfo As MilenixSpeciesFinishColorInfo
                ' Screens are queried with an empty side, and every key written omits the side, on
                ' both the top level and the assembly.
                FinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Screen", "")
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Color_Screen", FinishColorInfo.DW_Color)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Finish_Screen", FinishColorInfo.DW_Finish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Material_Screen", FinishColorInfo.DW_Material)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorFinish_Screen", FinishColorInfo.DW_ColorFinish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorCode_Screen", FinishColorInfo.DW_ColorCode)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorAbbreviation_Screen", FinishColorInfo.DW_ColorAbbreviation)

                AddNewAssemblyInstruction(oAssembly, "DW_Color", FinishColorInfo.DW_Color)
                AddNewAssemblyInstruction(oAssembly, "DW_Finish", FinishColorInfo.DW_Finish)
                AddNewAssemblyInstruction(oAssembly, "DW_Material", FinishColorInfo.DW_Material)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorFinish", FinishColorInfo.DW_ColorFinish)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorCode", FinishColorInfo.DW_ColorCode)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorAbbreviation", FinishColorInfo.DW_ColorAbbreviation)
            ElseIf oAssembly.Name = "Exterior Casing/Accessories" Then

                ' Unlike the substring tests above, the two casing branches need the whole name to
                ' match exactly. Each queries one side only and writes side-less keys on the
                ' assembly.
                Dim FinishColorInfoExt As MilenixSpeciesFinishColorInfo
                FinishColorInfoExt = GetSpeciesFinishColorDescription(oWindow, "Exterior Casing/Accessories", "Exterior")
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Color_Exterior Casing/Accessories", FinishColorInfoExt.DW_Color)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Finish_Exterior Casing/Accessories", FinishColorInfoExt.DW_Finish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Material_Exterior Casing/Accessories", FinishColorInfoExt.DW_Material)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorFinish_Exterior Casing/Accessories", FinishColorInfoExt.DW_ColorFinish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorCode_Exterior Casing/Accessories", FinishColorInfoExt.DW_ColorCode)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorAbbreviation_Exterior Casing/Accessories", FinishColorInfoExt.DW_ColorAbbreviation)

                AddNewAssemblyInstruction(oAssembly, "DW_Color", FinishColorInfoExt.DW_Color)
                AddNewAssemblyInstruction(oAssembly, "DW_Finish", FinishColorInfoExt.DW_Finish)
                AddNewAssemblyInstruction(oAssembly, "DW_Material", FinishColorInfoExt.DW_Material)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorFinish", FinishColorInfoExt.DW_ColorFinish)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorCode", FinishColorInfoExt.DW_ColorCode)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorAbbreviation", FinishColorInfoExt.DW_ColorAbbreviation)

            ElseIf oAssembly.Name = "Interior Casing/Accessories" Then
                Dim FinishColorInfoInt As MilenixSpeciesFinishColorInfo
                ' This mirrors the exterior casing branch, with the interior side and an "Interior
                ' Casing/Accessories" suffix on the top-level keys.
                FinishColorInfoInt = GetSpeciesFinishColorDescription(oWindow, "Interior Casing/Accessories", "Interior")

                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Color_Interior Casing/Accessories", FinishColorInfoInt.DW_Color)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Finish_Interior Casing/Accessories", FinishColorInfoInt.DW_Finish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Material_Interior Casing/Accessories", FinishColorInfoInt.DW_Material)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorFinish_Interior Casing/Accessories", FinishColorInfoInt.DW_ColorFinish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorCode_Interior Casing/Accessories", FinishColorInfoInt.DW_ColorCode)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorAbbreviation_Interior Casing/Accessories", FinishColorInfoInt.DW_ColorAbbreviation)

                AddNewAssemblyInstruction(oAssembly, "DW_Color", FinishColorInfoInt.DW_Color)
                AddNewAssemblyInstruction(oAssembly, "DW_Finish", FinishColorInfoInt.DW_Finish)
                AddNewAssemblyInstruction(oAssembly, "DW_Material", FinishColorInfoInt.DW_Material)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorFinish", FinishColorInfoInt.DW_ColorFinish)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorCode", FinishColorInfoInt.DW_ColorCode)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorAbbreviation", FinishColorInfoInt.DW_ColorAbbreviation)

            ElseIf oAssembly.Name.StartsWith("Extension Jamb") Then
                Dim FinishColorInfoInt As MilenixSpeciesFinishColorInfo

                ' StartsWith accepts any text after "Extension Jamb" in the name. Only the
                ' interior side is used, and the keys carry no side.
                FinishColorInfoInt = GetSpeciesFinishColorDescription(oWindow, "Extension Jamb", "Interior")
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Color_Extension Jamb", FinishColorInfoInt.DW_Color)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Finish_Extension Jamb", FinishColorInfoInt.DW_Finish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_Material_Extension Jamb", FinishColorInfoInt.DW_Material)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorFinish_Extension Jamb", FinishColorInfoInt.DW_ColorFinish)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorCode_Extension Jamb", FinishColorInfoInt.DW_ColorCode)
                AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_ColorAbbreviation_Extension Jamb", FinishColorInfoInt.DW_ColorAbbreviation)

                AddNewAssemblyInstruction(oAssembly, "DW_Color", FinishColorInfoInt.DW_Color)
                AddNewAssemblyInstruction(oAssembly, "DW_Finish", FinishColorInfoInt.DW_Finish)
                AddNewAssemblyInstruction(oAssembly, "DW_Material", FinishColorInfoInt.DW_Material)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorFinish", FinishColorInfoInt.DW_ColorFinish)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorCode", FinishColorInfoInt.DW_ColorCode)
                AddNewAssemblyInstruction(oAssembly, "DW_ColorAbbreviation", FinishColorInfoInt.DW_ColorAbbreviation)

            ElseIf oAssembly.Name.Contains("Glass") Then

                ' The glass-type list accumulates across visits. It starts from any DW_GlassType
                ' already on the top level, with ", " appended so that new names join cleanly.
                Dim GlassTypeString As String = GetInstructionValues(oMultilevelBomTopLevel.Instructions("DW_GlassType"))
                If GlassTypeString <> "" Then GlassTypeString += ", "
                ' Each glass subunit contributes its back-end "Glass Type" answer at most once.
                ' The duplicate test is a substring check on the whole list, so an empty answer,
                ' or a name contained in one already listed, is skipped. Example: existing "Clear"
                ' and subunits "Clear" and "Low-E" build "Clear, Low-E, ", which is trimmed to
                ' "Clear, Low-E".
                Dim lstGlassSubunits As WindowList = GetGlassSubAssemblies(oWindow)
                For Each oGlassSubunit As AWindow In lstGlassSubunits
                    Dim tmpGlassName As String = GetQuestionCurrentBackEndValue(oGlassSubunit, "Glass", "Glass Type", True)
                    If Not GlassTypeString.Contains(tmpGlassName) Then
                        GlassTypeString += tmpGlassName + ", "
                    End If
                Next

                ' This drops the trailing separator. When nothing new was added, "Clear, " goes
                ' back to "Clear".
                If GlassTypeString.EndsWith(", ") Then GlassTypeString = GlassTypeString.Remove(GlassTypeString.Length - 2, 2)
                ' The instruction is created on the first glass assembly met under this top level.
                ' Later glass assemblies go through the update path below.
                If oMultilevelBomTopLevel.Instructions("DW_GlassType") Is Nothing Then
                    AddNewAssemblyInstruction(oMultilevelBomTopLevel, "DW_GlassType", GlassTypeString)
                Else
                    ' The existing value is replaced by the combined list only when it does not
                    ' already contain the whole new list.
                    If Not oMultilevelBomTopLevel.Instructions("DW_GlassType").Value.Contains(GlassTypeString) Then
                        oMultilevelBomTopLevel.Instructions("DW_GlassType").Value = GlassTypeString
                    End If
                End If

            End If
        End If

        ' The series is a window property, so for these three series the Parent BOMs are
        ' recomputed on every assembly visit. Each recomputation runs after this assembly's
        ' instructions are written and before its children are visited.
        If oWindow.SeriesName = "Forgent Series" Or oWindow.SeriesName = "Ultra Series" Or oWindow.SeriesName = "Heritage Series" Then
            For Each multiLevelBom As MultilevelBom In Common.MultiLevelBOM
                ' Only common BOMs whose Description contains "Parent" receive the joined color
                ' strings.
                If multiLevelBom.Description.Contains("Parent") Then
                    GetDWColorValuesForCommon(Common, oWindow, multiLevelBom, "Common")
                End If
            Next
        End If

        ' Iterating a BOM yields its child BOMs. Each child repeats the whole procedure with the
        ' same window, common group and tree level, which gives a depth-first pre-order walk.
        For Each oChildMultilevelBom As MultilevelBom In oAssembly
            AddDataWarehouseInstructionsToAssemlies(Common, oWindow, oChildMultilevelBom, strAssemblyTreeLevel)
        Next
    End Sub

    ''' <summary>
    ''' Builds " | "-joined exterior and interior color strings for one window and writes them on
    ''' the given BOM as DW_Color_Exterior and DW_Color_Interior.
    ''' </summary>
    Private Sub GetDWColorValuesForCommon(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal strAssemblyTreeLevel As String)

        Dim strDW_ColorExterior = ""
        Dim strDW_ColorInterior = ""
        Dim DW_ColorItem As String = ""
        Dim DW_ColorExterior As New ArrayList
        Dim DW_ColorInterior As New ArrayList

        ' Frame groups come from the group's first window. When any exist, colors are gathered
        ' only where a WID entry is the same object as oWindow (Is compares references). A window
        ' in no group therefore yields two empty strings, and a window listed in several groups is
        ' read several times.
        Dim CommonFrameGroups As FrameGroupCollection = CSSharedFunctions.GetCommonFrameGroups(Common.Windows(0))
        If Not CommonFrameGroups Is Nothing AndAlso CommonFrameGroups.Count > 0 Then
            For Each FrameGroup As FrameGroup In CommonFrameGroups
                For Each oWidItem As AWindow In FrameGroup.WIDs
                    If oWidItem Is oWindow Then
                        ' Only instructions on the BOMs in the window's own MultiLevelBOM list are
                        ' read; their child BOMs are not walked.
                        For Each oMultiLevelBom As MultilevelBom In oWidItem.MultiLevelBOM
                            For Each oInstruction As MultilevelBomInstruction In oMultiLevelBom.Instructions
                                ' The substring match collects every exterior color key in
                                ' instruction order, such as DW_Color_Exterior_Frame,
                                ' DW_Color_Exterior_Sash, DW_Color_Exterior_PDL and
                                ' DW_Color_Exterior Casing/Accessories. Interior keys are handled
                                ' the same way on the next test.
                                If oInstruction.Name.Contains("DW_Color_Exterior") Then
                                    DW_ColorItem = oInstruction.Value
                                    DW_ColorExterior.Add(DW_ColorItem)
                                ElseIf oInstruction.Name.Contains("DW_Color_Interior") Then
                                    DW_ColorItem = oInstruction.Value
                                    DW_ColorInterior.Add(DW_ColorItem)
                                End If
                            Next
                        Next
                    End If
                Next
            Next
        Else
            'No Frame Groups but still a Parent Assembly
            'Using Window in Group
            For Each oMultiLevelBom As MultilevelBom In oWindow.MultiLevelBOM
                ' Without frame groups, the same scan runs directly on oWindow's BOMs.
                For Each oInstruction As MultilevelBomInstruction In oMultiLevelBom.Instructions
                    If oInstruction.Name.Contains("DW_Color_Exterior") Then
                        DW_ColorItem = oInstruction.Value
                        DW_ColorExterior.Add(DW_ColorItem)
                    ElseIf oInstruction.Name.Contains("DW_Color_Interior") Then
                        DW_ColorItem = oInstruction.Value
                        DW_ColorInterior.Add(DW_ColorItem)
                    End If
                Next
            Next
        End If

        ' Only neighbouring repeats collapse, and because sLastValue starts as "", a leading empty
        ' value is dropped. Example: White, White, Bronze, White gives "White | Bronze | White |
        ' ", which is trimmed below to "White | Bronze | White".
        If DW_ColorExterior.Count > 0 Then
            Dim sLastValue As String = ""
            For Each sCurValue As String In DW_ColorExterior
                If sCurValue <> sLastValue Then
                    sLastValue = sCurValue
                    strDW_ColorExterior &= sLastValue & " | "
                End If
            Next
        End If

        ' This removes the final separator. When nothing was collected, the string stays "".
        If strDW_ColorExterior.EndsWith(" | ") Then strDW_ColorExterior = strDW_ColorExterior.Remove(strDW_ColorExterior.Length - 3, 3)

        ' Interior values are collapsed the same way, independently of the exterior list.
        If DW_ColorInterior.Count > 0 Then
            Dim sLastValue As String = ""
            For Each sCurValue As String In DW_ColorInterior
                If sCurValue <> sLastValue Then
                    sLastValue = sCurValue
                    strDW_ColorInterior &= sLastValue & " | "
                End If
            Next
        End If

        If strDW_ColorInterior.EndsWith(" | ") Then strDW_ColorInterior = strDW_ColorInterior.Remove(strDW_ColorInterior.Length - 3, 3)

        ' Both calls are made even when a string is empty, so every run writes both keys to the
        ' Parent BOM passed in.
        AddNewAssemblyInstruction(oAssembly, "DW_Color_Exterior", strDW_ColorExterior)
        AddNewAssemblyInstruction(oAssembly, "DW_Color_Interior", strDW_ColorInterior)
    End Sub

End Class
