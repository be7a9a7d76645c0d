' Fills a bill-of-materials extrusion part with the "EDI …" instructions for a production-order
' form: product sequence, length, mill, BOM and legacy part numbers, colors, cut angles, hinge
' placeholders, destination, deliver-to, and, for BU701 multi-point parts, sill type and strike
' punch location. The single routine reads window-level answers through CSSharedFunctions and the
' shared library call, part-level values from oPart.Instructions, and template values from the
' extrusion instruction list. All results are written back onto the part with
' AddNewPartInstruction. Later steps reread instructions written by earlier ones, so the order of
' the blocks matters.
Imports WeltaRia
Imports TormeVex
Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Extrusion Instructions"
#Region "Crystal - Production Order Form"
    ''' <summary>
    ''' Rules that depend on one another: the product sequence feeds Deliver To, the profile drives
    ''' length, part number and angle choices, and the raw Destination instruction is rechecked by
    ''' the VistaLuxe rule after the supplier override.
    ''' </summary>
    Private Sub AddEDIInstructions_CrystalPO(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart, ByVal oExtrusionTemplateInstructions As MultilevelBomInstructionList)
        Dim strEDI_ProductSequence As String = ""
        ' Assemblies whose name contains "Sash" or "Panel" use the sash sequence code, and every
        ' other assembly uses the frame code.
        If oAssembly.Name.Contains("Sash") Or oAssembly.Name.Contains("Panel") = True Then
            strEDI_ProductSequence = CSSharedFunctions.CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)
        Else
            strEDI_ProductSequence = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)
        End If

        'Special scenarios
        If CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(oWindow) = True Then
            ' A standalone component-parts aluminum extrusion replaces either code, which later
            ' also yields "Deliver To: Component Parts" when the color is not Mill.
            strEDI_ProductSequence = "Component Parts"
        End If

        'VistaLuxe/Bradedor VistaLuxe products need to go to the VistaLuxe production line
        Dim strProductionLine As String = CStr(LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", New Object() {oWindow, "Unit"}))

        Dim strFinishType As String = GetInstructionValues(oPart.Instructions("Finish Type"))
        Dim strColor As String = GetInstructionValues(oPart.Instructions("Color"))
        Dim strEDI_Product As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim strProfile As String = ""
        If oPart.Instructions("Profile") IsNot Nothing = True Then
            strProfile = oPart.Instructions("Profile").Value
        End If
        'EDI Part Description
        Dim strEDI_PartDescription As String = GetInstructionValues(oExtrusionTemplateInstructions("Profile Description"))
        ' When the template gives no profile description, the part's own description is used
        ' instead.
        If strEDI_PartDescription = "" Then
            strEDI_PartDescription = oPart.Description
        End If
        AddNewPartInstruction(oPart, "EDI Part Description", strEDI_PartDescription)

        Dim strColorDescription As String
        Dim strCutColor As String = ""
        ' A custom exterior color wins over the supplier code, and a supplier code of "Custom"
        ' leaves the cut color empty.
        If oPart.Instructions("Custom Exterior Color") IsNot Nothing = True Then
            strCutColor &= oPart.Instructions("Custom Exterior Color").Value
        ElseIf oPart.Instructions("Supplier Color Code") IsNot Nothing = True Then
            If oPart.Instructions("Supplier Color Code").Value <> "Custom" Then
                strCutColor &= oPart.Instructions("Supplier Color Code").Value
            End If
        End If

        'length
        Dim intShouldCalculateLengthForRouter As Integer
        ' The flag stays 0 unless the template marks the part cut to length; the Or on the next
        ' line turns any true condition into a nonzero test.
        If oExtrusionTemplateInstructions("Cut To Length") IsNot Nothing = True Then
            If oExtrusionTemplateInstructions("Cut To Length").Value = "True" Then
                intShouldCalculateLengthForRouter = 1
            End If
        End If
        ' Cut-to-length parts and the bend-before-paint and cut-before-paint part IDs report the
        ' rounded cut length, and nothing is written if that instruction is absent.
        If intShouldCalculateLengthForRouter Or oPart.ID = "AluminumExtrusionBendBeforePaint" Or oPart.ID = "AluminumExtrusionCutBeforePaint" Then
            If oPart.Instructions("Cut Length (Rounded)") IsNot Nothing = True Then
                AddNewPartInstruction(oPart, "EDI Length", oPart.Instructions("Cut Length (Rounded)").Value)
            End If
        Else
            ' BHG and BHGTE profiles always get an EDI length of 0, and other profiles fall back
            ' to Part Length when it exists.
            If oPart.Instructions("Part Length") IsNot Nothing = True And strProfile <> "BHG" And strProfile <> "BHGTE" Then
                'other reasons use part length
                AddNewPartInstruction(oPart, "EDI Length", oPart.Instructions("Part Length").Value)
            ElseIf strProfile = "BHG" Or strProfile = "BHGTE" Then
                AddNewPartInstruction(oPart, "EDI Length", 0)
            End If
        End If

        'order numbers
        'bottom rail linked part?
        Dim strEDI_MillPartNumber As String
        Dim boolIsCustomPartNumber As Boolean
        ' The BUAPP profile skips all part-number instructions, as does a template without a
        ' non-empty Part Number.
        If strProfile <> "BUAPP" Then
            If Not oExtrusionTemplateInstructions("Part Number") Is Nothing Then
                If oExtrusionTemplateInstructions("Part Number").Value.Length > 0 Then
                    Dim strBomMillPartNumber As String = ""
                    strEDI_MillPartNumber = oExtrusionTemplateInstructions("Part Number").Value
                    ' A Linked Part on the part replaces the template part number.
                    Dim strOrderExtrusion_Linked_Part As String = GetInstructionValues(oPart.Instructions("Linked Part"))
                    If strOrderExtrusion_Linked_Part <> "" Then
                        strEDI_MillPartNumber = strOrderExtrusion_Linked_Part
                    End If
                    ' The BOM number is captured here, before the purchasing-group rule, so it
                    ' keeps the real number while the EDI number may become "*" plus the profile,
                    ' e.g. profile ABC in "Panels" gives "*ABC".
                    strBomMillPartNumber = strEDI_MillPartNumber

                    'Legacy PartNumbers
                    Dim strEDI_LegacyPartNumber As String
                    Dim strOrderExtrusion_PurchasingGroup As String = GetInstructionValues(oPart.Instructions("Purchasing Group"))
                    If strOrderExtrusion_PurchasingGroup = "Bend Before Paint" Or strOrderExtrusion_PurchasingGroup = "Heat Before Paint" Or strOrderExtrusion_PurchasingGroup = "Panels" Or strOrderExtrusion_PurchasingGroup = "Retractable Screens" = True Then
                        strEDI_MillPartNumber = ("*" & strProfile)
                    End If

                    AddNewPartInstruction(oPart, "BOM_Mill Part Number", strBomMillPartNumber)
                    AddNewPartInstruction(oPart, "EDI Mill Part Number", strEDI_MillPartNumber)

                    ' A part ID of exactly seven characters counts as custom and keeps the ID as
                    ' its legacy number, unless the description names a Tri Euro Hinge.
                    boolIsCustomPartNumber = oPart.ID.Length = 7
                    If oPart.Description.Contains("Tri Euro Hinge") Then
                        boolIsCustomPartNumber = False
                    End If
                    strEDI_LegacyPartNumber = oPart.ID
                    If boolIsCustomPartNumber = False Then
                        ' Non-custom parts build the legacy number from the EDI mill number plus a
                        ' finish letter: C for custom-colored 70% Fluoropolymer, K for other 70%
                        ' Fluoropolymer, P for Powder Coat, and none otherwise; e.g. "*ABC" with
                        ' Powder Coat gives "*ABCP".
                        strEDI_LegacyPartNumber = strEDI_MillPartNumber
                        If GetInstructionValues(oPart.Instructions("Color")).Contains("Custom") And strFinishType = "70% Fluoropolymer" = True Then
                            strEDI_LegacyPartNumber &= "C"
                        Else
                            If strFinishType = "70% Fluoropolymer" = True Then
                                strEDI_LegacyPartNumber &= "K"
                            ElseIf strFinishType = "Powder Coat" = True Then
                                strEDI_LegacyPartNumber &= "P"
                            End If
                        End If
                    End If
                    AddNewPartInstruction(oPart, "EDI Legacy Part Number", strEDI_LegacyPartNumber)
                End If
            End If
        End If

        ' When both numbers exist and the color is exactly "Mill", the legacy number is reset to
        ' the mill number, dropping any finish letter.
        If oPart.Instructions("EDI Legacy Part Number") IsNot Nothing = True And oPart.Instructions("EDI Mill Part Number") IsNot Nothing = True Then
            If GetInstructionValues(oPart.Instructions("Color")) = "Mill" Then
                oPart.Instructions("EDI Legacy Part Number").Value = oPart.Instructions("EDI Mill Part Number").Value
            End If
        End If

        ' All of the color and profile instructions are added unconditionally, even when their
        ' values are empty.
        AddNewPartInstruction(oPart, "EDI Color", strCutColor)
        'reason extrusion color code is used: Linetec color code and Crystal Color code
        AddNewPartInstruction(oPart, "EDI Color - Crystal", GetInstructionValues(oPart.Instructions("Crystal Color Code")))
        AddNewPartInstruction(oPart, "EDI Color - CrystalMosinee", GetInstructionValues(oPart.Instructions("CrystalMosinee Color Code")))
        AddNewPartInstruction(oPart, "EDI Profile", strProfile)
        AddNewPartInstruction(oPart, "EDI Color - Linetec", GetInstructionValues(oPart.Instructions("Linetec Color Code")))
        'Add color/finish for new extrusions
        strColorDescription = strColor
        ' Only anodized finishes prefix the finish type to the color, e.g. color X becomes
        ' "Anodized X".
        If strFinishType = "Anodized" Then
            strColorDescription = strFinishType & " " & strColor
        End If
        AddNewPartInstruction(oPart, "EDI Color Description", strColorDescription)

        'angles
        If oExtrusionTemplateInstructions("Cut To Length") IsNot Nothing = True Then
            If oExtrusionTemplateInstructions("Cut To Length").Value = "True" Then
                ' A nonzero bevel on a 90 degree cut is reported as the angle; otherwise the raw
                ' Cut Angle value is copied if present.
                If GetInstructionValues_Numeric(oPart.Instructions("Bevel 1")) <> 0 And GetInstructionValues_Numeric(oPart.Instructions("Cut Angle 1")) = "90" Then

                    AddNewPartInstruction(oPart, "EDI Angle 1", CStr(GetInstructionValues_Numeric(oPart.Instructions("Bevel 1"))))
                Else
                    If oPart.Instructions("Cut Angle 1") IsNot Nothing = True Then
                        AddNewPartInstruction(oPart, "EDI Angle 1", oPart.Instructions("Cut Angle 1").Value)
                    End If
                End If

                If GetInstructionValues_Numeric(oPart.Instructions("Bevel 2")) <> 0 And GetInstructionValues_Numeric(oPart.Instructions("Cut Angle 2")) = "90" Then
                    AddNewPartInstruction(oPart, "EDI Angle 2", CStr(GetInstructionValues_Numeric(oPart.Instructions("Bevel 2"))))
                Else
                    If oPart.Instructions("Cut Angle 2") IsNot Nothing = True Then
                        AddNewPartInstruction(oPart, "EDI Angle 2", oPart.Instructions("Cut Angle 2").Value)
                    End If
                End If
            Else
                ' Parts that are not cut to length are reported as square on both ends.
                AddNewPartInstruction(oPart, "EDI Angle 1", "90")
                AddNewPartInstruction(oPart, "EDI Angle 2", "90")
            End If

            ' Runs after the EDI angles are set and before the " Degrees" suffix is stripped, so
            ' anything it writes there is also cleaned below.
            ChangeCutAngleInstructionsForExtrusionParts(oWindow, oAssembly, oPart)

            'remove 'Degrees' from cut angles for EDI 309 ASN RSS file
            If oPart.Instructions("EDI Angle 1") IsNot Nothing = True Then
                ' A value of "45 Degrees" becomes "45".
                If oPart.Instructions("EDI Angle 1").Value.EndsWith(" Degrees") Then
                    oPart.Instructions("EDI Angle 1").Value = oPart.Instructions("EDI Angle 1").Value.Replace(" Degrees", "")
                End If
            End If
            If oPart.Instructions("EDI Angle 2") IsNot Nothing = True Then
                If oPart.Instructions("EDI Angle 2").Value.EndsWith(" Degrees") Then
                    oPart.Instructions("EDI Angle 2").Value = oPart.Instructions("EDI Angle 2").Value.Replace(" Degrees", "")
                End If
            End If
        Else
            ' Without a Cut To Length template instruction, only BHG and BHGTE profiles get
            ' angles, both 90.
            If strProfile = "BHG" Or strProfile = "BHGTE" = True Then
                AddNewPartInstruction(oPart, "EDI Angle 1", "90")
                AddNewPartInstruction(oPart, "EDI Angle 2", "90")
            End If
        End If

        'hinges
        Dim strEDI_HingeType As String
        Dim strEDI_HingeSetUp As String
        Dim strEDI_LockStrike As String

        ' The hinge, hinge setup and lock/strike instructions are always written as "n/a".
        strEDI_HingeType = "n/a"
        AddNewPartInstruction(oPart, "EDI Hinge Type", strEDI_HingeType)
        strEDI_HingeSetUp = "n/a"
        AddNewPartInstruction(oPart, "EDI Hinge Setup", strEDI_HingeSetUp)
        strEDI_LockStrike = "n/a"
        AddNewPartInstruction(oPart, "EDI Lock/Strike", strEDI_LockStrike)

        'Destination
        Dim strEDI_Destination As String = "Building O"
        Dim strDestination As String = GetInstructionValues(oPart.Instructions("Destination"))
        Dim strProfileSupplier As String
        ' Defaults to "Building O" unless the part carries its own Destination.
        If strDestination <> "" Then
            strEDI_Destination = strDestination
        End If
        ' For Painted-Crystal parts, a Milenix/Rite Screen supplier sends the part to "Rite
        ' Screen".
        If oPart.ID = "Painted-Crystal" Then
            If oPart.Instructions("Profile Supplier") IsNot Nothing = True Then
                strProfileSupplier = oPart.Instructions("Profile Supplier").Value
                ' Milenix/Gordon keeps whatever destination was chosen above.
                If strProfileSupplier = "Milenix/Gordon" = True Then
                    strEDI_Destination = strEDI_Destination
                ElseIf strProfileSupplier = "Milenix/Rite Screen" = True Then
                    strEDI_Destination = "Rite Screen"
                End If
            End If
        End If

        'VistaLuxe? VistaLuxe products without a destination will all be at East
        '   VistaLuxe exts are run separately at E5 South to keep all cut tags to one length.
        '   They pull them from the shelf and do not assign a window #
        If strDestination = "" And oWindow.SeriesName = "VistaLuxe Collection" = True _
                And CSSharedFunctions.CC_IsComplementaryProducts(oWindow) = False Then
            ' This tests the raw Destination instruction, so it also overrides the Rite Screen
            ' choice above for non-complementary VistaLuxe parts with no Destination.
            strEDI_Destination = "East"
        End If

        AddNewPartInstruction(oPart, "EDI Destination", strEDI_Destination)
        AddNewPartInstruction(oPart, "EDI Product", strEDI_Product)

        AddNewPartInstruction(oPart, "EDI Product Sequence", strEDI_ProductSequence)
        'EDI - Deliver To
        Dim strEDI_DeliverTo As String = ""
        ' Mill-colored parts always get an empty Deliver To. Non-complementary VistaLuxe windows
        ' that are not PDL kits and not on the two named lines go to VistaLuxe, PDL kits go to
        ' Bradedor PDL, and everything else names its product sequence.
        If oWindow.SeriesName = "VistaLuxe Collection" = True _
            And CSSharedFunctions.CC_IsComplementaryProducts(oWindow) = False _
            And CSSharedFunctions.CC_IsComponentPartsPDLKit(oWindow) = False _
            And strColor <> "Mill" _
            And strProductionLine <> "VistaLuxe Window Assembly" _
            And strProductionLine <> "Bradedor VistaLuxe Oversized" Then
            strEDI_DeliverTo = "Deliver To: VistaLuxe"
        ElseIf CSSharedFunctions.CC_IsComponentPartsPDLKit(oWindow) And strColor <> "Mill" Then
            strEDI_DeliverTo = "Deliver To: Bradedor PDL"
        ElseIf strColor <> "Mill" Then
            strEDI_DeliverTo = "Deliver To: " & strEDI_ProductSequence
        End If
        AddNewPartInstruction(oPart, "EDI Deliver To", strEDI_DeliverTo)

        'RH221-223 and other w/a-hinge doorwall. 3pt strike side jamb moves in 0.5606", punch plate required for large openings
        If strProfile = "BU701" Then
            ' Only BU701 parts whose hardware contains "Multi-Point" get a sill type and a strike
            ' punch location.
            If GetInstructionValues(oPart.Instructions("Hardware")).Contains("Multi-Point") = True Then
                'dermination of ONLY SWEEP or RECESSED SWEEP required due to higher threshold on side jambs with Recessed Sill
                Dim strEDI_SillType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
                ' Both recessed sill answers are sent as "Recessed", but the punch calculation
                ' below still switches on the untranslated answer.
                Dim strEDI_SillTypeTranslated As String = strEDI_SillType
                If strEDI_SillTypeTranslated = "Recessed Weep Sill" Or strEDI_SillTypeTranslated = "Recessed Non-Weep Sill" Then
                    strEDI_SillTypeTranslated = "Recessed"
                End If
                AddNewPartInstruction(oPart, "EDI Sill Type", strEDI_SillTypeTranslated)

                'this punch location is for the strike side jamb ONLY
                Dim dblPunchDimension As Single = 0
                ' Only a first sub unit whose name contains "Slab" gets a punch location and a
                ' PurchaseDescription change.
                If oWindow.SubUnits(0) IsNot Nothing = True Then
                    If oWindow.SubUnits(0).SubUnitName.Contains("Slab") = True Then
                        '64-3/4 + deficit-if Weep Sill
                        'center the lock bar to the lock
                        Dim dblThreshold As Single = oWindow.SubUnits(0).Height
                        ' Short slabs take half their height minus an offset, so a height of 65
                        ' gives 31.9375 with a weep sill and 31.729 with a recessed sill. Taller
                        ' slabs use one fixed value per height band.
                        If dblThreshold < 71.0625F Then
                            'standard 5" tall threshold (assuming Pathfinder)
                            Select Case strEDI_SillType
                                Case "Weep Sill"
                                    'weep sill dimension base:64.1875
                                    'new base:32.469
                                    dblPunchDimension = (oWindow.SubUnits(0).Height / 2) - (9 / 16)
                                Case "Recessed Weep Sill", "Recessed Non-Weep Sill"
                                    'rec. weep sill dimension base: 64.5
                                    'new base: 32.729
                                    dblPunchDimension = (oWindow.SubUnits(0).Height / 2) - 0.771
                            End Select
                        ElseIf dblThreshold <= 78.15625F Then
                            'DS64-80
                            dblPunchDimension = 23.662
                        ElseIf dblThreshold <= 87.666F Then
                            'DS80-89
                            dblPunchDimension = 31.594
                        ElseIf dblThreshold <= 104.529F Then
                            'DS96-107
                            dblPunchDimension = 41.391
                        Else
                            'DS108
                            dblPunchDimension = 57.131
                        End If
                        ' The punch value is a Single, so it carries single-precision rounding.
                        AddNewPartInstruction(oPart, "EDI 3pt Strike Plate Punch Location", dblPunchDimension)

                        If oPart.Instructions("PurchaseDescription") IsNot Nothing = True Then
                            ' Left and right side extrusions are relabelled as 3pt lock side
                            ' extrusions only when the description and the purchase text agree on
                            ' the side.
                            If oPart.Description.Contains("Left") And oPart.Instructions("PurchaseDescription").Value.Contains("Left Side Extrusion") Then
                                oPart.Instructions("PurchaseDescription").Value = oPart.Instructions("PurchaseDescription").Value.Replace("Left Side Extrusion", "Left 3pt Lock Side Extrusion")
                            ElseIf oPart.Description.Contains("Right") And oPart.Instructions("PurchaseDescription").Value.Contains("Right Side Extrusion") Then
                                oPart.Instructions("PurchaseDescription").Value = oPart.Instructions("PurchaseDescription").Value.Replace("Right Side Extrusion", "Right 3pt Lock Side Extrusion")
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub
#End Region
#End Region

End Class
