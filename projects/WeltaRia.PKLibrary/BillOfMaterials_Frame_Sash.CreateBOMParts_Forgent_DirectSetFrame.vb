' Builds the frame-side bill of materials for one window by walking its component segments and
' adding parts to oAssembly for each segment, choosing part numbers and offsets by product tree.
' Double Hung and Casement/Awning trees get a frame extrusion, a glazing bead, an optional glazing
' bead cover and wood stops; every tree gets a glass shim. Product tree name, model, finish colors
' and jamb installation prep are read once before the loop and steer every later choice. Every
' part shares one instruction list. Afterwards, for Complete Unit and Frame Only units, matching
' parts are copied into a "Frame Cut Parts" sub-assembly and regrouped, and the originals are
' tagged for removal.
Imports TormeVex
Imports WeltaRia
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "PA-FG Product Code Section "
    ''' <summary>
    ''' oSegs is ByVal, so reassigning it to the rotated segments below changes only the local
    ''' reference and leaves the caller's variable alone. If oSegs is empty, the segment loop runs
    ''' zero times (0 To -1), no segment parts are added, and only the root-assembly regrouping
    ''' runs. Questions come from three places: oWindow, oWindow.ParentWrapping (jamb data) and
    ''' VSACommon.Windows(0), the first window of the parent common object, which need not be
    ''' oWindow.
    ''' </summary>
    Private Sub CreateBOMParts_Forgent_DirectSetFrame(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oSegs() As CompSegment)

        Dim bIsDrill As Boolean
        Dim bIsNewFrame As Boolean
        Dim bIsIncrementBlind As Boolean
        Dim IsForgent2_0 As Boolean
        Dim IsGeometric As Boolean
        Dim bIsRadiusHead As Boolean
        ' The local is named the same as its type. Each later VSACommon.Windows(0) therefore means
        ' the first window of oWindow's parent common object.
        Dim VSACommon As VSACommon = oWindow.ParentCommon
        Dim oGeoSettings As CompSettings
        Dim oInstructionList As MultilevelBomInstructionList
        Dim FGLK As CommonLibrary.MultilevelBomInstruction
        Dim oMullList As MullList
        Dim oForgentColorInterior As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim oForgentColorExterior As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim oSubMullGroup As MullHelpers.SubMullGroup

        Dim sComponentPartType As String
        Dim sInteriorAppliedFrameBase As String
        Dim sExteriorAppliedFrameBase As String
        Dim sForgentFinishExterior As String
        Dim sForgentColorInterior As String
        Dim sForgentFinishInterior As String
        Dim sProductName As String
        Dim sModel As String
        Dim sJambDepth As String
        Dim sJambLiner As String
        Dim sScreen As String
        Dim sProdTreeName As String
        Dim sSeqCode As String
        Dim sPerformance As String
        Dim sPartPrintName As String
        Dim sPartNumber As String
        Dim sPartDescription As String
        Dim sGBColor As String
        Dim sGBColorFrameBase As String
        Dim sGBFinish As String
        Dim sUnitType As String

        Dim dHeight As Single
        Dim dWidth As Single
        Dim dPerimeter As Single
        Dim dPartQty As Single
        Dim dCutLength As Single

        Dim oMull As Mull
        Dim iCompSegIndex As Integer
        Dim iNextSegIndex As Integer
        Dim iPrevSegIndex As Integer
        Dim NextCompSeg As CompSegment
        Dim PrevCompSeg As CompSegment
        Dim CurrCompSeg As CompSegment
        Dim sOrientation As String
        Dim sSegOrientation As String
        Dim sNextCompSegOrientation As String
        Dim sPrevCompSegOrientation As String

        Dim dST As Single
        Dim dSC As Single
        Dim dSV As Single
        Dim dSK As Single
        Dim dSL As Single
        Dim dST_Co As Single
        Dim dSC_Co As Single
        Dim dSV_Co As Single
        Dim dSK_Co As Single
        Dim dSL_Co As Single
        Dim dFL As Single
        Dim dFR As Single
        Dim dFT As Single

        Dim BillofMaterials As MultilevelBom
        Dim PartItr As MultilevelBomPart
        Dim AssyItr As MultilevelBom
        Dim AddInst As MultilevelBomInstruction
        Dim NewPartToRemove As MultilevelBomPart

        Dim oUnitBOM As CommonLibrary.MultilevelBom = oWindow.MultiLevelBOM("Unit")
        oSubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)

