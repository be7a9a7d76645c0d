' Builds a multilevel bill of materials of mull components for the first window in Common, but
' only for the Teutonic Series and never for sliding doors or sliding-door transoms. It reads the
' color and casing answers, then makes two passes over the window's sub mull group. The first pass
' picks the mulls this window owns and records each one's 1-based position in the group. The
' second pass turns each qualifying mull into a level-1 assembly with instructions and a fixed set
' of parts chosen by its connection type. Parts of field mulls are also flagged as field hardware
' against the top-level BOM. The top-level BOM is attached to Common and given mull assembly
' instructions only if it ends up with a nonzero count.
Imports WeltaRia.PKCommon

Partial Public Class BillOfMaterials_Wrapping
    Inherits WeltaRia.VSAPKLibrary


#Region "Vinyl"
    Public Sub VinylMullComponentGeoBom_TeutonicSeries(ByVal Common As WeltaRia.AVSACommon)
        ' The sub mull group is taken from the first window. Its Mulls collection is the source of
        ' candidate mulls, and its first WID decides which window owns the aligned mulls. It is
        ' fetched before the series check, so it is computed even when the method exits at once.
        Dim SMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        ' Only the exact string "Teutonic Series" continues. Any other series returns before
        ' anything is read or added to Common.
        If Not Common.Windows(0).SeriesName.ToString = "Teutonic Series" Then
            Exit Sub
        End If

        ' A window that is either an FSC sliding door or a sliding-door transom gets no mull BOM
        ' from this method. Plain Or evaluates both checks even when the first is True.
        If CC_IsFSCSlidingDoor(Common.Windows(0)) = True Or CC_IsFSCSlidingDoorTransom(Common.Windows(0)) = True Then
            Exit Sub
        End If

        ' for now, we are only adding non-integral mulls and not corner mulls
        Dim ExteriorColor As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Color")
        Dim ExteriorCoating As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating")
        Dim ExteriorCoatingColor As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Color")
        ' When a coating is chosen but its color answer is empty, the frame coating color answer
        ' is used in its place.
        If ExteriorCoating = "Yes" And ExteriorCoatingColor = "" Then
            ExteriorCoatingColor = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Frame Color")
        End If

        ' The jamb base is read from the parent wrapping's Casing-Jambs-Trim answers and converted
        ' from fractional text to a number by Frac2Num.
        Dim JamBase As Single = Frac2Num(GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False))
        Dim ExteriorCasingAccessories As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
        Dim Performance As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Performance", "Performance")

        ' A group with no mulls produces nothing, and Common.MultiLevelBOM is left unchanged.
        If SMG.Mulls.Count > 0 Then
            ' The root node is level 0. Every mull assembly is added beneath it at level 1, and it
            ' also receives the field-hardware flags and the top-level loose kit instruction.
            Dim TopLevelBom As New CommonLibrary.MultilevelBom("Mull Components", 0)
            TopLevelBom.Description = TopLevelBom.Name
            ' MullCount counts only the mulls that pass the filter in the second loop. It feeds
            ' the assembly constructor, but the assembly name is then replaced by the group
            ' position from AssemblyLookupIDs.
            Dim MullCount As Single = 0
            Dim CopeH As Single = 0
            Dim CopeV As Single = 0
            ' The mull box width and height come from the "CalculateSMGMullBoxWidth" and
            ' "CalculateSMGMullBoxHeight" custom values for this window.
            Dim MullBoxWidth As Single = CustomValue("CalculateSMGMullBoxWidth", Common, Common.Windows(0))
            Dim MullBoxHeight As Single = CustomValue("CalculateSMGMullBoxHeight", Common, Common.Windows(0))

            ' These two flags are combined after the loop. IntegralMulls starts True and any
            ' FactoryMull clears it; FieldMulls is set by any FieldMull. Together they decide
            ' whether the top-level BOM gets the "Loose Field Mull Kit" instruction.
            Dim IntegralMulls As Boolean = True
            Dim FieldMulls As Boolean = False
            Dim TotalLengthInches As Single = 0

            ' AssemblyLookupIDs runs parallel to MullList: entry i holds the 1-based position
            ' within SMG.Mulls of MullList(i). Assemblies are named by group position, so
            ' numbering stays the same whichever window of the group is processed.
            Dim AssemblyLookupIDs As New List(Of Integer)
            Dim LookupCounter As Integer = 1

            Dim MullList As List(Of WeltaRia.Mull) = New List(Of WeltaRia.Mull)
            Dim CopeMating As Boolean = False
            ' Is compares references, so this is True only when the group's first WID is the very
            ' window object being processed. That window alone takes AlignedWith mulls without
            ' checking that they appear in Common.Mulls.
            Dim IsFirstWindow As Boolean = (SMG.WIDs(0)) Is Common.Windows(0)
            For Each curMull As Mull In SMG.Mulls
                If IsFirstWindow Then
                    ' Aligned mulls still take a slot in MullList and AssemblyLookupIDs here, even
                    ' though the filter in the second loop skips them. The two lists must
                    ' therefore be indexed together.
                    If curMull.MullType = MullTypes.AlignedWith Then
                        MullList.Add(curMull)
                        'create reference
                        AssemblyLookupIDs.Add(LookupCounter)
                    ElseIf curMull.MullType = MullTypes.ButtedInto Then
                        ' The search uses reference identity, not equal values. Exit For stops
                        ' after the first match, so a mull is added at most once even if
                        ' Common.Mulls holds it twice.
                        For Each CommonMull As Mull In Common.Mulls
                            If curMull Is CommonMull Then
                                MullList.Add(curMull)
                                'create reference
                                AssemblyLookupIDs.Add(LookupCounter)
                                Exit For
                            End If
                        Next
                    End If
                ElseIf Not IsFirstWindow Then
                    For Each CommonMull As Mull In Common.Mulls
                        If curMull Is CommonMull Then
                            MullList.Add(curMull)
                            'create reference
                            AssemblyLookupIDs.Add(LookupCounter)
                            Exit For
                        End If
                    Next
                End If
                ' The counter advances for every group mull, whether taken or not. For example, if
                ' the group holds mulls A, B and C and this window takes only B and C, the IDs are
                ' 2 and 3, and the assemblies are named "Mull 2" and "Mull 3".
                LookupCounter = LookupCounter + 1
            Next

            ' One part variable is reused for every part. Each block sets it to a new part, fills
            ' in its instructions, adds it to the assembly and then clears it.
            Dim p As CommonLibrary.MultilevelBomPart = Nothing
            ' MullEnumerator is the index into AssemblyLookupIDs that matches the current position
            ' in MullList. It is advanced for every listed mull, including skipped ones, which
            ' keeps the two lists aligned.
            Dim MullEnumerator As Integer = 0

            For Each curMull In MullList

                ' A mull gets an assembly only if it is not AlignedWith, has both a selected
                ' option and a current answer, and its option backend name is not exactly
                ' "Integral Mull". AndAlso short-circuits, so the null checks guard the
                ' BackendName reads. "Integral Mull - Reinforced" passes because the compare is
                ' exact.
                If Not curMull.MullType.ToString = "AlignedWith" AndAlso Not curMull.SelectedMullOption Is Nothing AndAlso Not curMull.CurrentAnswer Is Nothing _
                    AndAlso Not curMull.SelectedMullOption.BackendName = "Integral Mull" Then
                    MullCount += 1

                    'write a heading for each unique mull assembly
                    Dim BomAssembly As New CommonLibrary.MultilevelBom("Mull " & MullCount, 1)
                    BomAssembly.Name = "Mull " & AssemblyLookupIDs(MullEnumerator)
                    BomAssembly.Description = BomAssembly.Name
                    TopLevelBom.Add(BomAssembly)

                    ' The connection type read here is the key for the Select Case that decides
                    ' which parts the assembly gets.
                    Dim MullConnectionType As String = curMull.SelectedMullOption.BackendName
                    Dim MullType As String = curMull.MullType.ToString
                    Dim MullCurrentOptionBackendName As String = curMull.CurrentAnswer.BackendName
                    Dim MullLength As Single = 0
                    ' The length is the mull's width for a horizontal mull and its height for a
                    ' vertical one. Any other orientation leaves it at 0, which then flows into
                    ' every cut length and screw-count formula below.
                    Dim MullWidth As Single = curMull.Width
                    Dim MullHeight As Single = curMull.Height
                    If curMull.MullOrientation.ToString = "Horizontal" Then
                        MullLength = MullWidth
                    ElseIf curMull.MullOrientation.ToString = "Vertical" Then
                        MullLength = MullHeight
                    End If

                    ' The length instruction is added first; the instructions below describe the
                    ' mull itself rather than any part.
                    AddNewAssembyInstruction(BomAssembly, "Mull Length", MullLength)

                    Dim iMt As New CommonLibrary.MultilevelBomInstruction("Mull Type", curMull.MullType.ToString)
                    BomAssembly.Instructions.Add(iMt)
                    Dim iMct As New CommonLibrary.MultilevelBomInstruction("Mull Connection Type", MullConnectionType)
                    BomAssembly.Instructions.Add(iMct)
                    ' The "Mull Width" instruction carries the mull's Value, not its Width
                    ' property. Width is used only to find the length of horizontal mulls.
                    Dim iMw As New CommonLibrary.MultilevelBomInstruction("Mull Width", curMull.Value)
                    BomAssembly.Instructions.Add(iMw)
                    Dim iMo As New CommonLibrary.MultilevelBomInstruction("Mull Orientation", curMull.MullOrientation.ToString)
                    BomAssembly.Instructions.Add(iMo)
                    Dim iMwo As New CommonLibrary.MultilevelBomInstruction("Mull Width Option", MullCurrentOptionBackendName)
                    BomAssembly.Instructions.Add(iMwo)
                    AddNewAssembyInstruction(BomAssembly, "Mull Visual Indicator", curMull.VisualIndicator)

                    Dim MullFractionalWidth As String = ""
                    ' The fractional-inch instruction is added only when Value is numeric;
                    ' otherwise it is omitted and MullFractionalWidth stays empty.
                    If IsNumeric(curMull.Value) Then
                        Dim iMuw As New CommonLibrary.MultilevelBomInstruction("Mull Width (Fractional Inches)", curMull.Value)
                        ' The instruction is built with the raw value, which is then replaced by
                        ' the converted fraction followed by Chr(34), the inch mark.
                        iMuw.Value = CommonLibrary.GeneralMath.ConvertDecimalToFraction(curMull.Value) & Chr(34)
                        ' If the converter returns nothing, the text is just the inch mark, and it
                        ' is replaced with 0 and an inch mark.
                        If iMuw.Value.StartsWith(Chr(34)) Then iMuw.Value = "0" & Chr(34)
                        ' A single leading space left by the converter is removed. For example, "
                        ' 1/2" plus an inch mark becomes 1/2 with an inch mark.
                        If iMuw.Value.StartsWith(" ") Then iMuw.Value = iMuw.Value.Remove(0, 1)
                        BomAssembly.Instructions.Add(iMuw)
                        MullFractionalWidth = iMuw.Value
                    End If

                    ' A field mull gets the loose-kit instruction on its own assembly and sets
                    ' FieldMulls. A factory mull clears IntegralMulls, which stops the top-level
                    ' kit instruction.
                    If MullType = "FieldMull" Then
                        Dim iLFMK As New CommonLibrary.MultilevelBomInstruction("Loose Field Mull Kit", "Yes")
                        BomAssembly.Instructions.Add(iLFMK)
                        FieldMulls = True
                    ElseIf MullType = "FactoryMull" Then
                        IntegralMulls = False
                    End If

                    ' Only factory and field mulls receive parts. Mulls of any other type still
                    ' get their assembly and instructions, but no parts.
                    If MullType = "FactoryMull" Or MullType = "FieldMull" Then
                        ' Each Case adds a fixed list of parts. A connection type not listed here
                        ' gives an assembly with no parts. Variables declared inside a Case are
                        ' scoped to it, so the repeated screw-count names do not clash.
                        Select Case MullConnectionType
                            Case "Expansion Joint"

                                ' Expansion Joint ***BEGIN REGION FILLER***
                                p = Nothing
                                ' The part number and quantity are set in the constructor, and the
                                ' same quantity is also written as a "Quantity" part instruction.
                                p = New CommonLibrary.MultilevelBomPart("560014", 1)
                                ' The description combines the orientation text and the exterior
                                ' color.
                                p.Description = "Expansion Joint " & curMull.MullOrientation.ToString & " " & ExteriorColor

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", 1)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Cut Length", MullLength)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Exterior Color", ExteriorColor)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Expansion Joint")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Vinyl Extrusion")

                                ' The part is added to the assembly only after all its
                                ' instructions are attached.
                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    ' For field mulls, the hardware flag is attached to the part
                                    ' with the top-level BOM as the container, not the mull
                                    ' assembly. This step is repeated after every part in every
                                    ' Case.
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                ' The reference is cleared so the next block cannot touch this
                                ' part by mistake.
                                p = Nothing
                                ' ***END REGION FILLER***

                                ' Expansion Joint Reinforcement ***BEGIN REGION FILLER***
                                p = Nothing
                                ' The expansion joint reinforcement is cut to the full mull
                                ' length, like the joint itself.
                                p = New CommonLibrary.MultilevelBomPart("246525", 1)
                                p.Description = "Mull Reinforcement" & curMull.MullOrientation.ToString

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", 1)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Cut Length", MullLength)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Mull Reinforcement")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Rebar")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                                ' Expansion Joint Installation Bracket ***BEGIN REGION FILLER***
                                p = Nothing
                                ' The straight and angled brackets are both added with quantity 1
                                ' and the full mull length as their cut length.
                                p = New CommonLibrary.MultilevelBomPart("246545", 1)
                                p.Description = "Steel Installation Bracket (Straight)"

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", 1)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Cut Length", MullLength)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Steel Installation Bracket")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Rebar")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                                ' Expansion Joint Installation Bracket ***BEGIN REGION FILLER***
                                p = Nothing
                                p = New CommonLibrary.MultilevelBomPart("246535", 1)
                                p.Description = "Steel Installation Bracket (Angled)"

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", 1)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Cut Length", MullLength)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Steel Installation Bracket")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Rebar")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                                ' SEAL Expansion Joint Connection ***BEGIN REGION FILLER***
                                p = Nothing
                                ' Four seals are ordered, each with the full mull length as its
                                ' cut length.
                                p = New CommonLibrary.MultilevelBomPart("865520", 4)
                                p.Description = "Seal Expansion Joint" & curMull.MullOrientation.ToString

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", 4)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Cut Length", MullLength)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Expansion Joint Seal")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Weatherstrip")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                                'Steel Reinforcement Bracket Screw Count - 6.36.15
                                Dim SteelReinforcementScrewCount As Single = 2
                                ' The screw count is 2, plus the rounded value of (length - 14) /
                                ' 20 * 2, plus 4. For a 54 inch mull, (54 - 14) / 20 * 2 = 4, so
                                ' the count is 2 + 4 + 4 = 10. A mull shorter than 14 inches makes
                                ' the middle term negative.
                                SteelReinforcementScrewCount += TormeVex.GeneralMath.Round((MullLength - 14) / 20 * 2, 1, TormeVex.GeneralMath.RoundDirection.Away_From_Zero) + 4

                                ' Installation screws ***BEGIN REGION FILLER***
                                p = Nothing
                                ' The quantity is the computed count, which can be fractional if
                                ' rounding leaves a fraction, because the count is held as a
                                ' Single.
                                p = New CommonLibrary.MultilevelBomPart("244536", SteelReinforcementScrewCount)
                                p.Description = "Mull Screws #10 x 1 3/4" & Chr(34)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", SteelReinforcementScrewCount)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Mull Screw")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Fasteners")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                                ' Block Screws ***BEGIN REGION FILLER***
                                Dim BlockCount As Single = SteelReinforcementScrewCount - 2
                                p = Nothing
                                p = New CommonLibrary.MultilevelBomPart("246691", BlockCount)
                                p.Description = "Distance Blocks"

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", BlockCount)


                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Distance Blocks")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Fasteners")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                            Case "Structural Mull"

                                ' External Coupling ***BEGIN REGION FILLER***
                                p = Nothing
                                ' The exterior and interior couplings share one part number. They
                                ' differ only in their description and their "Part Type"
                                ' instruction.
                                p = New CommonLibrary.MultilevelBomPart("561892", 1)
                                p.Description = "Coupling Profile Chambered Exterior " & curMull.MullOrientation.ToString & " " & ExteriorColor

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", 1)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Cut Length", MullLength)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Exterior Color", ExteriorColor)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Exterior Mull Cover")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Vinyl Extrusion")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                                ' Interior Coupling ***BEGIN REGION FILLER***
                                p = Nothing
                                p = New CommonLibrary.MultilevelBomPart("561892", 1)
                                p.Description = "Coupling Profile Chambered Interior " & curMull.MullOrientation.ToString & " " & ExteriorColor

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", 1)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Cut Length", MullLength)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Exterior Color", ExteriorColor)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Interior Mull Cover")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Vinyl Extrusion")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                                ' Structural Mull Reenforcement ***BEGIN REGION FILLER***
                                p = Nothing
                                ' The structural mull reinforcement uses its own part number and
                                ' is cut to the full mull length.
                                p = New CommonLibrary.MultilevelBomPart("252384", 1)
                                p.Description = "Mull Reinforcement" & curMull.MullOrientation.ToString

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", 1)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Cut Length", MullLength)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Mull Reinforcement")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Rebar")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                                ' Structural Mull Connection ***BEGIN REGION FILLER***
                                Dim MullInstallationScrewCount As Single = TormeVex.GeneralMath.Round((MullLength - 4) / 10, 1, TormeVex.GeneralMath.RoundDirection.Away_From_Zero) + 4
                                Dim MullScrew As String = "935010"
                                p = Nothing
                                p = New CommonLibrary.MultilevelBomPart(MullScrew, MullInstallationScrewCount)
                                p.Description = "Mull Screws #10 x 1 1/4" & Chr(34)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", MullInstallationScrewCount)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Mull Screw")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Fasteners")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                            Case "V707 Structural Mull"

                                ' External Coupling ***BEGIN REGION FILLER***
                                p = Nothing

                                ' The V707 covers use separate part numbers for exterior and
                                ' interior, unlike the structural mull couplings.
                                p = New CommonLibrary.MultilevelBomPart("500194", 1)
                                p.Description = "Mull Cover Exterior " & curMull.MullOrientation.ToString & " " & ExteriorColor

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", 1)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Cut Length", MullLength)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Exterior Color", ExteriorColor)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Exterior Mull Cover")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Vinyl Extrusion")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                                ' Interior Coupling ***BEGIN REGION FILLER***
                                p = Nothing
                                p = New CommonLibrary.MultilevelBomPart("500189", 1)
                                p.Description = "Mull Cover Interior " & curMull.MullOrientation.ToString & " " & ExteriorColor

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", 1)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Cut Length", MullLength)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Exterior Color", ExteriorColor)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Interior Mull Cover")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Vinyl Extrusion")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                                ' Mull Reenforcement ***BEGIN REGION FILLER***
                                p = Nothing
                                p = New CommonLibrary.MultilevelBomPart("231170", 1)
                                ' Reinforcement longer than 73 inches uses the alternate part
                                ' number. A length of exactly 73 keeps the first one.
                                If MullLength > 73 Then
                                    p.ID = "231180"
                                End If
                                p.Description = "Mull Reinforcement" & curMull.MullOrientation.ToString


                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", 1)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Cut Length", MullLength)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Mull Reinforcement")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Rebar")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                                ' Mull Bracket ***BEGIN REGION FILLER***
                                p = Nothing
                                ' Brackets are a fixed quantity of two, whatever the length, and
                                ' have no cut length.
                                p = New CommonLibrary.MultilevelBomPart("500090", 2)
                                p.Description = "Mull Bracket"

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", 2)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Mull Bracket")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Fasteners")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                                ' Structural Mull Connection ***BEGIN REGION FILLER***
                                Dim MullInstallationScrewCount As Single = TormeVex.GeneralMath.Round((MullLength - 4) / 12, 1, TormeVex.GeneralMath.RoundDirection.Away_From_Zero) + 4
                                Dim MullScrew As String = "935140"
                                p = Nothing
                                p = New CommonLibrary.MultilevelBomPart(MullScrew, MullInstallationScrewCount)
                                p.Description = "Mull Screws #10 x 1 1/4" & Chr(34)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", MullInstallationScrewCount)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Mull Screw")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Fasteners")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***


                                ' Structural Mull Connection Plug ***BEGIN REGION FILLER***
                                Dim MullInstallationPlug As String = "500073"
                                p = Nothing
                                ' One prep plug is ordered per screw, so the plug quantity follows
                                ' the screw count computed just above.
                                p = New CommonLibrary.MultilevelBomPart(MullInstallationPlug, MullInstallationScrewCount)
                                ' Only the exact color text "Beige" switches to the alternate plug
                                ' part number; every other color keeps the default.
                                If ExteriorColor = "Beige" Then
                                    p.ID = "500075"
                                End If
                                p.Description = "Prep Plugs"

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", MullInstallationScrewCount)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Prep Plugs")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Fasteners")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                            Case "Flush Mull"

                                ' External Coupling ***BEGIN REGION FILLER***
                                p = Nothing
                                p = New CommonLibrary.MultilevelBomPart("600216", 1)
                                p.Description = "Flush Frame Connector Exterior " & curMull.MullOrientation.ToString & " " & ExteriorColor

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", 1)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Cut Length", MullLength - 0.25)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Exterior Color", ExteriorColor)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Exterior Mull Cover")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Vinyl Extrusion")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                                ' Interior Coupling ***BEGIN REGION FILLER***
                                p = Nothing
                                ' The interior connector repeats the exterior part number and its
                                ' shortened cut length.
                                p = New CommonLibrary.MultilevelBomPart("600216", 1)
                                p.Description = "Flush Frame Connector Interior " & curMull.MullOrientation.ToString & " " & ExteriorColor

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", 1)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Cut Length", MullLength - 0.25)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Exterior Color", ExteriorColor)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Interior Mull Cover")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Vinyl Extrusion")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                            Case "H Connector"

                                ' External Coupling ***BEGIN REGION FILLER***
                                p = Nothing
                                p = New CommonLibrary.MultilevelBomPart("732460", 1)
                                p.Description = "H Connector Exterior " & curMull.MullOrientation.ToString & " " & ExteriorColor

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", 1)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Cut Length", MullLength - 0.3125)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Exterior Color", ExteriorColor)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Exterior Mull Cover")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Vinyl Extrusion")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                                ' Interior Coupling ***BEGIN REGION FILLER***
                                p = Nothing
                                p = New CommonLibrary.MultilevelBomPart("732460", 1)
                                p.Description = "H Connector Interior " & curMull.MullOrientation.ToString & " " & ExteriorColor

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", 1)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Cut Length", MullLength - 0.3125)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Exterior Color", ExteriorColor)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Interior Mull Cover")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Vinyl Extrusion")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                            Case "Integral Mull - Reinforced"

                                ' EXTERNAL REINFORCEMENT ***BEGIN REGION FILLER***
                                p = Nothing
                                p = New CommonLibrary.MultilevelBomPart("560015", 1)
                                p.Description = "External Reinforcement Cover " & curMull.MullOrientation.ToString & " " & ExteriorColor

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", 1)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Cut Length", MullLength + 0.25)


                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Exterior Color", ExteriorColor)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Exterior Mull Cover")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Vinyl Extrusion")
                                ' Each of the three parts in this case carries the "Loose Mull
                                ' Reinforcement" flag, which no other connection type adds.
                                AddNewPartInstruction(p, BomAssembly, "Loose Mull Reinforcement", "Yes")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                                ' MULL STEEL REINFORCEMENT ***BEGIN REGION FILLER***
                                p = Nothing
                                p = New CommonLibrary.MultilevelBomPart("251886", 1)
                                p.Description = "Mull Reinforcement" & curMull.MullOrientation.ToString

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", 1)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Cut Length", MullLength)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Mull Reinforcement")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Rebar")
                                AddNewPartInstruction(p, BomAssembly, "Loose Mull Reinforcement", "Yes")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                                ' STEEL REINFORCEMENT CONNECTION ***BEGIN REGION FILLER***
                                Dim MullInstallationScrewCount As Single = TormeVex.GeneralMath.Round((MullLength - 4) / 10, 1, TormeVex.GeneralMath.RoundDirection.Away_From_Zero) + 4
                                Dim MullScrew As String = "935010"
                                p = Nothing
                                p = New CommonLibrary.MultilevelBomPart(MullScrew, MullInstallationScrewCount)
                                p.Description = "Mull Screws #10 x 1 1/4" & Chr(34)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Quantity", MullInstallationScrewCount)

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Type", "Mull Screw")

                                'PartInstruction
                                AddNewPartInstruction(p, BomAssembly, "Part Class", "Fasteners")
                                AddNewPartInstruction(p, BomAssembly, "Loose Mull Reinforcement", "Yes")

                                BomAssembly.Parts.Add(p)
                                'Dont report integral mull parts that are heat welded as loose hardware
                                If MullType = "FieldMull" Then
                                    AddNewPartInstruction(p, TopLevelBom, "Field Mull Hardware", "True")
                                End If
                                p = Nothing
                                ' ***END REGION FILLER***

                        End Select
                    End If


                End If
                ' The enumerator advances for every mull in MullList, whether or not it passed the
                ' filter, so it keeps pointing at the matching lookup ID.
                MullEnumerator += 1
            Next

            ' The top-level loose kit instruction is added only when at least one field mull was
            ' seen and no factory mull was. For example, a field mull together with a factory mull
            ' gets the kit only on the field mull's own assembly.
            If IntegralMulls = True And FieldMulls = True Then
                ' Loose field mull kit ***BEGIN REGION FILLER***
                Dim iLFMK As New CommonLibrary.MultilevelBomInstruction("Loose Field Mull Kit", "Yes")
                TopLevelBom.Instructions.Add(iLFMK)
                FieldMulls = True
                '         ***END REGION FILLER***
            End If

            ' The BOM is attached to Common only when its Count is above zero.
            ' AddMullAssemblyInstructions runs after the BOM has been added to
            ' Common.MultiLevelBOM.
            If TopLevelBom.Count > 0 Then
                Common.MultiLevelBOM.Add(TopLevelBom)
                AddMullAssemblyInstructions(Common, TopLevelBom)
            End If

        End If

    End Sub

#End Region

End Class
