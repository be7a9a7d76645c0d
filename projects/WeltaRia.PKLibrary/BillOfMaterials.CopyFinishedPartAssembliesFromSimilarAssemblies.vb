' Builds the wood-part portion of a bill of materials: it derives profile, part and cutstock
' dimensions and a tenon drawing for a wood part, maps a production line to a kitting category,
' and spreads a finished part's sub-assembly structure to similar parts. Dimension work writes
' each value onto the part's own instructions and mirrors most of them into a template instruction
' list passed by reference, so later steps can reuse them. The copy step walks the parent
' assembly's parts, finds wood parts whose profile, rounded cut length and part type equal the
' finished part's, and rebuilds the finished part's assembly under each match. Instructions act as
' shared state and markers: "Wood Part Processing Complete" and a "RemoveAssembly" instruction
' keep a part from being processed twice.
#Region "Imports Statements"

Imports System.Data.OleDb
Imports System.IO
Imports System.Math
Imports System.Text.RegularExpressions

Imports WeltaRia.VSABroker
Imports WeltaRia.VSACommon
Imports WeltaRia.VSAData
Imports WeltaRia.VSAGui
Imports WeltaRia.VSALite
Imports WeltaRia.VSAMenus
Imports WeltaRia.VSARemoting
Imports WeltaRia.VSAShapeEditor
Imports WeltaRia.VSAShapes
Imports WeltaRia.VSAWrapping

Imports TormeVex.Constants
Imports TormeVex.ErrorReporting
Imports TormeVex.GeneralMath
Imports TormeVex.ParadigmObjectMath
Imports TormeVex.Scheduling
Imports TormeVex.StandardAttributeGroups
Imports TormeVex.StandardUnits
Imports WeltaRia.AWindow

Imports WeltaRia.PKLibrary.BillOfMaterials
Imports WeltaRia.PKLibrary.CMD
Imports WeltaRia.PKLibrary.Constants
Imports WeltaRia.PKLibrary.CutList
Imports WeltaRia.PKLibrary.Enumerations
Imports WeltaRia.PKLibrary.FinishedPart
Imports WeltaRia.PKLibrary.Graphics
Imports WeltaRia.PKLibrary.Report
Imports WeltaRia.PKLibrary.RequiredMaterials
Imports WeltaRia.PKLibrary.Utilities
Imports WeltaRia.PKLibrary.Window
Imports WeltaRia.PKLibrary.InventoryControl
Imports WeltaRia.PKLibrary.CreateBom

