Imports TormeVex

Imports TormeVex.ToolBox
Imports TormeVex.GeneralMath

Imports WeltaRia
Imports WeltaRia.Services

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region " Master Parts List Creation "

    ''' <summary>
    '''  Create ExtensionJambs BOM
    ''' </summary>
    Private Sub VinylAddExtensionJambParts(ByVal common As AVSACommon)

        '' quit
        '	This exists no matter what. This checks the array list of windows. In cases where we are using a repeat along with a special unit, then this part list should only create
        '	once for every individual special unit. this fixes Bug AI100 where the part list would create and then overwrite itself for the number of times that row had a repeat. 
        Dim SMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(common.Windows(0))
        ' Only the first window of a sub mull group builds this list. Without this check, a
        ' repeated row would rebuild and overwrite the list once per repeat.
        If Not SMG.WIDs(0) Is common.Windows(0) Then
            Exit Sub
        End If

        Dim bIsForgent2_0 As Boolean = False
        If CC_IsForgent2_0(common.Windows(0)) Then
            bIsForgent2_0 = True
        End If

        ' Exterior doors and swinging-door transoms in the series named here get no extension jamb
        ' or casing stop parts at all.
        If (CC_IsExteriorDoor(common.Windows(0)) Or CC_IsSwingingDoorTransom(common.Windows(0))) And common.Windows(0).SeriesName = "Latitude Series" Then
            Exit Sub
        End If

        '' get BOM from common
        Dim bom As MultilevelBom = Nothing
        ' Uses the existing BOM of this name when there is one. Parts then append to a list
        ' another builder may already have started.
        If common.MultiLevelBOM("Interior Casing/Accessories") Is Nothing Then
            bom = New MultilevelBom("Interior Casing/Accessories", 1)
        Else
            bom = common.MultiLevelBOM("Interior Casing/Accessories")
        End If

        '' variables needed
        Dim wBOM As AWindow
        Dim dJambExtensionLength, dTempCutLength As Single
        Dim config As CompSegment()
        Dim dJambWidth, dOverallFrameHeight, dOverallFrameWidth, dJambBaseWidth, dJambWOUnit, dCasingStopWoodWidth As Single
        Dim sLookUpCommand, sIsThereStop, SpeciesMakeUp, sSpeciesMakeUp, sJambWidth, sExtensionJambFinish, sExtensionJambSpecies As String
        Dim sJambWidthFraction, sAttrComboQuestion, sInstallationPrep, sExtensionJambColor, sExtensionJambColorFinish, sJambBase, sJambAngle As String
        Dim sJambInstallationOptions, sKerfJambs, sExtensionLookupID, sModelSeries, sLeftOfThisJamb, sOtherSideCheck, sBomPartID As String
        Dim sBoyd, sExtensionJambLength, sJambGroove, sCasingStopWoodLookup, sCasingStopWoodDesc, sInfoExtensionJambs As String
        Dim sExtensionJambWidth, sExtensionJambWidthWUnit, sUnitPerformance, sProductSequenceCode, sProductID, sSeries As String
        Dim sExtensionJambSkinPART, sExtensionJambLocation, sBOMPartDescription As String
        Dim bInsideToOutside, bNeedExtensionsInHead, bNeedExtensionsInSides, bIsStockLongJamb, bIsAwning, bIsCasement As Boolean
        Dim bIsCasementBay, bIsCasementBow, bIsDoubleHung, bIsDoubleHungBay, bNeedSlidingDoorExtensionJambClips As Boolean
        Dim bIsSlidingDoorFSC, bIsSlidingDoorTransom_FSC, bHasReinforcedMull, bIsRadiusHead, bIsSlidingDoor, bNeedMullExtensionJambClips As Boolean
        Dim bJambsShippingLoose As Boolean
        Dim dExtendTagWith As Single
        Dim bomInstructions As MultilevelBomInstructionList

        ''-------- GET CASING WINDOW QUESTION VALUE-------'
        sSeries = common.Windows(0).SeriesName.ToString

        sJambAngle = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
        sJambBase = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False, "")
        sExtensionJambLocation = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Stool Prep", True, "")
        sOtherSideCheck = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Other Jamb Depth", True, "")
        sIsThereStop = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Casing Stops", True, "")
        sAttrComboQuestion = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Frame Groove Filler", True, "")
        sInstallationPrep = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Installation Prep", True, "")

        bIsSlidingDoorFSC = CC_IsFSCSlidingDoor(common.Windows(0))
        bIsSlidingDoorTransom_FSC = CC_IsFSCSlidingDoorTransom(common.Windows(0))

        ' If sseries is an Forgent or Forgent FSC set JambAngle value '
        If sSeries = "Forgent Series" Or bIsSlidingDoorFSC Or bIsSlidingDoorTransom_FSC Then
            ' For this series and FSC units, both casing stops and extension jambs go into the
            ' "Extension Jambs" BOM instead.
            If common.MultiLevelBOM("Extension Jambs") Is Nothing Then
                bom = New MultilevelBom("Extension Jambs", 1)
            Else
                bom = common.MultiLevelBOM("Extension Jambs")
            End If

            ' If this is a Forgent Extension Jamb set Other only value to JambDepth value '
            If sJambAngle = "Other" Then
                sJambAngle = sOtherSideCheck
            End If
        End If

        sLeftOfThisJamb = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Offset Jambs", True, "")
        bInsideToOutside = False
        ' bInsideToOutside controls the offset rules below: the tag widening, shorter stop cuts,
        ' zero trims and no stop cart name.
        If sLeftOfThisJamb = "All Sides Offset" Then
            bInsideToOutside = True
        End If
        ' Both answers are fraction strings. If the depth is not above the base, the whole
        ' extension jamb block below is skipped.
        dJambWOUnit = Frac2Num(sJambAngle)
        dJambBaseWidth = Frac2Num(sJambBase)
        ' Extension width is jamb depth minus jamb base. For example, 6.5 - 2.25 = 4.25, which is
        ' shown to the nearest 1/64 as 4 1/4 with an inch mark.
        dJambWidth = dJambWOUnit - dJambBaseWidth
        sJambWidth = GeneralMath.ConvertDecimalToFraction(dJambWidth, 0.015625F, GeneralMath.RoundDirection.Nearest) & Chr(34)
        config = GetConfigurationsCompSegs_ADPTempWorkaround(SMG.WIDs, False, False, True)

        '' if no configurations, then not needed
        If config Is Nothing Then Exit Sub
        Dim csExtensionJambs As New CompSettings

        '' CC WINDOWS
        bIsCasementBow = CC_IsCasementBow(common.Windows(0))
        bIsCasementBay = CC_IsCasementBay(common.Windows(0))
        bIsDoubleHungBay = CC_IsDoubleHungBay(common.Windows(0))

        '' GET EXTENSION JAMB SPECIES AND FINISH
        sExtensionJambSpecies = GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Extension Jamb Species", True, "")
        sExtensionJambFinish = GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Extension Jamb Finish", True, "")
        sKerfJambs = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Kerf Jambs", True, "")
        sUnitPerformance = GetQuestionCurrentBackEndValue(common.Windows(0), "Performance", "Performance", True, "")

        ' Bay and bow units take species and finish from the combined extension jamb and head/seat
        ' board questions instead.
        If bIsCasementBay Or bIsCasementBow Or bIsDoubleHungBay Then
            sExtensionJambSpecies = GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Species", True, "")
            sExtensionJambFinish = GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Finish", True, "")
        End If

        sSpeciesMakeUp = sExtensionJambSpecies
        sInfoExtensionJambs = ""

        '' GET JAMBS APPLIED VALUE
        sJambInstallationOptions = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True, "")

        dOverallFrameWidth = 0
        dOverallFrameHeight = 0
        dCasingStopWoodWidth = 0
        sExtensionJambLength = "0"
        dTempCutLength = 0
        sCasingStopWoodDesc = ""
        sCasingStopWoodLookup = "0"
        sExtensionJambWidth = "0"
        sJambWidthFraction = ""
        sExtensionJambWidthWUnit = "0"
        sExtensionLookupID = sSeries
        sLookUpCommand = ""
        sBOMPartDescription = ""
        sBomPartID = ""
        dJambExtensionLength = 0

        '' GET WINDOW TYPE
        bIsCasement = CC_IsCasement(common.Windows(0))
        bIsAwning = CC_IsAwning(common.Windows(0))
        bIsDoubleHung = CC_IsDoubleHung(common.Windows(0))
        sProductID = CustomString("ReturnWindowProductName", Nothing, common.Windows(0))

        '' GET UNIT QUESTION VALUES
        sModelSeries = GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Model", True, "")

        '' casing question values
        bIsSlidingDoor = False
        bIsRadiusHead = False
        ' The scan stops at the first radius head window. bIsSlidingDoor therefore reflects only
        ' the windows checked before that one.
        For Each win As AWindow In SMG.WIDs
            If CC_IsRadiusHead(win) Then
                bIsRadiusHead = True
                Exit For
            End If
            If CC_IsSlidingDoor(win) Then
                bIsSlidingDoor = True
            End If
        Next

        bNeedSlidingDoorExtensionJambClips = False
        If sModelSeries = "Glastra/Wood" And sInstallationPrep.Contains("Remove Fin") Then
            bNeedSlidingDoorExtensionJambClips = True
        End If

        '' PART LENGTH VALUE
        wBOM = common.Windows(0)
        bomInstructions = New MultilevelBomInstructionList
        sProductSequenceCode = CustomString("ReturnProductSequenceCodeFrame", wBOM.ParentCommon, wBOM)
        sBoyd = "-"
        sExtensionJambColor = GetSpeciesFinishColorDescription(common.Windows(0), "Extension Jambs", "Interior", True).Color
        sExtensionJambColorFinish = GetSpeciesFinishColorDescription(common.Windows(0), "Extension Jambs", "Interior", True).Finish
        SpeciesMakeUp = sExtensionJambColor & " " & sExtensionJambColorFinish
        sExtensionJambSkinPART = sExtensionJambSpecies
        sJambGroove = ""
        bNeedExtensionsInSides = False
        bNeedExtensionsInHead = False
        bNeedMullExtensionJambClips = False
        ' Right mulls take precedence over top mulls for each window. The last window with a mull
        ' sets the mull clip flag, which depends only on sProductID.
        For Each win As AWindow In SMG.WIDs
            If win.RightMulls.Count > 0 Then
                bNeedExtensionsInSides = True

                Select Case sProductID
                    Case "DoubleSlidingDoor"
                        bNeedMullExtensionJambClips = True
                    Case "TripleSlidingDoor"
                        bNeedMullExtensionJambClips = True
                    Case "QuadSlidingDoor"
                        bNeedMullExtensionJambClips = True
                    Case Else
                        bNeedMullExtensionJambClips = False
                End Select
            ElseIf win.TopMulls.Count > 0 Then
                bNeedExtensionsInHead = True

                Select Case sProductID
                    Case "DoubleSlidingDoor"
                        bNeedMullExtensionJambClips = True
                    Case "TripleSlidingDoor"
                        bNeedMullExtensionJambClips = True
                    Case "QuadSlidingDoor"
                        bNeedMullExtensionJambClips = True
                    Case Else
                        bNeedMullExtensionJambClips = False
                End Select
            End If
        Next

        bHasReinforcedMull = False
        If SMG.Mulls.Count > 0 Then
            For Each oMull As Mull In SMG.Mulls
                If oMull.SelectedMullOption IsNot Nothing AndAlso oMull.SelectedMullOption.BackendName = "Reinforced 1/2"" Mull" Then
                    bHasReinforcedMull = True
                End If
            Next

            ' With jambs applied, depth of 7 or more and a reinforced mull, jambs that ship loose
            ' flip the answer to "No". That changes the cart name to Loose and marks the clips as
            ' shipped loose.
            If sJambInstallationOptions = "Yes" AndAlso dJambWOUnit >= 7 Then
                If bHasReinforcedMull Then
                    bJambsShippingLoose = CC_AreJambsShippingLoose(wBOM)
                    If bJambsShippingLoose Then
                        sJambInstallationOptions = "No"
                    End If
                End If
            End If
        End If

        bIsStockLongJamb = False
        ' The offset tag is 0.8125 for bIsForgent2_0 units and 0.5 otherwise. The fin-removal
        ' answer does not change it.
        If bInsideToOutside Then
            dExtendTagWith = 0
            If sInstallationPrep.Contains("Remove Fin") And Not bIsForgent2_0 Then
                dExtendTagWith = 0.5
            ElseIf sInstallationPrep.Contains("Remove Fin") And bIsForgent2_0 Then
                dExtendTagWith = 0.8125
            ElseIf bIsForgent2_0 Then
                dExtendTagWith = 0.8125
            Else
                dExtendTagWith = 0.5
            End If

            ' Widens the base by the offset tag. This lowers the extension width further down, and
            ' the depth check before the extension jamb block also sees the wider base. dJambWidth
            ' was taken at 102, before this step, so the stock path still uses the untagged width.
            dJambBaseWidth = dJambBaseWidth + dExtendTagWith

        End If

        '************** CASING STOP ************'
        If sIsThereStop.Contains("Yes") Or bInsideToOutside Then

            Dim sJambPartPrefix As String
            Dim instr As MultilevelBomInstruction
            Dim sOrientation, sExtensionJambOrientation, sProfileName As String

            '*******Begin loop to add casing stop parts to the BOM*************

            Dim casingStopSegs() As CompSegment = RotateCompSegments(config)
            For Each compSeg As CompSegment In casingStopSegs
                sOrientation = CType(compSeg.Orientation, Orientation).ToString
                sExtensionJambOrientation = ""

                If sOrientation = "Head" Or sOrientation = "Sill" Then
                    sExtensionJambOrientation = "Horizontal"
                End If

                If sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                    sExtensionJambOrientation = "Vertical"
                End If

                ' SEt lookup value
                If sProductID.Contains("Casement") _
                    Or sProductID.Contains("Awning") _
                    Or sProductID.Contains("Casement/Awning") Then
                    sCasingStopWoodLookup = "2124"
                    sCasingStopWoodDesc = "Casing Stop"

                ElseIf sProductID.Contains("Double Hung") _
                    Or sProductID.Contains("Sliding Window") _
                    Or sProductID.Contains("Double Hung/Sliding Window") Then

                    If bIsForgent2_0 Then
                        sCasingStopWoodLookup = "4477"
                    Else
                        sCasingStopWoodLookup = "2478"
                    End If

                    sCasingStopWoodDesc = "Casing Stop"
                End If

                ''' overall frame width and height

                If common.WrappingQuestionGroups("Overall Dimensions") IsNot Nothing Then
                    If common.WrappingQuestionGroups("Overall Dimensions").Questions("Overall Frame Width") IsNot Nothing Then
                        dOverallFrameWidth = common.WrappingQuestionGroups("Overall Dimensions").Questions("Overall Frame Width").CurrentFloatValue
                    End If

                    If common.WrappingQuestionGroups("Overall Dimensions").Questions("Overall Frame Height") IsNot Nothing Then
                        dOverallFrameHeight = common.WrappingQuestionGroups("Overall Dimensions").Questions("Overall Frame Height").CurrentFloatValue
                    End If

                End If

                ' account for offset jambs
                If sOrientation = "Head" Or sOrientation = "Sill" Then

                    ' Offset head and sill stops are 0.5 shorter than the frame width. For
                    ' example, a width of 36 gives 35.5.
                    If sProductID.Contains("Casement") Or sProductID.Contains("Awning") Or sProductID.Contains("Casement/Awning") Then
                        'Set cut length based on Width of unit '
                        If bInsideToOutside = True Then
                            dTempCutLength = dOverallFrameWidth - 0.5
                        Else
                            dTempCutLength = dOverallFrameWidth
                        End If
                    ElseIf sProductID.Contains("Double Hung") Or sProductID.Contains("Sliding Window") Or sProductID.Contains("Double Hung/Sliding Window") Then
                        If bInsideToOutside = True Then
                            dTempCutLength = dOverallFrameWidth - 0.5
                        Else
                            dTempCutLength = dOverallFrameWidth
                        End If
                    End If

                ElseIf sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                    ' Set cut length based on height of unit '
                    If sProductID.Contains("Casement") Or sProductID.Contains("Awning") Or sProductID.Contains("Casement/Awning") Then
                        ' Side stops are shorter than the frame height. For example, a height of
                        ' 48 gives 45.625 for casement/awning, 45.40625 for bIsForgent2_0 double
                        ' hung, and 44.625 for other double hung.
                        dTempCutLength = dOverallFrameHeight - 2.375
                    ElseIf sProductID.Contains("Double Hung") Or sProductID.Contains("Sliding Window") Or sProductID.Contains("Double Hung/Sliding Window") Then
                        If bIsForgent2_0 Then
                            dTempCutLength = dOverallFrameHeight - 2.59375
                        Else
                            dTempCutLength = dOverallFrameHeight - 3.375
                        End If
                    End If
                End If

                sProfileName = ""
                ' Only the exact answer "Yes, Shipped Loose" marks the stops as loose. "Yes,
                ' Applied" and any offset-only case give "No".
                If sIsThereStop = "Yes, Shipped Loose" Then
                    sProfileName = "Yes"
                Else
                    sProfileName = "No"
                End If

                ' On a radius head, a head segment with an outside radius uses its own computed
                ' length in place of the frame width and gets a Radius instruction.
                If sOrientation = "Head" Then
                    If bIsRadiusHead Then

                        If SMG.Mulls.Count > 0 Then
                            If compSeg.OSRadius > 0 Then
                                dTempCutLength = CSng(compSeg.CompLength)
                                bomInstructions.Add(New MultilevelBomInstruction("Radius", compSeg.OSRadius))
                            Else
                                dTempCutLength = compSeg.CompLength
                            End If
                        Else
                            If compSeg.OSRadius > 0 Then
                                dTempCutLength = CSng(compSeg.CompLength)
                                bomInstructions.Add(New MultilevelBomInstruction("Radius", compSeg.OSRadius))
                            End If
                        End If
                    End If
                End If

                ' Casing stops are always pine at a 1.189 width, whatever extension jamb species
                ' was chosen.
                sExtensionJambSkinPART = "Pine"
                sExtensionJambWidth = CStr(1.189)
                bomInstructions.Add(New MultilevelBomInstruction("Cut Length", dTempCutLength))
                bomInstructions.Add(New MultilevelBomInstruction("Color", SpeciesMakeUp))
                bomInstructions.Add(New MultilevelBomInstruction("Part Width", sExtensionJambWidth))
                bomInstructions.Add(New MultilevelBomInstruction("Part Orientation", sExtensionJambOrientation))
                bomInstructions.Add(New MultilevelBomInstruction("Orientation", sExtensionJambOrientation))
                bomInstructions.Add(New MultilevelBomInstruction("Loose Stops", sProfileName))
                bomInstructions.Add(New MultilevelBomInstruction("Species", sExtensionJambSkinPART))
                sBoyd = BOM_CreatePartDescription(sCasingStopWoodDesc, sExtensionJambSkinPART, SpeciesMakeUp, sOrientation, False)

                CreatePartByLookup(bom, "Wood Part", sCasingStopWoodLookup, sCasingStopWoodLookup, sBoyd, 1, SpeciesMakeUp, sCasingStopWoodDesc, sProductSequenceCode, bomInstructions, Nothing)

            Next

            '' Cart Name Begin: Applied/Loose
            sJambPartPrefix = ""

            ' Offset jambs get no casing stop cart name. The jamb cart name further down is still
            ' added.
            If Not bInsideToOutside Then

                If sIsThereStop = "Yes, Applied" Then
                    sJambPartPrefix = "Applied"
                Else
                    sJambPartPrefix = "Loose"
                End If

                sJambPartPrefix = sJambPartPrefix + " | Interior | " + SpeciesMakeUp
                instr = New MultilevelBomInstruction("Cart Name", sJambPartPrefix)
                bom.Instructions.Add(instr)
            End If

            '' Cart Name End
        End If

        '' Extension Jamb
        If dJambBaseWidth < dJambWOUnit Then
            If sSeries = "Forgent Series" Or bIsSlidingDoorFSC _
        Or bIsSlidingDoorTransom_FSC Then

                Dim sOrientation, sExtensionJambOrientation As String
                Dim dJambExtensionWidth, dJambExtensionWidthFace As Single

                Dim forgentSegs() As CompSegment = RotateCompSegments(config)
                For Each compSeg As CompSegment In forgentSegs
                    sOrientation = CType(compSeg.Orientation, Orientation).ToString
                    sExtensionJambOrientation = ""

                    If sOrientation = "Head" Or sOrientation = "Sill" Then
                        sExtensionJambOrientation = "Horizontal"
                    End If

                    If sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                        sExtensionJambOrientation = "Vertical"

                    End If

                    If bIsForgent2_0 Then
                        sCasingStopWoodLookup = "4252"
                    Else
                        sCasingStopWoodLookup = "4245"
                    End If

                    sCasingStopWoodDesc = "Extension Jambs"
                    dCasingStopWoodWidth = 120

                    ' Adds 0.1015625 to the depth beyond the base. For example, depth 6.5 and base
                    ' 2.25 give 4.3515625. An FSC unit adds another 2.0, giving 6.3515625.
                    dJambExtensionWidth = (dJambWOUnit - dJambBaseWidth) + 0.1015625
                    If bIsSlidingDoorFSC Or bIsSlidingDoorTransom_FSC = True Then
                        dJambExtensionWidth = dJambExtensionWidth + 2.0
                    End If

                    ' The face is 0.125 narrower, or 2.125 narrower on FSC units, so both cases
                    ' give the same face. In the example above, 4.2265625 rounds to the nearest
                    ' 1/16 as 4.25.
                    dJambExtensionWidthFace = dJambExtensionWidth - 0.125
                    If bIsSlidingDoorFSC Or bIsSlidingDoorTransom_FSC = True Then
                        dJambExtensionWidthFace = dJambExtensionWidth - 2.125
                    End If
                    dJambExtensionWidthFace = SharedLibrary.MathHelpers.Round(dJambExtensionWidthFace, 0.0625, GeneralMath.RoundDirection.Nearest)

                    sJambWidthFraction = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(dJambExtensionWidthFace, 0.0625, GeneralMath.RoundDirection.Nearest))
                    sJambWidthFraction = sJambWidthFraction + Chr(34)

                    If common.WrappingQuestionGroups("Overall Dimensions") IsNot Nothing Then
                        If common.WrappingQuestionGroups("Overall Dimensions").Questions("Overall Frame Width") IsNot Nothing Then
                            dOverallFrameWidth = common.WrappingQuestionGroups("Overall Dimensions").Questions("Overall Frame Width").CurrentFloatValue
                        End If

                        If common.WrappingQuestionGroups("Overall Dimensions").Questions("Overall Frame Height") IsNot Nothing Then
                            dOverallFrameHeight = common.WrappingQuestionGroups("Overall Dimensions").Questions("Overall Frame Height").CurrentFloatValue
                        End If
                    End If

                    Dim dForgentTopHardwoodLength As Single = 0
                    Dim dForgentTopLength As Single = 0
                    Dim dForgentSideHardwoodLength As Single = 0
                    Dim dForgentSideLength As Single = 0
                    Dim dSideExtensionLengthModifier As Single = 0
                    Dim dTopExtesnionLengthModifier As Single = 0
                    Dim dSideExtensionLengthModifierMullMod As Single = 0
                    Dim dTopExtesnionLengthModifierMullMod As Single = 0

                    ' FSC units use zero modifiers on head and sides and never get a sill piece.
                    ' The GoTo bypasses the per-product modifier table.
                    If (bIsSlidingDoorFSC Or bIsSlidingDoorTransom_FSC) Then
                        If sOrientation = "Head" Then
                            dTopExtesnionLengthModifier = 0
                            dTopExtesnionLengthModifierMullMod = 0
                        ElseIf sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                            If bIsSlidingDoorFSC Or bNeedMullExtensionJambClips Then
                                dSideExtensionLengthModifier = 0
                                dSideExtensionLengthModifierMullMod = 0
                            Else
                                dSideExtensionLengthModifier = 0
                                dSideExtensionLengthModifierMullMod = 0
                            End If
                        ElseIf sOrientation = "Sill" Then
                            Continue For
                        End If
                        GoTo skipmodifiers
                    End If


                    ' A sill piece is dropped when the stool prep answer is "Yes". Otherwise the
                    ' negative trims apply only when jambs are not offset.
                    If sOrientation = "Head" Or sOrientation = "Sill" Then
                        If sOrientation = "Sill" And sExtensionJambLocation = "Yes" Then
                            Continue For
                        End If

                        If sProductID.Contains("Casement") Or sProductID.Contains("Awning") Or sProductID.Contains("Casement/Awning") Then
                            If bNeedExtensionsInSides Then
                                If bInsideToOutside Then
                                    dTopExtesnionLengthModifier = 0
                                    dTopExtesnionLengthModifierMullMod = 0
                                Else
                                    dTopExtesnionLengthModifier = -0.53125
                                    dTopExtesnionLengthModifierMullMod = -0.53125
                                End If
                            Else
                                If bInsideToOutside Then
                                    dTopExtesnionLengthModifier = 0
                                    dTopExtesnionLengthModifierMullMod = 0
                                Else
                                    dTopExtesnionLengthModifier = -0.5625
                                    dTopExtesnionLengthModifierMullMod = -0.5625
                                End If
                            End If
                        ElseIf sProductID.Contains("Double Hung") Or sProductID.Contains("Sliding Window") Or sProductID.Contains("Double Hung/Sliding Window") Then
                            If bIsForgent2_0 Then
                                '' Forgent 2.0
                                If bNeedExtensionsInSides Then
                                    If bInsideToOutside Then
                                        dTopExtesnionLengthModifier = 0
                                        dTopExtesnionLengthModifierMullMod = 0
                                    Else
                                        dTopExtesnionLengthModifier = -0.59375
                                        dTopExtesnionLengthModifierMullMod = -0.59375
                                    End If
                                Else
                                    If bInsideToOutside Then
                                        dTopExtesnionLengthModifier = 0
                                        dTopExtesnionLengthModifierMullMod = 0
                                    Else
                                        dTopExtesnionLengthModifier = -0.59375
                                        dTopExtesnionLengthModifierMullMod = -0.59375
                                    End If
                                End If
                            Else
                                If bNeedExtensionsInSides Then
                                    If bInsideToOutside Then
                                        dTopExtesnionLengthModifier = 0
                                        dTopExtesnionLengthModifierMullMod = 0
                                    Else
                                        dTopExtesnionLengthModifier = -1.03125
                                        dTopExtesnionLengthModifierMullMod = -1.03125
                                    End If
                                Else
                                    If bInsideToOutside Then
                                        dTopExtesnionLengthModifier = 0
                                        dTopExtesnionLengthModifierMullMod = 0
                                    Else
                                        dTopExtesnionLengthModifier = -1.0625
                                        dTopExtesnionLengthModifierMullMod = -1.0625
                                    End If
                                End If
                            End If
                        End If

                    ElseIf sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                        If sProductID.Contains("Casement") Or sProductID.Contains("Awning") Or sProductID.Contains("Casement/Awning") Then
                            If bNeedExtensionsInHead Then
                                If bInsideToOutside Then
                                    dSideExtensionLengthModifier = 0
                                    dSideExtensionLengthModifierMullMod = 0
                                Else
                                    dSideExtensionLengthModifier = -0.5655
                                    dSideExtensionLengthModifierMullMod = -0.5655
                                End If
                            ElseIf bInsideToOutside Then
                                dSideExtensionLengthModifier = 0
                                dSideExtensionLengthModifierMullMod = 0
                            Else
                                dSideExtensionLengthModifier = -0.5655
                                dSideExtensionLengthModifierMullMod = -0.5655
                            End If
                        ElseIf sProductID.Contains("Double Hung") Or sProductID.Contains("Sliding Window") Or sProductID.Contains("Double Hung/Sliding Window") Then
                            ' In the bIsForgent2_0 branch, offset side pieces still lose 0.01975.
                            ' Every other offset case uses zero.
                            If bIsForgent2_0 Then
                                '' Forgent 2.0
                                If bNeedExtensionsInHead Then
                                    If bInsideToOutside Then
                                        dSideExtensionLengthModifier = -0.01975
                                        dSideExtensionLengthModifierMullMod = -0.01975
                                    Else
                                        dSideExtensionLengthModifier = -0.6
                                        dSideExtensionLengthModifierMullMod = -0.6
                                    End If
                                Else
                                    If bInsideToOutside Then
                                        dSideExtensionLengthModifier = -0.01975
                                        dSideExtensionLengthModifierMullMod = -0.01975
                                    Else
                                        dSideExtensionLengthModifier = -0.59788
                                        dSideExtensionLengthModifierMullMod = -0.59788
                                    End If
                                End If
                            Else
                                If bNeedExtensionsInHead Then
                                    If bInsideToOutside Then
                                        dSideExtensionLengthModifier = 0
                                        dSideExtensionLengthModifierMullMod = 0
                                    Else
                                        dSideExtensionLengthModifier = -1.03425
                                        dSideExtensionLengthModifierMullMod = -1.03425
                                    End If
                                Else
                                    If bInsideToOutside Then
                                        dSideExtensionLengthModifier = 0
                                        dSideExtensionLengthModifierMullMod = 0
                                    Else
                                        dSideExtensionLengthModifier = -1.0655
                                        dSideExtensionLengthModifierMullMod = -1.0655
                                    End If
                                End If
                            End If
                        End If
                    End If