#Region "Loading questions"
        ' Read from the first window rather than oWindow. If this comes back empty, the glazing
        ' bead sections later re-read it from "Replacement Component Part Type".
        sComponentPartType = GetQuestionCurrentBackEndValue(VSACommon.Windows(0), "Unit", "Component Part Type", True)

        IsForgent2_0 = False
        If CC_IsForgent2_0(oWindow) = True Then
            IsForgent2_0 = True
        End If
        sGBColor = ""
        sGBColorFrameBase = ""
        ' The interior and exterior color objects are both passed to the lookup. The key string
        ' passed with them selects which combination is returned, and a different key is used for
        ' the interior base below.
        oForgentColorInterior = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
        oForgentColorExterior = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        sExteriorAppliedFrameBase = CreateBOMParts_ForgentColor_LookUp(oForgentColorExterior, oForgentColorInterior, "Film | Base Color | Film")

        sInteriorAppliedFrameBase = ""
        ' These calls repeat the lookups above only to pull single fields. Exterior finish is
        ' fetched here but never enters a part description or instruction in this method.
        sForgentFinishExterior = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Finish
        sForgentColorInterior = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Color
        sForgentFinishInterior = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Finish
        sProductName = CustomString("ReturnWindowProductName", Nothing, oWindow)
        sModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        sProdTreeName = CustomString("ReturnProductTreeName", Nothing, oWindow)
        sPerformance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
        ' Jamb answers come from the parent wrapping, not from the window itself.
        sJambDepth = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
        sJambLiner = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Installation Prep", True)
        bIsDrill = False
        ' String.Contains is ordinal and case-sensitive, so only an installation prep answer
        ' containing "Drill" with that exact casing turns on the drill variants. Those variants
        ' are the glazing bead cover, stop part 4706 or 4705, and the "Ship Loose" instruction.
        If sJambLiner.Contains("Drill") Then
            bIsDrill = True
        End If
        sScreen = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True)

        ' Radius head only matters where it is paired with bIsDrill: a glazing bead cover is
        ' added, and Casement/Awning stop 4705 is chosen, only for a drilled unit without a radius
        ' head.
        bIsRadiusHead = CC_IsRadiusHead(oWindow)
        IsGeometric = CC_IsGeometric(oWindow)

        ' Any model containing "Wood" takes this branch, including "Glastra/Wood". For those
        ' models the interior base is the species color and finish joined by a space, so color C
        ' and finish F give "C F". All other models get the lookup result for the "Base Color |
        ' Film" key.
        If sModel.Contains("Wood") Then
            sInteriorAppliedFrameBase = sForgentColorInterior & " " & sForgentFinishInterior
        Else
            sInteriorAppliedFrameBase = CreateBOMParts_ForgentColor_LookUp(oForgentColorExterior, oForgentColorInterior, "Base Color | Film")
        End If

        ' One list is created here and reused for every part in every segment. This method only
        ' ever appends to it, so whether earlier entries reach later parts depends on what the
        ' part-creation helpers do with the list they receive.
        oInstructionList = New MultilevelBomInstructionList()
        ' The sequence code is used only by the glass shim lookup at the end of each segment.
        sSeqCode = CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)
        dHeight = oWindow.Height
        dWidth = oWindow.Width
        ' The result is the product of width and height, each padded by 0.5, divided by 144. For
        ' example, width 71.5 and height 72.5 give (72 × 73) / 144 = 36.5. The only use is the
        ' sill shim test against 36 below.
        dPerimeter = ((dWidth + 0.5) * (dHeight + 0.5)) / 144
        bIsIncrementBlind = False
        bIsNewFrame = False

        ' Mulls from all four sides are pooled so one pass can check every attached mull.
        oMullList = New MullList()

        oMullList.AddRange(oWindow.TopMulls)
        oMullList.AddRange(oWindow.BottomMulls)
        oMullList.AddRange(oWindow.LeftMulls)
        oMullList.AddRange(oWindow.RightMulls)

        ' Each flag becomes True if at least one mull of that type is found on any side. Neither
        ' flag is reset inside the loop.
        For Each oMull In oMullList
            If oMull.MullType = MullTypes.IncrementBlindStop Then
                bIsIncrementBlind = True
            End If
            If oMull.MullType = MullTypes.Stationary Then
                bIsNewFrame = True
            End If
        Next
        'Get real comp segments.  This fixes orientations when a window
        'is banded with arch mulls.
        oSegs = RotateCompSegments(oSegs)

        ' These start empty because each branch below assigns them before use. oGeoSettings is
        ' handed to every settings call and then passed to CreatePart with whatever that call left
        ' in it.
        sPartPrintName = ""
        sPartNumber = ""
        sGBFinish = ""
        sPartDescription = ""
        oGeoSettings = Nothing

        ' Both are reassigned in the glass shim section for every segment, so these zeros only
        ' cover the case of no segments.
        dCutLength = 0
        dPartQty = 0

