' Builds the cutting and labeling instructions for one wood stile, rail or panel of a
' stile-and-rail door slab, writing them onto the part passed in through AddNewPartInstruction.
' The method first reads unit answers and door-type flags from the window and derives extra flags
' from the parent slab's other subunits (rail and stile widths, sill rail width). It then branches
' on the subunit type to set cut length, part width, orientation, width and cut-angle
' instructions, and for intermediate rails with a mantel answer it adds mantel and support-block
' parts to the panel assembly through CreatePartByLookup. Last, it picks a profile lookup by door
' type and, if the profile is non-empty, uses it as the part ID.
Imports WeltaRia
Imports TormeVex
Imports System.Math
Imports Microsoft.VisualBasic.FileIO

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

#Region "VSA Subs"

#Region "CreateBOMParts"

    ''' <summary>
    ''' oSubunit picks the branch below (horizontal, vertical, intermediate vertical or panel) and
    ''' oParentSlab supplies sibling subunits and overall width and height. oPanelAssembly is read
    ''' for its "Panel Hinging", "Astragal Location" and "Panel Sticking Width" instructions and
    ''' receives any mantel parts. iWhichPart matters only for Panel subunits, where a value of 2
    ''' reduces both panel dimensions by 0.537.
    ''' </summary>
    Private Sub CreateBOMParts_StileAndRailDoorPanels_WoodStilesRails(ByVal oWindow As WeltaRia.AWindow, _
                                                              ByVal oSubunit As WeltaRia.AWindow, _
                                                              ByVal oPanelAssembly As CommonLibrary.MultilevelBom, _
                                                              ByVal oStileRailPart As CommonLibrary.MultilevelBomPart, _
                                                              ByVal oParentSlab As WeltaRia.AWindow, _
                                                              ByVal iWhichPart As Integer)

        '--------------------------------------------------------------
        'create a stile/rail part from a sash
        '--------------------------------------------------------------
        Dim bStackDoors As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsSlidingDoor As Boolean
        Dim bIsFoldingDoor As Boolean
        Dim bIsPivotDoor As Boolean
        Dim bIsSwingingDoorTransom As Boolean
        Dim bIsComplementaryProducts As Boolean
        Dim bIsVistaLuxeCollection As Boolean

        ' This suffix is only passed on to the mantel and support-block parts created further
        ' down; the stile and rail part itself never receives it.
        Dim sProductSequenceCodePartSuffix As String
        Dim sPanelHinging As String
        Dim sAstragalLocation As String
        ' A single list instance is created here and shared by all four mantel CreatePartByLookup
        ' calls below; it is not re-created between those calls.
        Dim oSlabInstructionList As CommonLibrary.MultilevelBomInstructionList
        Dim bStandardWidth As Boolean
        Dim oDim As WeltaRia.Dimension
        Dim sInteriorFinish As String
        Dim sExteriorFinish As String
        Dim sColor As String
        Dim sPanelStyle As String
        Dim sPanelThickness As String
        Dim sPanelMaterial As String
        Dim sSidelineOperation As String
        Dim sSashOperation As String
        Dim sPanelProfile As String
        Dim sMeetingStileBrackets As String
        Dim sMantel As String
        Dim sUnitType As String
        Dim sVintage As String

        ' All unit answers are read once up front as back-end values, and every later test
        ' compares them as exact strings. For example sPanelThickness = "2 1/4""" matches the text
        ' 2 1/4 followed by an inch mark, because the doubled quote is VB's escape for one quote
        ' character.
        sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        sVintage = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)
        sPanelMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)
        sPanelStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)
        sPanelThickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True)
        sSidelineOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation", True)
        sSashOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)
        sPanelProfile = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Profile", True)
        sMeetingStileBrackets = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Meeting Stile Brackets", True)
        sMantel = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Mantel", True)

        ' The flags are not mutually exclusive, so the ElseIf chains below decide precedence by
        ' order. In the rail branch a unit that is both multi-slide and sliding takes the
        ' stack-door path, because bStackDoors is tested first.
        bStackDoors = CC_IsMultiSlide(oWindow)
        bIsSlidingDoor = CC_IsSlidingDoor(oWindow)
        bIsFoldingDoor = CC_IsFoldingDoorOrWindow(oWindow)
        bIsExteriorDoor = CC_IsExteriorDoor(oWindow)
        bIsPivotDoor = CC_IsPivotDoor(oWindow)
        bIsSwingingDoorTransom = CC_IsSwingingDoorTransom(oWindow)
        bIsComplementaryProducts = CC_IsComplementaryProducts(oWindow)
        ' VistaLuxe detection is a plain string comparison on SeriesName rather than a CC_ helper,
        ' so a series named any other way is treated as non-VistaLuxe in every branch.
        bIsVistaLuxeCollection = (oWindow.SeriesName = "VistaLuxe Collection")


        'ProductSequenceCodePartSuffix
        sProductSequenceCodePartSuffix = CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)

        'get the panel hinging from the panel assembly instructions
        sPanelHinging = GetInstructionValues(oPanelAssembly.Instructions("Panel Hinging"))
        'get the astragal location from the panel assembly instructions
        sAstragalLocation = GetInstructionValues(oPanelAssembly.Instructions("Astragal Location"))

        'most manufacturers do not allow the user to change the rail width
        oSlabInstructionList = New CommonLibrary.MultilevelBomInstructionList
        ' bStandardWidth becomes True only when the "Modify Stiles and Rails" dimension exists, is
        ' visible, has a visible current answer and that answer's back-end name is "Yes"; any
        ' missing or hidden level leaves it False. While it is False every "Standard Width"
        ' instruction written below is "True"; while it is True the instruction is "False" unless
        ' the chosen width's display name contains "Standard".
        bStandardWidth = False
        oDim = oWindow.Dimensions("Modify Stiles and Rails")
        If oDim IsNot Nothing Then
            If oDim.Visible Then
                If oDim.CurrentAnswer IsNot Nothing Then
                    If oDim.CurrentAnswer.Visible Then
                        If oDim.CurrentAnswerBackendName = "Yes" Then
                            bStandardWidth = True
                        End If
                    End If
                End If
            End If
        End If

        'this covers the top and bottom fixed direct set sashes
        Dim bFixedDirectSetSash As Boolean
        ' Only outer members qualify: the subunit must be the leftmost horizontal or leftmost
        ' vertical type and the sidelite operation must be "Fixed - Direct Set". Intermediate
        ' rails, intermediate stiles and panels never set this flag, so they never get the
        ' fixed-direct-set 45 degree cuts.
        bFixedDirectSetSash = False
        If (sSidelineOperation = "Fixed - Direct Set") And (oSubunit.SubUnitType = WeltaRia.SubUnitTypes.LeftMostHorizontalSash Or oSubunit.SubUnitType = WeltaRia.SubUnitTypes.LeftMostVerticalSash) Then
            bFixedDirectSetSash = True
        End If

        'this is for nexgen and transitional
        Dim bMiteCut45DegreeCutAngleAdjustment As Boolean
        ' All four conditions must hold and VistaLuxe units are excluded, so for those the flag
        ' stays False. When set, it later suppresses the 45 degree cut angles on the Sill Rail and
        ' shortens fixed-direct-set stiles by 0.6875.
        bMiteCut45DegreeCutAngleAdjustment = False
        If bIsExteriorDoor = True And bIsVistaLuxeCollection = False And sSidelineOperation = "Fixed - Direct Set" And sSashOperation = "Outswing" Then
            ' The loop reads Overall Rail Width from each parent Sill Rail. So the flag is
            ' set when the parent slab has a Sill Rail whose width is 1.8125. 1.8125 is
            ' exactly representable as a Single, so the plain = comparison can match.
            For Each oParentSillRail In FindSubUnits(oParentSlab, "Sill Rail")
                Dim nOverallRailWidth As Single = GetSubunitDimensionFloatValue(oParentSillRail, "Overall Rail Width")
                If nOverallRailWidth = 1.8125 Then
                    bMiteCut45DegreeCutAngleAdjustment = True
                    ' Exit For stops at the first matching sill rail, so one match is enough to
                    ' set the flag however many sill rails the slab has.
                    Exit For
                End If
            Next oParentSillRail
        End If

        'this covers profile manufacturers  ex:ultra / heritage / classic / etc 
        ' and flexible scenerios like "Modify Stiles and rails"
        Dim bReAdjustTopBottomRailLengths As Boolean = False
        ' Both flags can only become True for sliding doors in one of the three named series with
        ' a panel thickness other than 2 1/4". Despite its name, bReAdjustTopBottomStileWidths
        ' ends up tracking the sill rail: below it controls the sill rail cut length and the
        ' bottom tenon description, while bReAdjustTopBottomRailLengths tracks the head rail and
        ' the top tenon description.
        Dim bReAdjustTopBottomStileWidths As Boolean = False
        If (bIsSlidingDoor = True) Then
            ' With 2 1/4" panels both flags stay False, so sliding rails keep the rail-length cut
            ' and stiles are described as bored for dowels.
            If sPanelThickness = "2 1/4""" Then
                'not using vinyl/pvc corner connectors, so don't reajust anything
            Else
                'using vinyl pvc 2 piece corner connectors to connect head rail and sill rail. 

                If oWindow.SeriesName = "Ultra Series" Or oWindow.SeriesName = "Heritage Series" Or oWindow.SeriesName = "Classic Series" Then
                    ' Both flags start True and are only ever cleared, so the result is True only
                    ' if no parent subunit contradicts it. A head rail whose width is not 2.828125
                    ' (2 53/64) clears the rail flag, a sill rail of another width clears the
                    ' other flag, and a Left or Right Stile not at its expected width clears both.
                    ' Example: head rail 2.828125 and sill rail 3.5 leave rail lengths True and
                    ' stile widths False.
                    bReAdjustTopBottomRailLengths = True
                    bReAdjustTopBottomStileWidths = True
                    ' Only subunits named "Head Rail", "Sill Rail", "Left Stile" or "Right Stile"
                    ' affect the flags; any other name returned here falls through the Select Case
                    ' unchanged.
                    For Each oParentSubunit In FindSubUnits(oParentSlab, "")
                        Select Case oParentSubunit.SubUnitName
                            Case "Head Rail"
                                ' These checks go through SinglesAreEqual rather than =, unlike
                                ' the sill rail loop above, so the match follows that helper's
                                ' comparison rather than exact equality.
                                If SinglesAreEqual(2.828125, GetSubunitDimensionFloatValue(oParentSubunit, "Overall Rail Width")) = False Then
                                    bReAdjustTopBottomRailLengths = False
                                End If
                            Case "Sill Rail"
                                If SinglesAreEqual(2.828125, GetSubunitDimensionFloatValue(oParentSubunit, "Overall Rail Width")) = False Then
                                    bReAdjustTopBottomStileWidths = False
                                End If
                            Case "Left Stile", "Right Stile"
                                ' The expected stile width depends on material: exactly 3 for
                                ' "Extruded", 2.984375 (2 63/64) for anything else.
                                If sPanelMaterial = "Extruded" Then
                                    If SinglesAreEqual(3, GetSubunitDimensionFloatValue(oParentSubunit, "Overall Stile Width")) = False Then
                                        bReAdjustTopBottomRailLengths = False
                                        bReAdjustTopBottomStileWidths = False
                                    End If
                                Else
                                    If SinglesAreEqual(2.984375, GetSubunitDimensionFloatValue(oParentSubunit, "Overall Stile Width")) = False Then
                                        bReAdjustTopBottomRailLengths = False
                                        bReAdjustTopBottomStileWidths = False
                                    End If
                                End If
                        End Select
                    Next oParentSubunit
                End If
            End If
        End If

        'get the interior and exterior finish color
        sInteriorFinish = GetSpeciesFinishColorDescription(oWindow, "Panel", "Interior", True).ColorFinish
        ' Both finishes are read even when only the interior one is used; the exterior finish also
        ' goes to the exterior mantel parts below.
        sExteriorFinish = GetSpeciesFinishColorDescription(oWindow, "Panel", "Exterior", True).ColorFinish

        'build the zAssembly Label 
        sColor = sInteriorFinish
        ' Wood panels carry both finishes separated by a slash, other materials only the interior
        ' one. Example: interior "Oak" and exterior "Black" give "Oak/Black" for wood and "Oak"
        ' otherwise.
        If sPanelMaterial = "Wood" Then
            sColor &= "/" & sExteriorFinish
        End If

        'start to build the part tracking path
        If oSubunit.SubUnitName.Contains("Stile") And bIsSlidingDoor Then
            Dim sTopStileTenonDescription As String = ""
            Dim sBottomStileTenonDescription As String = ""

            If bReAdjustTopBottomRailLengths = True Then
                sTopStileTenonDescription = "Top Route for Tenon"
            ElseIf bReAdjustTopBottomRailLengths = False Then
                sTopStileTenonDescription = "Top Bored for Dowels"
            End If
            If bReAdjustTopBottomStileWidths = True Then
                sBottomStileTenonDescription = "Bottom Route for Tenon"
            ElseIf bReAdjustTopBottomStileWidths = False Then
                sBottomStileTenonDescription = "Bottom Bored for Dowels"
            End If
            AddNewPartInstruction(oStileRailPart, "Stile Tenon Description", sTopStileTenonDescription & " : " & sBottomStileTenonDescription)
        End If

        'local variables 
        Dim nPanelStickingWidth As Single = 0
        Dim nPartWidth As Single = 0
        Dim sAssemblyLabel As String = ""
        Dim nWidth As Single

        'get the panel sticking width
        nPanelStickingWidth = GetSRPanelStickingWidth(oWindow)

        'get the assembly label
        sAssemblyLabel = CreateBOMParts_StileAndRailDoorPanels_GetAssemblyLabel(oSubunit)

        'add an assembly label
        AddNewPartInstruction(oStileRailPart, "Assembly Label", sAssemblyLabel)

        'add the rail radius
        If GetSubunitDimensionFloatValue(oSubunit, "Rail Radius") > 0 Then
            ' The radius instruction is added only for a positive "Rail Radius"; zero or negative
            ' values add nothing.
            AddNewPartInstruction(oStileRailPart, "Radius", CType(GetSubunitDimensionFloatValue(oSubunit, "Rail Radius"), String))
        End If


        'calculate the length 

        'stile and rail cut legths 
        Select Case oSubunit.SubUnitType

            ' Horizontal members (head, sill and intermediate rails). Cut length comes from the
            ' first matching door type in this order: stack, sliding, VistaLuxe, exterior or
            ' pivot, and otherwise a glass- or stile-based calculation. Width, orientation and
            ' mantel handling after that chain is shared by all of them.
            Case WeltaRia.SubUnitTypes.LeftMostHorizontalSash, WeltaRia.SubUnitTypes.IntermediateHorizontalSash

                If bStackDoors Then 'this is multi doors (stack doors)

                    Dim nWidthToCutOffRails As Single
                    'use a greater cut off for extruded products than pvc
                    nWidthToCutOffRails = 0
                    ' Extruded material adds 0.192 to the cut length unless the unit is VistaLuxe
                    ' or the panel is 2 1/4" thick. Example: rail length 30 gives a cut length of
                    ' 30.192 for extruded 1 3/4" panels and 30 for PVC or 2 1/4" panels.
                    If sPanelMaterial = "Extruded" And bIsVistaLuxeCollection = False Then
                        nWidthToCutOffRails = 0.192F
                        'PVC frames do not have any thickness so you could set it with no reduction in rail length, 
                        'Extruded frames have some thickness so you would need less than a 1/4 inch because of the cope on the connections of frames
                        If sPanelThickness = "2 1/4""" Then
                            nWidthToCutOffRails = 0
                        End If
                    End If

                    ' The inner Select only chooses which length dimension to read: "Rail Length"
                    ' for head and sill rails, "Intermediate Rail Length" for intermediate rails.
                    Select Case oSubunit.SubUnitType

                        Case WeltaRia.SubUnitTypes.LeftMostHorizontalSash
                            Call AddNewPartInstruction(oStileRailPart, "Cut Length", nWidthToCutOffRails + GetSubunitDimensionFloatValue(oSubunit, "Rail Length"))

                        Case WeltaRia.SubUnitTypes.IntermediateHorizontalSash
                            Call AddNewPartInstruction(oStileRailPart, "Cut Length", nWidthToCutOffRails + GetSubunitDimensionFloatValue(oSubunit, "Intermediate Rail Length"))
                    End Select

                ElseIf bIsSlidingDoor Then

                    'PVC vs Extruded is handled in a separate calculation so both products should be set same and PVC gets a second adjustment after the general calculation

                    Dim nRailLength As Single = 0
                    Dim nOverallRailWidth As Single = 0
                    Dim nWidthToCutOffRails As Single
                    'use a greater cut off for extruded products than pvc
                    Select Case oSubunit.SubUnitType
                        Case WeltaRia.SubUnitTypes.LeftMostHorizontalSash
                            nRailLength = GetSubunitDimensionFloatValue(oSubunit, "Rail Length")
                            nOverallRailWidth = GetSubunitDimensionFloatValue(oSubunit, "Overall Rail Width")
                        Case WeltaRia.SubUnitTypes.IntermediateHorizontalSash
                            nRailLength = GetSubunitDimensionFloatValue(oSubunit, "Intermediate Rail Length")
                    End Select

                    ' Unlike the stack-door branch, the 0.192 allowance here applies whatever the
                    ' panel thickness, as long as the material is "Extruded" and the unit is not
                    ' VistaLuxe.
                    nWidthToCutOffRails = 0

                    If sPanelMaterial = "Extruded" And bIsVistaLuxeCollection = False Then
                        nWidthToCutOffRails = 0.192F
                    End If

                    'adjust length of head rail and sill rail for vinil corners
                    If (bReAdjustTopBottomRailLengths = True And oSubunit.SubUnitName = "Head Rail") Or _
                        (bReAdjustTopBottomStileWidths = True And oSubunit.SubUnitName = "Sill Rail") Then
                        'using vinyl pvc 2 piece corner connectors to connect head rail and sill rail. 
                        If sPanelMaterial = "Extruded" Then
                            AddNewPartInstruction(oStileRailPart, "Cut Length", oParentSlab.Width - (1 / 16))
                        Else
                            AddNewPartInstruction(oStileRailPart, "Cut Length", oParentSlab.Width - (1 / 32))
                        End If
                    Else
                        AddNewPartInstruction(oStileRailPart, "Cut Length", nRailLength + nWidthToCutOffRails)
                    End If

                ElseIf bIsVistaLuxeCollection Then

                    ' In VistaLuxe units fixed-direct-set head and sill rails span the full slab
                    ' width with 45 degree cuts at both ends. Other outer rails use "Rail Length",
                    ' plus 1/8 for a swinging-door transom in complementary products (30 becomes
                    ' 30.125). Intermediate rails use their raw length with no allowance.
                    If oSubunit.SubUnitType = WeltaRia.SubUnitTypes.LeftMostHorizontalSash Then

                        If bFixedDirectSetSash Then
                            Call AddNewPartInstruction(oStileRailPart, "Cut Length", CType(oParentSlab.Width, String))
                            Call AddNewPartInstruction(oStileRailPart, "Cut Angle 1", CType(45, String))
                            Call AddNewPartInstruction(oStileRailPart, "Cut Angle 2", CType(45, String))
                        Else
                            If bIsSwingingDoorTransom AndAlso bIsComplementaryProducts Then
                                AddNewPartInstruction(oStileRailPart, "Cut Length", CStr(1 / 8 + GetSubunitDimensionFloatValue(oSubunit, "Rail Length")))
                            Else
                                AddNewPartInstruction(oStileRailPart, "Cut Length", CType(GetSubunitDimensionFloatValue(oSubunit, "Rail Length"), String))
                            End If
                        End If

                    ElseIf oSubunit.SubUnitType = WeltaRia.SubUnitTypes.IntermediateHorizontalSash Then
                        Call AddNewPartInstruction(oStileRailPart, "Cut Length", CType(GetSubunitDimensionFloatValue(oSubunit, "Intermediate Rail Length"), String))
                    End If

                ElseIf bIsExteriorDoor Or bIsPivotDoor Then 'ex:transitional

                    'this could be for rails but most likely it will be for panel members
                    Dim nWidthToCutOffRails As Single
                    'use a greater cut off for extruded products than pvc
                    nWidthToCutOffRails = 0
                    ' No VistaLuxe test is needed here because VistaLuxe units were taken by the
                    ' branch above; any extruded exterior or pivot door adds 0.192.
                    If sPanelMaterial = "Extruded" Then
                        nWidthToCutOffRails = 0.192F
                        'PVC frames do not have any thickness so you could set it with no reduction in rail length, 
                        'Extruded frames have some thickness so you would need less than a 1/4 inch because of the cope on the connections of frames

                    End If

                    Select Case oSubunit.SubUnitType

                        Case WeltaRia.SubUnitTypes.LeftMostHorizontalSash

                            ' Fixed-direct-set rails take the full slab width with no extruded
                            ' allowance.
                            If bFixedDirectSetSash Then

                                Call AddNewPartInstruction(oStileRailPart, "Cut Length", CType(oParentSlab.Width, String))

                                ' The parentheses make the whole And the tested value, so the 45
                                ' degree angles are left off only when the miter flag is set and
                                ' this rail is the "Sill Rail". The head rail still gets both
                                ' angles in that case.
                                If (bMiteCut45DegreeCutAngleAdjustment And oSubunit.SubUnitName = "Sill Rail") = False Then
                                    Call AddNewPartInstruction(oStileRailPart, "Cut Angle 1", CType(45, String))
                                    Call AddNewPartInstruction(oStileRailPart, "Cut Angle 2", CType(45, String))
                                End If

                            Else
                                Call AddNewPartInstruction(oStileRailPart, "Cut Length", CType(nWidthToCutOffRails + GetSubunitDimensionFloatValue(oSubunit, "Rail Length"), String))
                            End If

                        Case WeltaRia.SubUnitTypes.IntermediateHorizontalSash
                            Call AddNewPartInstruction(oStileRailPart, "Cut Length", CType(nWidthToCutOffRails + GetSubunitDimensionFloatValue(oSubunit, "Intermediate Rail Length"), String))
                            'rail widths are set by hand

                    End Select

                Else

                    ' Reached only when none of the door-type flags is set. Glass size defaults to
                    ' the slab size and is replaced by the first Glass item's size if the window
                    ' has any; later items are ignored.
                    Dim nGlassLength As Single
                    Dim nGlassWidth As Single
                    Dim nPanelLength As Single = 0

                    nGlassWidth = oParentSlab.Width
                    nGlassLength = oParentSlab.Height
                    For Each oGlass As Glass In oWindow.Glass
                        nGlassWidth = oGlass.Width
                        nGlassLength = oGlass.Height
                        Exit For
                    Next oGlass

                    ' Full Lite panels derive the rail length from the glass width: plus 1/4 for
                    ' wood and plus 7/16 for other materials, rounded by GeneralMath.Round with a
                    ' 1/64 step. Example: glass width 24 gives 24.25 for wood and 24.4375
                    ' otherwise.
                    If sPanelStyle = "Full Lite" Then

                        If sPanelMaterial = "Wood" Then
                            'add 1/4" other wise sizes will be off
                            nPanelLength = GeneralMath.Round(nGlassWidth + 1 / 4, 1 / 64)
                        Else
                            nPanelLength = GeneralMath.Round(nGlassWidth + (7 / 16), 1 / 64)
                        End If

                    ElseIf nGlassWidth > 0 And nPanelStickingWidth = 5 / 8 And oWindow.Glass.Count > 0 And sPanelStyle <> "2 Lites Over 2 Panels" Then

                        If sPanelMaterial = "Wood" Then
                            'add 1/4" other wise sizes will be off
                            nPanelLength = GeneralMath.Round(nGlassWidth + 1 / 4, 1 / 64)
                        Else
                            nPanelLength = GeneralMath.Round(nGlassWidth + (7 / 16), 1 / 64)
                        End If

                    Else

                        ' Starts from "Rail Length" and is replaced only if both a "Left Stile"
                        ' and a "Right Stile" of the leftmost vertical type are found.
                        ' nTopStileWidth holds the left stile and nBottomStileWidth the right
                        ' stile, each widened by 1/32. If either stile is missing, the rail length
                        ' stands.
                        nPanelLength = GetSubunitDimensionFloatValue(oSubunit, "Rail Length")
                        Dim nTopStileWidth As Single = 0
                        Dim nBottomStileWidth As Single = 0

                        nWidth = oParentSlab.Width

                        'loop through all the parts to get the stile width
                        For Each oPart As AWindow In GetAllSlabSubUnits(oParentSlab)

                            If oPart.SubUnitType = WeltaRia.SubUnitTypes.LeftMostVerticalSash Then

                                If oPart.SubUnitName = "Left Stile" Then
                                    nTopStileWidth = GetSubunitDimensionFloatValue(oPart, "Overall Stile Width")
                                    nTopStileWidth += 1 / 32
                                ElseIf oPart.SubUnitName = "Right Stile" Then
                                    nBottomStileWidth = GetSubunitDimensionFloatValue(oPart, "Overall Stile Width")
                                    nBottomStileWidth += 1 / 32
                                End If

                                If nTopStileWidth > 0 And nBottomStileWidth > 0 Then
                                    ' Example: slab width 36 and two stiles of 4.5 give 4.53125
                                    ' each, 9.0625 in total. With 7/16 sticking the allowance is
                                    ' 1/16 + 13/16 = 0.875, so 36 - 9.0625 + 0.875 = 27.8125; with
                                    ' any other sticking the allowance is 1.25, giving 28.1875.
                                    If nPanelStickingWidth = 7 / 16 Then

                                        nPanelLength = nWidth - (nTopStileWidth + nBottomStileWidth) + ((1 / 16) + (13 / 16))
                                    Else
                                        nPanelLength = nWidth - (nTopStileWidth + nBottomStileWidth) + (1 + (1 / 4))
                                    End If

                                    nPanelLength = GeneralMath.Round(nPanelLength, 1 / 64)

                                    ' Exit For stops once both widths are known, so any later
                                    ' subunits are not examined.
                                    Exit For
                                End If

                            End If

                        Next oPart

                    End If

                    AddNewPartInstruction(oStileRailPart, "Cut Length", nPanelLength)

                End If

                ' Copied only when the panel assembly carries the instruction; without it the rail
                ' part gets no sticking width.
                If oPanelAssembly.Instructions("Panel Sticking Width") IsNot Nothing Then
                    AddNewPartInstruction(oStileRailPart, "Panel Sticking Width", oPanelAssembly.Instructions("Panel Sticking Width").Value)
                End If

                'rail parts
                If oSubunit.SubUnitName = "Head Rail" Then

                    ' Extruded rails are narrowed by one sticking width because sticking is on one
                    ' edge only. Example: overall width 4.75 and sticking 7/16 give a part width
                    ' of 4.3125; other materials keep 4.75.
                    Call AddNewPartInstruction(oStileRailPart, "Overall Rail Width", CType(GetSubunitDimensionFloatValue(oSubunit, "Overall Rail Width"), String))

                    'calculate the part width
                    'if extruded, then subtract the panel sticking width
                    If sPanelMaterial = "Extruded" Then
                        nPartWidth = GetSubunitDimensionFloatValue(oSubunit, "Overall Rail Width") - nPanelStickingWidth
                    Else
                        nPartWidth = GetSubunitDimensionFloatValue(oSubunit, "Overall Rail Width")
                    End If
                    AddNewPartInstruction(oStileRailPart, "Part Width", CType(nPartWidth, String))

                    AddNewPartInstruction(oStileRailPart, "Part Type", "Rail")
                    AddNewPartInstruction(oStileRailPart, "Part Orientation", "Head Rail")
                    ' The description says "Top Rail" while the orientation instruction keeps
                    ' "Head Rail".
                    oStileRailPart.Description = "Top Rail"
                    If oSubunit.Dimensions("Rail Width") IsNot Nothing Then
                        If oSubunit.Dimensions("Rail Width").CurrentAnswer IsNot Nothing Then
                            Call AddNewPartInstruction(oStileRailPart, "Rail Width", oSubunit.Dimensions("Rail Width").CurrentAnswer.DisplayName)
                            Call AddNominalStileRailWidthPartInstruction(oStileRailPart, oSubunit.Dimensions("Rail Width").CurrentAnswer.DisplayName)
                            ' The rail keeps "True" unless "Modify Stiles and Rails" was answered
                            ' "Yes" and the chosen width's display name lacks "Standard". This
                            ' block runs only when the "Rail Width" dimension and its current
                            ' answer both exist; otherwise none of the width instructions are
                            ' added.
                            Dim sStandardWidth As String = "True"
                            If bStandardWidth = True Then
                                If oSubunit.Dimensions("Rail Width").CurrentAnswer.DisplayName.Contains("Standard") = False Then
                                    sStandardWidth = "False"
                                End If
                            End If
                            AddNewPartInstruction(oStileRailPart, "Standard Width", sStandardWidth)
                        End If
                    End If

                ElseIf oSubunit.SubUnitName = "Sill Rail" Then

                    ' The sill rail follows the head rail rules: one sticking width is removed for
                    ' extruded material, and standard width uses the same bStandardWidth rule.
                    Call AddNewPartInstruction(oStileRailPart, "Overall Rail Width", CType(GetSubunitDimensionFloatValue(oSubunit, "Overall Rail Width"), String))

                    'calculate the part width
                    'if extruded, then subtract the panel sticking width
                    If sPanelMaterial = "Extruded" Then
                        nPartWidth = GetSubunitDimensionFloatValue(oSubunit, "Overall Rail Width") - nPanelStickingWidth
                    Else
                        nPartWidth = GetSubunitDimensionFloatValue(oSubunit, "Overall Rail Width")
                    End If
                    AddNewPartInstruction(oStileRailPart, "Part Width", CType(nPartWidth, String))

                    AddNewPartInstruction(oStileRailPart, "Part Type", "Rail")
                    AddNewPartInstruction(oStileRailPart, "Part Orientation", "Bottom Rail")
                    oStileRailPart.Description = "Bottom Rail"
                    If oSubunit.Dimensions("Rail Width") IsNot Nothing Then
                        If oSubunit.Dimensions("Rail Width").CurrentAnswer IsNot Nothing Then
                            Call AddNewPartInstruction(oStileRailPart, "Rail Width", oSubunit.Dimensions("Rail Width").CurrentAnswer.DisplayName)
                            Call AddNominalStileRailWidthPartInstruction(oStileRailPart, oSubunit.Dimensions("Rail Width").CurrentAnswer.DisplayName)
                            Dim sStandardWidth As String = "True"
                            If bStandardWidth = True Then
                                If oSubunit.Dimensions("Rail Width").CurrentAnswer.DisplayName.Contains("Standard") = False Then
                                    sStandardWidth = "False"
                                End If
                            End If
                            AddNewPartInstruction(oStileRailPart, "Standard Width", sStandardWidth)
                        End If
                    End If

                ElseIf oSubunit.SubUnitName.Contains("Intermediate Rail") Then

                    ' Intermediate rails have sticking on both edges, so extruded parts lose twice
                    ' the sticking width. Example: overall 5 with 5/8 sticking gives 5 - 1.25 =
                    ' 3.75.
                    Call AddNewPartInstruction(oStileRailPart, "Overall Intermediate Rail Width", CType(GetSubunitDimensionFloatValue(oSubunit, "Overall Intermediate Rail Width"), String))

                    'calculate the part width
                    'if extruded, then subtract the panel sticking width on both sides
                    If sPanelMaterial = "Extruded" Then
                        nPartWidth = GetSubunitDimensionFloatValue(oSubunit, "Overall Intermediate Rail Width") - (nPanelStickingWidth * 2)
                    Else
                        nPartWidth = GetSubunitDimensionFloatValue(oSubunit, "Overall Intermediate Rail Width")
                    End If
                    AddNewPartInstruction(oStileRailPart, "Part Width", CType(nPartWidth, String))

                    AddNewPartInstruction(oStileRailPart, "Part Type", "Intermediate Rail")
                    AddNewPartInstruction(oStileRailPart, "Part Orientation", "Intermediate Rail")
                    ' The description is the subunit's own name, so numbered intermediate rails
                    ' stay distinguishable.
                    oStileRailPart.Description = oSubunit.SubUnitName
                    If oSubunit.Dimensions("Intermediate Rail Width") IsNot Nothing Then
                        If oSubunit.Dimensions("Intermediate Rail Width").CurrentAnswer IsNot Nothing Then
                            Call AddNewPartInstruction(oStileRailPart, "Intermediate Rail Width", oSubunit.Dimensions("Intermediate Rail Width").CurrentAnswer.DisplayName)
                            Call AddNominalStileRailWidthPartInstruction(oStileRailPart, oSubunit.Dimensions("Intermediate Rail Width").CurrentAnswer.DisplayName)
                            Dim sStandardWidth As String = "True"
                            If bStandardWidth = True Then
                                If oSubunit.Dimensions("Intermediate Rail Width").CurrentAnswer.DisplayName.Contains("Standard") = False Then
                                    sStandardWidth = "False"
                                End If
                            End If
                            AddNewPartInstruction(oStileRailPart, "Standard Width", sStandardWidth)
                        End If
                    End If

                End If

                'mantel parts on the intermediate rail
                If oSubunit.SubUnitType = WeltaRia.SubUnitTypes.IntermediateHorizontalSash AndAlso (sMantel.Contains("Interior") Or sMantel.Contains("Exterior")) Then

                    Dim nMantelLength As Single
                    Dim iNumberOfSupportBlocks As Integer
                    Dim sInteriorSpecies As String
                    Dim sExteriorSpecies As String

                    nMantelLength = 2.125 + GetSubunitDimensionFloatValue(oSubunit, "Intermediate Rail Length")

                    'the number of support blocks depends on the mantel length
                    iNumberOfSupportBlocks = 5
                    ' Support blocks step with mantel length: under 11.625 gives 2, under 17.625
                    ' gives 3, under 22 gives 4, and anything else keeps the default of 5.
                    ' Example: rail length 12 gives a mantel of 14.125 and 3 blocks; rail length
                    ' 20 gives 22.125 and 5 blocks.
                    Select Case nMantelLength
                        Case Is < 11.625F
                            iNumberOfSupportBlocks = 2
                        Case Is < 17.625F
                            iNumberOfSupportBlocks = 3
                        Case Is < 22.0F
                            iNumberOfSupportBlocks = 4
                    End Select

                    If sMantel.Contains("Interior") Then
                        sInteriorSpecies = GetSpeciesFinishColorDescription(oWindow, "Panel", "Interior", True).Species

                        ' Each mantel side creates one mantel at the computed length and
                        ' iNumberOfSupportBlocks blocks at a fixed 1.46875 (1 15/32), both using
                        ' the interior species and finish.
                        oSlabInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Assembly Label", sAssemblyLabel))
                        oSlabInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Species", sInteriorSpecies))
                        oSlabInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CType(nMantelLength, String)))
                        CreatePartByLookup(oPanelAssembly, "Wood Part", "1851", "1851", "Interior Mantel", 1, sInteriorFinish, "Mantel", sProductSequenceCodePartSuffix, oSlabInstructionList, Nothing)

                        oSlabInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Assembly Label", sAssemblyLabel))
                        oSlabInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Species", sInteriorSpecies))
                        oSlabInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(1.46875)))
                        CreatePartByLookup(oPanelAssembly, "Wood Part", "1853", "1853", "Interior Mantel Support Block", iNumberOfSupportBlocks, sInteriorFinish, "Mantel Support Block", sProductSequenceCodePartSuffix, oSlabInstructionList, Nothing)
                    End If

                    If sMantel.Contains("Exterior") Then
                        sExteriorSpecies = GetSpeciesFinishColorDescription(oWindow, "Panel", "Exterior", True).Species

                        ' The exterior side mirrors the interior one, using the exterior species
                        ' and finish.
                        oSlabInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Assembly Label", sAssemblyLabel))
                        oSlabInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Species", sExteriorSpecies))
                        oSlabInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CType(nMantelLength, String)))
                        CreatePartByLookup(oPanelAssembly, "Wood Part", "1851", "1851", "Exterior Mantel", 1, sExteriorFinish, "Mantel", sProductSequenceCodePartSuffix, oSlabInstructionList, Nothing)

                        oSlabInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Assembly Label", sAssemblyLabel))
                        oSlabInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Species", sExteriorSpecies))
                        oSlabInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(1.46875)))
                        CreatePartByLookup(oPanelAssembly, "Wood Part", "1853", "1853", "Exterior Mantel Support Block", iNumberOfSupportBlocks, sExteriorFinish, "Mantel Support Block", sProductSequenceCodePartSuffix, oSlabInstructionList, Nothing)
                    End If

                End If

            ' Outer stiles. Part width follows the rail rule with one sticking width; cut length
            ' and tenon depend on whether the unit is a sliding door.
            Case WeltaRia.SubUnitTypes.LeftMostVerticalSash  'Stiles

                Call AddNewPartInstruction(oStileRailPart, "Overall Stile Width", CType(GetSubunitDimensionFloatValue(oSubunit, "Overall Stile Width"), String))

                'calculate the part width
                'if extruded, then subtract the panel sticking width
                If sPanelMaterial = "Extruded" Then
                    nPartWidth = GetSubunitDimensionFloatValue(oSubunit, "Overall Stile Width") - nPanelStickingWidth
                Else
                    nPartWidth = GetSubunitDimensionFloatValue(oSubunit, "Overall Stile Width")
                End If
                AddNewPartInstruction(oStileRailPart, "Part Width", CType(nPartWidth, String))

                If bIsSlidingDoor = True Then
                    ' Sliding stiles use "Stile Length" unchanged. The tenon type is set only for
                    ' 2 1/4" panels; thinner sliding panels get none here.
                    AddNewPartInstruction(oStileRailPart, "Cut Length", CType(GetSubunitDimensionFloatValue(oSubunit, "Stile Length"), String))

                    If sPanelThickness = "2 1/4""" Then

                        ' Contains("Active") also matches "Secondary Active", so both primary and
                        ' secondary active panels go this way.
                        If sPanelHinging.Contains("Active") Then 'active panel 

                            Dim bConfirmIfSecondaryActivePanel_PvcOrVinylTenon As Boolean
                            ' True only for a secondary active panel whose astragal location names
                            ' this very stile.
                            bConfirmIfSecondaryActivePanel_PvcOrVinylTenon = (sPanelHinging = "Secondary Active" And sAstragalLocation = oSubunit.SubUnitName)

                            Dim nSashWidth As Integer
                            ' Each size becomes 1 only when it exceeds its threshold and does not
                            ' count as equal under SinglesAreEqual. Example: a slab width of 50
                            ' gives nSashWidth 1, and exactly 48.25 gives 0.
                            If SinglesAreEqual(oParentSlab.Width, 48.25) Then '48
                                nSashWidth = 0
                            Else
                                nSashWidth = If(oParentSlab.Width > 48.25, 1, 0)
                            End If

                            Dim nSashHeight As Integer
                            If SinglesAreEqual(oParentSlab.Height, 95.65625) Then '80
                                nSashHeight = 0
                            Else
                                nSashHeight = If(oParentSlab.Height > 95.65625, 1, 0)
                            End If

                            ' The group holds if any size flag is 1 or the unit type or vintage is
                            ' one of those listed. Even then it applies only to the confirmed
                            ' secondary active stile, whose tenon type is the bare stile name.
                            ' Other active stiles get " Active With Brackets" when the brackets
                            ' answer is not empty, otherwise " Active".
                            If bConfirmIfSecondaryActivePanel_PvcOrVinylTenon = True And (nSashWidth Or nSashHeight Or sUnitType = "Complete Unit" Or _
                                sVintage = "#418" Or sVintage = "#918" Or sVintage = "#1218 Lock Location" Or sVintage = "#220") Then

                                AddNewPartInstruction(oStileRailPart, "Tenon Type", oSubunit.SubUnitName)

                            ElseIf sMeetingStileBrackets <> "" Then
                                AddNewPartInstruction(oStileRailPart, "Tenon Type", oSubunit.SubUnitName & " Active With Brackets")
                            Else
                                AddNewPartInstruction(oStileRailPart, "Tenon Type", oSubunit.SubUnitName & " Active")
                            End If


                        Else 'static/stationary panel

                            AddNewPartInstruction(oStileRailPart, "Tenon Type", oSubunit.SubUnitName & " Stationary")

                        End If

                    End If

                Else

                    ' Non-sliding stiles are shortened by 0.6875 only when both the
                    ' fixed-direct-set and miter flags are set. Example: stile length 80 gives a
                    ' cut length of 79.3125.
                    Dim nStileLength As Single
                    nStileLength = 0

                    If bFixedDirectSetSash = True And bMiteCut45DegreeCutAngleAdjustment = True Then
                        nStileLength = -0.6875
                    End If

                    AddNewPartInstruction(oStileRailPart, "Cut Length", CType(GetSubunitDimensionFloatValue(oSubunit, "Stile Length") + nStileLength, String))

                End If

                ' Applies to fixed-direct-set stiles of every door type, sliding included.
                If bFixedDirectSetSash = True Then
                    AddNewPartInstruction(oStileRailPart, "Cut Angle 1", CType(45, String))
                    AddNewPartInstruction(oStileRailPart, "Cut Angle 2", CType(45, String))
                End If

                If oPanelAssembly.Instructions("Panel Sticking Width") IsNot Nothing Then
                    AddNewPartInstruction(oStileRailPart, "Panel Sticking Width", oPanelAssembly.Instructions("Panel Sticking Width").Value)
                End If

                'stile parts
                AddNewPartInstruction(oStileRailPart, "Part Type", "Stile")
                ' Orientation is the stile's own name; unlike the rail branches, this branch
                ' leaves the part description unchanged.
                AddNewPartInstruction(oStileRailPart, "Part Orientation", oSubunit.SubUnitName)
                If oSubunit.Dimensions("Stile Width") IsNot Nothing Then
                    If oSubunit.Dimensions("Stile Width").CurrentAnswer IsNot Nothing Then
                        Call AddNewPartInstruction(oStileRailPart, "Stile Width", oSubunit.Dimensions("Stile Width").CurrentAnswer.DisplayName)
                        Call AddNominalStileRailWidthPartInstruction(oStileRailPart, oSubunit.Dimensions("Stile Width").CurrentAnswer.DisplayName)
                        Dim sStandardWidth As String = "True"
                        If bStandardWidth = True Then
                            If oSubunit.Dimensions("Stile Width").CurrentAnswer.DisplayName.Contains("Standard") = False Then
                                sStandardWidth = "False"
                            End If
                        End If
                        AddNewPartInstruction(oStileRailPart, "Standard Width", sStandardWidth)
                    End If
                End If

            ' Intermediate stiles have sticking on both edges like intermediate rails, so extruded
            ' parts lose twice the sticking width.
            Case WeltaRia.SubUnitTypes.IntermediateVerticalSash

                Call AddNewPartInstruction(oStileRailPart, "Overall Intermediate Stile Width", CType(GetSubunitDimensionFloatValue(oSubunit, "Overall Intermediate Stile Width"), String))

                'calculate the part width
                'if extruded, then subtract the panel sticking width
                If sPanelMaterial = "Extruded" Then
                    nPartWidth = GetSubunitDimensionFloatValue(oSubunit, "Overall Intermediate Stile Width") - (nPanelStickingWidth * 2)
                Else
                    nPartWidth = GetSubunitDimensionFloatValue(oSubunit, "Overall Intermediate Stile Width")
                End If
                AddNewPartInstruction(oStileRailPart, "Part Width", CType(nPartWidth, String))

                Dim nWidthToCutOffRails_Stiles As Single
                'use a greater cut off for extruded products than pvc
                nWidthToCutOffRails_Stiles = 0
                ' The 0.192 allowance here requires an exterior, non-VistaLuxe door with
                ' "Extruded" material; sliding, folding and stack doors get none.
                If bIsExteriorDoor = True And bIsVistaLuxeCollection = False Then
                    If sPanelMaterial = "Extruded" Then
                        nWidthToCutOffRails_Stiles = 0.192F
                    End If
                End If

                AddNewPartInstruction(oStileRailPart, "Cut Length", CType(nWidthToCutOffRails_Stiles + GetSubunitDimensionFloatValue(oSubunit, "Intermediate Stile Length"), String))

                If oPanelAssembly.Instructions("Panel Sticking Width") IsNot Nothing Then
                    AddNewPartInstruction(oStileRailPart, "Panel Sticking Width", oPanelAssembly.Instructions("Panel Sticking Width").Value)
                End If

                'intermediate stile parts
                AddNewPartInstruction(oStileRailPart, "Part Type", "Intermediate Stile")
                AddNewPartInstruction(oStileRailPart, "Part Orientation", "Intermediate Stile")
                oStileRailPart.Description = oSubunit.SubUnitName
                If oSubunit.Dimensions("Intermediate Stile Width") IsNot Nothing Then
                    If oSubunit.Dimensions("Intermediate Stile Width").CurrentAnswer IsNot Nothing Then
                        Call AddNewPartInstruction(oStileRailPart, "Intermediate Stile Width", oSubunit.Dimensions("Intermediate Stile Width").CurrentAnswer.DisplayName)
                        Call AddNominalStileRailWidthPartInstruction(oStileRailPart, oSubunit.Dimensions("Intermediate Stile Width").CurrentAnswer.DisplayName)
                        Dim sStandardWidth As String = "True"
                        If bStandardWidth = True Then
                            If oSubunit.Dimensions("Intermediate Stile Width").CurrentAnswer.DisplayName.Contains("Standard") = False Then
                                sStandardWidth = "False"
                            End If
                        End If
                        AddNewPartInstruction(oStileRailPart, "Standard Width", sStandardWidth)
                    End If
                End If

            ' Panels carry panel size instructions instead of part widths, and no "Panel Sticking
            ' Width" instruction is copied.
            Case WeltaRia.SubUnitTypes.Panel

                'panel dimensions
                'based on spec sheet for added to part dimensions

                If iWhichPart = 2 Then
                    ' Part 2 is reduced by 0.537 in both directions. Example: a 20 x 30 wood panel
                    ' becomes 19.463 x 29.463; any other iWhichPart keeps 20 x 30.
                    AddNewPartInstruction(oStileRailPart, "Panel Width", CType(GetSubunitDimensionFloatValue(oSubunit, "Wood Panel Width") - 0.537, String))
                    AddNewPartInstruction(oStileRailPart, "Panel Height", CType(GetSubunitDimensionFloatValue(oSubunit, "Wood Panel Height") - 0.537, String))
                Else
                    AddNewPartInstruction(oStileRailPart, "Panel Width", CType(GetSubunitDimensionFloatValue(oSubunit, "Wood Panel Width"), String))
                    AddNewPartInstruction(oStileRailPart, "Panel Height", CType(GetSubunitDimensionFloatValue(oSubunit, "Wood Panel Height"), String))
                End If

                ' The fractional-inch instructions are read back from the part but are not written
                ' by this method. The size suffix is appended to the description only when both
                ' come back non-empty, giving for example " (19 15/32 x 29 15/32)".
                Dim sPanelWidth As String = GetInstructionValues(oStileRailPart.Instructions("Panel Width (Fractional Inches)"))
                Dim sPanelHeight As String = GetInstructionValues(oStileRailPart.Instructions("Panel Height (Fractional Inches)"))
                If sPanelWidth <> "" And sPanelHeight <> "" Then
                    oStileRailPart.Description &= " (" & sPanelWidth & " x " & sPanelHeight & ")"
                End If

                'the cut length is the wood panel height
                AddNewPartInstruction(oStileRailPart, "Cut Length", CType(GetSubunitDimensionFloatValue(oSubunit, "Wood Panel Height"), String))

                'determine the part type value
                If sPanelProfile.Contains("Flat") Then
                    AddNewPartInstruction(oStileRailPart, "Part Type", "Flat Panel")
                ElseIf sPanelProfile.Contains("Raised") Then
                    AddNewPartInstruction(oStileRailPart, "Part Type", "Raised Panel")
                Else
                    AddNewPartInstruction(oStileRailPart, "Part Type", "Wood Panel")
                End If

        End Select

        'add the parent part instructions
        AddNewPartInstruction(oStileRailPart, "Part Class", "Wood Part")
        AddNewPartInstruction(oStileRailPart, "Color", sColor)


        'get the profile
        Dim sProfile As String = ""
        ' VistaLuxe exterior, transom or pivot units use their own profile lookup for all members
        ' except panels in complementary products. Those panels fall through to the later
        ' branches.
        If bIsVistaLuxeCollection = True And ((bIsExteriorDoor Or bIsSwingingDoorTransom Or bIsPivotDoor) And Not (bIsComplementaryProducts And oSubunit.SubUnitType = WeltaRia.SubUnitTypes.Panel)) Then

            'profile lines

            'go to the Transition Direct Set Transoms
            sProfile = GetPartProfile_Sash_VistaLuxeExteriorSwingingDoors(oWindow, oParentSlab, oSubunit, "WoodPart")

            'pencil glass setting into panel
            If oSubunit.SubUnitType = WeltaRia.SubUnitTypes.Panel Then

                'get the pencil glass setting into panel
                Dim sPanelGroove As String = ""
                Dim sPanelGrooveDirection As String = ""
                Dim sPencilSettingGlassPanel As String = ""

                sPanelGroove = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Groove", True)
                sPanelGrooveDirection = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Groove Direction", True)

                ' The groove instruction joins the two answers with " - " only when both are
                ' non-empty. Example: groove "G" with direction "D" gives "G - D", groove only
                ' gives "G", and neither adds no instruction.
                sPencilSettingGlassPanel = sPanelGroove
                If sPanelGrooveDirection <> "" Then
                    If sPencilSettingGlassPanel <> "" Then
                        sPencilSettingGlassPanel &= " - "
                    End If
                    sPencilSettingGlassPanel &= sPanelGrooveDirection
                End If
                'Wood Panel Grooves
                If sPencilSettingGlassPanel <> "" Then
                    'Setting Glass Width
                    AddNewPartInstruction(oStileRailPart, "Wood Panel Grooves", sPencilSettingGlassPanel)
                End If

            End If

        ElseIf (bIsExteriorDoor Or bIsPivotDoor) Or (bIsFoldingDoor Or bStackDoors Or bIsSlidingDoor) And (oSubunit.SubUnitType = WeltaRia.SubUnitTypes.IntermediateVerticalSash Or oSubunit.SubUnitType = WeltaRia.SubUnitTypes.IntermediateHorizontalSash Or oSubunit.SubUnitType = WeltaRia.SubUnitTypes.Panel) Then 'For Door units
            ' And binds tighter than Or, so this branch takes every exterior or pivot door, but
            ' folding, stack and sliding doors only for intermediate rails, intermediate stiles
            ' and panels. Their head rails, sill rails and outer stiles go on to the branches
            ' below.
            sProfile = GetPartProfile_WoodStilesAndRails_ExteriorSwingingDoors(oWindow, oParentSlab, oSubunit, oPanelAssembly, oStileRailPart, iWhichPart)


            'Folding / bifold door
        ElseIf bIsFoldingDoor Or bStackDoors Then

            ' Outer members of folding and stack doors reach this branch; a sliding door that is
            ' also multi-slide stops here rather than at the sliding branch.
            sProfile = GetPartProfile_WoodStilesAndRails_FoldingDoors(oWindow, oPanelAssembly, oStileRailPart)


            'sliding doors
        ElseIf bIsSlidingDoor Then

            ' Only outer members of sliding doors that are neither folding nor multi-slide get
            ' here. Units matching none of the branches keep an empty profile.
            sProfile = GetPartProfile_WoodStilesAndRails_SlidingDoors(oWindow, oParentSlab, oSubunit, oPanelAssembly, oStileRailPart)

        End If

        'add the profile and use it as the part id
        AddNewPartInstruction(oStileRailPart, "Profile", sProfile)
        ' The "Profile" instruction is added even when empty, but the part ID is replaced only by
        ' a non-empty profile, so an empty result leaves the existing ID in place.
        If sProfile <> "" Then
            oStileRailPart.ID = sProfile
        End If

    End Sub

#End Region

#End Region

End Class
