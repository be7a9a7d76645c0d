' Builds bill-of-materials parts for profile members and fills and tidies their instructions.
' CreatePartsWithDimensions turns a profile, its offsets, its tenon types and a caller-supplied
' instruction list into a part on an assembly, then empties that list for the next part. For a
' part carrying a Part Orientation, WoodPopulateGeoBomInstructionValues classifies the matching
' window segments and evaluates the shared geo formulas against them. It then sets Quantity, looks
' up a stock-length part ID through LookupDimensionsalPartID and strips the thickness, tenon and
' offset instructions. The remaining helpers read, copy and upsert instructions with 1/64-inch
' fractional companions, build part-number length characters and flatten a BOM tree level by
' level.
Imports System.Array
Imports System.Data
Imports System.Math
Imports WindowEventSupport.WindowEventSupport
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

#Region "Part Creation"

#Region "Timber Parts"

    ''' <summary>
    ''' Creates one part whose description, profile, orientation, thickness, tenon types, four
    ''' offsets and part type become instructions, skipping empty strings; the numeric arguments
    ''' always produce a value. The caller's list is passed ByRef and is created when Nothing, so
    ''' the caller gets the new list back. Every instruction in it is copied onto the part, and the
    ''' list is cleared once the part is on the assembly, so it must be refilled before each call.
    ''' </summary>
    Private Sub CreatePartsWithDimensions( _
        ByVal strPartDescription As String, _
        ByVal strProfile As String, _
        ByVal strOrientation As String, _
        ByVal sPartThickness As Single, _
        ByVal sSillOffset As Single, _
        ByVal sLeftOffset As Single, _
        ByVal sHeadOffset As Single, _
        ByVal sRightOffset As Single, _
        ByVal TenonType1 As String, _
        ByVal TenonType2 As String, _
        ByVal strPartType As String, _
        ByVal oWindow As AWindow, _
        ByVal oAssembly As MultilevelBom, _
        ByRef oInstructionList As MultilevelBomInstructionList)

        If oInstructionList Is Nothing Then
            oInstructionList = New MultilevelBomInstructionList
        End If

        Dim oPart As New MultilevelBomPart(strProfile, 1)
        oPart.Description = strPartDescription
        AddInstruction(oPart, "Profile", strProfile)
        AddInstruction(oPart, "Part Orientation", strOrientation)
        AddInstruction(oPart, "Part Thickness", CStr(sPartThickness))
        AddInstruction(oPart, "Tenon Type 1", TenonType1)
        AddInstruction(oPart, "Tenon Type 2", TenonType2)
        AddInstruction(oPart, "Offset Sill", CStr(sSillOffset))
        AddInstruction(oPart, "Offset LeftSide", CStr(sLeftOffset))
        AddInstruction(oPart, "Offset Head", CStr(sHeadOffset))
        AddInstruction(oPart, "Offset RightSide", CStr(sRightOffset))
        AddInstruction(oPart, "Part Type", strPartType)
        ' Quantity 1 is added only when the caller's list has no Quantity; otherwise the caller's
        ' value arrives through the copy loop below, so the part never gets Quantity from both
        ' sources.
        If oInstructionList("Quantity") Is Nothing Then
            AddInstruction(oPart, "Quantity", "1")
        End If
        Dim InstructionName As String
        ' Each copy is a new instruction object, so the part shares no instruction objects with
        ' the caller's list.
        For Each inst As MultilevelBomInstruction In oInstructionList
            oPart.Instructions.Add(New MultilevelBomInstruction(inst.Name, inst.Value))
            If IsNumeric(inst.Value) Then
                InstructionName = inst.Name
                If InstructionName.Contains("Location") Or InstructionName.Contains("Length") Or InstructionName.Contains("Width") Or InstructionName.Contains("Height") Then
                    ' A numeric value whose name contains Location, Length, Width or Height also
                    ' gets a "<name> (Fractional Inches)" companion at a 1/64 step with a trailing
                    ' inch mark. For example, a numeric Frame Width gets Frame Width (Fractional
                    ' Inches), while a name such as Bevel 1 gets none.
                    oPart.Instructions.Add(New MultilevelBomInstruction(InstructionName & " (Fractional Inches)", GeneralMath.ConvertDecimalToFraction(inst.Value, (1 / 64)) & """"))
                End If
            End If
        Next
        oAssembly.Parts.Add(oPart)
        ' Clearing comes after the part is added, so the caller's list object is emptied for reuse
        ' while the part keeps its own copies.
        oInstructionList.Clear()

    End Sub

    ''' <summary>
    ''' Late-bound helper: an empty value adds nothing; otherwise name and value are converted to
    ''' strings and appended, without checking whether the name is already there.
    ''' </summary>
    Private Sub AddInstruction(ByVal oPart As Object, ByVal strInstructionName As Object, ByVal strValue As Object)
        If strValue = "" Then Exit Sub
        oPart.Instructions.Add(New MultilevelBomInstruction(CType(strInstructionName, String), CType(strValue, String)))
    End Sub
    ''' <summary>
    ''' Each segment whose Orientation text equals the part's Part Orientation value contributes
    ''' Connection 1, Connection 2 and formula results. Segments of other orientations, or a part
    ''' without that instruction, contribute nothing. Afterwards Quantity is set and the part ID is
    ''' looked up from Cut Length; the thickness, tenon and offset instructions are removed last,
    ''' after the formulas and the lookup have run.
    ''' </summary>
    Private Sub WoodPopulateGeoBomInstructionValues(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart, ByVal Segments() As CompSegment)
        'Segments are used to apply the formulas of the part's geo BOM instructions.
        For i = 0 To Segments.Length - 1
            Dim oSegment As CompSegment = Segments(i)
            If Not oPart.Instructions("Part Orientation") Is Nothing AndAlso oPart.Instructions("Part Orientation").Value = oSegment.Orientation.ToString Then
                Dim SegmentName As String = "Rectangular"
                Dim PreviousSegmentName As String = "Rectangular"
                Dim NextSegmentName As String = "Rectangular"
                If Not oSegment.LineSeg Is Nothing Then
                    ' A line is Geometric only when it is neither vertical (equal X) nor
                    ' horizontal (equal Y), that is, slanted; any radius segment is Radius, and
                    ' everything else stays Rectangular.
                    If Not (CommonConstants.SinglesAreEqual(oSegment.LineSeg.StartX, oSegment.LineSeg.EndX) Or CommonConstants.SinglesAreEqual(oSegment.LineSeg.StartY, oSegment.LineSeg.EndY)) Then
                        SegmentName = "Geometric"
                        PreviousSegmentName = "Geometric"
                        NextSegmentName = "Geometric"
                    End If
                ElseIf Not oSegment.RadSeg Is Nothing Then
                    SegmentName = "Radius"
                    PreviousSegmentName = "Radius"
                    NextSegmentName = "Radius"
                End If
                'Geo connectivity instructions need the types of neighbor
                'which may mean that the current segment is geometric because the previous is geometric.
                If Segments.Length > 1 And SegmentName <> "Radius" Then
                    ' Neighbours wrap around: the first segment's previous is the last, and the
                    ' last segment's next is the first. A Geometric or Radius previous segment
                    ' overrides Connection 1, while a Rectangular one keeps the current segment's
                    ' own type. Example with horizontal, slanted, horizontal: index 2 gets
                    ' Connection 1 Geometric from index 1 and Connection 2 Rectangular from index
                    ' 0, while index 0 gets Rectangular and then Geometric.
                    Dim PreviousSegmentIndex As Integer = i - 1
                    If PreviousSegmentIndex < 0 Then PreviousSegmentIndex = Segments.Length - 1
                    Dim oPreviousSegment As CompSegment = Segments(PreviousSegmentIndex)
                    If Not oPreviousSegment.LineSeg Is Nothing Then
                        If Not (CommonConstants.SinglesAreEqual(oPreviousSegment.LineSeg.StartX, oPreviousSegment.LineSeg.EndX) Or CommonConstants.SinglesAreEqual(oPreviousSegment.LineSeg.StartY, oPreviousSegment.LineSeg.EndY)) Then
                            SegmentName = "Geometric"
                        End If
                    ElseIf Not oPreviousSegment.RadSeg Is Nothing Then
                        SegmentName = "Radius"
                    End If
                    Dim NextSegmentIndex As Integer = i + 1
                    If NextSegmentIndex > Segments.Length - 1 Then NextSegmentIndex = 0
                    Dim oNextSegment As CompSegment = Segments(NextSegmentIndex)
                    If Not oNextSegment.LineSeg Is Nothing Then
                        If Not (CommonConstants.SinglesAreEqual(oNextSegment.LineSeg.StartX, oNextSegment.LineSeg.EndX) Or CommonConstants.SinglesAreEqual(oNextSegment.LineSeg.StartY, oNextSegment.LineSeg.EndY)) Then
                            NextSegmentName = "Geometric"
                        End If
                    ElseIf Not oNextSegment.RadSeg Is Nothing Then
                        NextSegmentName = "Radius"
                    End If
                End If

                'Now that we have the names of the current and next segments, we can add the instructions.
                oPart.Instructions.Add(New MultilevelBomInstruction("Connection 1", SegmentName))
                ' When the current segment is Radius or is the only segment, neighbours are not
                ' examined, so both connections carry its own type.
                oPart.Instructions.Add(New MultilevelBomInstruction("Connection 2", NextSegmentName))
                'Set each geo instruction of the part to the value its formula gives for this segment.
                Dim geoPartInstructions As List(Of CSSharedFunctions.GeoBomInstruction) = CSSharedFunctions.BOM_GetGeoBomPartInstructions(oPart)
                For Each instr As CSSharedFunctions.GeoBomInstruction In geoPartInstructions
                    Dim val As String = instr.Formula.Invoke(oSegment)
                    If Not val Is Nothing AndAlso val IsNot String.Empty AndAlso val <> "0" Then
                        ' The instruction is added with its default value first, and the formula
                        ' result then overwrites it through the name indexer.
                        AddBomPartInstruction(oPart, oAssembly, instr.Name, instr.DefaultValue)
                        oPart.Instructions(instr.Name).Value = val
                        'special code for setting the cut length fractional
                        If instr.Name = "Cut Length" And IsNumeric(oPart.Instructions(instr.Name).Value) Then
                            ' Only Cut Length gets a fractional companion here, and only when its
                            ' result is numeric.
                            AddBomFractionalInstruction(oPart, oAssembly, "Cut Length (Fractional Inches)", oPart.Instructions(instr.Name).Value)
                        End If
                    End If
                Next
            End If
        Next
        ' Quantity always resolves to "1" through WoodGetPartInstructionInfo.
        AddBomPartInstruction(oPart, oAssembly, "Quantity", WoodGetPartInstructionInfo(oWindow, oPart, oAssembly, "Quantity"))
        ' Both flags are True, so a successful lookup also writes Part Length and recalculates the
        ' part value.
        LookupDimensionsalPartID(oWindow, oPart, True, True)

        RemoveLengthCalculationPartInstructions(oPart.Instructions)

    End Sub

    ''' <summary>
    ''' Removes every instruction named Part Thickness, Tenon Type 1 or 2, or any of the four Offset
    ''' names, and keeps the rest in order. It walks a cloned copy by index and removes from the
    ''' real list at the index minus the removals so far, because each removal shifts later items
    ''' down one place. Example: [Profile, Part Thickness, Tenon Type 1, Cut Length] removes index
    ''' 1, then index 2-1=1, leaving [Profile, Cut Length].
    ''' </summary>
    Private Sub RemoveLengthCalculationPartInstructions(ByRef oList As MultilevelBomInstructionList)
        Dim iCounter As Integer
        Dim iRemoveCount As Integer
        Dim oListCopy As MultilevelBomInstructionList
        oListCopy = CloneMultiLevelBOMInstructionList(oList)
        iCounter = 0
        iRemoveCount = 0
        If Not oListCopy Is Nothing Then
            If oListCopy.Count > 0 Then
                For iCounter = 0 To oListCopy.Count - 1
                    Dim sInstrName = oListCopy(iCounter).Name
                    If sInstrName = "Part Thickness" _
                    OrElse sInstrName = "Tenon Type 1" _
                    OrElse sInstrName = "Tenon Type 2" _
                    OrElse sInstrName = "Offset Sill" _
                    OrElse sInstrName = "Offset LeftSide" _
                    OrElse sInstrName = "Offset RightSide" _
                    OrElse sInstrName = "Offset Head" _
                    Then
                        oList.RemoveAt(iCounter - iRemoveCount)
                        iRemoveCount = iRemoveCount + 1
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns a new list of new instruction objects holding name, value and instruction type; a
    ''' Nothing or empty input yields an empty list, never Nothing.
    ''' </summary>
    Private Function CloneMultiLevelBOMInstructionList(ByVal oList As MultilevelBomInstructionList) As MultilevelBomInstructionList
        Dim oNewList As New MultilevelBomInstructionList
        If Not oList Is Nothing Then
            If oList.Count > 0 Then
                For Each oInst As MultilevelBomInstruction In oList
                    oNewList.Add(New MultilevelBomInstruction(oInst.Name, oInst.Value, oInst.InstructionType))
                Next
            End If
        End If
        Return oNewList
    End Function

    ''' <summary>
    ''' Builds four length characters from a cut length in inches: two for the whole-inch part, then
    ''' two for the fraction in 64ths. A non-numeric length, or any material other than Extrusion
    ''' (Wood included), returns "0000".
    ''' </summary>
    Private Function GetLengthCharactersfor15DigitPartNumber(ByVal strCutLength As String, ByVal strMaterialType As String) As String

        Dim sPartNumberLengthCharacters As String = "0000"
        Dim strWholeFootCharacter As String = "00"
        Dim strOneSixtyFourth As String = "00"
        If IsNumeric(strCutLength) Then
            Dim sCutLength As Single
            sCutLength = strCutLength
            ' The fraction string is split on a space, so the first piece is read as the whole
            ' number and the second, if present, as numerator/denominator.
            Dim strFraction As String = GeneralMath.ConvertDecimalToFraction(sCutLength, 1 / 64)
            Dim oArr1 As Array
            oArr1 = Split(strFraction, " ")
            Select Case strMaterialType
                Case "Extrusion"

                    If Not oArr1(0) Is Nothing Then
                        Dim sWholeLength As Single = oArr1(0)
                        Dim strWholeFeet As String = oArr1(0)
                        ' At 100 inches or more, the whole part becomes a foot character from
                        ' attribute group 276 followed by the last digit of the three-digit whole
                        ' number; for 123 that is the character then "3". If no row qualifies, the
                        ' character is empty, and a whole number of four or more digits leaves the
                        ' default "00".
                        If sWholeLength >= 100 Then
                            Dim strFootCharacter As String = ""
                            Dim sWholeFoot As Single = 999
                            Dim strSQLSelectFootCharacter As String = "SELECT AttrValue, Attr3 " & _
                                                         "FROM Attributes " & _
                                                         "WHERE GroupID = 276 AND Attr1 = 'GetLengthCharacter' AND Attr2 = 'WholeNumber'"
                            Dim oDsLengthCharacters As DataTable = Nothing
                            FillAttributeDataset(strSQLSelectFootCharacter, oDsLengthCharacters)
                            For Each oDsRow As DataRow In oDsLengthCharacters.Rows
                                If Not oDsRow Is Nothing Then
                                    Dim sLengthCharacterValue As String = oDsRow.Item("Attr3")
                                    ' Of the rows whose Attr3 is below the cut length, the one
                                    ' with the largest Attr3 sets the foot character.
                                    If CType(sLengthCharacterValue, Single) < sCutLength And (sWholeFoot = 999 OrElse CType(sLengthCharacterValue, Single) > sWholeFoot) Then
                                        strFootCharacter = oDsRow.Item("AttrValue")
                                        sWholeFoot = CType(sLengthCharacterValue, Single)
                                    End If
                                End If
                            Next
                            If strWholeFeet.Length = 3 Then
                                Dim strTemp As String = strWholeFeet.Remove(0, 2)
                                strWholeFootCharacter = strFootCharacter & strTemp
                            End If
                        Else
                            ' Below 100, the whole number is left-padded to two digits, so 7 gives
                            ' "07" and 45 stays "45".
                            strWholeFootCharacter = CStr(oArr1(0)).PadLeft(2, "0"c)
                        End If

                        If oArr1.Length > 1 Then
                            Dim strFractionNumeratorDenominator As String = oArr1(1)
                            Dim strFractionBreakdown As Array = Split(strFractionNumeratorDenominator, "/")
                            Dim strOneQuarterNumerator As String = strFractionBreakdown(0)
                            Dim strOneQuarterDenominator As String = strFractionBreakdown(1)
                            If IsNumeric(strOneQuarterNumerator) And IsNumeric(strOneQuarterDenominator) Then
                                Dim dOneQuarterNumerator As Single = strOneQuarterNumerator
                                Dim dOneQuarterDenominator As Single = strOneQuarterDenominator
                                ' The fraction is rescaled to 64ths: 3/8 gives 3 * (64/8) = 24,
                                ' 1/4 gives 16, and 1/64 gives 1, which is padded to "01".
                                Dim dOneSixtyFourthNumerator As Single = 64 / dOneQuarterDenominator
                                strOneSixtyFourth = dOneQuarterNumerator * dOneSixtyFourthNumerator
                                If strOneSixtyFourth.Length = 1 Then strOneSixtyFourth = "0" & strOneSixtyFourth
                            End If
                        End If
                    End If
                    ' Example: 45 3/8 inches of Extrusion gives "45" & "24" = "4524"; when the
                    ' fraction string has no second piece, the last two characters stay "00".
                    sPartNumberLengthCharacters = strWholeFootCharacter & strOneSixtyFourth
                Case "Wood"
                Case Else
            End Select

        End If

        Return sPartNumberLengthCharacters
    End Function

    ''' <summary>
    ''' Returns "1" for Quantity and "-" for every other lookup value, Color included; the window,
    ''' part and assembly do not change the result.
    ''' </summary>
    Private Function WoodGetPartInstructionInfo(ByRef oWindow As Window, _
                                                ByVal oPart As MultilevelBomPart, _
                                                ByVal oAssembly As MultilevelBom, _
                                                ByVal LookupValue As String) As Object

        Dim strPartTableInfo As String = "-"
        Dim strPartDescription As String = oPart.Description
        Dim strAssemblyName As String = oAssembly.Name
        Select Case LookupValue
            Case "Color"
                If LookupValue = "Color" Then
                End If
            Case "Quantity"
                strPartTableInfo = "1"
        End Select

        Return strPartTableInfo
    End Function

    ''' <summary>
    ''' Forwards its arguments, in parameter order, to CreatePartByLookup of
    ''' BillOfMaterials_Hardware_Misc through LibraryObject.RunPKLibraryClassFunction; the part is
    ''' built there.
    ''' </summary>
    Private Sub CreatePartByLookup(ByVal oAssembly As MultilevelBom, _
                                   ByVal strPartClass As String, _
                                   ByVal strFamilyID As String, _
                                   ByVal strPartID As String, _
                                   ByVal strPartDescription As String, _
                                   ByVal sPartValue As Single, _
                                   Optional ByVal strColor As String = "", _
                                   Optional ByVal strPartType As String = "", _
                                   Optional ByVal strProductSequence As String = "", _
                                   Optional ByRef oInstructionList As MultilevelBomInstructionList = Nothing, _
                                   Optional ByVal oCustomQuestionList As QuestionList = Nothing)

        '---------------------------------------------------------------------------------
        ' This sub will add a hardware/ misc BOM part to the current assembly
        '---------------------------------------------------------------------------------
        LibraryObject.RunPKLibraryClassFunction(1025, "BillOfMaterials_Hardware_Misc", "CreatePartByLookup", _
                                    New Object() {oAssembly, strPartClass, strFamilyID, strPartID, _
                                                  strPartDescription, sPartValue, strColor, strPartType, _
                                                  strProductSequence, oInstructionList, oCustomQuestionList})

    End Sub

    ''' <summary>
    ''' Does nothing unless the part has a numeric Cut Length and a Profile instruction. Group 243
    ''' rows are filtered by profile and by a stock description, which is "-" except for BHDFD and
    ''' BHDLS, where the part description is used; quotes are doubled for the SQL. The smallest
    ''' Attr3 at or above the cut length wins, so cut 50.25 with rows 48, 60 and 72 gives 60.
    ''' </summary>
    Private Sub LookupDimensionsalPartID(ByVal oWindow As AWindow, ByVal oPart As MultilevelBomPart, ByVal CreatePartLengthInstruction As Boolean, ByVal SetPartValue As Boolean)
        'A timber/extrusion profile looks up, and sets, its own BOM number.
        If Not oPart.Instructions("Cut Length") Is Nothing And Not oPart.Instructions("Profile") Is Nothing Then
            If IsNumeric(oPart.Instructions("Cut Length").Value) Then
                Dim dCutLength As Single = CType(oPart.Instructions("Cut Length").Value, Single)
                Dim dMatchLength As Single
                ' Because of this 999 start value, stock lengths of 999 or more never match, and
                ' when no row matches the length key becomes "999".
                dMatchLength = 999
                Dim sMatchLength As String = "0"
                Dim sProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
                Dim sExtrusionType As String = oPart.Instructions("Profile").Value
                Dim sGroupID As String = "243"
                Dim sStockDescription As String = "-"
                Select Case oPart.Instructions("Profile").Value
                    Case "BHDFD", "BHDLS"
                        sStockDescription = oPart.Description
                End Select
                Dim sSQLString As String = "SELECT AttrValue, Attr3 " & _
                                           "FROM Attributes " & _
                                           "WHERE GroupID = " & sGroupID & _
                                           " AND Attr1 = '" & Replace(sExtrusionType, "'", "''") & _
                                           "' AND Attr2 = '" & Replace(sStockDescription, "'", "''") & _
                                           "'"
                Dim oDs As DataTable = Nothing
                FillAttributeDataset(sSQLString, oDs)
                For Each oDsRow As DataRow In oDs.Rows
                    If Not oDsRow Is Nothing Then
                        Dim sLengthKey As String = oDsRow.Item("Attr3")
                        If CType(sLengthKey, Single) >= dCutLength And CType(sLengthKey, Single) < dMatchLength Then
                            dMatchLength = sLengthKey
                        End If
                    End If
                Next
                sMatchLength = dMatchLength
                Dim strPartID As String
                ' The chosen length and the same keys fetch the part ID; an empty ID leaves the
                ' part unchanged.
                strPartID = CommonConstants.PK_LookupAttribute(oWindow, sGroupID, sExtrusionType, sStockDescription, sMatchLength)
                If strPartID <> "" Then
                    oPart.ID = strPartID
                    ' Part Length goes through AddNewPartInstruction, so a newly added Part Length
                    ' also gets its fractional companion; CalculatePartValue runs only after the
                    ' ID is set.
                    If CreatePartLengthInstruction = True Then AddNewPartInstruction(oPart, "Part Length", sMatchLength)
                    If SetPartValue = True Then oPart.Value = CalculatePartValue(oPart)
                End If
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Returns "" for a missing instruction, so callers can compare the value without a Nothing
    ''' check.
    ''' </summary>
    Private Function GetInstructionValues(ByVal oInstruction As MultilevelBomInstruction) As String
        If oInstruction Is Nothing Then Return "" Else Return oInstruction.Value
    End Function
    '<summary>
    'This function is needed to access the numeric value of a multilevel bom instruction.
    '</summary>
    '<param name="oInstruction">The multilevel bom instruction to get the value for</param>
    Private Function GetInstructionValues_Numeric(ByVal oInstruction As MultilevelBomInstruction) As Single
        ' A missing value and a non-numeric value both read as 0, so a zero result does not tell
        ' them apart.
        If oInstruction Is Nothing Then Return 0
        If Not IsNumeric(oInstruction.Value) Then Return 0
        Return CType(oInstruction.Value, Single)
    End Function

    ''' <summary>
    ''' Builds a fresh part whatever is passed as oNewPart. It copies the scalar properties, then
    ''' the instructions as new objects holding only name and value, so instruction types are not
    ''' carried over. RemoveAssembly is never copied, and a name already on the new part is skipped,
    ''' so of duplicated names only the first survives.
    ''' </summary>
    Private Function CopyBOMParts(ByVal oNewPart As MultilevelBomPart, ByVal oCopyPart As MultilevelBomPart) As MultilevelBomPart
        oNewPart = New MultilevelBomPart
        oNewPart.Description = oCopyPart.Description
        oNewPart.ID = oCopyPart.ID
        oNewPart.IsReplacement = oCopyPart.IsReplacement
        oNewPart.LotNumber = oCopyPart.LotNumber
        oNewPart.Machine = oCopyPart.Machine
        oNewPart.NewLot = oCopyPart.NewLot
        oNewPart.Purchased = oCopyPart.Purchased
        oNewPart.SpecialOrder = oCopyPart.SpecialOrder
        oNewPart.Value = oCopyPart.Value
        oNewPart.WarehouseLocation = oCopyPart.WarehouseLocation
        oNewPart.WorkCenter = oCopyPart.WorkCenter
        Dim oWisi, oNewWisi As MultilevelBomInstruction
        Dim strInstructionName, strInstructionValue As String
        For Each oWisi In oCopyPart.Instructions
            If oNewPart.Instructions(oWisi.Name) Is Nothing And oWisi.Name <> "RemoveAssembly" Then
                strInstructionName = ""
                strInstructionValue = ""
                strInstructionName = oWisi.Name
                strInstructionValue = oWisi.Value
                oNewWisi = New MultilevelBomInstruction(strInstructionName, strInstructionValue)
                oNewPart.Instructions.Add(oNewWisi)
            End If
        Next
        Return oNewPart
    End Function

    ''' <summary>
    ''' Upserts by name: an empty value is ignored, and an existing instruction just takes the new
    ''' value. Only a newly added numeric instruction gets a fractional companion, and not when its
    ''' name is Quantity or Part Number or contains Profile, LeadTime, Dollars, Weight, Angle or
    ''' Bevel. For example, a new Part Length of "60" gets one, but a new Quantity does not.
    ''' </summary>
    Private Sub AddNewPartInstruction(ByVal oPart As MultilevelBomPart, ByVal strInstructionName As String, ByVal strValue As String)
        'This subroutine cleans up some repetitive code for adding, resetting existing values of Part Instructions
        If strValue = "" Then Exit Sub
        If Not oPart.Instructions(strInstructionName) Is Nothing Then
            oPart.Instructions(strInstructionName).Value = strValue
        Else
            oPart.Instructions.Add(New MultilevelBomInstruction(strInstructionName, strValue))
            If IsNumeric(strValue) _
                And Not strInstructionName.Contains("Profile") _
                And Not strInstructionName = "Quantity" _
                And Not strInstructionName.Contains("LeadTime") _
                And Not strInstructionName.Contains("Dollars") _
                And Not strInstructionName.Contains("Weight") _
                And Not strInstructionName = "Profile Weight" _
                And Not strInstructionName = "Part Number" _
                And Not strInstructionName.Contains("Angle") _
                And Not strInstructionName.Contains("Bevel") _
                Then
                AddNewFractionalPartInstruction(oPart, strInstructionName, CType(strValue, Single))

            End If
        End If
    End Sub

    ''' <summary>
    ''' Upserts "&lt;name&gt; (Fractional Inches)" with the value rendered at a 1/64 step plus an
    ''' inch mark; one leading space is trimmed so the stored text does not begin with it.
    ''' </summary>
    Private Sub AddNewFractionalPartInstruction(ByVal oPart As MultilevelBomPart, ByVal strInstructionName As String, ByVal sValue As Single)
        'This subroutine cleans up some repetitive code for adding, resetting existing values of Part Instructions   
        Dim strValue As String = GeneralMath.ConvertDecimalToFraction(CType(sValue, Single), 1 / 64) & """"
        If strValue.StartsWith(" ") Then strValue = strValue.Remove(0, 1)
        If Not oPart.Instructions(strInstructionName & " (Fractional Inches)") Is Nothing Then
            oPart.Instructions(strInstructionName & " (Fractional Inches)").Value = strValue
        Else
            oPart.Instructions.Add(New MultilevelBomInstruction(strInstructionName & " (Fractional Inches)", strValue))
        End If
    End Sub

    ''' <summary>
    ''' Returns a new list holding Bevel 1, Bevel 2 and their edge angles from
    ''' BOM_ConvertBevelToAngle, in that order. None of these names gets a fractional companion if
    ''' the list is copied by CreatePartsWithDimensions.
    ''' </summary>
    Private Function AddBevelAndEdgeAngleInstructions(ByVal sBevel1 As Single, ByVal sBevel2 As Single) As MultilevelBomInstructionList
        Dim oList As New MultilevelBomInstructionList
        oList.Add(New MultilevelBomInstruction("Bevel 1", CStr(sBevel1)))
        oList.Add(New MultilevelBomInstruction("Bevel 2", CStr(sBevel2)))
        oList.Add(New MultilevelBomInstruction("Edge Angle 1", CStr(CSSharedFunctions.BOM_ConvertBevelToAngle(sBevel1))))
        oList.Add(New MultilevelBomInstruction("Edge Angle 2", CStr(CSSharedFunctions.BOM_ConvertBevelToAngle(sBevel2))))
        Return oList
    End Function