#End Region
        ' Segments are treated as a closed ring, so the first and last are neighbours.
        For iCompSegIndex = 0 To oSegs.Length - 1
            CurrCompSeg = oSegs(iCompSegIndex)
            sSegOrientation = CurrCompSeg.Orientation.ToString
            ' With four segments, index 0 gets previous 3 and next 1, and index 3 gets previous 2
            ' and next 0. With a single segment, previous and next are both the segment itself.
            iPrevSegIndex = iCompSegIndex - 1
            If iPrevSegIndex < 0 Then
                iPrevSegIndex = oSegs.Length - 1
            End If
            PrevCompSeg = oSegs(iPrevSegIndex)
            sPrevCompSegOrientation = PrevCompSeg.Orientation.ToString
            iNextSegIndex = iCompSegIndex + 1
            If iNextSegIndex > oSegs.Length - 1 Then
                iNextSegIndex = 0
            End If
            NextCompSeg = oSegs(iNextSegIndex)
            sNextCompSegOrientation = NextCompSeg.Orientation.ToString

            ' Offsets are zeroed for each segment so that values set for one segment's parts never
            ' carry into the next segment.
            dSL = 0 : dST_Co = 0 : dSC_Co = 0 : dSV_Co = 0 : dSK_Co = 0
            dST = 0 : dSC = 0 : dSV = 0 : dSK = 0
            dSL_Co = 0 : dFT = 0

            ' The Object-typed 5 is converted to Single when assigned to dFL or dFR.
            Dim sTempOrientation As Object = 5

            dFL = 0 : dFR = 0
            ' Only one of dFL and dFR is non-zero, depending on which side the segment is. Head,
            ' Sill and any other orientation leave both at 0.
            If sSegOrientation = "LeftSide" Then
                dFL = sTempOrientation : dFR = 0
            ElseIf sSegOrientation = "RightSide" Then
                dFL = 0 : dFR = sTempOrientation
            Else
                dFL = 0 : dFR = 0
            End If

            sOrientation = ""
            ' Head and Sill map to "Horizontal", and the two sides map to "Vertical". Any other
            ' orientation name leaves sOrientation empty, and that empty value is what gets
            ' written into the Orientation instructions.
            Select Case sSegOrientation
                Case "Head", "Sill"
                    sOrientation = "Horizontal"
                Case "LeftSide", "RightSide"
                    sOrientation = "Vertical"
            End Select

            ' Matching is by substring of the product tree name. A tree containing neither "Double
            ' Hung" nor "Casement/Awning" adds no frame, bead or stop parts and only reaches the
            ' glass shim section.
            If sProdTreeName.Contains("Double Hung") Then
                ' Non-2.0 Double Hung uses frame MW043 and the offsets below. The Else branch is
                ' the Forgent 2.0 Double Hung variant, with frame MW062 and different bead and
                ' stop offsets.
                If IsForgent2_0 = False Then
#Region "AM_DirectSet_CorroutBase"
                    ' The frame part description uses the exterior base color and the raw segment
                    ' orientation name.
                    sPartPrintName = "Frame"
                    sPartNumber = "MW043"
                    sPartDescription = BOM_CreatePartDescription(sPartPrintName, "", sExteriorAppliedFrameBase, sSegOrientation)

                    dST = 0.125
                    dSC = 0.125
                    dSV = 0.125
                    dSK = 0.125

                    oInstructionList.Add(New MultilevelBomInstruction("Color", sExteriorAppliedFrameBase))
                    oInstructionList.Add(New MultilevelBomInstruction("Orientation", sOrientation))

                    ' Arguments are positional: four leading values of 1.693, then the four
                    ' offsets just set to 0.125, then string slots left empty here. The resulting
                    ' oGeoSettings is what CreatePart receives next.
                    createpartgeobom_getcompsettings(1.693, 1.693, 1.693, 1.693, dST, dSC, dSV, dSK, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oGeoSettings)

                    CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Extrusion", sPartPrintName, 0, oGeoSettings, VSACommon.Windows(0), oAssembly, oSegs, CurrCompSeg, oInstructionList)
#End Region

