Imports TormeVex

Partial Public Class BillOfMaterials
    Inherits PKLibrary.GeneratedScript_BillOfMaterials

#Region "AddEDIInstructions"

#Region "EDI Instruction Methods for Linetec CO"
    ''' <summary>
    ''' Sets the Linetec EDI instructions on one extrusion part: description, length, part numbers,
    ''' colour codes, cut angles, destination, deliver-to, and the BU701 multi-point sill and strike
    ''' data. Existing instructions are read before the new EDI ones are added.
    ''' </summary>
    Private Sub AddEDIInstructions_LinetecPO(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart, ByVal oExtrusionTemplateInstructions As MultilevelBomInstructionList)
        Dim p As Object()

        Dim RawMaterialColorCode As String = ""
        Dim PartColor As String
        Dim PartDescription As String
        Dim ProductionLineUnits As String
        Dim ColorDescription As String
        Dim MillOrderFinishType As String
        Dim ProductSequenceCode As String = ""

        ProductSequenceCode = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

        ' Sash and panel assemblies take the sash sequence code in place of the frame one. The
        ' match is case-sensitive.
        If oAssembly.Name.Contains("Sash") Or oAssembly.Name.Contains("Panel") Then
            ProductSequenceCode = CSSharedFunctions.CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)
        End If

        MillOrderFinishType = GetInstructionValues(oPart.Instructions.Item("Finish Type"))
        PartColor = GetInstructionValues(oPart.Instructions.Item("Color"))

        Dim ProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)

        Dim PartProfile As String = ""
        If oPart.Instructions.Item("Profile") IsNot Nothing Then
            PartProfile = oPart.Instructions.Item("Profile").Value
        End If

        'Get the extrusion description from excel instead of from material table because of BU part numbers being used for a common interior/exterior description. 
        PartDescription = GetInstructionValues(oExtrusionTemplateInstructions.Item("Profile Description")) 'Use this column when using the EDI Template sheet.
        ' An empty template description falls back to the part's own description, so EDI Part
        ' Description is only blank if both are.
        If PartDescription = "" Then PartDescription = oPart.Description
        AddNewPartInstruction(oPart, "EDI Part Description", PartDescription)


        p = New Object(1) {}
        p(0) = oWindow
        p(1) = "Unit"

        ProductionLineUnits = LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", p)

        'Now, change out the instructions
        RawMaterialColorCode = ""

        ' Custom Exterior Color wins outright, even over a Linetec code. A Linetec instruction
        ' reading "Custom" gives an empty code and does not fall through to the supplier code.
        If oPart.Instructions.Item("Custom Exterior Color") IsNot Nothing Then
            RawMaterialColorCode &= oPart.Instructions.Item("Custom Exterior Color").Value
        ElseIf oPart.Instructions.Item("Linetec Color Code") IsNot Nothing Then
            If oPart.Instructions.Item("Linetec Color Code").Value <> "Custom" Then
                RawMaterialColorCode &= oPart.Instructions.Item("Linetec Color Code").Value
            End If
        ElseIf oPart.Instructions.Item("Supplier Color Code") IsNot Nothing Then
            If oPart.Instructions.Item("Supplier Color Code").Value <> "Custom" Then
                RawMaterialColorCode &= oPart.Instructions.Item("Supplier Color Code").Value
            End If
        End If

        ' The flags are combined with a bitwise Or on 0/1 values, and any nonzero result counts as
        ' True. Template cut-to-length and the two before-paint part IDs send the rounded cut
        ' length. Everything else sends the stock part length. If the chosen source instruction is
        ' absent, no EDI Length is added at all.
        If CInt(IIf(oExtrusionTemplateInstructions.Item("Cut To Length") IsNot Nothing AndAlso oExtrusionTemplateInstructions.Item("Cut To Length").Value = "True", 1, 0)) _
                Or IIf(oPart.ID = "AluminumExtrusionBendBeforePaint", 1, 0) _
                Or IIf(oPart.ID = "AluminumExtrusionCutBeforePaint", 1, 0) Then
            If oPart.Instructions.Item("Cut Length (Rounded)") IsNot Nothing Then AddNewPartInstruction(oPart, "EDI Length", oPart.Instructions.Item("Cut Length (Rounded)").Value)
        Else
            If oPart.Instructions.Item("Part Length") IsNot Nothing Then AddNewPartInstruction(oPart, "EDI Length", oPart.Instructions.Item("Part Length").Value)
        End If

        Dim PartNumber As String
        Dim TempPartNumber As String
        Dim LinkedPart As String
        ' BUAPP parts get neither a mill nor a legacy part number from this routine.
        If PartProfile <> "BUAPP" Then 'Due to an issue defined in the then current extrusion BOM template sheet, this would place a code in the first instruction for extrusions instruction "EDI Legacy Part Number".
            If CStr(CheckForNothing(oExtrusionTemplateInstructions.Item("Part Number"))) <> "" Then
                TempPartNumber = oExtrusionTemplateInstructions.Item("Part Number").Value

                LinkedPart = GetInstructionValues(oPart.Instructions.Item("Linked Part"))
                If LinkedPart <> "" Then TempPartNumber = LinkedPart 'This was added to account for the linked parts. This instruction doesn't always account for 2 different color part numbers. Though it needed to for purposes of powder coat profiles.

                AddNewPartInstruction(oPart, "EDI Mill Part Number", TempPartNumber)

                PartNumber = TempPartNumber
                ' Suffix by finish: A100 becomes A100C for a custom colour with 70% Fluoropolymer,
                ' A100K for other fluoropolymer, and A100P for powder coat. Other finishes keep
                ' the plain number.
                If GetInstructionValues(oPart.Instructions.Item("Color")).Contains("Custom") And MillOrderFinishType = "70% Fluoropolymer" Then
                    PartNumber &= "C"
                ElseIf MillOrderFinishType = "70% Fluoropolymer" Then
                    PartNumber &= "K"
                ElseIf MillOrderFinishType = "Powder Coat" Then
                    PartNumber &= "P"
                End If
                AddNewPartInstruction(oPart, "EDI Legacy Part Number", PartNumber)
            End If
        End If

        ' Mill-coloured parts are ordered unfinished, so the legacy number is replaced by the mill
        ' number without a finish suffix. This also applies to a legacy number that was already on
        ' the part.
        If Not oPart.Instructions.Item("EDI Legacy Part Number") Is Nothing And Not oPart.Instructions.Item("EDI Mill Part Number") Is Nothing Then
            If GetInstructionValues(oPart.Instructions.Item("Color")) = "Mill" Then
                oPart.Instructions.Item("EDI Legacy Part Number").Value = oPart.Instructions.Item("EDI Mill Part Number").Value
            End If
        End If

        AddNewPartInstruction(oPart, "EDI Color - Linetec", RawMaterialColorCode)
        AddNewPartInstruction(oPart, "EDI Profile", PartProfile)
        AddNewPartInstruction(oPart, "EDI Color", GetInstructionValues(oPart.Instructions.Item("Crystal Color Code")))

        ColorDescription = PartColor
        ' Only anodized finishes carry the finish in the colour text. For example, Anodized with
        ' Clear gives "Anodized Clear".
        If MillOrderFinishType = "Anodized" Then
            ColorDescription = MillOrderFinishType & " " & PartColor
        End If
        AddNewPartInstruction(oPart, "EDI Color Description", ColorDescription)


        'Find and advance the cut length instruction. If it is blank, its because we are cutting extrusions down for precut parts, so leave it blank.

        If CStr(CheckForNothing(oExtrusionTemplateInstructions.Item("Cut To Length"))) <> "" Then
            If oExtrusionTemplateInstructions.Item("Cut To Length").Value = "True" Then 'This means it is supposed to be cut to length

                ' A non-zero bevel replaces a square cut, so Bevel 1 = 3 with Cut Angle 1 = 90
                ' sends 3. Any other cut angle is sent as written, and the bevel is ignored.
                If GetInstructionValues_Numeric(oPart.Instructions.Item("Bevel 1")) <> 0 And GetInstructionValues_Numeric(oPart.Instructions.Item("Cut Angle 1")) = "90" Then
                    AddNewPartInstruction(oPart, "EDI Angle 1", GetInstructionValues_Numeric(oPart.Instructions.Item("Bevel 1")))
                ElseIf oPart.Instructions.Item("Cut Angle 1") IsNot Nothing Then
                    AddNewPartInstruction(oPart, "EDI Angle 1", oPart.Instructions.Item("Cut Angle 1").Value)
                End If

                If GetInstructionValues_Numeric(oPart.Instructions.Item("Bevel 2")) <> 0 And GetInstructionValues_Numeric(oPart.Instructions.Item("Cut Angle 2")) = "90" Then
                    AddNewPartInstruction(oPart, "EDI Angle 2", GetInstructionValues_Numeric(oPart.Instructions.Item("Bevel 2")))
                ElseIf oPart.Instructions.Item("Cut Angle 2") IsNot Nothing Then
                    AddNewPartInstruction(oPart, "EDI Angle 2", oPart.Instructions.Item("Cut Angle 2").Value)
                End If

            Else
                'There was a change needed in this else statement becuase BU part numbers were having bevel angles accidentally passed into generic extrusions.
                AddNewPartInstruction(oPart, "EDI Angle 1", "90")
                AddNewPartInstruction(oPart, "EDI Angle 2", "90")
            End If

            'Change out some of the cut angles so they match up correctly.
            ChangeCutAngleInstructionsForExtrusionParts(oWindow, oAssembly, oPart)

            'Remove a word due to EDI Restrictions.
            If Not oPart.Instructions.Item("EDI Angle 1") Is Nothing Then
                ' The purchase description appends " Degrees" after each angle, so a value left
                ' with its own suffix would read "45 Degrees Degrees". Replace removes every
                ' occurrence, not only the trailing one.
                If oPart.Instructions.Item("EDI Angle 1").Value.EndsWith(" Degrees") Then
                    oPart.Instructions.Item("EDI Angle 1").Value = oPart.Instructions.Item("EDI Angle 1").Value.Replace(" Degrees", "")
                End If
            End If
            If Not oPart.Instructions.Item("EDI Angle 2") Is Nothing Then
                If oPart.Instructions.Item("EDI Angle 2").Value.EndsWith(" Degrees") Then
                    oPart.Instructions.Item("EDI Angle 2").Value = oPart.Instructions.Item("EDI Angle 2").Value.Replace(" Degrees", "")
                End If
            End If
        End If

        Dim HingeType As String
        Dim HingeSetup As String
        Dim LockStrike As String

        ' Hinge and lock fields are always sent as n/a for extrusions.
        HingeType = "n/a"
        AddNewPartInstruction(oPart, "EDI Hinge Type", HingeType)

        HingeSetup = "n/a"
        AddNewPartInstruction(oPart, "EDI Hinge Setup", HingeSetup)

        LockStrike = "n/a"
        AddNewPartInstruction(oPart, "EDI Lock/Strike", LockStrike)


        'Below is only a temporary over-ride to hold the destination.
        Dim Destination As String = "Building O"
        ' A part-level Destination overrides the default. The Rite Screen and VistaLuxe checks
        ' below run later and can still replace it.
        Dim TempDestination As String = GetInstructionValues(oPart.Instructions.Item("Destination"))
        'I have added instructions to the library part data menu that will hold the defauts for interior and exterior products
        If TempDestination <> "" Then Destination = TempDestination
        Dim CloseCircuit As String
        Dim Sillinstruction As String

        'This if statement is a special condition check for rite screens down the road.
        If oPart.ID = "Painted-Crystal" Then
            If oPart.Instructions.Item("Profile Supplier") IsNot Nothing Then
                Select Case oPart.Instructions.Item("Profile Supplier").Value
                    Case "Milenix/Gordon" : Destination = Destination
                    Case "Milenix/Rite Screen" : Destination = "Rite Screen"
                End Select
            End If
        End If
        'Begin VistaLuxe Check
        If TempDestination = "" And oWindow.SeriesName = "VistaLuxe Collection" And Not CSSharedFunctions.CC_IsComplementaryProducts(oWindow) And Not ProductionLineUnits = "VistaLuxe Window Assembly" And Not ProductionLineUnits = "Bradedor VistaLuxe Oversized" Then
            Destination = "East"
        End If
        'End VistaLuxe Check

        AddNewPartInstruction(oPart, "EDI Destination", Destination)
        AddNewPartInstruction(oPart, "EDI Product", ProductName)
        AddNewPartInstruction(oPart, "EDI Product Sequence", ProductSequenceCode)
        CloseCircuit = ""
        ' Mill parts always get an empty Deliver To. Otherwise the first match wins: VistaLuxe
        ' outside its own assembly lines, then PDL kits, then the product sequence code.
        If oWindow.SeriesName = "VistaLuxe Collection" And Not CSSharedFunctions.CC_IsComplementaryProducts(oWindow) And Not CSSharedFunctions.CC_IsComponentPartsPDLKit(oWindow) And PartColor <> "Mill" And Not ProductionLineUnits = "VistaLuxe Window Assembly" And Not ProductionLineUnits = "Bradedor VistaLuxe Oversized" Then
            CloseCircuit = "Deliver To: VistaLuxe"
        ElseIf CSSharedFunctions.CC_IsComponentPartsPDLKit(oWindow) And PartColor <> "Mill" Then
            CloseCircuit = "Deliver To: Bradedor PDL" 'Created new close circuit so it will deliver to PDL for shipping PDL parts.
        ElseIf PartColor <> "Mill" Then
            CloseCircuit = "Deliver To: " & ProductSequenceCode
        End If
        AddNewPartInstruction(oPart, "EDI Deliver To", CloseCircuit)


        If PartProfile = "BU701" Then
            If GetInstructionValues(oPart.Instructions.Item("Hardware")).Contains("Multi-Point") Then
                Sillinstruction = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")

                ' The collapsed "Recessed" value only feeds the EDI field. The punch calculation
                ' below still needs the original sill answer to tell the recessed variants apart.
                Dim SillType As String = Sillinstruction
                Select Case SillType
                    Case "Recessed Weep Sill", "Recessed Non-Weep Sill"
                        SillType = "Recessed"
                End Select

                AddNewPartInstruction(oPart, "EDI Sill Type", SillType)

                Dim Strike3PTPUnchLoc As Single = 0
                If oWindow.SubUnits(0) IsNot Nothing Then 'We have to verify something exists here. If it doesn't control would pass out and bombup PK.
                    ' The punch location and the 3pt wording are only applied when the first sub
                    ' unit is a slab.
                    If oWindow.SubUnits(0).SubUnitName.Contains("Slab") Then
                        Select Case oWindow.SubUnits(0).Height
                            ' Short slabs are measured from mid-height. For example, height 70
                            ' with Weep Sill gives 35 - 0.5625 = 34.4375, and with a recessed sill
                            ' gives 35 - 0.771 = 34.229. Any other sill answer leaves 0. Taller
                            ' slabs use the fixed location for their height band.
                            Case Is < 71.0625

                                Select Case Sillinstruction
                                    Case "Weep Sill"
                                        Strike3PTPUnchLoc = CSng(((oWindow.SubUnits(0).Height / 2) - 0.5625))
                                    Case "Recessed Weep Sill", "Recessed Non-Weep Sill"
                                        Strike3PTPUnchLoc = CSng(((oWindow.SubUnits(0).Height / 2) - 0.771))
                                End Select
                            Case Is <= 78.15625
                                Strike3PTPUnchLoc = 23.662
                            Case Is <= 87.666
                                Strike3PTPUnchLoc = 31.594
                            Case Is <= 104.529
                                Strike3PTPUnchLoc = 41.391
                            Case Else
                                Strike3PTPUnchLoc = 57.131
                        End Select

                        AddNewPartInstruction(oPart, "EDI 3pt Strike Plate Punch Location", Strike3PTPUnchLoc)

                        'Change purchase descriptions
                        If oPart.Instructions.Item("PurchaseDescription") IsNot Nothing Then
                            ' This only renames a description that already exists on the part.
                            ' When the description is built later, the same rename happens there,
                            ' keyed on the punch location instruction.
                            If oPart.Description.Contains("Left") And oPart.Instructions.Item("PurchaseDescription").Value.Contains("Left Side Extrusion") Then
                                oPart.Instructions.Item("PurchaseDescription").Value = oPart.Instructions.Item("PurchaseDescription").Value.Replace("Left Side Extrusion", "Left 3pt Lock Side Extrusion")
                            ElseIf oPart.Description.Contains("Right") And oPart.Instructions.Item("PurchaseDescription").Value.Contains("Right Side Extrusion") Then
                                oPart.Instructions.Item("PurchaseDescription").Value = oPart.Instructions.Item("PurchaseDescription").Value.Replace("Right Side Extrusion", "Right 3pt Lock Side Extrusion")
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Exchanges EDI Angle 1 and 2 for oriented parts so the cut ends match the vendor's cutting
    ''' side. Nothing happens unless both angles exist.
    ''' </summary>
    Private Sub ChangeCutAngleInstructionsForExtrusionParts(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)
        'This sub will have to determine the product orientation and based on the orientation the part is in will cause the instructions to not match up correctly when cutting parts to length.
        Dim sngAngle1 As String
        Dim sngAngle2 As String

        If oPart.Instructions.Item("EDI Angle 1") IsNot Nothing And oPart.Instructions.Item("EDI Angle 2") IsNot Nothing Then

            'Need to get information to switch pieces
            sngAngle1 = oPart.Instructions.Item("EDI Angle 1").Value
            sngAngle2 = oPart.Instructions.Item("EDI Angle 2").Value

            oPart.Instructions.Item("EDI Angle 1").Value = sngAngle1
            oPart.Instructions.Item("EDI Angle 2").Value = sngAngle2

            'If the part is Left or right for most profiles, the original pk linked template is set up for this orientation, and works because the PK cuts off of the Right For Verticals and left for Horizonals.
            'but on some profiles where the part orientation could not be determined for some reason,  we will get a proper "left" or "right" instead of "Not Right (Default Value)" or "Not Left(Default Value)"
            Dim PartOrientation As String = GetInstructionValues(oPart.Instructions.Item("Part Orientation"))

            ' Both branches do the same swap. Any orientation text containing "Left" or "Right",
            ' including the default values, exchanges the angles when they differ. Equal angles,
            ' or an orientation naming neither side, leave them as read.
            If PartOrientation.Contains("Left") And sngAngle1 <> sngAngle2 Then
                'Angle one change made by default from original template. Make the adjustment here to AngleOne Needs to change to Angle 2
                oPart.Instructions.Item("EDI Angle 1").Value = sngAngle2
                oPart.Instructions.Item("EDI Angle 2").Value = sngAngle1
            ElseIf PartOrientation.Contains("Right") And sngAngle1 <> sngAngle2 Then
                ' Angle 2 change made by default from original template. Make the adjustment here to AngleTwo Needs to change to Angle 1
                oPart.Instructions.Item("EDI Angle 1").Value = sngAngle2
                oPart.Instructions.Item("EDI Angle 2").Value = sngAngle1
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds the vendor PurchaseDescription as comma-separated fields in a fixed order: profile,
    ''' colour, codes, finish, orientation, length, angles, mill part and quote. Exactly one
    ''' PurchaseDescription instruction is added per call.
    ''' </summary>
    Private Sub ExtrusionPart_PurchaseDescription_InstructionForVendorPO(ByVal oWindow As AWindow, _
                   ByVal oAssembly As TormeVex.MultilevelBom, ByVal oPart As TormeVex.MultilevelBomPart)
        Dim bAddedSpecificInstruction As Boolean = False
        Dim oPurchaseDescriptionInstruction As New MultilevelBomInstruction("PurchaseDescription", "")
        Dim bIsCutToLength As Boolean = GetInstructionValues(oPart.Instructions.Item("Cut To Length")) = "True"
        Dim sPartColor As String = GetInstructionValues(oPart.Instructions.Item("Color"))
        Dim bIsMultislide As Boolean = CSSharedFunctions.CC_IsMultiSlide(oWindow)
        If Not oPart.Instructions.Item("Profile") Is Nothing Then 'Ensure the template was defined with a "profile" instruction. 
            If oPart.Instructions.Item("Profile").Value <> "BUAPP" Then '"Special Condition"
                'Start with generic description instructions.
                oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & oPart.Instructions.Item("Profile").Value & ", "
                If Not oPart.Instructions.Item("Color") Is Nothing Then
                    'Adjust starting description instructions
                    Dim ExtrusionColor As String = oPart.Instructions.Item("Color").Value
                    'If this instruction has a value, add it to the extrusion color description.
                    If Not oPart.Instructions.Item("Custom Exterior Color") Is Nothing Then
                        'If this is a "CUSTOM" label, don't add a hyphen to the label
                        'If this is not custom, it will also indicate that the value currently in ustom exterior color is a color code. Add a hyphen in this case.
                        If oPart.Instructions.Item("Custom Exterior Color").Value.StartsWith("Custom") Then
                            ExtrusionColor = oPart.Instructions.Item("Custom Exterior Color").Value
                        Else
                            ExtrusionColor = ExtrusionColor & "-" & oPart.Instructions.Item("Custom Exterior Color").Value
                        End If
                    End If

                    oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & ExtrusionColor & ", "

                    If Not oPart.Instructions.Item("Crystal Color Code") Is Nothing Then
                        oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & "Crystal Color Code: " & oPart.Instructions.Item("Crystal Color Code").Value & ", "
                    End If

                    If Not oPart.Instructions.Item("CrystalMosinee Color Code") Is Nothing Then
                        oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & "Crystal Mosinee Color Code: " & oPart.Instructions.Item("CrystalMosinee Color Code").Value & ", "
                    End If

                    If Not oPart.Instructions.Item("Linetec Color Code") Is Nothing Then
                        oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & "Linetec Color Code: " & oPart.Instructions.Item("Linetec Color Code").Value & ", "
                    End If
                    ' The supplier code is only used when neither Crystal nor Linetec codes exist.
                    ' A CrystalMosinee code does not suppress it.
                    If oPart.Instructions.Item("Crystal Color Code") Is Nothing And oPart.Instructions.Item("Linetec Color Code") Is Nothing Then
                        If Not oPart.Instructions.Item("Supplier Color Code") Is Nothing Then
                            oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & oPart.Instructions.Item("Supplier Color Code").Value & ", "
                        End If
                    End If

                    If Not oPart.Instructions.Item("Finish Type") Is Nothing Then
                        oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & oPart.Instructions.Item("Finish Type").Value & ", "
                        'Oridentation information might be changed here for specific prddoucts. "Tweaks" may be needed for specfic shicks and vendors.
                        'For example, something as major as changing the word "Side" in a description to "Profile" for Shipping Manager.
                        If bIsCutToLength = True Then
                            If Not oPart.Instructions.Item("Part Orientation") Is Nothing Then
                                oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & oPart.Instructions.Item("Part Orientation").Value & " Extrusion, "
                                'General find and replace for orientation change.
                                If oPurchaseDescriptionInstruction.Value.Contains("tSide") Then
                                    ' This joins orientation values such as "LeftSide" into "Left
                                    ' Side", so the 3pt lock replacement below can match "Left
                                    ' Side Extrusion".
                                    oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value.Replace("tSide", "t Side")
                                End If
                                'Special condition checking for commonality warehouse parts so they aren't rebuilt multiple times and have commonality parts pulled incorrectly.

                                If Not oPart.Instructions.Item("EDI 3pt Strike Plate Punch Location") Is Nothing Then
                                    If oPurchaseDescriptionInstruction.Value.Contains("Left") And oPurchaseDescriptionInstruction.Value.Contains("Left Side Extrusion") Then
                                        oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value.Replace("Left Side Extrusion", "Left 3pt Lock Side Extrusion")
                                    ElseIf oPurchaseDescriptionInstruction.Value.Contains("Right") And oPurchaseDescriptionInstruction.Value.Contains("Right Side Extrusion") Then
                                        oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value.Replace("Right Side Extrusion", "Right 3pt Lock Side Extrusion")
                                    End If
                                End If

                            End If
                        End If
                        If Not oPart.Instructions.Item("EDI Length") Is Nothing Then
                            oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & "Length: " & oPart.Instructions.Item("EDI Length").Value & ", "
                            If Not oPart.Instructions.Item("EDI Angle 1") Is Nothing Then
                                oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & oPart.Instructions.Item("EDI Angle 1").Value & " Degrees, "
                                If Not oPart.Instructions.Item("EDI Angle 2") Is Nothing Then
                                    oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & oPart.Instructions.Item("EDI Angle 2").Value & " Degrees, "
                                    ' The full description is only stored when length, both angles
                                    ' and the product sequence are all present. Those are added by
                                    ' the Linetec EDI routine, so it has to run on the part before
                                    ' this method.
                                    If Not oPart.Instructions.Item("EDI Product Sequence") Is Nothing Then
                                        If Not oPart.Instructions.Item("EDI Mill Part Number") Is Nothing Then
                                            oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & "Mill Part " & oPart.Instructions.Item("EDI Mill Part Number").Value & ", "
                                        End If


                                        'I'm doing all of the product specific description changes here so they don't get used for general PK numbers that might not mapped to the warehouse.

                                        'Remove an errant comma
                                        If oPurchaseDescriptionInstruction.Value.EndsWith(", ") Then oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value.Remove(oPurchaseDescriptionInstruction.Value.Length - 2, 2)
                                        Dim CasingCustom As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
                                        Dim ExteriorCasingCustomQuoteNumber As String = "" 'This is to create the Quote # if a blank space is left to see in the purchase description.
                                        If oPart.Description.Contains("Exterior Casing") Then
                                            If CasingCustom.Contains("Custom") Then
                                                Dim CasingCustomDescriptor As String = ""
                                                CasingCustomDescriptor = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Custom Exterior Casing Quote# from Vendor").CurrentStringValue
                                                'First we need to see the instructions actually have a value
                                                If CasingCustomDescriptor <> "" And Not CasingCustomDescriptor Is Nothing Then
                                                    oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & ", Quote # " & CasingCustomDescriptor
                                                End If
                                            End If

                                        End If
                                        oPart.Instructions.Add(oPurchaseDescriptionInstruction)

                                        bAddedSpecificInstruction = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf oPart.Instructions.Item("Profile").Value = "BUAPP" Then

                ' A BUAPP description is only stored when Part Description, Panel Width, Panel
                ' Height and Color are all present. Otherwise the fallback below is used.
                If Not oPart.Instructions.Item("Part Description") Is Nothing Then

                    oPurchaseDescriptionInstruction.Value = oPart.Instructions.Item("Part Description").Value & ", "

                    If Not oPart.Instructions.Item("Panel Width") Is Nothing Then
                        oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & oPart.Instructions.Item("Panel Width").Value & " Width X "
                        If Not oPart.Instructions.Item("Panel Height") Is Nothing Then
                            oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & oPart.Instructions.Item("Panel Height").Value & " Height, "
                            If Not oPart.Instructions.Item("Color") Is Nothing Then
                                oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & oPart.Instructions.Item("Color").Value & ", "

                                If Not oPart.Instructions.Item("Crystal Color Code") Is Nothing Then
                                    oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & "Crystal Color Code: " & oPart.Instructions.Item("Crystal Color Code").Value & ", "
                                End If
                                If Not oPart.Instructions.Item("Linetec Color Code") Is Nothing Then
                                    oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & "Linetec Color Code: " & oPart.Instructions.Item("Linetec Color Code").Value & ", "
                                End If
                                If oPart.Instructions.Item("Crystal Color Code") Is Nothing And oPart.Instructions.Item("Linetec Color Code") Is Nothing Then
                                    If Not oPart.Instructions.Item("Supplier Color Code") Is Nothing Then
                                        oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & oPart.Instructions.Item("Supplier Color Code").Value & ", "
                                    End If
                                End If

                                Dim ProductionLineUnits As String
                                'Relase Information

                                If Not oAssembly.Instructions.Item("Releasing View") Is Nothing _
                                  AndAlso oAssembly.Instructions.Item("Releasing View").Value.Length > 8 Then
                                    ProductionLineUnits = oAssembly.Instructions.Item("Releasing View").Value
                                    ProductionLineUnits = ProductionLineUnits.Remove(0, 8)
                                    oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & ", " & ProductionLineUnits
                                End If


                                oPart.Instructions.Add(oPurchaseDescriptionInstruction)
                                bAddedSpecificInstruction = True
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Any path that stops early lands here, so the vendor still gets the partial text built so
        ' far plus this marker, e.g. "BU701, White, Powder Coat, -Info missing in value, Check PK
        ' Library 240". For non-BUAPP parts, that happens whenever Finish Type, EDI Length, EDI
        ' Angle 1, EDI Angle 2 or EDI Product Sequence is missing.
        If Not bAddedSpecificInstruction Then
            oPurchaseDescriptionInstruction.Value = oPurchaseDescriptionInstruction.Value & "-Info missing in value, Check PK Library 240"
            oPart.Instructions.Add(oPurchaseDescriptionInstruction)
        End If


    End Sub

#End Region 'EDI Instruction Methods for Linetec CO

#End Region 'AddEDIInstructions

End Class