#End Region

#Region "Optional Feature Parts"
    ''' <summary>
    ''' Flattens a BOM tree into one list, breadth first. The roots come from oW when it is given,
    ''' otherwise from oC; each pass then collects the children of the current level until a level
    ''' has none. Example: root A with children B and C, where B has child D, gives A, B, C, D.
    ''' </summary>
    Private Shared Function CreateMLBList(Optional ByVal oW As Window = Nothing, Optional ByRef oC As VSACommon = Nothing) As MultilevelBomList

        Dim oReturnList As New MultilevelBomList
        Dim oRunningList As New MultilevelBomList
        'add all the root assemblies to the list
        If Not IsNothing(oW) Then
            If oW.MultiLevelBOM.Count > 0 Then
                For Each oBOM As MultilevelBom In oW.MultiLevelBOM
                    oReturnList.Add(oBOM)
                    oRunningList.Add(oBOM)
                Next
            End If
        Else
            ' With no window, any exception from reading oC, such as oC being Nothing, is
            ' swallowed, and the result is an empty list.
            Try
                If oC.MultiLevelBOM.Count > 0 Then
                    For Each oBOM As MultilevelBom In oC.MultiLevelBOM
                        oReturnList.Add(oBOM)
                        oRunningList.Add(oBOM)
                    Next
                End If
            Catch ex As Exception

            End Try
        End If

        Dim threadsLeft As Boolean = True
        'loop through each level of assemblies
        Dim oTempRunningList As MultilevelBomList
        Do While threadsLeft
            oTempRunningList = New MultilevelBomList
            ' Only the current level is scanned each pass, while oRunningList keeps everything
            ' found so far in level order.
            For Each oBOM As MultilevelBom In oReturnList
                'if the current bom has children add them to the running list
                If oBOM.Count > 0 Then
                    For Each oSubBOM As MultilevelBom In oBOM
                        oTempRunningList.Add(oSubBOM)
                        oRunningList.Add(oSubBOM)
                    Next
                End If
            Next
            'if no more children were found, exit the loop
            If oTempRunningList.Count = 0 Then
                ' A level with no children ends the loop; otherwise that level becomes the one
                ' scanned next.
                threadsLeft = False
            Else
                oReturnList = oTempRunningList
            End If
        Loop
        'return the complete list
        Return oRunningList

    End Function
#End Region


End Class
