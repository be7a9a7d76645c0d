' Builds the instruction list for an aluminum extrusion part from its extrusion template and
' derives a companion mill-finish part from it. LookupSharepointValue_ExtrusionTemplates reads the
' template rows for a profile and turns each column into a named instruction. It then adjusts the
' cut-to-length, material, profile and destination values by finish type and window type. It
' builds a one-part list holding the mill version of the part and hands it to
' LookupTrackpointValue_PaintedExtrusionID, whose resulting ID and "Part Length" flow back into
' the returned list and into the original part. LookupTrackpointValue_MillExtrusionID reads the
' "Part Number" that the first function writes into that list, checks item master fields for it,
' and settles the part's ID and special-order flag.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.IO.File
Imports System.Windows.Forms

Imports WeltaRia
Imports WeltaRia.CommonVB
Imports TormeVex
Imports ZALDETIA.DataLibrary
Imports ZALDETIA.Common
Imports ZALDETIA.UserObjects
Imports ZALDETIA.WindowObjects
Imports ZALDETIA.DataObjects
Imports ZALDETIA.WindowLibrary

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Extrusions"
    ''' <summary>
    ''' Returns the template instructions for strProfile. Along the way it adds instructions to
    ''' oPart and may add them to oAssembly. It may also rewrite oPart.ID and its "Profile"
    ''' instruction, and strProfile itself can change partway through, so later steps can see a
    ''' different profile than the caller passed.
    ''' </summary>
    Private Function LookupSharepointValue_ExtrusionTemplates(ByVal Common As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.AWindow, ByVal oPart As TormeVex.MultilevelBomPart, ByVal strProfile As String, ByVal oAssembly As TormeVex.MultilevelBom) As TormeVex.MultilevelBomInstructionList
        Dim bHasBreakline As Boolean = False
        Dim dtExtrusionTemplate As DataTable
        Dim oMultilevelBomPartList As TormeVex.MultilevelBomPartList
        Dim dtExtrusionTemplate_MillLength As DataTable
        Dim oMultilevelBomInstructionList As New TormeVex.MultilevelBomInstructionList
        ' A copy is taken because the original table is disposed right after the instruction loop,
        ' while the copy lives until near the end of the function.
        dtExtrusionTemplate = CSSharedFunctions.BOM_GetExtrusionTemplateWithMillPartNumber(LibraryObject, strProfile)
        '04-14-2015
        dtExtrusionTemplate_MillLength = dtExtrusionTemplate.Copy
        ' Captured before the table is disposed; it drives the warning instruction added just
        ' before the return.
        Dim bTemplateMissing As Boolean = (dtExtrusionTemplate.Rows.Count = 0)
        ''''''''''''''''''''
        Dim oMultilevelBomPart_MillExtrusion As TormeVex.MultilevelBomPart
        'Start 6/8/2011 removed T-pointing
        Dim dblMillingLength, dblMillLengthRounded, dblGBAndCoextrusionRadiusLength As Single
        Dim strUseLinkedParts, strMillPartNumber, strInventoryMethod, strProfileDescription, strDestination As String
        Dim bIsRadiusBilletSlidingDoorFrame As Boolean

        If strProfile = "B0024" Then
            bIsRadiusBilletSlidingDoorFrame = True
        End If
        ''''''''''''''''''''''''
        'Added 5/28/2014
        If dtExtrusionTemplate_MillLength IsNot Nothing Then
            'Adding these instructions for reporting purposes
            For Each oRow As DataRow In dtExtrusionTemplate.Rows
                ' Every column of every row becomes an instruction named after the column, with
                ' the cell value as text.
                For Each oColumn As DataColumn In dtExtrusionTemplate.Columns
                    Dim strName As String = oColumn.ColumnName
                    Dim strValue As String = oRow(strName).ToString
                    Dim oMultilevelBomInstruction As New TormeVex.MultilevelBomInstruction(strName, strValue)
                    ' The first value for a name wins. If two template rows both have "Material
                    ' Type", only the first row's value enters the list.
                    If oMultilevelBomInstructionList(oMultilevelBomInstruction.Name) Is Nothing Then oMultilevelBomInstructionList.Add(oMultilevelBomInstruction)
                    If strName = "Use Linked Parts" Then
                        ' "Use Linked Parts" reaches the assembly only when the window is on the
                        ' dev or test server. It is added once per row, not deduplicated like the
                        ' list.
                        If CSSharedFunctions.CC_IsUserOnDevServer(oWindow) Or CSSharedFunctions.CC_IsUserOnTestServer(oWindow) Then
                            AddNewAssembyInstruction(oAssembly, "Use Linked Parts", strValue)
                        End If
                    End If
                Next
            Next

            ' An empty template leaves the list empty, so every later lookup in it returns Nothing
            ' and the defaults below apply.
            If dtExtrusionTemplate.Rows.Count = 0 Then
                AddNewPartInstruction(oPart, "Template Not Found in Extrusion Templates", "True")
            End If
            dtExtrusionTemplate.Dispose()
        End If
        '''''''''''''''
        dblMillingLength = GetInstructionValues_Numeric(oPart.Instructions("Cut Length (Rounded)"))
        ' Falls back to the unrounded "Cut Length" when the rounded value yields zero.
        If dblMillingLength = 0 Then dblMillingLength = GetInstructionValues_Numeric(oPart.Instructions("Cut Length"))
        '4/18/2015
        'Rename 
        If dtExtrusionTemplate_MillLength.Columns("Vendor Available Length") IsNot Nothing Then dtExtrusionTemplate_MillLength.Columns("Vendor Available Length").ColumnName = "Part Length"

        Dim bIsArchSeriesCircleSlidingTransomFrame As Boolean = False
        ' True for an "Ultra Series" window that passes any one of the four door or transom
        ' checks.
        If oWindow.SeriesName = "Ultra Series" AndAlso (CSSharedFunctions.CC_IsFSCSlidingDoor(oWindow) Or CSSharedFunctions.CC_IsFSCExteriorDoor(oWindow) Or CSSharedFunctions.CC_IsFSCSlidingDoorTransom(oWindow) Or CSSharedFunctions.CC_IsFSCSwingingDoorTransom(oWindow)) Then bIsArchSeriesCircleSlidingTransomFrame = True
        'Beg Change 8/16/2011--Remove all non milling processes for all paint types but mica
        If GetInstructionValues(oPart.Instructions("Finish Type")) = "Anodized" _
            Or GetInstructionValues(oPart.Instructions("Finish Type")) = "Mica 70% Fluoropolymer" Or CSSharedFunctions.CC_IsRadiusHead(oWindow) Or bIsArchSeriesCircleSlidingTransomFrame Or CSSharedFunctions.CC_IsPivotDoor(oWindow) Or CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(oWindow) Then
            Dim iCutToLengthIfAnodized As Integer
            ' Gives 0 when the template has no "Cut To Length If Anodized" or it reads "True", and
            ' 1 otherwise.
            If oMultilevelBomInstructionList("Cut To Length If Anodized") Is Nothing OrElse oMultilevelBomInstructionList("Cut To Length If Anodized").Value = "True" Then
                iCutToLengthIfAnodized = 0
            Else
                iCutToLengthIfAnodized = 1
            End If
            ' For a plain anodized part, vendor cutting is cleared only when the template opts
            ' out. Example: Anodized with "Cut To Length If Anodized" = "False" gives 1, so the
            ' vendor is cleared. With "True" or no such column, the vendor is kept unless one of
            ' the other conditions holds.
            If iCutToLengthIfAnodized <> 0 _
                Or GetInstructionValues(oPart.Instructions("Finish Type")) = "Mica 70% Fluoropolymer" Or CSSharedFunctions.CC_IsRadiusHead(oWindow) Or bIsArchSeriesCircleSlidingTransomFrame Or CSSharedFunctions.CC_IsPivotDoor(oWindow) Or CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(oWindow) Then

                ' "Cut To Length" is forced to "False" only when a vendor instruction exists to
                ' clear.
                If Not oMultilevelBomInstructionList("Cut To Length Vendor") Is Nothing Then
                    oMultilevelBomInstructionList("Cut To Length Vendor").Value = ""
                    If Not oMultilevelBomInstructionList("Cut To Length") Is Nothing Then oMultilevelBomInstructionList("Cut To Length").Value = "False"
                End If
            End If
        End If
        'End Change 8/16/2011''''''
        If CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(Common.Windows(0)) Then
        Else
            ' Roll-formed "B0" profiles are swapped to "BU". Example: "B0123" with "70%
            ' Fluoropolymer" sets the "Profile" instruction, and the part ID if it equals the
            ' profile, to "BU123". strProfile also becomes "BU123", so the mill part uses it.
            If Not oMultilevelBomInstructionList("Material Type") Is Nothing AndAlso oMultilevelBomInstructionList("Material Type").Value = "Roll Formed" Then
                'start 12/19/2012
                If strProfile.StartsWith("B0") And GetInstructionValues(oPart.Instructions("Finish Type")) = "70% Fluoropolymer" Then
                    If oPart.ID = strProfile Then
                        oPart.ID = strProfile.Replace("B0", "BU")
                    End If
                    AddNewPartInstruction(oPart, "Profile", strProfile.Replace("B0", "BU"))
                    strProfile = strProfile.Replace("B0", "BU")
                ElseIf strProfile.StartsWith("B0") And GetInstructionValues(oPart.Instructions("Finish Type")) = "Polyester" And GetInstructionValues(oPart.Instructions("Color")).ToUpper = "HARTFORD GREEN" Then
                    AddNewPartInstruction(oPart, "Finish Type", "Baked Enamel")
                    AddNewPartInstruction(oPart, "Profile", strProfile.Replace("B0", "BU"))
                    If oPart.ID = strProfile Then
                        oPart.ID = strProfile.Replace("B0", "BU")
                    End If
                End If
                'end 12/19/2012
            End If
        End If
        ' Runs only when the template has no "Cut To Length" column. The value is "True" when a
        ' vendor is named, except for profile "50598" on "140-Majesta Double Hung".
        If oMultilevelBomInstructionList("Cut To Length") Is Nothing Then
            Dim strCutToLength As String
            strCutToLength = "False"
            Dim strCutToLengthVendorValue As String = GetInstructionValues(oMultilevelBomInstructionList("Cut To Length Vendor"))
            ''start 1/13/2010
            If strCutToLengthVendorValue.Length > 0 And Not (strProfile = "50598" And GetInstructionValues(oPart.Instructions("Product Sequence")) = "140-Majesta Double Hung") Then strCutToLength = "True"
            ''end 1/13/2010

            AddNewPartInstruction(oPart, "Cut To Length", strCutToLength)

            If oMultilevelBomInstructionList("Cut To Length") Is Nothing Then
                ' Added to the list so the returned instructions carry the derived value as well
                ' as the part.
                oMultilevelBomInstructionList.Add(New TormeVex.MultilevelBomInstruction("Cut To Length", strCutToLength))
            Else
                oMultilevelBomInstructionList("Cut To Length").Value = strCutToLength
            End If
        End If
        ' strUseLinkedParts holds the template's "Use Tenon Type" value, which is later copied to
        ' the mill part even when empty.
        strUseLinkedParts = GetInstructionValues(oMultilevelBomInstructionList("Use Tenon Type"))
        If strUseLinkedParts = "True" Then
            AddNewPartInstruction(oPart, "Use Tenon Type", "True")
        End If
        ' strMillPartNumber holds the template's "Material Type"; the part gets it only when it is
        ' non-empty.
        strMillPartNumber = GetInstructionValues(oMultilevelBomInstructionList("Material Type"))
        If strMillPartNumber.Length > 0 Then
            AddNewPartInstruction(oPart, "Material Type", strMillPartNumber)
        End If
        strProfileDescription = GetInstructionValues(oMultilevelBomInstructionList("Profile Description"))
        'End Change 5/28/2014
        'Begin Change 9/13/2011 to add Mill Instuctions
        strInventoryMethod = GetInstructionValues(oMultilevelBomInstructionList("Default Cutting Machine"))
        If strInventoryMethod.Length > 0 Then
            AddNewPartInstruction(oPart, "Default Cutting Machine", strInventoryMethod)
        End If
        'Begin Change 1/18/2012 to add 7" length for the radus for the prehung door
        Dim dblPreHungRadiusLength As Single = 0
        ' Parts carrying this parts-list instruction get 7 added to the mill length.
        If Not oPart.Instructions("1144W - Door Sash Metal Parts List") Is Nothing Then
            dblPreHungRadiusLength = 7
        End If
        'End Change 1/18/2012
        'Beg Change 7/25/2014
        Dim dblSpliceRadiusLength As Single = 0
        ' For a radius aluminum extrusion the 7 extra is dropped. The bending length replaces the
        ' milling length only when the lookup reports it as inferred and it is positive.
        If Not oPart.Instructions("Radius") Is Nothing AndAlso Not oPart.Instructions("Part Class") Is Nothing AndAlso oPart.Instructions("Part Class").Value = "Aluminum Extrusion" Then
            dblPreHungRadiusLength = 0
            Dim bInferred As Boolean = False
            dblSpliceRadiusLength = SpliceRadiusAluminumExtrusions_GetRadiusBendingLength(strProfile, "Mill", bInferred)
            If bInferred And dblSpliceRadiusLength > 0 Then
                dblMillingLength = dblSpliceRadiusLength
                dblGBAndCoextrusionRadiusLength = dblSpliceRadiusLength
            End If
        End If
        'End Change 7/25/2014
        dblMillLengthRounded = dblMillingLength + dblPreHungRadiusLength
        'End Change 9/13/2011 to add Mill Instuctions
        'End Change 6/8/2011------------------------------------------------------------------------------------
        'When an extrusion is special ordered the ID can be overwritten in the Part Tag.
        'When this happens a part object is created using the original ID then a new part object is
        'created using the renamed Part Tag and it contains the most recent instructions for the part object.
        'We want ALL instructions to exist for both parts.
        oMultilevelBomPart_MillExtrusion = New TormeVex.MultilevelBomPart
        ' The mill part is wrapped in a list because the painted-extrusion lookup takes a part
        ' list.
        oMultilevelBomPartList = New TormeVex.MultilevelBomPartList
        oMultilevelBomPartList.Add(oMultilevelBomPart_MillExtrusion)

        oMultilevelBomPart_MillExtrusion.Description = oPart.Description
        ' The mill part carries the computed length and the current strProfile. Its color is
        ' "Mill", and the original color and finish are kept under the "Paint" names.
        AddNewPartInstruction(oMultilevelBomPart_MillExtrusion, "Cut Length", CStr(dblMillLengthRounded))
        AddNewPartInstruction(oMultilevelBomPart_MillExtrusion, "Profile", strProfile)
        AddNewPartInstruction(oMultilevelBomPart_MillExtrusion, "Color", "Mill")
        AddNewPartInstruction(oMultilevelBomPart_MillExtrusion, "Material Type", strMillPartNumber)
        AddNewPartInstruction(oMultilevelBomPart_MillExtrusion, "Paint Color", GetInstructionValues(oPart.Instructions("Color")))
        AddNewPartInstruction(oMultilevelBomPart_MillExtrusion, "Paint Finish Type", GetInstructionValues(oPart.Instructions("Finish Type")))
        AddNewPartInstruction(oMultilevelBomPart_MillExtrusion, "Use Tenon Type", strUseLinkedParts)
        If Not oPart.Instructions("Radius") Is Nothing Then
            AddNewPartInstruction(oMultilevelBomPart_MillExtrusion, "Radius", oPart.Instructions("Radius").Value)
        End If
        If Not oPart.Instructions("Part Class") Is Nothing Then
            AddNewPartInstruction(oMultilevelBomPart_MillExtrusion, "Part Class", oPart.Instructions("Part Class").Value)
        End If
        'End Change 6/8/2011, 7/25/2014 to add the Radius and Part Class Instruction
        LookupTrackpointValue_PaintedExtrusionID(oWindow.ParentCommon, oWindow, oMultilevelBomPartList, oAssembly)
        'end 4/14/2011
        ''''''''''''''''''''''''
        If CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(Common.Windows(0)) Then
        Else
            'Begin Change 6/12/2010 to allow Thermal Mill Pull to work for butted extrusions.
            If (oMultilevelBomPart_MillExtrusion.ID = strProfile Or oMultilevelBomPart_MillExtrusion.ID = "") And strProfile.StartsWith("B0") Then
                'start 12/19/2012
                Dim strNewProfile As String = strProfile.Replace("B0", "BU")
                AddNewPartInstruction(oMultilevelBomPart_MillExtrusion, "Profile", strNewProfile)
                LookupTrackpointValue_PaintedExtrusionID(oWindow.ParentCommon, oWindow, oMultilevelBomPartList, oAssembly)
                'end 12/19/2012
            End If
            If (oMultilevelBomPart_MillExtrusion.ID = strProfile Or oMultilevelBomPart_MillExtrusion.ID = "") And strProfile.StartsWith("BU") Then
                'start 12/19/2012
                Dim strNewProfile As String = strProfile.Replace("BU", "B0")
                AddNewPartInstruction(oMultilevelBomPart_MillExtrusion, "Profile", strNewProfile)
                LookupTrackpointValue_PaintedExtrusionID(oWindow.ParentCommon, oWindow, oMultilevelBomPartList, oAssembly)
                'end 12/19/2012
            End If
            'End Change 6/12/2010 to allow Thermal Mill Pull to work for butted extrusions.
        End If
        Dim strMillExtrusionPartNumber As String

        'Start 5/28/2014
        If Not oMultilevelBomInstructionList("Part Number") Is Nothing Then
            ' This "Part Number" is what LookupTrackpointValue_MillExtrusionID reads to find the
            ' item master.
            oMultilevelBomInstructionList("Part Number").Value = oMultilevelBomPart_MillExtrusion.ID
        Else
            oMultilevelBomInstructionList.Add(New TormeVex.MultilevelBomInstruction("Part Number", oMultilevelBomPart_MillExtrusion.ID))
        End If

        '4/8/2015
        If oMultilevelBomPart_MillExtrusion.Instructions("Part Length") IsNot Nothing And Not oPart.Instructions("Part Length") Is Nothing Then
            oPart.Instructions("Part Length").Value = oMultilevelBomPart_MillExtrusion.Instructions("Part Length").Value
            AddNewPartInstruction(oPart, "Mill Tenon Type", GetInstructionValues(oMultilevelBomPart_MillExtrusion.Instructions("Tenon Type")))
            AddNewPartInstruction(oPart, "Mill Part Length", oMultilevelBomPart_MillExtrusion.Instructions("Part Length").Value)
        ElseIf oMultilevelBomPart_MillExtrusion.Instructions("Part Length") IsNot Nothing And oPart.Instructions("Part Length") Is Nothing Then
            AddNewPartInstruction(oPart, "Part Length", oMultilevelBomPart_MillExtrusion.Instructions("Part Length").Value)
            AddNewPartInstruction(oPart, "Mill Tenon Type", GetInstructionValues(oMultilevelBomPart_MillExtrusion.Instructions("Tenon Type")))
            AddNewPartInstruction(oPart, "Mill Part Length", oMultilevelBomPart_MillExtrusion.Instructions("Part Length").Value)
        End If
        ''''''''

        'end 11/17/2010

        'End Change 7/7/2010

        If Not dtExtrusionTemplate_MillLength Is Nothing Then dtExtrusionTemplate_MillLength.Dispose()

        ' Always written to the part, as an empty string when the template has no description.
        strProfileDescription = GetInstructionValues(oMultilevelBomInstructionList("Profile Description"))
        AddNewPartInstruction(oPart, "Profile Description", strProfileDescription)

        strDestination = GetInstructionValues(oMultilevelBomInstructionList("Destination"))
        ' An "EAST" destination is remapped for PDL kits, or else for VistaLuxe wood-core windows.
        ' The kit check wins when both apply, and any other destination passes through unchanged.
        If CSSharedFunctions.CC_IsComponentPartsPDLKit(oWindow) And strDestination = "EAST" Then
            strDestination = "FENMERO-Y"
        ElseIf strDestination = "EAST" AndAlso CSSharedFunctions.CC_IsVistaLuxeWoodCore(oWindow) Then
            strDestination = "Radius/Direct Sets"
        End If
        AddNewPartInstruction(oPart, "Destination", strDestination)

        'End Change 1/26/2010
        strMillExtrusionPartNumber = oMultilevelBomPart_MillExtrusion.ID

        'Start 5/28/2014
        'Make sure that both the 'Part Number' and 'Vendor Available Length" from the template 
        'have both been modified accordingly
        If Not oMultilevelBomInstructionList("Part Number") Is Nothing And Not oMultilevelBomInstructionList("Vendor Available Length") Is Nothing Then
            ' Updated only when both instructions exist. The length becomes empty when the mill
            ' part has no "Part Length".
            oMultilevelBomInstructionList("Part Number").Value = strMillExtrusionPartNumber
            oMultilevelBomInstructionList("Vendor Available Length").Value = GetInstructionValues(oMultilevelBomPart_MillExtrusion.Instructions("Part Length"))
        End If

        ' Driven by the row count taken before the table was disposed.
        If bTemplateMissing Then     'rollformed
            AddNewPartInstruction(oPart, "MISSING PROFILE IN EXTRUSION TEMPLATES SHAREPOINT LIST", "IF YOU ARE READING THIS, PLEASE ADD THIS PROFILE TO THE LIST, THEN RE-RUN BOM")
        End If
        ' The list holds the template columns plus any "Cut To Length" and "Part Number" entries
        ' added above.
        Return oMultilevelBomInstructionList
    End Function
    ''' <summary>
    ''' Decides oPart's final ID and special-order flag from the item master rows for the template's
    ''' "Part Number". The "BUAPP" profile skips the lookup and gets fixed values.
    ''' </summary>
    Private Sub LookupTrackpointValue_MillExtrusionID(ByVal Common As WeltaRia.VSACommon, ByVal oPart As TormeVex.MultilevelBomPart, ByVal oTemplateInstructions As TormeVex.MultilevelBomInstructionList)
        If GetInstructionValues(oPart.Instructions("Profile")) <> "BUAPP" Then
            'start 8/30/2012
            Dim strNewProfile As String
            Dim bIsRadiusBilletSlidingDoorFrame As Boolean
            If GetInstructionValues(oPart.Instructions("Profile")) = "B1001" Then
                bIsRadiusBilletSlidingDoorFrame = True
            End If
            ' The item master lookup uses the mill part ID stored in the template list, not the
            ' part's own profile.
            strNewProfile = GetInstructionValues(oTemplateInstructions("Part Number"))

            Dim dt As DataTable = CSSharedFunctions.BOM_GetFieldsFromItemMasters(LibraryObject, strNewProfile, _
                                                                                 New String() {"IsDeleted", "ObsoleteDate", "Planner", "SpecialOrder"})
            ''''''''''''''' Start Change 8/14/2009 To Check for Push Object ''''''''''''''
            ' "IniFilePath") REMOVED FROM the FUNCTION IN Start 4/30/2011
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    ' The flag starts True and turns False when a row reads IsDeleted "True" or
                    ' has an ObsoleteDate on or before today. Once a row clears it, no later row
                    ' sets it back.
                    Dim bIsMasterDeleted As Boolean = True
                    For Each oRow As DataRow In dt.Rows
                        If Not oRow Is Nothing Then
                            If Not oRow("IsDeleted") Is Nothing Then
                                If oRow("IsDeleted").ToString = "True" Then bIsMasterDeleted = False
                            End If

                            If Not oRow("ObsoleteDate") Is Nothing AndAlso Not IsDBNull(oRow("ObsoleteDate")) Then
                                If oRow("ObsoleteDate") <= Now.Date Then
                                    bIsMasterDeleted = False
                                End If
                            End If
                        End If

                        ' The first row that leaves the flag True supplies Planner and
                        ' SpecialOrder and ends the loop.
                        If bIsMasterDeleted Then
                            ' On the dev or test server any planner is copied, and a "PTO" prefix
                            ' marks special order. Elsewhere only planners starting with "MLC" are
                            ' copied.
                            If CSSharedFunctions.CC_IsUserOnDevServer(Common.Windows(0)) Or CSSharedFunctions.CC_IsUserOnTestServer(Common.Windows(0)) Then
                                If Not oRow("Planner") Is Nothing AndAlso Not IsDBNull(oRow("Planner")) Then
                                    AddNewPartInstruction(oPart, "Planner", oRow("Planner").ToString)
                                    'Start 4/26/2010 to Set Special Order
                                    If oRow("Planner").ToString.StartsWith("PTO") Then oPart.SpecialOrder = True

                                End If

                                If Not oRow("SpecialOrder") Is Nothing AndAlso Not IsDBNull(oRow("SpecialOrder")) Then
                                    If oRow("SpecialOrder").ToString = "True" Then
                                        oPart.SpecialOrder = True
                                    End If
                                End If
                                Exit For

                            Else
                                If Not oRow("Planner") Is Nothing AndAlso Not IsDBNull(oRow("Planner")) AndAlso oRow("Planner").ToString.StartsWith("MLC") Then AddNewPartInstruction(oPart, "Planner", oRow("Planner").ToString)
                                'Start 4/26/2010 to Set Special Order
                                If Not oRow("SpecialOrder") Is Nothing AndAlso Not IsDBNull(oRow("SpecialOrder")) Then
                                    If oRow("SpecialOrder").ToString = "True" Then oPart.SpecialOrder = True

                                End If
                                Exit For
                            End If
                        End If
                    Next
                    ' When the flag survives, the part takes the template part number as its ID.
                    ' Special order is then rebuilt from the stored planner: a "PTO" prefix on dev
                    ' or test, or exactly "MLC" elsewhere.
                    If bIsMasterDeleted Then
                        'Start Change 8/28/2012 to fix pushes for profiles that contained only transom instructions 
                        'End Change 8/28/2012
                        'Take out 8/28/2012 so profile is kept while reporting
                        oPart.ID = strNewProfile
                        'end 8/28/2012
                        '''''''''''''''' End Change 8/14/2009 To Check for Push Object '''''''''''''''''''

                        'End Change 8/20/2009 TO UPDATE NEW ITEM MASTERS WITH DELETED F
                        oPart.SpecialOrder = False
                        'Start Change 4/26/2010 to correctly capture P2 Parts(PTO Parts). 
                        If CSSharedFunctions.CC_IsUserOnDevServer(Common.Windows(0)) Or CSSharedFunctions.CC_IsUserOnTestServer(Common.Windows(0)) Then
                            If GetInstructionValues(oPart.Instructions("Planner")).StartsWith("PTO") Then oPart.SpecialOrder = True

                        ElseIf GetInstructionValues(oPart.Instructions("Planner")) = "MLC" Then
                            oPart.SpecialOrder = True

                        End If
                    End If
                End If
                ' The table is disposed whether or not it had rows.
                dt.Dispose()

            End If


            'End Change 4/26/2010
            If oPart.ID = GetInstructionValues(oPart.Instructions("Profile")) Then
                oPart.ID = "AluminumExtrusion"
                oPart.SpecialOrder = True
            End If
        ElseIf GetInstructionValues(oPart.Instructions("Profile")) = "BUAPP" Then   'Limestone AP
            ' The fixed ID depends only on whether the description contains "Raised". The part is
            ' then marked "PTS" and not special order.
            If oPart.Description.Contains("Raised") Then
                oPart.ID = "5596780"
            Else
                oPart.ID = "5160690"
            End If

            AddNewPartInstruction(oPart, "Inventory Method", "PTS")
            oPart.SpecialOrder = False
        End If
    End Sub
#End Region

End Class