#Region "AM_DirectSet_GlazingBead Setup - DoubleHung"
                    sPartPrintName = "Glazing Bead"
                    ' A Glastra/Wood model gets gray bead MW020. Its offsets come in pairs: dST
                    ' and dSV share -1.6875, while dSC and dSK share -2.5. Every other model gets
                    ' MW040 in the interior base color with all four offsets equal.
                    If sModel.Contains("Glastra/Wood") Then 'SDL Condition added for Glastra
                        'Calculate Glazing bead length
                        sPartNumber = "MW020"
                        sPartDescription = BOM_CreatePartDescription(sPartPrintName, "", "Gray", sSegOrientation)
                        ' This quantity is not passed to CreatePart. The glass shim section
                        ' reassigns it for every segment before it is used.
                        dPartQty = 1

                        dST = -1.6875 : dSC = -2.5 : dSV = -1.6875 : dSK = -2.5
                        oInstructionList.Add(New MultilevelBomInstruction("Color", "Gray"))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sOrientation))

                        createpartgeobom_getcompsettings(0, 0, 0, 0, dST, dSC, dSV, dSK, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oGeoSettings)

                        CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Extrusion", sPartPrintName, 0, oGeoSettings, VSACommon.Windows(0), oAssembly, oSegs, CurrCompSeg, oInstructionList)

                        ' The wood cover over the bead is added only for drilled units without a
                        ' radius head.
                        If bIsDrill And Not bIsRadiusHead Then
                            sPartNumber = "1124"
                            sPartPrintName = "Glazing Bead Cover"
                            dST = -0.8815 : dSC = -2.203125 : dSV = -0.8815 : dSK = -2.203125
                            ' Unlike the bead itself, the cover's description takes the
                            ' Horizontal/Vertical value, not the segment orientation name.
                            sPartDescription = BOM_CreatePartDescription(sPartPrintName, "", sInteriorAppliedFrameBase, sOrientation)

                            oInstructionList.Add(New MultilevelBomInstruction("Color", sInteriorAppliedFrameBase))
                            oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sOrientation))

                            ' This call fills two of the string slots, with "HD" and "SL". Every
                            ' wood part in this method (covers and stops) passes the same pair in
                            ' the same positions, while the vinyl frame and bead calls leave those
                            ' slots empty.
                            createpartgeobom_getcompsettings(0.806, 0.806, 0.806, 0.806, dST, dSC, dSV, dSK, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oGeoSettings)
                            CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sPartPrintName, 0, oGeoSettings, VSACommon.Windows(0), oAssembly, oSegs, CurrCompSeg, oInstructionList)
                        End If
                    Else
                        'Calculate Glazing bead length
                        sPartNumber = "MW040"
                        sPartDescription = BOM_CreatePartDescription(sPartPrintName, "", sInteriorAppliedFrameBase, sSegOrientation)

                        dST = -1.6875
                        dSC = -1.6875
                        dSV = -1.6875
                        dSK = -1.6875
                        oInstructionList.Add(New MultilevelBomInstruction("Color", sInteriorAppliedFrameBase))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sOrientation))

                        createpartgeobom_getcompsettings(0, 0, 0, 0, dST, dSC, dSV, dSK, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oGeoSettings)

                        CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Extrusion", sPartPrintName, 0, oGeoSettings, VSACommon.Windows(0), oAssembly, oSegs, CurrCompSeg, oInstructionList)
                        ' The fallback answer is stored back into the method-level variable. Later
                        ' segments therefore reuse it and do not query again unless it is still
                        ' empty.
                        If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(VSACommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                        ' A second bead part is created for the replacement component case. The
                        ' code takes the new part to be the last entry in oAssembly.Parts, so this
                        ' relies on CreatePart appending there and returning True only when it
                        ' did.
                        If sComponentPartType = "Glazing Bead" Then
                            If CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Extrusion", sPartPrintName, 0, oGeoSettings, VSACommon.Windows(0), oAssembly, oSegs, CurrCompSeg, oInstructionList) Then
                                Dim oPart1 As CommonLibrary.MultilevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                ' The glazing bead component instructions are applied first, and
                                ' then the color and orientation are attached directly to the
                                ' part.
                                AddComponentPartsInstructions_GlazingBead(oPart1, oAssembly)
                                oPart1.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sInteriorAppliedFrameBase))
                                oPart1.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
                            End If
                        End If
                    End If
#End Region

#Region "AM_DirectSet_Sill_Add_CorroutBase_WoodLiner"
                    ' Wood stops exist only for Glastra/Wood models. Drilled units get 4706,
                    ' marked Ship Loose, with a 0.45 lead value. Others get 4704 with 0.809 and
                    ' different offsets.
                    If sModel.Contains("Glastra/Wood") Then 'SDL Condition added for Glastra

                        sPartPrintName = "Wood Stops"

                        If bIsDrill Then
                            sPartNumber = "4706"
                            ' The Ship Loose flag is added only on the drilled path, and it is
                            ' appended before the color, species and orientation entries for the
                            ' same part.
                            oInstructionList.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                            dST_Co = 0.45 : dSC_Co = 0.45 : dSV_Co = 0.45 : dSK_Co = 0.45
                            dST = -1.20625 : dSC = -2.109375 : dSV = -1.20625 : dSK = -2.109375
                        Else
                            sPartNumber = "4704"
                            dST_Co = 0.809 : dSC_Co = 0.809 : dSV_Co = 0.809 : dSK_Co = 0.809
                            dST = -0.8785 : dSC = -2.5 : dSV = -0.8785 : dSK = -2.5
                        End If

                        sPartDescription = BOM_CreatePartDescription(sPartPrintName, "Pine", sInteriorAppliedFrameBase, sSegOrientation)

                        oInstructionList.Add(New MultilevelBomInstruction("Color", sInteriorAppliedFrameBase))
                        oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sOrientation))

                        ' The four *_Co values fill the leading slots that the frame call fills
                        ' with 1.693 and the glazing bead calls with 0.
                        createpartgeobom_getcompsettings(dST_Co, dSC_Co, dSV_Co, dSK_Co, dST, dSC, dSV, dSK, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oGeoSettings)
                        CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sPartPrintName, 0, oGeoSettings, VSACommon.Windows(0), oAssembly, oSegs, CurrCompSeg, oInstructionList)
                    End If
#End Region
                Else
