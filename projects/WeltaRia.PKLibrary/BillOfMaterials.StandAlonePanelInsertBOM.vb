' Builds the multilevel bill of materials for a standalone panel insert order from the configured
' order in Common. A common-instructions assembly is made first and added to Common.MultiLevelBOM.
' When the first window slot holds a window, that window's first BOM entry becomes the panel
' assembly. It collects question and dimension instructions, then an aluminum extrusion
' sub-assembly and a raised wood panel, depending on the panel insert material, then one glazing
' bead and one wood panel bracket sub-assembly per rotated component segment. Later passes tag
' parts and sub-assemblies with 1222W instructions and routings, copy lead times and set the
' destination. The closing steps run with or without a window: more routings, the work order type
' and descriptions, and instruction sorting.
#Region " Imports "

Imports ZALDETIA.DataLayer
Imports WeltaRia
Imports ZALDETIA.DataAccessInterface
Imports TormeVex.CommonParts
Imports TormeVex
Imports TormeVex.Scheduling
Imports System.Reflection
Imports ZALDETIA.Shared.Data
Imports TormeVex.CommonAttributes
Imports ZALDETIA.PK001683D.PKWorkOrder
Imports ZALDETIA.BlindstockLibrary
Imports TormeVex.CommonParts.Guardian
Imports TormeVex.CommonParts.HardwareCalculator
Imports ZALDETIA.ClassLibrary
Imports TormeVex.TrackPoint
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.Shared.CommonFunctions
Imports ZALDETIA.PK002683

