' Builds the bill-of-materials content of one fiberglass door panel assembly. It reads configured
' answers from the window and its parent wrapping, then appends parts and instructions to the
' given panel assembly. An exterior door in a corner section gets only a single corner-section
' part. Every other panel gets purchased panel, dentil shelf, glass and saddle parts as the
' CSSharedFunctions predicates allow, then sill filler, weatherstrip, bumper, sweep, astragal and
' drip parts chosen from operation, sill type, hinging and panel position. Purchased parts are
' added directly, the astragal cover goes through AddPartsAndInstructions, and the lookup parts
' share one instruction list, except the corner-section part, which gets an empty list.
Option Explicit On
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.CommonConstants

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' The panel assembly's name is compared with "Panel 2" to "Panel 4" for the position tables
    ''' further down, and its "Panel Species" and "Interior Species" instructions are read back from
    ''' it later.
    ''' </summary>
    Private Sub CreateBOMParts_FiberglassDoorPanels(ByVal oWindow As AWindow, ByVal oPanelAssembly As MultilevelBom)
        Dim boolIsCGIDoor As Boolean
        Dim fltGlassWidth As Single
        Dim fltGlassHeight As Single
        Dim fltNumberOfPanelGlass As Single
        Dim strInteriorFinish As String
        Dim strGlassSize As String
        Dim strExteriorFinish As String
        Dim strPanelLabel As String
        strPanelLabel = oPanelAssembly.Name
        ' The assembly's own name is recorded as the panel label instruction before any part is
        ' added.
        Me.AddNewAssembyInstruction(oPanelAssembly, "Panel Label", strPanelLabel)
        ' The glass count drives both the purchased-glass loop and the saddle loop below; a count
        ' of 0 skips both of them.
        fltNumberOfPanelGlass = GetNumberOfGlassForFiberglassPanel(oWindow)

        'Look up door panel style

        Dim strLookupKey As String
        ' The back-end panel style value is only checked for the case-sensitive substring
        ' "Custom", which swaps the purchased panel, glass and saddle parts to their custom IDs.
        strLookupKey = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")

        ' Interior and exterior ColorFinish values are used separately on the saddle pieces and
        ' joined as "interior/exterior" for the panel color, e.g. "White" and "Black" give
        ' "White/Black".
        strInteriorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Panel", "Interior", True).ColorFinish
        strExteriorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Panel", "Exterior", True).ColorFinish
        Dim strPanelFinish As String = strInteriorFinish & "/" & strExteriorFinish

        ' The CGI flag changes the saddle profile and allowance, the sill weatherstrip, and the
        ' outswing bumper and panel weatherstrip part numbers below.
        boolIsCGIDoor = CSSharedFunctions.CC_IsCGImyQ(oWindow)

        ' Size text such as 24 1/2" x 36" has its inch marks removed on the next line, leaving "24
        ' 1/2 x 36" for the parsing below.
        strGlassSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Size", False, "")
        strGlassSize = Replace(strGlassSize, """", "")
        ' Width and height stay 0 when the size text has no " x " separator, and the saddle sizing
        ' falls back on these zeros when the window has no glass objects.
        fltGlassWidth = 0
        fltGlassHeight = 0

        If strGlassSize.Contains(" x ") Then
            'Get Glass Width/Height
            Dim aryszGlass() As String
            ' Limiting the split to two pieces keeps everything after the first " x " in the
            ' height text, so "24 1/2 x 36" gives "24 1/2" and "36".
            aryszGlass = Split(strGlassSize, " x ", 2)
            'Get Glass Width
            Dim aryszGlassWidth() As String
            ' The width side is split on spaces so that a mixed number arrives as a whole-number
            ' token and a fraction token.
            aryszGlassWidth = Split(aryszGlass(0), " ")
            If aryszGlassWidth.Length > 0 Then
                Dim szGlassWidthUnitsDigit As String
                ' The last token is taken first; for "24 1/2" that is "1/2".
                szGlassWidthUnitsDigit = aryszGlassWidth(aryszGlassWidth.Length - 1)
                If aryszGlassWidth.Length > 1 Then
                    Dim szGlassWidthTensDigit As String
                    szGlassWidthTensDigit = aryszGlassWidth(aryszGlassWidth.Length - 2)
                    ' The token before it is joined back only when it is numeric or Frac2Num
                    ' yields more than zero, so "24" and "1/2" become "24 1/2"; a leading word
                    ' failing both tests is dropped and only the last token is converted.
                    If IsNumeric(szGlassWidthTensDigit) OrElse CommonConstants.Frac2Num(szGlassWidthTensDigit) > 0 Then szGlassWidthUnitsDigit = szGlassWidthTensDigit & " " & szGlassWidthUnitsDigit
                End If
                ' A single token such as "30" reaches Frac2Num unchanged, and its result becomes
                ' the width.
                fltGlassWidth = CommonConstants.Frac2Num(szGlassWidthUnitsDigit)

            End If
            'Get Glass Height
            fltGlassHeight = CommonConstants.Frac2Num(aryszGlass(1))
        End If

        ' Both predicates are evaluated because And does not short-circuit; only an exterior door
        ' that is also a corner section takes the Else branch at the end and skips everything
        ' below.
        Dim bfc As Boolean = CSSharedFunctions.CC_IsExteriorDoor(oWindow) And CSSharedFunctions.CC_IsCornerSection(oWindow)


        If bfc = False Then

            ' Create Door Components
            If CSSharedFunctions.CC_CreateDoorPanel_BradedorSupply(oWindow) = True Then
                ' Each purchased part is created with quantity 1 and flagged as special order.
                Dim oPart As New MultilevelBomPart("DoorPanel-BradedorSupply", 1)
                ' A custom panel style keeps the same description but switches the part ID before
                ' the part is added.
                If strLookupKey.Contains("Custom") = True Then
                    oPart.ID = "CustomDoorPanel-BradedorSupply"
                End If
                oPart.Description = "Purchased Door Panel"
                oPart.SpecialOrder = True
                Me.AddNewPartInstruction(oPart, "Part Type", "Door Panel")
                Me.AddNewPartInstruction(oPart, "Species Orientation", "Both Interior/Exterior")
                ' Color carries the combined interior/exterior finish built above.
                Me.AddNewPartInstruction(oPart, "Color", strPanelFinish)

                oPanelAssembly.Parts.Add(oPart)
            End If

            ' The dentil shelf gets no custom ID switch and no color instruction, unlike the panel
            ' and glass parts.
            If CSSharedFunctions.CC_CreateDentilShelf_BradedorSupply(oWindow) = True Then
                Dim oPart As New MultilevelBomPart("DentilShelf-BradedorSupply", 1)
                oPart.Description = "Purchased Dentil Shelf"
                oPart.SpecialOrder = True
                Me.AddNewPartInstruction(oPart, "Part Type", "Dentil Shelf")
                oPanelAssembly.Parts.Add(oPart)
            End If

            ' One purchased glass part is created per panel glass, each carrying the parsed glass
            ' width and height, so a panel with 2 glass gets two identical parts.
            If CSSharedFunctions.CC_CreateDoorGlass_BradedorSupply(oWindow) = True Then
                Dim intSequence As Integer = 0
                Do While intSequence <> fltNumberOfPanelGlass
                    Dim oPart As New MultilevelBomPart("DoorGlass-BradedorSupply", 1)
                    If strLookupKey.Contains("Custom") = True Then
                        oPart.ID = "CustomDoorGlass-BradedorSupply"
                    End If
                    oPart.Description = "Purchased Door Glass"
                    oPart.SpecialOrder = True
                    oPanelAssembly.Parts.Add(oPart)
                    intSequence = intSequence + 1
                    Me.AddNewPartInstruction(oPart, "Actual Glass Width", fltGlassWidth)
                    Me.AddNewPartInstruction(oPart, "Actual Glass Height", fltGlassHeight)


                    ' This guard ends the loop once the counter reaches or passes the count, so a
                    ' count of 1.5 stops after two parts.
                    If intSequence >= fltNumberOfPanelGlass Then Exit Do
                Loop

            End If


            'Create Saddle

            Dim strSaddleSpecies As String
            Dim fltSaddleWidth As Single
            Dim fltSaddleHeight As Single
            Dim strSaddleSize As String

            ' This list receives the Cut Length, species, color and finish instructions for the
            ' saddle, sill, weatherstrip, astragal weatherstrip and drip parts, and the same list
            ' object is handed to each CreatePartByLookup call below.
            Dim instructionList As New MultilevelBomInstructionList

            Dim strPartNumber As String
            Dim strSelectedDoorSill As String
            Dim strSelectedFinishType As String
            Dim strStandardColor As String
            Dim strInteriorSpecies As String
            Dim strPanelThickness As String
            Dim strPanelMaterial As String
            Dim strOperation As String
            Dim strPanelHinging As String
            Dim strWeatherstripColor As String
            Dim strPanelPosition As Object
            Dim strPanelGrain As String
            Dim strSaddleLookupCode As String
            Dim dblSaddleHeight As Single
            Dim strPanelMargin As String
            Dim strExteriorSaddleFinish As String
            Dim ProductSequenceCode As String
            Dim fltPanelOSMWidth As Single
            Dim fltPanelOSMHeight As Single
            Dim fltTransomOSMWidth As Single
            Dim boolIsSash As Boolean
            Dim sashFinishatt As CSSharedFunctions.MilenixSpeciesFinishColorInfo
            Dim strColorAbbreviation As String
            Dim strColorCode As String
            Dim strColor_QA As String
            Dim strCurrentlySelectedBronzeColor As String
            Dim strCurrentlySelectedFinishColor As String
            Dim strCurrentPanelHinging As String
            Dim strSlabLookupCode As String
            Dim strWeatherstripPartNumber As String
            Dim oPart16 As MultilevelBomPart
            Dim strAstragalColor As String
            Dim strPanelStyleAndAstragalEndprofile As String

            'Create the Saddle Parts.
            If CSSharedFunctions.CC_CreateDoorSaddle_BradedorSupply(oWindow) = True Then
                'Look up the saddle material from spec
                Dim strSaddleMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Saddle Material", True, "")
                ' The saddle loop runs once per panel glass; a Plastic saddle material produces
                ' one purchased saddle and leaves the loop on the first pass, so it is not
                ' multiplied by the glass count.
                Dim i1 As Integer = 0
                While i1 <> fltNumberOfPanelGlass

                    If strSaddleMaterial = "Plastic" Then
                        Dim oPart11 As New MultilevelBomPart("DoorSaddle-BradedorSupply", 1)
                        If strLookupKey.Contains("Custom") = True Then
                            oPart11.ID = "CustomDoorSaddle-BradedorSupply"
                        End If
                        oPart11.Description = "Purchased Door Saddle"
                        oPart11.SpecialOrder = True
                        oPanelAssembly.Parts.Add(oPart11)
                        Me.AddNewPartInstruction(oPart11, "Component Part Name", "Saddle Only")

                        ' Leaving here skips the four wood saddle pieces for plastic saddles.
                        Exit While
                    End If

                    'Determine Saddle Dimensions
                    'Standard Saddle Size Rough Dimensions
                    '    Width + 6
                    '    Height + 6
                    'CGI Saddle Size Rough Dimensions
                    '    Width + 1-3/4
                    '    Height + 1-3/4

                    fltSaddleWidth = oWindow.Width
                    fltSaddleHeight = oWindow.Height
                    ' Saddle sizes come from the first glass object when the window has one,
                    ' otherwise from the parsed size; every pass reads glass(0), and a 20 x 30
                    ' glass gives standard pieces of 26 by 36.
                    If oWindow.glass.Count > 0 Then
                        fltSaddleWidth = oWindow.glass(0).Width + 6
                        fltSaddleHeight = oWindow.glass(0).Height + 6
                    Else
                        fltSaddleWidth = fltGlassWidth + 6
                        fltSaddleHeight = fltGlassHeight + 6

                    End If

                    ' Profile 1634 with a 6 inch allowance is the standard saddle; a CGI door
                    ' switches to profile 1840 and a 1.75 allowance, so the same 20 x 30 glass
                    ' gives 21.75 by 31.75.
                    strSaddleSize = "1634"
                    If boolIsCGIDoor = True Then
                        strSaddleSize = "1840"
                        If oWindow.glass.Count > 0 Then
                            fltSaddleWidth = oWindow.glass(0).Width + 1.75
                            fltSaddleHeight = oWindow.glass(0).Height + 1.75
                        Else
                            fltSaddleWidth = fltGlassWidth + 1.75
                            fltSaddleHeight = fltGlassHeight + 1.75


                        End If
                    End If

                    'Saddle Horizontal Interior
                    instructionList.Add(New MultilevelBomInstruction("Cut Length", fltSaddleWidth))
                    instructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                    instructionList.Add(New MultilevelBomInstruction("Interior Species", strSaddleMaterial))
                    instructionList.Add(New MultilevelBomInstruction("Exterior Species", strSaddleMaterial))
                    instructionList.Add(New MultilevelBomInstruction("Color", strInteriorFinish))
                    instructionList.Add(New MultilevelBomInstruction("Component Part Name", "Saddle Only"))
                    ' Each saddle piece is looked up on the same profile with quantity 2 and the
                    ' saddle material as both species; interior pieces take the interior finish
                    ' and the exterior pieces below take the exterior finish.
                    CreatePartByLookup(oPanelAssembly, "Wood Part", strSaddleSize, strSaddleSize, "Saddle Interior Horizontal " & strSaddleMaterial, 2, "", "Saddle", "", instructionList, Nothing)
                    'Saddle Vertical Interior
                    instructionList.Add(New MultilevelBomInstruction("Cut Length", fltSaddleHeight))
                    instructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                    instructionList.Add(New MultilevelBomInstruction("Interior Species", strSaddleMaterial))
                    instructionList.Add(New MultilevelBomInstruction("Exterior Species", strSaddleMaterial))
                    instructionList.Add(New MultilevelBomInstruction("Color", strInteriorFinish))
                    instructionList.Add(New MultilevelBomInstruction("Component Part Name", "Saddle Only"))

                    ' Vertical pieces use the saddle height as cut length, horizontal pieces the
                    ' width.
                    CreatePartByLookup(oPanelAssembly, "Wood Part", strSaddleSize, strSaddleSize, "Saddle Interior Vertical " & strSaddleMaterial, 2, "", "Saddle", "", instructionList, Nothing)

                    'Saddle Horizontal Exterior
                    instructionList.Add(New MultilevelBomInstruction("Cut Length", fltSaddleWidth))
                    instructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                    instructionList.Add(New MultilevelBomInstruction("Interior Species", strSaddleMaterial))
                    instructionList.Add(New MultilevelBomInstruction("Exterior Species", strSaddleMaterial))
                    instructionList.Add(New MultilevelBomInstruction("Color", strExteriorFinish))
                    instructionList.Add(New MultilevelBomInstruction("Component Part Name", "Saddle Only"))

                    CreatePartByLookup(oPanelAssembly, "Wood Part", strSaddleSize, strSaddleSize, "Saddle Exterior Horizontal " & strSaddleMaterial, 2, "", "Saddle", "", instructionList, Nothing)

                    'Saddle Vertical Exterior
                    instructionList.Add(New MultilevelBomInstruction("Cut Length", fltSaddleHeight))
                    instructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                    instructionList.Add(New MultilevelBomInstruction("Interior Species", strSaddleMaterial))
                    instructionList.Add(New MultilevelBomInstruction("Exterior Species", strSaddleMaterial))
                    instructionList.Add(New MultilevelBomInstruction("Color", strExteriorFinish))
                    instructionList.Add(New MultilevelBomInstruction("Component Part Name", "Saddle Only"))

                    CreatePartByLookup(oPanelAssembly, "Wood Part", strSaddleSize, strSaddleSize, "Saddle Exterior Vertical " & strSaddleMaterial, 2, "", "Saddle", "", instructionList, Nothing)

                    ' Each pass adds four lookups of quantity 2, so a panel with 2 glass gets
                    ' eight saddle lookups.
                    i1 += 1
                End While
            End If

            ' The product sequence code and the OSM width and height come from named custom
            ' calculations on the window's parent; every cut length after this point is derived
            ' from these two OSM values.
            ProductSequenceCode = CSSharedFunctions.CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)

            fltPanelOSMWidth = CSSharedFunctions.CustomValue("CalculateSashOSMWidth", oWindow.ParentCommon, oWindow)
            fltPanelOSMHeight = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", oWindow.ParentCommon, oWindow)

            strOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "")
            ' Sill type and sill color are answers on the parent wrapping, not on the window; the
            ' sill color is split into a color and a finish type for the aluminum parts.
            strSelectedDoorSill = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
            strSelectedFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill Color", True, "")
            strStandardColor = GetDoorSillColor_Color(strSelectedFinishType)
            strExteriorSaddleFinish = GetDoorSillColor_FinishType(strSelectedFinishType)

            strWeatherstripColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Weatherstrip Color", True, "")

            'PanelStyle is usually the same as the Astragal END PROFILE
            strPanelStyleAndAstragalEndprofile = GetInstructionValues(oPanelAssembly.Instructions.Item("Panel Species"))


            strInteriorSpecies = GetInstructionValues(oPanelAssembly.Instructions.Item("Interior Species")) 'this may not be the correct interior species for saddle material color
            ' Panel thickness text is compared literally with 2 1/4 plus an inch mark to pick the
            ' thicker-panel part numbers below.
            strPanelThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True, "")

            strPanelMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")

            ' A grain other than empty or Smooth replaces the species read from the assembly, with
            ' Fir expanded to "Vertical Grain Fir"; this species only feeds the saddle species
            ' below.
            strPanelGrain = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Grain", True, "")

            If strPanelGrain <> "" And strPanelGrain <> "Smooth" Then
                strInteriorSpecies = strPanelGrain
                If strPanelGrain = "Fir" Then strInteriorSpecies = "Vertical Grain Fir"
            End If

            strPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")

            ' dblSaddleHeight holds the "Number of Panels Wide" layout answer from the parent
            ' windowset and stays 0 when there is no windowset or no such question.
            dblSaddleHeight = 0
            If Not (oWindow.ParentWindowset Is Nothing) AndAlso Not (oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing) Then
                dblSaddleHeight = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If

            ' With 2 wide, Panel 2 is Right; with 3 wide, Panel 2 is Center and Panel 3 Right;
            ' with 4 wide, Panels 2, 3 and 4 are Left Center, Right Center and Right; Panel 1 and
            ' any other combination stay Left.
            strPanelPosition = "Left"
            If oPanelAssembly.Name = "Panel 2" And dblSaddleHeight = 2 Then strPanelPosition = "Right"
            If oPanelAssembly.Name = "Panel 2" And dblSaddleHeight = 3 Then strPanelPosition = "Center"
            If oPanelAssembly.Name = "Panel 2" And dblSaddleHeight = 4 Then strPanelPosition = "Left Center"
            If oPanelAssembly.Name = "Panel 3" And dblSaddleHeight = 3 Then strPanelPosition = "Right"
            If oPanelAssembly.Name = "Panel 3" And dblSaddleHeight = 4 Then strPanelPosition = "Right Center"
            If oPanelAssembly.Name = "Panel 4" And dblSaddleHeight = 4 Then strPanelPosition = "Right"


            ' The lookup combines hinging, position and operation; the branches below only test
            ' its result for "Stationary" and "Inactive".
            strSaddleLookupCode = CommonConstants.PK_LookupAttribute(oWindow, "287", strPanelHinging, strPanelPosition, strOperation)


            fltTransomOSMWidth = 0

            strPartNumber = ""


            ' The saddle species defaults to the interior species but becomes Oak for fir, pine,
            ' oak or empty species, or when the sill name contains Oak; "Vertical Grain Fir" gives
            ' Oak, "Cherry" stays Cherry.
            strSaddleSpecies = strInteriorSpecies

            If (strInteriorSpecies.Contains("Fir") = True Or strInteriorSpecies.Contains("Pine") = True _
            Or strInteriorSpecies = "Oak" Or strSelectedDoorSill.Contains("Oak") = True Or strInteriorSpecies = "") Then strSaddleSpecies = "Oak"

            ' Only Inswing and Outswing operations add sill-side parts; any other operation goes
            ' straight to the door drip check.
            If strOperation = "Inswing" Then
                ' A stationary panel or SDLT hinging on an inswing door with a sill gets a wood
                ' sill filler whose profile and length allowance depend on the sill type.
                If (strSaddleLookupCode = "Stationary" Or strPanelHinging = "SDLT") And strSelectedDoorSill <> "No Sill" Then
                    'Sill Filler
                    If strSelectedDoorSill.StartsWith("Aluminum") Then
                        strPartNumber = "2767"
                        ' Aluminum sills add 0.203125 to the OSM width, so an OSM width of 35.5
                        ' gives a 35.703125 filler.
                        fltTransomOSMWidth = fltPanelOSMWidth + 0.203125
                    ElseIf strSelectedDoorSill.Contains("Adjustable") Then
                        ' Adjustable sills and the thermal-break ADA sill add 0.0625; edge-glue
                        ' and custom species wood sills use the OSM width as is, with a 2 1/4 inch
                        ' panel switching that profile to 2531.
                        strPartNumber = "2863"
                        fltTransomOSMWidth = fltPanelOSMWidth + 0.0625
                    ElseIf strSelectedDoorSill.Contains("Edge Glue") Or strSelectedDoorSill = "Custom Species Wood Sill" Then
                        strPartNumber = "2691"
                        If strPanelThickness = "2 1/4""" Then strPartNumber = "2531"
                        fltTransomOSMWidth = fltPanelOSMWidth
                    ElseIf strSelectedDoorSill = "ADA-compliant w/ Thermal Break" Then
                        strPartNumber = "2616"
                        fltTransomOSMWidth = fltPanelOSMWidth + 0.0625
                    End If

                    instructionList.Add(New MultilevelBomInstruction("Species", strSaddleSpecies))
                    instructionList.Add(New MultilevelBomInstruction("Color", strInteriorFinish))
                    instructionList.Add(New MultilevelBomInstruction("Cut Length", fltTransomOSMWidth))
                    CreatePartByLookup(oPanelAssembly, "Wood Part", strPartNumber, strPartNumber, "Stationary Panel Sill Filler", 1.0F, strInteriorFinish, "Sill Filler", ProductSequenceCode, instructionList, Nothing)

                    ' Only an aluminum sill adds a panel weatherstrip to the stationary inswing
                    ' panel, cut to the bare OSM width.
                    If strSelectedDoorSill.StartsWith("Aluminum") Then
                        strPartNumber = "B5049"
                        fltTransomOSMWidth = fltPanelOSMWidth
                        instructionList.Add(New MultilevelBomInstruction("Cut Length", fltTransomOSMWidth))
                        Dim strPanelWeatherstripColor As String = strWeatherstripColor
                        CreatePartByLookup(oPanelAssembly, "Weatherstrip", strPartNumber, strPartNumber, "Panel Weatherstrip", 1.0F, strPanelWeatherstripColor, "Panel Weatherstrip", ProductSequenceCode, instructionList, Nothing)
                    End If

                ElseIf strSelectedDoorSill.StartsWith("Aluminum") Or strSelectedDoorSill.Contains("Adjustable") Then
                    ' A non-stationary inswing panel on an aluminum or adjustable sill gets a sill
                    ' weatherstrip; CGI doors use B5184 in Bronze.
                    Dim strSillWeatherstripColor As String = strWeatherstripColor
                    If Not boolIsCGIDoor Then
                        strPartNumber = "B5201"
                    Else
                        strPartNumber = "B5184"
                        strSillWeatherstripColor = "Bronze"
                    End If
                    ' A 2 1/4 inch panel overrides the part with B5202, for CGI doors too, and
                    ' turns a Black weatherstrip color into Rustic.
                    If strPanelThickness = "2 1/4""" Then
                        strPartNumber = "B5202"
                        If strWeatherstripColor = "Black" Then strSillWeatherstripColor = "Rustic"
                    End If
                    fltTransomOSMWidth = fltPanelOSMWidth
                    ' An inactive panel adds 0.6875 to the OSM width, so 35.5 becomes 36.1875; the
                    ' same allowance is applied to the inactive-panel bumpers, weatherstrips and
                    ' sweeps below.
                    If strSaddleLookupCode = "Inactive" Then fltTransomOSMWidth = fltPanelOSMWidth + 0.6875
                    instructionList.Add(New MultilevelBomInstruction("Cut Length", fltTransomOSMWidth))
                    CreatePartByLookup(oPanelAssembly, "Weatherstrip", strPartNumber, strPartNumber, "Sill Weatherstrip", 1.0F, strSillWeatherstripColor, "Sill Weatherstrip", ProductSequenceCode, instructionList, Nothing)

                ElseIf strSelectedDoorSill.Contains("Edge Glue") Or strSelectedDoorSill = "Custom Species Wood Sill" Or strSelectedDoorSill = "ADA-compliant w/ Thermal Break" Then
                    'Panel Bumper
                    strPartNumber = "B5025"
                    ' On wood sills and the thermal-break ADA sill, a non-stationary inswing panel
                    ' gets a bumper, a weatherstrip and a sweep, each cut to the same adjusted
                    ' width.
                    fltTransomOSMWidth = fltPanelOSMWidth
                    If strSaddleLookupCode = "Inactive" Then fltTransomOSMWidth = fltPanelOSMWidth + 0.6875
                    instructionList.Add(New MultilevelBomInstruction("Cut Length", fltTransomOSMWidth))
                    CreatePartByLookup(oPanelAssembly, "Vinyl Component", strPartNumber, strPartNumber, "Panel Bumper", 1.0F, "", "Panel Bumper", ProductSequenceCode, instructionList, Nothing)

                    'Panel Weatherstrip
                    strPartNumber = "B5049"
                    fltTransomOSMWidth = fltPanelOSMWidth
                    If strSaddleLookupCode = "Inactive" Then fltTransomOSMWidth = fltPanelOSMWidth + 0.6875
                    instructionList.Add(New MultilevelBomInstruction("Cut Length", fltTransomOSMWidth))
                    Dim strPanelWeatherstripColor As String = strWeatherstripColor
                    CreatePartByLookup(oPanelAssembly, "Weatherstrip", strPartNumber, strPartNumber, "Panel Weatherstrip", 1.0F, strPanelWeatherstripColor, "Panel Weatherstrip", ProductSequenceCode, instructionList, Nothing)

                    'Panel Sweep
                    strPartNumber = "B5035"
                    fltTransomOSMWidth = fltPanelOSMWidth
                    If strSaddleLookupCode = "Inactive" Then fltTransomOSMWidth = fltPanelOSMWidth + 0.6875
                    instructionList.Add(New MultilevelBomInstruction("Cut Length", fltTransomOSMWidth))
                    CreatePartByLookup(oPanelAssembly, "Weatherstrip", strPartNumber, strPartNumber, "Panel Sweep", 1.0F, "", "Panel Sweep", ProductSequenceCode, instructionList, Nothing)
                End If

            ElseIf strOperation = "Outswing" Then
                ' Outswing stationary or SDLT panels on either ADA sill get a wood filler, 2800
                ' for 2 1/4 inch panels, plus an aluminum exterior trim in the sill color and
                ' finish.
                If (strSaddleLookupCode = "Stationary" Or strPanelHinging = "SDLT") And (strSelectedDoorSill = "ADA-compliant w/ Thermal Break" Or strSelectedDoorSill = "ADA-compliant w/o Thermal Break") Then
                    'Sill Filler
                    strPartNumber = "2635"
                    If strPanelThickness = "2 1/4""" Then strPartNumber = "2800"
                    fltTransomOSMWidth = fltPanelOSMWidth
                    instructionList.Add(New MultilevelBomInstruction("Cut Length", fltTransomOSMWidth))
                    ' The filler also carries the panel species read from the assembly, the saddle
                    ' species as interior species and "-" as exterior species.
                    instructionList.Add(New MultilevelBomInstruction("Panel Species", strPanelStyleAndAstragalEndprofile))
                    instructionList.Add(New MultilevelBomInstruction("Interior Species", strSaddleSpecies))
                    instructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                    instructionList.Add(New MultilevelBomInstruction("Color", strInteriorFinish))
                    CreatePartByLookup(oPanelAssembly, "Wood Part", strPartNumber, strPartNumber, "Stationary Panel Sill Filler", 1.0F, strInteriorFinish, "Stationary Panel Sill Filler", ProductSequenceCode, instructionList, Nothing)

                    'Exterior Trim
                    strPartNumber = "B1019"
                    fltTransomOSMWidth = fltPanelOSMWidth
                    instructionList.Add(New MultilevelBomInstruction("Cut Length", fltTransomOSMWidth))
                    instructionList.Add(New MultilevelBomInstruction("Finish Type", strExteriorSaddleFinish))
                    CreatePartByLookup(oPanelAssembly, "Aluminum Extrusion", strPartNumber, strPartNumber, "Exterior Trim", 1.0F, strStandardColor, "Exterior Trim", ProductSequenceCode, instructionList, Nothing)

                ElseIf strSaddleLookupCode = "Stationary" Or strPanelHinging = "SDLT" Then
                    ' Stationary or SDLT outswing panels on any other sill get an aluminum filler
                    ' in the sill color instead.
                    strPartNumber = "BU605"
                    fltTransomOSMWidth = fltPanelOSMWidth
                    instructionList.Add(New MultilevelBomInstruction("Cut Length", fltTransomOSMWidth))
                    instructionList.Add(New MultilevelBomInstruction("Finish Type", strExteriorSaddleFinish))
                    CreatePartByLookup(oPanelAssembly, "Aluminum Extrusion", strPartNumber, strPartNumber, "Stationary Panel Sill Filler", 1.0F, strStandardColor, "Stationary Panel Sill Filler", ProductSequenceCode, instructionList, Nothing)

                Else
                    'Panel Bumper
                    If Not boolIsCGIDoor Then
                        ' Non-stationary outswing panels get a bumper and a panel weatherstrip,
                        ' with CGI doors switching each to its own part number; a sweep is added
                        ' only when the sill name contains ADA.
                        strPartNumber = "B5025"
                    Else
                        strPartNumber = "B5259"
                    End If
                    fltTransomOSMWidth = fltPanelOSMWidth
                    If strSaddleLookupCode = "Inactive" Then fltTransomOSMWidth = fltPanelOSMWidth + 0.6875
                    instructionList.Add(New MultilevelBomInstruction("Cut Length", fltTransomOSMWidth))
                    CreatePartByLookup(oPanelAssembly, "Vinyl Component", strPartNumber, strPartNumber, "Panel Bumper", 1.0F, "", "Panel Bumper", ProductSequenceCode, instructionList, Nothing)

                    'Panel Weatherstrip
                    If Not boolIsCGIDoor Then
                        strPartNumber = "B5049"
                    Else
                        strPartNumber = "B5246"
                    End If
                    fltTransomOSMWidth = fltPanelOSMWidth
                    If strSaddleLookupCode = "Inactive" Then fltTransomOSMWidth = fltPanelOSMWidth + 0.6875
                    instructionList.Add(New MultilevelBomInstruction("Cut Length", fltTransomOSMWidth))
                    Dim strPanelWeatherstripColor As String = strWeatherstripColor
                    CreatePartByLookup(oPanelAssembly, "Weatherstrip", strPartNumber, strPartNumber, "Panel Weatherstrip", 1.0F, strPanelWeatherstripColor, "Panel Weatherstrip", ProductSequenceCode, instructionList, Nothing)

                    'Panel Sweep
                    If strSelectedDoorSill.Contains("ADA") Then
                        strPartNumber = "B5035"
                        fltTransomOSMWidth = fltPanelOSMWidth
                        If strSaddleLookupCode = "Inactive" Then fltTransomOSMWidth = fltPanelOSMWidth + 0.6875
                        instructionList.Add(New MultilevelBomInstruction("Cut Length", fltTransomOSMWidth))
                        CreatePartByLookup(oPanelAssembly, "Weatherstrip", strPartNumber, strPartNumber, "Panel Sweep", 1.0F, "", "Panel Sweep", ProductSequenceCode, instructionList, Nothing)
                    End If

                    ' The astragal margin cover is only produced for these non-stationary outswing
                    ' panels, when the margin cover answer is Yes and the panel counts as the
                    ' sash.
                    strPanelMargin = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Astragal Margin Cover", True, "")

                    ' The sash exterior color, finish and color codes are read once here and
                    ' reused for the cover's color and finish instructions.
                    sashFinishatt = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True)
                    strCurrentlySelectedBronzeColor = sashFinishatt.Color
                    strCurrentlySelectedFinishColor = sashFinishatt.Finish
                    strColorCode = sashFinishatt.ColorCode
                    strColorAbbreviation = sashFinishatt.ColorAbbreviation
                    strColor_QA = sashFinishatt.Color_QA

                    strWeatherstripPartNumber = ""
                    strCurrentPanelHinging = strPanelHinging
                    ' This is the same position table as above with " Slab" appended, fed to a
                    ' separate lookup whose result is compared with L and R.
                    strPanelPosition = "Left Slab"
                    If oPanelAssembly.Name = "Panel 2" And dblSaddleHeight = 2 Then strPanelPosition = "Right Slab"
                    If oPanelAssembly.Name = "Panel 2" And dblSaddleHeight = 3 Then strPanelPosition = "Center Slab"
                    If oPanelAssembly.Name = "Panel 2" And dblSaddleHeight = 4 Then strPanelPosition = "Left Center Slab"
                    If oPanelAssembly.Name = "Panel 3" And dblSaddleHeight = 3 Then strPanelPosition = "Right Slab"
                    If oPanelAssembly.Name = "Panel 3" And dblSaddleHeight = 4 Then strPanelPosition = "Right Center Slab"
                    If oPanelAssembly.Name = "Panel 4" And dblSaddleHeight = 4 Then strPanelPosition = "Right Slab"

                    strSlabLookupCode = CommonConstants.PK_LookupAttribute(oWindow, "202", strCurrentPanelHinging, strPanelPosition, strOperation)


                    boolIsSash = False

                    ' Because And binds tighter than Or, hinging must contain AA or be AL or AR,
                    ' and its last letter must match the slab code; AR with code R counts as the
                    ' sash, AR with code L does not.
                    If (strPanelHinging.Contains("AA") Or strPanelHinging = "AL" Or strPanelHinging = "AR") _
            AndAlso (strPanelHinging.EndsWith("L") And strSlabLookupCode = "L" _
      Or strPanelHinging.EndsWith("R") And strSlabLookupCode = "R") Then boolIsSash = True


                    If strPanelMargin = "Yes" Then
                        If boolIsSash = True Then

                            ' Unfinished, empty or any Primed color becomes Primed; otherwise a
                            ' trailing " K-Kron2" is removed, so "Bronze K-Kron2" becomes
                            ' "Bronze".
                            strAstragalColor = strCurrentlySelectedBronzeColor

                            If strCurrentlySelectedBronzeColor = "Unfinished" Or strCurrentlySelectedBronzeColor = "" Or strCurrentlySelectedBronzeColor.Contains("Primed") = True Then
                                strAstragalColor = "Primed"

                            ElseIf strAstragalColor.EndsWith(" K-Kron2") = True Then
                                strAstragalColor = strAstragalColor.Replace(" K-Kron2", "")
                            End If

                            If strAstragalColor = "Unfinished" Then strAstragalColor = "Primed"

                            If strAstragalColor.Contains("Primed") = True Then strAstragalColor = "Primed"

                            strPartNumber = "B1603"
                            ' The cover is cut as a vertical piece, so its cut length is the panel
                            ' OSM height, not the width.
                            fltTransomOSMWidth = fltPanelOSMHeight

                            AddPartsAndInstructions(oWindow, oPanelAssembly, oPanelAssembly,
                                             "", "Astragal Margin Cover", 1.0F, strPartNumber, "Astragal Margin Cover",
                                             "-", "Quantity", "1", "Profile", strPartNumber, "Cut Length", fltTransomOSMWidth,
                                             "Exterior Color", strAstragalColor, "Color", strAstragalColor, "Cut Angle 1", "90",
                                             "Cut Angle 2", "90", "Part Orientation", "Vertical", "Part Class", "Aluminum Extrusion", "Part Type", "Astragal Margin Cover")

                            ' The new cover is read back as the last part in the assembly, so no
                            ' part may be appended between the AddPartsAndInstructions call and
                            ' this line.
                            oPart16 = oPanelAssembly.Parts.Item(oPanelAssembly.Parts.Count - 1)

                            ' Finish and color-code instructions are added only when the cover has
                            ' no Exterior Finish instruction yet.
                            If oPart16.Instructions.Item("Exterior Finish") Is Nothing Then
                                'Add Instruction to Print Finish

                                Dim ltrExteriorFinish As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True).Finish

                                ' An empty sash finish falls back to a fresh exterior finish
                                ' lookup; a primed cover, or a K-Kron2 or Unfinished finish, is
                                ' then written as 70% Fluoropolymer.
                                If strCurrentlySelectedFinishColor = "" Then strCurrentlySelectedFinishColor = ltrExteriorFinish

                                If strAstragalColor.Contains("Primed") = True Or strCurrentlySelectedFinishColor = "K-Kron2" _
                        Or strCurrentlySelectedFinishColor = "Unfinished" Then
                                    strCurrentlySelectedFinishColor = "70% Fluoropolymer"
                                End If

                                ' Finish Type is written only for fluoropolymer or Anodized
                                ' finishes, and the color codes only for covers that are not
                                ' Primed.
                                If strCurrentlySelectedFinishColor.Contains("70% Fluoropolymer") = True Or strCurrentlySelectedFinishColor = "Anodized" Then
                                    Me.AddNewPartInstruction(oPart16, "Finish Type", strCurrentlySelectedFinishColor)
                                End If

                                If strAstragalColor <> "Primed" Then
                                    Me.AddNewPartInstruction(oPart16, "Milenix Color Code", strColorCode)
                                    Me.AddNewPartInstruction(oPart16, "Color Abbreviation", strColorAbbreviation)
                                    Me.AddNewPartInstruction(oPart16, "Color_QA", strColor_QA)

                                End If
                            End If


                            ' The margin cover weatherstrip reuses the cover's cut length, the
                            ' panel OSM height.
                            instructionList.Add(New MultilevelBomInstruction("Cut Length", fltTransomOSMWidth))
                            instructionList.Add(New MultilevelBomInstruction("Weatherstrip Color", strWeatherstripColor))
                            ' Part 5157340 is used for every weatherstrip color except Beige,
                            ' which uses 5066980; the lookup profile stays B5099.
                            strWeatherstripPartNumber = "5157340"
                            If strWeatherstripColor = "Beige" Then strWeatherstripPartNumber = "5066980"

                            CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5099", strWeatherstripPartNumber, "Margin Cover Weatherstrip " & strWeatherstripColor, 1, "", "Astragal Weatherstrip " & strWeatherstripColor, "", instructionList, Nothing)
                        End If
                    End If

                End If
            End If

            ' The door drip is checked after the operation branches, for stationary or SDLT panels
            ' only, and only an inswing door with the Adjustable Wood Cap sill gets one.
            If strSaddleLookupCode = "Stationary" Or strPanelHinging = "SDLT" Then

                If strOperation = "Inswing" And strSelectedDoorSill = "Adjustable Wood Cap" Then
                    'Panel Door Drip

                    strPartNumber = "B1111"
                    ' The drip is one inch shorter than the OSM width, so 35.5 gives 34.5.
                    fltTransomOSMWidth = fltPanelOSMWidth - 1
                    instructionList.Add(New MultilevelBomInstruction("Cut Length", fltTransomOSMWidth))
                    instructionList.Add(New MultilevelBomInstruction("Color", strStandardColor))
                    instructionList.Add(New MultilevelBomInstruction("Finish Type", strExteriorSaddleFinish))
                    CreatePartByLookup(oPanelAssembly, "Aluminum Extrusion", strPartNumber, strPartNumber, "Panel Door Drip", 1.0F, strStandardColor, "Panel Door Drip", ProductSequenceCode, instructionList, Nothing)

                End If
            End If
        Else ' Fiberglass Door It is a corner section
            ' A corner-section exterior door gets just this one marketing-material part under
            ' profile BMDIS, with its own empty instruction list, and none of the panel, glass,
            ' saddle or sill parts.
            Dim fgDoorCornerSectionPart = GetFiberglassDoorCornerSectionPart(oWindow)
            Dim emptyInstructionList As New MultilevelBomInstructionList
            CreatePartByLookup(oPanelAssembly, "Marketing Materials", "BMDIS", fgDoorCornerSectionPart, "Fiberglass Door Corner Section", 1.0F, "", "Corner Section", "", emptyInstructionList, Nothing)

        End If

    End Sub

End Class