#Region "AM_DirectSet_NewCorrBase"
                    ' The Forgent 2.0 Double Hung frame follows the same recipe as MW043 but uses
                    ' part MW062.
                    sPartPrintName = "Frame"
                    sPartNumber = "MW062"
                    sPartDescription = BOM_CreatePartDescription(sPartPrintName, "", sExteriorAppliedFrameBase, sSegOrientation)

                    dST = 0.125
                    dSC = 0.125
                    dSV = 0.125
                    dSK = 0.125

                    oInstructionList.Add(New MultilevelBomInstruction("Color", sExteriorAppliedFrameBase))
                    oInstructionList.Add(New MultilevelBomInstruction("Orientation", sOrientation))

                    createpartgeobom_getcompsettings(1.693, 1.693, 1.693, 1.693, dST, dSC, dSV, dSK, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oGeoSettings)

                    CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Extrusion", sPartPrintName, 0, oGeoSettings, VSACommon.Windows(0), oAssembly, oSegs, CurrCompSeg, oInstructionList)
#End Region

#Region "AM_DirectSet_GlazingBead Setup - DoubleHung"
                    sPartPrintName = "Glazing Bead"
                    If sModel.Contains("Glastra/Wood") Then 'SDL Condition added for Glastra
                        'Calculate Glazing bead length
                        sPartNumber = "MW020"
                        sPartDescription = BOM_CreatePartDescription(sPartPrintName, "", "Gray", sSegOrientation)
                        dPartQty = 1

                        oInstructionList.Add(New MultilevelBomInstruction("Color", "Gray"))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sOrientation))

                        ' In the 2.0 variant the bead offsets are passed as literals, so the dS*
                        ' variables keep their zeros from the segment reset. The "HD" and "SL"
                        ' slots are filled here even though this is a vinyl part.
                        createpartgeobom_getcompsettings(1.084, 1.084, 1.084, 1.084, -1.0255, -1.297, -1.0255, -1.297, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oGeoSettings)

                        CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Extrusion", sPartPrintName, 0, oGeoSettings, VSACommon.Windows(0), oAssembly, oSegs, CurrCompSeg, oInstructionList)

                        If bIsDrill And Not bIsRadiusHead Then
                            sPartNumber = "1124"
                            sPartPrintName = "Glazing Bead Cover"
                            sPartDescription = BOM_CreatePartDescription(sPartPrintName, "", sInteriorAppliedFrameBase, sOrientation)

                            oInstructionList.Add(New MultilevelBomInstruction("Color", sInteriorAppliedFrameBase))
                            oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sOrientation))

                            ' The cover geometry for 2.0 differs from the non-2.0 branch only in
                            ' the numbers passed here.
                            createpartgeobom_getcompsettings(0.809, 0.809, 0.809, 0.809, -0.487875, -1.8125, -0.487875, -1.8125, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oGeoSettings)
                            CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sPartPrintName, 0, oGeoSettings, VSACommon.Windows(0), oAssembly, oSegs, CurrCompSeg, oInstructionList)
                        End If
                    Else
                        'Calculate Glazing bead length
                        sPartNumber = "MW040"
                        sPartDescription = BOM_CreatePartDescription(sPartPrintName, "", sInteriorAppliedFrameBase, sSegOrientation)

                        oInstructionList.Add(New MultilevelBomInstruction("Color", sInteriorAppliedFrameBase))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sOrientation))

                        ' In the 2.0 non-Glastra case the bead uses -1.297 on all four sides, with
                        ' the leading values at 0.
                        createpartgeobom_getcompsettings(0, 0, 0, 0, -1.297, -1.297, -1.297, -1.297, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oGeoSettings)
                        CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Extrusion", sPartPrintName, 0, oGeoSettings, VSACommon.Windows(0), oAssembly, oSegs, CurrCompSeg, oInstructionList)
                        ' This repeats the replacement glazing bead handling from the non-2.0
                        ' branch, with the same dependence on the newly created part being last in
                        ' oAssembly.Parts.
                        If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(VSACommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                        If sComponentPartType = "Glazing Bead" Then
                            If CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Extrusion", sPartPrintName, 0, oGeoSettings, VSACommon.Windows(0), oAssembly, oSegs, CurrCompSeg, oInstructionList) Then
                                Dim oPart1 As CommonLibrary.MultilevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oPart1, oAssembly)
                                oPart1.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sInteriorAppliedFrameBase))
                                oPart1.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
                            End If
                        End If
                    End If
#End Region

