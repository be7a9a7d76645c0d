' Builds mulling instructions for a multilevel BOM assembly from a sub-mull group, with vinyl and
' wood variants. The summary methods classify the mix of factory, field and visual (AlignedWith)
' mulls into a "Mull Summary" text. For a mixed group they also walk each window's field-mulled
' neighbours into a "Mull Composition" text, and both texts are appended to
' oAssembly.Instructions. The category methods scan the group's own mulls and add a "Mulling
' Category" only when a field or visual mull is present. The wood mull-type method adds type,
' connection and width summaries, using SummaryHasName to keep its "Mix of A & B" lists free of
' repeated names.
Imports TormeVex
Imports ZALDETIA.DataAccessInterface.CommonDB
Imports WeltaRia

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits WeltaRia.VSAPKLibrary

#Region "Mulling"

    ''' <summary>
    ''' Always writes two instructions onto oAssembly, "Mull Summary" then "Mull Composition", even
    ''' when the group has no mulls, in which case both read "None". oSMG must not be Nothing,
    ''' because its Mulls count is read before any check.
    ''' </summary>
    Private Sub AddMullSummaryInstruction_Vinyl(ByVal Common As VSACommon, ByVal oSMG As MullHelpers.SubMullGroup, ByVal oAssembly As CommonLibrary.MultilevelBom)
        Dim oInstruction As CommonLibrary.MultilevelBomInstruction
        Dim oInstruction2 As CommonLibrary.MultilevelBomInstruction
        Dim sInstructionValue As String = "None"
        ' The composition text keeps "None" both when the group has no mulls and when it has mulls
        ' of only one kind; it is rebuilt only for a mixed group.
        Dim sInstruction2Value As String = "None"

        ' oSMG.Mulls only gates the work here; the three type flags below come from
        ' CheckIfAnyMullsByType called with Common and a type name, not from this group's mulls.
        If oSMG.Mulls.Count > 0 Then
            Dim bHasFactory As Boolean = CheckIfAnyMullsByType(Common, "FactoryMull")
            Dim bHasField As Boolean = CheckIfAnyMullsByType(Common, "FieldMull")
            Dim bHasVisual As Boolean = CheckIfAnyMullsByType(Common, "AlignedWith")

            ' Each "All" flag means the other two kinds are absent. With only field mulls
            ' reported, bAllField is true and the other two are false; if no kind is reported at
            ' all, all three flags are true.
            Dim bAllFactory As Boolean = Not bHasField And Not bHasVisual
            Dim bAllField As Boolean = Not bHasFactory And Not bHasVisual
            Dim bAllVisual As Boolean = Not bHasField And Not bHasFactory

            ' These three Ifs are not exclusive, so when all three flags are true the last one
            ' wins and the summary reads "All Visual Mulls".
            If bAllFactory = True Then sInstructionValue = "All Factory Mulls"
            If bAllField = True Then sInstructionValue = "All Field Mulls"
            If bAllVisual = True Then sInstructionValue = "All Visual Mulls"
            ' Reached only when at least two kinds are present, so one of the four mix branches
            ' always matches.
            If bAllFactory = False And bAllField = False And bAllVisual = False Then
                If bHasFactory = True And bHasField = True And bHasVisual = True Then
                    sInstructionValue = "Mix of Factory Mulls, Field Mulls, & Visual Mulls"
                ElseIf bHasFactory = True And bHasField = True Then
                    sInstructionValue = "Mix of Factory Mulls & Field Mulls"
                ElseIf bHasFactory = True And bHasVisual = True Then
                    sInstructionValue = "Mix of Factory Mulls & Visual Mulls"
                ElseIf bHasField = True And bHasVisual = True Then
                    sInstructionValue = "Mix of Field Mulls & Visual Mulls"
                End If
            End If

            ' Adds Mulling Instruction 2
            Dim sMullStatus As String = "Not Mulled"

            ' Composition starts empty, so a mixed group in which no window has a field mull on
            ' any side ends with an empty composition rather than "None".
            If bAllFactory = False And bAllField = False And bAllVisual = False Then
                sInstruction2Value = ""

                ' Entries follow the order of oSMG.WIDs; a window with no field-mulled neighbour
                ' adds nothing.
                For Each oWID As AWindow In oSMG.WIDs

                    Dim sVisualIndicator As String = oWID.VisualIndicator
                    Dim sWidsLeft As String = ""
                    Dim sWidsRight As String = ""
                    Dim sWidsTop As String = ""
                    Dim sWidsBottom As String = ""
                    Dim sSingleInstructionValue As String = sVisualIndicator

                    ' Only the first mull on each side is examined, and only when it is a field
                    ' mull; factory or visual mulls on a side contribute no neighbours. For the
                    ' left side the neighbours are the windows in that mull's LeftWindows list,
                    ' and the other sides use their matching list.
                    If (oWID.LeftMulls.Count > 0) Then
                        If (oWID.LeftMulls(0).MullType = MullTypes.FieldMull) Then
                            For Each oMulledWindow As AWindow In oWID.LeftMulls(0).LeftWindows
                                ' Each neighbour's indicator gets a trailing comma, so neighbours
                                ' B and C give "B,C," until it is trimmed below.
                                sWidsLeft = sWidsLeft + oMulledWindow.VisualIndicator + ","
                            Next
                        End If
                    End If
                    If (oWID.RightMulls.Count > 0) Then
                        If (oWID.RightMulls(0).MullType = MullTypes.FieldMull) Then
                            For Each oMulledWindow As AWindow In oWID.RightMulls(0).RightWindows
                                sWidsRight = sWidsRight + oMulledWindow.VisualIndicator + ","
                            Next
                        End If
                    End If
                    If (oWID.TopMulls.Count > 0) Then
                        If (oWID.TopMulls(0).MullType = MullTypes.FieldMull) Then
                            For Each oMulledWindow As AWindow In oWID.TopMulls(0).TopWindows
                                sWidsTop = sWidsTop + oMulledWindow.VisualIndicator + ","
                            Next
                        End If
                    End If
                    If (oWID.BottomMulls.Count > 0) Then
                        If (oWID.BottomMulls(0).MullType = MullTypes.FieldMull) Then
                            For Each oMulledWindow As AWindow In oWID.BottomMulls(0).BottomWindows
                                sWidsBottom = sWidsBottom + oMulledWindow.VisualIndicator + ","
                            Next
                        End If
                    End If

                    ' Trimming and output happen only for a window that found at least one
                    ' neighbour; "B,C," becomes "B,C".
                    If sWidsLeft <> "" Or sWidsRight <> "" Or sWidsTop <> "" Or sWidsBottom <> "" Then
                        If sWidsLeft.EndsWith(",") Then sWidsLeft = sWidsLeft.Remove(sWidsLeft.Length - 1, 1)
                        If sWidsRight.EndsWith(",") Then sWidsRight = sWidsRight.Remove(sWidsRight.Length - 1, 1)
                        If sWidsTop.EndsWith(",") Then sWidsTop = sWidsTop.Remove(sWidsTop.Length - 1, 1)
                        If sWidsBottom.EndsWith(",") Then sWidsBottom = sWidsBottom.Remove(sWidsBottom.Length - 1, 1)

                        ' Side texts are separated by a comma. Left B and top D on window A
                        ' give "A=Field Mulled to B On Left, D On Top".
                        sInstruction2Value = sInstruction2Value + sVisualIndicator + "=Field Mulled to "
                        If sWidsLeft <> "" Then sInstruction2Value = sInstruction2Value + sWidsLeft + " On Left"
                        ' The separator test checks whether the text still ends with "=Field
                        ' Mulled to ", so ", " is inserted only when an earlier side of this same
                        ' window has already written its neighbours.
                        If sWidsRight <> "" Then sInstruction2Value = sInstruction2Value + If(sInstruction2Value.EndsWith("=Field Mulled to "), "", ", ") + sWidsRight + " On Right"
                        If sWidsTop <> "" Then sInstruction2Value = sInstruction2Value + If(sInstruction2Value.EndsWith("=Field Mulled to "), "", ", ") + sWidsTop + " On Top"
                        If sWidsBottom <> "" Then sInstruction2Value = sInstruction2Value + If(sInstruction2Value.EndsWith("=Field Mulled to "), "", ", ") + sWidsBottom + " On Bottom"
                        ' Each window entry ends with " - " so the next entry is separated, e.g.
                        ' "A=Field Mulled to B On Left - C=Field Mulled to A On Right".
                        sInstruction2Value = sInstruction2Value + " - "
                    End If
                Next
                ' Drops the three-character separator left after the last window entry.
                If sInstruction2Value.EndsWith(" - ") Then sInstruction2Value = sInstruction2Value.Remove(sInstruction2Value.Length - 3, 3)
            End If
        Else
            ' With no mulls the summary is still "None", so the composition also reads "None".
            sInstruction2Value = sInstructionValue
        End If

        ' Cleaning up trailer
        If sInstruction2Value.EndsWith(":") Then
            sInstruction2Value = sInstructionValue.Remove(sInstructionValue.Length - 1, 1)
        End If

        ' Adds Mulling Instruction 1
        oInstruction = New CommonLibrary.MultilevelBomInstruction("Mull Summary", sInstructionValue)
        oAssembly.Instructions.Add(oInstruction)
        oInstruction2 = New CommonLibrary.MultilevelBomInstruction("Mull Composition", sInstruction2Value)
        oAssembly.Instructions.Add(oInstruction2)
    End Sub

    ''' <summary>
    ''' Reads the group's own mulls rather than Common. Factory mulls and any other types are
    ''' ignored, so a group of only factory mulls, or with no mulls, adds no instruction. oSMG must
    ''' not be Nothing.
    ''' </summary>
    Private Sub AddMullingCategoryInstruction_Vinyl(ByVal Common As VSACommon, ByVal oSMG As MullHelpers.SubMullGroup, ByVal oAssembly As CommonLibrary.MultilevelBom)
        Dim sMullCategory As String = ""
        If oSMG.Mulls.Count > 0 Then
            Dim bFieldMark As Boolean = False
            Dim bVisualMark As Boolean = False

            For Each oMull As Mull In oSMG.Mulls
                ' Types are matched by their enum name text, so an "AlignedWith" mull counts as a
                ' visual mull.
                Select Case oMull.MullType.ToString
                    Case "FieldMull"
                        bFieldMark = True
                    Case "AlignedWith"
                        bVisualMark = True
                End Select
            Next

            ' With both kinds present, e.g. one field mull and one aligned mull, the text is "Part
            ' of a Field Mull & Visual Mull".
            If bFieldMark And bVisualMark Then
                sMullCategory = "Part of a Field Mull & Visual Mull"
            ElseIf bFieldMark Then
                sMullCategory = "Part of a Field Mull"
            ElseIf bVisualMark Then
                sMullCategory = "Part of a Visual Mull"
            End If

            If sMullCategory <> "" Then
                Dim oInstruction As New CommonLibrary.MultilevelBomInstruction("Mulling Category", sMullCategory)
                oAssembly.Instructions.Add(oInstruction)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the vinyl summary, with two differences: a Nothing oSMG is treated like an
    ''' empty group, and for a non-mixed group the composition copies the summary text (both read
    ''' e.g. "All Field Mulls") instead of staying "None".
    ''' </summary>
    Private Sub AddMullSummaryInstruction_Wood(ByVal Common As VSACommon, ByVal oSMG As MullHelpers.SubMullGroup, ByVal oAssembly As CommonLibrary.MultilevelBom)
        Dim oInstruction As CommonLibrary.MultilevelBomInstruction
        Dim oInstruction2 As CommonLibrary.MultilevelBomInstruction
        Dim sInstructionValue As String = "None"
        Dim sInstruction2Value As String = "None"

        ' AndAlso short-circuits, so Mulls is never read when oSMG is Nothing.
        If oSMG IsNot Nothing AndAlso oSMG.Mulls.Count > 0 Then
            Dim bHasFactory As Boolean = CheckIfAnyMullsByType(Common, "FactoryMull")
            Dim bHasField As Boolean = CheckIfAnyMullsByType(Common, "FieldMull")
            Dim bHasVisual As Boolean = CheckIfAnyMullsByType(Common, "AlignedWith")

            Dim bAllFactory As Boolean = Not bHasField And Not bHasVisual
            Dim bAllField As Boolean = Not bHasFactory And Not bHasVisual
            Dim bAllVisual As Boolean = Not bHasField And Not bHasFactory

            If bAllFactory = True Then sInstructionValue = "All Factory Mulls"
            If bAllField = True Then sInstructionValue = "All Field Mulls"
            If bAllVisual = True Then sInstructionValue = "All Visual Mulls"
            If bAllFactory = False And bAllField = False And bAllVisual = False Then
                If bHasFactory = True And bHasField = True And bHasVisual = True Then
                    sInstructionValue = "Mix of Factory Mulls, Field Mulls, & Visual Mulls"
                ElseIf bHasFactory = True And bHasField = True Then
                    sInstructionValue = "Mix of Factory Mulls & Field Mulls"
                ElseIf bHasFactory = True And bHasVisual = True Then
                    sInstructionValue = "Mix of Factory Mulls & Visual Mulls"
                ElseIf bHasField = True And bHasVisual = True Then
                    sInstructionValue = "Mix of Field Mulls & Visual Mulls"
                End If
            End If

            ' Adds Mulling Instruction 2
            If bAllFactory = False And bAllField = False And bAllVisual = False Then
                ' As in the vinyl method, a mix with no field-mulled neighbours leaves the
                ' composition empty.
                sInstruction2Value = ""

                For Each oWID As AWindow In oSMG.WIDs

                    Dim sVisualIndicator As String = oWID.VisualIndicator
                    Dim sWidsLeft As String = ""
                    Dim sWidsRight As String = ""
                    Dim sWidsTop As String = ""
                    Dim sWidsBottom As String = ""
                    Dim sSingleInstructionValue As String = sVisualIndicator

                    ' Neighbour collection matches the vinyl method: the first mull per side only,
                    ' and field mulls only.
                    If (oWID.LeftMulls.Count > 0) Then
                        If (oWID.LeftMulls(0).MullType = MullTypes.FieldMull) Then
                            For Each oMulledWindow As AWindow In oWID.LeftMulls(0).LeftWindows
                                sWidsLeft = sWidsLeft + oMulledWindow.VisualIndicator + ","
                            Next
                        End If
                    End If
                    If (oWID.RightMulls.Count > 0) Then
                        If (oWID.RightMulls(0).MullType = MullTypes.FieldMull) Then
                            For Each oMulledWindow As AWindow In oWID.RightMulls(0).RightWindows
                                sWidsRight = sWidsRight + oMulledWindow.VisualIndicator + ","
                            Next
                        End If
                    End If
                    If (oWID.TopMulls.Count > 0) Then
                        If (oWID.TopMulls(0).MullType = MullTypes.FieldMull) Then
                            For Each oMulledWindow As AWindow In oWID.TopMulls(0).TopWindows
                                sWidsTop = sWidsTop + oMulledWindow.VisualIndicator + ","
                            Next
                        End If
                    End If
                    If (oWID.BottomMulls.Count > 0) Then
                        If (oWID.BottomMulls(0).MullType = MullTypes.FieldMull) Then
                            For Each oMulledWindow As AWindow In oWID.BottomMulls(0).BottomWindows
                                sWidsBottom = sWidsBottom + oMulledWindow.VisualIndicator + ","
                            Next
                        End If
                    End If

                    If sWidsLeft <> "" Or sWidsRight <> "" Or sWidsTop <> "" Or sWidsBottom <> "" Then
                        If sWidsLeft.EndsWith(",") Then sWidsLeft = sWidsLeft.Remove(sWidsLeft.Length - 1, 1)
                        If sWidsRight.EndsWith(",") Then sWidsRight = sWidsRight.Remove(sWidsRight.Length - 1, 1)
                        If sWidsTop.EndsWith(",") Then sWidsTop = sWidsTop.Remove(sWidsTop.Length - 1, 1)
                        If sWidsBottom.EndsWith(",") Then sWidsBottom = sWidsBottom.Remove(sWidsBottom.Length - 1, 1)

                        ' Produces entries like "A=Field Mulled to B,C On Left, D On Top", each
                        ' followed by " - ".
                        sInstruction2Value = sInstruction2Value + sVisualIndicator + "=Field Mulled to "
                        If sWidsLeft <> "" Then sInstruction2Value = sInstruction2Value + sWidsLeft + " On Left"
                        If sWidsRight <> "" Then sInstruction2Value = sInstruction2Value + If(sInstruction2Value.EndsWith("=Field Mulled to "), "", ", ") + sWidsRight + " On Right"
                        If sWidsTop <> "" Then sInstruction2Value = sInstruction2Value + If(sInstruction2Value.EndsWith("=Field Mulled to "), "", ", ") + sWidsTop + " On Top"
                        If sWidsBottom <> "" Then sInstruction2Value = sInstruction2Value + If(sInstruction2Value.EndsWith("=Field Mulled to "), "", ", ") + sWidsBottom + " On Bottom"
                        sInstruction2Value = sInstruction2Value + " - "
                    End If
                Next
                If sInstruction2Value.EndsWith(" - ") Then sInstruction2Value = sInstruction2Value.Remove(sInstruction2Value.Length - 3, 3)
            Else
                ' For a group of a single kind, e.g. only factory mulls, the composition repeats
                ' the summary text.
                sInstruction2Value = sInstructionValue
            End If
        End If

        ' Cleaning up trailer
        If sInstruction2Value.EndsWith(":") Then
            sInstruction2Value = sInstructionValue.Remove(sInstructionValue.Length - 1, 1)
        End If

        ' Adds Mulling Instruction 1
        oInstruction = New CommonLibrary.MultilevelBomInstruction("Mull Summary", sInstructionValue)
        oAssembly.Instructions.Add(oInstruction)
        oInstruction2 = New CommonLibrary.MultilevelBomInstruction("Mull Composition", sInstruction2Value)
        oAssembly.Instructions.Add(oInstruction2)
    End Sub

    ''' <summary>
    ''' Same rules as the vinyl category method, but a Nothing group simply adds no instruction.
    ''' </summary>
    Private Sub AddMullingCategoryInstruction_Wood(ByVal Common As VSACommon, ByVal oSMG As MullHelpers.SubMullGroup, ByVal oAssembly As CommonLibrary.MultilevelBom)
        Dim sMullCategory As String = ""
        If oSMG IsNot Nothing AndAlso oSMG.Mulls.Count > 0 Then
            Dim bFieldMark As Boolean = False
            Dim bVisualMark As Boolean = False

            For Each oMull As Mull In oSMG.Mulls
                Select Case oMull.MullType.ToString
                    Case "FieldMull"
                        bFieldMark = True
                    Case "AlignedWith"
                        bVisualMark = True
                End Select
            Next

            If bFieldMark And bVisualMark Then
                sMullCategory = "Part of a Field Mull & Visual Mull"
            ElseIf bFieldMark Then
                sMullCategory = "Part of a Field Mull"
            ElseIf bVisualMark Then
                sMullCategory = "Part of a Visual Mull"
            End If

            If sMullCategory <> "" Then
                Dim oInstruction As New CommonLibrary.MultilevelBomInstruction("Mulling Category", sMullCategory)
                oAssembly.Instructions.Add(oInstruction)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds up to three instructions: type summary, connection summary and width summary. Nothing
    ''' at all is added when oSMG is Nothing or has no mulls, unlike the summary methods, which
    ''' always add two.
    ''' </summary>
    Private Sub AddMullTypeInstructions_Wood(ByVal Common As VSACommon, ByVal oSMG As MullHelpers.SubMullGroup, ByVal oAssembly As CommonLibrary.MultilevelBom)
        Dim sMullingSummary As String = "None"
        If oSMG IsNot Nothing AndAlso oSMG.Mulls.Count > 0 Then
            Dim bHasFactory As Boolean = CheckIfAnyMullsByType(Common, "FactoryMull")
            Dim bHasField As Boolean = CheckIfAnyMullsByType(Common, "FieldMull")
            Dim bHasVisual As Boolean = CheckIfAnyMullsByType(Common, "AlignedWith")

            ' Same classification as the summary methods: when no kind is reported the last
            ' assignment below gives "All Visual Mulls".
            Dim bAllFactory As Boolean = Not bHasField And Not bHasVisual
            Dim bAllField As Boolean = Not bHasFactory And Not bHasVisual
            Dim bAllVisual As Boolean = Not bHasField And Not bHasFactory

            If bAllFactory = True Then sMullingSummary = "All Factory Mulls"
            If bAllField = True Then sMullingSummary = "All Field Mulls"
            If bAllVisual = True Then sMullingSummary = "All Visual Mulls"
            If bAllFactory = False And bAllField = False And bAllVisual = False Then
                If bHasFactory = True And bHasField = True And bHasVisual = True Then
                    sMullingSummary = "Mix of Factory Mulls, Field Mulls, & Visual Mulls"
                ElseIf bHasFactory = True And bHasField = True Then
                    sMullingSummary = "Mix of Factory Mulls & Field Mulls"
                ElseIf bHasFactory = True And bHasVisual = True Then
                    sMullingSummary = "Mix of Factory Mulls & Visual Mulls"
                ElseIf bHasField = True And bHasVisual = True Then
                    sMullingSummary = "Mix of Field Mulls & Visual Mulls"
                End If
            End If

            ' Mull Type Instruction
            Dim oInstruction As New CommonLibrary.MultilevelBomInstruction("Mull Type Summary", sMullingSummary)
            ' The type summary is always added once the group has mulls; the connection and width
            ' summaries are added only when some mull supplies a name.
            oAssembly.Instructions.Add(oInstruction)

            'Mull Connection Summary
            Dim sMullConnectionSummary As String = ""
            ' Builds a de-duplicated list of selected option names in mull order, skipping mulls
            ' with no selected option. Tracing names A, B, A, C gives "A", then "Mix of A & B",
            ' then A is skipped, then "Mix of A & B & C".
            For Each oMull As Mull In oSMG.Mulls
                If oMull.SelectedMullOption IsNot Nothing Then
                    If sMullConnectionSummary.Length = 0 Then
                        sMullConnectionSummary = oMull.SelectedMullOption.DisplayName
                    ElseIf SummaryHasName(sMullConnectionSummary, oMull.SelectedMullOption.DisplayName) = False And sMullConnectionSummary.Contains("Mix of") = False Then
                        ' The "Mix of" prefix is added only once, at the second distinct name;
                        ' later distinct names go through the next branch and are just appended
                        ' with " & ".
                        sMullConnectionSummary = "Mix of " & sMullConnectionSummary & " & " & oMull.SelectedMullOption.DisplayName
                    ElseIf SummaryHasName(sMullConnectionSummary, oMull.SelectedMullOption.DisplayName) = False Then
                        sMullConnectionSummary = sMullConnectionSummary & " & " & oMull.SelectedMullOption.DisplayName
                    End If
                End If
            Next
            ' Skipped when no mull has a selected option.
            If sMullConnectionSummary <> "" Then
                oInstruction = New CommonLibrary.MultilevelBomInstruction("Mull Connection Summary", sMullConnectionSummary)
                oAssembly.Instructions.Add(oInstruction)
            End If

            ' Mull Width Instruction
            Dim sMullWidth As String = ""
            ' Same de-duplicating scheme, here over each mull's CurrentAnswer name; mulls with no
            ' answer are skipped.
            For Each oMull As Mull In oSMG.Mulls
                If oMull.CurrentAnswer IsNot Nothing Then
                    If sMullWidth.Length = 0 Then
                        sMullWidth = oMull.CurrentAnswer.DisplayName
                    ElseIf SummaryHasName(sMullWidth, oMull.CurrentAnswer.DisplayName) = False And sMullWidth.Contains("Mix of") = False Then
                        sMullWidth = "Mix of " & sMullWidth & " & " & oMull.CurrentAnswer.DisplayName
                    ElseIf SummaryHasName(sMullWidth, oMull.CurrentAnswer.DisplayName) = False Then
                        sMullWidth = sMullWidth & " & " & oMull.CurrentAnswer.DisplayName
                    End If
                End If
            Next
            If sMullWidth <> "" Then
                ' " Mulls" is appended after the whole list, e.g. answers "2 in" and "3 in" give
                ' "Mix of 2 in & 3 in Mulls", and a single answer "2 in" gives "2 in Mulls".
                oInstruction = New CommonLibrary.MultilevelBomInstruction("Mull Width Summary", sMullWidth & " Mulls")
                oAssembly.Instructions.Add(oInstruction)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tells whether sName is already one of the names in a summary built by the loops above. After
    ''' removing a leading "Mix of ", the rest is split on " &amp; " and sName must equal one part
    ''' exactly; Array.IndexOf uses string equality, so the match is case-sensitive. Example: "Mix
    ''' of A &amp; B" splits to {"A","B"}, so "B" is found and "b" is not; a summary without the
    ''' prefix, such as "A", is a single part.
    ''' </summary>
    Private Function SummaryHasName(ByVal sSummary As String, ByVal sName As String) As Boolean
        ' Substring(7) removes exactly the seven characters of "Mix of ". sSummary is passed
        ' ByVal, so reassigning it here leaves the caller's variable unchanged.
        If sSummary.StartsWith("Mix of ") Then sSummary = sSummary.Substring(7)
        Return Array.IndexOf(sSummary.Split(New String() {" & "}, StringSplitOptions.None), sName) >= 0
    End Function

#End Region

End Class
