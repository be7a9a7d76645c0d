' Builds the frame-side bill of materials for a hung window: side jamb liners, closures, flanges,
' weatherstrips, fillers and small hardware, plus parting stops on the head of a Traditional sash
' kit. It first reads the unit's configuration answers and the frame colour and finish. Then it
' rotates the comp segments and walks them, choosing parts by model, product name, orientation and
' sash split. Each part is made either from segment geometry through CreatePartGeoBOM_CreatePart
' or from a part number through CreatePartByLookup, into oAssembly or the accessory pack. Every
' part in the walk shares one instruction list and one set of colour and finish strings, so the
' order of steps decides what each part receives; the frame species and finish call must precede
' the colour reads, and the parts list is sorted only at the end.
Option Strict Off
Option Explicit On

Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.WindowClassLibrary

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary
    ''' <summary>
    ''' This builds the jamb-side and head parts of a hung window from the frame's comp segments,
    ''' adding them to oAssembly or the accessory pack. oSegs is reordered by RotateCompSegments
    ''' before use.
    ''' </summary>
    Private Sub CreateBOMParts_Hung_Jambliner(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oSegs() As CompSegment)
        ' The parent common is used only at the head, where both parting stops take their geometry
        ' from its first window.
        Dim oVSA As VSACommon = oWindow.ParentCommon()

        ' Parts meant for the accessory pack go to the "Accessory Pack" child of the "Unit" BOM.
        ' If either level is missing, those parts fall back into oAssembly instead of being
        ' dropped.
        Dim oUnitBOM As MultilevelBom = oWindow.MultiLevelBOM("Unit")
        Dim oAccPackBOM As MultilevelBom = Nothing
        If oUnitBOM IsNot Nothing Then
            oAccPackBOM = oUnitBOM("Accessory Pack")
        End If
        If oAccPackBOM Is Nothing Then
            oAccPackBOM = oAssembly
        End If

        ' Most of these locals are set once before the loop or per part, and are not cleared
        ' between parts. A value left by one part can therefore reach the next part that does not
        ' set it.
        Dim sProduct As String, sExtColor As String, sFinIntPov As String, sColorCode As String, sColorAbbreviation As String, sColor_QA As String, sIntColor As String
        Dim sFinExtPov As String, sIntSpecies As String, sExtColorFinish As String, sCoverSpecies As String
        Dim sModel As String, sPerformance As String, sJamblinerColor As String, sWeatherstripColor As String

        Dim sUnitType As String, bIsUltra As Boolean
        Dim sSubUnitType As String, sVintage As String
        Dim fCutLength As Single, sPartName As String, nBevelAngle As Single
        Dim sCompOrient As String, sPrevOrient As String, sNextOrient As String
        Dim oPartSetting As CompSettings
        Dim oCompSeg As CompSegment, oPreviousSeg As CompSegment, oNextSeg As CompSegment
        Dim oInstructions As MultilevelBomInstructionList
        Dim bIsTraditional As Boolean, fSterlingOffset As Single
        Dim sDescription As String, sPartNum As String, sProductNumber As String, bIsSashKit As Boolean, bIsCottage As Boolean
        Dim bIsReverseCottage As Boolean, bIsCustomSplit As Boolean, bIsOutterSashBigger As Boolean
        Dim bHasSplit As Boolean, sSashSplit As String
        Dim oSeg As Integer, oPrevSeg As Integer, nNextSeg As Integer
        Dim nSashPivot As Single
        Dim oLS As AWindow
        Dim nExtendJambAdjust As Single

        Dim BevelSize As Single
        Dim sBevelLeft As Single, sBevelRight As Single
        Dim oDimension As Dimension
        Dim nSubUnitHeight As Single, nGlassBottomSubUnit As Single, nCutHeight As Single
        Dim oBottomGlassSubUnit As AWindow
        ' These are Object, so sums such as a sub-unit height plus 2.0625 are late-bound. Option
        ' Strict Off at the top of the file is what allows that, and also the later assignment of
        ' those results to Single.
        Dim nGlassHeightValue As Object
        Dim nGlassHeight As Object
        Dim LeftSubUnit As AWindow, nLeftValue As Object
        Dim oMullionHeightSubUnit As AWindow, nMullionHeight As Object
        Dim nLeftBottomSubUnit As Object
        Dim sFillerColorCode As String, sFillerColorAbbreviation As String, sFillerColor_QA As String
        Dim oCurrentBomPart As MultilevelBomPart
        Dim sStopSpecies As String

        ' bIsTraditional is set by the series name "Heritage Series". It is separate from sModel =
        ' "Traditional", which drives the Traditional jambliner block below.
        bIsUltra = (oWindow.SeriesName.ToString = "Ultra Series")
        bIsTraditional = (oWindow.SeriesName.ToString = "Heritage Series")

        ' The product name returned here selects the inboard flange, the Traditional jambliner
        ' path and part numbers, and the Single Hung filler block. It is compared as an exact
        ' string, so any other value skips those parts.
        Dim sBoundTopBottomStileName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)

        ' Model picks the part family below. Any name containing "Sterling" takes the vinyl block,
        ' and only an exact "Traditional" takes the Traditional block, so a model matching neither
        ' adds no side jamb parts.
        sModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        sPerformance = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
        ' This answer sets the Sterling jambliner colour, and for Traditional it sets the
        ' jambliner Color instruction and chooses between the Beige and White part numbers.
        sJamblinerColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Jambliner", True)
        ' Only the exact answer "White Vinyl" is tested, and it switches the Sterling closure
        ' lookup field to "White".
        sFinIntPov = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Jambliner Cover", True)
        ' Only "Black" is tested, so every other answer, an empty one included, takes the other
        ' bulb part numbers.
        sWeatherstripColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Vertical Weatherstrip Color", True)
        sUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        ' Sub unit type decides which jambs receive parts, and it also gates the sash pivots added
        ' after the loop.
        sSubUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True)
        ' Vintage is read only after the loop, for the sash pivot test.
        sVintage = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)
        ' This answer matters only together with half-in square-out, where it turns on the
        ' breezeway offset below.
        Dim sRadiusBlindStopCasing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Radius Blind Stop/Casing", True)
        ' For field service, the replacement item answer replaces the unit type. Every later
        ' sUnitType.Contains("Jambliner") test then looks at that answer. When it matches, the
        ' closure and both flanges are left out.
        If CSSharedFunctions.CC_IsFieldService(oWindow) Then
            sUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True)
        End If

        ' This list is created once for the whole call and never cleared or replaced here. The
        ' same list is passed to every part on every segment, so each Add below puts its
        ' instruction on a list that every later part in the loop is also given.
        oInstructions = New MultilevelBomInstructionList

        ' The frame sequence code is passed as the product argument to every CreatePartByLookup
        ' call in this method.
        sProduct = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon(), oWindow)

        'Add Frame-Build Parts
        Call AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)

        ' These reads come after the frame species and finish instructions call above, so they see
        ' whatever that call left on oAssembly.
        sExtColor = Me.GetInstructionValues(oAssembly.Instructions("Exterior Color"))
        ' The finish type stays raw in sFinExtPov, while most parts receive the derived sFinish.
        ' The Ultra top sash filler is the one part given sFinExtPov as its Finish Type.
        sFinExtPov = Me.GetInstructionValues(oAssembly.Instructions("Finish Type"))
        ' The interior species feeds the Sterling closures and the cover species lookup. It also
        ' feeds the Traditional parting stop when the species-change answer allows it.
        sIntSpecies = Me.GetInstructionValues(oAssembly.Instructions("Interior Species"))

        ' The exterior record supplies the colour code, abbreviation and QA value for flanges and
        ' fillers. The interior record supplies only the colour finish used on closures, wood
        ' fillers and parting stops.
        Dim exteriorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, _
                                                                     "Frame", "Exterior", True)
        Dim interiorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, _
                                                                   "Frame", "Interior", True)

        sColorCode = exteriorInfo.ColorCode
        sColorAbbreviation = exteriorInfo.ColorAbbreviation
        sColor_QA = exteriorInfo.Color_QA

        sIntColor = interiorInfo.ColorFinish
        sExtColorFinish = exteriorInfo.ColorFinish

        ' The cover species comes from a helper in this class that maps the interior species. It
        ' is used as the closure lookup field and in the closure description whenever the cover is
        ' not white vinyl.
        Dim sJamblinerCover As String = Me.CreateBOMParts_Hung_Jambliner_GetCoverSpeciesFromFrameSpecies(sIntSpecies)
        sCoverSpecies = sIntColor

        ' The K-Kron2 suffix is stripped from the colour name, but sExtColor keeps it. The tests
        ' below still check sExtColor for it.
        Dim sExterior As String = sExtColor
        If sExterior.Contains(" K-Kron2") Then
            sExterior = sExterior.Replace(" K-Kron2", "")
        End If
        Dim sFinish As String = sFinExtPov

        ' Primed or Unfinished takes priority over K-Kron2. An empty or "Unfinished" finish type
        ' also falls back to the fluoropolymer finish.
        If sExtColor.Contains("Primed") Or sExtColor.Contains("Unfinished") Then
            sExterior = "Primed"
            sFinish = "Primed"
        ElseIf sExtColor.Contains("K-Kron2") Or sFinExtPov = "" Or sFinExtPov = "Unfinished" Then
            ' Example: an exterior colour "Black K-Kron2" with finish "Painted" leaves sExterior
            ' as "Black" and sets sFinish to "70% Fluoropolymer". "Primed White" would instead set
            ' both to "Primed".
            sFinish = "70% Fluoropolymer"
        End If

        Dim sTempSterlingFinish As String
        Dim sTempSterlingColor As String
        ' These answers are read after the colour rules above. When both are present, they replace
        ' whatever those rules chose.
        sTempSterlingFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sterling Frame Extrusion Finish", True)
        sTempSterlingColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sterling Frame Extrusion Color", True)
        ' The Sterling frame extrusion answers override exterior colour and finish only when both
        ' are non-empty. A single answer is ignored.
        If sTempSterlingFinish <> "" And sTempSterlingColor <> "" Then
            ' Example: finish "Anodized" with colour "Bronze" gives sExterior "Bronze" and sFinish
            ' "Anodized", even on a primed unit.
            sExterior = sTempSterlingColor
            sFinish = sTempSterlingFinish
        End If

        Dim bIsBreezewayDoor As Boolean = False
        ' This offset stays 0 unless the breezeway door case below applies, so adding it to the
        ' closure glass height changes nothing otherwise.
        Dim nLeftJambOffSet1 As Single = 0

        Dim bIsHalfInSquareOut As Boolean = CSSharedFunctions.CC_IsHalfInSquareOut(oWindow)
        Dim bEnableBreezeWay As Boolean

        ' The breezeway offset applies only to half-in square-out units with a radius blind
        ' stop/casing. Within this method it is added only to the Sterling closure glass height.
        If bIsHalfInSquareOut And sRadiusBlindStopCasing = "Yes" Then
            bEnableBreezeWay = True
        Else
            bEnableBreezeWay = False
        End If
        ' Only "Sterling", "XL Sterling" and "Majesta" become a breezeway door. The first two add
        ' 0.1875, and "Majesta" subtracts 0.09375.
        If bEnableBreezeWay And (sModel = "Sterling" Or sModel = "XL Sterling" Or sModel = "Majesta") Then
            bIsBreezewayDoor = True
            If sModel = "Sterling" Or sModel = "XL Sterling" Then
                nLeftJambOffSet1 = 0.1875
            ElseIf sModel = "Majesta" Then
                nLeftJambOffSet1 = -0.09375
            End If
        End If

        'sorts the comps from bottom to right to top to left.  necessary because of profile order coming in for some reason.
        oSegs = CSSharedFunctions.RotateCompSegments(oSegs)

        ' These resets run once before the loop, not per segment. After the first part, each of
        ' these holds whatever the last part set.
        sPartName = ""
        sProductNumber = ""
        sPartNum = ""
        sDescription = ""
        oPartSetting = Nothing
        fCutLength = 0
        nSashPivot = 0

        ' The split flags are worked out once from the window, before the loop, and are the same
        ' for every segment.
        bHasSplit = False
        bIsCottage = False
        bIsReverseCottage = False
        bIsOutterSashBigger = False
        bIsCustomSplit = False

        sSashSplit = ""

        ' The sash kit flag adds offsets to the Traditional jambliner and sends kits down the
        ' double hung geometry path. It also adds clips, tacks and screws, and it is required for
        ' the head parting stops.
        bIsSashKit = CSSharedFunctions.CC_IsSashKit(oWindow)

        ' A missing dimension or a missing answer leaves every split flag false and sSashSplit
        ' empty.
        If Not oWindow.Dimensions("Sash Split") Is Nothing Then
            If Not oWindow.Dimensions("Sash Split").CurrentAnswer Is Nothing Then
                sSashSplit = oWindow.Dimensions("Sash Split").CurrentAnswer.ToString()

                ' Only the prefix of the split answer is tested, and the Cottage test runs before
                ' the Reverse test.
                If sSashSplit.StartsWith("Cottage") Then
                    bIsCottage = True

                ElseIf sSashSplit.StartsWith("Reverse") Then
                    bIsReverseCottage = True

                ElseIf sSashSplit.StartsWith("Custom") Then
                    bIsCustomSplit = True

                    ' The custom split compares SubUnits(0) with SubUnits(1), so it needs at least
                    ' two sub-units.
                    If oWindow.SubUnits(0).Height > oWindow.SubUnits(1).Height Then
                        ' Equal heights leave this false. Example: sub-units of 40 and 20 set it,
                        ' while 20 and 40 do not.
                        bIsOutterSashBigger = True
                    End If
                End If

                ' bHasSplit picks SubUnits(1) over SubUnits(0) for the Single Hung bottom sash
                ' filler, the aluminium filler and the Ultra top sash filler. The wood filler
                ' branches measure SubUnits(0) either way.
                If bIsCottage Or bIsReverseCottage Or bIsCustomSplit Then
                    bHasSplit = True
                End If
            End If
        End If

        'Gets the prev and next pieces based on orientation.
        For oSeg = 0 To oSegs.Length - 1
            ' Each pass handles one rotated segment. Only LeftSide and RightSide segments can get
            ' side jamb parts, and only a Head segment can get parting stops.
            oCompSeg = oSegs(oSeg)
            sCompOrient = oCompSeg.Orientation.ToString()

            ' Neighbour indices wrap around, so the first segment's previous is the last segment
            ' and the last segment's next is the first. With one segment, both neighbours are the
            ' segment itself.
            oPrevSeg = oSeg - 1
            ' Example with four segments: index 0 takes 3 as previous and 1 as next, and index 3
            ' takes 2 as previous and 0 as next.
            If oPrevSeg < 0 Then oPrevSeg = oSegs.Length() - 1
            oPreviousSeg = oSegs(oPrevSeg)
            sPrevOrient = oPreviousSeg.Orientation.ToString()

            nNextSeg = oSeg + 1
            If nNextSeg > oSegs.Length() - 1 Then nNextSeg = 0
            oNextSeg = oSegs(nNextSeg)
            sNextOrient = oNextSeg.Orientation.ToString()

            ' The default bevel is 14. The Traditional block uses the geometry-driven jambliner
            ' only while BevelSize is still 14 and there is no extension.
            BevelSize = 14
            ' The bottom bevel is used only when the dimension exists, has an answer and is
            ' visible. Otherwise the default stays.
            If Not oWindow.Dimensions("Bottom Bevel") Is Nothing AndAlso _
                Not oWindow.Dimensions("Bottom Bevel").CurrentAnswer Is Nothing AndAlso _
                oWindow.Dimensions("Bottom Bevel").Visible Then
                oDimension = oWindow.Dimensions("Bottom Bevel")
                If Not oDimension Is Nothing Then
                    ' The dimension value reaches the Single through late binding. Example: an
                    ' answered, visible bevel of 8 makes BevelSize 8 for this segment, and the
                    ' next segment starts again at 14.
                    BevelSize = oDimension.Value
                End If
            End If

            nExtendJambAdjust = 0
            ' The jambliner extension is taken only from a present, answered and visible
            ' dimension. Otherwise it is 0.
            If Not oWindow.Dimensions("Extend Jambliner") Is Nothing AndAlso _
                Not oWindow.Dimensions("Extend Jambliner").CurrentAnswer Is Nothing AndAlso _
                oWindow.Dimensions("Extend Jambliner").Visible Then
                oDimension = oWindow.Dimensions("Extend Jambliner")
                If Not oDimension Is Nothing Then
                    ' Example: an extension of 2 on a Traditional jamb is added to the looked-up
                    ' length, so a lookup of 55 gives a cut length of 57.
                    nExtendJambAdjust = oDimension.Value
                End If
            End If

            sBevelLeft = 0
            sBevelRight = 0

            ' Only the jamb's own edge gets the bevel: the left side takes it on the left and the
            ' right side on the right.
            If sCompOrient = "LeftSide" Then
                ' Example: a bevel of 8 gives left 8 and right 0 on the left jamb, and left 0 and
                ' right 8 on the right jamb. Any other orientation gets 0 and 0.
                sBevelLeft = BevelSize
                sBevelRight = 0
            ElseIf sCompOrient = "RightSide" Then
                sBevelLeft = 0
                sBevelRight = BevelSize
            Else
                sBevelLeft = 0
                sBevelRight = 0
            End If

            fSterlingOffset = 0
            nBevelAngle = 0
            ' These heights and cuts are cleared at the top of each segment, so one segment's
            ' values do not carry into the next before they are set.
            nSubUnitHeight = 0
            nGlassBottomSubUnit = 0
            nCutHeight = 0

            'Side jambs
            If (sSubUnitType.Contains("Left") And sCompOrient = "LeftSide" Or _
                sSubUnitType.Contains("Right") And sCompOrient = "RightSide" Or _
               (sSubUnitType = "" Or _
                sSubUnitType.Contains("All")) And (sCompOrient = "LeftSide" Or _
                                            sCompOrient = "RightSide")) Then

                ' Contains covers both "Sterling" and "XL Sterling". The exact-match tests below
                ' split them apart.
                If sModel.Contains("Sterling") Then

                    'Vinyl Jamb Components
                    sProductNumber = "B5171"
                    ' The side-jamb test above relies on And binding tighter than Or. A sub-unit
                    ' type containing "Left" keeps only the LeftSide segment, one containing
                    ' "Right" keeps only RightSide, and an empty type or one containing "All"
                    ' keeps both; head segments never get here.
                    sPartName = "Jambliner"
                    sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                    ' Bevel instructions are appended to the shared list, which already holds
                    ' everything added for earlier parts and segments. Each side part that adds
                    ' them appends another set.
                    oInstructions.AddRange(Me.AddBevelAndEdgeAngleInstructions(sBevelLeft, sBevelRight))

                    ' Any jambliner answer other than "Black", including an empty one, gives a
                    ' beige Sterling jambliner.
                    If sJamblinerColor = "Black" Then
                        oInstructions.Add(New MultilevelBomInstruction("Color", "Black"))
                    Else
                        oInstructions.Add(New MultilevelBomInstruction("Color", "Beige"))
                    End If

                    ' "Use Tenon Type" stays on the shared list, so every later part in the call
                    ' is also given it.
                    oInstructions.Add(New MultilevelBomInstruction("Use Tenon Type", "True"))

                    ' Radius and arch frames use different comp settings from straight frames. The
                    ' -0.015625 trim is the same for both.
                    If oWindow.Shape = WindowTypes.Radius Or _
                        oWindow.Shape = WindowTypes.Arch Then
                        ' Radius and arch frames pass "HD" settings and a fifth value of -1.41938.
                        ' Straight frames pass "SD" settings with -1.0958 and -1.013575, and both
                        ' paths create the jambliner in oAssembly from the current segment.
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0.73, 0, 0.73, -1.41938, -0.75, 0, -0.75, , , , , , , , , "HD", , , , , "HD", oPartSetting)
                        CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Vinyl Component", sPartName, -0.015625, oPartSetting, oWindow, oAssembly, oSegs, oSegs(oSeg), oInstructions)

                    Else
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0.73, 0, 0.73, -1.0958, -0.75, -1.013575, -0.75, , , , "SD", "SD", "SD", "SD", "SD", , , "SD", , , , oPartSetting)
                        CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Vinyl Component", sPartName, -0.015625, oPartSetting, oWindow, oAssembly, oSegs, oSegs(oSeg), oInstructions)

                    End If

                    ' The XL Sterling closure goes into the accessory pack and has "Reinforced" in
                    ' its description. The plain Sterling closure below goes into oAssembly.
                    If sModel = "XL Sterling" And Not sUnitType.Contains("Jambliner") Then
                        sProductNumber = "B5235"
                        sPartName = "Jambliner Closure"

                        ' Species and finish come from the frame interior. The "Applied To" value
                        ' is added only for the XL closure.
                        oInstructions.Add(New MultilevelBomInstruction("Interior Species", sIntSpecies))
                        oInstructions.Add(New MultilevelBomInstruction("Interior Finish", sIntColor))
                        oInstructions.Add(New MultilevelBomInstruction("Species Orientation", "Interior"))
                        oInstructions.Add(New MultilevelBomInstruction("Applied To", "Jamb Liner"))

                        ' A white vinyl cover looks up the item master by "White". Any other cover
                        ' looks it up by the cover species derived from the interior species.
                        If sFinIntPov = "White Vinyl" Then
                            oInstructions.Add(New MultilevelBomInstruction("Lookup_ItemMasters_Field2", "White"))
                            oInstructions.Add(New MultilevelBomInstruction("Color", sIntColor))

                            sDescription = CSSharedFunctions.BOM_CreatePartDescription("Reinforced " + sPartName, "", sFinIntPov, sCompOrient)
                        Else
                            oInstructions.Add(New MultilevelBomInstruction("Lookup_ItemMasters_Field2", sJamblinerCover))
                            oInstructions.Add(New MultilevelBomInstruction("Color", sIntColor))

                            sDescription = CSSharedFunctions.BOM_CreatePartDescription("Reinforced " + sPartName, sJamblinerCover, sIntColor, sCompOrient)
                        End If

                        ' Only the first "Bottom Glass" sub-unit is read before the loop exits.
                        For Each oBottomGlassSubUnit In CommonConstants.FindSubUnits(oWindow, "Bottom Glass")
                            nGlassBottomSubUnit = oBottomGlassSubUnit.EndY
                            Exit For
                        Next
                        ' SubUnits(0) is taken as the bottom sash here.
                        nSubUnitHeight = oWindow.SubUnits(0).Height
                        ' The addition is late-bound Object arithmetic. 2.0625 is added to the
                        ' bottom sash height before any breezeway offset.
                        nGlassHeightValue = nSubUnitHeight + 2.0625
                        If bIsBreezewayDoor Then
                            nGlassHeightValue = nGlassHeightValue + nLeftJambOffSet1
                        End If
                        ' The result is passed as an end offset of the closure, so it comes out
                        ' negative. Example: StartY 0, EndY 60, bottom sub-unit height 28 gives a
                        ' glass value of 30.0625, then 60 - 30.0625 - 1.0292 = 28.9083, giving
                        ' -28.9083. A Sterling breezeway door adds 0.1875 first, giving -28.7208.
                        nCutHeight = oWindow.StartY - (oWindow.EndY - nGlassHeightValue - 1.0292)
                        ' The negative cut takes the fifth settings position, where the straight
                        ' jambliner passes -1.0958. The other values match the straight jambliner
                        ' except for 0.42 in place of 0.73.
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0.42, 0, 0.42, nCutHeight, -0.75, -1.013575, -0.75, , , , "SD", "SD", "SD", "SD", "SD", , , "SD", , , , oPartSetting)
                        CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Vinyl Component", sPartName, -0.015625, oPartSetting, oWindow, oAccPackBOM, oSegs, oSegs(oSeg), oInstructions)

                    ElseIf sModel = "Sterling" And Not sUnitType.Contains("Jambliner") Then
                        ' The Sterling closure repeats the XL Sterling steps with product B5134, a
                        ' description without "Reinforced" and no "Applied To" instruction.
                        sProductNumber = "B5134"
                        sPartName = "Jambliner Closure"

                        oInstructions.Add(New MultilevelBomInstruction("Interior Species", sIntSpecies))
                        oInstructions.Add(New MultilevelBomInstruction("Interior Finish", sIntColor))
                        oInstructions.Add(New MultilevelBomInstruction("Species Orientation", "Interior"))

                        If sFinIntPov = "White Vinyl" Then
                            oInstructions.Add(New MultilevelBomInstruction("Lookup_ItemMasters_Field2", "White"))
                            oInstructions.Add(New MultilevelBomInstruction("Color", sIntColor))

                            sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", sFinIntPov, sCompOrient)
                        Else
                            oInstructions.Add(New MultilevelBomInstruction("Lookup_ItemMasters_Field2", sJamblinerCover))
                            oInstructions.Add(New MultilevelBomInstruction("Color", sIntColor))

                            sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, sJamblinerCover, sIntColor, sCompOrient)
                        End If

                        For Each oBottomGlassSubUnit In CommonConstants.FindSubUnits(oWindow, "Bottom Glass")
                            nGlassBottomSubUnit = oBottomGlassSubUnit.EndY
                            Exit For
                        Next
                        ' Example: a bottom sash of 28 with StartY 0 and EndY 60 gives the same
                        ' -28.9083 as the XL closure.
                        nSubUnitHeight = oWindow.SubUnits(0).Height
                        nGlassHeightValue = nSubUnitHeight + 2.0625
                        If bIsBreezewayDoor Then
                            nGlassHeightValue = nGlassHeightValue + nLeftJambOffSet1
                        End If
                        nCutHeight = oWindow.StartY - (oWindow.EndY - nGlassHeightValue - 1.0292)
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0.42, 0, 0.42, nCutHeight, -0.75, -1.013575, -0.75, , , , "SD", "SD", "SD", "SD", "SD", , , "SD", , , , oPartSetting)
                        CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Vinyl Component", sPartName, -0.015625, oPartSetting, oWindow, oAssembly, oSegs, oSegs(oSeg), oInstructions)

                    End If

                    ' Flanges are left out when the unit type mentions Jambliner.
                    If Not sUnitType.Contains("Jambliner") Then
                        ' The outboard flange is built from the segment with 0.2 settings and
                        ' -1.0104, and goes into oAssembly for both Sterling models.
                        sProductNumber = "BU336"
                        sPartName = "Outboard Flange"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        oInstructions.AddRange(Me.AddBevelAndEdgeAngleInstructions(sBevelLeft, sBevelRight))

                        oInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinish))
                        ' The outboard flange gets an explicit Color instruction. The inboard
                        ' flanges instead pass sExterior to CreatePartByLookup.
                        oInstructions.Add(New MultilevelBomInstruction("Color", sExterior))
                        ' The code, abbreviation and QA value come from the exterior record, even
                        ' when the Sterling extrusion answers replaced sExterior and sFinish.
                        oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sColorCode))
                        oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviation))
                        oInstructions.Add(New MultilevelBomInstruction("Color_QA", sColor_QA))
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0.2, 0, 0.2, -1.0104, -0.75, -0.848975, -0.75, , , , "SD", "SD", "SD", "SD", "SD", , , "SD", , , , oPartSetting)
                        CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Aluminum Extrusion", sPartName, -0.015625, oPartSetting, oWindow, oAssembly, oSegs, oSegs(oSeg), oInstructions)

                        ' Only "Double Hung" and "Single Hung" product names get an inboard
                        ' flange. Any other name gets none.
                        If sBoundTopBottomStileName = "Double Hung" Then
                            ' The double hung inboard flange is a lookup part for the accessory
                            ' pack. Its product number is passed again in the part number
                            ' position.
                            sProductNumber = "BU325"
                            sPartName = "Inboard Flange"

                            sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                            oInstructions.AddRange(Me.AddBevelAndEdgeAngleInstructions(sBevelLeft, sBevelRight))
                            oInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinish))
                            oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sColorCode))
                            oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviation))
                            oInstructions.Add(New MultilevelBomInstruction("Color_QA", sColor_QA))
                            oInstructions.Add(New MultilevelBomInstruction("Applied To", "Jamb Liner"))

                            'Height is of the Top Sash + 2 15/16
                            fCutLength = 0
                            ' The cut length is set only when there are exactly two sub-units;
                            ' otherwise a length of 0 is written. Example: top sash 30 gives
                            ' 32.9375 for a double hung.
                            If oWindow.SubUnits.Count = 2 Then
                                fCutLength = oWindow.SubUnits(1).Height + 2.9375
                            End If
                            oInstructions.Add(New MultilevelBomInstruction("Cut Length", fCutLength))

                            ' With anything but exactly two sub-units, the Cut Length written
                            ' above is 0, and the flange is still added.
                            CreatePartByLookup(oAccPackBOM, "Aluminum Extrusion", sProductNumber, sProductNumber, sDescription, 1, sExterior, sPartName, sProduct, oInstructions)
                        ElseIf sBoundTopBottomStileName = "Single Hung" Then
                            ' The single hung flange repeats the double hung steps with product
                            ' BU331 and a longer allowance.
                            sProductNumber = "BU331"
                            sPartName = "Inboard Flange"

                            sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                            oInstructions.AddRange(Me.AddBevelAndEdgeAngleInstructions(sBevelLeft, sBevelRight))

                            oInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinish))
                            oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sColorCode))
                            oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviation))
                            oInstructions.Add(New MultilevelBomInstruction("Color_QA", sColor_QA))

                            oInstructions.Add(New MultilevelBomInstruction("Applied To", "Jamb Liner"))

                            fCutLength = 0
                            If oWindow.SubUnits.Count = 2 Then
                                ' Example: top sash 30 gives 33.40625 for a single hung, which is
                                ' 0.46875 longer than the double hung flange.
                                fCutLength = oWindow.SubUnits(1).Height + 3.40625
                            End If
                            oInstructions.Add(New MultilevelBomInstruction("Cut Length", fCutLength))

                            CreatePartByLookup(oAccPackBOM, "Aluminum Extrusion", sProductNumber, sProductNumber, sDescription, 1, sExterior, sPartName, sProduct, oInstructions)
                        End If
                    End If

                    'weatherstrip under the top JambLiner
                    sProductNumber = "BFMMD"
                    ' The pile weatherstrip is added for every Sterling-family side jamb, whatever
                    ' the unit type or product name.
                    sPartName = "WSTP PILE CLEAR FIN MDH"

                    sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                    ' This is a fixed length, the same for every window size.
                    fCutLength = 9.85

                    oInstructions.Add(New MultilevelBomInstruction("Cut Length", fCutLength))
                    ' The part number here is fixed, and no colour is passed. The Cut Length just
                    ' added sits on the shared list alongside any earlier Cut Length entries.
                    CreatePartByLookup(oAssembly, "Weatherstrip", sProductNumber, "5145370", sDescription, 1, , sPartName, sProduct, oInstructions)

                    ' Only XL Sterling adds the bulb seal, the interior jambliner weatherstrip,
                    ' the center plug, the end cap and the end pad on each side jamb.
                    If sModel = "XL Sterling" Then
                        sProductNumber = "B5150"

                        If sWeatherstripColor = "Black" Then
                            sPartNum = "5161720"
                            ' A "Black" answer takes one part number and name, and any other
                            ' answer takes the other pair; both use product B5150.
                            sPartName = "BULB SCHL OFF/CTR BK 12'"
                        Else
                            sPartNum = "5146070"
                            sPartName = "BULB SCHL OFF/CTR BG 12'"
                        End If
                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        ' The offsets total 2.171875. Example: EndY 60 gives 57.828125.
                        fCutLength = oWindow.EndY - 0.0625 - 2.109375

                        oInstructions.Add(New MultilevelBomInstruction("Cut Length", fCutLength))

                        ' One bulb seal is added per side jamb, into oAssembly.
                        CreatePartByLookup(oAssembly, "Weatherstrip", sProductNumber, sPartNum, sDescription, 1, , sPartName, sProduct, oInstructions)

                        sProductNumber = "B5239"
                        sPartName = "Wstp Int Jambliner XLSTR"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        ' The full window height is used, with a quantity of 2 per side into the
                        ' accessory pack.
                        fCutLength = oWindow.Height

                        oInstructions.Add(New MultilevelBomInstruction("Cut Length", fCutLength))
                        ' Example: a window height of 60 gives a cut of 60 and a quantity of 2 on
                        ' each side. A window with both jambs therefore puts four pieces in the
                        ' pack.
                        CreatePartByLookup(oAccPackBOM, "Weatherstrip", sProductNumber, "5159600", sDescription, 2, , sPartName, sProduct, oInstructions)

                        sProductNumber = "BFMDH"
                        sPartName = "Center Jambliner Plug"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        ' The three foam parts set no cut length of their own. They are passed the
                        ' shared list, which by now holds the Cut Length instructions added above.
                        CreatePartByLookup(oAssembly, "Foam, Rubber", sProductNumber, "5131530", sDescription, 1, , sPartName, sProduct, oInstructions)

                        sProductNumber = "BFMDH"
                        sPartName = "ENDCAP JBLNR 5/16X3/4X3.5"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        CreatePartByLookup(oAssembly, "Foam, Rubber", sProductNumber, "5030380", sDescription, 1, , sPartName, sProduct, oInstructions)

                        sProductNumber = "BFMDH"
                        sPartName = "END PAD GRAY STERLING DH"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        CreatePartByLookup(oAssembly, "Foam, Rubber", sProductNumber, "5107650", sDescription, 1, , sPartName, sProduct, oInstructions)

                    End If

                    ' Plain Sterling adds an L-base bulb weatherstrip and the same bulb seal as XL
                    ' Sterling. Here the seal is cut from the top sash height rather than the
                    ' window height.
                    If sModel = "Sterling" Then
                        sProductNumber = "B5156"
                        sPartName = "BULB WSTP W/ L-BASE STR"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        ' This is the same formula as the XL Sterling bulb seal, so EndY 60 gives
                        ' 57.828125.
                        fCutLength = oWindow.EndY - 0.0625 - 2.109375

                        oInstructions.Add(New MultilevelBomInstruction("Cut Length", fCutLength))

                        If sWeatherstripColor = "Black" Then
                            sPartNum = "5162360"
                        Else
                            sPartNum = "5146840"
                        End If

                        CreatePartByLookup(oAssembly, "Weatherstrip", sProductNumber, sPartNum, sDescription, 1, , sPartName, sProduct, oInstructions)

                        sProductNumber = "B5150"

                        If sWeatherstripColor = "Black" Then
                            sPartNum = "5161720"
                            sPartName = "BULB SCHL OFF/CTR BK 12'"
                        Else
                            sPartNum = "5146070"
                            sPartName = "BULB SCHL OFF/CTR BG 12'"
                        End If

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        ' Example: top sash 30 gives 33.0625. This needs a second sub-unit.
                        nSubUnitHeight = oWindow.SubUnits(1).Height
                        fCutLength = nSubUnitHeight + 3.0625

                        oInstructions.Add(New MultilevelBomInstruction("Cut Length", fCutLength))

                        CreatePartByLookup(oAssembly, "Weatherstrip", sProductNumber, sPartNum, sDescription, 1, , sPartName, sProduct, oInstructions)

                    End If
                    ' Right-side-only parts are added once per right jamb segment.
                    If sCompOrient = "RightSide" And sModel = "XL Sterling" Then
                        'Bottom stop class 5 common
                        sProductNumber = "B5217"
                        ' The bottom stop is added only on the right jamb of an XL Sterling, so a
                        ' window gets at most one from this loop.
                        sPartName = "BTM STOP CLASS5 5.125 STR"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        CreatePartByLookup(oAssembly, "Vinyl", sProductNumber, "5157330", sDescription, 1, , sPartName, sProduct, oInstructions)
                    End If

                    ' The sash limit stop and its screw apply to both Sterling models, again only
                    ' on the right jamb.
                    If sCompOrient = "RightSide" And sModel.Contains("Sterling") Then
                        sProductNumber = "BHDDH"
                        sPartName = "SASH LIMIT STOP STRDH"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        CreatePartByLookup(oAssembly, "FOAM,RUBBER-DOUBLE HUNG", sProductNumber, "5125180", sDescription, 1, , sPartName, sProduct, oInstructions)

                        sProductNumber = "BFS"
                        sPartName = "SCR 8X3/4 PPHSMS SS"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        ' One screw is added for each right jamb.
                        CreatePartByLookup(oAssembly, "Fastener", sProductNumber, "5026020", sDescription, 1, , sPartName, sProduct, oInstructions)
                    End If

                    ' The lock housing and checkrail pad are handed. The left and right part
                    ' numbers differ, and each adds its own Component Part Name.
                    If sCompOrient = "LeftSide" Then
                        ' The left jamb adds the left-hand checkrail pad and lock housing. Their
                        ' Component Part Name instructions stay on the shared list, so every part
                        ' created after them, on this or a later segment, also receives them.
                        sProductNumber = "BFMDH"
                        sPartName = "END CHKRL PD LH STR DH MOD"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)
                        oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "END CHKRL PD LH STR DH MOD"))

                        CreatePartByLookup(oAssembly, "FOAM,RUBBER-DOUBLE HUNG", sProductNumber, "5150270", sDescription, 1, , sPartName, sProduct, oInstructions)

                        sProductNumber = "BHDDH"
                        sPartName = "LOCK HSG LH STRDH MOD"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "LOCK HSG LH STRDH MOD"))

                        CreatePartByLookup(oAssembly, "Molded Plastic", sProductNumber, "5150210", sDescription, 1, , sPartName, sProduct, oInstructions)

                    ElseIf sCompOrient = "RightSide" Then
                        ' The right jamb adds the right-hand pad and housing, each with its own
                        ' part number.
                        sProductNumber = "BFMDH"
                        sPartName = "END CHKRL PD RH STR DH MOD"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "END CHKRL PD RH STR DH MOD"))
                        CreatePartByLookup(oAssembly, "FOAM,RUBBER-DOUBLE HUNG", sProductNumber, "5150340", sDescription, 1, , sPartName, sProduct, oInstructions)

                        sProductNumber = "BHDDH"
                        sPartName = "LOCK HSG RH STRDH MOD"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "LOCK HSG RH STRDH MOD"))

                        CreatePartByLookup(oAssembly, "Molded Plastic", sProductNumber, "5150020", sDescription, 1, , sPartName, sProduct, oInstructions)

                    End If

                End If

                ' This is not nested in the Sterling block. A model matches at most one of the
                ' two.
                If sModel = "Traditional" Then
                    ' These offsets are 0 except for a sash kit. For a kit, they shift the
                    ' jambliner settings and lengthen the jambliner foam.
                    Dim fX1JamblinerOffset As Single = 0
                    Dim fX2JamblinerOffset As Single = 0
                    Dim fY2JamblinerOffset As Single = 0

                    If bIsSashKit Then
                        fX1JamblinerOffset = 1.21875
                        fX2JamblinerOffset = 1.21875
                        fY2JamblinerOffset = 0.75
                    End If

                    ' This is always true here, because every branch of the side-jamb test
                    ' requires a LeftSide or RightSide segment.
                    If sCompOrient = "LeftSide" Or sCompOrient = "RightSide" Then
                        sPartName = "Jambliner"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        oInstructions.AddRange(Me.AddBevelAndEdgeAngleInstructions(sBevelLeft, sBevelRight))

                        ' Unlike the Sterling jambliner, the raw jambliner answer is passed as the
                        ' colour without any mapping.
                        oInstructions.Add(New MultilevelBomInstruction("Color", sJamblinerColor))

                        oInstructions.Add(New MultilevelBomInstruction("Use Tenon Type", "True"))
                        ' Any non-default bevel or an extension switches from geometry to a
                        ' looked-up cut length from CalculateJamblinerLength plus the extension.
                        If BevelSize = 14 And nExtendJambAdjust = 0 Then
                            ' bIsSashKit joins the double hung geometry path here. The lookup path
                            ' below instead matches the product name "Sash Kits".
                            If sBoundTopBottomStileName = "Double Hung" Or bIsSashKit Then
                                ' Example for a straight double hung sash kit: the offsets turn
                                ' -1.15625, -0.29 and -0.9375 into 0.0625, 0.46 and 0.28125.
                                ' Without a sash kit, the base values are used as they are.
                                sProductNumber = "B5192"
                                If oWindow.Shape = WindowTypes.Radius Or _
                                    oWindow.Shape = WindowTypes.Arch Then
                                    ' The radius and arch path uses "HD" settings. A sash kit
                                    ' raises 3.327375 to 4.546125 and -0.94 to -0.19.
                                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0.645, 0, 0.645, (3.327375 + fX1JamblinerOffset), (-0.94 + fY2JamblinerOffset), 0, (-0.94 + fY2JamblinerOffset), , , , , , , , , "HD", , , , , "HD", oPartSetting)
                                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Vinyl Component", sPartName, 0, oPartSetting, oWindow, oAssembly, oSegs, oSegs(oSeg), oInstructions)
                                Else
                                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0.645, 0, 0.645, -1.15625 + fX1JamblinerOffset, -0.29 + fY2JamblinerOffset, -0.9375 + fX2JamblinerOffset, -0.29 + fY2JamblinerOffset, , , , "SD", "SD", "SD", "SD", "SD", , , "SD", , , , oPartSetting)
                                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Vinyl Component", sPartName, 0, oPartSetting, oWindow, oAssembly, oSegs, oSegs(oSeg), oInstructions)
                                End If
                            Else
                                ' Any other product name, Single Hung included, takes product
                                ' B5308 with fixed settings and no sash kit offsets.
                                sProductNumber = "B5308"

                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0.715, 0, 0.715, -1.625, -0.94, -0.9375, -0.94, , , , "SD", "SD", "SD", "SD", "SD", , , "SD", , , , oPartSetting)

                                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Vinyl Component", sPartName, 0, oPartSetting, oWindow, oAssembly, oSegs, oSegs(oSeg), oInstructions)

                            End If

                        Else
                            ' The looked-up length arrives through late binding into a Single
                            ' before the extension is added.
                            fCutLength = CSSharedFunctions.CustomValue("CalculateJamblinerLength", oWindow.ParentCommon(), oWindow)
                            fCutLength += nExtendJambAdjust
                            oInstructions.Add(New MultilevelBomInstruction("Cut Length", fCutLength))

                            ' Part and product numbers depend on product name and jambliner
                            ' colour. Only Beige and White are matched here.
                            If (sBoundTopBottomStileName = "Double Hung" Or _
                                 sBoundTopBottomStileName = "Sash Kits") And sJamblinerColor = "Beige" Then
                                ' When no case matches, sPartNum and sProductNumber keep whatever
                                ' values they last held.
                                sPartNum = "5651025"
                                sProductNumber = "B5192"
                            End If
                            If (sBoundTopBottomStileName = "Double Hung" Or _
                                 sBoundTopBottomStileName = "Sash Kits") And sJamblinerColor = "White" Then
                                sPartNum = "5651023"
                                sProductNumber = "B5192"
                            End If
                            If sBoundTopBottomStileName = "Single Hung" And sJamblinerColor = "Beige" Then
                                sPartNum = "5030575"
                                sProductNumber = "B5308"
                            End If
                            If sBoundTopBottomStileName = "Single Hung" And sJamblinerColor = "White" Then
                                sPartNum = "5030573"
                                sProductNumber = "B5308"
                            End If

                            ' The lookup jambliner goes into oAssembly with sExterior as its
                            ' colour argument. The geometry path passes no colour argument and
                            ' carries only the Color instruction.
                            CreatePartByLookup(oAssembly, "Vinyl Component", sProductNumber, sPartNum, sDescription, 1, sExterior, sPartName, sProduct, oInstructions)
                        End If

                        sProductNumber = "B5031"
                        sPartName = "SASH STOP DH"
                        ' This is reset so a colour other than Beige or White looks up with an
                        ' empty part number, not one from an earlier part.
                        sPartNum = ""

                        If sJamblinerColor = "Beige" Then
                            sPartNum = "5017365"
                        End If
                        If sJamblinerColor = "White" Then
                            sPartNum = "5017363"
                        End If
                        'set the description and add the instructions
                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)
                        ' The sash stop is passed the raw jambliner answer as its colour, whatever
                        ' the part number resolved to.
                        CreatePartByLookup(oAssembly, "Vinyl", sProductNumber, sPartNum, sDescription, 1, sJamblinerColor, sPartName, sProduct, oInstructions)

                        If bIsSashKit Then
                            nSubUnitHeight = oWindow.SubUnits(1).Height

                            ' The clip, tack and screw counts all use the top sub-unit height,
                            ' SubUnits(1). This needs at least two sub-units.
                            nSashPivot = 3
                            ' Example: a top sash of 30 passes the 18 and 26 tests but not the 36
                            ' test, giving 5 clips per side jamb.
                            If nSubUnitHeight > 18 Then nSashPivot = 4
                            If nSubUnitHeight > 26 Then nSashPivot = 5
                            If nSubUnitHeight > 36 Then nSashPivot = 6

                            sPartName = "Jambliner Clip"

                            sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                            CreatePartByLookup(oAssembly, "Hardware", "BHDDH", "5035540", sDescription, nSashPivot, , sPartName, sProduct, oInstructions)

                            ' Tacks are 10, or 20 once the top sash is taller than 18.
                            nSashPivot = 10
                            If nSubUnitHeight > 18 Then nSashPivot = 20

                            sPartName = "Tack"

                            sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)
                            ' No product number is passed for the tack.
                            CreatePartByLookup(oAssembly, "Hardware", "", "5007560", sDescription, nSashPivot, , sPartName, sProduct, oInstructions)

                            ' This reads the last entry of oAssembly.Parts as the tack just added
                            ' and sets its Value to 0. If any part is added to oAssembly between
                            ' the tack call and this line, a different part gets zeroed.
                            oCurrentBomPart = oAssembly.Parts.Item(oAssembly.Parts.Count() - 1)
                            If Not oCurrentBomPart Is Nothing Then
                                oCurrentBomPart.Value = 0
                            End If
                            ' Screws are 2, or 4 once the top sash is taller than 18.
                            nSashPivot = 2
                            If nSubUnitHeight > 18 Then nSashPivot = 4
                            sPartName = "Screw"

                            sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)
                            ' Example: a top sash of 30 gives 4 screws and 20 tacks per side jamb.
                            CreatePartByLookup(oAssembly, "Hardware", "BFS", "5026520", sDescription, nSashPivot, , sPartName, sProduct, oInstructions)
                        End If

                        ' The model and orientation checks repeat conditions already true here, so
                        ' only the Single Hung product name decides.
                        If sModel = "Traditional" And sBoundTopBottomStileName = "Single Hung" AndAlso (sCompOrient = "LeftSide" Or sCompOrient = "RightSide") Then
                            sProductNumber = "B5313"
                            sPartName = "Bottom Sash Filler"
                            sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)
                            oInstructions.AddRange(Me.AddBevelAndEdgeAngleInstructions(sBevelLeft, sBevelRight))
                            ' With a split, the filler follows SubUnits(1); without one, it
                            ' follows SubUnits(0). Example: height 28 gives a value of 31.375, and
                            ' with StartY 0 and EndY 60 the trim is 0 - (60 - 31.375) = -28.625.
                            If bHasSplit Then
                                For Each oBottomGlassSubUnit In CommonConstants.FindSubUnits(oWindow, "Bottom Glass")
                                    nGlassBottomSubUnit = oBottomGlassSubUnit.EndY
                                    Exit For
                                Next

                                nSubUnitHeight = oWindow.SubUnits(1).Height
                                nGlassHeight = nSubUnitHeight + 3.375
                                fCutLength = oWindow.StartY - (oWindow.EndY - nGlassHeight)
                                ' With every setting 0, the cut worked out above is what sizes the
                                ' filler. It is passed in the position where the jambliner passes
                                ' its trim.
                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, , , , "SD", "SD", "SD", "SD", "SD", , , "SD", , , , oPartSetting)
                                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Vinyl Component", sPartName, fCutLength, oPartSetting, oWindow, oAssembly, oSegs, oSegs(oSeg), oInstructions)
                            Else
                                For Each oBottomGlassSubUnit In CommonConstants.FindSubUnits(oWindow, "Bottom Glass")
                                    nGlassBottomSubUnit = oBottomGlassSubUnit.EndY
                                    Exit For
                                Next
                                nSubUnitHeight = oWindow.SubUnits(0).Height
                                nGlassHeight = nSubUnitHeight + 3.375
                                fCutLength = oWindow.StartY - (oWindow.EndY - nGlassHeight)
                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, , , , "SD", "SD", "SD", "SD", "SD", , , "SD", , , , oPartSetting)
                                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Vinyl Component", sPartName, fCutLength, oPartSetting, oWindow, oAssembly, oSegs, oSegs(oSeg), oInstructions)
                            End If

                            ' This filler is sized like the bottom sash filler, with the same
                            ' +3.375 and the same sub-unit choice, but it is coloured from the
                            ' exterior.
                            sProductNumber = "B1316"
                            sPartName = "Filler Sgl Hung"

                            oInstructions.AddRange(Me.AddBevelAndEdgeAngleInstructions(sBevelLeft, sBevelRight))
                            ' These start as copies of the exterior record, and only the
                            ' Unfinished case below replaces them.
                            sFillerColorCode = exteriorInfo.ColorCode
                            sFillerColorAbbreviation = exteriorInfo.ColorAbbreviation
                            sFillerColor_QA = exteriorInfo.Color_QA

                            ' These assignments overwrite sExtColor, sExterior and sFinish for the
                            ' rest of the call, not just for this filler. Every part created after
                            ' this point sees the changed values, including parts on the next side
                            ' segment.
                            If sFinExtPov = "Stain with Double Coat Sealer" Or sFinExtPov = "Double Coat Clear" Then
                                ' Example: finish "Double Coat Clear" ends with sExterior "Beige",
                                ' sFinish "70% Fluoropolymer" and abbreviation "BG", whatever the
                                ' exterior colour was.
                                sExtColor = "Unfinished"
                            End If

                            ' Unfinished gets a fixed Beige colour and fluoropolymer finish. This
                            ' overrides the exterior colour code copied just above.
                            If sExtColor = "Unfinished" Then
                                sExterior = "Beige"
                                sFinish = "70% Fluoropolymer"
                                sFillerColorCode = "KH3C37954"
                                sFillerColorAbbreviation = "BG"
                            End If
                            ' This runs after the Unfinished override. A primed colour still
                            ' forces the Primed finish, while K-Kron2 or an empty finish type
                            ' gives fluoropolymer.
                            If sExtColor.Contains("Primed") Then
                                sFinish = "Primed"
                            ElseIf sExtColor.Contains("K-Kron2") Or sFinExtPov = "" Then
                                ' Here an empty finish type gives fluoropolymer, but "Unfinished"
                                ' is not tested, unlike the rule before the loop.
                                sFinish = "70% Fluoropolymer"
                            End If

                            ' The exterior colour goes into this description, while most parts in
                            ' this method pass empty species and colour.
                            sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", sExterior, sCompOrient)

                            oInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinish))
                            oInstructions.Add(New MultilevelBomInstruction("Color", sExterior))
                            oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sFillerColorCode))
                            oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sFillerColorAbbreviation))
                            oInstructions.Add(New MultilevelBomInstruction("Color_QA", sFillerColor_QA))

                            If bHasSplit Then
                                For Each oLS In CommonConstants.FindSubUnits(oWindow, "Bottom Glass")
                                    nGlassBottomSubUnit = oLS.EndY
                                    Exit For
                                Next
                                nSubUnitHeight = oWindow.SubUnits(1).Height
                                nGlassHeight = nSubUnitHeight + 3.375
                                fCutLength = oWindow.StartY - (oWindow.EndY - nGlassHeight)

                                ' Unlike the bottom sash filler, only two "SD" settings are
                                ' passed.
                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, , , , "SD", , , , , , , "SD", , , , oPartSetting)
                                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Aluminum Extrusion", sPartName, fCutLength, oPartSetting, oWindow, oAssembly, oSegs, oSegs(oSeg), oInstructions)
                            Else
                                For Each LeftSubUnit In CommonConstants.FindSubUnits(oWindow, "Bottom Glass")
                                    nGlassBottomSubUnit = LeftSubUnit.EndY
                                    Exit For
                                Next
                                nSubUnitHeight = oWindow.SubUnits(0).Height
                                ' Example: a bottom sash of 28 with StartY 0 and EndY 60 gives
                                ' 31.375 and a trim of -28.625, the same as the bottom sash
                                ' filler.
                                nLeftValue = nSubUnitHeight + 3.375

                                fCutLength = oWindow.StartY - (oWindow.EndY - nLeftValue)

                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, , , , "SD", , , , , , , "SD", , , , oPartSetting)
                                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Aluminum Extrusion", sPartName, fCutLength, oPartSetting, oWindow, oAssembly, oSegs, oSegs(oSeg), oInstructions)
                            End If

                            ' The Ultra aluminum filler uses the raw sExtColor and sFinExtPov, not
                            ' sExterior and sFinish. It also uses +3 where the bottom filler uses
                            ' +3.375.
                            If bIsUltra Then
                                sProductNumber = "BU606"
                                sPartName = "Aluminum Top Sash Filler"

                                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                                oInstructions.AddRange(Me.AddBevelAndEdgeAngleInstructions(sBevelLeft, sBevelRight))
                                oInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinExtPov))
                                ' This uses sExtColor, which the filler block above may already
                                ' have changed to "Unfinished".
                                oInstructions.Add(New MultilevelBomInstruction("Color", sExtColor))
                                oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sColorCode))
                                oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviation))
                                oInstructions.Add(New MultilevelBomInstruction("Color_QA", sColor_QA))

                                If bHasSplit Then
                                    For Each oLS In CommonConstants.FindSubUnits(oWindow, "Bottom Glass")
                                        nGlassBottomSubUnit = oLS.EndY
                                        Exit For
                                    Next
                                    nSubUnitHeight = oWindow.SubUnits(1).Height
                                    ' Example: a split with a top sash of 30 gives 33, and with
                                    ' StartY 0 and EndY 60 a trim of -27.
                                    nGlassHeight = nSubUnitHeight + 3
                                    fCutLength = oWindow.StartY - (oWindow.EndY - nGlassHeight)

                                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, , , , "SD", , , , , , , "SD", , , , oPartSetting)
                                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Aluminum Extrusion", sPartName, fCutLength, oPartSetting, oWindow, oAssembly, oSegs, oSegs(oSeg), oInstructions)
                                Else
                                    For Each LeftSubUnit In CommonConstants.FindSubUnits(oWindow, "Bottom Glass")
                                        nGlassBottomSubUnit = LeftSubUnit.EndY
                                        Exit For
                                    Next
                                    nSubUnitHeight = oWindow.SubUnits(0).Height
                                    nLeftValue = nSubUnitHeight + 3

                                    fCutLength = oWindow.StartY - (oWindow.EndY - nLeftValue)

                                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, , , , "SD", , , , , , , "SD", , , , oPartSetting)
                                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Aluminum Extrusion", sPartName, fCutLength, oPartSetting, oWindow, oAssembly, oSegs, oSegs(oSeg), oInstructions)
                                End If
                            End If

                            ' The Heritage series uses wood filler 2367, and every other series
                            ' uses 2357.
                            If bIsTraditional Then
                                sProductNumber = "2367"
                                sPartName = "Wood Top Sash Filler"
                                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                                oInstructions.AddRange(Me.AddBevelAndEdgeAngleInstructions(sBevelLeft, sBevelRight))

                                ' The wood filler adds the interior colour finish but no finish
                                ' type, colour code or QA instruction of its own.
                                oInstructions.Add(New MultilevelBomInstruction("Color", sIntColor))
                                If bHasSplit Then
                                    For Each LeftSubUnit In CommonConstants.FindSubUnits(oWindow, "Bottom Glass")
                                        nGlassBottomSubUnit = LeftSubUnit.EndY
                                        Exit For
                                    Next
                                    ' Both branches measure SubUnits(0) with +3, so a split does
                                    ' not change this filler, unlike the two fillers above.
                                    nSubUnitHeight = oWindow.SubUnits(0).Height
                                    nLeftBottomSubUnit = nSubUnitHeight + 3
                                    fCutLength = oWindow.StartY - (oWindow.EndY - nLeftBottomSubUnit)
                                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, , , , "SD", "SD", "SD", "SD", "SD", , , "SD", , , , oPartSetting)
                                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Wood Part", sPartName, fCutLength, oPartSetting, oWindow, oAssembly, oSegs, oSegs(oSeg), oInstructions)
                                Else
                                    For Each LeftSubUnit In CommonConstants.FindSubUnits(oWindow, "Bottom Glass")
                                        nGlassBottomSubUnit = LeftSubUnit.EndY
                                        Exit For
                                    Next
                                    nSubUnitHeight = oWindow.SubUnits(0).Height
                                    nLeftBottomSubUnit = nSubUnitHeight + 3
                                    fCutLength = oWindow.StartY - (oWindow.EndY - nLeftBottomSubUnit)
                                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, , , , "SD", "SD", "SD", "SD", "SD", , , "SD", , , , oPartSetting)
                                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Wood Part", sPartName, fCutLength, oPartSetting, oWindow, oAssembly, oSegs, oSegs(oSeg), oInstructions)
                                End If

                            Else
                                ' The non-Heritage wood filler repeats the Heritage steps, with
                                ' only the product number changed.
                                sProductNumber = "2357"
                                sPartName = "Wood Top Sash Filler"
                                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                                oInstructions.AddRange(Me.AddBevelAndEdgeAngleInstructions(sBevelLeft, sBevelRight))
                                oInstructions.Add(New MultilevelBomInstruction("Color", sIntColor))
                                If bHasSplit Then
                                    For Each oMullionHeightSubUnit In CommonConstants.FindSubUnits(oWindow, "Bottom Glass")
                                        nGlassBottomSubUnit = oMullionHeightSubUnit.EndY
                                        Exit For
                                    Next
                                    nSubUnitHeight = oWindow.SubUnits(0).Height
                                    nMullionHeight = nSubUnitHeight + 3
                                    fCutLength = oWindow.StartY - (oWindow.EndY - nMullionHeight)
                                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, , , , "SD", "SD", "SD", "SD", "SD", , , "SD", , , , oPartSetting)
                                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Wood Part", sPartName, fCutLength, oPartSetting, oWindow, oAssembly, oSegs, oSegs(oSeg), oInstructions)
                                Else
                                    For Each oMullionHeightSubUnit In CommonConstants.FindSubUnits(oWindow, "Bottom Glass")
                                        nGlassBottomSubUnit = oMullionHeightSubUnit.EndY
                                        Exit For
                                    Next
                                    nSubUnitHeight = oWindow.SubUnits(0).Height
                                    nMullionHeight = nSubUnitHeight + 3
                                    fCutLength = oWindow.StartY - (oWindow.EndY - nMullionHeight)
                                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, , , , "SD", "SD", "SD", "SD", "SD", , , "SD", , , , oPartSetting)
                                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Wood Part", sPartName, fCutLength, oPartSetting, oWindow, oAssembly, oSegs, oSegs(oSeg), oInstructions)
                                End If

                            End If

                            sProductNumber = "B5319"
                            sPartName = "Wstp Pile W/Fin .188 DH"

                            sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                            ' nSubUnitHeight still holds SubUnits(0).Height from the wood filler
                            ' branch just above. Example: height 28 gives 31. Moving or reordering
                            ' the filler code changes this length.
                            fCutLength = nSubUnitHeight + 3

                            oInstructions.Add(New MultilevelBomInstruction("Cut Length", fCutLength))

                            ' One pile weatherstrip goes into oAssembly for each single hung side
                            ' jamb.
                            CreatePartByLookup(oAssembly, "Weatherstrip", sProductNumber, "5026130", sDescription, 1, , sPartName, sProduct, oInstructions)
                        End If

                        ' These plugs, end caps and foam are added to every Traditional side jamb,
                        ' whatever the product name.
                        sProductNumber = "BFMDH"
                        sPartName = "DUST PLUG 1 D/C K 2# DH"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        CreatePartByLookup(oAssembly, "Foam, Rubber", sProductNumber, "5000830", sDescription, 1, , sPartName, sProduct, oInstructions)

                        sProductNumber = "BFMDH"
                        sPartName = "Center Jambliner Plug"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        ' The center plug and end cap use the same part numbers as the XL Sterling
                        ' ones.
                        CreatePartByLookup(oAssembly, "Foam, Rubber", sProductNumber, "5131530", sDescription, 1, , sPartName, sProduct, oInstructions)

                        sProductNumber = "BFMDH"
                        sPartName = "ENDCAP JBLNR 5/16X3/4X3.5"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        CreatePartByLookup(oAssembly, "Foam, Rubber", sProductNumber, "5030380", sDescription, 1, , sPartName, sProduct, oInstructions)

                        sProductNumber = "BFMDH"
                        sPartName = "ENCP JBLNR BOTTOM L/R"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        CreatePartByLookup(oAssembly, "Foam, Rubber", sProductNumber, "5146190", sDescription, 1, , sPartName, sProduct, oInstructions)

                        sProductNumber = "B9008"
                        sPartName = "Jambliner Foam 1/2X2-7/8"

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                        ' This uses the window's EndY and StartY. Example without a sash
                        ' kit: EndY 60 and StartY 0 give 60 - 0 - 0.0625 - 1.25 = 58.6875. With a
                        ' sash kit, both 1.21875 offsets are added, giving 61.125.
                        fCutLength = oWindow.EndY + fX2JamblinerOffset - (oWindow.StartY - fX1JamblinerOffset) - 0.0625 - 1.25

                        oInstructions.Add(New MultilevelBomInstruction("Cut Length", fCutLength))

                        ' The foam is a weatherstrip lookup into oAssembly, one for each
                        ' Traditional side jamb.
                        CreatePartByLookup(oAssembly, "Weatherstrip", sProductNumber, "5003820", sDescription, 1, , sPartName, sProduct, oInstructions)
                    End If
                End If
            End If

            ' Parting stops are added only on the head segment of a Traditional sash kit.
            If sModel = "Traditional" And bIsSashKit And sCompOrient = "Head" Then

                ' Two parting stops are made, one wood and one vinyl. Both come from the head
                ' segment and both go into oAssembly.
                sPartName = "Parting Stop"
                sStopSpecies = "Pine"

                Dim exteriorExteriorSpeciesSelectionChoice As String
                exteriorExteriorSpeciesSelectionChoice = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Species", True)

                ' Only these two species-change answers replace the default pine with the interior
                ' species.
                If exteriorExteriorSpeciesSelectionChoice = "Visible and Non Visible" Or exteriorExteriorSpeciesSelectionChoice = "Visible Interior and Exterior" Then
                    ' Example: "Visible and Non Visible" with an interior species of "Oak" puts
                    ' Oak in the wood stop description and both species instructions.
                    sStopSpecies = sIntSpecies
                End If

                'create the wood parting stop
                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, sStopSpecies, "", sCompOrient)
                sProductNumber = "2301"
                oInstructions.Add(New MultilevelBomInstruction("Interior Species", sStopSpecies))
                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", sStopSpecies))
                oInstructions.Add(New MultilevelBomInstruction("Color", sIntColor))
                oInstructions.Add(New MultilevelBomInstruction("Applied To", "Head Jamb"))
                ' The first two settings are Nothing, and the head offsets are -1.59375 with "HD".
                ' The same settings are built again for the vinyl stop.
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(Nothing, Nothing, 0, 0, 0, -1.59375, 0, -1.59375, , , , "HD", , , , , , , , , , , oPartSetting)
                ' The geometry comes from the first window of the parent common, not from oWindow.
                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Wood Part", sPartName, Nothing, oPartSetting, oVSA.Windows(0), oAssembly, oSegs, oSegs(oSeg), oInstructions)

                'a radius head cuts the straight part up to make the radius
                If CSSharedFunctions.CC_IsRadiusHead(oWindow) Then
                    ' The wood stop just created is taken to be the last part in oAssembly. Its
                    ' "Radius" instruction is renamed and set to "True", and nothing changes when
                    ' that instruction is missing.
                    oCurrentBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                    If Not oCurrentBomPart Is Nothing AndAlso _
                        Not oCurrentBomPart.Instructions("Radius") Is Nothing Then
                        With oCurrentBomPart.Instructions("Radius")
                            .Name = "Radius-Cut Up Straight Part to make Radius"
                            .Value = "True"
                        End With
                    End If
                End If

                'create the vinyl parting stop
                sProductNumber = "B5026"
                ' The vinyl stop uses the same part name as the wood stop. Product number, part
                ' type, description species and the extra instructions tell them apart.
                sPartName = "Parting Stop"

                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCompOrient)

                ' These instructions are added after the wood stop is created, so the wood stop is
                ' not given them by this call.
                oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))

                oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Parting Stop"))
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(Nothing, Nothing, 0, 0, 0, -1.59375, 0, -1.59375, , , , "HD", , , , , , , , , , , oPartSetting)
                ' As with the wood stop, the geometry comes from the first window of the parent
                ' common, and the cut length argument is Nothing.
                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProductNumber, "Vinyl Component", sPartName, Nothing, oPartSetting, oVSA.Windows(0), oAssembly, oSegs, oSegs(oSeg), oInstructions)

            End If
        Next

        ' This runs once per window after the loop, not per side. It applies only to pre-#904
        ' Traditional units whose sub-unit type mentions neither balances removal nor a side.
        If sModel = "Traditional" AndAlso sVintage = "Pre-#904" AndAlso Not sSubUnitType.Contains("w/o Balances") _
        AndAlso Not (sSubUnitType.Contains("Left") Or sSubUnitType.Contains("Right")) Then
            ' Four pivots are added into oAssembly with no product number. They are passed the
            ' shared list as it stands after every segment.
            CreatePartByLookup(oAssembly, "Hardware", "", "5113300", "Sash Pivot", 4, , "Sash Pivot", sProduct, oInstructions)
        End If

        ' Sorting happens once, after every segment has added its parts.
        oAssembly.Parts.Sort()
    End Sub

End Class