#Region "DirectSet Yawl Base SubAssembly"
                    ' The 2.0 stops use the same part numbers and Ship Loose rule as the non-2.0
                    ' branch, but with different offsets.
                    If sModel.Contains("Glastra/Wood") Then 'SDL Condition added for Glastra
                        sPartPrintName = "Wood Stops"

                        If bIsDrill Then
                            sPartNumber = "4706"
                            oInstructionList.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                            dST_Co = 0.45 : dSC_Co = 0.45 : dSV_Co = 0.45 : dSK_Co = 0.45
                            dST = -0.847 : dSC = -1.75 : dSV = -0.847 : dSK = -1.75
                        Else
                            sPartNumber = "4704"
                            dST_Co = 0.809 : dSC_Co = 0.809 : dSV_Co = 0.809 : dSK_Co = 0.809
                            dST = -1.300375 : dSC = -1.297 : dSV = -1.300375 : dSK = -1.297
                        End If
                        sPartDescription = BOM_CreatePartDescription(sPartPrintName, "Pine", sInteriorAppliedFrameBase, sSegOrientation)

                        oInstructionList.Add(New MultilevelBomInstruction("Color", sInteriorAppliedFrameBase))
                        oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sOrientation))

                        createpartgeobom_getcompsettings(dST_Co, dSC_Co, dSV_Co, dSK_Co, dST, dSC, dSV, dSK, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oGeoSettings)
                        CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sPartPrintName, 0, oGeoSettings, VSACommon.Windows(0), oAssembly, oSegs, CurrCompSeg, oInstructionList)
                    End If
#End Region
                End If
            ElseIf sProdTreeName.Contains("Casement/Awning") Then
#Region "AM_DirectSet_CorroutBase"
                ' Casement/Awning has a single variant regardless of Forgent 2.0: frame MW019 with
                ' the same 1.693 and 0.125 geometry as the other frames.
                sPartPrintName = "Frame"
                sPartNumber = "MW019"
                sPartDescription = BOM_CreatePartDescription(sPartPrintName, "", sExteriorAppliedFrameBase, sSegOrientation)

                dST = 0.125
                dSC = 0.125
                dSV = 0.125
                dSK = 0.125

                oInstructionList.Add(New MultilevelBomInstruction("Color", sExteriorAppliedFrameBase))
                oInstructionList.Add(New MultilevelBomInstruction("Orientation", sOrientation))

                createpartgeobom_getcompsettings(1.693, 1.693, 1.693, 1.693, dST, dSC, dSV, dSK, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oGeoSettings)

                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Extrusion", sPartPrintName, 0, oGeoSettings, VSACommon.Windows(0), oAssembly, oSegs, CurrCompSeg, oInstructionList)
#End Region

#Region "AM_CA_GlassBead Setup"
                sPartPrintName = "Glazing Bead"
                ' For casement beads, Glastra/Wood uses -1.1875 on dST and dSV and -2 on dSC and
                ' dSK. Other models use -1.1875 on all four sides.
                If sModel.Contains("Glastra/Wood") Then 'SDL Condition added for Glastra
                    'Calculate Glazing bead length
                    sPartNumber = "MW020"
                    sPartDescription = BOM_CreatePartDescription(sPartPrintName, "", "Gray", sSegOrientation)

                    dST = -1.1875
                    dSC = -2
                    dSV = -1.1875
                    dSK = -2
                    oInstructionList.Add(New MultilevelBomInstruction("Color", "Gray"))
                    oInstructionList.Add(New MultilevelBomInstruction("Orientation", sOrientation))

                    createpartgeobom_getcompsettings(0, 0, 0, 0, dST, dSC, dSV, dSK, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oGeoSettings)

                    CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Extrusion", sPartPrintName, 0, oGeoSettings, VSACommon.Windows(0), oAssembly, oSegs, CurrCompSeg, oInstructionList)

                    If bIsDrill And Not bIsRadiusHead Then
                        sPartNumber = "1124"
                        sPartPrintName = "Glazing Bead Cover"
                        sPartDescription = BOM_CreatePartDescription(sPartPrintName, "", sInteriorAppliedFrameBase, sOrientation)

                        oInstructionList.Add(New MultilevelBomInstruction("Color", sInteriorAppliedFrameBase))
                        oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sOrientation))

                        ' The cover offsets are literals here, so the bead's dS* values set just
                        ' above are left untouched.
                        createpartgeobom_getcompsettings(0.809, 0.809, 0.809, 0.809, -0.3785, -1.703125, -0.3785, -1.703125, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oGeoSettings)
                        CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sPartPrintName, 0, oGeoSettings, VSACommon.Windows(0), oAssembly, oSegs, CurrCompSeg, oInstructionList)
                    End If
                Else
                    'Calculate Glazing bead length
                    sPartNumber = "MW040"
                    sPartDescription = BOM_CreatePartDescription(sPartPrintName, "", sInteriorAppliedFrameBase, sSegOrientation)
                    dST = -1.1875 : dSC = -1.1875 : dSV = -1.1875 : dSK = -1.1875
                    oInstructionList.Add(New MultilevelBomInstruction("Color", sInteriorAppliedFrameBase))
                    oInstructionList.Add(New MultilevelBomInstruction("Orientation", sOrientation))

                    createpartgeobom_getcompsettings(0, 0, 0, 0, dST, dSC, dSV, dSK, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oGeoSettings)
                    CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Extrusion", sPartPrintName, 0, oGeoSettings, VSACommon.Windows(0), oAssembly, oSegs, CurrCompSeg, oInstructionList)
                    ' This follows the same replacement glazing bead pattern as in the Double Hung
                    ' branches.
                    If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(VSACommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                    If sComponentPartType = "Glazing Bead" Then
                        If CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Extrusion", sPartPrintName, 0, oGeoSettings, VSACommon.Windows(0), oAssembly, oSegs, CurrCompSeg, oInstructionList) Then
                            Dim oPart1 As CommonLibrary.MultilevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(oPart1, oAssembly)
                            oPart1.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sInteriorAppliedFrameBase))
                            oPart1.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
                        End If
                    End If
                End If