#End Region
Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Wood Parts Dimentions"

    ''' <summary>
    ''' For every matching part in the parent, a new cutstock sub-assembly is built from the
    ''' finished part's assembly, filled with parts carrying the match's own instructions, and given
    ''' copies of the finished assembly's child assemblies. The loop does not stop at the first
    ''' match, so several similar parts can each receive their own copy in one call.
    ''' </summary>
    Private Sub CopyFinishedPartAssembliesFromSimilarAssemblies(ByVal oParentAssembly As CommonLibrary.MultilevelBom, ByVal oFinishedPartAssembly As CommonLibrary.MultilevelBom, ByVal oFinishedPart As CommonLibrary.MultilevelBomPart, ByVal oTemplateInstructionList As CommonLibrary.MultilevelBomInstructionList)
        'We want to find a matching part and copy its subassemblies to the new part
        For Each oPart As CommonLibrary.MultilevelBomPart In oParentAssembly.Parts
            ' Only parts whose "Part Class" is exactly "Wood Part" are candidates; parts with no
            ' class instruction are passed over without error.
            If oPart.Instructions("Part Class") Is Nothing = False Then
                If oPart.Instructions("Part Class").Value = "Wood Part" Then
                    Dim oRemoveAssemblyInstruction As New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                    ' A candidate is skipped if it was already processed, if it already carries
                    ' the RemoveAssembly marker that this method adds after copying to it, or if
                    ' it is the finished part itself. The marker is matched only by instruction
                    ' name, so any later call on the same parent also skips parts matched here.
                    If oPart.Instructions("Wood Part Processing Complete") Is Nothing And oPart.Instructions(oRemoveAssemblyInstruction.Name) Is Nothing And Not oPart Is oFinishedPart Then
                        ' The candidate must have all three matching keys before its values are
                        ' compared below.
                        If (Not oPart.Instructions("Profile") Is Nothing And Not oPart.Instructions("Cut Length (Rounded)") Is Nothing) And (Not oPart.Instructions("Part Type") Is Nothing) Then
                            'Start the timer.
                            Dim fltStart As Single = CSng(Timer)

                            ' The comparison values come from the finished part, which is read
                            ' again for every candidate; it is expected to carry Profile, Cut
                            ' Length (Rounded), Part Type and Template Name.
                            Dim strProfile As String = oFinishedPart.Instructions("Profile").Value
                            Dim strCutLength As String = oFinishedPart.Instructions("Cut Length (Rounded)").Value
                            Dim strPartType As String = oFinishedPart.Instructions("Part Type").Value

                            Dim strTemplateName As String = oFinishedPart.Instructions("Template Name").Value

                            ' The match is plain string equality, so cut lengths must be formatted
                            ' identically, and a finished part whose template is marked as not
                            ' available never serves as a source.
                            If oPart.Instructions("Profile").Value = strProfile And oPart.Instructions("Cut Length (Rounded)").Value = strCutLength And oPart.Instructions("Part Type").Value = strPartType And strTemplateName <> "Template N/A in Sharepoint" Then
                                'We have found a matching part.
                                'Before we go any further we want to be sure that the match has matching dimensions.
                                Dim blnGoodToCopy As Boolean = True
                                ' Widths are compared only when the finished part's drawing width
                                ' reads "VARIES" (in any letter case); for fixed-width profiles
                                ' matching profile and length is enough.
                                If oFinishedPart.Instructions("Profile Width from Drawing") Is Nothing = False Then
                                    If oFinishedPart.Instructions("Profile Width from Drawing").Value.ToUpper = "VARIES" Then
                                        Dim sngPartWidth As Single = 0
                                        Dim sngFinishedPartWidth As Single = 0
                                        ' The first width field the candidate has as a number
                                        ' decides which field is compared: Part Width, then
                                        ' Overall Rail Width, then Overall Stile Width. The
                                        ' finished part is read from that same field only, and a
                                        ' missing or non-numeric value there stays 0.
                                        If Not oPart.Instructions("Part Width") Is Nothing AndAlso IsNumeric(oPart.Instructions("Part Width").Value) Then
                                            sngPartWidth = CSng(oPart.Instructions("Part Width").Value)
                                            If Not oFinishedPart.Instructions("Part Width") Is Nothing AndAlso IsNumeric(oFinishedPart.Instructions("Part Width").Value) Then
                                                sngFinishedPartWidth = CSng(oFinishedPart.Instructions("Part Width").Value)
                                            End If
                                        ElseIf Not oPart.Instructions("Overall Rail Width") Is Nothing AndAlso IsNumeric(oPart.Instructions("Overall Rail Width").Value) Then
                                            sngPartWidth = CSng(oPart.Instructions("Overall Rail Width").Value)
                                            If Not oFinishedPart.Instructions("Overall Rail Width") Is Nothing AndAlso IsNumeric(oFinishedPart.Instructions("Overall Rail Width").Value) Then
                                                sngFinishedPartWidth = CSng(oFinishedPart.Instructions("Overall Rail Width").Value)
                                            End If
                                        ElseIf Not oPart.Instructions("Overall Stile Width") Is Nothing AndAlso IsNumeric(oPart.Instructions("Overall Stile Width").Value) Then
                                            sngPartWidth = CSng(oPart.Instructions("Overall Stile Width").Value)
                                            If Not oFinishedPart.Instructions("Overall Stile Width") Is Nothing AndAlso IsNumeric(oFinishedPart.Instructions("Overall Stile Width").Value) Then
                                                sngFinishedPartWidth = CSng(oFinishedPart.Instructions("Overall Stile Width").Value)
                                            End If
                                        End If
                                        ' For example, a candidate with Part Width 3.5 against a
                                        ' finished part with Part Width 4 is rejected; if neither
                                        ' part has any numeric width field, both stay 0 and the
                                        ' copy goes ahead.
                                        If SinglesAreEqual(sngPartWidth, sngFinishedPartWidth) = False Then
                                            blnGoodToCopy = False
                                        End If
                                    End If
                                End If

                                If blnGoodToCopy Then
                                    'We found a matching part with matching dimensions.

                                    'We need to determine if the part is better identified via part description or part type.
                                    Dim strSubAssemblyName As String = oPart.Description
                                    ' Naming order is Part Description, then Part Type, then the
                                    ' part's own Description. Bar-type part types take the parent
                                    ' assembly's name instead, because the type text alone would
                                    ' not tell such sub-assemblies apart.
                                    If oPart.Instructions("Part Description") Is Nothing = False Then
                                        strSubAssemblyName = oPart.Instructions("Part Description").Value
                                    ElseIf oPart.Instructions("Part Type") Is Nothing = False Then
                                        strSubAssemblyName = oPart.Instructions("Part Type").Value
                                        If strSubAssemblyName.Contains("PDL Bar") Or strSubAssemblyName.Contains("Grille Bar") Then
                                            strSubAssemblyName = oParentAssembly.Name
                                        End If
                                    End If

                                    Dim oNewAssembly As New CommonLibrary.MultilevelBom

                                    'Copy the assembly, then give it the sub-assembly name.
                                    oNewAssembly = Me.CopyCutstockLumberAssembliesWithParts(oNewAssembly, oFinishedPartAssembly, oParentAssembly)
                                    ' The copy starts with the finished assembly's name and
                                    ' description; these are replaced so the new sub-assembly is
                                    ' named after the matched part.
                                    oNewAssembly.Name = strSubAssemblyName
                                    oNewAssembly.Description = strSubAssemblyName
                                    ' The type is forced to cutstock whatever type the finished
                                    ' assembly had.
                                    oNewAssembly.BomAssemblyType = CommonLibrary.BomAssemblyTypes.Cutstock

                                    ' The new assembly is attached to the parent before its parts
                                    ' are added; the parts go straight into the same object.
                                    oParentAssembly.Add(oNewAssembly)

                                    For Each oFinishedPartPart As CommonLibrary.MultilevelBomPart In oFinishedPartAssembly.Parts

                                        ' Each new part keeps the finished assembly part's ID but
                                        ' takes the matched part's value and description, so the
                                        ' structure comes from the template while the identity
                                        ' comes from the match.
                                        Dim oNewPart As New CommonLibrary.MultilevelBomPart(oFinishedPartPart.ID, oPart.Value)
                                        oNewPart.Description = oPart.Description

                                        ' The matched part's instructions go in first, and the
                                        ' template list only fills gaps afterwards, so on a name
                                        ' clash the matched part's value wins. For example, if
                                        ' both carry "Moulder Drawing", the matched part's drawing
                                        ' is kept.
                                        For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oPart.Instructions
                                            'Add the instruction only if not already present.
                                            If oNewPart.Instructions(oInstruction.Name) Is Nothing Then
                                                Me.AddNewPartInstruction(oNewPart, oInstruction.Name, oInstruction.Value)
                                                'TAKE A SPECIAL LOOK AT PART WIDTHS.  WE MIGHT JUST HAVE FOUND ONE WHICH IS WIDTH 1 INCHIE AND GOT A KERF ADDED WHICH WOULD Not	BE CORRECT.
                                                If oInstruction.Name = "Part Width" And Not oFinishedPartPart.Instructions("Part Width") Is Nothing AndAlso oInstruction.Value <> oFinishedPartPart.Instructions("Part Width").Value Then
                                                    ' This second call passes the template part's width
                                                    ' whenever the two widths differ; what it does to
                                                    ' the width already added depends on
                                                    ' AddNewPartInstruction.
                                                    Me.AddNewPartInstruction(oNewPart, oInstruction.Name, oFinishedPartPart.Instructions("Part Width").Value)
                                                End If
                                            End If
                                        Next

                                        ' Template instructions are added only for names the new
                                        ' part still lacks.
                                        For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oTemplateInstructionList
                                            'Add the instruction only if not already present.
                                            If oNewPart.Instructions(oInstruction.Name) Is Nothing Then
                                                Me.AddNewPartInstruction(oNewPart, oInstruction.Name, oInstruction.Value)
                                            End If
                                        Next

                                        ' For variable-width profiles the fractional width is put
                                        ' in front of the description so parts of different widths
                                        ' are told apart, for instance a width text W and
                                        ' description D give "W D". An empty or missing fractional
                                        ' width adds nothing, since any string contains the empty
                                        ' string.
                                        If GetInstructionValues(oNewPart.Instructions("Profile Width from Drawing")) = "VARIES" Then
                                            Dim strPartWidthFractional As String = GetInstructionValues(oNewPart.Instructions("Part Width (Fractional Inches)"))
                                            If oNewPart.Description.Contains(strPartWidthFractional) = False Then
                                                oNewPart.Description = strPartWidthFractional & " " & oNewPart.Description
                                            End If
                                        End If

                                        'Mark the part as processesed.
                                        Me.AddNewPartInstruction(oNewPart, "Wood Part Processing Complete", "True")
                                        ' The processed marker is set before the part joins the
                                        ' assembly, so a later pass over this assembly skips these
                                        ' parts.
                                        oNewAssembly.Parts.Add(oNewPart)

                                        'Add the instruction only if not already present
                                        For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oFinishedPart.Instructions
                                            ' These instructions are added without checking for an
                                            ' existing name, so blank-profile data and the kitting
                                            ' list always come from the finished part, not from
                                            ' the match.
                                            If oInstruction.Name.Contains("Blank") Then
                                                Me.AddNewPartInstruction(oNewPart, oInstruction.Name, oInstruction.Value)
                                            ElseIf oInstruction.Name = "1107W - MTO Kitting Parts List" Then
                                                Me.AddNewPartInstruction(oNewPart, oInstruction.Name, oInstruction.Value)
                                            End If
                                        Next

                                        ' The cut-parts list value is overwritten only when both
                                        ' parts already have it; the new part never gains it here.
                                        If oFinishedPart.Instructions("1168W - PDL Cut Parts List") Is Nothing = False And oNewPart.Instructions("1168W - PDL Cut Parts List") Is Nothing = False Then
                                            oNewPart.Instructions("1168W - PDL Cut Parts List").Value = oFinishedPart.Instructions("1168W - PDL Cut Parts List").Value
                                        End If

                                    Next

                                    ' Enumerating the assembly itself yields its child assemblies,
                                    ' each copied with both flags set to True and appended under
                                    ' the new sub-assembly.
                                    For Each oCutstockAssembly As CommonLibrary.MultilevelBom In oFinishedPartAssembly
                                        'Now add the sub-sub-assemblies.
                                        Dim oNewSubSubAssembly As New CommonLibrary.MultilevelBom
                                        oNewSubSubAssembly = Me.CopyBOMAssemblies(oNewSubSubAssembly, oCutstockAssembly, True, True)
                                        ' For example, parent "Frame", new assembly "Head Jamb"
                                        ' and profile "P1" give "Frame-Head Jamb (P1) Cutstock".
                                        ' Only the description is set; the name stays whatever the
                                        ' copy produced.
                                        Dim strCutstockAssemblyName As String = String.Concat(oParentAssembly.Name, "-", oNewAssembly.Name, " (", strProfile, ") Cutstock")
                                        oNewSubSubAssembly.Description = strCutstockAssemblyName
                                        oNewAssembly.Add(oNewSubSubAssembly)
                                    Next

                                    'Mark the part as processed.
                                    oPart.Instructions.Add(oRemoveAssemblyInstruction)
                                    ' Timer counts seconds since midnight, so the elapsed value
                                    ' covers the whole copy for this match in seconds, including
                                    ' the marker just added to the matched part.
                                    Dim fltElapsed As Single = CSng(Timer - fltStart)

                                    'Add an instruction to indicate that the template came from a matching part.
                                    Me.AddNewAssembyInstruction(oNewAssembly, "Template Info Inherited from Similar Wood Part", "True")

                                    'Now how about we record how long all of this took.
                                    If oNewAssembly.Instructions("Wood Part Processing Time") Is Nothing = True Then
                                        ' Only the first recorded time is kept if the instruction
                                        ' somehow exists already.
                                        Me.AddNewAssembyInstruction(oNewAssembly, "Wood Part Processing Time", CStr(fltElapsed))
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Copy cutstock assemblies for the finished part while also adding the parent assembly's parts.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function CopyCutstockLumberAssembliesWithParts(ByVal oNewAssembly As CommonLibrary.MultilevelBom, ByVal oCopyAssembly As CommonLibrary.MultilevelBom, ByVal oParentAssembly As CommonLibrary.MultilevelBom) As CommonLibrary.MultilevelBom

        ' A fresh assembly is always created and returned, and the argument object is not filled
        ' in. Only scalar properties, instructions and routing come across; parts and child
        ' assemblies are left for the caller to add.
        oNewAssembly = New CommonLibrary.MultilevelBom
        oNewAssembly.Name = oCopyAssembly.Name
        oNewAssembly.Value = oCopyAssembly.Value
        oNewAssembly.PartNumber = oCopyAssembly.PartNumber
        oNewAssembly.BomAssemblyType = oCopyAssembly.BomAssemblyType
        oNewAssembly.Description = oCopyAssembly.Description
        oNewAssembly.Capacity = oCopyAssembly.Capacity
        oNewAssembly.DrawingReferenceID = oCopyAssembly.DrawingReferenceID
        oNewAssembly.Exist = oCopyAssembly.Exist
        oNewAssembly.Group = oCopyAssembly.Group
        oNewAssembly.LotNumber = oCopyAssembly.LotNumber
        oNewAssembly.LotNumber2 = oCopyAssembly.LotNumber2
        oNewAssembly.Machine = oCopyAssembly.Machine
        oNewAssembly.NewLot = oCopyAssembly.NewLot
        oNewAssembly.ReferenceID = oCopyAssembly.ReferenceID
        oNewAssembly.LotNumber2 = oCopyAssembly.LotNumber2
        oNewAssembly.Rush = oCopyAssembly.Rush
        oNewAssembly.ScriptHistory = oCopyAssembly.ScriptHistory
        oNewAssembly.SpecialOrder = oCopyAssembly.SpecialOrder
        oNewAssembly.WarehouseLocation = oCopyAssembly.WarehouseLocation
        oNewAssembly.Rush = oCopyAssembly.Rush
        oNewAssembly.RouteCode = oCopyAssembly.RouteCode

        'This should take care of a lot... but some things to address will still probably be left out.
        CopyAssemblyInstructionsToWoodAndExtrusionPartSubAssemblies(oNewAssembly, oParentAssembly)


        ' This runs after the parent's instructions are pushed down by the call above, and only
        ' names still missing are taken from the copied assembly, so any instruction that call
        ' puts on the new assembly outranks the copied assembly's own value.
        For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oCopyAssembly.Instructions

            'Add the instruction only if not already present
            If oNewAssembly.Instructions(oInstruction.Name) Is Nothing Then Me.AddNewAssembyInstruction(oNewAssembly, oInstruction.Name, oInstruction.Value)

        Next

        ' Routing entries are appended in the copied assembly's order; the loop builds no new
        ' workstations.
        For Each oWorkstation As Workstation In oCopyAssembly.Routing
            oNewAssembly.Routing.Add(oWorkstation)
        Next

        ' The caller stores the result in place of its own empty assembly.
        Return oNewAssembly

    End Function

