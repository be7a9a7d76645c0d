' Generates the raised-moulding wood parts for each wood panel inside a fixed exterior-door slab
' and adds them to the given panel assembly's bill of materials; for some material codes it also
' adds an impact bracket part. The single routine reads unit answers (panel style, component part
' type, raised moulding, operation) and leaves early for a custom panel style, an "Other
' Component" or no moulding. It then finds the panel sub-unit whose label matches the assembly's
' "Panel Label" and walks every wood panel in it. For each panel it emits one moulding part per
' side (sill, left, head, right), or two per side when both faces are profiled. Species come from
' the assembly's instructions and finish colors from the panel's species/finish lookup. One
' instruction list is shared by every part created in the call.
Imports ZALDETIA.Engineering.VBFunctions
Imports TormeVex
Imports ZALDETIA.MathFunctions
Imports ZALDETIA.VBFunctions
Imports VB = Microsoft.VisualBasic
Imports ZALDETIA.Engineering

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "Create BOM Parts - Exterior Door - Raised Panel - Raised Moulding"
    ''' <summary>
    ''' Creates no parts unless the unit has a non-custom panel style, is not an "Other Component",
    ''' has a raised moulding other than "None" or empty, and has an operation containing "Fixed".
    ''' </summary>
    Private Sub CreateBOMParts_ExteriorDoorRaisedPanelRaisedMoulding(ByVal oWindow As AWindow, ByVal oPanelAssembly As MultilevelBom)
        Dim blnCornerSection As Boolean
        Dim blnExteriorDoor As Boolean
        Dim blnMultiSlide As Boolean
        Dim blnSwingingDoorTransom As Boolean
        Dim strOperation As String
        Dim strSideliteOperation As String
        Dim strSashConstruction As String
        Dim strEndPoint As String
        Dim strRaisedMoulding As String
        Dim strProductSeq As String
        Dim strPartCutLength As String
        Dim strPartDescription As String
        Dim strInteriorSpecies As String
        Dim strExteriorSpecies As String
        Dim strInteriorColor As String
        Dim strExteriorColor As String
        Dim oInstructions As MultilevelBomInstructionList
        Dim oDoorPanelSubUnit As Window
        Dim oDoorPanelSubSubUnits As WindowList
        Dim oPanelSubUnit As Window
        Dim strPanelAssemblyLabel As String
        Dim dblPartLength As Single
        Dim strSubUnitOrientation As String
        Dim strPartMaterial As String
        Dim strRaisedMoulding1 As String
        Dim strRaisedMoulding2 As String
        Dim strColor As String
        Dim strPartLocation As String
        Dim strPartDescription1 As String
        Dim strPartDescription2 As String
        Dim strImpactBracketDescription As String
        Dim oPart1 As MultilevelBomPart
        Dim oPart2 As MultilevelBomPart
        ' Passed as the trailing argument to every answer lookup here; its value is never read
        ' afterwards in this routine.
        Dim sString As String = ""

        strProductSeq = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, sString)

        ' The match is case-sensitive and anchored at the start, so any style whose back-end value
        ' begins with "Custom Panel Style" ends the routine before any part is made.
        If strProductSeq.StartsWith("Custom Panel Style") = True Then
            Exit Sub
        End If

        '''''''''''''''''''''''''''''''''
        'Panel is not a raised moulding
        '''''''''''''''''''''''''''''''''
        If GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True, sString) = "Other Component" Then
            Exit Sub
        End If

        ''''''''''''''''''''''''''''''''''''''
        'Check panel style for raised moulding
        ''''''''''''''''''''''''''''''''''''''
        strRaisedMoulding = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Raised Moulding", True, sString)

        ' Both "None" and an unanswered question mean there is no moulding to build. Past this
        ' point strRaisedMoulding is expected to be one of the three Ogee profile values handled
        ' further down.
        If strRaisedMoulding = "None" Or strRaisedMoulding = "" Then
            Exit Sub
        End If

        blnCornerSection = CC_IsCornerSection(oWindow)
        blnMultiSlide = CC_IsMultiSlide(oWindow)
        blnExteriorDoor = CC_IsExteriorDoor(oWindow)
        blnSwingingDoorTransom = CC_IsSwingingDoorTransom(oWindow)

        strOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, sString)
        strSideliteOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation", True, sString)
        ' This end point is only handed to the impact bracket lookup; the moulding parts are
        ' created with an empty end point.
        strEndPoint = CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)
        strSashConstruction = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Construction", True, sString)
        strPartMaterial = ""

        ' Defaults used when the assembly carries no species instruction; for example, an assembly
        ' with only "Exterior Species" = "Oak" yields interior Pine and exterior Oak.
        strInteriorSpecies = "Pine"
        strExteriorSpecies = "Pine"

        'panel includes exterior species and interior species
        If Not oPanelAssembly.Instructions("Interior Species") Is Nothing Then
            strInteriorSpecies = oPanelAssembly.Instructions("Interior Species").Value

        End If

        'panel includes exterior species and interior species
        If Not oPanelAssembly.Instructions("Exterior Species") Is Nothing Then
            strExteriorSpecies = oPanelAssembly.Instructions("Exterior Species").Value

        End If

        ' The species names go into part descriptions, while these finish colors become each
        ' part's "Color" instruction, chosen by the part's location.
        strInteriorColor = GetSpeciesFinishColorDescription(oWindow, "Panel", "Interior", True).ColorFinish
        strExteriorColor = GetSpeciesFinishColorDescription(oWindow, "Panel", "Exterior", True).ColorFinish

        ' Created once and never cleared, so each part created later in this call is given every
        ' instruction added before it, not just its own.
        oInstructions = New MultilevelBomInstructionList

        For Each oDoorPanelSubUnit In oWindow.SubUnits.GetByType(SubUnitTypes.Panel)
            ' Without a "Panel Label" on the assembly no sub-unit can be matched, and nothing is
            ' produced.
            If Not oPanelAssembly.Instructions("Panel Label") Is Nothing Then
                ' Only the panel sub-unit whose computed label equals the assembly's label gets
                ' parts; if several match, each gets its own set.
                If oPanelAssembly.Instructions("Panel Label").Value = GetPanelLabelValueForSlabSubUnits(oWindow, oDoorPanelSubUnit, oPanelAssembly) Then

                    oDoorPanelSubSubUnits = GetAllSubUnitsInSlabByType(oDoorPanelSubUnit, SubUnitTypes.Stile)

                    ' Substring test, so any operation text containing "Fixed" qualifies; every
                    ' other operation produces no parts.
                    If strOperation.Contains("Fixed") Then
                        For Each oPanelSubUnit In FindSubUnits(oDoorPanelSubUnit, "Wood Panel")
                            ' Every part created for this wood panel carries this label, so they
                            ' group under the same assembly in the bill.
                            strPanelAssemblyLabel = CreateBOMParts_StileAndRailDoorPanels_GetAssemblyLabel(oPanelSubUnit)

                            'loop through for Sill, Left Side, Head, and Right Side subsubunits
                            For i As Short = 1 To 4
                                'sub unit orientation
                                dblPartLength = 0
                                ' Both are reset each pass, so a side never inherits the previous
                                ' side's length or orientation.
                                strSubUnitOrientation = ""

                                ' Horizontal sides (sill, head) take the panel width and vertical
                                ' sides take its height; a 24 x 60 panel gives lengths 24, 60, 24,
                                ' 60.
                                Select Case i
                                    Case 1
                                        strSubUnitOrientation = "Sill"
                                        dblPartLength = oPanelSubUnit.Width
                                    Case 2
                                        strSubUnitOrientation = "LeftSide"
                                        dblPartLength = oPanelSubUnit.Height
                                    Case 3
                                        strSubUnitOrientation = "Head"
                                        dblPartLength = oPanelSubUnit.Width
                                    Case 4
                                        strSubUnitOrientation = "RightSide"
                                        dblPartLength = oPanelSubUnit.Height
                                End Select

                                strPartLocation = ""
                                strColor = ""
                                strRaisedMoulding1 = ""
                                strRaisedMoulding2 = ""
                                ' Fixed material codes for the two moulding profiles: the first is
                                ' used for the exterior face and the second for the interior face.
                                strRaisedMoulding1 = "6886"
                                strRaisedMoulding2 = "6885"

                                ' An unrecognized moulding value matches no case, leaving location
                                ' and color empty and the material at its previous value
                                ' (initially empty); such parts fall into the exterior branches
                                ' below.
                                Select Case strRaisedMoulding
                                    Case "Ogee profile (Exterior)"
                                        strPartLocation = "Exterior"
                                        strPartMaterial = strRaisedMoulding1

                                    Case "Ogee profile (Interior)"
                                        strPartLocation = "Interior"
                                        strPartMaterial = strRaisedMoulding2

                                    Case "Ogee profile (Exterior and Interior)"
                                        ' Packs both material codes into one slash-separated
                                        ' string, e.g. "6885/6886", which the block below splits
                                        ' to make one part per face.
                                        strColor = strRaisedMoulding2 & "/" & strRaisedMoulding1

                                End Select

                                ' Only the dual-profile case takes this branch; the single-face
                                ' cases go to the Else, where strColor is still empty, so their
                                ' description carries no species.
                                If strRaisedMoulding = "Ogee profile (Exterior and Interior)" Then
                                    Dim result As String() = Split(strColor, "/")

                                    ' With both codes present the split yields two tags, so this
                                    ' guard always passes for the dual-profile case.
                                    If result.Length > 1 Then
                                        Dim tags As Generic.List(Of String) = New Generic.List(Of String)

                                        For Each sMaterial As String In VB.Split(strColor, "/")
                                            tags.Add(sMaterial)
                                        Next

                                        For Each tag As String In tags

                                            ' Tags are visited in split order, so the interior
                                            ' part (second code) is created before the exterior
                                            ' part (first code) for each side.
                                            If tag = strRaisedMoulding2 Then
                                                strPartLocation = "Interior"
                                                strPartMaterial = strRaisedMoulding2
                                                ' strColor is reused here to hold the species name
                                                ' used in the description, not a finish color.
                                                strColor = strInteriorSpecies
                                            Else
                                                strPartLocation = "Exterior"
                                                strPartMaterial = strRaisedMoulding1
                                                strColor = strExteriorSpecies
                                            End If

                                            'part description
                                            strPartDescription1 = BOM_CreatePartDescription("Raised Moulding " & strPartLocation, strColor, "", strSubUnitOrientation, True)

                                            'Add PK Part
                                            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))

                                            'Add species as a part condition if the part is wood and species other than the panel
                                            If strPartLocation = "Interior" Then
                                                oInstructions.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpecies))
                                            Else
                                                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpecies))
                                            End If

                                            oInstructions.Add(New MultilevelBomInstruction("Location", strPartLocation))
                                            oInstructions.Add(New MultilevelBomInstruction("Color", If(strPartLocation = "Interior", strInteriorColor, strExteriorColor)))
                                            oInstructions.Add(New MultilevelBomInstruction("Assembly Label", strPanelAssemblyLabel))
                                            oInstructions.Add(New MultilevelBomInstruction("Part Orientation", strSubUnitOrientation))
                                            oInstructions.Add(New MultilevelBomInstruction("Cut Angle 1", "45"))
                                            oInstructions.Add(New MultilevelBomInstruction("Cut Angle 2", "45"))
                                            ' Each moulding piece is cut at 45 degrees on both
                                            ' ends; a 24 in. sill gives a cut length of 24 +
                                            ' 0.265625 = 24.265625.
                                            oInstructions.Add(New MultilevelBomInstruction("Cut Length", dblPartLength + 0.265625))

                                            oInstructions.Add(New MultilevelBomInstruction("Assembly Label", strPanelAssemblyLabel))

                                            ' The material code is passed as both lookup
                                            ' arguments, with quantity 1 and the empty end point.
                                            CreatePartByLookup(oPanelAssembly, "Wood Part", strPartMaterial, strPartMaterial, strPartDescription1, 1, "", "Raised Moulding", "", oInstructions, Nothing)
                                            ' Captures the last entry of the assembly's part list
                                            ' after the lookup; it is overwritten on each face and
                                            ' side.
                                            oPart1 = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)

                                        Next

                                    End If

                                Else

                                    'part description
                                    strPartDescription2 = BOM_CreatePartDescription("Raised Moulding " & strPartLocation, strColor, "", strSubUnitOrientation, True)

                                    'Add PK Part
                                    oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))

                                    'Add species as a part condition if the part is wood and species other than the panel
                                    If strPartLocation = "Interior" Then
                                        oInstructions.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpecies))
                                    Else
                                        oInstructions.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpecies))
                                    End If

                                    oInstructions.Add(New MultilevelBomInstruction("Location", strPartLocation))
                                    oInstructions.Add(New MultilevelBomInstruction("Color", If(strPartLocation = "Interior", strInteriorColor, strExteriorColor)))
                                    oInstructions.Add(New MultilevelBomInstruction("Assembly Label", strPanelAssemblyLabel))
                                    oInstructions.Add(New MultilevelBomInstruction("Part Orientation", strSubUnitOrientation))
                                    oInstructions.Add(New MultilevelBomInstruction("Cut Angle 1", "45"))
                                    oInstructions.Add(New MultilevelBomInstruction("Cut Angle 2", "45"))
                                    oInstructions.Add(New MultilevelBomInstruction("Cut Length", dblPartLength + 0.265625))

                                    oInstructions.Add(New MultilevelBomInstruction("Assembly Label", strPanelAssemblyLabel))

                                    ' One part per side here, so a fixed panel with a single-face
                                    ' profile produces four moulding parts.
                                    CreatePartByLookup(oPanelAssembly, "Wood Part", strPartMaterial, strPartMaterial, strPartDescription2, 1, "", "Raised Moulding", "", oInstructions, Nothing)
                                    oPart2 = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)

                                End If

                                strPartDescription = ""
                                strPartCutLength = ""
                                ' strPartCutLength is a string; the additions and subtractions
                                ' below rely on implicit conversion between the string and Double.
                                strPartCutLength = dblPartLength

                                ' Maps the current material code to an impact bracket part number
                                ' and adjusts the length: sides are shortened by 0.5625, 0.875 or
                                ' 1 depending on the code, and sill and head always gain 0.125.
                                Select Case strPartMaterial
                                    Case "1055"
                                        strPartDescription = "B5805"

                                        If strSubUnitOrientation.Contains("Side") Then
                                            ' For example, with code "1055" a 60 in. side gives 60
                                            ' - 0.5625 = 59.4375, while a 24 in. sill gives 24 +
                                            ' 0.125 = 24.125.
                                            strPartCutLength = strPartCutLength - 0.5625
                                        Else
                                            strPartCutLength = strPartCutLength + 0.125
                                        End If

                                    Case "1060"
                                        strPartDescription = "B5804"

                                        If strSubUnitOrientation.Contains("Side") Then
                                            strPartCutLength = strPartCutLength - 0.875
                                        Else
                                            strPartCutLength = strPartCutLength + 0.125
                                        End If

                                    Case "1061"
                                        strPartDescription = "B5806"

                                        If strSubUnitOrientation.Contains("Side") Then
                                            strPartCutLength = strPartCutLength - 0.875
                                        Else
                                            strPartCutLength = strPartCutLength + 0.125
                                        End If

                                    Case "1900"
                                        strPartDescription = "B5802"

                                        If strSubUnitOrientation.Contains("Side") Then
                                            strPartCutLength = strPartCutLength - 0.5625
                                        Else
                                            strPartCutLength = strPartCutLength + 0.125
                                        End If

                                    Case "1138", "1128", "1139"
                                        strPartDescription = "B5828"

                                        If strSubUnitOrientation.Contains("Side") Then
                                            strPartCutLength = strPartCutLength - 1
                                        Else
                                            strPartCutLength = strPartCutLength + 0.125
                                        End If

                                    ' These codes are matched but set no part number, so no
                                    ' bracket is made for them.
                                    Case "1074", "1075"

                                    Case "1089"

                                End Select

                                ' A bracket is created only when a part number was chosen and the
                                ' adjusted length is still positive; unmatched codes leave the
                                ' description empty and skip it.
                                If strPartDescription <> "" And strPartCutLength > 0 Then
                                    strImpactBracketDescription = BOM_CreatePartDescription("Impact Bracket", "", "", strSubUnitOrientation, True)
                                    ' Appended to the shared list after the moulding's own "Cut
                                    ' Length", so the bracket receives both values with the
                                    ' adjusted one last.
                                    oInstructions.Add(New MultilevelBomInstruction("Cut Length", strPartCutLength))
                                    oInstructions.Add(New MultilevelBomInstruction("Assembly Label", strPanelAssemblyLabel))
                                    ' Unlike the moulding parts, the bracket is looked up as a
                                    ' "Vinyl Component" and uses the unit's sash end point.
                                    CreatePartByLookup(oPanelAssembly, "Vinyl Component", strPartDescription, strPartDescription, strImpactBracketDescription, 1, "", "Impact Bracket", strEndPoint, oInstructions, Nothing)

                                End If

                            Next

                        Next

                    End If

                End If
            End If

        Next

    End Sub

#End Region

End Class
