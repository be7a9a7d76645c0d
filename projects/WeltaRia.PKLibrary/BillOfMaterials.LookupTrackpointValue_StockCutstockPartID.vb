' Resolves inventory part codes for multilevel BOM parts. Each lookup reads the part's
' instructions, queries a library table through LibraryObject, and writes its results back onto
' the part as instructions. The cutstock, lumber and blank lookups switch the species to "FSC"
' when the first window's "Species-Finish-Color" question has an "FSC Unit" value other than "No".
' The cutstock lookup writes "Grade" and "Cutstock Nominal Thickness" instructions. The lumber
' lookup later reads "Grade", so running the cutstock lookup first on a part changes which lumber
' row matches. A separate routine adds placeholder order-number instructions to parent window
' assembly entries.
Imports WeltaRia.Interface
Imports WeltaRia.WindowClassLibrary
Imports TormeVex

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Trackpoint Methods"

    ''' <summary>
    ''' Returns the "Code" of the first matching cutstock row, or the text "MakeToOrderCutstockPart"
    ''' when no row matches. It also writes length, width, grade, nominal thickness, allocation and
    ''' inventory-method instructions onto oPart, so calling it changes the part as well as
    ''' returning a value.
    ''' </summary>
    Private Function LookupTrackpointValue_StockCutstockPartID(ByVal Common As VSACommon, ByVal oPart As MultilevelBomPart) As String
        Dim bIsFenvalor As Boolean
        Dim ReturnValue As String
        Dim NewPartID As String
        Dim NewPartID_Len As Single
        Dim NewPartID_Wid As Single
        Dim Max_Length As Single
        Dim Max_Width As Single
        Dim Max_Thickness As Single
        Dim Min_Length As Single
        Dim Min_Width As Single
        Dim Min_Thickness As Single
        Dim strGrade As Integer
        Dim part_grade As Single
        Dim dtCutstockParts As DataTable
        Dim drCutstockPart As DataRow = Nothing

        Dim CutstockClass As String
        Dim CutstockSpecies As String
        Dim CutstockTemplate As String
        Dim CutstockType As String
        Dim InventoryMethod As String
        Dim bUseNewCutstockLogic As Boolean
        Dim bIsFSC As Boolean
        Dim sFSC As String
        Dim sAllocatePercentage As String

        ' Sentinel value that stays in place unless a library row is found. The make-to-order
        ' branch near the end is chosen by comparing against this exact text.
        ReturnValue = "MakeToOrderCutstockPart"
        CutstockClass = ""
        ' Species falls back to "Pine" when the part has no "Cutstock Species" instruction. Grade,
        ' thickness, width and length fall back to zero.
        CutstockSpecies = "Pine"
        CutstockTemplate = ""
        CutstockType = ""
        strGrade = 0
        part_grade = 0
        Min_Thickness = 0
        Min_Width = 0
        Max_Length = 0
        sAllocatePercentage = ""

        bUseNewCutstockLogic = False

        ' A missing instruction leaves the default in place. So does a non-numeric one on the
        ' numeric reads below, because the IsNumeric test short-circuits before the conversion.
        If oPart.Instructions("Cutstock Class") IsNot Nothing Then CutstockClass = oPart.Instructions("Cutstock Class").Value
        If oPart.Instructions("Cutstock Species") IsNot Nothing Then CutstockSpecies = oPart.Instructions("Cutstock Species").Value
        If oPart.Instructions("Cutstock Grade") IsNot Nothing AndAlso IsNumeric(oPart.Instructions("Cutstock Grade").Value) Then strGrade = CInt(oPart.Instructions("Cutstock Grade").Value)
        If oPart.Instructions("Cutstock Thickness") IsNot Nothing AndAlso IsNumeric(oPart.Instructions("Cutstock Thickness").Value) Then Min_Thickness = CSng(oPart.Instructions("Cutstock Thickness").Value)
        If oPart.Instructions("Cutstock Width") IsNot Nothing AndAlso IsNumeric(oPart.Instructions("Cutstock Width").Value) Then Min_Width = CSng(oPart.Instructions("Cutstock Width").Value)
        If oPart.Instructions("Cut Length") IsNot Nothing AndAlso IsNumeric(oPart.Instructions("Cut Length").Value) Then Max_Length = CSng(oPart.Instructions("Cut Length").Value)

        ' Starts as make-to-stock and becomes "MTO" only when no cutstock code was resolved.
        InventoryMethod = "MTS"
        CutstockTemplate = GetInstructionValues(oPart.Instructions("Cutstock Template"))
        CutstockType = GetInstructionValues(oPart.Instructions("Cutstock Type"))

        'Veneer
        If (CutstockClass = "LVL") And (CutstockSpecies = "-") Then
            ' Only LVL with a "-" species is forced to Pine. The veneer test below is skipped in
            ' that case.
            CutstockSpecies = "Pine"
        ElseIf CutstockType.Contains("Veneer") Then
            ' Any "Cutstock Type" containing "Veneer" overrides whatever class the instruction
            ' gave.
            CutstockClass = "Veneer"
            If CutstockTemplate = "CT122" Then
                ' Only the CT122 template turns this flag on, and only for veneer types.
                bUseNewCutstockLogic = True
            End If
        End If

        ''For window cutstock thickness and width need flipped orientation
        bIsFenvalor = CC_IsFenvalor(Common.Windows(0))

        'Add "Finished Species" logic
        sFSC = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "FSC Unit", True, "")
        ' Any non-empty answer other than "No" counts as FSC. It replaces both the parsed species
        ' and the Pine default.
        If sFSC.Length > 0 AndAlso sFSC <> "No" Then
            CutstockSpecies = "FSC"
        End If

        ' Only the presence of the instruction is tested, not its value. This function adds the
        ' same instruction at its end for make-to-order parts.
        If oPart.Instructions("Flip Dimensions For Lookup") IsNot Nothing Then
            'Flip Windows Cutstock Thickness and Width
            Dim wtemp As Single
            Dim ttemp As Single
            wtemp = Min_Width
            ttemp = Min_Thickness
            Min_Width = ttemp
            Min_Thickness = wtemp
        End If

        Max_Thickness = 999
        Max_Width = 999

        NewPartID_Len = 0
        NewPartID_Wid = 0
        Min_Length = 0
        part_grade = 0

        ' The template was needed only for the veneer check above, so it is cleared before the
        ' search.
        CutstockTemplate = ""
        NewPartID = ""
        sAllocatePercentage = ""

        Dim Search_Len As Single
        Dim Search_Thk As Single
        ' The default search window is the width and thickness plus a quarter inch. For example,
        ' width 2.5 and thickness 1.25 give Search_Len 2.75 and Search_Thk 1.5. When the flip was
        ' applied, these are the swapped values.
        Search_Len = Min_Width + 0.25
        Search_Thk = Min_Thickness + 0.25
        ' Laminated, fingerjoint and veneer classes ignore the part's size and use a fixed 10 by 5
        ' window. Edge-glued classes use 48 by 5.
        If (CutstockClass = "LVL") Or (CutstockClass = "Fingerjoint") Or (CutstockClass = "Veneer") Then
            Search_Len = 10
            Search_Thk = 5
        ElseIf CutstockClass = "Edgeglued" Or (CutstockClass = "Edgeglued Fingerjoint") Then
            Search_Len = 48
            Search_Thk = 5
        End If
        ' Max_Length carries the part's cut length, or zero when "Cut Length" was missing or
        ' non-numeric.
        dtCutstockParts = BOM_GetCutstockParts(LibraryObject, CutstockClass, CutstockSpecies, strGrade, Max_Length, Min_Width, Min_Thickness, Search_Len, Search_Thk)
        If dtCutstockParts IsNot Nothing Then 'if part was found in the BOM
            If dtCutstockParts.Rows.Count > 0 Then
                ' Only the first row is used, in whatever order the query returns rows.
                drCutstockPart = dtCutstockParts.Rows(0)
                ReturnValue = drCutstockPart("Code").ToString
                NewPartID_Len = CSng(drCutstockPart("Part Length"))
                ' The stock row's width and thickness replace the requested ones. The nominal
                ' thickness fallback below is then computed from the stock size rather than the
                ' part size.
                Min_Width = CSng(drCutstockPart("Width"))
                Min_Thickness = CSng(drCutstockPart("Thickness"))
                part_grade = CSng(drCutstockPart("Grade"))
                sAllocatePercentage = drCutstockPart("Allocate Percentage").ToString
                bIsFSC = True

                If bIsFSC = False AndAlso bUseNewCutstockLogic = True Then
                    ReturnValue = "MakeToOrderCutstockPart"
                    If oPart.Instructions("Part Length") IsNot Nothing Then
                        oPart.Instructions("Part Length").Value = Format(Max_Length)
                    ElseIf oPart.Instructions("Part Length") Is Nothing Then
                        AddNewPartInstruction(oPart, "Part Length", Format(Max_Length))
                    End If
                    If oPart.Instructions("Part Length (Fractional Inches)") IsNot Nothing And oPart.Instructions("Cut Length (Fractional Inches)") IsNot Nothing Then
                        oPart.Instructions("Part Length (Fractional Inches)").Value = oPart.Instructions("Cut Length (Fractional Inches)").Value
                    ElseIf oPart.Instructions("Part Length (Fractional Inches)") Is Nothing And oPart.Instructions("Cut Length (Fractional Inches)") IsNot Nothing Then
                        AddNewPartInstruction(oPart, "Part Length (Fractional Inches)", oPart.Instructions("Cut Length (Fractional Inches)").Value)
                    End If
                Else
                    ' For a matched stock part, length, width and grade come from the library row,
                    ' not from the part's own cut size.
                    AddNewPartInstruction(oPart, "Part Length", CStr(NewPartID_Len))
                    AddNewPartInstruction(oPart, "Part Width", CStr(Min_Width))
                    AddNewPartInstruction(oPart, "Grade", CStr(part_grade))

                    ' A non-null "Profile" column becomes the nominal thickness, updating an
                    ' existing instruction or adding one. Otherwise the nominal thickness is
                    ' derived from the stock thickness and species.
                    If IsDBNull(drCutstockPart("Profile")) = False Then
                        If oPart.Instructions("Cutstock Nominal Thickness") IsNot Nothing Then
                            oPart.Instructions("Cutstock Nominal Thickness").Value = CStr(drCutstockPart("Profile"))
                        Else
                            AddNewPartInstruction(oPart, "Cutstock Nominal Thickness", CStr(drCutstockPart("Profile")))
                        End If
                    Else
                        AddNewPartInstruction(oPart, "Cutstock Nominal Thickness", GetCutstockNominalThickness(Min_Thickness, CutstockSpecies))
                    End If
                    ' The allocation percentage is copied as text. A DBNull column gives an empty
                    ' string.
                    AddNewPartInstruction(oPart, "Allocate Percentage", sAllocatePercentage)
                End If

                If ReturnValue = "MakeToOrderCutstockPart" Then
                    If oPart.Instructions("Part Length") IsNot Nothing Then
                        oPart.Instructions("Part Length").Value = Format(Max_Length)
                    ElseIf oPart.Instructions("Part Length") Is Nothing Then
                        AddNewPartInstruction(oPart, "Part Length", Format(Max_Length))
                    End If

                    If oPart.Instructions("Part Length (Fractional Inches)") IsNot Nothing And oPart.Instructions("Cut Length (Fractional Inches)") IsNot Nothing Then
                        oPart.Instructions("Part Length (Fractional Inches)").Value = oPart.Instructions("Cut Length (Fractional Inches)").Value
                    ElseIf oPart.Instructions("Part Length (Fractional Inches)") Is Nothing And oPart.Instructions("Cut Length (Fractional Inches)") IsNot Nothing Then
                        AddNewPartInstruction(oPart, "Part Length (Fractional Inches)", oPart.Instructions("Cut Length (Fractional Inches)").Value)
                    End If
                End If
            End If
            ' The table is disposed whether or not it had rows.
            dtCutstockParts.Dispose()
        End If

        'Add Part Inventory Method instruction
        If ReturnValue = "MakeToOrderCutstockPart" Then
            ' Reached whenever no code was found, including when the query returned Nothing or an
            ' empty table.
            InventoryMethod = "MTO"
            'Rip Logic for Non-Fenvalor Plant (max stock length of 120")
            'See if can cut from 120 stock length
            If bIsFenvalor = False And Max_Length <= 120 Then
                If oPart.Instructions("Part Length") IsNot Nothing Then
                    oPart.Instructions("Part Length").Value = Format(120)
                ElseIf oPart.Instructions("Part Length") Is Nothing Then
                    AddNewPartInstruction(oPart, "Part Length", Format(120))
                End If
                If oPart.Instructions("Part Length (Fractional Inches)") IsNot Nothing Then
                    ' The doubled quote inside the literal stores 120 followed by an inch mark.
                    oPart.Instructions("Part Length (Fractional Inches)").Value = "120"""
                ElseIf oPart.Instructions("Part Length (Fractional Inches)") Is Nothing Then
                    AddNewPartInstruction(oPart, "Part Length (Fractional Inches)", "120""")
                End If
            Else
                If oPart.Instructions("Part Length") IsNot Nothing Then
                    oPart.Instructions("Part Length").Value = Format(Max_Length)
                ElseIf oPart.Instructions("Part Length") Is Nothing Then
                    AddNewPartInstruction(oPart, "Part Length", Format(Max_Length))
                End If
                ' The fractional length is only touched when "Cut Length (Fractional Inches)"
                ' exists. Otherwise any existing fractional value is left as it was.
                If oPart.Instructions("Part Length (Fractional Inches)") IsNot Nothing And oPart.Instructions("Cut Length (Fractional Inches)") IsNot Nothing Then
                    oPart.Instructions("Part Length (Fractional Inches)").Value = oPart.Instructions("Cut Length (Fractional Inches)").Value
                ElseIf oPart.Instructions("Part Length (Fractional Inches)") Is Nothing And oPart.Instructions("Cut Length (Fractional Inches)") IsNot Nothing Then
                    AddNewPartInstruction(oPart, "Part Length (Fractional Inches)", oPart.Instructions("Cut Length (Fractional Inches)").Value)
                End If
            End If
            ' The nominal thickness is set only if the part had no flip instruction before the
            ' line below adds one. It uses the thickness read from the instructions, which may be
            ' 0 when none was given.
            If oPart.Instructions("Flip Dimensions For Lookup") Is Nothing Then
                'For setting default nominal thickness for Fenvalor
                If oPart.Instructions("Cutstock Nominal Thickness") IsNot Nothing Then
                    oPart.Instructions("Cutstock Nominal Thickness").Value = GetCutstockNominalThickness(Min_Thickness, CutstockSpecies)
                Else
                    AddNewPartInstruction(oPart, "Cutstock Nominal Thickness", GetCutstockNominalThickness(Min_Thickness, CutstockSpecies))
                End If
            End If
            'For Fenvalor Print Logic
            AddNewPartInstruction(oPart, "Flip Dimensions For Lookup", "True")
        End If

        ' Written on every call: "MTS" when a stock code was found, "MTO" otherwise.
        AddNewPartInstruction(oPart, "Inventory Method", InventoryMethod)
        ' Return the value
        Return ReturnValue
    End Function

    ''' <summary>
    ''' For each multilevel BOM entry named "Parent Window Assembly Instructions", adds order
    ''' number, line number and combined instructions. All three carry "N/A".
    ''' </summary>
    Private Sub LookupMacpacSalesOrderLineNumbers_AddInstructions(ByVal Common As VSACommon)

        Dim multi As MultilevelBom
        Dim sOrderLineNumber As String
        Dim sOrderNumber As String
        Dim sDefaultOrderNumber As String

        sDefaultOrderNumber = "N/A"

        ' Add placeholder instructions
        For Each multi In Common.MultiLevelBOM
            If multi.Name = "Parent Window Assembly Instructions" Then


                sOrderNumber = "N/A"
                sOrderLineNumber = "N/A"
                AddNewAssembyInstruction(multi, "Mac-Pac Order Number", sOrderNumber)
                AddNewAssembyInstruction(multi, "Mac-Pac Order Line Number", sOrderLineNumber)
                ' The combined instruction reuses the order number value, so it is also "N/A".
                AddNewAssembyInstruction(multi, "Mac-Pac Order Number and Line Number", sOrderNumber)

            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the code of the thinnest matching lumber row, or the part's own ID when nothing
    ''' matches. It always writes "Lumber Thickness" and "Lumber Nominal Thickness" instructions.
    ''' </summary>
    Private Function LookupTrackpointValue_LumberPartID(ByVal Common As VSACommon, ByVal oPart As MultilevelBomPart) As String
        Dim strPartID As String
        Dim Species As String
        Dim Thickness As Single
        Dim grade As Integer
        Dim dtParts As DataTable
        Dim drPart As DataRow
        Dim Width As Single
        Dim sFSC As String
        Dim sNominalThickness As String


        strPartID = oPart.ID
        Species = ""
        ' Grade defaults to 9 unless a numeric "Grade" instruction exists. The cutstock lookup
        ' writes that instruction from its matched row.
        grade = 9
        Thickness = 0
        Width = 0

        ' Unlike the cutstock lookup, species stays empty when there is no instruction.
        If oPart.Instructions("Cutstock Species") IsNot Nothing Then Species = oPart.Instructions("Cutstock Species").Value

        If oPart.Instructions("Cutstock Thickness") IsNot Nothing AndAlso IsNumeric(oPart.Instructions("Cutstock Thickness").Value) Then Thickness = CSng(oPart.Instructions("Cutstock Thickness").Value)
        If oPart.Instructions("Cutstock Width") IsNot Nothing AndAlso IsNumeric(oPart.Instructions("Cutstock Width").Value) Then Width = CSng(oPart.Instructions("Cutstock Width").Value)

        If oPart.Instructions("Grade") IsNot Nothing AndAlso IsNumeric(oPart.Instructions("Grade").Value) Then grade = CInt(oPart.Instructions("Grade").Value)

        ' Added logic to set Nominal Thickness for Upcharge
        sNominalThickness = GetCutstockNominalThickness_Old(Thickness, Species)

        ' Added logic to set thickness for 8/4 for Fenvalor
        If sNominalThickness = "8/4" And Thickness <= 0.90625 Then
            ' Any 8/4 part at or under 0.90625 is searched at 1.8125, which is twice 0.90625. For
            ' example, 0.875 becomes 1.8125.
            Thickness = 1.8125
        End If

        'Handle case where "Species-Finish-Color" = "Level 1 FSC" then "Species" = "FSC"
        'else, "Species" is parsed value 
        sFSC = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "FSC Unit", True, "")
        If sFSC.Length > 0 AndAlso sFSC <> "No" Then
            Species = "FSC"
        End If


        dtParts = BOM_GetLumberPart(LibraryObject, Thickness, Width, grade, Species)
        If Not dtParts Is Nothing Then
            If dtParts.Rows.Count > 0 Then
                ' Select with an empty filter and an "Actual Thickness" sort returns all rows
                ' ascending by that column, so index 0 is the thinnest.
                drPart = dtParts.Select("", "Actual Thickness")(0)
                strPartID = drPart("Code")
                Width = drPart("Width")
                Thickness = drPart("Actual Thickness")
                grade = CInt(drPart("Grade"))
                ' A matched row supplies the nominal thickness. Without a match, the derived value
                ' from above is kept.
                sNominalThickness = drPart("Nominal Thickness")
            End If
            dtParts.Dispose()
        End If
        ' Updated this instruction because Level 1 used it.  Plant and Common Template use "Lumber Thickness"
        AddNewPartInstruction(oPart, "Lumber Thickness", CStr(Thickness))

        ' Updated this instruction since it is used in non-upcharge calculations
        AddNewPartInstruction(oPart, "Lumber Nominal Thickness", sNominalThickness)

        ' Return the value
        Return strPartID
    End Function

    Private Function LookupTrackpointValue_BlankWoodPartID(ByVal Common As VSACommon, ByVal oPart As MultilevelBomPart) As String
        ' This lookup is used when an interior part is built from a blank and
        ' not processed through preassembly. if we get to here we 
        ' are assuming that the part was not purchased and that a
        ' cutstock part is being built

        Dim ReturnValue As String
        Dim dtParts As DataTable
        Dim drPart As DataRow
        Dim InteriorSpecies As String
        Dim CutstockTemplate As String
        Dim Grade As String
        Dim Profile As Single
        Dim InteriorMaterial As String
        Dim Length As Single
        Dim BlankCutstockTemplate As String
        Dim sFSC As String

        ' "Not Found" is returned when the query gives Nothing or no rows.
        ReturnValue = "Not Found"
        CutstockTemplate = GetInstructionValues(oPart.Instructions("Cutstock Template"))
        InteriorSpecies = GetInstructionValues(oPart.Instructions("Interior Species"))
        Grade = GetInstructionValues(oPart.Instructions("Interior Species"))
        ' Profile width and cut length are read through the numeric helper and converted to Single
        ' before the query.
        Profile = CSng(GetInstructionValues_Numeric(oPart.Instructions("Profile Width")))
        Length = CSng(GetInstructionValues_Numeric(oPart.Instructions("Cut Length")))
        BlankCutstockTemplate = GetInstructionValues(oPart.Instructions("Blank Cutstock Template"))


        ' A non-empty "Blank Cutstock Template" takes precedence over "Cutstock Template".
        If BlankCutstockTemplate.Length > 0 Then
            CutstockTemplate = BlankCutstockTemplate
        End If

        'Handle case where "Species-Finish-Color" = "Level 1 FSC" then "Species" = "FSC"
        'else, "Species" is parsed value 
        InteriorMaterial = InteriorSpecies
        ' Same FSC rule as the other lookups. It replaces only the material passed to the query,
        ' not InteriorSpecies.
        sFSC = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "FSC Unit", True, "")
        If sFSC.Length > 0 AndAlso sFSC <> "No" Then
            InteriorMaterial = "FSC"
        End If

        dtParts = BOM_GetWoodPartBlank(LibraryObject, CutstockTemplate, InteriorMaterial, Grade, Length, Profile)

        If Not dtParts Is Nothing Then 'if part was found in the BOM
            If dtParts.Rows.Count > 0 Then
                ' Rows are sorted ascending by "Part Length", so the shortest matching blank is
                ' chosen.
                drPart = dtParts.Select("", "Part Length")(0)
                ReturnValue = drPart("Code").ToString
                Profile = CSng(drPart("Part Width"))
            End If
            dtParts.Dispose()
        End If

        Return ReturnValue
    End Function
    ''' <summary>
    ''' Used to determine if a part is purchasable part 
    ''' </summary>
    Private Function LookupTrackpointValue_CheckIfPurchasedPart(ByVal Common As VSACommon, ByVal oPart As MultilevelBomPart) As Boolean

        ' Stays False when the item master query returns Nothing, no rows, or no row whose flag
        ' reads "True".
        Dim BlnReturn As Boolean = False
        Dim dtParts As DataTable
        Dim drPart As DataRow
        ' Only the "Purchase" field is requested, for the item matching the part's ID.
        dtParts = BOM_GetFieldsFromItemMasters(LibraryObject, oPart.ID, {"Purchase"})
        If Not dtParts Is Nothing Then

            For Each drPart In dtParts.Rows
                ' Find the ID that is supposed to exist only once based on the context
                ' ID = Block_SI9060C186, then look if Block_SI9060C186 
                If Not drPart Is Nothing Then
                    ' The test is an exact, case-sensitive text comparison with "True". A Boolean
                    ' True column converts to that text, and the loop stops at the first such row.
                    If Not drPart("Purchase") Is Nothing AndAlso drPart("Purchase").ToString = "True" Then
                        BlnReturn = True
                        Exit For
                    End If
                End If
            Next
            ' Disposed after the scan, including when the loop exited early.
            dtParts.Dispose()
        End If
        Return BlnReturn
    End Function


#End Region

End Class
