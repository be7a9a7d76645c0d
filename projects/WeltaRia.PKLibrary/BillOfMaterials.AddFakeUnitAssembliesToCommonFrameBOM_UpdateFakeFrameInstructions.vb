' Reshapes multilevel bill-of-materials trees for window and door units. It rewrites unit location
' instructions, and adds table-top display routings and instructions, then sorts them. It also
' moves frame assemblies from each window's BOM into new unit assemblies on the common BOM. The
' moves are tracked with a shared "RemoveAssembly" marker instruction, which later passes check
' for before touching an assembly or part. Smaller helpers read an instruction value out of XML
' text, copy warehouse location instructions between parts with the same ID, and look up
' item-master fields for a list of parts.
Imports TormeVex
Imports WeltaRia
Imports System.Xml
Imports System.Text.RegularExpressions
Imports ZALDETIA.DataAccessInterface

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials


    ''' <summary>
    ''' Walks the assembly tree depth-first, redirecting references from the fake unit to the first
    ''' unit at every level. Example: with fake "9" and first "3", an instruction "1234A - 5313W -
    ''' Corner" holding "Unit 9" becomes "Unit 3".
    ''' </summary>
    Private Sub AddFakeUnitAssembliesToCommonFrameBOM_UpdateFakeFrameInstructions(oAssembly As MultilevelBom, strFakeUnitLocationID As String, strFirstUnitLocationID As String)
        Dim oInstruction As MultilevelBomInstruction
        Dim oSubAssy As MultilevelBom
        ' Matches names that begin with four digits, one uppercase letter and " - ". For example
        ' "1234A - 5313W - Corner" matches, but "123A - x" and "1234a - x" do not.
        Dim rgxUnitBase As New Regex("^[0-9][0-9][0-9][0-9][A-Z][ ][-][ ]")

        ' The "Unit Location ID" instruction is set outright to the first unit, whatever it held;
        ' an assembly without it is left alone here.
        oInstruction = oAssembly.Instructions("Unit Location ID")
        If Not oInstruction Is Nothing Then
            oInstruction.Value = strFirstUnitLocationID
        End If

        For Each oInstruction In oAssembly.Instructions  'ArrayList
            '1234A - 5313W - Corner
            If rgxUnitBase.IsMatch(oInstruction.Name) Then
                ' Only an exact "Unit " plus fake ID value is replaced, so other units named in
                ' these instructions keep their values.
                If oInstruction.Value = "Unit " & strFakeUnitLocationID Then oInstruction.Value = "Unit " & strFirstUnitLocationID
            End If
        Next

        ' Enumerating the assembly itself yields its sub-assemblies, so the recursion reaches
        ' every nested level.
        For Each oSubAssy In oAssembly  'ArrayList
            AddFakeUnitAssembliesToCommonFrameBOM_UpdateFakeFrameInstructions(oSubAssy, strFakeUnitLocationID, strFirstUnitLocationID)
        Next
    End Sub

    ''' <summary>
    ''' Handles only the window's first top-level assembly: the loop always ends at the trailing
    ''' Exit For, or earlier when call-outs apply. Call-outs come from the first window's wrapping,
    ''' not from this window. When the stock display part number is visible and holds a real catalog
    ''' number, the method returns without changing anything.
    ''' </summary>
    Private Sub TableTopDisplay_AddPartsAndRoutings(Common As VSACommon, oWindow As AWindow)
        Dim oAssembly As MultilevelBom
        Dim oAssembly1 As MultilevelBom
        Dim oAssembly2 As MultilevelBom
        Dim oAssembly3 As MultilevelBom
        Dim oAssembly4 As MultilevelBom
        Dim oPart1 As MultilevelBomPart
        Dim CallOuts As Boolean

        For Each oAssembly In oWindow.MultiLevelBOM  'ArrayList
            CallOuts = False

            ' Each level of the lookup is tested for Nothing first, and AndAlso stops at the first
            ' missing piece. A missing wrapping, group or question therefore leaves CallOuts False
            ' instead of raising an error.
            If Common.Windows.Item(0).ParentWrapping IsNot Nothing _
                AndAlso Common.Windows.Item(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim") IsNot Nothing _
                AndAlso Common.Windows.Item(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number") IsNot Nothing _
                AndAlso Common.Windows.Item(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").Visible Then
                Dim strCatalogNumbeValue = Common.Windows.Item(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").CurrentStringValue.ToString()

                ' An empty answer and "None - Special Order" both count as no catalog number.
                If strCatalogNumbeValue <> "" And strCatalogNumbeValue <> "None - Special Order" Then
                    CallOuts = True
                End If
            End If

            If CallOuts Then Exit For

            ' The library routine runs first, because the check below looks for a child assembly
            ' named "Table Top Parts" after this call.
            LibraryObject.RunPKLibraryClassFunction(VSATypes.VSAClassLibraryTypes.VSAClassLibrary_BillOfMaterials, "BillOfMaterials_Hardware_Misc", "AddTableTopParts", {oWindow, oAssembly})

            If oAssembly.Count > 0 Then
                ' Routing and instructions are added only when that named child exists.
                If Not oAssembly.Item("Table Top Parts") Is Nothing Then

                    oAssembly1 = oAssembly.Item("Table Top Parts")
                    If CallOuts = True Then
                        ' Both branches add the same route code and the same three instructions,
                        ' so the result does not depend on CallOuts here.
                        BOM_AddRouteCodes(oAssembly1.Routing, "Bradedor Displays", 146, 0, 0)
                        AddNewAssembyInstruction(oAssembly1, "Leadtime Bradedor Displays", 1)
                        AddNewAssembyInstruction(oAssembly1, "Releasing View", "2100W - Bradedor Displays")
                        AddNewAssembyInstruction(oAssembly1, "2100W - Bradedor Displays", "Display Unit")
                    Else
                        BOM_AddRouteCodes(oAssembly1.Routing, "Bradedor Displays", 146, 0, 0)
                        AddNewAssembyInstruction(oAssembly1, "Leadtime Bradedor Displays", 1)
                        AddNewAssembyInstruction(oAssembly1, "Releasing View", "2100W - Bradedor Displays")
                        AddNewAssembyInstruction(oAssembly1, "2100W - Bradedor Displays", "Display Unit")
                    End If

                    'add display table parts to display part list
                    For Each oPart1 In oAssembly1.Parts     'ArrayList
                        ' Every table-top part is listed under both part-list instructions, with
                        ' its own description as the value.
                        AddNewPartInstruction(oPart1, "1131W - Container Parts List", oPart1.Description)
                        AddNewPartInstruction(oPart1, "1306M - Table Top Display Parts List", oPart1.Description)
                    Next

                    'SMS 146482  Add Display Unit to Container Type Instruction for Table Top Display Unit
                    If CallOuts = True Then AddNewAssembyInstruction(oAssembly, "Container Type", "Display Unit")

                    ' Sorting comes after the instructions are added, so the new entries take
                    ' their sorted places.
                    SortAssemblyInstructions(Common, oAssembly)
                End If
            End If

            'SMS 141474  Move Category and Manufacturer to Sub-Assembly level for Table Top Units
            If Common.MultiLevelBOM.Count > 0 Then
                ' The first assembly of the common BOM also gets the "Releasing View" instruction
                ' and is re-sorted.
                oAssembly2 = Common.MultiLevelBOM(0)
                'SMS 146482  Add Display Unit to Container Type Instruction for Table Top Display Unit
                If CallOuts = True Then AddNewAssembyInstruction(oAssembly2, "Container Type", "Display Unit")

                'SMS 145329 Sort Instructions for Table Top Display
                AddNewAssembyInstruction(oAssembly2, "Releasing View", "2100W - Bradedor Displays")
                SortAssemblyInstructions(Common, oAssembly2)
            End If

            'SMS 145329 Sort Instructions for Table Top Display
            For Each oAssembly3 In Common.Windows(0).MultiLevelBOM(0)
                SortAssemblyInstructions(Common, oAssembly3)
                For Each oPart1 In oAssembly3.Parts
                    oPart1.Instructions.Sort()
                Next
                For Each oAssembly4 In oAssembly3
                    SortAssemblyInstructions(Common, oAssembly4)
                    For Each oPart1 In oAssembly4.Parts
                        oPart1.Instructions.Sort()
                    Next
                Next
            Next
            ' Ends the loop after the first assembly has been handled.
            Exit For
        Next
    End Sub

    ''' <summary>
    ''' For each window, finds frame assemblies whose "Windows in Current Frame Summary" starts with
    ''' the window's unit designation, or any frame when there is only one window. A copy of such a
    ''' frame becomes a new unit assembly on the common BOM. The frame's children are copied back
    ''' into the window BOM. Matching "Frame" assemblies from other windows in the same unit give
    ''' their parts to the unit assembly and their children to their own BOM. Every source that is
    ''' moved gets the marker, and the filter calls run after it.
    ''' </summary>
    Private Sub MoveFrameAssembliesToWrapping_2Sash1Frame(Common As VSACommon)
        ' A single marker instance is added to every moved assembly and part. All checks look it
        ' up by its name, so anything already marked is skipped on later passes.
        Dim RemoveMultiLevelBOMAssemblyFound As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        Dim oWin As AWindow
        Dim oColBom As MultilevelBom
        Dim oBOMAsm As MultilevelBom
        Dim strFrameProfile As String
        Dim strUnit As String
        Dim oUnitBOM As MultilevelBom
        Dim oNewCurBOM As MultilevelBom
        Dim oNewWinCurWinPart As MultilevelBomPart
        Dim oCurFrame As MultilevelBom
        Dim oWin2 As AWindow
        Dim oBOM As MultilevelBom


        For Each oWin In Common.Windows
            For Each oColBom In oWin.MultiLevelBOM
                Dim colBOM1 As New MultilevelBomList
                For Each oBOMAsm In oColBom
                    '5400 & 4100W
                    If oBOMAsm.Name.Contains("Frame") And oBOMAsm.Instructions.Item(RemoveMultiLevelBOMAssemblyFound.Name) Is Nothing Then
                        ' The summary is joined into one string, so the window's designation can
                        ' be tested as a prefix here and as a substring for the other windows
                        ' below.
                        strFrameProfile = GetInstructionValues(oBOMAsm.Instructions("Windows in Current Frame Summary"))
                        strUnit = CustomString("ReturnUnitDesignation", Nothing, oWin)
                        'SMS 152597 in some cases there will only be one Window and Subdoor assembled in the top explosion
                        If strFrameProfile.StartsWith(strUnit) Or Common.Windows.Count = 1 Then
                            ' The unit assembly is built from a copy, and then the original frame
                            ' is marked. That way the frame is not picked up again by this loop or
                            ' by the other-window scan.
                            oUnitBOM = CopyBOMAssemblies(New MultilevelBom, oBOMAsm, True, True)
                            oBOMAsm.Instructions.Add(RemoveMultiLevelBOMAssemblyFound)

                            For Each oAsm As MultilevelBom In oBOMAsm
                                If oAsm.Instructions.Item(RemoveMultiLevelBOMAssemblyFound.Name) Is Nothing Then
                                    oCurFrame = CopyBOMAssemblies(New MultilevelBom, oAsm, True, True)
                                    colBOM1.Add(oCurFrame)
                                    oAsm.Instructions.Add(RemoveMultiLevelBOMAssemblyFound)
                                End If
                            Next

                            ' Looks in every other window for an unmarked assembly named exactly
                            ' "Frame" whose unit designation appears in this frame's summary. Such
                            ' a frame belongs to the same unit, so its parts and sub-assemblies
                            ' are merged as well.
                            For Each oWinMain As AWindow In Common.Windows
                                If Not oWinMain Is oWin Then
                                    For Each oBOMCur As MultilevelBom In oWinMain.MultiLevelBOM  'ArrayList
                                        Dim colBOM2 As New MultilevelBomList
                                        For Each oBOMWin As MultilevelBom In oBOMCur 'need to add to see if windows are in the same unit/sub-door
                                            If oBOMWin.Name = "Frame" Then
                                                If Not oBOMWin Is oBOMAsm Then
                                                    If oBOMWin.Instructions.Item(RemoveMultiLevelBOMAssemblyFound.Name) Is Nothing Then
                                                        Dim strWinUnit As String
                                                        strWinUnit = CustomString("ReturnUnitDesignation", Nothing, oWinMain)

                                                        If strFrameProfile.Contains(strWinUnit) Then
                                                            For Each oPart As MultilevelBomPart In oBOMWin.Parts
                                                                ' Each part is copied into the unit assembly's part
                                                                ' list, and the original part is marked.
                                                                oNewWinCurWinPart = CopyBOMParts(New MultilevelBomPart, oPart)
                                                                oUnitBOM.Parts.Add(oNewWinCurWinPart)
                                                                oPart.Instructions.Add(RemoveMultiLevelBOMAssemblyFound)
                                                            Next

                                                            oBOMWin.Instructions.Add(RemoveMultiLevelBOMAssemblyFound)
                                                            ' Sub-assembly copies wait in colBOM2 and are
                                                            ' appended to oBOMCur after its enumeration ends,
                                                            ' for the same reason as colBOM1.
                                                            For Each oAsm As MultilevelBom In oBOMWin
                                                                oNewCurBOM = CopyBOMAssemblies(New MultilevelBom, oAsm, True, True)
                                                                oAsm.Instructions.Add(RemoveMultiLevelBOMAssemblyFound)
                                                                colBOM2.Add(oNewCurBOM)
                                                            Next
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next

                                        For Each oBOM In colBOM2
                                            oBOMCur.Add(oBOM)
                                        Next

                                        ' Filters each of the other window's BOMs right after
                                        ' their appends.
                                        AFilterBOMAssemblies(oBOMCur)
                                    Next
                                End If
                            Next

                            ' One unit assembly is added to the common BOM for each qualifying
                            ' frame.
                            Common.MultiLevelBOM.Add(oUnitBOM)
                        End If
                    End If
                Next

                For Each oBOM In colBOM1
                    oColBom.Add(oBOM)
                Next

                ' Filters the window BOM after the frame's children have been appended.
                AFilterBOMAssemblies(oColBom)
            Next
        Next

        ' A final pass runs FilterMultiLevelBOM over every window BOM once all moves are done.
        For Each oWin2 In Common.Windows
            For Each oBOM In oWin2.MultiLevelBOM
                FilterMultiLevelBOM(oBOM)
            Next
        Next

        '5207I also
        MoveFrameAssembliesToWrapping_2Sash1Frame2(Common)
    End Sub

    ''' <summary>
    ''' Returns the value text of the first &lt;instruction&gt; element whose &lt;name&gt; child
    ''' equals strElementName. Example:
    ''' "&lt;r&gt;&lt;instruction&gt;&lt;name&gt;A&lt;/name&gt;&lt;value&gt;5&lt;/value&gt;&lt;/instruction&gt;&lt;/r&gt;"
    ''' with "A" gives "5". Empty text, malformed XML, no match, or a match with no &lt;value&gt;
    ''' all give "". strXMLText must not be Nothing, since Length is read before the Try.
    ''' </summary>
    Private Function FindXMLInstructionValueByName(strXMLText As String, strElementName As String) As String
        If strXMLText.Length > 0 Then
            Try
                Dim xmlDoc As New XmlDocument()
                Dim xmlInstructionElement As XmlElement
                ' With no resolver, LoadXml does not fetch external DTDs or entities referenced by
                ' the text.
                xmlDoc.XmlResolver = Nothing
                xmlDoc.LoadXml(strXMLText)
                Dim bFound = False


                For Each xmlInstructionElement In xmlDoc.GetElementsByTagName("instruction")
                    If Not xmlInstructionElement.SelectSingleNode("name") Is Nothing Then
                        If xmlInstructionElement.SelectSingleNode("name").InnerText = strElementName Then
                            ' A matching name without a value stops the search, so later
                            ' instructions with the same name are not tried.
                            If xmlInstructionElement.SelectSingleNode("value") Is Nothing Then
                                Exit For
                            Else
                                FindXMLInstructionValueByName = xmlInstructionElement.SelectSingleNode("value").InnerText
                                ' Leaves at once with the value, skipping the empty-string default
                                ' at the end.
                                Exit Function
                            End If

                        End If
                    End If
                Next
            Catch e As Exception
            End Try
        End If

        ' The default result for every case where no value was returned above.
        FindXMLInstructionValueByName = ""
    End Function

    ''' <summary>
    ''' Spreads warehouse data between duplicate parts in one assembly. A part that has "Perpetual",
    ''' both warehouse location instructions and a non-empty WarehouseLocation acts as the source.
    ''' Every other part with the same ID that has none of the three receives its location and the
    ''' three instructions. Example: parts A (with data), A (without) and B; only the second A is
    ''' filled in.
    ''' </summary>
    Private Sub PassInstructionstoSameParts(oAssembly As MultilevelBom)
        Dim oPart1 As MultilevelBomPart
        Dim oPart2 As MultilevelBomPart

        For Each oPart1 In oAssembly.Parts  'ArrayList
            If Not oPart1.Instructions("Perpetual") Is Nothing And Not oPart1.Instructions("Warehouse Location Code") Is Nothing And Not oPart1.Instructions("Warehouse Location Name") Is Nothing And Not oPart1.WarehouseLocation = "" Then
                For Each oPart2 In oAssembly.Parts  'ArrayList
                    ' IsNot excludes the part itself, so only other entries with an equal ID
                    ' count.
                    If oPart1 IsNot oPart2 And oPart1.ID = oPart2.ID Then
                        ' A target that already has any one of the three instructions is left as
                        ' it is, so no instruction is ever duplicated.
                        If oPart2.Instructions("Perpetual") Is Nothing And oPart2.Instructions("Warehouse Location Code") Is Nothing And oPart2.Instructions("Warehouse Location Name") Is Nothing Then
                            oPart2.WarehouseLocation = oPart1.WarehouseLocation
                            oPart2.Instructions.Add(oPart1.Instructions("Perpetual"))
                            oPart2.Instructions.Add(oPart1.Instructions("Warehouse Location Code"))
                            oPart2.Instructions.Add(oPart1.Instructions("Warehouse Location Name"))
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Marks a part as perpetual stock at the given warehouse. A loose handle always goes to the
    ''' shipping location instead. The change to the name and code is local, because both are passed
    ''' ByVal.
    ''' </summary>
    Private Sub AddLocationInstructions(ByRef oPart As MultilevelBomPart, strWarehouseName As String, strWarehouseCode As String)
        If GetInstructionValues(oPart.Instructions("Loose Handle")) = "Yes" Then
            strWarehouseName = "Manawa Shipping"
            strWarehouseCode = "M-SHIP"
        End If

        ' Nothing is written if the part already has any of the three instructions. In that case
        ' its WarehouseLocation is not changed either.
        If oPart.Instructions("Perpetual") Is Nothing And oPart.Instructions("Warehouse Location Code") Is Nothing And oPart.Instructions("Warehouse Location Name") Is Nothing Then
            AddNewPartInstruction(oPart, "Perpetual", "Yes")
            AddNewPartInstruction(oPart, "Warehouse Location Name", strWarehouseName)
            AddNewPartInstruction(oPart, "Warehouse Location Code", strWarehouseCode)
            oPart.WarehouseLocation = strWarehouseCode
        End If
    End Sub

    ''' <summary>
    ''' Forwards all arguments to the library's "CreatePartByLookup" routine in
    ''' "BillOfMaterials_Hardware_Misc". The array order must match that routine's parameter order.
    ''' </summary>
    Private Sub CreatePartByLookup(oAssembly As MultilevelBom, _
                                                        strPartClass As String, _
                                                        strFamilyID As String, _
                                                        strPartID As String, _
                                                        strPartDescription As String, _
                                                        sPartValue As Single, _
                                                        Optional strColor As String = "", _
                                                        Optional strPartType As String = "", _
                                                        Optional strProductSequence As String = "", _
                                                        Optional ByRef oInstructionList As MultilevelBomInstructionList = Nothing, _
                                                        Optional oCustomQuestionList As QuestionList = Nothing)

        ' An upper bound of 10 gives eleven slots, one for each parameter.
        Dim aryValues As Object() = New Object(10) {}
        aryValues(0) = oAssembly
        aryValues(1) = strPartClass
        aryValues(2) = strFamilyID
        aryValues(3) = strPartID
        aryValues(4) = strPartDescription
        aryValues(5) = sPartValue
        aryValues(6) = strColor
        aryValues(7) = strPartType
        aryValues(8) = strProductSequence
        aryValues(9) = oInstructionList
        aryValues(10) = oCustomQuestionList

        LibraryObject.RunPKLibraryClassFunction(VSATypes.VSAClassLibraryTypes.VSAClassLibrary_BillOfMaterials, "BillOfMaterials_Hardware_Misc", "CreatePartByLookup", aryValues)
    End Sub

    ''' <summary>
    ''' Returns the parts whose item-master "Perpetual" field is true. An empty input list returns a
    ''' new empty list without any lookup.
    ''' </summary>
    Private Function CreatePartsListForLookup(Common As VSACommon, oQueryPartsList As MultilevelBomPartList) As MultilevelBomPartList
        CreatePartsListForLookup = New MultilevelBomPartList
        If oQueryPartsList.Count > 0 Then
            Dim strMLBValue = "Perpetual"
            CreatePartsListForLookup = LookupIMValue_PartList(Common, oQueryPartsList, strMLBValue)
        End If
    End Function

    ''' <summary>
    ''' Fetches the LookupValue field from the item master for each part. "Perpetual" and "Internal"
    ''' filter parts into the returned list when the field is "True". "MultiLevelBOM", "Planner" and
    ''' "Category" add the field as a part instruction. "Length" updates the part's length
    ''' instructions and value. Only the first two names add anything to the returned list; the
    ''' others change the parts in place.
    ''' </summary>
    Private Function LookupIMValue_PartList(Common As VSACommon, oPartList As MultilevelBomPartList, LookupValue As String) As MultilevelBomPartList
        LookupIMValue_PartList = New MultilevelBomPartList
        Dim dt As DataTable

        For Each oPart As MultilevelBomPart In oPartList

            ' A part with no data table is skipped.
            dt = BOM_GetFieldsFromItemMasters(LibraryObject, oPart.ID, New String() {LookupValue})

            If Not dt Is Nothing Then

                For Each drRow As DataRow In dt.Rows
                    If Not drRow Is Nothing Then

                        If Not drRow(LookupValue) Is Nothing Then
                            Select Case LookupValue
                                Case "Perpetual", "Internal"
                                    ' The DBNull check comes before ToString; a true boolean field
                                    ' prints as "True". A part is added once for each row that
                                    ' matches.
                                    If Not IsDBNull(drRow(LookupValue)) AndAlso drRow(LookupValue).ToString = "True" Then
                                        LookupIMValue_PartList.Add(oPart)
                                    End If
                                Case "MultiLevelBOM", "Planner"

                                    Dim strMLBValue = drRow(LookupValue).ToString
                                    For Each oTempPart As MultilevelBomPart In oPartList
                                        AddNewPartInstruction(oPart, LookupValue, strMLBValue)
                                    Next
                                Case "Category"
                                    Dim strMLBValue = drRow(LookupValue).ToString
                                    For Each oTempPart As MultilevelBomPart In oPartList
                                        AddNewPartInstruction(oPart, LookupValue, strMLBValue)
                                    Next
                                Case "Length"
                                    ' Non-numeric lengths, and lengths of zero or less, leave the
                                    ' part unchanged.
                                    If IsNumeric(drRow("Length")) Then
                                        Dim sLength As Single = drRow("Length")
                                        If sLength > 0 Then

                                            ' Rounds up to the next 1/64 inch and appends an inch
                                            ' mark. Example: 12.3 is 787.2 sixty-fourths, which
                                            ' rounds up to 788, that is 12 5/16 inches.
                                            Dim strLengthFractional As String = GeneralMath.ConvertDecimalToFraction(sLength, 0.015625, GeneralMath.RoundDirection.Up) & """"

                                            ' Each length instruction is updated if present and
                                            ' added if not, so a part never ends up with two of
                                            ' them.
                                            If Not oPart.Instructions("Part Length") Is Nothing Then
                                                oPart.Instructions("Part Length").Value = sLength
                                            ElseIf oPart.Instructions("Part Length") Is Nothing Then
                                                AddNewPartInstruction(oPart, "Part Length", sLength)
                                            End If

                                            If Not oPart.Instructions("Part Length (Fractional Inches)") Is Nothing Then
                                                oPart.Instructions("Part Length (Fractional Inches)").Value = strLengthFractional
                                            ElseIf oPart.Instructions("Part Length (Fractional Inches)") Is Nothing Then
                                                AddNewPartInstruction(oPart, "Part Length (Fractional Inches)", strLengthFractional)
                                            End If

                                            ' The value is recalculated after both length
                                            ' instructions are set, so CalculatePartValue runs
                                            ' against the new length.
                                            oPart.Value = CalculatePartValue(oPart)
                                        End If
                                    End If
                            End Select
                        End If
                    End If
                Next
                ' The table is released once all of its rows for this part are processed.
                dt.Dispose()
            End If
        Next
    End Function

End Class