#End Region

#Region "CA_DirectSet_YawlBase SubAssembly added to root assembly"
                ' For casement stops, only drilled units without a radius head get 4705 with the
                ' 0.45 lead. A drilled radius-head unit falls to 4702 yet is still marked Ship
                ' Loose by the inner check.
                If sModel.Contains("Glastra/Wood") Then 'SDL Condition added for Glastra
                    sPartPrintName = "Wood Stops"
                    If bIsDrill And Not bIsRadiusHead Then
                        sPartNumber = "4705"
                        oInstructionList.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                        dST_Co = 0.45 : dSC_Co = 0.45 : dSV_Co = 0.45 : dSK_Co = 0.45
                        dST = -0.70625 : dSC = -1.609375 : dSV = -0.70625 : dSK = -1.609375
                    Else
                        sPartNumber = "4702"
                        If bIsDrill Then
                            oInstructionList.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                        End If
                        dST_Co = 0.809 : dSC_Co = 0.809 : dSV_Co = 0.809 : dSK_Co = 0.809
                        dST = -0.3785 : dSC = -2 : dSV = -0.3785 : dSK = -2
                    End If

                    sPartDescription = BOM_CreatePartDescription(sPartPrintName, "Pine", sInteriorAppliedFrameBase, sSegOrientation)

                    oInstructionList.Add(New MultilevelBomInstruction("Color", sInteriorAppliedFrameBase))
                    oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                    oInstructionList.Add(New MultilevelBomInstruction("Orientation", sOrientation))

                    createpartgeobom_getcompsettings(dST_Co, dSC_Co, dSV_Co, dSK_Co, dST, dSC, dSV, dSK, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oGeoSettings)
                    CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sPartPrintName, 0, oGeoSettings, VSACommon.Windows(0), oAssembly, oSegs, CurrCompSeg, oInstructionList)
                End If
#End Region
            End If

#Region "Glass Shim"
            ' Every segment gets a shim, whatever its product tree, and the shim is created
            ' through a lookup rather than geometry.
            sPartPrintName = "Glass Shim"
            sPartNumber = "MW117"
            sPartDescription = BOM_CreatePartDescription(sPartPrintName)

            ' The long shim applies only to a sill when the size value exceeds 36 and the window
            ' is not Forgent 1.0. For example, width 71.5 gives cut length 71.5 - 7.5 = 64 with
            ' quantity 1. Every other case, including a value of exactly 36, gets two 4-unit
            ' pieces.
            If sSegOrientation = "Sill" Then
                If dPerimeter > 36 Then
                    If CC_IsForgent1_0(oWindow) Then
                        dCutLength = 4 : dPartQty = 2
                    Else
                        dCutLength = dWidth - 7.5
                        dPartQty = 1
                    End If
                Else
                    dCutLength = 4
                    dPartQty = 2
                End If
                ' The shim is flagged for the Sash parent assembly, and its cut length and
                ' quantity travel as instructions as well as in the quantity argument.
                oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                oInstructionList.Add(New MultilevelBomInstruction("Cut Length", dCutLength))
                oInstructionList.Add(New MultilevelBomInstruction("Quantity", dPartQty))
                oInstructionList.Add(New MultilevelBomInstruction("Color", sGBColor))

                ' The part number is passed twice, in both lookup positions, and the frame
                ' sequence code read before the loop goes with it.
                CreatePartByLookup(oAssembly, "Vinyl Component", sPartNumber, sPartNumber, sPartDescription, dPartQty, "", sPartPrintName, sSeqCode, oInstructionList)
            Else
                dCutLength = 4
                dPartQty = 2
                oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                oInstructionList.Add(New MultilevelBomInstruction("Cut Length", dCutLength))
                oInstructionList.Add(New MultilevelBomInstruction("Quantity", dPartQty))
                oInstructionList.Add(New MultilevelBomInstruction("Color", sGBColor))
                CreatePartByLookup(oAssembly, "Vinyl Component", sPartNumber, sPartNumber, sPartDescription, dPartQty, "", sPartPrintName, sSeqCode, oInstructionList)
            End If
#End Region
        Next

