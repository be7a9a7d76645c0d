' Builds the hardware part of window and door bills of materials. The wood product routine runs at
' most one set of hardware builders, chosen from the unit's series, base product and answers. The
' helpers create parts, look up part numbers and attach named instructions, adding a
' fractional-inch companion for numeric measures. The common frame routine finds the Frame
' assembly of the unit's frame group, or else the unit's own, and puts copies of the unit's
' hardware parts in a new Frame Hardware assembly under it, tagging each source part with a
' RemoveAssembly instruction. Parts made through the list helper default to Part Class Hardware,
' the class the frame routine selects.
Imports TormeVex
Imports TormeVex.GeneralMath

Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits VSAPKLibrary

#Region "Hardware Functions"

    ''' <summary>
    ''' The target Frame comes from the unit's common frame group when one is found, otherwise from
    ''' the unit's own BOM; if neither has a child named Frame, nothing is moved.
    ''' </summary>
    Private Sub AddPartsFromUnitToCommonFrame(ByVal oWindow As AWindow, ByVal oMLB As MultilevelBom)
        Dim oCurrentFrame As MultilevelBom = Nothing
        Dim FrameGroups As FrameGroupCollection
        ' One instance is attached to every source part that gets copied. CopyBOMParts skips
        ' instructions named RemoveAssembly, so the copies never carry this tag.
        Dim NotRemovedInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        Dim strCmnFrameName As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")

        FrameGroups = CSSharedFunctions.GetCommonFrameGroups(oWindow)

        If FrameGroups IsNot Nothing AndAlso FrameGroups.Count > 0 Then
            Dim sCounter As Integer = 0
            Dim iFrameIndex As Integer = 0
            ' sCounter numbers the groups from 1, and iFrameIndex stays 0 when the window is in no
            ' group. Exit For leaves only the inner loop, so scanning goes on, and a window listed
            ' in two groups ends up with the later one. For example, a window found in groups 2
            ' and 4 gives index 4.
            For Each FrameGroup As FrameGroup In FrameGroups
                sCounter += 1
                For Each oBldr As AWindow In FrameGroup.WIDs
                    If oBldr Is oWindow Then
                        iFrameIndex = sCounter
                        Exit For
                    End If
                Next
            Next

            'If iFrameIndex = 0 then there are no fram members for the unit and the common frame and the unit become separated (should just be 1 unit) 
            If iFrameIndex > 0 AndAlso FrameGroups(iFrameIndex - 1) IsNot Nothing AndAlso FrameGroups(iFrameIndex - 1).WIDs(0) IsNot Nothing AndAlso FrameGroups(iFrameIndex - 1).WIDs(0).MultiLevelBOM IsNot Nothing AndAlso FrameGroups(iFrameIndex - 1).WIDs(0).MultiLevelBOM.Count > 0 Then
                ' The frame is read from the first window of the group and that window's first
                ' top-level BOM, so every unit in the group adds its hardware to that one Frame.
                Dim FrameMLB As MultilevelBom = FrameGroups(iFrameIndex - 1).WIDs(0).MultiLevelBOM(0)
                If FrameMLB IsNot Nothing Then
                    For Each part As MultilevelBom In FrameGroups(iFrameIndex - 1).WIDs(0).MultiLevelBOM(0)
                        If part.Name = "Frame" Then
                            oCurrentFrame = part
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

        ' This fallback runs when there is no group, no match, or no Frame child on the group's
        ' BOM. It searches only the direct children of oMLB.
        If oCurrentFrame Is Nothing Then
            For Each part As MultilevelBom In oMLB
                If part.Name = "Frame" Then
                    oCurrentFrame = part
                    Exit For
                End If
            Next
        End If

        If Not oCurrentFrame Is Nothing Then
            Dim oFrameHardwareAssembly As New MultilevelBom("Frame Hardware", 1)
            ' Teutonic is tested first, so a series name containing both words takes this branch.
            ' It scans the top-level parts of oMLB and needs an exact Part Class of Hardware. The
            ' Forgent branch scans the parts of each child assembly named Frame and accepts any
            ' class containing Hardware.
            If oWindow.SeriesName.Contains("Teutonic") Then
                For Each oFramePart As MultilevelBomPart In oMLB.Parts
                    If GetInstructionValues(oFramePart.Instructions("Part Class")) = "Hardware" Then
                        Dim omlbPart As New MultilevelBomPart
                        omlbPart = CopyBOMParts(omlbPart, oFramePart)
                        oFrameHardwareAssembly.Parts.Add(omlbPart)
                        ' The tag goes on the original part after it has been copied, so the copy
                        ' stays free of it.
                        oFramePart.Instructions.Add(NotRemovedInstruction)
                        ' AddNewPartInstruction adds nothing when VisualIndicator is empty.
                        AddNewPartInstruction(omlbPart, "Unit Location ID", oWindow.VisualIndicator)
                    End If
                Next
                ' An empty Frame Hardware assembly is never attached.
                If oFrameHardwareAssembly.Parts.Count > 0 Then
                    oCurrentFrame.Add(oFrameHardwareAssembly)
                End If
            ElseIf oWindow.SeriesName.Contains("Forgent") Then

                Dim oNewMLB As New MultilevelBom
                For Each oMLBAssembly As MultilevelBom In oMLB
                    If oMLBAssembly.Name = "Frame" Then
                        For Each oFramePart As MultilevelBomPart In oMLBAssembly.Parts
                            Dim strPartClass As String = ""
                            ' Parts without a Part Class get an empty string here, so Contains
                            ' does not run on a missing instruction.
                            If Not oFramePart.Instructions("Part Class") Is Nothing Then
                                strPartClass = oFramePart.Instructions("Part Class").Value
                            End If
                            If strPartClass.Contains("Hardware") Then
                                Dim omlbPart As New MultilevelBomPart
                                omlbPart = CopyBOMParts(omlbPart, oFramePart)
                                oFrameHardwareAssembly.Parts.Add(omlbPart)
                                oFramePart.Instructions.Add(NotRemovedInstruction)
                                AddNewPartInstruction(omlbPart, "Unit Location ID", oWindow.VisualIndicator)
                            End If
                        Next
                    End If
                Next
                If oFrameHardwareAssembly.Parts.Count > 0 Then
                    oCurrentFrame.Add(oFrameHardwareAssembly)
                End If


            End If
        End If

    End Sub

    ''' <summary>
    ''' The part passed in is replaced at once, so only the returned object holds the copy.
    ''' </summary>
    Private Function CopyBOMParts(ByVal oNewPart As MultilevelBomPart, ByVal oCopyPart As MultilevelBomPart) As MultilevelBomPart
        oNewPart = New MultilevelBomPart
        oNewPart.Description = oCopyPart.Description
        oNewPart.ID = oCopyPart.ID
        oNewPart.IsReplacement = oCopyPart.IsReplacement
        oNewPart.LotNumber = oCopyPart.LotNumber
        oNewPart.Machine = oCopyPart.Machine
        oNewPart.NewLot = oCopyPart.NewLot
        oNewPart.Purchased = oCopyPart.Purchased
        oNewPart.SpecialOrder = oCopyPart.SpecialOrder
        oNewPart.Value = oCopyPart.Value
        oNewPart.WarehouseLocation = oCopyPart.WarehouseLocation
        oNewPart.WorkCenter = oCopyPart.WorkCenter

        'Copy all the instructions that you dont need to change
        For Each instr As MultilevelBomInstruction In oCopyPart.Instructions
            ' A name already on the new part is skipped, so when the source repeats a name, the
            ' first occurrence wins. VB's And evaluates both tests.
            If oNewPart.Instructions(instr.Name) Is Nothing And instr.Name <> "RemoveAssembly" Then
                Dim strName As String = ""
                Dim strValue As String = ""
                strName = instr.Name
                strValue = instr.Value
                Dim oNewInstr As New MultilevelBomInstruction(strName, strValue)
                oNewPart.Instructions.Add(oNewInstr)
            End If
        Next
        Return oNewPart
    End Function

    ''' <summary>
    ''' Only the first matching branch runs, so order sets precedence. Flags not read by any
    ''' condition have no effect.
    ''' </summary>
    Private Sub AddHardwareParts_WoodProduct(ByVal SourceWindow As Window, ByVal oMLB As MultilevelBom)
        Dim strSeries As String = SourceWindow.SeriesName.ToString
        Dim bIsFoldingDoor As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim bIsMultiSlide As Boolean = CC_IsMultiSlide(SourceWindow)
        Dim bIsVistaLuxe As Boolean = CC_IsVistaLuxe(SourceWindow)
        Dim bIsCasement As Boolean = CC_IsCasement(SourceWindow)
        Dim bIsAwning As Boolean = CC_IsAwning(SourceWindow)
        Dim strBaseProduct As String = SourceWindow.BaseProductType.ToString
        Dim bIsGAVPSlidingDoor As Boolean = CC_IsGAVPSlidingDoor(SourceWindow)
        Dim bIsExteriorDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
        Dim bIsPivotDoor As Boolean = CC_IsPivotDoor(SourceWindow)
        Dim bIsDoubleHung As Boolean = CC_IsDoubleHung(SourceWindow)
        Dim bIsPocketWindow As Boolean = CC_IsPocketWindow(SourceWindow)
        Dim strModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        Dim bIsDirectSet As Boolean = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Type", True, "").Contains("Direct Set")
        Dim strScreenType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True, "")
        Dim bIsSidelite As Boolean = CC_IsVentingSidelite(SourceWindow)
        Dim bIsStandAloneComponentPartsScreen As Boolean = CC_IsStandAloneComponentPartsScreen(SourceWindow)
        Dim strComponentProduct As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True, "")
        If bIsFoldingDoor Then
            Hardware_FoldingDoor(SourceWindow, oMLB)
        ElseIf bIsMultiSlide Then
            Hardware_MultiSlide(SourceWindow, oMLB)
            Hardware_PanelAutomation(SourceWindow, oMLB)
        ElseIf SourceWindow.SeriesName = "Vivante Windows and Doors" And (strBaseProduct = "Casement" Or strBaseProduct = "FrenchCasement") Then
            Hardware_VivanteCasement(SourceWindow, oMLB)
        ElseIf SourceWindow.SeriesName = "Vivante Windows and Doors" And bIsExteriorDoor Then
            Hardware_VivanteDoors(SourceWindow, oMLB)
        ElseIf (strBaseProduct = "Casement") Or (strBaseProduct = "Awning") Or (strBaseProduct = "FrenchCasement") Or (strBaseProduct = "FixedCasement" And Not bIsDirectSet) Or (bIsStandAloneComponentPartsScreen And strComponentProduct.Contains("Push Out Swinging Screen")) Then
            Hardware_Casement(SourceWindow, oMLB)
            Hardware_MarvelHardwareKit(SourceWindow, oMLB)
            If strScreenType = "Swinging Screen" Then
                Hardware_WoodSwingingScreens(SourceWindow, oMLB)
            End If
        ElseIf (strBaseProduct = "SingleSlider" Or strBaseProduct = "DoubleSlider" Or strBaseProduct = "TripleSlider" Or strBaseProduct = "QuadSlider") Then
            ' Example: a DoubleSlider with model Traditional gets only
            ' Hardware_DoubleHung_Sliders. Any other model gets Hardware_Sliding_Window.
            If strModel = "Traditional" Then
                Hardware_DoubleHung_Sliders(SourceWindow, oMLB)
            Else
                Hardware_Sliding_Window(SourceWindow, oMLB)
            End If
        ElseIf (strBaseProduct = "DoubleHung") Or (strBaseProduct = "SingleHung") Or (strBaseProduct = "Sash Kits") Or (strBaseProduct = "SingleSlider") Or (strBaseProduct = "DoubleSlider") Or (strBaseProduct = "TripleSlider") Then
            Hardware_DoubleHung_Sliders(SourceWindow, oMLB)
            Hardware_Class5Balances(SourceWindow, oMLB)
            Hardware_DHBalances(SourceWindow, oMLB)
            Hardware_Majesta_DHBalances(SourceWindow, oMLB)
        ElseIf bIsPocketWindow Then
            Hardware_Pocket_DHBalances(SourceWindow, oMLB)
            Hardware_DoubleHung_Sliders(SourceWindow, oMLB)
        ElseIf bIsGAVPSlidingDoor Then
            Hardware_SlidingPatioDoor(SourceWindow, oMLB)
            Hardware_PanelAutomation(SourceWindow, oMLB)
        ElseIf bIsExteriorDoor Or bIsPivotDoor Then
            Hardware_ExteriorDoor(SourceWindow, oMLB)
            ' Door units get wood swinging screens only when the screen answer is Swinging Screen
            ' and the unit is a venting sidelite.
            If strScreenType = "Swinging Screen" And bIsSidelite Then
                Hardware_WoodSwingingScreens(SourceWindow, oMLB)
            End If
        Else

        End If
        
     
    End Sub

    ''' <summary>
    ''' oMLB is not read. The new part is added to oAssembly, and its part number comes from
    ''' PK_LookupAttribute with the three lookup attributes.
    ''' </summary>
    Private Sub AddPartandInstructions(ByVal SourceWindow As Window, ByVal oMLB As MultilevelBom, ByVal oAssembly As MultilevelBom, ByVal strPartDescription As String, ByVal sQuantity As Single, ByVal strLookupAttr1 As String, ByVal strLookupAttr2 As String, ByVal strLookupAttr3 As String, ByVal strInstructionName1 As String, ByVal strInstructionValue1 As String, ByVal strInstructionName2 As String, ByVal strInstructionValue2 As String, ByVal strInstructionName3 As String, ByVal strInstructionValue3 As String, Optional ByVal strPartType As String = "-")
        'This overloaded function allows you to add the part and all instructions to the part.  In this case we are looking up the part number using the PK_LookupAttribute function
        'Pass a "-" in this function for no instruciton.  Use this function to avoid rewriting the same code over and over.
        Dim strIndexCabinet As String = ""
        If CSSharedFunctions.CC_IsVinyl(SourceWindow) Then
            strIndexCabinet = "218"
        Else
            strIndexCabinet = "218"
        End If

        ' The description is also the constructor's first argument, and sQuantity is its second.
        Dim oPart As New MultilevelBomPart(strPartDescription, sQuantity)
        oPart.Description = strPartDescription

        oPart.ID = CommonConstants.PK_LookupAttribute(SourceWindow, strIndexCabinet, strLookupAttr1, strLookupAttr2, strLookupAttr3)
        oAssembly.Parts.Add(oPart)

        ' Parts.Count - 1 addresses the part just added, since Add appends. Each name equal to "-"
        ' skips that instruction, and the default strPartType of "-" adds no Part Type.
        If strInstructionName1 <> "-" Then
            Dim oNewInstruction1 As New MultilevelBomInstruction(strInstructionName1, strInstructionValue1)
            oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oNewInstruction1)
        End If
        If strInstructionName2 <> "-" Then
            Dim oNewInstruction2 As New MultilevelBomInstruction(strInstructionName2, strInstructionValue2)
            oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oNewInstruction2)
        End If
        If strInstructionName3 <> "-" Then
            Dim oNewInstruction3 As New MultilevelBomInstruction(strInstructionName3, strInstructionValue3)
            oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oNewInstruction3)
        End If
        If strPartType <> "-" Then
            Dim oNewInstruction4 As New MultilevelBomInstruction("Part Type", strPartType)
            oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oNewInstruction4)
        End If
    End Sub

    ''' <summary>
    ''' Example: Width with "36.5" adds Width and also "Width (Fractional Inches)". Quantity with
    ''' "2", or any name containing Cost, Price, Profile, Part Number or Lead Time, gets no
    ''' fractional copy. Quantity is matched exactly, and all matches are case-sensitive.
    ''' </summary>
    Private Sub AddNewPartInstruction(ByVal oPart As MultilevelBomPart, ByVal strInstructionName As String, ByVal strValue As String)
        ' In VB, Nothing compares equal to "", so a missing value is also skipped.
        If strValue = "" Then Exit Sub

        oPart.Instructions.Add(New MultilevelBomInstruction(strInstructionName, strValue))
        ' IsNumeric is checked before CSng, so the conversion only sees numeric text.
        If IsNumeric(strValue) And Not (strInstructionName.Contains("Profile") Or strInstructionName = "Quantity" Or strInstructionName.Contains("Cost") Or strInstructionName.Contains("Price") Or strInstructionName.Contains("Part Number") Or strInstructionName.Contains("Lead Time")) Then
            AddNewFractionalPartInstruction(oPart, strInstructionName, CSng(strValue))
        End If

    End Sub

    ''' <summary>
    ''' The first value stored under a name is kept: a later call with the same name and a new value
    ''' changes nothing. Empty or Nothing values are never added.
    ''' </summary>
    Private Sub AddNewAssemblyInstruction(ByVal oAssembly As MultilevelBom, ByVal strInstructionName As String, ByVal strValue As String)
        'Check if a part has an instruction and adds it if it does not.
        If Not oAssembly.Instructions(strInstructionName) Is Nothing Then Exit Sub
        If strValue = "" Then Exit Sub

        oAssembly.Instructions.Add(New MultilevelBomInstruction(strInstructionName, strValue))
    End Sub

    ''' <summary>
    ''' The value is rounded to the nearest 1/64 inch, followed by an inch mark, and stored under
    ''' the original name plus " (Fractional Inches)".
    ''' </summary>
    Private Sub AddNewFractionalPartInstruction(ByVal oPart As MultilevelBomPart, ByVal strInstructionName As String, ByVal sValue As Single)
        'Gets the fractional equivalent of the decimal value passed in and then adds the value to the part as an instruction
        Dim strValue As String = ConvertDecimalToFraction(sValue, 1 / 64) & """"
        ' Only one leading space is removed.
        If strValue.StartsWith(" ") Then
            strValue = strValue.Remove(0, 1)
        End If
        oPart.Instructions.Add(New MultilevelBomInstruction(strInstructionName & " (Fractional Inches)", strValue))
    End Sub

    ''' <summary>
    ''' The part is added to oAssembly before its instructions, so it is in the assembly even if an
    ''' instruction fails.
    ''' </summary>
    Private Function CreatePartWithInstructionsFromList(ByVal oAssembly As MultilevelBom, ByVal strPartID As String, ByVal strPartDescription As String, ByVal sPartValue As Single, ByVal oInstructionList As MultilevelBomInstructionList) As MultilevelBomPart
        Dim oPart As New MultilevelBomPart(strPartID, sPartValue)
        oPart.Description = strPartDescription
        'Add the part to the assembly
        oAssembly.Parts.Add(oPart)

        'Loop thru instructions in list and add them to the part
        For Each Instr As MultilevelBomInstruction In oInstructionList
            ' Going through AddNewPartInstruction drops empty values and adds fractional
            ' companions for numeric measures.
            AddNewPartInstruction(oPart, Instr.Name, Instr.Value)
        Next

        'Clear the collection of instructions
        oInstructionList.Clear()

        ' Parts without an explicit class become Hardware, which makes them eligible for the Frame
        ' Hardware copy.
        If oPart.Instructions("Part Class") Is Nothing Then
            AddNewPartInstruction(oPart, "Part Class", "Hardware")
        End If

        Return oPart
    End Function
#End Region

End Class
