' Builds the cutstock (raw wood) parts that feed a finished wood part in a multilevel bill of
' materials. AddCutstockPartsToAssembly takes parts from a cutstock template lookup or creates one
' default part. It sizes their widths and quantities, stamps each with a species from
' GetCustockPartSpecies and with a cut length, and hands them to SpliceCutstockParts. It then sets
' stock IDs, lengths, labels and descriptions on whatever parts the assembly holds after splicing.
' AddCutstockPartSubAssemblies separately wraps each cutstock part in its own named sub-assembly.
' Option Strict Off lets the code mix instruction strings and numbers through implicit conversion.
Option Strict Off
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia.VSADataAccess
Imports WeltaRia.MDFClassLibrary
Imports WeltaRia.WindowClassLibrary
Imports WeltaRia.VSACommon
Imports TormeVex.GeneralMath

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Cutstock Instruction Lookups"

    ''' <summary>
    ''' Runs three passes over oCutstockAssembly.Parts. The first sizes template parts or adds a
    ''' default part. The second stamps species, part class and cut length before splicing. The
    ''' third sets IDs, lengths and descriptions. The order matters because each pass reads
    ''' instructions the earlier ones wrote. Several locals are reused for unrelated values
    ''' (fPartWidth later holds a thickness, fPoremValue holds an area), so read each one by its
    ''' most recent assignment.
    ''' </summary>
    Private Sub AddCutstockPartsToAssembly(ByVal Common As VSACommon, ByVal oCutstockAssembly As MultilevelBom, ByVal oFinishedPartAssembly As MultilevelBom, ByVal oFinishedPart As MultilevelBomPart)
        Dim oPart As MultilevelBomPart
        Dim fOverallWidth As Single
        Dim sCutstockWidth As String
        Dim sQuantity As String
        Dim fQuantity As Single
        Dim fPartWidth As Single
        Dim sDivisor As String
        Dim fCutstockWidth As Single
        Dim sProfileLength As String
        Dim fCenterLength As Single
        Dim fTongueLength As Single
        Dim nGrade As Integer
        Dim fWoodPartQuantity As Single
        Dim sCutstockClass As String
        Dim oMullet As MultilevelBomPart
        Dim bIsCutstockLengthGreaterThanCutLength As Boolean
        Dim oWoodPart As MultilevelBomPart
        Dim fPadding As Single
        Dim fTenonLength As Single
        Dim nRipWidth As Single
        Dim sSpecies As String
        Dim sNominalThickness As String
        Dim sCutstockType As String
        Dim sDescription As String
        Dim sCutstockWidthFractional As String
        Dim sCutstockWidthInstruction As String
        Dim sVGFOrientation As String
        Dim fCutstockLength As Single
        Dim oInstruction As MultilevelBomInstruction
        Dim bIs1394 As Boolean
        Dim fCutLength As Single
        Dim fLength As Single
        Dim fWidth As Single
        Dim fPoremValue As Single
        Dim fQty As Single
        Dim fLengthInches As Single
        Dim bIs1006 As Boolean

        ' Cutstock Parts
        If oCutstockAssembly.Instructions("Cutstock Template") IsNot Nothing Then
            ' The loop below walks oCutstockAssembly.Parts as they stand after this lookup, and it
            ' only runs when a Cutstock Template instruction exists.
            LookupSharepointValue_CutStockPartsFromTemplate(Common, oCutstockAssembly, oFinishedPart)
            For Each oPart In oCutstockAssembly.Parts
                ' Cutstock Width may hold either a number or a formula string that says how to
                ' derive the width, and the Select below dispatches on that string.
                sCutstockWidth = GetInstructionValues(oPart.Instructions("Cutstock Width"))
                sQuantity = GetInstructionValues(oPart.Instructions("Quantity"))
                fOverallWidth = GetInstructionValues_Numeric(oFinishedPartAssembly.Instructions("Overall Cutstock Width"))

                Select Case sCutstockWidth
                    Case "PROFILE WIDTH - 1.40625"
                        ' Formula widths subtract a fixed allowance from the overall width and
                        ' round to a 1/16" step away from zero. For example, 5.5 - 1.40625 =
                        ' 4.09375, which rounds to 4.125.
                        oPart.Instructions("Cutstock Width").Value = GeneralMath.Round(fOverallWidth - 1.40625, 0.0625, RoundDirection.Away)
                    Case "OVERALL CUTSTOCK WIDTH - 1.75"
                        oPart.Instructions("Cutstock Width").Value = GeneralMath.Round(fOverallWidth - 1.75, 0.0625, RoundDirection.Away)
                    Case "PROFILE WIDTH - 2.3125"
                        oPart.Instructions("Cutstock Width").Value = GeneralMath.Round(fOverallWidth - 2.3125, 0.0625, RoundDirection.Away)
                    Case "PROFILE WIDTH - 2.53125"
                        oPart.Instructions("Cutstock Width").Value = GeneralMath.Round(fOverallWidth - 2.53125, 0.0625, RoundDirection.Away)
                    Case "OVERALL CUTSTOCK WIDTH / QUANTITY + .1875"
                        ' sQuantity is a string here and is converted implicitly under Option
                        ' Strict Off, so a non-numeric quantity makes this division fail at run
                        ' time. Example: 9 / 3 + 0.1875 = 3.1875, already on a 1/16 step.
                        oPart.Instructions("Cutstock Width").Value = GeneralMath.Round(fOverallWidth / sQuantity + 0.1875, 0.0625, RoundDirection.Away)
                    Case Else
                        ' Skip parts that already have a numeric width and no tongue and groove
                        If Not IsNumeric(oPart.Instructions("Cutstock Width").Value) OrElse oPart.Instructions("Tongue & Groove") IsNot Nothing Then
                            ' Quantity must exist because it is dereferenced further down and
                            ' overwritten at the end of this branch.
                            If oPart.Instructions("Quantity") Is Nothing Then
                                AddNewPartInstruction(oPart, "Quantity", 1)
                            End If
                            ' The defaults are one piece at the full overall width, unless a
                            ' numeric quantity string was supplied.
                            fPartWidth = fOverallWidth
                            fQuantity = 1
                            If IsNumeric(sQuantity) Then fQuantity = sQuantity
                            If (oPart.Instructions("Tongue & Groove") Is Nothing) Then
                                ' The overall width is split into four pieces when over 12 and
                                ' three when over 6; otherwise the defaults stand. Example: 14
                                ' gives four pieces of 3.5, and 8 gives three pieces of 2.6667,
                                ' later rounded to 2.6875.
                                If IsNumeric(oPart.Instructions("Quantity").Value) Then
                                    If fOverallWidth > 12 Then
                                        fPartWidth = fOverallWidth / 4
                                        fQuantity = 4
                                    ElseIf fOverallWidth > 6 Then
                                        fPartWidth = fOverallWidth / 3
                                        fQuantity = 3
                                    End If
                                ElseIf sCutstockWidth = "OVERALL CUTSTOCK WIDTH / QUANTITY" Then
                                    If sQuantity.Contains("OVERALL CUTSTOCK WIDTH / ") Then
                                        sDivisor = sQuantity.Replace("OVERALL CUTSTOCK WIDTH / ", "")
                                        If IsNumeric(sDivisor) Then
                                            fQuantity = GeneralMath.Round(fOverallWidth / CSng(sDivisor), 1, RoundDirection.Away)
                                            If oPart.Instructions("Cutstock Width").Value = "OVERALL CUTSTOCK WIDTH / QUANTITY" Then
                                                fPartWidth = fOverallWidth / fQuantity
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                ' For tongue and groove, the profile width is divided into faces
                                ' of roughly 3.5" (6" when the width is over 30"). Each face is
                                ' rounded to 1/64" and 0.375 is added for the joint. Example: 20 /
                                ' 3.5 = 5.71 rounds to 6 pieces; 20 / 6 = 3.3333 becomes 3.328125,
                                ' plus 0.375 gives 3.703125, which rounds to 3.75. A false value
                                ' or a non-numeric profile width leaves the full overall width.
                                If (oPart.Instructions("Tongue & Groove") IsNot Nothing) AndAlso CBool(oPart.Instructions("Tongue & Groove").Value) Then
                                    fCutstockWidth = fOverallWidth
                                    sProfileLength = GetInstructionValues(oFinishedPartAssembly.Instructions("Profile Width"))
                                    If IsNumeric(sProfileLength) Then
                                        fCutstockWidth = sProfileLength
                                        fTongueLength = 3.5
                                        If fCutstockWidth > 30 Then
                                            fTongueLength = 6.0
                                        End If
                                        sQuantity = fCutstockWidth / fTongueLength
                                        fQuantity = GeneralMath.Round(CSng(sQuantity), 1, RoundDirection.Away)
                                        fCenterLength = fCutstockWidth / fQuantity
                                        ' Round to the nearest 64th
                                        fCenterLength = GeneralMath.Round(fCenterLength, 0.015625, RoundDirection.Nearest)
                                        ' Face Dimension records the visible face width before the
                                        ' joint allowance is added.
                                        AddNewPartInstruction(oPart, "Face Dimension", fCenterLength)
                                        fPoremValue = 0.375
                                        fPartWidth = fCenterLength + fPoremValue
                                    End If
                                End If
                            End If
                            fPartWidth = GeneralMath.Round(fPartWidth, 0.0625, RoundDirection.Away)
                            AddNewPartInstruction(oPart, "Cutstock Width", fPartWidth)
                            ' The final width is also stored as a fraction string to the nearest
                            ' 1/64" with an inch mark appended. A leading space from the
                            ' conversion is stripped so the string never begins with a blank.
                            sCutstockWidthFractional = TormeVex.GeneralMath.ConvertDecimalToFraction(fPartWidth, 0.015625, RoundDirection.Nearest) & """"
                            If sCutstockWidthFractional.StartsWith(" ") Then
                                sCutstockWidthFractional = sCutstockWidthFractional.Remove(0, 1)
                            End If
                            AddNewPartInstruction(oPart, "Cutstock Width (Fractional Inches)", sCutstockWidthFractional)
                            ' The quantity is written both to the instruction and to the part
                            ' value, so the two agree for every resized part.
                            oPart.Instructions("Quantity").Value = fQuantity
                            oPart.Value = fQuantity
                        End If
                End Select
            Next
        End If
        ' No parts from a template: add a single cutstock part
        If oCutstockAssembly.Parts.Count = 0 Then
            ' The default part copies thickness, width, nominal thickness and orientation from the
            ' cutstock assembly and takes the finished part's quantity.
            oMullet = New MultilevelBomPart("Cutstock", 1)
            AddNewPartInstruction(oMullet, "Cutstock Thickness", GetInstructionValues(oCutstockAssembly.Instructions("Overall Cutstock Thickness")))
            AddNewPartInstruction(oMullet, "Cutstock Width", GetInstructionValues(oCutstockAssembly.Instructions("Overall Cutstock Width")))
            AddNewPartInstruction(oMullet, "Cutstock Nominal Thickness", GetInstructionValues(oCutstockAssembly.Instructions("Overall Cutstock Nominal Thickness")))
            AddNewPartInstruction(oMullet, "Species Orientation", GetInstructionValues(oCutstockAssembly.Instructions("Species Orientation")))
            nGrade = 3
            ' The grade defaults to 3 when the finished assembly has no Maximum Grade.
            If oFinishedPartAssembly.Instructions("Maximum Grade") IsNot Nothing Then nGrade = oFinishedPartAssembly.Instructions("Maximum Grade").Value
            AddNewPartInstruction(oMullet, "Cutstock Grade", nGrade)
            fWoodPartQuantity = GetInstructionValues_Numeric(oFinishedPart.Instructions("Quantity"))
            ' A quantity of 0 is treated as 1
            If fWoodPartQuantity = 0 Then fWoodPartQuantity = 1
            AddNewPartInstruction(oMullet, "Quantity", fWoodPartQuantity)
            oMullet.Value = fWoodPartQuantity
            sCutstockClass = "Solid"
            ' Fingerjointed stock is used for lengths over 32 inches
            If GetInstructionValues(oCutstockAssembly.Instructions("Manufacturing Process")) = "F - Fingerjoint" And Not GetCutstockLength(Common.Windows(0), oFinishedPart) <= 32 Then
                sCutstockClass = "Fingerjoint"
            End If
            AddNewPartInstruction(oMullet, "Cutstock Class", sCutstockClass)
            AddNewPartInstruction(oMullet, "Cutstock Type", "Cutstock")
            oCutstockAssembly.Parts.Add(oMullet)
        End If
        ' Species, part class and cut length are stamped on every part before splicing, so
        ' SpliceCutstockParts and the final pass can read them.
        For Each oWoodPart In oCutstockAssembly.Parts
            AddNewPartInstruction(oWoodPart, "Cutstock Species", GetCustockPartSpecies(oWoodPart, oFinishedPartAssembly, oFinishedPart))
            AddNewPartInstruction(oWoodPart, "Part Class", "Wood Part")
            ' Get Cut Length
            AddNewPartInstruction(oWoodPart, "Cut Length", GetCutstockLength(Common.Windows(0), oFinishedPart))
        Next
        ' The final pass iterates the parts collection after this call, so it sees whatever parts
        ' splicing leaves in the assembly.
        SpliceCutstockParts(Common, Common.Windows(0), oCutstockAssembly, oFinishedPart, True)

        For Each oWoodPart In oCutstockAssembly.Parts
            sSpecies = GetInstructionValues(oWoodPart.Instructions("Cutstock Species"))
            sCutstockWidthInstruction = GetInstructionValues(oWoodPart.Instructions("Cutstock Width (Fractional Inches)"))
            fCutstockWidth = GetInstructionValues_Numeric(oWoodPart.Instructions("Cutstock Width"))
            ' fPartWidth is reused here to hold the part thickness.
            fPartWidth = GetInstructionValues_Numeric(oWoodPart.Instructions("Cutstock Thickness"))
            ' Nominal thickness is looked up by species, falling back to the Pine lookup when the
            ' species yields an empty result.
            sNominalThickness = GetCutstockNominalThickness(fPartWidth, sSpecies)
            If sNominalThickness = "" Then
                sNominalThickness = GetCutstockNominalThickness(fPartWidth, "Pine")
            End If
            nRipWidth = GetCutstockRipWidth(sNominalThickness, fCutstockWidth)
            ' This fraction string is built from the rip width, not from the width stored earlier,
            ' and it is the width a Cutstock-type description shows.
            sCutstockWidthFractional = TormeVex.GeneralMath.ConvertDecimalToFraction(nRipWidth, 0.015625, RoundDirection.Nearest) & """"
            If sCutstockWidthFractional.StartsWith(" ") Then
                sCutstockWidthFractional = sCutstockWidthFractional.Remove(0, 1)
            End If
            ' Profile 2031 forces an edgeglued class, and a template name ending in (F) writes the
            ' same instruction name again with the fingerjoint variant. The class is read back
            ' below, so the description uses whatever value the instruction then holds.
            If GetInstructionValues(oFinishedPart.Instructions("Profile")) = "2031" Then
                AddNewPartInstruction(oWoodPart, "Cutstock Class", "Edgeglued")
                If GetInstructionValues(oFinishedPart.Instructions("Template Name")).EndsWith("(F)") Then
                    AddNewPartInstruction(oWoodPart, "Cutstock Class", "Edgeglued Fingerjoint")
                End If
            End If
            sCutstockClass = GetInstructionValues(oWoodPart.Instructions("Cutstock Class"))
            ' The stock lookup runs for every part; "MakeToOrderCutstockPart" is the ID the code
            ' tests for as the non-stock result.
            oWoodPart.ID = LookupTrackpointValue_StockCutstockPartID(Common, oWoodPart)
            sVGFOrientation = GetInstructionValues(oFinishedPart.Instructions("Profile"))
            ' Profile 6834 replaces the looked-up ID with fixed IDs for Pine and Vertical Grain
            ' Fir, and other species keep the lookup result. sVGFOrientation is reused to hold the
            ' species.
            If sVGFOrientation = "6834" Then
                sVGFOrientation = GetInstructionValues(oFinishedPart.Instructions("Species"))
                If sVGFOrientation = "Pine" Then
                    oWoodPart.ID = "1078600"
                ElseIf sVGFOrientation = "Vertical Grain Fir" Then
                    oWoodPart.ID = "1077890"
                End If
            End If
            If oWoodPart.ID = "MakeToOrderCutstockPart" AndAlso oWoodPart.Instructions("Flip Dimensions For Lookup") IsNot Nothing Then
                'Try again to lookup the stock cut for other cutstock thickness lookups
                oWoodPart.ID = LookupTrackpointValue_StockCutstockPartID(Common, oWoodPart)
            End If

            ' Field mull, ship loose and loose instructions on the finished part are copied onto
            ' every cutstock part.
            For Each oInstruction In oFinishedPart.Instructions
                If oInstruction.Name.StartsWith("Field Mull Wood/Metal") Or oInstruction.Name.StartsWith("Ship Loose") Or oInstruction.Name.StartsWith("Loose ") Then
                    AddNewPartInstruction(oWoodPart, oInstruction.Name, oInstruction.Value)
                End If
            Next
            ' Stock parts without a cutstock template get a warehouse label instead of a cutting label
            If oWoodPart.ID <> "MakeToOrderCutstockPart" And oCutstockAssembly.Instructions("Cutstock Template") Is Nothing Then
                AddNewAssembyInstruction(oCutstockAssembly, "1319W - Warehouse Cutstock Label", "Stock Part")
                If oCutstockAssembly.Instructions("1095W - Cutting Label") IsNot Nothing Then
                    DeleteInstructionFromAssembly(oCutstockAssembly, oCutstockAssembly.Instructions("1095W - Cutting Label"))
                End If
            End If
            ' Calculated Parts:
            If GetInstructionValues(oFinishedPart.Instructions("Profile")) = "1394" Then
                bIs1394 = True
            End If

            ' fCutLength is the finished part's cut length, and fCutstockLength starts as the
            ' window-derived cutstock length.
            fCutLength = GetInstructionValues_Numeric(oFinishedPart.Instructions("Cut Length"))
            fCutstockLength = GetCutstockLength(Common.Windows(0), oFinishedPart)

            ' Test for cutstock lengths that are rounded, such as 16'-4.875"
            bIsCutstockLengthGreaterThanCutLength = GetInstructionValues_Numeric(oFinishedPart.Instructions("Cut Length (Rounded)")) > GetInstructionValues_Numeric(oFinishedPart.Instructions("Cut Length"))

            ' With No Tenon set, the finished wood part length replaces the cutstock length,
            ' except when the rounded cut length exceeds the plain one.
            If GetInstructionValues(oFinishedPart.Instructions("No Tenon")) = "True" And Not bIsCutstockLengthGreaterThanCutLength Then
                fCutstockLength = GetInstructionValues_Numeric(oFinishedPart.Instructions("Finished Wood Part Length"))
            End If
            fTenonLength = fCutstockLength - fCutLength
            ' Parts whose description contains # use the Cut Length already stored on that part
            ' instead.
            If oWoodPart.Description.Contains("#") AndAlso oWoodPart.Instructions("Cut Length") IsNot Nothing Then fCutstockLength = GetInstructionValues_Numeric(oWoodPart.Instructions("Cut Length"))

            ' Other series store the cut length directly, while the named series converts it to a
            ' padded board length in the Else branch.
            If Common.Windows(0).SeriesName <> "Vivante Windows and Doors" Then
                AddNewPartInstruction(oWoodPart, "Cut Length", fCutstockLength)
                ' The rounded copy uses a 0.001 step, away from zero.
                fLength = GeneralMath.Round(fCutstockLength, 0.001, RoundDirection.Away)
                AddNewPartInstruction(oWoodPart, "Cut Length (Rounded)", fLength)
                If GetInstructionValues(oFinishedPart.Instructions("Profile")) = "2031" Then
                    'Retrieve the length and width of the part
                    fLength = GetInstructionValues_Numeric(oWoodPart.Instructions("Part Length"))
                    fWidth = GetInstructionValues_Numeric(oWoodPart.Instructions("Part Width"))
                    ' fCutLength now reads back the Cut Length just written to this part, so the
                    ' area below uses the cutstock length.
                    fCutLength = GetInstructionValues_Numeric(oWoodPart.Instructions("Cut Length"))
                    fCutstockWidth = GetInstructionValues_Numeric(oWoodPart.Instructions("Cutstock Width"))
                    fQuantity = oWoodPart.Value
                    fQty = GetInstructionValues_Numeric(oWoodPart.Instructions("Quantity"))
                    ' "True" allocates by length: cutstock 48, Part Length 96 and Quantity 2 give
                    ' 1.0. Any other value leaves the part value unchanged.
                    If GetInstructionValues(oWoodPart.Instructions("Allocate Percentage")) = "True" Then
                        fQuantity = (fCutstockLength / fLength) * fQty
                        ' Area Calculation if cutstock is used in multiple finished parts
                    ElseIf GetInstructionValues(oWoodPart.Instructions("Allocate Percentage")) = "Area" Then
                        ' Part area in square feet
                        fPoremValue = (fWidth * fLength) / 144
                        ' Cutstock area in square feet
                        fLengthInches = (fCutstockWidth * fCutLength) / 144
                        ' fPoremValue holds the part area and fLengthInches the cutstock area.
                        ' Example: 4 x 48 / 144 = 1.333 and 12 x 96 / 144 = 8, so Quantity 1 gives
                        ' 0.1667, rounded to 0.167. A zero Part Length or Part Width makes this
                        ' Single division yield infinity or NaN rather than raise an error.
                        fQuantity = fLengthInches / fPoremValue * fQty
                        fQuantity = Round(fQuantity, 0.001, RoundingDirections.Away)
                    End If

                    oWoodPart.Value = fQuantity
                End If
                ' Only the first part processed sets the assembly's Cutstock Length, because later
                ' parts find it already present.
                If oCutstockAssembly.Instructions("Cutstock Length") Is Nothing Then
                    AddNewAssembyInstruction(oCutstockAssembly, "Cutstock Length", fCutstockLength)

                    ' Blank profiles also record that length on the finished assembly.
                    If GetInstructionValues(oFinishedPart.Instructions("Blank Profile")).Length > 0 Then
                        AddNewAssembyInstruction(oFinishedPartAssembly, "Blank Finished Wood Part Length", fCutstockLength)
                    End If
                End If
            Else
                ' Adds 4" of padding and sizes by board length. Up to 116", the value is a
                ' fraction computed from the padded length in feet. From 116" to 140", the part is
                ' one 144" board. Beyond 140", it is one board whose length is the padded feet
                ' rounded by the Round routine and converted back to inches.
                fPadding = 4
                fLength = oWoodPart.Value
                If fCutstockLength <= 120 - fPadding Then
                    fLength = Round((fCutstockLength + fPadding) / 12, 0, RoundingDirections.Away) / 12
                ElseIf fCutstockLength > 120 - fPadding And fCutstockLength <= 144 - fPadding Then
                    fLength = 1
                    fCutstockLength = 144
                ElseIf fCutstockLength > 144 - fPadding Then
                    fLength = 1
                    fCutstockLength = Round((fCutstockLength + fPadding) / 12, 1, RoundingDirections.Away) * 12
                End If
                oWoodPart.Value = fLength
                AddNewPartInstruction(oWoodPart, "Cut Length", fCutstockLength)
                fLengthInches = Round(fCutstockLength, 0.001, RoundingDirections.Nearest)
                AddNewPartInstruction(oWoodPart, "Cut Length (Rounded)", fLengthInches)
                ' The finished assembly records the finished part's cut length, not the padded
                ' board length.
                AddNewAssembyInstruction(oFinishedPartAssembly, "Finished Wood Part Length", fCutLength)
            End If
            If GetInstructionValues(oFinishedPart.Instructions("Profile")) = "1006" Then
                bIs1006 = True
            End If

            ' The original description is kept and appended after the rebuilt one.
            sDescription = oWoodPart.Description
            sCutstockType = GetInstructionValues(oWoodPart.Instructions("Cutstock Type"))
            ' The Cutstock type shows the rip-width fraction, class, nominal thickness and
            ' species. LVL shows type, class, nominal thickness, the stored width fraction and the
            ' cut length. Other types put the type name after the width.
            If sCutstockType = "Cutstock" Then
                oWoodPart.Description = sCutstockWidthFractional & " " & sCutstockClass & " " & sNominalThickness & " " & sSpecies
            ElseIf sCutstockClass = "LVL" Then
                oWoodPart.Description = sCutstockType & " " & sCutstockClass & " " & sNominalThickness & " X " & sCutstockWidthInstruction & " X " & fCutstockLength
            Else
                oWoodPart.Description = sCutstockWidthFractional & " " & sCutstockType & " " & sCutstockClass & " " & sNominalThickness & " " & sSpecies
            End If
            If sDescription.Length > 0 Then oWoodPart.Description &= sDescription
        Next
    End Sub

