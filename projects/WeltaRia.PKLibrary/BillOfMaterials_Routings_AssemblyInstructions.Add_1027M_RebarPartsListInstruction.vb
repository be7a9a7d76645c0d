' Attaches routing and cut-list instructions to parts and assemblies of a window's multilevel bill
' of materials, picking destination carts, saw lists and sort keys for folding door assembly
' schedules. Each method reads existing instructions by name (Part Class, Mull Type, Part
' Orientation, Profile and so on). It then derives a value from the series, the assembly name and
' the part description, and adds a named MultilevelBomInstruction to the part. Later checks in a
' method overwrite earlier ones, so the last matching rule wins. Several methods then call shared
' helpers and copy the top-level Unit's Product Sequence to the assembly when it has none.
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.Interface

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region " Unit Labels And Cut Lists "

#Region " Add Cut List Instructions "

    ''' <summary>
    ''' Builds the 1027M saw list entry for one part, then adds the saw setup cut length instruction
    ''' and, when possible, the assembly's Product Sequence.
    ''' </summary>
    Private Sub Add_1027M_RebarPartsListInstruction(oWindow As AWindow, oAssembly As MultilevelBom, oPart As MultilevelBomPart)
        ' In Latitude Series windows, only parts described as Steel Mull Reinforcement get this
        ' instruction; every other part leaves the method with nothing added.
        If oWindow.SeriesName.ToString() = "Latitude Series" And Not oPart.Description.Contains("Steel Mull Reinforcement") Then
            Exit Sub
        End If
        Dim bIsThisAFieldMull As Boolean = False
        If (oWindow.SeriesName.ToString() = "Windquest Series" And oAssembly.Name.Contains("Mull") AndAlso oAssembly.Instructions("Mull Type") IsNot Nothing) Then
            If (oAssembly.Instructions("Mull Type").Value = "FieldMull") Then bIsThisAFieldMull = True
        End If

        '1027M - Pistorias Saw Parts List
        Dim oInstruction As New MultilevelBomInstruction("1027M - Pistorias Saw Parts List", "")
        ' The value starts empty and each following rule may replace it. The order is cart name,
        ' then the single hung or slider frame override, then the mull rules, then the description
        ' fallback.
        If (oAssembly.Instructions("Cart Name") IsNot Nothing) Then
            oInstruction.Value = oAssembly.Instructions("Cart Name").Value
        End If

        ' For a Frame assembly on a SingleHung or SingleSlider product, "Frame Meeting Rail"
        ' replaces any Cart Name copied above.
        If (oAssembly.Name = "Frame") And (oWindow.ProductType.ToString() = "SingleHung" Or oWindow.ProductType.ToString() = "SingleSlider") Then
            oInstruction.Value = "Frame Meeting Rail"
        End If
        ' Mull rules run last among the routing rules, so they win over the cart name and the
        ' frame override. A FieldMull goes to the loose kit, mull steel goes to the production
        ' line chosen by GetProductionLine_Wrapping_Vinyl, and other mull parts go to "Mull
        ' Rebar".
        If oAssembly.Name.Contains("Mull") And (oAssembly.Instructions("Mull Type") IsNot Nothing) Then
            'Mulls that are FieldMulls are Loose and should go through the Loose Reinforcement cart
            If (oAssembly.Instructions("Mull Type").Value = "FieldMull") Then
                oInstruction.Value = "Loose Mull Kit Component"
            Else
                If (oPart.Description.Contains("Steel Mull Reinforcement") Or oPart.Description.Contains("Structural Mull Rebar")) Then
                    oInstruction.Value = GetProductionLine_Wrapping_Vinyl(oWindow.ParentCommon)
                Else
                    oInstruction.Value = "Mull Rebar"
                End If
            End If
        End If

        ' If no rule produced a value, the part description is used, so the instruction is never
        ' added with an empty value.
        If oInstruction.Value.Length = 0 Then
            oInstruction.Value = oPart.Description
        End If

        oPart.Instructions.Add(oInstruction)
        ' The saw setup instruction is added only after the list instruction is on the part.
        Call AddRebarSawSetupCutLenghtInstruction(oWindow, oAssembly, oPart)

        ' add product sequence instruction
        If ((oAssembly.Instructions("Product Sequence") Is Nothing) AndAlso (Not oWindow.MultiLevelBOM Is Nothing) AndAlso
        (CType(oWindow.MultiLevelBOM, ArrayList).Count > 0) AndAlso (oWindow.MultiLevelBOM(0).Name = "Unit") AndAlso
        (Not oWindow.MultiLevelBOM(0).Instructions("Product Sequence") Is Nothing)) Then
            ' The Product Sequence is copied only when the assembly has none, the window's BOM
            ' list is non-empty, its first entry is named Unit, and that entry carries a Product
            ' Sequence.
            Call AddNewAssemblyInstruction(oAssembly, "Product Sequence", oWindow.MultiLevelBOM(0).Instructions("Product Sequence").Value)
        End If
    End Sub

    ''' <summary>
    ''' Adds the 1287M cart list (always the part description) and the 1150M cut list (routed by
    ''' assembly and description). It then adds saw setup and Product Sequence as the 1027M method
    ''' does, plus a rounded fractional cut length.
    ''' </summary>
    Private Sub Add_1147M_SteelSawPartsListInstruction(oWindow As AWindow, oAssembly As MultilevelBom, oPart As MultilevelBomPart)
        ' Fastener parts and IDs starting with 56015 leave before anything is added.
        If GetInstructionValues(oPart.Instructions("Part Class")) = "Fasteners" Then Exit Sub
        If oPart.ID.StartsWith("56015") Then Exit Sub

        '1150M - Cut Parts List
        Dim oCutList As New MultilevelBomInstruction("1150M - Cut Parts List", oPart.Description)
        ' The cart list keeps the raw description and is added before the cut list value is
        ' decided.
        Dim oScanList As New MultilevelBomInstruction("1287M - Cut Parts Cart List", oPart.Description)
        oPart.Instructions.Add(oScanList)

        ' Assembly name picks the first value; for example, a "Mull Reinforcement" part in a Frame
        ' assembly gets "Mull Reinforcement", not "Frame Reinforcement".
        If (oAssembly.Name.Contains("Frame")) Then
            oCutList.Value = "Frame Reinforcement"
            If (oPart.Description.Contains("Mull Reinforcement")) Then
                oCutList.Value = "Mull Reinforcement"
            End If
        ElseIf (oAssembly.Name.Contains("Mull")) Then
            oCutList.Value = "Mull Reinforcement"
        ElseIf (oAssembly.Name.Contains("Sash") Or oAssembly.Name.Contains("Panel")) Then
            If (Not oPart.Description.Contains("Kick Panel")) Then
                oCutList.Value = "Sash Reinforcement"
            Else
                oCutList.Value = "Kick Panel Reinforcement"
            End If
        End If

        ' An Aluminum Sill description overrides the assembly-based value, but the mull rules
        ' below can still override it in turn.
        If oPart.Description.Contains("Aluminum Sill") Then
            oCutList.Value = "Aluminum Sill"
        End If
        ' Same mull routing as the 1027M method; a FieldMull assembly sends every part to "Loose
        ' Mull Kit Component" whatever matched above.
        If oAssembly.Name.Contains("Mull") And (oAssembly.Instructions("Mull Type") IsNot Nothing) Then
            'Mulls that are FieldMulls are Loose and should go through the Loose Reinforcement cart
            If (oAssembly.Instructions("Mull Type").Value = "FieldMull") Then
                oCutList.Value = "Loose Mull Kit Component"
            Else
                If (oPart.Description.Contains("Steel Mull Reinforcement") Or oPart.Description.Contains("Structural Mull Rebar")) Then
                    oCutList.Value = GetProductionLine_Wrapping_Vinyl(oWindow.ParentCommon)
                Else
                    oCutList.Value = "Mull Rebar"
                End If
            End If
        End If

        ' Assemblies matching none of the names fall back to the part description.
        If oCutList.Value.Length = 0 Then
            oCutList.Value = oPart.Description
        End If

        oPart.Instructions.Add(oCutList)
        Call AddRebarSawSetupCutLenghtInstruction(oWindow, oAssembly, oPart)

        ' add product sequence instruction
        If ((oAssembly.Instructions("Product Sequence") Is Nothing) AndAlso (Not oWindow.MultiLevelBOM Is Nothing) AndAlso
        (CType(oWindow.MultiLevelBOM, ArrayList).Count > 0) AndAlso (oWindow.MultiLevelBOM(0).Name = "Unit") AndAlso
        (Not oWindow.MultiLevelBOM(0).Instructions("Product Sequence") Is Nothing)) Then
            Call AddNewAssemblyInstruction(oAssembly, "Product Sequence", oWindow.MultiLevelBOM(0).Instructions("Product Sequence").Value)
        End If

        'Steel Saw does not like a cut length that ends with 1-2 digits after the decimal.
        If oPart.ID.StartsWith("251886") Then Exit Sub
        ' Parts with IDs starting 251886 leave before this point, after the cut list, saw setup
        ' and Product Sequence have already been handled.
        Dim strCutLength As String = ""
        Dim strFinalCutLengthFraction As String = ""
        strCutLength = GetInstructionValues(oPart.Instructions("Cut Length (Fractional Inches)"))
        ' The fractional instruction only gates the work; the number itself comes from the numeric
        ' Cut Length. For example, 35.53 times 16 is 568.48, nearest 568, giving 35.5 before
        ' Num2Frac formats it.
        If strCutLength <> "" Then
            Dim sngCutLength As Single = GetInstructionValues_Numeric(oPart.Instructions("Cut Length"))
            strFinalCutLengthFraction = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(CDbl(sngCutLength), 1 / 16, GeneralMath.RoundDirection.Nearest))
        End If
        ' An existing rounded instruction is kept as is. When the fractional cut length is
        ' missing, the instruction is still added here, with an empty value.
        If oPart.Instructions("Cut Length (Rounded) (Fractional Inches)") Is Nothing Then
            'Saw only reads fractional inches due to a limit on the template.
            AddNewPartInstruction(oPart, "Cut Length (Rounded) (Fractional Inches)", strFinalCutLengthFraction)
        End If
    End Sub

    ''' <summary>
    ''' Puts screen frame parts on both the cut list and the cart list under their orientation,
    ''' defaulting to "Horizontal" when the part has no Part Orientation.
    ''' </summary>
    Private Sub Add_1148M_ScreenFramePartsListInstruction(oWindow As AWindow, oAssembly As MultilevelBom, oPart As MultilevelBomPart)
        Dim oScanList As MultilevelBomInstruction
        Dim oCutList As MultilevelBomInstruction

        Dim strOrientation As String = "Horizontal"
        If (oPart.Instructions("Part Orientation") IsNot Nothing) Then strOrientation = oPart.Instructions("Part Orientation").Value

        oCutList = New MultilevelBomInstruction("1150M - Cut Parts List", strOrientation)
        oPart.Instructions.Add(oCutList)
        oScanList = New MultilevelBomInstruction("1287M - Cut Parts Cart List", strOrientation)
        oPart.Instructions.Add(oScanList)
    End Sub

    ''' <summary>
    ''' Routes every part of a screen assembly either to the loose screen list at the Shipping Dock
    ''' or to the screen list destination from GetPartCutListDestinationValue.
    ''' </summary>
    Private Sub Add_1005M_ScreenPartsListInstruction(oWindow As AWindow, oAssembly As MultilevelBom)
        Dim strAccessoriesScreens As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen(s) Applied")
        Dim strUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type")
        Dim strScreenColor As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Color", True)

        Dim oPartsScanList As New MultilevelBomInstruction("1005M - Screen Parts List")

        For Each oPart As MultilevelBomPart In oAssembly.Parts
            ' Any Screen(s) Applied value containing "No", a component back-order, or a Screen
            ' Only unit sends the parts loose. Otherwise they follow the normal destination.
            If strAccessoriesScreens.Contains("No") Or strAccessoriesScreens = "Component Back-Order" Or strUnitType = "Screen Only" Then
                oPartsScanList.Name = "1068M - Loose Screen Parts List"
                oPartsScanList.Value = "Shipping Dock"
            Else
                oPartsScanList.Name = "1005M - Screen Parts List"
                oPartsScanList.Value = GetPartCutListDestinationValue(oWindow, oAssembly, "Screen Parts List")
            End If

            ' Screen Specialty Coating
            If CC_IsScreenCoatedInManawa(oWindow) Then oPartsScanList.Value &= " - Coated Screens"

            ' Nothing is added when the destination lookup returns empty and no coating suffix
            ' applies.
            If oPartsScanList.Value <> "" Then oPart.Instructions.Add(oPartsScanList)
        Next
    End Sub

    ''' <summary>
    ''' Only parts whose ID contains 9824 or 9828 get spread mull ladder instructions: the assembly
    ''' name, a hoist group and a sort key.
    ''' </summary>
    Private Sub Add_1069W_SpreadMull_LaddersPartList(oWindow As AWindow, oAssembly As MultilevelBom, oPart As MultilevelBomPart)
        If oPart.ID.Contains("9824") Or oPart.ID.Contains("9828") Then
            Dim oTruss_Cart As New MultilevelBomInstruction("1069W - Spread Mull Ladders Part List", oAssembly.Name)
            oPart.Instructions.Add(oTruss_Cart)

            ' Undescribed parts default to group "90 - Misc" and key "90". The named groups use
            ' keys "0010" to "0040", which sort before "90" both as text and as numbers.
            Dim sHoistType As String = "90 - Misc"
            Dim sSort As String = "90"

            If oPart.Description.Contains("Spread Mull Sides") Then
                sHoistType = "10 - Sides"
                sSort = "0010"
            ElseIf oPart.Description.Contains("Spread Mull Filler Blocks") Then
                sHoistType = "20 - Fillers"
                sSort = "0020"
            ElseIf oPart.Description.Contains("Spread Mull End Cap Blocks") Then
                sHoistType = "30 - End Caps"
                sSort = "0030"
            ElseIf oPart.Description.Contains("Spread Mull Spacer Blocks") Then
                sHoistType = "40 - Spacers"
                sSort = "0040"
            End If

            Dim oTruss_Cart_Hoist As New MultilevelBomInstruction("1069W - Spread Mull Ladders Part List", sHoistType)

            If oPart.Instructions(oTruss_Cart_Hoist.Name) Is Nothing Then
                oPart.Instructions.Add(oTruss_Cart_Hoist)
            End If

            'sort parts 
            Dim oSort_instruction As New MultilevelBomInstruction("Sort Parts", sSort)
            ' A Sort Parts instruction already on the part is left untouched.
            If (oPart.Instructions(oSort_instruction.Name) Is Nothing) Then
                oPart.Instructions.Add(oSort_instruction)
            End If
        End If
    End Sub

#End Region

#Region " Add Assembly Schedule "

    ''' <summary>
    ''' Gives folding door frame parts schedule rows grouped by head, left and right sides, and
    ''' places installation clips just after the jamb they attach to.
    ''' </summary>
    Private Sub Add_1076W_FoldingDoorFrameAssemblySchedule(oWindow As AWindow, oAssembly As MultilevelBom)
        ' Row bases are 100, 200 and 300; extension jambs shift them by 50, casings by 60 and
        ' screens by 70. So an extension jamb's head parts get 150, 151, 152 in part order.
        Dim sngHeadRow As Single = 100
        Dim sngLeftSideRow As Single = 200
        Dim sngRightSideRow As Single = 300
        If oAssembly.Name.Contains("Extension Jamb") Then
            sngHeadRow += 50
            sngLeftSideRow += 50
            sngRightSideRow += 50
        ElseIf oAssembly.Name = "Exterior Casing/Accessories" Or oAssembly.Name = "Interior Casing/Accessories" Then
            sngHeadRow += 60
            sngLeftSideRow += 60
            sngRightSideRow += 60
        ElseIf oAssembly.Name = "Screen" Then
            sngHeadRow += 70
            sngLeftSideRow += 70
            sngRightSideRow += 70
        End If
        For Each oPart As MultilevelBomPart In oAssembly.Parts
            ' Ship-loose parts in the exterior casing assembly get no instruction at all.
            If oAssembly.Name = "Exterior Casing/Accessories" AndAlso GetInstructionValues(oPart.Instructions("Ship Loose")) = "Yes" Then
            Else
                Dim oInstruction As MultilevelBomInstruction
                Dim strPartClass As String = ""
                Dim strPartOrientation As String = ""
                Dim strPartType As String = ""
                Dim strAppliedTo As String = ""
                If oPart.Instructions("Part Class") IsNot Nothing Then strPartClass = oPart.Instructions("Part Class").Value
                If oPart.Instructions("Part Type") IsNot Nothing Then strPartType = oPart.Instructions("Part Type").Value
                If oPart.Instructions("Part Orientation") IsNot Nothing Then strPartOrientation = oPart.Instructions("Part Orientation").Value
                If oPart.Instructions("Applied To") IsNot Nothing Then strAppliedTo = oPart.Instructions("Applied To").Value
                oInstruction = New MultilevelBomInstruction("1076W - Folding Door Frame Assembly Schedule", strPartType)
                If strPartType <> "Installation Clip" Then
                    ' Head is tested before Left and Right, so a part whose orientation or Applied
                    ' To mentions Head is scheduled as head even if it also mentions a side.
                    If strPartOrientation.Contains("Head") Or strAppliedTo.Contains("Head") Then
                        oPart.Instructions.Add(oInstruction)
                        AddNewPartInstruction(oPart, "Sort Parts", CStr(sngHeadRow))
                        sngHeadRow += 1
                        AddNewPartInstruction(oPart, "Part Type Sort", "Head")
                    ElseIf strPartOrientation.Contains("Left") Or strAppliedTo.Contains("Left") Then
                        oPart.Instructions.Add(oInstruction)
                        AddNewPartInstruction(oPart, "Sort Parts", CStr(sngLeftSideRow))
                        sngLeftSideRow += 1
                        AddNewPartInstruction(oPart, "Part Type Sort", "Left")
                    ElseIf (strPartOrientation.Contains("Right") Or strAppliedTo.Contains("Right")) Then
                        oPart.Instructions.Add(oInstruction)
                        AddNewPartInstruction(oPart, "Sort Parts", CStr(sngRightSideRow))
                        sngRightSideRow += 1
                        AddNewPartInstruction(oPart, "Part Type Sort", "Right")
                    ElseIf oAssembly.Name = "Screen" Then
                        oPart.Instructions.Add(oInstruction)
                        AddNewPartInstruction(oPart, "Sort Parts", CStr(sngRightSideRow))
                        sngRightSideRow += 1
                        AddNewPartInstruction(oPart, "Part Type Sort", "Screen")
                    End If
                ElseIf strPartType = "Installation Clip" Then
                    ' A clip matches only parts that already carry a numeric Sort Parts value, so
                    ' its jamb must have been numbered earlier in this loop or before this call.
                    ' Otherwise the clip is left unscheduled.
                    For Each oHomeJambPart As MultilevelBomPart In oAssembly.Parts
                        If oHomeJambPart.Instructions("Part Type") IsNot Nothing And oHomeJambPart.Instructions("Sort Parts") IsNot Nothing Then
                            If IsNumeric(oHomeJambPart.Instructions("Sort Parts").Value) Then
                                ' Adding 0.01 places the clip directly after its jamb, e.g. head
                                ' jamb row 100 gives the clip 100.01. The search stops at the
                                ' first matching jamb.
                                Dim sngSortPartAdd As Single = CDbl(oHomeJambPart.Instructions("Sort Parts").Value) + 0.01
                                Select Case strAppliedTo
                                    Case "Head Jamb"
                                        If oHomeJambPart.Instructions("Part Type").Value = "Head Jamb" Then
                                            oPart.Instructions.Add(oInstruction)
                                            AddNewPartInstruction(oPart, "Sort Parts", CStr(sngSortPartAdd))
                                            AddNewPartInstruction(oPart, "Part Type Sort", "Head")
                                            Exit For
                                        End If
                                    Case "Left Jamb"
                                        If (oHomeJambPart.Description.Contains("Left") And oHomeJambPart.Instructions("Part Type").Value = "Side Jamb") Then
                                            oPart.Instructions.Add(oInstruction)
                                            AddNewPartInstruction(oPart, "Sort Parts", CStr(sngSortPartAdd))
                                            AddNewPartInstruction(oPart, "Part Type Sort", "Left")
                                            Exit For
                                        End If
                                    Case "Right Jamb"
                                        If (oHomeJambPart.Description.Contains("Right") And oHomeJambPart.Instructions("Part Type").Value = "Side Jamb") Then
                                            oPart.Instructions.Add(oInstruction)
                                            AddNewPartInstruction(oPart, "Sort Parts", CStr(sngSortPartAdd))
                                            AddNewPartInstruction(oPart, "Part Type Sort", "Right")
                                            Exit For
                                        End If
                                End Select
                            End If
                        End If
                    Next
                    ' The quantity is appended to the clip's description whether or not a jamb was
                    ' matched, e.g. "Installation Clip (4)".
                    If Not oPart.Instructions("Quantity") Is Nothing Then
                        oPart.Description += " (" & oPart.Instructions("Quantity").Value & ")"
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds the folding door sill schedule to parts that have a Part Type, valued with the series
    ''' name minus " Series" (for example "Windquest Series" becomes "Windquest"). It also sets a
    ''' Sort Parts key from the profile or description.
    ''' </summary>
    Private Sub Add_1075W_FoldingDoorSillAssemblySchedule(oWindow As AWindow, oPart As MultilevelBomPart)
        If oPart.Instructions("Part Type") IsNot Nothing Then
            Dim strSeriesName As String = oWindow.SeriesName
            If strSeriesName.Contains(" Series") Then
                strSeriesName = strSeriesName.Replace(" Series", "")
            End If
            Dim oInstruction As New MultilevelBomInstruction("1075W - Folding Door Sill Assembly Schedule", strSeriesName)
            oPart.Instructions.Add(oInstruction)
            Dim sngSortBy As Single = 0
            If oPart.Instructions("Profile") IsNot Nothing Then
                'Sort parts by most commonly used species on a Folding Door Sill First.
                Dim strProfile As String = oPart.Instructions("Profile").Value
                ' Known profiles take fixed keys, and description-only parts fill the gaps between
                ' them. For example, the right weep end plug (3.3) and the left (4.4) fall between
                ' profiles 2.2 and 6.6.
                If strProfile = "2584" Then
                    sngSortBy = 1.1
                ElseIf strProfile = "B1010" Then
                    sngSortBy = 2.2
                ElseIf strProfile = "B5612" Then
                    sngSortBy = 6.6
                ElseIf strProfile = "B1016" Then
                    sngSortBy = 8.8
                ElseIf strProfile = "B1018" Then
                    sngSortBy = 9.9
                ElseIf strProfile = "B5613" Then
                    sngSortBy = 10.1
                ElseIf strProfile = "BU703" Then
                    sngSortBy = 11.1
                ElseIf strProfile = "2579" Then
                    sngSortBy = 12.1
                ElseIf strProfile = "2597" Then
                    sngSortBy = 14.1
                ElseIf strProfile = "B5089" Then
                    sngSortBy = 15.1

                ElseIf strProfile = "2576" OrElse strProfile = "2578" Then
                    sngSortBy = 20.1

                ElseIf strProfile = "BU702" Then
                    sngSortBy = 25

                ElseIf strProfile = "2588" Then
                    sngSortBy = 40

                ElseIf strProfile = "2585" OrElse strProfile = "2591" Then
                    sngSortBy = 45

                ElseIf strProfile = "2590" OrElse strProfile = "2594" Then
                    sngSortBy = 50

                ElseIf strProfile = "2595" Then
                    sngSortBy = 55

                    'Do not know profile, sort part by description.
                ElseIf oPart.Description = "End Plug Weep Sill Base Left" Then
                    sngSortBy = 4.4
                ElseIf oPart.Description = "End Plug Weep Sill Base Right" Then
                    sngSortBy = 3.3
                ElseIf oPart.Description = "Nosing End Cap" Then
                    sngSortBy = 5.5
                ElseIf oPart.Description.Contains("Strike Plate") Then
                    sngSortBy = 7.7
                ElseIf oPart.Description = "End Cap Sill Nosing" Then
                    sngSortBy = 13.1
                ElseIf oPart.Description = "Bottom Pivot Filler Block" Then
                    sngSortBy = 16.1

                    'Do not know profile or description, sort parts to the bottom.
                Else
                    ' A profile matching neither a known code nor a known description sorts to
                    ' 100.
                    sngSortBy = 100
                End If

            Else
                'Parts with no profile, sort to the bottom.
                sngSortBy = 100
                'Exceptions sort parts under the listed part type.
                If oPart.Instructions("Part Type").Value = "Bottom Pivot Filler Block" Then
                    ' Part Type is known to be present here; Bottom Pivot Filler Blocks without a
                    ' profile sort at 200, below every other unprofiled part.
                    sngSortBy = 200
                End If
            End If
            AddNewPartInstruction(oPart, "Sort Parts", CStr(sngSortBy))
            If Not oPart.Instructions("Part Length (Fractional Inches)") Is Nothing Then
                ' The description gets the part length as returned by
                ' GetFractionalFeetValueFromFactionalInches for the fractional inches value.
                oPart.Description += " " & GetFractionalFeetValueFromFactionalInches(oPart.Instructions("Part Length (Fractional Inches)").Value)
            End If
        End If
    End Sub

#End Region

#End Region

End Class
