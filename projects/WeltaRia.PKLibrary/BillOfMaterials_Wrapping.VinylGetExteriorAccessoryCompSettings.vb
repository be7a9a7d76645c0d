' Turns part and window configuration data into bill-of-materials records for a wrapping assembly.
' One routine reads a part's named instructions into a CompSettings of thicknesses, offsets and
' corner joint types. Another evaluates geometry formulas for the one segment that matches the
' part's identifier and orientation, and writes the results back as part instructions. The third
' registers a new assembly on the shared MultiLevelBOM, then runs the casing, jamb, clip, mullion
' and bow/bay steps chosen by answers read from the first window. The part's Instructions
' collection is the state the first two routines read and write, and both check each lookup for
' Nothing before using it.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region "Trim/Tenon Conversion"
    ' HEAD, SILL, LEFT EQ, RIGHT EQ TENNULS SHOULD BE (LEN = LEN + (T + O))
    ' TRIM WIDTH SHOULD BE ADDED ON WIDTH: (EQ TRIM = ASTRAGAL TRIM)
    ' EXCTERIOR TOP DOOR RAIL SHOULD BE 1-3/8" ADDED TO LENGTH. (1.375)
    ' MEETING RAIL Should add 1-1/2".
    ' THE LADDER DISTANCE (FROM VSA)
    Private Function VinylGetExteriorAccessoryCompSettings(ByVal oAssembly As TormeVex.MultilevelBom, _
    ByVal oPart As MultilevelBomPart) As CompSettings

        Dim CurrentComp As New CompSettings
        Dim InstPartOrientation, InstPartThickness As MultilevelBomInstruction
        Dim PartName As String
        ' Both start as "Miter" but are always replaced by the tenon instructions once the null
        ' check below passes.
        Dim HeadTenon As String = "Miter"
        Dim SillTenon As String = "Miter"
        Dim InstOffsetSill As MultilevelBomInstruction
        Dim InstOffsetLeftSide As MultilevelBomInstruction
        Dim InstOffsetHead As MultilevelBomInstruction
        Dim InstOffsetRightSide As MultilevelBomInstruction
        Dim InstTenonType1, InstTenonType2 As MultilevelBomInstruction

        PartName = oAssembly.Name
        InstPartOrientation = oPart.Instructions("Part Orientation")
        InstPartThickness = oPart.Instructions("Part Thickness")
        InstOffsetSill = oPart.Instructions("Offset Sill")
        InstOffsetLeftSide = oPart.Instructions("Offset LeftSide")
        InstOffsetHead = oPart.Instructions("Offset Head")
        InstOffsetRightSide = oPart.Instructions("Offset RightSide")
        InstTenonType1 = oPart.Instructions("Tenon Type 1")
        InstTenonType2 = oPart.Instructions("Tenon Type 2")

        ' All eight instructions are required; if any is absent the function exits before building
        ' anything, so the caller gets the default value of CompSettings rather than a partly
        ' filled one.
        If InstPartOrientation Is Nothing Or InstPartThickness Is Nothing Or _
           InstOffsetSill Is Nothing Or InstOffsetLeftSide Is Nothing Or _
           InstOffsetHead Is Nothing Or InstOffsetRightSide Is Nothing Or _
           InstTenonType1 Is Nothing Or InstTenonType2 Is Nothing Then Exit Function

        ' Only the thickness for the side named by Part Orientation is set; e.g. orientation
        ' "Sill" with thickness "0.75" gives SillT = 0.75 and leaves HeadT, LeftSideT and
        ' RightSideT at their defaults. An unknown orientation or a non-numeric thickness sets
        ' none.
        Select Case InstPartOrientation.Value
            Case "Head"
                If IsNumeric(InstPartThickness.Value) Then CurrentComp.HeadT = CSng(InstPartThickness.Value)
            Case "Sill"
                If IsNumeric(InstPartThickness.Value) Then CurrentComp.SillT = CSng(InstPartThickness.Value)
            Case "LeftSide"
                If IsNumeric(InstPartThickness.Value) Then CurrentComp.LeftSideT = CSng(InstPartThickness.Value)
            Case "RightSide"
                If IsNumeric(InstPartThickness.Value) Then CurrentComp.RightSideT = CSng(InstPartThickness.Value)
        End Select
        ' All four offsets are read whatever the orientation, and a non-numeric value leaves that
        ' offset at its default instead of failing.
        If IsNumeric(InstOffsetSill.Value) Then CurrentComp.SillO = CSng(InstOffsetSill.Value)
        If IsNumeric(InstOffsetLeftSide.Value) Then CurrentComp.LeftSideO = CSng(InstOffsetLeftSide.Value)
        If IsNumeric(InstOffsetHead.Value) Then CurrentComp.HeadO = CSng(InstOffsetHead.Value)
        If IsNumeric(InstOffsetRightSide.Value) Then CurrentComp.RightSideO = CSng(InstOffsetRightSide.Value)

        '--------------------------------------------------------------------------3D BOM Fix Start
        HeadTenon = InstTenonType1.Value
        ' Tenon Type 1 drives the head joint and Tenon Type 2 drives the sill joint.
        SillTenon = InstTenonType2.Value
        '--------------------------------------------------------------------------3D BOM Fix End

        Select Case HeadTenon
            Case "LapHeadThrough" : CurrentComp.RectHead = ConstructionType.LapHead
            Case "LapSideThrough" : CurrentComp.RectHead = ConstructionType.LapSide
            Case "Miter" : CurrentComp.RectHead = ConstructionType.Miter
            ' Any unrecognised head value, including an empty one, falls back to LapHead, not
            ' Miter.
            Case Else : CurrentComp.RectHead = ConstructionType.LapHead
        End Select

        Select Case SillTenon
            Case "LapSillThrough"
                CurrentComp.RectSill = ConstructionType.LapSill
                CurrentComp.RadEyeSill = ConstructionType.LapSill
                CurrentComp.PolyPointSill = ConstructionType.LapSill
            Case "LapSideThrough"
                CurrentComp.RectSill = ConstructionType.LapSide
                CurrentComp.RadEyeSill = ConstructionType.LapSide
                CurrentComp.PolyPointSill = ConstructionType.LapSide
            Case "Miter"
                CurrentComp.RectSill = ConstructionType.Miter
                CurrentComp.RadEyeSill = ConstructionType.Miter
                CurrentComp.PolyPointSill = ConstructionType.Miter
            ' As with the head, an unrecognised sill value falls back to LapSill.
            Case Else
                CurrentComp.RectSill = ConstructionType.LapSill
                CurrentComp.RadEyeSill = ConstructionType.LapSill
                CurrentComp.PolyPointSill = ConstructionType.LapSill
        End Select

        ' These radius and polygon shapes are set to Miter whatever the tenon instructions say;
        ' PolyPointSill is among them, so it ends as Miter even when the sill selection above
        ' chose a lap joint.
        CurrentComp.RadExtEyeSide = ConstructionType.Miter
        CurrentComp.RadQEyeTSide = ConstructionType.Miter
        CurrentComp.RadGothicHead = ConstructionType.Miter
        CurrentComp.PolyTrapSSide = ConstructionType.Miter
        CurrentComp.PolyTrapTSide = ConstructionType.Miter
        CurrentComp.PolyClipHead = ConstructionType.Miter
        CurrentComp.PolyPointHead = ConstructionType.Miter
        CurrentComp.PolyPointSill = ConstructionType.Miter
        CurrentComp.PolyParaHead = ConstructionType.Miter
        CurrentComp.PolyParaSill = ConstructionType.Miter

        Return CurrentComp

    End Function
    Private Sub VinylPopulateGeoBomInstructionValues_New(ByVal oWindow As AWindow, _
    ByVal oAssembly As TormeVex.MultilevelBom, _
    ByVal oPart As MultilevelBomPart, _
    ByVal Segments As CompSegment())

        ' Segment numbers count from 1 in array order, which is what the Part Identifier
        ' instruction is compared against.
        Dim SegmentNumber As Integer = 0

        For Each CurrentSegment As CompSegment In Segments
            SegmentNumber += 1
            If oPart.Instructions("Part Identifier") IsNot Nothing Then
                ' With Option Strict Off the identifier text is compared numerically with the
                ' counter, so "2" selects the second segment; since each number occurs once, at
                ' most one segment's formulas are applied per call. The orientation must also
                ' equal the segment's Orientation name.
                If oPart.Instructions("Part Identifier").Value = SegmentNumber AndAlso _
                   oPart.Instructions("Part Orientation") IsNot Nothing AndAlso _
                   oPart.Instructions("Part Orientation").Value = CurrentSegment.Orientation.ToString() Then

                    Dim GeoBomPartInstructions As System.Collections.Generic.List(Of GeoBomInstruction) = BOM_GetGeoBomPartInstructions(oPart)

                    For Each GeoBomPartInstruction As GeoBomInstruction In GeoBomPartInstructions
                        ' For windows of shape IX, every instruction whose name contains "Cut
                        ' Angle" is skipped, so no cut angles are written for them.
                        If GeoBomPartInstruction.Name.Contains("Cut Angle") And oWindow.Shape = WindowTypes.IX Then
                        Else
                            Dim ParsedFormula As String = GeoBomPartInstruction.Formula(CurrentSegment)
                            ' A Nothing result or the literal "0" writes nothing, so a formula
                            ' that evaluates to zero adds no instruction at all.
                            If ParsedFormula IsNot Nothing AndAlso ParsedFormula IsNot String.Empty AndAlso ParsedFormula <> "0" Then
                                ' The instruction is added with its default first so that the
                                ' Instructions lookup on the next line finds it; the formula
                                ' result then replaces the default.
                                AddBomPartInstruction(oPart, oAssembly, GeoBomPartInstruction.Name, GeoBomPartInstruction.DefaultValue)
                                oPart.Instructions(GeoBomPartInstruction.Name).Value = ParsedFormula
                                ' adding fractional cut length instruction
                                If GeoBomPartInstruction.Name = "Cut Length" And IsNumeric(oPart.Instructions(GeoBomPartInstruction.Name).Value) Then
                                    ' A numeric Cut Length also gets a fractional-inch instruction
                                    ' built from the same value.
                                    AddBomFractionalInstruction(oPart, oAssembly, "Cut Length (Fractional Inches)", oPart.Instructions(GeoBomPartInstruction.Name).Value)
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Next
        ' This runs after the loop, so Quantity is added even when no segment matched.
        AddBomPartInstruction(oPart, oAssembly, "Quantity", "1") ' Added quantity instruction as CF_V5LoadGeoBOMData requires it
    End Sub
    Private Sub WoodWrappingGeoBom(ByVal common As AVSACommon)

        Dim bGroupVistaLuxe As Boolean
        Dim bIsBow, bIsCas, bIsDouble, bIsSingle As Boolean
        Dim oAssembly As New CommonLibrary.MultilevelBom("Parent Window Assembly Instructions", 1.0)

        ' The assembly is added to common.MultiLevelBOM before any instruction is written to it.
        common.MultiLevelBOM.Add(oAssembly)

        Dim strInteriorCasing, strJambDepth, strBuildUp As String
        Dim strVinylTypeForCap As String = ""
        Dim strExteriorCasing, strSillNosing, strInstallationClips, strVivanteInstallationClips As String

        Dim mySMG As MullHelpers.SubMullGroup
        ' Every question in this routine is read from the first window, so common.Windows must
        ' hold at least one window.
        mySMG = MullHelpers.GetSMGFromWindow(common.Windows(0))

        '------------ Add Assembly Instructions-------------------
        If CC_IsFieldService(common.Windows(0)) Then
            strVinylTypeForCap = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Replacement Item")
        Else
            strVinylTypeForCap = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Unit Type")
        End If

        ' Field service orders take the work order type from Replacement Item and others from Unit
        ' Type; every value except "Parts Only", including an empty answer, is treated as a
        ' complete unit.
        If strVinylTypeForCap <> "Parts Only" Then      'Complete Unit
            AddNewAssembyInstruction(oAssembly, "Work Order Type", "Complete Unit")
        Else
            AddNewAssembyInstruction(oAssembly, "Work Order Type", "Parts Only")
        End If

        ' The new routine is called unconditionally; when this switch is off, the older routine
        ' runs only if an exterior casing other than "No Casing" or "WP180 Brickmould", or a sill
        ' nosing other than "No Sill Nosing", was chosen.
        If WoodAddExteriorCasingParts_RunNewLogic() Then
            WoodAddExteriorCasingParts(common)
        Else
            strExteriorCasing = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
            strSillNosing = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing")
            If (strExteriorCasing <> "" And Not strExteriorCasing = "No Casing" And Not strExteriorCasing = "WP180 Brickmould") Or (strSillNosing <> "" And Not strSillNosing = "No Sill Nosing") Then
                WoodAddExteriorCasingParts_OLD(common)
            End If
        End If

        strInteriorCasing = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories")
        If strInteriorCasing <> "" And strInteriorCasing <> "None" Then
            WoodAddInteriorCasingParts(common)
        End If

        strJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth")
        strBuildUp = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Build-up")
        ' Extension jamb parts are added when any jamb depth is given or a build-up other than
        ' "None" is chosen.
        If strJambDepth <> "" Or (strBuildUp <> "" And strBuildUp <> "None") Then
            WoodAddExtensionJambParts(common)
        End If

        ' Vivante series windows use the Installation L-Clips question with "No" as the off value;
        ' other series use Installation Clips with "None".
        If common.Windows(0).SeriesName.Contains("Vivante") Then
            strVivanteInstallationClips = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Installation L-Clips")
            If strVivanteInstallationClips <> "" And strVivanteInstallationClips <> "No" Then
                'Adding Vivante Installation Clip Parts
                WoodAddVivanteInstallationClips(common)
            End If

        Else
            strInstallationClips = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Installation Clips")
            If strInstallationClips <> "" And strInstallationClips <> "None" Then
                WoodAddInstallationClips(common)
            End If
        End If

        '------------What is SMGFromWindow of first window in the assembly--------------
        bGroupVistaLuxe = False
        mySMG = MullHelpers.GetSMGFromWindow(common.Windows(0))
        ' bGroupVistaLuxe becomes True only when every window in the sub-mull group is VistaLuxe
        ' Collection and not a complementary product; e.g. 3 of 3 matching sets it, 2 of 3 does
        ' not. A missing group or an empty window list leaves it False, so the standard mullion
        ' routine runs.
        If Not mySMG Is Nothing Then
            Dim iCntr As Integer = 0
            For Each oW As AWindow In mySMG.WIDs
                Dim cSeries As String = oW.SeriesName
                If cSeries = "VistaLuxe Collection" And Not CC_IsComplementaryProducts(oW) Then
                    iCntr = iCntr + 1
                End If
            Next
            If iCntr > 0 Then
                If iCntr = mySMG.WIDs.Count Then bGroupVistaLuxe = True
            End If
        End If
        '--------------------------------------------------------------------------------------
        If Not bGroupVistaLuxe Then
            '------------- Add instruction for Mullion-------------------------
            WoodMullComponentGeoBom(common)
            '-------------------------------------------------------------------  
        Else 'In case of VistaLuxe Collection, perform without Material
            WoodMullComponentGeoBom_VistaLuxe(common)
        End If

        bIsCas = CC_IsCasementBow(common.Windows(0))
        bIsBow = CC_IsCasementBay(common.Windows(0))
        bIsDouble = CC_IsDoubleHungBay(common.Windows(0))
        bIsSingle = CC_IsSingleHungBay(common.Windows(0))

        ' Bow and bay parts are added if any one of the four shape checks on the first window is
        ' true.
        If bIsCas = True Or bIsBow = True Or bIsDouble = True Or bIsSingle = True Then
            WoodAddBowBayParts(common)
        End If

        ' Wrapping assembly instructions are added last, after all part-adding steps have run.
        AddWrappingAssemblyInstructions(common)

        Exit Sub

    End Sub

#End Region

End Class