#End Region

#Region "MTO Kitting BOM Creation"

    ''' <summary>
    ''' Returns the category text for a kitting destination. It starts from the upper-cased
    ''' production line and overrides it only for the lines handled below, using the unit's model
    ''' answer and the product name as tie-breakers.
    ''' </summary>
    Private Function GetMTOKittingDestinationDescriptionCategory(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal strProductionLine As String) As String

        ' Every line not handled below, and every handled line whose condition fails, falls back
        ' to this upper-cased text, for example "Folding Door Assembly" gives "FOLDING DOOR
        ' ASSEMBLY".
        Dim strCategoryText As String = strProductionLine.ToUpper
        Dim strType As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        Dim strProduct As String = CustomString("ReturnWindowProductName", Nothing, oWindow)

        ' The match is on the production line as given, not the upper-cased copy.
        Select Case strProductionLine

            ' String.Contains is case-sensitive, so "Pushout" and "Inswing" must appear with that
            ' exact capitalisation to move a casement into the specialty category.
            Case "Casement Assembly"
                ' LOOK FOR PUSHOUT
                If strType.Contains("Pushout") Or strProduct.Contains("Inswing") Then
                    strCategoryText = "SPECIALTY"
                Else
                    strCategoryText = "CASEMENT"
                End If

            Case "Double Hung Assembly"
                ' Double hung units whose model contains the listed word go to specialty; all
                ' others get the double hung category.
                If strType.Contains("Magnum") Then
                    strCategoryText = "SPECIALTY"
                Else
                    strCategoryText = "DOUBLE HUNG"
                End If

            Case "Sliding Window Assembly"
                strCategoryText = "SLIDING WINDOW"

            ' VB cases do not fall through, so these three empty cases just keep the upper-cased
            ' default.
            Case "Sliding Patio Door Assembly"
            Case "Folding Door Assembly"
            Case "MultiSlide Door Assembly"
                'NOTHING CHANGES

            Case "Exterior Door Assembly"
                strCategoryText = "SWING AND K-DOOR"

            Case "Radius Assembly"
                strCategoryText = "RADIUS"

            Case "Radius Door Assembly"
                ' Only sill and astragal assemblies of a radius door move to the swing-door
                ' category; the rest keep "RADIUS DOOR ASSEMBLY".
                If (oAssembly.Name = "Sill") Or (oAssembly.Name.Contains("Astragal")) Then
                    strCategoryText = "SWING AND K-DOOR"
                End If

        End Select

        ' This check runs after the Select, so it only fires when the upper-cased default
        ' survived, i.e. the production line was that oversized line in some letter case; it is
        ' then renamed to a window-assembly category.
        If strCategoryText = "BRADEDOR VISTALUXE OVERSIZED" Then
            strCategoryText = "VISTALUXE WINDOW ASSEMBLY"
        End If

        Return strCategoryText

    End Function

    ''' <summary>
    ''' Add the Profile Width, Profile Thickness, and Profile Thickness (Fractional Inches) part instructions
    ''' </summary>
    ''' <param name="oWindow">ParadigmUnit containing part to be updated</param>
    ''' <param name="oPart">Part that we are adding instructions to</param>
    ''' <remarks></remarks>
    Private Sub AddProfileWidthThicknessInstructions(ByVal oWindow As WeltaRia.AWindow, ByVal oPart As CommonLibrary.MultilevelBomPart, ByRef oTemplatePartList As CommonLibrary.MultilevelBomInstructionList)

        'GET REQUIRED INSTRUCTION VALUES
        Dim strPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))
        ' When the template list carries a Blank Profile, every lookup below, including the tenon
        ' query, uses the blank profile instead of the part's own profile.
        Dim strPartProfile As String = GetInstructionValues(oPart.Instructions("Profile"))

        'IF WE ARE DEALING WITH WITH A BLANK CUTSTOCK then we want to substitute profile information around to match.
        If GetInstructionValues(oTemplatePartList("Blank Profile")).Length > 0 Then strPartProfile = GetInstructionValues(oTemplatePartList("Blank Profile"))

        'LOOKUP SHAREPOINT PROFILE VALUES
        Dim oProfileList As CommonLibrary.MultilevelBomInstructionList = LookupSharepointValue_ProfileDimensions(oWindow.ParentCommon, oPart, strPartProfile)
        ' An empty lookup leaves a message in Profile Width and returns at once, so the template
        ' list gets no dimensions from this call and no thickness, cutstock or tenon instructions
        ' are written.
        If oProfileList.Count = 0 Then
            Me.AddNewPartInstruction(oPart, "Profile Width", "Profile missing form SP List - Profiles")
            Exit Sub
        End If

        'GET SHAREPOINT PROFILE VALUES
        Dim strProfileThickness As String = GetInstructionValues(oProfileList("Profile Thickness"))
        Dim strProfileWidthFromDrawing As String = GetInstructionValues(oProfileList("Profile Width"))
        Dim strMoulderDrawing As String = GetInstructionValues(oProfileList("Path"))
        Dim strTemplateWidth As String = GetInstructionValues(oProfileList("Default Width"))
        Dim strTemplateThickness As String = GetInstructionValues(oProfileList("Default Thickness"))

        'IF WE ARE DEALING WITH WITH A BLANK CUTSTOCK then we want to substitute profile information around to match.
        If strMoulderDrawing.Contains(strPartProfile) Then
            ' The moulder drawing path is rewritten from the blank profile's name to the part's
            ' own profile. For example, blank "B1" with path "x\B1.dwg" and part profile "P2"
            ' gives "x\P2.dwg". Without a blank profile both names are equal and nothing changes.
            strMoulderDrawing = strMoulderDrawing.Replace(strPartProfile, GetInstructionValues(oPart.Instructions("Profile")))
        End If

        ' ADD PART INSTRUCTIONS
        Me.AddNewPartInstruction(oPart, "Profile Width from Drawing", strProfileWidthFromDrawing)
        Me.AddNewPartInstruction(oPart, "Profile Thickness from Drawing", strProfileThickness)
        Me.AddNewPartInstruction(oPart, "Moulder Drawing", strMoulderDrawing)
        Me.AddNewPartInstruction(oPart, "Default Width", strTemplateWidth)
        Me.AddNewPartInstruction(oPart, "Default Thickness", strTemplateThickness)

        ' MODIFIED PROFILE WIDTH
        Me.AddNewPartInstruction(oPart, "Profile Thickness", strProfileThickness)
        Dim strProfileWidth As String = strProfileWidthFromDrawing
        ' A drawing width of "VARIES" is replaced by the part's Part Width, or by its Panel Width
        ' when Part Width is empty, so the stored Profile Width holds a real width where one is
        ' known.
        If strProfileWidthFromDrawing = "VARIES" Then
            strProfileWidth = GetInstructionValues(oPart.Instructions("Part Width"))
            If strProfileWidth = "" Then strProfileWidth = GetInstructionValues(oPart.Instructions("Panel Width"))
        End If
        Me.AddNewPartInstruction(oPart, "Profile Width", strProfileWidth)

        ' PART WIDTH
        Dim sngPartWidth As Single = 0
        ' The existing Part Width is kept only while the profile width is still the text "VARIES".
        ' Otherwise the old value is saved as "BOM_Part Width" and Part Width is reset from the
        ' numeric profile width: drawing width "VARIES" with Part Width "3.5" gives Profile Width
        ' "3.5", BOM_Part Width "3.5" and Part Width 3.5.
        If Not oPart.Instructions("Part Width") Is Nothing AndAlso strProfileWidth = "VARIES" Then
            sngPartWidth = GetInstructionValues_Numeric(oPart.Instructions("Part Width"))
        Else
            If Not oPart.Instructions("Part Width") Is Nothing Then
                Me.AddNewPartInstruction(oPart, "BOM_Part Width", oPart.Instructions("Part Width").Value)
            End If
            sngPartWidth = GetInstructionValues_Numeric(oPart.Instructions("Profile Width"))
            Me.AddNewPartInstruction(oPart, "Part Width", CStr(sngPartWidth))
        End If

        'PART THICKNESS
        Dim sngPartThickness As Single = 0
        ' An existing Part Thickness is kept; only a missing one is filled from the profile
        ' thickness.
        If Not oPart.Instructions("Part Thickness") Is Nothing Then
            sngPartThickness = GetInstructionValues_Numeric(oPart.Instructions("Part Thickness"))
        Else
            sngPartThickness = GetInstructionValues_Numeric(oPart.Instructions("Profile Thickness"))
            Me.AddNewPartInstruction(oPart, "Part Thickness", CStr(sngPartThickness))
        End If

        '--------------------------------------------------
        oTemplatePartList.Add(New CommonLibrary.MultilevelBomInstruction("Profile Width from Drawing", strProfileWidthFromDrawing))
        ' These template entries copy the values just written to the part, so other parts built
        ' from the same template get identical profile data.
        oTemplatePartList.Add(New CommonLibrary.MultilevelBomInstruction("Profile Thickness from Drawing", strProfileThickness))
        oTemplatePartList.Add(New CommonLibrary.MultilevelBomInstruction("Profile Thickness", strProfileThickness))
        oTemplatePartList.Add(New CommonLibrary.MultilevelBomInstruction("Moulder Drawing", strMoulderDrawing))
        ' Fractional-inch versions are not computed here; they reach the template only if the part
        ' already has them.
        If Not oPart.Instructions("Profile Thickness (Fractional Inches)") Is Nothing Then
            oTemplatePartList.Add(New CommonLibrary.MultilevelBomInstruction("Profile Thickness (Fractional Inches)", oPart.Instructions("Profile Thickness (Fractional Inches)").Value))
        End If

        oTemplatePartList.Add(New CommonLibrary.MultilevelBomInstruction("Profile Width", strProfileWidth))
        If Not oPart.Instructions("Profile Width (Fractional Inches)") Is Nothing Then
            oTemplatePartList.Add(New CommonLibrary.MultilevelBomInstruction("Profile Width (Fractional Inches)", oPart.Instructions("Profile Width (Fractional Inches)").Value))
        End If

        oTemplatePartList.Add(New CommonLibrary.MultilevelBomInstruction("Part Width", CStr(sngPartWidth)))
        If Not oPart.Instructions("Part Width (Fractional Inches)") Is Nothing Then
            oTemplatePartList.Add(New CommonLibrary.MultilevelBomInstruction("Part Width (Fractional Inches)", oPart.Instructions("Part Width (Fractional Inches)").Value))
        End If

        oTemplatePartList.Add(New CommonLibrary.MultilevelBomInstruction("Part Thickness", CStr(sngPartThickness)))
        If Not oPart.Instructions("Part Thickness (Fractional Inches)") Is Nothing Then
            oTemplatePartList.Add(New CommonLibrary.MultilevelBomInstruction("Part Thickness (Fractional Inches)", oPart.Instructions("Part Thickness (Fractional Inches)").Value))
        End If

        ' GET THE BLANK PROFILE WIDTH, THICKNESS, AND MOULDER DRAWING
        If GetInstructionValues(oTemplatePartList("Blank Profile")).Length > 0 Then
            ' LOOKUP SHAREPOINT PROFILE VALUES
            oProfileList = LookupSharepointValue_ProfileDimensions(oWindow.ParentCommon, oPart, GetInstructionValues(oTemplatePartList("Blank Profile")))
            ' A second lookup on the blank profile records its width, thickness and drawing under
            ' "Blank" names, which the copy step later carries from a finished part to every
            ' copied part.
            Me.AddNewPartInstruction(oPart, "Blank Profile Width from Drawing", GetInstructionValues(oProfileList("Profile Width")))
            Me.AddNewPartInstruction(oPart, "Blank Profile Thickness", GetInstructionValues(oProfileList("Profile Thickness")))
            Me.AddNewPartInstruction(oPart, "Blank Moulder Drawing", GetInstructionValues(oProfileList("Path")))
        End If

        Dim sngCutstockWidthAddon = GetInstructionValues_Numeric(oPart.Instructions("Cutstock Width Addon"))

        'Changed 1-13-2016 as part of adding Profile Width (Fractional Inches) and Part Width (Fractional Inches) Part Instructions.
        Dim sngCutstockWidth = sngPartWidth + sngCutstockWidthAddon
        ' The cutstock addon is ignored for blank cutstock, so width is the part width alone;
        ' otherwise, for example, width 2.5 with addon 0.25 gives 2.75 before rounding.
        If GetInstructionValues(oTemplatePartList("Blank Profile")).Length > 0 Then
            sngCutstockWidth = sngPartWidth
        End If

        ' CUTSTOCK WIDTH
        sngCutstockWidth = Round(sngCutstockWidth, 0.0625, RoundingDirections.Up)
        ' The fraction text is made with 1/64 precision and an inch mark appended, but it only
        ' goes to the template list, not to the part.
        Dim CutstockWidthFraction As String = CommonLibrary.GeneralMath.ConvertDecimalToFraction(sngCutstockWidth, 1 / 64) & """"
        Me.AddNewPartInstruction(oPart, "Overall Cutstock Width", CStr(sngCutstockWidth))


        '--------------------------------------------------
        oTemplatePartList.Add(New CommonLibrary.MultilevelBomInstruction("Overall Cutstock Width", CStr(sngCutstockWidth)))
        oTemplatePartList.Add(New CommonLibrary.MultilevelBomInstruction("Overall Cutstock Width (Fractional Inches)", CutstockWidthFraction))

        ' CUTSTOCK THICKNESS
        Dim sngCutstockThickness = sngPartThickness
        ' A numeric profile thickness replaces the part thickness above with profile thickness
        ' plus 1/8. For example, 0.75 gives 0.875.
        If IsNumeric(strProfileThickness) Then
            sngCutstockThickness = CDbl(strProfileThickness) + 0.125

            ' On development and test servers the thickness stays at profile thickness plus 1/8;
            ' elsewhere it is snapped to stock sizes. For example, 0.5 + 0.125 = 0.625 becomes
            ' 0.75, and 1.0 + 0.125 = 1.125 becomes 1.3125.
            If IsUserOnDevServer_Check(oWindow) = False And CC_IsUserOnTestServer(oWindow) = False Then
                ' WE "ROUND" TO PROPER SIZE: THIS COULD BE WRONG
                Select Case sngCutstockThickness
                    ' Cases are tested top-down, so each value takes the first bound it meets.
                    ' Anything above 1.938 is rounded upward with a 0.0625 step instead of a fixed
                    ' size.
                    Case Is <= 0.75
                        sngCutstockThickness = 0.75
                    Case Is <= 0.90625
                        sngCutstockThickness = 0.875
                    Case Is <= 1.313
                        sngCutstockThickness = 1.3125
                    Case Is <= 1.563
                        sngCutstockThickness = 1.5625
                    Case Is <= 1.813
                        sngCutstockThickness = 1.8125
                    Case Is <= 1.938
                        sngCutstockThickness = 1.9375
                    Case Else
                        sngCutstockThickness = CommonLibrary.GeneralMath.Round(sngCutstockThickness, 0.0625, CommonLibrary.GeneralMath.RoundDirection.Up)
                End Select
            End If

        End If
        Me.AddNewPartInstruction(oPart, "Overall Cutstock Thickness", CStr(sngCutstockThickness))

        '--------------------------------------------------
        oTemplatePartList.Add(New CommonLibrary.MultilevelBomInstruction("Overall Cutstock Thickness", CStr(sngCutstockThickness)))
        Dim CutstockThicknessFraction As String = CommonLibrary.GeneralMath.ConvertDecimalToFraction(sngCutstockThickness, 1 / 64) & """"
        oTemplatePartList.Add(New CommonLibrary.MultilevelBomInstruction("Overall Cutstock Thickness (Fractional Inches)", CutstockThicknessFraction))

        ' GET TENON DRAWING FOR WOOD PARTS
        If Not oPart.Instructions("No Tenon") Is Nothing Then
            ' A tenon drawing is looked up only when a "No Tenon" instruction exists and is not
            ' "True"; parts with no such instruction get no tenon drawing at all.
            If oPart.Instructions("No Tenon").Value <> "True" Then

                Dim strAttr1 As String = "NA"
                Dim strTenonDrawing As String = "Tenon Drawing Not Found in AttrTable 246"
                Dim strType As String = strPartType
                ' Exterior casing is narrowed to Side or Head from the description; if both words
                ' appear, Head wins because it is assigned last.
                If strPartType = "Exterior Casing" And oPart.Description.Contains("Side") Then strType = "Side"
                If strPartType = "Exterior Casing" And oPart.Description.Contains("Head") Then strType = "Head"

                ' Both values are escaped before they are placed in quotes, so a profile or type
                ' containing an apostrophe stays inside its text literal.
                Dim strSQL As String = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 246 AND Attr1 = '" & EscapeSqlText(strPartProfile) & "' AND Attr3 = '" & EscapeSqlText(strType) & "'"
                Dim dtProfiles As DataTable = Nothing
                FillAttributeDataset(strSQL, dtProfiles)

                Dim drProfile As DataRow
                ' Rows are taken in returned order. Rows whose Attr2 mentions sill, ADA or oak
                ' qualify only when the door sill answer is longer than two characters and appears
                ' in Attr2; any other row is taken at once. If no row qualifies, the "not found"
                ' text is stored.
                For Each drProfile In dtProfiles.Rows

                    If Not drProfile Is Nothing Then
                        strAttr1 = CStr(drProfile("Attr2"))
                        If strAttr1.Contains("Sill") Or strAttr1.Contains("ADA-compliant") Or strAttr1.Contains("Oak") Then
                            Dim strSillCode As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
                            If strSillCode.Length > 2 And strAttr1.Contains(strSillCode) Then
                                ' FOUND AN OPERATOR SELECTION
                                strTenonDrawing = CStr(drProfile("AttrValue"))
                                Exit For
                            End If
                        Else
                            strTenonDrawing = CStr(drProfile("AttrValue"))
                            Exit For
                        End If
                    End If
                Next

                Me.AddNewPartInstruction(oPart, "Tenon Drawing", strTenonDrawing)

                '--------------------------------------------------
                oTemplatePartList.Add(New CommonLibrary.MultilevelBomInstruction("Tenon Drawing", strTenonDrawing))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Doubles single quotes so that a value can stand inside a quoted SQL text literal.
    ''' </summary>
    Private Shared Function EscapeSqlText(ByVal strValue As String) As String
        ' Nothing is returned as is; concatenating Nothing with & yields an empty string, so the
        ' query then compares against empty text.
        If strValue Is Nothing Then Return strValue
        Return strValue.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Thin wrapper over the shared dev-server check, used to decide whether cutstock thickness is
    ''' snapped to stock sizes.
    ''' </summary>
    Private Function IsUserOnDevServer_Check(ByVal oWindow As WeltaRia.AWindow) As Boolean
        Return CC_IsUserOnDevServer(oWindow)
    End Function

    Private Function LookupSharepointValue_ProfileDimensions(ByVal Common As WeltaRia.VSACommon, ByVal oPart As CommonLibrary.MultilevelBomPart, _
                                        ByVal strProfile As String) As CommonLibrary.MultilevelBomInstructionList

        ' Set the Generic Header Values
        Dim oProfileList As New CommonLibrary.MultilevelBomInstructionList
        ' Every row and column of the profile table is flattened into name/value instructions
        ' keyed by column name; callers then read Profile Width, Profile Thickness, Path and the
        ' default sizes by name.
        Dim oTable As DataTable = CSSharedFunctions.BOM_GetWoodPartsProfile(LibraryObject, strProfile)

        ' A missing table gives an empty list, which the caller treats as a profile not found.
        If Not oTable Is Nothing Then
            For Each oRow As DataRow In oTable.Rows
                If Not oRow Is Nothing Then
                    For Each oColumn As DataColumn In oTable.Columns
                        Dim strKey As String = oColumn.ColumnName
                        Dim strValue As String = oRow(strKey).ToString
                        ' DBNull converts to an empty string, so null and empty columns are left
                        ' out, and a lookup of that name later finds nothing. With several rows, a
                        ' column name is added once per row.
                        If strValue <> "" Then
                            Dim oInstruction As New CommonLibrary.MultilevelBomInstruction(strKey, strValue)
                            oProfileList.Add(oInstruction)
                        End If
                    Next
                End If
            Next
            oTable.Dispose()
        End If

        ' The list is built fresh on each call, so callers can keep it without affecting later
        ' lookups.
        Return oProfileList

    End Function

#End Region

End Class