#Region "Root Assy"
        'this code removes the submull window frame parts that were added on the SMG
        sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        ' One instruction instance is shared by every part it marks. Its value is a fixed marker
        ' string that this method only attaches and never reads back.
        FGLK = New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        ' Any other unit type skips all regrouping, so no parts get the removal marker and no
        ' "Frame Cut Parts" assembly is added.
        If sUnitType = "Complete Unit" Or sUnitType = "Frame Only" Then
            ' The sub-assembly is created with quantity 1 and tagged with the window's visual
            ' indicator as the unit location ID.
            BillofMaterials = New CommonLibrary.MultilevelBom("Frame Cut Parts", 1)
            AddNewAssembyInstruction(BillofMaterials, "Unit Location ID", oWindow.VisualIndicator)

            For Each PartItr In oAssembly.Parts
                ' The substring tests are case-sensitive. "Stop" also matches "Wood Stops",
                ' "Glazing Bead" also matches "Glazing Bead Cover", and "Shim" matches "Glass
                ' Shim".
                If PartItr.Description.Contains("Stop") Or PartItr.Description.Contains("Glazing Bead") Or PartItr.Description.Contains("Shim") Or PartItr.Description.Contains("Rebar") Or PartItr.Description.Contains("Screws") Then
                    NewPartToRemove = New CommonLibrary.MultilevelBomPart()
                    ' A copy goes into Frame Cut Parts and the original in oAssembly gets the
                    ' removal marker, so only the marked original is affected by whatever later
                    ' processing looks for that instruction.
                    NewPartToRemove = CopyBOMParts(NewPartToRemove, PartItr)
                    BillofMaterials.Parts.Add(NewPartToRemove)
                    PartItr.Instructions.Add(FGLK)
                End If
            Next
            ' The sub-assembly is attached only if something matched. When nothing matched, the
            ' grouping loops below find no parts and add nothing.
            If BillofMaterials.Parts.Count > 0 Then
                oAssembly.Add(BillofMaterials)
            End If
            'Adding new Glazing Bead assembly
            AssyItr = New CommonLibrary.MultilevelBom("Glazing Bead", 1)
            ' This loop walks the copies in Frame Cut Parts, not oAssembly. Each match is copied
            ' again into the Glazing Bead group, and the Frame Cut Parts copy is marked in turn,
            ' covers included.
            For Each PartItr In BillofMaterials.Parts
                If PartItr.Description.Contains("Glazing Bead") Then
                    NewPartToRemove = New CommonLibrary.MultilevelBomPart()
                    NewPartToRemove = CopyBOMParts(NewPartToRemove, PartItr)
                    AssyItr.Parts.Add(NewPartToRemove)
                    PartItr.Instructions.Add(FGLK)
                    ' Only the regrouped copy gets the add-assembly flag. The Frame Cut Parts copy
                    ' it came from gets the removal marker instead.
                    AddInst = New CommonLibrary.MultilevelBomInstruction("BOM_AddAssemblyForPart", "True")
                    NewPartToRemove.Instructions.Add(AddInst)
                End If
            Next
            If AssyItr.Parts.Count > 0 Then
                BillofMaterials.Add(AssyItr)
                ' The "Is Subunit Included" value is carried down only when Frame Cut Parts
                ' already holds that instruction. Otherwise the Glazing Bead group gets no such
                ' instruction.
                If (BillofMaterials.Instructions.Item("Is Subunit Included") IsNot Nothing) Then
                    AddNewAssembyInstruction(AssyItr, "Is Subunit Included", BillofMaterials.Instructions.Item("Is Subunit Included").Value)
                End If
            End If
            'Adding new Interior Stop assembly
            AssyItr = New CommonLibrary.MultilevelBom("Interior Stop", 1)
            For Each PartItr In BillofMaterials.Parts
                ' "Stop" catches every "Wood Stops" copy. It would also catch any other copied
                ' part whose description contains "Stop".
                If PartItr.Description.Contains("Stop") Then
                    NewPartToRemove = New CommonLibrary.MultilevelBomPart()
                    NewPartToRemove = CopyBOMParts(NewPartToRemove, PartItr)
                    AssyItr.Parts.Add(NewPartToRemove)
                    PartItr.Instructions.Add(FGLK)
                End If
            Next
            If AssyItr.Parts.Count > 0 Then
                BillofMaterials.Add(AssyItr)
            End If
            'Adding new rebar assembly
            AssyItr = New CommonLibrary.MultilevelBom("Rebar", 1)
            ' Rebar copies are regrouped the same way. Shim and Screws copies have no group and
            ' stay directly under Frame Cut Parts, unmarked.
            For Each PartItr In BillofMaterials.Parts
                If PartItr.Description.Contains("Rebar") Then
                    NewPartToRemove = New CommonLibrary.MultilevelBomPart()
                    NewPartToRemove = CopyBOMParts(NewPartToRemove, PartItr)
                    AssyItr.Parts.Add(NewPartToRemove)
                    PartItr.Instructions.Add(FGLK)
                End If
            Next
            If AssyItr.Parts.Count > 0 Then
                BillofMaterials.Add(AssyItr)
            End If
        End If
#End Region
    End Sub
#End Region
End Class