#End Region


#Region " Cutstock Part "
    ''' <summary>
    ''' Resolves the species for one cutstock part. Interior comes from the part's Interior Species,
    ''' else the assembly's Species, else Pine. Exterior comes from the part, else the assembly,
    ''' else the interior value. Species Orientation picks between them. Without an orientation, the
    ''' interior is used unless it is "-", then the exterior, and if both are "-" the result is an
    ''' empty string.
    ''' </summary>
    Private Function GetCustockPartSpecies(ByVal oCutstockPart As MultilevelBomPart, ByVal oFinishedPartAssembly As MultilevelBom, ByVal oFinishedPart As MultilevelBomPart) As String
        Dim sSpecies As String = ""
        Dim sExteriorSpecies As String
        Dim sInteriorSpecies As String
        'Assign our default species before we look for the real one
        sInteriorSpecies = "Pine"
        sExteriorSpecies = "Pine"
        If oFinishedPart.Instructions("Interior Species") IsNot Nothing Then
            sInteriorSpecies = oFinishedPart.Instructions("Interior Species").Value
        ElseIf oFinishedPartAssembly.Instructions("Species") IsNot Nothing Then
            sInteriorSpecies = oFinishedPartAssembly.Instructions("Species").Value
        End If
        If oFinishedPart.Instructions("Exterior Species") IsNot Nothing Then
            sExteriorSpecies = oFinishedPart.Instructions("Exterior Species").Value
        ElseIf oFinishedPartAssembly.Instructions("Exterior Species") IsNot Nothing Then
            sExteriorSpecies = oFinishedPartAssembly.Instructions("Exterior Species").Value
        Else
            sExteriorSpecies = sInteriorSpecies
        End If
        If oCutstockPart.Instructions("Species Orientation") IsNot Nothing Then
            Select Case oCutstockPart.Instructions("Species Orientation").Value
                Case "Interior"
                    sSpecies = sInteriorSpecies
                Case "Exterior"
                    sSpecies = sExteriorSpecies
                Case "Both Interior/Exterior"
                    sSpecies = sInteriorSpecies
                ' Unknown orientations yield "-", except Core parts of class Fingerjoint that
                ' already carry a Cutstock Species, which are forced to Pine.
                Case Else
                    sSpecies = "-" 'Default
                    If oCutstockPart.Instructions("Cutstock Species") IsNot Nothing AndAlso (Not oCutstockPart.Instructions("Cutstock Type") Is Nothing And Not oCutstockPart.Instructions("Cutstock Class") Is Nothing) Then
                        'Core/Fingerjoint parts need to be Pine
                        If oCutstockPart.Instructions("Cutstock Type").Value = "Core" And oCutstockPart.Instructions("Cutstock Class").Value = "Fingerjoint" Then
                            sSpecies = "Pine"
                        End If
                    End If
            End Select
        ElseIf Not sInteriorSpecies = "-" Then
            sSpecies = sInteriorSpecies
        ElseIf Not sExteriorSpecies = "-" Then
            sSpecies = sExteriorSpecies
        End If
        ' This check is applied last, so a VGF process overrides any orientation result.
        If GetInstructionValues(oFinishedPart.Instructions("Manufacturing Process")).StartsWith("VGF - ") Then
            sSpecies = "Flat Grain Fir"
        End If

        Return sSpecies
    End Function
#End Region


#Region ".. Cutstock Groups"

    ''' <summary>
    ''' Gives each cutstock part its own sub-assembly. The parent assembly is copied, renamed after
    ''' the part's Cutstock Type (or its Cutstock Class when the type is Cutstock), and given a copy
    ''' of the part. The original part is then tagged with a RemoveAssembly instruction, and the
    ''' parts list is filtered.
    ''' </summary>
    Private Sub AddCutstockPartSubAssemblies(ByVal Common As VSACommon, ByVal oCutstockAssembly As MultilevelBom, ByVal oFinishedPart As MultilevelBomPart)
        ' This instruction instance is created once and added to every original part.
        Dim oRemoveAssemblyNameInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        Dim oCutstockPart As MultilevelBomPart
        Dim oCutstockSubAssembly As MultilevelBom
        Dim oCutstockPartSubAssembly As MultilevelBomPart
        Dim sCutstockGroup As String

        For Each oCutstockPart In oCutstockAssembly.Parts
            ' A fresh copy of the parent assembly is made for each part, so each group starts from
            ' the parent's data.
            oCutstockSubAssembly = CopyBOMAssemblies(New MultilevelBom, oCutstockAssembly, True, False)
            sCutstockGroup = GetInstructionValues(oCutstockPart.Instructions("Cutstock Type"))
            If sCutstockGroup = "Cutstock" Then sCutstockGroup = GetInstructionValues(oCutstockPart.Instructions("Cutstock Class"))

            oCutstockSubAssembly.Name = sCutstockGroup
            oCutstockPartSubAssembly = CopyBOMParts(New MultilevelBomPart, oCutstockPart)
            oCutstockSubAssembly.Parts.Add(oCutstockPartSubAssembly)
            oCutstockAssembly.Add(oCutstockSubAssembly)
            oCutstockPart.Instructions.Add(oRemoveAssemblyNameInstruction)
        Next
        ' Filtering runs once after every part is tagged, so the loop never sees the list change.
        FilterMultiLevelBOMPartList(oCutstockAssembly.Parts)
    End Sub

#End Region
End Class
