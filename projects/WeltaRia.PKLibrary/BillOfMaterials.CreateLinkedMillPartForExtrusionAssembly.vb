' Builds and labels aluminum extrusion parts in a multilevel bill of materials. One routine clones
' each colored profile part into a "Mill" copy and flags the original so a repeat call skips it.
' It then places each copy under its own "Mill" sub-assembly with route codes and leadtime
' instructions. A second routine composes a profile, color, length and tenon part number and, when
' a color code is found, turns the part into a special order. The third picks purchasing-category
' instructions for a part and its mill counterpart from finish, profile, color and series, reading
' and writing state through named instructions.
Option Strict Off
Option Explicit On

Imports System.Data

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "PK Parts"

#Region "Functions moved to PK140.683"

    ''' <summary>
    ''' Works in two passes: the first builds mill copies in a local list, and the second attaches
    ''' each copy to the assembly. The assembly is therefore extended only after its part list has
    ''' been walked.
    ''' </summary>
    Private Sub CreateLinkedMillPartForExtrusionAssembly(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oExtrusionTemplateInstructions As CommonLibrary.MultilevelBomInstructionList)
        Dim oPart As CommonLibrary.MultilevelBomPart = Nothing

        Dim oMillParts As CommonLibrary.MultilevelBomPartList = New CommonLibrary.MultilevelBomPartList()
        For Each oProfilePart As CommonLibrary.MultilevelBomPart In oAssembly.Parts
            Dim oType As String = GetInstructionValues(oProfilePart.Instructions("Color"))
            ' Parts colored "Mill" or with no color need no copy, and parts already carrying the
            ' processed flag were handled by an earlier call. Together these tests keep a second
            ' call on the same assembly from adding duplicate copies.
            If Not (oType = "Mill" Or oType = "") And oProfilePart.Instructions("BOM_ProcessedMillPartPlaceHolder") Is Nothing Then
                oPart = oProfilePart
                If Not oPart Is Nothing Then

                    Dim dblMillPartLength As Single = oPart.Value
                    Dim strProfile As String = GetInstructionValues(oPart.Instructions("Profile"))
                    Dim strColor As String = GetInstructionValues(oPart.Instructions("Color"))
                    Dim strFinishType As String = GetInstructionValues(oPart.Instructions("Finish Type"))

                    ' The copy takes the profile as its ID and the original's value as its length,
                    ' and starts with no instructions; only those chosen below are carried over.
                    Dim oPartCopy As New CommonLibrary.MultilevelBomPart(strProfile, dblMillPartLength)

                    'set copy description with new color
                    Dim strDescription As String = oPart.Description
                    ' Example: description "16289 Bronze Anodized" with color "Bronze" and finish
                    ' "Anodized" becomes "16289 Mill " once the finish text is removed. The length
                    ' tests matter because Contains("") is always true and Replace with an empty
                    ' search string raises an exception.
                    If strDescription.Contains(strColor) AndAlso strColor.Length > 0 Then
                        strDescription = strDescription.Replace(strColor, "Mill")
                    End If
                    If strDescription.Contains(strFinishType) AndAlso strFinishType.Length > 0 Then
                        strDescription = strDescription.Replace(strFinishType, "")
                    End If
                    oPartCopy.Description = strDescription

                    'Set part instructions may need to add some instructions here
                    For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oPart.Instructions
                        ' Only length, quantity, profile, tenon, splice, radius, leadtime and
                        ' purchasing-category instructions are copied. Color, finish and every
                        ' other instruction are dropped, so the copy describes the unfinished
                        ' profile.
                        Select Case oInstruction.Name
                            Case "Part Length", "Part Length (Fractional Inches)", "Quantity", "Profile", "Use Tenon Type", "Tenon Type", "BOM_SpliceID", "Radius", _
                                "Purchased Leadtime", "2087W - Custom Aluminum", "2071W - Lineal Aluminum Screen Extrusions", "2207W - Quanex Aluminum Screen Extrusions", "2067W - VistaLuxe Lineal Aluminum Extrusions", _
                                "2046W - Lineal Aluminum Extrusions", "2129W - Roll Form Cladding", "2022W - Cut To Length Aluminum", "2023W - Anodized Aluminum"
                                AddNewPartInstruction(oPartCopy, oInstruction.Name, oInstruction.Value)
                            ' Panel dimensions are carried over only for the BUAPP profile; for
                            ' any other profile they are dropped.
                            Case "Panel Width", "Panel Height"
                                Select Case strProfile
                                    Case "BUAPP"
                                        AddNewPartInstruction(oPartCopy, oInstruction.Name, oInstruction.Value)
                                End Select

                            Case Else
                                ' Any instruction whose name contains "Loose" or begins with
                                ' "Field Mull" is also kept, so variants of those names follow the
                                ' copy without being listed above.
                                If oInstruction.Name.Contains("Loose") Or oInstruction.Name.StartsWith("Field Mull") Then
                                    AddNewPartInstruction(oPartCopy, oInstruction.Name, oInstruction.Value)
                                End If
                        End Select

                    Next

                    'create Mill from painted part (create save color)
                    AddNewPartInstruction(oPartCopy, "Color", "Mill")
                    ' "Color" is not in the copy list, so the copy ends up with a single color
                    ' instruction, "Mill", plus the placeholder class.
                    AddNewPartInstruction(oPartCopy, "Part Class", "Aluminum Extrusion (Place Holder)")

                    'get part num
                    Dim oTempList As CommonLibrary.MultilevelBomPartList = New CommonLibrary.MultilevelBomPartList
                    ' The part-number lookup takes a list, so the single copy is wrapped in a
                    ' temporary one; by this point the copy already has its "Mill" color and
                    ' class.
                    oTempList.Add(oPartCopy)

                    'add part num
                    LookupTrackpointValue_PaintedExtrusionID(oWindow.ParentCommon, oWindow, oTempList, oAssembly)

                    'add part to mill assembly
                    oMillParts.Add(oPartCopy)

                    'flag the mill part as belonging to a painted part
                    AddNewPartInstruction(oPartCopy, "BOM_MillPartForPaintedPart", "True")

                    'mark part as processed
                    AddNewPartInstruction(oPart, "BOM_ProcessedMillPartPlaceHolder", "True")

                    ' This value comes from the extrusion template rather than from the painted
                    ' part, so every copy made in one call receives the same value.
                    Dim strMilenixOwned As String = GetInstructionValues(oExtrusionTemplateInstructions("Milenix Owned"))
                    AddNewPartInstruction(oPartCopy, "Milenix Owned", strMilenixOwned)

                End If
            End If
        Next

        'add painted part to assembly and add leadtime
        For Each oMillPart As CommonLibrary.MultilevelBomPart In oMillParts
            'add mill and part to new assembly
            Dim oMillAssembly As CommonLibrary.MultilevelBom = New CommonLibrary.MultilevelBom("Mill", 1)
            ' Each copy gets its own sub-assembly of quantity 1 named "Mill", so three painted
            ' parts produce three separate "Mill" sub-assemblies.
            oMillAssembly.Parts.Add(oMillPart)
            oMillAssembly.Name = "Mill"

            'add everything to subassembly if possible
            oAssembly.Add(oMillAssembly)


            'need to set route code and route code leadtime
            If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Panel Pressing") Then
                ' The pressing route code is copied to the mill sub-assembly only when the parent
                ' already has it. Its leadtime instruction is copied only when the parent also
                ' holds that instruction.
                CSSharedFunctions.BOM_AddRouteCodes(oMillAssembly.Routing, "Bradedor Panel Pressing", 158, 0, 0)
                If Not oAssembly.Instructions("Leadtime Bradedor Panel Pressing") Is Nothing Then
                    AddNewAssembyInstruction(oMillAssembly, "Leadtime Bradedor Panel Pressing", oAssembly.Instructions("Leadtime Bradedor Panel Pressing").Value)
                End If
            End If

            ' Both values stay 0, so every mill sub-assembly gets the purchasing route code with
            ' leadtime instructions of "0".
            Dim iLeadTime As Integer = 0
            Dim iOffset As Integer = 0


            CSSharedFunctions.BOM_AddRouteCodes(oMillAssembly.Routing, "Bradedor Purchasing", 107, 0, 0)

            AddNewAssembyInstruction(oMillAssembly, "Leadtime Bradedor Purchasing", CStr(iLeadTime))
            AddNewAssembyInstruction(oMillAssembly, "Leadtime Bradedor Purchasing With Offset", CStr(iOffset))

        Next

    End Sub

    ''' <summary>
    ''' Composes the number as profile, color code, padded length and optional tenon, joined by "-".
    ''' For example, color code X1 and tenon T2 give "16289-X1-012-25000-T2". The ID is replaced
    ''' only when both a number and a color code were found.
    ''' </summary>
    Private Sub AddAluminumExtrusionSmartPartNumbers(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart)
        '<Aluminum Extrusion standard, powder, or anodized with standard color and finishes>
        Dim strProfile As String
        Dim strColor As String
        Dim oBOMPartDB As DataTable
        Dim strExtrusionPartNumber As String
        Dim strColorCode As String
        Dim bothInList As Boolean

        ' Cut-to-length parts and the "9999" profile leave the part unchanged.
        If GetInstructionValues(oPart.Instructions("Cut To Length")) = "True" Then
            Exit Sub
        End If
        If GetInstructionValues(oPart.Instructions("Profile")) = "9999" Then
            Exit Sub
        End If

        'get out color and profile and part num
        strColor = GetInstructionValues(oPart.Instructions("Color"))
        strProfile = GetInstructionValues(oPart.Instructions("Profile"))

        'get purchased part num
        oBOMPartDB = CSSharedFunctions.BOM_GetPurchasedPartNumberByLength(LibraryObject, strProfile, GetInstructionValues_Numeric(oPart.Instructions("Part Length")))

        ' The orientation check receives the lookup table before it is tested for Nothing. After
        ' that, the table serves only as a gate, and no row data is read here.
        GetPaintedAluminumParts_CheckPartOrientation(Nothing, Nothing, oPart, oBOMPartDB)

        If oBOMPartDB Is Nothing Then
            Exit Sub
        End If
        ' With no purchased part number for this profile and length, no smart number is built.
        If oBOMPartDB.Rows.Count = 0 Then
            Exit Sub
        End If

        'add profile
        bothInList = False
        strExtrusionPartNumber = ""
        Dim bNoColorCode As Boolean = False
        ' BUAPP parts and part IDs outside this list keep an empty number, so the final step skips
        ' them.
        If strProfile <> "BUAPP" Then
            Select Case oPart.ID
                Case "AluminumExtrusion", "AluminumExtrusionPainting", "AluminumExtrusionAnodizing", "5094380"

                    strExtrusionPartNumber = GetInstructionValues(oPart.Instructions("Profile"))

                    '### Get correct color/finish into part db
                    Dim strColor_ForPartDB As String = strColor
                    ' The "Anodized " prefix is stripped only for the color-code lookup; for
                    ' example, "Anodized Bronze" is looked up as "Bronze".
                    If strColor_ForPartDB.StartsWith("Anodized ") Then
                        strColor_ForPartDB = strColor_ForPartDB.Replace("Anodized ", "")
                    End If

                    'add color code
                    Select Case strColor_ForPartDB
                        ' For "Mill", the suffix is the original color text rather than a
                        ' looked-up code.
                        Case "Mill"
                            strExtrusionPartNumber &= "-" & strColor
                        Case Else
                            ' Custom colors use the supplier code, falling back to the color-code
                            ' instruction. If both are empty, the number ends in "-" and
                            ' bNoColorCode keeps it from being applied.
                            If strColor.StartsWith("Custom") Then
                                Dim strSupplierColorCode As String
                                strSupplierColorCode = GetInstructionValues(oPart.Instructions("Supplier Color Code"))
                                If strSupplierColorCode = "" Then
                                    strSupplierColorCode = GetInstructionValues(oPart.Instructions("Milenix Color Code"))
                                End If
                                If strSupplierColorCode = "" Then
                                    bNoColorCode = True
                                End If
                                strExtrusionPartNumber &= "-" & strSupplierColorCode
                            Else
                                strColorCode = GetInstructionValues(oPart.Instructions("Milenix Color Code"))
                                ' A color code already on the part takes precedence, and the
                                ' attribute lookup is the fallback. A lookup result of "#N/A" or
                                ' empty marks the code as missing.
                                If strColorCode = "" Then
                                    '### If ColorCode is not set from color maps in Visual Architecture
                                    '### then look up the color code to use
                                    strColorCode = CommonConstants.PK_LookupAttribute(oWindow, "276", "MilenixColorCode", strColor_ForPartDB, "-")
                                End If
                                If strColorCode = "#N/A" Then
                                    bNoColorCode = True
                                End If
                                If strColorCode = "" Then
                                    bNoColorCode = True
                                End If

                                strExtrusionPartNumber &= "-" & strColorCode
                            End If
                    End Select

                    'add length
                    Dim strPartLength_FractionalInches As String = GetInstructionValues(oPart.Instructions("Part Length (Fractional Inches)"))
                    Dim dblLength As Double

                    'if length ends with " replace it
                    If strPartLength_FractionalInches.EndsWith(Chr(34)) Then
                        strPartLength_FractionalInches = strPartLength_FractionalInches.Replace(Chr(34), "")
                    End If

                    ' Plain numeric lengths are padded to three integer digits and given a fixed
                    ' "-00000" tail; for example, "7.5" becomes "007.5-00000".
                    If IsNumeric(strPartLength_FractionalInches) Then
                        dblLength = CSng(strPartLength_FractionalInches)
                        If dblLength < 10 Then
                            strPartLength_FractionalInches = "00" & strPartLength_FractionalInches
                        ElseIf dblLength < 100 Then
                            strPartLength_FractionalInches = "0" & strPartLength_FractionalInches
                        End If

                        strPartLength_FractionalInches &= "-00000"
                    Else
                        'GET SAME LENGTH AS IN PARTDB
                        Dim dblNewLength As Single = CommonConstants.Frac2Num(strPartLength_FractionalInches)
                        ' A zero or negative result leaves the unparsed fractional text in the
                        ' number as it stands.
                        If dblNewLength > 0 Then
                            dblNewLength = CommonLibrary.GeneralMath.Round(dblNewLength, 0.03125F, CommonLibrary.GeneralMath.RoundDirection.Nearest)
                            strPartLength_FractionalInches = CStr(dblNewLength)

                            'add zeros
                            If dblNewLength < 10 Then
                                strPartLength_FractionalInches = "00" & strPartLength_FractionalInches
                            ElseIf dblNewLength < 100 Then
                                strPartLength_FractionalInches = "0" & strPartLength_FractionalInches
                            End If

                            If strPartLength_FractionalInches.Contains(".") Then
                                strPartLength_FractionalInches = strPartLength_FractionalInches.Replace(".", "-")
                            Else
                                strPartLength_FractionalInches &= "-"
                            End If

                            Select Case strPartLength_FractionalInches.Length
                                Case 4
                                    strPartLength_FractionalInches &= "00000"
                                Case 5
                                    strPartLength_FractionalInches &= "0000"
                                Case 6
                                    strPartLength_FractionalInches &= "000"
                                Case 7
                                    strPartLength_FractionalInches &= "00"
                                Case 8
                                    strPartLength_FractionalInches &= "0"
                            End Select
                        End If

                    End If

                    strExtrusionPartNumber &= "-" & strPartLength_FractionalInches

                    'add tenon type
                    'check if it is a special die or if it should show any tenon type at all
                    If GetInstructionValues(oPart.Instructions("Use Tenon Type")) = "True" Then

                        Dim strFinalTenonType As String = ""

                        ' A mill tenon type set on the part overrides the computed one.
                        Dim strOptionaltenonType As String = GetInstructionValues(oPart.Instructions("Mill Tenon Type"))

                        If strOptionaltenonType.Length > 0 Then
                            strFinalTenonType = strOptionaltenonType
                        Else
                            strFinalTenonType = GetTenonTypeForExtrusionSmartPartNumber(oWindow, oAssembly, oPart)

                        End If

                        ' "None", empty and "T1" add neither a suffix nor a "Tenon Type"
                        ' instruction; any other value is appended and also recorded on the part.
                        If strFinalTenonType <> "None" And strFinalTenonType <> "" And strFinalTenonType <> "T1" Then
                            strExtrusionPartNumber &= "-" & strFinalTenonType

                            AddNewPartInstruction(oPart, "Tenon Type", strFinalTenonType)
                        End If
                    End If
            End Select
        End If

        ' A missing color code blocks this whole step, so the ID stays as it was even though a
        ' number was partly built.
        If strExtrusionPartNumber <> "" And bNoColorCode = False Then

            bothInList = True

            oPart.ID = strExtrusionPartNumber
            Dim prt As CommonLibrary.MultilevelBomPart
            ' Every part in the assembly colored "Mill" gets a "RemoveAssembly" instruction,
            ' except when the user is on the development or test server, where nothing is added.
            For Each prt In oAssembly.Parts
                If GetInstructionValues(prt.Instructions("Color")) = "Mill" Then
                    If CSSharedFunctions.CC_IsUserOnDevServer(oWindow) Or CSSharedFunctions.CC_IsUserOnTestServer(oWindow) Then
                    Else
                        Dim instr As New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                        prt.Instructions.Add(instr)
                    End If
                End If
            Next

            ' Special order and the inventory-method instruction are set only on parts that
            ' received a smart number.
            oPart.SpecialOrder = True
            AddNewPartInstruction(oPart, "Inventory Method", "PTO")

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Adds purchased Extrusions to BOMs from a template.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddPurchasedExtrusionViewInstructions(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal oMillPart As CommonLibrary.MultilevelBomPart, ByVal strUnitDestination As String, ByVal oExtrusionTemplateInstructions As CommonLibrary.MultilevelBomInstructionList)

        ' Instructions are chosen by finish first, then by profile, color and series. The mill
        ' part receives a category only in the mica, custom and "Anodized" branches.
        Dim strProfile As String = GetInstructionValues(oPart.Instructions("Profile"))
        Dim strFinish As String = GetInstructionValues(oPart.Instructions("Finish Type"))
        Dim strColor As String = GetInstructionValues(oPart.Instructions("Color"))
        Dim strPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))
        Dim bCutToLength As Boolean = GetInstructionValues(oExtrusionTemplateInstructions("Cut To Length")) = "True"
        Dim strMaterialType As String = GetInstructionValues(oExtrusionTemplateInstructions("Material Type"))

        Dim strTrackpointProduct As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")
        Dim strTrackpointUnit As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")

        Dim bIsBUAPP As Boolean = strProfile = "BUAPP"

        ' Profile B8814 receives no purchasing instructions.
        If strProfile = "B8814" Then
            Exit Sub
        End If

        ' The color is proper-cased before the attribute lookup, and only an exact "True" result
        ' counts as custom.
        Dim bIsCustomForSiteLine As Boolean = CommonConstants.PK_LookupAttribute(oWindow, "448", StrConv(strColor, VbStrConv.ProperCase), "-", "-") = "True"

        Dim bIsSingleSliding As Boolean = CSSharedFunctions.CC_IsSingleSliding(oWindow)
        Dim bIsDoubleSliding As Boolean = CSSharedFunctions.CC_IsDoubleSliding(oWindow)
        Dim bIsTripleSliding As Boolean = CSSharedFunctions.CC_IsTripleSliding(oWindow)
        Dim bIsQuadSliding As Boolean = CSSharedFunctions.CC_IsQuadSliding(oWindow)

        ' Series tests compare the series name text exactly, so spelling and case must match.
        Dim bIsVistaLuxe As Boolean = oWindow.SeriesName.ToString = "VistaLuxe Collection"

        Dim bIsSlidingVistaLuxe As Boolean = (bIsSingleSliding Or bIsDoubleSliding Or bIsTripleSliding Or bIsQuadSliding) And bIsVistaLuxe

        Select Case strFinish
            Case "70% Fluoropolymer", "Mica 70% Fluoropolymer", "Primed", "Custom", "Polyester", "EPOXY PRIMER", "Baked Enamel", "Fusion Bonded Polyester", "TGIC-Free Polyester", "Sealoxy",
                "Specialty Odd-Tone Paints", "Drylac Superdurable Powder", "Drylac Powder", "Vertical Buyout Extrusions", "Anodized Extrusions", "Sandblast Extrusions", "Special Order Wood Bronze Extrusions",
                "Brushed Finish Extrusions", "1205 Wood Bronze Color", "1205 Wood Bronze Clear"

                Select Case strProfile
                    Case "16289", "16267", "16282", "16268", "16267", "17010", "17011", "47771", "M1301", "B4552", "47778", "D5557", "M1767", "B1062", "B1060", "M1773", "M1873", "RF102", "RF132", "RF133", "B1704", "M1037", "M1255" 'Note: You must update CS Shared Function "BOM_Determine PanExtrusion"  if these profiles change
                        ' For these profiles, a color without "Custom" that is neither mica nor
                        ' flagged custom by the lookup goes to one of two screen-extrusion
                        ' categories, chosen by the screen-supplier check.
                        If Not (strColor.Contains("Custom") Or strFinish = "Mica 70% Fluoropolymer") And Not bIsCustomForSiteLine Then
                            If CSSharedFunctions.CC_ScreenPurchasedFromQuanex(oWindow) Then
                                AddNewPartInstruction(oPart, "2207W - Quanex Aluminum Screen Extrusions", strUnitDestination)
                            Else
                                AddNewPartInstruction(oPart, "2071W - Lineal Aluminum Screen Extrusions", strUnitDestination)
                            End If
                            ' Two series also need the purchasing route code, which is added only
                            ' when absent so repeated calls do not duplicate it.
                            If oWindow.SeriesName = "Latitude Series" Or oWindow.SeriesName = "Windquest Series" Then
                                If Not CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Purchasing") Then
                                    CSSharedFunctions.BOM_AddRouteCodes(oAssembly.Routing, "Bradedor Purchasing", 107, 0, 0)
                                End If
                            End If
                        ElseIf strFinish = "Mica 70% Fluoropolymer" And Not strColor.Contains("Custom") And Not bIsCustomForSiteLine Then
                            AddNewPartInstruction(oPart, "2086W - Mica Aluminum", strUnitDestination)
                            ' The mica category is added to the mill part except in the series
                            ' checked here.
                            If oWindow.SeriesName <> "VistaLuxe Collection" Then
                                AddNewPartInstruction(oMillPart, "2086W - Mica Aluminum", strUnitDestination)
                            End If
                        ElseIf strColor.Contains("Custom") Or bIsCustomForSiteLine Then
                            AddNewPartInstruction(oPart, "2087W - Custom Aluminum", strUnitDestination)
                            AddNewPartInstruction(oMillPart, "2087W - Custom Aluminum", strUnitDestination)
                        End If
                    Case Else
                        Dim bIsVistaLuxePart As Boolean = False
                        ' Complementary products in that series are excluded from the
                        ' series-specific category and fall through to the general rules.
                        Dim bIsSlidingVistaLuxeComplementary As Boolean = oWindow.SeriesName = "VistaLuxe Collection" And CSSharedFunctions.CC_IsComplementaryProducts(oWindow)

                        If oWindow.SeriesName = "VistaLuxe Collection" And Not bIsSlidingVistaLuxeComplementary And Not strColor.Contains("Custom") And Not strFinish = "Mica 70% Fluoropolymer" Then
                            If Not strProfile = "BUAPP" Then
                                bIsVistaLuxePart = True
                            End If
                        End If

                        ' In that series, BUAPP, custom colors and mica finish also use the
                        ' general rules below.
                        If bIsVistaLuxePart Then
                            AddNewPartInstruction(oPart, "2067W - VistaLuxe Lineal Aluminum Extrusions", strUnitDestination)
                        End If

                        If Not bIsVistaLuxePart Then
                            ' A Polyester finish outside the listed profiles and series gets no
                            ' category in this block.
                            If Not strFinish = "Polyester" Then
                                If Not strFinish = "Mica 70% Fluoropolymer" And Not bIsCustomForSiteLine And Not strColor.Contains("Custom") Then
                                    ' Roll-formed material gets the roll-form category even when
                                    ' cut to length. Other material gets the lineal category only
                                    ' when not cut to length, and otherwise gets nothing here.
                                    If Not bCutToLength And Not (strMaterialType = "Roll Formed" And Not strFinish = "Polyester") Then
                                        AddNewPartInstruction(oPart, "2046W - Lineal Aluminum Extrusions", strUnitDestination)
                                    ElseIf (strMaterialType = "Roll Formed" And Not strFinish = "Polyester") Then
                                        AddNewPartInstruction(oPart, "2129W - Roll Form Cladding", strUnitDestination)
                                    End If
                                ElseIf strFinish = "Mica 70% Fluoropolymer" And Not strColor.Contains("Custom") And Not bIsCustomForSiteLine Then
                                    AddNewPartInstruction(oPart, "2086W - Mica Aluminum", strUnitDestination)
                                    If oWindow.SeriesName <> "VistaLuxe Collection" Then
                                        AddNewPartInstruction(oMillPart, "2086W - Mica Aluminum", strUnitDestination)
                                    End If
                                ElseIf strColor.Contains("Custom") Or bIsCustomForSiteLine Then
                                    AddNewPartInstruction(oPart, "2087W - Custom Aluminum", strUnitDestination)
                                    AddNewPartInstruction(oMillPart, "2087W - Custom Aluminum", strUnitDestination)
                                End If
                            End If
                        End If

                        ' This runs after a custom category may have been added above, so
                        ' cut-to-length parts get the cut-to-length category only when no custom
                        ' category is on the part.
                        If bCutToLength Then
                            If Not strFinish = "Anodized" AndAlso oPart.Instructions("2087W - Custom Aluminum") Is Nothing Then
                                AddNewPartInstruction(oPart, "2022W - Cut To Length Aluminum", strUnitDestination)
                            End If
                        End If
                End Select
            Case "Anodized"
                ' The anodized category carries "Anodized" on the part and "Mill" on the mill
                ' part. The mill entry is skipped in the checked series, or when the mill part is
                ' the same object as the part, so a part passed as its own mill part gets one
                ' entry.
                AddNewPartInstruction(oPart, "2023W - Anodized Aluminum", "Anodized")
                If oWindow.SeriesName <> "VistaLuxe Collection" And Not oPart Is oMillPart Then
                    If Not oPart Is oMillPart Then
                        AddNewPartInstruction(oMillPart, "2023W - Anodized Aluminum", "Mill")
                    End If
                End If
            Case "Vendor Finish"
                ' Vendor finish assigns a category only to profile B1704 with a non-custom color
                ' that is not cut to length; finishes not listed in any case add nothing.
                If Not strColor.Contains("Custom") And strProfile = "B1704" Then
                    If Not bCutToLength Then
                        AddNewPartInstruction(oPart, "2046W - Lineal Aluminum Extrusions", strUnitDestination)
                    End If
                End If

        End Select

    End Sub

#End Region

End Class
