' Sets routing and cut-list codes for the parts of a window order. GetPartCutListDestinationValue
' picks a product sequence code from the unit BOM's "Product Sequence" instruction and shortens
' each assembly name to a category. It then uses both to look up a destination in attribute table
' "245", either for four named parts lists or as a "-FRAME"/"-SASH" label for glass.
' ChangeGlassScreenProductSequenceCodes gathers the "EDI Product Sequence" values of glass and
' screen parts across every window's "Unit" BOM. It writes one of those values back onto the
' parts, so they all share a single code.
Option Strict Off
Option Explicit On

Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Returns "" when the parts list is not one of the four named lists and the assembly is not
    ''' glass, and also for glass whose sequence stayed at its "UNKNOWN" default.
    ''' </summary>
    Public Function GetPartCutListDestinationValue(ByVal oWindow As AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal strPartsListName As String) As String

        Dim oMultilevelBOM As TormeVex.MultilevelBom
        Dim oPartWindow As AWindow
        Dim strAssemblyName As String
        Dim strSequence As String
        Dim strUnit As String
        Dim strGlassLabel As String
        Dim strValue As String
        Dim strInstructionName As String

        ' oPartWindow keeps the window that was passed in, so oWindow can be switched to the
        ' parent below. strUnit is read before that switch, so the later "Center Glass" test still
        ' sees the sub-unit's own name.
        oPartWindow = oWindow

        strUnit = oWindow.SubUnitName
        ' This default survives when the unit BOM has no "Product Sequence" instruction, and its
        ' "UNKNOWN" text is what the glass branch tests to skip its lookup.
        strSequence = "UNKNOWN - CHECK: Product Sequence Instruction"
        strGlassLabel = ""

        ' A glass sub-unit is redirected to its parent window, so the product name, series and
        ' "Unit" BOM all come from the parent.
        If strUnit.Contains("Glass") Then
            oWindow = oPartWindow.ParentWindow
        End If

        Dim strProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)

        strAssemblyName = oAssembly.Name
        ' These checks run in order and a later match overrides an earlier one, so "Sash Screen"
        ' becomes "Screen" and a name with both "Frame" and "Mull" becomes "Mull".
        If oAssembly.Name.Contains("Frame") Then strAssemblyName = "Frame"
        If oAssembly.Name.Contains("Sash") Then strAssemblyName = "Sash"
        If oAssembly.Name.Contains("Screen") Then strAssemblyName = "Screen"
        If oAssembly.Name.Contains("Mull") Then strAssemblyName = "Mull"
        If oAssembly.Name.Contains("Accessories") Then strAssemblyName = "Accessory"

        oMultilevelBOM = oWindow.MultiLevelBOM("Unit")

        If Not oMultilevelBOM.Instructions("Product Sequence") Is Nothing Then
            ' The Forgent series keeps the full instruction value, while every other series keeps
            ' its first four characters, e.g. "L125X7" gives "L125". Left returns the whole string
            ' when it is shorter.
            If oWindow.SeriesName = "Forgent Series" Then
                strSequence = oMultilevelBOM.Instructions("Product Sequence").Value
            Else
                strSequence = Microsoft.VisualBasic.Left(oMultilevelBOM.Instructions("Product Sequence").Value, 4)
            End If
        End If

        ' For a Windquest single-hung sash that is not a circle, the sequence comes from table 245
        ' instead, keyed by series and product, e.g. "Windquest Series-Single Hung". It is then
        ' cut to four characters in the same way.
        If (oWindow.SeriesName = "Windquest Series") And (strProductName = "Single Hung") And Not (oWindow.Shape = WeltaRia.WindowTypes.Circle) And (strAssemblyName = "Sash") Then
            strSequence = CommonConstants.PK_LookupAttribute(oWindow, "245", "Product Sequence Code", oWindow.SeriesName & "-" & strProductName, "-")
            If strSequence.Length > 4 Then strSequence = Microsoft.VisualBasic.Left(strSequence, 4)
        End If
        ' The center sash of a triple slider is looked up as "Frame" for glazing bead. This must
        ' follow the renaming above, which would already have set it to "Sash".
        If strProductName.Contains("Triple Sliders") And (oAssembly.Name = "Sash - Center") And (strPartsListName = "Glazing Bead Parts List") Then
            strAssemblyName = "Frame"
        End If

        strValue = ""

        ' The table 245 lookup always runs for these four lists. For glazing bead, Teutonic then
        ' replaces the result with a fixed text and Forgent replaces it with the sequence code
        ' itself.
        If strPartsListName = "Screen Parts List" Or strPartsListName = "Glazing Bead Parts List" Or strPartsListName = "Rebar Parts List" Or strPartsListName = "Cut Parts List" Then

            strValue = CommonConstants.PK_LookupAttribute(oWindow, "245", strPartsListName, strAssemblyName, strSequence)
            If (oWindow.SeriesName = "Teutonic Series" And strPartsListName = "Glazing Bead Parts List") Then
                strValue = "Teutonic Series Glazing"
            ElseIf (oWindow.SeriesName = "Forgent Series" And strPartsListName = "Glazing Bead Parts List") Then
                strValue = strSequence
            End If
            Return strValue

        Else

            ' For any other parts list, only glass assemblies produce a value; everything else
            ' falls through to the final "".
            If oAssembly.Name.Contains("Glass") Then

                ' A "Glass Label" instruction takes priority over the assembly name for saying
                ' which lite this is, such as "Upper Glass" or "Left Glass".
                strInstructionName = oAssembly.Name
                If Not oAssembly.Instructions("Glass Label") Is Nothing Then
                    strInstructionName = oAssembly.Instructions("Glass Label").Value
                End If

                strGlassLabel = strSequence
                ' With an unknown sequence no lookup is made, so strValue stays "" and that is
                ' what is returned.
                If Not strSequence.Contains("UNKNOWN") Then
                    Select Case strSequence
                        ' "L125" in the "Center Glass" unit gives "L125-FRAME". "L105" on "Upper
                        ' Glass" in another unit gives "L105-SASH", because L105 is excluded from
                        ' the upper-glass frame rule. Codes not listed in either case keep the
                        ' bare sequence as the label.
                        Case "L125", "L135", "L165", "L145", "W180", "L105"
                            'glazing bead
                            If strUnit = "Center Glass" Or (strInstructionName = "Upper Glass" And Not strSequence = "L105") Then
                                strGlassLabel = strGlassLabel & "-FRAME"
                            Else
                                strGlassLabel = strGlassLabel & "-SASH"
                            End If
                        Case "L130", "W170"
                            'glazing bead for picture OXO or XOX window with pdlc lite
                            Dim strReverseOperationValue As String
                            ' Reverse Operation decides which side is the sash: "Left Glass" with
                            ' "No" or "Right Glass" with "Yes" gives SASH. Every other
                            ' combination, including other lite names, gives FRAME.
                            strReverseOperationValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation", True)
                            If (strInstructionName = "Left Glass" And strReverseOperationValue = "No") Or (strInstructionName = "Right Glass" And strReverseOperationValue = "Yes") Then
                                strGlassLabel = strGlassLabel & "-SASH"
                            Else
                                strGlassLabel = strGlassLabel & "-FRAME"
                            End If
                    End Select

                    strValue = CommonConstants.PK_LookupAttribute(oWindow, "245", strGlassLabel, "-", "-")
                    ' An empty lookup is replaced with a message that carries the sequence, so the
                    ' missing table 245 entry shows in the output.
                    If strValue = "" Then strValue = "UNKNOWN - CHECK 245: " & strSequence

                End If

                Return strValue

            End If

        End If

        Return ""

    End Function
    Private Sub ChangeGlassScreenProductSequenceCodes(ByVal Common As VSACommon)

        ' boolIsOKForScreens becomes False if any window's "Screen(s) Applied" answer contains
        ' "No" or equals "Component Back-Order". Screens are then left out of both the gathering
        ' and the rewriting passes.
        Dim boolIsOKForScreens As Boolean = True

        For Each oMainWindow As AWindow In Common.Windows
            Dim strScreenApplied As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Hardware-Accessories", "Screen(s) Applied", True)
            If strScreenApplied.Contains("No") Or strScreenApplied = "Component Back-Order" Then boolIsOKForScreens = False
        Next

        ' Only orders with mulls are processed, and the order is skipped when its first window is
        ' a double-hung bay.
        If Common.Mulls.Count = 0 Then Exit Sub
        If CSSharedFunctions.CC_IsDoubleHungBay(Common.Windows(0)) Then Exit Sub

        Dim strLowestSeq As String = ""
        Dim oPKOMultilevelBomKeyValue As TormeVex.MultilevelBomInstructionList = New TormeVex.MultilevelBomInstructionList
        Dim oPKOGlassAttributeValueList As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)

        For i As Integer = 0 To Common.Windows.Count - 1

            For j As Integer = 0 To Common.Windows(i).MultiLevelBOM.Count - 1

                ' Only BOMs named "Unit" are searched. Top-level glass or screen assemblies are
                ' read directly; otherwise one level of nested assemblies is checked, and deeper
                ' levels are not reached.
                If Common.Windows(i).MultiLevelBOM.Item(j).Name = "Unit" Then

                    For Each oMainAssembly As TormeVex.MultilevelBom In Common.Windows(i).MultiLevelBOM.Item(j)
                        If oMainAssembly.Name.Contains("Glass") Or (oMainAssembly.Name.Contains("Screen") And boolIsOKForScreens) Then
                            For Each oPart As TormeVex.MultilevelBomPart In oMainAssembly.Parts
                                If Not oPart.Instructions("EDI Product Sequence") Is Nothing Then
                                    oPKOMultilevelBomKeyValue.Add(oPart.Instructions("EDI Product Sequence"))
                                    oPKOGlassAttributeValueList.Add(oPart.Instructions("EDI Product Sequence").Value)
                                End If
                            Next
                        Else
                            For Each oAssembly As TormeVex.MultilevelBom In oMainAssembly
                                If oAssembly.Name.Contains("Glass") Or (oAssembly.Name.Contains("Screen") And boolIsOKForScreens) Then
                                    For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                                        If Not oPart.Instructions("EDI Product Sequence") Is Nothing Then
                                            oPKOMultilevelBomKeyValue.Add(oPart.Instructions("EDI Product Sequence"))
                                            oPKOGlassAttributeValueList.Add(oPart.Instructions("EDI Product Sequence").Value)
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next

                End If

            Next j

        Next i

        If oPKOGlassAttributeValueList.Count > 0 Then

            ' After the sort, the last element is taken, which is the greatest value under the
            ' default string comparison, e.g. {"L135","L125","L165"} gives "L165".
            oPKOGlassAttributeValueList.Sort()
            Dim strLowestSeqValue As String = oPKOGlassAttributeValueList(oPKOGlassAttributeValueList.Count - 1)

            ' This second pass repeats the first walk but writes the chosen value into both the
            ' "EDI Product Sequence" and "Product Sequence" instructions wherever they exist.
            For i As Integer = 0 To Common.Windows.Count - 1

                For j As Integer = 0 To Common.Windows(i).MultiLevelBOM.Count - 1

                    If Common.Windows(i).MultiLevelBOM.Item(j).Name = "Unit" Then

                        For Each oMainAssembly As TormeVex.MultilevelBom In Common.Windows(i).MultiLevelBOM.Item(j)
                            If oMainAssembly.Name.Contains("Glass") Or (oMainAssembly.Name.Contains("Screen") And boolIsOKForScreens) Then
                                Dim boolOkToApply As Boolean = True
                                ' Top-level glass whose "Glass Location" contains "Sash" is left
                                ' unchanged, except "Keeper Sash" when the first window is single
                                ' hung. Screens are always rewritten here.
                                If oMainAssembly.Name.Contains("Glass") Then
                                    Dim strGlassLocationInstruction As String = GetInstructionValues(oMainAssembly.Instructions("Glass Location"))
                                    If strGlassLocationInstruction.Contains("Sash") Then boolOkToApply = False
                                    If CSSharedFunctions.CC_IsSingleHung(Common.Windows(0)) And strGlassLocationInstruction = "Keeper Sash" Then boolOkToApply = True
                                End If
                                If boolOkToApply Then
                                    For Each oPart As TormeVex.MultilevelBomPart In oMainAssembly.Parts
                                        If Not oPart.Instructions("EDI Product Sequence") Is Nothing Then
                                            oPart.Instructions("EDI Product Sequence").Value = strLowestSeqValue
                                        End If
                                        If Not oPart.Instructions("Product Sequence") Is Nothing Then
                                            oPart.Instructions("Product Sequence").Value = strLowestSeqValue
                                        End If
                                    Next
                                End If
                            Else
                                ' Nested assemblies get no glass-location check, so every nested
                                ' glass part, and every screen part when screens qualify, receives
                                ' the value.
                                For Each oAssembly As TormeVex.MultilevelBom In oMainAssembly
                                    If oAssembly.Name.Contains("Glass") Or (oAssembly.Name.Contains("Screen") And boolIsOKForScreens) Then
                                        For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                                            If Not oPart.Instructions("EDI Product Sequence") Is Nothing Then
                                                oPart.Instructions("EDI Product Sequence").Value = strLowestSeqValue
                                            End If
                                            If Not oPart.Instructions("Product Sequence") Is Nothing Then
                                                oPart.Instructions("Product Sequence").Value = strLowestSeqValue
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Next

                    End If

                Next j

            Next i
        End If

    End Sub


End Class
