' Another version of members of BillOfMaterials that its built pieces also hold: those are built, these are not (see README).
Partial Public Class BillOfMaterials

    ''' <summary>
    ''' Window has been calculated.  Step through the boms.
    ''' </summary>
    Public Overrides Sub CSAfterWindowBOMCalculated(ByVal window As WeltaRia.AWindow)
        ' The base handler runs first, so the window's calculated BOM exists before the marketing
        ' BOM is built from it.
        MyBase.CSAfterWindowBOMCalculated(window)
        If CSSharedFunctions.CC_IsSuppliedByManawa(window) Then
            CreateMarketingBOM(window)
        Else
            CreateMarketingBOM(window)
        End If
    End Sub

    ''' <summary>
    ''' Common has been calculated.  Step through the boms.
    ''' </summary>
    Public Overrides Sub CSAfterCommonBOMCalculated(ByVal common As AVSACommon)
        ' The base calculation runs before the common BOM is created, and CheckPartValues runs
        ' last so that it also cleans every assembly CreateCommonBOM has just added.
        MyBase.CSAfterCommonBOMCalculated(common)
        If CSSharedFunctions.CC_IsSuppliedByManawa(common.Windows(0)) Then
            CreateCommonBOM(common)
        Else
            CreateCommonBOM(common)
        End If
        CheckPartValues(common)
    End Sub

    ''' <summary>
    ''' Walks four BOM sources in turn: the common's own BOM, each window's BOM, the additional
    ''' lines of each windowset's parent group, and the common's own additional lines. For
    ''' additional lines the line is passed as Common while the order common stays MainCommon, so
    ''' the test-account flag and the creation date always come from the order. A parent group
    ''' shared by several windowsets has its lines visited once per windowset. Repeat visits replace
    ''' instructions rather than adding second copies.
    ''' </summary>
    Private Sub CheckPartValues(ByVal Common As AVSACommon)
        'Custom code to verify data for Mac-Pac
        For Each assm As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
            CheckPartValues_FindPartsAndChildAssemblies(assm, Common, Common)
        Next

        'Add the window assemblies' parts to the collection
        For Each wind As AWindow In Common.Windows
            ' A window may have no BOM at all; such a window is skipped rather than walked.
            If wind.MultiLevelBOM Is Nothing Then Continue For
            For Each assm As CommonLibrary.MultilevelBom In wind.MultiLevelBOM
                CheckPartValues_FindPartsAndChildAssemblies(assm, Common, Common)
            Next
        Next

        'Check the custom part list
        For Each windowSetInfo As Windowset In Common.WindowSets
            For nColumn As Integer = 0 To windowSetInfo.ParentWindowGroup.AdditionalLines.Count - 1
                For Each assm As CommonLibrary.MultilevelBom In windowSetInfo.ParentWindowGroup.AdditionalLines(nColumn).MultiLevelBOM
                    CheckPartValues_FindPartsAndChildAssemblies(assm, windowSetInfo.ParentWindowGroup.AdditionalLines(nColumn), Common)
                Next
            Next
        Next

        'Check the dimension only columns part list
        For nIndex As Integer = 0 To Common.AdditionalLines.Count - 1
            For Each assm As CommonLibrary.MultilevelBom In Common.AdditionalLines(nIndex).MultiLevelBOM
                CheckPartValues_FindPartsAndChildAssemblies(assm, Common.AdditionalLines(nIndex), Common)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Cleans one assembly, its parts and both sets of instructions, then recurses into each child
    ''' assembly, so the whole tree under a top-level BOM is covered. Common is only handed down to
    ''' the children. MainCommon supplies the test-account flag, which is read again from the
    ''' order's first window on every call, and the creation date.
    ''' </summary>
    Private Sub CheckPartValues_FindPartsAndChildAssemblies(ByVal oAssembly As CommonLibrary.MultilevelBom, ByRef Common As AVSACommon, ByRef MainCommon As AVSACommon)
        Dim bIsProductionTestAccount As Boolean = CSSharedFunctions.CC_IsProductionTestAccountBOM(MainCommon.Windows(0))

        Dim partInfo As CommonLibrary.MultilevelBomPart
        For Each partInfo In oAssembly.Parts
            'If the part has the weird infinity sign as value, set it to one.
            If CStr(partInfo.Value) = "Infinity" Or CStr(partInfo.Value) = "-Infinity" Or partInfo.Value < 0 Then
                partInfo.Value = 1
            End If

            'Custom Code for Mac-Pac
            If partInfo.ID = "" Then
                ' A part with no ID gets a placeholder ID and is marked special order. That flag
                ' in turn makes it receive a PurchaseDescription below.
                partInfo.ID = "CustomSpecialOrderPart"
                partInfo.SpecialOrder = True
            End If

            ' This runs after the clamp above, so on a production test account every part quantity
            ' ends as 0 whatever its source value.
            If bIsProductionTestAccount Then
                partInfo.Value = 0
            End If

            ' A missing Quantity instruction defaults to "1". An existing one is left untouched,
            ' because AddNewPartInstruction is reached only when the lookup returns Nothing.
            If partInfo.Instructions.Item("Quantity") Is Nothing Then
                AddNewPartInstruction(partInfo, "Quantity", 1)
            End If

            ' PurchaseDescription is copied before the description is cleaned, so it keeps any
            ' "&", "<" and ">". It passes through RemoveExtendedASCII in the instruction loop
            ' below but not through the three replacements.
            If partInfo.SpecialOrder = True And partInfo.Instructions.Item("PurchaseDescription") Is Nothing Then
                AddNewPartInstruction(partInfo, "PurchaseDescription", partInfo.Description)
            End If
            ' Example: "A & B <2>" becomes "A and B  2 ", and RemoveExtendedASCII then trims it to
            ' "A and B  2". Inner double spaces remain.
            partInfo.Description = partInfo.Description.Replace("&", "and").Replace("<", " ").Replace(">", " ")
            partInfo.Description = RemoveExtendedASCII(partInfo.Description)

            For Each partInstruction As CommonLibrary.MultilevelBomInstruction In partInfo.Instructions
                partInstruction.Name = RemoveExtendedASCII(partInstruction.Name)
                ' Part instruction names are capped at 100 characters and values at 1000. Because
                ' Left is followed by Trim, a cut value can end shorter than the cap when the cut
                ' falls on spaces.
                If partInstruction.Name.Length > 100 Then partInstruction.Name = Left(partInstruction.Name, 100).Trim
                partInstruction.Value = RemoveExtendedASCII(partInstruction.Value)
                If partInstruction.Value.Length > 1000 Then partInstruction.Value = Left(partInstruction.Value, 1000).Trim
            Next

            ' Sorting after cleaning means the order reflects the cleaned, truncated names.
            partInfo.Instructions.Sort()
        Next

        ' An empty description falls back to the raw name, and both are then passed through
        ' RemoveExtendedASCII below.
        If oAssembly.Description = "" Then oAssembly.Description = oAssembly.Name
        ' Only assemblies named "Common Instructions" or "Unit" get the creation stamp.
        ' AddNewAssembyInstruction replaces existing values, so running again refreshes the date
        ' instead of adding a second one.
        If oAssembly.Name = "Common Instructions" Or oAssembly.Name = "Unit" Then
            Dim sDateTime, sZone As String
            sZone = ""
            sDateTime = CSSharedFunctions.GetDateTime(MainCommon.LibraryObject, True, sZone, Nothing)
            AddNewAssembyInstruction(oAssembly, "BOM Creation Date", sDateTime)
            ' An empty zone string adds nothing, since AddNewAssembyInstruction ignores empty
            ' values.
            AddNewAssembyInstruction(oAssembly, "BOM Creation Date Zone", sZone)
            If DataAccess IsNot Nothing Then
                AddNewAssembyInstruction(oAssembly, "BOM PK", DataAccess.PKVersion)
            End If
        End If

        'Custom Code for Mac-Pac
        oAssembly.Name = RemoveExtendedASCII(oAssembly.Name)
        If oAssembly.Name.Length > 100 Then oAssembly.Name = Left(oAssembly.Name, 100).Trim()
        oAssembly.Description = RemoveExtendedASCII(oAssembly.Description)

        For Each asmInstruction As CommonLibrary.MultilevelBomInstruction In oAssembly.Instructions
            asmInstruction.Name = RemoveExtendedASCII(asmInstruction.Name)
            If asmInstruction.Name.Length > 100 Then asmInstruction.Name = Left(asmInstruction.Name, 100).Trim
            asmInstruction.Value = RemoveExtendedASCII(asmInstruction.Value)
            ' Assembly instruction values may run to 2500 characters, more than the 1000 allowed
            ' for part instructions.
            If asmInstruction.Value.Length > 2500 Then asmInstruction.Value = Left(asmInstruction.Value, 2500).Trim
        Next

        oAssembly.Instructions.Sort()

        ' Enumerating the assembly itself yields its child assemblies. The recursion passes the
        ' same Common and MainCommon down.
        For Each child As CommonLibrary.MultilevelBom In oAssembly
            CheckPartValues_FindPartsAndChildAssemblies(child, Common, MainCommon)
        Next
    End Sub

    ''' <summary>
    ''' Maps a few common non-ASCII characters to ASCII text, then forces the rest through ASCII.
    ''' The named replacements must run first, or the encoder would turn those characters into "?".
    ''' Example: "5½ in – café" becomes "5 1/2 in - caf?". The ends are trimmed last, so a leading
    ''' "½" ends as "1/2".
    ''' </summary>
    Private Function RemoveExtendedASCII(ByVal strValue As String) As String
        strValue = strValue.Replace("–", "-")
        strValue = strValue.Replace(ChrW(160), " ")
        strValue = strValue.Replace("¼", " 1/4")
        strValue = strValue.Replace("½", " 1/2")
        strValue = strValue.Replace("¾", " 3/4")

        'Custom code for replacing extended ASCI
        Dim encASCI As Encoding = Encoding.GetEncoding(
            Encoding.ASCII.CodePage,
            New EncoderReplacementFallback("?"),
            New DecoderReplacementFallback("?"))
        ' Encoding to ASCII with a replacement fallback turns every character outside ASCII into
        ' "?", and decoding back yields a plain string.
        strValue = encASCI.GetString(encASCI.GetBytes(strValue))

        strValue = Trim(strValue)
        Return strValue
    End Function

    ''' <summary>
    ''' Visits the same four BOM sources as CheckPartValues but only their top-level assemblies.
    ''' There is no recursion, so a "Common Instructions" assembly nested below another assembly is
    ''' not routed.
    ''' </summary>
    Private Sub RouteCommonInstructionsAssemblyToPlanningSchedule(ByVal common As VSACommon)
        'Check the main BOM
        For Each assembly As CommonLibrary.MultilevelBom In common.MultiLevelBOM
            RouteCommonInstructionsAssemblyToPlanningSchedule2(assembly, common, common)
        Next

        'Add the window assemblies' parts to the collection
        For Each wind As AWindow In common.Windows
            If wind.MultiLevelBOM Is Nothing Then Continue For
            For Each assembly As CommonLibrary.MultilevelBom In wind.MultiLevelBOM
                RouteCommonInstructionsAssemblyToPlanningSchedule2(assembly, common, common)
            Next
        Next

        'Check the custom part list
        For Each windowSetInfo As Windowset In common.WindowSets
            For nColumn As Integer = 0 To windowSetInfo.ParentWindowGroup.AdditionalLines.Count - 1
                For Each assembly As CommonLibrary.MultilevelBom In windowSetInfo.ParentWindowGroup.AdditionalLines(nColumn).MultiLevelBOM
                    RouteCommonInstructionsAssemblyToPlanningSchedule2(assembly, windowSetInfo.ParentWindowGroup.AdditionalLines(nColumn), common)
                Next
            Next
        Next

        'Check the dimension only columns part list
        For nIndex As Integer = 0 To common.AdditionalLines.Count - 1
            For Each assembly As CommonLibrary.MultilevelBom In common.AdditionalLines(nIndex).MultiLevelBOM
                RouteCommonInstructionsAssemblyToPlanningSchedule2(assembly, common.AdditionalLines(nIndex), common)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds a planning route and a zero lead time to an assembly named "Common Instructions" and
    ''' leaves any other assembly unchanged. Each call calls Routing.Add again, while the lead-time
    ''' instruction is replaced by name.
    ''' </summary>
    Private Sub RouteCommonInstructionsAssemblyToPlanningSchedule2(ByVal oAssembly As CommonLibrary.MultilevelBom, ByRef Common As AVSACommon, ByRef MainCommon As AVSACommon)
        If oAssembly.Name = "Common Instructions" Then
            Dim manufacturingBranchName As String = "Bradedor"
            Dim strBranchName As String = Common.ManufacturingBranchName
            ' Any branch name containing "Manawa" routes to Manawa planning. A missing or
            ' other name routes to Bradedor. For additional lines, the branch comes from the
            ' line itself rather than from the order common.
            If strBranchName IsNot Nothing Then
                If strBranchName.Contains("Manawa") Then
                    manufacturingBranchName = "Manawa"
                End If
            End If

            Dim routing = oAssembly.Routing
            Select Case manufacturingBranchName
                Case "Bradedor"
                    oAssembly.Routing.Add(AddRouteCodesToAssembly("Bradedor Planning", 219, 0, 0))
                    ' The lead time 0 converts to the string "0", which is not empty, so the
                    ' instruction is always written.
                    AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor Planning", 0)
                Case "Manawa"
                    oAssembly.Routing.Add(AddRouteCodesToAssembly("Manawa Planning", 220, 0, 0))
                    AddNewAssembyInstruction(oAssembly, "Leadtime Manawa Planning", 0)

            End Select
        End If

    End Sub





    ''' <summary>
    ''' Adds the instruction, or overwrites the value of an existing one with the same name. An
    ''' empty value is ignored, so a blank never replaces a stored value.
    ''' </summary>
    Private Sub AddNewAssembyInstruction(ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal strInstructionName As String, ByVal strValue As String)
        If strValue = "" Then Exit Sub
        If oAssembly.Instructions.Item(strInstructionName) Is Nothing Then
            oAssembly.Instructions.Add(New CommonLibrary.MultilevelBomInstruction(strInstructionName, strValue))
        Else
            oAssembly.Instructions.Item(strInstructionName).Value = strValue
            If strValue = "-" Then
                Dim oBoolTest As Boolean = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the instruction, or when it exists overwrites its value. For numeric values it also
    ''' refreshes a companion "&lt;name&gt; (Fractional Inches)" instruction, but only if that
    ''' companion is already present. A newly added instruction never creates or updates the
    ''' companion.
    ''' </summary>
    Private Sub AddNewPartInstruction(ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal strInstructionName As String, ByVal strValue As String)
        If strValue = "" Then Exit Sub
        If Not oPart.Instructions.Item(strInstructionName) Is Nothing Then
            oPart.Instructions.Item(strInstructionName).Value = strValue
            Dim strFractionalInches As String

            If IsNumeric(strValue) Then
                If Not oPart.Instructions.Item(strInstructionName & " (Fractional Inches)") Is Nothing Then
                    ' 0.015625 is 1/64, so the value is rounded to the nearest sixty-fourth, and
                    ' an inch mark (") is appended to the converter's text.
                    strFractionalInches = GeneralMath.ConvertDecimalToFraction(strValue, 0.015625, GeneralMath.RoundDirection.Nearest) & """"
                    ' One leading space from the converter is removed; only that single character
                    ' is dropped.
                    If strFractionalInches.StartsWith(" ") = True Then
                        strFractionalInches = strFractionalInches.Remove(0, 1)
                    End If
                    oPart.Instructions.Item(strInstructionName & " (Fractional Inches)").Value = strFractionalInches
                End If
            End If
        Else
            oPart.Instructions.Add(New CommonLibrary.MultilevelBomInstruction(strInstructionName, strValue))
        End If
    End Sub

End Class
