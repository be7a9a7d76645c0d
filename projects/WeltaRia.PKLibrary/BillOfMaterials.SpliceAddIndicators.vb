' Splits straight BOM parts that are too long for their stock into several spliced pieces and
' labels each piece "n of m". SpliceStraightParts handles aluminum extrusions and wood parts: it
' compares each part's length plus scrap with purchasable stock lengths or a maximum finished
' length. SpliceCutstockParts does the same for non-veneer cutstock, measured against a
' species-based maximum. Both walk an assembly's parts backwards, insert the extra pieces right
' after the original, and give them a BOM_SpliceID. They then call SpliceAddIndicators on that
' level before recursing into each child assembly, so labels are settled level by level.
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Splice"
    ''' <summary>
    ''' Works on this assembly level only; the two splice routines supply the recursion. Parts are
    ''' grouped by BOM_SpliceID. A group is relabelled 1..n in list order whenever any member lacks
    ''' a "Splice Indicator" or has one that does not end in " of &lt;group size&gt;". For example,
    ''' a group of three parts still carrying "1 of 2" labels becomes "1 of 3", "2 of 3", "3 of 3".
    ''' </summary>
    Private Sub SpliceAddIndicators(ByVal oAssembly As MultilevelBom)
        ' loop thru All parts and identify splices
        Dim oSplicedParts As New Dictionary(Of String, MultilevelBomPartList)
        For Each oPart As MultilevelBomPart In oAssembly.Parts
            ' Parts whose splice ID reads as blank are skipped, so they never receive an
            ' indicator.
            Dim sSpliceID As String = GetInstructionValues(oPart.Instructions.Item("BOM_SpliceID"))
            If sSpliceID <> "" Then
                ' The first part seen with a new ID creates that ID's list.
                If Not oSplicedParts.ContainsKey(sSpliceID) Then
                    oSplicedParts.Add(sSpliceID, New MultilevelBomPartList)
                End If
                oSplicedParts(sSpliceID).Add(oPart)
            End If
        Next

        '-----------------------------------------------------------------------
        'loop thru splice parts
        '-----------------------------------------------------------------------

        For Each oSplicePartsKVP As KeyValuePair(Of String, MultilevelBomPartList) In oSplicedParts
            ' This flag is set when the group needs relabelling: one part has no indicator, or its
            ' count suffix disagrees with the current group size.
            Dim bHasExistingSpliceIndicator As Boolean = False
            For iPartIndex As Integer = 0 To oSplicePartsKVP.Value.Count - 1
                ' Only the trailing " of N" count is compared; the leading position number is not
                ' checked.
                If oSplicePartsKVP.Value.Item(iPartIndex).Instructions.Item("Splice Indicator") Is Nothing OrElse _
                  Not oSplicePartsKVP.Value.Item(iPartIndex).Instructions.Item("Splice Indicator").Value.EndsWith(" of " & oSplicePartsKVP.Value.Count) Then
                    bHasExistingSpliceIndicator = True
                    Exit For
                End If
            Next

            ' When relabelling, every part in the group is rewritten, not only the part that
            ' failed the check.
            If bHasExistingSpliceIndicator Then
                For iPartIndex As Integer = 0 To oSplicePartsKVP.Value.Count - 1
                    Dim oSpliceIndicatorInstruction As MultilevelBomInstruction = oSplicePartsKVP.Value.Item(iPartIndex).Instructions.Item("Splice Indicator")
                    ' The old " (Splice x of y)" text is stripped from the description using the
                    ' old instruction value, before that instruction is removed, so the
                    ' description is not suffixed twice; parts with no indicator go straight to
                    ' creation.
                    If oSpliceIndicatorInstruction IsNot Nothing Then
                        '-----------------------------------------------------------------------
                        'Remove old
                        '-----------------------------------------------------------------------
                        oSplicePartsKVP.Value.Item(iPartIndex).Description = oSplicePartsKVP.Value.Item(iPartIndex).Description.Replace(" (" & "Splice " & oSpliceIndicatorInstruction.Value & ")", "")
                        oSplicePartsKVP.Value.Item(iPartIndex).Instructions.Remove(oSpliceIndicatorInstruction)
                    End If
                    '-----------------------------------------------------------------------
                    'Create new
                    '-----------------------------------------------------------------------
                    Dim sSpliceIndicator As String = (iPartIndex + 1) & " of " & oSplicePartsKVP.Value.Count
                    ' Position is the list index plus one, so in a group of 2 the first listed
                    ' part gets "(Splice 1 of 2)" appended and the instruction value "1 of 2".
                    oSplicePartsKVP.Value.Item(iPartIndex).Description &= " (" & "Splice " & sSpliceIndicator & ")"
                    AddNewPartInstruction(oSplicePartsKVP.Value.Item(iPartIndex), "Splice Indicator", sSpliceIndicator)
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Decides per part whether splicing is needed, picks the smallest piece count that fits the
    ''' candidate stock lengths, then rewrites the original as piece 1 and inserts copies as the
    ''' remaining pieces. End cuts stay on the outer pieces and the joints are square. The
    ''' bSpliceExtrusions and bSpliceWoodParts flags gate the two part classes independently.
    ''' </summary>
    Private Sub SpliceStraightParts(ByVal oCommon As AVSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal bSpliceExtrusions As Boolean, ByVal bSpliceWoodParts As Boolean)

        '-----------------------------------------------------------------------
        'Loop thru BOM parts
        '-----------------------------------------------------------------------
        For iBomPartIndex As Integer = oAssembly.Parts.Count - 1 To 0 Step -1 'reverse looping allows us to insert stuff during the loop without messing it up
            ' New pieces are inserted at iBomPartIndex + 1, behind the current index, so this
            ' backward walk never revisits them in the same pass.
            Dim oPart As MultilevelBomPart = oAssembly.Parts.Item(iBomPartIndex)

            '-----------------------------------------------------------------------
            'Check part: Make sure it's a straight part and meets additional requirements
            'The primary requirement is that the part has a cut length value. This is important for curved parts
            'or any other parts that specified cutting parameters outside of a standard "straight" cut.
            '-----------------------------------------------------------------------
            Dim oPartClass As MultilevelBomInstruction = oPart.Instructions.Item("Part Class")
            Dim oCutLength As MultilevelBomInstruction = oPart.Instructions.Item("Cut Length")
            Dim oRadius As MultilevelBomInstruction = oPart.Instructions.Item("Radius")
            ' A candidate must have Cut Length, no Radius, and a Part Class whose matching flag is
            ' on. The class tests use non-short-circuit And/Or, which is harmless here because the
            ' AndAlso chain has already checked oPartClass.
            If oCutLength IsNot Nothing AndAlso oRadius Is Nothing AndAlso oPartClass IsNot Nothing AndAlso _
              ((oPartClass.Value = "Aluminum Extrusion" And bSpliceExtrusions = True) Or _
                (oPartClass.Value = "Wood Part" And bSpliceWoodParts = True)) Then

                '-----------------------------------------------------------------------
                'Get splice variables
                '-----------------------------------------------------------------------
                Dim oBOMInstructionProfile As MultilevelBomInstruction = oPart.Instructions.Item("Profile")

                ' Only parts whose Profile instruction equals their own ID go on; parts with a
                ' missing or different Profile are left whole.
                If oBOMInstructionProfile IsNot Nothing AndAlso oBOMInstructionProfile.Value = oPart.ID Then

                    ' CSng throws if the Cut Length value is not numeric.
                    Dim fCutLength As Single = CSng(oCutLength.Value)
                    Dim fCutLength_Rounded As Single = fCutLength
                    ' When a rounded length exists, it replaces the raw length for the fit test;
                    ' the piece count later still divides the raw fCutLength.
                    Dim oCutLength_Rounder As MultilevelBomInstruction = oPart.Instructions.Item("Cut Length (Rounded)")
                    If oCutLength_Rounder IsNot Nothing Then
                        fCutLength_Rounded = CSng(oCutLength_Rounder.Value)
                    End If

                    ' This returns 0 for anything that is not an aluminum extrusion, so wood parts
                    ' test their rounded length without scrap.
                    Dim fScrapLength As Single = SpliceStraightParts_GetScrapLength_AluminumExtrusions(oPart)
                    Dim fLengthWithScrap As Single = fCutLength_Rounded + fScrapLength
                    Dim fMaximumCutstockLength As Single = 0.0
                    Dim bSplicingRequired As Boolean = False


                    ' This first Select only decides bSplicingRequired, and fMaximumCutstockLength
                    ' is only set in the wood branch. Any other class leaves the flag false.
                    Select Case oPartClass.Value
                        Case "Aluminum Extrusion"
                            ' The lookup is keyed on the profile and the length with scrap; a
                            ' missing or empty table marks the part for splicing.
                            Dim oPurchasePartTable As DataTable = CSSharedFunctions.BOM_GetPurchasedPartNumberByLength(LibraryObject, oBOMInstructionProfile.Value, fLengthWithScrap)
                            ' The table passes through
                            ' GetPaintedAluminumParts_CheckPartOrientation before its rows are
                            ' counted, the same way as in the stock-length lookup below.
                            GetPaintedAluminumParts_CheckPartOrientation(Nothing, Nothing, oPart, oPurchasePartTable)
                            If oPurchasePartTable Is Nothing OrElse oPurchasePartTable.Rows.Count = 0 Then
                                bSplicingRequired = True
                            End If
                            ' The table is disposed whether or not it had rows.
                            If oPurchasePartTable IsNot Nothing Then oPurchasePartTable.Dispose()
                        Case "Wood Part"
                            ' The template instructions below are added to a copy, so the real BOM
                            ' part is not changed by the fit test.
                            Dim oTempPart As MultilevelBomPart = CopyBOMParts(New MultilevelBomPart, oPart)
                            Dim oFinishedPartTemplate As MultilevelBomInstructionList = LookupSharepointValue_FinishedPartTemplate(CType(oCommon, VSACommon), oWindow, oAssembly, oTempPart)
                            ' If the template's Maximum Length is not greater than 0, splicing is
                            ' never triggered for this wood part.
                            Dim fMaximumFinishedPartLength As Single = GetInstructionValues_Numeric(oFinishedPartTemplate.Item("Maximum Length"))
                            If fMaximumFinishedPartLength > 0 Then
                                For Each oInstruction As MultilevelBomInstruction In oFinishedPartTemplate
                                    AddNewPartInstruction(oTempPart, oInstruction.Name, oInstruction.Value)
                                Next
                                AddProfileWidthThicknessInstructions(oWindow, oTempPart, oFinishedPartTemplate)
                                ' The species-based nominal limit replaces the template maximum
                                ' only when the template maximum is at most 192 and the species
                                ' limit is smaller. For example, a template of 168 with a thick
                                ' Alder part (limit 120) gives a cap of 120, while a template of
                                ' 240 keeps 240.
                                Dim fMaxLengthAdjusted As Single = SpliceStraightParts_GetMaxNominalCutStockLength(oTempPart)
                                fMaximumCutstockLength = fMaximumFinishedPartLength
                                If fMaximumFinishedPartLength <= 192 And fMaxLengthAdjusted < fMaximumFinishedPartLength Then
                                    fMaximumCutstockLength = fMaxLengthAdjusted
                                End If
                                ' The test uses the rounded length plus scrap, against the cap
                                ' chosen above.
                                If fLengthWithScrap > fMaximumCutstockLength Then
                                    bSplicingRequired = True
                                End If
                            End If
                        Case Else
                            'Not handled yet
                    End Select

                    '-----------------------------------------------------------------------
                    'Loop to figure out how many splices we need
                    'We'll check each CutstockSize value until we find the smallest multiple
                    '-----------------------------------------------------------------------
                    If bSplicingRequired Then
                        ' This second Select builds the candidate stock lengths. Extrusions
                        ' collect every distinct numeric Length row from the profile lookup; wood
                        ' parts use the single cap computed earlier.
                        Dim oCutstockLengths As New List(Of Single)
                        'Get array of possible lengths
                        Select Case oPartClass.Value
                            Case "Aluminum Extrusion"
                                ' This is the same lookup as before, now passed 0 for the length
                                ' instead of fLengthWithScrap.
                                Dim oPurchasePartTable As DataTable = CSSharedFunctions.BOM_GetPurchasedPartNumberByLength(LibraryObject, oBOMInstructionProfile.Value, 0)
                                GetPaintedAluminumParts_CheckPartOrientation(Nothing, Nothing, oPart, oPurchasePartTable)
                                If oPurchasePartTable IsNot Nothing AndAlso oPurchasePartTable.Rows.Count > 0 Then
                                    For Each oPurchasePartRow As DataRow In oPurchasePartTable.Rows
                                        ' Rows with a missing, non-numeric or already-collected
                                        ' Length are skipped, so the list holds unique values.
                                        If oPurchasePartRow.Item("Length") IsNot Nothing AndAlso IsNumeric(oPurchasePartRow.Item("Length")) _
                                          AndAlso Not oCutstockLengths.Contains(CSng(oPurchasePartRow.Item("Length"))) Then
                                            oCutstockLengths.Add(CSng(oPurchasePartRow.Item("Length")))
                                        End If
                                    Next
                                End If
                                If oPurchasePartTable IsNot Nothing Then oPurchasePartTable.Dispose()
                            Case "Wood Part"
                                oCutstockLengths.Add(fMaximumCutstockLength)
                            Case Else
                                'Not handled yet, this is where we'd look up the purchased part in the library but this is still handled just like wood parts
                        End Select
                        ' Sorting does not change the result, because the loop below keeps the
                        ' minimum count whatever the order.
                        oCutstockLengths.Sort()

                        ' An empty candidate list leaves the part whole, even though splicing was
                        ' marked as required.
                        If oCutstockLengths.Count > 0 Then
                            Dim iSplicePartsCount As Integer = 0
                            Dim fTotalLength_AdditionalOverlap As Single = 0.0
                            ' The overlap is the length with scrap minus the raw cut length, which
                            ' is rounding plus scrap. For example, cut 200, rounded 200.5 and
                            ' scrap 3 give an overlap of 3.5, taken off every stock length below.
                            If Not SinglesAreEqual(fLengthWithScrap, fCutLength) Then fTotalLength_AdditionalOverlap = fLengthWithScrap - fCutLength
                            ' The defaults are no spacing and a clockwise direction; only wood
                            ' parts read the offset table to change them.
                            Dim fSpliceSapce As Single = 0.0
                            Dim bSpliceCW As Boolean = True

                            Select Case oPartClass.Value
                                Case "Aluminum Extrusion"

                                Case "Wood Part"
                                    ' The first row with a non-null direction and a numeric offset
                                    ' wins. Any direction text other than "Counter-Clockwise"
                                    ' keeps the clockwise setting.
                                    Dim oSpliceOffsetDT As DataTable = CSSharedFunctions.BOM_GetWoodProfileSplicingOffsets(LibraryObject, oBOMInstructionProfile.Value)
                                    If oSpliceOffsetDT IsNot Nothing AndAlso oSpliceOffsetDT.Rows.Count > 0 Then
                                        For Each oCurrentRow As DataRow In oSpliceOffsetDT.Rows
                                            If oCurrentRow.Item("Splice Direction") IsNot Nothing AndAlso Not IsDBNull(oCurrentRow.Item("Splice Direction")) AndAlso oCurrentRow.Item("Offset") IsNot Nothing AndAlso IsNumeric(oCurrentRow.Item("Offset")) Then
                                                Dim sDirection As String = CStr(oCurrentRow.Item("Splice Direction"))
                                                If sDirection = "Counter-Clockwise" Then bSpliceCW = False
                                                fSpliceSapce = CSng(oCurrentRow.Item("Offset"))
                                                Exit For
                                            End If
                                        Next
                                    End If
                                    If oSpliceOffsetDT IsNot Nothing Then oSpliceOffsetDT.Dispose()
                                Case Else
                                    'Not handled yet
                            End Select

                            '-----------------------------------------------------------------------
                            'Step 1: Get smallest multiple
                            '-----------------------------------------------------------------------
                            For I As Integer = 0 To oCutstockLengths.Count - 1
                                'subtract splice spacing from each purchased part to make sure the  new pieces do not overlap
                                Dim fValue As Single = oCutstockLengths(I) - fTotalLength_AdditionalOverlap - fSpliceSapce
                                ' Stock lengths that the overlap and spacing use up entirely are
                                ' ignored. If all of them are, the count stays 0 and the part is
                                ' not spliced.
                                If fValue > 0.0 Then
                                    ' For example, cut 300 with stock lengths 144 and 192, overlap
                                    ' 3.5 and spacing 0 gives ceiling(300/140.5) = 3 and
                                    ' ceiling(300/188.5) = 2, so the count becomes 2.
                                    Dim iTemp As Integer = CInt(Math.Ceiling(fCutLength / fValue))
                                    ' The non-short-circuit Or is harmless; either the first
                                    ' candidate or a smaller count replaces the stored value.
                                    If iSplicePartsCount = 0 Or iSplicePartsCount > iTemp Then 'first time through loop or current cutstock value results in fewer parts
                                        iSplicePartsCount = iTemp
                                    End If
                                End If

                            Next


                            ' A count of 1 means the raw length fits a single stock piece, so the
                            ' part is left as it is.
                            If iSplicePartsCount > 1 Then 'Only splice if you need 2 or more pieces (Splice 1 of 2)(Splice 2 of 2)

                                '-----------------------------------------------------------------------
                                'Create list of new parts
                                'Step 2: Update values on spliced parts
                                'Step 3: Update values on remaining original part
                                '-----------------------------------------------------------------------
                                Dim oSpliceParts As New MultilevelBomPartList

                                ' The originals are captured before the loop because piece 0 is
                                ' oPart itself, and its angle instructions are removed in the
                                ' first iteration. Blank cut angles default to "90".
                                Dim sOriginal_CutAngle1 As String = GetInstructionValues(oPart.Instructions.Item("Cut Angle 1"))
                                If sOriginal_CutAngle1 = "" Then sOriginal_CutAngle1 = "90"
                                Dim sOriginal_CutAngle2 As String = GetInstructionValues(oPart.Instructions.Item("Cut Angle 2"))
                                If sOriginal_CutAngle2 = "" Then sOriginal_CutAngle2 = "90"

                                ' Blank bevels and edge angles stay blank. If both of a pair are
                                ' blank, that pair is not re-added to the end pieces.
                                Dim sOriginal_Bevel1 As String = GetInstructionValues(oPart.Instructions.Item("Bevel 1"))
                                Dim sOriginal_Bevel2 As String = GetInstructionValues(oPart.Instructions.Item("Bevel 2"))
                                Dim sOriginal_EdgeAngle1 As String = GetInstructionValues(oPart.Instructions.Item("Edge Angle 1"))
                                Dim sOriginal_EdgeAngle2 As String = GetInstructionValues(oPart.Instructions.Item("Edge Angle 2"))

                                ' Piece 0 reuses the original object, so it keeps its place in the
                                ' BOM; pieces 1..n-1 are collected for insertion after it.
                                For iPartIndex As Integer = 0 To iSplicePartsCount - 1
                                    '-----------------------------------------------------------------------
                                    'A) Variables and New Instruction Values
                                    'B) Switch on part position: First, Last, Middle
                                    '-----------------------------------------------------------------------
                                    Dim oNewPart As MultilevelBomPart

                                    If iPartIndex = 0 Then
                                        oNewPart = oPart
                                    Else
                                        ' Copies are taken from oPart after iteration 0 has
                                        ' already rewritten it, so whatever CopyBOMParts carries
                                        ' over comes from the updated first piece.
                                        oNewPart = CopyBOMParts(New MultilevelBomPart, oPart)
                                    End If

                                    ' The spacing moves the joint without changing the total. The
                                    ' first piece gains the offset, the last loses it, and middle
                                    ' pieces are unchanged; counter-clockwise flips both signs.
                                    ' For example, cut 300 in 2 pieces with spacing 2 gives 152
                                    ' and 148 clockwise, or 148 and 152 counter-clockwise.
                                    Dim fSpliceAdjustment As Single = 0.0
                                    If iPartIndex = 0 Then
                                        fSpliceAdjustment = fSpliceSapce
                                    ElseIf iPartIndex = iSplicePartsCount - 1 Then
                                        fSpliceAdjustment = -fSpliceSapce
                                    End If
                                    If bSpliceCW = False Then fSpliceAdjustment = -fSpliceAdjustment


                                    ' The base share is the raw cut length divided evenly, before
                                    ' any rounding difference is added.
                                    Dim fNewPartCutLength As Single = fCutLength / iSplicePartsCount + fSpliceAdjustment
                                    Dim fNewPartCutLength_Rounded As Single = fNewPartCutLength

                                    'Remove instructions from old part
                                    If oNewPart.Instructions.Item("Cut Length") IsNot Nothing Then oNewPart.Instructions.Remove(oNewPart.Instructions.Item("Cut Length"))
                                    ' Every length variant and every end-angle instruction is
                                    ' cleared, so that values inherited from the original or from
                                    ' piece 0 cannot sit next to the new ones.
                                    If oNewPart.Instructions.Item("Cut Length (Fractional Inches)") IsNot Nothing Then oNewPart.Instructions.Remove(oNewPart.Instructions.Item("Cut Length (Fractional Inches)"))
                                    If oNewPart.Instructions.Item("Cut Length (Rounded)") IsNot Nothing Then oNewPart.Instructions.Remove(oNewPart.Instructions.Item("Cut Length (Rounded)"))
                                    If oNewPart.Instructions.Item("Cut Length (Rounded) (Fractional Inches)") IsNot Nothing Then oNewPart.Instructions.Remove(oNewPart.Instructions.Item("Cut Length (Rounded) (Fractional Inches)"))

                                    If oNewPart.Instructions.Item("Cut Angle 1") IsNot Nothing Then oNewPart.Instructions.Remove(oNewPart.Instructions.Item("Cut Angle 1"))
                                    If oNewPart.Instructions.Item("Cut Angle 2") IsNot Nothing Then oNewPart.Instructions.Remove(oNewPart.Instructions.Item("Cut Angle 2"))
                                    If oNewPart.Instructions.Item("Bevel 1") IsNot Nothing Then oNewPart.Instructions.Remove(oNewPart.Instructions.Item("Bevel 1"))
                                    If oNewPart.Instructions.Item("Bevel 2") IsNot Nothing Then oNewPart.Instructions.Remove(oNewPart.Instructions.Item("Bevel 2"))
                                    If oNewPart.Instructions.Item("Edge Angle 1") IsNot Nothing Then oNewPart.Instructions.Remove(oNewPart.Instructions.Item("Edge Angle 1"))
                                    If oNewPart.Instructions.Item("Edge Angle 2") IsNot Nothing Then oNewPart.Instructions.Remove(oNewPart.Instructions.Item("Edge Angle 2"))

                                    'Add new
                                    AddNewPartInstruction(oNewPart, "Cut Length", fNewPartCutLength)
                                    ' The ID is added only when it is missing, so a piece that
                                    ' already carries one keeps it; SpliceAddIndicators groups
                                    ' pieces by this value.
                                    If oNewPart.Instructions.Item("BOM_SpliceID") Is Nothing Then
                                        AddNewPartInstruction(oNewPart, "BOM_SpliceID", Guid.NewGuid.ToString)
                                    End If
                                    If oNewPart.Instructions.Item("BOM_SpliceInfo") Is Nothing Then
                                        ' The info string records the offset and the direction
                                        ' taken from the offset table, and it too is added only
                                        ' when missing.
                                        Dim sSpliceInfo As String = "SpliceOffset=" & fSpliceSapce & ", Direction="
                                        If bSpliceCW Then sSpliceInfo &= "CW" Else sSpliceInfo &= "CCW"
                                        AddNewPartInstruction(oNewPart, "BOM_SpliceInfo", sSpliceInfo)
                                    End If
                                    '-----------------------------------------------------------------------
                                    ' Update old instructions
                                    '-----------------------------------------------------------------------
                                    If iPartIndex = 0 Then
                                        ' The first piece keeps the original Cut Angle 1 at its
                                        ' outer end. The joint end is squared at 90, with its
                                        ' bevel set to 0 and its edge angle to 90.
                                        AddNewPartInstruction(oNewPart, "Cut Angle 1", sOriginal_CutAngle1)
                                        AddNewPartInstruction(oNewPart, "Cut Angle 2", 90)
                                        If Not (sOriginal_Bevel1 = "" And sOriginal_Bevel2 = "") Then
                                            AddNewPartInstruction(oNewPart, "Bevel 1", sOriginal_Bevel1)
                                            AddNewPartInstruction(oNewPart, "Bevel 2", 0)
                                        End If
                                        If Not (sOriginal_EdgeAngle1 = "" And sOriginal_EdgeAngle2 = "") Then
                                            AddNewPartInstruction(oNewPart, "Edge Angle 1", sOriginal_EdgeAngle1)
                                            AddNewPartInstruction(oNewPart, "Edge Angle 2", 90)
                                        End If
                                        ' The difference between the rounded and raw lengths goes
                                        ' only onto the end pieces. For example, a raw share of
                                        ' 150 with a raw cut of 300 and a rounded cut of 300.25
                                        ' gives a rounded length of 150.25.
                                        If Not SinglesAreEqual(fCutLength, fCutLength_Rounded) Then fNewPartCutLength_Rounded += fCutLength_Rounded - fCutLength
                                        AddNewPartInstruction(oNewPart, "Cut Length (Rounded)", fNewPartCutLength_Rounded)
                                        ' This runs after Cut Length (Rounded) is set, so it sees
                                        ' the new per-piece value.
                                        AddCutLengthRounded_Wood_ConvertRoundedToMath(oNewPart)
                                    ElseIf iPartIndex = iSplicePartsCount - 1 Then
                                        AddNewPartInstruction(oNewPart, "Cut Angle 1", 90)
                                        ' The last piece mirrors the first: the joint is at end 1,
                                        ' and the original end-2 cut, bevel and edge angle are
                                        ' kept.
                                        AddNewPartInstruction(oNewPart, "Cut Angle 2", sOriginal_CutAngle2)
                                        If Not (sOriginal_Bevel1 = "" And sOriginal_Bevel2 = "") Then
                                            AddNewPartInstruction(oNewPart, "Bevel 1", 0)
                                            AddNewPartInstruction(oNewPart, "Bevel 2", sOriginal_Bevel2)
                                        End If
                                        If Not (sOriginal_EdgeAngle1 = "" And sOriginal_EdgeAngle2 = "") Then
                                            AddNewPartInstruction(oNewPart, "Edge Angle 1", 90)
                                            AddNewPartInstruction(oNewPart, "Edge Angle 2", sOriginal_EdgeAngle2)
                                        End If
                                        If Not SinglesAreEqual(fCutLength, fCutLength_Rounded) Then fNewPartCutLength_Rounded += fCutLength_Rounded - fCutLength
                                        AddNewPartInstruction(oNewPart, "Cut Length (Rounded)", fNewPartCutLength_Rounded)
                                        AddCutLengthRounded_Wood_ConvertRoundedToMath(oNewPart)
                                        ' The last piece is appended after the middle pieces,
                                        ' which completes the order 2..n.
                                        oSpliceParts.Add(oNewPart)
                                    Else
                                        ' Middle pieces are square at both ends. They get no bevel
                                        ' or edge-angle instructions, and their rounded length
                                        ' equals their raw share.
                                        AddNewPartInstruction(oNewPart, "Cut Angle 1", 90)
                                        AddNewPartInstruction(oNewPart, "Cut Angle 2", 90)
                                        AddNewPartInstruction(oNewPart, "Cut Length (Rounded)", fNewPartCutLength_Rounded)
                                        AddCutLengthRounded_Wood_ConvertRoundedToMath(oNewPart)
                                        oSpliceParts.Add(oNewPart)
                                    End If
                                Next
                                If oSpliceParts.Count > 0 Then
                                    ' The range goes directly after the original, so the BOM reads
                                    ' piece 1, 2, ... n in a row.
                                    oAssembly.Parts.InsertRange(iBomPartIndex + 1, oSpliceParts)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        '-----------------------------------------------------------------------
        'Recursively call ourselves to handle sub-assemblies
        '-----------------------------------------------------------------------
        SpliceAddIndicators(oAssembly)
        ' Indicators are settled for this level before recursing. Enumerating oAssembly yields its
        ' child assemblies, and each child handles its own parts and indicators.
        For Each oChildAssembly As MultilevelBom In oAssembly
            SpliceStraightParts(oCommon, oWindow, oChildAssembly, bSpliceExtrusions, bSpliceWoodParts)
        Next
    End Sub

    ''' <summary>
    ''' Returns the scrap allowance for aluminum extrusions only: 3 for an "Anodized" finish, 1 for
    ''' one named profile with any other finish, and 0 in every other case, including parts of any
    ''' other class.
    ''' </summary>
    Private Function SpliceStraightParts_GetScrapLength_AluminumExtrusions(ByVal oPart As MultilevelBomPart) As Single
        Dim fScrapLength As Single = 0.0
        If Not GetInstructionValues(oPart.Instructions.Item("Part Class")) = "Aluminum Extrusion" Then Return 0.0
        Dim sFinish As String = GetInstructionValues(oPart.Instructions.Item("Finish Type"))
        Dim sProfile As String = GetInstructionValues(oPart.Instructions.Item("Profile"))
        Select Case sFinish
            Case "Anodized"
                fScrapLength = 3
            Case Else
                If sProfile = "BU876" Then fScrapLength = 1
        End Select
        Return fScrapLength
    End Function
    ''' <summary>
    ''' Returns a species-based stock length limit, 192 by default. The species comes from Cutstock
    ''' Species, then Species, then the Interior or Exterior Species chosen by Species Orientation.
    ''' Both SpliceStraightParts (as a cap) and SpliceCutstockParts (as the sole stock length) call
    ''' it with a copied part.
    ''' </summary>
    Private Function SpliceStraightParts_GetMaxNominalCutStockLength(ByVal oClonedPart As MultilevelBomPart) As Single
        Dim fMaximumCutstockLength As Single = 192.0
        '-----------------------------------------------------------------------
        'Fetch Values
        '-----------------------------------------------------------------------
        Dim sSpecies As String = GetInstructionValues(oClonedPart.Instructions.Item("Cutstock Species"))

        ' Each fallback applies only while the species read so far is blank.
        If sSpecies = "" Then sSpecies = GetInstructionValues(oClonedPart.Instructions.Item("Species"))
        If sSpecies = "" Then
            Dim sSpeciesOrientation As String = GetInstructionValues(oClonedPart.Instructions.Item("Species Orientation"))
            ' Interior is tested first, so an orientation text containing both words uses Interior
            ' Species.
            If sSpeciesOrientation.Contains("Interior") Then
                sSpecies = GetInstructionValues(oClonedPart.Instructions.Item("Interior Species"))
            ElseIf sSpeciesOrientation.Contains("Exterior") Then
                sSpecies = GetInstructionValues(oClonedPart.Instructions.Item("Exterior Species"))
            End If
        End If

        ' The matches use Contains, so any species text that includes these words qualifies. Alder
        ' is tested before Cherry and Walnut.
        If sSpecies.Contains("Alder") Then
            fMaximumCutstockLength = 120.0
            ' Overall Cutstock Thickness is preferred; Cutstock Thickness is read only when the
            ' first reads as 0.
            Dim fThickness As Single = GetInstructionValues_Numeric(oClonedPart.Instructions.Item("Overall Cutstock Thickness"))
            If fThickness = 0 Then fThickness = GetInstructionValues_Numeric(oClonedPart.Instructions.Item("Cutstock Thickness"))
            ' A thickness of 0 (nothing found) keeps the Alder limit at 120. For example, a
            ' thickness of 0.75 raises it to 144, while 1.0 stays at 120.
            If fThickness > 0 And fThickness <= 0.9375 Then
                fMaximumCutstockLength = 144
            End If
        ElseIf sSpecies.Contains("Cherry") Or sSpecies.Contains("Walnut") Then
            fMaximumCutstockLength = 144.0
        End If
        Return fMaximumCutstockLength
    End Function
#End Region

#Region "Splice - Cutstock"
    ''' <summary>
    ''' Splits any non-veneer part with a Cut Length that exceeds its species limit into equal
    ''' pieces. The overlap allowance is measured against oFinishedPart's length, not against the
    ''' part's own rounded length. There are no angle, spacing or direction adjustments: every piece
    ''' gets the same length, and only the lengths and the splice ID are rewritten.
    ''' </summary>
    Private Sub SpliceCutstockParts(ByVal oCommon As AVSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oFinishedPart As MultilevelBomPart, ByVal bSpliceCutstock As Boolean)
        '-----------------------------------------------------------------------
        'Loop thru BOM parts
        '-----------------------------------------------------------------------
        For iBomPartIndex As Integer = oAssembly.Parts.Count - 1 To 0 Step -1 'reverse looping allows us to insert stuff during the loop without messing it up
            Dim oPart As MultilevelBomPart = oAssembly.Parts.Item(iBomPartIndex)
            ' No Part Class filter applies here; every part with a Cut Length is considered unless
            ' its Cutstock Class is "Veneer".
            Dim oCutLength As MultilevelBomInstruction = oPart.Instructions.Item("Cut Length")
            Dim sCutstockClass As String = GetInstructionValues(oPart.Instructions.Item("Cutstock Class"))
            If oCutLength IsNot Nothing Then
                ' The flag is checked inside the loop. When it is false nothing is spliced, but
                ' the indicator pass and the recursion below still run.
                If bSpliceCutstock Then
                    If Not sCutstockClass = "Veneer" Then

                        Dim fCutLength As Single = CSng(oCutLength.Value)
                        Dim fCutLength_Rounded As Single = fCutLength
                        Dim oCutLength_Rounder As MultilevelBomInstruction = oPart.Instructions.Item("Cut Length (Rounded)")
                        If oCutLength_Rounder IsNot Nothing Then
                            fCutLength_Rounded = CSng(oCutLength_Rounder.Value)
                        End If
                        ' Scrap is fixed at 0, so the fit test uses the rounded length alone.
                        Dim fScrapLength As Single = 0
                        Dim fLengthWithScrap As Single = fCutLength_Rounded + fScrapLength
                        Dim bSplicingRequired As Boolean = False

                        Dim oTempPart As MultilevelBomPart = CopyBOMParts(New MultilevelBomPart, oPart)
                        ' The limit is read from a copy. Because this method never adds anything
                        ' to that copy, the result is the same as reading the part itself.
                        Dim fMaximumCutstockLength As Single = SpliceStraightParts_GetMaxNominalCutStockLength(oTempPart)
                        If fLengthWithScrap > fMaximumCutstockLength Then
                            bSplicingRequired = True
                        End If
                        If bSplicingRequired Then
                            Dim oCutstockLengths As New List(Of Single)
                            ' There is only ever one candidate, the species limit, so the list and
                            ' the sort here carry a single value.
                            oCutstockLengths.Add(fMaximumCutstockLength)
                            oCutstockLengths.Sort()
                            If oCutstockLengths.Count > 0 Then
                                Dim iSplicePartsCount As Integer = 0
                                Dim fTotalLength_AdditionalOverlap As Single = 0.0
                                ' The finished part's rounded length is preferred, with its raw
                                ' Cut Length as the fallback when the rounded one reads as 0.
                                Dim fLengthOfPieceGoingOutside_Stock As Single = GetInstructionValues_Numeric(oFinishedPart.Instructions.Item("Cut Length (Rounded)"))
                                If fLengthOfPieceGoingOutside_Stock = 0 Then fLengthOfPieceGoingOutside_Stock = GetInstructionValues_Numeric(oFinishedPart.Instructions.Item("Cut Length"))
                                ' The equality test uses the length with scrap, but the
                                ' subtraction uses the raw cut length. For example, a cutstock cut
                                ' of 250 against a finished length of 248 gives an overlap of 2;
                                ' when the lengths match, the overlap stays 0.
                                If Not SinglesAreEqual(fLengthWithScrap, fLengthOfPieceGoingOutside_Stock) Then fTotalLength_AdditionalOverlap = fCutLength - fLengthOfPieceGoingOutside_Stock
                                For I As Integer = 0 To oCutstockLengths.Count - 1
                                    Dim fValue As Single = oCutstockLengths(I) - fTotalLength_AdditionalOverlap
                                    If fValue > 0.0 Then
                                        ' For example, cut 250 with limit 120 and overlap 2 gives
                                        ' ceiling(250/118) = 3 pieces.
                                        Dim iTemp As Integer = CInt(Math.Ceiling(fCutLength / fValue))
                                        If iSplicePartsCount = 0 Or iSplicePartsCount > iTemp Then 'first time through loop or current cutstock value results in fewer parts
                                            iSplicePartsCount = iTemp
                                        End If
                                    End If

                                Next
                                If iSplicePartsCount > 1 Then
                                    Dim oSpliceParts As New MultilevelBomPartList
                                    For iPartIndex As Integer = 0 To iSplicePartsCount - 1
                                        Dim oNewPart As MultilevelBomPart
                                        If iPartIndex = 0 Then
                                            oNewPart = oPart
                                        Else
                                            oNewPart = CopyBOMParts(New MultilevelBomPart, oPart)
                                        End If
                                        ' Each of the n-1 joints adds one overlap to the total
                                        ' before splitting: (250 + 3*2)/3 = 85.33. The next step
                                        ' rounds this up to a whole inch, 86, and caps it at
                                        ' fMaximumCutstockLength. All pieces get the same length.
                                        Dim fNewPartCutLength As Single = (fCutLength + fTotalLength_AdditionalOverlap * (iSplicePartsCount - 1)) / iSplicePartsCount
                                        ' Rounding up may not push a piece past the species limit;
                                        ' in that case the piece is set to exactly the limit.
                                        If CSng(Math.Ceiling(fNewPartCutLength)) <= fMaximumCutstockLength Then
                                            fNewPartCutLength = CSng(Math.Ceiling(fNewPartCutLength))
                                        Else
                                            fNewPartCutLength = fMaximumCutstockLength
                                        End If
                                        If oNewPart.Instructions.Item("Cut Length") IsNot Nothing Then oNewPart.Instructions.Remove(oNewPart.Instructions.Item("Cut Length"))
                                        If oNewPart.Instructions.Item("Cut Length (Fractional Inches)") IsNot Nothing Then oNewPart.Instructions.Remove(oNewPart.Instructions.Item("Cut Length (Fractional Inches)"))
                                        If oNewPart.Instructions.Item("Cut Length (Rounded)") IsNot Nothing Then oNewPart.Instructions.Remove(oNewPart.Instructions.Item("Cut Length (Rounded)"))
                                        If oNewPart.Instructions.Item("Cut Length (Rounded) (Fractional Inches)") IsNot Nothing Then oNewPart.Instructions.Remove(oNewPart.Instructions.Item("Cut Length (Rounded) (Fractional Inches)"))
                                        AddNewPartInstruction(oNewPart, "Cut Length", fNewPartCutLength)
                                        If oNewPart.Instructions.Item("BOM_SpliceID") Is Nothing Then
                                            AddNewPartInstruction(oNewPart, "BOM_SpliceID", Guid.NewGuid.ToString)
                                        End If
                                        ' This call sits inside the piece loop, so it runs once
                                        ' per piece, always with the original cut length.
                                        AddNewAssembyInstruction(oAssembly, "Cutstock Length", fCutLength)
                                        ' Piece 0 is the original object, already in the BOM, so
                                        ' only pieces 1..n-1 are queued for insertion.
                                        If iPartIndex = 0 Then
                                        ElseIf iPartIndex = iSplicePartsCount - 1 Then
                                            oSpliceParts.Add(oNewPart)
                                        Else
                                            oSpliceParts.Add(oNewPart)
                                        End If
                                    Next
                                    If oSpliceParts.Count > 0 Then
                                        ' The copies go directly after the original, so the pieces
                                        ' stay together in order.
                                        oAssembly.Parts.InsertRange(iBomPartIndex + 1, oSpliceParts)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        '-----------------------------------------------------------------------
        'Recursively call ourselves to handle sub-assemblies
        '-----------------------------------------------------------------------
        SpliceAddIndicators(oAssembly)
        ' Every sub-assembly receives the same oFinishedPart, so overlaps at all levels are
        ' measured against that one part.
        For Each oChildAssembly As MultilevelBom In oAssembly
            SpliceCutstockParts(oCommon, oWindow, oChildAssembly, oFinishedPart, bSpliceCutstock)
        Next

    End Sub

#End Region

End Class
