' Walks a window's multilevel bill of materials assembly by assembly and tags its aluminum
' extrusion parts with cart, routing, cutting machine and fabrication instructions for casement
' metal cutting or roll form cladding tenoning. One recursive method does all of it. It first
' gates on the window's production line, product name, model and frame type. For each qualifying
' part it then reads the part's instructions, looks up the extrusion template by profile to find
' the default cutting machine, and branches on that machine. Parts for a Systematix 323 machine
' get opening, casing, unit type, frame type and razor gauge prep data computed from every unit in
' the window's frame group, while Systematix 324 and MS133 parts get a rail or stile sash type.
Imports System.Math
Imports WeltaRia.PKLibrary.SharedLibrary.Enumerations
Imports DataAccessInterface

Imports WeltaRia
Imports TormeVex

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary
#Region "1316W"
    ''' <summary>
    ''' Processes the parts of oAssembly, then calls itself for each sub-assembly with the same
    ''' oWindow. The window-level answers (production line, product name, model, frame type, radius
    ''' head flag) are read again on every call, so every level of the tree passes or fails the same
    ''' gate. The PDL and Screen Channel name checks prune only the assembly where they match and
    ''' everything nested below it.
    ''' </summary>
    Private Sub Add_1316W_CasementMetalCutting(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        Const _1316W As String = "1316W"

        ''The idea of this assembly instruction is to add casement metal parts to a cart / create a parts list for them. 
        '        ERP logic:  Go through all parts in the window/assembly, if the "part class = Aluminum Extrusion" then add it to the list of parts in this routing/cart."
        '            The cut machine comes from the extrusion templates look up table.

        Dim millMachineName As String = GetProductionLine_Units_Wood(oWindow, "Unit")
        Dim productName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim unitModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        Dim unitFrameType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type")

        ' Carries on only for the two casement assembly lines, or for the radius and direct set
        ' line when the product name mentions Casement or Awning or the model contains "Out " and
        ' the frame type does not mention Direct Set. Every other window returns here. The
        ' parentheses group the test as Not(either casement line) And Not(radius case). Example:
        ' line "Radius and Direct Set Assembly", product "Awning", frame type "Direct Set" fails
        ' the radius case, so the method returns.
        If Not (millMachineName = "Casement Assembly" Or millMachineName = "Casement Push Out Assembly") And Not (millMachineName = "Radius and Direct Set Assembly" And (productName.Contains("Casement") Or productName.Contains("Awning") Or unitModel.Contains("Out ")) And Not unitFrameType.Contains("Direct Set")) Then
            Return
        End If

        Dim windowType As String = oWindow.BaseProductType.ToString()
        ' The radius head flag matters only later, where the casement/awning transom product
        ' switches the cart name to Radius Casement.
        Dim hasRH As Boolean = CC_IsRadiusHead(oWindow)
        ' Returning here also skips the recursion at the end, so no assembly nested under a PDL or
        ' Screen Channel assembly is visited.
        If oAssembly.Name.Contains("PDL") Then
            Return
        End If
        If oAssembly.Name.Contains("Screen Channel") Then
            Return
        End If
        ' Each part is handled on its own. Only the Exit For on a radius extrusion ends this loop
        ' early, and the sub-assembly recursion after the loop runs either way.
        For Each oPart As MultilevelBomPart In oAssembly.Parts

            ' These values drive every later branch: partClass decides inclusion, profile selects
            ' the skip list and the extrusion template, partOrientation (Head, Sill, LeftSide,
            ' RightSide) shapes the Systematix 323 data, and partType together with profile
            ' chooses cladding tenoning over metal cutting.
            Dim partClass As String = GetInstructionValues(oPart.Instructions("Part Class"))
            Dim profile As String = GetInstructionValues(oPart.Instructions("Profile"))
            Dim partOrientation As String = GetInstructionValues(oPart.Instructions("Part Orientation"))
            Dim cutLength As String = GetInstructionValues(oPart.Instructions("Cut Length"))
            Dim partLength As String = GetInstructionValues(oPart.Instructions("Part Length"))
            Dim PartSort As String = GetInstructionValues(oPart.Instructions("Part Type Sort"))
            Dim partType As String = GetInstructionValues(oPart.Instructions("Part Type"))

            Select Case profile
                ' Continue For skips only this part. The remaining parts of this assembly and
                ' all of its sub-assemblies are still processed.
                Case "B1064", "BU106", "B5200"
                    'skip since these are pocket screws that are sometimes a part of the Casement models in EViews that shouldn't show up in the BOMs and instructions
                    Continue For
            End Select

            ' Only parts whose Part Class is exactly Aluminum Extrusion get any instructions.
            ' Every other part falls past the whole If block below untouched.
            Dim partIncludedInDropdown As Boolean = False
            Dim radiusHead As Boolean = False

            If partClass = "Aluminum Extrusion" Then
                partIncludedInDropdown = True
            End If

            'If an aluminum extrusion part has the Radius instruction, stop processing the parts of this assembly.
            If GetInstructionValues(oPart.Instructions("Part Class")) = "Aluminum Extrusion" Then
                If Not oPart.Instructions("Radius") Is Nothing Then
                    radiusHead = True
                End If

                If radiusHead Then
                    Exit For
                End If
            End If

            If partIncludedInDropdown Then
                ' millMachine stays empty when the template lookup finds no rows. The part then
                ' still takes the metal cutting branch with a blank machine value and gets neither
                ' the Systematix 323 nor the 324/MS133 data.
                Dim millMachine As String = ""
                Dim assemblyRouting As ArrayList = oAssembly.Routing
                ' The cart name depends on the parent of this assembly, not on the assembly
                ' itself. A parent named exactly Frame, or containing Mull Post, gives a frame
                ' cart, and one containing Sash gives a sash cart. Either gets the Push Out form
                ' when the unit model contains Push Out. Any other parent leaves cartName empty.
                Dim parentAssembly As MultilevelBom = BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
                Dim cartName As String = ""
                If unitModel.Contains("Push Out") Then
                    If parentAssembly.Name = "Frame" Or parentAssembly.Name.Contains("Mull Post") Then
                        cartName = "Frame Push Out"
                    ElseIf parentAssembly.Name.Contains("Sash") Then
                        cartName = "Sash Push Out"
                    End If
                Else
                    If parentAssembly.Name = "Frame" Or parentAssembly.Name.Contains("Mull Post") Then
                        cartName = "Frame"
                    ElseIf parentAssembly.Name.Contains("Sash") Then
                        cartName = "Sash"
                    End If
                End If

                '***8.4 Change - Add new cart name Radius Casement
                If productName = "Casement/Awning Transom" And hasRH Then
                    ' This override wins over the cart chosen above, whatever the parent or the
                    ' push out model.
                    cartName = "Radius Casement"
                End If

                ' This is called once per included part, so an assembly holding several extrusions
                ' receives this call several times with the same cart name.
                Call AddNewAssemblyInstruction(oAssembly, "Cart Name", cartName)

                Dim dtMetalCutting As DataTable
                ' Template rows are found by the part's profile. The loops below read every column
                ' of every row only to pick up Default Cutting Machine, so when several rows
                ' match, the last row's value wins.
                dtMetalCutting = BOM_GetExtrusionTemplateWithMillPartNumber(LibraryObject, profile)
                Dim dtDrawingList As DataTable = dtMetalCutting.Copy

                If Not dtDrawingList Is Nothing Then

                    Dim instruction As MultilevelBomInstruction

                    For Each row As DataRow In dtMetalCutting.Rows


                        For Each column As DataColumn In dtMetalCutting.Columns
                            Dim columnName As String = column.ColumnName
                            Dim rowVal As String = row.Item(columnName).ToString
                            instruction = New MultilevelBomInstruction(columnName, rowVal)

                            If columnName = "Default Cutting Machine" Then
                                millMachine = rowVal
                            End If


                        Next
                    Next
                    ' An empty lookup flags the part instead of stopping, and processing continues
                    ' with millMachine empty.
                    If dtMetalCutting.Rows.Count = 0 Then
                        Call AddNewPartInstruction(oPart, "Template Not Found in Extrusion Templates", "True")
                    End If
                    dtMetalCutting.Dispose()
                End If
                ' Systematix 323 and 324 machines each get an extra part instruction naming the
                ' machine. An MS133 chop saw or any other value adds nothing here, but MS133 still
                ' reaches the sash type branch further down.
                Select Case millMachine
                    Case "C-Cell Frame Systematix 323"
                        Call AddNewPartInstruction(oPart, "4007W - Systematix 323", "Systematix 323")
                    Case "C-Cell Sash Systematix 324"
                        Call AddNewPartInstruction(oPart, "4006W - Systematix 324", "Systematix 324")
                    Case "C-Cell Sash Chop Saw MS133"
                End Select

                'if the part is a cladding part, add tenoning instructions. else, add metal cutting instructions.
                If partType.Contains("Cladding") Or profile = "B0018" Then
                    Call AddNewPartInstruction(oPart, "1296W - Roll Form Tenoning Parts List", "Roll Form Cladding Tenoning")
                    Call AddNewPartInstruction(oPart, "1269W - Tenoning Part Label", "Roll Form Cladding Tenoning")
                    Call BOM_AddRouteCodes(assemblyRouting, "Bradedor Casement Roll Form Cladding", 208)
                    Call AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Roll Form Cladding", 2)
                Else
                    Call AddNewPartInstruction(oPart, "1316W - Casement Metal Cutting Parts List", millMachine)
                    Call AddNewPartInstruction(oPart, "1317W - Casement Metal Cutting Cart Parts List", millMachine)
                    Call AddNewPartInstruction(oPart, "Releasing View", "2173W - Casement Metal Cutting")
                    Call BOM_AddRouteCodes(assemblyRouting, "Bradedor Casement Metal Cutting", 222)
                    Call AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Casement Metal Cutting", 2)

                End If

                ' Saw Part Type is added only when the part has none, so an existing value is
                ' kept. LeftSide and RightSide collapse to Side, while Head, Sill or any other
                ' orientation is copied unchanged, including an empty one.
                If oPart.Instructions("Saw Part Type") Is Nothing Then
                    Dim sawPartType As String

                    sawPartType = partOrientation
                    If partOrientation = "LeftSide" Or partOrientation = "RightSide" Then
                        sawPartType = "Side"
                    End If

                    Call AddNewPartInstruction(oPart, "Saw Part Type", sawPartType)
                End If

                'If different anodize types (clear/black/bronze), add the anodize type to the color value
                Dim color As String = GetInstructionValues(oPart.Instructions("Color"))
                Dim finishType As String = GetInstructionValues(oPart.Instructions("Finish Type"))

                ' Example: finish type Anodized with color Black gives "Anodized Black". Any other
                ' finish type leaves the color as read.
                If finishType = "Anodized" Then
                    color = finishType & " " & color
                End If

                'INC0035347 - Bradedor CC; Add custom code for dw color if they've chosen custom
                If color.Contains("Custom") Then
                    ' For custom colors the string is rebuilt from three parts: Custom, the sash
                    ' custom exterior color code, and the sash exterior DW color with its "Custom
                    ' " text removed, so the word Custom appears once. The code stays empty when
                    ' the question group or question is missing or blank.
                    Dim sCustomExteriorColorName As String = ""
                    Dim oQuestionGroup As QuestionGroup = oWindow.QuestionGroups("Species-Finish-Color")
                    If Not oQuestionGroup Is Nothing Then
                        Dim oQuestion As Question = oQuestionGroup.Questions("Custom Exterior Color Code - Sash")
                        If Not oQuestion Is Nothing AndAlso Not oQuestion.CurrentStringValue.Length = 0 Then
                            sCustomExteriorColorName = oQuestion.CurrentStringValue
                        End If
                    End If
                    Dim sExteriorColor As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior").DW_Color
                    If sExteriorColor.StartsWith("Custom ") Then sExteriorColor = sExteriorColor.Replace("Custom ", "")
                    color = String.Concat("Custom ", sCustomExteriorColorName, " ", sExteriorColor)
                End If


                'updated 4/17/20 with question values
                If millMachine.Contains("Systematix 323") Then
                    'the below code's purpose is to add opening logic for each sash in each unit, specifically what openings are on the extrusion's left, center, right
                    'inputs to the code will be the question "hinging" as that is the X axis, and "model" as that is the Y axis to get what the hinging actually will be
                    Dim leftHingeOpening As Integer = 0
                    ' Each opening is kept as a numeric code and its text: 1 Left Hinge, 2 Right
                    ' Hinge, 3 Stationary, 4 Venting. Both stay at 0 and None when that position
                    ' is not filled below.
                    Dim leftHingeOpeningToSet As String = "None"
                    Dim centerHingeOpening As Integer = 0
                    Dim centerHingeOpeningToSet As String = "None"
                    Dim rightHingeOpening As Integer = 0
                    Dim rightHingeOpeningToSet As String = "None"
                    Dim frameGroup As FrameGroupCollection
                    Dim listOfUnits As New WindowList

                    ' The unit list is the first frame group whose WIDs contain this window, in
                    ' the group's own order. Index 0 feeds the Left values and the last entry the
                    ' Right values throughout. When no group holds the window, the window alone
                    ' forms the list, so the list is never empty from here on.
                    frameGroup = CSSharedFunctions.GetCommonFrameGroups(oWindow)
                    If Not frameGroup Is Nothing Then
                        If frameGroup.Count > 0 Then
                            'if the current Unit is in the list of units, set it to list of units.
                            For Each oFrameGroup As FrameGroup In frameGroup
                                If oFrameGroup.WIDs.Contains(oWindow) Then
                                    listOfUnits = oFrameGroup.WIDs
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    'else, for stacks that don't have a windowidlist that have an issue to being added add it to the listofUnits
                    If listOfUnits.Count = 0 Then
                        listOfUnits.Add(oWindow)
                    End If

                    ' One pass gathers window-wide flags. isEveryUnitFixed stays True only when
                    ' CC_IsAwning is true for every unit, and anAwningIsHere becomes True when it
                    ' is true for any unit. isEverySashStationary stays True only when every
                    ' Hinging is S or empty. Hinging L or R sets hingeSideVentHere, and V sets
                    ' oppositeSideVentHere.
                    Dim isEverySashStationary As Boolean = True
                    Dim isEveryUnitFixed As Boolean = True
                    Dim anAwningIsHere As Boolean = False
                    Dim euroHingeSHere As Boolean = False
                    Dim hingeSideVentHere As Boolean = False
                    Dim oppositeSideVentHere As Boolean = False
                    Dim potentialXLs As Boolean
                    Dim unitWidthDifferent As Boolean = False
                    Dim pushOutHere As Boolean = False
                    Dim someXLHere As Boolean = False

                    For Each unit As AWindow In listOfUnits

                        Dim tempHW As String = GetQuestionCurrentBackEndValue(unit, "Hardware-Accessories", "Window Hardware")
                        Dim tempHinging As String = GetQuestionCurrentBackEndValue(unit, "Unit", "Hinging")
                        Dim tempModel As String = GetQuestionCurrentBackEndValue(unit, "Unit", "Model")
                        ' Empty hinging counts the same as S everywhere in this method.
                        If Not (tempHinging = "S" Or tempHinging = "") Then
                            isEverySashStationary = False
                        End If
                        If Not (CC_IsAwning(unit)) Then
                            isEveryUnitFixed = False
                        Else : anAwningIsHere = True
                        End If
                        If tempHW.Contains("Euro") Then euroHingeSHere = True
                        If tempHinging = "L" Or tempHinging = "R" Then hingeSideVentHere = True
                        If tempHinging = "V" Then oppositeSideVentHere = True
                        ' The reference test skips the first unit itself. Widths are compared
                        ' through CommonConstants.SinglesAreEqual rather than with =.
                        If unit IsNot listOfUnits(0) Then
                            If Not CommonConstants.SinglesAreEqual(unit.Width, listOfUnits(0).Width) Then unitWidthDifferent = True
                        End If
                        If tempModel.Contains("Push Out") Then pushOutHere = True
                        If tempModel.Contains("XL") Then someXLHere = True
                    Next

                    ' The first and last unit hinging values are read once and reused by the
                    ' awning and side frame type tests. With a single unit both are the same
                    ' value.
                    Dim firstUnitHinging As String = GetQuestionCurrentBackEndValue(listOfUnits(0), "Unit", "Hinging")
                    Dim lastUnitHinging As String = GetQuestionCurrentBackEndValue(listOfUnits(listOfUnits.Count - 1), "Unit", "Hinging")
                    potentialXLs = True
                    ' XL placement is ruled out by more than three units, unequal widths, or a mix
                    ' of L/R and V hinging. Otherwise the loop below checks each venting Crank Out
                    ' unit with Euro but not Tri hardware, on Head parts only. The hinges its
                    ' width needs (2 up to 36, 3 up to 54, else 4) must not exceed what the unit
                    ' count allows (4, 3, 2 for one, two, three units). Example: three equal
                    ' 40-wide units need 3 each against an allowance of 2, so potentialXLs becomes
                    ' False.
                    If listOfUnits.Count > 3 Or unitWidthDifferent Or (hingeSideVentHere And oppositeSideVentHere) Then potentialXLs = False
                    If potentialXLs Then
                        For Each unit As AWindow In listOfUnits
                            Dim tempModel As String = GetQuestionCurrentBackEndValue(unit, "Unit", "Model")
                            Dim tempHW As String = GetQuestionCurrentBackEndValue(unit, "Hardware-Accessories", "Window Hardware")
                            Dim tempHinging As String = GetQuestionCurrentBackEndValue(unit, "Unit", "Hinging")
                            If partOrientation = "Head" And
                                tempHinging = "V" And
                                tempModel = "Crank Out" And
                                Not tempHW.Contains("Tri") And tempHW.Contains("Euro") Then
                                Dim testThis As Integer = 0
                                ' Width thresholds use Is <=, so a 36.0 wide unit needs 2 hinges
                                ' and a 36.01 wide unit needs 3.
                                Select Case unit.Width
                                    Case Is <= 36
                                        testThis += 2
                                    Case Is <= 54
                                        testThis += 3
                                    Case Else
                                        testThis += 4
                                End Select
                                Dim testAgainst As Integer = 0
                                Select Case listOfUnits.Count
                                    Case 1
                                        testAgainst = 4
                                    Case 2
                                        testAgainst = 3
                                    Case 3
                                        testAgainst = 2
                                End Select
                                If testThis > testAgainst Then
                                    potentialXLs = False
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    ' The left opening normally comes from the first unit. When potentialXLs is
                    ' False, Head and Sill parts are forced to Stationary, and a RightSide part
                    ' takes the last unit's hinging and model instead. Hinging LR also fills the
                    ' right opening with Right Hinge, and a model containing XL forces Stationary.
                    ' An unrecognised hinging value leaves None and 0.
                    If listOfUnits.Count >= 1 Then
                        Dim leftHingeValue As String = GetQuestionCurrentBackEndValue(listOfUnits(0), "Unit", "Hinging")
                        Dim leftModel As String = GetQuestionCurrentBackEndValue(listOfUnits(0), "Unit", "Model")
                        If potentialXLs = False Then
                            Select Case partOrientation
                                Case "Head", "Sill"
                                    leftHingeValue = "S"
                                Case "LeftSide"
                                'everything continues
                                Case "RightSide"
                                    leftHingeValue = GetQuestionCurrentBackEndValue(listOfUnits(listOfUnits.Count - 1), "Unit", "Hinging")
                                    leftModel = GetQuestionCurrentBackEndValue(listOfUnits(listOfUnits.Count - 1), "Unit", "Model")
                            End Select
                        End If
                        Select Case leftHingeValue
                            Case "L"
                                leftHingeOpening = 1
                                leftHingeOpeningToSet = "Left Hinge"
                            Case "R"
                                leftHingeOpening = 2
                                leftHingeOpeningToSet = "Right Hinge"
                            Case "S", ""
                                leftHingeOpening = 3
                                leftHingeOpeningToSet = "Stationary"
                            Case "V"
                                leftHingeOpening = 4
                                leftHingeOpeningToSet = "Venting"
                            Case "LR"
                                leftHingeOpening = 1
                                leftHingeOpeningToSet = "Left Hinge"
                                rightHingeOpening = 2
                                rightHingeOpeningToSet = "Right Hinge"
                        End Select
                        If leftModel.Contains("XL") Then
                            leftHingeOpening = 3
                            leftHingeOpeningToSet = "Stationary"
                        End If
                    End If

                    ' The center opening is filled only for exactly three units, because more than
                    ' three already made potentialXLs False. It reads the unit at index 1, and an
                    ' XL model reads as Stationary.
                    If listOfUnits.Count >= 3 And potentialXLs Then
                        Dim centerHingeValue As String = GetQuestionCurrentBackEndValue(listOfUnits(1), "Unit", "Hinging")
                        Dim valueCModel As String = GetQuestionCurrentBackEndValue(listOfUnits(1), "Unit", "Model")
                        Select Case centerHingeValue
                            Case "L"
                                centerHingeOpening = 1
                                centerHingeOpeningToSet = "Left Hinge"
                            Case "R"
                                centerHingeOpening = 2
                                centerHingeOpeningToSet = "Right Hinge"
                            Case "S", ""
                                centerHingeOpening = 3
                                centerHingeOpeningToSet = "Stationary"
                            Case "V"
                                centerHingeOpening = 4
                                centerHingeOpeningToSet = "Venting"
                        End Select
                        If valueCModel.Contains("XL") Then
                            centerHingeOpening = 3
                            centerHingeOpeningToSet = "Stationary"
                        End If
                    End If

                    ' The right opening uses index 1 for two units and index 2 for three, which is
                    ' the last unit in both cases. It is skipped when potentialXLs is False,
                    ' leaving None and 0 unless LR hinging set it above.
                    If listOfUnits.Count >= 2 And potentialXLs Then
                        Dim rightHingeValue As String = GetQuestionCurrentBackEndValue(listOfUnits(1), "Unit", "Hinging")
                        Dim rightModel As String = GetQuestionCurrentBackEndValue(listOfUnits(1), "Unit", "Model")
                        If listOfUnits.Count >= 3 Then

                            rightHingeValue = GetQuestionCurrentBackEndValue(listOfUnits(2), "Unit", "Hinging")
                            rightModel = GetQuestionCurrentBackEndValue(listOfUnits(2), "Unit", "Model")
                        End If
                        Select Case rightHingeValue
                            Case "L"
                                rightHingeOpening = 1
                                rightHingeOpeningToSet = "Left Hinge"
                            Case "R"
                                rightHingeOpening = 2
                                rightHingeOpeningToSet = "Right Hinge"
                            Case "S", ""
                                rightHingeOpening = 3
                                rightHingeOpeningToSet = "Stationary"
                            Case "V"
                                rightHingeOpening = 4
                                rightHingeOpeningToSet = "Venting"
                        End Select
                        If rightModel.Contains("XL") Then
                            rightHingeOpening = 3
                            rightHingeOpeningToSet = "Stationary"
                        End If
                    End If


                    'add the new instructions
                    'inputs from the code will use is Part orientation to if it is a side, and it will iterate code to get every opening, then assign
                    'outputs will be 3 part instructions, with 1 coded and 1 description. They are corresponding to every opening type on the left, center, and right
                    Call AddNewPartInstruction(oPart, "Left Opening (Coded)", leftHingeOpening)
                    Call AddNewPartInstruction(oPart, "Left Opening", leftHingeOpeningToSet)
                    Call AddNewPartInstruction(oPart, "Center Opening (Coded)", centerHingeOpening)
                    Call AddNewPartInstruction(oPart, "Center Opening", centerHingeOpeningToSet)
                    Call AddNewPartInstruction(oPart, "Right Opening (Coded)", rightHingeOpening)
                    Call AddNewPartInstruction(oPart, "Right Opening", rightHingeOpeningToSet)

                    'the code below was implemented to meet logic requirement #1 according to INC0034710
                    'per Jira Logic, inputs are exterior casing/accessories on .jambs, not groups
                    'outputs are an instruction on top level casing
                    Dim parentWrapping As VSAWrapping
                    ' The casing answer is read from the window's parent wrapping, not from the
                    ' unit, so every part of the window gets the same casing codes. Only the exact
                    ' answer No Casing gives 0 and No Casing. Any other answer, including an empty
                    ' one, gives 1 and Casing.
                    parentWrapping = oWindow.ParentWrapping
                    Dim overallExteriorCasing As String = GetQuestionCurrentBackEndValue(parentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
                    If overallExteriorCasing = "No Casing" Then
                        Call AddNewPartInstruction(oPart, "Exterior Casing (Coded)", 0)
                        Call AddNewPartInstruction(oPart, "Exterior Casing", "No Casing")
                    Else
                        Call AddNewPartInstruction(oPart, "Exterior Casing (Coded)", 1)
                        Call AddNewPartInstruction(oPart, "Exterior Casing", "Casing")

                    End If

                    'ACG-2 - Since mull isn't supported by anyone, mull should always be on a no mull option. however, leave in place code-wise in case we need to change it back in the future.
                    Dim millPostCode As Single = 0
                    Dim millPostDesc As String = "No Mull"

                    Call AddNewPartInstruction(oPart, "Mull (Coded)", millPostCode)
                    Call AddNewPartInstruction(oPart, "Mull", millPostDesc)

                    ' The unit type is Awning (coded 1) when every unit is an awning, or when V
                    ' units exist without any L/R units. When both kinds are present, only a side
                    ' part can be Awning, and only if the unit at its end (first for LeftSide,
                    ' last for RightSide) is hinged V. Head and Sill then get Casement (coded 0).
                    ' Example: two non-awning units hinged L and V give Casement on the head and
                    ' left side, and Awning on the right side.
                    Dim awningHere As Boolean = False
                    If isEveryUnitFixed Or (oppositeSideVentHere And Not hingeSideVentHere) Then
                        awningHere = True
                    ElseIf (oppositeSideVentHere And hingeSideVentHere) Then
                        Select Case partOrientation
                            Case "Head"
                            Case "Sill"
                            Case "LeftSide"
                                If (firstUnitHinging = "V") Then
                                    awningHere = True
                                End If
                            Case "RightSide"
                                If (lastUnitHinging = "V") Then
                                    awningHere = True
                                End If
                        End Select
                    End If
                    If awningHere Then
                        Call AddNewPartInstruction(oPart, "Unit Type (Coded)", 1)
                        Call AddNewPartInstruction(oPart, "Unit Type", "Awning")
                    Else
                        Call AddNewPartInstruction(oPart, "Unit Type (Coded)", 0)
                        Call AddNewPartInstruction(oPart, "Unit Type", "Casement")
                    End If

                    'Updated with logic from rally's 45288
                    Dim frameTypeCoded As Single = 0
                    ' Head and Sill take the first matching case: awning with Euro hinges 3, push
                    ' out awning 8, any Euro hinges 2, otherwise 1. These are overridden to 2 when
                    ' any model contains XL, every sash is stationary, or potentialXLs is False.
                    ' Sides use the window-wide flags while XL placement is possible, but
                    ' otherwise use the end unit's own awning, Euro, push out and XL flags. Any
                    ' other orientation keeps 0 and None.
                    Dim frameTypeToSet As String = "None"

                    If partOrientation = "Head" Or partOrientation = "Sill" Then
                        If anAwningIsHere And euroHingeSHere Then
                            frameTypeCoded = 3
                            frameTypeToSet = "Awning Head/Sill with Concealed Euro Hinges on Head Only"
                        ElseIf anAwningIsHere And pushOutHere Then
                            frameTypeCoded = 8
                            frameTypeToSet = "Push Out Awning Head/Sill with Snubbers on Hinge Side Only"
                        ElseIf euroHingeSHere Then
                            frameTypeCoded = 2
                            frameTypeToSet = "Head/Sill without 10"" or 14"" Hinge"
                        Else
                            frameTypeCoded = 1
                            frameTypeToSet = "Head/Sill with 10"" or 14"" Hinge"
                        End If
                        If someXLHere Or isEverySashStationary Or Not potentialXLs Then
                            frameTypeCoded = 2
                            frameTypeToSet = "Head/Sill without 10"" or 14"" Hinge"
                        End If
                    ElseIf partOrientation = "LeftSide" Or partOrientation = "RightSide" Then
                        Dim mySideAwning As Boolean = anAwningIsHere
                        Dim mySideEuroHinge As Boolean = euroHingeSHere
                        Dim mySidePushOut As Boolean = pushOutHere
                        Dim mySideXL As Boolean = someXLHere

                        If Not potentialXLs Then
                            Dim sashIndex As Integer = 0
                            If partOrientation = "RightSide" Then sashIndex = listOfUnits.Count - 1
                            Dim tempHardware As String = GetQuestionCurrentBackEndValue(listOfUnits(sashIndex), "Hardware-Accessories", "Window Hardware")
                            Dim tempModel As String = GetQuestionCurrentBackEndValue(listOfUnits(sashIndex), "Unit", "Model")
                            mySideAwning = CC_IsAwning(listOfUnits(sashIndex))
                            mySideEuroHinge = tempHardware.Contains("Euro")
                            mySidePushOut = tempModel.Contains("Push Out")
                            mySideXL = tempModel.Contains("XL")
                        End If

                        If mySideAwning And mySideEuroHinge Then
                            frameTypeCoded = 6
                            frameTypeToSet = "Sides without Snubbers or Concealed Euro Hinges"
                        ElseIf mySideAwning And mySidePushOut Then
                            frameTypeCoded = 7
                            frameTypeToSet = "Push Out Awning with 10"" or 14"" Hinge"
                        ElseIf mySideEuroHinge Then
                            frameTypeCoded = 5
                            frameTypeToSet = "Sides with Concealed Euro Hinges on the Hinge Side Only"
                        Else
                            frameTypeCoded = 4
                            frameTypeToSet = "Sides with Snubbers on the Hinge Side Only"
                        End If
                        ' Sides are overridden to 6 in three cases: the side's XL flag is set; the
                        ' first unit hinging is S, R or empty and the last is S, L or empty; or,
                        ' without XL placement, the unit at this side's end is S or empty.
                        ' Example: a single unit hinged R fails the last-unit test, so its sides
                        ' keep their earlier code.
                        If mySideXL Or
                        ((firstUnitHinging = "S" Or firstUnitHinging = "R" Or firstUnitHinging = "") And (lastUnitHinging = "S" Or lastUnitHinging = "L" Or lastUnitHinging = "")) Or
                        (Not potentialXLs And
                            ((partOrientation = "LeftSide" And (firstUnitHinging = "S" Or firstUnitHinging = "")) Or
                            (partOrientation = "RightSide" And (lastUnitHinging = "S" Or lastUnitHinging = "")))
                        ) Then
                            frameTypeCoded = 6
                            frameTypeToSet = "Sides without Snubbers or Concealed Euro Hinges"
                        End If
                    End If
                    Call AddNewPartInstruction(oPart, "Frame Type (Coded)", frameTypeCoded)
                    Call AddNewPartInstruction(oPart, "Frame Type", frameTypeToSet)

                    'START OF RAZOR GUAGE DATA (for head heads only)
                    'do the pattern string, add in the part instruction technical data.
                    '0.796875 = 51/64 used as 0.05 mitred reveal size

                    If (partOrientation = "Sill" Or partOrientation = "Head") And potentialXLs = False Then
                        ' Razor gauge data is built only for Head and Sill parts when XL placement
                        ' is ruled out, and the snubber and hinge blocks also require Head. reveal
                        ' is 51/64 = 0.796875. Each block walks the units in list order, with
                        ' buildWidth as the running offset of the current unit's left edge,
                        ' started at minus the hardware spacing. Afterwards buildWidth is the
                        ' total width less the spacing at both ends, used to measure flipped
                        ' positions from the far end.
                        Dim reveal As Single = 51 / 64
                        Dim BetweenHardware As Single = 0
                        Dim buildWidth As Single = 0
                        Dim currentRazorPrep As String = ""

                        If True Then
                            currentRazorPrep = ""
                            Dim listOfRazorDies As New List(Of String)
                            Dim razorCutList As New List(Of Single)
                            Dim ZALDETIARazor As String
                            Dim buildTicks As Single
                            Dim tempHardware As String
                            Dim tempHold As Single
                            Dim tempModel As String

                            Dim firstSave As Single = 8.375
                            Dim secondSave As Single = 12.375

                            ' The spacing is 0.796875 - 0.05 = 0.746875, so buildWidth starts at
                            ' -0.746875. A first left-hinged unit therefore lands at 0.05 + 1.25 =
                            ' 1.3.
                            BetweenHardware = reveal - 0.05
                            buildWidth = 0
                            buildWidth = buildWidth - BetweenHardware
                            For Each sash As AWindow In listOfUnits
                                tempModel = GetQuestionCurrentBackEndValue(sash, "Unit", "Model")
                                tempHardware = GetQuestionCurrentBackEndValue(sash, "Hardware-Accessories", "Window Hardware")
                                Dim tempHinging As String = GetQuestionCurrentBackEndValue(sash, "Unit", "Hinging")
                                ' A track die goes only to L or R hinged units with no Euro
                                ' hardware and no XL model. The die is 4H with a 12.375 hold for
                                ' widths over 30, or 3H-L / 3H-R with an 8.375 hold up to 30. A
                                ' left hinge sits reveal plus 1.25 past the unit's offset, and a
                                ' right hinge sits at the unit's right edge less reveal, 1.25 and
                                ' the hold. Example: a lone 28-wide R unit gives 27.253125 -
                                ' 0.796875 - 1.25 - 8.375 = 16.83125.
                                If (tempHinging = "L" Or tempHinging = "R") And Not tempHardware.Contains("Euro") And Not tempModel.Contains("XL") Then
                                    buildTicks = 1.25
                                    ZALDETIARazor = "4H"
                                    tempHold = secondSave
                                    Select Case sash.Width
                                        Case Is <= 30
                                            ZALDETIARazor = "3H-" & tempHinging
                                            tempHold = firstSave
                                    End Select
                                    If Not ZALDETIARazor = "" Then
                                        Select Case tempHinging
                                            Case "L"
                                                listOfRazorDies.Add(ZALDETIARazor)
                                                razorCutList.Add(buildWidth + reveal + buildTicks)

                                            Case "R"
                                                listOfRazorDies.Add(ZALDETIARazor)
                                                razorCutList.Add((buildWidth + sash.Width) - reveal - buildTicks - tempHold)
                                        End Select
                                    End If
                                End If
                                ' The offset advances by every unit's width, qualifying or not, so
                                ' each unit is positioned past all earlier ones.
                                buildWidth = buildWidth + sash.Width
                            Next sash

                            buildWidth = buildWidth - BetweenHardware
                            If razorCutList.Count > 0 And razorCutList.Count = listOfRazorDies.Count Then
                                Dim razorPrepForFlip As String = ""
                                Dim panelMaxLength As Single = 96

                                ' A position stays in the normal list when its die ends in L, or
                                ' when it is at most 96 and the die does not end in R. L dies over
                                ' 96 are kept there with a -NO FAB mark. Every 3H-R die, and any
                                ' 4H die past 96, is measured from the far end instead: total less
                                ' position less the hold (8.375 for 3H dies, otherwise 12.375).
                                ' Continuing the 28-wide R example: 26.50625 - 16.83125 - 8.375 =
                                ' 1.3.
                                For x = 0 To razorCutList.Count - 1
                                    If listOfRazorDies(x).EndsWith("L") Or (razorCutList(x) <= panelMaxLength And Not listOfRazorDies(x).EndsWith("R")) Then
                                        Dim normalCutLength As Single = SharedLibrary.MathHelpers.Round(razorCutList(x), 0.001, GeneralMath.RoundDirection.Nearest)
                                        Dim noFabString As String = ""
                                        If normalCutLength > panelMaxLength Then noFabString = "-NO FAB"
                                        Dim razorPrepPart As String = listOfRazorDies(x) & noFabString & " @ " & normalCutLength
                                        If Not currentRazorPrep = "" Then currentRazorPrep = currentRazorPrep & ", "
                                        currentRazorPrep = currentRazorPrep & razorPrepPart
                                    Else
                                        Dim myEndExtra As Single = secondSave
                                        If listOfRazorDies(x).StartsWith("3") Then
                                            myEndExtra = firstSave
                                        End If
                                        Dim flippedCutLength As Single = SharedLibrary.MathHelpers.Round(buildWidth - razorCutList(x) - myEndExtra, 0.001, GeneralMath.RoundDirection.Nearest)
                                        Dim noFabString As String = ""
                                        If flippedCutLength > panelMaxLength Then noFabString = "-NO FAB"
                                        Dim razorPrepPart As String = listOfRazorDies(x) & noFabString & " @ " & flippedCutLength
                                        ' Flipped entries are prepended, so they come out in
                                        ' reverse unit order.
                                        If Not razorPrepForFlip = "" Then razorPrepForFlip = ", " & razorPrepForFlip
                                        razorPrepForFlip = razorPrepPart & razorPrepForFlip
                                    End If
                                Next
                                ' The final text is the normal entries, then FLIP, then the
                                ' flipped entries, all joined by commas, as in "3H-L @ a, FLIP,
                                ' 3H-R @ b". When both lists are empty nothing is added to the
                                ' part.
                                If Not currentRazorPrep = "" And Not razorPrepForFlip = "" Then currentRazorPrep = currentRazorPrep & ", "
                                If Not razorPrepForFlip = "" Then razorPrepForFlip = "FLIP, " & razorPrepForFlip
                                currentRazorPrep = currentRazorPrep & razorPrepForFlip
                            End If
                            If Not currentRazorPrep = "" Then
                                ' These instructions are added straight to the part's
                                ' Instructions, each block with its own fixed die number.
                                oPart.Instructions.Add(New MultilevelBomInstruction("Razor Gauge Track Die Number", "1195"))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Razor Gauge Track Prep", currentRazorPrep))
                            End If
                        End If

                        If True Then
                            currentRazorPrep = ""
                            Dim razorLengths As New List(Of Single)
                            Dim snubberWidth As Single = 1.8125
                            ' The snubber block uses the same 0.746875 spacing as the track block.
                            BetweenHardware = reveal - 0.05
                            buildWidth = 0
                            buildWidth = buildWidth - BetweenHardware
                            Dim fittingsPerUnit As Integer
                            Dim fittersRequired As Single

                            For Each unit As AWindow In listOfUnits
                                Dim tempModel As String = GetQuestionCurrentBackEndValue(unit, "Unit", "Model")
                                Dim tempHW As String = GetQuestionCurrentBackEndValue(unit, "Hardware-Accessories", "Window Hardware")
                                Dim tempHinging As String = GetQuestionCurrentBackEndValue(unit, "Unit", "Hinging")
                                ' The snubber block applies only to venting units on Head parts
                                ' whose model is exactly Push Out and whose hardware has no Euro.
                                ' Widths up to 30 get one centred snubber at ((w - 2 x reveal) /
                                ' 2) - 1.8125 / 2. Widths up to 36 and up to 48 get two, inset
                                ' 10.296875 or 13.296875. Wider units get none. Example: a lone
                                ' 30-wide unit gives 0.05 + 13.296875 = 13.346875.
                                If partOrientation = "Head" And tempHinging = "V" And tempModel = "Push Out" And Not tempHW.Contains("Euro") Then
                                    fittingsPerUnit = 0
                                    fittersRequired = 0
                                    Select Case unit.Width
                                        Case Is <= 30
                                            fittingsPerUnit = 1
                                            fittersRequired = ((unit.Width - (reveal * 2)) / 2) - (snubberWidth / 2)
                                        Case Is <= 36
                                            fittingsPerUnit = 2
                                            fittersRequired = (10 + (19 / 64))
                                        Case Is <= 48
                                            fittingsPerUnit = 2
                                            fittersRequired = (13 + (19 / 64))
                                    End Select
                                    If fittingsPerUnit >= 1 Then razorLengths.Add(buildWidth + reveal + fittersRequired)
                                    ' The second snubber is measured back from the unit's right
                                    ' edge, less reveal, the inset and the 1.8125 snubber width.
                                    ' Example: a lone 34-wide unit gives 33.253125 - 0.796875 -
                                    ' 10.296875 - 1.8125 = 20.346875.
                                    If fittingsPerUnit >= 2 Then razorLengths.Add(buildWidth + unit.Width - reveal - fittersRequired - snubberWidth)
                                End If
                                buildWidth = buildWidth + unit.Width
                            Next unit
                            buildWidth = buildWidth - BetweenHardware
                            If razorLengths.Count > 0 Then
                                Dim razorPrepForFlip As String = ""
                                Dim panelMaxLength As Single = 96

                                For x = 0 To razorLengths.Count - 1
                                    ' The snubber and hinge preps split by length alone. Positions
                                    ' up to the panel maximum go in the normal list as bare
                                    ' numbers. Longer ones are flipped as total less position less
                                    ' the fitting width, and a flipped value still over the
                                    ' maximum gets a NO FAB @ prefix.
                                    If razorLengths(x) <= panelMaxLength Then
                                        Dim normalCutLength As Single = SharedLibrary.MathHelpers.Round(razorLengths(x), 0.001, GeneralMath.RoundDirection.Nearest)
                                        Dim noFabString As String = ""
                                        If normalCutLength > panelMaxLength Then noFabString = "NO FAB @ "
                                        Dim razorPrepPart As String = noFabString & normalCutLength
                                        If Not currentRazorPrep = "" Then currentRazorPrep = currentRazorPrep & ", "
                                        currentRazorPrep = currentRazorPrep & razorPrepPart
                                    Else
                                        Dim flippedCutLength As Single = SharedLibrary.MathHelpers.Round(buildWidth - razorLengths(x) - snubberWidth, 0.001, GeneralMath.RoundDirection.Nearest)
                                        Dim noFabString As String = ""
                                        If flippedCutLength > panelMaxLength Then noFabString = "NO FAB @ "
                                        Dim razorPrepPart As String = noFabString & flippedCutLength
                                        If Not razorPrepForFlip = "" Then razorPrepForFlip = ", " & razorPrepForFlip
                                        razorPrepForFlip = razorPrepPart & razorPrepForFlip
                                    End If
                                Next

                                If Not currentRazorPrep = "" And Not razorPrepForFlip = "" Then currentRazorPrep = currentRazorPrep & ", "
                                If Not razorPrepForFlip = "" Then razorPrepForFlip = "FLIP, " & razorPrepForFlip
                                currentRazorPrep = currentRazorPrep & razorPrepForFlip
                            End If
                            If Not currentRazorPrep = "" Then
                                oPart.Instructions.Add(New MultilevelBomInstruction("Razor Gauge Snubber Die Number", "1196"))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Razor Gauge Snubber Prep", currentRazorPrep))
                            End If
                        End If

                        If True Then
                            currentRazorPrep = ""
                            Dim razorLengths As New List(Of Single)
                            Dim hingeWidth As Single = 2.75
                            ' The hinge block covers the same venting Crank Out, Euro but not Tri
                            ' units that the XL test counted, on Head parts. Its spacing is the
                            ' full reveal, so buildWidth starts at -0.796875 and the first unit's
                            ' positions are measured straight from 0.
                            BetweenHardware = reveal
                            buildWidth = 0
                            buildWidth = buildWidth - BetweenHardware
                            Dim fittingsPerUnit As Integer
                            Dim testSpacing As Single
                            Dim myTestSpacing As Single

                            For Each unit As AWindow In listOfUnits
                                Dim tempModel As String = GetQuestionCurrentBackEndValue(unit, "Unit", "Model")
                                Dim tempHW As String = GetQuestionCurrentBackEndValue(unit, "Hardware-Accessories", "Window Hardware")
                                Dim tempHinging As String = GetQuestionCurrentBackEndValue(unit, "Unit", "Hinging")
                                If partOrientation = "Head" And tempHinging = "V" And tempModel = "Crank Out" And Not tempHW.Contains("Tri") And tempHW.Contains("Euro") Then
                                    fittingsPerUnit = 0
                                    testSpacing = 0
                                    myTestSpacing = 0
                                    ' Every qualifying unit gets hinges 3.515625 in from each end.
                                    ' Widths over 36 and up to 54 add a centred hinge at (w - 2 x
                                    ' reveal) / 2 - 1.375. Wider units add two inner hinges at (w
                                    ' - 2 x reveal - 18.03125) / 3 + 6.265625 from each side.
                                    ' Example: a 40-wide unit centres at 19.203125 - 1.375 =
                                    ' 17.828125, and a 60-wide unit puts its inner hinges about
                                    ' 19.724 in.
                                    Select Case unit.Width
                                        Case Is <= 36
                                            fittingsPerUnit = 2
                                            testSpacing = 3.515625
                                        Case Is <= 54
                                            fittingsPerUnit = 3
                                            testSpacing = 3.515625
                                            myTestSpacing = ((unit.Width - (reveal * 2)) / 2) - (hingeWidth / 2)
                                        Case Else
                                            fittingsPerUnit = 4
                                            testSpacing = 3.515625
                                            myTestSpacing = ((unit.Width - (reveal * 2) - (18 + 1 / 32)) / 3) + (6 + (1 / 4) + (1 / 64))
                                    End Select
                                    ' Positions are added left to right: left end, left inner or
                                    ' centre, right inner, right end. The right-hand ones subtract
                                    ' the 2.75 hinge width from the unit's right edge.
                                    If fittingsPerUnit >= 1 Then razorLengths.Add(buildWidth + reveal + testSpacing)
                                    If fittingsPerUnit >= 3 Then razorLengths.Add(buildWidth + reveal + myTestSpacing)
                                    If fittingsPerUnit = 4 Then razorLengths.Add(buildWidth + unit.Width - reveal - myTestSpacing - hingeWidth)
                                    If fittingsPerUnit >= 2 Then razorLengths.Add(buildWidth + unit.Width - reveal - testSpacing - hingeWidth)
                                End If
                                buildWidth = buildWidth + unit.Width
                            Next unit
                            buildWidth = buildWidth - BetweenHardware
                            If razorLengths.Count > 0 Then
                                Dim razorPrepForFlip As String = ""
                                ' The hinge prep allows positions up to 171.25 before flipping,
                                ' against 96 for the track and snubber preps.
                                Dim panelMaxLength As Single = 171.25

                                For x = 0 To razorLengths.Count - 1
                                    If razorLengths(x) <= panelMaxLength Then
                                        Dim normalCutLength As Single = SharedLibrary.MathHelpers.Round(razorLengths(x), 0.001, GeneralMath.RoundDirection.Nearest)
                                        Dim noFabString As String = ""
                                        If normalCutLength > panelMaxLength Then noFabString = "NO FAB @ "
                                        Dim razorPrepPart As String = noFabString & normalCutLength
                                        If Not currentRazorPrep = "" Then currentRazorPrep = currentRazorPrep & ", "
                                        currentRazorPrep = currentRazorPrep & razorPrepPart
                                    Else
                                        Dim flippedCutLength As Single = SharedLibrary.MathHelpers.Round(buildWidth - razorLengths(x) - hingeWidth, 0.001, GeneralMath.RoundDirection.Nearest)
                                        Dim noFabString As String = ""
                                        If flippedCutLength > panelMaxLength Then noFabString = "NO FAB @ "
                                        Dim razorPrepPart As String = noFabString & flippedCutLength
                                        If Not razorPrepForFlip = "" Then razorPrepForFlip = ", " & razorPrepForFlip
                                        razorPrepForFlip = razorPrepPart & razorPrepForFlip
                                    End If
                                Next x
                                If Not currentRazorPrep = "" And Not razorPrepForFlip = "" Then currentRazorPrep = currentRazorPrep & ", "
                                If Not razorPrepForFlip = "" Then razorPrepForFlip = "FLIP, " & razorPrepForFlip
                                currentRazorPrep = currentRazorPrep & razorPrepForFlip
                            End If
                            If Not currentRazorPrep = "" Then
                                oPart.Instructions.Add(New MultilevelBomInstruction("Razor Gauge Hinge Die Number", "1197"))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Razor Gauge Hinge Prep", currentRazorPrep))
                            End If
                        End If
                    End If

                ElseIf millMachine.Contains("Systematix 324") Or millMachine.Contains("C-Cell Sash Chop Saw MS133") Then
                    'code inputs are based on whether it is the head/sill or the hinged sides of a unit.
                    If partOrientation = "Sill" Or partOrientation = "Head" Then
                        ' Head and Sill parts are rails (R), and every other orientation,
                        ' including an empty one, is a stile (S). This branch is reached only when
                        ' the machine is not a Systematix 323.
                        Call AddNewPartInstruction(oPart, "Sash Type (Coded)", "R")
                        Call AddNewPartInstruction(oPart, "Sash Type", "Rail") 'metal part description says RT, but prompt says R.  Not sure what to use.
                    Else 'hinge or center stile uses S / Stile 
                        Call AddNewPartInstruction(oPart, "Sash Type (Coded)", "S")
                        Call AddNewPartInstruction(oPart, "Sash Type", "Stile") 'metal part description says S for stile, but prompt says SL.  Not sure what to use.

                    End If
                End If


            End If
        Next oPart

        'process the sub-assemblies
        For Each oPlanElement As MultilevelBom In oAssembly
            ' Iterating the assembly yields its sub-assemblies. Each one is processed with the
            ' same window, so a radius extrusion's Exit For never stops the deeper levels.
            Add_1316W_CasementMetalCutting(oWindow, oPlanElement)
        Next
    End Sub

#End Region
End Class
