' Builds the assembly instructions attached to one door or sash panel's multilevel BOM. The
' slab-instructions method reads the parent unit's questions and product flags once, finds the
' slab's 1-based position among its siblings, and uses it to work out hinging. It then works out
' astragal, lock stile and meeting stile locations, adds a width instruction for each part, and
' finally adds the sticking width. The species method is independent: it turns the sash's interior
' and exterior species, finish and colour, plus the fingerjoint answers, into instructions. Both
' methods only add to or edit the Instructions collection of the BOM they are given.
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary


#Region "Add Sub-Unit BOM Assembly Instructions"

    ''' <summary>
    ''' Uses local variables throughout and returns nothing; its only output is what ends up in
    ''' oPanelAssembly.Instructions. The hinging step must come first, because the stile steps read
    ''' both oNewInstruction.Value and sHand afterwards. Each instruction is added once per call,
    ''' except those that are first checked for existence.
    ''' </summary>
    Private Sub AddSlabAssemblyInstructions(ByVal oSlab As AWindow, ByVal oPanelAssembly As MultilevelBom)

        Dim bR As Boolean
        Dim bSF48 As Boolean
        Dim bSlidingDoor As Boolean
        Dim bMultiSlide As Boolean
        Dim bCornerSection As Boolean
        Dim bSingleManual As Boolean
        Dim bSwingingDoorTransom As Boolean
        Dim oNewInstruction As MultilevelBomInstruction
        Dim nMainOSMDCW As Single
        Dim nLeftNumLitesWide As Single
        Dim nRightNumLitesWide As Single
        Dim nTempPanelNumber As Single
        Dim nSlabOSMDCW As Single
        Dim nSlabOSMDCH As Single
        Dim sHand As String
        Dim sHinging As String
        Dim sChildHinging As String
        Dim sAstragalLocation As String
        Dim sLockStileLocation As String
        Dim sMeetingStileLocation As String
        Dim sLeftNumberOfPanels As String
        Dim sRightNumberOfPanels As String
        Dim nSRStickingWidth As Single
        Dim sOperation As String
        Dim sFixedSide As String
        Dim sNumberPanelsWide As String
        Dim sLeftPanelMainOperation As String
        Dim bMilenixVistaLuxe As Boolean

        ' Each answer is the back-end value of a question in the parent unit's "Unit" group. Note
        ' which question feeds which variable: "Primary Panel" goes into sNumberPanelsWide and
        ' "Floating Panels" goes into sHinging.
        sOperation = GetQuestionCurrentBackEndValue(oSlab.ParentWindow, "Unit", "Operation", True, "")
        sFixedSide = GetQuestionCurrentBackEndValue(oSlab.ParentWindow, "Unit", "Sidelite Operation", True, "")
        sNumberPanelsWide = GetQuestionCurrentBackEndValue(oSlab.ParentWindow, "Unit", "Primary Panel", True, "")
        sHinging = GetQuestionCurrentBackEndValue(oSlab.ParentWindow, "Unit", "Floating Panels", True, "")
        sLeftNumberOfPanels = GetQuestionCurrentBackEndValue(oSlab.ParentWindow, "Unit", "Number of Left Panels", True, "")
        sRightNumberOfPanels = GetQuestionCurrentBackEndValue(oSlab.ParentWindow, "Unit", "Number of Right Panels", True, "")

        ' The product-type flags are checked as a chain later on: folding or multi-slide first,
        ' then exterior door, then the swinging transom. When a unit matches more than one, only
        ' the first matching branch is used.
        bSF48 = CC_IsFoldingDoorOrWindow(oSlab.ParentWindow)
        bR = CC_IsExteriorDoor(oSlab.ParentWindow)
        bSwingingDoorTransom = CC_IsSwingingDoorTransom(oSlab.ParentWindow)
        bSlidingDoor = CC_IsSlidingDoor(oSlab.ParentWindow)
        bMultiSlide = CC_IsMultiSlide(oSlab.ParentWindow)
        bCornerSection = CC_IsCornerSection(oSlab.ParentWindow)
        bSingleManual = CC_IsSingleManual(oSlab.ParentWindow)
        bMilenixVistaLuxe = (oSlab.ParentWindow.SeriesName = "VistaLuxe Collection")

        nTempPanelNumber = 0
        sChildHinging = ""

        'Add the Panel Hinging Question
        '------------------------------

        'Exterior Door Switch
        If bMilenixVistaLuxe And bR And sOperation = "Inswing" And sFixedSide = "Fixed - Direct Set" Then sOperation = "Outswing"

        'Calculate the panel position.
        For nPanels As Integer = 0 To oSlab.ParentWindow.SubUnits.Count - 1
            ' Matched by reference, not by name. If the slab is the third sub-unit (index 2), it
            ' becomes panel 3. If it is never found, the number stays 0.
            If oSlab.ParentWindow.SubUnits(nPanels) Is oSlab Then
                nTempPanelNumber = nPanels + 1
                Exit For
            End If
        Next


        ' Total panels across comes from the windowset's layout question. It stays 0 when there is
        ' no windowset or no such question, so none of the sliding-door cases for 1 to 4 panels
        ' will match.
        nMainOSMDCW = 0
        If oSlab.ParentWindow.ParentWindowset IsNot Nothing _
            AndAlso oSlab.ParentWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
            nMainOSMDCW = oSlab.ParentWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If

        nLeftNumLitesWide = 0
        nRightNumLitesWide = 0

        ' Counts that are blank or not numeric stay 0, which later makes every panel of a folding
        ' unit fall to the "Right" side.
        If IsNumeric(sLeftNumberOfPanels) Then nLeftNumLitesWide = CSng(sLeftNumberOfPanels)
        If IsNumeric(sRightNumberOfPanels) Then nRightNumLitesWide = CSng(sRightNumberOfPanels)

        If bMultiSlide Then
            ' For multi-slide units, the counts from the custom values replace whatever the
            ' question answers gave.
            nLeftNumLitesWide = CustomValue("ReturnMultiSlideDoor_NumberOfLeftPanels", oSlab.ParentWindow.ParentCommon, oSlab.ParentWindow)
            nRightNumLitesWide = CustomValue("ReturnMultiSlideDoor_NumberOfRightPanels", oSlab.ParentWindow.ParentCommon, oSlab.ParentWindow)
        End If

        'Add the Panel Hinging instruction
        nSlabOSMDCW = oSlab.Width
        nSlabOSMDCH = oSlab.Height

        ' The OSM size is simply the slab's own width and height, added before any hinging logic.
        AddNewAssembyInstruction(oPanelAssembly, "Panel OSM Width", nSlabOSMDCW)
        AddNewAssembyInstruction(oPanelAssembly, "Panel OSM Height", nSlabOSMDCH)

        ' sChildHinging keeps the raw hinging code so that later steps can test its characters and
        ' ending. The side suffix goes only on the lookup copy.
        sChildHinging = GetQuestionCurrentBackEndValue(oSlab.ParentWindow, "Unit", "Hinging", True, "")
        sLeftPanelMainOperation = sChildHinging

        ' A venting sidelite adds a hinge side to the lookup key. For example, "AL" with "Venting
        ' - Hinge Right" becomes "AL-R". Any other answer leaves the key unchanged.
        Select Case sFixedSide
            Case "Venting - Hinge Left"
                sLeftPanelMainOperation &= "-L"
            Case "Venting - Hinge Right"
                sLeftPanelMainOperation &= "-R"
        End Select

        ' Gives the default hand for every product type. Sliding doors overwrite it just below,
        ' and folding or multi-slide units overwrite the instruction value afterwards.
        sHand = PK_LookupAttribute((oSlab.ParentWindow), "202", sLeftPanelMainOperation, oSlab.SubUnitName, sOperation)

        If bSlidingDoor Then
            'Get the type from the character code.
            sHand = sChildHinging.Substring(CInt(nTempPanelNumber - 1), 1)
            If sHand = "A" Then sHand = "Active"
            If sHand = "F" Then sHand = "Fixed"
            If sHand = "S" Then sHand = "Stat"

            'Determine if stationary.
            If nMainOSMDCW = 4 And sHand = "Active" Then
                'check if it's a primary or secondary door in a four panel door
                If (sChildHinging.EndsWith("L") And nTempPanelNumber = 2) Or (sChildHinging.EndsWith("R") And nTempPanelNumber = 3) Then
                    sHand = "Primary Active"
                ElseIf (sChildHinging.EndsWith("L") And nTempPanelNumber = 3) Or (sChildHinging.EndsWith("R") And nTempPanelNumber = 2) Then
                    sHand = "Secondary Active"
                End If
            End If
        End If

        ' Starts out holding the looked-up or decoded hand. The branches below may replace it. Any
        ' product type they don't cover keeps sHand unchanged.
        oNewInstruction = New MultilevelBomInstruction("Panel Hinging", sHand)

        If bSF48 Or bMultiSlide Then
            ' A single panel with no left or right counts is treated as stationary. Otherwise,
            ' panels up to the left count are "Left" and the rest are "Right". For example, with
            ' left 2 and right 2, panel 3 is "Right".
            If nMainOSMDCW = 1 And nLeftNumLitesWide = 0 And nRightNumLitesWide = 0 Then
                oNewInstruction.Value = "Stationary"
                sChildHinging = "S"
            Else
                If (nTempPanelNumber <= nLeftNumLitesWide) Then
                    oNewInstruction.Value = "Left"
                    If bSF48 Then
                        sChildHinging &= "L"
                    End If
                Else
                    oNewInstruction.Value = "Right"
                    If bSF48 Then
                        sChildHinging &= "R"
                    End If
                End If
            End If
        ElseIf bR Then
            ' Only the single-letter hands L, R and S are renamed. Any other looked-up value
            ' passes through as it is.
            If sHand = "L" Then oNewInstruction.Value = "Left"
            If sHand = "R" Then oNewInstruction.Value = "Right"
            If sHand = "S" Then oNewInstruction.Value = "Stat"

        ElseIf bSwingingDoorTransom And bMilenixVistaLuxe Then
            oNewInstruction.Value = "Stat"

        End If

        oPanelAssembly.Instructions.Add(oNewInstruction)


        'Add Astragal and Lock Stile Instructions
        '-----------------------------------------

        sLockStileLocation = "N/A"
        sMeetingStileLocation = "N/A"
        sAstragalLocation = "N/A"

        If Not bSlidingDoor Then


            'Add Astragal Location :  Any visible rails.
            'SF48 and Multislide.
            If bSF48 Or bMultiSlide Then

                ' The astragal sits between the left and right stacks, so it is only placed when
                ' both sides have panels.
                If nLeftNumLitesWide > 0 And nRightNumLitesWide > 0 Then


                    ' When a primary panel is named, the astragal goes on the innermost panel of
                    ' the side opposite the primary. For example, with left 3, right 2 and "Right
                    ' Panel - OSV", panel 3 is the last left panel and gets "Right Stile".
                    If sNumberPanelsWide <> "" Then

                        'One on the right but not the left.
                        If oNewInstruction.Value = "Left" _
                                And nTempPanelNumber = nLeftNumLitesWide _
                                And sNumberPanelsWide = "Right Panel - OSV" Then
                            sAstragalLocation = "Right Stile"
                        ElseIf oNewInstruction.Value = "Right" _
                                        And nTempPanelNumber = nLeftNumLitesWide + 1 _
                                        And sNumberPanelsWide = "Left Panel - OSV" Then
                            sAstragalLocation = "Left Stile"
                        End If
                    ElseIf bSingleManual Then
                        ' With no primary panel named, a single-manual unit places the astragal
                        ' only on a side with an even panel count. For example, with left 2, right
                        ' 2 and 4 across, panel 2 equals 4 - 2, so it gets "Right Stile".
                        If nLeftNumLitesWide Mod 2 = 0 _
                                And oNewInstruction.Value = "Left" _
                                And nTempPanelNumber = nMainOSMDCW - nRightNumLitesWide Then
                            sAstragalLocation = "Right Stile"
                        ElseIf nRightNumLitesWide Mod 2 = 0 _
                                     And oNewInstruction.Value = "Right" _
                                     And nTempPanelNumber = nLeftNumLitesWide + 1 Then
                            sAstragalLocation = "Left Stile"
                        End If

                    End If


                End If
            ElseIf bR Then
                'Exterior door.
                If (sChildHinging.Contains("AA") Or sChildHinging = "AL" Or sChildHinging = "AR") Then
                    If (sChildHinging.EndsWith("L") And sHand = "R") Then
                        If sOperation = "Inswing" Then sAstragalLocation = "Right Stile" Else sAstragalLocation = "Left Stile"
                    ElseIf (sChildHinging.EndsWith("R") And sHand = "L") Then
                        If sOperation = "Inswing" Then sAstragalLocation = "Left Stile" Else sAstragalLocation = "Right Stile"
                    End If

                End If
            End If
            ' For non-sliding products this instruction is always added, even when its value is
            ' "N/A".
            AddNewAssembyInstruction(oPanelAssembly, "Astragal Location", sAstragalLocation)

            'Add Lock Stile Location :  Any visible rails.
            '-------------------------------------------
            If bSF48 Or bMultiSlide Then
                If nLeftNumLitesWide > 0 And nRightNumLitesWide > 0 Then

                    ' Mirrors the astragal rule: the lock stile goes on the innermost panel on the
                    ' same side as the named primary panel. For example, with left 3 and "Left
                    ' Panel - OSV", panel 3 gets "Right Stile".
                    If sNumberPanelsWide <> "" Then
                        'The oNewInstruction value is important since we do not want to use that on the wide set side of the primary panels.
                        If oNewInstruction.Value = "Left" _
                                    And nTempPanelNumber = nLeftNumLitesWide _
                                    And sNumberPanelsWide = "Left Panel - OSV" Then
                            sLockStileLocation = "Right Stile"
                        ElseIf oNewInstruction.Value = "Right" _
                                    And nTempPanelNumber = nLeftNumLitesWide + 1 _
                                    And sNumberPanelsWide = "Right Panel - OSV" Then
                            sLockStileLocation = "Left Stile"
                        End If
                    ElseIf bSingleManual Then
                        ' In single-manual units the lock stile goes on a side with an odd panel
                        ' count, which is the opposite of the even-count astragal rule. For
                        ' example, with left 3, panel 3 gets "Right Stile".
                        If Not nLeftNumLitesWide Mod 2 = 0 _
                                    And oNewInstruction.Value = "Left" _
                                    And nTempPanelNumber = nLeftNumLitesWide Then
                            sLockStileLocation = "Right Stile"
                        ElseIf Not nRightNumLitesWide Mod 2 = 0 _
                                    And oNewInstruction.Value = "Right" _
                                    And nTempPanelNumber = nLeftNumLitesWide + 1 Then
                            sLockStileLocation = "Left Stile"
                        End If
                    End If

                ElseIf sHinging = "Yes" Then
                    If nTempPanelNumber = 1 Then
                        sLockStileLocation = "Left Stile"

                    ElseIf nTempPanelNumber = nMainOSMDCW Then
                        sLockStileLocation = "Right Stile"
                    End If
                ElseIf oNewInstruction.Value = "Left" _
                    And nTempPanelNumber = nLeftNumLitesWide _
                    And nRightNumLitesWide = 0 Then
                    sLockStileLocation = "Right Stile"
                ElseIf oNewInstruction.Value = "Right" _
                    And nTempPanelNumber = 1 _
                    And nLeftNumLitesWide = 0 Then
                    sLockStileLocation = "Left Stile"
                End If
            ElseIf bR Then
                'Exterior door.
                Dim sStileHinging As String
                Dim sLeftStileOutOperationCheck As String
                Dim sRightStileOutOperationCheck As String
                ' Builds the lookup key from the hinging code, the optional venting suffix and the
                ' sub-unit name. For example, "AL", "Venting - Hinge Left" and sub-unit "Panel 1"
                ' give "AL-L-Panel 1".
                sStileHinging = sChildHinging
                Select Case sFixedSide
                    Case "Venting - Hinge Left"
                        sStileHinging &= "-L"
                    Case "Venting - Hinge Right"
                        sStileHinging &= "-R"
                End Select
                sStileHinging = sStileHinging & "-" & oSlab.SubUnitName

                ' The same table is asked about each stile. If both report "Lock Stile", the left
                ' stile wins because it is tested first.
                sLeftStileOutOperationCheck = PK_LookupAttribute((oSlab.ParentWindow), "268", sOperation, sStileHinging, "Left Stile")
                sRightStileOutOperationCheck = PK_LookupAttribute((oSlab.ParentWindow), "268", sOperation, sStileHinging, "Right Stile")

                If sLeftStileOutOperationCheck = "Lock Stile" Then
                    sLockStileLocation = "Left Stile"
                ElseIf sRightStileOutOperationCheck = "Lock Stile" Then
                    sLockStileLocation = "Right Stile"
                End If
            End If
            AddNewAssembyInstruction(oPanelAssembly, "Lock Stile Location", sLockStileLocation)

        ElseIf bSlidingDoor Then

            'Add Lock Stile Location :  Any visible rails.
            '-------------------------------------------
            If nMainOSMDCW = 1 Then
                'No instructions.
            ElseIf nMainOSMDCW = 2 Then
                ' In a two-panel slider the panels meet in the middle. An active panel also gets
                ' its lock stile on the outer edge, opposite the meeting stile.
                If nTempPanelNumber = 1 Then
                    sMeetingStileLocation = "Right Stile"
                    If sHand = "Active" Then sLockStileLocation = "Left Stile"
                ElseIf nTempPanelNumber = 2 Then
                    sMeetingStileLocation = "Left Stile"
                    If sHand = "Active" Then sLockStileLocation = "Right Stile"
                End If
            ElseIf nMainOSMDCW = 3 Then
                ' Stationary panels in a three-panel slider get no meeting or lock stile.
                If sHand <> "Stat" Then
                    'Meeting Stile Location.
                    If nTempPanelNumber = 1 Then
                        If Not sChildHinging.StartsWith("S") Then
                            sMeetingStileLocation = "Right Stile"
                            If sHand = "Active" Then sLockStileLocation = "Left Stile"
                        End If
                    ElseIf nTempPanelNumber = 2 Then
                        If Not sChildHinging.StartsWith("S") Then
                            sMeetingStileLocation = "Left Stile"
                            If sHand = "Active" Then sLockStileLocation = "Right Stile"

                            ' With "AFA", the fixed centre panel meets both active panels, so it
                            ' lists both stiles.
                            If sChildHinging = "AFA" Then sMeetingStileLocation = "Left Stile / Right Stile"
                        ElseIf sChildHinging.StartsWith("S") Then
                            sMeetingStileLocation = "Right Stile"
                            If sHand = "Active" Then sLockStileLocation = "Left Stile"
                        End If
                    ElseIf nTempPanelNumber = 3 Then
                        ' In a three-panel slider, panel 3 only gets stiles when the code starts
                        ' with "S" or is "AFA". With "AFA", its lock stile is set without checking
                        ' the hand.
                        If sChildHinging.StartsWith("S") Or sChildHinging = "AFA" Then
                            If sChildHinging.StartsWith("S") Then
                                'Lock Stile Location
                                sMeetingStileLocation = "Left Stile"
                                If sHand = "Active" Then sLockStileLocation = "Right Stile"
                            Else  '(sChildHinging = "AFA")
                                sMeetingStileLocation = "Left Stile"
                                sLockStileLocation = "Right Stile"
                            End If
                        End If
                    End If
                End If
            ElseIf nMainOSMDCW = 4 Then
                ' In a four-panel slider the outer pairs meet. On the centre pair, the trailing L
                ' or R decides whether each inner stile gets the astragal or the lock stile. With
                ' "FAAFR", panel 2 gets "Right Stile" as its astragal and panel 3 gets "Left
                ' Stile" as its lock stile.
                If nTempPanelNumber = 1 Then
                    sMeetingStileLocation = "Right Stile"
                ElseIf nTempPanelNumber = 2 Then
                    sMeetingStileLocation = "Left Stile"
                    If sChildHinging.EndsWith("R") Then
                        sAstragalLocation = "Right Stile"
                    Else
                        sLockStileLocation = "Right Stile"
                    End If
                ElseIf nTempPanelNumber = 3 Then
                    sMeetingStileLocation = "Right Stile"
                    If sChildHinging.EndsWith("L") Then
                        sAstragalLocation = "Left Stile"
                    Else
                        sLockStileLocation = "Left Stile"
                    End If
                ElseIf nTempPanelNumber = 4 Then
                    sMeetingStileLocation = "Left Stile"
                End If
            End If


            If sLockStileLocation <> "N/A" Then
                AddNewAssembyInstruction(oPanelAssembly, "Lock Stile Location", sLockStileLocation)
            End If
            If sMeetingStileLocation <> "N/A" Then
                AddNewAssembyInstruction(oPanelAssembly, "Meeting Stile Location", sMeetingStileLocation)
            End If
            If sAstragalLocation <> "N/A" Then
                AddNewAssembyInstruction(oPanelAssembly, "Astragal Location", sAstragalLocation)
            End If

        End If

        'Add Panel Vertical and Horizontal Rail Overall Width Instructions
        '------------------------------------------------

        Dim nOverAllWidth_PanelStile As Single = 0
        Dim nOverAllWidth_PanelTopRail As Single = 0
        Dim nOverAllWidth_PanelInterRail As Single = 0
        Dim nOverAllWidth_PanelBottomRail As Single = 0
        Dim nOverAllWidth_PanelInterStile As Single = 0
        Dim nOverAllWidth_PanelWoodPanel As Single

        ' Hinged patio doors take a different route below. Every other product walks the slab's
        ' sub-units and adds one width instruction per part, named after that sub-unit.
        If oSlab.ProductType <> VSAConstants.ProductTypeConstants.MANU_HingedPatioDoor Then
            For Each oUnit As Window In GetAllSlabSubUnits(oSlab)
                Select Case oUnit.SubUnitType
                    Case VSAConstants.SubUnitConstants.Stile
                        'Stile
                        nOverAllWidth_PanelStile = GetSubunitDimensionFloatValue(oUnit, "Overall Stile Width")
                        AddNewAssembyInstruction(oPanelAssembly, oUnit.SubUnitName & " Overall Width", nOverAllWidth_PanelStile)

                        If bSlidingDoor Then
                            AddNewAssembyInstruction(oPanelAssembly, "Stile Width", nOverAllWidth_PanelStile)
                        End If

                    Case VSAConstants.SubUnitConstants.Rail
                        'Rail
                        nOverAllWidth_PanelTopRail = GetSubunitDimensionFloatValue(oUnit, "Overall Rail Width")
                        ' Sliding doors only report rails named "Head Rail" or "Sill Rail", under
                        ' both an Overall Width name and a plain Width name. Rails with any other
                        ' name add nothing here.
                        If bSlidingDoor Then
                            Select Case oUnit.SubUnitName
                                Case "Head Rail"
                                    AddNewAssembyInstruction(oPanelAssembly, "Top Rail Overall Width", nOverAllWidth_PanelTopRail)
                                    AddNewAssembyInstruction(oPanelAssembly, "Top Rail Width", nOverAllWidth_PanelTopRail)
                                Case "Sill Rail"
                                    AddNewAssembyInstruction(oPanelAssembly, "Bottom Rail Overall Width", nOverAllWidth_PanelTopRail)
                                    AddNewAssembyInstruction(oPanelAssembly, "Bottom Rail Width", nOverAllWidth_PanelTopRail)
                            End Select
                        Else
                            AddNewAssembyInstruction(oPanelAssembly, oUnit.SubUnitName & " Overall Width", nOverAllWidth_PanelTopRail)
                        End If

                    Case VSAConstants.SubUnitConstants.IntermediateRail
                        'Intermediate Rail
                        nOverAllWidth_PanelInterRail = GetSubunitDimensionFloatValue(oUnit, "Overall Intermediate Rail Width")
                        AddNewAssembyInstruction(oPanelAssembly, oUnit.SubUnitName & " Overall Width", nOverAllWidth_PanelInterRail)

                        'Cross Rail Location
                        Dim sFromLocationFraction As String
                        Dim nFromLocation As Single
                        nFromLocation = GetSubunitDimensionFloatValue(oUnit, "Intermediate Rail Location from Bottom of Slab")

                        ' Several intermediate rails build up one comma-separated list. For
                        ' example, rails at 20 and 40 give "20, 40". A location of zero or less is
                        ' left out.
                        If nFromLocation > 0 Then
                            If oPanelAssembly.Instructions.Item("Cross Rail Location") Is Nothing Then
                                AddNewAssembyInstruction(oPanelAssembly, "Cross Rail Location", nFromLocation)
                            Else
                                oPanelAssembly.Instructions.Item("Cross Rail Location").Value = oPanelAssembly.Instructions.Item("Cross Rail Location").Value & ", " & nFromLocation

                                If Not oPanelAssembly.Instructions.Item("Cross Rail Location (Fractional Inches)") Is Nothing Then
                                    ' Rounded to the nearest 1/64 inch, with an inch mark added.
                                    ' This only extends a fractional instruction that already
                                    ' exists in the assembly, because this method never creates
                                    ' one.
                                    sFromLocationFraction = GeneralMath.ConvertDecimalToFraction(nFromLocation, 0.015625F, GeneralMath.RoundDirection.Nearest) & """"
                                    oPanelAssembly.Instructions.Item("Cross Rail Location (Fractional Inches)").Value = oPanelAssembly.Instructions.Item("Cross Rail Location (Fractional Inches)").Value & ", " & sFromLocationFraction
                                End If
                            End If
                        End If


                    Case VSAConstants.SubUnitConstants.IntermediateStile

                        nOverAllWidth_PanelInterStile = GetSubunitDimensionFloatValue(oUnit, "Overall Intermediate Stile Width")
                        AddNewAssembyInstruction(oPanelAssembly, oUnit.SubUnitName & " Overall Width", nOverAllWidth_PanelInterStile)

                    Case VSAConstants.SubUnitConstants.RecPanel

                        nOverAllWidth_PanelWoodPanel = GetSubunitDimensionFloatValue(oUnit, "Wood Panel Width")
                        ' Only the first panel with a given sub-unit name adds its width and
                        ' height, so repeated panel names don't produce duplicate instructions.
                        If oPanelAssembly.Instructions(oUnit.SubUnitName & " Overall Width") Is Nothing Then
                            AddNewAssembyInstruction(oPanelAssembly, oUnit.SubUnitName & " Overall Width", nOverAllWidth_PanelWoodPanel)
                        End If
                        Dim sOverallHeight = GetSubunitDimensionFloatValue(oUnit, "Wood Panel Height")
                        If oPanelAssembly.Instructions(oUnit.SubUnitName & " Overall Height") Is Nothing Then
                            AddNewAssembyInstruction(oPanelAssembly, oUnit.SubUnitName & " Overall Height", sOverallHeight)
                        End If

                End Select

            Next
        ElseIf oSlab.ProductType = VSAConstants.ProductTypeConstants.MANU_HingedPatioDoor Then
            'Milenix wants the Lift and Slide Door Instructions
            Dim arrArguments(0) As Object
            ' The slab is passed as the only argument to each library function. These functions
            ' are called by class and method name, and their results are converted to Single on
            ' assignment.
            arrArguments(0) = oSlab

            nOverAllWidth_PanelTopRail = LibraryObject.RunPKLibraryClassFunction(1010, "WindowDimensionFiltering_LiftAndSlide", "GetOverallTopRailWidth", arrArguments)
            nOverAllWidth_PanelBottomRail = LibraryObject.RunPKLibraryClassFunction(1010, "WindowDimensionFiltering_LiftAndSlide", "GetOverallBottomRailWidth", arrArguments)
            nOverAllWidth_PanelStile = LibraryObject.RunPKLibraryClassFunction(1010, "WindowDimensionFiltering_LiftAndSlide", "GetOverallStileWidth", arrArguments)
            nOverAllWidth_PanelInterStile = LibraryObject.RunPKLibraryClassFunction(1010, "WindowDimensionFiltering_LiftAndSlide", "GetOverallStileWidth", arrArguments)
            AddNewAssembyInstruction(oPanelAssembly, "Head Rail Overall Width", nOverAllWidth_PanelTopRail)
            AddNewAssembyInstruction(oPanelAssembly, "Sill Rail Overall Width", nOverAllWidth_PanelBottomRail)
            AddNewAssembyInstruction(oPanelAssembly, "Left Stile Overall Width", nOverAllWidth_PanelStile)
            AddNewAssembyInstruction(oPanelAssembly, "Right Stile Overall Width", nOverAllWidth_PanelInterStile)
        End If

        'Add the panel sticking width for square cuts
        nSRStickingWidth = GetSRPanelStickingWidth(oSlab)
        AddNewAssembyInstruction(oPanelAssembly, "Panel Sticking Width", nSRStickingWidth)

    End Sub

#End Region

#Region "Add Species Finish Assembly Instructions - Door Panels"

    ''' <summary>
    ''' Adds the species, finish, colour and fingerjoint instructions for a door panel. It reads the
    ''' interior and exterior species-finish-colour descriptions of the parent unit's sash.
    ''' </summary>
    Private Sub AddSpeciesFinishAssemblyInstructions_DoorPanels(ByVal oSlab As AWindow, ByVal oPanelAssembly As MultilevelBom)

        'Determine if we are using Vinyl or Wood.
        Dim sSashMaterial As String
        Dim oExteriorSpecies As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim oInteriorSpecies As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim sDW_Color As String
        Dim sLEDF As String
        Dim sFingerJoints As String
        Dim sFinishColor As String
        Dim sSpecies As String
        Dim sInteriorSpecies As String
        Dim sPanelSpecies As String
        Dim sFinishJoints As String

        sSashMaterial = GetQuestionCurrentBackEndValue(oSlab.ParentWindow, "Unit", "Sash Material", True, "")
        oInteriorSpecies = GetSpeciesFinishColorDescription(oSlab.ParentWindow, "Sash", "Interior", True)

        oExteriorSpecies = GetSpeciesFinishColorDescription(oSlab.ParentWindow, "Sash", "Exterior", True)
        sDW_Color = oExteriorSpecies.DW_Color
        sLEDF = oExteriorSpecies.Finish
        ' Colours and species are taken from opposite sides. The finish type and exterior colour
        ' come from the exterior description, while the interior colour comes from the interior
        ' one.
        sFinishColor = oInteriorSpecies.ColorFinish
        sSpecies = oExteriorSpecies.Species
        sInteriorSpecies = oInteriorSpecies.Species
        sPanelSpecies = oInteriorSpecies.Species
        ' A wood sash lists both species as interior then exterior, for example
        ' "Interior/Exterior". Any other material gives only the interior species.
        If sSashMaterial = "Wood" Then
            sPanelSpecies &= "/" & oExteriorSpecies.Species
        End If

        'Bug # 7951
        sFinishJoints = ""

        sFingerJoints = GetQuestionCurrentBackEndValue(oSlab.ParentWindow, "Species-Finish-Color", "Fingerjoints", True, "")

        ' "Specify" takes the specific answer for stiles, the whole-unit "no fingerjoints" choice
        ' becomes "No", and any other answer is passed through unchanged.
        Select Case sFingerJoints
            Case "Specify Fingerjoint Options"
                sFinishJoints = GetQuestionCurrentBackEndValue(oSlab.ParentWindow, "Species-Finish-Color", "Fingerjoint Stiles", True, "")

            Case "Entire Unit No Fingerjoints (visible parts)"
                sFinishJoints = "No"

            Case Else
                sFinishJoints = sFingerJoints
        End Select

        'Run the parameters to the new instructions.
        AddNewAssembyInstruction(oPanelAssembly, "Finish Type", sLEDF)
        AddNewAssembyInstruction(oPanelAssembly, "Panel Species", sPanelSpecies)
        AddNewAssembyInstruction(oPanelAssembly, "Interior Species", sInteriorSpecies)
        AddNewAssembyInstruction(oPanelAssembly, "Exterior Species", sSpecies)
        AddNewAssembyInstruction(oPanelAssembly, "Exterior Color", sDW_Color)
        AddNewAssembyInstruction(oPanelAssembly, "Interior Color", sFinishColor)
        AddNewAssembyInstruction(oPanelAssembly, "Stile Fingerjoints", sFinishJoints)
    End Sub

#End Region

End Class
