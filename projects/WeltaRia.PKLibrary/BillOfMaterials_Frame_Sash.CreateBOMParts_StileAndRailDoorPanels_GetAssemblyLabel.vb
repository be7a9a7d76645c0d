' Builds labels and bill-of-materials parts for stile-and-rail door panels. The label function
' walks up from a subunit to its top-level panel and its unit, numbers that panel by its position
' among the unit's panels, then appends a code for the kind and position of the part. A small
' helper turns a width answer into a "Nominal Stile/Rail Width" instruction by keeping only the
' text inside its parentheses. The sliding-door routine reads species and finish values from the
' panel assembly's instructions and creates top rail, bottom rail, left stile and, in some cases,
' right stile parts, each with cut length, width, profile and the same set of species and finish
' instructions. It adds extrusion parts when the sash material is "Extruded", then copies the
' panel sticking width onto every part then in the assembly's part list.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports TormeVex
Imports System.Math
Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns a short code such as "P2,LS" (left stile of the second panel), "P1,IR2"
    ''' (intermediate rail named "Intermediate Rail 2"), "P1,FP3" (third flat wood panel) or "P1,G2"
    ''' (second glass lite); a top-level panel gets only "P" plus its number.
    ''' </summary>
    Private Function CreateBOMParts_StileAndRailDoorPanels_GetAssemblyLabel(ByVal oSubunit As AWindow) As String
        Dim strLabel As String = ""

        ' A missing subunit or the unit itself has no panel number to report, so the label is
        ' empty.
        If oSubunit Is Nothing OrElse oSubunit.SubUnitType = SubUnitTypes.Unit_type Then Return ""

        Dim oTopSubunit As AWindow = GetParentWindow(oSubunit, SubUnitTypes.AWindow_type)
        Dim oUnit As AWindow = GetParentWindow(oSubunit, SubUnitTypes.Unit_type)

        ' The panel number is the 1-based position of oTopSubunit among the unit's AWindow-type
        ' children, matched by reference; if it is never matched, the count ends at the total
        ' number of those children.
        Dim nPanelNumber As Integer = 0
        For Each oPanel As AWindow In oUnit.SubUnits.GetByType(SubUnitTypes.AWindow_type)
            nPanelNumber += 1
            If oPanel Is oTopSubunit Then Exit For ' get panel number
        Next

        strLabel = "P" & nPanelNumber
        ' The comma separates the panel number from the part code and is left out only for a
        ' top-level panel, whose label stops after the number.
        If oSubunit.SubUnitType <> SubUnitTypes.AWindow_type Then
            strLabel &= ","
        End If 'add comma

        Select Case oSubunit.SubUnitType
            Case SubUnitTypes.Rail_type
                ' Names are tested case-sensitively; a rail whose name holds neither "Head" nor
                ' "Sill" gets just "R", and one holding both gets "TBR".
                If (oSubunit.SubUnitName.Contains("Head")) Then strLabel &= "T"
                If (oSubunit.SubUnitName.Contains("Sill")) Then strLabel &= "B"
                strLabel &= "R"
            Case SubUnitTypes.Stile_type
                ' Same pattern as rails: "LS", "RS", or plain "S" when the name holds neither
                ' "Left" nor "Right".
                If (oSubunit.SubUnitName.Contains("Left")) Then strLabel &= "L"
                If (oSubunit.SubUnitName.Contains("Right")) Then strLabel &= "R"
                strLabel &= "S"
            Case SubUnitTypes.IntermediateRail_type
                strLabel &= "IR"
                ' The suffix is whatever is left of the name after removing "Intermediate Rail"
                ' and trimming, so "Intermediate Rail 2" gives "IR2" and the bare name gives just
                ' "IR".
                strLabel &= Trim(Replace(oSubunit.SubUnitName, "Intermediate Rail", ""))
            Case SubUnitTypes.IntermediateStile_type
                strLabel &= "IS"
                strLabel &= Trim(Replace(oSubunit.SubUnitName, "Intermediate Stile", ""))
            Case SubUnitTypes.Panel_type

                ' Counts only Panel_type entries returned for the top panel and stops at the
                ' matching one, giving a 1-based ordinal; if no match is found the count is the
                ' total.
                Dim nPanelCount As Integer = 0

                For Each oPanel As AWindow In CommonConstants.FindSubUnits(oTopSubunit, "Panel")
                    If oPanel.SubUnitType = SubUnitTypes.Panel_type Then

                        nPanelCount += 1
                        If oPanel Is oSubunit Then
                            Exit For
                        End If
                    End If
                Next

                ' The panel profile is read from the unit-level question, so all panels in a unit
                ' share the same prefix: "FP" for Flat, "RP" for Raised, otherwise "WP".
                Dim strPanelType As String = GetQuestionCurrentBackEndValue(oUnit, "Unit", "Panel Profile", True, "")

                If strPanelType.Contains("Flat") Then
                    strLabel &= "FP"
                ElseIf strPanelType.Contains("Raised") Then
                    strLabel &= "RP"
                Else
                    strLabel &= "WP"
                End If

                ' Only a panel named exactly "Wood Panel" uses the computed ordinal; a name like
                ' "Wood Panel 2" uses its own trimmed suffix "2" and the count is not used.
                If oSubunit.SubUnitName = "Wood Panel" Then
                    strLabel &= nPanelCount
                Else
                    strLabel &= Trim(Replace(oSubunit.SubUnitName, "Wood Panel", ""))
                End If

            Case SubUnitTypes.GlassLite_type
                ' Glass lites are always numbered by ordinal among GlassLite_type entries of the
                ' top panel, found the same way as wood panels.
                Dim nGlassLiteCount As Integer = 0

                For Each oGlassLite As AWindow In CommonConstants.FindSubUnits(oTopSubunit, "Glass")
                    If oGlassLite.SubUnitType = SubUnitTypes.GlassLite_type Then

                        nGlassLiteCount += 1
                        If oGlassLite Is oSubunit Then
                            Exit For
                        End If
                    End If
                Next

                strLabel &= "G" & nGlassLiteCount
        End Select

        Return strLabel
    End Function


    ''' <summary>
    ''' Examples: an answer containing "Custom" anywhere becomes "Custom"; "Wide (5 1/2)" becomes "5
    ''' 1/2"; text without a matching "(" before a ")" is passed through unchanged.
    ''' </summary>
    Private Sub AddNominalStileRailWidthPartInstruction(ByVal oStileRailPart As MultilevelBomPart, ByVal strStileRailWidthFromQA As String)
        Dim strWidth As String = strStileRailWidthFromQA
        If strWidth.Contains("Custom") Then
            strWidth = "Custom"
        ElseIf strWidth.Contains("(") And strWidth.Contains(")") Then
            If strWidth.IndexOf("(") < strWidth.LastIndexOf(")") Then
                ' Takes the text between the first "(" and the last ")"; for "Wide (5 1/2)" the
                ' indices are 5 and 11, so Substring(6, 5) returns "5 1/2".
                strWidth = strWidth.Substring(strWidth.IndexOf("(") + 1, strWidth.LastIndexOf(")") - strWidth.IndexOf("(") - 1)
            End If
        End If
        AddNewPartInstruction(oStileRailPart, "Nominal Stile/Rail Width", strWidth)
    End Sub

    ''' <summary>
    ''' Adds rail and stile parts for one sliding-door slab to oPanelAssembly; the extrusion calls
    ''' and the final sticking-width loop run after each wood part is added to the assembly's part
    ''' list.
    ''' </summary>
    Private Sub CreateBOMParts_MultiSlidingDoorPanels_OLD(ByVal oWindow As AWindow, ByVal oSlab As AWindow, ByVal oPanelAssembly As MultilevelBom)
        Dim bIsCornerSection As Boolean = CC_IsCornerSection(oWindow)
        Dim nPanelNumber As Integer

        Dim strExtrusionMaterial As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
        'Species is given by user in the UI - Sash Option Page
        Dim strSpecies As String = "Pine"

        ' The defaults "Pine" and "-" hold only when the panel assembly has no instruction of the
        ' same name; the same five instruction objects are then added to each part created below.
        Dim oPanelSpecies As New MultilevelBomInstruction("Panel Species", "Pine")
        Dim oInteriorSpecies As New MultilevelBomInstruction("Interior Species", "Pine")
        Dim oExteriorSpecies As New MultilevelBomInstruction("Exterior Species", "Pine")

        Dim oExteriorColor As New MultilevelBomInstruction("Exterior Color", "-")
        Dim oInteriorFinish As New MultilevelBomInstruction("Interior Finish", "-")

        Dim strFinishType As String = GetInstructionValues(oPanelAssembly.Instructions("Finish Type"))

        If oPanelAssembly.Instructions("Panel Species") IsNot Nothing Then
            oPanelSpecies.Value = oPanelAssembly.Instructions("Panel Species").Value
        End If
        If oPanelAssembly.Instructions("Interior Species") IsNot Nothing Then
            oInteriorSpecies.Value = oPanelAssembly.Instructions("Interior Species").Value
        End If
        If oPanelAssembly.Instructions("Exterior Species") IsNot Nothing Then
            oExteriorSpecies.Value = oPanelAssembly.Instructions("Exterior Species").Value
        End If
        If oPanelAssembly.Instructions("Exterior Color") IsNot Nothing Then
            oExteriorColor.Value = oPanelAssembly.Instructions("Exterior Color").Value
        End If
        If oPanelAssembly.Instructions("Interior Finish") IsNot Nothing Then
            oInteriorFinish.Value = oPanelAssembly.Instructions("Interior Finish").Value
        End If

        Dim strPocketOption As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pocket", True, "")

        Dim oInstrList As MultilevelBomInstructionList
        oInstrList = New MultilevelBomInstructionList

        Dim strHinging As String = GetInstructionValues(oPanelAssembly.Instructions("Panel Hinging"))
        Dim strPanelThick As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True, "")
        Dim strAstralgalLoc As String = GetInstructionValues(oPanelAssembly.Instructions("Astragal Location"))
        Dim strLockStileLoc As String = GetInstructionValues(oPanelAssembly.Instructions("Lock Stile Location"))

        Dim strPSC As String = CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)

        Dim nSinglePanelCount As Single = 0
        If oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                nSinglePanelCount = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If
        ' Panel number comes from a "Panel Designation" such as "P2", which gives 2; a value of
        ' length 1, one without "P", or one not numeric after every "P" is removed leaves it 0.
        nPanelNumber = 0
        If oPanelAssembly.Instructions("Panel Designation") IsNot Nothing Then
            If oPanelAssembly.Instructions("Panel Designation").Value.Length > 1 Then
                If oPanelAssembly.Instructions("Panel Designation").Value.Contains("P") Then
                    If IsNumeric(Replace(oPanelAssembly.Instructions("Panel Designation").Value, "P", "")) Then
                        nPanelNumber = CInt(Replace(oPanelAssembly.Instructions("Panel Designation").Value, "P", ""))
                    End If
                End If
            End If
        End If
        Dim strCornerUnitType As String = CustomString("ReturnLSUnitHinging", oWindow.ParentCommon, oWindow)
        Dim nNumberOfLeftHandPanels As Single
        nNumberOfLeftHandPanels = CustomValue("ReturnMultiSlideDoor_NumberOfLeftPanels", oSlab.ParentWindow.ParentCommon, oSlab.ParentWindow)
        Dim nNumberOfRightHandPanels As Single
        nNumberOfRightHandPanels = CustomValue("ReturnMultiSlideDoor_NumberOfRightPanels", oSlab.ParentWindow.ParentCommon, oSlab.ParentWindow)

        'Top and Bottom Rails
        Dim strProfileCode As String = ""
        Dim oTopRail As New MultilevelBomPart("Top Rail", 1)
        oTopRail.Description = "Top Rail"

        AddNewPartInstruction(oTopRail, "Part Description", oTopRail.Description)
        AddNewPartInstruction(oTopRail, "Part Class", "Wood Part")
        ' Cut length defaults to the slab width; when the slab's first child is glass, it becomes
        ' that child's width plus 0.4375 for extruded sash not 2 1/4" thick, otherwise plus 0.25,
        ' so a 30-wide lite gives 30.4375 or 30.25. The slab must have at least one child for
        ' Item(0).
        Dim nTopRailCutLen As Single = oSlab.Width
        If oSlab.SubUnits.Item(0).SubUnitName.Contains("Glass") Then
            If strExtrusionMaterial = "Extruded" And strPanelThick <> "2 1/4""" Then
                nTopRailCutLen = oSlab.SubUnits.Item(0).Width + 0.4375
            Else
                nTopRailCutLen = oSlab.SubUnits.Item(0).Width + 0.25
            End If
        End If

        AddNewPartInstruction(oTopRail, "Cut Length", CStr(nTopRailCutLen))
        ' Overall and part width are set only when the assembly carries the head rail width
        ' instruction; otherwise the part has no width instructions.
        If oPanelAssembly.Instructions("Head Rail Overall Width") IsNot Nothing Then
            AddNewPartInstruction(oTopRail, "Overall Rail Width", oPanelAssembly.Instructions("Head Rail Overall Width").Value)
            AddNewPartInstruction(oTopRail, "Part Width", oPanelAssembly.Instructions("Head Rail Overall Width").Value)
        End If
        ' A non-empty profile code also becomes the part ID; an empty one leaves the ID as the
        ' constructor set it.
        strProfileCode = GetPartProfile_WoodStilesAndRails_FoldingDoors(oWindow, oPanelAssembly, oTopRail)
        AddNewPartInstruction(oTopRail, "Profile", strProfileCode)
        If strProfileCode <> "" Then
            oTopRail.ID = strProfileCode
        End If
        'add common instructions
        oTopRail.Instructions.Add(oPanelSpecies)
        oTopRail.Instructions.Add(oInteriorSpecies)
        oTopRail.Instructions.Add(oExteriorSpecies)
        oTopRail.Instructions.Add(oExteriorColor)
        oTopRail.Instructions.Add(oInteriorFinish)

        AddNewPartInstruction(oTopRail, "Part Type", "Top Rail")

        oPanelAssembly.Parts.Add(oTopRail)

        ' Extrusion parts are requested by position name ("Head Rail", "Sill Rail", "Left Stile",
        ' "Right Stile") with no specific part passed.
        If strExtrusionMaterial = "Extruded" Then
            CreateBOMParts_DoorPanels_Extrusions(oWindow, oSlab, oPanelAssembly, Nothing, "Head Rail")
        End If
        Dim oBottomRail As New MultilevelBomPart("Bottom Rail", 1)
        oBottomRail.Description = "Bottom Rail"

        AddNewPartInstruction(oBottomRail, "Part Description", oBottomRail.Description)
        AddNewPartInstruction(oBottomRail, "Part Class", "Wood Part")
        ' The bottom rail uses the same cut-length rule and allowances as the top rail, but takes
        ' its width from the sill rail instruction.
        Dim nBottomRailCutLen As Single = oSlab.Width
        If oSlab.SubUnits.Item(0).SubUnitName.Contains("Glass") Then
            If strExtrusionMaterial = "Extruded" And strPanelThick <> "2 1/4""" Then
                nBottomRailCutLen = oSlab.SubUnits.Item(0).Width + 0.4375
            Else
                nBottomRailCutLen = oSlab.SubUnits.Item(0).Width + 0.25
            End If
        End If
        AddNewPartInstruction(oBottomRail, "Cut Length", CStr(nBottomRailCutLen))
        If oPanelAssembly.Instructions("Sill Rail Overall Width") IsNot Nothing Then
            AddNewPartInstruction(oBottomRail, "Overall Rail Width", oPanelAssembly.Instructions("Sill Rail Overall Width").Value)
            AddNewPartInstruction(oBottomRail, "Part Width", oPanelAssembly.Instructions("Sill Rail Overall Width").Value)

        End If
        strProfileCode = GetPartProfile_WoodStilesAndRails_FoldingDoors(oWindow, oPanelAssembly, oBottomRail)
        AddNewPartInstruction(oBottomRail, "Profile", strProfileCode)

        If strProfileCode <> "" Then oBottomRail.ID = strProfileCode

        'add common instructions
        oBottomRail.Instructions.Add(oPanelSpecies)
        oBottomRail.Instructions.Add(oInteriorSpecies)
        oBottomRail.Instructions.Add(oExteriorSpecies)
        oBottomRail.Instructions.Add(oExteriorColor)
        oBottomRail.Instructions.Add(oInteriorFinish)

        AddNewPartInstruction(oBottomRail, "Part Type", "Bottom Rail")

        oPanelAssembly.Parts.Add(oBottomRail)
        If strExtrusionMaterial = "Extruded" Then
            CreateBOMParts_DoorPanels_Extrusions(oWindow, oSlab, oPanelAssembly, Nothing, "Sill Rail")
        End If

        'Left Stile
        Dim oLeftStile As New MultilevelBomPart("Left Stile", 1)
        oLeftStile.Description = "Left Stile"
        AddNewPartInstruction(oLeftStile, "Part Description", oLeftStile.Description)
        AddNewPartInstruction(oLeftStile, "Part Class", "Wood Part")
        ' Stiles are cut to the full slab height, with no adjustment for glass.
        AddNewPartInstruction(oLeftStile, "Cut Length", CStr(oSlab.Height))
        If oPanelAssembly.Instructions("Left Stile Overall Width") IsNot Nothing Then
            AddNewPartInstruction(oLeftStile, "Overall Stile Width", oPanelAssembly.Instructions("Left Stile Overall Width").Value)
            AddNewPartInstruction(oLeftStile, "Part Width", oPanelAssembly.Instructions("Left Stile Overall Width").Value)

        End If
        strProfileCode = GetPartProfile_WoodStilesAndRails_FoldingDoors(oWindow, oPanelAssembly, oLeftStile)
        AddNewPartInstruction(oLeftStile, "Profile", strProfileCode)

        If strProfileCode <> "" Then oLeftStile.ID = strProfileCode

        'add common instructions
        oLeftStile.Instructions.Add(oPanelSpecies)
        oLeftStile.Instructions.Add(oInteriorSpecies)
        oLeftStile.Instructions.Add(oExteriorSpecies)
        oLeftStile.Instructions.Add(oExteriorColor)
        oLeftStile.Instructions.Add(oInteriorFinish)

        AddNewPartInstruction(oLeftStile, "Part Type", "Left Stile")

        oPanelAssembly.Parts.Add(oLeftStile)
        If strExtrusionMaterial = "Extruded" Then
            CreateBOMParts_DoorPanels_Extrusions(oWindow, oSlab, oPanelAssembly, Nothing, "Left Stile")
        End If

        'Right Stile
        If Not bIsCornerSection Or (bIsCornerSection And nPanelNumber = 1) Then
            Dim oRightStile As New MultilevelBomPart("Right Stile", 1)
            oRightStile.Description = "Right Stile"
            AddNewPartInstruction(oRightStile, "Part Description", oRightStile.Description)
            AddNewPartInstruction(oRightStile, "Part Class", "Wood Part")
            AddNewPartInstruction(oRightStile, "Cut Length", CStr(oSlab.Height))
            If oPanelAssembly.Instructions("Right Stile Overall Width") IsNot Nothing Then
                AddNewPartInstruction(oRightStile, "Overall Stile Width", oPanelAssembly.Instructions("Right Stile Overall Width").Value)
                AddNewPartInstruction(oRightStile, "Part Width", oPanelAssembly.Instructions("Right Stile Overall Width").Value)

            End If
            strProfileCode = GetPartProfile_WoodStilesAndRails_FoldingDoors(oWindow, oPanelAssembly, oRightStile)
            AddNewPartInstruction(oRightStile, "Profile", strProfileCode)

            If strProfileCode <> "" Then oRightStile.ID = strProfileCode

            'add common instructions
            oRightStile.Instructions.Add(oPanelSpecies)
            oRightStile.Instructions.Add(oInteriorSpecies)
            oRightStile.Instructions.Add(oExteriorSpecies)
            oRightStile.Instructions.Add(oExteriorColor)
            oRightStile.Instructions.Add(oInteriorFinish)

            AddNewPartInstruction(oRightStile, "Part Type", "Right Stile")

            oPanelAssembly.Parts.Add(oRightStile)
            If strExtrusionMaterial = "Extruded" Then
                CreateBOMParts_DoorPanels_Extrusions(oWindow, oSlab, oPanelAssembly, Nothing, "Right Stile")
            End If
        End If
        Dim oBomPart As MultilevelBomPart
        ' Applies to each part the assembly holds at this point, including any it held before this
        ' routine ran, and does nothing when the assembly has no "Panel Sticking Width"
        ' instruction.
        For Each oBomPart In oPanelAssembly.Parts
            If oPanelAssembly.Instructions("Panel Sticking Width") IsNot Nothing Then
                AddNewPartInstruction(oBomPart, "Panel Sticking Width", oPanelAssembly.Instructions("Panel Sticking Width").Value)
            End If
        Next

    End Sub

End Class
