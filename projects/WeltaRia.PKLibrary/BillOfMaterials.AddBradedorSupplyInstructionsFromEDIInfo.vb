' Converts a bill-of-materials part's EDI instructions into "WS_" supply instructions using
' attribute group 364, and assigns Manawa warehouse locations to parts throughout every window's
' multilevel BOM. The EDI routine looks up each EDI-prefixed instruction by name, then by name
' plus value, and falls back to passing the EDI value through. The location routine makes three
' passes over the late-bound Common object. The first pass sets locations per window, folder and
' level-2 BOM from the work center. The second splits a combined labor/overhead instruction into
' three. The third gives the top-level BOM parts a specials or shipping location.
Imports System.Data.OleDb

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Every instruction whose name starts with "EDI" yields at most one new instruction. The
    ''' original EDI instructions stay on the part.
    ''' </summary>
    Private Sub AddBradedorSupplyInstructionsFromEDIInfo(ByVal oWindow As ParadigmPlus.AWindow, ByVal oPart As CommonLibrary.MultilevelBomPart)

        ' New instructions are collected here and appended only after the loop, so
        ' oPart.Instructions is not changed while For Each is walking it.
        Dim oTempInstructions1 As New CommonLibrary.MultilevelBomInstructionList
        For Each oInstrction As CommonLibrary.MultilevelBomInstruction In oPart.Instructions
            Dim oTempInstruction As CommonLibrary.MultilevelBomInstruction
            If oInstrction.Name.StartsWith("EDI") Then
                Dim bNoAttrSet As Boolean = False

                ' This name-only query decides the branch. Single quotes are doubled so the name
                ' stays a valid SQL literal, e.g. EDI X's becomes 'EDI X''s'.
                Dim sSQL As String = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 364" &
                    " AND Attr1 = '" & oInstrction.Name.Replace("'", "''") & "'"
                Dim sBradedorInstText As String = DataLookupAttr(sSQL, "AttrValue")

                ' An AttrValue of "*" or an empty result means no specific supply value is
                ' configured, so the Else branch below copies the EDI value through unchanged.
                If sBradedorInstText = "*" Or sBradedorInstText = "" Then
                    bNoAttrSet = True
                End If

                If bNoAttrSet = False Then
                    Dim bNoSupplyMatch As Boolean
                    ' Narrows the lookup to the row whose Attr3 equals the EDI instruction's
                    ' value. Example: row Attr1 "EDI Color", Attr3 "White", Attr2 "Exterior
                    ' Color", AttrValue "W01" turns EDI Color = White into WS_Exterior Color =
                    ' W01.
                    Dim sSQL2 As String = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 364" &
                        " AND Attr1 = '" & oInstrction.Name.Replace("'", "''") & "' AND Attr3 = '" & Replace(oInstrction.Value, "'", "''") & "'"
                    Dim sSupplyInst As String = DataLookupAttr(sSQL2, "Attr2")
                    Dim sSupplyValue As String = DataLookupAttr(sSQL2, "AttrValue")

                    If sSupplyInst <> "" Then
                        oTempInstruction = New CommonLibrary.MultilevelBomInstruction("WS_" & sSupplyInst, sSupplyValue)
                        oTempInstructions1.Add(oTempInstruction)

                    Else
                        ' No row matched the value, so the name-only query is repeated.
                        sSQL2 = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 364" &
                        " AND Attr1 = '" & oInstrction.Name.Replace("'", "''") & "'"
                        sSupplyInst = DataLookupAttr(sSQL2, "Attr2")
                        sSupplyValue = DataLookupAttr(sSQL2, "AttrValue")

                        ' "*" in AttrValue means the EDI value itself is used. If Attr2 is empty
                        ' or AttrValue is anything else, no instruction is added for this EDI
                        ' instruction.
                        If sSupplyInst <> "" And sSupplyValue = "*" Then
                            sSupplyValue = oInstrction.Value

                            oTempInstruction = New CommonLibrary.MultilevelBomInstruction("WS_" & sSupplyInst, sSupplyValue)
                            oTempInstructions1.Add(oTempInstruction)
                        Else
                            bNoSupplyMatch = True
                        End If
                    End If

                Else

                    ' Attr2 names the target instruction. When it is empty the EDI name is kept,
                    ' giving e.g. WS_EDI Color.
                    Dim sSIInstruction As String = DataLookupAttr(sSQL, "Attr2")
                    If sSIInstruction = "" Then
                        sSIInstruction = oInstrction.Name
                    End If
                    Dim sSIValue As String = oInstrction.Value
                    oTempInstruction = New CommonLibrary.MultilevelBomInstruction("WS_" & sSIInstruction, sSIValue)
                    oTempInstructions1.Add(oTempInstruction)

                End If


            End If
        Next

        ' Appended in creation order, after all existing instructions.
        For Each oNewInst As CommonLibrary.MultilevelBomInstruction In oTempInstructions1
            oPart.Instructions.Add(oNewInst)
        Next

    End Sub


    ''' <summary>
    ''' Common is a late-bound Object, so every member access below is resolved at run time.
    ''' Locations are set first, so the later passes work on parts that already carry them.
    ''' </summary>
    Private Sub SetWarehouseLocationsToParts_Vinyl(Common As Object)


        'For Vinyl
        'This procedure handles bill of materials for the siding products with Vinyl.

        Dim iFolder As Integer
        Dim iFolderCount As Integer = 0
        Dim iFolderForManawa As Integer
        For iFolderForManawa = 0 To Common.Windows.Count - 1

            ' Arguments for the library call are packed as an object array: the current window and
            ' the literal "Unit".
            Dim dimValuesforUnit(1) As Object
            dimValuesforUnit(0) = Common.Windows(iFolderForManawa)
            dimValuesforUnit(1) = "Unit"

            Dim sUnit As String

            ' sUnit is computed once per window and is used only to remap "Manawa Loose" work
            ' centers.
            sUnit = LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions",
                "GetProductionLine_Units_Wood", dimValuesforUnit)

            For iFolder = 0 To Common.Windows(iFolderForManawa).MultiLevelBOM.Count - 1

                Dim sWCValue As String = ""

                Dim oMultiLevelBOM As CommonLibrary.MultilevelBom

                ' If there is no Work Center instruction, sWCValue stays "", no case below
                ' matches, and the parts get empty location and description strings.
                If Common.Windows(iFolderForManawa).MultiLevelBOM(iFolder).instructions("Work Center") IsNot Nothing Then


                    sWCValue = Common.Windows(iFolderForManawa).MultiLevelBOM(iFolder).instructions("Work Center").value

                End If
                ' Radius specials are classified by their Product value instead, so Product
                ' "Casement" still maps to M-CSMT.
                If sWCValue = "Manawa Specials - Radius" Then

                    sWCValue = Common.Windows(iFolderForManawa).MultiLevelBOM(iFolder).instructions("Product").value

                End If
                ' Only level-2 BOMs whose names contain Frame, Sash, Panel or Sill get locations.
                ' PassInstructionstoSameParts still runs for every level-2 BOM.
                For Each oMultiLevelBOM In Common.Windows(iFolderForManawa).MultiLevelBOM(iFolder)

                    If (oMultiLevelBOM.Name.Contains("Frame") Or oMultiLevelBOM.Name.Contains("Sash") Or
                    oMultiLevelBOM.Name.Contains("Panel") Or oMultiLevelBOM.Name.Contains("Sill")) Then

                        Dim sLocation As String = ""
                        Dim sDescription As String = ""



                        ' Example: sUnit "Patio Assembly" turns "Manawa Loose" into "Patio", which
                        ' maps to M-PATIO. The overwritten sWCValue carries over to the rest of
                        ' this folder's level-2 BOMs.
                        If sWCValue = "Manawa Loose" And sUnit.Contains(" Assembly") Then

                            sWCValue = sUnit.Replace(" Assembly", "")

                        End If
                        ' Only the first true case applies, so the order matters. Hung work
                        ' centers are split by BOM name, so a Hung Panel or Sill matches only if
                        ' the value also contains Patio or Teutonic.
                        Select Case True
                            Case sWCValue = "Casement"
                                sLocation = "M-CSMT"
                                sDescription = "Manawa Casement"
                            Case sWCValue.Contains("Hung") And oMultiLevelBOM.Name.Contains("Sash")
                                sLocation = "M-SASH"
                                sDescription = "Manawa Hung Sash"
                            Case sWCValue.Contains("Hung") And oMultiLevelBOM.Name.Contains("Frame")
                                sLocation = "M-Frame"
                                sDescription = "Manawa Hung Frame"
                            Case sWCValue.Contains("Patio")
                                sLocation = "M-PATIO"
                                sDescription = "Manawa Patio"
                            Case sWCValue.Contains("Teutonic")
                                sLocation = "M-TEUTONIC"
                                sDescription = "Manawa Teutonic"
                        End Select

                        ' Gathers parts from this level-2 BOM and its level-3 children that either
                        ' have no Cut Length or are rebar. Levels named Glass are skipped.
                        Dim oParts As New CommonLibrary.MultilevelBomPartList
                        For Each oChildPart As CommonLibrary.MultilevelBomPart In oMultiLevelBOM.Parts
                            Dim sPartClass As String = GetInstructionValues(oChildPart.Instructions("Part Class"))
                            Dim sColor As String = GetInstructionValues(oChildPart.Instructions("Color"))
                            Dim oAlummMainBar As Boolean = ((sPartClass = "Aluminum Extrusion") And (sColor = "Mill"))
                            ' Or evaluates every operand, so Description is read even when Cut
                            ' Length is missing.
                            If oChildPart.Instructions("Cut Length") Is Nothing Or oChildPart.Description.Contains("Re-Bar") Or oChildPart.Description.Contains("Rebar") Then
                                If oMultiLevelBOM.Name <> "Glass" Then

                                    oParts.Add(oChildPart)
                                End If

                            End If
                        Next
                        For Each oLevel3 As CommonLibrary.MultilevelBom In oMultiLevelBOM
                            For Each oChildPart As CommonLibrary.MultilevelBomPart In oLevel3.Parts
                                Dim sPartClass As String = GetInstructionValues(oChildPart.Instructions("Part Class"))
                                Dim sColor As String = GetInstructionValues(oChildPart.Instructions("Color"))
                                Dim oAlummMainBar As Boolean = ((sPartClass = "Aluminum Extrusion") And (sColor = "Mill"))
                                If oChildPart.Instructions("Cut Length") Is Nothing Or oChildPart.Description.Contains("Re-Bar") Or oChildPart.Description.Contains("Rebar") Then
                                    If oLevel3.Name <> "Glass" Then

                                        oParts.Add(oChildPart)
                                    End If
                                End If
                            Next

                        Next


                        ' Only the parts returned by CreatePartsListForLookup receive the
                        ' location, and all of them share this BOM's one description/location
                        ' pair.
                        If oParts.Count > 0 Then
                            Dim oIMParts As New CommonLibrary.MultilevelBomPartList

                            oIMParts = CreatePartsListForLookup(Common, oParts)
                            If oIMParts.Count > 0 Then

                                For Each oChildPart As CommonLibrary.MultilevelBomPart In oIMParts

                                    AddLocationInstructions(oChildPart, sDescription, sLocation)
                                Next
                            End If
                        End If

                    End If
                    PassInstructionstoSameParts(oMultiLevelBOM)

                Next

            Next

        Next

        ' Second pass: walks the level-2 parts of every window again, looking only for the Manawa
        ' Labor+Overhead part.
        For iFolderCount = 0 To Common.Windows.Count - 1
            For iFolder = 0 To Common.Windows(iFolderCount).MultiLevelBOM.Count - 1
                For Each oParts As CommonLibrary.MultilevelBomPart In Common.Windows(iFolderCount).MultiLevelBOM(iFolder).Parts
                    If oParts.ID = "Manawa Labor+Overhead" Then

                        Dim oPartList As New CommonLibrary.MultilevelBomPartList
                        Dim oPartsListDecoded As New CommonLibrary.MultilevelBomPartList
                        oPartList.Add(oParts)
                        Dim sBomLevel As String = "MultiLevelBOM"


                        oPartsListDecoded = LookupIMValue_PartList(Common, oPartList, sBomLevel)
                        ' The instruction named "MultiLevelBOM" on the part itself is read after
                        ' the lookup. If it is absent, the part is left unchanged.
                        If oParts.Instructions(sBomLevel) IsNot Nothing Then


                            Dim sValue As String = oParts.Instructions(sBomLevel).Value
                            ' The split happens only when all three names appear in the value. The
                            ' value is parsed as XML text, and each named entry's value is
                            ' extracted.
                            If sValue.Contains("Manawa Overhead-Fixed") And sValue.Contains("Manawa Overhead-Variable") And sValue.Contains("Manawa Labor") Then
                                Dim sManLabor As String = FindXMLInstructionValueByName(sValue, "Manawa Labor")
                                Dim sManOverheadFixed As String = FindXMLInstructionValueByName(sValue, "Manawa Overhead-Fixed")
                                Dim sManOverheadVariable As String = FindXMLInstructionValueByName(sValue, "Manawa Overhead-Variable")

                                ' The combined instruction is reused as Manawa Labor, and the two
                                ' overhead instructions are added beside it, so one instruction
                                ' becomes three.
                                oParts.Instructions(sBomLevel).Value = sManLabor
                                oParts.Instructions(sBomLevel).Name = "Manawa Labor"

                                AddNewPartInstruction(oParts, "Manawa Overhead-Fixed", sManOverheadFixed)

                                AddNewPartInstruction(oParts, "Manawa Overhead-Variable", sManOverheadVariable)

                            End If
                        End If
                    End If
                Next
            Next
        Next

        Dim sLevel2Name As String
        Dim sDesc As String

        ' Third pass: covers only parts placed directly on each top-level BOM.
        For Each oMultiLevelBom As CommonLibrary.MultilevelBom In Common.MultiLevelBOM

            sLevel2Name = "Specials"
            sDesc = "M-SPECIALS"
            Dim sLocation As String = "Manawa Specials"


            Dim oPartList As New CommonLibrary.MultilevelBomPartList
            For Each oPart As CommonLibrary.MultilevelBomPart In oMultiLevelBom.Parts
                Dim bIsAlumMainBar As Boolean
                Dim sPartClass As String = GetInstructionValues(oPart.Instructions("Part Class"))
                Dim sColor As String = GetInstructionValues(oPart.Instructions("Color"))
                bIsAlumMainBar = (sPartClass = "Aluminum Extrusion" And sColor = "Mill")


                ' Unlike the first pass, this filter also excludes mill-finish aluminum
                ' extrusions, and it does not keep rebar that has a Cut Length.
                If oPart.Instructions("Cut Length") Is Nothing And bIsAlumMainBar = False Then
                    oPartList.Add(oPart)
                End If
            Next
            If oPartList.Count > 0 Then
                Dim oIMParts As New CommonLibrary.MultilevelBomPartList
                oIMParts = CreatePartsListForLookup(Common, oPartList)
                If oIMParts.Count > 0 Then

                    For Each oPart As CommonLibrary.MultilevelBomPart In oIMParts
                        ' Part 500080 goes to shipping. Both values are reset on every iteration,
                        ' so the shipping location never carries over to the next part.
                        If oPart.ID = "500080" Then
                            sDesc = "M-SHIP"
                            sLocation = "Manawa Shipping"
                        Else
                            sDesc = "M-SPECIALS"
                            sLocation = "Manawa Specials"
                        End If
                        AddLocationInstructions(oPart, sLocation, sDesc)
                    Next
                End If

            End If
        Next
    End Sub

End Class