skipmodifiers:


                    If CC_IsUserOnDevServer(common.Windows(0)) And compSeg.OSRadius > 0 Then
                        bomInstructions.Add(New MultilevelBomInstruction("Radius", compSeg.OSRadius))
                    End If

                    bomInstructions.Add(New MultilevelBomInstruction("Color", SpeciesMakeUp))
                    bomInstructions.Add(New MultilevelBomInstruction("Part Width", dJambExtensionWidth))
                    bomInstructions.Add(New MultilevelBomInstruction("Face Width", dJambExtensionWidthFace))
                    bomInstructions.Add(New MultilevelBomInstruction("Face Width (Fractional Inches)", sJambWidthFraction))
                    bomInstructions.Add(New MultilevelBomInstruction("Species", sExtensionJambSkinPART))
                    bomInstructions.Add(New MultilevelBomInstruction("Orientation", sExtensionJambOrientation))
                    bomInstructions.Add(New MultilevelBomInstruction("Part Orientation", sOrientation))


                    sBoyd = " " & sJambWidthFraction & " " & BOM_CreatePartDescription(sCasingStopWoodDesc, sExtensionJambSkinPART, SpeciesMakeUp, sOrientation, False)
                    If sOrientation = "Sill" And sExtensionJambLocation = "Yes" Then
                        bomInstructions.Clear()
                        Continue For
                    End If

                    ' Sets the end allowances passed to the comp settings. bIsForgent2_0 uses
                    ' 0.699 everywhere, FSC gets no hardwood top allowance, and all other units
                    ' use 0.625.
                    If bIsForgent2_0 Then
                        dForgentTopHardwoodLength = 0.699
                        dForgentTopLength = 0.699
                        dForgentSideHardwoodLength = 0.699
                        dForgentSideLength = 0.699
                    ElseIf bIsSlidingDoorFSC Then
                        dForgentTopHardwoodLength = 0
                        dForgentTopLength = 0.625
                        dForgentSideHardwoodLength = 0.625
                        dForgentSideLength = 0.625
                    Else
                        dForgentTopHardwoodLength = 0.625
                        dForgentTopLength = 0.625
                        dForgentSideHardwoodLength = 0.625
                        dForgentSideLength = 0.625
                    End If

                    ' Comp settings must be filled before the part is created, because the same
                    ' csExtensionJambs object is reused for every segment.
                    CreatePartGeoBOM_GetCompSettings(dForgentTopHardwoodLength, dForgentTopLength, dForgentSideHardwoodLength, dForgentSideLength, dSideExtensionLengthModifier, dTopExtesnionLengthModifier, dSideExtensionLengthModifierMullMod, dTopExtesnionLengthModifierMullMod, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", csExtensionJambs)
                    CreatePartGeoBOM_CreatePart(sBoyd, sCasingStopWoodLookup, "Wood Part", sCasingStopWoodDesc, 0, csExtensionJambs, wBOM, bom, forgentSegs, compSeg, bomInstructions)
                Next

                '' ''True Forgent
            Else

                Dim sOrientation As String
                Dim sCheckExtensionJambLocation As String
                Dim ddr As System.Data.DataTable
                Dim iCompareDim As Single
                Dim sGroupID, sStockExtensionJambQuestion, sExtensionJambClipsNeed As String
                Dim dKerfAdd, dPartLength, dAddInstructionValue As Single
                Dim bIsSDOperating, bIsStockBackEndPart As Boolean

                ' Component lengths are computed with the wrapping settings for "Extension Jamb"
                ' before segments are rotated, so the cut lengths come from these settings.
                Dim calcSegs() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(config, VinylGetWrappingCompSettings(common, bom, "Extension Jamb"))

                Dim extensionSegs() As CompSegment = RotateCompSegments(calcSegs)
                For Each compSeg As CompSegment In extensionSegs

                    sOrientation = CType(compSeg.Orientation, Orientation).ToString

                    'Part Layer for jamb extension '
                    Dim part As New MultilevelBomPart("ExtensionJamb", 1)

                    sCheckExtensionJambLocation = CType(compSeg.Orientation, Orientation).ToString

                    ' The sill is skipped when stool prep is "Yes" and for any sliding door. Those
                    ' segments add no part and no clip length.
                    If Not (sExtensionJambLocation = "Yes" And sCheckExtensionJambLocation = "Sill") And Not (bIsSlidingDoor And sCheckExtensionJambLocation = "Sill") Then
                        'Part Layer for jamb extension '
                        part.Description = "Extension Jamb" & " " & sJambWidth & " " & GetPartOrientationDesc(common.Windows(0), CType(compSeg.Orientation, Orientation).ToString, "Frame") & " " & sSpeciesMakeUp
                        bom.Parts.Add(part)
                        ' The profile prefix comes from attribute group 214, keyed by series. The
                        ' species is added after it. Primed pine veneer uses "-Primed" in place of
                        ' the species.
                        sCasingStopWoodLookup = PK_LookupAttribute(common.Windows(0), "214", sSeries, "Extension Jamb", "-")

                        ' get lookup ID 

                        sExtensionLookupID = sCasingStopWoodLookup

                        If sExtensionJambSpecies <> "" Then
                            sExtensionLookupID = sExtensionLookupID & "-" & sExtensionJambSpecies
                            If sExtensionJambSpecies = "Pine Veneer" And sExtensionJambFinish = "Primed" Then
                                sExtensionLookupID = sCasingStopWoodLookup & "-Primed"
                            End If
                        End If

                        iCompareDim = 999
                        sGroupID = "215"

                        ' Quotes in the lookup ID are doubled before being put into the query
                        ' text, so an apostrophe in a species name does not end the string
                        ' literal.
                        sLookUpCommand = "SELECT AttrValue, Attr2, Attr3 FROM Attributes WHERE GroupID = " & sGroupID & " AND Attr1 = '" & sExtensionLookupID.Replace("'", "''") & "'"

                        ddr = Nothing
                        FillAttributeDataset(sLookUpCommand, ddr)

                        For Each row As System.Data.DataRow In ddr.Rows
                            If row IsNot Nothing Then
                                ' check if lookup fits within length listed and how close
                                Dim sCheckLengths As String
                                sCheckLengths = CStr(row("Attr3"))

                                ' Keeps the narrowest stock row whose width (Attr3) still covers
                                ' dJambWidth. For example, rows of 4.5 and 6.5 with dJambWidth
                                ' 4.25 pick 4.5, and its Attr2 becomes the stock length.
                                If CSng(sCheckLengths) >= dJambWidth And CSng(sCheckLengths) < iCompareDim Then
                                    'job Also use iCompareDim for BOM in order to display exactly what extension jamb stock size we are using'
                                    iCompareDim = CSng(sCheckLengths)
                                    sExtensionJambLength = CStr(row("Attr2"))
                                    sBomPartID = CStr(row("AttrValue"))
                                    sExtensionJambWidth = sCheckLengths
                                    sExtensionJambWidthWUnit = GeneralMath.ConvertDecimalToFraction(CSng(sExtensionJambWidth), 0.015625F, GeneralMath.RoundDirection.Nearest) & Chr(34)

                                End If
                            End If
                        Next

                        ' When no stock row fit, the width is still "0". Values above 100 are also
                        ' replaced. In both cases the part carries the exact jamb width instead.
                        If sExtensionJambWidth = "0" Or CDbl(sExtensionJambWidth) > 100 Then
                            'job default to numeric value of fraction to be used for width'
                            sExtensionJambWidth = CStr(dJambWidth)

                            'default to actual width fraction'
                            sExtensionJambWidthWUnit = sJambWidth
                        End If

                        'Add part instructions '
                        AddBomPartInstruction(part, bom, "Profile", sCasingStopWoodLookup)
                        AddBomPartInstruction(part, bom, "Part Length", sExtensionJambLength)
                        AddBomPartInstruction(part, bom, "Part Width", sExtensionJambWidth)
                        AddBomPartInstruction(part, bom, "Part Width (Fractional Inches)", sExtensionJambWidthWUnit)
                        AddBomPartInstruction(part, bom, "Jamb Extension Width", CStr(dJambWidth))
                        AddBomPartInstruction(part, bom, "Jamb Extension Width (Fractional Inches)", sJambWidth)
                        AddBomPartInstruction(part, bom, "Jamb Species", sExtensionJambSpecies)
                        AddBomPartInstruction(part, bom, "Jamb Finish", sExtensionJambFinish)
                        AddBomPartInstruction(part, bom, "Quantity", CStr(1))
                        AddBomPartInstruction(part, bom, "Jambs Applied", sJambInstallationOptions)


                        ' Part class "Wood Part" is set only for non-laminate species that have a
                        ' finish answer.
                        If Not sExtensionJambSpecies.Contains("Laminate") And sExtensionJambFinish.Length > 0 Then
                            AddBomPartInstruction(part, bom, "Part Class", "Wood Part")

                        End If

                        'Call Sub to add geometry instructions

                        VinylPopulateGeoBomInstructionValues(common.Windows(0), part, bom, compSeg)

                        sStockExtensionJambQuestion = "Yes"

                        ' Reset part if the window has other jamb depth'
                        If sBomPartID <> "" Then

                            part.ID = sBomPartID

                        End If

                        'new code for jamb kerfs dimensions'
                        If compSeg.Orientation = 2 Or compSeg.Orientation = 4 Then

                            dKerfAdd = 2

                            If bIsRadiusHead And part.Instructions("Cut Length") IsNot Nothing Then
                                dTempCutLength = GetInstructionValues_Numeric(part.Instructions("Cut Length"))
                                dTempCutLength = dTempCutLength + dKerfAdd
                                part.Instructions("Cut Length").Value = dTempCutLength

                                If part.Instructions("Cut Length (Fractional Inches)") IsNot Nothing Then
                                    sExtensionJambClipsNeed = GeneralMath.ConvertDecimalToFraction(dTempCutLength, 0.015625F, GeneralMath.RoundDirection.Nearest) & Chr(34)
                                    If sExtensionJambClipsNeed.StartsWith(" ") Then
                                        sExtensionJambClipsNeed = sExtensionJambClipsNeed.Remove(0, 1)
                                    End If
                                    part.Instructions("Cut Length (Fractional Inches)").Value = sExtensionJambClipsNeed
                                End If
                            End If
                        End If

                        'Radius Transom'
                        bIsSDOperating = False
                        For Each win As AWindow In common.Windows
                            ' For shape 25 the cut length is the whole perimeter. For example, 36
                            ' wide and 24 high gives 120. The loop then stops after the first
                            ' segment, so only one part is made.
                            If win.Shape = 25 Then
                                bIsSDOperating = True

                                If part.Instructions("Cut Length") IsNot Nothing Then
                                    dTempCutLength = win.Width * 2 + win.Height * 2
                                    part.Instructions("Cut Length").Value = CStr(dTempCutLength)
                                    If part.Instructions("Cut Length (Fractional Inches)") IsNot Nothing Then
                                        Dim ExtensionJambClipsNeed As String
                                        ExtensionJambClipsNeed = GeneralMath.ConvertDecimalToFraction(dTempCutLength, 0.015625F, GeneralMath.RoundDirection.Nearest) & Chr(34)
                                        If ExtensionJambClipsNeed.StartsWith(" ") Then
                                            ExtensionJambClipsNeed = ExtensionJambClipsNeed.Remove(0, 1)
                                        End If
                                        part.Instructions("Cut Length (Fractional Inches)").Value = ExtensionJambClipsNeed
                                    End If
                                End If
                                Exit For
                            End If
                        Next

                        bIsStockBackEndPart = True
                        sBOMPartDescription = ""
                        ' The first matching reason wins, and only that reason text reaches the
                        ' purchased-from note. Put any new reason where it should take precedence.
                        If part.Description.StartsWith("Custom") Or sExtensionJambLength = "0" Then
                            bIsStockBackEndPart = False
                            sBOMPartDescription = "Custom Extension Jambs"
                        ElseIf sExtensionJambSpecies <> "Pine Veneer" And _
                        sExtensionJambSpecies <> "White Laminate" And _
                        sExtensionJambSpecies <> "Oak Veneer" And _
                        sExtensionJambSpecies <> "Beige Laminate" And _
                        sExtensionJambSpecies <> "Primed/Paintable" Then
                            bIsStockBackEndPart = False
                            sBOMPartDescription = sExtensionJambSpecies & " Extension Jambs"
                        ElseIf sKerfJambs = "Yes" Then
                            bIsStockBackEndPart = False
                            sBOMPartDescription = "Kerf Extension Jambs"
                        ElseIf sExtensionJambFinish.Contains("Painted") Then
                            bIsStockBackEndPart = False
                            sBOMPartDescription = "Painted Extension Jambs"
                        ElseIf bIsRadiusHead = True Then
                            bIsStockBackEndPart = False
                            sBOMPartDescription = "Radius Extension Jambs"
                        ElseIf dJambWidth > 6.3125 Then
                            bIsStockBackEndPart = False
                            sBOMPartDescription = "Oversized Extension Jamb Width"
                        ElseIf part.Instructions("Cut Length") IsNot Nothing _
                        AndAlso IsNumeric(part.Instructions("Cut Length").Value) _
                        AndAlso CDbl(part.Instructions("Cut Length").Value) > 120 Then
                            bIsStockBackEndPart = False
                            sBOMPartDescription = "Oversized Extension Jamb Length"
                        ElseIf part.ID = "ExtensionJamb" Then
                            bIsStockBackEndPart = False
                            sBOMPartDescription = "Oversized Extension Jamb Width"

                        End If

                        ' A special-order part gets "Custom" profile and length, is marked not
                        ' stock, and sets bIsStockLongJamb. That flag later converts every other
                        ' extension jamb in this BOM as well.
                        If Not bIsStockBackEndPart Then
                            part.ID = "ExtensionJamb"       'Set lookup sku for oversize     
                            part.Instructions("Profile").Value = "Custom"
                            part.Instructions("Part Length").Value = "Custom"
                            AddNewPartInstruction(part, bom, "Purchased from Bradedor", sBOMPartDescription)
                            sStockExtensionJambQuestion = "No"
                            AddBomPartInstruction(part, bom, "Stock Part", sStockExtensionJambQuestion)
                            part.SpecialOrder = True
                            ' The description rebuilt below uses this text, so a special-order
                            ' part shows the actual jamb width rather than a stock width.
                            sExtensionJambWidthWUnit = sJambWidth
                            bIsStockLongJamb = True
                        End If

                        If part.Instructions("Part Length") IsNot Nothing _
                        AndAlso part.Instructions("Cut Length") IsNot Nothing Then
                            If IsNumeric(part.Instructions("Part Length").Value) _
                            And IsNumeric(part.Instructions("Cut Length").Value) _
                            And part.ID <> "ExtensionJamb" Then
                                dTempCutLength = CSng(part.Instructions("Cut Length").Value)
                                dPartLength = CSng(part.Instructions("Part Length").Value)
                                ' Gives the fraction of one stock piece this cut uses. For
                                ' example, a 60 cut from an 84 stock length gives about 0.714.
                                dAddInstructionValue = dTempCutLength / dPartLength

                                ' A zero part length divides to Infinity. In that case the part
                                ' value is left as it was.
                                If CStr(dAddInstructionValue) <> "Infinity" Then
                                    part.Value = CSng(CStr(dAddInstructionValue))
                                End If
                            End If

                        ElseIf part.Instructions("Cut Length") Is Nothing Then

                            ' When geometry gave no cut length, the overall frame width or height
                            ' is used. Orientations 1 and 3 take the width, and 2 and 4 take the
                            ' height.
                            If common.WrappingQuestionGroups("Overall Dimensions") IsNot Nothing Then 'the frame width
                                If common.WrappingQuestionGroups("Overall Dimensions").Questions("Overall Frame Width") IsNot Nothing Then
                                    dOverallFrameWidth = common.WrappingQuestionGroups("Overall Dimensions").Questions("Overall Frame Width").CurrentFloatValue
                                End If

                                If common.WrappingQuestionGroups("Overall Dimensions").Questions("Overall Frame Height") IsNot Nothing Then 'the frame height
                                    dOverallFrameHeight = common.WrappingQuestionGroups("Overall Dimensions").Questions("Overall Frame Height").CurrentFloatValue
                                End If
                            End If
                            If compSeg.Orientation = 3 Or compSeg.Orientation = 1 Then
                                AddNewPartInstruction(part, bom, "Cut Length", CStr(dOverallFrameWidth))
                            ElseIf compSeg.Orientation = 2 Or compSeg.Orientation = 4 Then
                                AddNewPartInstruction(part, bom, "Cut Length", CStr(dOverallFrameHeight))
                            End If
                        End If
                        'Create instruction '
                        Dim instrExtensionJamb As New MultilevelBomInstruction("Part Type", "Extension Jamb")
                        part.Instructions.Add(instrExtensionJamb)

                        ' Call wrapping components '
                        AddComponentPartsInstructions_WrappingParts(part, bom)

                        ' The description is rebuilt after the instructions are final. Its width
                        ' text is the stock width, or the actual width for a special-order part.
                        part.Description = sExtensionJambWidthWUnit & " " & "Extension Jamb" & " " & GetPartOrientationDesc(common.Windows(0), CType(compSeg.Orientation, Orientation).ToString, "Frame") & " " & sSpeciesMakeUp


                        ' populate BOM cut Length 
                        If part.Instructions("Cut Length") IsNot Nothing Then
                            ' Every cut length that is present is added up here. The clip quantity
                            ' further down depends on this total.
                            dJambExtensionLength = dJambExtensionLength + CSng(part.Instructions("Cut Length").Value)
                        End If

                        If bIsSDOperating Then
                            Exit For
                        End If

                    End If

                Next

            End If

            Dim sBomJambPrefix As String = ""

            ' Only the exact answer "Yes" counts as applied. "No", "Component Back-Order" and
            ' anything else are labelled Loose.
            If sJambInstallationOptions = "Yes" Then
                sBomJambPrefix = "Applied"

            Else
                sBomJambPrefix = "Loose"

            End If
            '' create additional cart instruction
            sBomJambPrefix = sBomJambPrefix + " | Interior | " + SpeciesMakeUp
            Dim instrCartName As MultilevelBomInstruction = New MultilevelBomInstruction("Cart Name", sBomJambPrefix)
            bom.Instructions.Add(instrCartName)

            ' The stock conversion and clip parts apply only outside this series and FSC units.
            ' Those units get their parts through the geometry path instead.
            If sSeries <> "Forgent Series" AndAlso Not (bIsSlidingDoorFSC Or bIsSlidingDoorTransom_FSC) Then
                '' get the special order extension jamb stock part for geo bom
                If bIsStockLongJamb Then

                    Dim instrStockLongPart As MultilevelBomInstruction
                    instrStockLongPart = New MultilevelBomInstruction("Purchased from Bradedor", "")

                    Dim sStockID As String
                    sStockID = ""

                    'find the stock part
                    For Each allparts As MultilevelBomPart In bom.Parts
                        If allparts.Instructions("Part Type") IsNot Nothing Then
                            If allparts.Instructions("Part Type").Value = "Extension Jamb" Then
                                If allparts.SpecialOrder Then
                                    If allparts.Instructions("Purchased from Bradedor") IsNot Nothing Then
                                        instrStockLongPart.Value = allparts.Instructions("Purchased from Bradedor").Value
                                        sStockID = allparts.ID
                                    End If
                                End If
                            End If
                        End If
                    Next

                    For Each allparts As MultilevelBomPart In bom.Parts
                        If allparts.Instructions("Part Type") IsNot Nothing Then
                            If allparts.Instructions("Part Type").Value = "Extension Jamb" Then

                                If allparts.Instructions("Purchased from Bradedor") Is Nothing Then
                                    allparts.Instructions.Add(instrStockLongPart)
                                End If

                                If allparts.Instructions("Stock Part") IsNot Nothing Then
                                    allparts.Instructions("Stock Part").Value = "No"
                                End If
                                If allparts.Instructions("Profile") IsNot Nothing Then
                                    allparts.Instructions("Profile").Value = "Custom"
                                End If
                                If allparts.Instructions("Part Length") IsNot Nothing Then
                                    allparts.Instructions("Part Length").Value = "Custom"
                                End If
                                If allparts.Instructions("Stock Part") Is Nothing Then
                                    AddBomPartInstruction(allparts, bom, "Stock Part", "No")
                                End If
                                If allparts.Instructions("Part Width") IsNot Nothing Then
                                    allparts.Instructions("Part Width").Value = CStr(dJambWidth)
                                End If
                                If allparts.Instructions("Part Width (Fractional Inches)") IsNot Nothing Then
                                    allparts.Instructions("Part Width (Fractional Inches)").Value = sJambWidth
                                End If

                                allparts.ID = sStockID
                                allparts.Value = 1
                                allparts.SpecialOrder = True

                                ' Swaps the stock width text written at 878 for the actual width.
                                ' This only takes effect when the description still contains that
                                ' stock text.
                                If allparts.Description.Contains(sExtensionJambWidthWUnit) Then
                                    allparts.Description = allparts.Description.Replace(sExtensionJambWidthWUnit, sJambWidth)
                                End If
                            End If
                        End If
                    Next
                End If

                ''Custom Clips 
                If Not sSeries = "Forgent Series" And Not bIsSlidingDoorFSC And Not bIsSlidingDoorTransom_FSC AndAlso dJambExtensionLength > 0 Then
                    ' Cut lengths are summed in inches and converted to feet, then rounded up. For
                    ' example, four pieces totalling 200 give about 16.67 before rounding.
                    dJambExtensionLength = GeneralMath.Round(dJambExtensionLength / 12, 1, GeneralMath.RoundDirection.Up)
                    Dim partJambClips As MultilevelBomPart
                    partJambClips = New MultilevelBomPart("", dJambExtensionLength)
                    partJambClips.Description = "Extension Jamb Clips"
                    ' The clip part ID comes from attribute group 218, keyed by series and
                    ' description.
                    partJambClips.ID = PK_LookupAttribute(common.Windows(0), "218", sSeries, partJambClips.Description, "-")

                    AddBomPartInstruction(partJambClips, bom, "Quantity", CStr(dJambExtensionLength))
                    ' Clips ship loose for "No" and "Component Back-Order". For any other answer
                    ' no "How Shipped" instruction is added.
                    If sJambInstallationOptions = "No" Or sJambInstallationOptions = "Component Back-Order" Then
                        AddBomPartInstruction(partJambClips, bom, "How Shipped", "Loose")
                    End If

                    bom.Parts.Add(partJambClips)
                    Dim instrPart As New MultilevelBomInstruction("Part Type", "Jamb Clip")
                    partJambClips.Instructions.Add(instrPart)
                End If
            End If
        End If

        ' Adds the current bom only when it is not already one of the BOMs held by common.
        If common.MultiLevelBOM("Extension Jambs") IsNot bom AndAlso common.MultiLevelBOM("Interior Casing/Accessories") IsNot bom Then
            common.MultiLevelBOM.Add(bom)
        End If

    End Sub

#End Region


End Class
