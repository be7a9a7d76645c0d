' Builds the bill-of-materials parts for a casement sash from a window's configuration answers. It
' reads the unit's material, performance and hinging answers and picks a default profile callout
' from the sash material. It then walks the glass-child subunits and stops after the first one
' that IsCorrectGlassforSash accepts. For that subunit it gathers species, color and finish from
' the assembly's instructions and the shared species-finish helpers. Each sash segment of its
' first glass becomes a wood part, plus an extrusion or cladding part for Extruded or Clad sashes,
' and the assembly's parts are sorted at the end.
Option Strict Off
Option Explicit On
Imports System
Imports TormeVex
Imports ZALDETIA.Utilities
Imports WeltaRia
Imports WeltaRia.PKLibrary.SharedLibrary
Imports CSSharedFunctions = WeltaRia.PKLibrary.SharedLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.SharedLibrary.CreateBOMParts
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary


#Region "Create Parts"

#Region "OLD Create Parts"
    Private Sub CreateBOMParts_CasementSash_OLD(ByVal oWindow As ParadigmPlus.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal strProductTreeName As String)
        Dim oTransom As ParadigmPlus.Window
        Dim oCompSettings As CompSettings
        Dim arrParts() As CompSegment
        Dim blnFakeSash As Boolean = False
        Dim IntRowNum As Integer
        Dim strSashMat As String = ""
        Dim strColor As String = ""
        Dim strModel As String = ""
        Dim strPerformance As String = ""
        Dim strHinging As String = ""
        Dim strProfile As String = ""


        'Get sash material
        strSashMat = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")
        strColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Weatherstrip Color")
        strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        strPerformance = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")
        strHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")

        'get defaulted profile based on Sash material.
        strProfile = ""
        ' Wood and Clad map to "CSS" and Extruded maps to "UCSS706". Any other answer, including
        ' an empty one, leaves the profile empty, and that empty value is still written as the
        ' Unit Profile Callout and passed to the profile and offset lookups.
        If strSashMat = "Wood" Or strSashMat = "Clad" Then
            strProfile = "CSS"
        ElseIf strSashMat = "Extruded" Then
            strProfile = "UCSS706"
        End If

        'Create Sash Assembly
        blnFakeSash = False
        ' The row number counts every glass-child subunit visited, including rejected ones, so it
        ' is the 1-based position of the accepted subunit in GetByType's order. For example, if
        ' the third subunit is the first one accepted, 3 is passed to
        ' AddTransomStudioSashAssemblyInstructions.
        IntRowNum = 0
        For Each oTransom In oWindow.SubUnits.GetByType(SubUnitTypes.GLASS_CHILD_SUBUNIT)

            IntRowNum = IntRowNum + 1
            ' Only the first subunit accepted here is processed, because the Exit For at the end
            ' of this block leaves the loop after it.
            If IsCorrectGlassforSash(oWindow, oAssembly.Name, oTransom.SubUnitName) Then
                Dim strSashSpec As String = "Pine"
                Dim strInteriorSpec As String = "Pine"
                Dim strExteriorSpec As String = "Pine"
                Dim strExteriorColor As String = "Unfinished"
                Dim strExteriorFinish As String = "70% Fluoropolymer"
                Dim strHinging1 As String = ""
                Dim oInteriorFinishData As CSSharedFunctions.MilenixSpeciesFinishColorInfo
                Dim oExteriorFinishData As CSSharedFunctions.MilenixSpeciesFinishColorInfo
                Dim sngGlassQty As Single
                Dim strIntSpecFinishColor As String
                Dim strExtSpecFinishColor As String
                Dim strExtMilenixColorCode As String
                Dim strExtMilenixColorAbbreviation As String
                Dim strExtMilenixColor_QA As String
                Dim strComboColorFinish As String
                Dim arrSashSegment() As CompSegment
                Dim insList As MultilevelBomInstructionList
                Dim strCurrentPartName As String = ""
                Dim strCurrentPartProfile As String = ""
                Dim strCurrentProperty As String = ""
                Dim sngCurrentPartThickness As Single = 0
                Dim seg As CompSegment
                Dim strSegmentOrientation As String

                'Get Sash specifications
                AddTransomStudioSashAssemblyInstructions(oTransom, oAssembly, IntRowNum)
                ' These lookups run after AddTransomStudioSashAssemblyInstructions has been called
                ' for this subunit, so each Pine or Unfinished default survives only when that
                ' instruction is absent from the assembly.
                strSashSpec = "Pine"
                strExteriorSpec = "Pine"
                strInteriorSpec = "Pine"
                strExteriorColor = "Unfinished"
                If Not oAssembly.Instructions("Sash Species") Is Nothing Then strSashSpec = oAssembly.Instructions("Sash Species").Value
                If Not oAssembly.Instructions("Interior Species") Is Nothing Then strInteriorSpec = oAssembly.Instructions("Interior Species").Value
                If Not oAssembly.Instructions("Exterior Species") Is Nothing Then strExteriorSpec = oAssembly.Instructions("Exterior Species").Value
                If Not oAssembly.Instructions("Exterior Color") Is Nothing Then strExteriorColor = oAssembly.Instructions("Exterior Color").Value
                strExteriorFinish = "70% Fluoropolymer"
                If Not oAssembly.Instructions("Exterior Finish") Is Nothing Then strExteriorFinish = oAssembly.Instructions("Exterior Finish").Value

                'Get Hinging
                strHinging1 = ""
                If Not oAssembly.Instructions("Sash Hinging") Is Nothing Then strHinging1 = oAssembly.Instructions("Sash Hinging").Value

                'Get number of glass
                sngGlassQty = oWindow.Glass.Count()

                'get Interior and Exterior Species/ Finish/ Color
                oInteriorFinishData = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior")
                ' Besides the color-finish text, the exterior data supplies the Milenix color
                ' code, abbreviation and QA values, which are attached only to extrusion and
                ' cladding parts further down.
                oExteriorFinishData = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior")
                strIntSpecFinishColor = oInteriorFinishData.ColorFinish
                strExtSpecFinishColor = oExteriorFinishData.ColorFinish
                strExtMilenixColorCode = oExteriorFinishData.ColorCode
                strExtMilenixColorAbbreviation = oExteriorFinishData.ColorAbbreviation
                strExtMilenixColor_QA = oExteriorFinishData.Color_QA

                strComboColorFinish = strIntSpecFinishColor

                'If Heritage, add exterior color to string
                If oWindow.SeriesName = "Heritage Series" Then
                    ' For Heritage Series windows the Color instruction becomes
                    ' "interior/exterior", for example "White/Bronze". Other series carry only the
                    ' interior color-finish text.
                    strComboColorFinish = strComboColorFinish & "/" & strExtSpecFinishColor
                End If

                'Create parts for Sash
                insList = New MultilevelBomInstructionList

                'Get properties
                strCurrentPartProfile = ""
                strCurrentPartName = ""
                strCurrentProperty = ""
                sngCurrentPartThickness = 0

                ' Sash Designation is copied from the Panel Designation answer only when both the
                ' Unit question group and that question exist; otherwise the assembly's
                ' instructions are left as they are.
                If Not oWindow.QuestionGroups("Unit") Is Nothing Then
                    If Not oWindow.QuestionGroups("Unit").Questions("Panel Designation") Is Nothing Then
                        Dim strPanelDesignation As String = oWindow.QuestionGroups("Unit").Questions("Panel Designation").CurrentStringValue
                        AddNewAssembyInstruction(oAssembly, "Sash Designation", strPanelDesignation)
                    End If
                End If

                'Add Instruction Or overwrite
                AddNewAssembyInstruction(oAssembly, "Unit Profile Callout", strProfile)

                'Create Unit Profile Part
                arrSashSegment = SharedLibrary.CalcComLengthHelpers.GetCompSegments(oTransom.Glass(0).GlassSegments, oTransom.WindowType, oTransom.Facing)

                ' Segments come from the subunit's first glass, shaped by its window type and
                ' facing. Each segment yields one wood part and, for Extruded or Clad material,
                ' one extra metal part.
                For Each seg In arrSashSegment
                    strSegmentOrientation = seg.Orientation.ToString()
                    ' Head, Sill, LeftSide and RightSide become rail and stile names. Any other
                    ' orientation keeps its enum name as the part name.
                    Select Case seg.Orientation.ToString()
                        Case "Head"
                            strSegmentOrientation = "Top Rail"
                        Case "Sill"
                            strSegmentOrientation = "Bottom Rail"
                        Case "LeftSide"
                            strSegmentOrientation = "Left Stile"
                        Case "RightSide"
                            strSegmentOrientation = "Right Stile"
                    End Select

                    strCurrentPartName = strSegmentOrientation
                    ' The profile is looked up by part name, and the offsets by part name plus the
                    ' raw orientation. The thickness is then derived from the segment and those
                    ' offsets.
                    strCurrentPartProfile = GetPartProfile_Sash_TransomsStudioPicture(oWindow, oAssembly, strCurrentPartName, strProfile, strProductTreeName)
                    oCompSettings = GetOffsets_Sash_TransomsStudiosPictures(oWindow.ParentCommon, oWindow, strCurrentPartName, seg.Orientation.ToString, strProfile, strCurrentPartProfile, blnFakeSash)
                    sngCurrentPartThickness = GetPartThicknessByPartOrienation(seg, oCompSettings)
                    strCurrentProperty = strSegmentOrientation


                    Dim strPartExteriorSpec As String = strExteriorSpec
                    ' The exterior species switches to Fir only for the "1000" profile with window
                    ' hinging "S", a performance answer containing "High Performance", and width
                    ' or height above 72. For example, 60 by 73 qualifies, but 72 by 72 does not.
                    If strCurrentPartProfile = "1000" And strHinging = "S" And strPerformance.Contains("High Performance") And (oWindow.Width > 72 Or oWindow.Height > 72) Then
                        strPartExteriorSpec = "Fir"
                    End If

                    'Pass Part Info
                    'Pass values that are the same for wood and non-wood parts
                    insList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpec))
                    insList.Add(New MultilevelBomInstruction("Exterior Species", strPartExteriorSpec))
                    insList.Add(New MultilevelBomInstruction("Exterior Color", strExteriorColor))
                    insList.Add(New MultilevelBomInstruction("Color", strComboColorFinish))

                    Dim arrCalcParts() As CompSegment
                    ' When blnFakeSash is set, the part is built through
                    ' CreatePartGeoBOM_CreatePart with the segment list and current segment.
                    ' Otherwise it is dimensioned from the offsets and then given glazing-bead
                    ' geometry.
                    If blnFakeSash Then
                        CSSharedFunctions.CreatePartGeoBOM_CreatePart(strCurrentPartName, strCurrentPartProfile, "Wood Part", strCurrentProperty, 0, oCompSettings, oWindow, oAssembly, arrSashSegment, seg, insList)
                    Else

                        insList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))

                        'Note, no segment handling like in the case of COMPLESS because there is no beveling on the extrusion
                        CreatePartsWithDimensions(strCurrentPartName, strCurrentPartProfile, seg.Orientation.ToString, sngCurrentPartThickness, oCompSettings.SillO, oCompSettings.LeftSideO, oCompSettings.HeadO, oCompSettings.RightSideO, oCompSettings.RectHead.ToString, oCompSettings.RectSill.ToString, strCurrentProperty, oWindow, oAssembly, insList)

                        ' The glazing-bead settings and geometry values target the last entry in
                        ' oAssembly.Parts. This relies on CreatePartsWithDimensions having just
                        ' appended this segment's wood part, so nothing may add a part between
                        ' these calls. The lengths are computed over all sash segments and rotated
                        ' before being written onto that part.
                        arrCalcParts = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(arrSashSegment, WoodGetSashGlazingBeadCompSettings(oAssembly, oAssembly.Parts(oAssembly.Parts.Count - 1)))
                        arrParts = CSSharedFunctions.RotateCompSegments(arrCalcParts)
                        WoodPopulateGeoBomInstructionValues(oWindow, oAssembly, oAssembly.Parts(oAssembly.Parts.Count - 1), arrParts)

                    End If

                    ' Clad and Extruded sashes get this second part in addition to the wood part.
                    ' Wood sashes get only the wood part.
                    If strSashMat = "Extruded" Or strSashMat = "Clad" Then

                        If strSashMat = "Extruded" Then
                            strCurrentPartName = strCurrentPartName & " Extrusion"
                            strCurrentProperty = "Sash Extrusion"
                        ElseIf strSashMat = "Clad" Then
                            strCurrentPartName = strCurrentPartName & " Cladding"
                            strCurrentProperty = "Sash Cladding"
                        End If

                        ' The extrusion or cladding part gets its own profile and offsets under
                        ' the suffixed name. The thickness computed earlier for the wood part is
                        ' reused unchanged for it.
                        strCurrentPartProfile = GetPartProfile_Sash_TransomsStudioPicture(oWindow, oAssembly, strCurrentPartName, strProfile, strProductTreeName)
                        oCompSettings = GetOffsets_Sash_TransomsStudiosPictures(oWindow.ParentCommon, oWindow, strCurrentPartName, seg.Orientation.ToString, strProfile, strCurrentPartProfile, blnFakeSash)

                        'Pass Part Info
                        insList.Add(New MultilevelBomInstruction("Color", strExteriorColor))
                        ' Finish Type is attached only to extruded parts. Cladding parts carry the
                        ' color, Milenix code, abbreviation and QA values without it.
                        If strSashMat = "Extruded" Then insList.Add(New MultilevelBomInstruction("Finish Type", strExteriorFinish))
                        insList.Add(New MultilevelBomInstruction("Milenix Color Code", strExtMilenixColorCode))
                        insList.Add(New MultilevelBomInstruction("Color Abbreviation", strExtMilenixColorAbbreviation))
                        insList.Add(New MultilevelBomInstruction("Color_QA", strExtMilenixColor_QA))

                        If blnFakeSash Then
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(strCurrentPartName, strCurrentPartProfile, "Aluminum Extrusion", strCurrentProperty, 0, oCompSettings, oWindow, oAssembly, arrSashSegment, seg, insList)
                        Else

                            insList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))

                            'Note, no segment handling like in the case of COMPLESS because there is no beveling on the extrusion
                            CreatePartsWithDimensions(strCurrentPartName, strCurrentPartProfile, seg.Orientation.ToString, sngCurrentPartThickness, oCompSettings.SillO, oCompSettings.LeftSideO, oCompSettings.HeadO, oCompSettings.RightSideO, oCompSettings.RectHead.ToString, oCompSettings.RectSill.ToString, strCurrentProperty, oWindow, oAssembly, insList)

                            ' As with the wood part, the geometry goes onto the last part in the
                            ' list, which here is the extrusion or cladding part just appended.
                            arrCalcParts = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(arrSashSegment, WoodGetSashGlazingBeadCompSettings(oAssembly, oAssembly.Parts(oAssembly.Parts.Count - 1)))
                            arrParts = CSSharedFunctions.RotateCompSegments(arrCalcParts)
                            WoodPopulateGeoBomInstructionValues(oWindow, oAssembly, oAssembly.Parts(oAssembly.Parts.Count - 1), arrParts)
                        End If
                    End If
                Next

                ' Leaving here skips any later subunits that might also match, so at most one
                ' subunit's sash parts are created per call.
                Exit For
            End If
        Next

        ' The sort runs after all parts are added and also runs when no subunit matched, in which
        ' case only the existing parts are reordered.
        oAssembly.Parts.Sort()

    End Sub

#End Region

#End Region
End Class
