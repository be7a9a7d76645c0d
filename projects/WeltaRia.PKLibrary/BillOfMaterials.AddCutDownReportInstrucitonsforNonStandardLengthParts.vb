' Builds finished-part-template instructions for bill-of-materials parts, and supplies nominal
' thickness and rip width lookups for cutstock. LookupSharepointValue_FinishedPartTemplate finds a
' template table by the part's profile and width and turns the columns of its first usable row
' into a new instruction list. While doing so it also edits the part's own instructions and
' description. AddCutDownReportInstrucitonsforNonStandardLengthParts later appends cut-down
' entries to that same list and to the part. GetCutstockNominalThickness and GetCutstockRipWidth
' query DimAttrPricing through FillAttributeDataset, under category IDs 32 and 33.
Imports System.Data.OleDb
Imports WeltaRia.VSAPKLibrary
Imports System.Collections.Generic
Imports TormeVex
Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Mapping Functions"

#Region "Main Sharepoint Display Methods"
#Region "Sharepoint"
#Region "Finished Part Template"

#Region "CutDown Instructions"
    ''' <summary>
    ''' Writes the same pair of instructions to two places: onto the part itself through
    ''' AddNewPartInstruction, and into the caller's template list. Nothing is added for the
    ''' MakeToOrderWoodPart ID or for other part types.
    ''' </summary>
    Private Sub AddCutDownReportInstrucitonsforNonStandardLengthParts(ByVal Common As ParadigmPlus.VSACommon, ByVal oPart As MultilevelBomPart, ByVal strUnitDestination As String, ByRef oTemplateInstructionList As MultilevelBomInstructionList)
        'Purpose: Adds Cut Down instructions for Non-Standard Parts with cutlength not equal to partlength
        'This function assumes that the instruction list has been populated with FinishedPartTemplate Instructions (on PK150) 

        If oPart.ID <> "MakeToOrderWoodPart" Then
            Dim strPartType As String
            Dim bStdLength As Boolean
            Dim fCutLength, fPartLength As Single

            strPartType = ""
            ' A missing Part Type instruction leaves an empty string, which matches none of the
            ' Contains checks below, so the part is skipped.
            If Not oPart.Instructions("Part Type") Is Nothing Then strPartType = oPart.Instructions("Part Type").Value

            ' Contains is case-sensitive, so "Checkrail" does not match "Rail" and needs its own
            ' test. "Top Rail" and "Left Stile" both match.
            If strPartType.Contains("Stile") Or strPartType.Contains("Rail") Or strPartType.Contains("Checkrail") Then
                ' Both lengths start at zero, so a missing or non-numeric instruction counts as 0.
                ' If both are missing, the lengths are equal and the part is treated as standard
                ' length.
                fCutLength = 0
                fPartLength = 0

                If Not oPart.Instructions("Cut Length") Is Nothing Then
                    If IsNumeric(oPart.Instructions("Cut Length").Value) Then fCutLength = CSng(oPart.Instructions("Cut Length").Value)
                End If

                If Not oPart.Instructions("Part Length") Is Nothing Then
                    If IsNumeric(oPart.Instructions("Part Length").Value) Then fPartLength = CSng(oPart.Instructions("Part Length").Value)
                End If

                bStdLength = True
                ' This is an exact Single comparison with no tolerance. For example, cut length
                ' 30.5 and part length 30.25 differ, so the part is flagged. Any tiny difference
                ' also counts.
                If fCutLength <> fPartLength Then bStdLength = False

                If bStdLength = False Then
                    ' The unit destination passed in becomes the value of the parts-list
                    ' instruction.
                    AddNewPartInstruction(oPart, "Cut Down Part", "Yes")
                    AddNewPartInstruction(oPart, "1102W - Panel Cut Down Parts List", strUnitDestination)

                    ' These are new instruction objects for the template list, separate from the
                    ' ones added to the part above.
                    oTemplateInstructionList.Add(New MultilevelBomInstruction("Cut Down Part", "Yes"))
                    oTemplateInstructionList.Add(New MultilevelBomInstruction("1102W - Panel Cut Down Parts List", strUnitDestination))
                End If

            End If
        End If
    End Sub

#End Region

#Region "Finished Part Template - DB"
    ''' <summary>
    ''' Maps a thickness to a nominal label from hard-coded per-species thresholds. Each Select
    ''' checks its cases top to bottom and takes the first bound the thickness does not exceed. A
    ''' species that is not listed uses the Case Else table. Any species always gets a non-empty
    ''' label.
    ''' </summary>
    Private Function GetCutstockNominalThickness_Old(ByVal sThickness As Single, ByVal strSpecies As String) As String
        'Returned value will be 3/4, 4/4, 5/4 etc
        Dim strNominal As String = ""

        Select Case strSpecies
            Case "Alder", "Knotty Alder", "Select Alder"
                Select Case sThickness
                    ' The bounds are inclusive. For Alder, 0.938 gives "4/4" and 0.939 gives
                    ' "6/4".
                    Case Is <= 0.938
                        strNominal = "4/4"
                    Case Is <= 1.438
                        strNominal = "6/4"
                    Case Else
                        strNominal = "8/4"
                End Select
            Case "Birch", "Uniform Light Birch"
                Select Case sThickness
                    ' 29/32 is 0.90625. For Birch, a thickness of 1.1 fails this bound, passes
                    ' 1.25, and returns "5/4".
                    Case Is <= 29 / 32
                        strNominal = "4/4"
                    Case Is <= 1.25
                        strNominal = "5/4"
                    Case Is <= 1.5
                        strNominal = "6/4"
                    Case Else
                        strNominal = "8/4"
                End Select
            Case "Cherry", "Mahogany (African)"
                Select Case sThickness
                    Case Is <= 29 / 32
                        strNominal = "4/4"
                    Case Is <= 1.5
                        strNominal = "6/4"
                    Case Else
                        strNominal = "8/4"
                End Select
            Case "Flat Grain Fir"
                Select Case sThickness
                    ' The fir tables start at "3/4" and top out at "10/4" instead of "8/4", unlike
                    ' the hardwood tables above.
                    Case Is <= 0.75
                        strNominal = "3/4"
                    Case Is <= 1.313
                        strNominal = "5/4"
                    Case Is <= 1.813
                        strNominal = "8/4"
                    Case Else
                        strNominal = "10/4"
                End Select
            Case "Vertical Grain Fir"
                Select Case sThickness
                    Case Is <= 0.75
                        strNominal = "3/4"
                    Case Is <= 1.406
                        strNominal = "5/4"
                    Case Is <= 1.813
                        strNominal = "8/4"
                    Case Else
                        strNominal = "10/4"
                End Select
            Case "Mixed Grain Fir"
                Select Case sThickness
                    Case Is <= 0.75
                        strNominal = "3/4"
                    Case Is <= 1.313
                        strNominal = "5/4"
                    Case Else
                        strNominal = "8/4"
                End Select
            Case "Knotty Pine"
                Select Case sThickness
                    Case Is <= 29 / 32
                        strNominal = "4/4"
                    Case Is <= 1.563
                        strNominal = "6/4"
                    Case Else
                        strNominal = "8/4"
                End Select
            Case "Oak"
                Select Case sThickness
                    Case Is <= 29 / 32
                        strNominal = "4/4"
                    Case Is <= 1.25
                        strNominal = "5/4"
                    Case Is <= 1.5
                        strNominal = "6/4"
                    Case Else
                        strNominal = "8/4"
                End Select
            ' White Oak has only two steps, so anything above 0.90625 goes straight to "8/4".
            Case "White Oak"
                Select Case sThickness
                    Case Is <= 29 / 32
                        strNominal = "4/4"
                    Case Else
                        strNominal = "8/4"
                End Select
            Case "Walnut"
                Select Case sThickness
                    Case Is <= 29 / 32
                        strNominal = "4/4"
                    Case Is <= 1.5
                        strNominal = "6/4"
                    Case Else
                        strNominal = "8/4"
                End Select
            ' The fallback table covers the widest range. For example, 0.8 is above 0.71 but
            ' within 0.90625, giving "4/4". Anything above 1.938 gives "12/4".
            Case Else
                Select Case sThickness
                    Case Is <= 0.71
                        strNominal = "3/4"
                    Case Is <= 29 / 32
                        strNominal = "4/4"
                    Case Is <= 1.313
                        strNominal = "5/4"
                    Case Is <= 1.563
                        strNominal = "6/4"
                    Case Is <= 1.813
                        strNominal = "8/4"
                    Case Is <= 1.938
                        strNominal = "10/4"
                    Case Else
                        strNominal = "12/4"
                End Select
        End Select

        Return strNominal
    End Function
    ''' <summary>
    ''' Database-driven form of the nominal lookup. It first tries the species' own category-32
    ''' rows, then the Pine rows. It returns an empty string only when neither set yields a row.
    ''' </summary>
    Private Function GetCutstockNominalThickness(ByVal sThickness As Single, ByVal strSpecies As String) As String
        'Returned value will be 3/4, 4/4, 5/4 etc
        Dim strNominal As String = ""

        ' Any species name containing "FSC" is looked up as Pine straight away, skipping its own
        ' rows.
        If strSpecies.Contains("FSC") Then strSpecies = "Pine"

        Dim strSQL As String
        Dim dtAttr As DataTable
        Dim drAttr As DataRow
        Dim strCategoryID As String

        strCategoryID = "32" 'Nominal thickness

        'Get row for species/finish/color and size value is >= sthickness
        strSQL = "SELECT AttrValue, Width FROM DimAttrPricing WHERE GroupID = '" & strCategoryID & "' AND Code = '" & Replace(strSpecies, "'", "''") & "' And Width >= '" & sThickness & "' And Width <> '0'"
        dtAttr = Nothing

        ' FillAttributeDataset fills dtAttr by reference, which is why it is reset to Nothing
        ' before each call.
        FillAttributeDataset(strSQL, dtAttr)
        If Not dtAttr Is Nothing Then
            ' Only the first row returned is used. The query has no ORDER BY, so which qualifying
            ' row comes first depends on the database's row order.
            For Each drAttr In dtAttr.Rows
                If Not drAttr Is Nothing Then
                    strNominal = drAttr("AttrValue")
                    Exit For
                End If
            Next
        End If

        ' This fallback runs only when the species query gave no usable row. The Pine query has
        ' the same thickness filter.
        If strNominal = "" Then
            'Species has no nominal thickness attribute row. Check for default nominal thickness (pine) values
            'Get value for default species/finish/color (Pine)
            strSQL = "SELECT AttrValue, Width FROM DimAttrPricing WHERE GroupID = '" & strCategoryID & "' AND Code = 'Pine' And Width >= '" & sThickness & "' And Width <> '0'"
            dtAttr = Nothing

            FillAttributeDataset(strSQL, dtAttr)
            If Not dtAttr Is Nothing Then
                For Each drAttr In dtAttr.Rows
                    If Not drAttr Is Nothing Then
                        strNominal = drAttr("AttrValue")
                        Exit For
                    End If
                Next
            End If
        End If

        Return strNominal
    End Function
    ''' <summary>
    ''' Returns a width, not an attribute value. It uses the Width column of the matching
    ''' category-33 row for the nominal thickness. The lookup is staged: a single strip at least as
    ''' wide as the part, then the part's own width if it is 6 or under, then the narrowest multiple
    ''' of 2, 3 or 4 strips that covers the part. It returns 0 when no stage matches.
    ''' </summary>
    Private Function GetCutstockRipWidth(ByVal strNominalThickness As String, ByVal sWidth As Single) As Single
        'Returned value is the rip width to use for the cutstock
        Dim sWidthLookupValue As Single = 0.0!

        Dim strSQL As String
        Dim dtAttr As DataTable
        Dim drAttr As DataRow
        Dim strCategoryID As String

        Dim sAttrWidth As Single
        Dim strAttrValue As String

        strCategoryID = "33" 'Rip width

        'Get value for nominal thickness = strNominalThickness
        strSQL = "SELECT AttrValue, Width FROM DimAttrPricing WHERE GroupID = '" & strCategoryID & "' AND Code = '" & Replace(strNominalThickness, "'", "''") & "' And Width >= '" & sWidth & "' And Width <> '9999'"
        dtAttr = Nothing

        FillAttributeDataset(strSQL, dtAttr)
        If Not dtAttr Is Nothing Then
            For Each drAttr In dtAttr.Rows
                If Not drAttr Is Nothing Then
                    strAttrValue = drAttr("AttrValue")
                    ' The value returned comes from this Width column. strAttrValue is read but
                    ' never affects the result.
                    sAttrWidth = drAttr("Width")
                    sWidthLookupValue = sAttrWidth
                    Exit For
                End If
            Next
        End If

        ' This stage runs only when no single row was wide enough. A part 6 or narrower then keeps
        ' its own width.
        If sWidthLookupValue = 0 And sWidth <= 6 Then
            'Use original width when part width <= 6
            sWidthLookupValue = sWidth
        End If

        If sWidthLookupValue = 0 Then
            'Look for a doubled up rip width
            strSQL = "SELECT AttrValue, Width FROM DimAttrPricing WHERE GroupID = '" & strCategoryID & "' AND Code = '" & Replace(strNominalThickness, "'", "''") & "' And Width >= '" & 0 & "' And Width <> '9999'"

            FillAttributeDataset(strSQL, dtAttr)
            If Not dtAttr Is Nothing Then
                For Each drAttr In dtAttr.Rows
                    If Not drAttr Is Nothing Then
                        strAttrValue = drAttr("AttrValue")
                        sAttrWidth = drAttr("Width")

                        ' The returned value is the single-strip width, not the doubled total. For
                        ' example, with a part width of 9 and rows 3, 4, 5 in that order, 6 and 8
                        ' fall short and 10 qualifies, so the result is 5.
                        If sAttrWidth * 2 >= sWidth Then
                            sWidthLookupValue = sAttrWidth
                            Exit For
                        End If
                    End If
                Next
            End If

        End If

        ' Reached only when no doubled strip covered the part. The same rows are rescanned with a
        ' factor of 3, and then 4 below.
        If sWidthLookupValue = 0 Then
            'Look for a tripled up rip width
            strSQL = "SELECT AttrValue, Width FROM DimAttrPricing WHERE GroupID = '" & strCategoryID & "' AND Code = '" & Replace(strNominalThickness, "'", "''") & "' And Width >= '" & 0 & "' And Width <> '9999'"

            FillAttributeDataset(strSQL, dtAttr)
            If Not dtAttr Is Nothing Then
                For Each drAttr In dtAttr.Rows
                    If Not drAttr Is Nothing Then
                        strAttrValue = drAttr("AttrValue")
                        sAttrWidth = drAttr("Width")

                        If sAttrWidth * 3 >= sWidth Then
                            sWidthLookupValue = sAttrWidth
                            Exit For
                        End If
                    End If
                Next
            End If
        End If

        If sWidthLookupValue = 0 Then
            'Look for a quadrupled rip width
            strSQL = "SELECT AttrValue, Width FROM DimAttrPricing WHERE GroupID = '" & strCategoryID & "' AND Code = '" & Replace(strNominalThickness, "'", "''") & "' And Width >= '" & 0 & "' And Width <> '9999'"

            FillAttributeDataset(strSQL, dtAttr)
            If Not dtAttr Is Nothing Then
                For Each drAttr In dtAttr.Rows
                    If Not drAttr Is Nothing Then
                        strAttrValue = drAttr("AttrValue")
                        sAttrWidth = drAttr("Width")

                        ' If even four strips of every row fall short of sWidth, the result stays
                        ' 0. Callers receive that 0 as the rip width.
                        If sAttrWidth * 4 >= sWidth Then
                            sWidthLookupValue = sAttrWidth
                            Exit For
                        End If
                    End If
                Next
            End If
        End If

        Return sWidthLookupValue
    End Function

    ''' <summary>
    ''' Fetches the finished-part template for the part's profile and width. Each column of the
    ''' first non-null template row is copied into a new instruction list, with per-name overrides.
    ''' The part's own instructions can change along the way: Part Type may be added, and species
    ''' values, description and Part Type text may be rewritten. If no row was used and the part has
    ''' no Radius instruction, a configuration error is raised. The list is returned even when it is
    ''' empty.
    ''' </summary>
    Private Function LookupSharepointValue_FinishedPartTemplate(ByVal Common As ParadigmPlus.VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart) As MultilevelBomInstructionList
        Dim oTemplateInstructionList As MultilevelBomInstructionList = New MultilevelBomInstructionList

        Dim strProfile As String = ""
        Dim strPartType As String = ""
        Dim strManufacturingProcess As String = ""
        Dim sPartWidth As Single = 0.0
        Dim bPartFound As Boolean

        'Added code here to pass overall part length so Jamb blanking logic will work. 
        'This will include non-primary splitting for Jamb since the division for verticals will
        '   happen post singulation
        strManufacturingProcess = ""
        strProfile = ""
        If Not oPart.Instructions("Profile") Is Nothing Then strProfile = oPart.Instructions("Profile").Value
        If Not oPart.Instructions("Part Type") Is Nothing Then strPartType = oPart.Instructions("Part Type").Value

        ' This normalized part type only feeds the Threshold check and the error message. The
        ' part's own Part Type instruction is left unchanged here.
        If strPartType = "Top Rail" Or strPartType = "Bottom Rail" Then strPartType = "Rail"
        If strPartType = "Left Stile" Or strPartType = "Right Stile" Then strPartType = "Stile"

        bPartFound = False

        'Will use cutstock width
        If Not oPart.Instructions("Part Width") Is Nothing Then
            If IsNumeric(oPart.Instructions("Part Width").Value) Then
                sPartWidth = CSng(oPart.Instructions("Part Width").Value)
            End If
        End If

        'Included additional Jamb specific part width property. When Jamb splitting is checked then the overall jamb piece width 
        'must be used to determine which blanking and finishing sizes to use. Will always use the overall unsplit jamb width 
        '(since this will drive the size of the head jamb) 
        If Not oPart.Instructions("Overall Rail Width") Is Nothing Then
            If IsNumeric(oPart.Instructions("Overall Rail Width").Value) Then
                sPartWidth = CSng(oPart.Instructions("Overall Rail Width").Value)
            End If
        End If

        If Not oPart.Instructions("Overall Stile Width") Is Nothing Then
            If IsNumeric(oPart.Instructions("Overall Stile Width").Value) Then
                sPartWidth = CSng(oPart.Instructions("Overall Stile Width").Value)
            End If
        End If

        Dim dtFPTemplate As DataTable = Nothing

        ' The template is selected by profile and the width chosen above, so a wrong width source
        ' selects a different template.
        dtFPTemplate = CSSharedFunctions.BOM_GetFinishedPartTemplate(Me.LibraryObject, strProfile, sPartWidth)

        If Not dtFPTemplate Is Nothing Then
            ' The same template table is passed to both helpers before its rows are read below.
            FinishedPartTemplate_GetPartType(Common, oWindow, oPart, dtFPTemplate)
            FinishedPartTemplate_GetManufacturingProcess(Common, oWindow, oAssembly, oPart, dtFPTemplate)

            'Replace values
            For Each drTemplate As DataRow In dtFPTemplate.Rows
                If Not drTemplate Is Nothing Then
                    'Update Vals
                    For Each dcVal As DataColumn In dtFPTemplate.Columns
                        ' Suppression only skips adding the generic instruction. The special
                        ' handling after it still runs for every column name.
                        Dim bLoadThisInstruction As Boolean = True

                        Dim strInstructionName As String = dcVal.ColumnName
                        Dim strInstructionValue As String = drTemplate(strInstructionName).ToString

                        If strInstructionName = "Leadtime Cutting" And IsNumeric(strInstructionValue) Then
                            ' Adds one to a numeric cutting lead time. For example, "3" becomes
                            ' "4"; a non-numeric value passes through unchanged.
                            strInstructionValue = CStr(CDbl(strInstructionValue) + 1) 'This is temporary until the master part tm is updated for 390s (1330 FP Tenon lengths have already been changed)
                        End If

                        '4. No Tenon applied to Short Part Not Requiring Tenon       
                        If strInstructionName = "No Tenon" And strInstructionValue = "False" Then
                            ' A "False" template value is turned to "True" only when both cut
                            ' length instructions exist and their numeric values differ. That is,
                            ' "True" when the cut length was changed by rounding.
                            If Not oPart.Instructions("Cut Length") Is Nothing And Not oPart.Instructions("Cut Length (Rounded)") Is Nothing Then
                                If GetInstructionValues_Numeric(oPart.Instructions("Cut Length")) <> GetInstructionValues_Numeric(oPart.Instructions("Cut Length (Rounded)")) Then
                                    strInstructionValue = "True"
                                End If
                            End If
                        End If

                        '6. BOM_Template Part Type
                        If strInstructionName = "Part Type" Then
                            ' The template's Part Type column is stored under a different name, so
                            ' it does not collide with the part's own Part Type.
                            strInstructionName = "BOM_Template Part Type"
                            'Either copy over to another subtype or change the ID
                            If oPart.Instructions("Part Type") Is Nothing Then
                                'Add Part Type Instruction
                                AddNewPartInstruction(oPart, "Part Type", strInstructionValue)

                            End If
                            ' This entry takes the part's current Part Type, which is the template
                            ' value only if the part had none. The renamed template column is
                            ' still added below, so the list gets both names.
                            Dim oPartTypeNewNameValue As New MultilevelBomInstruction("Part Type", GetInstructionValues(oPart.Instructions("Part Type")))
                            oTemplateInstructionList.Add(oPartTypeNewNameValue)
                        End If

                        If strInstructionName = "Treated" Then
                            If strInstructionValue = "" Then
                                strInstructionValue = "False"
                            End If

                            ' Reads the current back-end answer to the wood treatment question
                            ' from the first window. An answer of "No" replaces whatever the
                            ' template said.
                            Dim bNoTreatment As Boolean = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Wood Treatment", True, "") = "No"
                            If bNoTreatment Then
                                strInstructionValue = "No Treatment per Customer"
                            End If
                        End If

                        'The below is HERE for temporary validation. Can be removed to only have enabled instructions loaded on part
                        Select Case strInstructionName
                            Case "Mould As BLANK"
                                ' Mould As BLANK is dropped only when it is "True", and only for
                                ' complementary products in this series. The next case drops every
                                ' column starting with "Blank" for the same products, whatever its
                                ' value.
                                If (oWindow.SeriesName = "VistaLuxe Collection" AndAlso CSSharedFunctions.CC_IsComplementaryProducts(oWindow)) And strInstructionValue = "True" Then
                                    bLoadThisInstruction = False
                                End If
                            Case Else
                                If strInstructionName.StartsWith("Blank") Then
                                    If oWindow.SeriesName = "VistaLuxe Collection" AndAlso CSSharedFunctions.CC_IsComplementaryProducts(oWindow) Then
                                        'Complementary Products do not use blanking
                                        bLoadThisInstruction = False
                                    End If
                                End If
                        End Select

                        If bLoadThisInstruction Then
                            'Update Instruction
                            Dim oInstruction As New MultilevelBomInstruction(strInstructionName, strInstructionValue)
                            oTemplateInstructionList.Add(oInstruction)
                        End If

                        'Required for spec consolidation
                        If strInstructionName = "Cutstock Width Addon" Then
                            ' sPartWidth itself is rounded here, so the rounded width stays in
                            ' effect for the rest of this method.
                            If sPartWidth > 0 Then
                                ' Rounds up to the next 1/16 inch. For example, 3.53 becomes
                                ' 3.5625, and with an addon of "0.25" the overall cutstock width
                                ' is 3.8125.
                                sPartWidth = Round(sPartWidth, 0.0625, RoundingDirections.Up)

                                Dim oTemplateInstruction As New MultilevelBomInstruction("Overall Cutstock Width", CStr(sPartWidth))
                                If IsNumeric(strInstructionValue) Then
                                    oTemplateInstruction.Value = CStr(sPartWidth + CDbl(strInstructionValue))
                                End If
                                'No need to overwrite Overall Cutstock Width instruction if it already exists - patch to get 14MC8Decimal cutstock created
                                If oTemplateInstructionList(oTemplateInstruction.Name) Is Nothing Then
                                    oTemplateInstructionList.Add(oTemplateInstruction)
                                Else
                                    oTemplateInstructionList(oTemplateInstruction.Name).Value = oTemplateInstruction.Value
                                End If

                            End If

                        ElseIf strInstructionName = "Max Part Width" Then
                            'Update Instruction Name and Value - For Control Panel
                            If IsNumeric(strInstructionValue) Then
                                ' The decimal width is converted to a fraction at 1/64-inch
                                ' resolution, rounded to nearest, and given an inch mark
                                ' (Chr(34)). It is added as a separate instruction; the decimal
                                ' entry was already added above.
                                Dim strFraction As String = GeneralMath.ConvertDecimalToFraction(CSng(strInstructionValue), 0.015625, GeneralMath.RoundDirection.Nearest) & Chr(34)
                                oTemplateInstructionList.Add(New MultilevelBomInstruction(strInstructionName & " (Fractional Inches)", strFraction))
                            End If
                        ElseIf strInstructionName = "Substitute Species" Then
                            ' Values of two characters or fewer, such as "-" or empty, leave the
                            ' species untouched.
                            If strInstructionValue.Length > 2 Then
                                'Update Substitute Species to return to original species custom instruction on FP Template
                                If strPartType.Contains("Threshold") Then
                                    ' For threshold parts, a true white oak check overrides the
                                    ' template's substitute with "White Oak".
                                    Dim bConfigureWhiteOak As Boolean = CSSharedFunctions.CC_WhiteOakThreshold(oWindow)
                                    If bConfigureWhiteOak Then
                                        strInstructionValue = "White Oak"
                                    End If
                                End If

                                Dim strOriginalFinishLabel As String = ""
                                For Each oThisPartInstruction As MultilevelBomInstruction In oPart.Instructions
                                    ' Every part instruction whose name contains "Species" and
                                    ' whose value is not "-" is overwritten.
                                    ' strOriginalFinishLabel ends up holding the last such value
                                    ' before it was replaced.
                                    If oThisPartInstruction.Name.Contains("Species") And oThisPartInstruction.Value <> "-" Then
                                        strOriginalFinishLabel = oThisPartInstruction.Value
                                        oThisPartInstruction.Value = strInstructionValue
                                    End If
                                Next

                                ' The old species text is replaced within the description and,
                                ' below, within the part's Part Type value. Both replacements are
                                ' skipped when no species instruction was found.
                                If strOriginalFinishLabel <> "" AndAlso oPart.Description.Contains(strOriginalFinishLabel) Then
                                    oPart.Description = oPart.Description.Replace(strOriginalFinishLabel, strInstructionValue)
                                End If

                                'Overwrite Original Species with Substitute Species
                                If strOriginalFinishLabel <> "" AndAlso Not oPart.Instructions("Part Type") Is Nothing AndAlso oPart.Instructions("Part Type").Value.Contains(strOriginalFinishLabel) Then
                                    oPart.Instructions("Part Type").Value = oPart.Instructions("Part Type").Value.Replace(strOriginalFinishLabel, strInstructionValue)
                                End If
                            End If
                        End If

                    Next

                    bPartFound = True
                    Exit For
                End If
            Next
            'Clean up to free memory
            dtFPTemplate.Dispose()
        End If

        If oPart.Instructions("Radius") Is Nothing Then 'Only report error if not an arch head part
            If Not bPartFound Then 'Initialized to false always at beginning of method
                ' strManufacturingProcess is set to an empty string above and never reassigned in
                ' this method, so the message always shows it blank.
                CreateConfigurationError(Common, "FP Template not Found for " & strProfile & ": Manufacturing Process = " & strManufacturingProcess & "Part Type = " & strPartType, oPart)
            End If
        End If

        'Return Updated Instructions from Sharepoint
        Return oTemplateInstructionList
    End Function

#End Region
#End Region
#End Region
#End Region
#End Region
End Class
