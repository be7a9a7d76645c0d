' Builds the frame part list of a double-hung window into the multilevel bill of materials it is
' given. It reads the unit's answers, frame colours, glass heights and mulls, and rotates the
' frame segments. It then walks each segment, adding the frame extrusion and, depending on the
' jamb type and model, sill, finishing strip, riser, adaptor, insert, wood and screen receiver
' parts. After the loop it adds keeper and lock sash stops once per unit, chosen by the fixed-sash
' and sash-split answers. For complete and frame-only units it then copies the non-frame parts
' into sub-assemblies. One instruction list carries the colour, orientation and cut length
' instructions handed to every part call.
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.PKLibrary.CommonConstants
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary
    'FW-353 Refactor CreateBOMParts_Forgent_XX
    'Double Hung Windows
    Private Sub CreateBOMParts_Forgent_DoubleHungWindow_Frame(ByVal oWindow As AWindow, ByVal oAssembly As Global.TormeVex.MultilevelBom, ByVal oSegs() As CompSegment)

        ' Adds a double-hung unit's frame parts to oAssembly in three steps. It walks each
        ' frame segment for extrusions, strips, risers, inserts and wood parts, then adds the
        ' sash stops once for the unit, then copies the non-frame parts into sub-assemblies.
        Dim oVSAdoc As VSACommon
        ' oVSAdoc is used only to supply Windows(0), the window object passed to every
        ' geometry-placed part; the method's own oWindow is not passed there.
        oVSAdoc = oWindow.ParentCommon
        Dim oFrameAssy As MultilevelBom
        Dim oFrameCutPartAssy As MultilevelBom
        Dim lForgent As Single
        Dim oCompSettings As CompSettings
        Dim oMLS As TormeVex.MultilevelBomInstructionList
        Dim oMLi As MultilevelBomInstruction
        Dim oMullList As WeltaRia.MullList

        Dim bHasVerticalMull As Boolean
        Dim bHasHorizontMull As Boolean
        Dim bRadiusHead As Boolean
        Dim bIsRadiusJamb As Boolean

        Dim oInteriorColorInfo As MilenixSpeciesFinishColorInfo
        Dim oExteriorColorInfo As MilenixSpeciesFinishColorInfo
        Dim oParentFrameAssembly As TormeVex.MultilevelBom = oWindow.MultiLevelBOM("Unit")
        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)

        Dim dHtLG As Single
        Dim dCutLength As Single
        Dim CS_GlassThickness As Single
        Dim dHt As Single
        Dim dWd As Single
        Dim dHtUG As Single

        Dim BaseColorName As String
        Dim sFabricationStyleOutsideMould As String
        Dim sThdFinishColorExt As String
        Dim sFinishNameExt As String
        Dim sFracGlassThickness As String
        Dim BaseColorForgent As String
        Dim sGlassThickness As String
        Dim sControlMechanism As String
        Dim ColorLock As String
        Dim sThdFinishColorInt As String
        Dim sFinishNameInt As String
        Dim sColorFrame As String
        Dim sJambDepth As String
        Dim FrameStyle As String = ""
        sFabricationStyleOutsideMould = ""

        ' oInteriorColorInfo decides the finishing strip colour and part number, and
        ' oExteriorColorInfo decides the sill riser length; both records also feed the three
        ' colour lookups made before the segment loop.
        oInteriorColorInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
        oExteriorColorInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)

        ' BaseColorName is the exterior base colour. It colours the MW010 sill riser and every
        ' keeper sash stop.
        BaseColorName = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).BaseColor
        ' These calls repeat the exterior colour lookup instead of reading oExteriorColorInfo.
        ' sThdFinishColorExt later colours the screen receiver, and sFinishNameExt is only read
        ' here.
        sFinishNameExt = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Finish
        sThdFinishColorExt = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Color

        ' The interior colour and finish read here are joined later into sColorFrame, the colour
        ' given to every wood part.
        sThdFinishColorInt = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Color
        sFinishNameInt = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Finish

        Dim sPivotBolt As String
        Dim sMasLine As String
        Dim sFramePartDesc As String
        Dim sFrameMaterial As String
        Dim sOrderOn As String
        Dim sProductSequenceCodeFrame As String
        Dim sProductTreeName As String

        Dim ProductName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)

        Dim sFramePartNumber As String
        Dim sScreenTypPartNum As String
        Dim FilmFiinishForgent As String
        Dim iProductType As String
        Dim sTWSC As String

        Dim oWin As Window
        Dim oGlass As Glass

        Dim i As Integer
        Dim iNext As Integer
        Dim iPrior As Integer
        Dim oNextSeg As CompSegment
        Dim oPriorSeg As CompSegment
        Dim oPartBeingDrilled As CompSegment

        Dim dLLength_Bottom, dFH_Left, dFH_Right, dFL_Right, dRLength_Top As Single
        Dim dB_Bottom, StockLength, CutLength, dLLength, dB_Top, dRLength As Single
        Dim Addition As Object
        Dim dFL_Left, CutCorrection As Single

        Dim sNextOrientation As String
        Dim sOrientationFrame As String
        Dim sPriorOrientation As String
        Dim sOrientation As String
        Dim color1 As Object
        Dim color2 As Object

        Dim bSplitTopBottom As Boolean
        Dim bIsTrippleSliderTwoPanelSplit As Boolean
        Dim bCS_FramePartIsCheck As Boolean
        Dim bESB_FramePartIsCustom As Boolean
        Dim bSS_FramePartIsEven As Boolean
        Dim bSplitBottom As Boolean
        Dim bSplitTop As Boolean
        Dim bTopSashWeight As Boolean
        Dim bIsReverseCottageSplit As Boolean
        Dim bDoubleHinge As Boolean
        Dim bIsCottageSplit As Boolean

        Dim ESB_FrameCutBottomKeeper As Single
        Dim CS_FrameCutBottomKeeper As Single
        Dim ESB_FrameCutTopLock As Single
        Dim CS_FrameCutTopKeeper As Single
        Dim ESB_FrameCutTopKeeper As Single

        Dim sFixedSash As String
        Dim sCCTotalSize As String

        Dim mBottomSash As Single
        Dim mTopSash As Single

        ' iProductType is compared as exact text twice: the screen receiver needs "Complete Unit",
        ' and the closing regrouping needs "Complete Unit" or "Frame Only".
        iProductType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")

        ' sPivotBolt holds the "Model" answer. A substring test on it, made twice in each segment,
        ' chooses between the riser, adaptor and wood route and the riser and insert route.
        sPivotBolt = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")

        ' sTWSC is only ever tested for containing "Yes". That switches an even split's sash stop
        ' length from the height rule to the sash weight rule.
        sTWSC = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Opening Control Device", False, "")

        sProductTreeName = CustomString("ReturnProductTreeName", Nothing, oWindow)
        bIsRadiusJamb = False
        ' Any product tree name containing "Studio" (case-sensitive) takes the radius jamb
        ' route. That route has no slope sill and no screen receiver or sash stops, and it
        ' adds finishing strips and the model's adaptor, stop or jamb insert parts on every
        ' side.
        If sProductTreeName.Contains("Studio") Then
            bIsRadiusJamb = True
        End If

        sOrderOn = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")

        sControlMechanism = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")

        sGlassThickness = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True, "")
        sFracGlassThickness = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Fractional Glass Thickness", True, "")
        CS_GlassThickness = CSng(Frac2Num(sFracGlassThickness))
        ' Jamb depth is read from the parent wrapping, not the window. The CType throws if
        ' ParentWrapping cannot be converted to VSAWrapping.
        sJambDepth = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True, "")

        'NGP-20650
        sScreenTypPartNum = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")

        'NGP-31914
        bRadiusHead = CC_IsRadiusHead(oWindow)

        ' This one instruction list is never cleared in this method. Every Add appends after
        ' all the instructions given for earlier parts and earlier segments, so a later
        ' "Color" or "Cut Length" entry follows the earlier ones and does not take them out.
        oMLS = New TormeVex.MultilevelBomInstructionList

        ' The frame sequence code is passed to every CreatePartByLookup part in this method,
        ' including each keeper and lock sash stop.
        sProductSequenceCodeFrame = CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

        ' dHt and dWd are the unit's overall size. Every cut-length formula below subtracts a
        ' fixed allowance from one of them or from half the height.
        dHt = oWindow.Height
        dWd = oWindow.Width
        dHtUG = 0.0
        dHtLG = 0.0

        ' Only the first glass of each sub-unit is read, and a later sub-unit with the same
        ' name overwrites an earlier one. A unit with no "Upper Glass" or "Lower Glass"
        ' sub-unit keeps 0 here, and the sash stop formulas below then run with that 0.
        For Each oWin In FindSubUnits(oWindow, "Glass")
            ' The sub-unit names are matched as exact text. A glass sub-unit under any other name
            ' adds nothing to either height.
            If oWin.SubUnitName = "Upper Glass" Then
                For Each oGlass In oWin.Glass
                    ' CSng narrows the glass height to Single, the type used by every cut length
                    ' and sash stop variable.
                    dHtUG = CSng(oGlass.Height)
                    Exit For
                Next
            ElseIf oWin.SubUnitName = "Lower Glass" Then
                For Each oGlass In oWin.Glass
                    dHtLG = CSng(oGlass.Height)
                    Exit For
                Next
            End If
        Next

        ' Mulls from all four sides are pooled so one pass can tell whether any vertical or any
        ' horizontal mull exists. Empty lists leave both flags False, and a repeated mull type
        ' only sets the same flag again.
        bHasVerticalMull = False
        bHasHorizontMull = False
        oMullList = New MullList
        oMullList.AddRange(oWindow.TopMulls)
        oMullList.AddRange(oWindow.BottomMulls)
        oMullList.AddRange(oWindow.LeftMulls)
        oMullList.AddRange(oWindow.RightMulls)
        For Each oMull As Mull In oMullList
            If oMull.MullType = MullTypes.MULL_VERTICAL_MULL Then
                bHasVerticalMull = True
            End If
            If oMull.MullType = MullTypes.MULL_HORIZONTAL_MULL Then
                bHasHorizontMull = True
            End If
        Next

        ' The segments are used in rotated order from here on. Reassigning the ByVal parameter
        ' changes only this method's reference to the array.
        oSegs = RotateCompSegments(oSegs)

        ' These part descriptors are reset once before the loop. Each part step below sets the
        ' material and part number before using them.
        sFrameMaterial = ""
        sFramePartNumber = ""
        sFramePartDesc = ""
        sMasLine = ""

        ' oCompSettings is passed to each CreatePartGeoBOM_GetCompSettings call and then to the
        ' matching CreatePartGeoBOM_CreatePart call. That pairing is why every geometry part calls
        ' both in that order.
        oCompSettings = Nothing
        dCutLength = 0.0
        ' lForgent is the quantity passed to strips, the screen receiver and the sash stops. It is
        ' not reset per segment, so it keeps the last value a branch assigned.
        lForgent = 0.0

        ' These lookups pick the colours used below. BaseColorForgent colours the frame
        ' extrusion, FilmFiinishForgent the slope sill, and ColorLock the MW011 riser, the
        ' jamb inserts and the lock sash stops.
        BaseColorForgent = CreateBOMParts_ForgentColor_LookUp(oExteriorColorInfo, oInteriorColorInfo, "Film | Base Color | Film")
        FilmFiinishForgent = CreateBOMParts_ForgentColor_LookUp(oExteriorColorInfo, oInteriorColorInfo, "Film | Base Color | No Film")
        ColorLock = CreateBOMParts_ForgentColor_LookUp(oExteriorColorInfo, oInteriorColorInfo, "Base Color | Film")
        ' Wood parts use the interior colour and the interior finish joined by one space.
        sColorFrame = sThdFinishColorInt & " " & sFinishNameInt

        ' Each pass handles one side of the frame, in the order RotateCompSegments returned.
        For i = 0 To oSegs.Length - 1

            ' oPartBeingDrilled is the segment passed with the whole oSegs array to every
            ' geometry-placed part, so the placement helpers can see both the current side and its
            ' neighbours.
            oPartBeingDrilled = oSegs(i)

            ' Orientation is compared as the text from ToString. The names "Head", "Sill",
            ' "LeftSide" and "RightSide" must match the enum member names exactly, case included.
            sOrientation = oPartBeingDrilled.Orientation.ToString

            ' Neighbours wrap round: the first segment's prior is the last one, and the last
            ' segment's next is the first. With one segment, prior and next are that segment
            ' itself. With none, the loop does not run.
            iPrior = i - 1

            If iPrior < 0 Then
                iPrior = oSegs.Length - 1
            End If

            oPriorSeg = oSegs(iPrior)

            sPriorOrientation = oPriorSeg.Orientation.ToString

            iNext = i + 1

            ' With four segments, i = 3 gives iNext = 4, which is past the end and becomes 0. At i
            ' = 0, iPrior became -1 and was set to 3.
            If iNext > oSegs.Length - 1 Then
                iNext = 0
            End If

            oNextSeg = oSegs(iNext)

            sNextOrientation = oNextSeg.Orientation.ToString

            ' Lengths and offsets are reset for every segment, so a value set for one side
            ' does not reach the next one.
            CutLength = 0.0
            CutCorrection = 0.0
            StockLength = 0.0
            dRLength_Top = 0.0
            dRLength = 0.0
            dFL_Left = 0.0
            dB_Bottom = 0.0
            dFL_Right = 0.0
            dB_Top = 0.0
            dLLength_Bottom = 0.0
            dLLength = 0.0

            ' Addition is an Object holding the integer 5, and CSng turns it into 5.0. A left side
            ' gets dFH_Left 5 and dFH_Right 0, a right side the reverse, and head and sill 0 on
            ' both.
            Addition = 5
            dFH_Left = 0.0
            dFH_Right = 0.0

            If sOrientation = "LeftSide" Then
                dFH_Left = CSng(Addition)
                dFH_Right = 0.0
            ElseIf sOrientation = "RightSide" Then
                dFH_Left = 0.0
                dFH_Right = CSng(Addition)
            Else
                dFH_Left = 0.0
                dFH_Right = 0.0
            End If

            ' It is cleared every pass, so a head or sill never inherits "Vertical" from the side
            ' handled before it.
            sOrientationFrame = ""

            ' Any orientation other than these four leaves sOrientationFrame empty, so the
            ' parts for that segment get an empty Orientation.
            Select Case sOrientation

                Case "Head", "Sill"
                    sOrientationFrame = "Horizontal"
                Case "LeftSide", "RightSide"
                    sOrientationFrame = "Vertical"

            End Select

            'NGP-31425
            sFrameMaterial = "Frame"
            ' Every segment gets this MW003 frame extrusion first, whatever the jamb type or
            ' model, and it is placed from the segment geometry.
            sFramePartNumber = "MW003"
            sMasLine = BOM_CreatePartDescription(sFrameMaterial, "", BaseColorForgent, sOrientation, False)
            'NGP-6818
            dFL_Left = 0.125
            dB_Bottom = 0.125
            dFL_Right = 0.125
            dB_Top = 0.125

            ' Parts made through CreatePartGeoBOM_* are given the segment and the offsets
            ' instead of a Cut Length instruction. The CreatePartByLookup parts carry an
            ' explicit cut length.
            oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", BaseColorForgent))
            ' The Color and Orientation instructions are appended just before the part call that
            ' reads the list, so they are the newest entries of their kind when the extrusion is
            ' created.
            oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", sOrientationFrame))
            ' The first four arguments are 1.693 only for the frame extrusion. Every later
            ' geometry part in this method passes 0.0 in those positions.
            CreatePartGeoBOM_GetCompSettings(1.693, 1.693, 1.693, 1.693, dFL_Left, dB_Bottom, dFL_Right, dB_Top, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)
            CreatePartGeoBOM_CreatePart(sMasLine, sFramePartNumber, "Vinyl Extrusion", sFrameMaterial, 0, oCompSettings, oVSAdoc.Windows(0), oAssembly, oSegs, oPartBeingDrilled, oMLS)

            'FW-25901
            If Not bIsRadiusJamb Then
                'Slope Sill
                If sOrientation = "Sill" Then
                    ' Only the sill segment of a non-radius unit gets the slope sill. Its colour
                    ' goes both into an instruction and into the colour argument.
                    sFrameMaterial = "Slope Sill"
                    sFramePartNumber = "MW015"
                    sMasLine = BOM_CreatePartDescription(sFrameMaterial, "", FilmFiinishForgent, sOrientation, False)
                    ' The slope sill is cut to width less 3.5, e.g. 36 wide gives 32.5.
                    dCutLength = dWd - 3.5

                    oMLS.Add(New Global.TormeVex.MultilevelBomInstruction("Color", FilmFiinishForgent))
                    oMLS.Add(New Global.TormeVex.MultilevelBomInstruction("Orientation", sOrientationFrame))
                    oMLS.Add(New Global.TormeVex.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                    ' The quantity here is the literal 1.0, not lForgent, so a strip quantity left
                    ' from an earlier segment does not affect it.
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, 1.0, FilmFiinishForgent, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

                End If
            End If

            If Not bIsRadiusJamb Then

                sFrameMaterial = "Finishing Strip"
                sFramePartNumber = "MW022"

                ' Midnight is tested before Bronze, so an interior colour name containing both
                ' gives Black. Either one switches the part to MW114. Any other colour keeps
                ' MW022 with the interior base colour.
                color1 = oInteriorColorInfo.BaseColor
                ' String.Contains is case-sensitive, so a colour written "midnight" or "bronze" in
                ' lower case keeps MW022 and the interior base colour.
                If oInteriorColorInfo.Color.Contains("Midnight") Then
                    color1 = "Black"
                    sFramePartNumber = "MW114"
                ElseIf oInteriorColorInfo.Color.Contains("Bronze") Then
                    color1 = "Bronze"
                    sFramePartNumber = "MW114"
                End If

                ' Without a radius jamb, the head takes one strip of width less 3.125, and
                ' each side segment adds two strips of height less 3.125. The sill gets none.
                ' For a 36 by 60 unit that is 32.875 and 56.875.
                If sOrientation = "Head" Then
                    ' The head sets lForgent to 1.0 explicitly, so the 2.0 left by a side segment
                    ' handled before it is not reused.
                    lForgent = 1.0
                    dCutLength = dWd - 3.125
                    oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", CStr(color1)))
                    oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", sOrientationFrame))
                    oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                    sMasLine = BOM_CreatePartDescription(sFrameMaterial, "", CStr(color1), sOrientation, False)
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, CStr(color1), sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

                ElseIf sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                    ' The 2.0 stays in lForgent after this segment. Only a later head, the radius
                    ' branch or the sash stop block assigns it again.
                    lForgent = 2.0
                    dCutLength = dHt - 3.125
                    oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", CStr(color1)))
                    oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", sOrientationFrame))
                    oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                    sMasLine = BOM_CreatePartDescription(sFrameMaterial, "", CStr(color1), sOrientation, False)

                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, CStr(color1), sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

                End If
            ElseIf bIsRadiusJamb Then

                sFrameMaterial = "Finishing Strip"
                sFramePartNumber = "MW022"

                ' color2 follows the same Midnight and Bronze rule as color1, because the radius
                ' route builds its own strip separately.
                color2 = oInteriorColorInfo.BaseColor
                If oInteriorColorInfo.Color.Contains("Midnight") Then
                    color2 = "Black"
                    sFramePartNumber = "MW114"
                ElseIf oInteriorColorInfo.Color.Contains("Bronze") Then
                    color2 = "Bronze"
                    sFramePartNumber = "MW114"
                End If
                ' Radius jambs put one strip on every side, sill included. An orientation
                ' outside these four keeps the quantity and cut length last set, and a strip
                ' is still added with them.
                If sOrientation = "Head" Then
                    lForgent = 1.0
                    dCutLength = dWd - 3.125
                ElseIf sOrientation = "Sill" And bIsRadiusJamb Then
                    lForgent = 1.0
                    dCutLength = dWd - 3.125
                ElseIf sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                    ' On the radius route each side takes one strip instead of two, so a 60-high
                    ' unit gives one 56.875 strip per side.
                    lForgent = 1.0
                    dCutLength = dHt - 3.125
                End If

                ' These instructions and the part call sit outside the orientation If. A strip is
                ' therefore added on every pass of the radius route.
                oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", CStr(color2)))
                oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", sOrientationFrame))
                oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                sMasLine = BOM_CreatePartDescription(sFrameMaterial, "", CStr(color2), sOrientation, False)
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, CStr(color2), sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)
            End If

            ' Models whose name contains "Glastra/Wood" get the MW010 riser and MW013 adaptor
            ' placed from the segment geometry, then pine cover and stops below. Every other
            ' model gets the MW011 riser and MW123 jamb inserts cut to length.
            If sPivotBolt.Contains("Glastra/Wood") Then

                ' On this model route a non-radius jamb gets the sill riser on the sill and the
                ' adaptor on the head. Side segments get neither part here.
                If Not bIsRadiusJamb Then
                    If sOrientation = "Sill" Then
                        sFrameMaterial = "Sill Riser"
                        sFramePartNumber = "MW010"

                        ' The riser moves only the dB pair, to -1.71875. The side pair keeps the
                        ' 0.125 set for the frame extrusion.
                        dB_Bottom = -1.71875
                        dB_Top = -1.71875

                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", BaseColorName))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", sOrientationFrame))
                        sMasLine = BOM_CreatePartDescription(sFrameMaterial, "", BaseColorName, sOrientation, False)
                        ' The riser passes "SD" in two of the string positions, as the wood parts
                        ' do. Both adaptor calls pass every string empty.
                        CreatePartGeoBOM_GetCompSettings(0.0, 0.0, 0.0, 0.0, dFL_Left, dB_Bottom, dFL_Right, dB_Top, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSettings)
                        CreatePartGeoBOM_CreatePart(sMasLine, sFramePartNumber, "Vinyl Extrusion", sFrameMaterial, 0, oCompSettings, oVSAdoc.Windows(0), oAssembly, oSegs, oPartBeingDrilled, oMLS)

                    ElseIf sOrientation = "Head" Then
                        sFrameMaterial = "Adaptor"
                        sFramePartNumber = "MW013"
                        ' The adaptor is coloured with the fixed text "Cloud" rather than any
                        ' looked-up colour, both in its description and in its instruction.
                        sMasLine = BOM_CreatePartDescription(sFrameMaterial, "", "Cloud", sOrientation, False)

                        ' The head adaptor sets both dB offsets to -1.84375. Its side offsets stay
                        ' 0.125 from the frame step.
                        dB_Bottom = -1.84375
                        dB_Top = -1.84375

                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", "Cloud"))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", sOrientationFrame))

                        CreatePartGeoBOM_GetCompSettings(0.0, 0.0, 0.0, 0.0, dFL_Left, dB_Bottom, dFL_Right, dB_Top, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)
                        CreatePartGeoBOM_CreatePart(sMasLine, sFramePartNumber, "Vinyl Extrusion", sFrameMaterial, 0, oCompSettings, oVSAdoc.Windows(0), oAssembly, oSegs, oPartBeingDrilled, oMLS)

                    End If
                ElseIf bIsRadiusJamb Then
                    ' All four named orientations get an adaptor on the radius route. Only a
                    ' segment whose orientation is outside them is skipped.
                    If sOrientation = "Head" Or sOrientation = "Sill" Or sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                        sFrameMaterial = "Adaptor"
                        sFramePartNumber = "MW013"

                        sMasLine = BOM_CreatePartDescription(sFrameMaterial, "", "Cloud", sOrientation, False)

                        ' Head and sill adaptors change only the dB offsets, and sides change
                        ' only the dFL offsets. The other pair keeps 0.125 from the frame
                        ' step.
                        If sOrientation = "Head" Or sOrientation = "Sill" Then
                            dB_Bottom = -2.21875
                            dB_Top = -2.21875
                        Else
                            dFL_Left = -1.84375
                            dFL_Right = -1.84375
                        End If

                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", "Cloud"))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", sOrientationFrame))

                        CreatePartGeoBOM_GetCompSettings(0.0, 0.0, 0.0, 0.0, dFL_Left, dB_Bottom, dFL_Right, dB_Top, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)
                        CreatePartGeoBOM_CreatePart(sMasLine, sFramePartNumber, "Vinyl Extrusion", sFrameMaterial, 0, oCompSettings, oVSAdoc.Windows(0), oAssembly, oSegs, oPartBeingDrilled, oMLS)

                    End If
                End If

            Else

                ' On the other model route a non-radius unit's sill gets the MW011 riser, cut to
                ' length rather than placed from geometry.
                If Not bIsRadiusJamb Then
                    If sOrientation = "Sill" Then
                        sFrameMaterial = "Sill Riser"
                        sFramePartNumber = "MW011"
                        ' For example, a 36-wide unit whose exterior colour names neither Midnight
                        ' nor Bronze gets 36 - 3.4375 = 32.5625.
                        dCutLength = dWd - 3.4375
                        ' A Midnight or Bronze exterior shortens the riser by a further 1/16:
                        ' 36 wide gives 32.5 instead of 32.5625.
                        If oExteriorColorInfo.Color.Contains("Midnight") Or oExteriorColorInfo.Color.Contains("Bronze") Then
                            dCutLength = dWd - 3.5
                        Else
                            dCutLength = dWd - 3.4375
                        End If
                        sMasLine = BOM_CreatePartDescription(sFrameMaterial, "", ColorLock, sOrientation, False)

                        ' For this riser the Cut Length instruction is appended before Color and
                        ' Orientation, the reverse of the other parts. The list keeps whatever
                        ' order the Adds use.
                        oMLS.Add(New Global.TormeVex.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                        oMLS.Add(New Global.TormeVex.MultilevelBomInstruction("Color", ColorLock))
                        oMLS.Add(New Global.TormeVex.MultilevelBomInstruction("Orientation", sOrientationFrame))
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, 1.0, ColorLock, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

                    End If
                End If

                ' The non-radius head gets a "Head Jamb Insert" cut to width less 3.4375; 36 wide
                ' gives 32.5625. The colour argument is empty, but a Color instruction with
                ' ColorLock is still appended.
                If Not bIsRadiusJamb Then
                    'Jamb Insert
                    If sOrientation = "Head" Then
                        sFrameMaterial = "Head Jamb Insert"
                        sFramePartNumber = "MW123"
                        dCutLength = dWd - 3.4375
                        sMasLine = BOM_CreatePartDescription(sFrameMaterial, "", ColorLock, sOrientation, False)
                        oMLS.Add(New Global.TormeVex.MultilevelBomInstruction("Color", ColorLock))
                        oMLS.Add(New Global.TormeVex.MultilevelBomInstruction("Orientation", sOrientationFrame))
                        oMLS.Add(New Global.TormeVex.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                        'FW-23075
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, 1.0, "", sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)
                    End If
                Else
                    ' Radius head and sill inserts use the material name "Jamb Insert", unlike the
                    ' non-radius head's "Head Jamb Insert", so their descriptions differ.
                    If sOrientation = "Head" Or sOrientation = "Sill" Then
                        sFrameMaterial = "Jamb Insert"
                        sFramePartNumber = "MW123"
                        ' Radius head and sill inserts are width less 3.4375. Sides are height
                        ' less 4.375, e.g. 60 high gives 55.625.
                        dCutLength = dWd - 3.4375
                        sMasLine = BOM_CreatePartDescription(sFrameMaterial, "", ColorLock, sOrientation, False)
                        oMLS.Add(New Global.TormeVex.MultilevelBomInstruction("Color", ColorLock))
                        oMLS.Add(New Global.TormeVex.MultilevelBomInstruction("Orientation", sOrientationFrame))
                        oMLS.Add(New Global.TormeVex.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                        'FW-23075
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, 1.0, "", sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

                    ElseIf sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                        sFrameMaterial = "Jamb Insert"
                        sFramePartNumber = "MW123"
                        dCutLength = dHt - 4.375
                        sMasLine = BOM_CreatePartDescription(sFrameMaterial, "", ColorLock, sOrientation, False)
                        oMLS.Add(New Global.TormeVex.MultilevelBomInstruction("Color", ColorLock))
                        oMLS.Add(New Global.TormeVex.MultilevelBomInstruction("Orientation", sOrientationFrame))
                        oMLS.Add(New Global.TormeVex.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, 1.0, "", sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

                    End If
                End If
            End If


            ' The wood parts repeat the model test used for the riser and adaptor. They are added
            ' only on that route, after its vinyl parts for the same segment.
            If sPivotBolt.Contains("Glastra/Wood") Then
                'FW-20693 Begin
                If Not bIsRadiusJamb Then
                    If sOrientation = "Sill" Then
                        ' The sill cover is pine part 4419 in sColorFrame. Its dB offsets of
                        ' -1.6875 are set here and do not reuse the riser's -1.71875, while the
                        ' side pair stays 0.125.
                        sFrameMaterial = "Cover"
                        sFramePartNumber = "4419"

                        dB_Bottom = -1.6875
                        dB_Top = -1.6875

                        ' A "Species" instruction of "Pine" is appended only for the wood parts.
                        ' The vinyl and aluminium parts never add one.
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", sColorFrame))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Species", "Pine"))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", sOrientationFrame))
                        CreatePartGeoBOM_GetCompSettings(0.0, 0.0, 0.0, 0.0, dFL_Left, dB_Bottom, dFL_Right, dB_Top, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSettings)
                        sMasLine = BOM_CreatePartDescription(sFrameMaterial, "", sColorFrame, sOrientation, False)
                        CreatePartGeoBOM_CreatePart(sMasLine, sFramePartNumber, "Wood Part", sFrameMaterial, 0, oCompSettings, oVSAdoc.Windows(0), oAssembly, oSegs, oPartBeingDrilled, oMLS)

                    ElseIf sOrientation = "Head" Then
                        ' The head stop is pine part 4418. It sets both dB offsets to -1.734325,
                        ' replacing the -1.84375 the head adaptor left.
                        sFrameMaterial = "Stop"
                        sFramePartNumber = "4418"

                        dB_Bottom = -1.734325
                        dB_Top = -1.734325

                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", sColorFrame))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Species", "Pine"))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", sOrientationFrame))
                        CreatePartGeoBOM_GetCompSettings(0.0, 0.0, 0.0, 0.0, dFL_Left, dB_Bottom, dFL_Right, dB_Top, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSettings)
                        sMasLine = BOM_CreatePartDescription(sFrameMaterial, "", sColorFrame, sOrientation, False)
                        CreatePartGeoBOM_CreatePart(sMasLine, sFramePartNumber, "Wood Part", sFrameMaterial, 0, oCompSettings, oVSAdoc.Windows(0), oAssembly, oSegs, oPartBeingDrilled, oMLS)

                    End If
                    'Studio changes
                ElseIf bIsRadiusJamb Then
                    ' On the radius route every named side gets a pine stop, using the same part
                    ' number as the non-radius head stop.
                    If sOrientation = "Head" Or sOrientation = "Sill" Or sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                        sFrameMaterial = "Stop"
                        sFramePartNumber = "4418"

                        ' All four offsets are set here, so the radius stop does not depend on
                        ' what the adaptor left behind.
                        dFL_Left = -1.6875
                        dB_Bottom = -2.1875
                        dFL_Right = -1.6875
                        dB_Top = -2.1875

                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", sColorFrame))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Species", "Pine"))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", sOrientationFrame))
                        CreatePartGeoBOM_GetCompSettings(0.0, 0.0, 0.0, 0.0, dFL_Left, dB_Bottom, dFL_Right, dB_Top, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSettings)
                        sMasLine = BOM_CreatePartDescription(sFrameMaterial, "", sColorFrame, sOrientation, False)
                        CreatePartGeoBOM_CreatePart(sMasLine, sFramePartNumber, "Wood Part", sFrameMaterial, 0, oCompSettings, oVSAdoc.Windows(0), oAssembly, oSegs, oPartBeingDrilled, oMLS)
                        'FW-20693 end
                    End If
                End If
            End If

            ' The screen receiver is added once, on the head, and only for a half screen on a
            ' complete unit without a radius jamb. Its length comes from the sliding-window
            ' helper, not from the width.
            If Not bIsRadiusJamb And sScreenTypPartNum = "Half Screen" AndAlso iProductType = "Complete Unit" AndAlso sOrientation = "Head" Then
                sFrameMaterial = "Screen Receiver"
                sFramePartNumber = "MW116"

                ' The receiver length comes from GetCutLengthForgentTripleSlidingAndSlidingWindow,
                ' given the window, the assembly, this part number and the material. Its result is
                ' converted with CSng.
                dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sFramePartNumber, "", sFrameMaterial))

                lForgent = 1.0

                ' Unlike the frame parts, the receiver also appends "Parent Assembly" set to
                ' "Frame" and an explicit "Quantity" instruction. Its colour is the exterior
                ' colour text, not a lookup colour.
                oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", sThdFinishColorExt))
                oMLS.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
                oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                oMLS.Add(New TormeVex.MultilevelBomInstruction("Quantity", CStr(lForgent)))
                oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", sOrientationFrame))

                sMasLine = BOM_CreatePartDescription(sFrameMaterial, "", sThdFinishColorExt, sOrientation, False)
                ' The colour argument is empty, so the colour reaches this part only through the
                ' Color instruction appended above.
                CreatePartByLookup(oAssembly, "Aluminum Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, "", sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

            End If

        Next

        ' Sash stops are added once per unit after the segment loop and never for a radius
        ' jamb. The quantity 2 applies to every keeper and lock piece below.
        If Not bIsRadiusJamb Then
            ' Every keeper and lock piece uses MW045. They differ only in the "Keeper " or "Lock "
            ' prefix of the description, the colour and the cut length.
            sFrameMaterial = "Sash Stop"
            sFramePartNumber = "MW045"

            ' lForgent is set here after the loop, so the sash stops never take the quantity left
            ' by the last segment's strip.
            lForgent = 2

            ' The fixed-sash answer is compared as exact text, case included.
            sFixedSash = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Fixed Sash", True, "")
            bTopSashWeight = False
            bIsTrippleSliderTwoPanelSplit = False
            bSplitTop = False
            bSplitBottom = False
            bSplitTopBottom = False

            ' Any fixed-sash answer other than these three, including an empty one, leaves
            ' every split flag False. The sash stops then come from the plain cottage, reverse
            ' or even branch further down.
            If sFixedSash = "Top Only" Then
                bSplitTop = True
            ElseIf sFixedSash = "Bottom Only" Then
                bSplitBottom = True
            ElseIf sFixedSash = "Top and Bottom" Then
                bSplitTopBottom = True
            End If
            ' bIsTrippleSliderTwoPanelSplit is True exactly when one of the three fixed-sash
            ' answers matched. It selects the fixed-sash cut lengths and part adds further down.
            If bSplitTop Or bSplitBottom Or bSplitTopBottom Then
                bIsTrippleSliderTwoPanelSplit = True
            End If

            'NGP-31914
            bCS_FramePartIsCheck = False
            bIsCottageSplit = False
            bIsReverseCottageSplit = False
            bDoubleHinge = False
            bESB_FramePartIsCustom = False
            bSS_FramePartIsEven = False
            sCCTotalSize = ""
            ESB_FrameCutTopKeeper = 0.0
            CS_FrameCutBottomKeeper = 0.0
            CS_FrameCutTopKeeper = 0.0
            ESB_FrameCutBottomKeeper = 0.0
            ESB_FrameCutTopLock = 0.0

            ' The sash split answer is matched by its prefix only. "Custom" sets the custom
            ' flag and then picks cottage, reverse or even from the heights of the first two
            ' sub-units, so it needs at least two sub-units. A taller first sub-unit counts as
            ' reverse cottage. The heights are compared exactly, so even is chosen only when
            ' the two Single values are equal.
            If Not oWindow.Dimensions("Sash Split") Is Nothing Then
                If Not oWindow.Dimensions("Sash Split").CurrentAnswer Is Nothing Then

                    sCCTotalSize = oWindow.Dimensions("Sash Split").CurrentAnswer.ToString()
                    If sCCTotalSize.StartsWith("Cottage") Then
                        bIsCottageSplit = True
                    ElseIf sCCTotalSize.StartsWith("Reverse") Then
                        bIsReverseCottageSplit = True
                    ElseIf sCCTotalSize.StartsWith("Custom") Then
                        bESB_FramePartIsCustom = True
                        ' For sub-unit heights of 30 and 28 this picks reverse cottage, and for 28
                        ' and 30 it picks cottage. SubUnits(1) must exist even when the two
                        ' heights would be equal.
                        If oWindow.SubUnits(0).Height > oWindow.SubUnits(1).Height Then
                            bIsReverseCottageSplit = True
                        ElseIf oWindow.SubUnits(0).Height = oWindow.SubUnits(1).Height Then
                            bSS_FramePartIsEven = True
                        Else
                            bIsCottageSplit = True
                        End If
                    ElseIf sCCTotalSize.StartsWith("Even") Then
                        bSS_FramePartIsEven = True
                    End If

                    ' A custom split is always flagged here, along with cottage and reverse
                    ' cottage. An even split is not flagged.
                    If (bIsCottageSplit Or bIsReverseCottageSplit Or bESB_FramePartIsCustom) Then
                        bCS_FramePartIsCheck = True
                    End If
                End If
            End If

            'NGP-36347
            If dHt <= 67.5 Then
                dCutLength = 1.5
            ElseIf dHt >= 71.5 Then
                ' At exactly 71.5 this gives 35.75 - 32.3125 = 3.4375, which is less than the
                ' 3.875 of the middle band.
                dCutLength = ((dHt / 2) - 32.3125)
            Else : dCutLength = 3.875
            End If

            'Cottage and Reverse Cottage Sash Split
            If bIsCottageSplit Then
                If bIsTrippleSliderTwoPanelSplit Then
                    If bSplitTop Then
                        'Top Unit
                        CS_FrameCutTopKeeper = (dHtLG + 0.375)
                        CS_FrameCutBottomKeeper = 3.5
                    ElseIf bSplitBottom Then
                        'Bottom Unit
                        ESB_FrameCutTopKeeper = (dHtLG - dHtUG + 2.125)
                        ESB_FrameCutBottomKeeper = (dHtUG + 0.5)
                    ElseIf bSplitTopBottom Then
                        'Top and Bottom
                        CS_FrameCutTopKeeper = (dHtLG + 0.375)
                        ESB_FrameCutBottomKeeper = (dHtUG + 0.5)
                    End If
                Else
                    ' Without a fixed sash, lower glass 30 and upper glass 24 give a keeper of 30
                    ' - 24 + 1.694 = 7.694 and a lock of 3.875.
                    ESB_FrameCutTopKeeper = (dHtLG - dHtUG + 1.694)
                    CS_FrameCutBottomKeeper = 3.875
                End If
            ElseIf bIsReverseCottageSplit Then
                If bIsTrippleSliderTwoPanelSplit Then
                    If bSplitTop Then
                        'Top Unit
                        CS_FrameCutTopKeeper = (dHtLG + 0.375)
                        ' With upper glass 30 and lower glass 24, the Top Only reverse lock is 30
                        ' - 24 + 2.575 = 8.575 and the keeper is 24.375.
                        CS_FrameCutBottomKeeper = (dHtUG - dHtLG + 2.575)
                    ElseIf bSplitBottom Then
                        'Bottom Unit
                        ESB_FrameCutTopKeeper = 3.5
                        ESB_FrameCutBottomKeeper = (dHtUG + 0.5)
                    ElseIf bSplitTopBottom Then
                        'Top and Bottom
                        CS_FrameCutTopKeeper = (dHtLG + 0.375)
                        ESB_FrameCutBottomKeeper = (dHtUG + 0.5)
                    End If
                Else
                    ESB_FrameCutTopKeeper = 3.875
                    ' Without a fixed sash, upper glass 30 and lower glass 24 give a reverse
                    ' cottage lock of 30 - 24 + 2.766 = 8.766 and a keeper of 3.875.
                    CS_FrameCutBottomKeeper = (dHtUG - dHtLG + 2.766)
                End If
            ElseIf bSS_FramePartIsEven Then
                If bIsTrippleSliderTwoPanelSplit Then
                    If bSplitTop Then
                        ' For a 60-high unit the Top Only even keeper is 30 - 3.46875 = 26.53125.
                        ' The lock copies the height-rule value, here 1.5.
                        CS_FrameCutTopKeeper = ((dHt / 2) - 3.46875)
                        CS_FrameCutBottomKeeper = dCutLength
                    ElseIf bSplitBottom Then
                        ESB_FrameCutTopKeeper = dCutLength
                        ' For a 60-high unit the Bottom Only even lock is 30 - 3.3125 = 26.6875.
                        ' The keeper copies the height-rule value.
                        ESB_FrameCutBottomKeeper = ((dHt / 2) - 3.3125)
                    ElseIf bSplitTopBottom Then
                        CS_FrameCutTopKeeper = ((dHt / 2) - 3.46875)
                        ESB_FrameCutBottomKeeper = ((dHt / 2) - 3.3125)
                    End If
                Else
                    ESB_FrameCutTopLock = dCutLength
                End If
            End If

            'NGP-36347 end
            If sTWSC.Contains("Yes") Then
                ' Both sash weights are stored as Single and compared with 52 only for units up to
                ' 67.5 high.
                mTopSash = CustomValue("CalculateTopSashWeight", Nothing, oWindow)
                mBottomSash = CustomValue("CalculateBottomSashWeight", Nothing, oWindow)
                If bSS_FramePartIsEven Then
                    If oWindow.Height <= 67.5 Then
                        ' Either sash weighing 52 or less gives 1.5, and only both above 52 give
                        ' 3.875. A unit taller than 67.5 gets height/2 - 29.875, e.g. 70 high
                        ' gives 5.125.
                        If mTopSash <= 52 Or mBottomSash <= 52 Then
                            dCutLength = 1.5
                            dCutLength = 1.5
                        Else
                            dCutLength = 3.875
                            dCutLength = 3.875
                        End If
                    Else
                        dCutLength = ((oWindow.Height / 2) - 29.875)
                        dCutLength = ((oWindow.Height / 2) - 29.875)
                    End If
                End If
            End If

            ' These three instructions are added once and come before every keeper and lock
            ' below.
            oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", "Vertical"))
            oMLS.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
            ' CStr on the Single 2 gives "2", the quantity text every keeper and lock piece reads.
            oMLS.Add(New TormeVex.MultilevelBomInstruction("Quantity", CStr(lForgent)))
            ' If the sash split matched none of the prefixes, no branch below adds a sash
            ' stop, with or without a fixed sash.
            If bIsTrippleSliderTwoPanelSplit Then
                If bIsCottageSplit Then
                    If bSplitTop Then
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", BaseColorName))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(CS_FrameCutTopKeeper)))
                        sMasLine = BOM_CreatePartDescription("Keeper " & sFrameMaterial, "", BaseColorName, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, BaseColorName, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", ColorLock))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(CS_FrameCutBottomKeeper)))
                        ' This lock appends a further "Vertical" Orientation entry, while the list
                        ' already holds the one added before the keepers. Some lock branches do
                        ' this and others do not.
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", "Vertical"))
                        sMasLine = BOM_CreatePartDescription("Lock " & sFrameMaterial, "", ColorLock, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, ColorLock, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)
                    ElseIf bSplitBottom Then
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", BaseColorName))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(ESB_FrameCutTopKeeper)))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", "Vertical"))
                        sMasLine = BOM_CreatePartDescription("Keeper " & sFrameMaterial, "", BaseColorName, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, BaseColorName, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", ColorLock))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(ESB_FrameCutBottomKeeper)))
                        sMasLine = BOM_CreatePartDescription("Lock " & sFrameMaterial, "", ColorLock, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, ColorLock, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)
                    ElseIf bSplitTopBottom Then
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", BaseColorName))
                        ' Top and Bottom takes the keeper from the top-unit length and the lock
                        ' from the bottom-unit length set in the cottage case.
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(CS_FrameCutTopKeeper)))
                        sMasLine = BOM_CreatePartDescription("Keeper " & sFrameMaterial, "", BaseColorName, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, BaseColorName, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", ColorLock))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(ESB_FrameCutBottomKeeper)))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", "Vertical"))
                        sMasLine = BOM_CreatePartDescription("Lock " & sFrameMaterial, "", ColorLock, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, ColorLock, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)
                    End If
                ElseIf bIsReverseCottageSplit Then
                    If bSplitTop Then
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", BaseColorName))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(CS_FrameCutTopKeeper)))
                        sMasLine = BOM_CreatePartDescription("Keeper " & sFrameMaterial, "", BaseColorName, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, BaseColorName, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", ColorLock))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(CS_FrameCutBottomKeeper)))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", "Vertical"))
                        sMasLine = BOM_CreatePartDescription("Lock " & sFrameMaterial, "", ColorLock, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, ColorLock, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)
                    ElseIf bSplitBottom Then
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", BaseColorName))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(ESB_FrameCutTopKeeper)))
                        sMasLine = BOM_CreatePartDescription("Keeper " & sFrameMaterial, "", BaseColorName, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, BaseColorName, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", ColorLock))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(ESB_FrameCutBottomKeeper)))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", "Vertical"))
                        sMasLine = BOM_CreatePartDescription("Lock " & sFrameMaterial, "", ColorLock, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, ColorLock, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)
                    ElseIf bSplitTopBottom Then
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", BaseColorName))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(CS_FrameCutTopKeeper)))
                        sMasLine = BOM_CreatePartDescription("Keeper " & sFrameMaterial, "", BaseColorName, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, BaseColorName, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", ColorLock))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(ESB_FrameCutBottomKeeper)))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", "Vertical"))
                        sMasLine = BOM_CreatePartDescription("Lock " & sFrameMaterial, "", ColorLock, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, ColorLock, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)
                    End If

                ElseIf bSS_FramePartIsEven Then
                    If bSplitTop Then
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", BaseColorName))
                        ' An even Top Only split cuts the keeper from half the height and the lock
                        ' to the height-rule value.
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(CS_FrameCutTopKeeper)))
                        sMasLine = BOM_CreatePartDescription("Keeper " & sFrameMaterial, "", BaseColorName, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, BaseColorName, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", ColorLock))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(CS_FrameCutBottomKeeper)))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", "Vertical"))
                        sMasLine = BOM_CreatePartDescription("Lock " & sFrameMaterial, "", ColorLock, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, ColorLock, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)
                    ElseIf bSplitBottom Then
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", BaseColorName))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(ESB_FrameCutTopKeeper)))
                        sMasLine = BOM_CreatePartDescription("Keeper " & sFrameMaterial, "", BaseColorName, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, BaseColorName, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(ESB_FrameCutBottomKeeper)))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", "Vertical"))
                        sMasLine = BOM_CreatePartDescription("Lock " & sFrameMaterial, "", ColorLock, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, ColorLock, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)
                    ElseIf bSplitTopBottom Then
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", BaseColorName))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(CS_FrameCutTopKeeper)))
                        sMasLine = BOM_CreatePartDescription("Keeper " & sFrameMaterial, "", BaseColorName, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, BaseColorName, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", ColorLock))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(ESB_FrameCutBottomKeeper)))
                        oMLS.Add(New TormeVex.MultilevelBomInstruction("Orientation", "Vertical"))
                        sMasLine = BOM_CreatePartDescription("Lock " & sFrameMaterial, "", ColorLock, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, ColorLock, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)
                    End If
                End If
                'Cottage Sash Split
            ElseIf bIsCottageSplit Then
                ' Without a fixed sash the keeper takes ESB_FrameCutTopKeeper and the lock
                ' takes CS_FrameCutBottomKeeper, the pair set above for this split.
                oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", BaseColorName))
                ' For lower glass 30 and upper glass 24, this keeper is 7.694 and the lock below
                ' is 3.875.
                oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(ESB_FrameCutTopKeeper)))
                sMasLine = BOM_CreatePartDescription("Keeper " & sFrameMaterial, "", BaseColorName, "", False)
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, BaseColorName, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

                oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", ColorLock))
                oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(CS_FrameCutBottomKeeper)))
                sMasLine = BOM_CreatePartDescription("Lock " & sFrameMaterial, "", ColorLock, "", False)
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, ColorLock, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)
                'Reverse Cottage Sash Split
            ElseIf bIsReverseCottageSplit Or bDoubleHinge Then
                ' For a reverse cottage without a fixed sash, this keeper is 3.875 and the lock
                ' takes the glass-difference length, e.g. 8.766 for upper 30 and lower 24.
                oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", BaseColorName))
                oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(ESB_FrameCutTopKeeper)))
                sMasLine = BOM_CreatePartDescription("Keeper " & sFrameMaterial, "", BaseColorName, "", False)
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, BaseColorName, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

                oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", ColorLock))
                oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(CS_FrameCutBottomKeeper)))
                sMasLine = BOM_CreatePartDescription("Lock " & sFrameMaterial, "", ColorLock, "", False)
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, ColorLock, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)
            ElseIf bSS_FramePartIsEven Then
                ' An even split without a fixed sash cuts keeper and lock to the same
                ' dCutLength: the height default, or the control device value when that
                ' applied.
                oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", BaseColorName))
                ' A 60-high unit without the control device gets 1.5 for both pieces. With the
                ' control device, a 70-high unit gets 5.125 for both.
                oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                sMasLine = BOM_CreatePartDescription("Keeper " & sFrameMaterial, "", BaseColorName, "", False)
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, BaseColorName, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

                oMLS.Add(New TormeVex.MultilevelBomInstruction("Color", ColorLock))
                oMLS.Add(New TormeVex.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                sMasLine = BOM_CreatePartDescription("Lock " & sFrameMaterial, "", ColorLock, "", False)
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sFramePartNumber, sFramePartNumber, sMasLine, lForgent, ColorLock, sFrameMaterial, sProductSequenceCodeFrame, oMLS, Nothing)

            End If
        End If

        ' One marker instance is shared by every original part that gets copied into a
        ' sub-assembly below.
        oMLi = New TormeVex.MultilevelBomInstruction("RemoveAssembly", "#$%&%")

        ' Only complete units and frame-only units are regrouped. Any other product type
        ' leaves every part directly in oAssembly.
        If iProductType = "Complete Unit" Or iProductType = "Frame Only" Then

            ' All three sub-assemblies are created fresh each time and filled only from parts
            ' already in oAssembly.
            oFrameCutPartAssy = New MultilevelBom("Frame Cut Parts", 1)
            oFrameAssy = New MultilevelBom("Finishing Strip", 1)
            Dim oScreenAssy As New MultilevelBom("Screen Receiver", 1)
            ' Only the "Frame Cut Parts" sub-assembly receives the "Unit Location ID" instruction,
            ' taken from the window's VisualIndicator.
            AddNewAssembyInstruction(oFrameCutPartAssy, "Unit Location ID", oWindow.VisualIndicator)
            ' This walks every part already in oAssembly, including any added before this
            ' method ran. Parts whose description contains "Frame" stay where they are, with
            ' no marker. Every other part is copied: strips go to "Finishing Strip", screen
            ' receivers to "Screen Receiver" and the rest to "Frame Cut Parts". The original
            ' stays in oAssembly.Parts with the marker.
            For Each oPart As MultilevelBomPart In oAssembly.Parts
                ' Contains is case-sensitive and matches anywhere in the description, so any part
                ' whose description includes "Frame" is left unmoved.
                If Not oPart.Description.Contains("Frame") Then

                    ' A new MultilevelBomPart is made for each part and then replaced by what
                    ' CopyBOMParts returns, so each sub-assembly entry is its own object.
                    Dim newPart As New MultilevelBomPart
                    ' A description containing both "Finishing Strip" and "Screen Receiver" goes
                    ' to the finishing strip group, because that test comes first.
                    If Not oPart.Description.Contains("Finishing Strip") And Not oPart.Description.Contains("Screen Receiver") Then
                        newPart = CopyBOMParts(newPart, oPart)

                        oFrameCutPartAssy.Parts.Add(newPart)

                        oPart.Instructions.Add(oMLi)
                        ' The copy is tagged "BOM_AddAssemblyForPart" = "True", while the original
                        ' stays in oAssembly and carries the shared marker instead.
                        newPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                    ElseIf oPart.Description.Contains("Finishing Strip") Then
                        newPart = CopyBOMParts(newPart, oPart)
                        oFrameAssy.Parts.Add(newPart)
                        oPart.Instructions.Add(oMLi)
                        newPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                    Else
                        ' This Else is reached only when the description contains "Screen
                        ' Receiver" and not "Finishing Strip".
                        newPart = CopyBOMParts(newPart, oPart)
                        oScreenAssy.Parts.Add(newPart)
                        oPart.Instructions.Add(oMLi)
                        newPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                    End If

                End If
            Next

            ' A sub-assembly is attached only when it received a part, and only after the walk
            ' over oAssembly.Parts has finished.
            If oFrameCutPartAssy.Parts.Count > 0 Then
                ' The groups are attached in a fixed order: "Frame Cut Parts", then "Finishing
                ' Strip", then "Screen Receiver".
                oAssembly.Add(oFrameCutPartAssy)
            End If

            If oFrameAssy.Parts.Count > 0 Then
                oAssembly.Add(oFrameAssy)
            End If
            If oScreenAssy.Parts.Count > 0 Then
                oAssembly.Add(oScreenAssy)
            End If
        End If

    End Sub
End Class