#End Region


Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Takes the shared order object and returns nothing; everything it builds is attached to
    ''' Common.MultiLevelBOM or to the first window's BOM. Common.Windows must allow index 0,
    ''' because it is indexed before the window is tested for Nothing.
    ''' </summary>
    Private Sub StandAlonePanelInsertBOM(ByVal Common As VSACommon)

#Region " Common Instructions "

        ' CommonAssembly is added to Common.MultiLevelBOM below but kept in this local, so later
        ' steps (the releasing view, the shipping label and the work order type) keep appending
        ' instructions through it after it has been added.
        Dim CommonAssembly As New CommonLibrary.MultilevelBom("Common Instructions", 1)
        CommonAssembly.Description = "Common Instructions"
        'Add the common instruction items
        AddNewAssembyInstruction(CommonAssembly, "Assembly Description", "Common Instructions")
        AddNewAssembyInstruction(CommonAssembly, "Production Line", "Loose Components Parts")
        AddNewAssembyInstruction(CommonAssembly, "Mac-Pac Order Base Line Number", "N/A")
        ' The container type is the only value in this block taken from the order, from its
        ' CategoryCode; the rest are fixed text.
        AddNewAssembyInstruction(CommonAssembly, "Container Type", Common.CategoryCode)
        AddNewAssembyInstruction(CommonAssembly, "Loose", "Order Loose")
        Common.MultiLevelBOM.Add(CommonAssembly)

        ' Runs AddDataWarehouseInstructions of the named class through the library object, with
        ' Common as the single element of an object array; this happens after CommonAssembly is
        ' already in Common.MultiLevelBOM.
        LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddDataWarehouseInstructions", New Object() {Common})

#End Region

#Region " Panel Assembly "

        ' win stays Nothing when the first window slot is empty; the whole panel and component
        ' section is then skipped, while the closing common-instruction steps still run.
        Dim win As AWindow = Nothing

        'get the window if there is one
        If Common.Windows(0) IsNot Nothing Then
            win = Common.Windows(0)
        End If

        'make sure there is a window
        If win IsNot Nothing Then

            '-----------------------------------------------------------------------------
            'GET THE PANEL ASSEMBLY
            '-----------------------------------------------------------------------------
            Dim PanelAssembly As CommonLibrary.MultilevelBom = Common.Windows(0).MultiLevelBOM.Item(0)

            '-----------------------------------------------------------------------------
            'DO COMP INSTRUCTIONS
            '-----------------------------------------------------------------------------

            'add all of the visible questions to the assembly
            For Each group As QuestionGroup In Common.Windows(0).QuestionGroups
                ' VisibleQuestions is walked, and each branch below still tests ques.Visible again
                ' before adding anything.
                For Each ques As Question In group.Questions.VisibleQuestions
                    ' Branch order matters: any question with an answer uses the answer's display
                    ' name whatever its type; the text and numeric branches only catch unanswered
                    ' questions, and unanswered questions of other types add nothing.
                    If ques.CurrentAnswer IsNot Nothing And ques.Visible Then
                        AddNewAssembyInstruction(PanelAssembly, ques.DisplayName, ques.CurrentAnswer.DisplayName)

                        'add the inverse garage panel profile so we can tie the glass in correctly.
                        If ques.DisplayName = "Wood Panel Insert Profile" Then
                            ' An answered Wood Panel Insert Profile question gives two
                            ' instructions with the same answer text, one under its own name and
                            ' one under Panel Profile.
                            AddNewAssembyInstruction(PanelAssembly, "Panel Profile", ques.CurrentAnswer.DisplayName)
                        End If
                    ElseIf ques.Visible And ques.QuestionType = QuestionTypes.Text Then
                        AddNewAssembyInstruction(PanelAssembly, ques.DisplayName, ques.CurrentStringValue)
                    ElseIf ques.Visible And ques.QuestionType = QuestionTypes.Numeric Then
                        ' The raw number goes in under the question's name; a second, fractional
                        ' entry follows unless the name contains (Days) or is exactly Quantity.
                        AddNewAssembyInstruction(PanelAssembly, ques.DisplayName, ques.CurrentFloatValue)
                        'add the fractional inches
                        If IsNumeric(ques.CurrentFloatValue) And ques.DisplayName.Contains("(Days)") = False And ques.DisplayName <> "Quantity" Then
                            ' The value is turned into a fraction with a step of 0.015625 (one
                            ' 64th), rounded to the nearest step, and Chr(34), a double quote, is
                            ' appended as the inch mark.
                            Dim FracInches As String = GeneralMath.ConvertDecimalToFraction(ques.CurrentFloatValue, 0.015625F, GeneralMath.RoundDirection.Nearest) & Chr(34)
                            ' The fractional entry's name is the question name plus " (Fractional
                            ' Inches)", so a question named Width gives Width (Fractional Inches).
                            AddNewAssembyInstruction(PanelAssembly, ques.DisplayName & " (Fractional Inches)", FracInches)
                        End If
                    End If
                Next
            Next

            '-----------------------------------------------------------------------------
            'DO DIMENSION INSTRUCTIONS
            '-----------------------------------------------------------------------------
            For Each Dim_ As Dimension In Common.Windows(0).Dimensions
                If Dim_.CurrentAnswer IsNot Nothing And Dim_.Visible Then
                    Dim key As String = Dim_.DisplayName
                    ' An answered, visible dimension is added straight to the instruction list
                    ' with its answer text, without checking whether an instruction of that name
                    ' already exists.
                    Dim I As New CommonLibrary.MultilevelBomInstruction(Dim_.DisplayName, Dim_.CurrentAnswer.DisplayName)
                    PanelAssembly.Instructions.Add(I)
                ElseIf Dim_.Visible And Dim_.Value > 0 And Dim_.CurrentAnswer Is Nothing AndAlso PanelAssembly.Instructions.Item(Dim_.DisplayName) Is Nothing Then
                    ' An unanswered dimension is added only when it is visible, its Value is above
                    ' zero and no instruction of the same name exists yet, so a question already
                    ' recorded under that name keeps its entry; zero or negative values add
                    ' nothing.
                    AddNewAssembyInstruction(PanelAssembly, Dim_.DisplayName, Dim_.Value)
                End If
            Next


            '-----------------------------------------------------------------------------
            'ADD THESE FOR DATA WAREHOUSE FEED
            '-----------------------------------------------------------------------------
            AddNewAssembyInstruction(CommonAssembly, "Releasing View", "2059W - Bradedor Swing Door")

            '-----------------------------------------------------------------------------
            'ADD THESE FOR DATA WAREHOUSE FEED
            '-----------------------------------------------------------------------------
            AddNewAssembyInstruction(PanelAssembly, "Product", "Panel Inserts")
            AddNewAssembyInstruction(PanelAssembly, "Work Center", "Loose Component Parts")
            AddNewAssembyInstruction(PanelAssembly, "Series", Common.Windows(0).SeriesName.ToString)
            ' The product sequence code comes from CustomString with the window's parent Common
            ' and the window; the bead loop below makes the same call once per segment for its
            ' work number.
            AddNewAssembyInstruction(PanelAssembly, "Product Sequence", CustomString("ReturnProductSequenceCodeFrame", win.ParentCommon, win))

            '-----------------------------------------------------------------------------
            'GET THE COMPONENT MATERIAL
            '-----------------------------------------------------------------------------
            Dim compMaterial As String = CommonConstants.GetQuestionCurrentBackEndValue(win, "Component Parts", "Panel Insert Material", True, "")

            '-----------------------------------------------------------------------------
            'DO METAL EXTERIOR/WOOD INTERIOR
            '-----------------------------------------------------------------------------
            If compMaterial = "Metal Exterior/Wood Interior" Then

                '-----------------------------------------------------------------------------
                'ADD THE ALUMINUM EXTRUSION ASSEMBLY
                '-----------------------------------------------------------------------------
                Dim AlumExt As CommonLibrary.MultilevelBom = New CommonLibrary.MultilevelBom("Aluminum Extrusion", 1)
                'add it to the parent
                PanelAssembly.Add(AlumExt)

                Dim aluminumProfile As String = "Aluminum Extrusion"
                Dim milenixProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, "Component Parts", "Metal Panel Insert Profile", True, "")
                ' The DW_ colour and finish values are looked up by name among the instructions
                ' collected from the window's questions above. The combined colour-finish text
                ' goes into the part description, and the separate colour and finish go into their
                ' own instructions.
                Dim milenixColor As String = GetInstructionValues(PanelAssembly.Instructions.Item("DW_Color_Exterior"))
                Dim milenixFinish As String = GetInstructionValues(PanelAssembly.Instructions.Item("DW_Finish_Exterior"))
                Dim milenixColorFinish As String = GetInstructionValues(PanelAssembly.Instructions.Item("DW_ColorFinish_Exterior"))

                ' The extrusion part itself is named by lengthProfile (BUAPP); the chosen metal
                ' profile only appears inside its description text.
                Dim partProfile As String = "Aluminum Panel Insert"
                Dim lengthProfile As String = "BUAPP"
                Dim qty As String = "1"
                ' Quantity defaults to "1" and takes the Quantity instruction's text only when
                ' that instruction exists and is not empty; the text is then converted with CType
                ' to Single for the part, which throws for text that is not a number.
                If PanelAssembly.Instructions.Item("Quantity") IsNot Nothing AndAlso PanelAssembly.Instructions.Item("Quantity").Value.Length > 0 Then
                    qty = PanelAssembly.Instructions.Item("Quantity").Value
                End If

                AddNewAssembyInstruction(AlumExt, "Extruded Profile", lengthProfile)

                '-----------------------------------------------------------------------------
                'ADD THE EXTRUDED ASSEMBLY FIRST
                '-----------------------------------------------------------------------------
                Dim extPart As New MultilevelBomPart(lengthProfile, CType(qty, Single))
                Dim TopMiter As String = GetInstructionValues(PanelAssembly.Instructions.Item("Top Miter"))
                Dim whichpiece As String = GetInstructionValues(PanelAssembly.Instructions.Item("Which Piece"))
                ' Both cut angles are fixed at 90 and written to the part as Cut Angle 1 and Cut
                ' Angle 2.
                Dim cutangle1 As String = "90"
                Dim cutangle2 As String = "90"
                ' The description is built before the custom colour branch below, so it carries
                ' milenixColorFinish and never the "Custom <name>" colour text.
                extPart.Description = lengthProfile & "- " & milenixProfile & "-" & partProfile & " " & milenixColorFinish
                ' Only the exact colour Custom triggers this: the Color instruction becomes Custom
                ' followed by the Custom Color answer, and the colour code entered by production
                ' is added as a part instruction before the others.
                If milenixColor = "Custom" Then
                    Dim customColor As String = GetInstructionValues(PanelAssembly.Instructions.Item("Custom Color"))
                    'set the color to be custom
                    milenixColor = milenixColor & " " & customColor
                    'add the milenix custom color code that will be entered by production
                    AddNewPartInstruction(extPart, "Milenix Color Code", GetInstructionValues(PanelAssembly.Instructions.Item("Custom Milenix Color Code")))
                End If
                AddNewPartInstruction(extPart, "Part Description", extPart.Description)
                AddNewPartInstruction(extPart, "Panel Width", win.Width)
                AddNewPartInstruction(extPart, "Panel Height", win.Height)
                AddNewPartInstruction(extPart, "Part Type", partProfile)
                AddNewPartInstruction(extPart, "Profile", lengthProfile)
                ' The window height serves as cut length, rounded cut length and panel height
                ' alike; no end deductions are made for this part.
                AddNewPartInstruction(extPart, "Cut Length", win.Height)
                AddNewPartInstruction(extPart, "Cut Length (Rounded)", win.Height)
                AddNewPartInstruction(extPart, "Part Class", aluminumProfile)
                AddNewPartInstruction(extPart, "Finish Type", milenixFinish)
                AddNewPartInstruction(extPart, "Color", milenixColor)
                AddNewPartInstruction(extPart, "Quantity", qty)
                AddNewPartInstruction(extPart, "Cut Angle 1", cutangle1)
                AddNewPartInstruction(extPart, "Cut Angle 2", cutangle2)
                'add the part to the assembly
                AlumExt.Parts.Add(extPart)
                '-----------------------------------------------------------------------------
                'ADD THE EXTRUSIONS
                '-----------------------------------------------------------------------------
                ChangeColorNameToMatchMilenixColorCodesSPTable(win, AlumExt)
                ' The colour names in AlumExt are adjusted first, and then the extrusion colour
                ' and finish instructions are added for extPart; the part count tested next is
                ' read after both calls.
                AddExtrudedAluminumPartInstructions_ColorFinishType(win, AlumExt, extPart, New TormeVex.MultilevelBomPartList)
                'now get the display part and add it to the schedules
                Dim ismill As Boolean = False
                ' Picks the part that goes to the schedules: with exactly two parts where the
                ' first is coloured Mill, the second is used; otherwise the first. For example,
                ' parts [Mill, Bronze] choose Bronze, while a single part or [Bronze, Mill] choose
                ' the first.
                If AlumExt.Parts.Count = 2 AndAlso AlumExt.Parts(0) IsNot Nothing AndAlso
                              GetInstructionValues(AlumExt.Parts(0).Instructions.Item("Color")) = "Mill" Then
                    If AlumExt.Parts(1) IsNot Nothing Then
                        extPart = AlumExt.Parts(1)
                        ismill = True
                    End If
                ElseIf AlumExt.Parts(0) IsNot Nothing Then
                    extPart = AlumExt.Parts(0)
                End If
                ' From here on extPart may refer to the part picked above rather than the one
                ' built at the start, and that part is what gets scheduled and valued.
                AddExtrudedAssemblyToSchedules_ByDefaultCuttingMachine(win, AlumExt, extPart)

                'ADD THE EXTRUDED INFO
                extPart.Value = CalculatePartValue_StandAloneAluminumExtrusion(extPart)
                ' Enumerating AlumExt yields its child assemblies; the value computed for the
                ' chosen part is copied to every part of each of them, so they all share one
                ' value.
                For Each A As CommonLibrary.MultilevelBom In AlumExt
                    For Each P As CommonLibrary.MultilevelBomPart In A.Parts
                        P.Value = extPart.Value
                    Next
                Next
                '-----------------------------------------------------------------------------
                'ADD SPECIAL ORDER INSTRUCTIONS
                '-----------------------------------------------------------------------------
                AddSpecialOrderAssemblyInstructions(AlumExt)
                ' Lead time offsets for AlumExt use its own routing and are added after the
                ' special order instructions.
                AddLeadTimeOffsetInstructionsToAssemblies2(Common, AlumExt, AlumExt.Routing)
            End If

            '-----------------------------------------------------------------------------
            'DO WOOD PARTS
            '-----------------------------------------------------------------------------
            If compMaterial = "Metal Exterior/Wood Interior" Or compMaterial = "Wood Exterior/Interior" Then
                '-----------------------------------------------------------------------------
                'DETERMINE THE WOOD INSERT PROFILE
                '-----------------------------------------------------------------------------
                Dim frameProfile As String = GetInstructionValues(PanelAssembly.Instructions.Item("Custom Wood Insert Profile#"))

                '-----------------------------------------------------------------------------
                'GET THE SPECIES OF THE WOOD PARTS
                '-----------------------------------------------------------------------------
                Dim milenixSPCF_Interior As MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(win, "Panel Insert", "Interior", True)
                'GET THE SPECIES AND FINISH AND DW VALUES TO USE
                Dim DWMaterial_Interior As String = milenixSPCF_Interior.DW_Material
                Dim DWFinish_Interior As String = milenixSPCF_Interior.DW_Finish
                Dim DWColor_Interior As String = milenixSPCF_Interior.DW_Color
                Dim DWColorFinish_Interior As String = milenixSPCF_Interior.DW_ColorFinish

                ' Interior and exterior species data are fetched separately for the panel insert;
                ' only the exterior set can be rewritten below.
                Dim milenixSPCF_Exterior As MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(win, "Panel Insert", "Exterior", True)
                'GET THE SPECIES AND FINISH AND DW VALUES TO USE
                Dim DWMaterial_Exterior As String = milenixSPCF_Exterior.DW_Material
                Dim DWFinish_Exterior As String = milenixSPCF_Exterior.DW_Finish
                Dim DWColor_Exterior As String = milenixSPCF_Exterior.DW_Color
                Dim DWColorFinish_Exterior As String = milenixSPCF_Exterior.DW_ColorFinish

                'get the exo species instruction
                'now switch if need be
                If DWMaterial_Exterior = "Aluminum" Then
                    ' An aluminum exterior has no wood face: exterior finish, colour and
                    ' colour-finish become Unfinished, and the exterior species copies the
                    ' interior one, or Pine when Change Species is Visible Interior. For example,
                    ' interior Oak with an Aluminum exterior gives exterior Oak, or Pine under
                    ' Visible Interior.
                    DWFinish_Exterior = "Unfinished"
                    DWColor_Exterior = "Unfinished"
                    DWColorFinish_Exterior = "Unfinished"
                    DWMaterial_Exterior = DWMaterial_Interior
                    If GetInstructionValues(PanelAssembly.Instructions("Change Species")) = "Visible Interior" Then
                        DWMaterial_Exterior = "Pine"
                    End If

                End If
                '-----------------------------------------------------------------------------
                'ADD THE PANEL ON TOP OF THAT ASSEMBLY
                '-----------------------------------------------------------------------------
                Dim WoodPanel As New CommonLibrary.MultilevelBomPart(frameProfile, 1)
                ' Width and height are written as fractions by Num2Frac, and each doubled quote
                ' inside the literal yields one inch mark in the text.
                WoodPanel.Description = "Raised Panel (" & CommonConstants.Num2Frac(win.Width) & """ X " & CommonConstants.Num2Frac(win.Height) & """)"
                AddNewPartInstruction(WoodPanel, "Part Orientation", "Raised Panel")
                AddNewPartInstruction(WoodPanel, "Part Type", "Wood Panel")
                AddNewPartInstruction(WoodPanel, "Profile", frameProfile)
                ' Only the exterior species from the block above reaches the panel; its finish and
                ' colour come from the interior set.
                AddNewPartInstruction(WoodPanel, "Interior Species", DWMaterial_Interior)
                AddNewPartInstruction(WoodPanel, "Exterior Species", DWMaterial_Exterior)
                AddNewPartInstruction(WoodPanel, "Cut Length", win.Height)
                AddNewPartInstruction(WoodPanel, "Cut Length (Rounded)", win.Height)
                AddNewPartInstruction(WoodPanel, "Part Length", win.Height)
                AddNewPartInstruction(WoodPanel, "Part Class", "Wood Part")
                AddNewPartInstruction(WoodPanel, "Panel Width", win.Width)
                AddNewPartInstruction(WoodPanel, "Panel Height", win.Height)
                AddNewPartInstruction(WoodPanel, "Finish Type", DWFinish_Interior)
                AddNewPartInstruction(WoodPanel, "Color", DWColor_Interior)
                AddNewPartInstruction(WoodPanel, "Quantity", 1)
                ' The raised panel is added directly to PanelAssembly.Parts rather than to a
                ' sub-assembly, which is where the wood-part scan after the segment loop looks.
                PanelAssembly.Parts.Add(WoodPanel)


            End If

            '-----------------------------------------------------------------------------
            'DO WOOD BEAD
            '-----------------------------------------------------------------------------
            'make the cut a stick
            Dim CompSegs() As CompSegment
            ' Segments come from a one-window list holding only win and are then rotated; the
            ' rotated array is what the loop walks and what each created bead is given.
            CompSegs = CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(New AWindow() {win}), False, False, True)
            Dim RotatedCompSegs() As CompSegment
            RotatedCompSegs = CSSharedFunctions.RotateCompSegments(CompSegs)

            ' When no rotated segments come back, the bead and bracket parts, the wood cut stock,
            ' the 1222W instructions, the Bradedor routing and the first lead time pass are all
            ' skipped.
            If RotatedCompSegs IsNot Nothing Then
                Dim i_ As Integer
                Dim nextI As Integer
                Dim previousI As Integer
                Dim nextC As CompSegment
                Dim previousC As CompSegment
                Dim currentC As CompSegment
                ' Each pass adds one glazing bead and one new Wood Panel Bracket sub-assembly with
                ' its part, so four segments give four bracket assemblies under PanelAssembly.
                For i_ = 0 To RotatedCompSegs.Length - 1

                    currentC = RotatedCompSegs(i_)
                    Dim Orientation As String = currentC.Orientation.ToString

                    'get the previous segment
                    previousI = i_ - 1
                    ' Neighbours wrap around the closed outline. With four segments, index 0 takes
                    ' 3 as previous and 1 as next, and index 3 takes 2 as previous and 0 as next;
                    ' with a single segment both neighbours are the segment itself.
                    If previousI < 0 Then previousI = RotatedCompSegs.Length - 1
                    previousC = RotatedCompSegs(previousI)
                    Dim PreviousOrientation As String = previousC.Orientation.ToString

                    'get the next segment
                    nextI = i_ + 1
                    If nextI > RotatedCompSegs.Length - 1 Then nextI = 0
                    nextC = RotatedCompSegs(nextI)
                    Dim NextOrientation As String = nextC.Orientation.ToString

                    'get the direction cuts
                    Dim cc1, cc2, cl3, cl4 As Single
                    cc1 = 0
                    cc2 = 0
                    cl3 = 0
                    cl4 = 0
                    'get the part ends
                    Dim oe1 As Single = 0
                    Dim oe2 As Single = 0
                    Dim re1 As Single = 0
                    Dim re2 As Single = 0
                    Dim fs1 As Single = 0
                    Dim fs2 As Single = 0
                    Dim fe1 As Single = 0
                    Dim fe2 As Single = 0


                    Dim WorkNumber As String = CustomString("ReturnProductSequenceCodeFrame", win.ParentCommon, win)
                    ' Species data are fetched again in every pass, with the same arguments as in
                    ' the wood-parts block.
                    Dim milenixSPCF_Interior As MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(win, "Panel Insert", "Interior", True)
                    'GET THE SPECIES AND FINISH AND DW VALUES TO USE
                    Dim DWMaterial_Interior As String = milenixSPCF_Interior.DW_Material
                    Dim DWFinish_Interior As String = milenixSPCF_Interior.DW_Finish
                    Dim DWColor_Interior As String = milenixSPCF_Interior.DW_Color
                    Dim CutLength As Single = 0
                    Dim partdesc As String = ""
                    Dim materialdesc As String = ""
                    Dim partlength As Single = 0

                    ' comp and BCI are created anew in each pass, so settings and instructions
                    ' from one segment do not carry into the next.
                    Dim comp As New CompSettings
                    Dim BCI As New CommonLibrary.MultilevelBomInstructionList

                    'get the insert bead profile
                    Dim beadprofile As String = ""
                    Dim FrameThickness As Single = 0

                    ' The bead profile is the back-end value of Insert Bead Profile; when that is
                    ' Custom, the typed text of Custom Insert Bead Profile# replaces it if that
                    ' question exists, and otherwise Custom is kept.
                    beadprofile = CommonConstants.GetQuestionCurrentBackEndValue(win, "Component Parts", "Insert Bead Profile", True, "")

                    If beadprofile = "Custom" Then
                        Dim QG As QuestionGroup = Common.Windows(0).QuestionGroups("Component Parts")
                        Dim Q As Question = QG.Questions("Custom Insert Bead Profile#")
                        If Not Q Is Nothing Then
                            beadprofile = Q.CurrentStringValue
                        End If
                    End If

                    'DETERMINE THE PART DESCRIPTION
                    partdesc = CSSharedFunctions.BOM_CreatePartDescription("Glazing Bead", DWMaterial_Interior, "", Orientation, False)
                    ' These instructions go with the glazing bead; its description comes from
                    ' BOM_CreatePartDescription with the interior species and this segment's
                    ' orientation.
                    BCI.Add(New CommonLibrary.MultilevelBomInstruction("Profile", beadprofile))
                    BCI.Add(New CommonLibrary.MultilevelBomInstruction("Part Class", "Wood Part"))
                    BCI.Add(New CommonLibrary.MultilevelBomInstruction("Part Type", "Glazing Bead"))
                    BCI.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", DWMaterial_Interior))
                    BCI.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", DWFinish_Interior))
                    BCI.Add(New CommonLibrary.MultilevelBomInstruction("Color", DWColor_Interior))
                    BCI.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    ' The fixed thickness is written to re1, re2, fe1 and fe2, which fill the
                    ' fifth to eighth arguments of CreatePartGeoBOM_GetCompSettings after four
                    ' zeros; comp is passed last there and then handed to CreatePart.
                    FrameThickness = 0.13275
                    re1 = FrameThickness
                    re2 = FrameThickness
                    fe1 = FrameThickness
                    fe2 = FrameThickness
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, re1, re2, fe1, fe2, "", "", "", "", "", "", "", "", "", "", "", "", "", "", _
                                              comp)
                    ' The bead is created for currentC with the full rotated array, PanelAssembly
                    ' as the parent and BCI as its instructions.
                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(partdesc, beadprofile, "Wood Part", "Glazing Bead", 0, comp, win, PanelAssembly, RotatedCompSegs, currentC, BCI)

                    '-----------------------------------------------------------------------------
                    'ADD THE EXTRUSION PART HERE
                    '-----------------------------------------------------------------------------
                    Dim bracketAssembly As CommonLibrary.MultilevelBom = New CommonLibrary.MultilevelBom("Wood Panel Bracket", 1)
                    PanelAssembly.Add(bracketAssembly)
                    '-----------------------------------------------------------------------------
                    'ADD RULES ON WHICH PROFILE TO USE HERE
                    'GET THE PROFILE OF THE EXTRUSION TO USE
                    '-----------------------------------------------------------------------------
                    Dim extrusionProfile As String
                    ' B5805 is used only when the bead profile is 6680, 6681 or 6682 and the head
                    ' is not a radius; a 6681 bead on a radius head, or any other bead text, gets
                    ' B5801.
                    If (beadprofile = "6680" Or beadprofile = "6681" Or beadprofile = "6682") And (CSSharedFunctions.CC_IsRadiusHead(win) = False) Then

                        extrusionProfile = "B5805"

                    Else

                        extrusionProfile = "B5801"

                    End If
                    '-----------------------------------------------------------------------------
                    'ASSIGN PART LENGTH AND DESC HERE
                    '-----------------------------------------------------------------------------
                    partlength = 96

                    materialdesc = "Wood Panel Bracket"
                    partdesc = CSSharedFunctions.BOM_CreatePartDescription(materialdesc, "", "", Orientation, True)
                    ' Cut length is the segment length less one, rounded down to a step of 0.0001:
                    ' a segment of 24.56789 gives 23.56789 and then 23.5678. Part length stays
                    ' fixed at 96 for every bracket.
                    CutLength = currentC.CompLength - 1
                    CutLength = SharedLibrary.MathHelpers.Round(CutLength, 0.0001, GeneralMath.RoundDirection.Down)
                    ' CreatePartGeoBOM_CreatePart cleared BCI after the glazing bead, so these are
                    ' the bracket's only entries.
                    BCI.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    BCI.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CutLength))
                    BCI.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length (Rounded)", CutLength))
                    BCI.Add(New CommonLibrary.MultilevelBomInstruction("Part Class", "Vinyl Component"))
                    BCI.Add(New CommonLibrary.MultilevelBomInstruction("Part Length", partlength))
                    BCI.Add(New CommonLibrary.MultilevelBomInstruction("Part Type", materialdesc))
                    BCI.Add(New CommonLibrary.MultilevelBomInstruction("Profile", extrusionProfile))
                    BCI.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    'CREATE THE PART HERE 
                    CreatePartByLookup(bracketAssembly, "Vinyl Component", extrusionProfile, extrusionProfile, partdesc, 1, "", materialdesc, WorkNumber, BCI, Nothing)

                Next i_

                '-----------------------------------------------------------------------------
                'IF THERE IS A WOOD MATERIAL THEN ADD THE BIG EIGHT SCHEDULE WITH FINISHED CUT STOCK PARTS
                '-----------------------------------------------------------------------------
                Dim comp_desc As String = ""
                ' The wood-part helpers run once for each part of class Wood Part found directly
                ' in PanelAssembly.Parts, and comp_desc keeps the description of the last such
                ' part; with none, both helpers are skipped and comp_desc stays empty.
                For Each p As MultilevelBomPart In PanelAssembly.Parts
                    If GetInstructionValues(p.Instructions.Item("Part Class")) = "Wood Part" Then
                        FSC_ChangeAllSpeciesInstructionValues(Common)
                        AddFinishedCutstockLumberAssembliesAndParts(Common, win, PanelAssembly)
                        comp_desc = p.Description
                    End If
                Next

                ' Enumerating PanelAssembly gives its sub-assemblies. The route code and the 1222W
                ' assembly instruction are set inside the part loop, so a sub-assembly with no
                ' parts gets neither.
                For Each P As CommonLibrary.MultilevelBom In PanelAssembly

                    For Each part1 As CommonLibrary.MultilevelBomPart In P.Parts
                        If GetInstructionValues(part1.Instructions.Item("Part Class")) = "Vinyl Component" Then
                            Dim pl As New CommonLibrary.MultilevelBomPartList
                            pl.Add(part1)
                            ' The lookup takes a list, so each vinyl part is wrapped in a one-item
                            ' list of its own.
                            LookupTrackpointValue_LinealPurchasedPartID(Common, pl)

                            ' Vinyl parts whose description contains Wood Panel Bracket get the 80
                            ' group, unless they already carry a 1222W instruction.
                            If Not part1.Instructions.Contains("1222W - Swing Door Panel Assembly") AndAlso _
                                part1.Description.Contains("Wood Panel Bracket") Then
                                AddNewPartInstruction(part1, "1222W - Swing Door Panel Assembly", "80 - Weatherstrip/Vinyl/PVC")

                            End If
                        End If
                        ' Wood parts without a 1222W instruction are grouped by description:
                        ' Raised Panel gives 40 and Glazing Bead gives 50, and any other wood part
                        ' gets no group.
                        If GetInstructionValues(part1.Instructions.Item("Part Class")) = "Wood Part" AndAlso _
                            Not part1.Instructions.Contains("1222W - Swing Door Panel Assembly") Then

                            If part1.Description.Contains("Raised Panel") Then
                                AddNewPartInstruction(part1, "1222W - Swing Door Panel Assembly", "40 - Wood Panels")
                            End If
                            If part1.Description.Contains("Glazing Bead") Then
                                AddNewPartInstruction(part1, "1222W - Swing Door Panel Assembly", "50 - Glazing Bead")
                            End If
                        End If

                        'add a routing for the parent assembly
                        If Not BOM_CheckRouteCodeExist(P, "Bradedor Swing Door Assembly") Then
                            ' The existence check keeps a single Bradedor route per sub-assembly
                            ' even though this runs once per part.
                            BOM_AddRouteCodes(P.Routing, "Bradedor Swing Door Assembly", 91, 0, 0)
                        End If

                        'Add dw instruction to parent assembly
                        If P.Instructions.Item("1222W - Swing Door Panel Assembly") Is Nothing Then
                            ' Each sub-assembly gets comp_desc, the last wood part's description,
                            ' once; the Nothing test stops repeats on later parts.
                            AddNewAssembyInstruction(P, "1222W - Swing Door Panel Assembly", comp_desc)
                        End If
                    Next

                Next

                '-----------------------------------------------------------------------------
                'FILTER THE BOM FOR ANY DUPLICATE M2M ASSEMBLIES
                '-----------------------------------------------------------------------------
                AFilterBOMAssemblies(PanelAssembly)

                '-----------------------------------------------------------------------------
                'ADD LEAD TIME INSTRUCTIONS TO ASSEMBLIES
                '-----------------------------------------------------------------------------
                Dim leadTimeArgs() As Object = {Common, Common.Windows.Item(0), PanelAssembly, Nothing}
                ' One argument array is reused; only its fourth slot changes, to each routing's
                ' Description, before the named call.
                For Each routing As Workstation In PanelAssembly.Routing
                    leadTimeArgs(3) = routing.Description
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddLeadTimeRoutingInstructionsToAssemblies", leadTimeArgs)
                    ' When both instructions exist, the Leadtime entry named after the routing's
                    ' Name (Leadtime Saw for a routing named Saw) takes the Part Lead Time (Days)
                    ' value; otherwise nothing is copied.
                    If PanelAssembly.Instructions.Item("Part Lead Time (Days)") IsNot Nothing AndAlso PanelAssembly.Instructions.Item("Leadtime " & routing.Name) IsNot Nothing Then
                        PanelAssembly.Instructions.Item("Leadtime " & routing.Name).Value = PanelAssembly.Instructions.Item("Part Lead Time (Days)").Value
                    End If
                Next

            End If

#End Region

#Region " Component Parts "

            '-----------------------------------------------------------------------------
            'DO COMPONENT PARTS FOR THE WINDOW
            '-----------------------------------------------------------------------------
            If PanelAssembly.Count <> 0 Then
                ' PanelAssembly.Count counts its sub-assemblies, so this block runs once aluminum,
                ' bracket or other sub-assemblies have been added, whether or not segments were
                ' found.
                Dim CommonAndWindowAssembly As CommonLibrary.MultilevelBom = PanelAssembly.Item(0)
                ' The lead time pass repeats here with the same arguments and copy rule, so when
                ' segments existed, PanelAssembly's routings go through it twice.
                Dim leadTimeArgs() As Object = {Common, Common.Windows.Item(0), PanelAssembly, Nothing}
                For Each routing As Workstation In PanelAssembly.Routing
                    leadTimeArgs(3) = routing.Description
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddLeadTimeRoutingInstructionsToAssemblies", leadTimeArgs)
                    If PanelAssembly.Instructions.Item("Part Lead Time (Days)") IsNot Nothing AndAlso PanelAssembly.Instructions.Item("Leadtime " & routing.Name) IsNot Nothing Then
                        PanelAssembly.Instructions.Item("Leadtime " & routing.Name).Value = PanelAssembly.Instructions.Item("Part Lead Time (Days)").Value
                    End If
                Next

                ' Makes PanelAssembly carry Destination set to EXTERIOR DOOR ASSEMBLY: an existing
                ' entry is overwritten, and otherwise one is added.
                If ( ( PanelAssembly.Instructions.Item("Destination") Is Nothing ) ) = False Then
                    PanelAssembly.Instructions.Item("Destination").Value = "EXTERIOR DOOR ASSEMBLY"
                Else
                    AddNewAssembyInstruction(PanelAssembly, "Destination", "EXTERIOR DOOR ASSEMBLY")
                End If

                'add the shipping label
                AddNewAssembyInstruction(CommonAssembly, "1016W - Shipping Label", "Loose Components Parts")

                'ADD THE COMPONENT PART HERE
                AddComponentPartPackagingScheduleAndRoutings(Common, Common)

                ' Runs after the component-part packaging, schedule and routing step, with Common
                ' as its only argument.
                LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddBradedorWarehouseScheduleAndReportInstruction", New Object() {Common})

            End If

        End If

#End Region

#Region " Common Instructions "

        ' From here on the steps run whether or not a window was found; this named call comes
        ' after all sub-assemblies have been built.
        LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddRoutingsAndInstructions_AfterSubAssembliesCreated", New Object() {Common})

        '-----------------------------------------------------------------------------
        'ADD THIS FOR THE CUTTER COMPONENT
        '-----------------------------------------------------------------------------
        AddNewAssembyInstruction(CommonAssembly, "Work Order Type", "Panel Insert")
        '-----------------------------------------------------------------------------
        'ADD WORK ORDER TYPE AND DESCRIPTION
        '-----------------------------------------------------------------------------
        WorkOrderDescriptions(Common, Common)

        '-----------------------------------------------------------------------------
        'SORT THE ASSEMBLY INSTRUCTIONS
        '-----------------------------------------------------------------------------
        If Common.MultiLevelBOM.Count > 0 Then
            ' Only the first entry of Common.MultiLevelBOM is sorted here; later entries are left
            ' as they are.
            SortAssemblyInstructions(Common, Common.MultiLevelBOM.Item(0))
        End If
        ' The window BOM is sorted only when a window is present.
        If win IsNot Nothing AndAlso Common.Windows(0).MultiLevelBOM.Count > 0 Then
            'call it for each window that has a bom
            SortAssemblyInstructions(Common, Common.Windows(0).MultiLevelBOM.Item(0))
            ' After the window's top assembly, each of its child assemblies is sorted too, and
            ' every part's instruction list is sorted through its own Sort method.
            For Each windowParentAssy As CommonLibrary.MultilevelBom In Common.Windows(0).MultiLevelBOM.Item(0)
                SortAssemblyInstructions(Common, windowParentAssy)
                For Each windowParentPart As CommonLibrary.MultilevelBomPart In windowParentAssy.Parts
                    windowParentPart.Instructions.Sort()
                Next
            Next
        End If

#End Region

    End Sub

End Class
